Namespace FxBPricesInterfaces
    Public Interface ILPOptionQuote
        ''' <summary>
        ''' The Date? and Double? members may be Nothing, so check HasValue or use GetValueOrDefault
        ''' before reading them. Tradeable, premium and volatility are plain value types and cannot
        ''' be Nothing.
        ''' </summary>
        ReadOnly Property DeliveryDate As Date?
        ReadOnly Property Delta As Double?
        ReadOnly Property Maturity As String
        ReadOnly Property midPremium As Double?
        ReadOnly Property PremiumCurrency As String
        ReadOnly Property PremiumDate As Date?
        ReadOnly Property QuoteID As String
        ReadOnly Property QuoteReqID As String
        ReadOnly Property Strike As Double?
        ReadOnly Property Symbol As String
        ReadOnly Property Tradeable As Boolean
        ReadOnly Property TradeDate As Date?
        ReadOnly Property TradingSessionID As String
        ReadOnly Property validUntil As Date?
        ReadOnly Property hedge As ILPHedgeQuote
        ReadOnly Property premium As Double
        ''' <summary>
        ''' priceType is a PriceValueTypes value, where Bid is 0 and Ask/Offer is 1.
        ''' </summary>
        ReadOnly Property priceType As PriceValueTypes
        ReadOnly Property volatility As Double
    End Interface
End Namespace
