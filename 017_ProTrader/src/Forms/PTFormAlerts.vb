' Shows the workspace's price alerts in a grid and lets the user add, edit or delete them from a
' context menu or by double-clicking a row. The constructor defines the grid columns once.
' CreateGridRows then merges the current alert list into the grid, keyed by alert id. OnLoadCore
' counts the instance, fills the grid through UpdateLanguage and subscribes to the alert list's
' OnChange event. FormClosed reverses the count and the subscription. The add and delete handlers
' never touch the grid: they change the workspace list, pass the whole list to the price alert
' manager, and the rows are rebuilt when OnChange fires.
#Region "Imports"
Imports ProTrader.Base
Imports ProTrader.Config
Imports ProTrader.Controls
Imports System.ComponentModel
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraGrid.Views.Base
#End Region

Namespace Forms
Partial Public Class PTFormAlerts
    Inherits ProTrader.Forms.PTForm
    ''' <summary>
    ''' Shared by every form of this class, so it counts open alert windows, not this form alone;
    ''' OnLoadCore adds one and FormClosed takes one away.
    ''' </summary>
    Public Shared instances As Integer = 0

    ''' <summary>
    ''' The columns must exist before any rows are merged, so CreateGridColumns runs straight after
    ''' InitializeComponent.
    ''' </summary>
    Public Sub New(ByVal LoadedByWorkspace As Boolean, ByVal dockableWindow As Boolean)
        MyBase.New(LoadedByWorkspace, dockableWindow)
        InitializeComponent()
        Me.CreateGridColumns()
    End Sub

    Protected Overrides ReadOnly Property DefaultTitle() As String
        Get
            Return mStrings.GetValue("title.alerts")
        End Get
    End Property

#Region "  Create Grid Columns "
    ''' <summary>
    ''' When mStrings is Nothing no columns are created at all. The "id" and "strike_precision"
    ''' columns are hidden (position -1). The visible positions are product 0, buy/sell 1, price 2,
    ''' expiry 4, option type 5, strike 6 and created 7. The two ResourceDisplayString columns hold
    ''' resource keys such as "lbl.order.buy", not display text.
    ''' </summary>
    Protected Sub CreateGridColumns()
        If Not (mStrings Is Nothing) Then
            Me.PtGridView.OptionsFilter.AllowFilterEditor = True
            Me.PtGridView.CreateDataColumn("id", GetType(System.String), Nothing, DevExpress.Utils.HorzAlignment.Far, ptGridColumnType.NotShownInGrid, ptGridFormatType.Normal, False, -1, DevExpress.Utils.FormatType.None, Nothing, -1, Nothing, Nothing, Nothing, Nothing)
            Me.PtGridView.CreateDataColumn("col.product", GetType(System.String), Nothing, DevExpress.Utils.HorzAlignment.Near, ptGridColumnType.Normal, ptGridFormatType.Normal, False, 0, DevExpress.Utils.FormatType.None, Nothing, -1, Nothing, Nothing, Nothing, Nothing)
            Me.PtGridView.CreateDataColumn("col.buy.or.sell", GetType(System.String), Nothing, DevExpress.Utils.HorzAlignment.Near, ptGridColumnType.Normal, ptGridFormatType.ResourceDisplayString, False, 1, DevExpress.Utils.FormatType.None, Nothing, -1, Nothing, Nothing, Nothing, Nothing)
            ' The price column names "col.product" in its arguments, so its price formatting is
            ' linked to the row's product.
            Me.PtGridView.CreateDataColumn("col.price", GetType(System.Decimal), Nothing, DevExpress.Utils.HorzAlignment.Far, ptGridColumnType.Normal, ptGridFormatType.ProductPriceString, False, 2, DevExpress.Utils.FormatType.None, Nothing, -1, Nothing, "col.product", Nothing, Nothing)
            Me.PtGridView.CreateDataColumn("col.option.type", GetType(System.String), Nothing, DevExpress.Utils.HorzAlignment.Near, ptGridColumnType.Normal, ptGridFormatType.ResourceDisplayString, False, 5, DevExpress.Utils.FormatType.None, Nothing, -1, Nothing, Nothing, Nothing, Nothing)
            Me.PtGridView.CreateDataColumn("col.expiry", GetType(System.DateTime), Nothing, DevExpress.Utils.HorzAlignment.Near, ptGridColumnType.Normal, ptGridFormatType.Normal, False, 4, DevExpress.Utils.FormatType.None, Nothing, -1, Nothing, Nothing, Nothing, Nothing)
            Me.PtGridView.CreateDataColumn("strike_precision", GetType(System.Object), Nothing, DevExpress.Utils.HorzAlignment.Far, ptGridColumnType.NotShownInGrid, ptGridFormatType.Normal, False, -1, DevExpress.Utils.FormatType.None, Nothing, -1, Nothing, Nothing, Nothing, Nothing)
            ' The strike column names the hidden "strike_precision" column, which CreateGridRows
            ' fills with each option's decimal places.
            Me.PtGridView.CreateDataColumn("col.strike", GetType(System.Decimal), Nothing, DevExpress.Utils.HorzAlignment.Near, ptGridColumnType.Normal, ptGridFormatType.StrikePriceString, False, 6, DevExpress.Utils.FormatType.None, Nothing, -1, Nothing, "strike_precision", Nothing, Nothing)
            Me.PtGridView.CreateDataColumn("col.date.created", GetType(System.DateTime), Nothing, DevExpress.Utils.HorzAlignment.Far, ptGridColumnType.Normal, ptGridFormatType.DateFormatWithShortDate, False, 7, DevExpress.Utils.FormatType.None, Nothing, -1, Nothing, Nothing, Nothing, Nothing)
            Me.PtGridView.CreateLayout(System.Windows.Forms.DockStyle.Fill, DevExpress.Utils.WordWrap.Wrap)
        End If
    End Sub
