Namespace FxBPricesInterfaces
    Public Interface IOptionQuoteRange
        Inherits IDisposable
        Property CacheTimeout_ms As Integer
        Property PercentageOutOfMoney As Double
        Property Size As Integer
        Property StrikeIncrement As Double
        Property StrikeIncrementPips As Double
        ''' <summary>
        ''' OverrideUnderlying is typed Object and OverrideDateOfOption is Date?, so both accept
        ''' Nothing.
        ''' </summary>
        Property OverrideUnderlying As Object
        Property OverrideDateOfOption As Date?
        ReadOnly Property AtTheMoneyIndex As Integer
        ReadOnly Property Count As Integer
        ReadOnly Property DateOfOption As Date
        Property ExpirationDate As Date
        ''' <summary>
        ''' The default Item returns one IOptionQuote per Integer index, alongside Count and
        ''' AtTheMoneyIndex. Deltas and Strikes expose whole arrays, while Delta and StrikePrice
        ''' read single entries by Integer index.
        ''' </summary>
        Default ReadOnly Property Item(Index As Integer) As IOptionQuote
        Property OptionType As fxbOptionType
        Property CalculateAllPriceTypes As Boolean
        Property Deltas As Double()
        Function Delta(Index As Integer) As Double
        Property Strikes As Double()
        Function StrikePrice(Index As Integer) As Double
        Property ExpirationTenor As String
        Property SetStrikeFromDelta As Boolean
        Property NoDataBehavior As NoDataHandlingMode
        Property UseSharedPriceDepthCache As Boolean
    End Interface
End Namespace
