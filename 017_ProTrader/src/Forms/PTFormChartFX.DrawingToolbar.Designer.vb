Namespace Forms
Partial Public Class PTFormChartFX
    Inherits PTFormPrices

    Friend WithEvents DrawingFeaturesToolStripDropDownButton As ToolStripDropDownButton
#Region "TOOLBAR DRAWING FEATURES GANN FAN MENU"
    Friend WithEvents ToolbarDrawingFeaturesGannFanMenu As ToolStripMenuItem
#End Region
#Region "TOOLBAR DRAWING FEATURES FIBONACCI ARCS MENU"
    Friend WithEvents ToolbarDrawingFeaturesFibonacciArcsMenu As ToolStripMenuItem
#End Region
#Region "TOOLBAR DRAWING FEATURES FIBONACCI FAN MENU"
    Friend WithEvents ToolbarDrawingFeaturesFibonacciFanMenu As ToolStripMenuItem
#End Region
#Region "TOOLBAR DRAWING FEATURES FIBONACCI RETRACEMENTS MENU"
    Friend WithEvents ToolbarDrawingFeaturesFibonacciRetracementsMenu As ToolStripMenuItem
#End Region
#Region "TOOLBAR DRAWING FEATURES FIBONACCI TIME ZONES MENU"
    Friend WithEvents ToolbarDrawingFeaturesFibonacciTimeZonesMenu As ToolStripMenuItem
#End Region
    Friend WithEvents ToolStripSeparator7 As ToolStripSeparator
#Region "TOOLBAR DRAWING FEATURES MIDPOINT TIRONE MENU"
    Friend WithEvents ToolbarDrawingFeaturesMidpointTironeMenu As ToolStripMenuItem
#End Region
#Region "TOOLBAR DRAWING FEATURES MEAN TIRONE MENU"
    Friend WithEvents ToolbarDrawingFeaturesMeanTironeMenu As ToolStripMenuItem
#End Region
    Friend WithEvents ToolStripSeparator8 As ToolStripSeparator
#Region "TOOLBAR DRAWING FEATURES SPEED RESISTANCE LINES MENU"
    Friend WithEvents ToolbarDrawingFeaturesSpeedResistanceLinesMenu As ToolStripMenuItem
#End Region
#Region "TOOLBAR DRAWING FEATURES QUADRANT LINES MENU"
    Friend WithEvents ToolbarDrawingFeaturesQuadrantLinesMenu As ToolStripMenuItem
#End Region
#Region "TOOLBAR DRAWING FEATURES TREND LINE MENU"
    Friend WithEvents ToolbarDrawingFeaturesTrendLineMenu As ToolStripMenuItem
#End Region
    Friend WithEvents ToolStripSeparator9 As ToolStripSeparator
#Region "TOOLBAR DRAWING FEATURES REMOVE ALL MENU"
    Friend WithEvents ToolbarDrawingFeaturesRemoveAllMenu As ToolStripMenuItem
#End Region
    Friend WithEvents ToolStripSeparator10 As ToolStripSeparator
    Friend WithEvents StudiesMAConvergengeDivergenceToolbarMenuItem As ToolStripMenuItem
    Friend WithEvents PTChartFXContextMenuStrip As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents ContextMenuPlaceSpotMarketOrder As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ContextMenuPlaceSpotLimitOrder As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ContextMenuPlaceOptionOrder As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ContextMenuLegendBox As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ContextMenuShowOpenPositionsPendingOrders As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ContextMenuDataGrid As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ContextMenuStudies As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ContextMenuStudiesBollingerBands As ToolStripMenuItem
    Friend WithEvents ContextMenuStudiesEnvelope As ToolStripMenuItem
    Friend WithEvents ContextMenuStudiesMovingAverages As ToolStripMenuItem
    Friend WithEvents ContextMenuStudiesMovingAverage10 As ToolStripMenuItem
    Friend WithEvents ContextMenuStudiesMovingAverage50 As ToolStripMenuItem
    Friend WithEvents ContextMenuStudiesMovingAverage200 As ToolStripMenuItem
    Friend WithEvents ContextMenuStudiesMAConvergenceDivergence As ToolStripMenuItem
    Friend WithEvents ContextMenuStudiesRelativeStrengthIndex As ToolStripMenuItem
    Friend WithEvents ContextMenuStudiesAverageTrueRange As ToolStripMenuItem
    Friend WithEvents ContextMenuStudiesCommodityChannelIndex As ToolStripMenuItem
    Friend WithEvents ContextMenuStudiesDetrendedPriceOscillator As ToolStripMenuItem
    Friend WithEvents ContextMenuStudiesMassIndex As ToolStripMenuItem
    Friend WithEvents ContextMenuStudiesMomentum As ToolStripMenuItem
End Class
End Namespace
