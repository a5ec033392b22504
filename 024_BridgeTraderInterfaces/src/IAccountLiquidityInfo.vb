Namespace BridgeTraderInterfaces
    ''' <summary>
    ''' All eight members are read-only. MarginPercentApplicable is a Boolean beside MarginPercent,
    ''' and the two deficit flags are separate Booleans.
    ''' </summary>
    Public Interface IAccountLiquidityInfo
        ReadOnly Property DayCashPNL As Double
        ReadOnly Property OptionValue As Double
        ReadOnly Property NetLiquidity As Double
        ReadOnly Property MarginPercentApplicable As Boolean
        ReadOnly Property MarginPercent As Double
        ReadOnly Property MarginUtilizationPercent As Double
        ReadOnly Property InMarginDeficit As Boolean
        ReadOnly Property InMaintMarginDeficit As Boolean
    End Interface
End Namespace
