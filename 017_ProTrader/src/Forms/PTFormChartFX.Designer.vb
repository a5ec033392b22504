Imports System.Windows.Forms
Imports ProTrader.Custom
Imports ChartFX.WinForms.Gauges
Imports ChartFX.WinForms.Maps
Imports Telerik.WinControls
Imports Microsoft.Web.WebView2.WinForms
Imports Telerik.WinControls.Primitives
Imports Telerik.WinControls.Enumerations
Imports Telerik.WinControls.UI

Namespace Forms
Partial Public Class PTFormChartFX
    Inherits PTFormPrices

    Friend WithEvents StudiesBollingerBandsMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents StudiesEnvelopeMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents StudiesMovingAveragesMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents StudiesMovingAverages10MenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents StudiesMovingAverage50MenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents StudiesMovingAverage200MenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents StudiesMAConvergengeDivergenceMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents StudiesRelativeStrengthIndexMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents StudiesAverageTrueRangeMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents StudiesCommodityChannelIndexMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents StudiesDetrendedPriceOscillatorMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents StudiesMassIndexMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents StudiesMomentumMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents StudiesPercentualRateOfChangeMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents StudiesPerformanceMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents StudiesRateOfChangeMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents StudiesStandardDeviationMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents StudiesStochasticsMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents StudiesTRIXMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents StudiesVerticalHorizontalFilterMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents StudiesVolatilityChaikinsMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents StudiesWilliamsRMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents DrawingFeaturesMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents DrawingFeaturesGannFanMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents DrawingFeaturesFibonacciArcsMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents DrawingFeaturesFibonacciFanMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents DrawingFeaturesFibonacciRetracementsMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents DrawingFeaturesFibonacciTimeZonesMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents DrawingFeaturesMidpointTironeMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents DrawingFeaturesMeanTironeMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents DrawingFeaturesSpeedResistanceLinesMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents DrawingFeaturesQuadrantLinesMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents DrawingFeaturesTrendLineMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator3 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents DrawingFeaturesRemoveAllMenuItem As System.Windows.Forms.ToolStripMenuItem
End Class
End Namespace
