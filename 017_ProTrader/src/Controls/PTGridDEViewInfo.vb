' Calculates the banded view's layout with rows 3 pixels taller than the base minimum. When
' AutoSynchronizeDetailsLayout is on and the view has a parent view, each band and column is
' widened or narrowed so that its right edge lines up with its counterpart in the parent. Bands
' are matched by name and columns by visible index. The running lastLeft is corrected by the
' change in width, so the items laid out after it shift to follow.
Option Explicit On
Imports DevExpress.XtraGrid.Views.BandedGrid.ViewInfo
Imports DevExpress.Utils.Drawing
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.Utils
Imports DevExpress.XtraGrid.Views.Grid.ViewInfo
Imports DevExpress.XtraGrid.Views.Base.ViewInfo
Imports DevExpress.XtraGrid.Views.Grid.Drawing
Imports DevExpress.XtraGrid.Views.BandedGrid
Imports DevExpress.XtraGrid.Drawing


Namespace Controls
  Public Class PTGridDEViewInfo
    Inherits BandedGridViewInfo

    Public Sub New(ByVal gridView As DevExpress.XtraGrid.Views.Grid.GridView)
      MyBase.New(DirectCast(gridView, BandedGridView))
    End Sub

    Protected Overrides Function CalcMinRowHeight() As Integer
      Return MyBase.CalcMinRowHeight() + 3
    End Function

    Public Shadows ReadOnly Property View() As PTGridDEBandedGridViewBase
      Get
        Return DirectCast(MyBase.View, PTGridDEBandedGridViewBase)
      End Get
    End Property

    Protected Overrides Sub CalcBandInfo(ByVal bi As DevExpress.XtraGrid.Drawing.GridBandInfoArgs, ByRef lastLeft As Integer, ByVal rows As Integer, ByVal posInfo As BandedGridViewInfo.BandPositionInfo)
      MyBase.CalcBandInfo(bi, lastLeft, rows, posInfo)


      ' Empty filler and behind columns are left at their base bounds; only real bands are
      ' aligned.
      If Not bi.Type = GridColumnInfoType.EmptyColumn AndAlso Not bi.Type = GridColumnInfoType.BehindColumn AndAlso View.OptionsView.AutoSynchronizeDetailsLayout Then
        Dim parentView As BandedGridView = TryCast(View.ParentView, BandedGridView)
        If Not parentView Is Nothing Then
          Dim vi As BandedGridViewInfo = CType(parentView.GetViewInfo(), BandedGridViewInfo)
          If Not vi Is Nothing Then
            Dim bandsInfo As GridBandInfoCollection = CType(vi.BandsInfo, GridBandInfoCollection)
            If Not bandsInfo Is Nothing Then
              ' The parent band is found through the band with this band's name, and its layout
              ' info is read from the parent's already-calculated band info.
              Dim pbi As GridBandInfoArgs = bandsInfo(parentView.Bands(bi.Band.Name))
              If Not pbi Is Nothing Then
                ' Example: a child band at Left 20 with width 80, under a parent band at Left 0
                ' with width 120, gets width 120 − 20 + 0 = 100. Its right edge then sits at 120
                ' like the parent's, and lastLeft grows by 20.
                lastLeft -= bi.Bounds.Width
                bi.Bounds = New System.Drawing.Rectangle(bi.Bounds.Location, New Size(pbi.Bounds.Width - bi.Bounds.Left + pbi.Bounds.Left, bi.Bounds.Height))
                ' The band's inner element bounds are recalculated after the outer rectangle
                ' changes.
                Painter.ElementsPainter.Band.CalcObjectBounds(bi)
                lastLeft += bi.Bounds.Width
              End If
            End If
          End If
        End If
      End If
    End Sub
    Protected Overrides Sub CalcColumnInfo(ByVal ci As DevExpress.XtraGrid.Drawing.GridColumnInfoArgs, ByRef lastLeft As Integer)
      MyBase.CalcColumnInfo(ci, lastLeft)

      If Not ci.Type = GridColumnInfoType.EmptyColumn AndAlso Not ci.Type = GridColumnInfoType.BehindColumn AndAlso View.OptionsView.AutoSynchronizeDetailsLayout Then
        Dim parentView As DevExpress.XtraGrid.Views.Grid.GridView = TryCast(View.ParentView, DevExpress.XtraGrid.Views.Grid.GridView)
        If Not parentView Is Nothing Then
          Dim vi As GridColumnsInfo = CType(parentView.GetViewInfo(), GridViewInfo).ColumnsInfo
          ' Alignment happens only when the parent lays out a column at this column's visible
          ' index.
          If vi.ColumnsCount > ci.Column.VisibleIndex Then
            Dim pci As GridColumnInfoArgs = vi(parentView.VisibleColumns(ci.Column.VisibleIndex))
            If Not pci Is Nothing Then
              lastLeft -= ci.Bounds.Width
              ' The same right-edge formula as for bands is used, taking the parent column's Left
              ' plus Width as the target edge.
              ci.Bounds = New System.Drawing.Rectangle(ci.Bounds.Location, New Size(pci.Bounds.Width - ci.Bounds.Left + pci.Bounds.Left, ci.Bounds.Height))
              Painter.ElementsPainter.Column.CalcObjectBounds(ci)
              lastLeft += ci.Bounds.Width
            End If
          End If
        End If
      End If
    End Sub
  End Class


End Namespace
