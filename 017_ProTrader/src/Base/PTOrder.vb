' Builds broker order batches for opening, closing and cancelling positions, sends them through
' the application's bridgeTrader, and reports the outcome in two stages. A public method first
' picks the operation type and builds an IOrders collection through the shared
' Get*ForMarginCalculations helpers. BTLPlaceOrder then stamps the extra data, records the batch's
' ClientOrdersID and runs the batch synchronously or asynchronously. Results come back either
' directly or through the ExecutionStatus handler, and both routes pass through
' OnBTLPlaceOrderStatus. That method drops batches whose ID is not the one being processed, raises
' BTLPlaceOrderStatus, and passes successful results to the shared OnOrderExecuted event.
' StartOrderCollection and EndOrderCollection can bracket several batches so that they are
' reported together.
Imports System.ComponentModel

Imports FxBPricesInterfaces

Namespace Base
''' <summary>
''' Each instance subscribes to the application's ExecutionStatus event when it is built and
''' unsubscribes in Dispose, so an undisposed instance keeps receiving status for every batch the
''' bridge reports.
''' </summary>
Public Class PTOrder
    Implements IDisposable
#Region "Constants"
    Private Const mTIMEOUT_IN_SEC As Integer = 30
#End Region

#Region "Members"
    ''' <summary>
    ''' Required for placing orders, because BTLPlaceOrder dereferences mApp.bridgeTrader without a
    ''' null check.
    ''' </summary>
    Dim mApp As PTApplication
    ''' <summary>
    ''' While True, RaiseOrderComplete keeps adding to mResults instead of resetting it, and it
    ''' leaves reporting to an explicit EndOrderCollection call.
    ''' </summary>
    Private mOrderCollectionStarted As Boolean = False
    ''' <summary>
    ''' Holds only the successful results that are waiting for EndOrderCollection. It is cleared
    ''' right after OnOrderExecuted is raised with it.
    ''' </summary>
    Dim mResults As New ArrayList
    ''' <summary>
    ''' Rebuilt on each processed batch with every execution result followed by every unknown
    ''' result, whether it succeeded or not.
    ''' </summary>
    Public mOrderResults As New ArrayList
    ''' <summary>
    ''' Set by OpenOrder, CloseOrder or CancelOrder and reported with OnOrderExecuted. A direct
    ''' BTLPlaceOrder call leaves the previous value in place, which is open (0) on a new instance.
    ''' </summary>
    Private mOperationType As PTOperation

    ''' <summary>
    ''' List of event handlers
    ''' </summary>
    Private mEventHandlers As New EventHandlerList

    ''' <summary>
    ''' The ClientOrdersID of the batch most recently passed to BTLPlaceOrder. Status for any other
    ''' batch is ignored, so only the latest batch per instance is tracked.
    ''' </summary>
    Private mProcessingOrdersID As Guid
#End Region

#Region "Events"
    ''' <summary>
    ''' Handlers are stored in mEventHandlers under a string key. Raising the event hands the stored
    ''' delegate, the sender and the arguments to modBridgeTraderHelper.ProcessDelegate rather than
    ''' invoking the delegate here.
    ''' </summary>
    Public Custom Event BTLPlaceOrderStatus As EventHandler(Of BTLPlaceOrderStatusEventArgs)
        AddHandler(ByVal value As EventHandler(Of BTLPlaceOrderStatusEventArgs))
            mEventHandlers.AddHandler("BTLPlaceOrderStatus", value)
        End AddHandler

        RemoveHandler(ByVal value As EventHandler(Of BTLPlaceOrderStatusEventArgs))
            mEventHandlers.RemoveHandler("BTLPlaceOrderStatus", value)
        End RemoveHandler

        RaiseEvent(ByVal sender As Object, ByVal e As BTLPlaceOrderStatusEventArgs)
            modBridgeTraderHelper.ProcessDelegate(mEventHandlers("BTLPlaceOrderStatus"), New Object() {sender, e})
        End RaiseEvent
    End Event

    ''' <summary>
    ''' Shared across all instances, so a subscriber hears completions from every PTOrder, not from
    ''' one ticket only.
    ''' </summary>
    Public Shared Event OnOrderExecuted(ByVal orderResult As ArrayList, ByVal openClose As PTOperation)
#End Region

#Region "Structures & Enums"

    ''' <summary>
    ''' Values count up from unspecified = 0, so winform_ticket is 1 and pricing_model is 14.
    ''' extraDataParams stores the member name, not the number.
    ''' </summary>
    Public Enum orderMethods
        unspecified = 0
        winform_ticket
        spot_ticket
        option_ticket
        group_ticket
        openpos_grid
        single_click
        double_click
        optionquantfx
        unspecified_tool
        margin_calculator
        risk_manager
        strategy_optimizer
        option_calculator
        pricing_model
    End Enum
    Public Enum PTOpenIndEnum
        orderOpen = 1
        orderClose = 2
    End Enum

    Public Enum PTValidStrikeEnum
        strikeInvalidTooLow = -1
        strikeValid = 0
        strikeInvalidTooHigh = 1
        strikeInvalidIncrement = 2
    End Enum

    ''' <summary>
    ''' The numbers are fixed explicitly from procLimit = 0 to procUnmatchedTrade = 7.
    ''' </summary>
    Public Enum PTProcessedIndEnum
        procLimit = 0
        procWaiting = 1
        procProcessed = 2
        procCancelled = 3
        procInsufficient = 4
        procNoPrice = 5
        procCancelledDueToMargin = 6
        procUnmatchedTrade = 7
    End Enum

    ''' <summary>
    ''' The numbers are explicit and have gaps, for example nothing between 17 and 24. The last few
    ''' members are aliases that share a value with an earlier member, so ResultToString handles
    ''' them through the same Case; for example, LimitInvalidBothBuyAndSell equals asInvalidPrice
    ''' (2).
    ''' </summary>
    Public Enum PTActivitySuccessEnum
        asFailure = 0
        asSuccess = 1
        asInvalidPrice = 2
        asInvalidStrike = 3
        asInvalidQty = 4
        asInvalidPositionType = 5
        asInvalidCurrency = 6
        asInvalidBPIndicator = 7
        asInvalidCommission = 8
        asInvalidFee = 9
        asInvalidTraderType = 10
        asPricesFailed = 11
        asInvalidDate = 12
        asInvalidDecimals = 13
        asProcessRunning = 14
        asInsufficientFunds = 15
        asMarginDeficitError = 16
        asInvalidUnitTrade = 17
        asNoLPConfigured = 24
        asTxnTimeout = 25
        asTxnRejectedByLP = 26
        asProviderNotConnected = 27
        asProviderUnavailable = 28
        asCannotPlaceTradesOnMultisiteAccount = 30
        asSettingsUpdated = 58
        asPriceNotAvailable_Code_53 = 53
        asPriceNotAvailable_Code_54 = 54
        asPriceNotAvailable_Code_63 = 63
        asPriceNotAvailable_Code_64 = 64
        asPriceNotAvailable_Code_65 = 65
        asPriceNotAvailable_Code_66 = 66
        asContractMismatch = 69
        asUnknownResult = 77
        asTradingDisabled = 85
        asInvalidProductRoute = 95
        SUCCESS = asSuccess
        ErrorTradingIsDisabled = asTradingDisabled : STS_CURRENT_FUNCTIONALITY_DISABLED = asTradingDisabled
        failed_price_change_alert = asInvalidPrice : LimitInvalidBothBuyAndSell = asInvalidPrice
        ''' <summary>
        ''' 96 has no Case in ResultToString, so it is reported through Case Else as "Code: "
        ''' followed by the member name.
        ''' </summary>
        MaxAccountsForAccountGroupHit = 96


    End Enum

    'p* : price [ask | bid] 
    Public Enum PTBidAskEnum
        priceAsk = 1
        priceBid = 2
    End Enum

    Public Enum PTOperation
        open
        close
        cancel
    End Enum

