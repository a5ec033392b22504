Namespace BridgeTraderInterfaces
    ''' <summary>
    ''' One leg of an IOrderOpenOptionMultileg. Each leg has its own buy indicator, expiry, strike,
    ''' quantity and read-only ExecutionResult.
    ''' </summary>
    Public Interface IOrderOptionLeg
        Property BuyIndicator As BridgeTraderBuyIndicator
        Property Delta As Double
        ReadOnly Property ExecutionResult As IOrderResult
        Property ExpireDate As DateTime
        Property ExpireCuttime As String
        ''' <summary>
        ''' LegID is read-only, so callers cannot set it through this interface.
        ''' </summary>
        ReadOnly Property LegID As Integer
        Property OptionType As BridgeTraderOptionType
        Property Quantity As Integer
        Property RequestedPrice As Double?
        Property Strike As Double
        Property Volatility As Double
    End Interface
End Namespace
