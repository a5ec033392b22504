' Keeps the order form's Buy and Sell buttons, status text, commissions and stop-limit defaults in
' line with incoming prices. UpdatePrice is the central path: it takes a company price (or fetches
' the current one), reads bid/ask from the spot prices or, for options, from the strike via
' GetBidAndAskFromStrike, then updates button captions and enabled state through
' BuySellButtonEnabled. Every UI write goes through a helper that checks InvokeRequired and
' marshals to the UI thread, preferring the top-level control, so these methods can be called from
' price-feed threads. The flag mUpdating blocks re-entrant price updates, and
' orderInProgressSyncObject keeps button state from changing while an order holds that lock.
Imports BridgeTraderInterfaces
Imports BridgeTraderInterfaces.BridgeTraderOrderType
Imports FxBPricesInterfaces
Imports ProTrader.Base
Imports ProTrader.Utilities
Imports Models
Imports ProTrader.config
Imports PTMain = ProTrader.Main.Main

Namespace Forms
Partial Public Class PTFormOrder
    Inherits PTFormPrices
    Implements ProTrader.Base.IOrderForm

    ''' <summary>
    ''' Ignores the update while closing, disposing, already updating, with no product, or while
    ''' hidden unless ignoreVisibility is set. companyPrice is ByRef, so a price fetched here is
    ''' handed back to the caller. mUpdating is set before the work and cleared in Finally, so an
    ''' exception is logged and never leaves the form stuck in the updating state.
    ''' </summary>
    Private Sub UpdatePrice(ByRef companyPrice As ICompanyPrices, Optional ByVal ignoreVisibility As Boolean = False, Optional ByVal productChanged As Boolean = False)
        ' Or and And here evaluate both sides; the visibility test only exits when the form is
        ' hidden and ignoreVisibility is False.
        If mClosing OrElse mUpdating OrElse Me.Disposing OrElse Me.TopLevelControl Is Nothing OrElse Me.TopLevelControl.Disposing OrElse (String.IsNullOrEmpty(product) Or (Not Me.Visible And Not ignoreVisibility)) Then
            Exit Sub
        End If
        mUpdating = True
        Try
            If companyPrice Is Nothing Then
                companyPrice = mApplication.GetCurrentPrice(product)
            End If
            If companyPrice IsNot Nothing Then
                Dim prices As IPrices = companyPrice.Prices
                ' A price for another symbol can arrive after the product changed; it is dropped
                ' without touching the buttons.
                If prices.Symbol <> product Then
                    mUpdating = False
                    Exit Sub
                End If
                ' An empty tenor list means expiries were never loaded for this product, except
                ' when closing a position, where no expiry list is used. Loading them also forces
                ' a strike refresh just below.
                If cboTenor.Items.Count = 0 And mOperation <> Models.PTOrderOperationType.OpenClosePosition Then
                    mUpdateStrikeParam = True
                    If cboTenor.InvokeRequired Then
                        If Me.TopLevelControl IsNot Nothing Then
                            Me.TopLevelControl.Invoke(New UpdateExpiryDelegate(AddressOf UpdateExpiry))
                        Else
                            cboTenor.Invoke(New UpdateExpiryDelegate(AddressOf UpdateExpiry))
                        End If
                    Else
                        UpdateExpiry()
                    End If
                End If

                ' The flag is cleared before UpdateStrike so the strike is refreshed only once per
                ' trigger.
                If mUpdateStrikeParam Then
                    mUpdateStrikeParam = False
                    UpdateStrike(prices, productChanged)
                End If
                'If the product is an option, bid/ask comes from the strike price the user enters.  
                'If the product is anything else bid/ask comes from the companyPrice
                If IsOption Then
                    GetBidAndAskFromStrike(companyPrice, mLastBid, mLastAsk)
                    ' A bid or ask rejected by IsBidAskValid, such as the -1 that
                    ' GetBidAndAskFromStrike writes, marks the option as having no data.
                    noOptionData = Not BaseQuote.IsBidAskValid(mLastBid) OrElse Not BaseQuote.IsBidAskValid(mLastAsk)
                Else
                    mLastBid = prices.PriceData(PriceValueTypes.ValueBid)
                    mLastAsk = prices.PriceData(PriceValueTypes.ValueAsk)
                End If

                'If the product is an option and there is no price for this expiry then we need to show that in the Status box.
                If IsOption AndAlso (thereIsNoOfferThisExpiry OrElse noOptionData) Then
                    If ButtonBuy.InvokeRequired Then
                        If Me.TopLevelControl IsNot Nothing Then
                            Me.TopLevelControl.Invoke(New UpdateBuyTextDelegate(AddressOf UpdateBuyText), ButtonBuy.Tag)
                        Else
                            ButtonBuy.Invoke(New UpdateBuyTextDelegate(AddressOf UpdateBuyText), ButtonBuy.Tag)
                        End If
                    Else
                        UpdateBuyText(ButtonBuy.Tag)
                    End If

                    If ButtonSell.InvokeRequired Then
                        If Me.TopLevelControl IsNot Nothing Then
                            Me.TopLevelControl.Invoke(New UpdateSellTextDelegate(AddressOf UpdateSellText), ButtonSell.Tag)
                        Else
                            ButtonSell.Invoke(New UpdateSellTextDelegate(AddressOf UpdateSellText), ButtonSell.Tag)
                        End If
                    Else
                        UpdateSellText(ButtonSell.Tag)
                    End If
                    SetStatus(mNoOfferThisExpiry)
                    ButtonEnabled(False, ButtonBuy)
                    ButtonEnabled(False, ButtonSell)
                    Exit Sub
                End If

                ' The selected tenor is read through the UI thread when required; on a worker
                ' thread the variable is then reused to hold the order-type item.
                Dim selectedExpiry As Object
                If cboTenor.InvokeRequired Then
                    If Me.TopLevelControl IsNot Nothing Then
                        selectedExpiry = Me.TopLevelControl.Invoke(New GetSelectedCboItemDelegate(AddressOf GetSelectedCboItem), cboTenor)
                    Else
                        selectedExpiry = cboTenor.Invoke(New GetSelectedCboItemDelegate(AddressOf GetSelectedCboItem), cboTenor)
                    End If
                Else
                    selectedExpiry = GetSelectedCboItem(cboTenor)
                End If

                Dim orderType As BridgeTraderOrderType
                If cboOrderType.InvokeRequired Then
                    If Me.TopLevelControl IsNot Nothing Then
                        selectedExpiry = CType(Me.TopLevelControl.Invoke(New GetSelectedCboItemDelegate(AddressOf GetSelectedCboItem), cboOrderType), Models.PTListItem(Of BridgeTraderInterfaces.BridgeTraderOrderType))
                        If selectedExpiry IsNot Nothing Then
                            orderType = CType(selectedExpiry, Models.PTListItem(Of BridgeTraderInterfaces.BridgeTraderOrderType)).valueObject
                        End If
                    Else
                        selectedExpiry = CType(cboOrderType.Invoke(New GetSelectedCboItemDelegate(AddressOf GetSelectedCboItem), cboOrderType), Models.PTListItem(Of BridgeTraderInterfaces.BridgeTraderOrderType))
                        If selectedExpiry IsNot Nothing Then
                            orderType = CType(selectedExpiry, Models.PTListItem(Of BridgeTraderInterfaces.BridgeTraderOrderType)).valueObject
                        End If
                    End If
                Else
                    If cboOrderType.SelectedItem IsNot Nothing Then
                        orderType = CType(cboOrderType.SelectedItem, Models.PTListItem(Of BridgeTraderInterfaces.BridgeTraderOrderType)).valueObject
                    End If
                End If

                Dim items As ComboBox.ObjectCollection = cboOrderTypeExt.Items

                ' Only market orders show a live price on the buttons: Buy shows the ask and Sell
                ' the bid, each formatted for the product. Other order types keep whatever caption
                ' they already had.
                If orderType = BridgeTraderOrderType.Market Then
                    If ButtonBuy.InvokeRequired Then
                        If Me.TopLevelControl IsNot Nothing Then
                            Me.TopLevelControl.Invoke(New UpdateBuyTextDelegate(AddressOf UpdateBuyText), ButtonBuy.Tag & "  " & mAtSymbol & "  " & Utilities.Format.FormatPrice(mLastAsk, product, False))
                        Else
                            ButtonBuy.Invoke(New UpdateBuyTextDelegate(AddressOf UpdateBuyText), ButtonBuy.Tag & "  " & mAtSymbol & "  " & Utilities.Format.FormatPrice(mLastAsk, product, False))
                        End If
                    Else
                        UpdateBuyText(ButtonBuy.Tag & "  " & mAtSymbol & "  " & Utilities.Format.FormatPrice(mLastAsk, product, False))
                    End If

                    If ButtonSell.InvokeRequired Then
                        If Me.TopLevelControl IsNot Nothing Then
                            Me.TopLevelControl.Invoke(New UpdateSellTextDelegate(AddressOf UpdateSellText), ButtonSell.Tag & "  " & mAtSymbol & "  " & Utilities.Format.FormatPrice(mLastBid, product, False))
                        Else
                            ButtonSell.Invoke(New UpdateSellTextDelegate(AddressOf UpdateSellText), ButtonSell.Tag & "  " & mAtSymbol & "  " & Utilities.Format.FormatPrice(mLastBid, product, False))
                        End If
                    Else
                        UpdateSellText(ButtonSell.Tag & "  " & mAtSymbol & "  " & Utilities.Format.FormatPrice(mLastBid, product, False))
                    End If
                End If
            End If

            ' A valid price has now been handled, so a leftover no-offer message is removed; any
            ' other status text stays.
            If LabelStatus.Text = mNoOfferThisExpiry Then
                SetStatus("")
            End If

            ' Buttons held disabled until the first price arrives are enabled once, here, and the
            ' one-shot flag is cleared. If only one side ends up enabled, it gets the focus so the
            ' user can act at once.
            If Not mEnableBuySellButtons And mEnableButtonsOnPriceUpdate Then
                mEnableButtonsOnPriceUpdate = False
                mEnableBuySellButtons = True
                BuySellButtonEnabled()

                If ButtonBuy.Enabled And Not ButtonSell.Enabled Then
                    ButtonBuy.Focus()
                ElseIf Not ButtonBuy.Enabled And ButtonSell.Enabled Then
                    ButtonSell.Focus()
                End If
            End If
        Catch ex As Exception
            Models.Application.ApplicationModel.AppMsgBox.DebugMsg(ex, "")
        Finally
            mUpdating = False
        End Try
    End Sub

    ''' <summary>
    ''' Picks buy and sell commissions from the selected account, or the current user's defaults
    ''' when no account is set, then shows them on the two labels. The choice is a grid of cash or
    ''' option against open or close; closing a knock-out option position uses the same knock-out
    ''' value on both sides.
    ''' </summary>
    Private Sub SetCommission()
        Dim dbuycommission, dSellCommission As Double
        Dim lcl As New PTUser.PTDefaultCommissions

        If mAccount Is Nothing Then
            lcl = PTUser.currentUser.defaultCommission
        Else
            lcl.SetFrom(mAccount)
        End If

        If RadioButtonCash.Checked Then
            If mOperation = Models.PTOrderOperationType.OpenClosePosition Then
                dbuycommission = lcl.cashCloseBuy
                dSellCommission = lcl.cashCloseSell
            Else
                dbuycommission = lcl.cashOpenBuy
                dSellCommission = lcl.cashOpenSell
            End If
        Else
            If mOperation = Models.PTOrderOperationType.OpenClosePosition Then
                If mOpenPosition IsNot Nothing AndAlso CType(mOpenPosition, CBTPosition).Strategy = OptionStrategies.KnockOut Then
                    dbuycommission = lcl.optionKnockout
                    dSellCommission = lcl.optionKnockout
                Else
                    dbuycommission = lcl.optionCloseBuy
                    dSellCommission = lcl.optionCloseSell
                End If
            Else
                dbuycommission = lcl.optionOpenBuy
                dSellCommission = lcl.optionOpenSell
            End If
        End If
        LabelCommissionBuy.Text = mCommissionLbl & " " & Utilities.Format.FormatNonPriceValue(dbuycommission)
        LabelCommissionSell.Text = mCommissionLbl & " " & Utilities.Format.FormatNonPriceValue(dSellCommission)
    End Sub

    ''' <summary>
    ''' The account is reloaded from the account manager only when its selector is both visible and
    ''' enabled; commissions are recalculated in every case, because they depend on the account.
    ''' </summary>
    Private Sub UpdateAccount()
        If AccountSelector.Visible And AccountSelector.Enabled Then
            LoadAccount(mAccountManager.SelectedPerson)
        End If
        SetCommission()
    End Sub

    ''' <summary>
    ''' Sets a button's Enabled state on the UI thread; from another thread it calls itself back
    ''' through Invoke, using the top-level control when there is one.
    ''' </summary>
    Private Sub ButtonEnabled(ByVal IsEnabled As Boolean, ByRef btn As Button)
        If btn.InvokeRequired Then
            If Me.TopLevelControl IsNot Nothing Then
                Me.TopLevelControl.Invoke(New dlgButtonEnabled(AddressOf ButtonEnabled), IsEnabled, btn)
            Else
                btn.Invoke(New dlgButtonEnabled(AddressOf ButtonEnabled), IsEnabled, btn)
            End If
        Else
            btn.Enabled = IsEnabled
        End If
    End Sub

    ''' <summary>
    ''' TryEnter does not wait: if an order is in progress and holds the lock, the call returns
    ''' without changing either button. The checks run in order and the first one that applies
    ''' decides the state: global disable, option without price, closing, knock-out, then the
    ''' ordinary open case.
    ''' </summary>
    Protected Sub BuySellButtonEnabled()
        If System.Threading.Monitor.TryEnter(orderInProgressSyncObject) Then
            Try
                If Not mEnableBuySellButtons Then
                    ButtonEnabled(False, ButtonBuy)
                    ButtonEnabled(False, ButtonSell)
                    Exit Sub
                End If

                If IsOption Then
                    If thereIsNoOfferThisExpiry OrElse noOptionData Then
                        ButtonEnabled(False, ButtonBuy)
                        ButtonEnabled(False, ButtonSell)
                        Exit Sub
                    End If
                End If

                If OperationType = Models.PTOrderOperationType.OpenClosePosition Then
                    ' When closing, each button is enabled only for the side opposite the open
                    ' position and only while some quantity remains; for example, a sell position
                    ' of 3 enables Buy and leaves Sell disabled.
                    ButtonEnabled((mOpenPosition IsNot Nothing AndAlso (Not mOpenPosition.isBuy And mOpenPosition.Quantity > 0)), ButtonBuy)
                    ButtonEnabled((mOpenPosition IsNot Nothing AndAlso (Not mOpenPosition.isSell And mOpenPosition.Quantity > 0)), ButtonSell)
                    Exit Sub
                End If

                If OperationType = Models.PTOrderOperationType.OpenKnockoutPosition Then
                    ' For a knock-out order the buttons follow the open position's own side rather
                    ' than the opposite one.
                    ButtonEnabled(mOpenPosition IsNot Nothing AndAlso mOpenPosition.isBuy, ButtonBuy)
                    ButtonEnabled(mOpenPosition IsNot Nothing AndAlso mOpenPosition.isSell, ButtonSell)
                    Exit Sub
                End If

                ' In the normal open case Buy needs IsBuy and Sell needs it to be False, unless
                ' IsBuyOrSell allows both.
                ButtonEnabled(IsBuy Or IsBuyOrSell, ButtonBuy)
                ButtonEnabled(Not IsBuy Or IsBuyOrSell, ButtonSell)

                If IsOption Then
                    ' The following checks can only disable buttons enabled above, never enable
                    ' them.
                    If mApplication.DisableOpenSellOptions Then ButtonEnabled(False, ButtonSell)

                    If mOptionQuoteRow.noOfferThisExpiry Then
                        ButtonEnabled(False, ButtonSell)
                        ButtonEnabled(False, ButtonBuy)
                    End If
                End If
                If String.IsNullOrEmpty(product) Then
                    ButtonEnabled(False, ButtonBuy)
                    ButtonEnabled(False, ButtonSell)
                End If
            Finally
                System.Threading.Monitor.Exit(orderInProgressSyncObject)
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Writes the Buy caption on the UI thread, calling itself back through Invoke when on another
    ''' thread.
    ''' </summary>
    Private Sub UpdateBuyText(ByVal buyText As String)
        If Me.InvokeRequired Then
            If Me.TopLevelControl IsNot Nothing Then
                Me.TopLevelControl.Invoke(New UpdateBuyTextDelegate(AddressOf UpdateBuyText), buyText)
            Else
                Me.Invoke(New UpdateBuyTextDelegate(AddressOf UpdateBuyText), buyText)
            End If
        Else
            ButtonBuy.Text = buyText
        End If
    End Sub

    ''' <summary>
    ''' Writes the Sell caption on the UI thread in the same way as UpdateBuyText.
    ''' </summary>
    Private Sub UpdateSellText(ByVal sellText As String)
        If Me.InvokeRequired Then
            If Me.TopLevelControl IsNot Nothing Then
                Me.TopLevelControl.Invoke(New UpdateSellTextDelegate(AddressOf UpdateSellText), sellText)
            Else
                Me.Invoke(New UpdateSellTextDelegate(AddressOf UpdateSellText), sellText)
            End If
        Else
            ButtonSell.Text = sellText
        End If
    End Sub

    ''' <summary>
    ''' Clears the typed text first, then the list items through the extension helper.
    ''' </summary>
    Private Sub clearComboExpiry()
        cboTenor.Text = ""
        ComboBoxExtensions.ClearControl(cboTenor)
    End Sub

    ''' <summary>
    ''' Works out a default stop-limit price at a minimum gap from dblFill, on the side that depends
    ''' on the operation, order type and trade direction. On any exception the error is logged and
    ''' the value returned is whatever dblLimit held, which starts as dblFill.
    ''' </summary>
    Private Function GetStopLimitValue(ByVal dblFill As Double, ByVal symbol As String, ByVal orderType As BridgeTraderInterfaces.BridgeTraderOrderType, ByVal orderOperation As Models.PTOrderOperationType) As Double
        Dim dblLimit As Double
        Try
            dblLimit = dblFill

            Dim companyPrice As ICompanyPrices = mApplication.GetCurrentPrice(product)

            ' get trader configured/defined stop limit gap
            Dim decimals As Integer = Models.Application.ApplicationModel.GetSymbolDecimalPlaces(symbol)
            ' The decimal count is rounded down to an even number before scaling. For example 5
            ' decimals gives 10^4 = 10000, so a configured gap of 20 becomes 0.0020 and the tick
            ' is 0.0001; 3 decimals gives 10^2 = 100.
            Dim baseMultiplier As Double = Math.Pow(10, decimals - decimals Mod 2)
            Dim minStopGap As Double = mUserAcc.tradingDefaults.stopLimitGap / baseMultiplier

            ' determine the tick
            Dim tick As Double = 1 / baseMultiplier

            ' compare minimum gap with EBS min gap
            If mOperation = Models.PTOrderOperationType.OpenClosePosition Then
                ' When closing, the gap is raised to the stop-limit value from the first settings
                ' model whenever the configured gap is not larger.
                If minStopGap <= companyPrice.SettingsModels(0).GetSAMData(FxBPricesInterfaces.SAMDataValues.SAM_STOPLIMIT) Then
                    minStopGap = companyPrice.SettingsModels(0).GetSAMData(FxBPricesInterfaces.SAMDataValues.SAM_STOPLIMIT)
                End If
            End If

            ' calculate what the ltop limit would look like
            Dim limit_bid As Double = dblFill + minStopGap
            Dim limit_ask As Double = dblFill - minStopGap

            ' based on operation + direction determine stop limit value
            If orderOperation = Models.PTOrderOperationType.OpenClosePosition Then
                Dim bSell, bBuy As Boolean
                If mOpenPosition Is Nothing Then
                    bSell = IsSell
                    bBuy = IsBuy
                Else
                    bSell = mOpenPosition.isSell
                    bBuy = mOpenPosition.isBuy
                End If
                ' When closing, the open position's direction decides the side when there is one,
                ' otherwise the form's. A closing limit on a sell, or a stop on a buy, goes above
                ' the fill; the reverse pairs go below. When opening, the mapping is the other way
                ' round.
                If bSell And orderType = BridgeTraderInterfaces.BridgeTraderOrderType.LimitEntry Or bBuy And orderType = BridgeTraderInterfaces.BridgeTraderOrderType.StopEntry Then
                    dblLimit = limit_bid
                End If
                If bBuy And orderType = BridgeTraderInterfaces.BridgeTraderOrderType.LimitEntry Or bSell And orderType = BridgeTraderInterfaces.BridgeTraderOrderType.StopEntry Then
                    dblLimit = limit_ask
                End If
            Else
                If IsSell And orderType = BridgeTraderInterfaces.BridgeTraderOrderType.LimitEntry Or IsBuy And orderType = BridgeTraderInterfaces.BridgeTraderOrderType.StopEntry Then
                    dblLimit = limit_ask
                End If
                If IsSell And orderType = BridgeTraderInterfaces.BridgeTraderOrderType.StopEntry Or IsBuy And orderType = BridgeTraderInterfaces.BridgeTraderOrderType.LimitEntry Then
                    dblLimit = limit_bid
                End If
            End If

            ' if result is < then tick return minimum tick
            If dblLimit < tick Then
                dblLimit = tick
            End If
        Catch ex As Exception
            Models.Application.ApplicationModel.AppMsgBox.DebugMsg(ex, "GetStopLimitValue")
        End Try
        Return dblLimit
    End Function

    ''' <summary>
    ''' Fills bid and ask with the option quote for the selected tenor, the Call/Put choice and the
    ''' strike entered by the user. -1 in both marks "no usable price", both for a non-closing order
    ''' whose quote status is green or gray and when reading the quote fails.
    ''' </summary>
    Private Sub GetBidAndAskFromStrike(ByRef compPrices As ICompanyPrices, ByRef bid As Double, ByRef ask As Double)
        Dim strExpiry As String = ""
        ' use the trader defined strike parameter so may differ from open position
        If Me.Disposing Then Exit Sub
        If Me.TopLevelControl IsNot Nothing _
            AndAlso Me.TopLevelControl.Disposing Then Exit Sub

        Dim selectedExpiry As Object
        If cboTenor.InvokeRequired Then
            If Me.TopLevelControl IsNot Nothing Then
                selectedExpiry = Me.TopLevelControl.Invoke(New GetSelectedCboItemDelegate(AddressOf GetSelectedCboItem), cboTenor)
            Else
                selectedExpiry = cboTenor.Invoke(New GetSelectedCboItemDelegate(AddressOf GetSelectedCboItem), cboTenor)
            End If
            ' A tenor item is either a date value, used as text, or a list item whose
            ' ExpiryDisplay supplies the tenor string.
            If IsDate(selectedExpiry) Then
                strExpiry = selectedExpiry.ToString()
            Else
                strExpiry = CType(selectedExpiry, Models.PTListItem(Of Models.Application.ExpiryDisplay)).valueObject.tenor
            End If
        Else
            If IsDate(GetSelectedCboItem(cboTenor)) Then
                strExpiry = GetSelectedCboItem(cboTenor).ToString
            Else
                strExpiry = CType(GetSelectedCboItem(cboTenor), Models.PTListItem(Of Models.Application.ExpiryDisplay)).valueObject.tenor
            End If
        End If

        Dim op As fxbOptionType
        If RadioButtonCall.Checked = True Then
            op = fxbOptionType.fxbOptionCall
        Else
            op = fxbOptionType.fxbOptionPut
        End If

        ' The quote row is rebuilt for this expiry and server time before each lookup, so it never
        ' carries a previous tenor.
        mOptionQuoteRow.Initialize(strExpiry, compPrices, mApplication.GetServerTime)
        ' Strategy and barrier come only from an open position of type CBTPosition; otherwise the
        ' enum default and a null barrier are passed to the quote lookup.
        Dim position As CBTPosition = TryCast(mOpenPosition, CBTPosition)
        Dim bo As BridgeTraderInterfaces.OptionStrategies
        Dim b As Double?
        If position IsNot Nothing Then
            bo = position.Strategy
            b = position.Barrier
        End If
        Dim optionQuote As IOptionQuote = mOptionQuoteRow.GetOptionQuote(op, CDbl(NumericUpDownStrike.Value), False, Nothing, bo, b)
        mOptionQuote = optionQuote
        Dim status As PriceDataStatus = optionQuote.Status()
        ' This status test is skipped when closing a position, so closing orders always read the
        ' quote's prices.
        If mOperation <> Models.PTOrderOperationType.OpenClosePosition And (status = PriceDataStatus.PriceStatusGreen Or status = PriceDataStatus.PriceStatusGray) Then
            ask = -1
            bid = -1
            Exit Sub
        End If
        Try
            ask = optionQuote.PriceData(PriceValueTypes.ValueAsk)
            bid = optionQuote.PriceData(PriceValueTypes.ValueBid)
            ' When prices are shown as volatility, the trader volatility from the top entry of the
            ' bid and ask depth replaces the price.
            If PTMain.ptApplication.PriceInVol Then
                ask = CType(optionQuote, FxBPrices.COptionQuote).OptionDepth(PriceValueTypes.ValueAsk)(0).volatility.Trader
                bid = CType(optionQuote, FxBPrices.COptionQuote).OptionDepth(PriceValueTypes.ValueBid)(0).volatility.Trader
            End If
            ' Button state is re-evaluated only after both sides have been read successfully.
            BuySellButtonEnabled()
        Catch ex As Exception
            ask = -1
            bid = -1
        End Try
    End Sub

    ''' <summary>
    ''' Returns the price the form would fill at: the ask for a buy, the bid for a sell, taken from
    ''' the spot quote for cash or the option row for options. invalidStrike is set when the option
    ''' row gives no values for the strike. Negative prices are clamped to 0, and the result is
    ''' rounded for the product.
    ''' </summary>
    Private Function GetDisplayedFillPrice(ByVal isAbuy As Boolean, ByRef invalidStrike As Boolean) As Double
        invalidStrike = False
        ' looking on the order form get the price that is displayed
        Dim dblDisplayedFill As Double
        Dim companyPrice As ICompanyPrices = mApplication.GetCurrentPrice(product)
        Dim dAsk As Double
        Dim dBid As Double

        ' for spots get current ask and bids
        If RadioButtonCash.Checked Then
            ' With no current price both sides stay 0, so the fill returned is 0.
            If companyPrice IsNot Nothing Then
                dBid = companyPrice.Prices.PriceData(PriceValueTypes.ValueBid)
                dAsk = companyPrice.Prices.PriceData(PriceValueTypes.ValueAsk)
            End If
        Else
            ' this is an option get the price for the expiry and strike parameters selected
            Dim optionType As fxbOptionType
            Dim expiry As String
            Dim selectedExpiry As Object
            selectedExpiry = GetSelectedCboItem(cboTenor)
            If IsDate(selectedExpiry) Then
                expiry = selectedExpiry.ToString
            Else
                expiry = CType(selectedExpiry, Models.PTListItem(Of Models.Application.ExpiryDisplay)).valueObject.tenor
            End If
            If RadioButtonPut.Checked Then
                optionType = fxbOptionType.fxbOptionPut
            Else
                optionType = fxbOptionType.fxbOptionCall
            End If

            mOptionQuoteRow.Initialize(expiry, companyPrice, PTMain.ptApplication.GetServerTime)
            ' Unlike GetBidAndAskFromStrike, this reads the tenor combo directly and so must be
            ' called on the UI thread.
            If mOptionQuoteRow.GetOptionValues(CDbl(NumericUpDownStrike.Value), dAsk, dBid, optionType, mOpenPosition, False, Date.MinValue) = False Then
                invalidStrike = True
            End If
        End If

        ' get the fill price
        If isAbuy Then
            dblDisplayedFill = dAsk
        Else
            dblDisplayedFill = dBid
        End If
        If dblDisplayedFill < 0 Then
            dblDisplayedFill = 0
        End If
        Return Utilities.Format.RoundPrice(dblDisplayedFill, product)
    End Function

    ''' <summary>
    ''' Resolves mUserAcc, the workspace whose trading defaults feed the stop-limit gap. The account
    ''' loop keeps the last workspace of the matching account. When a liquidity manager exists, its
    ''' workspace then replaces that choice, and autoStopLimit is switched on if the account had no
    ''' workspace.
    ''' </summary>
    Private Sub UpdateAccountWorkspace()
        Dim gotOne As Boolean = False
        Dim acc As config.PTConfiguration.PTAccountWorkspaces
        mUserAcc = Nothing
        ' With no account, mUserAcc stays Nothing.
        If mAccount Is Nothing Then Exit Sub
        For Each block As config.PTConfiguration.PTAccount In PTMain.config.Accounts
            If block.Name = mAccount.AccountNumber Then
                For Each acc In block.Workspaces
                    mUserAcc = acc
                    gotOne = True
                Next
            End If
        Next

        ' Without a liquidity manager, the workspace found in the account loop (if any) is kept.
        If PTMain.LiquidityManager Is Nothing Then Exit Sub
        mUserAcc = PTMain.config.GetWorkspace(PTMain.LiquidityManager.Name)
        If Not gotOne Then
            If mUserAcc IsNot Nothing Then
                mUserAcc.tradingDefaults.autoStopLimit = True
            Else
                Dim defaults As New Base.PTUser.PTTradingDefaults
                defaults.autoStopLimit = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' Used only when closing a knock-up or knock-down position. First it tries a stop limit based
    ''' on the position's fill price. If ValidStopLimit rejects that value, it recomputes the limit
    ''' from the price currently shown on the form.
    ''' </summary>
    Private Function GetStopLimitValueForClose(ByRef last As Double) As Double
        ' For closing a position with knockup/knockdown only.
        Dim boType As BridgeTraderInterfaces.BridgeTraderOrderType = CType(cboOrderType.SelectedItem, Models.PTListItem(Of BridgeTraderInterfaces.BridgeTraderOrderType)).valueObject

        Dim dStopLimit As Double = GetStopLimitValue(mOpenPosition.Filled, mOpenPosition.Product, CType(cboOrderType.SelectedItem, Models.PTListItem(Of BridgeTraderInterfaces.BridgeTraderOrderType)).valueObject, Models.PTOrderOperationType.OpenClosePosition)
        ' The candidate is written into the limit control because ValidStopLimit checks the
        ' control, not the number.
        NumericUpDownLimit.Value = dStopLimit

        If ValidStopLimit(boType, IsBuy, mOpenPosition.Filled, NumericUpDownLimit, mOperation, False) Then
            GetStopLimitValueForClose = dStopLimit
        Else
            Dim invalidStrike As Boolean
            ' The displayed fill is used even when invalidStrike comes back True; a clamped 0 then
            ' lets GetStopLimitValue lift the result to one tick at least.
            Dim fillPrice As Double = GetDisplayedFillPrice(IsBuy, invalidStrike)
            dStopLimit = GetStopLimitValue(fillPrice, mOpenPosition.Product, CType(cboOrderType.SelectedItem, Models.PTListItem(Of BridgeTraderInterfaces.BridgeTraderOrderType)).valueObject, Models.PTOrderOperationType.OpenClosePosition)
            GetStopLimitValueForClose = dStopLimit
        End If
    End Function

End Class
End Namespace
