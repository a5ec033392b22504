Namespace BridgeTraderInterfaces
    ''' <summary>
    ''' GroupNumber is a String here, while IBridgeTrader.GroupNumber is an Integer.
    ''' </summary>
    Public Interface IOrdersGroupClose
        Inherits IOrdersClose
        Property GroupNumber As String
    End Interface
End Namespace
