' Lets the user define a price alert for one product, on the cash price or on a call or put at a
' chosen expiry and strike, and save it as a buy or sell at a limit price. Loading applies the
' texts, fills the product list and restores the controls from Alert. Product, instrument and
' expiry changes set one-shot flags and push the current price through OnFormUpdatePrice.
' OnFormUpdatePriceCore, run on the UI thread, consumes those flags to refresh the expiry list,
' strike range, last bid and ask, button states, default limit and price labels. ValidateAndSave
' writes the choices back into Alert.
Imports ProTrader.Util
Imports ProTrader.Utilities
Imports ProTrader.VBUtil
Imports ProTrader.Main
Imports FxBPricesInterfaces
Imports Models
Imports Models.Application
Imports DevExpress.XtraEditors
Imports ProTrader.workspace
Imports DevExpress.Utils
Imports System.ComponentModel

Namespace Forms
Public Class PTFormAlert
    Inherits PTFormPrices

    ''' <summary>
    ''' Wide upper bound for the limit and strike spinners until a real range is known;
    ''' 2,000,000,000 still fits in an Integer, whose maximum is 2,147,483,647.
    ''' </summary>
    Private mMAX_VALUE As Integer = 2000000000
    Private mProduct As String
    Private mBuyAt As String
    Private mSellAt As String
    ''' <summary>
    ''' Shared by UpdateStrike, GetBidAndAskFromStrike and GetDisplayedFillPrice; each one calls
    ''' Initialize with tenor, price and server time before reading strikeIncrement, firstRow,
    ''' lastRow or quotes from it.
    ''' </summary>
    Private mOptionQuoteRow As Base.PTOptionQuoteRow = New Base.PTOptionQuoteRow(ptApplication)
    ''' <summary>
    ''' One-shot request: set when an option mode is chosen or the expiry list is rebound, then
    ''' cleared by the next price update after it recalculates the strike range.
    ''' </summary>
    Private mUpdateStrikeParam As Boolean = False
    Private mFormLoaded As Boolean = False
    Private mLastPrice As Double
    ''' <summary>
    ''' In cash mode mLastBid and mLastAsk hold the product quote; in option mode they hold the
    ''' quote for the selected strike. ValidateAndSave rejects a limit equal to them and stores them
    ''' on the alert.
    ''' </summary>
    Private mLastBid As Double
    Private mLastAsk As Double
    ''' <summary>
    ''' One-shot request that lets the next price update decide whether the buy and sell buttons are
    ''' enabled.
    ''' </summary>
    Private mResetBuySellButtons As Boolean
    ''' <summary>
    ''' One-shot request that lets the next price update copy mDefaultValue into the limit spinner.
    ''' </summary>
    Private mSetDefaultPrice As Boolean = False
    ''' <summary>
    ''' Candidate limit value: the mid price in cash mode, the option bid otherwise, or the saved
    ''' alert price when InitializeControls restores an alert.
    ''' </summary>
    Private mDefaultValue As Double
    Private mDisposing As Boolean = False

    ''' <summary>
    ''' Read by InitializeControls and VisibleChanged and written by ValidateAndSave, all without a
    ''' Nothing check, so it has to be assigned before the form loads.
    ''' </summary>
    Private _Alert As Base.PTPriceAlert

    Public Sub New(ByVal LoadedByWorkspace As Boolean, ByVal dockableWindow As Boolean)
        MyBase.New(LoadedByWorkspace, dockableWindow, False)
        InitializeComponent()
        If Not (ProTrader.Main.Main.workspace Is Nothing) Then
            ' Language changes made later in the workspace re-run UpdateLanguage on this form.
            AddHandler ProTrader.Main.Main.workspace.OnLanguageUpdate, AddressOf UpdateLanguage
        End If

        mFormBorderStyle = FormBorderStyle
    End Sub

    Public Property Alert() As Base.PTPriceAlert
        Get
            Return _Alert
        End Get
        Set(ByVal value As Base.PTPriceAlert)
            _Alert = value
        End Set
    End Property

    ''' <summary>
    ''' Decimal(1,0,0,False,4) is 1 scaled by 10^-4, so 4 or more places give a step of 0.0001 and
    ''' fewer give 0.01. Raising Minimum to the step keeps the spinner from reaching zero or below.
    ''' </summary>
    Private Sub SetLimitIncrement(ByVal decimalPlaces As Integer)
        NumericUpDownLimit.DecimalPlaces = decimalPlaces
        If NumericUpDownLimit.DecimalPlaces >= 4 Then
            NumericUpDownLimit.Increment = New Decimal(1, 0, 0, False, 4)
        Else
            NumericUpDownLimit.Increment = New Decimal(1, 0, 0, False, 2)
        End If
        NumericUpDownLimit.Minimum = NumericUpDownLimit.Increment
    End Sub

    Private Sub PTFormAlert_FormClosing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.FormClosing
        If e.Cancel Then

        End If
    End Sub

    Private Sub SetLanguage()
        GroupBoxProduct.Text = mStrings.GetValue("lbl.product")
        GroupBoxCash.Text = mStrings.GetValue("lbl.cash")
        GroupBoxOption.Text = mStrings.GetValue("lbl.order.option")
        RadioButtonCall.Text = mStrings.GetValue("lbl.call")
        RadioButtonPut.Text = mStrings.GetValue("lbl.put")
        LabelExpiry.Text = mStrings.GetValue("lbl.expiry")
        LabelStrike.Text = mStrings.GetValue("lbl.strike")
        GroupBoxAlert.Text = mStrings.GetValue("lbl.alert")
        ButtonBuy.Text = mStrings.GetValue("button.alert.buy.at")
        ButtonSell.Text = mStrings.GetValue("button.alert.sell.at")
        ButtonDismiss.Text = mStrings.GetValue("button.close.window")
        mBuyAt = mStrings.GetValue("button.alert.buy.at")
        mSellAt = mStrings.GetValue("button.alert.sell.at")
    End Sub

    Protected Overrides ReadOnly Property DefaultTitle() As String
        Get
            Return mStrings.GetValue("title.alert")
        End Get
    End Property

    ''' <summary>
    ''' Appends the display text of the selected product, for example the default title followed by
    ''' a space and the product name; any failure falls back to the plain default title.
    ''' </summary>
    Public Overrides ReadOnly Property Title() As String
        Get
            Try
                If cboProduct.SelectedIndex < 0 Then
                    Return DefaultTitle
                Else
                    Return DefaultTitle + " " + (CType(cboProduct.SelectedItem, PTListItem(Of String))).display
                End If
            Catch ex As Exception
                Return DefaultTitle
            End Try
        End Get
    End Property

    Protected Overrides Sub OnLoadCore()
        ' SetLanguage has to run first because it fills mBuyAt and mSellAt, which
        ' InitializeControls copies onto the buttons.
        SetLanguage()
        InitializeControls()
        mFormLoaded = True
    End Sub

    ''' <summary>
    ''' Shared by the call and put handlers. It enables the option inputs, requests a strike-range
    ''' recalculation, zeroes mLastPrice, asks for a button reset and default price, and pushes the
    ''' current price. The final UpdateDefaultValue applies whatever mDefaultValue holds, which is
    ''' the previous value when no product is set.
    ''' </summary>
    Private Sub RadioButtonCallOrPut()
        cboExpiry.Enabled = True
        NumericUpDownStrike.Enabled = True
        mUpdateStrikeParam = True
        If mProduct <> "" Then
            Dim price As ICompanyPrices
            mLastPrice = 0
            mSetDefaultPrice = True
            mResetBuySellButtons = True
            price = ptApplication.GetCurrentPrice(mProduct)
            If Not price Is Nothing Then
                OnFormUpdatePrice(price)
            End If
        End If
        UpdateDefaultValue()
    End Sub

    Private Sub RadioButtonCall_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles RadioButtonCall.Click
        ' All three options are set explicitly so that exactly one instrument type is checked.
        RadioButtonCall.Checked = True
        RadioButtonCash.Checked = False
        RadioButtonPut.Checked = False
        RadioButtonCallOrPut()
    End Sub

    ''' <summary>
    ''' Unlike the option handlers, this one disables expiry and strike and does not request a
    ''' strike recalculation, because cash alerts use only the product quote.
    ''' </summary>
    Private Sub RadioButtonCash_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles RadioButtonCash.Click
        Dim price As ICompanyPrices
        RadioButtonCall.Checked = False
        RadioButtonCash.Checked = True
        RadioButtonPut.Checked = False
        cboExpiry.Enabled = False
        NumericUpDownStrike.Enabled = False
        If mProduct <> "" Then
            mSetDefaultPrice = True
            mResetBuySellButtons = True
            price = ptApplication.GetCurrentPrice(mProduct)
            If Not price Is Nothing Then
                OnFormUpdatePrice(price)
            End If
        End If
        UpdateDefaultValue()
    End Sub

    Private Sub RadioButtonPut_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles RadioButtonPut.Click
        RadioButtonCall.Checked = False
        RadioButtonCash.Checked = False
        RadioButtonPut.Checked = True
        RadioButtonCallOrPut()
    End Sub

    ''' <summary>
    ''' Saves as a buy alert. On success the dialog returns OK and closes; on a validation failure
    ''' the form stays open with the error already shown.
    ''' </summary>
    Private Sub ButtonBuy_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButtonBuy.Click
        Try
            If Not ValidateAndSave(True) Then Exit Sub
            Me.DialogResult = DialogResult.OK
            Me.Close()
        Catch ex As Exception
            Cursor = Cursors.Default
            mMsgBox.ErrorMsg(ex)
        Finally
            Cursor = Cursors.Default
        End Try
    End Sub

    Private Sub ButtonSell_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButtonSell.Click
        Try
            If Not ValidateAndSave(False) Then
                Exit Sub
            End If
            Me.DialogResult = DialogResult.OK
            Me.Close()

        Catch ex As Exception
            Cursor = Cursors.Default
            mMsgBox.ErrorMsg(ex)
        Finally
            Cursor = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' Closes with Cancel and leaves Alert unchanged.
    ''' </summary>
    Private Sub ButtonDismiss_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButtonDismiss.Click
        Me.DialogResult = DialogResult.Cancel
        Me.Close()
    End Sub

    ''' <summary>
    ''' Restores the form from Alert. With an empty product name the first product is chosen.
    ''' Otherwise the product with a matching value is chosen, and no match leaves index -1, so
    ''' nothing is selected.
    ''' </summary>
    Private Sub InitializeControls()
        Dim currentItem As PTListItem(Of String)
        Dim itemIx As Integer

        LabelBuy.Text = ""
        LabelSell.Text = ""

        cboProduct.ClearControl()
        Dim productList As List(Of PTListItem(Of String)) = ptApplication.companySymbols
        If Not (productList Is Nothing) Then
            If Alert.productShortName = "" And productList.Count > 0 Then
                currentItem = productList.First()
            Else
                ' This branch also handles an empty product list with an empty name, where
                ' FirstOrDefault returns Nothing.
                currentItem = productList.FirstOrDefault(Function(item As PTListItem(Of String)) item.value = Alert.productShortName)
            End If
            itemIx = -1
            If productList.Count > 0 Then
                If Not (currentItem Is Nothing) Then
                    itemIx = productList.IndexOf(currentItem)
                End If
                PTListItem(Of String).SetControl(cboProduct, productList, itemIx)
            End If
        End If

        ' Opens the limit range to 0..max before anything is restored; SetLimitIncrement later
        ' raises the minimum to one step.
        NumericUpDownLimit.Maximum = CDec(mMAX_VALUE)
        NumericUpDownLimit.Minimum = 0
        ButtonBuy.Text = mBuyAt
        ButtonSell.Text = mSellAt
        ' The click handlers are called directly so that enabling the controls and pushing the
        ' price happen just as for a user click.
        If Alert.isCash Then
            RadioButtonCash.Checked = True
            RadioButtonCash_Click(Me, Nothing)
        Else
            If Alert.isPut Then
                RadioButtonPut.Checked = True
                RadioButtonPut_Click(Me, Nothing)
            Else
                RadioButtonCall.Checked = True
                RadioButtonCall_Click(Me, Nothing)
            End If
            Dim ix As Integer
            ' Selects the expiry whose date equals the saved one; if none matches, the current
            ' selection stays.
            For ix = 0 To cboExpiry.Items.Count - 1
                If (CType(cboExpiry.Items(ix), PTListItem(Of ExpiryDisplay))).valueObject.expiryDate = Alert.expiry Then
                    cboExpiry.SelectedIndex = ix
                    Exit For
                End If
            Next
            ' Clamps the saved strike into the spinner range, so 150 with a range of 100..140
            ' becomes 140 and 90 becomes 100.
            NumericUpDownStrike.Value = Math.Max(NumericUpDownStrike.Minimum, Math.Min(NumericUpDownStrike.Maximum, CDec(Alert.strike)))
        End If
        ' When an existing alert is restored, the limit shows its saved price instead of the
        ' market. Clearing mSetDefaultPrice stops the next price update from overwriting it.
        If Alert.productShortName <> "" Then
            mDefaultValue = Alert.price
            mSetDefaultPrice = False
            UpdateDefaultValue()
        End If

    End Sub

    ''' <summary>
    ''' Acts only while the expiry list is empty. It binds the list with the first entry selected,
    ''' which needs a current price, and requests a strike recalculation for the new expiry.
    ''' </summary>
    Private Sub UpdateExpiry()
        If cboExpiry.Items.Count = 0 Then
            mUpdateStrikeParam = True
            cboExpiry.Text = ""
            If Not (ptApplication.GetCurrentPrice(mProduct) Is Nothing) Then
                BindExpiryDropDown(0)
            End If
        End If
    End Sub

    Private Delegate Sub UpdateStrikeDelegate(ByRef price As IPrices)
    ''' <summary>
    ''' Runs on the UI thread, marshalling through the top-level control when there is one. It does
    ''' nothing until an expiry is selected, then sets the strike step, decimal places and
    ''' Minimum..Maximum from the quote row for that tenor.
    ''' </summary>
    Private Sub UpdateStrike(ByRef price As IPrices)
        If Me.InvokeRequired Then
            If Not Me.TopLevelControl Is Nothing Then
                Me.TopLevelControl.Invoke(New PTFormAlert.UpdateStrikeDelegate(AddressOf UpdateStrike), price)
            Else
                Me.Invoke(New PTFormAlert.UpdateStrikeDelegate(AddressOf UpdateStrike), price)
            End If
        Else
            If cboExpiry.SelectedIndex >= 0 Then
                Dim expiryDate As DateTime
                Dim optionType As fxbOptionType
                Dim minOptionValue As IOptionQuote
                Dim maxOptionValue As IOptionQuote
                Dim optionQuoteRange As IOptionQuoteRange
                Dim companyPrice As ICompanyPrices

                expiryDate = CType(cboExpiry.SelectedItem, PTListItem(Of ExpiryDisplay)).valueObject.expiryDate
                If RadioButtonCall.Checked Then
                    optionType = fxbOptionType.Call_Type
                Else
                    optionType = fxbOptionType.Put_Type
                End If
                companyPrice = ptApplication.GetCurrentPrice(mProduct)
                mOptionQuoteRow.Initialize((CType(cboExpiry.SelectedItem, PTListItem(Of ExpiryDisplay))).valueObject.tenor, companyPrice, ptApplication.GetServerTime())
                NumericUpDownStrike.Increment = CDec(mOptionQuoteRow.strikeIncrement)
                Dim decimalPlaces As Integer
                ' Counts decimals from the step text minus the leading "0.": a step of 0.5 gives
                ' "0.5", 3-2=1, which is rounded up to 2; 0.0005 gives "0.0005", 6-2=4, so 4
                ' places are used.
                decimalPlaces = NumericUpDownStrike.Increment.ToString.Length - 2
                If decimalPlaces < 3 Then
                    decimalPlaces = 2
                Else
                    decimalPlaces = 4
                End If
                NumericUpDownStrike.DecimalPlaces = decimalPlaces
                optionQuoteRange = PricesDataProvider.CurrentOptionQuoteRange(optionType, CType(cboExpiry.SelectedItem, PTListItem(Of ExpiryDisplay)).valueObject.tenor, companyPrice)
                ' The lowest and highest strikes come from the option quote range at the row's
                ' firstRow and lastRow positions, each offset by one.
                minOptionValue = optionQuoteRange.Item(mOptionQuoteRow.firstRow + 1)
                maxOptionValue = optionQuoteRange.Item(mOptionQuoteRow.lastRow + 1)

                NumericUpDownStrike.Minimum = CDec(minOptionValue.StrikePrice)
                NumericUpDownStrike.Maximum = CDec(maxOptionValue.StrikePrice)
                ' The tooltip shows the allowed strike range as "[min -> max]", formatted for the
                ' product symbol.
                ToolTip.SetToolTip(NumericUpDownStrike, "[" + FormatPrice(CDbl(NumericUpDownStrike.Minimum), price.Symbol, False) + " -> " + FormatPrice(CDbl(NumericUpDownStrike.Maximum), price.Symbol, False) + "]")
                ' In option mode the limit spinner takes its precision from the strike decimals.
                If Not RadioButtonCash.Checked Then
                    SetLimitIncrement(NumericUpDownStrike.DecimalPlaces)
                End If
            End If
        End If
    End Sub

    Private Delegate Sub GetBidAndAskFromStrikeDelegate(ByRef price As IPrices, ByRef bid As Double, ByRef ask As Double)
    ''' <summary>
    ''' Returns the ask and bid of the option at the selected expiry, type and strike. It returns -1
    ''' for both when no expiry is selected or when reading the quote throws; callers test the
    ''' values with BaseQuote.IsBidAskValid.
    ''' </summary>
    Private Sub GetBidAndAskFromStrike(ByRef price As IPrices, ByRef bid As Double, ByRef ask As Double)
        If Me.InvokeRequired Then
            If Not Me.TopLevelControl Is Nothing Then
                Me.TopLevelControl.Invoke(New PTFormAlert.GetBidAndAskFromStrikeDelegate(AddressOf GetBidAndAskFromStrike), price, bid, ask)
            Else
                Me.Invoke(New PTFormAlert.GetBidAndAskFromStrikeDelegate(AddressOf GetBidAndAskFromStrike), price, bid, ask)
            End If
        Else
            Dim expiryDate As DateTime
            Dim optionType As fxbOptionType
            Dim optionQuote As FxBPricesInterfaces.IOptionQuote
            If cboExpiry.SelectedIndex < 0 Then
                ask = -1
                bid = -1
                Exit Sub
            End If
            expiryDate = CType(cboExpiry.SelectedItem, PTListItem(Of ExpiryDisplay)).valueObject.expiryDate
            If RadioButtonCall.Checked Then
                optionType = fxbOptionType.Call_Type
            Else
                optionType = fxbOptionType.Put_Type
            End If
            mOptionQuoteRow.Initialize((CType(cboExpiry.SelectedItem, PTListItem(Of ExpiryDisplay))).valueObject.tenor, ptApplication.GetCurrentPrice(price.Symbol), ptApplication.GetServerTime())
            optionQuote = mOptionQuoteRow.GetOptionQuote(optionType, CDbl(NumericUpDownStrike.Value), False, Nothing)
            Try
                ask = optionQuote.PriceData(PriceValueTypes.ASK)
                bid = optionQuote.PriceData(PriceValueTypes.bid)
            Catch ex As Exception
                ask = -1
                bid = -1
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Returns False after showing an error when no product is selected, or when the limit is zero
    ''' or below, or when it equals the last ask on a buy or the last bid on a sell. For example, a
    ''' sell at 1.2345 while the bid is 1.2345 is rejected.
    ''' </summary>
    Private Function ValidateAndSave(ByVal isBuy As Boolean) As Boolean
        Dim priceAlert As Base.PTPriceAlert
        Dim price As PTListItem(Of String)
        Dim invalidEntry As Boolean

        If cboProduct.SelectedIndex < 0 Then
            mMsgBox.ErrorMsg("error.value.is.required")
            cboProduct.Focus()
            ValidateAndSave = False
            Exit Function
        End If

        price = CType(cboProduct.Items(cboProduct.SelectedIndex), PTListItem(Of String))

        invalidEntry = False
        If NumericUpDownLimit.Value <= 0 Then
            invalidEntry = True
        Else
            If isBuy Then
                If CDbl(NumericUpDownLimit.Value) = mLastAsk Then
                    invalidEntry = True
                End If
            Else
                If CDbl(NumericUpDownLimit.Value) = mLastBid Then
                    invalidEntry = True
                End If
            End If
        End If
        If invalidEntry Then
            mMsgBox.ErrorMsg("error.invalid.value")
            NumericUpDownLimit.Focus()
            ValidateAndSave = False
            Exit Function
        End If
        With Alert
            ' Reset clears the alert before all fields are rewritten. The strike is stored even
            ' for cash alerts, but the expiry is stored only when the alert is an option. Changed
            ' is called last, after every field is set.
            .Reset()
            .productShortName = price.value
            .productLongName = price.display
            .isCash = RadioButtonCash.Checked
            .isPut = RadioButtonPut.Checked
            .isBuy = isBuy
            .strike = CDbl(NumericUpDownStrike.Value)
            .price = CDbl(NumericUpDownLimit.Value)
            .askWhenCreated = mLastAsk
            .bidWhenCreated = mLastBid
            If .isOption Then
                .expiry = CType(cboExpiry.SelectedItem, PTListItem(Of ExpiryDisplay)).valueObject.expiryDate
            End If
            .Changed()
        End With
        ValidateAndSave = True
    End Function

    ''' <summary>
    ''' Picks the ask for a buy or the bid for a sell, raises a negative value to 0, and rounds by
    ''' formatting with the symbol's precision and converting back to Double. invalidStrike reports
    ''' when GetOptionValues cannot price the strike.
    ''' </summary>
    Private Function GetDisplayedFillPrice(ByVal isAbuy As Boolean, ByRef invalidStrike As Boolean) As Double
        Dim price As ICompanyPrices = Nothing
        Dim bidPrice As Double
        Dim askPrice As Double
        Dim fillPrice As Double
        Dim expiryDate As DateTime
        Dim optionType As fxbOptionType

        invalidStrike = False
        If RadioButtonCash.Checked Then
            price = ptApplication.GetCurrentPrice(mProduct)
            If Not price Is Nothing Then
                askPrice = price.Prices.PriceData(PriceValueTypes.ASK)
                bidPrice = price.Prices.PriceData(PriceValueTypes.bid)
            End If
        Else
            expiryDate = CType(cboExpiry.SelectedItem, PTListItem(Of ExpiryDisplay)).valueObject.expiryDate
            If RadioButtonPut.Checked Then
                optionType = fxbOptionType.Put_Type
            Else
                optionType = fxbOptionType.Call_Type
            End If
            mOptionQuoteRow.Initialize((CType(cboExpiry.SelectedItem, PTListItem(Of ExpiryDisplay))).valueObject.tenor, price, ptApplication.GetServerTime())
            If Not mOptionQuoteRow.GetOptionValues(CDbl(NumericUpDownStrike.Value), askPrice, bidPrice, optionType, False, Nothing) Then
                invalidStrike = True
            End If
        End If
        If isAbuy Then
            fillPrice = askPrice
        Else
            fillPrice = bidPrice
        End If
        If fillPrice < 0 Then
            fillPrice = 0
        End If
        Return CDbl(FormatPrice(fillPrice, price.Prices.Symbol, False))
    End Function

    ''' <summary>
    ''' Filters incoming updates so that only the symbol in mProduct reaches this form.
    ''' </summary>
    Protected Overrides Function HasSymbolForUpdate(ByVal Symbol As FxBPricesInterfaces.ISymbol) As Boolean
        Return (Symbol.Symbol = mProduct)
    End Function

    Private Delegate Sub Application_OnUpdatePriceDelegate(ByVal companyPrice As ICompanyPrices)
    ''' <summary>
    ''' Central refresh, re-entered on the UI thread when called from another thread. The order
    ''' matters: the expiry list and strike range come first, then bid and ask for the current mode,
    ''' then buttons, default limit and labels, which all depend on those values.
    ''' </summary>
    Protected Overrides Sub OnFormUpdatePriceCore(ByVal companyPrice As ICompanyPrices)
        Dim priceData As IPrices

        If InvokeRequired Then
            If Not Me.TopLevelControl Is Nothing Then
                Me.TopLevelControl.Invoke(New PTFormAlert.Application_OnUpdatePriceDelegate(AddressOf OnFormUpdatePriceCore), companyPrice)
            Else
                Me.Invoke(New PTFormAlert.Application_OnUpdatePriceDelegate(AddressOf OnFormUpdatePriceCore), companyPrice)
            End If
            Exit Sub
        End If

        Try
            priceData = companyPrice.Prices
            ' Updates for another symbol are ignored, for example ones that arrive just after a
            ' product change.
            If priceData.Symbol <> mProduct Then
                Exit Sub
            End If
            If cboExpiry.InvokeRequired Then
                If Not Me.TopLevelControl Is Nothing Then
                    Me.TopLevelControl.Invoke(New PTFormAlert.UpdateExpiryDelegate(AddressOf UpdateExpiry))
                Else
                    cboExpiry.Invoke(New PTFormAlert.UpdateExpiryDelegate(AddressOf UpdateExpiry))
                End If
            Else
                UpdateExpiry()
            End If
            If mUpdateStrikeParam Then
                mUpdateStrikeParam = False
                UpdateStrike(priceData)
            End If
            mLastPrice = priceData.PriceData(PriceValueTypes.MID)
            Dim noOffer As Boolean = False

            If Not RadioButtonCash.Checked Then
                GetBidAndAskFromStrike(priceData, mLastBid, mLastAsk)
                ' An invalid option bid or ask marks the strike as having no offer, which keeps
                ' the buttons disabled on the next reset.
                If Not BaseQuote.IsBidAskValid(mLastBid) OrElse Not BaseQuote.IsBidAskValid(mLastAsk) Then
                    noOffer = True
                End If
            Else
                mLastBid = priceData.PriceData(PriceValueTypes.bid)
                mLastAsk = priceData.PriceData(PriceValueTypes.ASK)
            End If
            ' Cash mode always enables trading. Option mode needs both an offer for this expiry
            ' and a valid bid and ask. Sell always mirrors buy, and the flag is cleared so later
            ' ticks do not toggle the buttons.
            If mResetBuySellButtons Then
                If RadioButtonCash.Checked Then
                    ButtonBuy.Enabled = True
                Else
                    ButtonBuy.Enabled = (Not mOptionQuoteRow.noOfferThisExpiry) AndAlso (Not noOffer)
                End If
                ButtonSell.Enabled = ButtonBuy.Enabled
                mResetBuySellButtons = False
            End If

            ' mDefaultValue follows the market on every tick, but it reaches the limit spinner
            ' only while mSetDefaultPrice is set.
            If RadioButtonCash.Checked Then
                mDefaultValue = mLastPrice
            Else
                mDefaultValue = mLastBid
            End If
            If mSetDefaultPrice Then
                mSetDefaultPrice = False
                UpdateDefaultValue()
            End If
            If LabelSell.InvokeRequired Then
                If Not Me.TopLevelControl Is Nothing Then
                    Me.TopLevelControl.Invoke(New PTFormAlert.UpdatePriceDelegate(AddressOf UpdateSellPrice), mLastBid, priceData.Symbol)
                Else
                    LabelSell.Invoke(New PTFormAlert.UpdatePriceDelegate(AddressOf UpdateSellPrice), mLastBid, priceData.Symbol)
                End If
            Else
                UpdateSellPrice(mLastBid, priceData.Symbol)
            End If

            If LabelBuy.InvokeRequired Then
                If Not Me.TopLevelControl Is Nothing Then
                    Me.TopLevelControl.Invoke(New PTFormAlert.UpdatePriceDelegate(AddressOf UpdateBuyPrice), mLastAsk, priceData.Symbol)
                Else
                    LabelBuy.Invoke(New PTFormAlert.UpdatePriceDelegate(AddressOf UpdateBuyPrice), mLastAsk, priceData.Symbol)
                End If
            Else
                UpdateBuyPrice(mLastAsk, priceData.Symbol)
            End If
        Catch ex As Exception
            Models.Application.ApplicationModel.AppMsgBox.DebugMsg(ex, "")
        End Try
    End Sub

    Private Delegate Sub UpdatePriceDelegate(ByVal price As Double, ByVal symbol As String)
    ''' <summary>
    ''' In cash mode any bid is formatted; in option mode an invalid bid shows the localized "no
    ''' bid" text instead of a number.
    ''' </summary>
    Private Sub UpdateSellPrice(ByVal bid As Double, ByVal symbol As String)
        If RadioButtonCash.Checked OrElse BaseQuote.IsBidAskValid(bid) Then
            LabelSell.Text = FormatPrice(bid, symbol, False)
        Else
            LabelSell.Text = mStrings.GetValue("lbl.no.bid")
        End If
    End Sub

    ''' <summary>
    ''' Same rule as UpdateSellPrice, using the ask and the "no offer" text.
    ''' </summary>
    Private Sub UpdateBuyPrice(ByVal ask As Double, ByVal symbol As String)
        If RadioButtonCash.Checked OrElse BaseQuote.IsBidAskValid(ask) Then
            LabelBuy.Text = FormatPrice(ask, symbol, False)
        Else
            LabelBuy.Text = mStrings.GetValue("lbl.no.offer")
        End If
    End Sub

    ''' <summary>
    ''' Resets the expiry list and widens the strike range before the new product is bound. With no
    ''' selection it only clears mProduct. Otherwise the buttons stay disabled until a price update
    ''' re-enables them, and the current price is pushed. NotifyWorkspaceChanged runs in Finally, so
    ''' it also runs on the early exit.
    ''' </summary>
    Private Sub cboProduct_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboProduct.SelectedIndexChanged
        Dim price As ICompanyPrices
        Try
            Cursor = Cursors.WaitCursor
            cboExpiry.ClearControl()
            NumericUpDownStrike.Increment = 1
            NumericUpDownStrike.Maximum = CDec(mMAX_VALUE)
            NumericUpDownStrike.Minimum = 0
            SetWindowTitle()
            If cboProduct.SelectedIndex < 0 Then
                mProduct = ""
                Exit Sub
            End If
            ButtonBuy.Enabled = False
            ButtonSell.Enabled = False
            mResetBuySellButtons = True
            ButtonBuy.Text = mBuyAt
            ButtonSell.Text = mSellAt
            mSetDefaultPrice = True
            mLastPrice = 0
            mProduct = CType(cboProduct.SelectedItem, PTListItem(Of String)).value
            price = ptApplication.GetCurrentPrice(mProduct)
            ' The expiry list was just cleared, so UpdateExpiry rebinds it and requests a strike
            ' recalculation before the price is pushed.
            UpdateExpiry()
            If Not price Is Nothing Then
                OnFormUpdatePrice(price)
            End If
            If RadioButtonCash.Checked Then
                Exit Sub
            End If
            ' Set after the push, so option mode also recalculates the strike range on the next
            ' incoming tick.
            mUpdateStrikeParam = True
        Catch ex As Exception
            Cursor = Cursors.Default
            mMsgBox.ErrorMsg(ex)
        Finally
            NotifyWorkspaceChanged()
            Cursor = Cursors.Default
        End Try
    End Sub

    Private Sub PTFormAlert_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        Select Case e.KeyCode
            Case Else
        End Select
    End Sub

    ''' <summary>
    ''' Keeps the selected expiry index while the list is rebound, so expiry texts refresh in the
    ''' new language without losing the choice.
    ''' </summary>
    Public Overrides Sub UpdateLanguage()
        Dim expiryIx As Integer

        SetLanguage()
        expiryIx = cboExpiry.SelectedIndex
        cboExpiry.ClearControl()
        BindExpiryDropDown(expiryIx)
        RefreshNumericDropDown(NumericUpDownStrike)
        RefreshNumericDropDown(NumericUpDownLimit)
        MyBase.UpdateLanguage()
    End Sub

    ''' <summary>
    ''' A Nothing expiry list leaves the combo box as it is.
    ''' </summary>
    Private Sub BindExpiryDropDown(ByVal selExpiryIx As Integer)
        Dim expiryList As List(Of PTListItem(Of ExpiryDisplay))

        expiryList = ptApplication.ExpiryList(mProduct)
        If Not (expiryList Is Nothing) Then
            PTListItem(Of ExpiryDisplay).SetControl(cboExpiry, expiryList, selExpiryIx)
        End If
    End Sub


    ''' <summary>
    ''' Values below the spinner minimum are raised to it, so a default of 0 with a minimum of 0.01
    ''' gives 0.01. In cash mode the step and minimum then follow the symbol's decimal places.
    ''' </summary>
    Private Sub UpdateDefaultValue()
        If mDefaultValue >= NumericUpDownLimit.Minimum Then
            NumericUpDownLimit.Value = CDec(mDefaultValue)
        Else
            NumericUpDownLimit.Value = NumericUpDownLimit.Minimum
        End If
        If RadioButtonCash.Checked Then
            SetLimitIncrement(ApplicationModel.GetSymbolDecimalPlaces(mProduct))
        End If
    End Sub

    ''' <summary>
    ''' Shows the limit in both button captions, formatted for the current product.
    ''' </summary>
    Private Sub NumericUpDownLimit_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles NumericUpDownLimit.ValueChanged
        Try
            ButtonSell.Text = mSellAt + "  " + FormatPrice(CDbl(NumericUpDownLimit.Value), mProduct, False)
            ButtonBuy.Text = mBuyAt + "  " + FormatPrice(CDbl(NumericUpDownLimit.Value), mProduct, False)
        Catch ex As Exception
            mMsgBox.ErrorMsg(ex)
        End Try
    End Sub

    Private Sub cboExpiry_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboExpiry.SelectedIndexChanged
        Try
            mResetBuySellButtons = True
            Dim price As ICompanyPrices
            price = ptApplication.GetCurrentPrice(mProduct)
            If Not price Is Nothing Then
                OnFormUpdatePrice(price)
            End If

        Catch ex As Exception
            mMsgBox.ErrorMsg(ex)
        End Try

    End Sub

    ''' <summary>
    ''' Parses the raw text on each key release, so the captions follow typing before the spinner
    ''' commits its Value.
    ''' </summary>
    Private Sub NumericUpDownLimit_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles NumericUpDownLimit.KeyUp
        Dim value As Double
        Dim valueTxt As String
        value = StrToDouble(NumericUpDownLimit.Text)
        valueTxt = "  " + FormatPrice(value, mProduct, False)
        ButtonSell.Text = mSellAt + valueTxt
        ButtonBuy.Text = mBuyAt + valueTxt
    End Sub

    ''' <summary>
    ''' Refreshes prices each time the form is shown and focuses the button that matches the alert's
    ''' buy or sell side.
    ''' </summary>
    Private Sub PTFormAlert_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.VisibleChanged
        If Me.Visible Then
            If mProduct <> "" Then
                Dim price As ICompanyPrices
                price = ptApplication.GetCurrentPrice(mProduct)
                If Not price Is Nothing Then
                    OnFormUpdatePrice(price)
                End If
            End If
            If Alert.isBuy Then
                ButtonBuy.Focus()
            Else
                ButtonSell.Focus()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Lets OnFormUpdatePriceCore marshal UpdateExpiry onto the UI thread.
    ''' </summary>
    Private Delegate Sub UpdateExpiryDelegate()


End Class
End Namespace