#End Region
#Region "  Create Grid Rows "
    ''' <summary>
    ''' Builds one update entry per id. The first loop adds an entry for every row already in the
    ''' grid, built from the row alone. The second loop overwrites the entries of ids still in the
    ''' workspace with a lookup/new-row pair. For example, with A and B in the grid and B and C in
    ''' the workspace, A keeps its row-only entry while B and C get pairs.
    ''' </summary>
    Public Sub CreateGridRows(bestfit As Boolean)
        ' #### seperate function ####
        Dim bulkLoadChange As New Dictionary(Of String, PTGridDEView.bulkMatchUpdateData)
        For count As Integer = 0 To MyClass.PtGridView.DataRowCount - 1
            Dim newGridRow As New PTGridRow
            newGridRow.Item("id") = MyClass.PtGridView.GetRowCellValue(count, "id").ToString
            ' The dictionary is keyed by id, so two rows or alerts with the same id collapse into
            ' one entry, and the last one written wins.
            bulkLoadChange(newGridRow.Item("id").ToString) = New PTGridDEView.bulkMatchUpdateData(newGridRow)
        Next

        ' #### end of seperate function ####
        For Each pa As PTPriceAlert In Main.workspace.priceAlerts.items
            ' This row carries only the id and is passed as the match key for the existing grid
            ' row.
            Dim lookup As New PTGridRow
            lookup.Item("id") = pa.alertID
            Dim newGridRow As New PTGridRow
            newGridRow.Item("id") = pa.alertID
            newGridRow.Item("col.product") = pa.productLongName
            ' Buy is the default label and is overwritten just below when the alert is a sell.
            newGridRow.Item("col.buy.or.sell") = "lbl.order.buy"
            newGridRow.Item("col.price") = pa.price
            newGridRow.Item("col.date.created") = pa.dateCreated
            If pa.isSell Then newGridRow.Item("col.buy.or.sell") = "lbl.order.sell"
            ' Strike, option type, expiry and precision are filled only for options; rows for
            ' other alerts leave these cells unset.
            If pa.isOption Then
                ' The decimal places depend on both product and expiry and go into the hidden
                ' column the strike column formats with.
                newGridRow.Item("strike_precision") = Models.Application.ApplicationModel.GetStrikeDecimalPlaces(pa.productLongName, pa.expiry)
                newGridRow.Item("col.strike") = pa.strike
                newGridRow.Item("col.option.type") = "lbl.order.type.call"
                If pa.isPut Then newGridRow.Item("col.option.type") = "lbl.order.type.put"
                newGridRow.Item("col.expiry") = pa.expiry
            End If
            bulkLoadChange(pa.alertID) = New PTGridDEView.bulkMatchUpdateData(lookup, newGridRow, True)
        Next
        ' UpdateLanguage passes True for bestfit, while change-driven refreshes pass False.
        PtGridView.MergeData(bulkLoadChange.Values.ToList(), bestfit)
    End Sub
#End Region

