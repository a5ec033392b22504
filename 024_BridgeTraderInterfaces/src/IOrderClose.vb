Namespace BridgeTraderInterfaces
    ''' <summary>
    ''' Quantity is Integer? here, unlike the plain Integer on IOrderOpen, so a close order can
    ''' leave it as Nothing. CommissionOverride and the price fields are also nullable.
    ''' </summary>
    Public Interface IOrderClose
        Inherits IOrder
        Property ClerkOverride As String
        Property CommissionOverride As Double?
        Property OpenTransactionNumber As String
        Property OrderType As BridgeTraderOrderType
        Property Quantity As Integer?
        Property RequestedPrice As Double?
        Property RequestedPriceTolerance As Double?
        Property TimeInForce As BridgeTraderTimeInForce
    End Interface
End Namespace
