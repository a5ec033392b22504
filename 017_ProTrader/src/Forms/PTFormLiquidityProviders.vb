' Lists the liquidity providers held by the remoting client in a grid, with one row per provider
' keyed by a hidden LPID column and showing its localized name, type, connection status and route
' status. Columns are built when the form is constructed. OnLoadCore fills the rows, adds two
' context menu items identified by their Tag strings, and subscribes to the configuration update
' event, which refills the rows. Each menu and click handler reads the clicked row's LPID and
' searches the client's hashtable for the matching lpRowStruct. Hidden service_ready and
' dealer_enabled columns drive the cell colouring.
Option Explicit On 
Option Strict On
Imports ProTrader.Controls
Imports ProTrader.Main
Imports ProTrader.Base
Imports BridgeTraderInterfaces
Imports Models.Application
Imports DevExpress.Utils
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.Grid
Imports System.ComponentModel
Imports System.Drawing
Imports System.Windows.Forms
Imports ProTrader.CustomEventArgs
Imports System.Collections.Generic
Imports System.Linq

Namespace Forms
Public Class PTFormLiquidityProviders
    Inherits PTForm

    ''' <summary>
    ''' Reference to the client's provider hashtable, reassigned on every InitializeTheRows and read
    ''' by getLP; it is Nothing until rows are first loaded.
    ''' </summary>
    Private m_hashLPs As Hashtable

    ''' <summary>
    ''' Created in OnLoadCore; ShowRowCellMenu finds these items by their Tag text rather than
    ''' through these fields.
    ''' </summary>
    Private mMenuEnable As MenuItem
    Private mMenuShowConfiguration As MenuItem

    ''' <summary>
    ''' Columns are created after InitializeComponent because the grid view must already exist.
    ''' </summary>
    Public Sub New(LoadedByWorkspace As Boolean, dockableWindow As Boolean)
        MyBase.New(LoadedByWorkspace, dockableWindow)
        ' This call is required by the Windows Form Designer.
        Me.InitializeComponent()
        DoOnCreate()
    End Sub
    Public Sub New()
        Me.InitializeComponent()
        DoOnCreate()
    End Sub

    Public Overrides Sub UpdateStyle()
        MyBase.UpdateStyle()
        PtGridView.Style = ProTrader.Main.Main.workspace.styles.grid
    End Sub

    Private Sub CreateGridColumns()
        ' Without the string table no columns are made, and UpdateRow would also fail because it
        ' localizes its texts through mStrings.
        If mStrings Is Nothing Then
            Exit Sub
        End If

        ' Initialize the grid
        PtGridView.OptionsFilter.AllowFilterEditor = True
        ' LPID is the hidden key that every lookup and the row matching in InitializeTheRows
        ' depend on.
        PtGridView.CreateDataColumn("LPID", GetType(Integer), Nothing, HorzAlignment.Far, ptGridColumnType.NotShownInGrid, ptGridFormatType.Normal, False)
        PtGridView.CreateDataColumn("col.lp.name", GetType(String), Nothing, HorzAlignment.Center, ptGridColumnType.Normal, ptGridFormatType.Normal, False)

        '2018-02-05 Added the type FIX/API
        PtGridView.CreateDataColumn("col.lp.type", GetType(String), Nothing, HorzAlignment.Center, ptGridColumnType.Normal, ptGridFormatType.Normal, False)

        ' Added to provide information on routes.
        PtGridView.CreateDataColumn("col.lp.connection.status", GetType(String), Nothing, HorzAlignment.Center, ptGridColumnType.Normal, ptGridFormatType.Normal, False)
        PtGridView.CreateDataColumn("col.lp.route.status", GetType(String), Nothing, HorzAlignment.Center, ptGridColumnType.Normal, ptGridFormatType.Normal, False)
        ' Raw 0/1 copies of the flags are kept so CustomDrawCell can test numbers instead of
        ' localized status text.
        PtGridView.CreateDataColumn("service_ready", GetType(Integer), Nothing, HorzAlignment.Far, ptGridColumnType.NotShownInGrid, ptGridFormatType.Normal, False)
        PtGridView.CreateDataColumn("dealer_enabled", GetType(Integer), Nothing, HorzAlignment.Far, ptGridColumnType.NotShownInGrid, ptGridFormatType.Normal, False)
        PtGridView.CreateLayout(DockStyle.Fill, DevExpress.Utils.WordWrap.NoWrap)
    End Sub

    Private Sub PtGridView_ShowRowCellMenu(sender As Object, e As GridMenuEventArgs) Handles PtGridView.ShowRowCellMenu
        Dim rowHandle As Int32
        Dim contextMenus As MenuItem.MenuItemCollection
        Try
            rowHandle = PtGridView.MenuShownForRowHandle
            ' Integer.MinValue marks that no data row is under the menu.
            If (rowHandle = Integer.MinValue) Then Exit Sub
            contextMenus = DirectCast(sender, PTGridDEBandedGridViewBase).ContextMenu.MenuItems
            For Each menu As MenuItem In contextMenus
                ' The items are identified by Tag, so other entries in the shared context menu are
                ' left untouched.
                If CType(menu.Tag, String) = "Enabled" OrElse CType(menu.Tag, String) = "Show Configuration" Then menu.Visible = False
            Next
            Dim thisID As Int32 = -1
            Try
                ' If the cell is empty or cannot be converted, thisID stays -1, and the items stay
                ' hidden unless a provider has that ID.
                thisID = CInt(PtGridView.GetRowCellValue(rowHandle, "LPID"))
            Catch ex As Exception

            End Try

            For Each data As DictionaryEntry In Main.ptApplication.BTRemotingClient.LiquidityProviders
                Dim lp As lpRowStruct = DirectCast(data.Value, lpRowStruct)
                If lp.lpID = thisID Then
                    For Each menu As MenuItem In contextMenus
                        If CType(menu.Tag, String) = "Enabled" Then
                            ' Only a value of 1 counts as enabled. For example, dealerEnabled 0
                            ' for a provider named X gives "Enable X".
                            If lp.dealerEnabled = 1 Then
                                menu.Text = "Disable " + lp.lpName
                            Else
                                menu.Text = "Enable " + lp.lpName
                            End If
                            ' Items are made visible only when an LP matches; they are hidden
                            ' before the lookup.
                            menu.Visible = True
                        ElseIf CType(menu.Tag, String) = "Show Configuration" Then
                            menu.Text = "Show Configuration for " + lp.lpName
                            menu.Visible = True
                        End If
                    Next
                End If
            Next
        Catch ex As Exception
            ApplicationModel.Logger.WriteToLog(ex.Message, EvtaTro.ProTrader.Model.Interfaces.LoggerConstants.LogLevel.Error)
        End Try
    End Sub

    Public Sub MenuItemToggleEnabled_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim updater As New PTUpdateRoute(Main.ptApplication)
        Dim rowHandle As Int32
        Dim lpRow As lpRowStruct
        Try
            rowHandle = PtGridView.MenuShownForRowHandle
            If (rowHandle = Integer.MinValue) Then Exit Sub

            Dim thisID As Int32 = -1
            Try
                thisID = CInt(PtGridView.GetRowCellValue(rowHandle, "LPID"))
            Catch ex As Exception

            End Try

            ' The hashtable is read fresh at click time rather than taken from m_hashLPs, so the
            ' toggle reflects the client's current state.
            Dim LPRoutes As Hashtable = Main.ptApplication.BTRemotingClient.LiquidityProviders

            ' lpRow still holds the last visited entry when the loop ends without a match, so this
            ' flag keeps that entry from being toggled.
            Dim foundRouteToToggle As Boolean = False
            For Each data As DictionaryEntry In LPRoutes
                lpRow = DirectCast(data.Value, lpRowStruct)
                If lpRow.lpID = thisID Then
                    foundRouteToToggle = True
                    Exit For
                End If
            Next

            If foundRouteToToggle Then
                ' The opposite flag is passed: 1 gives 0, and any other value, such as 0 or 2,
                ' gives 1.
                If lpRow.dealerEnabled = 1 Then
                    updater.GetQueryString(thisID, 0)
                Else
                    updater.GetQueryString(thisID, 1)
                End If
            End If
        Catch ex As Exception
            ApplicationModel.Logger.WriteToLog(ex.Message, EvtaTro.ProTrader.Model.Interfaces.LoggerConstants.LogLevel.Error)
        End Try
    End Sub

    Public Sub MenuItemToggleShowConfiguration_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim updater As New PTUpdateRoute(Main.ptApplication)
        Dim rowHandle As Int32
        Dim lpRow As lpRowStruct
        Try
            rowHandle = PtGridView.MenuShownForRowHandle
            If (rowHandle = Integer.MinValue) Then Exit Sub

            Dim thisID As Int32 = -1
            Try
                thisID = CInt(PtGridView.GetRowCellValue(rowHandle, "LPID"))
            Catch ex As Exception

            End Try

            For Each data As DictionaryEntry In Main.ptApplication.BTRemotingClient.LiquidityProviders
                lpRow = DirectCast(data.Value, lpRowStruct)
                If lpRow.lpID = thisID Then
                    ' The loop does not exit after a match, so each entry with this lpID opens its
                    ' own configuration form in the workspace.
                    Dim formConfig As New PTFormConfiguration(False, True, lpRow.lpID)
                    mainForm.OpenPTFormInWorkspace(formConfig, GetType(workspace.PTWorkspaceWinConfiguration))
                End If
            Next
        Catch ex As Exception
            ApplicationModel.Logger.WriteToLog(ex.Message, EvtaTro.ProTrader.Model.Interfaces.LoggerConstants.LogLevel.Error)
        End Try
    End Sub

    Private Sub AdjustControlPositions()
        Dim label As New Label
        label.AutoSize = True
    End Sub

    Private Sub LiquidityProvider_OnRouteUpdate()
        ' Prevents the grid from being touched before the window handle exists or after the form
        ' is disposed.
        If IsHandleCreated AndAlso Not IsDisposed Then
            InitializeTheRows()
        End If
    End Sub

    Private Sub InitializeTheRows()
        'Initialize the grid
        Const keyName As String = "LPID"

        ' Works in two passes. First, every existing row gets a self-matching entry; then each
        ' provider's entry replaces or adds its own. For example, with grid IDs 3 and 5 and
        ' providers 5 and 7, ID 3 matches itself, 5 is rewritten and 7 is added with the flag
        ' True.
        Dim newBulkMatchUpdates = New Dictionary(Of Int32, PTGridDEView.bulkMatchUpdateData)()
        For grdRow = 0 To PtGridView.DataRowCount - 1
            Dim newRow As New PTGridRow
            ' The loop index is used as the row handle; a missing LPID makes CInt throw, and the
            ' exception leaves this method.
            Dim matchID = CInt(PtGridView.GetRowCellValue(grdRow, "LPID"))
            newRow(keyName) = matchID
            'Match with self.
            newBulkMatchUpdates(matchID) = New PTGridDEView.bulkMatchUpdateData(newRow)
        Next

        ' Refreshes the reference used later by getLP.
        m_hashLPs = Main.ptApplication.BTRemotingClient.LiquidityProviders
        For Each data As DictionaryEntry In m_hashLPs
            Dim lp As lpRowStruct = DirectCast(data.Value, lpRowStruct)

            Dim oldRow As New PTGridRow
            oldRow(keyName) = lp.lpID
            Dim newRow As New PTGridRow
            UpdateRow(newRow, lp)
            'Add a new bulkMatchUpdate to re-write the existing row.
            newBulkMatchUpdates(lp.lpID) = New PTGridDEView.bulkMatchUpdateData(oldRow, newRow, True)
        Next

        PtGridView.MergeData(newBulkMatchUpdates.Values.ToList(), False)
    End Sub

    ''' <summary>
    ''' Returns the first entry whose lpID matches, or a new default lpRowStruct when the table is
    ''' Nothing or has no match.
    ''' </summary>
    Private Function getLP(id As Int32) As lpRowStruct
        getLP = New lpRowStruct
        If m_hashLPs IsNot Nothing Then
            For Each data As DictionaryEntry In m_hashLPs
                Dim lp As lpRowStruct = DirectCast(data.Value, lpRowStruct)
                If lp.lpID = id Then
                    Return lp
                End If
            Next
        End If
    End Function

    Private Sub PtGridView_CustomDrawCell(sender As Object, e As DevExpress.XtraGrid.Views.Base.RowCellCustomDrawEventArgs) Handles PtGridView.CustomDrawCell
        If e.RowHandle <> Integer.MinValue Then
            ' When a row is disabled, every cell in it is drawn gray and italic. When it is
            ' enabled, cells are green, and only the connection status cell turns red and bold if
            ' service_ready is 0.
            If CInt(PtGridView.GetRowCellValue(e.RowHandle, "dealer_enabled")) = 0 Then
                e.Appearance.ForeColor = Color.Gray
                e.Appearance.Font = e.Cache.GetFont(e.Appearance.Font, FontStyle.Italic)
            Else
                e.Appearance.ForeColor = Color.Green
                If e.Column.FieldName = "col.lp.connection.status" Then
                    If CInt(PtGridView.GetRowCellValue(e.RowHandle, "service_ready")) = 0 Then
                        e.Appearance.ForeColor = Color.Red
                        e.Appearance.Font = e.Cache.GetFont(e.Appearance.Font, FontStyle.Bold)
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Zero selects the "down" or "off" text and any other value selects "up" or "on"; for example,
    ''' serviceReady 2 shows status.lp.up.
    ''' </summary>
    Private Sub UpdateRow(row As PTGridRow, ByRef lpRow As lpRowStruct)
        row("LPID") = lpRow.lpID
        row("col.lp.name") = lpRow.lpName
        '2018-02-05 Added the type FIX/API
        row("col.lp.type") = mStrings.GetValue(Main.ptApplication.getLPTxnTypeString(lpRow.txnType))
        row("service_ready") = lpRow.serviceReady
        If lpRow.serviceReady = 0 Then
            row("col.lp.connection.status") = mStrings.GetValue("status.lp.down")
        Else
            row("col.lp.connection.status") = mStrings.GetValue("status.lp.up")
        End If

        row("dealer_enabled") = lpRow.dealerEnabled
        If lpRow.dealerEnabled = 0 Then
            row("col.lp.route.status") = mStrings.GetValue("status.lp.off")
        Else
            row("col.lp.route.status") = mStrings.GetValue("status.lp.on")
        End If
    End Sub

    Private Sub DoOnCreate()
        CreateGridColumns()
    End Sub

    Protected Overrides ReadOnly Property DefaultTitle() As String
        Get
            ' Reads the localized title, so mStrings must be set before the title is requested.
            Return mStrings.GetValue("title.routes")
        End Get
    End Property

    ''' <summary>
    ''' Rows are filled before the menu items and the update handler are attached; the items are
    ''' appended to the grid's existing context menu.
    ''' </summary>
    Protected Overrides Sub OnLoadCore()
        AdjustControlPositions()
        InitializeTheRows()
        mMenuEnable = New MenuItem()
        mMenuEnable.Tag = "Enabled"
        AddHandler mMenuEnable.Click, New System.EventHandler(AddressOf Me.MenuItemToggleEnabled_Click)
        PtGridView.ContextMenu.MenuItems.Add(mMenuEnable)
        mMenuShowConfiguration = New MenuItem()
        mMenuShowConfiguration.Tag = "Show Configuration"
        AddHandler mMenuShowConfiguration.Click, New System.EventHandler(AddressOf Me.MenuItemToggleShowConfiguration_Click)
        PtGridView.ContextMenu.MenuItems.Add(mMenuShowConfiguration)
        ' After this, every configuration update rebuilds all rows through
        ' LiquidityProvider_OnRouteUpdate.
        AddHandler Main.ptApplication.OnLPConfigurationUpdate, AddressOf LiquidityProvider_OnRouteUpdate
        Me.Cursor = Cursors.Default
        Me.Height = 300
    End Sub

    Public Overrides Sub UpdateLanguage()
        Try
            UpdateCursor(Cursors.WaitCursor)
            ' Rebuilding the rows re-localizes the type and status texts; any failure is reported,
            ' and the cursor is restored in Finally.
            InitializeTheRows()
        Catch ex As Exception
            mMsgBox.DebugMsg(ex, "PTFormLiquidityProviders.UpdateLanguage")
        Finally
            UpdateCursor(Cursors.Default)
        End Try
        ' The base language update runs after the rows are rebuilt, even when the rebuild failed.
        MyBase.UpdateLanguage()
    End Sub

    Private Sub CloseDockWindow()
        ' Acts only when Tag is a FormSettings with a dock window. It clears IsFormCloseCancelled
        ' before closing that window, and then logs the call.
        If Tag IsNot Nothing AndAlso TypeOf Tag Is FormSettings AndAlso DirectCast(Tag, FormSettings).AssociatedDockWindow IsNot Nothing Then
            ' Close the corresponding dock window
            DirectCast(Tag, FormSettings).IsFormCloseCancelled = False
            DirectCast(Tag, FormSettings).AssociatedDockWindow.Close()
            ApplicationModel.Logger.WriteToLog(Me.[GetType]().ToString() & ".CloseDockWindow", EvtaTro.ProTrader.Model.Interfaces.LoggerConstants.LogLevel.Error)
        End If
    End Sub

End Class
End Namespace
