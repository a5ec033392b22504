Namespace BridgeTraderInterfaces
    ''' <summary>
    ''' GetLiquidityProviders returns an untyped Hashtable. LiquidityProvider(lpID) returns one
    ''' lpRowStruct, and since it is a Structure the caller gets a copy.
    ''' </summary>
    Public Interface ILiquidityProviders
        Function GetLiquidityProviders() As Hashtable
        Function LiquidityProvider(ByVal lpID As Integer) As lpRowStruct
    End Interface
End Namespace