#End Region
    ''' <summary>
    ''' Carries the batch, any results that could not be matched to an order, and an error text. A
    ''' non-empty ExceptionMessage means the batch's results were not processed.
    ''' </summary>
    Public Class BTLPlaceOrderStatusEventArgs : Inherits EventArgs
        Public ReadOnly Orders As BridgeTraderInterfaces.IOrders
        Public ReadOnly UnknownResults As List(Of BridgeTraderInterfaces.IOrderResult)
        Public ReadOnly ExceptionMessage As String
        Public Sub New(orders As BridgeTraderInterfaces.IOrders, unknownResults As List(Of BridgeTraderInterfaces.IOrderResult), exCaughtMessage As String)
            Me.Orders = orders
            Me.UnknownResults = unknownResults
            Me.ExceptionMessage = exCaughtMessage
        End Sub
    End Class

    ''' <summary>
    ''' A plain field bag with no behaviour of its own. Nothing in this class reads it.
    ''' </summary>
    Public Class OrderInputData
        Public BuyOrSell As BridgeTraderInterfaces.BridgeTraderBuyIndicator
        Public PersonNumber As Long
        Public GroupNumber As Integer
        Public Quantity As Long
        Public OptionType As BridgeTraderInterfaces.BridgeTraderOptionType
        Public Strike As Double
        Public ExpirationDate As Date
        Public RequestedPrice As Double
        Public OrderInputs As List(Of orderInputs)
        Public ContingentStopTimeInForce As BridgeTraderInterfaces.BridgeTraderTimeInForce
        Public ContingentStopRequestedPrice As Double
        Public ContingentLimitTimeInForce As BridgeTraderInterfaces.BridgeTraderTimeInForce
        Public ContingentLimitRequestedPrice As Double
        Public ChangePendingOrderInputs As List(Of orderInputs)
        Public Success As Boolean

        Public Sub New()
        End Sub
    End Class

    ''' <summary>
    ''' Key/value pairs that BTLPlaceOrder copies onto every order in a batch.
    ''' </summary>
    Public Class extraDataParams
        Public ReadOnly Data As New Dictionary(Of String, String)

        Public Sub New(OrderMethod As orderMethods)
            ' Seeds the "method" key with the enum member name; for example,
            ' orderMethods.spot_ticket gives Data("method") = "spot_ticket".
            Data("method") = OrderMethod.ToString()
        End Sub
    End Class

    ''' <summary>
    ''' One row of a group or multi-order request. qty &lt;= 0 rows are skipped by both the open and
    ''' close builders, and cancel_order = 1 turns a close row into a cancel.
    ''' </summary>
    Public Class orderInputs
        Public person_number As Long
        Public order_number As Long
        Public qty As Long
        Public requested_price As Double
        Public symbol As String
        Public cancel_order As Integer
        Public validate_spread As Double

        Public Sub New()
        End Sub
    End Class

    ''' <summary>
    ''' A Nothing application leaves the instance unsubscribed. Results then arrive only through the
    ''' synchronous path, and placing orders fails on mApp.
    ''' </summary>
    Public Sub New(application As PTApplication)
        Me.mApp = application
        If Me.mApp IsNot Nothing Then
            AddHandler Me.mApp.bridgeTrader.ExecutionStatus, AddressOf BridgeTrader_ExecutionStatus
        End If
    End Sub

    ''' <summary>
    ''' Keeps only non-null results whose SuccessCode is asSuccess. For example, three results with
    ''' one success and one Nothing add a single entry.
    ''' </summary>
    Public Sub RaiseOrderComplete(result As ArrayList)

        ' Outside a collection, each call starts from an empty list. Inside one, earlier batches'
        ' successes are kept until EndOrderCollection.
        If Me.mOrderCollectionStarted = False Then 'make sure we start monitoring trades before we tell client that we executed successfully
            Me.mResults = New ArrayList
        End If
        For Each orderResult As BridgeTraderInterfaces.IOrderResult In result
            If orderResult IsNot Nothing AndAlso orderResult.SuccessCode = BridgeTraderInterfaces.BridgeTraderActivitySuccess.asSuccess Then
                Me.mResults.Add(orderResult)
            End If
        Next

        ' Reports immediately only when no collection is open. Otherwise the caller must call
        ' EndOrderCollection later or the results are never raised.
        If Me.mOrderCollectionStarted = False Then
            EndOrderCollection()
        End If
    End Sub

