' Sends trading orders to the remote order page as form-style POST bodies and hands each reply
' back to the order collection. ExecuteOrders decides from the collection's type how many requests
' to send. For each request it builds a string of name=value pairs, posts it through GetWebPage
' and passes the reply, or the caught exception, to DeserializeResults. All logging goes through
' LogState, which writes only after a ThreadLogger has been assigned through the Logger property.
Imports System.Threading
Imports System.Web

Imports BridgeTraderInterfaces
Imports FxBPricesInterfaces
Imports ElsymLogger

Imports Newtonsoft.Json

Imports Synchronizer

Partial Public Class CBridgeTrader
    Implements IBridgeTrader, IDisposable, IBTConnector

    ''' <summary>
    ''' Backing field for Logger; while it is Nothing, LogState writes nothing.
    ''' </summary>
    Private mLogger As ElsymLogger.ThreadLogger

    ''' <summary>
    ''' Group, close and single-order collections produce one request built from order 0, and group
    ''' and close requests fold every member into that one body. Independent collections produce one
    ''' request per order. A failure on one order is logged and recorded, and the loop moves on to
    ''' the next order.
    ''' </summary>
    Private Sub ExecuteOrders(s As IOrders) Implements IBTConnector.ExecuteOrders
        Dim nCount As Integer = 0

        ' The Count = 1 test comes first, so a one-order collection of any type sends one request.
        ' For example, an IOrdersIndependent of 3 orders gives nCount 3 and requests for indices 0
        ' to 2, while an IOrdersGroupOpen of 3 gives nCount 1.
        If s.Count = 1 Then
            nCount = 1
        ElseIf TypeOf s Is IOrdersGroupOpen Then
            nCount = 1
        ElseIf TypeOf s Is IOrdersGroupClose Then
            nCount = 1
        ElseIf TypeOf s Is IOrdersClose Then
            nCount = 1
        ElseIf TypeOf s Is IOrdersIndependent Then
            nCount = s.Count
        End If
        ' A collection of more than one order that matches none of the types above ends here with
        ' nCount 0. So does an empty IOrdersIndependent.
        If nCount = 0 Then
            Throw New System.Exception("Unexpected orders object")
        End If
        Dim llEnd As Integer = nCount - 1

        For llOrder As Integer = 0 To llEnd
            Dim vv As IOrder = s(llOrder)
            Dim txtRet As String = ""
            Dim eRet As Exception = Nothing
            ' Anything thrown while building or posting is caught below and kept in eRet, so it is
            ' reported per order instead of ending the loop.
            Try
                Dim x = "SessionID=" & Me.SessionID
                ' An order that already carries a result goes on only when its SuccessCode is 2.
                ' Any other code fails this order through the catch.
                If vv.ExecutionResult IsNot Nothing Then
                    If vv.ExecutionResult.SuccessCode <> 2 Then
                        Throw New System.Exception("Unknown success Code.")
                    End If
                End If

                If TypeOf vv Is IOrderOpenOption Or TypeOf vv Is IOrderOpenSpot Then
                    ' For Open Option order and spot order
                    Dim l As IOrderOpen = vv
                    x = x & "&order_type=" & CInt(gpt(l.OrderType, l.TimeInForce)) & "&symbol=" & l.Symbol
                    x = x & "&Price=" & ToStringValue(l.RequestedPrice, 0)
                    x = x & "&Quantity=" & l.Quantity
                    x = x & "&PersonNumber=" & l.PersonNumber
                    x = x & "&BuyIndicator=" & CInt(l.BuyIndicator)
                    ' For a group, one subSessionID/subQuantity pair is added for every member,
                    ' including order 0, whose own fields were already written above.
                    If TypeOf s Is IOrdersGroupOpen Then
                        ' In case of open group of orders to be executed
                        x = x & "&GroupNumber=" & DirectCast(s, IOrdersGroupOpen).GroupNumber
                        For Each vo As IOrderOpen In s
                            x = x & "&subSessionID=" & vo.PersonNumber & "&subQuantity=" & vo.Quantity
                        Next
                    End If
                    ' A contingent stop or limit is sent only when its TimeInForce is not None.
                    ' gpt turns the order type and time in force into the numeric code.
                    If l.ContingentStop.TimeInForce <> BridgeTraderTimeInForce.None Then
                        x = x & "&stoploss_type=" & CInt(gpt(BridgeTraderOrderType.Stop, l.ContingentStop.TimeInForce))
                        x = x & "&stoploss_price=" & ToStringValue(l.ContingentStop.RequestedPrice, 0)
                    End If
                    If l.ContingentLimit.TimeInForce <> BridgeTraderTimeInForce.None Then
                        x = x & "&idtm_limit_type=" & CInt(gpt(BridgeTraderOrderType.Limit, l.ContingentLimit.TimeInForce))
                        x = x & "&idtm_limit_price=" & ToStringValue(l.ContingentLimit.RequestedPrice, 0)
                    End If
                    ' A negative ContractSizeOverride means no override, while zero is still sent.
                    If l.ContractSizeOverride >= 0 Then
                        x = x & "&contract_size=" & ToStringValue(l.ContractSizeOverride, 0)
                    End If
                    ' A clerk override that is Nothing or blank is left out. Otherwise it is
                    ' trimmed and URL-encoded because it is free text.
                    If l.ClerkOverride Is Nothing Then
                    ElseIf l.ClerkOverride.Trim.Length > 0 Then
                        x = x & "&admin_override=" & HttpUtility.UrlEncode(l.ClerkOverride.Trim)
                    End If
                    If l.CommissionOverride IsNot Nothing Then
                        x = x & "&fees=" & ToStringValue(l.CommissionOverride, 0)
                    End If
                    If TypeOf vv Is IOrderOpenOption Then
                        Dim o As IOrderOpenOption = vv
                        x = x & "&strike=" & ToStringValue(o.Strike, 0)
                        ' Option type, expiry, reference and hedge fields are sent only for hedged
                        ' options. The reference number is always the fixed text.
                        If o.HedgeType <> HedgeType.None Then
                            x = x & "&option_type=" & o.OptionType
                            x = x & "&expire_date=" & FormatDate(o.ExpireDate)
                            x = x & "&option_ref_no=" & "000000"
                            x = x & "&hedge_type=" & o.HedgeType
                        End If
                    End If
                ElseIf TypeOf s Is IOrdersClose Then
                    ' This branch tests the collection, not the order, and runs before the
                    ' single-close branch. A close inside an IOrdersClose therefore takes its
                    ' order type, clerk override and fees from the collection.
                    Dim y As IOrdersClose = s 'For closing option

                    If TypeOf s Is IOrdersGroupClose Then
                        x = x & "&GroupNumber=" & DirectCast(s, IOrdersGroupClose).GroupNumber
                    End If
                    x = x & "&order_type=" & CInt(gpt(y.OrderType, y.TimeInForce))
                    If Not IsNullOrWhiteSpace(y.ClerkOverride) Then
                        x = x & "&admin_override=" & HttpUtility.UrlEncode(y.ClerkOverride.Trim)
                    End If
                    If y.CommissionOverride IsNot Nothing Then
                        x = x & "&fees=" & ToStringValue(y.CommissionOverride, 0)
                    End If
                    ' Every close member adds its own OpenTransactionNumber, optional Quantity and
                    ' Price, so these keys repeat in the body. Cancel members add only the number,
                    ' and members of other types are skipped.
                    For Each so As IOrder In s
                        If TypeOf so Is IOrderClose Then
                            Dim z As IOrderClose = so
                            x = x & "&OpenTransactionNumber=" & z.OpenTransactionNumber
                            If z.Quantity IsNot Nothing Then
                                x = x & "&Quantity=" & z.Quantity
                            End If
                            x = x & "&Price=" & ToStringValue(z.RequestedPrice, 0)
                        ElseIf TypeOf so Is IOrderCancel Then
                            Dim c As IOrderCancel = so
                            x = x & "&OpenTransactionNumber=" & c.OpenTransactionNumber
                        End If
                    Next
                ElseIf TypeOf vv Is IOrderClose Then
                    ' A single close sends its code as order_movements, unlike the order_type key
                    ' used for opens and close collections.
                    Dim z As IOrderClose = vv 'For closing option

                    ' For spot close order and Option close order
                    ' This object IOrderClose is for closing one order
                    ' IOrdersClose, is for closing all orders, which has the same
                    ' parameters taken from LayoutCurrencyOptions

                    ' For closing 1 order, (only spot and Option orders have IOrderClose)
                    x = x & "&OpenTransactionNumber=" & z.OpenTransactionNumber
                    If z.Quantity IsNot Nothing Then
                        x = x & "&Quantity=" & z.Quantity
                    End If
                    x = x & "&order_movements=" & CInt(gpt(z.OrderType, z.TimeInForce))
                    If Not IsNullOrWhiteSpace(z.ClerkOverride) Then
                        x = x & "&admin_override=" & HttpUtility.UrlEncode(z.ClerkOverride.Trim)
                    End If
                    x = x & "&Price=" & ToStringValue(z.RequestedPrice, 0)
                    If z.CommissionOverride IsNot Nothing Then
                        x = x & "&fees=" & ToStringValue(z.CommissionOverride, 0)
                    End If
                ElseIf TypeOf vv Is IOrderCancel Then
                    Dim z As IOrderCancel = vv 'For closing option

                    ' For spot cancel order and Option Cancel Order
                    ' This object is for cancelling one order by OpenTransactionNumber
                    x = x & "&OpenTransactionNumber=" & z.OpenTransactionNumber
                Else
                    ' Raises an error for any other order type, which the catch below records like
                    ' any other failure.
                    Err.Raise(-2147211493, ErrSource, ErrInvalidOrderType)
                End If

                ' Adding all extra Data
                If vv.ExtraData.Count > 0 Then
                    ' Extra pairs are appended without URL encoding. A pair with an empty key or
                    ' value, or containing & or =, is dropped so it cannot split into or add
                    ' further parameters.
                    For Each o As KeyValuePair(Of String, String) In vv.ExtraData
                        If o.Key.Length > 0 And o.Value.Length > 0 _
                            And Not o.Key.Contains("&") And Not o.Value.Contains("&") _
                            And Not o.Key.Contains("=") And Not o.Value.Contains("=") Then
                            x = x & "&" & o.Key.Trim & "=" & o.Value.Trim
                        End If
                    Next
                End If

                ' forceWrite is True, so the full request body is logged.
                Me.LogState("Sending request to BridgeTrader: " & x, LogLevel.Debug, True)

                Dim sErr As String = ""
                ' Posts the body to ORDER_PAGE on SiteURL using the configured Timeout.
                txtRet = Me.GetWebPage(Me.SiteURL, ORDER_PAGE, x, btlGetPost.btlPost, Me.Timeout, sErr, True)
                Me.LogState("BridgeTrader returned: " & txtRet, LogLevel.Debug, True)
            Catch ex As Exception
                Me.LogState("Failed to place bridge trader order.", LogLevel.Debug)
                Me.LogException("ExecuteOrders", ex, LogLevel.Debug)
                eRet = ex
            End Try

            ' Runs once per request, on success or failure. After a failure it gets an empty reply
            ' together with the exception. The cast to COrders sits outside the try, so a
            ' collection of another class throws out of ExecuteOrders.
            DirectCast(s, COrders).DeserializeResults(txtRet, eRet, False)
        Next
    End Sub

    Public Property Logger As ThreadLogger
        Get
            Return mLogger
        End Get
        Set(value As ThreadLogger)
            mLogger = value
        End Set
    End Property

    ''' <summary>
    ''' Forwards to the assigned ThreadLogger, and does nothing when none is set.
    ''' </summary>
    Friend Sub LogState(message As String, level As ElsymLogger.LogLevel, Optional forceWrite As Boolean = False)
        If mLogger IsNot Nothing Then mLogger.SetState(message, level, forceWrite)
    End Sub
End Class
