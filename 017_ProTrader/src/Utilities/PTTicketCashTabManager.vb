' Runs the cash tab of an order ticket by overriding the PTTicketTabManager hooks for refreshing
' the quote, filling in the cost summary header and clearing the summaries. A market-order quote
' is rebuilt from the live company price, and the last market quote supplies the previous ticks
' for its bid and offer. A limit or stop-limit quote is built from the requested price instead.
' The currentQuote field carries state between refreshes, and UpdateOnProductChange resets it.
' Quote and cost-summary updates go ahead only while the cash tab is selected and the multi-leg
' ticket is not in use.
Imports BridgeTraderInterfaces
Imports PTPresentation
Imports FxBPricesInterfaces
Imports Models
Imports ProTrader.Forms
Namespace Utilities
Public Class PTTicketCashTabManager
    Inherits PTTicketTabManager

    Private viewModel As ViewModels.OrderTicketCashTabViewModel
    ''' <summary>
    ''' Holds the last quote built for a market order. It is Nothing until the first market refresh
    ''' and again after a product change.
    ''' </summary>
    Private currentQuote As IQuote = Nothing

    Public Sub New(ByRef alltabsViewModel As ViewModels.TicketViewModel, ByRef formOrderTicketHost As PTFormOrderTicketView)
        MyBase.New(alltabsViewModel, ViewModels.TicketViewModel.Tabs.CashTab, formOrderTicketHost)
        ' The base constructor is given the CashTab identifier, so the shared base view model is
        ' cast to the cash-tab type here. CType throws if the base supplies an incompatible type.
        viewModel = CType(baseViewModel, ViewModels.OrderTicketCashTabViewModel)
    End Sub

    Protected Overrides Sub SetTabMode()
        SetCashMode()
    End Sub

    Public Sub SetTabHeaderText()
        formOrderTicketView.SearchSymbol = formOrderTicketView.Product


        ' IsCFD is set only when a matching instrument is found, and only the CfdBasketSingle type
        ' marks it as a CFD. If nothing matches, IsCFD keeps its previous value.
        Dim instrument = formOrderTicketView.Instruments.ToList().Find(AddressOf formOrderTicketView.FindName)
        If instrument IsNot Nothing Then
            If instrument.InstrumentType = InstrumentType.CfdBasketSingle Then
                tktViewModel.IsCFD = True
            Else
                tktViewModel.IsCFD = False
            End If
        End If
    End Sub

    Protected Overrides Sub UpdateTabQuote()
        ' Passing Nothing makes the callee fetch the current price for the ticket's product
        ' itself.
        Dim TmpCompanyPrice As ICompanyPrices = Nothing
        UpdateCashTabQuoteControl(TmpCompanyPrice)
    End Sub

    Public Sub UpdateCashTabQuoteControl(ByRef companyPrice As FxBPricesInterfaces.ICompanyPrices)
        Dim disableMultiLL As Boolean = True

        ' disableMultiLL is always True, so this guard reduces to two checks: the multi-leg ticket
        ' is not in use and the cash tab is selected.
        If Not (Main.Main.ptApplication.UseMultiLegTicket And disableMultiLL) AndAlso tktViewModel.SelectedTab = ViewModels.TicketViewModel.Tabs.CashTab Then
            If companyPrice Is Nothing Then
                ' companyPrice is ByRef, so the price fetched here is written back to the caller's
                ' variable.
                companyPrice = Main.Main.ptApplication.GetCurrentPrice(formOrderTicketView.Product)
            End If
            If Not companyPrice Is Nothing Then
                ' A price for any other symbol is ignored, which leaves the displayed quote
                ' unchanged.
                If companyPrice.Prices.Symbol = formOrderTicketView.Product Then
                    Dim searchSymbol As String = companyPrice.Prices.Symbol
                    formOrderTicketView.SearchSymbol = searchSymbol

                    Dim instrument = formOrderTicketView.Instruments.ToList().Find(AddressOf formOrderTicketView.FindName)
                    If instrument IsNot Nothing Then
                        Dim quoteRequest As IQuoteRequest = QuoteRequestFactory.ToBuilder(CType(viewModel.LotSize, ULong)).Build(instrument)

                        Select Case viewModel.SelectedOrderType.valueObject

                            Case BridgeTraderOrderType.Market


                                ' With no earlier market quote, default PriceTick objects serve as
                                ' the previous ticks.
                                Dim previousBidTick As New PriceTick()
                                Dim previousAskTick As New PriceTick()
                                If currentQuote IsNot Nothing Then
                                    previousBidTick = currentQuote.Bid
                                    previousAskTick = currentQuote.Offer
                                End If
                                Dim bidTick As New PriceTick(PricesDataProvider.GetUpdatedSpotPrice(companyPrice).Bid, previousBidTick)
                                Dim askTick As New PriceTick(PricesDataProvider.GetUpdatedSpotPrice(companyPrice).Ask, previousAskTick)
                                Dim tickBuilder = QuoteFactory.ToBuilder(bidTick, askTick)
                                currentQuote = tickBuilder.Build(quoteRequest)
                                viewModel.Quote = currentQuote

                            Case BridgeTraderOrderType.Limit, BridgeTraderOrderType.StopLimit
                                ' Both sides use the requested price with an Unchanged direction.
                                ' currentQuote is not touched here, so the next market quote still
                                ' compares against the last market quote. Any other order type
                                ' leaves the quote as it is.
                                Dim bidTick As New PriceTick(Convert.ToDouble(viewModel.RequestedPrice), PriceDirection.Unchanged)
                                Dim askTick As New PriceTick(Convert.ToDouble(viewModel.RequestedPrice), PriceDirection.Unchanged)
                                Dim tickBuilder = QuoteFactory.ToBuilder(bidTick, askTick)
                                viewModel.Quote = tickBuilder.Build(quoteRequest)
                            Case Else
                        End Select

                    End If

                End If

            Else
                'Leave related ticket info as is

            End If
        End If
    End Sub

    Protected Overrides Sub ClearBidCostSummaryHeader()
        viewModel.BidTotalQtyCurrency = String.Empty
        ' The For text is shared by both sides, so clearing either side clears it.
        viewModel.[For] = String.Empty
        viewModel.BidTotalCostCurrency = String.Empty
    End Sub

    Protected Overrides Sub ClearAskCostSummaryHeader()
        viewModel.AskTotalQtyCurrency = String.Empty
        viewModel.[For] = String.Empty
        viewModel.AskTotalCostCurrency = String.Empty
    End Sub

    Public Sub SetCashMode()
        UpdatePrice()
    End Sub

    Public Sub UpdateOnProductChange()
        If tktViewModel.IsCashTabVisible Then
            currentQuote = Nothing
            UpdateBuySellButtonText()
            UpdateTotalQty()
            ResetOrderTypeSelection()
            InitializeContingentData()
            SetTabHeaderText()
        End If
    End Sub

    Protected Overrides Function GetDisplayedFillPriceCore(ByVal isBuy As Boolean) As Double
        Return GetDisplayedCashFillPrice(isBuy)
    End Function

    Protected Overrides Function CanUpdateCostSummary() As Boolean
        ' This is the same always-True flag as in the quote refresh, so the cost summary follows
        ' the same guard.
        Dim disableMultiLL As Boolean = True

        If Main.Main.ptApplication.UseMultiLegTicket And disableMultiLL Then
            Return False
        Else
            If tktViewModel.SelectedTab <> ViewModels.TicketViewModel.Tabs.CashTab Then Return False

            Return True
        End If

    End Function

    Protected Overrides Sub UpdateCostSummaryHeader(lotSize As Long, bidCost As Decimal, askCost As Decimal)
        ' For example, a pair split into {"EUR","USD"} with lotSize 100000 gives "EUR 100,000" for
        ' quantity and USD in front of the formatted cost. The separator depends on the current
        ' culture.
        Dim splitData() As String = formOrderTicketView.GetCurrencyPair(formOrderTicketView.Product)

        Dim qtyCurrency As String = String.Empty
        Dim costCurrency As String = String.Empty
        If (splitData IsNot Nothing) AndAlso (splitData.Count > 1) Then
            qtyCurrency = splitData(0)
            costCurrency = splitData(1)
        Else
            ' This fallback is used when the product does not split into a pair. It takes the
            ' symbol's long name for quantity and the company base currency for cost. Any failure
            ' in that lookup leaves the cost currency empty.
            Dim prices As FxBPricesInterfaces.ICompanyPrices = Main.Main.ptApplication.GetCurrentPrice(formOrderTicketView.Product)
            If prices IsNot Nothing Then
                qtyCurrency = prices.Prices.SymbolLongName
                Try
                    costCurrency = Models.Application.ApplicationModel.SymbolsCompany(prices.Prices.Symbol).BaseCurrency
                Catch ex As Exception
                    costCurrency = String.Empty
                End Try
            End If
        End If

        ' Without a quantity currency, both the bid and ask summaries are cleared instead of being
        ' shown half filled.
        If Not String.IsNullOrEmpty(qtyCurrency) Then
            viewModel.BidTotalQtyCurrency = String.Format("{0} {1,0:N0}", qtyCurrency, lotSize)
            viewModel.BidTotalCostCurrency = String.Format("{0} {1}", costCurrency, String.Format(CostSummaryPriceFormatString, bidCost))

            viewModel.AskTotalQtyCurrency = String.Format("{0} {1,0:N0}", qtyCurrency, lotSize)
            viewModel.AskTotalCostCurrency = String.Format("{0} {1}", costCurrency, String.Format(CostSummaryPriceFormatString, askCost))
        Else
            ClearBidSummary()
            ClearAskSummary()
        End If

    End Sub

    ''' <summary>
    ''' Clearing the margin and clearing the summary pane both end up in the same margin-summary
    ''' clear, on either side.
    ''' </summary>
    Protected Overrides Sub ClearBidMargin()
        ClearBidMarginSummary()
    End Sub

    Protected Overrides Sub ClearAskMargin()
        ClearAskMarginSummary()
    End Sub

    Protected Overrides Sub ClearBidSummaryPane()
        ClearBidMarginSummary()
    End Sub

    Protected Overrides Sub ClearAskSummaryPane()
        ClearAskMarginSummary()
    End Sub

End Class
End Namespace
