Namespace BridgeTraderInterfaces
    ''' <summary>
    ''' GroupNumber is a String here, while IBridgeTrader.GroupNumber is an Integer.
    ''' </summary>
    Public Interface IOrdersGroupOpen
        Inherits IOrders
        Property GroupNumber As String
    End Interface
End Namespace
