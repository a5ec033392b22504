Namespace BridgeTraderInterfaces
    ''' <summary>
    ''' Common fields of an opening order, inherited by both IOrderOpenSpot and IOrderOpenOption.
    ''' </summary>
    Public Interface IOrderOpen
        Inherits IOrder
        Property BuyIndicator As BridgeTraderBuyIndicator
        Property ClerkOverride As String
        Property CommissionOverride As Double?
        ''' <summary>
        ''' ContingentLimit and ContingentStop are separate IOrderContingent objects, each with its
        ''' own price and time in force.
        ''' </summary>
        Property ContingentLimit As IOrderContingent
        Property ContingentStop As IOrderContingent
        Property OrderType As BridgeTraderOrderType
        Property PersonNumber As String
        Property Quantity As Integer
        ''' <summary>
        ''' CommissionOverride, RequestedPrice, RequestedPriceTolerance and ContractSizeOverride are
        ''' nullable and can be Nothing. Quantity is a plain Integer and cannot.
        ''' </summary>
        Property RequestedPrice As Double?
        Property RequestedPriceTolerance As Double?
        Property Symbol As String
        Property TimeInForce As BridgeTraderTimeInForce
        Property ContractSizeOverride As Double?
    End Interface
End Namespace
