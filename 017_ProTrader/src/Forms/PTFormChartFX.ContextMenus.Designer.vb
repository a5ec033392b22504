Namespace Forms
Partial Class PTFormChartFX
    Inherits ProTrader.Forms.PTFormPrices

    Friend WithEvents ContextMenuStudiesPercentualRateOfChange As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ContextMenuStudiesPerformance As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ContextMenuStudiesRateOfChange As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ContextMenuStudiesStandardDeviation As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ContextMenuStudiesStochastics As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ContextMenuStudiesTRIX As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ContextMenuStudiesVerticalHorizontalFilter As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ContextMenuStudiesVolatilityChaikins As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ContextMenuStudiesWilliamsR As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ContextMenuDrawingFeatures As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ContextMenuDrawingFeaturesGannFan As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ContextMenuDrawingFeaturesFibonacciArcs As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ContextMenuDrawingFeaturesFibonacciFan As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ContextMenuDrawingFeaturesFibonacciRetracements As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ContextMenuDrawingFeaturesFibonacciTimeZones As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator11 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ContextMenuDrawingFeaturesMidpointTirone As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ContextMenuDrawingFeaturesMeanTirone As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator12 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ContextMenuDrawingFeaturesSpeedResistanceLines As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ContextMenuDrawingFeaturesQuadrantLines As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ContextMenuDrawingFeaturesTrendLine As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator13 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ContextMenuDrawingFeaturesRemoveAll As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents PTChartFXCustomGridlineContextMenuStrip As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents ContextMenuCloseOpenposition As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ContextMenuChangePendingPosition As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ChartFXChart As ProTrader.Controls.PTChartFX
End Class
End Namespace