#Region "  Update Language "
    ''' <summary>
    ''' Rebuilds the rows as well as the menu texts, so resource-key cells are redrawn under the new
    ''' language. The base call runs last.
    ''' </summary>
    Public Overrides Sub UpdateLanguage()
        mLabelAbove = mStrings.GetValue("title.above")
        mLabelBelow = mStrings.GetValue("title.below")

        Me.CreateGridRows(True)
        Me.MenuItemAdd.Text = mStrings.GetValue("menu.add")
        Me.MenuItemDelete.Text = mStrings.GetValue("menu.delete")
        Me.MenuItemEdit.Text = mStrings.GetValue("menu.edit")
        MyBase.UpdateLanguage()
    End Sub
#End Region
#Region " Update Style "
    ''' <summary>
    ''' The base style is applied first, then the workspace grid style is put on the grid view.
    ''' </summary>
    Public Overrides Sub UpdateStyle()
        MyBase.UpdateStyle()
        Me.PtGridView.Style = Main.workspace.styles.grid
    End Sub
#End Region
#Region "  OnLoad "
    ''' <summary>
    ''' UpdateLanguage fills the grid here for the first time. The handler is attached afterwards,
    ''' so later list changes refresh the grid through WorkspacePriceAlerts_OnChange.
    ''' </summary>
    Protected Overrides Sub OnLoadCore()
        instances += 1
        Me.UpdateLanguage()
        AddHandler Main.workspace.priceAlerts.OnChange, AddressOf Me.WorkspacePriceAlerts_OnChange
        Me.PtGridView.ContextMenu = Me.ContextMenuGrid
    End Sub
#End Region
#Region " Private Functions & Subroutine "
    ' #############################################################################################################
    '                           PRIVATE FUNCTIONS & SUBROUTINES
    ' #############################################################################################################
#Region " Declarations "
    Private mWaveFile As New PTWaveFile
    ''' <summary>
    ''' Both labels are reloaded from resources on each UpdateLanguage call.
    ''' </summary>
    Private mLabelAbove As String
    Private mLabelBelow As String
#End Region
#Region "  Delete Price Alert "
    ''' <summary>
    ''' Integer.MinValue means the menu was opened away from any row, and the handler returns. The
    ''' Finally block still restores the cursor in that case.
    ''' </summary>
    Private Sub MenuItemDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItemDelete.Click
        Try
            Me.Cursor = Cursors.WaitCursor
            Dim rowHandle As Integer = Me.PtGridView.MenuShownForRowHandle
            If rowHandle = Integer.MinValue Then Exit Sub

            ' The view is used as a ColumnView so GetDataRow can read the hidden id of the clicked
            ' row.
            Dim row As DevExpress.XtraGrid.Views.Base.ColumnView = Me.PtGridView
            Dim alertID As String = row.GetDataRow(rowHandle).Item("id").ToString

            ' #### remove the price alert from the workspace ####
            Main.workspace.priceAlerts.Remove(alertID)

            ' #### update the service ####
            Main.ptApplication.priceAlertMger.Update(Main.workspace.priceAlerts.items)

        Catch ex As Exception
            Me.Cursor = Cursors.Default
            mMsgBox.ErrorMsg(ex)
        Finally
            Me.Cursor = Cursors.Default
        End Try
    End Sub
#End Region
#Region "  Edit Price Alert "
    ''' <summary>
    ''' Finds the alert by a linear search on its id. If no alert matches, Alert is never assigned
    ''' and the form is shown only when Alert is set. No FormClosing handler is attached here,
    ''' unlike in the add path, so this file neither re-adds the alert nor calls the manager after
    ''' an edit.
    ''' </summary>
    Private Sub MenuItemEdit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItemEdit.Click
        Try
            Me.Cursor = Cursors.WaitCursor
            Dim rowHandle As Integer = Me.PtGridView.MenuShownForRowHandle
            If rowHandle = Integer.MinValue Then Exit Sub
            Dim form As New PTFormAlert(False, False)
            Dim row As DevExpress.XtraGrid.Views.Base.ColumnView = Me.PtGridView
            Dim alertID As String = row.GetDataRow(rowHandle).Item("id").ToString

            For Each pa As PTPriceAlert In Main.workspace.priceAlerts.items
                If pa.alertID = alertID Then
                    form.Alert = pa

                    Exit For
                End If
            Next

            If Not form.Alert Is Nothing Then form.ShowNonModalOnTop()

        Catch ex As Exception
            Me.Cursor = Cursors.Default
            mMsgBox.ErrorMsg(ex)
        Finally
            Me.Cursor = Cursors.Default
        End Try
    End Sub
