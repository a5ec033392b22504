' Drives the order ticket form from setup to closing: it fills the product, order-type and expiry
' controls, applies an open or close/change position, and handles the radio buttons and
' Buy/Sell/Dismiss buttons. The public InitializeForm sets mOperation, mOpenPosition, mAccount and
' mCustomOrderSize. It then runs SetLanguage, UpdateExpiry, the cash/option setup, SetCommission,
' the visibility rules and a price refresh, in that order. OnLoadCore repeats InitializeControls,
' sizes the window and applies a pending spot-limit request. The one-time parts of
' InitializeControls are guarded by mInitializeControls, so whichever call comes first fills the
' controls. The FormClosing handler undoes the account subscription made by LoadAccount and
' disposes the selector and order object.
Imports ProTrader.Base
Imports ProTrader.Utilities
Imports BridgeTraderInterfaces
Imports ProTrader.Main
Imports ProTrader.config
Imports Models
Imports BridgeTraderInterfaces.Order
Imports FxBPricesInterfaces
Imports PTStrings
Imports ProTrader.Forms

Namespace Forms
    Partial Public Class PTFormOrder
        Inherits PTFormPrices
        Implements IOrderForm



#Region " Form Initialization Code "
        ''' <summary>
        ''' Outside design mode the account-manager settings are reapplied on every call, but the
        ''' block that fills combos and sets defaults runs only once, because mInitializeControls is
        ''' cleared at its start. InitializeFormCashAndOption and OnLoadCore both call this, and
        ''' only the first call fills the controls.
        ''' </summary>
        Private Sub InitializeControls()
            If Not Me.DesignMode Then
                ' Reads cboProduct.Enabled at call time, so the result depends on whether
                ' InitializeFormVisibility has already run. That method disables the product combo
                ' for close and change operations.
                AccountSelector.Enabled = cboProduct.Enabled
                With mAccountManager
                    ' The office choice is hidden for close/change tickets and for users who are
                    ' an office or an office employee; it is shown only for other users opening
                    ' orders.
                    .OfficeIsVisible = Not mOperation = PTOrderOperationType.closeOption And _
                        Not mOperation = PTOrderOperationType.changeOption And _
                        Not PTUser.currentUser.isOffice And _
                        Not PTUser.currentUser.isOfficeEmployee
                    ' For close/change the person is fixed to the open position's account and
                    ' shown as text, so mOpenPosition must be set for those operations. Customers
                    ' are preset to their own ID; all other users keep the current selection.
                    .PersonIsTextBox = mOperation = PTOrderOperationType.closeOption Or mOperation = PTOrderOperationType.changeOption

                    If mOperation = PTOrderOperationType.closeOption Or mOperation = PTOrderOperationType.changeOption Then
                        .SelectedPerson = mOpenPosition.AccountNumber
                    ElseIf PTUser.currentUser.isCustomer Then
                        .SelectedPerson = PTUser.currentUser.ID
                    End If
                End With
                If mInitializeControls Then
                    mInitializeControls = False

                    ' Binds the company symbols with index -1, so no product is selected until
                    ' InitializeFormCashAndOption matches initialProduct.
                    PTListItem(Of String).SetControl(Me.cboProduct, mApplication.companySymbols, -1)

                    ' Fill Order Types
                    FillOrderTypeCombo()
                    ' Expects FillOrderTypeCombo to have added at least one entry, since Windows
                    ' Forms rejects index 0 on an empty combo.
                    cboOrderType.SelectedIndex = 0

                    ' Default Radio Buttons
                    RadioButtonCash.Checked = True
                    ' Setting Checked does not raise Click, so the handler is called directly to
                    ' disable tenor and strike, refresh price and commission, and update the
                    ' Buy/Sell buttons.
                    RadioButtonCash_Click(Me, Nothing)

                    ' Set up maximums and minimums
                    NumericUpDownLimit.Maximum = mMAX_VALUE
                    ' Limit and contingent prices are bounded to the range 0 to mMAX_VALUE.
                    NumericUpDownLimit.Minimum = 0
                    NumericUpDownContStop.Maximum = mMAX_VALUE
                    NumericUpDownContStop.Minimum = 0
                    NumericUpDownContLimit.Maximum = mMAX_VALUE
                    NumericUpDownContLimit.Minimum = 0

                    ' Make Extended Decimal Places disabled
                    cboOrderTypeExt.Enabled = False
                    NumericUpDownLimit.Enabled = False

                    ' Tag holds the localized caption stored by SetLanguage, so the buttons get
                    ' their base caption back even if other code rewrote Text.
                    ButtonBuy.Text = ButtonBuy.Tag
                    ButtonSell.Text = ButtonSell.Tag

                    'Default Status to blank
                    SetStatus("")

                    ' default rdobtn counter
                    RadioButtonOne.Checked = True
                    RadioButtonTen.Checked = False
                    RadioButtonHundred.Checked = False
                End If
            End If
        End Sub

        ''' <summary>
        ''' Builds the order-type list from the user's ALLOW_POSITION_TYPES setting under
        ''' PRODUCT_SETTINGS, with an empty default. An empty setting adds no items. Entries are
        ''' added in the order market, stop, limit, exercise. The combo is rebound with no
        ''' selection, so callers must set the index afterwards.
        ''' </summary>
        Private Sub FillOrderTypeCombo()
            Dim items As New List(Of PTListItem(Of BridgeTraderOrderType))

            With items
                Dim br As String = Main.ptApplication.bridgeTrader.RemotingClient.Configuration.GetConfigurationString(Main.ptApplication.bridgeTrader.UserID, _
                                                                                                 "", _
                                                                                                 "PRODUCT_SETTINGS", _
                                                                                                 "ALLOW_POSITION_TYPES", _
                                                                                                 "")
                ' All tests in this method are substring checks on the configuration string.
                If br.Contains("1") Then
                    .Add(New PTListItem(Of BridgeTraderOrderType)(BridgeTraderOrderType.market, mStrings.GetValue("lbl.order.market")))
                End If
                ' The stop entry is added when any one of the three listed codes occurs in the
                ' setting.
                If (New String() {BridgeTraderSpotCommon.spotLimit, BridgeTraderSpotCommon.spotStop, BridgeTraderSpotCommon.optionLimit}).Any(Function(s As String) br.Contains(s)) Then
                    .Add(New PTListItem(Of BridgeTraderOrderType)(BridgeTraderOrderType.stoploss, mStrings.GetValue("lbl.order.stop")))
                End If
                ' The limit entry is added when any one of the three listed take-profit or
                ' market-if-touched codes occurs.
                If (New String() {BridgeTraderSpotCommon.optionTakeProfit, BridgeTraderSpotCommon.spotTakeProfit, BridgeTraderSpotCommon.optionMarketIfTouched}).Any(Function(s As String) br.Contains(s)) Then
                    .Add(New PTListItem(Of BridgeTraderOrderType)(BridgeTraderOrderType.limit, mStrings.GetValue("lbl.order.limit")))
                End If
                Dim extType As String() = {CStr(10), CStr(11), CStr(9), CStr(12)}
                ' Enable "Excercise" only for Commodities for Option Close
                If mOperation = PTOrderOperationType.closeOption And extType.Any(Function(s As String) br.Contains(s)) Then
                    .Add(New PTListItem(Of BridgeTraderOrderType)(BridgeTraderOrderType.excercise, mStrings.GetValue("lbl.order.excercise")))
                End If

                ' Populate Order Type Combo
                PTListItem(Of BridgeTraderOrderType).SetControl(cboOrderType, items, -1)
            End With
        End Sub

        ''' <summary>
        ''' Prepares the product, size, limit, strike flag and commission fields shared by cash and
        ''' option tickets. It calls InitializeControls first, so the combos already exist before a
        ''' product is matched.
        ''' </summary>
        Private Sub InitializeFormCashAndOption(ByVal initialProduct As String)
            InitializeControls()

            Dim item As PTListItem(Of String)
            Dim OpenOrClosedPosition As Long
            ' Matches by item value; when no item matches, the current product selection stays as
            ' it is.
            If initialProduct <> "" Then
                For Each item In cboProduct.Items
                    If item.value = initialProduct Then
                        cboProduct.SelectedIndex = cboProduct.Items.IndexOf(item)
                        Exit For
                    End If
                Next item
            End If

            ' Set max size...
            NumericUpDownSize.Maximum = mApplication.QuantityLimit

            ' Size
            If mOperation = PTOrderOperationType.closeOption Or mOperation = PTOrderOperationType.changeOption Then
                ' Group order forms keep whatever size they already have for close and change
                ' operations.
                If Not mIsGroupOrderForm Then
                    Dim posQty As Long = mOpenPosition.Quantity
                    ' Close tickets cap size at the position quantity. Change tickets look up the
                    ' open position by number only when mOpenPosition is not itself open. If none
                    ' is found, OpenOrClosedPosition stays 0 and the QuantityLimit cap remains.
                    If mOperation = PTOrderOperationType.closeOption Then
                        OpenOrClosedPosition = posQty
                    Else
                        If Not mOpenPosition.isOpen Then
                            Dim openPosition As BridgeTraderInterfaces.IBTPosition = mAccount.OpenPositionByPositionNumber(mOpenPosition.PositionNumber)
                            If openPosition IsNot Nothing Then
                                OpenOrClosedPosition = openPosition.Quantity
                            End If
                        End If
                    End If
                    ' Example: changing a pending order whose open position holds 50 sets the
                    ' maximum to 50; the field still shows the pending order's own quantity.
                    If OpenOrClosedPosition > 0 Then NumericUpDownSize.Maximum = OpenOrClosedPosition

                    NumericUpDownSize.Value = posQty
                End If
            Else
                ' A positive custom size from InitializeForm overrides the user's default order
                ' size; 0 means none was given.
                If mCustomOrderSize > 0 Then
                    NumericUpDownSize.Value = mCustomOrderSize
                Else
                    NumericUpDownSize.Value = mUserAcc.tradingDefaults.orderSize
                End If
            End If

            ' Limit
            If mOperation = PTOrderOperationType.changeOption Then
                ' The increment follows the symbol's decimal places and is set before the
                ' requested price is loaded into the limit field.
                Dim pl As Integer = Models.Application.ApplicationModel.GetSymbolDecimalPlaces(product)
                SetLimitIncrement(pl, NumericUpDownLimit)
                NumericUpDownLimit.Value = mOpenPosition.RequestedPrice.Value
            Else
                ' Forms created by a workspace load get their minimum reset to 0, so assigning 0
                ' is accepted.
                If mCreatedByWorkspaceLoad Then
                    NumericUpDownLimit.Minimum = 0
                End If
                NumericUpDownLimit.Value = 0
            End If

            ' Strike Param
            If mOpenPosition Is Nothing Then
                mUpdateStrikeParam = True
            Else
                If mOpenPosition.isSpot Then
                    mUpdateStrikeParam = False
                Else
                    mUpdateStrikeParam = True
                End If
            End If

            ' Commission
            mPreviousProduct = ""
            TextBoxCommission.Text = ""
            CheckBoxCommission.Checked = False
            TextBoxCommission.Visible = False

            ' Only change tickets take their order type from the existing position.
            If mOperation = PTOrderOperationType.changeOption Then SetTypeFromOpenPosition()
        End Sub

        Private Sub InitializeFormCash()
            RadioButtonCash.Checked = True
            RadioButtonPut.Checked = False
            RadioButtonCall.Checked = False
        End Sub

        ''' <summary>
        ''' Sets call/put, expiry and strike for option tickets. For close/change, the position's
        ''' data outweighs the optionType, tenor and strike arguments.
        ''' </summary>
        Private Sub InitializeFormOption(ByVal optionType As fxbOptionType, _
                                         ByVal tenor As String, _
                                         ByVal strike As Double)

            RadioButtonCash.Checked = False

            ' An optionType that is neither call nor put leaves both buttons unchecked for new
            ' tickets.
            If mOperation = PTOrderOperationType.closeOption Or mOperation = PTOrderOperationType.changeOption Then
                RadioButtonCall.Checked = Not mOpenPosition.IsPut
                RadioButtonPut.Checked = mOpenPosition.IsPut
            Else
                RadioButtonCall.Checked = (optionType = fxbOptionType.fxbCall)
                RadioButtonPut.Checked = (optionType = fxbOptionType.fxbPut)
            End If

            ' Tenor
            If Me.OperationType = PTOrderOperationType.closeOption Or Me.OperationType = PTOrderOperationType.changeOption Then
                ' A Nothing (default) date means the position has no expiry, so the tenor
                ' selection is cleared. Otherwise the combo holds only that date, at index 0.
                If mOpenPosition.expirationDate <> Nothing Then
                    PTListItem(Of Models.Application.ExpiryDisplay).SetControl(cboTenor, GetExpiryForCloseOrder, 0)
                Else
                    cboTenor.SelectedIndex = -1
                End If
            ElseIf mOpenPosition IsNot Nothing AndAlso mOpenPosition.expirationDate <> Nothing Then
                ' Selects the expiry whose value equals the date's string form; without a match
                ' the selection is unchanged.
                For Each item As PTListItem(Of Models.Application.ExpiryDisplay) In cboTenor.Items
                    If item.value = mOpenPosition.expirationDate.ToString Then
                        cboTenor.SelectedIndex = cboTenor.Items.IndexOf(item)
                        Exit For
                    End If
                Next
            ElseIf cboTenor.Items.Count > 0 Then

                ' A tenor of one character or less selects the first expiry. A longer tenor first
                ' builds an option quote from the current price and server time, then selects the
                ' matching expiry.
                If tenor.Length > 1 Then
                    Dim currentPrice As ICompanyPrices = mApplication.GetCurrentPrice(product)
                    mOptionQuoteRow.Initialize(tenor, currentPrice, mApplication.GetServerTime)
                    mOptionQuote = mOptionQuoteRow.GetOptionQuote(optionType, strike, False, Date.MinValue)
                    For Each item As PTListItem(Of Models.Application.ExpiryDisplay) In cboTenor.Items
                        If item.valueObject.tenor = tenor Then
                            cboTenor.SelectedIndex = cboTenor.Items.IndexOf(item)
                            Exit For
                        End If
                    Next
                Else
                    cboTenor.SelectedIndex = 0
                End If

            End If

            ' Strike
            If mOpenPosition IsNot Nothing Then strike = mOpenPosition.strike
            If strike <> 0 Then NumericUpDownStrike.Value = strike
        End Sub

        ''' <summary>
        ''' Applies the enable rules once the operation is known. Close/change disables product and,
        ''' through it, every cash/option control. For openCash only Cash is enabled, for option
        ''' opens only Call/Put and their fields, and for openOrder all of them.
        ''' </summary>
        Private Sub InitializeFormVisibility()

            BuySellButtonEnabled()

            cboProduct.Enabled = Not Me.OperationType = PTOrderOperationType.closeOption _
                                 And Not Me.OperationType = PTOrderOperationType.changeOption
            RadioButtonCash.Enabled = cboProduct.Enabled _
                                      And (Not isOption Or mOperation = PTOrderOperationType.openOrder)
            RadioButtonCall.Enabled = cboProduct.Enabled _
                                      And (isOption Or mOperation = PTOrderOperationType.openOrder)
            RadioButtonPut.Enabled = RadioButtonCall.Enabled
            cboTenor.Enabled = RadioButtonCall.Enabled
            NumericUpDownStrike.Enabled = RadioButtonCall.Enabled

            ' openOrder tickets always start on Cash, whatever the earlier setup chose.
            If mOperation = PTOrderOperationType.openOrder Then RadioButtonCash_Click(Me, Nothing)
        End Sub

        ''' <summary>
        ''' An infinite requested price skips this step. Only open operations select the third order
        ''' type and fill in the limit price. With all three base entries present, index 2 is limit
        ''' (market 0, stop 1, limit 2).
        ''' </summary>
        Private Sub ProcessOpenAsSpotLimitOrder()
            If Not Double.IsInfinity(mRequestedPriceForSpotLimit) Then
                If mOperation = PTOrderOperationType.openCash _
                    OrElse mOperation = PTOrderOperationType.openCallorPut _
                    OrElse mOperation = PTOrderOperationType.openCashorCallPut Then


                    cboOrderType.SelectedIndex = 2
                    NumericUpDownLimit.Value = mRequestedPriceForSpotLimit
                    ' Call and put stay disabled after the limit price is applied.
                    RadioButtonCall.Enabled = False
                    RadioButtonPut.Enabled = False

                End If
            End If
        End Sub

#End Region

#Region "Load / Initialize Form"

        ''' <summary>
        ''' Switches the form's account subscription. The old Update handler is removed before
        ''' replacing mAccount, so a dropped account no longer updates the form. The same account
        ''' number is a no-op, which avoids a second AddHandler. An empty number leaves mAccount as
        ''' Nothing.
        ''' </summary>
        Private Sub LoadAccount(ByVal strPersonNumber As String)
            If mAccount Is Nothing OrElse mAccount.AccountNumber <> strPersonNumber Then
                If mAccount IsNot Nothing Then RemoveHandler mAccount.Update, AddressOf Account_OnUpdate

                mAccount = Nothing
                If Len(strPersonNumber) > 0 Then
                    mAccount = mApplication.bridgeTrader.Accounts.GetAccount(strPersonNumber)
                    AddHandler mAccount.Update, AddressOf Account_OnUpdate
                End If
            End If
        End Sub

        ''' <summary>
        ''' Records the spot-limit request for OnLoadCore, then runs the normal setup with the given
        ''' product and size.
        ''' </summary>
        Public Sub InitializeForm(ByVal operationType As PTOrderOperationType, _
                                  ByVal requestedPriceSpotLimit As Double, _
                                  Optional ByVal product As String = "", _
                                  Optional ByVal customOrderSize As Integer = 0) Implements Base.IOrderForm.InitializeForm

            mOpenAsSpotLimitOrder = True
            mRequestedPriceForSpotLimit = requestedPriceSpotLimit

            InitializeForm(operationType, product, customOrderSize)

        End Sub

        ''' <summary>
        ''' Everything runs under a wait cursor, and the Finally block restores it even when a step
        ''' throws.
        ''' </summary>
        Public Sub InitializeForm(ByVal operationType As PTOrderOperationType, _
                                  Optional ByVal product As String = "", _
                                  Optional ByVal customOrderSize As Integer = 0, _
                                  Optional ByRef position As IBTOpenPosition = Nothing, _
                                  Optional ByVal optionType As fxbOptionType = fxbOptionType.fxbCall, _
                                  Optional ByVal strike As Double = 0.0R, _
                                  Optional ByVal tenor As String = "") Implements Base.IOrderForm.InitializeForm

            If Me.DesignMode Then
                Exit Sub
            End If

            Try
                Me.Cursor = Cursors.WaitCursor

                'Labels and title bar should be initialized in any case, regardless we pass null values or actual values
                SetLanguage()
                ' Group order forms take their account from mDefaultPerson rather than from a
                ' position.
                If mIsGroupOrderForm Then
                    LoadAccount(mDefaultPerson)
                End If

                ' Set Public Pricing variables
                mOpenPosition = position
                mCustomOrderSize = customOrderSize

                ' The order number and the account come from the position only for non-group
                ' forms.
                If mOpenPosition IsNot Nothing And Not mIsGroupOrderForm Then
                    mOrderNumber = mOpenPosition.OrderNumber
                    LoadAccount(mOpenPosition.AccountNumber)

                End If

                ' Set field values to default or values given
                ' in connections dictionaries

                mUserAcc = Main.config.GetAccountInfo(PTUser.currentUser)
                ' With buy-and-sell enabled, cash and call/put modes merge into a combined mode.
                ' For example, openCallorPut becomes openCashorCallPut and closeCash becomes
                ' closeCashorCallPut; every other operation is kept.
                If mUserAcc.tradingDefaults.buyAndSellEnabled Then
                    If operationType = PTOrderOperationType.openCash _
                        Or operationType = PTOrderOperationType.openCallorPut Then

                        mOperation = PTOrderOperationType.openCashorCallPut

                    ElseIf operationType = PTOrderOperationType.closeCash _
                        Or operationType = PTOrderOperationType.closeCallorPut Then

                        mOperation = PTOrderOperationType.closeCashorCallPut

                    Else
                        mOperation = operationType
                    End If

                Else
                    mOperation = operationType

                End If

                ' Expiries are refreshed before the cash/option setup selects a tenor. isOption is
                ' read only after mOperation and the position fields are set.
                UpdateExpiry()
                InitializeFormCashAndOption(product)
                If Me.isOption Then
                    InitializeFormOption(optionType, tenor, strike)
                Else
                    InitializeFormCash()
                End If
                ' Commission, visibility and the price refresh come last, so they see the final
                ' selections.
                SetCommission()
                InitializeFormVisibility()
                UpdatePrice(Nothing, True, True)
            Finally
                Me.Cursor = Cursors.Default
            End Try
        End Sub

        ''' <summary>
        ''' Reads mOpenPosition without a null check; Title calls it only when a position exists.
        ''' </summary>
        Protected Overridable ReadOnly Property OrderNumberText() As String
            Get
                Return mOpenPosition.OrderNumber.ToString
            End Get
        End Property

        ''' <summary>
        ''' Close and change tickets use fixed titles. Other tickets append the selected product's
        ''' display text, or use the bare create title when nothing is selected. Any exception falls
        ''' back to the create title.
        ''' </summary>
        Protected Overrides ReadOnly Property DefaultTitle() As String
            Get
                Try
                    Select Case mOperation
                        Case PTOrderOperationType.closeOption
                            Return mCloseTitle

                        Case PTOrderOperationType.changeOption
                            Return mChangeTitle

                        Case Else
                            If cboProduct.SelectedIndex >= 0 Then
                                Return mCreateTitle_ & CType(cboProduct.SelectedItem, PTListItem(Of String)).display
                            Else
                                Return mCreateTitle
                            End If
                    End Select
                Catch ex As Exception
                    Return mCreateTitle
                End Try
            End Get
        End Property

        ''' <summary>
        ''' Close and change titles gain the order number when a position is set.
        ''' </summary>
        Public Overrides ReadOnly Property Title() As String
            Get
                Try
                    Select Case mOperation
                        Case PTOrderOperationType.closeOption, PTOrderOperationType.changeOption
                            Return Me.DefaultTitle & If(Not mOpenPosition Is Nothing, OrderNumberText, "")
                        Case Else
                            Return Me.DefaultTitle
                    End Select
                Catch ex As Exception
                    Return Me.DefaultTitle
                End Try
            End Get
        End Property

        ''' <summary>
        ''' Fits the window height to the account panel, the visible order parameters, the buttons and the
        ''' status line.
        ''' </summary>
        Private Sub InitializeFormSize()
            ' Example: buttons ending at 200 with a margin of 8, a visible 40-pixel account panel
            ' and a 20-pixel status label give a client height of 268.
            Dim height As Integer = Math.Max(ButtonDismiss.Bottom, Math.Max(ButtonSell.Bottom, ButtonBuy.Bottom)) + ControlVerticalMargin
            If PanelAccount.Visible Then height += PanelAccount.Height
            If LabelStatus.Visible Then height += LabelStatus.Height
            Me.ClientSize = New Size(Me.ClientSize.Width, height)
        End Sub

        ''' <summary>
        ''' When InitializeForm ran first, InitializeControls only refreshes the account manager
        ''' here. The spot-limit request is applied once the controls are filled, and mFormLoaded is
        ''' set last.
        ''' </summary>
        Protected Overrides Sub OnLoadCore()
            InitializeControls()
            InitializeFormSize()

            If mOpenAsSpotLimitOrder Then
                ProcessOpenAsSpotLimitOrder()
            End If

            mFormLoaded = True
        End Sub

        ''' <summary>
        ''' Does nothing when an earlier handler already cancelled the close. Otherwise it sets
        ''' mClosing, unhooks the account, disposes the selector and order, and resets the product's
        ''' throttle. Any exception is logged, and the cursor is restored.
        ''' </summary>
        Private Sub PTFormOrder_FormClosing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.FormClosing
            Try
                If e.Cancel Then Exit Sub
                mClosing = True

                Me.Cursor = Cursors.WaitCursor

                ' Remove account
                If mAccount IsNot Nothing Then
                    RemoveHandler mAccount.Update, AddressOf Account_OnUpdate
                End If

                ' Dispose Account Selector
                DirectCast(AccountSelector, System.ComponentModel.Component).Dispose()

                ' Dispose the Order Object
                mOrder.Dispose()

                If Not String.IsNullOrEmpty(product) Then
                    Main.ptApplication.ThrottleResetToDefault(product)
                End If

                Me.Cursor = Cursors.Default

            Catch ex As Exception
                Me.Cursor = Cursors.Default
                mMsgBox.LogErrorMsg(ex)
            End Try
        End Sub

        ''' <summary>
        ''' Close tickets use the close gradient colour and every other operation uses the open one.
        ''' The colour reaches only panels that are direct children of the form, plus the status and
        ''' commission labels.
        ''' </summary>
        Public Overrides Sub UpdateStyle()
            MyBase.UpdateStyle()

            Dim tb As Color
            If mOperation = PTOrderOperationType.closeOption Then
                tb = Main.workspace.styles.orderForm.backColorCloseTicketTopGradientColor.ToColor
            Else
                tb = Main.workspace.styles.orderForm.backColorOpenTicketTopGradientColor.ToColor
            End If

            For Each ctl As Control In Me.Controls
                If TypeOf ctl Is Panel Then
                    ctl.BackColor = tb
                End If
            Next

            LabelStatus.BackColor = tb
            LabelCommissionBuy.BackColor = tb
            LabelCommissionSell.BackColor = tb

            ' A new Button supplies the default button back colour, which then resets all three
            ' buttons.
            ButtonBuy.BackColor = New Button().BackColor
            ButtonSell.BackColor = ButtonBuy.BackColor
            ButtonDismiss.BackColor = ButtonBuy.BackColor

            Me.MaximizeBox = False
            ' Close tickets cannot be minimized; no ticket can be maximized.
            Me.MinimizeBox = Not mOperation = PTOrderOperationType.closeOption
        End Sub

        ''' <summary>
        ''' Loads all captions from mStrings and copies the Buy/Sell captions into Tag, which
        ''' InitializeControls and UpdateLanguage later restore from.
        ''' </summary>
        Private Sub SetLanguage()
            If Not Me.DesignMode Then
                LabelAcc.Text = mStrings.GetValue("lbl.account")
                GroupBoxProduct.Text = mStrings.GetValue("lbl.product")
                GroupBoxCash.Text = mStrings.GetValue("lbl.cash")
                GroupBoxOption.Text = mStrings.GetValue("lbl.order.option")
                RadioButtonCall.Text = mStrings.GetValue("lbl.call")
                RadioButtonPut.Text = mStrings.GetValue("lbl.put")
                LabelTenor.Text = mStrings.GetValue("lbl.expiry")
                LabelStrike.Text = mStrings.GetValue("lbl.strike")
                GroupBoxSize.Text = mStrings.GetValue("lbl.size")
                GroupBoxType.Text = mStrings.GetValue("lbl.order.type")
                LabelAt.Text = mStrings.GetValue("lbl.requested.at.symbol")

                ButtonBuy.Text = mStrings.GetValue("button.buy")
                ButtonSell.Text = mStrings.GetValue("button.sell")
                ButtonDismiss.Text = mStrings.GetValue("button.close.window")

                CheckBoxCommission.Text = mStrings.GetValue("lbl.commission.override")
                CheckBoxContingent.Text = mStrings.GetValue("lbl.place.a.contingent.order.if.filled")
                CheckBoxContingentStop.Text = mStrings.GetValue("lbl.contingent.stop.requested.at")
                CheckBoxContingentLimit.Text = mStrings.GetValue("lbl.contingent.limit.requested.at")

                lblOneCancelsOther.Text = mStrings.GetValue("lbl.one.cancels.other")

                ButtonBuy.Tag = ButtonBuy.Text
                ButtonSell.Tag = ButtonSell.Text

                mAtSymbol = mStrings.GetValue("lbl.at.symbol")
                mCommissionLbl = mStrings.GetValue("lbl.commission")
                mNoOfferThisExpiry = mStrings.GetValue("no.offer.this.expiry")

                SetTitleStrings()
            End If
        End Sub

        ''' <summary>
        ''' FillOrderTypeCombo rebinds with no selection, so the four combo indexes are saved first
        ''' and restored by position. This assumes the rebuilt lists keep the same order.
        ''' </summary>
        Public Overrides Sub UpdateLanguage()
            SetLanguage()

            ' Save indexes
            Dim optIdx As Integer = cboOrderType.SelectedIndex
            Dim optIdxExt As Integer = cboOrderTypeExt.SelectedIndex
            Dim cont As Integer = cboOrderTypeContStopExt.SelectedIndex
            Dim contLimit As Integer = cboOrderTypeContLimitExt.SelectedIndex

            FillOrderTypeCombo()

            ' Load Old index
            cboOrderType.SelectedIndex = optIdx
            cboOrderTypeExt.SelectedIndex = optIdxExt
            cboOrderTypeContStopExt.SelectedIndex = cont
            cboOrderTypeContLimitExt.SelectedIndex = contLimit

            ButtonBuy.Text = ButtonBuy.Tag
            ButtonSell.Text = ButtonSell.Tag

            ' The tenor index is taken before clearComboExpiry empties the combo, then passed to
            ' SetControl to reselect it.
            Dim idx As Integer = cboTenor.SelectedIndex
            clearComboExpiry()
            Dim newList As List(Of PTListItem(Of Models.Application.ExpiryDisplay)) = Nothing


            ' Close/change tickets get the single-date list. Others reload the product's expiries,
            ' and with no product the tenor combo stays empty.
            Select Case Me.OperationType
                Case PTOrderOperationType.closeOption, PTOrderOperationType.changeOption
                    newList = GetExpiryForCloseOrder()

                Case Else
                    If Not String.IsNullOrEmpty(Me.product) Then
                        newList = Main.ptApplication.ExpiryList(Me.product)
                    End If
            End Select

            If newList IsNot Nothing Then
                PTListItem(Of Models.Application.ExpiryDisplay).SetControl(cboTenor, newList, idx)
            End If

            ' The numeric fields are refreshed after the new language is applied; the base update
            ' runs last.
            PTForm.RefreshNumericDropDown(NumericUpDownStrike)
            PTForm.RefreshNumericDropDown(NumericUpDownLimit)
            PTForm.RefreshNumericDropDown(NumericUpDownContStop)
            PTForm.RefreshNumericDropDown(NumericUpDownContLimit)

            MyBase.UpdateLanguage()
        End Sub
#End Region

#Region "Control Events"
        ''' <summary>
        ''' Returns a one-item list whose tenor is the position's expiry formatted with the
        ''' localized date pattern, or Nothing when there is no expiry date.
        ''' </summary>
        Private Function GetExpiryForCloseOrder() As List(Of PTListItem(Of Models.Application.ExpiryDisplay))
            If mOpenPosition.expirationDate <> Nothing Then
                Dim d As Date = mOpenPosition.ExpirationDate
                Dim obj As New Models.Application.ExpiryDisplay
                obj.tenor = d.ToString(ProTrader.Main.Main.Strings.GetValue("other.format.option.sheet.date.pattern"))

                Dim list As New List(Of PTListItem(Of Models.Application.ExpiryDisplay))
                list.Add(New PTListItem(Of Models.Application.ExpiryDisplay)(obj, obj.tenor))

                Return list
            End If

            Return Nothing
        End Function

        ''' <summary>
        ''' Shared by the call and put handlers: it enables tenor and strike and lets strike follow
        ''' prices again. The price is refreshed only when a product is chosen.
        ''' </summary>
        Private Sub RadioButtonCallOrPut()
            cboTenor.Enabled = True
            NumericUpDownStrike.Enabled = True
            mUpdateStrikeParam = True
            If Not String.IsNullOrEmpty(product) Then
                UpdatePrice(Nothing, False, False)
            End If
            SetCommission()
            BuySellButtonEnabled()
        End Sub

        Protected Overridable Sub RadioButtonCall_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RadioButtonCall.Click
            RadioButtonCall.Checked = True
            RadioButtonCash.Checked = False
            RadioButtonPut.Checked = False
            RadioButtonCallOrPut()
        End Sub
        ''' <summary>
        ''' Mirrors RadioButtonCallOrPut for cash: tenor and strike are disabled rather than
        ''' enabled, and mUpdateStrikeParam is left unchanged.
        ''' </summary>
        Protected Overridable Sub RadioButtonCash_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RadioButtonCash.Click
            RadioButtonCall.Checked = False
            RadioButtonCash.Checked = True
            RadioButtonPut.Checked = False
            cboTenor.Enabled = False
            NumericUpDownStrike.Enabled = False
            If Not String.IsNullOrEmpty(product) Then
                UpdatePrice(Nothing, False, False)
            End If
            SetCommission()
            BuySellButtonEnabled()
        End Sub
        Protected Overridable Sub RadioButtonPut_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RadioButtonPut.Click
            RadioButtonCall.Checked = False
            RadioButtonCash.Checked = False
            RadioButtonPut.Checked = True
            RadioButtonCallOrPut()
        End Sub

        ''' <summary>
        ''' The three handlers set the size step to 1, 10 or 100.
        ''' </summary>
        Private Sub RadioButtonOne_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RadioButtonOne.Click
            NumericUpDownSize.Increment = 1
        End Sub

        Private Sub RadioButtonTen_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RadioButtonTen.Click
            NumericUpDownSize.Increment = 10
        End Sub

        Private Sub RadioButtonHundred_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RadioButtonHundred.Click
            NumericUpDownSize.Increment = 100
        End Sub

        Protected Overridable Sub ButtonBuy_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonBuy.Click
            PlaceAnOrder_hlpr(BridgeTraderBuyIndicator.buy, Base.PTOrder.orderMethods.winform_ticket)

        End Sub

        Protected Overridable Sub ButtonSell_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonSell.Click
            PlaceAnOrder_hlpr(BridgeTraderBuyIndicator.sell, Base.PTOrder.orderMethods.winform_ticket)
        End Sub

        ''' <summary>
        ''' Both buttons are disabled before validation. A validation exception is shown in an error
        ''' box and the order is not placed. Exceptions from PlaceAnOrder go to AlertException.
        ''' ResetForm runs only when ValidOrder returned False; if it threw instead, bValid stays
        ''' True and no reset happens.
        ''' </summary>
        Protected Sub PlaceAnOrder_hlpr(ByVal buyOrSell As BridgeTraderBuyIndicator, ByVal orderMethod As Base.PTOrder.orderMethods)
            Dim bValid As Boolean = True
            Try
                Dim e As Exception = Nothing
                Try
                    ButtonEnabled(False, ButtonBuy)
                    ButtonEnabled(False, ButtonSell)
                    bValid = ValidOrder(buyOrSell = BridgeTraderBuyIndicator.buy)
                    If bValid Then Refresh()
                Catch ex As Exception
                    e = ex
                End Try

                If e Is Nothing AndAlso bValid Then
                    Me.PlaceAnOrder(buyOrSell, orderMethod)
                ElseIf e IsNot Nothing Then
                    mMsgBox.ErrorMsg(e)
                End If

            Catch ex As Exception
                AlertException(ex)
            Finally
                If Not bValid Then ResetForm()
            End Try
        End Sub

        ''' <summary>
        ''' Adds the localized status text for the token after the base alert.
        ''' </summary>
        Protected Overrides Sub AlertExceptionUI(statusToken As String, exCaught As Exception)
            MyBase.AlertExceptionUI(statusToken, exCaught)

            SetStatus(mStrings.GetValue(statusToken))
        End Sub

        ''' <summary>
        ''' A docked form closes its dock window instead of itself. When Tag is FormSettings but has
        ''' no dock window, nothing is closed.
        ''' </summary>
        Private Sub ButtonDismiss_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonDismiss.Click
            If Me.Tag IsNot Nothing AndAlso TypeOf Me.Tag Is FormSettings Then
                If CType(Me.Tag, FormSettings).AssociatedDockWindow IsNot Nothing Then
                    CType(Me.Tag, FormSettings).AssociatedDockWindow.Close()
                End If
            Else
                Me.Close()
            End If
        End Sub

#End Region

    End Class

End Namespace
