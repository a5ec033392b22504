Namespace FxBPricesInterfaces
    Public Interface ILPHedgeQuote
        ReadOnly Property Amount As Double
        ReadOnly Property AmountCurrency As String
        ReadOnly Property Delivery As Date
        ReadOnly Property HedgeTradeType As HedgeType
        ReadOnly Property Rate As Double
        ''' <summary>
        ''' This type comes from BridgeTraderInterfaces, where Buy is 0 and Sell is 1.
        ''' </summary>
        ReadOnly Property BuyIndicator As BridgeTraderInterfaces.BridgeTraderBuyIndicator
    End Interface
End Namespace
