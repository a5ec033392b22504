Namespace BridgeTraderInterfaces
    ''' <summary>
    ''' Read-only summary for the product named by Product. Most figures come as a combined value
    ''' with Buy and Sell variants beside it, and nothing here can be set.
    ''' </summary>
    Public Interface IBTAccountProductSummary
        ReadOnly Property TotalOpenPremiumBuy As Double
        ReadOnly Property TotalOpenPremiumSell As Double
        ''' <summary>
        ''' Each combined total sits next to its Buy and Sell parts, but this interface does not say
        ''' how they are combined. Before relying on a sum or a difference, check the
        ''' implementation.
        ''' </summary>
        ReadOnly Property TotalOpenPremium As Double
        ReadOnly Property TotalOffsetPremiumBuy As Double
        ReadOnly Property TotalOffsetPremiumSell As Double
        ReadOnly Property TotalOffsetPremium As Double
        ReadOnly Property NetOffsetPremium As Double
        ReadOnly Property NetPremiumBuy As Double
        ReadOnly Property NetPremiumSell As Double
        ReadOnly Property NetOpenPremium As Double
        ReadOnly Property NetPremium As Double
        ''' <summary>
        ''' Quantities here are Double, while IBTPosition.Quantity is Long. Converting a summary
        ''' quantity back to a position quantity needs explicit rounding.
        ''' </summary>
        ReadOnly Property TotalQuantity As Double
        ReadOnly Property NetTotalQuantity As Double
        ReadOnly Property TotalQuantityBuy As Double
        ReadOnly Property TotalQuantitySell As Double
        ReadOnly Property AverageBuy As Double
        ReadOnly Property AverageSell As Double
        ReadOnly Property NetAverageFill As Double
        ReadOnly Property TotalOpenCostBuy As Double
        ReadOnly Property TotalOpenCostSell As Double
        ReadOnly Property TotalOpenCost As Double
        ReadOnly Property NetCost As Double
        ReadOnly Property NetPNL As Double
        ReadOnly Property NetPNLBuy As Double
        ReadOnly Property NetPNLSell As Double
        ReadOnly Property TotalUnrealizedValueBuy As Double
        ReadOnly Property TotalUnrealizedValueSell As Double
        ReadOnly Property NetUnrealizedValue As Double
        ''' <summary>
        ''' A Greek is chosen by a GreekValueTypes argument rather than having one property per
        ''' Greek. A new enum value therefore reaches both TotalGreek and AverageGreek without
        ''' changing this interface.
        ''' </summary>
        Function TotalGreek(ByVal greekType As GreekValueTypes) As Double
        Function AverageGreek(ByVal greekType As GreekValueTypes) As Double
        ReadOnly Property AverageStrike As Double
        ReadOnly Property AverageDaysToExpire As Double
        ReadOnly Property AverageOffsetVolatility As Double
        ReadOnly Property Product As String
        ReadOnly Property QuantityBuy As Double
        ReadOnly Property QuantitySell As Double
        ReadOnly Property Quantity As Double
        ReadOnly Property NetQuantity As Double
        ''' <summary>
        ''' A single TransactionType covers the whole summary, in contrast to the per-position
        ''' IBTPosition.TransactionType.
        ''' </summary>
        ReadOnly Property TransactionType As BridgeTraderTxnTypes
        ''' <summary>
        ''' BaseCurrency and OffsetExchangeRate go with the money figures above. On IBTOpenPosition,
        ''' OffsetExchangeRate is a method instead of a property.
        ''' </summary>
        ReadOnly Property BaseCurrency As String
        ReadOnly Property OffsetExchangeRate As Double
    End Interface
End Namespace
