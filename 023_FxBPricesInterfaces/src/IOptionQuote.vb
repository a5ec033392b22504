Namespace FxBPricesInterfaces
    Public Interface IOptionQuote
        ReadOnly Property SymbolObject As ISymbol
        ReadOnly Property Symbol As String
        ReadOnly Property SymbolLongName As String
        Property ExpirationTenor As String
        ''' <summary>
        ''' GreekDataRaw and GreekData each come in two overloads, with and without a
        ''' PriceValueTypes argument. OptionCalcData and Status follow the same pattern.
        ''' </summary>
        Function GreekDataRaw(ByVal greekType As GreekValueTypes, ByVal priceType As PriceValueTypes) As Double
        Function GreekDataRaw(ByVal greekType As GreekValueTypes) As Double
        Function GreekData(ByVal greekType As GreekValueTypes, ByVal priceType As PriceValueTypes) As Double
        Function GreekData(ByVal greekType As GreekValueTypes) As Double
        Function UnderlyingValue(ByVal priceType As PriceValueTypes) As Double
        Function ForwardRate(priceType As PriceValueTypes) As Double
        Function SpotIntrinsicValue(ByVal priceType As PriceValueTypes) As Double
        Function PriceData(ByVal priceType As PriceValueTypes) As Double
        Function PriceDataUnrounded(ByVal priceType As PriceValueTypes) As Double
        Property CacheTimeout_ms As Integer
        Property CalculateAllPriceTypes As Boolean
        ''' <summary>
        ''' CalcData takes the same CalcValueTypes keys as IPrices.CalcData.
        ''' </summary>
        Function CalcData(ByVal calcType As CalcValueTypes) As Double
        Function OptionCalcData(ByVal optCalcType As OptionCalcValueTypes, ByVal priceType As PriceValueTypes) As Double
        Function OptionCalcData(ByVal optCalcType As OptionCalcValueTypes) As Double
        Function Status() As PriceDataStatus
        Function Status(ByVal priceType As PriceValueTypes) As PriceDataStatus
        Property OptionType As fxbOptionType
        Property StrikePrice As Double
        ''' <summary>
        ''' SetStrikeFromDelta is a Sub taking a delta, beside separate settable StrikePrice and
        ''' Delta properties. On IOptionQuoteRange, a Boolean property has the same name.
        ''' </summary>
        Sub SetStrikeFromDelta(ByVal delta As Double)
        Property Delta As Double
        ''' <summary>
        ''' DateOfOption, DeliveryDate and SettlementDate are read-only, while ExpirationDate and
        ''' CutTime can be set.
        ''' </summary>
        ReadOnly Property DateOfOption As DateTime
        ReadOnly Property DeliveryDate As DateTime
        ReadOnly Property SettlementDate As DateTime
        Property CutTime As TimeSpan
        Property ExpirationDate As DateTime
        ReadOnly Property DaysToExpire As Double
        ''' <summary>
        ''' DaysToExpire is a Double, and DaysToExpireWhole is a Long.
        ''' </summary>
        ReadOnly Property DaysToExpireWhole As Long
    End Interface
End Namespace
