Namespace BridgeTraderInterfaces
    ''' <summary>
    ''' Does not inherit IOrder. It is attached to IOrderOpen as ContingentLimit or ContingentStop
    ''' and holds only a price and a time in force.
    ''' </summary>
    Public Interface IOrderContingent
        Property RequestedPrice As Double?
        Property TimeInForce As BridgeTraderTimeInForce
    End Interface
End Namespace
