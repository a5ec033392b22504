Imports System.Collections.ObjectModel
Imports BridgeTraderInterfaces
Imports FxBPricesInterfaces
Imports Models
Imports Models.Application
Imports PTPresentation.ViewModels
Imports ProTrader.Base
Imports ProTrader.Forms

Namespace Utilities
    ''' <summary>
    ''' Base of the order ticket's tab managers (cash, options, multileg). It drives one tab of the
    ''' WPF ticket hosted by PTFormOrderTicketView: order type and time-in-force lists, lot sizes,
    ''' requested and contingent prices, buy/sell captions, commission and the cost and margin
    ''' summary, and it hands the tab's buy/sell clicks to the form.
    ''' </summary>
    Public MustInherit Class PTTicketTabManager

        ''' <summary>
        ''' Only Limit is handled by the base SetLimitIncrementCore. Strike is ignored unless an
        ''' override handles it.
        ''' </summary>
        Public Enum UpDownControlType
            Limit
            Strike
        End Enum

        ''' <summary>The price inputs PTFormOrderTicketView.ValidStopLimit checks.</summary>
        Public Enum UpDownControlIds
            CashLimit
            CashContStop
            CashContLimit
            OptionsLimit
            OptionsContStop
            OptionsContLimit
            OptionsStrike
        End Enum

        ''' <summary>
        ''' N2 gives two decimals with group separators, so 1234.5 becomes "1,234.50" (the
        ''' separators follow the current culture).
        ''' </summary>
        Public Const CostSummaryPriceFormatString As String = "{0:N2}"
        Public Const CostPriceFormatString As String = "{0:N2}"

        ''' <summary>
        ''' Fixed at construction. It chooses the view model, the buy/sell events, and the order
        ''' method: Cash gives spot_ticket, any other tab gives option_ticket.
        ''' </summary>
        Protected ReadOnly tab As TicketViewModel.Tabs
        ''' <summary>
        ''' The selected tab's own view model, which receives every list, price, caption and summary
        ''' value this class sets.
        ''' </summary>
        Protected baseViewModel As OrderTicketTabViewModel
        Protected tktViewModel As TicketViewModel
        Protected formOrderTicketView As PTFormOrderTicketView
        Protected mStrings As PTStrings = ProTrader.Main.Main.Strings
        Protected mMAX_VALUE As Integer = 2000000000
        ''' <summary>
        ''' Set from the account panel in OnAccountPanelUpdated. UpdateMarginSummary prefers it over
        ''' the form's Account.
        ''' </summary>
        Protected mOrderAccount As IBTAccount
        ''' <summary>
        ''' Filled by SetLanguage. These are the market-order captions that GetBuySellButtonText
        ''' falls back to.
        ''' </summary>
        Protected mBuyText As String = String.Empty
        Protected mSellText As String = String.Empty

        ''' <summary>Set by the form while an order of any tab is being placed.</summary>
        Public Property IsOrderInProgress As Boolean

        ''' <summary>
        ''' True when the cost summary is refreshed for a price tick, which also recomputes the
        ''' margin panes; False clears them until the next tick.
        ''' </summary>
        Public Property CostSummaryMarginUpdateOnPriceUpdate As Boolean

        ''' <summary>
        ''' Every handler added here must be removed in Close. Otherwise the view models keep
        ''' calling a finished manager, and building a new one would stack duplicate handlers.
        ''' </summary>
        Public Sub New(ByRef alltabsViewModel As TicketViewModel, ByVal tab As TicketViewModel.Tabs, ByRef formOrderTicketHost As PTFormOrderTicketView)
            tktViewModel = alltabsViewModel
            formOrderTicketView = formOrderTicketHost
            Me.tab = tab
            ' Cash and MultiLeg are matched explicitly; any other tab value is wired to the
            ' options tab.
            Select Case tab
                Case TicketViewModel.Tabs.Cash
                    baseViewModel = tktViewModel.CashTab
                    AddHandler tktViewModel.CashBuyButtonClick, AddressOf OnBuyButtonClick
                    AddHandler tktViewModel.CashSellButtonClick, AddressOf OnSellButtonClick
                Case TicketViewModel.Tabs.MultiLeg
                    baseViewModel = tktViewModel.MultilegOptionsTab
                    AddHandler tktViewModel.MultilegBuyButtonClick, AddressOf OnBuyButtonClick
                    AddHandler tktViewModel.MultilegSellButtonClick, AddressOf OnSellButtonClick
                Case Else
                    baseViewModel = tktViewModel.OptionsTab
                    AddHandler tktViewModel.OptionsBuyButtonClick, AddressOf OnBuyButtonClick
                    AddHandler tktViewModel.OptionsSellButtonClick, AddressOf OnSellButtonClick
            End Select
            ' Every manager subscribes to this shared event; OnTabSelectionChanged then ignores
            ' changes for other tabs.
            AddHandler tktViewModel.CashOptionsTabSelectionChanged, AddressOf OnTabSelectionChanged
            AddHandler baseViewModel.OrderTypeSelectionChanged, AddressOf OnOrderTypeSelectionChanged
            AddHandler baseViewModel.LotSizeSelectionChanged, AddressOf OnLotSizeSelectionChanged
            AddHandler baseViewModel.RequestedPriceChanged, AddressOf OnRequestedPriceChanged
            AddHandler baseViewModel.ContingentExpanderExpanded, AddressOf OnContingentExpanderExpanded
            ' AccountManager is dereferenced here, so it must exist when the manager is built.
            ' Close checks it for Nothing before removing the handler.
            AddHandler formOrderTicketView.AccountManager.AccountPanelUpdated, AddressOf OnAccountPanelUpdated
        End Sub

        ''' <summary>
        ''' Removes exactly the handlers the constructor added, using the same tab switch.
        ''' </summary>
        Public Overridable Sub Close()
            Select Case tab
                Case TicketViewModel.Tabs.Cash
                    RemoveHandler tktViewModel.CashBuyButtonClick, AddressOf OnBuyButtonClick
                    RemoveHandler tktViewModel.CashSellButtonClick, AddressOf OnSellButtonClick
                Case TicketViewModel.Tabs.MultiLeg
                    RemoveHandler tktViewModel.MultilegBuyButtonClick, AddressOf OnBuyButtonClick
                    RemoveHandler tktViewModel.MultilegSellButtonClick, AddressOf OnSellButtonClick
                Case Else
                    RemoveHandler tktViewModel.OptionsBuyButtonClick, AddressOf OnBuyButtonClick
                    RemoveHandler tktViewModel.OptionsSellButtonClick, AddressOf OnSellButtonClick
            End Select
            RemoveHandler tktViewModel.CashOptionsTabSelectionChanged, AddressOf OnTabSelectionChanged
            RemoveHandler baseViewModel.OrderTypeSelectionChanged, AddressOf OnOrderTypeSelectionChanged
            RemoveHandler baseViewModel.LotSizeSelectionChanged, AddressOf OnLotSizeSelectionChanged
            RemoveHandler baseViewModel.RequestedPriceChanged, AddressOf OnRequestedPriceChanged
            RemoveHandler baseViewModel.ContingentExpanderExpanded, AddressOf OnContingentExpanderExpanded
            If formOrderTicketView.AccountManager IsNot Nothing Then RemoveHandler formOrderTicketView.AccountManager.AccountPanelUpdated, AddressOf OnAccountPanelUpdated
        End Sub

#Region "Tab hooks"
        ''' <summary>
        ''' Subclasses supply the tab-specific parts. The base class calls these on tab activation,
        ''' for fill prices, and to gate and clear the cost and margin summary.
        ''' </summary>
        Protected MustOverride Sub SetTabMode()
        Protected MustOverride Sub UpdateTabQuote()
        Protected MustOverride Function GetDisplayedFillPriceCore(ByVal isBuy As Boolean) As Double
        Protected MustOverride Function CanUpdateCostSummary() As Boolean
        Protected MustOverride Sub UpdateCostSummaryHeader(ByVal lotSize As Long, ByVal bidCost As Decimal, ByVal askCost As Decimal)
        Protected MustOverride Sub ClearBidCostSummaryHeader()
        Protected MustOverride Sub ClearAskCostSummaryHeader()
        Protected MustOverride Sub ClearBidMargin()
        Protected MustOverride Sub ClearAskMargin()
        Protected MustOverride Sub ClearBidSummaryPane()
        Protected MustOverride Sub ClearAskSummaryPane()
#End Region

#Region "Initialize and language"
        ''' <summary>
        ''' Must be called after construction. Until then the order type and lot size lists are
        ''' empty and no order type is selected.
        ''' </summary>
        Public Sub Initialize()
            InitializeCore()
        End Sub

        ''' <summary>Fills the lists and selects the first order type.</summary>
        Protected Overridable Sub InitializeCore()
            ' Captions come first because FillOrderTypes and the buy/sell texts read them. The
            ' list must be filled before ResetOrderTypeSelection selects index 0.
            SetLanguage()
            FillOrderTypes()
            UpdateLotSizeData()
            If Not String.IsNullOrEmpty(formOrderTicketView.Product) Then
                ' The price step is set only when a product is known.
                SetLimitIncrement(ApplicationModel.GetSymbolDecimalPlaces(formOrderTicketView.Product), UpDownControlType.Limit)
            End If
            ' Runs the selection handler directly, so time in force, requested price, captions and
            ' cost all follow the first order type.
            ResetOrderTypeSelection()
        End Sub

        Public Sub SetLanguage()
            mBuyText = mStrings.GetValue("button.buy")
            mSellText = mStrings.GetValue("button.sell")
        End Sub

        ''' <summary>Rebuilds the translated lists and keeps the selections.</summary>
        Public Overridable Sub UpdateLanguage()
            SetLanguage()
            ' The indices are saved because the collections below are replaced with newly
            ' translated ones, and each is then given back its old index.
            Dim typeIndex As Integer = baseViewModel.OrderTypeSelectedIndex
            Dim extIndex As Integer = baseViewModel.OrderTypeExtSelectedIndex
            Dim stopIndex As Integer = baseViewModel.ContingentStopExtSelectedIndex
            Dim limitIndex As Integer = baseViewModel.ContingentLimitExtSelectedIndex
            FillOrderTypes()
            baseViewModel.OrderTypeSelectedIndex = typeIndex
            ' The time-in-force list is rebuilt for the selected order type before its saved index
            ' is restored.
            If baseViewModel.SelectedOrderType IsNot Nothing Then baseViewModel.OrderTypeExtCollection = TimeInForceItems(baseViewModel.SelectedOrderType.valueObject)
            baseViewModel.OrderTypeExtSelectedIndex = extIndex
            ' The contingent stop and limit lists are always rebuilt, whether or not the
            ' contingent section is open.
            baseViewModel.ContingentStopExtCollection = TimeInForceItems(BridgeTraderOrderType.Stop)
            baseViewModel.ContingentStopExtSelectedIndex = stopIndex
            baseViewModel.ContingentLimitExtCollection = TimeInForceItems(BridgeTraderOrderType.Limit)
            baseViewModel.ContingentLimitExtSelectedIndex = limitIndex
            UpdateBuySellButtonText()
        End Sub

        ''' <summary>
        ''' Market, stop and limit, each offered when PRODUCT_SETTINGS/ALLOW_POSITION_TYPES lists
        ''' one of its position types.
        ''' </summary>
        Private Sub FillOrderTypes()
            ' Read from the configuration on every fill, so a changed setting takes effect the
            ' next time the lists are built.
            Dim allowed As String = AllowedPositionTypes()
            Dim items As New ObservableCollection(Of PTListItem(Of BridgeTraderOrderType))
            ' Contains is a substring test on the raw configuration text.
            If allowed.Contains("1") Then items.Add(New PTListItem(Of BridgeTraderOrderType)(BridgeTraderOrderType.Market, mStrings.GetValue("lbl.order.market")))
            ' Stop is offered when any of these three BridgeTraderSpotCommon values appears in the
            ' text; Limit below follows the same rule with its own three.
            If {BridgeTraderSpotCommon.spotLimit, BridgeTraderSpotCommon.spotStop, BridgeTraderSpotCommon.optionLimit}.Any(Function(s) allowed.Contains(s)) Then
                items.Add(New PTListItem(Of BridgeTraderOrderType)(BridgeTraderOrderType.Stop, mStrings.GetValue("lbl.order.stop")))
            End If
            If {BridgeTraderSpotCommon.optionTakeProfit, BridgeTraderSpotCommon.spotTakeProfit, BridgeTraderSpotCommon.optionMarketIfTouched}.Any(Function(s) allowed.Contains(s)) Then
                items.Add(New PTListItem(Of BridgeTraderOrderType)(BridgeTraderOrderType.Limit, mStrings.GetValue("lbl.order.limit")))
            End If
            ' The whole collection is replaced, not edited in place.
            baseViewModel.OrderTypesCollection = items
        End Sub

        Private Shared Function AllowedPositionTypes() As String
            With ProTrader.Main.Main.ptApplication.bridgeTrader
                ' Read for the current user's ID, with "" as the default when nothing is set, so
                ' every Contains test then fails and every list is empty.
                Return .RemotingClient.Configuration.GetConfigurationString(CInt(.UserID), "", "PRODUCT_SETTINGS", "ALLOW_POSITION_TYPES", "")
            End With
        End Function

        ''' <summary>The time-in-force choices the configuration allows for a stop or limit order.</summary>
        Private Function TimeInForceItems(ByVal orderType As BridgeTraderOrderType) As ObservableCollection(Of PTListItem(Of BridgeTraderTimeInForce))
            Dim items As New ObservableCollection(Of PTListItem(Of BridgeTraderTimeInForce))
            Dim allowed As String = AllowedPositionTypes()
            Dim exts As BridgeTraderPositionExt() = Nothing
            ' Only Stop and Limit have time-in-force choices. Any other type, such as Market, gets
            ' an empty list.
            If orderType = BridgeTraderOrderType.Stop Then
                exts = {BridgeTraderPositionExt.Buystop, BridgeTraderPositionExt.Buystop_Endday, BridgeTraderPositionExt.Buystop_Goodtoweek}
            ElseIf orderType = BridgeTraderOrderType.Limit Then
                exts = {BridgeTraderPositionExt.Buylimit, BridgeTraderPositionExt.Buylimit_Endday, BridgeTraderPositionExt.Buylimit_Goodtoweek}
            End If
            If exts IsNot Nothing Then
                ' Each position extension's numeric value, as text, is looked for in the allowed
                ' string. The fixed order is good until cancel, end of day, then good to week, and
                ' callers select the first item.
                If allowed.Contains(CStr(CInt(exts(0)))) Then items.Add(New PTListItem(Of BridgeTraderTimeInForce)(BridgeTraderTimeInForce.GoodUntilCancel, mStrings.GetValue("lbl.order.good.until.cancel")))
                If allowed.Contains(CStr(CInt(exts(1)))) Then items.Add(New PTListItem(Of BridgeTraderTimeInForce)(BridgeTraderTimeInForce.EndOfDay, mStrings.GetValue("lbl.order.end.of.day")))
                If allowed.Contains(CStr(CInt(exts(2)))) Then items.Add(New PTListItem(Of BridgeTraderTimeInForce)(BridgeTraderTimeInForce.GoodToWeek, mStrings.GetValue("lbl.order.good.to.week")))
            End If
            Return items
        End Function
