Namespace BridgeTraderInterfaces
    Public Interface IOrderOpenOption
        Inherits IOrderOpen
        Property OptionType As BridgeTraderOptionType
        Property Strike As Double
        Property ExpireDate As Date
        ''' <summary>
        ''' ExpireCuttime is a String here, while IBTConnector.AccountOptionQuote takes its cut time
        ''' as Nullable(Of TimeSpan).
        ''' </summary>
        Property ExpireCuttime As String
        Property Delta As Double
        Property Volatility As Double
        Property HedgeType As HedgeType
        Property HedgeAmount As Integer
        Property HedgeRate As Double
        ''' <summary>
        ''' HedgeResult is a read-only slot kept apart from the ExecutionResult inherited from
        ''' IOrder, so this order type exposes two results.
        ''' </summary>
        ReadOnly Property HedgeResult As IOrderResult
        Property Strategy As OptionStrategies
        Property Barrier As Double
    End Interface
End Namespace
