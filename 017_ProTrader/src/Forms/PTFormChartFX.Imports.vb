#Region "Imports"

Imports System.Windows.Forms.DataVisualization.Charting
Imports System.Windows.Forms.DataVisualization

Imports ProTrader.Utils

Imports Telerik.WinControls
Imports Telerik.WinControls.UI
Imports Telerik.WinControls.UI.Docking
Imports System.Data.SqlClient
Imports ChartFX.WinForms
Imports ProTrader.EvtaTro.Prices
Imports EvtaTro.Tools.OptionCalculator
Imports System.Windows
Imports EvtaTro.Tools.MarginCalculator
Imports DevExpress.XtraGrid.Columns
Imports ChartFX.WinForms.DataEngine
Imports ChartFX.WinForms.Compatibility

Imports DevExpress.XtraBars
Imports PTStrings

#End Region

Namespace Forms
    Partial Public Class PTFormChartFX
        Inherits PTFormPrices

#Region "oControls"


#End Region
    End Class
End Namespace