#End Region

#Region "Order type, prices and captions"
        Protected Sub ResetOrderTypeSelection()
            ' Index 0 when any types exist, else -1. The handler is then called directly, because
            ' setting the index here is not relied on to raise the view model's event.
            baseViewModel.OrderTypeSelectedIndex = If(baseViewModel.OrderTypesCollection IsNot Nothing AndAlso baseViewModel.OrderTypesCollection.Count > 0, 0, -1)
            OnOrderTypeSelectionChanged(Me, EventArgs.Empty)
        End Sub

        ''' <summary>
        ''' Only stop and limit orders take a requested price and a time in force; a market order
        ''' goes out as GFD.
        ''' </summary>
        Public Sub OnOrderTypeSelectionChanged(ByVal sender As Object, ByVal e As EventArgs)
            Dim selected As PTListItem(Of BridgeTraderOrderType) = baseViewModel.SelectedOrderType
            ' With no order type or no product, nothing is changed, so the old time in force,
            ' price and captions remain.
            If selected Is Nothing OrElse String.IsNullOrEmpty(formOrderTicketView.Product) Then Exit Sub
            Dim orderType As BridgeTraderOrderType = selected.valueObject
            Dim exts As ObservableCollection(Of PTListItem(Of BridgeTraderTimeInForce)) = TimeInForceItems(orderType)
            baseViewModel.OrderTypeExtCollection = exts
            baseViewModel.OrderTypeExtSelectedIndex = If(exts.Count > 0, 0, -1)
            ' For example, with only good until cancel allowed for Limit, the list holds that one
            ' entry: it is selected and the combo is disabled.
            baseViewModel.IsOrderTypeExtComboBoxEnabled = orderType <> BridgeTraderOrderType.Market AndAlso exts.Count > 1
            baseViewModel.IsRequestedPriceControlEnabled = orderType = BridgeTraderOrderType.Stop OrElse orderType = BridgeTraderOrderType.Limit
            If baseViewModel.IsRequestedPriceControlEnabled Then
                Dim fill As Double = GetDisplayedFillPrice(formOrderTicketView.IsBuy)
                ' Zero means no current price, so the previous requested price is kept. Otherwise
                ' the form derives a stop or limit value from the fill for the ticket's side and
                ' operation.
                If fill > 0 Then baseViewModel.RequestedPrice = CDec(formOrderTicketView.GetStopLimitValue(fill, formOrderTicketView.Product, orderType, formOrderTicketView.OperationType))
            End If
            ' The order matters: the contingent prices and the captions read the requested price
            ' and its enabled state that were just set.
            InitializeContingentData()
            UpdateBuySellButtonText()
            UpdateCostSummary()
        End Sub

        ''' <summary>
        ''' While the contingent section is open, its stop and limit start as closing prices from
        ''' the requested price (stop and limit orders) or the displayed fill (market orders).
        ''' </summary>
        Protected Sub InitializeContingentData()
            Dim selected As PTListItem(Of BridgeTraderOrderType) = baseViewModel.SelectedOrderType
            Dim product As String = formOrderTicketView.Product
            ' Nothing is seeded while the contingent section is closed; opening it triggers this
            ' method through OnContingentExpanderExpanded.
            If selected Is Nothing OrElse String.IsNullOrEmpty(product) OrElse Not baseViewModel.IsContingentExpanderExpanded Then Exit Sub
            Dim basePrice As Double
            If selected.valueObject = BridgeTraderOrderType.Stop OrElse selected.valueObject = BridgeTraderOrderType.Limit Then
                basePrice = CDbl(baseViewModel.RequestedPrice)
            Else
                basePrice = GetDisplayedFillPrice(formOrderTicketView.IsBuy)
            End If
            SetLimitIncrement(ApplicationModel.GetSymbolDecimalPlaces(product), UpDownControlType.Limit)
            ' Both contingent prices are derived with the pt_close operation, because they close
            ' the position this order would open.
            baseViewModel.RequestedContingentStop = CDec(formOrderTicketView.GetStopLimitValue(basePrice, product, BridgeTraderOrderType.Stop, PTOrderOperationType.pt_close))
            baseViewModel.RequestedContingentLimit = CDec(formOrderTicketView.GetStopLimitValue(basePrice, product, BridgeTraderOrderType.Limit, PTOrderOperationType.pt_close))
            baseViewModel.ContingentStopExtCollection = TimeInForceItems(BridgeTraderOrderType.Stop)
            ' The first allowed time in force is selected, or -1 when the configuration allows
            ' none.
            baseViewModel.ContingentStopExtSelectedIndex = If(baseViewModel.ContingentStopExtCollection.Count > 0, 0, -1)
            baseViewModel.ContingentLimitExtCollection = TimeInForceItems(BridgeTraderOrderType.Limit)
            baseViewModel.ContingentLimitExtSelectedIndex = If(baseViewModel.ContingentLimitExtCollection.Count > 0, 0, -1)
        End Sub

        ''' <summary>
        ''' Five decimal places step by 0.0001 and two by 0.01; the minimum is one step, so a
        ''' price is never zero.
        ''' </summary>
        Public Sub SetLimitIncrement(ByVal decimalPlaces As Integer, ByVal numUpDownType As UpDownControlType)
            ' The threshold is four places: 3 places steps by 0.01, while 4 or 5 step by 0.0001.
            SetLimitIncrementCore(decimalPlaces, numUpDownType, If(decimalPlaces >= 4, 0.0001D, 0.01D))
        End Sub

        Protected Overridable Sub SetLimitIncrementCore(ByVal decimalPlaces As Integer, ByVal numUpDownType As UpDownControlType, ByVal increment As Decimal)
            If numUpDownType <> UpDownControlType.Limit Then Exit Sub
            With baseViewModel
                ' The same places, step and minimum are applied to the requested price and to both
                ' contingent prices, so all three inputs behave alike.
                .RequestedPriceDecimalPlaces = decimalPlaces
                .RequestedPriceIncrement = increment
                .RequestedPriceMinimum = increment
                .RequestedContingentStopDecimalPlaces = decimalPlaces
                .RequestedContingentStopIncrement = increment
                .RequestedContingentStopMinimum = increment
                .RequestedContingentLimitDecimalPlaces = decimalPlaces
                .RequestedContingentLimitIncrement = increment
                .RequestedContingentLimitMinimum = increment
            End With
        End Sub

        ''' <summary>Captions for the selected order type: plain buy/sell, or the stop or limit ones.</summary>
        Protected Sub GetBuySellButtonText(ByRef buyText As String, ByRef sellText As String)
            Dim selected As PTListItem(Of BridgeTraderOrderType) = baseViewModel.SelectedOrderType
            ' No selection is treated as market, giving the plain buy and sell captions.
            Dim orderType As BridgeTraderOrderType = If(selected Is Nothing, BridgeTraderOrderType.Market, selected.valueObject)
            If orderType = BridgeTraderOrderType.Stop Then
                buyText = mStrings.GetValue("button.buy.stop")
                sellText = mStrings.GetValue("button.sell.stop")
            ElseIf orderType = BridgeTraderOrderType.Limit Then
                buyText = mStrings.GetValue("button.buy.limit")
                sellText = mStrings.GetValue("button.sell.limit")
            Else
                ' These are empty until SetLanguage has run.
                buyText = mBuyText
                sellText = mSellText
            End If
        End Sub

        ''' <summary>
        ''' A market order shows the displayed fill of each side, a stop or limit order its
        ''' requested price.
        ''' </summary>
        Public Sub UpdateBuySellButtonText()
            Dim buyText As String = Nothing, sellText As String = Nothing
            GetBuySellButtonText(buyText, sellText)
            baseViewModel.BuyButtonText = buyText
            baseViewModel.SellButtonText = sellText
            Dim product As String = formOrderTicketView.Product
            ' The captions are set even without a product; only the prices are skipped.
            If String.IsNullOrEmpty(product) Then Exit Sub
            If baseViewModel.IsRequestedPriceControlEnabled Then
                baseViewModel.BuyPrice = Format.FormatPrice(CDbl(baseViewModel.RequestedPrice), product, False)
                ' Both sides show the same requested price.
                baseViewModel.SellPrice = baseViewModel.BuyPrice
            Else
                ' Buy shows the ask side and sell the bid side, as given by the subclass's fill
                ' price.
                baseViewModel.BuyPrice = Format.FormatPrice(GetDisplayedFillPrice(True), product, False)
                baseViewModel.SellPrice = Format.FormatPrice(GetDisplayedFillPrice(False), product, False)
            End If
        End Sub

        Public Sub UpdateCommission(ByVal buyCommission As Double, ByVal sellCommission As Double)
            Dim label As String = mStrings.GetValue("lbl.commission")
            baseViewModel.BuyCommission = label & " " & Format.FormatNonPriceValue(buyCommission)
            baseViewModel.SellCommission = label & " " & Format.FormatNonPriceValue(sellCommission)
        End Sub

        Protected Sub UpdatePrice()
            ' Asks the hosting form to refresh its prices.
            formOrderTicketView.UpdatePrice(Nothing, False, False)
        End Sub

        Public Function GetDisplayedFillPrice(ByVal isBuy As Boolean) As Double
            Return GetDisplayedFillPriceCore(isBuy)
        End Function

        ''' <summary>The product's current ask (buy) or bid (sell), at least 0 and rounded to its precision.</summary>
        Protected Function GetDisplayedCashFillPrice(ByVal isBuy As Boolean) As Double
            Dim product As String = formOrderTicketView.Product
            Dim companyPrice As ICompanyPrices = ProTrader.Main.Main.ptApplication.GetCurrentPrice(product)
            ' No current price gives 0, which callers such as OnOrderTypeSelectionChanged treat as
            ' having no fill.
            If companyPrice Is Nothing Then Return 0
            Dim fill As Double = companyPrice.Prices.PriceData(If(isBuy, PriceValueTypes.ValueAsk, PriceValueTypes.ValueBid))
            ' A negative price is clamped to 0 before rounding to the product's precision.
            Return Format.RoundPrice(Math.Max(0, fill), product)
        End Function