#Region "Order(s) Wrapper Functions to BridgeTrader"

    ''' <summary>
    ''' The full open entry point. Every order built here goes through BTLPlaceOrder, so the status
    ''' and completion events follow the same path as close and cancel.
    ''' </summary>
    Public Sub OpenOrder(buyIndicator As BridgeTraderInterfaces.BridgeTraderBuyIndicator, orderType As BridgeTraderInterfaces.BridgeTraderOrderType,
                         timeInForce As BridgeTraderInterfaces.BridgeTraderTimeInForce, strSymbol As String, dblRequestPrice As Double,
                         lngQty As Long, lngPersonNumber As Long, dblStrike As Double, putInd As BridgeTraderInterfaces.BridgeTraderOptionType _
                         , expiryDate As Date, commission As Double, intGroupNumber As Long, orderInputs As List(Of orderInputs), _
                         contingentStopTimeInForce As BridgeTraderInterfaces.BridgeTraderTimeInForce, dContStpReqPrice As Double, contingentLimitTimeInForce As BridgeTraderInterfaces.BridgeTraderTimeInForce, dContLimReqPrice As Double, extraData As extraDataParams, hedgeType As HedgeType, Optional ByVal async As Boolean = False)
        'STP-2769. For the dates which are before date is 1990. This date is given by OLE.
        'So if we create the date object using the concreate values this is a valid date and can be converted back to OLE date.
        If expiryDate < DateSerial(1990, 1, 1) Then
            ' The replacement happens before the spot/option choice, so the option builder never
            ' receives the earlier expiry.
            expiryDate = DateSerial(2000, 1, 1)
        End If
        mOperationType = PTOperation.open
        Dim orders As BridgeTraderInterfaces.IOrders = Nothing
        ' A strike of exactly 0 is what marks a spot order. For example, strike 1.25 takes the
        ' option path with putInd and expiryDate, while 0 ignores both.
        If dblStrike = 0 Then 'spot order
            orders = GetOpenSpotOrderForMarginCalculations(buyIndicator, orderType, timeInForce, strSymbol, dblRequestPrice, lngQty, lngPersonNumber, commission, intGroupNumber, orderInputs, contingentStopTimeInForce, dContStpReqPrice, contingentLimitTimeInForce, dContLimReqPrice)
        Else
            orders = GetOpenOptionOrderForMarginCalculations(buyIndicator, orderType, timeInForce, strSymbol, dblRequestPrice, lngQty, lngPersonNumber, dblStrike, putInd, expiryDate, commission, intGroupNumber, orderInputs, contingentStopTimeInForce, dContStpReqPrice, contingentLimitTimeInForce, dContLimReqPrice, hedgeType)
        End If

        BTLPlaceOrder(orders, extraData:=extraData, async:=async)
    End Sub

    Public Sub OpenOrder(buyIndicator As BridgeTraderInterfaces.BridgeTraderBuyIndicator, orderType As BridgeTraderInterfaces.BridgeTraderOrderType,
                         timeInForce As BridgeTraderInterfaces.BridgeTraderTimeInForce, strSymbol As String, dblRequestPrice As Double,
                         lngQty As Long, lngPersonNumber As Long, dblStrike As Double, putInd As BridgeTraderInterfaces.BridgeTraderOptionType _
                         , expiryDate As Date, commission As Double, extraData As extraDataParams, hedgeType As HedgeType, Optional ByVal async As Boolean = False)
        ' Passes group number -1 and no inputs, so GetOpenOrderForMarginCalculations builds a
        ' single order for lngPersonNumber and lngQty. Both contingent legs get GTC with price 0.
        OpenOrder(buyIndicator, orderType, timeInForce, strSymbol, dblRequestPrice, lngQty, lngPersonNumber, dblStrike, putInd, expiryDate, commission, -1, Nothing, BridgeTraderInterfaces.BridgeTraderTimeInForce.tifGTC, 0, BridgeTraderInterfaces.BridgeTraderTimeInForce.tifGTC, 0, extraData, hedgeType, async)

    End Sub

    ''' <summary>
    ''' Close multiple order.
    ''' </summary>
    Public Sub CloseOrder(intGroupNumber As Long, orderInputs As List(Of orderInputs), extraData As extraDataParams)
        ' Uses order number 0, market, day and commission 0. Because commission is 0 and not
        ' negative, GetCloseMultipleOrder sets a CommissionOverride of 0 on the batch.
        CloseOrder(0, "", BridgeTraderInterfaces.BridgeTraderOrderType.otMarket, BridgeTraderInterfaces.BridgeTraderTimeInForce.tifDay, 0, 0, 0, intGroupNumber, orderInputs, extraData)
    End Sub

    ''' <summary>
    ''' Close single order.
    ''' </summary>
    Public Sub CloseOrder(lngOrderNumber As Long, Symbol As String, orderType As BridgeTraderInterfaces.BridgeTraderOrderType,
                         timeInForce As BridgeTraderInterfaces.BridgeTraderTimeInForce, dblRequestPrice As Double,
                         lngQty As Long, commission As Double, intGroupNumber As Long, orderInputs As List(Of orderInputs), extraData As extraDataParams, Optional ByVal async As Boolean = False)
        ' Set before the batch is built so OnOrderExecuted reports close for this batch.
        mOperationType = PTOperation.close

        Dim orders As BridgeTraderInterfaces.IOrders
        ' The single-order close is built only when a non-zero group number comes with no inputs.
        ' Every other combination, including group 0, goes to GetCloseMultipleOrder. VB's And
        ' evaluates both operands here.
        If intGroupNumber <> 0 And orderInputs Is Nothing Then
            orders = GetCloseOrderForMarginCalculations(lngOrderNumber:=lngOrderNumber, Symbol:=Symbol, orderType:=orderType, timeInForce:=timeInForce, dblRequestPrice:=dblRequestPrice, lngQty:=lngQty, commission:=commission)
        Else
            orders = GetCloseMultipleOrder(orderType:=orderType, timeInForce:=timeInForce, commission:=commission, intGroupNumber:=intGroupNumber, orderInputs:=orderInputs)
        End If
        BTLPlaceOrder(orders, extraData:=extraData, async:=async)
    End Sub

    ''' <summary>
    ''' position is read only on the single-cancel path. The multi path builds cancels and closes
    ''' from cancelOrderInputs rows.
    ''' </summary>
    Public Sub CancelOrder(ByRef position As BridgeTraderInterfaces.IBTOpenPosition, intGroupNumber As Long, cancelOrderInputs As List(Of orderInputs), extraData As extraDataParams)

        mOperationType = PTOperation.cancel

        Dim cancelOrderItem As BridgeTraderInterfaces.IOrder
        Dim orderList As BridgeTraderInterfaces.IOrders

        ' The overload below passes -1 and Nothing, which lands here and cancels
        ' position.OrderNumber as a one-item batch.
        If intGroupNumber <> 0 And cancelOrderInputs Is Nothing Then
            cancelOrderItem = Models.Application.ApplicationModel.OrderBuilderInstance.GetCancelOrder(position.OrderNumber)
            orderList = New COrders
            orderList.Add(cancelOrderItem)
        Else
            ' Rows with cancel_order = 1 become cancels and other rows become market closes, so a
            ' cancel call can mix both.
            orderList = GetCloseMultipleOrder(orderType:=BridgeTraderInterfaces.BridgeTraderOrderType.otMarket, timeInForce:=BridgeTraderInterfaces.BridgeTraderTimeInForce.tifDay, commission:=0, intGroupNumber:=intGroupNumber, orderInputs:=cancelOrderInputs)
        End If
        BTLPlaceOrder(orderList, extraData:=extraData)

    End Sub

    Public Sub CancelOrder(ByRef position As BridgeTraderInterfaces.IBTOpenPosition, extraData As extraDataParams)
        CancelOrder(IntGroupNumber:=-1, cancelOrderInputs:=Nothing, position:=position, extraData:=extraData)
    End Sub

