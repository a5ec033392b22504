Namespace BridgeTraderInterfaces
    ''' <summary>
    ''' Base of the open, close, cancel and multileg order interfaces. ExtraData is read-only, so
    ''' callers add entries to the existing dictionary instead of replacing it.
    ''' </summary>
    Public Interface IOrder
        ReadOnly Property ExtraData As Dictionary(Of String, String)
        ReadOnly Property ExecutionResult As IOrderResult
        Property ClientOrderID As String
    End Interface
End Namespace
