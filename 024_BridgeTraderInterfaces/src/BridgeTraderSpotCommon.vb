Namespace BridgeTraderInterfaces
    ''' <summary>
    ''' NotInheritable and holds only constants. Each code is a String, so it does not compare to
    ''' BridgeTraderOrderType values without conversion.
    ''' </summary>
    Public NotInheritable Class BridgeTraderSpotCommon
        Public Const spotLimit As String = "4"
        Public Const spotStop As String = "5"
        Public Const optionLimit As String = "7"
        Public Const optionTakeProfit As String = "2"
        Public Const spotTakeProfit As String = "3"
        Public Const optionMarketIfTouched As String = "6"
    End Class
End Namespace