#End Region

#Region "PTEngine set up body for place order functions"
    ''' <summary>
    ''' orders must not be Nothing, because its ClientOrdersID is read first. Recording that ID
    ''' before executing lets OnBTLPlaceOrderStatus accept the status for this batch and ignore
    ''' others.
    ''' </summary>
    Public Sub BTLPlaceOrder(orders As BridgeTraderInterfaces.IOrders, extraData As extraDataParams, Optional ByVal async As Boolean = False)
        Me.mProcessingOrdersID = orders.ClientOrdersID
        Dim exceptionCaughtMessage As String = Nothing

        ' Each pair is written into every order's ExtraData, overwriting any existing value under
        ' the same key.
        If extraData IsNot Nothing Then
            For Each order As BridgeTraderInterfaces.IOrder In orders
                For Each param As KeyValuePair(Of String, String) In extraData.Data
                    order.ExtraData(param.Key) = param.Value
                Next
            Next
        End If

        Try
            ' The async path returns at once and reports only through the ExecutionStatus handler.
            ' The sync path reports below using the batch returned by Execute.
            If async Then
                Me.mApp.bridgeTrader.ExecuteAsync(orders)
            Else
                orders = Me.mApp.bridgeTrader.Execute(orders)
            End If
        Catch ex As Exception
            ' Any exception from Execute or ExecuteAsync is turned into a message rather than
            ' rethrown to the caller.
            exceptionCaughtMessage = ex.Message
        Finally
            ' On failure, a synthetic COrderResult carrying the message is sent as the only
            ' unknown result. A non-empty message makes OnBTLPlaceOrderStatus skip result
            ' processing.
            If Not String.IsNullOrEmpty(exceptionCaughtMessage) Then
                Dim unknownResult As BridgeTraderInterfaces.IOrderResult = New COrderResult()
                CType(unknownResult, COrderResult).SetExceptionMessage(exceptionCaughtMessage)
                Dim unknownResults As New List(Of BridgeTraderInterfaces.IOrderResult)
                unknownResults.Add(unknownResult)
                ' In async mode a failure to start the execution raises no status event from here.
                If Not async Then
                    OnBTLPlaceOrderStatus(orders, unknownResults, exceptionCaughtMessage)
                End If
            Else
                If Not async Then
                    OnBTLPlaceOrderStatus(orders, Nothing, exceptionCaughtMessage)
                End If
            End If

        End Try
    End Sub

    ''' <summary>
    ''' Two orders plus one unknown result give three entries in mOrderResults, in that order. They
    ''' are then filtered for successes by RaiseOrderComplete.
    ''' </summary>
    Private Sub ProcessBTLPlaceOrderResults(orders As BridgeTraderInterfaces.IOrders)
        If orders IsNot Nothing Then
            mOrderResults.Clear()
            For index As Integer = 0 To orders.Count - 1
                mOrderResults.Add(orders(index).ExecutionResult)
            Next
            If orders.UnknownResults IsNot Nothing Then
                For index As Integer = 0 To orders.UnknownResults.Count - 1
                    mOrderResults.Add(orders.UnknownResults(index))
                Next
            End If

            RaiseOrderComplete(mOrderResults)
        End If
    End Sub

    ''' <summary>
    ''' Raised for every batch the bridge reports. The ClientOrdersID check in OnBTLPlaceOrderStatus
    ''' decides whether this instance acts on it.
    ''' </summary>
    Private Sub BridgeTrader_ExecutionStatus(sender As Object, e As BridgeTraderInterfaces.ExecutionStatusEventArgs)
        Dim exceptionCaughtMessage As String = Nothing
        ' The first unknown result with a non-empty message wins, and later ones are not examined.
        If e.UnknownResults IsNot Nothing Then
            For Each unknownResult As BridgeTraderInterfaces.IOrderResult In e.UnknownResults
                If unknownResult IsNot Nothing AndAlso Not String.IsNullOrEmpty(unknownResult.ExceptionMessage) Then
                    exceptionCaughtMessage = unknownResult.ExceptionMessage
                    Exit For
                End If
            Next
        End If
        'If there are no unknown results with a message, check the execution result of the first order
        If exceptionCaughtMessage Is Nothing AndAlso e.Orders IsNot Nothing AndAlso e.Orders.Count > 0 AndAlso e.Orders(0).ExecutionResult IsNot Nothing AndAlso Not String.IsNullOrEmpty(e.Orders(0).ExecutionResult.ExceptionMessage) Then
            exceptionCaughtMessage = e.Orders(0).ExecutionResult.ExceptionMessage
        End If
        ' A Nothing message here means success, so the results are processed and OnOrderExecuted
        ' can fire.
        OnBTLPlaceOrderStatus(e.Orders, e.UnknownResults, exceptionCaughtMessage)
    End Sub

    Protected Overridable Sub OnBTLPlaceOrderStatus(orders As BridgeTraderInterfaces.IOrders, unknownResults As List(Of BridgeTraderInterfaces.IOrderResult), exCaughtMessage As String)
        OnBTLPlaceOrderStatus(New BTLPlaceOrderStatusEventArgs(orders, unknownResults, exCaughtMessage))
    End Sub

    ''' <summary>
    ''' e.Orders being Nothing also passes the filter, so a status without a batch is still raised,
    ''' and ProcessBTLPlaceOrderResults then does nothing.
    ''' </summary>
    Protected Overridable Sub OnBTLPlaceOrderStatus(e As BTLPlaceOrderStatusEventArgs)
        If e.Orders Is Nothing OrElse e.Orders.ClientOrdersID.Equals(Me.mProcessingOrdersID) Then
            Dim exceptionCaughtMessage As String = e.ExceptionMessage
            If String.IsNullOrEmpty(e.ExceptionMessage) Then
                Try
                    ' An exception while collecting or reporting results does not escape. Its
                    ' message replaces the empty one in the event raised next.
                    ProcessBTLPlaceOrderResults(e.Orders)
                Catch ex As Exception
                    exceptionCaughtMessage = ex.Message
                End Try
            End If
            ' Raised even on failure, with a new args object, so subscribers see the message set
            ' by processing errors rather than the incoming one.
            RaiseEvent BTLPlaceOrderStatus(Me, New BTLPlaceOrderStatusEventArgs(e.Orders, e.UnknownResults, exceptionCaughtMessage))
        End If
    End Sub

    ''' <summary>
    ''' Exceptions thrown by OnOrderExecuted subscribers are logged through DebugMsg and not
    ''' propagated back into order processing.
    ''' </summary>
    Private Sub RaiseOnOrderExecuted(ByVal orderResult As ArrayList, ByVal orderType As PTOperation)
        Try

            RaiseEvent OnOrderExecuted(orderResult, orderType)
        Catch ex As Exception
            Models.Application.ApplicationModel.AppMsgBox.DebugMsg(ex, "Error: RaiseOnOrderExecuted")
        End Try
    End Sub
#End Region

#Region "StartTrade, EndTrade"
    ''' <summary>
    ''' Call before placing the batches that should be reported together, then call
    ''' EndOrderCollection once after the last batch.
    ''' </summary>
    Public Sub StartOrderCollection()
        mOrderCollectionStarted = True
    End Sub

    Public Sub EndOrderCollection()
        mOrderCollectionStarted = False
        ' Subscribers get the live mResults list, which is cleared right after they return, so a
        ' handler that keeps the results must copy them.
        RaiseOnOrderExecuted(Me.mResults, Me.mOperationType) 'UPDATE ORDERHISTORY.
        Me.mResults.Clear()
    End Sub
#End Region


#Region "Translate Enum to human readable string."
    ''' <summary>
    ''' The six price-unavailable codes share one text with the numeric code appended; for example,
    ''' asPriceNotAvailable_Code_63 gives the looked-up text plus " - Code: 63". A value with no
    ''' Case, such as a cast 200, yields "Code: 200", because Enum.ToString falls back to the
    ''' number.
    ''' </summary>
    Public Shared Function ResultToString(myResult As PTActivitySuccessEnum, strings As PTStrings) As String
        '     PTCL-170, should call PTString

        Select Case myResult
            Case PTActivitySuccessEnum.asFailure
                Return strings.GetValue("error.failure.unauthorized")
            Case PTActivitySuccessEnum.asInsufficientFunds
                Return strings.GetValue("error.insufficient.funds")
            Case PTActivitySuccessEnum.asInvalidBPIndicator
                Return strings.GetValue("error.invalid.buy.put.indicator")
            Case PTActivitySuccessEnum.asInvalidCommission
                Return strings.GetValue("error.invalid.commission")
            Case PTActivitySuccessEnum.asInvalidCurrency
                Return strings.GetValue("error.invalid.currency")
            Case PTActivitySuccessEnum.asInvalidDate
                Return strings.GetValue("error.invalid.date")
            Case PTActivitySuccessEnum.asInvalidDecimals
                Return strings.GetValue("error.invalid.decimals")
            Case PTActivitySuccessEnum.asInvalidFee
                Return strings.GetValue("error.invalid.fee")
            Case PTActivitySuccessEnum.asInvalidPositionType
                Return strings.GetValue("error.invalid.position.type")
            Case PTActivitySuccessEnum.asInvalidPrice
                Return strings.GetValue("error.invalid.price")
            Case PTActivitySuccessEnum.asInvalidQty
                Return strings.GetValue("error.invalid.quantity")
            Case PTActivitySuccessEnum.asInvalidStrike
                Return strings.GetValue("error.invalid.strike")
            Case PTActivitySuccessEnum.asInvalidTraderType
                Return strings.GetValue("error.invalid.trader.type")
            Case PTActivitySuccessEnum.asInvalidUnitTrade
                Return strings.GetValue("error.invalid.unit.trade")
            Case PTActivitySuccessEnum.asMarginDeficitError
                Return strings.GetValue("error.margin.deficit.discrepency")
            Case PTActivitySuccessEnum.asPricesFailed
                Return strings.GetValue("error.prices.failed")
            Case PTActivitySuccessEnum.asProcessRunning
                Return strings.GetValue("error.process.running")
            Case PTActivitySuccessEnum.asSuccess
                Return strings.GetValue("status.order.sucess.processed")
            Case PTActivitySuccessEnum.asNoLPConfigured
                Return strings.GetValue("error.no.lp.configured")
            Case PTActivitySuccessEnum.asTxnTimeout
                Return strings.GetValue("error.transaction.timeout")
            Case PTActivitySuccessEnum.asTxnRejectedByLP
                Return strings.GetValue("error.transaction.rejected.by.lp")
            Case PTActivitySuccessEnum.asProviderNotConnected
                Return strings.GetValue("error.provider.not.connected")
            Case PTActivitySuccessEnum.asProviderUnavailable
                Return strings.GetValue("error.provider.unavailable")
            Case PTActivitySuccessEnum.asCannotPlaceTradesOnMultisiteAccount
                Return strings.GetValue("error.cannot.place.trades.on.multisite.account")
            Case PTActivitySuccessEnum.asSettingsUpdated
                Return strings.GetValue("error.settings.updated")
            Case PTActivitySuccessEnum.asPriceNotAvailable_Code_53,
                PTActivitySuccessEnum.asPriceNotAvailable_Code_54,
                PTActivitySuccessEnum.asPriceNotAvailable_Code_63,
                PTActivitySuccessEnum.asPriceNotAvailable_Code_64,
                PTActivitySuccessEnum.asPriceNotAvailable_Code_65,
                PTActivitySuccessEnum.asPriceNotAvailable_Code_66
                Return strings.GetValue("error.price.unavailable.titlecase") + " - Code: " + CInt(myResult).ToString
            Case PTActivitySuccessEnum.asContractMismatch
                Return strings.GetValue("error.contract.mismatch")
            Case PTActivitySuccessEnum.asTradingDisabled
                Return strings.GetValue("error.trading.is.disabled")
            Case PTActivitySuccessEnum.asUnknownResult
                Return strings.GetValue("error.unknown.order.result")
            Case PTActivitySuccessEnum.asInvalidProductRoute
                Return strings.GetValue("invalid.product.route")
            Case Else
                Return "Code: " + myResult.ToString
        End Select

    End Function

#End Region

#Region "PT XML Query Data Structures"
    Public Class PTXmlOrderQueryResults
        ''' <summary>
        ''' XmlSerializer reads each "row" element of the array as a PTXmlOrderResult.
        ''' </summary>
        <System.Xml.Serialization.XmlArrayItem(ElementName:="row", IsNullable:=False, Type:=GetType(PTXmlOrderResult))> _
        Public queryresults As ArrayList = New ArrayList()

        Public Sub New()
        End Sub
    End Class

    Public Class PTXmlOrderResult
        <System.Xml.Serialization.XmlElement(ElementName:="transaction_number")> _
        Public orderNumber As Double

        <System.Xml.Serialization.XmlElement(ElementName:="processedind")> _
        Public processIndicator As Double

        <System.Xml.Serialization.XmlElement(ElementName:="settled_price", IsNullable:=True)> _
        Public priceFillString As String

        ''' <summary>
        ''' Converts settled_price on each read. Text that VB cannot convert to Double makes this
        ''' return 0.0 instead of throwing.
        ''' </summary>
        Public ReadOnly Property priceFill As Double
            Get
                Dim dblPriceFill As Double
                Try
                    dblPriceFill = CType(priceFillString, Double)
                Catch ex As Exception
                    dblPriceFill = 0.0
                End Try
                Return dblPriceFill
            End Get
        End Property

        <System.Xml.Serialization.XmlElement(ElementName:="activity_success")> _
        Public result As Long

        <System.Xml.Serialization.XmlElement(ElementName:="valid_strike")> _
        Public validStrikeCode As Double

        <System.Xml.Serialization.XmlElement(ElementName:="group_transaction_number")> _
        Public groupOrderNumber As Long

        <System.Xml.Serialization.XmlElement(ElementName:="person_number")> _
        Public personNumber As Double

        <System.Xml.Serialization.XmlElement(ElementName:="currency_symbol")> _
        Public currency As String

        <System.Xml.Serialization.XmlElement(ElementName:="open_order_number")> _
        Public openOrderNumber As Double

        <System.Xml.Serialization.XmlElement(ElementName:="open_group_order_number")> _
        Public openGroupOrderNumber As Double

        Public Sub New()
        End Sub
    End Class