#End Region
#Region "  Add Price Alert "
    ''' <summary>
    ''' A new empty alert is handed to the dialog. Whether it is saved is decided in
    ''' OnPriceAlertDialogClosing, which is attached before the dialog opens.
    ''' </summary>
    Private Sub MenuItemAdd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItemAdd.Click
        Try
            Dim form As New PTFormAlert(False, False)
            form.Alert = New PTPriceAlert
            AddHandler form.FormClosing, AddressOf OnPriceAlertDialogClosing
            form.ShowNonModalOnTop()
        Catch ex As Exception
            mMsgBox.ErrorMsg(ex)
        Finally
            Me.Cursor = Cursors.Default
        End Try
    End Sub
#End Region

#Region "  On Price Alert Dialog Closing "
    ''' <summary>
    ''' Only a DialogResult of OK adds the alert and pushes the full list to the manager; any other
    ''' close discards it.
    ''' </summary>
    Private Sub OnPriceAlertDialogClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs)
        Try
            Dim form As PTFormAlert = CType(sender, PTFormAlert)

            ' #### if dialog result = ok , apply the change ####
            If form.DialogResult = DialogResult.OK Then
                Me.Cursor = Cursors.WaitCursor
                ' #### add the price alert to the workspace ####
                Main.workspace.priceAlerts.Add(form.Alert)
                ' #### update the service ####
                Main.ptApplication.priceAlertMger.Update(Main.workspace.priceAlerts.items)
            End If
        Catch ex As Exception
            mMsgBox.ErrorMsg(ex)
        Finally
            Me.Cursor = Cursors.Default
        End Try
    End Sub
#End Region
#Region "  Workspace Price Alerts On Change "
    ''' <summary>
    ''' Any exception from the refresh is caught and dropped, so it never reaches the code that
    ''' raised OnChange.
    ''' </summary>
    Private Sub WorkspacePriceAlerts_OnChange()
        Try
            Me.CreateGridRows(False)
        Catch ex As Exception
        End Try
    End Sub
#End Region
#Region "  Form Closed "
    ''' <summary>
    ''' Detaching the handler stops the workspace list from calling CreateGridRows on this closed
    ''' form and from holding a reference to it. Dispose is called after the counter and the
    ''' subscription are handled.
    ''' </summary>
    Private Sub PTFormAlerts_FormClosed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.FormClosed
        Try
            instances += -1
            RemoveHandler Main.workspace.priceAlerts.OnChange, AddressOf Me.WorkspacePriceAlerts_OnChange
            MyBase.Dispose()
        Catch ex As Exception
            mMsgBox.ErrorMsg(ex)
        End Try
    End Sub
#End Region
#Region "  Show Row Cell Menu "
    ''' <summary>
    ''' Edit and Delete are enabled only when the menu is over a row, which matches the
    ''' Integer.MinValue guard in their click handlers.
    ''' </summary>
    Private Sub PtGridView_ShowRowCellMenu(ByVal sender As Object, ByVal e As DevExpress.XtraGrid.Views.Grid.GridMenuEventArgs) Handles PtGridView.ShowRowCellMenu
        If PtGridView.MenuShownForRowHandle <> Integer.MinValue Then
            Me.MenuItemDelete.Enabled = True
            Me.MenuItemEdit.Enabled = True
        Else
            Me.MenuItemDelete.Enabled = False
            Me.MenuItemEdit.Enabled = False
        End If
    End Sub
#End Region
#Region "  Double Click Row Cell "
    ''' <summary>
    ''' Works like the Edit menu item, but reads the id from the clicked row passed in e. It does
    ''' not change the cursor and shows nothing when e.Row is Nothing.
    ''' </summary>
    Private Sub PtGridView_DoubleClickRowCell(ByVal sender As Object, ByVal e As PTGridDEBandedGridViewBase.rowCellClickArgs) Handles PtGridView.DoubleClickRowCell
        Try
            If Not e.Row Is Nothing Then
                Dim form As New PTFormAlert(False, False)
                Dim alertID As String = e.Row.Item("id").ToString
                For Each pa As PTPriceAlert In Main.workspace.priceAlerts.items
                    If pa.alertID = alertID Then
                        form.Alert = pa
                        Exit For
                    End If
                Next
                If Not form.Alert Is Nothing Then form.ShowNonModalOnTop()
            End If
        Catch ex As Exception
            mMsgBox.ErrorMsg(ex)
        End Try
    End Sub
#End Region
#End Region
End Class
End Namespace
