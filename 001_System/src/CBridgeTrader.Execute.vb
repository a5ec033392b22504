' Runs batches of orders for the bridge trader, either remotely or locally and either
' synchronously or asynchronously. PlaceOrder wraps one order in a batch and goes through Execute.
' Execute and ExecuteAsync both funnel into InternalExecute, which chooses the route. A
' synchronous remote call registers an AutoResetEvent in m_OrderEvents under the batch's
' ClientOrdersID and blocks on it. ExecuteAsyncCompleted stores the finished batch in
' m_PendingOrders under that ID and signals the event, and the waiting thread then takes the batch
' out.
Option Strict Off
Option Explicit On

Imports System.Threading

Partial Public Class CBridgeTrader
    Implements BridgeTraderInterfaces.IBridgeTrader, IDisposable, IBTConnector

    ''' <summary>
    ''' Raised from the Finally block of ExecuteAsyncCompleted, so it fires even when handing the
    ''' batch back to a waiting thread fails.
    ''' </summary>
    Public Event ExecutionStatus As BridgeTraderInterfaces.ExecutionStatusEventHandler Implements BridgeTraderInterfaces.IBridgeTrader.ExecutionStatus



    ''' <summary>
    ''' Runs a single order as a one-item synchronous batch. A result carrying an exception message
    ''' is turned into a thrown exception. Otherwise the result is copied onto the caller's own
    ''' order object.
    ''' </summary>
    Private Sub IBridgeTrader_PlaceOrder(ByVal Order As BridgeTraderInterfaces.IOrder) Implements BridgeTraderInterfaces.IBridgeTrader.PlaceOrder
        Dim oOrders As BridgeTraderInterfaces.IOrders

        oOrders = New COrders


        oOrders.Add(Order)

        'Send order to bridgetrader
        oOrders = IBridgeTrader_Execute(oOrders)


        ' If no execution result came back, the order is left unchanged and no error is raised.
        If Not oOrders(0).ExecutionResult Is Nothing Then
            If Not String.IsNullOrEmpty(oOrders(0).ExecutionResult.ExceptionMessage) Then
                Throw New Exception(My.Resources.Str_Exceptionthrownbybridgetrader & oOrders(0).ExecutionResult.ExceptionMessage)
            End If

            ' The batch returned by Execute may be a different object from the one built here, so
            ' the result is copied onto the caller's order explicitly.
            CType(Order, COrder).SetResult(oOrders(0).ExecutionResult)

        End If

    End Sub

    ''' <summary>
    ''' Because InternalExecute takes the batch ByRef, the returned batch can be the completed one
    ''' taken from m_PendingOrders rather than the one passed in.
    ''' </summary>
    Private Function IBridgeTrader_Execute(ByVal orders As BridgeTraderInterfaces.IOrders) As BridgeTraderInterfaces.IOrders Implements BridgeTraderInterfaces.IBridgeTrader.Execute

        InternalExecute(orders, False)

        Return orders

    End Function

    Private Sub IBridgeTrader_ExecuteAsync(ByVal orders As BridgeTraderInterfaces.IOrders) Implements BridgeTraderInterfaces.IBridgeTrader.ExecuteAsync

        InternalExecute(orders, True)

    End Sub

    ''' <summary>
    ''' Completion callback for the local asynchronous route. The batch is passed as AsyncState.
    ''' </summary>
    Private Sub ExecuteAsyncCallback(ByVal s As IAsyncResult)
        Dim l_Ar As System.Runtime.Remoting.Messaging.AsyncResult = s
        Dim l_Delegate As ExecuteOrdersHandler = l_Ar.AsyncDelegate
        Dim l_Results As List(Of BridgeTraderInterfaces.IOrderResult) = Nothing
        Try
            ' EndInvoke rethrows any exception from ExecuteLocal. The catch records that exception
            ' in the batch's results.
            l_Delegate.EndInvoke(s)
        Catch ex As Exception
            ' A failed local execution reaches the orders' results, as a failed remote one does.
            DirectCast(s.AsyncState, BridgeTraderInterfaces.IOrders).DeserializeResults("", ex, False)
        End Try
        If Not (s.AsyncState Is Nothing) Then
            l_Results = DirectCast(s.AsyncState, BridgeTraderInterfaces.IOrders).UnknownResults
        End If
        ExecuteAsyncCompleted(DirectCast(l_Ar.AsyncState, BridgeTraderInterfaces.IOrders), l_Results)
    End Sub

    ''' <summary>
    ''' Hands a finished batch to the thread waiting on its ClientOrdersID, then raises
    ''' ExecutionStatus.
    ''' </summary>
    Friend Sub ExecuteAsyncCompleted(ByRef s As BridgeTraderInterfaces.IOrders, ByRef l_NewOrders As List(Of BridgeTraderInterfaces.IOrderResult))
        Dim l_ID As Guid
        Dim l_E As New BridgeTraderInterfaces.ExecutionStatusEventArgs
        l_E.Orders = s
        l_E.UnknownResults = l_NewOrders
        Try

            If Not s Is Nothing Then
                l_ID = s.ClientOrdersID
                'please note that this event and this variable are local and have not the same name of the asynchronous method resident on the server
                Dim l_WaitHandle As System.Threading.AutoResetEvent
                ' m_OrderEvents is always locked before m_PendingOrders, the same order used
                ' elsewhere in this class.
                SyncLock m_OrderEvents
                    l_WaitHandle = m_OrderEvents.Item(l_ID)
                    SyncLock m_PendingOrders
                        m_PendingOrders.Item(l_ID) = s
                    End SyncLock
                    m_OrderEvents.Remove(s.ClientOrdersID)
                End SyncLock
                ' The event is signalled only after the batch has been stored, so the woken thread
                ' can always find it.
                l_WaitHandle.Set()
                RecordTiming("", "Executing orders finished", CType(s, COrders).PerformanceVariable, _
                CType(s, COrders).PerformanceLabel, _
                CType(s, COrders).PerformanceStart, _
                Date.UtcNow)

            Else
                SyncLock m_OrderEvents
                    If m_OrderEvents.ContainsKey(l_ID) Then
                        'Some exception in ExecuteAsync made the receive fail
                    End If
                End SyncLock
            End If

        Catch ex As Exception
            LogError("Exception in ExecuteAsyncCompleted:", ex, ElsymLogger.LogLevel.ERR)
        Finally
            ProcessDelegate(ExecutionStatusEvent, Me, l_E)
        End Try
    End Sub


    Private Sub InternalExecute(ByRef s As BridgeTraderInterfaces.IOrders, ByVal a As Boolean)
        Dim l_Done As Boolean
        Dim WaitHandle As AutoResetEvent
        CType(s, COrders).PerformanceStart = Date.UtcNow
        s.ResetResults()
        l_Done = False

        ' For example, lpID 3 together with a non-empty QuoteIdentifier sends the batch remotely.
        If s.QuoteAttributes.lpID > 0 AndAlso s.QuoteAttributes.QuoteIdentifier <> Guid.Empty Then
            l_Done = True
        End If

        ' The setting defaults to 1, so execution is remote unless it is configured to another
        ' value.
        If m_btRemote.Configuration.GetConfigurationInt(Me.UserID, Nothing, "SendExecutionToDealNotification", "Security", 1) = 1 Then
            l_Done = True
        End If

        If l_Done Then

            CType(s, COrders).PerformanceLabel = "Remote execution"
            WaitHandle = Nothing

            If Not a Then

                'Creates a waithandle in the class

                '"Signals waiting threads that an event has occurred. This class cannot be inherited. For more information see MSDN"

                WaitHandle = New System.Threading.AutoResetEvent(False)

                SyncLock m_OrderEvents
                    ' The handle is registered before the remote call is sent, so a fast
                    ' completion still finds it.
                    m_OrderEvents.Item(s.ClientOrdersID) = WaitHandle
                End SyncLock

            Else

                CType(s, COrders).PerformanceLabel &= " (async)"

            End If

            RemotingClient.ExecuteAsync(s)

            ' The thread blocks for at most Timeout. If no signal arrives in that time, it logs
            ' and throws.
            If Not a Then

                'waiting loop when execution has completed
                If Not WaitHandle.WaitOne(Me.Timeout, False) Then
                    LogMessage("Timeout on remote call", ElsymLogger.LogLevel.ERR, False)
                    Throw New Exception(My.Resources.Str_TimeoutonRemoteCall)
                End If

                SyncLock m_PendingOrders
                    ' TryGetValue overwrites s with the completed batch, which the caller then
                    ' receives through ByRef.
                    If m_PendingOrders.TryGetValue(s.ClientOrdersID, s) Then
                        m_PendingOrders.Remove(s.ClientOrdersID)
                    Else
                        LogMessage("OPTR35GDGBV", ElsymLogger.LogLevel.ERR, False)
                        Throw New Exception(My.Resources.Str_NoPriceProvidedbythePriceProviderfortheCurrencyPair)
                    End If
                End SyncLock

            End If

        Else

            CType(s, COrders).PerformanceLabel = "Local execution"

            If Not a Then
                ExecuteLocal(s)
            Else
                CType(s, COrders).PerformanceLabel &= " (async)"
                ' The batch is passed both as the argument and as the async state, so
                ' ExecuteAsyncCallback can recover it.
                Call New ExecuteOrdersHandler(AddressOf ExecuteLocal).BeginInvoke(s, New AsyncCallback(AddressOf ExecuteAsyncCallback), s)
            End If

        End If

        ' For asynchronous calls, this records the time to dispatch rather than to completion.
        ' Timing errors are only logged.
        Try
            RecordTiming("", "Executing orders finished", CType(s, COrders).PerformanceVariable, _
                   CType(s, COrders).PerformanceLabel, _
                   CType(s, COrders).PerformanceStart, _
                   Date.UtcNow)
        Catch ex As Exception
            LogError("Error in recording timing of execute " & CStr(l_Done) & "", ex, ElsymLogger.LogLevel.ERR)
        End Try

    End Sub

End Class