#End Region

#Region "GetOrder the order for Open Close Order Margin Clac"

    ''' <summary>
    ''' Wraps one close order in a plain COrders batch. Reached from CloseOrder only when a group
    ''' number is given without inputs.
    ''' </summary>
    Public Shared Function GetCloseOrderForMarginCalculations(lngOrderNumber As Long, Symbol As String, orderType As BridgeTraderInterfaces.BridgeTraderOrderType, timeInForce As BridgeTraderInterfaces.BridgeTraderTimeInForce, dblRequestPrice As Double, lngQty As Long, commission As Double) As BridgeTraderInterfaces.IOrders
        Dim orders As BridgeTraderInterfaces.IOrders = New COrders
        Dim order As BridgeTraderInterfaces.IOrderClose = Models.Application.ApplicationModel.OrderBuilderInstance.GetCloseOrder(lngQty, lngOrderNumber, dblRequestPrice, commission, orderType, timeInForce)
        orders.Add(order)
        Return orders
    End Function

    ''' <summary>
    ''' A non-zero group number produces a group close whose GroupNumber is the number as text; for
    ''' example, 7 gives "7". Group 0 produces an ungrouped close batch.
    ''' </summary>
    Public Shared Function GetCloseMultipleOrder(orderType As BridgeTraderInterfaces.BridgeTraderOrderType, timeInForce As BridgeTraderInterfaces.BridgeTraderTimeInForce, commission As Double, intGroupNumber As Long, orderInputs As List(Of orderInputs)) As BridgeTraderInterfaces.IOrdersClose
        Dim newOrder As BridgeTraderInterfaces.IOrdersClose
        If intGroupNumber <> 0 Then
            newOrder = New COrdersGroupClose
            CType(newOrder, BridgeTraderInterfaces.IOrdersGroupClose).GroupNumber = intGroupNumber.ToString
        Else
            newOrder = New COrdersClose
        End If

        newOrder.OrderType = orderType
        newOrder.TimeInForce = timeInForce
        ' A negative commission leaves the batch without an override, while 0 sets an override of
        ' 0.
        If commission >= 0 Then newOrder.CommissionOverride = commission
        If orderInputs IsNot Nothing Then
            For Each orderInput In orderInputs
                Dim tItem As BridgeTraderInterfaces.IOrder = Nothing
                ' Rows with qty 0 or less add nothing, even when marked for cancel, so a cancel
                ' row needs a positive qty.
                If orderInput.qty > 0 Then
                    If orderInput.cancel_order = 1 Then
                        tItem = Models.Application.ApplicationModel.OrderBuilderInstance.GetCancelOrder(orderInput.order_number)
                    Else
                        ' Each row's close is built with commission -1, and the batch-level
                        ' override above applies the commission instead.
                        tItem = Models.Application.ApplicationModel.OrderBuilderInstance.GetCloseOrder(orderInput.qty, orderInput.order_number, orderInput.requested_price, -1, orderType, timeInForce)
                    End If
                End If
                If tItem IsNot Nothing Then
                    newOrder.Add(tItem)
                End If
            Next
        End If
        Return newOrder
    End Function

    Public Shared Function GetOpenOptionOrderForMarginCalculations(buyIndicator As BridgeTraderInterfaces.BridgeTraderBuyIndicator, orderType As BridgeTraderInterfaces.BridgeTraderOrderType,
                                                       timeInForce As BridgeTraderInterfaces.BridgeTraderTimeInForce, strSymbol As String, dblRequestPrice As Double,
                                                       lngQty As Long, lngPersonNumber As Long, dblStrike As Double, putInd As BridgeTraderInterfaces.BridgeTraderOptionType,
                                                       expiryDate As Date, commission As Double, intGroupNumber As Long, orderInputs As List(Of orderInputs), _
                         contingentStopTimeInForce As BridgeTraderInterfaces.BridgeTraderTimeInForce, dContStpReqPrice As Double, contingentLimitTimeInForce As BridgeTraderInterfaces.BridgeTraderTimeInForce, dContLimReqPrice As Double, hedgeType As HedgeType) As BridgeTraderInterfaces.IOrders

        Return GetOpenOrderForMarginCalculations(buyIndicator:=buyIndicator, orderType:=orderType, timeInForce:=timeInForce, strSymbol:=strSymbol, dblRequestPrice:=dblRequestPrice, lngQty:=lngQty, lngPersonNumber:=lngPersonNumber, dblStrike:=dblStrike, putInd:=putInd, expiryDate:=expiryDate, commission:=commission, intGroupNumber:=intGroupNumber, orderInputs:=orderInputs, contingentStopTimeInForce:=contingentStopTimeInForce, dContStpReqPrice:=dContStpReqPrice, contingentLimitTimeInForce:=contingentLimitTimeInForce, dContLimReqPrice:=dContLimReqPrice, hedgeType:=hedgeType)
    End Function

    Public Shared Function GetOpenSpotOrderForMarginCalculations(buyIndicator As BridgeTraderInterfaces.BridgeTraderBuyIndicator, orderType As BridgeTraderInterfaces.BridgeTraderOrderType,
                                                       timeInForce As BridgeTraderInterfaces.BridgeTraderTimeInForce, strSymbol As String, dblRequestPrice As Double,
                                                       lngQty As Long, lngPersonNumber As Long, commission As Double, intGroupNumber As Long, orderInputs As List(Of orderInputs), _
                         contingentStopTimeInForce As BridgeTraderInterfaces.BridgeTraderTimeInForce, dContStpReqPrice As Double, contingentLimitTimeInForce As BridgeTraderInterfaces.BridgeTraderTimeInForce, dContLimReqPrice As Double) As BridgeTraderInterfaces.IOrders


        ' Spot orders are built with strike 0, the otSpot option type, the current time as expiry
        ' and hedge type 0.
        Return GetOpenOrderForMarginCalculations(buyIndicator:=buyIndicator, orderType:=orderType, timeInForce:=timeInForce, strSymbol:=strSymbol, dblRequestPrice:=dblRequestPrice, lngQty:=lngQty, lngPersonNumber:=lngPersonNumber, dblStrike:=0, putInd:=BridgeTraderInterfaces.BridgeTraderOptionType.otSpot, expiryDate:=Now, commission:=commission, intGroupNumber:=intGroupNumber, orderInputs:=orderInputs, contingentStopTimeInForce:=contingentStopTimeInForce, dContStpReqPrice:=dContStpReqPrice, contingentLimitTimeInForce:=contingentLimitTimeInForce, dContLimReqPrice:=dContLimReqPrice, hedgeType:=0)
    End Function

    Private Shared Function GetOpenOrderForMarginCalculations(buyIndicator As BridgeTraderInterfaces.BridgeTraderBuyIndicator, orderType As BridgeTraderInterfaces.BridgeTraderOrderType,
                                                       timeInForce As BridgeTraderInterfaces.BridgeTraderTimeInForce, strSymbol As String, dblRequestPrice As Double,
                                                       lngQty As Long, lngPersonNumber As Long, dblStrike As Double, putInd As BridgeTraderInterfaces.BridgeTraderOptionType,
                                                       expiryDate As Date, commission As Double, intGroupNumber As Long, orderInputs As List(Of orderInputs), _
                         contingentStopTimeInForce As BridgeTraderInterfaces.BridgeTraderTimeInForce, dContStpReqPrice As Double, contingentLimitTimeInForce As BridgeTraderInterfaces.BridgeTraderTimeInForce, dContLimReqPrice As Double, hedgeType As HedgeType) As BridgeTraderInterfaces.IOrders
        Dim intGroupSize As Integer = 1
        Dim bGroupSet As Boolean = False
        ' A group batch needs both a positive group number and an input list. Otherwise one order
        ' is built from lngPersonNumber and lngQty, and the inputs are ignored.
        If intGroupNumber > 0 AndAlso orderInputs IsNot Nothing Then
            bGroupSet = True
        End If

        Dim newOrders As BridgeTraderInterfaces.IOrders
        If bGroupSet = True Then
            intGroupSize = orderInputs.Count
            newOrders = New COrdersGroupOpen
            CType(newOrders, BridgeTraderInterfaces.IOrdersGroupOpen).GroupNumber = intGroupNumber.ToString
        Else
            intGroupSize = 1
            newOrders = New COrders
        End If
        ' Group number 5 with rows of qty 10, 0 and 20 gives a group-open batch holding two
        ' orders, for the first and third rows' persons. Those rows supply the person and qty,
        ' while the price, symbol and the rest are shared from the arguments.
        For i As Integer = 0 To intGroupSize - 1
            Dim iPerson As Long
            Dim iQty As Long
            If bGroupSet = True Then
                If orderInputs(i).qty <= 0 Then
                    Continue For
                End If
                iPerson = orderInputs(i).person_number
                iQty = orderInputs(i).qty
            Else
                iPerson = lngPersonNumber
                iQty = lngQty
            End If
            Dim newOrder As BridgeTraderInterfaces.IOrderOpen = GetOpenOrderObject(buyIndicator, orderType, timeInForce, strSymbol, dblRequestPrice, iQty, iPerson, dblStrike, putInd, expiryDate, commission, contingentStopTimeInForce, dContStpReqPrice, contingentLimitTimeInForce, dContLimReqPrice, hedgeType)
            newOrders.Add(newOrder)

        Next
        Return newOrders
    End Function

    Private Shared Function GetOpenOrderObject(buyIndicator As BridgeTraderInterfaces.BridgeTraderBuyIndicator, orderType As BridgeTraderInterfaces.BridgeTraderOrderType,
                                                timeInForce As BridgeTraderInterfaces.BridgeTraderTimeInForce, strSymbol As String, dblRequestPrice As Double,
                                                lngQty As Long, lngPersonNumber As Long, dblStrike As Double, putInd As BridgeTraderInterfaces.BridgeTraderOptionType,
                                                expiryDate As Date, commission As Double, contingentStopTimeInForce As BridgeTraderInterfaces.BridgeTraderTimeInForce _
                                                , dContStpReqPrice As Double, contingentLimitTimeInForce As BridgeTraderInterfaces.BridgeTraderTimeInForce, dContLimReqPrice As Double, hedgeType As HedgeType) As BridgeTraderInterfaces.IOrderOpen
        ' The strike is formatted for the symbol by FormatPrice and converted back to Double
        ' before the order object is built.
        Return Models.Orders.OrderBuilder.GetOpenOrderObject(buyIndicator, orderType, timeInForce, strSymbol, dblRequestPrice, lngQty, lngPersonNumber, CType(ProTrader.Utilities.Format.FormatPrice(dblStrike, strSymbol, False), Double), putInd, expiryDate, commission, contingentStopTimeInForce, dContStpReqPrice, contingentLimitTimeInForce, dContLimReqPrice, hedgeType)
    End Function
