Namespace BridgeTraderInterfaces
    ''' <summary>
    ''' Extends IBTPosition, so every inherited position field stays available alongside the
    ''' open-position figures added here.
    ''' </summary>
    Public Interface IBTOpenPosition
        Inherits IBTPosition
        ReadOnly Property Offset As Double
        ReadOnly Property Net As Double
        ReadOnly Property DayCashPnL As Double
        ReadOnly Property OptionQuote As IOptionQuote
        ''' <summary>
        ''' RolloverContribution is the only member added by this interface that callers can set;
        ''' all others are read-only or computed by methods.
        ''' </summary>
        Property RolloverContribution As Double
        ReadOnly Property Value As Double
        Function GreekData(ByVal greekType As GreekValueTypes) As Double
        ''' <summary>
        ''' Takes an IOrderQuote argument in place of the position's own OptionQuote, so a Greek can
        ''' be evaluated against a quote the caller supplies.
        ''' </summary>
        Function HypotheticalGreekData(ByVal greekType As GreekValueTypes, ByVal OptionQuote As IOptionQuote) As Double
        Function OffsetExchangeRate() As Double
        Function HypotheticalPnL(ByVal OffsetValue As Double) As Double
    End Interface
End Namespace
