' Handles mouse input for the banded view and keeps its hover state in MouseOverRowHandle and
' MouseOverColumnFieldName, where Integer.MinValue and "" mean no cell. OnMouseMove sets that
' state and repaints the affected rows, and OnClick acts only on the cell recorded there.
' Releasing the mouse on a band header sorts by that band's first column. A single press toggles a
' check box, a click opens a combo drop-down, and a click on a link cell raises a link event. The
' view's Resizing flag is set by band-edge presses and double-clicks, and OnMouseUp clears it.
' While it is set, hover tracking and header sorting are skipped. Each override calls the base
' handler last.
Option Explicit On
Imports System
Imports System.Windows.Forms
Imports DevExpress.Data
Imports DevExpress.Utils
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Drawing
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.BandedGrid
Imports DevExpress.XtraGrid.Views.BandedGrid.Handler
Imports DevExpress.XtraGrid.Views.BandedGrid.ViewInfo
Imports DevExpress.XtraGrid.Views.Grid.ViewInfo
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraGrid

Namespace Controls

  Public Class PTGridDEHandler
    Inherits BandedGridHandler

    ''' <summary>
    ''' The view must be a BandedGridView, because DirectCast throws for any other non-Nothing view.
    ''' </summary>
    Public Sub New(ByVal gridView As GridView)
      MyBase.New(DirectCast(gridView, BandedGridView))
    End Sub

    ''' <summary>
    ''' Returns the base view cast to the derived type, which gives access to members such as
    ''' Resizing, ShowingPopup and the hover fields.
    ''' </summary>
    Public Shadows ReadOnly Property View() As PTGridDEBandedGridViewBase
      Get
        Return DirectCast(MyBase.View, PTGridDEBandedGridViewBase)
      End Get
    End Property

    Protected Overrides Function OnMouseDown(ByVal ev As MouseEventArgs) As Boolean
      Dim hi As BandedGridHitInfo = View.CalcHitInfo(ev.Location)

      If hi.HitTest = BandedGridHitTest.BandEdge Then
        ' This stays True until OnMouseUp, so releasing the mouse after dragging a band edge does
        ' not also sort.
        View.Resizing = True
      ElseIf hi.HitTest = BandedGridHitTest.RowCell AndAlso TypeOf hi.Column.RealColumnEdit Is DevExpress.XtraEditors.Repository.RepositoryItemCheckEdit Then

        ' Focusing the clicked cell first makes ShowEditor open the editor on that cell, which
        ' lets a single press toggle the check box.
        View.FocusedColumn = hi.Column
        View.FocusedRowHandle = hi.RowHandle

        CType(View, GridView).ShowEditor()
        Dim e As DevExpress.XtraEditors.CheckEdit = CType(View.ActiveEditor, DevExpress.XtraEditors.CheckEdit)
        If Not e Is Nothing Then
          e.Toggle()
          ' The press is marked handled only after the active editor turned out to be a CheckEdit
          ' and was toggled.
          DXMouseEventArgs.GetMouseArgs(ev).Handled = True
        End If

      End If

      Return MyBase.OnMouseDown(ev)
    End Function
    Protected Overrides Sub OnMouseLeave(ByVal e As EventArgs)
      ' Hover state is kept while a popup is open, so the hovered row stays marked when focus
      ' moves into the popup.
      If Not View.ShowingPopup Then
        Dim rowHandle As Integer = View.MouseOverRowHandle
        View.MouseOverRowHandle = Integer.MinValue
        View.MouseOverColumnFieldName = ""
        View.RefreshRow(rowHandle)

        If Not View.GridControl Is Nothing AndAlso Not View.GridControl.ToolTipController Is Nothing Then
          View.GridControl.ToolTipController.HideHint()
        End If

      End If

      MyBase.OnMouseLeave(e)
    End Sub
    Protected Overrides Function OnMouseUp(ByVal ev As MouseEventArgs) As Boolean
      Dim hitInfo As BandedGridHitInfo = View.CalcHitInfo(ev.Location)

      ' Sorting happens only when the mouse is released inside the band panel and no band-edge
      ' resize is in progress.
      If hitInfo.InBandPanel And Not View.Resizing Then
        If Not hitInfo.Band Is Nothing AndAlso hitInfo.Band.Columns.Count > 0 Then

          'we reset sort on all the bands
          Dim aBand As GridBand
          For Each aBand In View.BandCollection.Values
            View.setBandSortImage(aBand, DevExpress.Data.ColumnSortOrder.None)
          Next

          'we flip the state
          Dim order As ColumnSortOrder = ColumnSortOrder.Ascending

          ' The direction toggles only from Ascending; for example, Ascending becomes Descending,
          ' while None or Descending becomes Ascending.
          If hitInfo.Band.Columns(0).SortOrder = ColumnSortOrder.Ascending Then
            order = ColumnSortOrder.Descending
          End If

          ' Clearing all sorting first leaves the band's first column as the only sort column,
          ' which matches the single sort image drawn after all images are reset.
          View.ClearSorting()
          hitInfo.Band.Columns(0).SortOrder = order
          View.setBandSortImage(hitInfo.Band, order)

        End If
      End If


      View.Resizing = False
      Return MyBase.OnMouseUp(ev)
    End Function

    Protected Overrides Function OnMouseMove(ByVal ev As MouseEventArgs) As Boolean


      If Not View.Resizing And Not View.ShowingPopup Then

        Dim oldMouseOverRowHandle As Integer = View.MouseOverRowHandle
        Dim hi As GridHitInfo = View.CalcHitInfo(ev.Location)

        ' The state updates only when the pointer enters a different cell. A change of column
        ' within the same row counts as well, because the field name is compared too.
        If hi.InRowCell AndAlso (View.MouseOverRowHandle <> hi.RowHandle Or hi.Column.FieldName <> View.MouseOverColumnFieldName) Then
          View.MouseOverRowHandle = hi.RowHandle
          View.MouseOverColumnFieldName = hi.Column.FieldName

          ' The old row is repainted unless nothing was hovered, and the new row is repainted only
          ' if it is a different row, so a same-row column change costs one refresh.
          If oldMouseOverRowHandle <> Integer.MinValue Then View.RefreshRow(oldMouseOverRowHandle)
          If oldMouseOverRowHandle <> View.MouseOverRowHandle Then View.RefreshRow(View.MouseOverRowHandle)
          Dim cellType As Object = View(View.MouseOverColumnFieldName, "cellType")

          If Not View.GridControl Is Nothing Then
            ' The hand cursor appears only for link-type cells with non-empty display text.
            ' OnClick uses the same test, so a hand cursor means the click will raise a link
            ' event.
            If Not cellType Is Nothing AndAlso (cellType = ptGridColumnType.HigherLowerColorStyleAndLink OrElse cellType = ptGridColumnType.Link) AndAlso View.GetRowCellDisplayText(View.MouseOverRowHandle, View.MouseOverColumnFieldName).Length > 0 Then
              View.GridControl.Cursor = Cursors.Hand
            Else
              View.GridControl.Cursor = Cursors.Default
            End If

            If Not View.GridControl.ToolTipController Is Nothing Then _
              View.GridControl.ToolTipController.HideHint()
          End If

          Dim arg As PTGridDEBandedGridViewBase.hoverRowCellArgs = New PTGridDEBandedGridViewBase.hoverRowCellArgs(hi.RowHandle, hi.Column)
          ' The hover event is raised once for each cell change, not on every mouse move.
          View.OnHoverRowCell(arg)

        ElseIf Not hi.InRowCell Then
          If hi.HitTest = BandedGridHitTest.Band OrElse hi.HitTest = GridHitTest.None OrElse hi.InFilterPanel OrElse hi.InColumnPanel OrElse hi.InGroupPanel Then
            ' Over band headers, empty space, and the filter, column or group panels, the grid's
            ' tooltip text is cleared.
            If Not View.GridControl Is Nothing Then _
              CType(View.GridControl, PTGridDE).SetToolTip("")
          End If

          If Not View.GridControl Is Nothing AndAlso Not View.GridControl.ToolTipController Is Nothing Then _
            View.GridControl.ToolTipController.HideHint()
          View.MouseOverRowHandle = Integer.MinValue
          View.MouseOverColumnFieldName = ""

          ' The previous row is repainted and the cursor reset only if a cell was hovered before,
          ' so repeated moves outside cells do no work.
          If oldMouseOverRowHandle <> Integer.MinValue And oldMouseOverRowHandle <> View.MouseOverRowHandle Then
            View.RefreshRow(oldMouseOverRowHandle)
            If Not View.GridControl Is Nothing Then _
              View.GridControl.Cursor = Cursors.Default
          End If

        End If

      End If


      Return MyBase.OnMouseMove(ev)
    End Function
    Protected Overrides Sub OnClick(ByVal ev As MouseEventArgs)

      ' The click relies on the hover state set by OnMouseMove, and it still checks the hit point
      ' for a row cell.
      If View.MouseOverColumnFieldName.Length > 0 And Not View.MouseOverRowHandle = Integer.MinValue Then
        Dim hi As BandedGridHitInfo = View.CalcHitInfo(ev.Location)
        If hi.InRowCell Then
          If TypeOf hi.Column.RealColumnEdit Is DevExpress.XtraEditors.Repository.RepositoryItemComboBox Then
            CType(View, GridView).ShowEditor()
            Dim combo As DevExpress.XtraEditors.ComboBoxEdit = TryCast(View.ActiveEditor, DevExpress.XtraEditors.ComboBoxEdit)
            If Not combo Is Nothing Then combo.ShowPopup()
          Else
            Dim cellType As Object = View(View.MouseOverColumnFieldName, "cellType")
            If (Not cellType Is Nothing AndAlso (cellType = ptGridColumnType.HigherLowerColorStyleAndLink OrElse cellType = ptGridColumnType.Link) AndAlso View.GetRowCellDisplayText(View.MouseOverRowHandle, View.MouseOverColumnFieldName).Length > 0) Then
              ' The link event is raised for the hovered row and the column looked up by the
              ' hovered field name.
              View.OnLinkedCellClicked(New LinkCellEventArgs(View.MouseOverRowHandle, View.Columns(View.MouseOverColumnFieldName)))
            End If
          End If

        End If
      End If

      MyBase.OnClick(ev)
    End Sub

    Protected Overrides Sub OnDoubleClick(ByVal ev As MouseEventArgs)
      Dim hi As BandedGridHitInfo = View.CalcHitInfo(ev.Location)

      If hi.HitTest = BandedGridHitTest.BandEdge Then
        If hi.Band.Columns.Count > 0 Then
          ' Setting Resizing here makes the following OnMouseUp skip the band-header sort.
          View.Resizing = True
          hi.Band.Columns(0).BestFit()
          ' The value -1 is stored under "customWidth" for the best-fitted column through the
          ' view's two-key indexer.
          View(hi.Band.Columns(0).FieldName, "customWidth") = -1
        End If
      ElseIf hi.HitTest = BandedGridHitTest.RowCell Then

        Dim arg As PTGridDEBandedGridViewBase.rowCellClickArgs = New PTGridDEBandedGridViewBase.rowCellClickArgs
        ' The double-click handler receives the underlying DataRow of the clicked row, not the row
        ' handle.
        arg.Row = View.GetDataRow(hi.RowHandle)
        View.OnDoubleClickRowCell(arg)

      End If

      MyBase.OnDoubleClick(ev)
    End Sub


  End Class
End Namespace
