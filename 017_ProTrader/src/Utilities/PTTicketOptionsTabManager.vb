' Drives the options tab of an order ticket: it keeps the tab's view model (expiry list, call/put
' side, strike range, prices and cost summary) in step with the host ticket form and the option
' price grid. Expiry and strike edits, call/put clicks and product changes each lead to a fresh
' option quote row lookup, which sets the strike limits and yields the bid/ask shown on the buy
' and sell buttons. The current quote row and option quote are cached in public fields, and these
' are reused by fill-price and "no offer" queries. Close and cancel tickets follow a narrower
' path. Side, strike and expiry come from the open position and cannot be edited, and whether the
' ticket counts as an option can be frozen through IsCloseCancelOnOption once the order is
' processed. Event handlers are attached in the constructors and detached in Close, so Close must
' run before the manager is discarded.
Imports BridgeTraderInterfaces
Imports FxBPricesInterfaces
Imports ProTrader.Base
Imports ProTrader.Forms
Imports PTPresentation.ViewModels
Imports ProTrader.Main.Main
Imports ProTrader.Utilities
Imports Models
Imports Models.Application

Namespace Utilities
''' <summary>
''' Tab manager for option tickets, built on the shared ticket-tab behaviour of PTTicketTabManager.
''' </summary>
Public Class PTTicketOptionsTabManager
    Inherits PTTicketTabManager


    ''' <summary>
    ''' The base view model cast to the options-tab type. Both constructors set it before any
    ''' handler can run.
    ''' </summary>
    Private viewModel As OrderTicketOptionsTabViewModel
    ''' <summary>
    ''' Last quote built for a Limit order on the call side. The next Limit quote for calls reuses
    ''' its bid and offer ticks. UpdateOnProductChange clears it.
    ''' </summary>
    Private currentCallQuote As IQuote = Nothing
    ''' <summary>
    ''' Put-side counterpart of currentCallQuote, used the same way.
    ''' </summary>
    Private currentPutQuote As IQuote = Nothing
    ''' <summary>
    ''' Option quote row for the product and the selected expiry. It is refreshed by UpdateStrike,
    ''' GetBidAndAskFromStrike, GetDisplayedFillPriceCore and ValidateOptionSupport, and read by
    ''' thereIsNoOfferThisExpiry.
    ''' </summary>
    Public mOptionQuoteRow As ProTrader.Base.PTOptionQuoteRow
    ''' <summary>
    ''' Option quote for the current side and strike, as last read when a price was fetched.
    ''' </summary>
    Public mOptionQuote As FxBPricesInterfaces.IOptionQuote

    ''' <summary>
    ''' Sentinel fill price. GetDisplayedFillPriceCore returns it when no option values were found,
    ''' and GetDisplayedFillPrice turns it into the invalidStrike flag.
    ''' </summary>
    Private Const INVALID_STRIKE As Double = -99
    ''' <summary>
    ''' Answer IsOption gives for close and cancel tickets after the order is processed. Until then
    ''' the open position is read directly.
    ''' </summary>
    Private mIsCloseCancelOnOption As Boolean = False
    ''' <summary>
    ''' Backs ClearSummariesOnError. Nothing in this class sets it, so it stays False.
    ''' </summary>
    Private _ClearSummariesOnError As Boolean = False

    ''' <summary>
    ''' Constructor that also listens to ticket-wide events: strategy, order ticket, price-in type
    ''' and dealable request. OrderTicketChanged is routed to two handlers. The public constructor
    ''' listens only to the tab's own events.
    ''' </summary>
    Protected Sub New(ByRef alltabsViewModel As TicketViewModel, tab As TicketViewModel.Tabs, ByRef formOrderTicketHost As PTFormOrderTicketView)
        MyBase.New(alltabsViewModel, tab, formOrderTicketHost)

        ' The cast assumes the base class built an OrderTicketOptionsTabViewModel for this tab.
        ' Any other type throws here.
        viewModel = CType(baseViewModel, OrderTicketOptionsTabViewModel)

        AddHandler tktViewModel.StrategyChanged, AddressOf StrategyChanged
        AddHandler tktViewModel.OrderTicketChanged, AddressOf OrderTicketChanged
        AddHandler tktViewModel.OrderTicketChanged, AddressOf DealableRequestChanged
        AddHandler tktViewModel.PriceInTypeChanged, AddressOf PriceInTypeChanged
        AddHandler tktViewModel.DealableRequestChanged, AddressOf DealableRequestChanged


        AddHandler viewModel.ExpiriesSelectionChanged, AddressOf ExpiriesSelectionChanged
        AddHandler viewModel.StrikeValueChanged, AddressOf UpDownStrikeValueChanged
        AddHandler viewModel.CallRadioButtonClicked, AddressOf CallRadioButtonClicked
        AddHandler viewModel.PutRadioButtonClicked, AddressOf PutRadioButtonClicked

    End Sub

    ''' <summary>
    ''' Constructor for a ticket with no explicit tab. It passes Nothing as the tab to the base and
    ''' subscribes only to the tab view model's expiry, strike and call/put events.
    ''' </summary>
    Public Sub New(ByRef alltabsViewModel As TicketViewModel, ByRef formOrderTicketHost As PTFormOrderTicketView)
        MyBase.New(alltabsViewModel, Nothing, formOrderTicketHost)

        viewModel = CType(baseViewModel, OrderTicketOptionsTabViewModel)

        AddHandler viewModel.ExpiriesSelectionChanged, AddressOf ExpiriesSelectionChanged
        AddHandler viewModel.StrikeValueChanged, AddressOf UpDownStrikeValueChanged
        AddHandler viewModel.CallRadioButtonClicked, AddressOf CallRadioButtonClicked
        AddHandler viewModel.PutRadioButtonClicked, AddressOf PutRadioButtonClicked

    End Sub

    ''' <summary>
    ''' Detaches every handler either constructor may have attached. Removing a handler that was
    ''' never added is a no-op for .NET events, so both construction paths are covered.
    ''' </summary>
    Public Overrides Sub Close()
        MyBase.Close()

        RemoveHandler tktViewModel.StrategyChanged, AddressOf StrategyChanged
        RemoveHandler tktViewModel.OrderTicketChanged, AddressOf OrderTicketChanged
        RemoveHandler tktViewModel.OrderTicketChanged, AddressOf DealableRequestChanged
        RemoveHandler tktViewModel.PriceInTypeChanged, AddressOf PriceInTypeChanged
        RemoveHandler tktViewModel.DealableRequestChanged, AddressOf DealableRequestChanged
        RemoveHandler viewModel.ExpiriesSelectionChanged, AddressOf ExpiriesSelectionChanged
        RemoveHandler viewModel.StrikeValueChanged, AddressOf UpDownStrikeValueChanged
        RemoveHandler viewModel.CallRadioButtonClicked, AddressOf CallRadioButtonClicked
        RemoveHandler viewModel.PutRadioButtonClicked, AddressOf PutRadioButtonClicked
    End Sub

    ''' <summary>
    ''' Rebuilds localized expiry and strike display after a language switch. The expiry and strike
    ''' handlers are detached first, so the rebuild does not trigger strike or price refreshes, and
    ''' they are reattached at the end.
    ''' </summary>
    Public Overrides Sub UpdateLanguage()
        RemoveHandler viewModel.ExpiriesSelectionChanged, AddressOf ExpiriesSelectionChanged
        RemoveHandler viewModel.StrikeValueChanged, AddressOf UpDownStrikeValueChanged
        MyBase.UpdateLanguage()

        If Not String.IsNullOrEmpty(formOrderTicketView.Product) Then
            'Expiry Date
            Dim optionExpirySelectedIndex As Integer = viewModel.OptionsExpirySelectedIndex

            ' The selection is cleared before the list is replaced and restored afterwards by
            ' index. This assumes the rebuilt list keeps the same order of expiries.
            viewModel.OptionsExpirySelectedIndex = -1

            ' The expiry list is fetched again from the application, so its display strings use
            ' the new language.
            viewModel.UpdateExpiries(Main.ptApplication.ExpiryList(formOrderTicketView.Product))

            viewModel.OptionsExpirySelectedIndex = optionExpirySelectedIndex

            viewModel.ExpiryText = GetSelectedDisplayText()

            'Strike Value
            Dim strikeValue As Decimal = viewModel.OptionsStrike

            ' The strike is moved one increment away from its value and then set back, so the
            ' value really changes and the control redraws in the new culture. It steps down when
            ' already at the maximum, to stay inside the range. Example: strike 1.1000, increment
            ' 0.0050 and maximum 2 gives 1.1050, then 1.1000 again.
            If viewModel.OptionsStrike < viewModel.OptionsStrikeMaximum Then
                viewModel.OptionsStrike = strikeValue + viewModel.OptionsStrikeIncrement
            Else
                viewModel.OptionsStrike = strikeValue - viewModel.OptionsStrikeIncrement
            End If

            viewModel.OptionsStrike = strikeValue
        End If

        AddHandler viewModel.ExpiriesSelectionChanged, AddressOf ExpiriesSelectionChanged
        AddHandler viewModel.StrikeValueChanged, AddressOf UpDownStrikeValueChanged
    End Sub

#Region "Initialize"

    ''' <summary>
    ''' Sets up the tab on first show, after the base initialisation. The order is: load expiries,
    ''' pick the call/put side, then either lock the inputs to the open position (close/cancel) or
    ''' select the expiry matching the ticket's tenor, and finally apply any known strike.
    ''' </summary>
    Protected Overrides Sub InitializeCore()
        MyBase.InitializeCore()

        UpdateExpiry()

        Dim operationType As PTOrderOperationType = formOrderTicketView.OperationType

        Select Case (operationType)

            ' On close and cancel the side comes from the open position's isPut flag. For other
            ' operations it comes from the ticket's option type, and anything other than
            ' CALL_VANILLA becomes a put.
            Case PTOrderOperationType.OrderEntry_CloseTrade, PTOrderOperationType.OrderEntry_CancelTrade
                If CType(formOrderTicketView.OpenPosition, IBTPosition).isPut Then
                    viewModel.PTOptionSide = BridgeTraderOptionType.PUT
                Else
                    viewModel.PTOptionSide = BridgeTraderOptionType.Call
                End If
            Case Else
                If formOrderTicketView.OptionType = FxBPricesInterfaces.fxbOptionType.CALL_VANILLA Then
                    viewModel.PTOptionSide = BridgeTraderOptionType.Call
                Else
                    viewModel.PTOptionSide = BridgeTraderOptionType.PUT
                End If
        End Select


        ' Close and cancel trade against an existing position, so strike and side cannot be
        ' edited.
        If operationType = PTOrderOperationType.OrderEntry_CloseTrade _
            Or operationType = PTOrderOperationType.OrderEntry_CancelTrade Then
            viewModel.IsOptionsStrikeEnabled = False
            viewModel.IsPutRadioButtonEnabled = False
            viewModel.IsCallRadioButtonEnabled = False


            ' A MinValue expiration date marks a position with no expiry. In that case the expiry
            ' selection is cleared.
            If CType(formOrderTicketView.OpenPosition, IBTPosition).ExpirationDate <> DateTime.MinValue Then
                Dim expDate As DateTime = CType(formOrderTicketView.OpenPosition, IBTPosition).ExpirationDate

                Dim expiry As New ExpiryDisplay
                expiry.tenor = formOrderTicketView.Tenor
                ' The expiry date comes from the open position. The list holds just this one
                ' expiry.
                expiry.expiryDate = expDate
                expiry.expiryDateString = DateTimeToStr(expiry.expiryDate, ProTrader.Main.Main.Strings.GetValue("other.format.option.sheet.date.pattern"))

                Dim expiryListItem As New PTListItem(Of ExpiryDisplay)(expiry, expiry.expiryDateString)

                Dim expiryList As List(Of PTListItem(Of ExpiryDisplay)) = New List(Of PTListItem(Of ExpiryDisplay))
                expiryList.Add(expiryListItem)

                viewModel.UpdateExpiries(expiryList)

                If expiryList.Count > 0 Then
                    viewModel.OptionsExpirySelectedIndex = 0

                    viewModel.ExpiryText = expiryList(0).display
                End If
            Else
                viewModel.OptionsExpirySelectedIndex = -1
            End If
        Else
            ' With a tenor on the ticket, the first expiry whose tenor matches is selected. If
            ' none matches, the current selection is left as it is. Without a tenor, the first
            ' expiry is selected.
            If formOrderTicketView.Tenor <> "" Then
                If viewModel.OptionsExpiriesCollection IsNot Nothing Then
                    For i As Integer = 0 To viewModel.OptionsExpiriesCollection.Count - 1 Step 1
                        Dim listitem As PTListItem(Of ExpiryDisplay) = viewModel.OptionsExpiriesCollection(i)
                        Dim tenor_valueObject As ExpiryDisplay = Nothing

                        If listitem IsNot Nothing Then
                            tenor_valueObject = listitem.valueObject
                            If tenor_valueObject IsNot Nothing AndAlso tenor_valueObject.tenor = formOrderTicketView.Tenor Then
                                viewModel.OptionsExpirySelectedIndex = i
                                viewModel.ExpiryText = listitem.display
                                Exit For
                            End If
                        End If
                    Next
                End If
            Else
                If viewModel.OptionsExpiriesCollection IsNot Nothing AndAlso viewModel.OptionsExpiriesCollection.Count > 0 Then
                    viewModel.OptionsExpirySelectedIndex = 0
                    viewModel.ExpiryText = GetSelectedDisplayText()
                End If
            End If

        End If

        ' An open position overrides the ticket's strike. The strike is copied to the view model
        ' only when positive, so 0 keeps the control's current value.
        If formOrderTicketView.OpenPosition IsNot Nothing Then
            formOrderTicketView.Strike = CType(formOrderTicketView.OpenPosition, IBTPosition).Strike
        End If

        If formOrderTicketView.Strike > 0 Then
            viewModel.OptionsStrike = formOrderTicketView.Strike
        End If
    End Sub

#End Region

    ''' <summary>
    ''' Hook for subclasses. Nothing happens here.
    ''' </summary>
    Public Overridable Sub StrategyChanged(sender As Object, e As System.EventArgs)
    End Sub

    Public Overridable Sub OrderTicketChanged(sender As Object, e As System.EventArgs)
    End Sub

    Public Overridable Sub DealableRequestChanged(sender As Object, e As System.EventArgs)

    End Sub


    Public Overridable Sub PriceInTypeChanged(sender As Object, e As System.EventArgs)

    End Sub

    ''' <summary>
    ''' Switching to this tab refreshes the price in options mode and then replays the click for the
    ''' current side, which refreshes price, commission, buttons and cost summary. Any side other
    ''' than Call is forced to PUT first.
    ''' </summary>
    Protected Overrides Sub SetTabMode()
        SetOptionsMode()

        If viewModel.PTOptionSide = BridgeTraderOptionType.Call Then
            CallRadioButtonClicked(Me, New EventArgs())
        Else
            viewModel.PTOptionSide = BridgeTraderOptionType.PUT
            PutRadioButtonClicked(Me, New EventArgs)
        End If

    End Sub

    ''' <summary>
    ''' Cost summary is updated only while the options tab is selected and the multi-leg ticket is
    ''' off. The multiLegEnabled local is always True, so the UseMultiLegTicket setting alone
    ''' decides the second check.
    ''' </summary>
    Protected Overrides Function CanUpdateCostSummary() As Boolean
        Dim multiLegEnabled As Boolean = True

        If tktViewModel.SelectedTab <> TicketViewModel.Tabs.OPTIONS_TAB Then Return False
        If Main.ptApplication.UseMultiLegTicket And multiLegEnabled Then Return False

        Return True
    End Function


    ''' <summary>
    ''' Fills the cost-summary header. The strike is formatted to the strike control's decimal
    ''' places; for example 4 places builds the pattern "0.0000", so 1.1 shows as "1.1000".
    ''' </summary>
    Protected Overrides Sub UpdateCostSummaryHeader(ByVal lotSize As Long, ByVal bidCost As Decimal, ByVal askCost As Decimal)


        viewModel.CostSummarySymbolName = Main.ptApplication.GetSymbolName(Nothing, formOrderTicketView.Product)

        viewModel.CostSummaryLotSize = viewModel.LotSize.ToString

        Dim strikeDecimalsBuilder As New System.Text.StringBuilder("0.")

        For i As Integer = 1 To viewModel.OptionsStrikeDecimalPlaces
            strikeDecimalsBuilder.Append("0")
        Next

        viewModel.CostSummaryStrikeValue = viewModel.OptionsStrike.ToString(strikeDecimalsBuilder.ToString)

        viewModel.CostSummaryExpirationDate = GetSelectedExpiryDateString()

        viewModel.CostSummaryBidPremium = String.Format(PTTicketTabManager.CostSummaryPriceFormatString, bidCost)
        viewModel.CostSummaryAskPremium = String.Format(PTTicketTabManager.CostSummaryPriceFormatString, askCost)
    End Sub

    Protected Overrides Sub ClearBidMargin()
        ClearBidSummary()
    End Sub

    Protected Overrides Sub ClearAskMargin()
        ClearAskSummary()
    End Sub

    ''' <summary>
    ''' Returns the expiry display text, or an empty string when it is Nothing or empty.
    ''' </summary>
    Private Function GetSelectedExpiryDateString() As String

        If (viewModel.ExpiryText IsNot Nothing) AndAlso (viewModel.ExpiryText.Length > 0) Then
            Return viewModel.ExpiryText
        Else
            Return String.Empty
        End If

    End Function

    Protected Overrides Sub ClearBidCostSummaryHeader()
        viewModel.CostSummaryBidPremium = String.Empty
    End Sub

    Protected Overrides Sub ClearAskCostSummaryHeader()
        viewModel.CostSummaryAskPremium = String.Empty
    End Sub

    ''' <summary>
    ''' For the strike control, the minimum is set to one increment so the strike cannot step down
    ''' to zero or below. Example: increment 0.0050 gives a minimum of 0.0050. Other controls use
    ''' the base handling.
    ''' </summary>
    Protected Overrides Sub SetLimitIncrementCore(decimalPlaces As Integer, numUpDownType As UpDownControlType, increment As Decimal)
        If numUpDownType = UpDownControlType.Strike Then
            viewModel.OptionsStrikeDecimalPlaces = decimalPlaces
            viewModel.OptionsStrikeIncrement = increment
            viewModel.OptionsStrikeMinimum = increment
        Else
            MyBase.SetLimitIncrementCore(decimalPlaces, numUpDownType, increment)
        End If
    End Sub

#Region "Number Control"

    ''' <summary>
    ''' After the base recomputes the quantity, expiry visibility and strike limits are checked
    ''' again, because both depend on quantity through configuration thresholds. Both are skipped
    ''' while no product is set.
    ''' </summary>
    Public Overrides Sub UpdateTotalQty()
        MyBase.UpdateTotalQty()

        If formOrderTicketView.Product.Length >= 1 Then
            'when lot size changes we need to validate the expiry size
            ValidateExpirySize()
            formOrderTicketView.UpdateStrikesOnConfigChange()
        End If
    End Sub

    ''' <summary>
    ''' Reads the account's CUSTOM_EXPIRY_SIZE setting; 0 when it is missing.
    ''' </summary>
    Public Sub ValidateExpirySize()
        Dim expirySize As Integer = formOrderTicketView.GetIntConfigurationValue(AccountNumber, "PRODUCT_SETTINGS", "CUSTOM_EXPIRY_SIZE", 0)
        ValidateExpirySizeCore(expirySize)
    End Sub

    Protected Overridable Sub ValidateExpirySizeCore(expirySize As Integer)
        ValidateVMExpirySize(expirySize, GetTotalQuantity, viewModel)
    End Sub

    ''' <summary>
    ''' The custom expiry picker is shown only when a positive expiry size is configured, the
    ''' quantity reaches it, and the ticket is not closing a trade. Example: size 5 with quantity 10
    ''' shows it, while size 0 never does.
    ''' </summary>
    Protected Sub ValidateVMExpirySize(expirySize As Integer, qty As Long, optionVM As OrderTicketOptionsTabViewModel)
        Dim rightQty As Boolean = (expirySize > 0 AndAlso (qty >= expirySize))
        Dim canShowExpiry As Boolean = rightQty And formOrderTicketView.OperationType <> PTOrderOperationType.OrderEntry_CloseTrade

        optionVM.SetExpiryVisibility(canShowExpiry)
    End Sub

#End Region

#Region "Update UI"

    ''' <summary>
    ''' Acts only when an expiry is selected or expiry text was typed. Strikes are re-derived for
    ''' the new expiry, and then the order-type selection logic runs again.
    ''' </summary>
    Private Sub ExpiriesSelectionChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        If viewModel.OptionsExpirySelectedIndex > -1 Or viewModel.ExpiryText <> "" Then

            formOrderTicketView.UpdateStrikesOnConfigChange()
            OnOrderTypeSelectionChanged(Me, New System.EventArgs)

        End If
    End Sub

    ''' <summary>
    ''' A strike change reprices the ticket and then re-runs the order-type selection logic.
    ''' </summary>
    Private Sub UpDownStrikeValueChanged(sender As Object, e As System.EventArgs)
        formOrderTicketView.UpdatePrice(Nothing, False, True)

        OnOrderTypeSelectionChanged(Me, New System.EventArgs)
    End Sub

    Protected Sub CallRadioButtonClicked(sender As Object, e As System.EventArgs)
        RadioButtonCallOrPut()
    End Sub

    Protected Sub PutRadioButtonClicked(sender As Object, e As System.EventArgs)
        RadioButtonCallOrPut()
    End Sub

    ''' <summary>
    ''' Shared by both side buttons, since the side itself lives in viewModel.PTOptionSide.
    ''' UpdateStrikeParam is raised before repricing. Repricing happens only when a product is set,
    ''' but commission, button state and cost summary are refreshed in every case.
    ''' </summary>
    Private Sub RadioButtonCallOrPut()
        formOrderTicketView.UpdateStrikeParam = True
        If (formOrderTicketView.Product <> "") Then
            formOrderTicketView.UpdatePrice(Nothing, False, True)
            OnOrderTypeSelectionChanged(Me, New System.EventArgs)
        End If

        formOrderTicketView.SetCommission()
        formOrderTicketView.BuySellButtonEnabled()

        ' The flag is cleared before UpdateCostSummary is called.
        CostSummaryMarginUpdateOnPriceUpdate = False
        UpdateCostSummary()

    End Sub


#End Region

#Region "Option Update"

    ''' <summary>
    ''' Raises UpdateStrikeParam before UpdatePrice.
    ''' </summary>
    Protected Sub SetOptionsMode()
        formOrderTicketView.UpdateStrikeParam = True
        UpdatePrice()
    End Sub


    ''' <summary>
    ''' Loads the product's expiries and selects the first one. Nothing is changed for close trades,
    ''' or when the product has no current price.
    ''' </summary>
    Public Sub UpdateExpiry()
        If formOrderTicketView.OperationType = PTOrderOperationType.OrderEntry_CloseTrade Then
            Exit Sub
            'else we get many expiries for cancel & close options orders.
        End If
        If Main.ptApplication.GetCurrentPrice(formOrderTicketView.Product) Is Nothing Then Exit Sub

        Dim expiryList As List(Of PTListItem(Of ExpiryDisplay)) = Main.ptApplication.ExpiryList(formOrderTicketView.Product)

        viewModel.UpdateExpiries(expiryList)

        viewModel.OptionsExpirySelectedIndex = 0 'First only expiry selected
        viewModel.ExpiryText = GetSelectedDisplayText()

    End Sub

    ''' <summary>
    ''' The base quote refresh is routed to the options-specific version.
    ''' </summary>
    Protected Overrides Sub UpdateTabQuote()
        UpdateOptionsTabQuote()
    End Sub

    ''' <summary>
    ''' Rebuilds the tab's quote and the sell/buy button prices from the option grid. It stops early
    ''' for multi-leg tickets, when another tab is selected, when options are not supported, or when
    ''' the price feed's symbol differs from the ticket product. Any exception is logged and the
    ''' view is left as it was.
    ''' </summary>
    Public Overridable Sub UpdateOptionsTabQuote()
        Dim multiLegEnabled As Boolean = True
        Try

            If Main.ptApplication.UseMultiLegTicket And multiLegEnabled Then Exit Sub
            If tktViewModel.SelectedTab <> TicketViewModel.Tabs.OPTIONS_TAB Then Exit Sub
            If Not ValidateOptionSupport() Then Exit Sub

            Dim compPrices As ICompanyPrices = Main.ptApplication.GetCurrentPrice(formOrderTicketView.Product)

            If compPrices IsNot Nothing Then

                If compPrices.Prices.Symbol <> formOrderTicketView.Product Then Exit Sub

                Dim bid As PriceTick = Nothing
                Dim ask As PriceTick = Nothing

                Dim bidPrice, askPrice As Double

                ' The bid/ask comes from GetBidAndAskFromStrike for the current expiry, side and
                ' strike. When the quote row cannot be obtained, both are NaN.
                GetCurrentPrice(bidPrice, askPrice)

                Dim currentOrderType As BridgeTraderOrderType = viewModel.SelectedOrderType.valueObject

                ' For Limit orders the previous quote for the same side supplies the prior bid and
                ' offer ticks. These are passed into the new price ticks and the result is cached
                ' for that side. Other order types build ticks with PriceDirection.Unknown and
                ' cache nothing.
                If currentOrderType = BridgeTraderOrderType.Limit Then
                    Dim currentQuote As IQuote

                    If viewModel.PTOptionSide = BridgeTraderOptionType.Call Then
                        currentQuote = Me.currentCallQuote
                    Else
                        currentQuote = Me.currentPutQuote
                    End If

                    If currentQuote IsNot Nothing Then
                        bid = currentQuote.Bid
                        ask = currentQuote.Offer
                    End If
                End If

                Dim symbol As String = compPrices.Prices.Symbol

                ' FindName reads SearchSymbol, so this has to be set before the instrument lookup.
                formOrderTicketView.SearchSymbol = symbol

                Dim foundInstrument As Instrument = formOrderTicketView.Instruments.ToList().Find(New Predicate(Of Instrument)(AddressOf formOrderTicketView.FindName))

                If foundInstrument IsNot Nothing Then
                    Dim request As IQuoteRequest = QuoteRequestFactory.ToBuilder(viewModel.LotSize).Build(foundInstrument)

                    If currentOrderType = BridgeTraderOrderType.Limit Then
                        Dim level1 As New Models.PriceTick(bidPrice, bid)
                        Dim level2 As New Models.PriceTick(askPrice, ask)

                        Dim quoteBuilder As Models.QuoteFactory.Builder = Models.QuoteFactory.ToBuilder(level1, level2)

                        viewModel.Quote = quoteBuilder.Build(request)

                        If viewModel.PTOptionSide = BridgeTraderOptionType.Call Then
                            Me.currentCallQuote = viewModel.Quote
                        Else
                            Me.currentPutQuote = viewModel.Quote
                        End If
                    Else
                        Dim level1 As New Models.PriceTick(bidPrice, PriceDirection.Unknown)
                        Dim level2 As New Models.PriceTick(askPrice, PriceDirection.Unknown)

                        Dim quoteBuilder As Models.QuoteFactory.Builder = Models.QuoteFactory.ToBuilder(level1, level2)

                        viewModel.Quote = quoteBuilder.Build(request)
                    End If

                    ' An invalid bid or ask shows the localized "no bid" or "no offer" text
                    ' instead of a number. Valid prices are shown as a percentage when pricing in
                    ' volatility, and otherwise in the product's price format.
                    If Models.BaseQuote.IsBidAskValid(bidPrice) Then
                        If Main.ptApplication.PriceInVol Then
                            viewModel.SellPrice = Format.FormatPercentage(bidPrice)
                        Else
                            viewModel.SellPrice = Format.FormatPrice(bidPrice, formOrderTicketView.Product, False)
                        End If
                    Else
                        viewModel.SellPrice = mStrings.GetValue("lbl.no.bid")
                    End If

                    If Models.BaseQuote.IsBidAskValid(askPrice) Then
                        If Main.ptApplication.PriceInVol Then
                            viewModel.BuyPrice = Format.FormatPercentage(askPrice)
                        Else
                            viewModel.BuyPrice = Format.FormatPrice(askPrice, formOrderTicketView.Product, False)
                        End If
                    Else
                        viewModel.BuyPrice = mStrings.GetValue("lbl.no.offer")
                    End If
                End If
            End If
        Catch ex As Exception
            ApplicationModel.AppMsgBox.LogErrorMsg(ex)
        End Try
    End Sub


    ''' <summary>
    ''' Resets the tab for a newly chosen product. The order is: drop cached quotes, reset the
    ''' strike range to 0..max with increment 1, reload expiries, recompute quantity and order type,
    ''' then set the strike, contingent data and tab visibility. The expiry list is emptied first
    ''' except on close trades, where it holds the position's single expiry.
    ''' </summary>
    Public Overridable Sub UpdateOnProductChange(ByVal isInit As Boolean)
        currentCallQuote = Nothing
        currentPutQuote = Nothing

        viewModel.OptionsStrikeIncrement = 1
        viewModel.OptionsStrikeMaximum = mMAX_VALUE
        viewModel.OptionsStrikeMinimum = 0
        UpdateBuySellButtonText()

        If formOrderTicketView.IsFormInitialized Then

            If formOrderTicketView.OperationType <> PTOrderOperationType.OrderEntry_CloseTrade Then
                viewModel.UpdateExpiries(New List(Of PTListItem(Of ExpiryDisplay)))
            End If

            UpdateExpiry()
        End If

        UpdateTotalQty()
        ResetOrderTypeSelection()

        If formOrderTicketView.OperationType <> PTOrderOperationType.OrderEntry_CloseTrade Then
            ' On initial load with a strike already set, UpdateStrike keeps that strike and only
            ' snaps it to the grid. Otherwise it jumps to the at-the-money strike. Close trades
            ' keep the position's strike untouched.
            If isInit AndAlso formOrderTicketView.Strike > 0 Then
                UpdateStrike(False, True)
            Else
                UpdateStrike(True, True)
            End If
        End If

        ' For close and cancel tickets contingent data is set up only when the ticket is an
        ' option. All other operations always set it up.
        If formOrderTicketView.OperationType = PTOrderOperationType.OrderEntry_CloseTrade OrElse
        formOrderTicketView.OperationType = PTOrderOperationType.OrderEntry_CancelTrade Then
            If IsOption Then
                InitializeContingentData()
            End If
        Else
            InitializeContingentData()
        End If

        ValidateOptionSupport()
    End Sub

#End Region

#Region "Strike Value"

    ''' <summary>
    ''' Derives the strike limits and, when needed, the strike itself from the quote row for the
    ''' selected expiry. productChanged resets the strike to at-the-money. Otherwise an entered
    ''' strike is snapped down onto the grid that starts at the first listed strike. It ends by
    ''' matching the limit control's decimals to the strike's.
    ''' </summary>
    Public Sub UpdateStrike(ByVal productChanged As Boolean, ByVal showErrorMsg As Boolean)
        If viewModel.OptionsExpiriesCollection Is Nothing Then Exit Sub

        Dim tenor As String = viewModel.ExpiryText
        Dim compPrices As ICompanyPrices


        Dim quoteRow As ProTrader.Base.PTOptionQuoteRow = GetCurrentQuoteRow(tenor, compPrices, showErrorMsg)
        ' When no expiry resolves, the first listed expiry's text is put in the view model. The
        ' quote row is then Nothing, so the method exits on the next check.
        If tenor = "" Then
            tenor = Main.ptApplication.ExpiryList(formOrderTicketView.Product)(0).valueObject.tenor
            viewModel.ExpiryText = Main.ptApplication.ExpiryList(formOrderTicketView.Product)(0).display
        End If
        If quoteRow Is Nothing Then Exit Sub

        mOptionQuoteRow = quoteRow

        Dim optionType As fxbOptionType

        If viewModel.PTOptionSide = BridgeTraderOptionType.Call Then
            optionType = fxbOptionType.CALL_VANILLA
        Else
            optionType = fxbOptionType.PUT_VANILLA
        End If

        viewModel.OptionsStrikeIncrement = mOptionQuoteRow.strikeIncrement
        viewModel.OptionsStrikeDecimalPlaces = ApplicationModel.GetSymbolDecimalPlaces(compPrices.Prices.Symbol)

        ' Close trades keep an open 0..max range with no tooltip, because the strike is fixed by
        ' the position.
        If formOrderTicketView.OperationType = PTOrderOperationType.OrderEntry_CloseTrade Then
            viewModel.OptionsStrikeMaximum = mMAX_VALUE
            viewModel.OptionsStrikeMinimum = 0
            viewModel.OptionStrikeToolTipText = ""

        Else
            Dim optQuoteRange As IOptionQuoteRange
            optQuoteRange = PricesDataProvider.CurrentOptionQuoteRange(optionType, tenor, compPrices)

            ' Items of the quote range are read at quote-row index plus one. The first and last
            ' grid rows give the lowest and highest listed strikes.
            Dim topOptionQuote As IOptionQuote = optQuoteRange.item(mOptionQuoteRow.firstRow + 1)
            Dim botOptionQuote As IOptionQuote = optQuoteRange.item(mOptionQuoteRow.lastRow + 1)

            Dim firstStrikePrice As Decimal = CType(topOptionQuote.StrikePrice, Decimal)
            Dim lastStrikePrice As Decimal = CType(botOptionQuote.StrikePrice, Decimal)

            Dim tooltip As String = mStrings.GetValue("ttip.flex.strikes.allowed")

            If productChanged Then
                viewModel.OptionsStrike = CType(optQuoteRange.item(optQuoteRange.AtTheMoneyIndex).StrikePrice, Decimal)
            Else
                ' Snapping example: first strike 1.1000, increment 0.0050, entered 1.1123. diff is
                ' 0.0123 and the remainder is 0.0023, so ticks = Floor(2.46) = 2 and the strike
                ' becomes 1.1100. A strike already on the grid is left alone. A non-positive
                ' increment falls back to at-the-money.
                If viewModel.OptionsStrikeIncrement > 0 Then

                    Dim diff As Decimal = viewModel.OptionsStrike - firstStrikePrice

                    Dim divis As Decimal = diff Mod viewModel.OptionsStrikeIncrement

                    If (divis <> 0) Then

                        'Truncate to least price slot less than what was entered
                        Dim ticks As Integer = CInt(System.Math.Floor(diff / viewModel.OptionsStrikeIncrement))

                        viewModel.OptionsStrike = firstStrikePrice + ticks * viewModel.OptionsStrikeIncrement

                    End If
                Else
                    viewModel.OptionsStrike = CType(optQuoteRange.item(optQuoteRange.AtTheMoneyIndex).StrikePrice, Decimal)
                End If
            End If

            formOrderTicketView.Strike = viewModel.OptionsStrike

            ' Configuration is read for the ticket's person number when it is numeric, and for the
            ' logged-in user ID otherwise.
            Dim accNum As Integer = -1
            If IsNumeric(formOrderTicketView.PersonNumber) Then
                accNum = CInt(formOrderTicketView.PersonNumber)
            Else
                accNum = CInt(Main.ptApplication.bridgeTrader.UserID)
            End If

            Dim anyStrikeValid As Integer = formOrderTicketView.GetIntConfigurationValue(accNum, "PRODUCT_SETTINGS", "ANY_STRIKE_PRICE_VALID", 0)

            ' ANY_STRIKE_PRICE_VALID is a quantity threshold. When it is 0 or below, or the
            ' quantity is under it, the strike is confined to the listed range and the tooltip
            ' shows "first -> last". Example: threshold 10 and quantity 5 confines it, while
            ' quantity 10 frees it to 0..max with the generic tooltip.
            If (anyStrikeValid <= 0) OrElse (GetTotalQuantity() < anyStrikeValid) Then

                viewModel.OptionsStrikeMinimum = firstStrikePrice
                viewModel.OptionsStrikeMaximum = lastStrikePrice

                tooltip = Format.FormatPrice(CDbl(firstStrikePrice), formOrderTicketView.Product, False) & " -> " & Format.FormatPrice(CDbl(lastStrikePrice), formOrderTicketView.Product, False)
            Else
                viewModel.OptionsStrikeMinimum = 0.0
                viewModel.OptionsStrikeMaximum = mMAX_VALUE
            End If

            viewModel.OptionStrikeToolTipText = String.Format("[{0}]", tooltip)

        End If

        SetLimitIncrement(viewModel.OptionsStrikeDecimalPlaces, UpDownControlType.Limit)

    End Sub

    ''' <summary>
    ''' Writes the option bid and ask for the selected expiry, current side and strike into bid and
    ''' ask. Both become NaN when the quote row or its price data cannot be read, and also when
    ''' tenor or strike information is missing on tickets that are not closes. It returns without
    ''' touching them when no expiry resolves or multi-leg is on. It also refreshes mOptionQuoteRow
    ''' and mOptionQuote.
    ''' </summary>
    Public Overridable Sub GetBidAndAskFromStrike(ByRef compPrices As ICompanyPrices, ByRef bid As Double, ByRef ask As Double)
        Dim tenor As String = String.Empty
        tenor = Me.GetSelectedExpiryDate
        If Not String.IsNullOrEmpty(tenor) Then
            If Main.ptApplication.UseMultiLegTicket Then Exit Sub

            Dim optionType As fxbOptionType

            Try
                mOptionQuoteRow = PricesDataProvider.CurrentPTOptionQuoteRow(tenor, compPrices)
            Catch ex As Exception
                ask = Double.NaN
                bid = Double.NaN
                Exit Sub
            End Try

            If viewModel.PTOptionSide = BridgeTraderOptionType.Call Then
                optionType = fxbOptionType.CALL_VANILLA
            Else
                optionType = fxbOptionType.PUT_VANILLA
            End If

            Dim optionQuote As FxBPricesInterfaces.IOptionQuote = mOptionQuoteRow.GetOptionQuote(optionType, CDbl(viewModel.OptionsStrike), formOrderTicketView.OpenPosition, False, DateTime.MinValue)
            mOptionQuote = optionQuote
            Dim status As FxBPricesInterfaces.PriceDataStatus = optionQuote.Status

            If (formOrderTicketView.OperationType <> PTOrderOperationType.OrderEntry_CloseTrade) _
                And ((status = FxBPricesInterfaces.PriceDataStatus.CannotGetPriceTenorInfo) Or (status = FxBPricesInterfaces.PriceDataStatus.CannotGetPriceStrikeInfo)) Then
                ask = Double.NaN
                bid = Double.NaN
            Else

                Try
                    ask = optionQuote.PriceData(PriceValueTypes.ValueIndex_ASK)
                    bid = optionQuote.PriceData(PriceValueTypes.ValueIndex_BID)

                    ' Expiry text of 1 to 5 characters is taken as a tenor code. It is replaced by
                    ' the quote's real expiration date, and the date picker is updated to match.
                    If tenor.Length >= 1 And tenor.Length < 6 Then
                        'set option expiration date to nearest valid option expiry date.
                        viewModel.ExpiryText = DateTimeToStr(optionQuote.ExpirationDate, ProTrader.Main.Main.Strings.GetValue("other.format.option.sheet.date.pattern"))
                        viewModel.DatePickerText = viewModel.ExpiryText
                    End If
                    ' When pricing in volatility, the prices are replaced by the trader volatility
                    ' of the first depth entry on each side. This relies on the quote being the
                    ' concrete COptionQuote, and a failed cast or an empty depth ends in the NaN
                    ' branch.
                    If Main.ptApplication.PriceInVol Then
                        ask = CType(CType(optionQuote, FxBPrices.COptionQuote).OptionDepth(PriceValueTypes.ValueIndex_ASK), List(Of FxBPrices.COptionQuote.accountOptionDataCache))(0).volatility.Trader
                        bid = CType(CType(optionQuote, FxBPrices.COptionQuote).OptionDepth(PriceValueTypes.ValueIndex_BID), List(Of FxBPrices.COptionQuote.accountOptionDataCache))(0).volatility.Trader
                    End If
                Catch ex As Exception
                    ask = Double.NaN
                    bid = Double.NaN
                End Try
            End If
        End If
    End Sub

    ''' <summary>The option's bid and ask for the selected expiry, side and strike.</summary>
    Private Sub GetCurrentPrice(ByVal orderType As BridgeTraderOrderType, ByRef bidPrice As Double, ByRef askPrice As Double)
        Dim compPrices As ICompanyPrices = Main.ptApplication.GetCurrentPrice(formOrderTicketView.Product)
        If compPrices IsNot Nothing Then GetBidAndAskFromStrike(compPrices, bidPrice, askPrice)
    End Sub

    ''' <summary>
    ''' Uses the order type currently selected in the view model.
    ''' </summary>
    Private Sub GetCurrentPrice(ByRef bidPrice As Double, ByRef askPrice As Double)
        GetCurrentPrice(viewModel.SelectedOrderType.valueObject, bidPrice, askPrice)
    End Sub

    ''' <summary>
    ''' Returns the option's ask for a buy or its bid for a sell, rounded for the product. Negative
    ''' prices are raised to 0. INVALID_STRIKE is returned when the quote row or the option values
    ''' are unavailable. An empty product returns 0.
    ''' </summary>
    Protected Overrides Function GetDisplayedFillPriceCore(isBuy As Boolean) As Double

        Dim outPrice As Double = INVALID_STRIKE
        If formOrderTicketView.Product = "" Then Return 0

        Dim compPrices As FxBPricesInterfaces.ICompanyPrices
        Dim tenor As String = ""
        Dim quoteRow As ProTrader.Base.PTOptionQuoteRow
        Dim bid As Double
        Dim ask As Double

        quoteRow = GetCurrentQuoteRow(tenor, compPrices, True)
        ' Without a quote row, the first listed expiry is put in the view model, and the price
        ' stays at INVALID_STRIKE.
        If quoteRow Is Nothing Then
            tenor = Main.ptApplication.ExpiryList(formOrderTicketView.Product)(0).valueObject.tenor
            viewModel.ExpiryText = Main.ptApplication.ExpiryList(formOrderTicketView.Product)(0).display
        End If
        mOptionQuoteRow = quoteRow

        Dim optionType As fxbOptionType
        If viewModel.PTOptionSide = BridgeTraderOptionType.PUT Then
            optionType = fxbOptionType.PUT_VANILLA
        Else
            optionType = fxbOptionType.CALL_VANILLA
        End If

        If mOptionQuoteRow IsNot Nothing Then
            If mOptionQuoteRow.GetOptionValues(CDbl(viewModel.OptionsStrike), ask, bid, optionType, formOrderTicketView.OpenPosition, False, DateTime.MinValue) Then
                If isBuy Then
                    outPrice = ask
                Else
                    outPrice = bid
                End If

                If outPrice < 0 Then
                    outPrice = 0.0
                End If
            End If

            mOptionQuote = mOptionQuoteRow.GetOptionQuote(optionType, CDbl(viewModel.OptionsStrike), formOrderTicketView.OpenPosition, False, DateTime.MinValue)
        End If

        Return Format.RoundPrice(outPrice, formOrderTicketView.Product)
    End Function

    ''' <summary>
    ''' Public form of the fill price. invalidStrike is set when the core returned the sentinel, and
    ''' the returned price is never below 0.
    ''' </summary>
    Public Function GetDisplayedFillPrice(isBuy As Boolean, ByRef invalidStrike As Boolean) As Double
        Dim outPrice As Double = GetDisplayedFillPriceCore(isBuy)

        invalidStrike = False
        If outPrice = INVALID_STRIKE Then
            invalidStrike = True
        End If

        Return Math.Max(0, outPrice)
    End Function

    ''' <summary>
    ''' Enables or disables buy/sell for the current quote state. Nothing changes while an order is
    ''' in progress, and an invalid quote clears the quote and disables both buttons.
    ''' </summary>
    Public Sub ValidBidOffer(ByVal valid As Boolean)
        If IsOrderInProgress Then
            Exit Sub
        End If

        If valid Then
            ' Closing allows only the side that offsets the position: a sell position with
            ' positive quantity enables Buy, and a buy position enables Sell. Cancel enables the
            ' position's own side.
            If formOrderTicketView.OperationType = PTOrderOperationType.OrderEntry_CloseTrade Then
                Dim buy As Boolean = (formOrderTicketView.OpenPosition IsNot Nothing) AndAlso _
                                    ((Not CType(formOrderTicketView.OpenPosition, IBTPosition).isBuy) _
                                    And (CType(formOrderTicketView.OpenPosition, IBTPosition).Quantity > 0))
                Dim sell As Boolean = (formOrderTicketView.OpenPosition IsNot Nothing) AndAlso _
                                    ((Not CType(formOrderTicketView.OpenPosition, IBTPosition).isSell) _
                                    And (CType(formOrderTicketView.OpenPosition, IBTPosition).Quantity > 0))

                viewModel.IsBuyButtonEnabled = buy
                viewModel.IsSellButtonEnabled = sell
            ElseIf formOrderTicketView.OperationType = PTOrderOperationType.OrderEntry_CancelTrade Then
                Dim buy As Boolean = (formOrderTicketView.OpenPosition IsNot Nothing) AndAlso CType(formOrderTicketView.OpenPosition, IBTPosition).isBuy
                Dim sell As Boolean = (formOrderTicketView.OpenPosition IsNot Nothing) AndAlso CType(formOrderTicketView.OpenPosition, IBTPosition).isSell

                viewModel.IsBuyButtonEnabled = buy
                viewModel.IsSellButtonEnabled = sell
            Else
                formOrderTicketView.BuySellButtonEnabled()
            End If
        Else
            viewModel.Quote = Nothing
            viewModel.IsBuyButtonEnabled = False
            viewModel.IsSellButtonEnabled = False
        End If
    End Sub

    ''' <summary>
    ''' Decides whether the options tab is shown and returns True only when options can be quoted.
    ''' The tab is hidden when the ticket is not an option (special orders excepted), when no expiry
    ''' list exists, or when no price or quote row is found for the selected expiry. On success it
    ''' caches the quote row, and the tab stays hidden under multi-leg.
    ''' </summary>
    Private Function ValidateOptionSupport() As Boolean
        If (Not IsOption) AndAlso (formOrderTicketView.OperationType <> PTOrderOperationType.OrderEntry_SpecialOrder) Then
            tktViewModel.IsOptionsTabVisible = False
            Return False
        End If

        If viewModel.OptionsExpiriesCollection Is Nothing Then
            tktViewModel.IsOptionsTabVisible = False
            Return False
        End If

        Dim tenor As String = ""

        Dim compPrices As ICompanyPrices
        Dim quoteRow As ProTrader.Base.PTOptionQuoteRow

        quoteRow = GetCurrentQuoteRow(tenor, compPrices, True)

        If compPrices Is Nothing OrElse quoteRow Is Nothing Then
            tktViewModel.IsOptionsTabVisible = False
            Return False
        End If

        mOptionQuoteRow = quoteRow

        If Not Main.ptApplication.UseMultiLegTicket Then
            tktViewModel.IsOptionsTabVisible = True
        Else
            tktViewModel.IsOptionsTabVisible = False
        End If

        Return True
    End Function

    ''' <summary>
    ''' Resolves the selected expiry into tenor and fetches the product's prices into compPrices,
    ''' both ByRef, then looks up the option quote row. It returns Nothing when no expiry is
    ''' selected or the lookup throws. The failure is shown to the user or only logged, depending on
    ''' showErrorMsg.
    ''' </summary>
    Private Function GetCurrentQuoteRow(ByRef tenor As String, ByRef compPrices As ICompanyPrices, ByVal showErrorMsg As Boolean) As ProTrader.Base.PTOptionQuoteRow
        Dim quoteRow As ProTrader.Base.PTOptionQuoteRow = Nothing

        tenor = GetSelectedExpiryDate()

        If String.IsNullOrEmpty(tenor) Then Return Nothing

        compPrices = Main.ptApplication.GetCurrentPrice(formOrderTicketView.Product)

        Try
            quoteRow = PricesDataProvider.CurrentPTOptionQuoteRow(tenor, compPrices)
        Catch ex As Exception
            If showErrorMsg Then
                ApplicationModel.AppMsgBox.ErrorMsg(ex)
            Else
                ApplicationModel.AppMsgBox.LogErrorMsg(ex)
            End If

            Return Nothing
        End Try

        Return quoteRow
    End Function


#End Region


    Private Function GetSelectedExpiryDate() As String
        Return GetSelectedExpiryDate(viewModel)
    End Function

    ''' <summary>
    ''' Order of precedence: expiry text that parses as a date, then the selected list item's expiry
    ''' date, then the date picker text when the picker is enabled and holds a date. Otherwise it
    ''' returns an empty string.
    ''' </summary>
    Protected Shared Function GetSelectedExpiryDate(optionVM As OrderTicketOptionsTabViewModel) As String
        If IsDate(optionVM.ExpiryText) Then
            'return date
            Return optionVM.ExpiryText
        End If

        Dim expiryselectedItem As PTListItem(Of ExpiryDisplay) = optionVM.OptionsExpirySelectedItem

        If expiryselectedItem Is Nothing Then
            If optionVM.IsDatePickerEnabled AndAlso IsDate(optionVM.DatePickerText) Then
                Return optionVM.DatePickerText
            End If
            Return ""
        End If

        Dim expiry As ExpiryDisplay = expiryselectedItem.valueObject

        If expiry Is Nothing Then Return ""

        Return DateTimeToStr(expiry.expiryDate)


    End Function

    ''' <summary>
    ''' Display text of the selected expiry, or an empty string when nothing is selected.
    ''' </summary>
    Private Function GetSelectedDisplayText() As String
        Dim expiryselectedItem As PTListItem(Of ExpiryDisplay) = viewModel.OptionsExpirySelectedItem

        If expiryselectedItem Is Nothing Then Return ""

        Return expiryselectedItem.display
    End Function

    ''' <summary>
    ''' Non-option tickets never report a missing offer. An option with no cached quote row counts
    ''' as having no offer.
    ''' </summary>
    Public ReadOnly Property thereIsNoOfferThisExpiry() As Boolean
        Get
            If Not IsOption Then Return False
            If mOptionQuoteRow Is Nothing Then Return True

            Return mOptionQuoteRow.noOfferThisExpiry
        End Get
    End Property

    ''' <summary>
    ''' True when either the last bid or the last ask on the form is invalid.
    ''' </summary>
    Public ReadOnly Property InvalidBidAsk() As Boolean
        Get
            Return (Not Models.BaseQuote.IsBidAskValid(formOrderTicketView.LastBid)) OrElse (Not Models.BaseQuote.IsBidAskValid(formOrderTicketView.LastAsk))
        End Get
    End Property

    ''' <summary>
    ''' Whether the ticket is treated as an option, decided by operation type. Close and cancel read
    ''' the open position until the order is processed and then use the stored flag. Special orders
    ''' count only on the options or premium tab, and unlisted types count as not options.
    ''' </summary>
    Public ReadOnly Property IsOption() As Boolean
        Get
            Select Case formOrderTicketView.OperationType
                Case PTOrderOperationType.OrderEntry_CloseTrade
                    If formOrderTicketView.IsOrderProcessed = False Then
                        Return formOrderTicketView.OpenPosition IsNot Nothing AndAlso CType(formOrderTicketView.OpenPosition, IBTPosition).isOption
                    Else
                        Return mIsCloseCancelOnOption
                    End If
                Case PTOrderOperationType.OrderEntry_Swap
                    Return False
                Case PTOrderOperationType.OrderEntry_OneCancelTheOther
                    Return True
                Case PTOrderOperationType.OrderEntry_SpecialOrder
                    Return tktViewModel.SelectedTab = TicketViewModel.Tabs.OPTIONS_TAB Or tktViewModel.SelectedTab = TicketViewModel.Tabs.PREMIUM_TAB
                Case PTOrderOperationType.OrderEntry_Straddle
                    Return False
                Case PTOrderOperationType.OrderEntry_Strangle
                    Return True
                Case PTOrderOperationType.OrderEntry_VWAP
                    Return False
                Case PTOrderOperationType.OrderEntry_Vanilla
                    Return True
                Case PTOrderOperationType.OrderEntry_CancelTrade
                    If formOrderTicketView.IsOrderProcessed = False Then
                        Return formOrderTicketView.OpenPosition IsNot Nothing AndAlso CType(formOrderTicketView.OpenPosition, IBTPosition).isOption
                    Else
                        Return mIsCloseCancelOnOption
                    End If
                Case Else
                    Return False
            End Select
        End Get
    End Property

    ''' <summary>
    ''' Account number of the order account, or the logged-in user ID when no order account is set.
    ''' </summary>
    Public ReadOnly Property AccountNumber As Integer
        Get
            If mOrderAccount Is Nothing Then
                Return Main.ptApplication.bridgeTrader.UserID
            Else
                Return mOrderAccount.AccountNumber
            End If
        End Get
    End Property
    ''' <summary>
    ''' Set this before a close or cancel order is processed, so IsOption keeps its answer after the
    ''' position is gone.
    ''' </summary>
    Public Property IsCloseCancelOnOption() As Boolean
        Set(ByVal Value As Boolean)
            mIsCloseCancelOnOption = Value
        End Set
        Get
            Return mIsCloseCancelOnOption
        End Get
    End Property

#Region "Account Risk Summary"

    ''' <summary>
    ''' After the base handles an account panel change, strikes, quantity and expiry visibility are
    ''' refreshed, because their configuration is read per account.
    ''' </summary>
    Protected Overrides Sub OnAccountPanelUpdated(sender As Object, e As EventArgs)
        MyBase.OnAccountPanelUpdated(sender, e)

        formOrderTicketView.UpdateStrikesOnConfigChange()

        UpdateTotalQty()

        If formOrderTicketView.Product.Length >= 1 Then
            ValidateExpirySize()
        End If
    End Sub

    Protected Overrides ReadOnly Property ClearSummariesOnError As Boolean
        Get
            Return _ClearSummariesOnError
        End Get
    End Property

    Protected Overrides Sub ClearBidSummaryPane()
        ClearBidSummary()
    End Sub

    ''' <summary>
    ''' The premium is shown as the absolute balance adjustment, so its sign is not displayed.
    ''' </summary>
    Protected Overrides Sub UpdateBidSummaryPane(bidBalanceInfo As BridgeTraderInterfaces.IBTAccountBalanceInfo)
        viewModel.CostSummaryBaseCurrency = bidBalanceInfo.BaseCurrency
        viewModel.CostSummaryBidPremium = String.Format(PTTicketTabManager.CostPriceFormatString, Math.Abs(bidBalanceInfo.BalanceAdjustment))

        MyBase.UpdateBidSummaryPane(bidBalanceInfo)
    End Sub

    Protected Overrides Sub ClearAskSummaryPane()
        ClearAskSummary()
    End Sub

    ''' <summary>
    ''' Ask-side counterpart of UpdateBidSummaryPane, also showing the absolute balance adjustment.
    ''' </summary>
    Protected Overrides Sub UpdateAskSummaryPane(askBalanceInfo As BridgeTraderInterfaces.IBTAccountBalanceInfo)
        viewModel.CostSummaryBaseCurrency = askBalanceInfo.BaseCurrency
        viewModel.CostSummaryAskPremium = String.Format(PTTicketTabManager.CostPriceFormatString, Math.Abs(askBalanceInfo.BalanceAdjustment))

        MyBase.UpdateAskSummaryPane(askBalanceInfo)
    End Sub

#End Region

End Class
End Namespace
