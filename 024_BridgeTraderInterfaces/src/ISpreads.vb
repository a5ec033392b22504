Namespace BridgeTraderInterfaces
    ''' <summary>
    ''' Increments are looked up per account and symbol, with separate values for spot and option
    ''' and for bid and ask. ExportSingleXML returns one account's spreads as an XML string.
    ''' </summary>
    Public Interface ISpreads
        Function ExportSingleXML(ByVal AccountNumber As String) As String
        Function SpotBidIncrement(AccountNumber As String, Symbol As String) As Double
        Function SpotAskIncrement(AccountNumber As String, Symbol As String) As Double
        Function OptionBidIncrement(AccountNumber As String, Symbol As String) As Double
        Function OptionAskIncrement(AccountNumber As String, Symbol As String) As Double
    End Interface
End Namespace
