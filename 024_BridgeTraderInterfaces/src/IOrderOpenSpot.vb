Namespace BridgeTraderInterfaces
    ''' <summary>
    ''' Adds no members to IOrderOpen; only its type sets it apart from IOrderOpenOption.
    ''' </summary>
    Public Interface IOrderOpenSpot
        Inherits IOrderOpen
    End Interface
End Namespace
