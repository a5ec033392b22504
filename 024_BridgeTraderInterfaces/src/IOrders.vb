Namespace BridgeTraderInterfaces
    ''' <summary>
    ''' IOrders inherits the non-generic IEnumerable, so For Each yields Object and each item must
    ''' be cast to IOrder. Item gives typed access by index.
    ''' </summary>
    Public Interface IOrders
        Inherits IEnumerable
        Default ReadOnly Property Item(ByVal Index As Integer) As IOrder
        Sub Add(Order As IOrder)
        ReadOnly Property Count As Integer
        Function Serialize(useXML As Boolean) As String
        ''' <summary>
        ''' Returns Object, so the caller casts the result to the expected type.
        ''' </summary>
        Function Deserialize(str As String) As Object
        ''' <summary>
        ''' orderResult is passed ByRef, so the callee may replace the caller's variable.
        ''' </summary>
        Sub AddToUnknownResults(ByRef orderResult As IOrderResult)
        Sub DeserializeResults(strResultXML As String, ByVal orderException As Exception, forHedge As Boolean)
        ReadOnly Property UnknownResults As List(Of IOrderResult)
        ReadOnly Property ClientOrdersID As Guid
        ''' <summary>
        ''' QuoteAttributes is a Structure, and reading the property returns a copy. Assigning a
        ''' field through orders.QuoteAttributes does not compile, and editing a local copy does not
        ''' change the stored value.
        ''' </summary>
        ReadOnly Property QuoteAttributes As quoteAttributes
        Sub RemoveAt(index As Integer)
        Sub ResetResults()
        Sub ResetClientOrdersId()
    End Interface
End Namespace
