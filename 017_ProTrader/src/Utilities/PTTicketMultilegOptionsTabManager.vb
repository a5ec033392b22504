' Drives the multi-leg options tab of an order ticket: it builds leg view models for the chosen
' strategy, prices every leg from option quote rows on each price update, and totals premiums and
' greeks into the bid and ask panels and depth rows. Switching to dealable mode sends a quote
' request over bridgeTrader. The QuoteResponse, QuoteRequestStatus and ExecutionStatus handlers,
' filtered by this ticket's client orders id, then fill the depth lists, cache each bank's quote
' per side and clear order state. A depth click or buy/sell button resolves the cached quote from
' CurrentQuoteId and CurrentQuoteType and submits it through the form. UpdateData returns early
' while dealable, so streamed quotes and engine-priced depth never overwrite each other, and Close
' cancels the request, drops the caches and detaches every handler.
Option Explicit On
Option Strict On

Imports System.Collections.ObjectModel
Imports PTPresentation.ViewModels
Imports PTPresentation.Util
Imports ProTrader.Base
Imports ProTrader.Forms
Imports ProTrader.Main
Imports Models
Imports Models.Application
Imports FxBPrices
Imports FxBPricesInterfaces
Imports BridgeTraderInterfaces

Namespace Utilities
''' <summary>
''' Shares mOptionQuote and mOptionQuoteRow with the base class. UpdateData, SetQuote and
''' StrategyChanged all overwrite them, so whichever ran last decides what CreateLegsArray,
''' CreateGreeksArray and the price-in and strategy lists read.
''' </summary>
Public Class PTTicketMultilegOptionsTabManager
    Inherits PTTicketOptionsTabManager

    ''' <summary>
    ''' Depth filter read from the SHOW_DEPTH_STATUS setting, default 0. The members have the
    ''' implicit values 0, 1 and 2, so the stored integer maps directly. TradeableOnly keeps only
    ''' tradeable levels after the first, TradeableAndIndicative also keeps indicative ones, and Any
    ''' or any other value keeps every level.
    ''' </summary>
    Private Enum PTDepthStatus
        TradeableOnly
        TradeableAndIndicative
        [Any]
    End Enum

    ''' <summary>
    ''' Allowed hedge choices read from the ALLOW_DELTA_HEDGE_TYPES setting, with implicit values 0
    ''' to 3. CreateDeltaHedgeTypesArray turns them into list entries; for example Both (3) yields
    ''' None, Spot and Forward, while None (0) yields an empty list.
    ''' </summary>
    Private Enum PTDeltaHedgeTypes
        None
        SpotOnly
        ForwardOnly
        Both
    End Enum

    ''' <summary>
    ''' Typed view of baseViewModel, assigned once in the constructor. Every member reads and writes
    ''' the tab's state through it, and the public MultilegOptionViewModel property can swap it for
    ''' another instance.
    ''' </summary>
    Private multilegViewModel As OrderTicketMultilegOptionsTabViewModel
    ''' <summary>
    ''' Last quote built by UpdateCashTabQuoteControl in Market mode. Its bid and offer ticks are
    ''' passed into the PriceTicks of the next build, so each new quote is built together with the
    ''' previous one's ticks. On the first run it is Nothing and no prior ticks are passed.
    ''' </summary>
    Private currentQuote As IQuote = Nothing

    Private currentOrderQuotes As IOrders = Nothing
    ''' <summary>
    ''' lockUpdateData serialises the body of UpdateData. updateDataInProgress makes an overlapping
    ''' call return at once instead of queueing on the lock. lastUpdateData is stamped in the
    ''' Finally and feeds the 10 ms throttle.
    ''' </summary>
    Private lockUpdateData As New Object
    Private updateDataInProgress As Boolean = False
    Private lastUpdateData As DateTime = DateTime.Now
    ''' <summary>
    ''' lockUpdateButtons guards UpdateButtons and lockUpdateDepth guards UpdateDepthArray. Both are
    ''' reached from QuoteResponseReceived, and only the button update is marshalled to the UI
    ''' thread there.
    ''' </summary>
    Private lockUpdateButtons As New Object
    Private lockUpdateDepth As New Object
    ''' <summary>
    ''' Per-side caches of the latest IOrders received for each quote, keyed by
    ''' QuoteAttributes.QuoteIdentifier. StoreQuoteDetails fills them and GetQuoteDetails reads them
    ''' on submit. ClearQuoteDictionaries empties them after a successful submit and before a new
    ''' quote request, and Close passes True so they are dropped entirely.
    ''' </summary>
    Private quotesSell As Dictionary(Of Guid, IOrders)
    Private quotesBuy As Dictionary(Of Guid, IOrders)
    ''' <summary>
    ''' Depth counts seen on the previous UpdateButtons run. Because they start at -1, the first run
    ''' always differs from them and triggers a command requery.
    ''' </summary>
    Private lastAskDepthCount As Integer = -1
    Private lastBidDepthCount As Integer = -1
    ''' <summary>
    ''' Set by UpdateOnProductChange when not initialising, and by StrategyChanged when the tab
    ''' strike is not positive. While set, CreateLegsArray seeds leg 1 with a default delta strike.
    ''' The Finally of StrategyChanged clears it.
    ''' </summary>
    Private forceStrikeReset As Boolean = False

    ''' <summary>
    ''' Order matters here: the caches are created before the bridgeTrader handlers are attached,
    ''' because a response can be handled as soon as its handler is added. The bridgeTrader events
    ''' are application-wide, so each handler filters on this ticket's client orders id, and Close
    ''' must remove every handler added here.
    ''' </summary>
    Public Sub New(ByRef alltabsViewModel As TicketViewModel, ByRef formOrderTicketHost As PTFormOrderTicketView)
        MyBase.New(alltabsViewModel, TicketViewModel.Tabs.MultiLeg, formOrderTicketHost)

        ' create the quote dictionaries to cache active quote requests for trading
        quotesBuy = New Dictionary(Of Guid, IOrders)
        quotesSell = New Dictionary(Of Guid, IOrders)

        ' baseViewModel is the view model the base constructor chose for the MultiLeg tab; CType
        ' throws InvalidCastException if it is of another type.
        Me.multilegViewModel = CType(baseViewModel, OrderTicketMultilegOptionsTabViewModel)

        ' Seeds IsDepthShown from the application setting; UpdateOptionsTabQuote repeats this on
        ' every refresh so a changed setting takes effect.
        UpdateDepthVisibilities()

        ' All three depth clicks submit whatever quote is already current on the view model. The
        ' side comes from CurrentQuoteType, not from which click fired.
        AddHandler tktViewModel.MultilegDepthBuyClick, AddressOf DepthBuyClick
        AddHandler tktViewModel.MultilegDepthSellClick, AddressOf DepthSellClick
        AddHandler tktViewModel.MultilegDepthBuySellClick, AddressOf DepthBuySellClick
        AddHandler Main.ptApplication.bridgeTrader.QuoteResponse, AddressOf QuoteResponseReceived
        AddHandler Main.ptApplication.bridgeTrader.QuoteRequestStatus, AddressOf QuoteRequestStatusReceived
        AddHandler Main.ptApplication.bridgeTrader.ExecutionStatus, AddressOf ExecutionStatusReceived

    End Sub

    Private Sub UpdateDepthVisibilities()
        multilegViewModel.IsDepthShown = Main.ptApplication.ShowDepth
    End Sub

    ''' <summary>
    ''' The form's tenor replaces the expiry text only when it is non-empty; otherwise the base
    ''' default stays.
    ''' </summary>
    Protected Overrides Sub InitializeCore()
        MyBase.InitializeCore()
        If formOrderTicketView.Tenor.Length > 0 Then
            multilegViewModel.ExpiryText = formOrderTicketView.Tenor
        End If
    End Sub

    ''' <summary>
    ''' After the base check, each leg is validated with its own quantity converted by CLng. Legs is
    ''' Nothing for Spot and Forward strategies, so those add no per-leg checks.
    ''' </summary>
    Protected Overrides Sub ValidateExpirySizeCore(expirySize As Integer)
        MyBase.ValidateExpirySizeCore(expirySize)
        If multilegViewModel.Legs IsNot Nothing Then
            For Each vm In multilegViewModel.Legs
                ValidateVMExpirySize(expirySize, CLng(vm.Quantity), vm)
            Next
        End If
    End Sub

    ''' <summary>
    ''' The live quote request is cancelled before the caches go. Passing True sets both
    ''' dictionaries to Nothing, so any method that reads them must not run after Close. The
    ''' handlers removed below are the ones the constructor added.
    ''' </summary>
    Public Overrides Sub Close()
        MyBase.Close()

        QuoteCancel()

        ClearQuoteDictionaries(True)

        RemoveHandler tktViewModel.MultilegDepthBuyClick, AddressOf DepthBuyClick
        RemoveHandler tktViewModel.MultilegDepthSellClick, AddressOf DepthSellClick
        RemoveHandler tktViewModel.MultilegDepthBuySellClick, AddressOf DepthBuySellClick
        RemoveHandler Main.ptApplication.bridgeTrader.QuoteResponse, AddressOf QuoteResponseReceived
        RemoveHandler Main.ptApplication.bridgeTrader.QuoteRequestStatus, AddressOf QuoteRequestStatusReceived
        RemoveHandler Main.ptApplication.bridgeTrader.ExecutionStatus, AddressOf ExecutionStatusReceived

    End Sub

    ''' <summary>
    ''' Entering dealable mode clears both depth lists and shows the wait caption with disabled
    ''' buttons until QuoteResponseReceived fills depth and UpdateButtons re-enables them. Leaving
    ''' it only clears the flag; callers then reprice through UpdateData, which returns early while
    ''' dealable.
    ''' </summary>
    Public Sub SetDealable(isDealable As Boolean)
        multilegViewModel.IsDealable = isDealable
        If isDealable Then
            ClearDepthCollections()
            SetButtonsWait()
        End If
    End Sub

    ''' <summary>
    ''' Parameterless wrappers, so the call can be handed as a delegate to InvokeActionOnUIThread.
    ''' </summary>
    Public Sub SetDealableFalse()
        SetDealable(False)
    End Sub

    Public Sub SetDealableTrue()
        SetDealable(True)
    End Sub

    ''' <summary>
    ''' Null checks are needed because CreateDepthArray replaces these collections wholesale, and
    ''' they may not exist yet.
    ''' </summary>
    Public Sub ClearDepthCollections()
        If multilegViewModel.BidDepth IsNot Nothing Then
            multilegViewModel.BidDepth.Clear()
        End If
        If multilegViewModel.AskDepth IsNot Nothing Then
            multilegViewModel.AskDepth.Clear()
        End If
    End Sub

    ''' <summary>
    ''' Blanks both panels' price lines and disables both buttons. UpdateButtons is what fills them
    ''' again once a dealable quote reaches the depth.
    ''' </summary>
    Public Sub SetButtonsWait()
        With multilegViewModel
            .AskTitleTextString = mStrings.GetValue("title.please.wait")
            .AskL1String = String.Empty
            .AskL2String = String.Empty
            .IsBuyButtonEnabled = False
            .BidTitleTextString = mStrings.GetValue("title.please.wait")
            .BidL1String = String.Empty
            .BidL2String = String.Empty
            .IsSellButtonEnabled = False
        End With
    End Sub

    ''' <summary>
    ''' Depth buy click: submits the current quote with no side-specific work of its own.
    ''' </summary>
    Private Sub DepthBuyClick(ByVal sender As Object, ByVal e As EventArgs)
        SubmitQuoteOrder()
    End Sub

    Private Sub DepthSellClick(ByVal sender As Object, ByVal e As EventArgs)
        SubmitQuoteOrder()
    End Sub

    Private Sub DepthBuySellClick(ByVal sender As Object, ByVal e As EventArgs)
        SubmitQuoteOrder()
    End Sub

    ''' <summary>
    ''' Runs only when dealable and with no order in progress. It needs CurrentQuoteId and
    ''' CurrentQuoteType already set on the view model; ProcessOrder sets them from the best depth
    ''' row. GetQuoteDetails returns Nothing when the id is empty or the quote was never cached, and
    ''' then only a warning is logged.
    ''' </summary>
    Private Sub SubmitQuoteOrder()
        If multilegViewModel.IsDealable And Not Me.IsOrderInProgress Then

            ' get the quote from our dictionary based on the CurrentQuoteId and CurrentQuoteType
            Dim orderQuote As IOrders = GetQuoteDetails()

            If orderQuote Is Nothing Then
                ApplicationModel.Logger.WriteToLog(String.Format("{0} - Unable to retrieve quote details for [{1}]({2})", New StackFrame(0).GetMethod().Name, multilegViewModel.CurrentQuoteId, multilegViewModel.CurrentQuoteType), EvtaTro.ProTrader.Model.Interfaces.LoggerConstants.LogLevel.WARNING)
            Else

                Dim success As Boolean = False

                ' update the ticket status
                formOrderTicketView.UpdateStatus(PTFormOrderTicketView.StatusIds.ProcessingRequest)

                ' now execute the order against the quote
                If multilegViewModel.CurrentQuoteType = BridgeTraderBuyIndicator.Pay Then
                    success = formOrderTicketView.ProcessMultilegOrderBuy(orderQuote)
                Else
                    success = formOrderTicketView.ProcessMultilegOrderSell(orderQuote)
                End If

                ' Clearing also resets CurrentQuoteId to empty, so a repeated click without a new
                ' selection finds no quote and only logs a warning.
                If success Then
                    ' request has been submitted, so we can clear out our quote dictionaries
                    ClearQuoteDictionaries()
                Else
                    ' problem with the order execution, so set the proper message
                    formOrderTicketView.UpdateStatus(PTFormOrderTicketView.StatusIds.OrderFailed)

                    ' renable the appropriate buttons
                    formOrderTicketView.BuySellButtonEnabled()
                End If

            End If

        End If

    End Sub

    ''' <summary>
    ''' Picks the quote that would be traded from the side's CollectionViewSource view, so only rows
    ''' the view currently exposes are considered. In dealable mode the best price wins: lowest for
    ''' Pay, highest for Receive. For example, asks of 1.20, 1.10 and 1.15 give 1.10. When not
    ''' dealable, the view's first row is returned. Nothing is returned and logged when the view is
    ''' empty or throws.
    ''' </summary>
    Private Function GetFirstQuote(ByVal eType As BridgeTraderBuyIndicator) As DepthLevelViewModel
        Dim firstQuote As DepthLevelViewModel = Nothing
        Dim arraySource As System.Windows.Data.CollectionViewSource

        If eType = BridgeTraderBuyIndicator.Pay Then
            arraySource = multilegViewModel.AskCollection
        Else
            arraySource = multilegViewModel.BidCollection
        End If

        Try
            ' Enumerates the view, not the underlying collection, so any sort or filter applied to
            ' the view decides the candidates.
            Dim sourceList = arraySource.View.Cast(Of DepthLevelViewModel)
            If multilegViewModel.IsDealable Then
                If eType = BridgeTraderBuyIndicator.Pay Then
                    firstQuote = sourceList.OrderBy(Function(dvm) dvm.QuotePriceDouble).FirstOrDefault
                Else
                    firstQuote = sourceList.OrderByDescending(Function(dvm) dvm.QuotePriceDouble).FirstOrDefault
                End If
            Else
                firstQuote = sourceList.FirstOrDefault
            End If


            If firstQuote Is Nothing Then
                ApplicationModel.Logger.WriteToLog(New StackFrame(0).GetMethod().Name + ": ERROR - Unable to retrieve the first quote.", EvtaTro.ProTrader.Model.Interfaces.LoggerConstants.LogLevel.ERROR)
            End If

        Catch ex As Exception
            ApplicationModel.AppMsgBox.DebugMsg(ex, New StackFrame(0).GetMethod().Name)
        End Try

        Return firstQuote

    End Function

    ''' <summary>
    ''' For an indicative ticket, the order is sent directly without a quote. Otherwise buy maps to
    ''' Pay and sell to Receive, the best row for that side becomes the current quote, and
    ''' SubmitQuoteOrder trades it. With no row on that side nothing is submitted.
    ''' </summary>
    Protected Overrides Sub ProcessOrder(isBuy As Boolean)
        If multilegViewModel.IsIndicative Then
            If isBuy Then
                formOrderTicketView.ProcessMultilegOrderBuy()
            Else
                formOrderTicketView.ProcessMultilegOrderSell()
            End If
        Else
            Dim bType As BridgeTraderBuyIndicator = BridgeTraderBuyIndicator.Receive
            If isBuy Then
                bType = BridgeTraderBuyIndicator.Pay
            End If

            ' we need to set the type on the viewmodel
            Dim firstQuote As DepthLevelViewModel = GetFirstQuote(bType)

            ' GetFirstQuote has already logged an empty side, so a missing row silently ends the
            ' click here.
            If firstQuote IsNot Nothing Then
                multilegViewModel.CurrentQuoteId = firstQuote.QuoteId
                multilegViewModel.CurrentQuoteType = firstQuote.QuoteType
                SubmitQuoteOrder()
            End If
        End If
    End Sub

    ''' <summary>
    ''' The active flag is cleared before the cancel call, so a cancel that throws still leaves the
    ''' request marked inactive; the exception is dropped. The request is identified by
    ''' ClientOrdersIdGuid, which DealableRequestChanged records.
    ''' </summary>
    Private Sub QuoteCancel()
        If multilegViewModel.QuoteRequestActive Then
            Try
                multilegViewModel.QuoteRequestActive = False
                Main.ptApplication.bridgeTrader.QuoteCancel(multilegViewModel.ClientOrdersIdGuid)
            Catch ex As Exception
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Matched against the string form of the client orders id, which DealableRequestChanged stores
    ''' next to the Guid. A Cancelled status after leaving dealable mode only ensures the request is
    ''' marked inactive. Any other non-Executable status clears the status line and leaves dealable
    ''' mode on the UI thread.
    ''' </summary>
    Private Sub QuoteRequestStatusReceived(sender As Object, e As QuoteRequestStatusEventArgs)
        ' do nothing if this is not the clorderid we are working on
        Try
            If (e.ClientOrdersID.Equals(multilegViewModel.ClientOrdersId)) Then
                If Not multilegViewModel.IsDealable AndAlso e.Status = QuoteRequestStatus.Cancelled Then
                    QuoteCancel()
                ElseIf e.Status <> QuoteRequestStatus.Executable Then
                    formOrderTicketView.UpdateStatus(PTFormOrderTicketView.StatusIds.Empty)
                    ' force the buttons to wait state
                    formOrderTicketView.InvokeActionOnUIThread(AddressOf Me.SetDealableFalse, False)
                End If
            End If
        Catch ex As Exception
            ApplicationModel.AppMsgBox.DebugMsg(ex, New StackFrame(0).GetMethod().Name)
        End Try
    End Sub

    ''' <summary>
    ''' Handles one quote update for this ticket's request. If the ticket has left dealable mode, a
    ''' quote still in Dealable status triggers a cancel. Otherwise the first order's BuyIndicator
    ''' picks the side: Pay goes to ask depth, anything else to bid depth. A Dealable, tradeable
    ''' quote adds or refreshes the bank's row and caches it. A non-Dealable status keeps hasQuotes
    ''' False, so the bank's row is removed. A Dealable but non-tradeable quote changes nothing, and
    ''' an empty order list is ignored.
    ''' </summary>
    Private Sub QuoteResponseReceived(ByVal sender As Object, ByVal e As QuoteResponseEventArgs)
        If Not (e.Orders Is Nothing) Then
            If e.Orders.ClientOrdersID.Equals(multilegViewModel.ClientOrdersIdGuid) Then
                If Not multilegViewModel.IsDealable Then
                    If e.Orders.QuoteAttributes.Status = QuoteStatus.Dealable Then
                        QuoteCancel()
                    End If
                Else
                    Dim hasQuotes As Boolean = False
                    Dim tradeable As Boolean = True

                    Try
                        If e.Orders.Count > 0 Then
                            'Check to see if it is tradeable
                            If e.Orders.QuoteAttributes.Status <> QuoteStatus.Dealable Then
                                hasQuotes = False
                            Else
                                If Not e.Orders.QuoteAttributes.Tradeable Then
                                    tradeable = False
                                Else
                                    hasQuotes = True
                                End If
                            End If

                            'Populate the quotes
                            If tradeable Then
                                ' e.Orders(0) must be an IOrderOpenOption; DirectCast throws
                                ' otherwise, and the outer Catch logs it.
                                Dim order As IOrderOpenOption = Nothing
                                order = DirectCast(e.Orders(0), IOrderOpenOption)
                                If order.BuyIndicator = BridgeTraderBuyIndicator.Pay Then
                                    UpdateDepthArray(multilegViewModel.AskDepth, e.Orders, order, hasQuotes, PriceValueTypes.Offer)
                                Else
                                    UpdateDepthArray(multilegViewModel.BidDepth, e.Orders, order, hasQuotes, PriceValueTypes.Bid)
                                End If

                                Try
                                    ' Button captions and enablement are bound to the view, so the
                                    ' update is marshalled to the UI thread. A failure here is
                                    ' ignored.
                                    formOrderTicketView.InvokeActionOnUIThread(AddressOf UpdateButtons, True)
                                Catch ex As Exception
                                    'If we can not find the thread that is ok.  Need to look for when the container closes.
                                End Try
                            End If
                        End If
                    Catch ex As Exception
                        ApplicationModel.AppMsgBox.DebugMsg(ex, New StackFrame(0).GetMethod.Name)
                    End Try

                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Completes an order for this ticket. The event matches either the dealable request's id or
    ''' the id the form recorded for an indicative execution. Only the first order's ExecutionResult
    ''' decides success. A transaction number is appended on success, and a localised result text on
    ''' failure. A non-empty ExceptionMessage is logged whether or not the order succeeded.
    ''' </summary>
    Private Sub ExecutionStatusReceived(ByVal sender As Object, ByVal e As ExecutionStatusEventArgs)
        'Clear the IsProcessing flag
        ' note - this duplicates code in the multilegticketmanager, which may be an issue.

        Dim isSuccess As Boolean = False
        Dim bankError As Boolean = False
        Dim strError As String = String.Empty
        Dim isMatched As Boolean = False

        Try
            If Not (e.Orders Is Nothing) Then
                If e.Orders.ClientOrdersID.Equals(multilegViewModel.ClientOrdersIdGuid) OrElse e.Orders.ClientOrdersID.Equals(formOrderTicketView.ExecutingIndicativeClientOrdersId) Then
                    isMatched = True
                    If e.Orders.Count > 0 AndAlso Not e.Orders.Item(0).ExecutionResult Is Nothing Then

                        ' A non-empty ExceptionMessage marks a counterparty-side error to log; it
                        ' does not by itself decide success, which comes from the Success flag.
                        bankError = Not String.IsNullOrEmpty(e.Orders(0).ExecutionResult.ExceptionMessage)

                        If e.Orders(0).ExecutionResult.Success Then
                            formOrderTicketView.UpdateStatus(PTFormOrderTicketView.StatusIds.OrderSuccessProcessed, " - #" & e.Orders(0).ExecutionResult.TransactionNumber)
                            isSuccess = True
                        Else
                            Try
                                ' Converts the numeric code to PTOrder.PTActivitySuccessEnum for a
                                ' localised text. If the conversion or lookup throws, the raw code
                                ' is shown after "Code:".
                                strError = " - " & PTOrder.ResultToString(CType(e.Orders(0).ExecutionResult.SuccessCode, PTOrder.PTActivitySuccessEnum), mStrings)
                            Catch ex As Exception
                                strError = " - Code: " & e.Orders(0).ExecutionResult.SuccessCode.ToString
                            End Try
                            formOrderTicketView.UpdateStatus(PTFormOrderTicketView.StatusIds.OrderFailed, strError)
                            isSuccess = False
                        End If

                        If bankError Then
                            ApplicationModel.Logger.WriteToLog(New StackFrame(0).GetMethod().Name & " ERROR: " & e.Orders(0).ExecutionResult.ExceptionMessage, EvtaTro.ProTrader.Model.Interfaces.LoggerConstants.LogLevel.ERROR)
                        End If

                    End If
                End If
            End If

        Catch ex As Exception
            ApplicationModel.AppMsgBox.DebugMsg(ex, New StackFrame(0).GetMethod().Name)
        Finally
            ' Runs even when handling of a matched event failed, so the in-progress flag is
            ' cleared and the buttons re-enabled for this ticket's orders.
            If isMatched Then
                formOrderTicketView.EnableOrderInProgressFlag(False)
                formOrderTicketView.BuySellButtonEnabled()
            End If

            'If success clear the buttons right away
            If isSuccess Then
                ' A fill also leaves dealable mode, so the next price refresh through UpdateData,
                ' which returns early while dealable, can repaint the panels.
                SetDealable(False)
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Resets the selection to Guid.Empty and Nothing, so GetQuoteDetails returns Nothing until a
    ''' new row is made current. With dispose True the dictionaries themselves are dropped, which
    ''' only Close requests.
    ''' </summary>
    Private Sub ClearQuoteDictionaries(Optional ByVal dispose As Boolean = False)

        ' reset the current quote info
        multilegViewModel.CurrentQuoteId = Guid.Empty
        multilegViewModel.CurrentQuoteType = Nothing

        ' release the quotes in our caches
        If quotesBuy.Count > 0 Then
            quotesBuy.Clear()
        End If

        If quotesSell.Count > 0 Then
            quotesSell.Clear()
        End If

        If dispose Then
            ' set the caches to nothing
            quotesBuy = Nothing
            quotesSell = Nothing
        End If

    End Sub

    ''' <summary>
    ''' Resolves the current selection to a cached quote. An empty id or an unset type gives
    ''' Nothing. Pay looks in quotesBuy and anything else in quotesSell. A key not found in that
    ''' cache also gives Nothing.
    ''' </summary>
    Private Function GetQuoteDetails() As IOrders

        Dim quoteId As Guid = multilegViewModel.CurrentQuoteId

        If quoteId.Equals(Guid.Empty) Then
            Return Nothing
        Else
            If multilegViewModel.CurrentQuoteType IsNot Nothing Then
                If multilegViewModel.CurrentQuoteType = BridgeTraderBuyIndicator.Pay Then
                    If quotesBuy.ContainsKey(quoteId) Then
                        Return quotesBuy(quoteId)
                    End If
                Else
                    If quotesSell.ContainsKey(quoteId) Then
                        Return quotesSell(quoteId)
                    End If
                End If
            End If
        End If

        Return Nothing

    End Function

    ''' <summary>
    ''' Adds or overwrites per side. A refreshed quote with the same identifier replaces the older
    ''' entry, while a new identifier adds an entry and leaves the old one in place. Returns False
    ''' for Nothing, or when reading the identifier or storing throws.
    ''' </summary>
    Private Function StoreQuoteDetails(ByRef orderQuote As IOrders, ByRef orderType As BridgeTraderBuyIndicator) As Boolean
        Dim result As Boolean = False

        If orderQuote IsNot Nothing Then
            Try
                Dim quoteId As Guid = orderQuote.QuoteAttributes.QuoteIdentifier
                If orderType = BridgeTraderBuyIndicator.Pay Then
                    If quotesBuy.ContainsKey(quoteId) Then
                        quotesBuy(quoteId) = orderQuote
                    Else
                        quotesBuy.Add(quoteId, orderQuote)
                    End If
                Else
                    If quotesSell.ContainsKey(quoteId) Then
                        quotesSell(quoteId) = orderQuote
                    Else
                        quotesSell.Add(quoteId, orderQuote)
                    End If
                End If
                result = True
            Catch ex As Exception
                ApplicationModel.AppMsgBox.DebugMsg(ex, New StackFrame(0).GetMethod().Name)
            End Try
        End If

        Return result

    End Function

    ''' <summary>
    ''' Applies one bank's quote to a depth list under lockUpdateDepth. Rows are matched by BankId
    ''' against the quote's lpID, so a bank that already has a row is updated in place rather than
    ''' added again. doUpdate False removes the matching row. doUpdate True refreshes it, or appends
    ''' a new row whose SortOrderKey is the current count; for example, a third bank gets key 2.
    ''' </summary>
    Private Sub UpdateDepthArray(ByRef depthList As MTObservableCollection(Of DepthLevelViewModel), ByRef quoteList As IOrders, ByRef quote As IOrderOpenOption, ByRef doUpdate As Boolean, ByVal priceType As PriceValueTypes)
        Dim FoundQuote As Boolean = False
        Dim oVM As DepthLevelViewModel = Nothing

        ' The argument checks throw before the lock is taken; the Catch in QuoteResponseReceived
        ' logs them.
        If depthList Is Nothing Then
            Throw New ArgumentNullException("depthList")
        End If

        If quoteList Is Nothing Then
            Throw New ArgumentNullException("quoteList")
        End If

        If quote Is Nothing Then
            Throw New ArgumentNullException("quote")
        End If

        SyncLock lockUpdateDepth

            Try
                Dim ctrCount As Integer = 0

                ' The quote is cached before the list changes, so a row this call adds or
                ' refreshes always points at a quote GetQuoteDetails can find.
                If doUpdate Then
                    StoreQuoteDetails(quoteList, quote.BuyIndicator)
                End If

                ' Stops at the first matching bank, so at most one row is removed or refreshed per
                ' call.
                For ctrCount = 0 To depthList.Count - 1
                    If depthList(ctrCount).BankId = quoteList.QuoteAttributes.lpID Then
                        FoundQuote = True
                        'Remove the quote.
                        If Not doUpdate Then
                            depthList.RemoveAt(ctrCount)
                            Exit For
                        Else
                            UpdateDepthLevelFromQuoteResponse(depthList(ctrCount), quoteList, quote)
                            Exit For
                        End If
                    End If
                Next

                ' Removing a bank that has no row is a no-op; only an update for an unseen bank
                ' creates a row.
                If Not FoundQuote And doUpdate Then
                    oVM = CreateDepthLevelFromQuoteResponse(quoteList, quote)
                    oVM.SortOrderKey = depthList.Count
                    If priceType = PriceValueTypes.Offer Then
                        oVM.IsAskDepth = True
                    ElseIf priceType = PriceValueTypes.Bid Then
                        oVM.IsBidDepth = True
                    End If
                    depthList.Add(oVM)
                End If

            Catch ex As Exception
                ApplicationModel.AppMsgBox.DebugMsg(ex, New StackFrame(0).GetMethod().Name)
            End Try

        End SyncLock
    End Sub

    ''' <summary>
    ''' Refreshes a depth row in place. The size is blanked, the price follows the current price-in
    ''' type, and the quote id and orders are replaced, so the row trades the newest quote. Index -1
    ''' or price-in code 1 shows the volatility as a percentage; otherwise the requested price is
    ''' shown with five decimals, with a missing or NaN value treated as 0. The text is reformatted
    ''' only when the number changed.
    ''' </summary>
    Private Sub UpdateDepthLevelFromQuoteResponse(ByRef dLevel As DepthLevelViewModel, ByRef quoteList As IOrders, ByRef quote As IOrderOpenOption)

        Try
            If dLevel IsNot Nothing AndAlso quoteList IsNot Nothing AndAlso quote IsNot Nothing Then
                dLevel.QuoteSizeDouble = 0
                dLevel.QuoteSize = String.Empty

                If multilegViewModel.PriceInTypeSelectedIndex = -1 OrElse CInt(multilegViewModel.PriceInTypesCollection(multilegViewModel.PriceInTypeSelectedIndex).value) = 1 Then
                    'Volatility
                    If dLevel.QuotePriceDouble <> quote.Volatility Then
                        dLevel.QuotePriceDouble = quote.Volatility
                        dLevel.QuotePrice = Format.FormatPercentage(quote.Volatility)
                    End If
                Else
                    Dim dblPrice As Double? = quote.RequestedPrice
                    Dim dbl As Double = 0

                    If dblPrice.HasValue Then
                        dbl = dblPrice.Value

                        'Swap difference, pips or price
                        If Double.IsNaN(dbl) Then
                            dbl = 0
                        End If
                    End If

                    If dLevel.QuotePriceDouble <> dbl Then
                        dLevel.QuotePriceDouble = dbl
                        dLevel.QuotePrice = Format.FormatValueWithDecimals(dLevel.QuotePriceDouble, 5)
                    End If
                End If

                dLevel.QuoteId = quoteList.QuoteAttributes.QuoteIdentifier
                dLevel.OpenOrderOptions = quoteList
                dLevel.IsDealable = True
            End If
        Catch ex As Exception
            ApplicationModel.AppMsgBox.DebugMsg(ex, New StackFrame(0).GetMethod().Name)
        End Try

    End Sub

    ''' <summary>
    ''' Builds a new dealable depth row with bank name and id, using the same price rules as
    ''' UpdateDepthLevelFromQuoteResponse. PriceValueType is Offer for Pay and Bid otherwise, and
    ''' bank-name visibility follows the application setting. UpdateDepthArray replaces the
    ''' SortOrderKey set here. Returns Nothing when either argument is Nothing or construction
    ''' throws.
    ''' </summary>
    Private Function CreateDepthLevelFromQuoteResponse(ByRef quoteList As IOrders, ByRef quote As IOrderOpenOption) As DepthLevelViewModel
        Dim oVM As DepthLevelViewModel = Nothing

        Try
            If Not quoteList Is Nothing And Not quote Is Nothing Then

                oVM = New DepthLevelViewModel
                oVM.SortOrderKey = 0
                oVM.QuoteStatus = String.Empty
                oVM.BankName = quoteList.QuoteAttributes.feedName
                oVM.BankId = quoteList.QuoteAttributes.lpID
                oVM.QuoteSizeDouble = 0
                oVM.QuoteSize = String.Empty
                'Set the price based on the selected type.
                If multilegViewModel.PriceInTypeSelectedIndex = -1 OrElse CInt(multilegViewModel.PriceInTypesCollection(multilegViewModel.PriceInTypeSelectedIndex).value) = 1 Then
                    oVM.QuotePriceDouble = quote.Volatility
                    oVM.QuotePrice = Format.FormatPercentage(quote.Volatility)
                Else
                    If quote.RequestedPrice.HasValue Then
                        If Not Double.IsNaN(quote.RequestedPrice.Value) Then
                            oVM.QuotePriceDouble = quote.RequestedPrice.Value
                        Else
                            oVM.QuotePriceDouble = 0
                        End If
                    End If

                    oVM.QuotePrice = Format.FormatValueWithDecimals(oVM.QuotePriceDouble, 5)
                End If

                ' The side flag set here is what GetFirstQuote and SubmitQuoteOrder later read
                ' back as QuoteType.
                If quote.BuyIndicator = BridgeTraderBuyIndicator.Pay Then
                    oVM.PriceValueType = PriceValueTypes.Offer
                Else
                    oVM.PriceValueType = PriceValueTypes.Bid
                End If

                oVM.IsBankShown = Main.ptApplication.ShowBankNames
                oVM.QuoteType = quote.BuyIndicator
                oVM.QuoteId = quoteList.QuoteAttributes.QuoteIdentifier
                oVM.OpenOrderOptions = quoteList
                oVM.IsDealable = True
            End If
        Catch ex As Exception
            ApplicationModel.AppMsgBox.DebugMsg(ex, New StackFrame(0).GetMethod().Name)
        End Try

        Return oVM
    End Function

    ''' <summary>
    ''' Rebuilds the tab when another strategy is picked. It returns early when the multileg ticket
    ''' is off, no product is set, or the strategy is None during initialisation. Spot and Forward
    ''' hide the legs and price a single quote. Every other strategy gets fresh legs and price-in
    ''' choices, first-entry expiry selections, and no hedge. The Finally clears forceStrikeReset,
    ''' so only legs built during this call see it.
    ''' </summary>
    Public Overrides Sub StrategyChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            ' only update the view model if we are actually using the multileg ticket
            If Not Main.ptApplication.UseMultiLegTicket Then Exit Sub

            ' make sure we have a valid pricing product, if not nothing to load.
            If String.IsNullOrEmpty(formOrderTicketView.Product) Then Exit Sub

            ' if strategy type is not set, don't update, as we are initializing
            Dim selType As PTMultiLegStrategyType = multilegViewModel.SelectedStrategyType
            If selType = PTMultiLegStrategyType.None Then
                Exit Sub
            End If

            ' A strike of zero or below means there is no usable strike yet, so the legs about to
            ' be built get default delta strikes.
            If multilegViewModel.OptionsStrike <= 0 Then
                forceStrikeReset = True
            End If

            ' RFS is enabled only for Vanilla. CreatePriceInTypesArray reads this flag and leaves
            ' out amount and percent for RFS Vanilla.
            multilegViewModel.IsRFSEnabled = If(selType = PTMultiLegStrategyType.Vanilla, True, False)

            formOrderTicketView.UpdateStatus(PTFormOrderTicketView.StatusIds.Empty)

            ' Fetched before the depth is cleared. It may be Nothing, in which case the UpdateData
            ' call at the end returns early.
            Dim updatedPrice As ICompanyPrices = Main.ptApplication.GetCurrentPrice(formOrderTicketView.Product)

            ClearDepthCollections()
            ' Because this rebuilds all variable length sections of the form along with their buttons everything on the
            ' whole form can scroll off the screen, and the list of strategies goes away when we are choosing a new one!
            ' So scroll the form to the top before rebuilding the variable length sections
            formOrderTicketView.IsTicketViewScrollExtentChanged = True
            formOrderTicketView.TicketViewScrollChanged(Me, Nothing)

            ' Closing or unwinding is limited to the open position; for example, a position of
            ' 2,000,000 gives SpotQuantity and LotSizeMax of 2,000,000. New trades start from the
            ' account's configured order size instead.
            If formOrderTicketView.OperationType = PTOrderOperationType.Close OrElse formOrderTicketView.OperationType = PTOrderOperationType.Unwind Then
                multilegViewModel.SpotQuantity = CInt(formOrderTicketView.OpenPosition.Quantity)
                multilegViewModel.LotSizeMax = CLng(multilegViewModel.SpotQuantity)
            Else
                ' get the lot size from the config account info of the current user
                multilegViewModel.SpotQuantity = ProTrader.Main.Main.config.GetAccountInfo(PTUser.currentUser).TradingProperties.orderSize
            End If

            If selType = PTMultiLegStrategyType.Spot OrElse selType = PTMultiLegStrategyType.Forward Then
                ' disable legs and show the strategies panel
                multilegViewModel.IsSpotOrForwardEnabled = True
                multilegViewModel.IsMultilegEnabled = False
                multilegViewModel.Legs = Nothing

                If selType = PTMultiLegStrategyType.Forward Then

                    multilegViewModel.IsForwardEnabled = True
                    multilegViewModel.IsMultilegOrForwardEnabled = True

                    ' The forward case takes an option row at the current expiry so the cash quote
                    ' can read forward rates from it. SetQuote then rebuilds the cash quote and
                    ' fetches mOptionQuote at the tab strike.
                    mOptionQuoteRow = PricesDataProvider.CurrentPTOptionQuoteRow(multilegViewModel.ExpiryText, updatedPrice)
                    Dim currentOptionQuote As IOptionQuote = mOptionQuoteRow.GetOptionQuote(fxbOptionType.CallOption, 1.23, False, Nothing)
                    multilegViewModel.OptionQuote = currentOptionQuote
                    SetQuote(updatedPrice)

                Else
                    'Set Spot Quote
                    multilegViewModel.IsForwardEnabled = False
                    multilegViewModel.IsMultilegOrForwardEnabled = False
                    SetQuote(updatedPrice)

                End If

            Else
                ' show the legs panel and hide the favorites panel
                multilegViewModel.IsSpotOrForwardEnabled = False
                multilegViewModel.IsMultilegEnabled = True
                multilegViewModel.IsForwardEnabled = False
                multilegViewModel.IsMultilegOrForwardEnabled = True
                ' Legs are built from mOptionQuote as the previous pricing pass left it.
                ' CreateLegsArray returns Nothing when the quote, strategy or strategy list is
                ' missing, and UpdateData then skips leg pricing.
                multilegViewModel.Legs = CreateLegsArray(CType(mOptionQuote, COptionQuote))
                multilegViewModel.ExpirationTypeExtSelectedIndex = 0
                multilegViewModel.ExpirationTypeSelectedIndex = 0

                SetDeltaHedgeType(PTDeltaHedgeType.None)

                ' Must follow the IsRFSEnabled assignment above, because the list contents depend
                ' on it. Index 0 is volatility for Vanilla and points otherwise.
                multilegViewModel.PriceInTypesCollection = CreatePriceInTypesArray(CType(mOptionQuote, COptionQuote))
                multilegViewModel.PriceInTypeSelectedIndex = 0
            End If
            UpdateData(updatedPrice, False, New System.Diagnostics.StackFrame(0).GetMethod().Name)

        Catch ex As Exception
            ApplicationModel.AppMsgBox.DebugMsg(ex, New StackFrame(0).GetMethod().Name)
        Finally
            forceStrikeReset = False
        End Try

    End Sub

    ''' <summary>
    ''' A ticket edit leaves dealable mode and drops any manual hedge override. UpdateData returns
    ''' early while dealable and recomputes DeltaHedgeAmount only when not manual. Pricing is
    ''' refreshed only when an option quote already exists.
    ''' </summary>
    Public Overrides Sub OrderTicketChanged(ByVal sender As Object, ByVal e As EventArgs)
        Try

            Dim prices As ICompanyPrices = Main.ptApplication.GetCurrentPrice(formOrderTicketView.Product)
            SetDealable(False)
            multilegViewModel.IsManualDeltaHedge = False

            ValidateExpirySize()

            If mOptionQuote Is Nothing = False Then
                UpdateData(prices, True, New System.Diagnostics.StackFrame(0).GetMethod().Name)
            End If

        Catch ex As Exception
            ApplicationModel.AppMsgBox.DebugMsg(ex, New StackFrame(0).GetMethod().Name)
        End Try

    End Sub

    ''' <summary>
    ''' Runs when the dealable toggle changes after the form is initialised. Turning it on sends a
    ''' fresh quote request built for the Pay side and records its client orders id twice: as a
    ''' Guid, matched by the response and execution handlers, and as a string, matched by the status
    ''' handler. Turning it off cancels the live request and reprices. When it is off and no request
    ''' is active there is nothing to undo.
    ''' </summary>
    Public Overrides Sub DealableRequestChanged(ByVal sender As Object, ByVal e As EventArgs)
        If formOrderTicketView.IsFormInitialized Then

            SetDealable(multilegViewModel.IsDealable)

            If multilegViewModel.IsDealable = False And multilegViewModel.QuoteRequestActive = False Then
                Exit Sub
            End If

            ' Quotes cached for an earlier request must not be tradable under the new one, so the
            ' caches and the current selection are reset first.
            ClearQuoteDictionaries()

            ' clear out the previous request info
            formOrderTicketView.UpdateStatus(PTFormOrderTicketView.StatusIds.Empty)

            If multilegViewModel.IsDealable Then
                Try
                    Dim quoteOrder As IOrders = formOrderTicketView.GetMultilegOrderInputData(BridgeTraderBuyIndicator.Pay)

                    If Not quoteOrder Is Nothing AndAlso quoteOrder.Count > 0 Then
                        multilegViewModel.ClientOrdersIdGuid = quoteOrder.ClientOrdersID
                        multilegViewModel.ClientOrdersId = quoteOrder.ClientOrdersID.ToString()
                        ' The request is marked active only after the send returns. If
                        ' QuoteRequest throws, QuoteCancel has no request to cancel, and the Catch
                        ' drops back to non-dealable mode.
                        Main.ptApplication.bridgeTrader.QuoteRequest(quoteOrder)
                        multilegViewModel.QuoteRequestActive = True
                        'Reseting to the original names since they are not being passed back in the fix engine.
                        multilegViewModel.SellButtonText = mSellText
                        multilegViewModel.BuyButtonText = mBuyText
                        multilegViewModel.BidLeftOffsetString = mStrings.GetValue("lbl.receive.titlecase")
                        multilegViewModel.AskLeftOffsetString = mStrings.GetValue("lbl.pay.titlecase")
                        ' The regular order buttons stay disabled while quoting; UpdateButtons
                        ' drives the dealable buy and sell buttons from the depth.
                        formOrderTicketView.EnableOrderButtons(False)
                    End If

                Catch ex As Exception
                    ApplicationModel.AppMsgBox.DebugMsg(ex, "Error starting quote request.")
                    SetDealable(False)
                End Try
            Else
                QuoteCancel()
                'Update the data since the buttons have no values.
                Try
                    ' UpdateData can repaint here only because IsDealable is now False.
                    Dim prices As ICompanyPrices = Main.ptApplication.GetCurrentPrice(formOrderTicketView.Product)
                    UpdateData(prices, False, New System.Diagnostics.StackFrame(0).GetMethod().Name)
                Catch ex As Exception
                    ApplicationModel.AppMsgBox.DebugMsg(ex, New StackFrame(0).GetMethod().Name)
                End Try
            End If

        End If

    End Sub

    ''' <summary>
    ''' Depth rows and button captions are formatted per price-in type. Changing the unit therefore
    ''' leaves dealable mode, clears a manual hedge and reprices in the new unit.
    ''' </summary>
    Public Overrides Sub PriceInTypeChanged(ByVal sender As Object, ByVal e As EventArgs)
        Try
            Dim prices As ICompanyPrices = Main.ptApplication.GetCurrentPrice(formOrderTicketView.Product)
            SetDealable(False)
            multilegViewModel.IsManualDeltaHedge = False
            UpdateData(prices, False, New System.Diagnostics.StackFrame(0).GetMethod().Name)
        Catch ex As Exception
            ApplicationModel.AppMsgBox.DebugMsg(ex, New StackFrame(0).GetMethod().Name)
        End Try

    End Sub

    Protected Overrides Sub SetTabMode()
        SetOptionsMode()
    End Sub

    ''' <summary>
    ''' Replacing the view model re-registers nothing; every member simply reads the new instance
    ''' from then on.
    ''' </summary>
    Public Property MultilegOptionViewModel As OrderTicketMultilegOptionsTabViewModel
        Get
            Return multilegViewModel
        End Get
        Set(ByVal value As OrderTicketMultilegOptionsTabViewModel)
            multilegViewModel = value
        End Set
    End Property

    ''' <summary>
    ''' Runs on a product change. The base work runs first, then pricing, and then the dropdown
    ''' collections are rebuilt from the refreshed mOptionQuote. The strategy is kept, or set to
    ''' Vanilla on first entry. Hedge choices are built only when their list is still empty.
    ''' Price-in resets to its first entry with VWAP off, and dealable mode is left before the order
    ''' type is reset.
    ''' </summary>
    Public Overrides Sub UpdateOnProductChange(ByVal isInit As Boolean)
        Dim prices As ICompanyPrices
        Dim strike As Double

        Try

            MyBase.UpdateOnProductChange(isInit)

            formOrderTicketView.UpdateStatus(PTFormOrderTicketView.StatusIds.Empty)

            ' Any real product change, as opposed to the first load, reseeds leg strikes for the
            ' new pair.
            If Not isInit Then
                forceStrikeReset = True
            End If

            prices = Main.ptApplication.GetCurrentPrice(formOrderTicketView.Product)
            UpdateData(prices, True, New System.Diagnostics.StackFrame(0).GetMethod().Name)

            ' Read after UpdateData, so the retained value is the selection in force before the
            ' lists below are rebuilt.
            Dim retStrategyType As PTMultiLegStrategyType = multilegViewModel.SelectedStrategyType

            multilegViewModel.ExpirationTypesCollection = CreateExpirationTypesArray(CType(mOptionQuote, COptionQuote))
            multilegViewModel.StrategyTypesCollection = CreateStrategyTypesArray(CType(mOptionQuote, COptionQuote))

            ' set the strategy to the retained setting, or the default vanilla if this is the first time in
            SetStrategyType(If(retStrategyType = PTMultiLegStrategyType.None, PTMultiLegStrategyType.Vanilla, retStrategyType))

            If multilegViewModel.DeltaHedgeTypesCollection Is Nothing OrElse multilegViewModel.DeltaHedgeTypesCollection.Count = 0 Then
                ' if dropdown aren't yet set (only happens on 1st load - like now) then set em
                SetDropDownsOnConfigChange()
            End If


            multilegViewModel.PriceInTypesCollection = CreatePriceInTypesArray(CType(mOptionQuote, COptionQuote))
            multilegViewModel.PriceInTypeSelectedIndex = 0
            multilegViewModel.IsVWAP = False

            SetDealable(False)

            multilegViewModel.RequestedPrice = CDec(strike)

            ' set default radio buttons to Market
            ResetOrderTypeSelection()

        Catch ex As Exception
            ApplicationModel.AppMsgBox.DebugMsg(ex, New StackFrame(0).GetMethod().Name)
        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds the hedge choices from account configuration and resets the selection to None.
    ''' UpdateOnProductChange also calls it on first load, when the list is still empty.
    ''' </summary>
    Public Sub SetDropDownsOnConfigChange()
        multilegViewModel.DeltaHedgeTypesCollection = CreateDeltaHedgeTypesArray(CType(mOptionQuote, COptionQuote))

        ' changing delta hedge types - default to NONE to start
        SetDeltaHedgeType(PTDeltaHedgeType.None)
    End Sub

    ''' <summary>
    ''' If the view model reports Undefined after the assignment, None is stored instead, so the
    ''' hedge selection is never left Undefined.
    ''' </summary>
    Private Sub SetDeltaHedgeType(hedgeType As PTDeltaHedgeType)

        multilegViewModel.SelectedDeltaHedgeType = hedgeType
        If multilegViewModel.SelectedDeltaHedgeType = PTDeltaHedgeType.Undefined Then
            multilegViewModel.SelectedDeltaHedgeType = PTDeltaHedgeType.None
        End If

    End Sub

    ''' <summary>
    ''' None falls back by permission: option trading gives Vanilla, otherwise cash trading gives
    ''' Spot. A user with neither permission keeps None, which makes StrategyChanged and UpdateData
    ''' return early.
    ''' </summary>
    Public Sub SetStrategyType(strategyType As PTMultiLegStrategyType)
        multilegViewModel.SelectedStrategyType = strategyType
        If multilegViewModel.SelectedStrategyType = PTMultiLegStrategyType.None Then
            If PTUser.currentUser.AllowOptionTrading Then
                multilegViewModel.SelectedStrategyType = PTMultiLegStrategyType.Vanilla
            ElseIf PTUser.currentUser.AllowCashTrading Then
                multilegViewModel.SelectedStrategyType = PTMultiLegStrategyType.Spot
            End If
        End If
    End Sub

    ''' <summary>
    ''' Refresh path for option quote updates. It acts only for the multileg ticket with the
    ''' MultiLeg tab selected. Depth visibility is re-read every time. Greeks and full pricing are
    ''' rebuilt only once the base has produced an option quote.
    ''' </summary>
    Public Overrides Sub UpdateOptionsTabQuote()
        Try
            ' only update the view model if we are actually using the multileg ticket
            If Not Main.ptApplication.UseMultiLegTicket Then Exit Sub

            ' exit if the selected tab is not the options tab
            If tktViewModel.SelectedTab <> TicketViewModel.Tabs.MultiLeg Then Exit Sub

            MyBase.UpdateOptionsTabQuote()

            ' always refresh this
            UpdateDepthVisibilities()

            Dim prices As ICompanyPrices = Main.ptApplication.GetCurrentPrice(formOrderTicketView.Product)

            If mOptionQuote IsNot Nothing Then
                multilegViewModel.OptionQuote = mOptionQuote
                multilegViewModel.GreeksList = CreateGreeksArray(CType(mOptionQuote, COptionQuote))
                UpdateData(prices, True, New System.Diagnostics.StackFrame(0).GetMethod().Name)
            End If


        Catch ex As Exception
            ApplicationModel.AppMsgBox.DebugMsg(ex, New StackFrame(0).GetMethod().Name)
        End Try
    End Sub

    ''' <summary>
    ''' Spot and Forward are priced as a cash trade; every option strategy uses the base options
    ''' fill price.
    ''' </summary>
    Protected Overrides Function GetDisplayedFillPriceCore(isBuy As Boolean) As Double
        ' Get the fill price for the cash and multi-leg tabs
        Dim fillPrice As Double
        Select Case multilegViewModel.SelectedStrategyType
            Case PTMultiLegStrategyType.Spot, PTMultiLegStrategyType.Forward
                fillPrice = GetDisplayedCashFillPrice(isBuy)
            Case Else
                fillPrice = MyBase.GetDisplayedFillPriceCore(isBuy)
        End Select

        Return fillPrice
    End Function


    ''' <summary>
    ''' This routine will use the passed company prices, if set, to build a new currentQuote for the CashTab, update the CashTab view model
    ''' Is requested by linking after the QuoteRequestFactory creates a new spot price quote object, but is applicable to all tabs
    ''' </summary>
    ''' <remarks>
    ''' When an image is set for the Multileg screen, one combination of a quote list for an expiry and a strike is normally displayed.
    ''' So mOptionQuoteRow and mOptionQuote are initialized once when the image is set, not from FX Engine callbacks.
    ''' At various other times such as on ticket change, currency pair change, slider strike change, mOptionQuote may be updated directly from mOptionQuoteRow or in linking.
    ''' But mOptionQuoteRow and mOptionQuote are constant while a Multileg screen image is visible and is not updated from FX Engine update callbacks
    ''' </remarks>
    Public Sub UpdateCashTabQuoteControl(ByRef companyPrice As ICompanyPrices)
        ' Nothing happens before the form is initialised or while no strategy is chosen. A missing
        ' price is fetched for the product, and a price for another symbol is ignored.
        If formOrderTicketView.IsFormInitialized Then
            If multilegViewModel.SelectedStrategyType = PTMultiLegStrategyType.None Then
                Exit Sub
            End If

            If companyPrice Is Nothing Then
                companyPrice = Main.ptApplication.GetCurrentPrice(formOrderTicketView.Product)
            End If

            If companyPrice IsNot Nothing AndAlso companyPrice.Prices.Symbol.Equals(formOrderTicketView.Product) Then
                Dim symbol As String = companyPrice.Prices.Symbol
                formOrderTicketView.SearchSymbol = symbol
                Dim ourInstrument As Instrument = formOrderTicketView.Instruments.ToList().Find(AddressOf formOrderTicketView.FindName)
                If ourInstrument IsNot Nothing Then
                    ' The quote request is sized by the tab's lot size through CULng. When no
                    ' instrument matches the symbol, no quote is rebuilt.
                    Dim quoteRequest As IQuoteRequest = QuoteRequestFactory.ToBuilder(CULng(multilegViewModel.LotSize)).Build(ourInstrument)

                    ' A missing order type is treated as Market.
                    Select Case CType(If(multilegViewModel.SelectedOrderType Is Nothing, BridgeTraderOrderType.Market, multilegViewModel.SelectedOrderType.valueObject), BridgeTraderOrderType)
                        Case BridgeTraderOrderType.Market
                            Dim rawBid As PriceTick = Nothing
                            Dim rawAsk As PriceTick = Nothing

                            ' On the first run, and while no market quote exists yet, both raw
                            ' ticks stay Nothing.
                            Dim quote As IQuote = currentQuote
                            If quote IsNot Nothing Then
                                rawBid = quote.Bid
                                rawAsk = quote.Offer
                            End If

                            Dim spotBid As PriceTick
                            Dim spotAsk As PriceTick
                            ' Forward takes the option quote's forward rates for both sides; Spot
                            ' uses the updated spot bid and ask.
                            If multilegViewModel.SelectedStrategyType = PTMultiLegStrategyType.Forward Then
                                spotBid = New PriceTick(multilegViewModel.OptionQuote.ForwardRate(PriceValueTypes.Bid), rawBid)
                                spotAsk = New PriceTick(multilegViewModel.OptionQuote.ForwardRate(PriceValueTypes.Offer), rawAsk)
                            Else
                                spotBid = New PriceTick(PricesDataProvider.GetUpdatedSpotPrice(companyPrice).Bid, rawBid)
                                spotAsk = New PriceTick(PricesDataProvider.GetUpdatedSpotPrice(companyPrice).Ask, rawAsk)
                            End If

                            Dim finalBid As PriceTick
                            Dim finalAsk As PriceTick
                            ' VWAP replaces the traded quote with depth-weighted prices for
                            ' SpotQuantity from the current depth lists. UnderlyingQuote always
                            ' keeps the plain spot or forward rates.
                            If multilegViewModel.IsVWAP Then
                                finalBid = New PriceTick(GetVWAPPrice(multilegViewModel.SpotQuantity, PriceValueTypes.Bid, multilegViewModel.BidDepth), rawBid)
                                finalAsk = New PriceTick(GetVWAPPrice(multilegViewModel.SpotQuantity, PriceValueTypes.Offer, multilegViewModel.AskDepth), rawAsk)
                            Else
                                finalBid = spotBid
                                finalAsk = spotAsk
                            End If

                            With QuoteFactory.ToBuilder(finalBid, finalAsk)
                                currentQuote = .Build(quoteRequest)
                            End With

                            multilegViewModel.SpotQuote = currentQuote
                            multilegViewModel.UnderlyingQuote = QuoteFactory.ToBuilder(spotBid, spotAsk).Build(quoteRequest)

                        ' Limit and Stop show the requested price on both sides with no direction.
                        ' currentQuote is not rebuilt in this branch, so the next Market update
                        ' still passes the last market quote's ticks.
                        Case BridgeTraderOrderType.Limit, BridgeTraderOrderType.Stop
                            Dim rawBid As PriceTick = New PriceTick(CDbl(multilegViewModel.RequestedPrice), PriceDirection.None)
                            Dim rawAsk As PriceTick = New PriceTick(CDbl(multilegViewModel.RequestedPrice), PriceDirection.None)
                            With QuoteFactory.ToBuilder(rawBid, rawAsk)
                                multilegViewModel.SpotQuote = .Build(quoteRequest)
                            End With

                    End Select
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Order matters: the cash quote is refreshed first, then mOptionQuoteRow is replaced for the
    ''' tab's ExpiryText, and mOptionQuote becomes the call at the tab's OptionsStrike. Because
    ''' compPrices is passed ByRef, a Nothing argument that UpdateCashTabQuoteControl replaces with
    ''' the current price also reaches the option-row lookup.
    ''' </summary>
    Private Sub SetQuote(ByRef compPrices As ICompanyPrices)
        ' set the current quote and get a new ptoptionquoterow
        UpdateCashTabQuoteControl(compPrices)
        Dim optionType As fxbOptionType = fxbOptionType.CallOption

        mOptionQuoteRow = PricesDataProvider.CurrentPTOptionQuoteRow(multilegViewModel.ExpiryText, compPrices)

        Dim optionQuote As IOptionQuote = mOptionQuoteRow.GetOptionQuote(optionType, CDbl(multilegViewModel.OptionsStrike), False, Nothing)
        mOptionQuote = optionQuote
    End Sub