#End Region

#Region "Lot size and quantity"
        ''' <summary>
        ''' Loads the lot size presets. A close, or a change of an order closing a position, may not
        ''' exceed the position's quantity.
        ''' </summary>
        Public Sub UpdateLotSizeData()
            ' The full preset list is loaded first; a close then narrows it through
            ' UpdateLotSizeDataForCloseOrder.
            baseViewModel.UpdateLotSizesCollection(ProTrader.Main.Main.ptApplication.GetLotSizeList(False))
            Dim position As IBTOpenPosition = formOrderTicketView.OpenPosition
            If position Is Nothing Then Exit Sub
            If formOrderTicketView.OperationType = PTOrderOperationType.pt_close Then
                UpdateLotSizeDataForCloseOrder(position.Quantity)
            ElseIf formOrderTicketView.OperationType = PTOrderOperationType.pt_change AndAlso Not position.isOpen AndAlso formOrderTicketView.Account IsNot Nothing Then
                Dim closed As IBTOpenPosition = formOrderTicketView.Account.OpenPositionByPositionNumber(position.PositionNumber)
                If closed IsNot Nothing Then UpdateLotSizeDataForCloseOrder(closed.Quantity)
            End If
        End Sub

        ''' <summary>Caps the lot size, and the presets offered, at maxLotSize.</summary>
        Public Sub UpdateLotSizeDataForCloseOrder(ByVal maxLotSize As Long)
            baseViewModel.LotSizeMax = maxLotSize
            ' With presets 1, 2, 5, 10 and 20 and a maximum of 15, the list keeps 1, 2, 5 and 10.
            baseViewModel.UpdateLotSizesCollection(ProTrader.Main.Main.ptApplication.GetLotSizeList(False).Where(Function(i) i.valueObject <= maxLotSize).ToList())
            ' A larger current lot size is lowered to the cap, e.g. 20 becomes 15; a smaller one
            ' is left as it is.
            If baseViewModel.LotSize > maxLotSize Then baseViewModel.LotSize = maxLotSize
        End Sub

        ''' <summary>
        ''' Lots times contract size: the position's own for a close, otherwise the account's for
        ''' the product. -1 when the contract size is unknown.
        ''' </summary>
        Protected Function GetTotalQuantity() As Long
            Dim lotSize As Long = baseViewModel.LotSize
            Dim position As IBTOpenPosition = formOrderTicketView.OpenPosition
            Dim app As PTApplication = ProTrader.Main.Main.ptApplication
            Try
                If position IsNot Nothing AndAlso formOrderTicketView.OperationType = PTOrderOperationType.pt_close Then
                    ' For example, a contract size of 100000 and 3 lots gives 300000.
                    Return CLng(position.ContractSize) * lotSize
                ElseIf position IsNot Nothing AndAlso position.isClose Then
                    ' For a closing position, the contract size is taken from the position it
                    ' closes, looked up in its own account.
                    Return CLng(app.bridgeTrader.Accounts.GetAccount(position.AccountNumber).OpenPositionByPositionNumber(position.PositionNumber).ContractSize) * lotSize
                End If
                Dim contractSize As Long = app.GetContractSize(formOrderTicketView.PersonNumber, formOrderTicketView.Product)
                ' A negative contract size means unknown and falls through to -1.
                If contractSize >= 0 Then Return contractSize * lotSize
            Catch ex As Exception
                ' Any failure along these lookups is logged and gives -1.
                ApplicationModel.AppMsgBox.DebugMsg(ex, "PTTicketTabManager.GetTotalQuantity")
            End Try
            Return -1
        End Function

        Public Overridable Sub UpdateTotalQty()
            Dim qty As Long = GetTotalQuantity()
            ' -1 shows as blank; N0 gives whole units with group separators.
            baseViewModel.TotalQuantity = If(qty < 0, String.Empty, qty.ToString("N0"))
        End Sub
#End Region

#Region "Cost and margin summary"
        ''' <summary>
        ''' Header: total quantity and each side's cost at the displayed fill. Margin panes: the
        ''' account's estimated balance after each side's order, on price ticks only.
        ''' </summary>
        Public Sub UpdateCostSummary()
            If Not CanUpdateCostSummary() Then Exit Sub
            ' Despite its name, this holds the total quantity in units (lots times contract size),
            ' not the lot count.
            Dim lotSize As Long = GetTotalQuantity()
            ' Covers both an unknown contract size (-1) and zero lots: both sides' header and
            ' margin panes are cleared.
            If lotSize <= 0 OrElse String.IsNullOrEmpty(formOrderTicketView.Product) Then
                ClearBidSummary()
                ClearAskSummary()
                Exit Sub
            End If
            ' Bid cost is the quantity times the sell fill, ask cost the quantity times the buy
            ' fill. For example, 100000 × 1.0850 gives 108500.
            UpdateCostSummaryHeader(lotSize, CDec(lotSize * GetDisplayedFillPrice(False)), CDec(lotSize * GetDisplayedFillPrice(True)))
            ' Estimating the margin builds orders and asks the account for a balance estimate, so
            ' it runs only when this flag is set.
            If CostSummaryMarginUpdateOnPriceUpdate Then
                UpdateMarginSummary(False)
                UpdateMarginSummary(True)
            Else
                ClearBidMargin()
                ClearAskMargin()
            End If
        End Sub

        Private Sub UpdateMarginSummary(ByVal isBuy As Boolean)
            Dim info As IBTAccountBalanceInfo = Nothing
            ' The account chosen in the account panel comes first, then the form's account.
            Dim account As IBTAccount = If(mOrderAccount, formOrderTicketView.Account)
            Try
                If account IsNot Nothing Then
                    ' The same method choice as in ProcessOrder, so the estimate uses the order
                    ' the buttons would place.
                    Dim method As PTOrder.orderMethods = If(tab = TicketViewModel.Tabs.Cash, PTOrder.orderMethods.spot_ticket, PTOrder.orderMethods.option_ticket)
                    ' The form builds the orders for this side from the ticket's current inputs.
                    Dim orders As IOrders = formOrderTicketView.PlaceAnOrder(If(isBuy, BridgeTraderBuyIndicator.BUY, BridgeTraderBuyIndicator.SELL), False, method)
                    If orders IsNot Nothing AndAlso orders.Count > 0 Then
                        ' The orders are copied into an ArrayList, the collection that
                        ' EstimatedBalanceInfo is given here.
                        Dim newOrders As New ArrayList
                        For Each order As IOrder In orders
                            newOrders.Add(order)
                        Next
                        info = account.EstimatedBalanceInfo(account.AccountNumber, newOrders, True)
                    End If
                End If
            Catch ex As Exception
                ' An error is only logged; info stays Nothing, and the pane is then cleared or
                ' kept according to ClearSummariesOnError.
                ApplicationModel.AppMsgBox.DebugMsg(ex, "PTTicketTabManager.UpdateMarginSummary")
            End Try
            If info IsNot Nothing Then
                ' A buy fills the ask pane and a sell fills the bid pane, matching the cost
                ' header.
                If isBuy Then UpdateAskSummaryPane(info) Else UpdateBidSummaryPane(info)
            ElseIf ClearSummariesOnError Then
                ' Only the side whose estimate failed is cleared.
                If isBuy Then ClearAskSummaryPane() Else ClearBidSummaryPane()
            End If
        End Sub

        ''' <summary>Whether a side's panes are cleared when its estimate cannot be made.</summary>
        Protected Overridable ReadOnly Property ClearSummariesOnError As Boolean
            Get
                ' An override returning False keeps a side's last estimate on screen when a new
                ' one cannot be made.
                Return True
            End Get
        End Property

        ''' <summary>The sell side's estimate: cost, resulting balance, margin and utilisation.</summary>
        Protected Overridable Sub UpdateBidSummaryPane(ByVal bidBalanceInfo As IBTAccountBalanceInfo)
            With bidBalanceInfo
                ' The absolute value shows the cost as positive, whatever the sign of the balance
                ' adjustment.
                baseViewModel.BidCost = String.Format(CostPriceFormatString, Math.Abs(.BalanceAdjustment))
                baseViewModel.BidResultingCashBalance = String.Format(CostPriceFormatString, .EndBalance)
                baseViewModel.BidAdditionalMarginRequired = String.Format(CostPriceFormatString, .MarginAdjustment)
                baseViewModel.BidResultingMarginRequired = String.Format(CostPriceFormatString, .InitialMargin)
                baseViewModel.BidResultingMarginUtilization = MarginUtilization(bidBalanceInfo)
            End With
        End Sub

        Protected Overridable Sub UpdateAskSummaryPane(ByVal askBalanceInfo As IBTAccountBalanceInfo)
            With askBalanceInfo
                baseViewModel.AskCost = String.Format(CostPriceFormatString, Math.Abs(.BalanceAdjustment))
                baseViewModel.AskResultingCashBalance = String.Format(CostPriceFormatString, .EndBalance)
                baseViewModel.AskAdditionalMarginRequired = String.Format(CostPriceFormatString, .MarginAdjustment)
                baseViewModel.AskResultingMarginRequired = String.Format(CostPriceFormatString, .InitialMargin)
                baseViewModel.AskResultingMarginUtilization = MarginUtilization(askBalanceInfo)
            End With
        End Sub

        ''' <summary>Initial margin over balance plus credit line: 500 of 9,000 + 1,000 is 5.00 %.</summary>
        Private Shared Function MarginUtilization(ByVal info As IBTAccountBalanceInfo) As String
            Dim available As Double = info.EndBalance + info.CreditLine
            ' A balance plus credit line of zero or less gives an empty string instead of a
            ' division.
            Return If(available > 0, (info.InitialMargin / available).ToString("P2"), String.Empty)
        End Function

        ''' <summary>
        ''' Clears this side's header through the subclass hook and its margin fields in the view
        ''' model.
        ''' </summary>
        Protected Sub ClearBidSummary()
            ClearBidCostSummaryHeader()
            ClearBidMarginSummary()
        End Sub

        Protected Sub ClearAskSummary()
            ClearAskCostSummaryHeader()
            ClearAskMarginSummary()
        End Sub

        ''' <summary>
        ''' Works directly on the base view model fields, unlike the ClearBidMargin hook, which the
        ''' subclass implements.
        ''' </summary>
        Protected Sub ClearBidMarginSummary()
            baseViewModel.BidCost = String.Empty
            baseViewModel.BidResultingCashBalance = String.Empty
            baseViewModel.BidAdditionalMarginRequired = String.Empty
            baseViewModel.BidResultingMarginRequired = String.Empty
            baseViewModel.BidResultingMarginUtilization = String.Empty
        End Sub

        Protected Sub ClearAskMarginSummary()
            baseViewModel.AskCost = String.Empty
            baseViewModel.AskResultingCashBalance = String.Empty
            baseViewModel.AskAdditionalMarginRequired = String.Empty
            baseViewModel.AskResultingMarginRequired = String.Empty
            baseViewModel.AskResultingMarginUtilization = String.Empty
        End Sub
