Namespace BridgeTraderInterfaces
    ''' <summary>
    ''' Language and Country are settable Strings, matching the two arguments of
    ''' IBridgeTrader.SetLocale.
    ''' </summary>
    Public Interface IBridgeTraderLocale
        Property Country As String
        Property Language As String
    End Interface
End Namespace