#Region "MERGE DEPTH ARRAYS"
    Private Function MergeDepthArrays(ByRef TotalArray As COptionQuote.accountOptionDataCacheList, newLevelArray As COptionQuote.accountOptionDataCacheList, IsInverseSide As Boolean) As COptionQuote.accountOptionDataCacheList
        Dim lstReturn As New COptionQuote.accountOptionDataCacheList

        For ctr As Integer = 0 To TotalArray.Count - 1
            Dim dc As COptionQuote.accountOptionDataCache = TotalArray(ctr)

            If dc IsNot Nothing Then
                If newLevelArray.Count > ctr Then
                    Dim dcInner As COptionQuote.accountOptionDataCache = newLevelArray(ctr)
                End If

            End If

        Next

        Return lstReturn

    End Function

    ''' <summary>
    ''' VWAP over display rows. It walks levels in list order, taking each level's size times
    ''' 1,000,000 until Qty is filled, and the last level absorbs any remainder. Example: Qty
    ''' 3,000,000 with levels (1 at 1.10, 5 at 1.20) gives 1,000,000 × 1.10 + 2,000,000 × 1.20 =
    ''' 3,500,000, and 3,500,000 / 3,000,000 = 1.1667. An empty list gives 0; a Qty of 0 gives NaN
    ''' from the Double division 0 / 0.
    ''' </summary>
    Private Function GetVWAPPrice(ByRef Qty As Double, ByRef priceType As PriceValueTypes, depthArray As ObservableCollection(Of DepthLevelViewModel)) As Double
        Dim remainingQty As Double = Qty
        Dim weightedQty As Double = 0
        Dim lotSize As Double
        Dim finalPrice As Double = 0

        For ctr2 As Integer = 0 To depthArray.Count - 1
            Dim dvm As DepthLevelViewModel = depthArray(ctr2)
            lotSize = dvm.QuoteSizeDouble * 1000000
            ' The level can fill what is left, so only the remainder is weighted and the walk
            ' stops.
            If remainingQty <= lotSize Then
                weightedQty += remainingQty * dvm.QuotePriceDouble
                Exit For
            Else
                'move on to the next bracket
                If ctr2 < depthArray.Count - 1 Then
                    weightedQty += lotSize * dvm.QuotePriceDouble
                    remainingQty = remainingQty - lotSize
                Else
                    weightedQty += remainingQty * dvm.QuotePriceDouble
                    remainingQty = 0
                End If
            End If
        Next

        finalPrice = weightedQty / Qty
        Return finalPrice

    End Function

    ''' <summary>
    ''' Same walk as the display-row VWAP, but over option depth cache entries weighted by
    ''' value.Trader. UpdateData uses it for per-unit prices over leg 1's quantity when VWAP is on.
    ''' </summary>
    Private Function GetVWAPPrice(ByRef Qty As Double, ByRef priceType As PriceValueTypes, depthArray As COptionQuote.accountOptionDataCacheList) As Double

        Dim remainingQty As Double = Qty
        Dim weightedQty As Double = 0
        Dim lotSize As Double
        Dim finalPrice As Double = 0

        For ctr2 = 0 To depthArray.Count - 1
            Dim dc As COptionQuote.accountOptionDataCache = depthArray(ctr2)

            If dc IsNot Nothing Then
                lotSize = dc.size * 1000000
                If remainingQty <= lotSize Then
                    weightedQty += remainingQty * dc.value.Trader
                    Exit For
                Else
                    'move on to the next bracket
                    If ctr2 < depthArray.Count - 1 Then
                        weightedQty += lotSize * dc.value.Trader
                        remainingQty = remainingQty - lotSize
                    Else
                        weightedQty += remainingQty * dc.value.Trader
                        remainingQty = 0
                    End If
                End If
            End If
        Next

        finalPrice = weightedQty / Qty
        Return finalPrice

    End Function

    ''' <summary>
    ''' Same walk again, weighting volatility.Trader instead of price. UpdateData uses it for the
    ''' VWAP volatility titles of leg 1.
    ''' </summary>
    Private Function GetVWAPVol(ByRef Qty As Double, ByRef priceType As PriceValueTypes, depthArray As COptionQuote.accountOptionDataCacheList) As Double
        Dim remainingQty As Double = Qty
        Dim weightedQty As Double = 0
        Dim lotSize As Double
        Dim finalPrice As Double = 0

        For ctr2 = 0 To depthArray.Count - 1
            Dim dc As COptionQuote.accountOptionDataCache = depthArray(ctr2)

            If dc IsNot Nothing Then
                lotSize = dc.size * 1000000
                If remainingQty <= lotSize Then
                    weightedQty += remainingQty * dc.volatility.Trader
                    Exit For
                Else
                    'move on to the next bracket
                    If ctr2 < depthArray.Count - 1 Then
                        weightedQty += lotSize * dc.volatility.Trader
                        remainingQty = remainingQty - lotSize
                    Else
                        weightedQty += remainingQty * dc.volatility.Trader
                        remainingQty = 0
                    End If
                End If
            End If
        Next

        finalPrice = weightedQty / Qty
        Return finalPrice

    End Function
#End Region

    ''' <summary>
    ''' Repaints the dealable buy and sell panels from the best depth row of each side under
    ''' lockUpdateButtons, and does nothing outside dealable mode. Amounts use the first order of
    ''' the best row times leg 1's quantity, or times the open position's quantity when a position
    ''' exists on that side. For example, a requested price of 0.02 on 1,000,000 shows 20,000.00 in
    ''' Curr2. Price-in codes 1 to 3 are formatted; any other code shows an invalid-value text and
    ''' disables that side.
    ''' </summary>
    Private Sub UpdateButtons()
        If Not multilegViewModel Is Nothing AndAlso multilegViewModel.IsDealable Then
            SyncLock lockUpdateButtons
                Try
                    Dim valueBidQuote As DepthLevelViewModel = Nothing
                    Dim valueBidOrder As IOrderOpenOption = Nothing

                    'Retrieve properties
                    Dim leg1 As LegViewModel = multilegViewModel.Legs(0)
                    Dim prices As ICompanyPrices = Main.ptApplication.GetCurrentPrice(formOrderTicketView.Product)
                    Dim decimalPlaces As Integer = ApplicationModel.GetSymbolDecimalPlaces(prices.Prices.Symbol)
                    Dim ccy1 As String = leg1.Curr1
                    Dim ccy2 As String = leg1.Curr2
                    Dim lotSize As Double = leg1.Quantity
                    Dim index As Integer = multilegViewModel.PriceInTypeSelectedIndex
                    Dim priceInIndex As Integer = CInt(multilegViewModel.PriceInTypesCollection(index).value)

                    ' calculate position as of trade date and if long
                    Dim position As Double
                    Dim isPositionBuy As Boolean
                    Dim pos As IBTOpenPosition = formOrderTicketView.OpenPosition
                    position = 0
                    isPositionBuy = False
                    ' A long position sets isPositionBuy. That sizes the bid amount by the
                    ' position, and the Sell button stays disabled further down.
                    If CType(pos, BridgeTraderInterfaces.IBTPosition) IsNot Nothing Then
                        If pos.isBuy AndAlso pos.Quantity > 0 Then
                            isPositionBuy = True
                        End If
                    End If

                    Dim quoteExists As Boolean = False
                    If Not multilegViewModel.BidDepth Is Nothing Then
                        If multilegViewModel.BidDepth.Count > 0 Then
                            quoteExists = True
                            valueBidQuote = GetFirstQuote(BridgeTraderBuyIndicator.Receive)
                            valueBidOrder = CType(valueBidQuote.OpenOrderOptions(0), IOrderOpenOption)
                            Dim reqPrice As Double = If(valueBidOrder.RequestedPrice, 0)
                            Dim amount As Double = reqPrice * If(isPositionBuy, pos.Quantity, lotSize)

                            ' Code 1 puts the volatility in the title and the requested price
                            ' second. Code 2 puts the quoted row price first. Code 3 converts
                            ' through the spot bid into Curr1; for example, 0.02 at spot 1.10
                            ' shows 0.022.
                            Select Case priceInIndex
                                Case 1
                                    multilegViewModel.BidTitleTextString = Format.FormatPercentage(valueBidOrder.Volatility)
                                    multilegViewModel.BidL1String = String.Format("{0} {1}", Format.FormatValueWithDecimals(Math.Abs(amount), 2), ccy2)
                                    multilegViewModel.BidL2String = Format.FormatValueWithDecimals(Math.Abs(reqPrice), decimalPlaces)
                                Case 2
                                    multilegViewModel.BidTitleTextString = valueBidQuote.QuotePrice
                                    multilegViewModel.BidL1String = String.Format("{0} {1}", Format.FormatValueWithDecimals(Math.Abs(amount), 2), ccy2)
                                    multilegViewModel.BidL2String = Format.FormatPercentage(valueBidOrder.Volatility)
                                Case 3
                                    Dim spotPrice As Double = prices.Prices.PriceData(PriceValueTypes.Bid)
                                    multilegViewModel.BidTitleTextString = Format.FormatValueWithDecimals(Math.Abs(reqPrice * spotPrice), decimalPlaces)
                                    multilegViewModel.BidL1String = String.Format("{0} {1}", Format.FormatValueWithDecimals(Math.Abs(amount * spotPrice), 2), ccy1)
                                    multilegViewModel.BidL2String = Format.FormatPercentage(valueBidOrder.Volatility)
                                Case Else
                                    multilegViewModel.BidTitleTextString = String.Empty
                                    multilegViewModel.BidL1String = mStrings.GetValue("error.invalid.value")
                                    multilegViewModel.BidL2String = String.Empty
                                    quoteExists = False

                            End Select

                        End If
                    End If

                    ' Sell is offered only with no long position, a usable bid quote and no order
                    ' in progress.
                    multilegViewModel.IsSellButtonEnabled = Not isPositionBuy AndAlso quoteExists AndAlso Not Me.IsOrderInProgress

                    Dim valueOfferQuote As DepthLevelViewModel = Nothing
                    Dim valueOfferOrder As IOrderOpenOption
                    quoteExists = False
                    ' isPositionBuy is reused for the short check: a short position sizes the ask
                    ' amount and disables Buy.
                    isPositionBuy = False

                    If CType(pos, BridgeTraderInterfaces.IBTPosition) IsNot Nothing Then
                        If pos.isSell AndAlso pos.Quantity > 0 Then
                            isPositionBuy = True
                        End If
                    End If

                    If Not multilegViewModel.AskDepth Is Nothing Then
                        If multilegViewModel.AskDepth.Count > 0 Then
                            quoteExists = True

                            valueOfferQuote = GetFirstQuote(BridgeTraderBuyIndicator.Pay)
                            valueOfferOrder = CType(valueOfferQuote.OpenOrderOptions(0), IOrderOpenOption)
                            Dim reqPrice As Double = If(valueOfferOrder.RequestedPrice, 0)
                            Dim amount As Double = reqPrice * If(isPositionBuy, pos.Quantity, lotSize)

                            Select Case priceInIndex
                                Case 1
                                    multilegViewModel.AskTitleTextString = Format.FormatPercentage(valueOfferOrder.Volatility)
                                    multilegViewModel.AskL1String = String.Format("{0} {1}", Format.FormatValueWithDecimals(Math.Abs(amount), 2), ccy2)
                                    multilegViewModel.AskL2String = Format.FormatValueWithDecimals(Math.Abs(reqPrice), decimalPlaces)
                                Case 2
                                    multilegViewModel.AskTitleTextString = valueOfferQuote.QuotePrice
                                    multilegViewModel.AskL1String = String.Format("{0} {1}", Format.FormatValueWithDecimals(Math.Abs(amount), 2), ccy2)
                                    multilegViewModel.AskL2String = Format.FormatPercentage(valueOfferOrder.Volatility)
                                ' Code 3 on the ask side converts through the spot offer instead
                                ' of the bid.
                                Case 3
                                    Dim spotPrice As Double = prices.Prices.PriceData(PriceValueTypes.Offer)
                                    multilegViewModel.AskTitleTextString = Format.FormatValueWithDecimals(Math.Abs(reqPrice * spotPrice), decimalPlaces)
                                    multilegViewModel.AskL1String = String.Format("{0} {1}", Format.FormatValueWithDecimals(Math.Abs(amount * spotPrice), 2), ccy1)
                                    multilegViewModel.AskL2String = Format.FormatPercentage(valueOfferOrder.Volatility)
                                Case Else
                                    multilegViewModel.AskTitleTextString = String.Empty
                                    multilegViewModel.AskL1String = mStrings.GetValue("error.invalid.value")
                                    multilegViewModel.AskL2String = String.Empty
                                    quoteExists = False
                            End Select

                        End If
                    End If

                    multilegViewModel.IsBuyButtonEnabled = Not isPositionBuy AndAlso quoteExists AndAlso Not Me.IsOrderInProgress

                    ' Force the system to recheck the current state of all commands that requery
                    If multilegViewModel.BidDepth.Count <> lastBidDepthCount Or multilegViewModel.AskDepth.Count <> lastAskDepthCount Then
                        lastBidDepthCount = multilegViewModel.BidDepth.Count
                        lastAskDepthCount = multilegViewModel.AskDepth.Count
                        System.Windows.Input.CommandManager.InvalidateRequerySuggested()
                    End If

                Catch
                End Try
            End SyncLock
        End If
    End Sub

    ''' <summary>
    ''' Reprices the whole tab from a price update. It returns without work when another call is
    ''' running, the form is neither initialised nor shown, the ticket is dealable, another tab is
    ''' selected, no strategy is chosen, or the price is Nothing. It also returns when less than 10
    ''' ms have passed since the last run finished. Forward and Spot refresh one quote; option
    ''' strategies price each leg, total premiums and greeks, rebuild the depth and format both
    ''' panels by price-in type.
    ''' </summary>
    Public Sub UpdateData(ByRef compPrices As ICompanyPrices, fromPriceUpdate As Boolean, Optional calledFrom As String = "unknown")
        If updateDataInProgress = True Then Exit Sub
        ' With And, this exits only when the form is neither initialised nor shown; either one
        ' alone lets the update through.
        If (Not formOrderTicketView.IsFormInitialized And Not formOrderTicketView.IsFormShown) Then Exit Sub
        If multilegViewModel.IsDealable Then Exit Sub
        If Not tktViewModel.SelectedTab = TicketViewModel.Tabs.MultiLeg Then Exit Sub
        If multilegViewModel.SelectedStrategyType = PTMultiLegStrategyType.None Then Exit Sub
        If compPrices Is Nothing Then Exit Sub

        ' Throttle: a call arriving 4 ms after the previous run finished is dropped, while one
        ' arriving after 10 ms or more proceeds.
        If Not DateTime.Now.Subtract(lastUpdateData).TotalMilliseconds >= 10 Then Exit Sub

        ' The flag is set before the lock is taken, so a second caller sees it and returns rather
        ' than waiting. It is cleared after the lock is released.
        updateDataInProgress = True

        SyncLock lockUpdateData
            Dim expiryDate As String = String.Empty

            Dim AnyBuybutton As String

            Dim AnySellButton As String

            ' Captions are rebuilt from the base texts on every run, so the inverse-leg suffixes
            ' added below never pile up across calls.
            GetBuySellButtonText(AnyBuybutton, AnySellButton)

            Dim AnySellButtonText As String = AnySellButton

            Dim AnyBuyButtonText As String = AnyBuybutton

            Dim toolTipTextLabel As String = mStrings.GetValue("lbl.credit.utilization.titlecase") ' tooltip label
            Dim totalAskPips As Double = 0
            Dim totalBidPips As Double = 0
            Dim totalAskAmount As Double = 0
            Dim totalBidAmount As Double = 0
            Dim totalBidDelta As Double = 0
            Dim totalAskDelta As Double = 0
            Dim totalBidGamma As Double = 0
            Dim totalAskGamma As Double = 0
            Dim totalBidPsi As Double = 0
            Dim totalAskPsi As Double = 0
            Dim totalBidRho As Double = 0
            Dim totalAskRho As Double = 0
            Dim totalBidTheta As Double = 0
            Dim totalAskTheta As Double = 0
            Dim totalBidVega As Double = 0
            Dim totalAskVega As Double = 0
            Dim bidVolatilityTitle As String = String.Empty
            Dim AskVolatilityTitle As String = String.Empty
            Dim bidCurrency As String = String.Empty
            Dim offerCurrency As String = String.Empty
            Dim changingQty As Double = 0          '  qty being added as we process each leg, always same ccy as total qty
            Dim originalTotalQty As Double = 0     ' original total strategy qty in qty ccy, equals qty on leg 1
            Dim pipSize As Double = 0
            Dim vchg As COptionQuote.accountOptionDataCacheList = Nothing
            Dim ochg As COptionQuote.accountOptionDataCacheList = Nothing
            ' Decimal places come from the price symbol and are used for every price string this
            ' run.
            Dim decimalPlaces As Integer = ApplicationModel.GetSymbolDecimalPlaces(compPrices.Prices.Symbol)

            Try
                Select Case multilegViewModel.SelectedStrategyType
                    Case PTMultiLegStrategyType.Forward

                        multilegViewModel.IsForwardEnabled = True
                        multilegViewModel.IsMultilegOrForwardEnabled = True
                        mOptionQuoteRow = PricesDataProvider.CurrentPTOptionQuoteRow(multilegViewModel.ExpiryText, compPrices)
                        Dim optionQuote As IOptionQuote = mOptionQuoteRow.GetOptionQuote(fxbOptionType.CallOption, 1.23, False, Nothing)
                        'Get the forward points
                        Try
                            optionQuote.PriceData(PriceValueTypes.Bid) 'to see if it throws exception, availability of field
                            ' Forward points are (forward − spot) / pip size per side; for
                            ' example, forward 1.1050, spot 1.1000 and pip 0.0001 give 50. If any
                            ' field is unavailable, both sides are blanked and the error is
                            ' logged.
                            pipSize = CType(optionQuote.SymbolObject, CSymbol).GetPipSize(False)
                            multilegViewModel.BidFwdPoints = Format.FormatAbbreviatedNumber(optionQuote.ForwardRate(PriceValueTypes.Bid) / pipSize - optionQuote.UnderlyingValue(PriceValueTypes.Bid) / pipSize, 4)
                            multilegViewModel.AskFwdPoints = Format.FormatAbbreviatedNumber(optionQuote.ForwardRate(PriceValueTypes.Offer) / pipSize - optionQuote.UnderlyingValue(PriceValueTypes.Offer) / pipSize, 4)
                        Catch ex As Exception
                            ApplicationModel.AppMsgBox.LogErrorMsg("Error initializing forward points (symbol=" & optionQuote.SymbolLongName & ", expiry=" & optionQuote.ExpirationDate & ")", ex)
                            multilegViewModel.BidFwdPoints = ""
                            multilegViewModel.AskFwdPoints = ""
                        End Try

                        multilegViewModel.OptionQuote = optionQuote
                        ' SetQuote rebuilds the cash quote and replaces mOptionQuoteRow and
                        ' mOptionQuote with the tab-strike call, after the forward quote was
                        ' stored above.
                        SetQuote(compPrices)
                        multilegViewModel.UnderlyingBidString = Format.FormatValueWithDecimals(compPrices.Prices.PriceData(PriceValueTypes.Bid), decimalPlaces)
                        multilegViewModel.UnderlyingAskString = Format.FormatValueWithDecimals(compPrices.Prices.PriceData(PriceValueTypes.Offer), decimalPlaces)
                    Case PTMultiLegStrategyType.Spot 'Spot
                        multilegViewModel.IsForwardEnabled = False
                        multilegViewModel.IsMultilegOrForwardEnabled = False
                        SetQuote(compPrices)

                    Case Else
                        If Not multilegViewModel.Legs Is Nothing Then
                            Dim legNumber As Integer = 0
                            Dim optionType As fxbOptionType
                            Dim optionQuote As IOptionQuote = Nothing
                            Dim leg As LegViewModel
                            ' get default price, in case it is invalid
                            Dim TotalBidAmountDef As Double = CDbl(multilegViewModel.RequestedPrice)
                            Dim TotalAskAmountDef As Double = CDbl(multilegViewModel.RequestedPrice)
                            ' get order type
                            Dim orderType As BridgeTraderOrderType = If(multilegViewModel.SelectedOrderType Is Nothing, BridgeTraderOrderType.Market, multilegViewModel.SelectedOrderType.valueObject)

                            ' Load the legs
                            For Each leg In multilegViewModel.Legs
                                legNumber += 1
                                ' Legs without a selected expiry are skipped entirely and add
                                ' nothing to captions, totals or greek averages.
                                expiryDate = GetSelectedExpiryDate(leg)

                                If Not String.IsNullOrEmpty(expiryDate) Then
                                    ' Inverse legs add opposite captions. With two legs and
                                    ' captions "Sell" and "Buy", the buttons read "Sell : Buy" and
                                    ' "Buy : Sell". With four legs the captions are replaced
                                    ' outright by a fixed four-part pattern.
                                    If leg.IsInverseSide Then
                                        If multilegViewModel.Legs.Count = 2 Then
                                            AnySellButton += " : " + AnyBuyButtonText
                                            AnyBuybutton += " : " + AnySellButtonText
                                        ElseIf multilegViewModel.Legs.Count = 3 Then
                                            AnySellButton += " : " + AnyBuyButtonText + " : " + AnySellButtonText
                                            AnyBuybutton += " : " + AnySellButtonText + " : " + AnyBuyButtonText
                                        ElseIf multilegViewModel.Legs.Count = 4 Then
                                            AnySellButton = AnySellButtonText + " : " + AnyBuyButtonText + " : " + AnyBuyButtonText + " : " + AnySellButtonText
                                            AnyBuybutton = AnyBuyButtonText + " : " + AnySellButtonText + " : " + AnySellButtonText + " : " + AnyBuyButtonText
                                        End If
                                    End If

                                    If leg.PTOptionSide = BridgeTraderOptionType.Call Then
                                        optionType = fxbOptionType.CallOption
                                    Else
                                        optionType = fxbOptionType.PutOption
                                    End If

                                    ' mOptionQuoteRow and mOptionQuote are overwritten for each
                                    ' leg. After the loop they hold the quote of the last leg that
                                    ' had an expiry, which CreateGreeksArray and later
                                    ' CreateLegsArray calls read.
                                    mOptionQuoteRow = PricesDataProvider.CurrentPTOptionQuoteRow(expiryDate, compPrices)
                                    leg.OptionsStrikeIncrementBackup = multilegViewModel.OptionsStrikeIncrement

                                    ' In delta mode the strike steps by 0.05 delta. Otherwise the
                                    ' leg takes the tab's strike increment and bounds.
                                    If leg.UseDeltaForStrike Then
                                        leg.OptionsStrikeIncrement = 0.05D ' 0.05 delta step
                                    Else
                                        leg.OptionsStrikeIncrement = multilegViewModel.OptionsStrikeIncrement
                                        leg.OptionsStrikeMaximum = multilegViewModel.OptionsStrikeMaximum
                                        leg.OptionsStrikeMinimum = multilegViewModel.OptionsStrikeMinimum
                                    End If

                                    optionQuote = mOptionQuoteRow.GetOptionQuote(optionType, CDbl(leg.OptionsStrike), False, Nothing)
                                    mOptionQuote = optionQuote

                                    Dim strikeAsDouble As Double
                                    ' A delta-mode strike becomes the quote's target delta with a
                                    ' sign for puts; CallPutIsSelected is True for puts in
                                    ' CreateLegsArray. A put at 0.25 becomes −0.25, a call at
                                    ' −0.25 becomes 0.25, and a call above 1 is reset to 0.5 and
                                    ' stored back on the leg. Anything else passes through
                                    ' unchanged.
                                    If leg.UseDeltaForStrike Then
                                        multilegViewModel.DeltaRowTextString = mStrings.GetValue("lbl.strike")
                                        If leg.CallPutIsSelected And leg.OptionsStrike > 0 Then
                                            strikeAsDouble = CDbl(CDec(0) - leg.OptionsStrike)
                                        ElseIf Not leg.CallPutIsSelected And leg.OptionsStrike < 0 Then
                                            strikeAsDouble = CDbl(Math.Abs(leg.OptionsStrike))
                                        ElseIf Not leg.CallPutIsSelected And leg.OptionsStrike > 1 Then
                                            leg.OptionsStrike = 0.5D
                                            strikeAsDouble = CDbl(leg.OptionsStrike)
                                        Else
                                            strikeAsDouble = CDbl(leg.OptionsStrike)
                                        End If

                                        mOptionQuote.Delta = strikeAsDouble 'set the strike value to the delta value
                                    Else
                                        multilegViewModel.DeltaRowTextString = mStrings.GetValue("lbl.greek.delta")
                                    End If

                                    ' Context string for the two premium error logs below; it
                                    ' shows whether the strike was entered as a delta or a price.
                                    Dim debugErrorText As String = String.Format("(symbol={0}, expiry={1}, {2}={3}, putind={4})", optionQuote.SymbolLongName, optionQuote.ExpirationDate, IIf(leg.UseDeltaForStrike, "delta", "strike"), Math.Abs(leg.OptionsStrike), optionType)
                                    ' skip mid bid quote in that case
                                    Try
                                        If orderType = BridgeTraderOrderType.Market Then TotalBidAmountDef = optionQuote.PriceData(PriceValueTypes.Bid)
                                    Catch ex As Exception
                                        ' Errors are logged only when the leg's previous quote had
                                        ' data on that side, so legs that simply have no price
                                        ' stay silent.
                                        If leg.OptionQuote IsNot Nothing AndAlso leg.OptionQuote.Status(PriceValueTypes.Bid) <> PriceDataStatus.NoData Then
                                            ApplicationModel.AppMsgBox.LogErrorMsg("Error initializing bid leg premium " & debugErrorText, ex)
                                        End If
                                    End Try

                                    Try
                                        ' skip mid offer quote in that case
                                        If orderType = BridgeTraderOrderType.Market Then TotalAskAmountDef = optionQuote.PriceData(PriceValueTypes.Offer)
                                    Catch ex As Exception
                                        If leg.OptionQuote IsNot Nothing AndAlso leg.OptionQuote.Status(PriceValueTypes.Offer) <> PriceDataStatus.NoData Then
                                            ApplicationModel.AppMsgBox.LogErrorMsg("Error initializing ask leg premium " & debugErrorText, ex)
                                        End If
                                    End Try

                                    ' Stored after the reads above, so the next pass checks its
                                    ' error logging against this quote's status.
                                    leg.OptionQuote = optionQuote

                                    ' Overwritten for each leg, so the last processed leg's
                                    ' currencies label the totals.
                                    bidCurrency = leg.Curr2
                                    offerCurrency = leg.Curr1

                                    If leg.QtyCurrency = leg.Curr1 Then
                                        Dim valueQty As Double = leg.Quantity

                                    Else
                                        Dim valueQty As Double = CDbl(leg.Quantity) / optionQuote.UnderlyingValue(PriceValueTypes.Offer)

                                    End If

                                    Dim LegBidTitleString As String
                                    Dim LegAskTitleString As String
                                    Dim LegBidL1String As String
                                    Dim LegAskL1String As String

                                    ' Only leg 1 sets the reference quantity and the depth lists,
                                    ' so the depth panel and VWAP always describe leg 1.
                                    If leg.LegNumber = 1 Then
                                        originalTotalQty = leg.Quantity
                                        vchg = CType(optionQuote, COptionQuote).OptionDepth(PriceValueTypes.Bid)
                                        ochg = CType(optionQuote, COptionQuote).OptionDepth(PriceValueTypes.Offer)
                                    End If

                                    ' Invalid legs show blank details, and the IsValid test
                                    ' further down also keeps them out of the totals.
                                    If Not leg.IsValid Then
                                        leg.CounterCurrencyString = ""
                                        leg.LegCostString = ""
                                        leg.FwdString = ""
                                        leg.FwdPointsString = ""
                                        leg.VolString = ""
                                        leg.DeltaString = ""
                                        leg.GammaString = ""
                                        leg.VegaString = ""
                                        leg.ThetaString = ""
                                        leg.DTEString = ""
                                        leg.PremiumDateString = ""
                                        leg.DeliveryDateString = ""
                                        leg.ProbabilityPercentString = ""
                                        leg.PercentFromATMString = ""
                                    Else
                                        'Set and update the individual legs
                                        ' update counter qty. 

                                        pipSize = CType(optionQuote.SymbolObject, CSymbol).GetPipSize(False)
                                        ' The counter amount converts through the spot bid; for
                                        ' example, a Curr1 quantity of 1,000,000 at 1.10 shows
                                        ' 1,100,000 Curr2. The cost line is the quantity times the
                                        ' bid and ask premiums. When quantity is held in Curr2,
                                        ' both lines divide instead.
                                        If leg.QtyCurrency = leg.Curr1 Then
                                            leg.CounterCurrencyString = Format.FormatAbbreviatedNumber(leg.Quantity * optionQuote.UnderlyingValue(PriceValueTypes.Bid), 2) + " " + leg.Curr2
                                            leg.LegCostString = Format.FormatAbbreviatedNumber(leg.Quantity * TotalBidAmountDef, 2) + " / " + Format.FormatAbbreviatedNumber(leg.Quantity * TotalAskAmountDef, 2)
                                        Else
                                            leg.CounterCurrencyString = Format.FormatAbbreviatedNumber(leg.Quantity / optionQuote.UnderlyingValue(PriceValueTypes.Bid), 2) + " " + leg.Curr1
                                            leg.LegCostString = Format.FormatAbbreviatedNumber(leg.Quantity / TotalBidAmountDef, 2) + " / " + Format.FormatAbbreviatedNumber(leg.Quantity / TotalAskAmountDef, 2)
                                        End If

                                        ' Volatility comes from the top depth level of each side.
                                        ' The bid is shown ×100 with two decimals, and the ask
                                        ' through FormatPercentage.
                                        LegBidTitleString = Format.FormatValueWithDecimals(CType(optionQuote, COptionQuote).OptionDepth(PriceValueTypes.Bid)(0).volatility.Trader * 100, 2)
                                        LegAskTitleString = Format.FormatPercentage(CType(optionQuote, COptionQuote).OptionDepth(PriceValueTypes.Offer)(0).volatility.Trader)

                                        ' Delta mode shows the resulting strike in the delta
                                        ' column; strike mode shows the top-level delta there
                                        ' instead.
                                        If leg.UseDeltaForStrike Then
                                            LegBidL1String = Format.FormatValueWithDecimals(optionQuote.GreekData(GreekValueTypes.Strike, PriceValueTypes.Bid), decimalPlaces)
                                            LegAskL1String = Format.FormatValueWithDecimals(optionQuote.GreekData(GreekValueTypes.Strike, PriceValueTypes.Offer), decimalPlaces)
                                        Else
                                            LegBidL1String = Format.FormatValueWithDecimals(CType(optionQuote, COptionQuote).OptionDepth(PriceValueTypes.Bid)(0).Delta.Trader * 100, 2)
                                            LegAskL1String = Format.FormatPercentage(CType(optionQuote, COptionQuote).OptionDepth(PriceValueTypes.Offer)(0).Delta.Trader)
                                        End If

                                        leg.FwdString = Format.FormatValueWithDecimals(optionQuote.ForwardRate(PriceValueTypes.Bid), decimalPlaces) + " / " + Format.FormatValueWithDecimals(optionQuote.ForwardRate(PriceValueTypes.Offer), decimalPlaces)
                                        leg.FwdPointsString = Format.FormatAbbreviatedNumber(optionQuote.ForwardRate(PriceValueTypes.Bid) / pipSize - optionQuote.UnderlyingValue(PriceValueTypes.Bid) / pipSize, 4) + " / " + Format.FormatAbbreviatedNumber(optionQuote.ForwardRate(PriceValueTypes.Offer) / pipSize - optionQuote.UnderlyingValue(PriceValueTypes.Offer) / pipSize, 4)
                                        leg.VolString = LegBidTitleString + " / " + LegAskTitleString
                                        leg.DeltaString = LegBidL1String + " / " + LegAskL1String
                                        leg.GammaString = Format.FormatValueWithDecimals(optionQuote.GreekData(GreekValueTypes.Gamma01), 5)
                                        leg.VegaString = Format.FormatValueWithDecimals(optionQuote.GreekData(GreekValueTypes.Vega), 5)
                                        leg.ThetaString = Format.FormatValueWithDecimals(optionQuote.GreekData(GreekValueTypes.Theta), 5)

                                        ' Singular label only for exactly one day.
                                        If optionQuote.DaysToExpireWhole = 1 Then
                                            leg.DTEString = optionQuote.DaysToExpireWhole.ToString + " " + mStrings.GetValue("lbl.day.uppercase")
                                        Else
                                            leg.DTEString = optionQuote.DaysToExpireWhole.ToString + " " + mStrings.GetValue("lbl.days.uppercase")
                                        End If

                                        leg.PremiumDateString = optionQuote.SettlementDate.ToString(ProTrader.Main.Main.Strings.GetValue("other.format.option.sheet.date.pattern"))
                                        leg.DeliveryDateString = optionQuote.DeliveryDate.ToString(ProTrader.Main.Main.Strings.GetValue("other.format.option.sheet.date.pattern"))

                                        leg.ProbabilityPercentString = Format.FormatPercentage(optionQuote.OptionCalcData(OptionCalcValueTypes.BinaryOptionProbability))
                                        leg.PercentFromATMString = Format.FormatPercentage(optionQuote.OptionCalcData(OptionCalcValueTypes.EquivATM))

                                    End If

                                    ' add astotals so we don't recalc them over and over
                                    ' Note that the prices that get returned from the getXXX calls are already in direction adjusted, so we can just sum them

                                    Dim quoteStatus As PriceDataStatus = optionQuote.Status()
                                    ' add the leg unless it is in error, which may happen on expiry change at cut
                                    If Not (formOrderTicketView.OperationType <> PTOrderOperationType.Close And (Not leg.IsValid Or quoteStatus = PriceDataStatus.Indicative)) Then
                                        ' The condition above admits a leg when the operation is
                                        ' Close, or when the leg is valid and its quote is not
                                        ' Indicative. This check also drops invalid legs on Close,
                                        ' so only valid legs are ever summed.
                                        If leg.IsValid Then
                                            changingQty += leg.Quantity
                                            ' Bid and ask greek totals add the same
                                            ' quantity-weighted value. For example, 1,000,000 at
                                            ' delta 0.5 plus 2,000,000 at 0.25 sums to 1,000,000,
                                            ' which divided by the summed 3,000,000 later gives
                                            ' 0.3333.
                                            totalAskDelta += optionQuote.GreekData(GreekValueTypes.Delta00) * leg.Quantity
                                            totalBidDelta += optionQuote.GreekData(GreekValueTypes.Delta00) * leg.Quantity
                                            totalBidGamma += optionQuote.GreekData(GreekValueTypes.Gamma01) * leg.Quantity
                                            totalAskGamma += optionQuote.GreekData(GreekValueTypes.Gamma01) * leg.Quantity
                                            totalBidPsi += optionQuote.GreekData(GreekValueTypes.GammaPercent) * leg.Quantity
                                            totalAskPsi += optionQuote.GreekData(GreekValueTypes.GammaPercent) * leg.Quantity
                                            totalBidRho += optionQuote.GreekData(GreekValueTypes.Rho) * leg.Quantity
                                            totalAskRho += optionQuote.GreekData(GreekValueTypes.Rho) * leg.Quantity
                                            totalBidTheta += optionQuote.GreekData(GreekValueTypes.Theta) * leg.Quantity
                                            totalAskTheta += optionQuote.GreekData(GreekValueTypes.Theta) * leg.Quantity
                                            totalBidVega += optionQuote.GreekData(GreekValueTypes.Vega) * leg.Quantity
                                            totalAskVega += optionQuote.GreekData(GreekValueTypes.Vega) * leg.Quantity

                                            ' Inverse legs subtract the opposite side's premium. A
                                            ' long leg of 1,000,000 at 0.020/0.022 plus an inverse
                                            ' leg of 1,000,000 at 0.010/0.012 gives a bid total of
                                            ' 20,000 − 12,000 = 8,000 and an ask total of 22,000 −
                                            ' 10,000 = 12,000.
                                            If leg.IsInverseSide Then
                                                totalBidPips -= TotalAskAmountDef * leg.Quantity
                                                totalAskPips -= TotalBidAmountDef * leg.Quantity
                                                ' Inverse legs take their volatility from the
                                                ' opposite depth side and prefix a separator. Two
                                                ' legs read like "20.00, 18.00" before the " %"
                                                ' suffix is added.
                                                bidVolatilityTitle += ", " + Format.FormatValueWithDecimals(CType(optionQuote, COptionQuote).OptionDepth(PriceValueTypes.Offer)(0).volatility.Trader * 100, 2)
                                                AskVolatilityTitle += ", " + Format.FormatValueWithDecimals(CType(optionQuote, COptionQuote).OptionDepth(PriceValueTypes.Bid)(0).volatility.Trader * 100, 2)
                                                totalBidAmount -= TotalAskAmountDef * leg.Quantity
                                                totalAskAmount -= TotalBidAmountDef * leg.Quantity
                                                If multilegViewModel.Legs.Count = 3 Then
                                                    bidVolatilityTitle += ", "
                                                    AskVolatilityTitle += ", "
                                                End If
                                            Else
                                                If leg.LegNumber = 4 Then
                                                    bidVolatilityTitle += ", "
                                                    AskVolatilityTitle += ", "
                                                End If
                                                totalBidPips += TotalBidAmountDef * leg.Quantity
                                                totalAskPips += TotalAskAmountDef * leg.Quantity
                                                bidVolatilityTitle += Format.FormatValueWithDecimals(CType(optionQuote, COptionQuote).OptionDepth(PriceValueTypes.Bid)(0).volatility.Trader * 100, 2)
                                                AskVolatilityTitle += Format.FormatValueWithDecimals(CType(optionQuote, COptionQuote).OptionDepth(PriceValueTypes.Offer)(0).volatility.Trader * 100, 2)
                                                totalBidAmount += TotalBidAmountDef * leg.Quantity
                                                totalAskAmount += TotalAskAmountDef * leg.Quantity
                                            End If
                                        End If
                                    End If

                                End If

                            Next
                            ' VWAP mode is read from the displayed toggle text. When it shows the
                            ' off label, the totals become per-unit by dividing by the summed
                            ' quantity; the 8,000 above over 2,000,000 gives 0.004. Otherwise
                            ' per-unit prices and volatilities come from leg 1's depth weighted
                            ' over leg 1's quantity, and amounts are per-unit × summed quantity.
                            If multilegViewModel.IsVWAPText = mStrings.GetValue("lbl.order.vwap.off.uppercase") Then
                                totalBidPips = CDbl(totalBidPips / changingQty)
                                totalAskPips = CDbl(totalAskPips / changingQty)
                                bidVolatilityTitle += " %"
                                AskVolatilityTitle += " %"
                            Else
                                ' tempBidAmountDef is taken from offer depth and tempAskAmountDef
                                ' from bid depth; the assignments below put the bid-depth value on
                                ' the bid totals and the offer-depth value on the ask totals.
                                Dim tempBidAmountDef As Double = GetVWAPPrice(originalTotalQty, PriceValueTypes.Offer, ochg)
                                Dim tempAskAmountDef As Double = GetVWAPPrice(originalTotalQty, PriceValueTypes.Bid, vchg)
                                bidVolatilityTitle = Format.FormatPercentage(GetVWAPVol(originalTotalQty, PriceValueTypes.Bid, vchg))
                                AskVolatilityTitle = Format.FormatPercentage(GetVWAPVol(originalTotalQty, PriceValueTypes.Offer, ochg))
                                totalBidPips = tempAskAmountDef
                                totalAskPips = tempBidAmountDef
                                totalBidAmount = totalBidPips * changingQty
                                totalAskAmount = totalAskPips * changingQty
                            End If
                            ' Depth is rebuilt from leg 1's cache on every run; CreateDepthArray
                            ' carries sizes over from the current rows by index.
                            If (multilegViewModel.IsDepthShown = True) Then
                                multilegViewModel.BidDepth = CreateDepthArray(vchg, PriceValueTypes.Bid)
                                multilegViewModel.AskDepth = CreateDepthArray(ochg, PriceValueTypes.Offer)
                            Else
                                ClearDepthCollections()
                            End If

                            ' calc averages for greeks
                            totalAskDelta = totalAskDelta / changingQty
                            totalBidDelta = totalBidDelta / changingQty
                            totalBidGamma = totalBidGamma / changingQty
                            totalAskGamma = totalAskGamma / changingQty
                            totalBidPsi = totalBidPsi / changingQty
                            totalAskPsi = totalAskPsi / changingQty
                            totalBidRho = totalBidRho / changingQty
                            totalAskRho = totalAskRho / changingQty
                            totalBidTheta = totalBidTheta / changingQty
                            totalAskTheta = totalAskTheta / changingQty
                            totalBidVega = totalBidVega / changingQty
                            totalAskVega = totalAskVega / changingQty

                            ' update greeks. 
                            multilegViewModel.TotalBidDelta = totalBidDelta
                            ' Bid and ask greeks receive one value because both sides accumulated
                            ' identically above.
                            multilegViewModel.TotalAskDelta = totalBidDelta
                            multilegViewModel.TotalBidGamma = totalBidGamma
                            multilegViewModel.TotalAskGamma = totalBidGamma
                            multilegViewModel.TotalBidPsi = totalBidPsi
                            multilegViewModel.TotalAskPsi = totalBidPsi
                            multilegViewModel.TotalBidRho = totalBidRho
                            multilegViewModel.TotalAskRho = totalBidRho
                            multilegViewModel.TotalBidTheta = totalBidTheta
                            multilegViewModel.TotalAskTheta = totalBidTheta
                            multilegViewModel.TotalBidVega = totalBidVega
                            multilegViewModel.TotalAskVega = totalBidVega

                            ' auto delta hedge unless it has been manually adjusted
                            If (multilegViewModel.Legs(0) IsNot Nothing) AndAlso Not multilegViewModel.IsManualDeltaHedge And Not Double.IsInfinity(totalAskDelta) And Not Double.IsNaN(totalAskDelta) Then
                                multilegViewModel.DeltaHedgeAmount = CInt(multilegViewModel.Legs(0).Quantity * Math.Abs(totalAskDelta))
                            End If

                            ' updating backend to set total price, not per price as it is difficult to calc and is useless
                            multilegViewModel.TotalBidPips = totalBidPips

                            ' update totals right justification
                            If totalBidPips > 0 Then
                                multilegViewModel.BidLeftOffsetString = mStrings.GetValue("lbl.receive.titlecase")
                            Else
                                multilegViewModel.BidLeftOffsetString = mStrings.GetValue("lbl.pay.titlecase")
                                multilegViewModel.BidToolTip = Nothing
                            End If

                            multilegViewModel.TotalAskPips = totalAskPips

                            If totalAskPips > 0 Then
                                multilegViewModel.AskLeftOffsetString = mStrings.GetValue("lbl.pay.titlecase")
                            Else
                                multilegViewModel.AskLeftOffsetString = mStrings.GetValue("lbl.receive.titlecase")
                                multilegViewModel.AskToolTip = Nothing

                            End If

                            multilegViewModel.UnderlyingBidString = Format.FormatValueWithDecimals(compPrices.Prices.PriceData(PriceValueTypes.Bid), decimalPlaces)
                            multilegViewModel.UnderlyingAskString = Format.FormatValueWithDecimals(compPrices.Prices.PriceData(PriceValueTypes.Offer), decimalPlaces)

                            multilegViewModel.SellButtonText = AnySellButton
                            multilegViewModel.BuyButtonText = AnyBuybutton

                            Dim intSelectIndex As Integer
                            Dim LastPriceInTypes As Integer

                            intSelectIndex = multilegViewModel.PriceInTypeSelectedIndex

                            ' reset Price IN type to Points when it's Spot/Forward
                            If (intSelectIndex = -1 OrElse multilegViewModel.PriceInTypesCollection Is Nothing OrElse multilegViewModel.PriceInTypesCollection.Count = 0) Then
                                intSelectIndex = 0
                                ' An unset or empty price-in selection falls back to code 1, the
                                ' volatility display.
                                LastPriceInTypes = 1
                            Else
                                LastPriceInTypes = CInt(multilegViewModel.PriceInTypesCollection(intSelectIndex).value)
                            End If

                            'Set the labels
                            Select Case LastPriceInTypes
                                Case 1 'DisplayType.Vol
                                    multilegViewModel.BidTitleTextString = bidVolatilityTitle
                                    multilegViewModel.AskTitleTextString = AskVolatilityTitle
                                    multilegViewModel.BidL1String = Format.FormatValueWithDecimals(Math.Abs(totalBidAmount), 2) + " " + bidCurrency
                                    multilegViewModel.AskL1String = Format.FormatValueWithDecimals(Math.Abs(totalAskAmount), 2) + " " + bidCurrency
                                    multilegViewModel.BidL2String = Format.FormatValueWithDecimals(Math.Abs(totalBidPips), decimalPlaces)
                                    multilegViewModel.AskL2String = Format.FormatValueWithDecimals(Math.Abs(totalAskPips), decimalPlaces)
                                Case 2
                                    multilegViewModel.BidTitleTextString = Format.FormatValueWithDecimals(Math.Abs(totalBidPips), decimalPlaces)
                                    multilegViewModel.AskTitleTextString = Format.FormatValueWithDecimals(Math.Abs(totalAskPips), decimalPlaces)
                                    multilegViewModel.BidL1String = Format.FormatValueWithDecimals(Math.Abs(totalBidAmount), 2) + " " + bidCurrency
                                    multilegViewModel.AskL1String = Format.FormatValueWithDecimals(Math.Abs(totalAskAmount), 2) + " " + bidCurrency
                                Case 3
                                    multilegViewModel.BidTitleTextString = Format.FormatValueWithDecimals(Math.Abs(totalBidPips) * compPrices.Prices.PriceData(PriceValueTypes.Bid), decimalPlaces)
                                    multilegViewModel.AskTitleTextString = Format.FormatValueWithDecimals(Math.Abs(totalAskPips) * compPrices.Prices.PriceData(PriceValueTypes.Offer), decimalPlaces)
                                    multilegViewModel.BidL1String = Format.FormatValueWithDecimals(Math.Abs(totalBidAmount) * compPrices.Prices.PriceData(PriceValueTypes.Bid), 2) + " " + offerCurrency
                                    multilegViewModel.AskL1String = Format.FormatValueWithDecimals(Math.Abs(totalAskAmount) * compPrices.Prices.PriceData(PriceValueTypes.Offer), 2) + " " + offerCurrency
                                Case 4
                                    multilegViewModel.BidTitleTextString = Format.FormatValueWithDecimals(Math.Abs(totalBidAmount) * compPrices.Prices.PriceData(PriceValueTypes.Bid), 2)
                                    multilegViewModel.AskTitleTextString = Format.FormatValueWithDecimals(Math.Abs(totalAskAmount) * compPrices.Prices.PriceData(PriceValueTypes.Offer), 2)
                                    multilegViewModel.BidL1String = Format.FormatValueWithDecimals(Math.Abs(totalBidPips) * compPrices.Prices.PriceData(PriceValueTypes.Bid), decimalPlaces)
                                    multilegViewModel.AskL1String = Format.FormatValueWithDecimals(Math.Abs(totalAskPips) * compPrices.Prices.PriceData(PriceValueTypes.Offer), decimalPlaces)
                                Case 5
                                    multilegViewModel.BidTitleTextString = Format.FormatValueWithDecimals(Math.Abs(totalBidAmount), 2)
                                    multilegViewModel.AskTitleTextString = Format.FormatValueWithDecimals(Math.Abs(totalAskAmount), 2)
                                    multilegViewModel.BidL1String = Format.FormatValueWithDecimals(Math.Abs(totalBidPips), decimalPlaces)
                                    multilegViewModel.AskL1String = Format.FormatValueWithDecimals(Math.Abs(totalAskPips), decimalPlaces)
                                Case 6
                                    multilegViewModel.BidTitleTextString = Format.FormatPercentage(Math.Abs(totalBidAmount) / changingQty)
                                    multilegViewModel.AskTitleTextString = Format.FormatPercentage(Math.Abs(totalAskAmount) / changingQty)
                                    multilegViewModel.BidL1String = Format.FormatValueWithDecimals(Math.Abs(totalBidAmount), 2) + " " + bidCurrency
                                    multilegViewModel.AskL1String = Format.FormatValueWithDecimals(Math.Abs(totalAskAmount), 2) + " " + bidCurrency
                                Case 7
                                    multilegViewModel.BidTitleTextString = Format.FormatPercentage(Math.Abs(totalBidAmount) / (changingQty * compPrices.Prices.PriceData(PriceValueTypes.Bid)))
                                    multilegViewModel.AskTitleTextString = Format.FormatPercentage(Math.Abs(totalAskAmount) / (changingQty * compPrices.Prices.PriceData(PriceValueTypes.Offer)))
                                    multilegViewModel.BidL1String = Format.FormatValueWithDecimals(Math.Abs(totalBidAmount), 2) + " " + bidCurrency
                                    multilegViewModel.AskL1String = Format.FormatValueWithDecimals(Math.Abs(totalAskAmount), 2) + " " + bidCurrency
                                Case Else
                                    multilegViewModel.BidTitleTextString = String.Empty
                                    multilegViewModel.AskTitleTextString = String.Empty
                                    multilegViewModel.BidL1String = mStrings.GetValue("error.invalid.value")
                                    multilegViewModel.AskL1String = mStrings.GetValue("error.invalid.value")
                                    multilegViewModel.BidL2String = String.Empty
                                    multilegViewModel.AskL2String = String.Empty
                            End Select

                            ' For codes 2 to 7 the second line always shows the volatility titles,
                            ' replacing anything a case set there.
                            If LastPriceInTypes > 1 And LastPriceInTypes < 8 Then
                                multilegViewModel.BidL2String = bidVolatilityTitle
                                multilegViewModel.AskL2String = AskVolatilityTitle
                            End If

                            ' Values come from the totals stored just above; the quote passed in
                            ' supplies only the symbol's decimal places.
                            multilegViewModel.GreeksList = CreateGreeksArray(CType(mOptionQuote, COptionQuote))

                        End If


                End Select

                ' Runs for every strategy after pricing, so button enablement follows the new
                ' values.
                formOrderTicketView.BuySellButtonEnabled()


            Catch ex As Exception
                ApplicationModel.AppMsgBox.DebugMsg(ex, New StackFrame(0).GetMethod().Name)
            Finally
                ' Stamped even after a failure, so the throttle always counts from the end of the
                ' last run.
                lastUpdateData = DateTime.Now
            End Try

        End SyncLock

        If updateDataInProgress = True Then
            updateDataInProgress = False
        End If

    End Sub

    ''' <summary>
    ''' Fixed list of the two settlement choices, Cash and Physical, labelled from resources.
    ''' </summary>
    Private Function CreateExpirationTypesArray(ByRef optionQuote As IOptionQuote) As ObservableCollection(Of PTListItem(Of String))
        Dim arrayExpirationTypes As New ObservableCollection(Of PTListItem(Of String))
        arrayExpirationTypes.Add(New PTListItem(Of String)("Cash", mStrings.GetValue("lbl.cash")))
        arrayExpirationTypes.Add(New PTListItem(Of String)("Physical", mStrings.GetValue("lbl.physical")))
        Return arrayExpirationTypes
    End Function

    ''' <summary>
    ''' Wraps a strategy type with its localised label for the strategy dropdown.
    ''' </summary>
    Private Function CreateStrategyItem(strategyType As PTMultiLegStrategyType, resourceString As String) As PTListItem(Of MultiLegStrategy)
        Return New PTListItem(Of MultiLegStrategy)(New MultiLegStrategy(strategyType), mStrings.GetValue(resourceString))
    End Function

    ''' <summary>
    ''' Lists only strategies the user's permissions allow: cash permission adds Spot and option
    ''' permission adds Vanilla. A user with neither gets an empty list.
    ''' </summary>
    Private Function CreateStrategyTypesArray(ByRef optionQuote As IOptionQuote) As ObservableCollection(Of PTListItem(Of MultiLegStrategy))

        Dim arrayStrategyTypes As New ObservableCollection(Of PTListItem(Of MultiLegStrategy))

        If PTUser.currentUser.AllowCashTrading Then
            arrayStrategyTypes.Add(CreateStrategyItem(PTMultiLegStrategyType.Spot, "lbl.spot"))
        End If

        If PTUser.currentUser.AllowOptionTrading Then
            arrayStrategyTypes.Add(CreateStrategyItem(PTMultiLegStrategyType.Vanilla, "label.vanilla.titlecase"))
        End If

        Return arrayStrategyTypes
    End Function

    ''' <summary>
    ''' Reads ALLOW_DELTA_HEDGE_TYPES, default 0 (None). None leaves the list empty. Otherwise None
    ''' comes first, then Spot for SpotOnly or Both and Forward for ForwardOnly or Both. Hedging is
    ''' enabled only when a real choice exists beyond None; for example, SpotOnly gives two entries
    ''' and enables it.
    ''' </summary>
    Private Function CreateDeltaHedgeTypesArray(ByRef optionQuote As IOptionQuote) As ObservableCollection(Of PTListItem(Of PTDeltaHedgeType))
        Dim arrayDeltaHedgeTypes As New ObservableCollection(Of PTListItem(Of PTDeltaHedgeType))
        Dim deltaHedgeTypeSetting As PTDeltaHedgeTypes

        deltaHedgeTypeSetting = CType(formOrderTicketView.GetIntConfigurationValue(AccountNumber, "PRODUCT_SETTINGS", "ALLOW_DELTA_HEDGE_TYPES", 0), PTDeltaHedgeTypes)
        If deltaHedgeTypeSetting <> PTDeltaHedgeTypes.None Then
            arrayDeltaHedgeTypes.Add(New PTListItem(Of PTDeltaHedgeType)(PTDeltaHedgeType.None, mStrings.GetValue("lbl.none")))
            If deltaHedgeTypeSetting = PTDeltaHedgeTypes.SpotOnly OrElse deltaHedgeTypeSetting = PTDeltaHedgeTypes.Both Then
                arrayDeltaHedgeTypes.Add(New PTListItem(Of PTDeltaHedgeType)(PTDeltaHedgeType.Spot, mStrings.GetValue("lbl.spot")))
            End If
            If deltaHedgeTypeSetting = PTDeltaHedgeTypes.ForwardOnly OrElse deltaHedgeTypeSetting = PTDeltaHedgeTypes.Both Then
                arrayDeltaHedgeTypes.Add(New PTListItem(Of PTDeltaHedgeType)(PTDeltaHedgeType.Forward, mStrings.GetValue("lbl.forward")))
            End If
        End If
        multilegViewModel.IsDeltaHedgeEnabled = arrayDeltaHedgeTypes.Count > 1
        Return arrayDeltaHedgeTypes
    End Function

    ''' <summary>
    ''' Codes: 1 is volatility (Vanilla only), 2 is points, and 5 (amount) and 7 (percent) are added
    ''' unless the strategy is an RFS-enabled Vanilla. RFS Vanilla gives [1, 2], non-RFS Vanilla
    ''' gives [1, 2, 5, 7], and Spot gives [2, 5, 7]. Labels carry CCY2, and without a quote the
    ''' list is empty.
    ''' </summary>
    Private Function CreatePriceInTypesArray(ByRef optionQuote As IOptionQuote) As ObservableCollection(Of PTListItem(Of Integer))
        Dim arrayPriceInTypes As New ObservableCollection(Of PTListItem(Of Integer))
        If optionQuote Is Nothing Then
            Return arrayPriceInTypes
        End If

        Dim strPoints As String = mStrings.GetValue("lbl.pips")
        Dim strAmount As String = mStrings.GetValue("lbl.amount.abbr")
        Dim strPercent As String = mStrings.GetValue("lbl.percent.of")
        Dim strVol As String = mStrings.GetValue("lbl.volatility.abbr")
        Dim isVanilla As Boolean = (multilegViewModel.SelectedStrategyType = PTMultiLegStrategyType.Vanilla)

        'Change the labels on dropdown menu to show the counter currency.
        Dim StrPoints2 As String = optionQuote.SymbolObject.CCY2 + " " + strPoints
        Dim StrAmount2 As String = optionQuote.SymbolObject.CCY2 + " " + strAmount
        Dim StrPercent2 As String = strPercent + " " + optionQuote.SymbolObject.CCY2

        If isVanilla Then
            arrayPriceInTypes.Add(New PTListItem(Of Integer)(1, strVol))
        End If
        arrayPriceInTypes.Add(New PTListItem(Of Integer)(2, StrPoints2))
        If (Not isVanilla) OrElse (Not multilegViewModel.IsRFSEnabled) Then
            arrayPriceInTypes.Add(New PTListItem(Of Integer)(5, StrAmount2))
            arrayPriceInTypes.Add(New PTListItem(Of Integer)(7, StrPercent2))
        End If
        Return arrayPriceInTypes
    End Function

    ''' <summary>
    ''' Fixed Long and Short choices that every leg's direction dropdown shares.
    ''' </summary>
    Private Function CreateLongShortTypesArray(ByRef optionQuote As IOptionQuote) As ObservableCollection(Of Models.PTListItem(Of String))
        Dim arrayLongShortTypes As New ObservableCollection(Of PTListItem(Of String))
        arrayLongShortTypes.Add(New PTListItem(Of String)("Long", mStrings.GetValue("lbl.long")))
        arrayLongShortTypes.Add(New PTListItem(Of String)("Short", mStrings.GetValue("lbl.short")))
        Return arrayLongShortTypes
    End Function

    ''' <summary>
    ''' Builds leg view models for the selected strategy. Leg 1 takes its quantity, expiry, strike
    ''' and call/put settings from the tab. Legs 2, 3 and 4, added while NumberOfLegs exceeds 1, 2
    ''' and 3, copy leg 1's expiry and strike settings and then apply per-strategy strikes, quantity
    ''' multiples, sides and inverse flags. Returns Nothing when the strategy list, the selected
    ''' strategy or the quote is missing.
    ''' </summary>
    Private Function CreateLegsArray(ByRef optionQuote As IOptionQuote) As ObservableCollection(Of LegViewModel)

        Dim arrayLeg As New ObservableCollection(Of LegViewModel)
        Dim leg As LegViewModel
        If multilegViewModel.StrategyTypesCollection Is Nothing Then
            Return Nothing
        End If
        If multilegViewModel.SelectedStrategy Is Nothing Then
            Return Nothing
        End If
        If optionQuote Is Nothing Then
            Return Nothing
        End If

        Dim callText As String = mStrings.GetValue("lbl.call")
        Dim putText As String = mStrings.GetValue("lbl.put")
        Dim cutText As String = mStrings.GetValue("lbl.cut.time.nyc")

        Dim strategy As MultiLegStrategy = multilegViewModel.SelectedStrategy
        Dim strategyType As PTMultiLegStrategyType = strategy.StrategyType
        Dim numLegs As Integer = strategy.NumberOfLegs
        leg = New LegViewModel(CDec(0))
        leg.LegNumber = 1
        leg.LegName = "Leg1"
        leg.LongShortTypesCollection = CreateLongShortTypesArray(CType(optionQuote, IOptionQuote))
        leg.IsLongShortControlEnabled = True
        leg.LongShortTypeExtSelectedIndex = 0
        leg.LongShortTypeSelectedIndex = 0
        leg.LotSizesCollection = multilegViewModel.LotSizesCollection
        ' A LotSize of exactly 1 is replaced by the account's configured order size; any other
        ' LotSize is used as the quantity.
        If multilegViewModel.LotSize = 1 Then
            leg.Quantity = CDbl(ProTrader.Main.Main.config.GetAccountInfo(PTUser.currentUser).TradingProperties.orderSize)
        Else
            leg.Quantity = multilegViewModel.LotSize
        End If
        ' The upper bound is 100 times the starting quantity; for example, 1,000,000 allows up to
        ' 100,000,000. The operation-type block below replaces it.
        leg.LotSizeMax = CLng(leg.Quantity * 100)
        leg.LotSizesSelectedIndex = multilegViewModel.LotSizesSelectedIndex
        leg.IsInverseSide = False
        leg.IsLotSizeControlEnabled = multilegViewModel.IsLotSizeControlEnabled
        leg.CostSummaryBaseCurrency = optionQuote.SymbolObject.CCY2
        leg.Curr1 = optionQuote.SymbolObject.CCY1
        leg.Curr2 = optionQuote.SymbolObject.CCY2
        leg.IsExpiriesComboBoxEnabled = multilegViewModel.IsExpiriesComboBoxEnabled
        leg.OptionsExpiriesCollection = multilegViewModel.OptionsExpiriesCollection
        leg.OptionsExpirySelectedIndex = multilegViewModel.OptionsExpirySelectedIndex
        leg.ExpiryText = optionQuote.ExpirationDate.ToString(ProTrader.Main.Main.Strings.GetValue("other.format.option.sheet.date.pattern"))
        leg.OptionsDatePickerVisibility = multilegViewModel.OptionsDatePickerVisibility

        leg.OptionsCutTimesCollection = CreateCutTimesCollection(CType(optionQuote, IOptionQuote))
        leg.CutTime = cutText

        leg.IsOptionsStrikeEnabled = multilegViewModel.IsOptionsStrikeEnabled

        ' Leg 1 is a call only when the tab side is Call and the strategy is not a put strategy.
        ' CallPutIsSelected True marks a put, and UpdateData relies on that for the delta sign.
        If multilegViewModel.PTOptionSide = BridgeTraderOptionType.Call And Not strategy.IsPutStrategy Then
            leg.PTOptionSide = BridgeTraderOptionType.Call
            leg.CallPutString = callText
            leg.CallPutIsSelected = False
        Else
            leg.PTOptionSide = BridgeTraderOptionType.Put
            leg.CallPutString = putText
            leg.CallPutIsSelected = True
        End If
        leg.QtyCurrency = leg.Curr1

        leg.IsCallRadioButtonEnabled = multilegViewModel.IsCallRadioButtonEnabled
        leg.IsPutRadioButtonEnabled = multilegViewModel.IsPutRadioButtonEnabled

        leg.OptionsStrikeDecimalPlaces = ApplicationModel.GetSymbolDecimalPlaces(optionQuote.Symbol)
        leg.OptionsStrikeIncrementBackup = multilegViewModel.OptionsStrikeIncrement
        leg.MinStrike = multilegViewModel.OptionsStrikeMinimum
        leg.MaxStrike = multilegViewModel.OptionsStrikeMaximum
        leg.UseDeltaForStrike = multilegViewModel.UseDeltaForStrike
        leg.OptionStrikeToolTipText = multilegViewModel.OptionStrikeToolTipText

        ' Default target deltas are 0.25 for Straddle and IronButterfly, 0.75 for StraddleTop, and
        ' 0.5 for all others. In strike mode the delta is turned into a strike through
        ' SetStrikeFromDelta; if that throws, the at-the-money strike of the current option range
        ' is used.
        If forceStrikeReset Then
            Select Case strategyType
                Case Models.PTMultiLegStrategyType.Straddle, Models.PTMultiLegStrategyType.IronButterfly
                    leg.OptionsStrike = 0.25D
                    optionQuote.Delta = 0.25
                Case Models.PTMultiLegStrategyType.StraddleTop
                    leg.OptionsStrike = 0.75D
                    optionQuote.Delta = 0.75
                Case Else
                    leg.OptionsStrike = 0.5D
                    optionQuote.Delta = 0.5
            End Select

            If leg.UseDeltaForStrike = False Then
                Try
                    optionQuote.SetStrikeFromDelta(CDbl(leg.OptionsStrike))
                    leg.OptionsStrike = CDec(optionQuote.StrikePrice)

                Catch ex As Exception
                    ApplicationModel.AppMsgBox.LogErrorMsg(New StackFrame(0).GetMethod().Name & "(" & ApplicationModel.SymbolLongName(formOrderTicketView.Product) & "): Could not set strike from delta, falling back to ATM strike", ex)
                    'Use the ATM Strike
                    Dim updatedPrice As ICompanyPrices = Main.ptApplication.GetCurrentPrice(formOrderTicketView.Product)
                    Dim currentOptionQuoteRange As IOptionQuoteRange = PricesDataProvider.CurrentOptionQuoteRange(CType(multilegViewModel.PTOptionSide, fxbOptionType), leg.ExpiryText, updatedPrice)
                    leg.OptionsStrike = CDec(currentOptionQuoteRange(currentOptionQuoteRange.AtTheMoneyIndex).StrikePrice)
                End Try
            End If
        Else
            ' Without a reset, delta mode takes |Delta00| from the quote, so −0.32 becomes 0.32,
            ' and strike mode keeps the tab strike.
            If leg.UseDeltaForStrike Then
                optionQuote.Delta = CDbl(optionQuote.GreekData(GreekValueTypes.Delta00))
                leg.OptionsStrike = CDec(Math.Abs(optionQuote.Delta))
            Else
                leg.OptionsStrike = multilegViewModel.OptionsStrike
            End If
        End If

        ' updated lot sizes for close/unwind
        Select Case formOrderTicketView.OperationType
            ' Close and Unwind: Vanilla sizes leg 1 to the position, and other strategies cap it
            ' at LotSize. New trades allow LotSizeMax × 100000.
            Case PTOrderOperationType.Close, PTOrderOperationType.Unwind
                ' set up lot sizes and max dropdow
                If strategyType = PTMultiLegStrategyType.Vanilla Then
                    leg.Quantity = multilegViewModel.SpotQuantity
                    leg.LotSizeMax = multilegViewModel.LotSizeMax
                Else
                    leg.LotSizeMax = multilegViewModel.LotSize
                End If
            Case Else
                leg.LotSizeMax = (multilegViewModel.LotSizeMax * 100000)
        End Select

        arrayLeg.Add(leg)
        If numLegs > 1 Then
            leg = New LegViewModel(CDec(0))
            leg.LongShortTypesCollection = CreateLongShortTypesArray(CType(optionQuote, IOptionQuote))
            leg.IsLongShortControlEnabled = True
            leg.LongShortTypeExtSelectedIndex = 0
            leg.LongShortTypeSelectedIndex = 0
            leg.LotSizesCollection = multilegViewModel.LotSizesCollection
            leg.OptionsCutTimesCollection = CreateCutTimesCollection(CType(optionQuote, IOptionQuote))
            leg.CutTime = cutText
            leg.LegNumber = 2
            leg.OptionsStrikeIncrementBackup = multilegViewModel.OptionsStrikeIncrement
            leg.OptionsStrikeDecimalPlaces = CType(arrayLeg(0), LegViewModel).OptionsStrikeDecimalPlaces
            leg.OptionsStrikeIncrement = CType(arrayLeg(0), LegViewModel).OptionsStrikeIncrement
            leg.OptionsStrikeMaximum = CType(arrayLeg(0), LegViewModel).OptionsStrikeMaximum
            leg.OptionsStrikeMinimum = CType(arrayLeg(0), LegViewModel).OptionsStrikeMinimum
            leg.UseDeltaForStrike = multilegViewModel.UseDeltaForStrike

            leg.LotSizesSelectedIndex = multilegViewModel.LotSizesSelectedIndex
            leg.LegName = "Leg2"
            leg.IsLotSizeControlEnabled = multilegViewModel.IsLotSizeControlEnabled
            leg.LotSizeMax = (multilegViewModel.LotSizeMax * 100000)
            leg.IsExpiriesComboBoxEnabled = CType(arrayLeg(0), LegViewModel).IsExpiriesComboBoxEnabled
            leg.OptionsExpiriesCollection = CType(arrayLeg(0), LegViewModel).OptionsExpiriesCollection
            leg.OptionsExpirySelectedIndex = CType(arrayLeg(0), LegViewModel).OptionsExpirySelectedIndex
            leg.ExpiryText = CType(arrayLeg(0), LegViewModel).ExpiryText
            leg.OptionsDatePickerVisibility = CType(arrayLeg(0), LegViewModel).OptionsDatePickerVisibility
            leg.IsOptionsStrikeEnabled = multilegViewModel.IsOptionsStrikeEnabled
            leg.IsCallRadioButtonEnabled = multilegViewModel.IsCallRadioButtonEnabled
            leg.IsPutRadioButtonEnabled = multilegViewModel.IsPutRadioButtonEnabled

            ' A butterfly's second leg doubles leg 1's quantity, for example 1,000,000 to
            ' 2,000,000.
            If strategy.IsButterflyStrategy Then
                leg.Quantity = CType(arrayLeg(0), LegViewModel).Quantity * 2
            Else
                leg.Quantity = CType(arrayLeg(0), LegViewModel).Quantity
            End If

            ' set leg 2's strike to the leg 1 strike for backwards compat with combo vanilla strategies (e.g. butterfly.) 
            Select Case strategyType
                Case Models.PTMultiLegStrategyType.SpreadCall, Models.PTMultiLegStrategyType.Butterfly, Models.PTMultiLegStrategyType.CallCondor
                    ' strikes for both these legs will track each other
                    leg.OptionsStrike = CType(arrayLeg(0), LegViewModel).OptionsStrike
                Case Models.PTMultiLegStrategyType.StraddleTop
                    leg.OptionsStrike = 0.5D
                Case Else
                    ' straddle/spread put
                    leg.OptionsStrike = 0.25D
            End Select

            ' Leg 2 is the inverse leg except in IronButterfly and Condor.
            Select Case strategyType
                Case Models.PTMultiLegStrategyType.IronButterfly, Models.PTMultiLegStrategyType.Condor
                    ' For ironfly and condor, leg 2 is LS
                    leg.IsInverseSide = False
                Case Else
                    leg.IsInverseSide = True
            End Select

            ' set leg 2's Call or Put option to the opposite of leg 1 for straddles, otherwise the same as leg 1
            Select Case strategyType
                Case Models.PTMultiLegStrategyType.Straddle, Models.PTMultiLegStrategyType.StraddleTop
                    leg.PTOptionSide = If((CType(arrayLeg(0), LegViewModel).PTOptionSide = BridgeTraderOptionType.Call), BridgeTraderOptionType.Put, BridgeTraderOptionType.Call)
                    leg.CallPutString = If(leg.PTOptionSide = BridgeTraderOptionType.Put, putText, callText)
                    leg.CallPutIsSelected = (leg.PTOptionSide = BridgeTraderOptionType.Put)
                Case Else
                    leg.PTOptionSide = CType(arrayLeg(0), LegViewModel).PTOptionSide
                    leg.CallPutString = CType(arrayLeg(0), LegViewModel).CallPutString
                    If leg.PTOptionSide = BridgeTraderOptionType.Put Then
                        leg.CallPutIsSelected = True
                    End If
            End Select

            leg.OptionStrikeToolTipText = multilegViewModel.OptionStrikeToolTipText
            leg.CostSummaryBaseCurrency = optionQuote.SymbolObject.CCY2
            leg.Curr1 = optionQuote.SymbolObject.CCY1
            leg.Curr2 = optionQuote.SymbolObject.CCY2
            leg.QtyCurrency = leg.Curr1
            ' This later assignment is the bound leg 2 keeps: 100 times leg 1's quantity. Legs 3
            ' and 4 end the same way.
            leg.LotSizeMax = CLng(CType(arrayLeg(0), LegViewModel).Quantity * 100)

            arrayLeg.Add(leg)
        End If
        If numLegs > 2 Then
            leg = New LegViewModel(CDec(0))
            leg.LongShortTypesCollection = CreateLongShortTypesArray(CType(optionQuote, IOptionQuote))
            leg.IsLongShortControlEnabled = True
            leg.LongShortTypeExtSelectedIndex = 0
            leg.OptionsCutTimesCollection = CreateCutTimesCollection(CType(optionQuote, IOptionQuote))
            leg.CutTime = cutText
            leg.OptionsStrikeIncrementBackup = multilegViewModel.OptionsStrikeIncrement
            leg.OptionsStrikeDecimalPlaces = CType(arrayLeg(0), LegViewModel).OptionsStrikeDecimalPlaces
            leg.OptionsStrikeIncrement = CType(arrayLeg(0), LegViewModel).OptionsStrikeIncrement
            leg.OptionsStrikeMaximum = CType(arrayLeg(0), LegViewModel).OptionsStrikeMaximum
            leg.OptionsStrikeMinimum = CType(arrayLeg(0), LegViewModel).OptionsStrikeMinimum
            leg.LongShortTypeSelectedIndex = 0
            leg.LotSizesCollection = multilegViewModel.LotSizesCollection
            leg.Quantity = CType(arrayLeg(0), LegViewModel).Quantity
            leg.LotSizesSelectedIndex = multilegViewModel.LotSizesSelectedIndex
            leg.LegName = "leg3"
            leg.LegNumber = 3
            leg.UseDeltaForStrike = multilegViewModel.UseDeltaForStrike
            leg.IsLotSizeControlEnabled = multilegViewModel.IsLotSizeControlEnabled
            leg.LotSizeMax = (multilegViewModel.LotSizeMax * 100000)
            leg.IsExpiriesComboBoxEnabled = CType(arrayLeg(0), LegViewModel).IsExpiriesComboBoxEnabled
            leg.OptionsExpiriesCollection = CType(arrayLeg(0), LegViewModel).OptionsExpiriesCollection
            leg.OptionsExpirySelectedIndex = CType(arrayLeg(0), LegViewModel).OptionsExpirySelectedIndex
            leg.ExpiryText = CType(arrayLeg(0), LegViewModel).ExpiryText
            leg.OptionsDatePickerVisibility = CType(arrayLeg(0), LegViewModel).OptionsDatePickerVisibility
            leg.IsOptionsStrikeEnabled = multilegViewModel.IsOptionsStrikeEnabled
            leg.IsCallRadioButtonEnabled = multilegViewModel.IsCallRadioButtonEnabled
            leg.IsPutRadioButtonEnabled = multilegViewModel.IsPutRadioButtonEnabled
            leg.OptionsStrike = 0.15D

            ' set leg 3's strike (MIDDLE strike up for Condor and Iron Condor, LOW for all others.)
            If strategy.IsCondorStrategy Then
                leg.OptionsStrike = 0.25D
            Else
                leg.OptionsStrike = 0.05D
            End If

            ' set three's Call or Put option to both PUT for IronCondor AND strangle, both call for condor
            ' but it must be the OPPOSITE sides from leg 2

            leg.IsInverseSide = False

            ' Iron strategies put legs 3 and 4 on puts and all others on calls. Neither leg is
            ' inverse.
            If strategy.IsIronStrategy Then
                leg.PTOptionSide = BridgeTraderOptionType.Put
                leg.CallPutString = putText
                leg.CallPutIsSelected = True
            Else
                leg.PTOptionSide = BridgeTraderOptionType.Call
                leg.CallPutString = callText
                leg.CallPutIsSelected = False
            End If

            leg.OptionStrikeToolTipText = multilegViewModel.OptionStrikeToolTipText
            leg.CostSummaryBaseCurrency = optionQuote.SymbolObject.CCY2
            leg.Curr1 = optionQuote.SymbolObject.CCY1
            leg.Curr2 = optionQuote.SymbolObject.CCY2
            leg.QtyCurrency = leg.Curr1
            leg.LotSizeMax = CLng(CType(arrayLeg(0), LegViewModel).Quantity * 100)

            arrayLeg.Add(leg)
        End If

        If numLegs > 3 Then
            leg = New LegViewModel(CDec(0))
            leg.LongShortTypesCollection = CreateLongShortTypesArray(CType(optionQuote, IOptionQuote))
            leg.IsLongShortControlEnabled = True
            leg.OptionsCutTimesCollection = CreateCutTimesCollection(CType(optionQuote, IOptionQuote))
            leg.CutTime = cutText
            leg.LongShortTypeExtSelectedIndex = 0
            leg.LongShortTypeSelectedIndex = 0
            leg.LotSizesCollection = multilegViewModel.LotSizesCollection
            leg.Quantity = CType(arrayLeg(0), LegViewModel).Quantity
            leg.LotSizesSelectedIndex = multilegViewModel.LotSizesSelectedIndex
            leg.LegName = "leg4"
            leg.LegNumber = 4
            leg.UseDeltaForStrike = multilegViewModel.UseDeltaForStrike
            leg.IsLotSizeControlEnabled = multilegViewModel.IsLotSizeControlEnabled
            leg.LotSizeMax = (multilegViewModel.LotSizeMax * 100000)
            leg.IsExpiriesComboBoxEnabled = CType(arrayLeg(0), LegViewModel).IsExpiriesComboBoxEnabled
            leg.OptionsExpiriesCollection = CType(arrayLeg(0), LegViewModel).OptionsExpiriesCollection
            leg.OptionsExpirySelectedIndex = CType(arrayLeg(0), LegViewModel).OptionsExpirySelectedIndex
            leg.ExpiryText = CType(arrayLeg(0), LegViewModel).ExpiryText
            leg.OptionsDatePickerVisibility = CType(arrayLeg(0), LegViewModel).OptionsDatePickerVisibility
            leg.IsOptionsStrikeEnabled = multilegViewModel.IsOptionsStrikeEnabled
            leg.OptionsStrikeIncrementBackup = multilegViewModel.OptionsStrikeIncrement
            leg.IsCallRadioButtonEnabled = multilegViewModel.IsCallRadioButtonEnabled
            leg.IsPutRadioButtonEnabled = multilegViewModel.IsPutRadioButtonEnabled
            leg.OptionsStrike = 0.05D

            leg.IsInverseSide = False

            If strategy.IsIronStrategy Then
                leg.PTOptionSide = BridgeTraderOptionType.Put
                leg.CallPutString = putText
                leg.CallPutIsSelected = True
            Else
                leg.PTOptionSide = BridgeTraderOptionType.Call
                leg.CallPutString = callText
                leg.CallPutIsSelected = False
            End If

            leg.OptionsStrikeDecimalPlaces = CType(arrayLeg(0), LegViewModel).OptionsStrikeDecimalPlaces
            leg.OptionsStrikeIncrement = CType(arrayLeg(0), LegViewModel).OptionsStrikeIncrement
            leg.OptionsStrikeMaximum = CType(arrayLeg(0), LegViewModel).OptionsStrikeMaximum
            leg.OptionsStrikeMinimum = CType(arrayLeg(0), LegViewModel).OptionsStrikeMinimum
            leg.OptionStrikeToolTipText = multilegViewModel.OptionStrikeToolTipText
            leg.CostSummaryBaseCurrency = optionQuote.SymbolObject.CCY2
            leg.Curr1 = optionQuote.SymbolObject.CCY1
            leg.Curr2 = optionQuote.SymbolObject.CCY2
            leg.QtyCurrency = leg.Curr1
            leg.LotSizeMax = CLng(CType(arrayLeg(0), LegViewModel).Quantity * 100)

            arrayLeg.Add(leg)
        End If
        CreateLegsArray = arrayLeg
    End Function

    ''' <summary>
    ''' Six rows: delta as a percentage, and gamma, psi, rho, theta and vega with the quote symbol's
    ''' decimal places. All values are the bid totals UpdateData stored, and the quote is read only
    ''' for its symbol.
    ''' </summary>
    Public Function CreateGreeksArray(ByRef optionQuote As IOptionQuote) As ObservableCollection(Of OrderTicketMultilegOptionsTabViewModel.greekData)
        Dim arrayGreeksData As New ObservableCollection(Of OrderTicketMultilegOptionsTabViewModel.greekData)
        Dim greek As OrderTicketMultilegOptionsTabViewModel.greekData
        Dim decimalPlaces As Integer = ApplicationModel.GetSymbolDecimalPlaces(optionQuote.Symbol)

        greek.Label = mStrings.GetValue("lbl.greek.delta") 'Delta
        greek.Value = Format.FormatPercentage(multilegViewModel.TotalBidDelta)
        arrayGreeksData.Add(greek)

        greek.Label = mStrings.GetValue("lbl.greek.gamma") 'Gamma
        greek.Value = Format.FormatValueWithDecimals(multilegViewModel.TotalBidGamma, decimalPlaces)
        arrayGreeksData.Add(greek)

        greek.Label = mStrings.GetValue("lbl.greek.psi") 'Psi
        greek.Value = Format.FormatValueWithDecimals(multilegViewModel.TotalBidPsi, decimalPlaces)
        arrayGreeksData.Add(greek)

        greek.Label = mStrings.GetValue("lbl.greek.rho") 'Rho
        greek.Value = Format.FormatValueWithDecimals(multilegViewModel.TotalBidRho, decimalPlaces)
        arrayGreeksData.Add(greek)

        greek.Label = mStrings.GetValue("lbl.greek.theta") 'Theta
        greek.Value = Format.FormatValueWithDecimals(multilegViewModel.TotalBidTheta, decimalPlaces)
        arrayGreeksData.Add(greek)

        greek.Label = mStrings.GetValue("lbl.greek.vega") 'Vega
        greek.Value = Format.FormatValueWithDecimals(multilegViewModel.TotalBidVega, decimalPlaces)
        arrayGreeksData.Add(greek)

        CreateGreeksArray = arrayGreeksData
    End Function

    ''' <summary>
    ''' Single fixed cut-time entry, shared by every leg built in CreateLegsArray.
    ''' </summary>
    Private Function CreateCutTimesCollection(ByRef optionQuote As IOptionQuote) As ObservableCollection(Of Models.PTListItem(Of String))
        Dim arrayCutTimes As New ObservableCollection(Of Models.PTListItem(Of String))

        arrayCutTimes.Add(New PTListItem(Of String)("10:00", mStrings.GetValue("lbl.cut.time.nyc")))

        Return arrayCutTimes
    End Function

    ''' <summary>
    ''' Turns an option depth cache into display rows for one side. The first non-Nothing level is
    ''' always shown, and later levels are filtered by SHOW_DEPTH_STATUS; under TradeableOnly, for
    ''' example, an Indicative second level is dropped. Rows are non-dealable and carry status
    ''' flags. They keep sizes from the current rows at the same index, show volatility or raw value
    ''' by price-in type, and get consecutive sort keys. A Nothing cache gives an empty collection,
    ''' and an exception returns the rows built so far.
    ''' </summary>
    Private Function CreateDepthArray(ByRef depthArray As COptionQuote.accountOptionDataCacheList, ByVal PriceType As PriceValueTypes) As MTObservableCollection(Of DepthLevelViewModel)
        Dim lstBid As New MTObservableCollection(Of DepthLevelViewModel)
        Dim bc As Integer = -1
        Dim ac As Integer = -1
        Dim bidSortKey As Integer = 0
        Dim askSortKey As Integer = 0

        If depthArray IsNot Nothing Then
            'Setup Row Objects
            Dim oDC As COptionQuote.accountOptionDataCache = Nothing
            Dim oVM As DepthLevelViewModel = Nothing
            Dim foundActive As Boolean = False

            Try
                Dim depthStatus As PTDepthStatus = CType(formOrderTicketView.GetIntConfigurationValue(AccountNumber, "PRODUCT_SETTINGS", "SHOW_DEPTH_STATUS", 0), PTDepthStatus)

                For ctr1 As Integer = 0 To depthArray.Count - 1
                    oDC = depthArray(ctr1)
                    If oDC IsNot Nothing Then
                        Dim showDepth As Boolean = False
                        If Not foundActive Then
                            showDepth = True
                            foundActive = True
                        Else
                            Dim newStatus As PriceDataStatus = oDC.status
                            Select Case depthStatus
                                Case PTDepthStatus.TradeableOnly
                                    showDepth = (newStatus = PriceDataStatus.Tradeable)
                                Case PTDepthStatus.TradeableAndIndicative
                                    showDepth = (newStatus = PriceDataStatus.Tradeable) Or (newStatus = PriceDataStatus.Indicative)
                                Case Else
                                    showDepth = True
                            End Select
                        End If
                        If showDepth Then
                            oVM = New DepthLevelViewModel
                            ' Flags in priority order: an invalid leg 1 leaves it blank, then
                            ' stale settings give "S", an unsuccessful volatility gives "I", and a
                            ' filtered level gives "F".
                            If Not multilegViewModel.Legs(0).IsValid Then
                                oVM.QuoteStatus = String.Empty
                            ElseIf oDC.settingsDateStale Then
                                oVM.QuoteStatus = "S"
                            ElseIf oDC.volatility.Status <> COptionQuote.genericStatus.Success Then
                                oVM.QuoteStatus = "I"
                            ElseIf oDC.FilteredOut Then
                                oVM.QuoteStatus = "F"
                            Else
                                oVM.QuoteStatus = String.Empty
                            End If
                            If multilegViewModel.Legs(0).IsValid Then
                                oVM.BankName = oDC.feedInfoUsed.ShortName
                            Else
                                oVM.BankName = String.Empty
                            End If

                            Try
                                ' Counts of the rows being replaced, read for each level. They
                                ' stay -1 when no list exists, so sizes fall back to "0".
                                If PriceType = PriceValueTypes.Bid And Not multilegViewModel.BidDepth Is Nothing Then
                                    bc = multilegViewModel.BidDepth.Count
                                End If
                                If PriceType = PriceValueTypes.Offer And Not multilegViewModel.AskDepth Is Nothing Then
                                    ac = multilegViewModel.AskDepth.Count
                                End If
                            Catch ex As Exception
                                ApplicationModel.AppMsgBox.DebugMsg(ex, New StackFrame(0).GetMethod().Name)
                                bc = -1
                                ac = -1
                            End Try

                            If (PriceType = PriceValueTypes.Bid) Then
                                oVM.IsBidDepth = True
                            ElseIf (PriceType = PriceValueTypes.Offer) Then
                                oVM.IsAskDepth = True
                            End If


                            Try
                                ' Sizes carry over by index: if the current bid row at index 2 has
                                ' size 5, the new row at index 2 keeps 5. A missing or zero size
                                ' shows "0".
                                If (PriceType = PriceValueTypes.Bid AndAlso bc > ctr1 AndAlso multilegViewModel.BidDepth(ctr1).QuoteSizeDouble > 0) Then
                                    oVM.QuoteSizeDouble = multilegViewModel.BidDepth(ctr1).QuoteSizeDouble
                                    oVM.QuoteSize = multilegViewModel.BidDepth(ctr1).QuoteSize

                                ElseIf (PriceType = PriceValueTypes.Offer AndAlso ac > ctr1 AndAlso multilegViewModel.AskDepth(ctr1).QuoteSizeDouble > 0) Then
                                    oVM.QuoteSizeDouble = multilegViewModel.AskDepth(ctr1).QuoteSizeDouble
                                    oVM.QuoteSize = multilegViewModel.AskDepth(ctr1).QuoteSize
                                Else
                                    oVM.QuoteSizeDouble = 0
                                    oVM.QuoteSize = "0"
                                End If
                            Catch ex As Exception
                                ApplicationModel.AppMsgBox.DebugMsg(ex, New StackFrame(0).GetMethod().Name)
                            End Try

                            oVM.IsDealable = False

                            'Set the price based on the selected type.
                            If multilegViewModel.PriceInTypeSelectedIndex = -1 OrElse CInt(multilegViewModel.PriceInTypesCollection(multilegViewModel.PriceInTypeSelectedIndex).value) = 1 Then
                                If multilegViewModel.Legs(0).IsValid Then
                                    oVM.QuotePriceDouble = oDC.volatility.Trader
                                Else
                                    oVM.QuotePriceDouble = 0
                                End If
                                oVM.QuotePrice = Format.FormatPercentage(oVM.QuotePriceDouble)
                            Else
                                If (multilegViewModel.Legs(0).IsValid) Then
                                    oVM.QuotePriceDouble = oDC.value.Raw
                                Else
                                    oVM.QuotePriceDouble = 0
                                End If
                                oVM.QuotePrice = Format.FormatValueWithDecimals(oVM.QuotePriceDouble, 5)
                            End If
                            oVM.IsBankShown = Main.ptApplication.ShowBankNames
                            ' Keys count only the rows shown, so after filtering they stay
                            ' consecutive from 0 on each side.
                            If PriceType = PriceValueTypes.Offer Then
                                oVM.SortOrderKey = askSortKey
                                askSortKey += 1
                            ElseIf PriceType = PriceValueTypes.Bid Then
                                oVM.SortOrderKey = bidSortKey
                                bidSortKey += 1
                            End If
                            lstBid.Add(oVM)
                        End If
                    End If
                Next
            Catch ex As Exception
                ApplicationModel.AppMsgBox.DebugMsg(ex, New StackFrame(0).GetMethod().Name)
            End Try
        End If
        Return lstBid
    End Function

End Class

End Namespace