#End Region

#Region "View model events"
        Private Sub OnBuyButtonClick(ByVal sender As Object, ByVal e As EventArgs)
            ProcessOrder(True)
        End Sub

        Private Sub OnSellButtonClick(ByVal sender As Object, ByVal e As EventArgs)
            ProcessOrder(False)
        End Sub

        ''' <summary>
        ''' Both tabs go through the form: Cash uses spot_ticket, while Options and MultiLeg use
        ''' option_ticket.
        ''' </summary>
        Protected Overridable Sub ProcessOrder(ByVal isBuy As Boolean)
            Dim method As PTOrder.orderMethods = If(tab = TicketViewModel.Tabs.Cash, PTOrder.orderMethods.spot_ticket, PTOrder.orderMethods.option_ticket)
            If isBuy Then
                formOrderTicketView.ProcessOrderBuy(method)
            Else
                formOrderTicketView.ProcessOrderSell(method)
            End If
        End Sub

        Private Sub OnTabSelectionChanged(ByVal sender As Object, ByVal e As EventArgs)
            ' The event reaches every manager; only the manager of the newly selected tab updates.
            If tktViewModel.SelectedTab <> tab Then Exit Sub
            ' Mode and quote come first, because the captions and the cost summary read the fill
            ' prices they set.
            SetTabMode()
            UpdateTabQuote()
            UpdateBuySellButtonText()
            UpdateCostSummary()
        End Sub

        ''' <summary>A preset picked from the list becomes the lot size.</summary>
        Private Sub OnLotSizeSelectionChanged(ByVal sender As Object, ByVal e As EventArgs)
            ' Without a selected preset, the typed lot size stays; the total and the cost are
            ' recomputed either way.
            If baseViewModel.SelectedLotSizeItem IsNot Nothing Then baseViewModel.LotSize = baseViewModel.SelectedLotSizeItem.valueObject
            UpdateTotalQty()
            UpdateCostSummary()
        End Sub

        Private Sub OnRequestedPriceChanged(ByVal sender As Object, ByVal e As EventArgs)
            ' A new requested price re-seeds the contingent stop and limit (when the section is
            ' open), overwriting any edited values.
            InitializeContingentData()
            UpdateBuySellButtonText()
        End Sub

        Private Sub OnContingentExpanderExpanded(ByVal sender As Object, ByVal e As EventArgs)
            ' Opening the section seeds its prices and time-in-force lists from the current order.
            InitializeContingentData()
        End Sub

        ''' <summary>The account picked in the ticket's account panel prices the order.</summary>
        Protected Overridable Sub OnAccountPanelUpdated(ByVal sender As Object, ByVal e As EventArgs)
            Dim person As String = formOrderTicketView.PersonNumber
            ' Without a person number this becomes Nothing, and UpdateMarginSummary then uses the
            ' form's Account.
            mOrderAccount = If(String.IsNullOrEmpty(person), Nothing, ProTrader.Main.Main.ptApplication.bridgeTrader.Accounts.GetAccount(person))
            UpdateTotalQty()
            UpdateCostSummary()
        End Sub
#End Region

    End Class
End Namespace
