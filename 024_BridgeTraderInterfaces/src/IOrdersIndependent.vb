Namespace BridgeTraderInterfaces
    ''' <summary>
    ''' Adds no members to IOrders; only its type sets it apart from the group order sets.
    ''' </summary>
    Public Interface IOrdersIndependent
        Inherits IOrders
    End Interface
End Namespace