#End Region

#Region "GroupCancel"
    ''' <summary>
    ''' True only when every element is an IOrderCancel. A non-null empty batch also returns True,
    ''' and Nothing returns False.
    ''' </summary>
    Public Shared Function IsGroupCancel(orders As BridgeTraderInterfaces.IOrders) As Boolean
        Dim bIsGroupCancel As Boolean
        If orders IsNot Nothing Then
            For i As Integer = 0 To orders.Count - 1
                If Not TypeOf (orders(i)) Is BridgeTraderInterfaces.IOrderCancel Then
                    Return False
                End If
            Next
            bIsGroupCancel = True
        Else
            bIsGroupCancel = False
        End If
        Return bIsGroupCancel
    End Function
#End Region


#Region "Dispose"
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        ' The handler is detached only on the first explicit Dispose. Later calls and the
        ' disposing = False path only set disposedValue.
        If Not Me.disposedValue Then
            If disposing Then
                If Me.mApp IsNot Nothing AndAlso Me.mApp.bridgeTrader IsNot Nothing Then
                    RemoveHandler Me.mApp.bridgeTrader.ExecutionStatus, AddressOf BridgeTrader_ExecutionStatus
                End If
            End If
        End If
        Me.disposedValue = True
    End Sub

    ' This code added by Visual Basic to correctly implement the disposable pattern.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
        Dispose(True)
        ' The class declares no finalizer, so this call has no finalizer to suppress.
        GC.SuppressFinalize(Me)
    End Sub

    ' To detect redundant calls
    Private disposedValue As Boolean = False
#End Region
End Class
End Namespace
