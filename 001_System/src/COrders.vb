' Holds a batch of trading orders that is serialized as a data contract, in XML or JSON, and later
' receives the execution results for those orders. Orders go in through Add and out through
' Serialize, which validates each one first. DeserializeResults then parses a results XML, builds
' one result per transaction node through _deserializeResult, and hands each result to the first
' order it matches. How a result is matched depends on whether hedge results are expected and on
' the runtime collection type. Results that match no order go to the unknown-results list, and
' ResetResults clears all stored results.
Imports BridgeTraderInterfaces
Imports Newtonsoft.Json
Imports System.Runtime.Serialization
Imports System.Xml
Imports FxBPricesInterfaces

''' <summary>
''' With OptIn, both the data contract serializer and Json.NET write only the DataMember fields, so
''' _savestring and the computed properties are never serialized.
''' </summary>
<DataContract, JsonObject(MemberSerialization:=MemberSerialization.OptIn)>
Public Class COrders
    Implements IOrders

    ''' <summary>
    ''' Kept in insertion order, and DeserializeResults walks it front to back, so when two orders
    ''' could match a result, the earlier one takes it.
    ''' </summary>
    <DataMember(Name:="orders")>
    Private _orders As List(Of IOrder)

    ''' <summary>
    ''' Stays Nothing until the first unmatched result arrives; while it is Nothing,
    ''' EmitDefaultValue False leaves the "unknown_exceptions" key out of the output.
    ''' </summary>
    <DataMember(Name:="unknown_exceptions", EmitDefaultValue:=False)>
    Private _exceptionResults As List(Of IOrderResult)

    ''' <summary>
    ''' Initialize gives each new or deserializing instance a fresh Guid, which a "clientordersid"
    ''' value in the payload then overwrites.
    ''' </summary>
    <DataMember(Name:="clientordersid", EmitDefaultValue:=False)>
    Private _clientOrdersID As Guid

    <DataMember(Name:="quoteattributes", EmitDefaultValue:=False)>
    Private _quoteAttributes As BridgeTraderInterfaces.quoteAttributes

    <DataMember(Name:="perfstart", EmitDefaultValue:=False)>
    Public PerformanceStart As Date

    <DataMember(Name:="perflabel", EmitDefaultValue:=False)>
    Public PerformanceLabel As String


    ''' <summary>
    ''' Derives a label from the runtime collection type and its first order, checked in a fixed
    ''' order.
    ''' </summary>
    Public ReadOnly Property PerformanceVariable As String
        Get
            ' Stays empty when no branch applies, for example a close collection with no orders,
            ' or a plain COrders holding two orders.
            Dim var As String = ""
            ' A single spot open order takes this branch whatever the collection type, giving
            ' "openimmediate:" followed by its order type.
            If Me.Count = 1 AndAlso TypeOf (Me(0)) Is COrderOpenSpot Then
                Dim op As IOrderOpenSpot = CType(Me(0), IOrderOpenSpot)
                var = "openimmediate:" & op.OrderType.ToString
            Else
                ' Close collections are labelled by the kind of their first order; only the cancel
                ' case and the fallback use the count, so three cancels give "cancelorder:3".
                If TypeOf Me Is COrdersClose Then
                    If _orders.Count <> 0 Then
                        If TypeOf _orders.Item(0) Is COrderCancel Then
                            var = "cancelorder:" & Me.Count
                        ElseIf TypeOf _orders.Item(0) Is COrderClose Then
                            Dim cl As IOrderClose = CType(_orders.Item(0), IOrderClose)
                            var = "closeorder:" & cl.OrderType.ToString
                        ElseIf TypeOf _orders.Item(0) Is COrderOpenOption Then
                            Dim opt As IOrderOpenOption = CType(_orders.Item(0), IOrderOpenOption)
                            var = "closeaftersignal:" & opt.OrderType.ToString
                        Else
                            var = "closeorder:" & _orders.Count
                        End If
                    End If
                ElseIf TypeOf Me Is COrdersIndependent Then
                    var = "openorder:" & _orders.Count
                ElseIf TypeOf Me Is COrdersGroupOpen Then
                    var = "opengroup:" & _orders.Count
                ElseIf TypeOf Me Is COrdersGroupClose Then
                    var = "closegroup:" & _orders.Count
                End If
            End If
            Return var
        End Get
    End Property

    ''' <summary>
    ''' This text marks the "no results string" case, and _deserializeResult recognizes that case by
    ''' comparing exception messages with it, so both uses depend on this single value.
    ''' </summary>
    Private ReadOnly _savestring As String

    Public Sub New()
        _savestring = "internal error on depositing results"
        Call Initialize()
    End Sub

    ''' <summary>
    ''' Shared by the constructor and the deserialization hook so that both start from the same
    ''' field state.
    ''' </summary>
    Private Sub Initialize()
        _exceptionResults = Nothing
        _orders = New List(Of IOrder)

        Call SetQuoteAttributes(0, "", 0, "", Guid.Empty, 0, #1/1/1900#, False, "", Nothing)
        _quoteAttributes = Nothing
        _clientOrdersID = Guid.NewGuid()
    End Sub

    ''' <summary>
    ''' The data contract serializer builds the object without running the constructor, so this hook
    ''' makes sure _orders is a list and the defaults are set before the payload fills in members.
    ''' </summary>
    <OnDeserializing>
    Private Sub _onDeserializing(c As StreamingContext)
        Call Initialize()
    End Sub

    ''' <summary>
    ''' Implemented privately, so it is reachable only through the IOrders interface.
    ''' </summary>
    Private Sub Add(Order As IOrder) Implements IOrders.Add
        _orders.Add(Order)
    End Sub

    Private ReadOnly Property Count As Integer Implements IOrders.Count
        Get
            Return _orders.Count
        End Get
    End Property

    Default Public ReadOnly Property Item(Index As Integer) As IOrder Implements IOrders.Item
        Get
            Return _orders.Item(Index)
        End Get
    End Property

    ''' <summary>
    ''' Each element is cast to COrder in the loop, so an IOrder of another class throws
    ''' InvalidCastException before anything is written; the known-types list lets the serializer
    ''' handle the concrete order classes stored as IOrder.
    ''' </summary>
    Public Function Serialize(useXML As Boolean) As String Implements IOrders.Serialize
        For Each o As COrder In _orders
            ' On place le materiel utile dans la chaine a serializer
            o.Validate()
        Next
        Return modBridgeTraderHelper.SerializeDataContract(Me, GetType(COrders), modBridgeTraderHelper.GetOrderKnownTypes(), useXML)
    End Function

    ''' <summary>
    ''' Returns a new object built from the string; this instance is left unchanged.
    ''' </summary>
    Function Deserialize(str As String) As Object Implements IOrders.Deserialize
        Return CType(modBridgeTraderHelper.DeserializeDataContract(str, GetType(COrders), modBridgeTraderHelper.GetOrderKnownTypes()), IOrders)
    End Function

    Public Sub AddToUnknownResults(ByRef orderResult As BridgeTraderInterfaces.IOrderResult) Implements IOrders.AddToUnknownResults
        If _exceptionResults Is Nothing Then _exceptionResults = New List(Of IOrderResult)
        _exceptionResults.Add(orderResult)
    End Sub

    Public Sub DeserializeResults(strResultXML As String, ByVal orderException As Exception, forHedge As Boolean) Implements IOrders.DeserializeResults
        Dim XmlDoc As New XmlDocument()
        Dim XNodes As XmlNodeList = Nothing
        ' Starts at 1 so that one result is still produced when there are no transaction nodes;
        ' that result carries the error, so the failure is recorded and not dropped.
        Dim countNodes As Integer = 1
        Dim orderresult As BridgeTraderInterfaces.IOrderResult
        Dim legIndex As Integer
        Dim leg As IOrderOptionLeg

        'Recuperation d'une liste de Noeuds
        Try
            ' An empty input is turned into an exception with the _savestring message, unless the
            ' caller already passed an exception.
            If String.IsNullOrEmpty(strResultXML) Then
                If orderException Is Nothing Then
                    orderException = New Exception(_savestring, orderException)
                End If
            Else
                XmlDoc.LoadXml(strResultXML)
                XNodes = XmlDoc.SelectNodes("/results/order/transactions/transaction")
                If XNodes Is Nothing OrElse XNodes.Count = 0 Then
                    ' Any exception the caller passed is kept as the inner exception.
                    orderException = New Exception("No transaction node in order results XML", orderException)
                End If
            End If
        Catch ex As Exception
            ' If the caller supplied an exception, it becomes the inner one and the XML parse
            ' error itself is discarded.
            If orderException IsNot Nothing Then
                ex = orderException
            End If
            orderException = New Exception("Cannot load order results. Please adjust API documentation", ex)
        End Try

        If XNodes IsNot Nothing Then
            If XNodes.Count > 0 Then
                ' For example, three transaction nodes give three passes of the loop below, one
                ' result each.
                countNodes = XNodes.Count
            End If
        End If

        Dim i As Integer = 0
        Dim importedOrderResult As BridgeTraderInterfaces.IOrderResult
        Dim treatedOrderResult As Boolean
        Dim currentNode As Xml.XmlNode
        While i < countNodes
            currentNode = Nothing
            ' currentNode stays Nothing when there are no nodes, and _deserializeResult then
            ' builds a result that carries only the error message.
            If XNodes IsNot Nothing Then
                If i < XNodes.Count Then
                    currentNode = XNodes.Item(i)
                End If
            End If

            'creation du resultat au depouillement du xml
            importedOrderResult = _deserializeResult(currentNode, orderException)
            ' Reset for each node, so a result counts as handled only when an order in this pass
            ' claims it.
            treatedOrderResult = False

            ' The first order that matches ends the search. forHedge is tested before the
            ' collection type, and the collection type before ClientOrderID, so a hedge call never
            ' uses the ID rules.
            For Each _ord As BridgeTraderInterfaces.IOrder In _orders
                ' In hedge mode an option order matches when HedgeType is nonzero and it has no
                ' hedge result yet, so successive nodes fill such orders in list order.
                If forHedge Then
                    If TypeOf _ord Is IOrderOpenOption AndAlso CType(_ord, IOrderOpenOption).HedgeType <> 0 Then
                        If CType(_ord, IOrderOpenOption).HedgeResult Is Nothing Then
                            treatedOrderResult = True
                        End If
                    ElseIf TypeOf _ord Is IOrderOpenOptionMultileg AndAlso CType(_ord, IOrderOpenOptionMultileg).HedgeType <> 0 Then
                        If CType(_ord, IOrderOpenOptionMultileg).HedgeResult Is Nothing Then
                            treatedOrderResult = True
                        End If
                    End If
                ElseIf TypeOf Me Is IOrdersClose Then
                    If TypeOf _ord Is IOrderClose Then
                        If CType(_ord, IOrderClose).OpenTransactionNumber = importedOrderResult.OpenOrderNumber Then
                            treatedOrderResult = True
                        End If
                    ElseIf TypeOf _ord Is IOrderCancel Then
                        If CType(_ord, IOrderCancel).OpenTransactionNumber = importedOrderResult.TransactionNumber Then
                            treatedOrderResult = True
                        End If
                    End If
                ElseIf TypeOf Me Is IOrdersGroupOpen Then
                    ' Matching is by PersonNumber, and the cast makes any order that is not an
                    ' IOrderOpen throw InvalidCastException.
                    If CType(_ord, IOrderOpen).PersonNumber = importedOrderResult.PersonNumber Then
                        treatedOrderResult = True
                    End If
                ElseIf String.IsNullOrEmpty(importedOrderResult.ClientOrderID) Then
                    If _ord.ExecutionResult Is Nothing Then
                        treatedOrderResult = True
                    ElseIf TypeOf _ord Is IOrderOpenOptionMultileg Then
                        If Not DirectCast(_ord, COrderOpenOptionMultileg).AllOrderLegsFilled() Then
                            treatedOrderResult = True
                        End If
                    End If
                ElseIf _ord.ClientOrderID = importedOrderResult.ClientOrderID Then
                    treatedOrderResult = True
                End If

                If treatedOrderResult Then
                    ' In normal mode the order takes the result. A multileg order also gets a
                    ' second result built from the same node, so the leg and the order do not
                    ' share one object.
                    If Not forHedge Then
                        DirectCast(_ord, COrder).SetResult(importedOrderResult)
                        If TypeOf _ord Is IOrderOpenOptionMultileg Then
                            orderresult = _deserializeResult(currentNode, orderException)
                            CType(_ord.ExecutionResult, COrderResult).LoadString("field_c", Nothing)
                            CType(_ord.ExecutionResult, COrderResult).LoadString("field_d", "value_d")
                            CType(_ord.ExecutionResult, COrderResult).LoadString("field_e", "value_e")
                            'Order multileg, on boucle sur les indicateurs sousjacents
                            For legIndex = 0 To CType(_ord, IOrderOpenOptionMultileg).Count - 1
                                ' Only the first leg without a result gets it, so each further
                                ' node matched to this order fills the next leg: leg 0, then leg
                                ' 1.
                                leg = CType(_ord, IOrderOpenOptionMultileg)(legIndex)
                                If leg.ExecutionResult Is Nothing Then
                                    CType(leg, COrderOptionLeg).SetExecutionResult(orderresult)
                                    Exit For
                                End If
                            Next
                        End If
                        Exit For
                    ElseIf TypeOf _ord Is IOrderOpenOption Then
                        CType(_ord, COrderOpenOption).SetHedgeResult(importedOrderResult)
                        Exit For
                    ElseIf TypeOf _ord Is IOrderOpenOptionMultileg Then
                        DirectCast(_ord, COrderOpenOptionMultileg).SetOpenOrderExecutionResult(importedOrderResult)
                    End If
                    ' Reached on the hedge path for a multileg order, ending the search like the
                    ' other branches.
                    Exit For
                End If
            Next
            ' A result that no order claimed is kept in the unknown list and not lost.
            If Not treatedOrderResult Then
                Call AddToUnknownResults(importedOrderResult)
            End If
            i += 1
        End While
    End Sub

    ''' <summary>
    ''' orderexception is ByRef: when there is no node and no exception, the new exception is
    ''' written back into the caller's variable, so later results in the same call carry that
    ''' message too.
    ''' </summary>
    Private Function _deserializeResult(ByRef node As XmlNode, ByRef orderexception As Exception) As BridgeTraderInterfaces.IOrderResult

        Dim importedOrderResult As BridgeTraderInterfaces.IOrderResult = New COrderResult()
        Dim theException As Exception = Nothing

        If node IsNot Nothing Then
            Try
                CType(importedOrderResult, COrderResult).LoadXml(node)
            Catch ex As Exception
                theException = ex
            End Try
        ElseIf orderexception Is Nothing Then
            orderexception = New Exception("No XML result node for this order or current result")
        End If

        ' The caller's exception message wins, and the node-load error is used, with a prefix,
        ' only when there is no caller exception.
        If theException IsNot Nothing Or orderexception IsNot Nothing Then
            If orderexception Is Nothing Then
                If theException IsNot Nothing Then
                    CType(importedOrderResult, COrderResult).SetExceptionMessage("Can't load order operation results Check the API specs: " & theException.Message)
                End If
            Else
                CType(importedOrderResult, COrderResult).SetExceptionMessage(orderexception.Message)
            End If
        End If

        ' Recognizes the empty-input case from DeserializeResults by the exact message text.
        If orderexception IsNot Nothing AndAlso orderexception.Message = _savestring Then
            CType(importedOrderResult, COrderResult).LoadString("field_b", "value_b")
        End If
        If importedOrderResult.OpenOrderNumber = importedOrderResult.TransactionNumber Then
            CType(importedOrderResult, COrderResult).LoadString("field_a", "value_a")
        End If
        Return importedOrderResult
    End Function


    ''' <summary>
    ''' Enumerates the underlying list, so calling Add or RemoveAt during a For Each over this
    ''' collection makes the enumerator throw InvalidOperationException.
    ''' </summary>
    Private Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
        Return _orders.GetEnumerator()
    End Function


    ''' <summary>
    ''' Returns the live list, or Nothing when no result has gone unmatched, so callers must handle
    ''' Nothing.
    ''' </summary>
    Private ReadOnly Property UnknownResults As List(Of BridgeTraderInterfaces.IOrderResult) Implements IOrders.UnknownResults
        Get
            Return _exceptionResults
        End Get
    End Property

    Private ReadOnly Property ClientOrdersID As Guid Implements BridgeTraderInterfaces.IOrders.ClientOrdersID
        Get
            Return _clientOrdersID
        End Get
    End Property

    Private ReadOnly Property QuoteAttributes As BridgeTraderInterfaces.quoteAttributes Implements BridgeTraderInterfaces.IOrders.QuoteAttributes
        Get
            Return _quoteAttributes
        End Get
    End Property

    ''' <summary>
    ''' Copies each argument into _quoteAttributes field by field; Hedge is stored as passed and is
    ''' not reassigned.
    ''' </summary>
    Public Sub SetQuoteAttributes(ByVal feedID As Integer, ByVal feedName As String, lpID As Int32, lpName As String, QuoteIdentifier As Guid, Status As BridgeTraderInterfaces.QuoteStatus, validUntil As DateTime, tradeable As Boolean, StatusText As String, ByRef Hedge As ILPHedgeQuote)

        _quoteAttributes.feedID = feedID
        _quoteAttributes.feedName = feedName
        _quoteAttributes.lpID = lpID
        _quoteAttributes.lpName = lpName
        _quoteAttributes.QuoteIdentifier = QuoteIdentifier
        _quoteAttributes.Status = Status
        _quoteAttributes.validUntil = validUntil
        _quoteAttributes.Tradeable = tradeable
        _quoteAttributes.StatusText = StatusText
        _quoteAttributes.Hedge = Hedge
    End Sub

    ''' <summary>
    ''' Later orders shift down one index.
    ''' </summary>
    Private Sub RemoveAt(index As Integer) Implements IOrders.RemoveAt
        _orders.RemoveAt(index)
    End Sub


    ''' <summary>
    ''' Puts the unknown list back to Nothing, so it is omitted when serialized, and clears each
    ''' order's result; an IOrder that is not a COrder makes the cast throw.
    ''' </summary>
    Private Sub ResetResults() Implements IOrders.ResetResults
        Dim ord As IOrder

        _exceptionResults = Nothing
        For Each ord In _orders
            CType(ord, COrder).ClearResult()
        Next

    End Sub

    ''' <summary>
    ''' Replaces the identifier with a new Guid, so the next serialization writes a different
    ''' "clientordersid".
    ''' </summary>
    Public Sub ResetClientOrdersId() Implements IOrders.ResetClientOrdersId
        _clientOrdersID = Guid.NewGuid()
    End Sub
End Class
