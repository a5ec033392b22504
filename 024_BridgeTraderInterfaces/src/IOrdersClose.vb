Namespace BridgeTraderInterfaces
    ''' <summary>
    ''' Set-level clerk, commission, order type and time in force, the same four fields that each
    ''' IOrderClose also carries.
    ''' </summary>
    Public Interface IOrdersClose
        Inherits IOrders
        Property ClerkOverride As String
        Property CommissionOverride As Double?
        Property OrderType As BridgeTraderOrderType
        Property TimeInForce As BridgeTraderTimeInForce
    End Interface
End Namespace
