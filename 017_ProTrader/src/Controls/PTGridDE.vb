Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.BandedGrid
Imports DevExpress.XtraGrid.Views.Grid.ViewInfo

Namespace Controls
    ''' <summary>
    ''' The grid control of the PTGridDEView family: it registers the custom banded view, keeps the
    ''' views' column auto width in step with its own width and shows the hover tooltip.
    ''' </summary>
    Public Class PTGridDE
        Inherits DevExpress.XtraGrid.GridControl

        Private ReadOnly m_toolTip As New ToolTip

        Public Sub New()
        End Sub

        Public Sub New(ByVal container As System.ComponentModel.IContainer)
            container.Add(Me)
        End Sub

        ''' <summary>
        ''' When False, columns keep their own widths and the grid scrolls; when True, they fill the
        ''' grid whenever they fit in it.
        ''' </summary>
        Public Property AllowColumnAutoSize As Boolean = True

        Protected Overrides Sub RegisterAvailableViewsCore(ByVal collection As DevExpress.XtraGrid.Registrator.InfoCollection)
            MyBase.RegisterAvailableViewsCore(collection)
            collection.Add(New PTGridDEBandedGridInfoRegistrator())
        End Sub

        Public Sub SetToolTip(ByVal text As String)
            If m_toolTip.GetToolTip(Me) = If(text, "") Then Exit Sub
            m_toolTip.SetToolTip(Me, text)
            For Each c As Control In Controls
                m_toolTip.SetToolTip(c, text)
            Next
        End Sub

        ''' <summary>
        ''' Auto width is on only while the visible columns fit: for a 400 px grid, columns of 150
        ''' and 200 fill it, while 300 and 200 keep their widths and scroll.
        ''' </summary>
        Public Sub SetColumnAutoWidthBasedOnGridWidth()
            For Each v As Object In ViewCollection
                Dim view As PTGridDEBandedGridViewBase = TryCast(v, PTGridDEBandedGridViewBase)
                If view Is Nothing Then Continue For
                Dim total As Integer = 0
                For Each col As GridColumn In view.VisibleColumns
                    Dim band As GridBand = TryCast(col, BandedGridColumn)?.OwnerBand
                    Do While band IsNot Nothing AndAlso band.Visible
                        band = band.ParentBand
                    Loop
                    If band Is Nothing Then total += col.Width
                Next
                view.OptionsView.ColumnAutoWidth = AllowColumnAutoSize AndAlso total <= ClientSize.Width
            Next
        End Sub

        Protected Overrides Sub OnSizeChanged(ByVal e As EventArgs)
            MyBase.OnSizeChanged(e)
            SetColumnAutoWidthBasedOnGridWidth()
        End Sub

        ''' <summary>Rows of the main view that are on screen.</summary>
        Public Function VisibleRowsCount() As Integer
            Dim vi As GridViewInfo = TryCast(MainView?.GetViewInfo(), GridViewInfo)
            Return If(vi Is Nothing, 0, vi.RowsInfo.Count)
        End Function

        ''' <summary>Sizes the grid to show the headers and every row of the main view.</summary>
        Public Sub BestFitHeight()
            Dim vi As GridViewInfo = TryCast(MainView?.GetViewInfo(), GridViewInfo)
            If vi IsNot Nothing Then Height = vi.CalcRealViewHeight(New Rectangle(0, 0, Width, Integer.MaxValue))
        End Sub

        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            If disposing Then m_toolTip.Dispose()
            MyBase.Dispose(disposing)
        End Sub
    End Class
End Namespace
