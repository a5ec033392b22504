' Extends the DevExpress banded grid view with behaviour shared by the application's grids:
' styling from the workspace style, localized captions, context menus, custom cell text and
' colouring by the direction of a value change. Data is reached through DataSourceDataTable, which
' unwraps a BindingSource or DataView to the underlying DataTable. Column ExtendedProperties such
' as cellType, displayType and resourceFormatProperty steer drawing and formatting.
' Table_ColumnChanging records whether a numeric cell went up or down, and RaiseCustomDrawCell
' later paints that direction. Workspace language and style events, subscribed in the constructor
' and removed in Dispose, drive UpdateLanguage and UpdateStyle. Master and detail views are kept
' aligned by pushing scroll position, layout changes and expansion state through the nested views.
Imports DevExpress.XtraRichEdit
Imports ProTrader.workspace
Imports System.Drawing.Drawing2D
Imports DevExpress.XtraEditors.Drawing
Imports ProTrader.PT2004
Imports System.ComponentModel
Imports DevExpress.XtraGrid
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraGrid.Views.Grid.ViewInfo
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.Utils
Imports DevExpress.Data
Imports DevExpress.XtraGrid.Views.BandedGrid
Imports DevExpress.XtraGrid.Views.BandedGrid.ViewInfo

Namespace Controls
    ''' <summary>
    ''' Base for banded grid views; overridable members such as Table_ColumnChanging and
    ''' UpdateDetailViewsLayout let subclasses extend the shared styling, menu, formatting and
    ''' detail-layout logic kept here.
    ''' </summary>
    Public Class PTGridDEBandedGridViewBase
        Inherits DevExpress.XtraGrid.Views.BandedGrid.BandedGridView

        ''' <summary>
        ''' Takes the current workspace grid style and subscribes to the language and style change
        ''' events. Dispose removes the same handlers, so the two must stay paired: a live
        ''' subscription keeps a reference to this view and would keep calling into it. With no
        ''' workspace, the style stays Nothing until the Style property is set.
        ''' </summary>
        Public Sub New(ByVal ownerGrid As DevExpress.XtraGrid.GridControl)
            MyBase.New(ownerGrid)
            '' set the style to the global PTWorkspace style - this will get modified elsewhere
            '' when styles are all loaded
            If Main.workspace IsNot Nothing Then
                m_style = Main.workspace.styles.grid
                AddHandler Main.workspace.OnLanguageUpdate, AddressOf UpdateLanguage
                AddHandler Main.workspace.OnStyleChange, AddressOf UpdateStyle
            End If
            ' Times the ColumnChanging colouring work; its statistics are written to the log on
            ' Dispose.
            m_tableEventHandlerBM = Models.Application.ApplicationModel.GetDebugBenchmarker
        End Sub

        ''' <summary>
        ''' Managed cleanup runs only when disposing is True. Benchmark stats are logged and the
        ''' workspace handlers detached before the base view releases its resources.
        ''' </summary>
        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            If disposing Then
                ' Log benchmarks
                LogBenchmarkerStats("DataTable event handler", m_tableEventHandlerBM)
                If Main.workspace IsNot Nothing Then
                    RemoveHandler Main.workspace.OnLanguageUpdate, AddressOf UpdateLanguage
                    RemoveHandler Main.workspace.OnStyleChange, AddressOf UpdateStyle
                End If
            End If
            MyBase.Dispose(disposing)
        End Sub

        ''' <summary>
        ''' Passes the benchmarker to the application model with LogMsgWithGridName as the output
        ''' callback, so each stats line carries this view's name in brackets.
        ''' </summary>
        Protected Sub LogBenchmarkerStats(ByVal prefix As String, ByVal bm As EvtaTro.ProTrader.Model.Interfaces.IBenchmarker)
            Models.Application.ApplicationModel.ProcessBenchmarkerStats(prefix, bm, AddressOf LogMsgWithGridName, True)
        End Sub

        ''' <summary>
        ''' Skips the base grid binding, the workspace subscriptions and the benchmarker. Style must
        ''' be assigned before any code that reads it runs, such as the row style and header drawing
        ''' overrides.
        ''' </summary>
        Public Sub New()
        End Sub

        ''' <summary>
        ''' Passed to HoverRowCell handlers. A handler may fill tooltipText, which OnHoverRowCell
        ''' then shows on the grid control.
        ''' </summary>
        Public Class hoverRowCellArgs
            Inherits System.EventArgs

            Public rowHandle As Integer
            Public Column As GridColumn
            Public tooltipText As String

            Public Sub New(ByVal rowHandle As Integer, ByVal Column As GridColumn)
                Me.rowHandle = rowHandle
                Me.Column = Column
            End Sub

        End Class
        ''' <summary>Event args for click events that need access to the row object too</summary>
        Public Class rowCellClickArgs
            Inherits System.EventArgs
            ''' <summary>
            ''' The constructor leaves Row as Nothing, so whoever raises the event must set it.
            ''' </summary>
            Public Row As DataRow

            Public Sub New()
                MyBase.New()
            End Sub

        End Class

        ''' <summary>Event args for spin edit click events allowing to change Max/Min</summary>
        Public Class spinEditCellClickArgs
            Inherits System.EventArgs
            ''' <summary>
            ''' Handlers may change MaxValue and MinValue to adjust the spin editor's range for this
            ''' Row. The object is passed by reference, so the raiser can read the new limits back.
            ''' </summary>
            Public Row As DataRow
            Public MaxValue As Double
            Public MinValue As Double

            Public Sub New()
                MyBase.New()
            End Sub

        End Class

        ''' <summary>
        ''' Handlers are stored in the component's EventHandlerList under a shared key object rather
        ''' than a delegate field. This lets Assign copy the whole handler chain by key.
        ''' </summary>
        Public Custom Event HoverRowCell As System.EventHandler(Of hoverRowCellArgs)
            AddHandler(ByVal value As System.EventHandler(Of hoverRowCellArgs))
                Me.Events.AddHandler(hoverRowCellKey, value)
            End AddHandler
            RemoveHandler(ByVal value As System.EventHandler(Of hoverRowCellArgs))
                Me.Events.RemoveHandler(hoverRowCellKey, value)
            End RemoveHandler
            RaiseEvent(ByVal sender As Object, ByVal e As hoverRowCellArgs)
                ' TryCast yields Nothing when no handler has been added, so raising with no
                ' subscribers does nothing.
                Dim handler As System.EventHandler(Of hoverRowCellArgs) = TryCast(Me.Events(hoverRowCellKey), System.EventHandler(Of hoverRowCellArgs))
                If handler IsNot Nothing Then
                    handler.Invoke(sender, e)
                End If
            End RaiseEvent
        End Event

        ''' <summary>
        ''' Keeps horizontal scrolling of master and detail views in step. A master pushes its
        ''' LeftCoord down to its open detail views; a detail pushes it up to its parent.
        ''' </summary>
        Protected Overrides Sub DoLeftCoordChanged()
            MyBase.DoLeftCoordChanged()
            If Not Me.IsDetailView Then
                UpdateDetailViewsLeftCoord()
            Else
                UpdateParentViewLeftCoord()
            End If
        End Sub

        ''' <summary>
        ''' Acts only when columns keep their own widths and detail layout sync is on. With
        ''' ColumnAutoWidth set, the condition fails and nothing is copied.
        ''' </summary>
        Private Sub UpdateDetailViewsLeftCoord()
            If Not Me.OptionsView.ColumnAutoWidth And OptionsView.AutoSynchronizeDetailsLayout Then
                Try
                    ' with these changes, the left coordinate will not be set until all changes are made. The EndUpdate will set the LeftCoord
                    Me.BeginUpdate()
                    Dim rh As Object = TopRowIndex
                    Dim rhh As Object = GetVisibleRowHandle(rh)
                    ' Walks the visible rows from the top row. The loop stops when the next handle
                    ' is Int32.MinValue, meaning there is no further visible row.
                    While rhh <> System.Int32.MinValue
                        ' Each relation of a master row may own a detail view. A relation that
                        ' returns Nothing is skipped.
                        For i As Integer = 0 To GetRelationCount(rhh) - 1
                            Dim detailView As PTGridDEBandedGridViewBase = GetDetailView(rhh, i)
                            If detailView IsNot Nothing Then
                                detailView.LeftCoord = Me.LeftCoord
                            End If
                        Next
                        ' GetNextVisibleRow takes a visible index and returns a handle. Converting
                        ' back with GetVisibleIndex keeps rh as an index for the next pass.
                        rhh = GetNextVisibleRow(rh)
                        rh = GetVisibleIndex(rhh)
                    End While
                Finally
                    Me.EndUpdate()
                End Try
            End If
        End Sub

        Private Sub UpdateParentViewLeftCoord()
            If Not Me.OptionsView.ColumnAutoWidth And OptionsView.AutoSynchronizeDetailsLayout Then
                Try
                    ' with these changes, the left coordinate will not be set until all changes are made. The EndUpdate will set the LeftCoord
                    Me.BeginUpdate()
                    ' Only a GridView parent is updated; any other parent view type leaves the
                    ' master unchanged.
                    Dim parentGridView As GridView = TryCast(Me.ParentView, GridView)
                    If parentGridView IsNot Nothing Then
                        parentGridView.LeftCoord = Me.LeftCoord
                    End If
                Finally
                    Me.EndUpdate()
                End Try
            End If
        End Sub

        ''' <summary>
        ''' Reads and writes DataColumn.ExtendedProperties of the bound table by column name, e.g.
        ''' view("col.bid", "cellType"). Get returns Nothing when there is no table, no such column
        ''' or no such key. Set does nothing when the table or column is missing, and adds the key
        ''' when it is new.
        ''' </summary>
        Default Public Property Item(ByVal columnName As String, ByVal propertyName As String) As Object
            Get
                Dim v As Object
                If DataSourceDataTable IsNot Nothing Then
                    If DataSourceDataTable.Columns.Contains(columnName) Then
                        If (DataSourceDataTable.Columns(columnName).ExtendedProperties.ContainsKey(propertyName)) Then
                            v = DataSourceDataTable.Columns(columnName).ExtendedProperties(propertyName)
                        Else
                            v = Nothing
                        End If
                    Else
                        v = Nothing
                    End If
                Else
                    v = Nothing
                End If
                Return v
            End Get
            Set(ByVal value As Object)
                If DataSourceDataTable IsNot Nothing Then
                    If DataSourceDataTable.Columns.Contains(columnName) Then
                        DataSourceDataTable.Columns(columnName).ExtendedProperties(propertyName) = value
                    End If
                End If
            End Set
        End Property

        ''' <summary>
        ''' Empties the bound table's rows, and its columns when clearColumns is True. Called off
        ''' the UI thread, it re-posts itself with BeginInvoke and returns at once. The clear then
        ''' happens later on the UI thread, so the caller must not assume the table is empty on
        ''' return.
        ''' </summary>
        Public Sub DataClear(Optional ByVal clearColumns As Boolean = False)
            If GridControl IsNot Nothing AndAlso DataSourceDataTable IsNot Nothing Then

                If GridControl.InvokeRequired Then
                    'Changing the contents of the datasource can throw an error via the binding mechanism.
                    'If this is called from a data driver and the datasource is bound to the grid control, then updating the data
                    'when the datasaource is changing can throw an error (e.g. "index out of range")
                    GridControl.BeginInvoke(
                        New MethodInvoker(
                            Sub() DataClear(clearColumns)))
                    Exit Sub
                End If

                ' DataTableClone, DataQueryRows and DataQueryRowHandles take the same
                ' Rows.SyncRoot lock, so none of them can run in the middle of the clear.
                SyncLock DataSourceDataTable.Rows.SyncRoot
                    DataSourceDataTable.Rows.Clear()
                    DataSourceDataTable.Clear()

                    If clearColumns Then
                        DataSourceDataTable.Columns.Clear()
                    End If
                End SyncLock
            End If

        End Sub

        ''' <summary>
        ''' Returns an empty table with the same schema, since DataTable.Clone copies structure and
        ''' not rows. Returns Nothing when no table is bound.
        ''' </summary>
        Public Function DataTableClone() As DataTable
            If DataSourceDataTable IsNot Nothing Then
                SyncLock DataSourceDataTable.Rows.SyncRoot
                    Return DataSourceDataTable.Clone
                End SyncLock
            End If
        End Function

        ''' <summary>
        ''' Copies each row matching the DataTable.Select filter into a new PTGridTable, one
        ''' PTGridRow per row with a value for every column name. The result is separate from the
        ''' grid. With no bound table it is empty.
        ''' </summary>
        Public Function DataQueryRows(ByVal selectQuery As String) As PTGridTable
            Dim dt As New PTGridTable
            If DataSourceDataTable IsNot Nothing Then
                SyncLock DataSourceDataTable.Rows.SyncRoot
                    Dim rows() As DataRow = DataSourceDataTable.Select(selectQuery)
                    For Each r As DataRow In rows
                        Dim newRow As New PTGridRow
                        For Each c As DataColumn In r.Table.Columns
                            newRow(c.ColumnName) = r(c.ColumnName)
                        Next
                        dt.Add(newRow)
                    Next
                End SyncLock
            End If
            Return dt
        End Function

        ''' <summary>
        ''' Returns the handles to the rows based on the provided query.
        ''' The query format must relate to a column belonging to the ls_datatable associated to the grid datasource.
        ''' e.g. 'col_acctmnemonic = ''F''' will fetch rows where column col_acctmnemonic has value F.
        ''' Sample to return rows where col_acctmnemonic has value F or L:
        ''' Dim selectQuery As String = String.Format("col_acctmnemonic = '{0}' OR col_acctmnemonic = '{1}'", "L", "F")
        ''' </summary>
        ''' <param name="selectQuery">Query format e.g. "col_acctmnemonic = 'F'"</param>
        ''' <returns>HashSet of integers as these can only be unique.</returns>
        ''' <remarks></remarks>
        Public Function DataQueryRowHandles(ByVal selectQuery As String) As HashSet(Of Integer)
            ' Collects the grid row handles whose data rows satisfy the filter. With a filter,
            ' each match's position in the table is looked up. With an empty filter, Select
            ' returns all rows in table order, so a running counter 0, 1, 2 … stands in for
            ' IndexOf. GetRowHandle maps that index to a handle, and Int32.MinValue results are
            ' dropped.
            Dim rowHandles As New HashSet(Of Integer)
            If DataSourceDataTable IsNot Nothing Then
                SyncLock DataSourceDataTable.Rows.SyncRoot
                    Dim vIndex As Integer = -1
                    Dim rows() As DataRow = DataSourceDataTable.Select(selectQuery)
                    For Each r As DataRow In rows
                        If Not String.IsNullOrEmpty(selectQuery) Then
                            vIndex = r.Table.Rows.IndexOf(r)
                        Else
                            vIndex += 1
                        End If
                        Dim rowHandle As Integer = GetRowHandle(vIndex)
                        If rowHandle <> Int32.MinValue Then
                            rowHandles.Add(rowHandle)
                        End If
                    Next
                End SyncLock
            End If
            Return rowHandles
        End Function

        ''' <summary>
        ''' Bands keyed by their Tag string. RefreshBandList fills it; BestFitColumns uses it to
        ''' find the band a column's bandDepthKey names, and setMinimumWidths measures the bands it
        ''' holds.
        ''' </summary>
        Public ReadOnly Property BandCollection As Dictionary(Of String, GridBand)
            Get
                Return m_bands
            End Get
        End Property

        ''' <summary>
        ''' Rebuilds BandCollection from the band tree, keyed by each band's Tag (its caption path,
        ''' such as "1col.bid"), and measures the band minimum widths again.
        ''' </summary>
        Protected Sub RefreshBandList()
            ' Clearing first drops bands removed since the last rebuild. Minimum widths are then
            ' measured only for bands in the new list.
            m_bands.Clear()
            AddToBandList(Bands)
            setMinimumWidths()
        End Sub

        ''' <summary>
        ''' Depth-first over the band tree. A band with no string Tag is not stored, but its
        ''' children are still visited. When a Tag repeats, the last band found is kept.
        ''' </summary>
        Private Sub AddToBandList(ByVal bnds As GridBandCollection)
            For Each b As GridBand In bnds
                Dim key As String = TryCast(b.Tag, String)
                If Not String.IsNullOrEmpty(key) Then m_bands(key) = b
                AddToBandList(b.Children)
            Next
        End Sub


#Region "Menu Implementation"

        ''' <summary>This event is used to identify when a menu on the grid is requested</summary>
        Public Custom Event ShowRowCellMenu As System.EventHandler(Of GridMenuEventArgs)
            AddHandler(ByVal value As System.EventHandler(Of GridMenuEventArgs))
                Me.Events.AddHandler(showRowCellMenuKey, value)
            End AddHandler
            RemoveHandler(ByVal value As System.EventHandler(Of GridMenuEventArgs))
                Me.Events.RemoveHandler(showRowCellMenuKey, value)
            End RemoveHandler
            RaiseEvent(ByVal sender As Object, ByVal e As GridMenuEventArgs)
                ' Handlers run before RaiseShowGridMenu shows ContextMenu, so they can add, remove
                ' or enable items for the clicked row.
                Dim handler As System.EventHandler(Of GridMenuEventArgs) = TryCast(Me.Events(showRowCellMenuKey), System.EventHandler(Of GridMenuEventArgs))
                If handler IsNot Nothing Then
                    handler.Invoke(sender, e)
                End If
            End RaiseEvent
        End Event

        Public Custom Event DoubleClickRowCell As System.EventHandler(Of rowCellClickArgs)
            AddHandler(ByVal value As System.EventHandler(Of rowCellClickArgs))
                Me.Events.AddHandler(doubleClickRowCellKey, value)
            End AddHandler
            RemoveHandler(ByVal value As System.EventHandler(Of rowCellClickArgs))
                Me.Events.RemoveHandler(doubleClickRowCellKey, value)
            End RemoveHandler
            RaiseEvent(ByVal sender As Object, ByVal e As rowCellClickArgs)
                ' Raised through OnDoubleClickRowCell with the DataRow that the caller put into
                ' the args.
                Dim handler As System.EventHandler(Of rowCellClickArgs) = TryCast(Me.Events(doubleClickRowCellKey), System.EventHandler(Of rowCellClickArgs))
                If handler IsNot Nothing Then
                    handler.Invoke(sender, e)
                End If
            End RaiseEvent
        End Event

#End Region

#Region "Link Cell Handling"
        ''' <summary>
        ''' Raised through OnLinkedCellClicked. RaiseCustomDrawCell marks link cells, those with
        ''' cellType Link or HigherLowerColorStyleAndLink, by underlining the hovered one.
        ''' </summary>
        Public Custom Event LinkCellClicked As System.EventHandler(Of LinkCellEventArgs)
            AddHandler(ByVal value As System.EventHandler(Of LinkCellEventArgs))
                Me.Events.AddHandler(linkCellClickedKey, value)
            End AddHandler
            RemoveHandler(ByVal value As System.EventHandler(Of LinkCellEventArgs))
                Me.Events.RemoveHandler(linkCellClickedKey, value)
            End RemoveHandler
            RaiseEvent(ByVal sender As Object, ByVal e As LinkCellEventArgs)
                Dim handler As System.EventHandler(Of LinkCellEventArgs) = TryCast(Me.Events(linkCellClickedKey), System.EventHandler(Of LinkCellEventArgs))
                If handler IsNot Nothing Then
                    handler.Invoke(sender, e)
                End If
            End RaiseEvent
        End Event
#End Region

#Region "Spin Edit Click Handling"
        ''' <summary>
        ''' Raised through OnSpinEditCellClick. Because the args are a reference object, the caller
        ''' reads back any MaxValue and MinValue that handlers changed.
        ''' </summary>
        Public Custom Event SpinEditCellClicked As System.EventHandler(Of spinEditCellClickArgs)
            AddHandler(ByVal value As System.EventHandler(Of spinEditCellClickArgs))
                Me.Events.AddHandler(spinEditClickCellKey, value)
            End AddHandler
            RemoveHandler(ByVal value As System.EventHandler(Of spinEditCellClickArgs))
                Me.Events.RemoveHandler(spinEditClickCellKey, value)
            End RemoveHandler
            RaiseEvent(ByVal sender As Object, ByVal e As spinEditCellClickArgs)
                Dim handler As System.EventHandler(Of spinEditCellClickArgs) = TryCast(Me.Events(spinEditClickCellKey), System.EventHandler(Of spinEditCellClickArgs))
                If handler IsNot Nothing Then
                    handler.Invoke(sender, e)
                End If
            End RaiseEvent
        End Event
#End Region

        ''' <summary>
        ''' Copies layout through the base. When copyEvents is True, it also appends the source's
        ''' five custom event chains under the same keys, so the copy raises to the same
        ''' subscribers. BeginUpdate and EndUpdate in Try/Finally keep the copy from repainting
        ''' part-way, and the update always ends.
        ''' </summary>
        Public Overrides Sub Assign(ByVal v As DevExpress.XtraGrid.Views.Base.BaseView, ByVal copyEvents As Boolean)
            If v IsNot Nothing Then
                Me.BeginUpdate()
                Try
                    MyBase.Assign(v, copyEvents)
                    If copyEvents Then
                        Dim src As PTGridDEBandedGridViewBase = TryCast(v, PTGridDEBandedGridViewBase)
                        Me.Events.AddHandler(doubleClickRowCellKey, src.Events(doubleClickRowCellKey))
                        Me.Events.AddHandler(showRowCellMenuKey, src.Events(showRowCellMenuKey))
                        Me.Events.AddHandler(linkCellClickedKey, src.Events(linkCellClickedKey))
                        Me.Events.AddHandler(hoverRowCellKey, src.Events(hoverRowCellKey))
                        Me.Events.AddHandler(spinEditClickCellKey, src.Events(spinEditClickCellKey))
                    End If
                Finally
                    Me.EndUpdate()
                End Try
            End If
        End Sub


#Region "Data Update Style Management"

        ''' <summary>
        ''' Direction of the last value change; the values -1, 0 and 1 mirror a comparison result.
        ''' </summary>
        Protected Enum newValueComparisonStatus
            lower = -1
            nochange = 0
            higher = 1
        End Enum

        ''' <summary>
        ''' Per-cell record holding the last direction and how many changes have been recorded for
        ''' that cell.
        ''' </summary>
        Protected Structure newValueComparisonStruct
            Dim newValueStatus As newValueComparisonStatus
            Dim count As Integer
        End Structure

        ''' <summary>
        ''' The getter reports a direction only after a cell has changed more than once. The first
        ''' recorded change (count 1) still reads nochange, so the first change a cell receives is
        ''' not coloured. A second change, say 10 to 11, reads higher. The setter creates the row
        ''' and cell entries on demand, overwrites the direction and increments the count.
        ''' </summary>
        Protected Property ValueComparisonStatus(ByVal RowHandle As Integer, ByVal ColumnName As String) As newValueComparisonStatus
            Get
                Dim ret As newValueComparisonStatus = newValueComparisonStatus.nochange
                If m_valueComparisonStatuses.ContainsKey(RowHandle) AndAlso
                    m_valueComparisonStatuses(RowHandle).ContainsKey(ColumnName) Then
                    Dim vcs As newValueComparisonStruct = m_valueComparisonStatuses(RowHandle)(ColumnName)
                    If vcs.count > 1 Then ret = vcs.newValueStatus
                End If
                Return ret
            End Get
            Set(ByVal value As newValueComparisonStatus)
                If Not m_valueComparisonStatuses.ContainsKey(RowHandle) Then
                    m_valueComparisonStatuses.Add(RowHandle, New Dictionary(Of String, newValueComparisonStruct))
                End If
                ' A missing entry starts as the default struct (count 0, nochange), so the first
                ' assignment leaves count at 1.
                Dim s As newValueComparisonStruct
                If m_valueComparisonStatuses(RowHandle).ContainsKey(ColumnName) Then
                    s = m_valueComparisonStatuses(RowHandle)(ColumnName)
                End If
                s.newValueStatus = value
                s.count += 1
                m_valueComparisonStatuses(RowHandle)(ColumnName) = s
            End Set
        End Property

        ''' <summary>
        ''' Drops all cell records for a row handle. The next change on that row counts from 1 again
        ''' and is shown uncoloured.
        ''' </summary>
        Protected Sub ResetValueComparisonStatuses(ByVal RowHandle As Integer)
            m_valueComparisonStatuses.Remove(RowHandle)
        End Sub

        ''' <summary>
        ''' Writes an Info-level log line prefixed with the grid's Name in brackets, e.g. "[myGrid]
        ''' text".
        ''' </summary>
        Protected Sub LogMsgWithGridName(ByVal strComment As String)
            Models.Application.ApplicationModel.Logger.WriteToLog(String.Format("{0} {1}", LogPrefix, strComment), EvtaTro.ProTrader.Model.Interfaces.LoggerConstants.LogLevel.Info)
        End Sub

        Private ReadOnly Property LogPrefix As String
            Get
                Return String.Format("[{0}]", Name)
            End Get
        End Property

        ''' <summary>
        ''' Uses the same bracketed prefix, but routes the message and exception through the
        ''' application's error message logger.
        ''' </summary>
        Protected Sub LogErrorMsgWithGridName(ByVal strComment As String, ByVal aEx As System.Exception)
            Models.Application.ApplicationModel.AppMsgBox.LogErrorMsg(String.Format("{0} {1}", LogPrefix, strComment), aEx)
        End Sub

        ''' <summary>
        ''' Meant for a DataTable ColumnChanging event. For columns whose cellType is
        ''' HigherLowerColorStyle or HigherLowerColorStyleAndLink, it compares the current and
        ''' proposed values as Double and records the direction for the cell. Detached rows are
        ''' skipped because they are not in the table's rows. Non-numeric old or new values record
        ''' nochange, which still counts as a change. The sender must be the DataTable, because its
        ''' row index gives the row handle.
        ''' </summary>
        Protected Overridable Sub Table_ColumnChanging(ByVal sender As Object, ByVal e As DataColumnChangeEventArgs)
            If e.Row.RowState <> DataRowState.Detached Then
                ' A column without a cellType property converts to the enum's zero value.
                Dim ct As ptGridColumnType = CType(e.Column.ExtendedProperties.Item("cellType"), ptGridColumnType)
                If ct = ptGridColumnType.HigherLowerColorStyle Or ct = ptGridColumnType.HigherLowerColorStyleAndLink Then
                    Using Models.Application.ApplicationModel.CreateBenchmarkingSection(m_tableEventHandlerBM, "colchanging-updatecolorstyle")

                        Dim n As newValueComparisonStatus = newValueComparisonStatus.nochange
                        ' Example: current 10.5 and proposed "11" both pass IsNumeric, and 11 >
                        ' 10.5 gives higher. A DBNull current value turns into an empty string,
                        ' fails IsNumeric and leaves nochange.
                        If IsNumeric(e.Row(e.Column.ColumnName).ToString) And IsNumeric(e.ProposedValue) Then
                            Dim v1 As Double = CType(e.Row(e.Column.ColumnName).ToString, Double)
                            Dim v2 As Double = CType(e.ProposedValue, Double)
                            If v2 > v1 Then
                                n = newValueComparisonStatus.higher
                            ElseIf v2 < v1 Then
                                n = newValueComparisonStatus.lower
                            End If
                        End If
                        Dim tbl As DataTable = TryCast(sender, DataTable)
                        ' The row's index in the table is converted to the grid row handle, which
                        ' is the key RaiseCustomDrawCell later reads.
                        Dim rh As Integer = Me.GetRowHandle(tbl.Rows.IndexOf(e.Row))
                        ValueComparisonStatus(rh, e.Column.ColumnName) = n

                    End Using

                End If
            End If
        End Sub

#End Region

        ''' <summary>
        ''' Raises HoverRowCell first so handlers can set e.tooltipText, then hands that text to the
        ''' owning PTGridDE. The GridControl must be a PTGridDE or the cast fails.
        ''' </summary>
        Public Sub OnHoverRowCell(ByVal e As PTGridDEBandedGridViewBase.hoverRowCellArgs)
            RaiseEvent HoverRowCell(Me, e)
            If Me.GridControl IsNot Nothing Then
                CType(GridControl, PTGridDE).SetToolTip(e.tooltipText)
            End If
        End Sub


        Public Sub OnLinkedCellClicked(ByVal e As LinkCellEventArgs)
            RaiseEvent LinkCellClicked(Me, e)
        End Sub

        Public Sub OnDoubleClickRowCell(ByVal e As rowCellClickArgs)
            RaiseEvent DoubleClickRowCell(Me, e)
        End Sub


        Public Sub OnSpinEditCellClick(ByVal e As PTGridDEBandedGridViewBase.spinEditCellClickArgs)
            RaiseEvent SpinEditCellClicked(Me, e)
        End Sub

        ''' <summary>
        ''' Chooses which menu to show from the hit location. Clicks on the row area raise
        ''' ShowRowCellMenu, enable the item tagged "menu.grid.delete.row" only when a row was hit,
        ''' and show ContextMenu. Clicks on a band header record the band's Name and show
        ''' HeaderContextMenu when it has items. Column, filter and group panel clicks show neither.
        ''' MenuShownForRowHandle is reset first, so it holds a handle only when the last request
        ''' was on the row area.
        ''' </summary>
        Protected Overrides Sub RaiseShowGridMenu(ByVal e As GridMenuEventArgs)
            Main.mainForm.MainTabStrip.ContextMenuStrip = Nothing
            Me.MenuShownForRowHandle = System.Int32.MinValue
            ' DirectCast assumes banded hit info, which is the kind this BandedGridView produces.
            Dim bhi As BandedGridHitInfo = DirectCast(e.HitInfo, BandedGridHitInfo)
            If Not bhi.InBandPanel And Not bhi.InColumnPanel And Not bhi.InFilterPanel And Not bhi.InGroupPanel Then
                Me.MenuShownForRowHandle = e.HitInfo.RowHandle
                RaiseEvent ShowRowCellMenu(Me, e)
                ' Runs after the handlers, so the delete-row rule overrides any Enabled value a
                ' handler set on that item.
                For Each m As MenuItem In ContextMenu.MenuItems
                    If m.Tag IsNot Nothing AndAlso CType(m.Tag, String) = "menu.grid.delete.row" Then
                        If e.HitInfo.InRow Then
                            m.Enabled = True
                        Else
                            m.Enabled = False
                        End If
                    End If
                Next
                If GridControl IsNot Nothing Then
                    ContextMenu.Show(GridControl, e.Point)
                End If
            ElseIf bhi.InBandPanel Then
                If bhi.Band IsNot Nothing Then
                    HeaderContextMenuColumNameOver = bhi.Band.Name
                    If GridControl IsNot Nothing AndAlso HeaderContextMenu.MenuItems.Count > 0 Then
                        HeaderContextMenu.Show(GridControl, e.Point)
                    End If
                End If
            End If

            ' The base implementation is called for every hit location, after this view's own
            ' menus.
            MyBase.RaiseShowGridMenu(e)
        End Sub

        ''' <summary>
        ''' Public switches read by RaiseGetRowCellStyle: alternating row colours and the mouse-over
        ''' row highlight.
        ''' </summary>
        Public EnableOddEven As Boolean = True
        Public EnableHighlightTracking As Boolean = True
        ''' <summary>
        ''' Row-area menu shown by RaiseShowGridMenu. Its items' Tag holds resource keys that
        ''' UpdateMenuItemsCaptions turns into text.
        ''' </summary>
        Public ContextMenu As New System.Windows.Forms.ContextMenu
        ''' <summary>
        ''' Name of the band last right-clicked in the band panel, for header menu handlers to act
        ''' on.
        ''' </summary>
        Protected HeaderContextMenuColumNameOver As String

#Region "Row Cell Style Events"
        ''' <summary>This overridable function is used to change the style (font/backcolor/etc) of 
        ''' the row cells based on specific events or logic.</summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Protected Overrides Function RaiseGetRowCellStyle(ByVal rowHandle As Integer, ByVal column As GridColumn, ByVal state As GridRowCellState, ByVal appearance As AppearanceObject) As AppearanceObject
            ' Layers style onto the cell appearance before the base raises its style event. The
            ' row font comes first (the saved copy when present), then the even or odd background
            ' with an optional vertical gradient, then the mouse-over highlight, which is applied
            ' last and so wins. Handles 0, 2 and 4 use even colours. VB Mod keeps the sign, so -1
            ' Mod 2 is -1 and negative odd handles take the odd branch.
            If Style.fontRow IsNot Nothing Then appearance.Font = If(SaveRowFont, Style.fontRow.ToFont)
            If EnableOddEven Then
                If rowHandle Mod 2 = 0 Then
                    If Style.backColorEvenRowTop IsNot Nothing Then appearance.BackColor = CType(Style.backColorEvenRowTop.ToColor, Color)
                    If Style.backColorEvenRowBottom IsNot Nothing Then
                        appearance.BackColor2 = CType(Style.backColorEvenRowBottom.ToColor, Color)
                        appearance.GradientMode = LinearGradientMode.Vertical
                    End If
                Else
                    If Style.backColorOddRowTop IsNot Nothing Then appearance.BackColor = CType(Style.backColorOddRowTop.ToColor, Color)
                    If Style.backColorOddRowBottom IsNot Nothing Then
                        appearance.BackColor2 = CType(Style.backColorOddRowBottom.ToColor, Color)
                        appearance.GradientMode = LinearGradientMode.Vertical
                    End If
                End If
            End If
            If EnableHighlightTracking Then
                If rowHandle = MouseOverRowHandle Then
                    If Style.mouseOverHighlightColorTop IsNot Nothing Then appearance.BackColor = CType(Style.mouseOverHighlightColorTop.ToColor, Color)
                    If Style.mouseOverHighlightColorBottom IsNot Nothing Then
                        appearance.BackColor2 = CType(Style.mouseOverHighlightColorBottom.ToColor, Color)
                        appearance.GradientMode = LinearGradientMode.Vertical
                    End If
                End If
            End If
            ' The base call comes last so that RowCellStyle subscribers can still override these
            ' settings.
            Return MyBase.RaiseGetRowCellStyle(rowHandle, column, state, appearance)
        End Function

        ''' <summary>
        ''' For a band where any column has a non-empty filter string, draws the normal header, then
        ''' the skin's smart-filter button glyph in a 10×10 box at the top right, and sets Handled
        ''' so default drawing is not repeated. While ShowingPopup is True, the header is left to
        ''' default drawing.
        ''' </summary>
        Protected Overrides Sub RaiseCustomDrawBandHeader(ByVal e As EventArgs)
            Dim bargs As DevExpress.XtraGrid.Views.BandedGrid.BandHeaderCustomDrawEventArgs = TryCast(e, DevExpress.XtraGrid.Views.BandedGrid.BandHeaderCustomDrawEventArgs)

            If Not ShowingPopup Then
                ' The header font is SaveHeaderFont when set, otherwise the style's header font;
                ' UseFont makes the band honour it.
                bargs.Band.AppearanceHeader.Font = If(SaveHeaderFont, Me.Style.fontHeader.ToFont)
                bargs.Band.AppearanceHeader.Options.UseFont = True

                Dim anyFilters As Boolean = False
                For Each col As GridColumn In bargs.Band.Columns
                    If col.FilterInfo IsNot Nothing Then
                        If Not String.IsNullOrEmpty(col.FilterInfo.FilterString) Then
                            anyFilters = True
                            Exit For
                        End If
                    End If
                Next
                If anyFilters Then
                    bargs.Painter.DrawObject(bargs.Info)

                    Dim skin As DevExpress.Skins.SkinElement = DevExpress.Skins.GridSkins.GetSkin(Me.LookAndFeel)(DevExpress.Skins.GridSkins.SkinSmartFilterButton)
                    Dim painter As DevExpress.Skins.SkinElementPainter = DevExpress.Skins.SkinElementPainter.Default
                    Dim elementInfo As New DevExpress.Skins.SkinElementInfo(skin, bargs.Bounds)
                    elementInfo.Cache = bargs.Cache
                    elementInfo.ImageIndex = -1
                    ' Example: band bounds with right edge 200 and top 30 give a glyph box at
                    ' 190,31 of size 10×10.
                    elementInfo.Bounds = New Rectangle(bargs.Bounds.Right - 10, bargs.Info.Bounds.Y + 1, 10, 10)
                    elementInfo.Graphics = bargs.Cache.Graphics

                    painter.DrawObject(elementInfo)
                    bargs.Handled = True
                End If
            End If

            MyBase.RaiseCustomDrawBandHeader(e)
        End Sub

        ''' <summary>
        ''' Handles CustomDrawCell with an empty body; the cell drawing logic is in
        ''' RaiseCustomDrawCell.
        ''' </summary>
        Private Sub PTGridDEBandedGridViewBase_CustomDrawCell(ByVal sender As Object, ByVal e As DevExpress.XtraGrid.Views.Base.RowCellCustomDrawEventArgs) Handles Me.CustomDrawCell

        End Sub

        ''' <summary>
        ''' Does one of two jobs, depending on the column. For the first visible column, when the
        ''' expand button mode is not AlwaysEnabled, the expand button is hidden for rows whose
        ''' details are empty; CheckAllDetails checks every relation, other modes use the default
        ''' check. Because of the ElseIf, that column skips the colouring below in this case. Other
        ''' columns get colour and link styling from their cellType.
        ''' </summary>
        Protected Overrides Sub RaiseCustomDrawCell(ByVal e As RowCellCustomDrawEventArgs)
            Dim masterRowIsEmpty As Boolean
            If e.Column.VisibleIndex = 0 And Me.OptionsDetail.SmartDetailExpandButtonMode <> DetailExpandButtonMode.AlwaysEnabled Then
                If Me.OptionsDetail.SmartDetailExpandButtonMode = DetailExpandButtonMode.CheckAllDetails Then
                    masterRowIsEmpty = True
                    For i As Integer = 0 To GetRelationCount(e.RowHandle) - 1
                        If Not IsMasterRowEmptyEx(e.RowHandle, i) Then
                            masterRowIsEmpty = False
                            Exit For
                        End If
                    Next i
                Else
                    masterRowIsEmpty = IsMasterRowEmpty(e.RowHandle)
                End If
                If masterRowIsEmpty Then
                    DirectCast(e.Cell, GridCellInfo).CellButtonRect = Rectangle.Empty
                End If

            ElseIf DataSourceDataTable IsNot Nothing Then
                Dim ct As ptGridColumnType = CType(DataSourceDataTable.Columns(e.Column.FieldName).ExtendedProperties.Item("cellType"), ptGridColumnType)
                If ct = ptGridColumnType.HigherLowerColorStyle Or ct = ptGridColumnType.HigherLowerColorStyleAndLink Then
                    ' get increased/decreased status
                    Dim n As newValueComparisonStatus = ValueComparisonStatus(e.RowHandle, e.Column.FieldName)
                    ' A cell takes the workspace price-change increase or decrease colour only
                    ' once ValueComparisonStatus reports a direction. Otherwise it reverts to the
                    ' row font colour.
                    If n = newValueComparisonStatus.higher Then
                        e.Appearance.ForeColor = Main.workspace.styles.priceChange.foreColorPriceIncreased.ToColor
                    ElseIf n = newValueComparisonStatus.lower Then
                        e.Appearance.ForeColor = Main.workspace.styles.priceChange.foreColorPriceDecreased.ToColor
                    Else
                        e.Appearance.ForeColor = Style.fontRow.foreColor.ToColor
                    End If
                End If
                If ct = ptGridColumnType.HigherLowerColorStyleAndLink Or ct = ptGridColumnType.Link Then
                    Dim myStyle As FontStyle = FontStyle.Regular
                    ' Only the single hovered link cell, matched on both row handle and field
                    ' name, is underlined.
                    If (MouseOverRowHandle = e.RowHandle) And (MouseOverColumnFieldName = e.Column.FieldName) Then
                        myStyle = FontStyle.Underline
                    End If
                    ' The font is taken from the paint cache on every paint. Regular replaces any bold or italic, and
                    ' only the hovered link cell is underlined.
                    e.Appearance.Font = e.Cache.GetFont(e.Appearance.Font, myStyle)
                End If
            End If

            MyBase.RaiseCustomDrawCell(e)
        End Sub

        ''' <summary>
        ''' Every displayed cell text goes through GetCustomDisplayText. The column's
        ''' DisplayFormat.FormatString is passed ByRef, so VB copies any new value back into the
        ''' column's format. A failure is logged and leaves the text as it was, and the base event
        ''' is raised either way.
        ''' </summary>
        Protected Overrides Sub RaiseCustomColumnDisplayText(ByVal e As CustomColumnDisplayTextEventArgs)
            Try
                e.DisplayText = GetCustomDisplayText(e.Value, e.RowHandle, e.Column.FieldName, e.Column.DisplayFormat.FormatString)
            Catch ex As Exception
                LogErrorMsgWithGridName("Error in RaiseCustomColumnDisplayTest", ex)
            End Try
            MyBase.RaiseCustomColumnDisplayText(e)
        End Sub


        ''' <summary>
        ''' Get the custom display text for a cell
        ''' </summary>
        ''' <param name="cellValue">Cell value. Nothing if called by event handler</param>
        ''' <param name="rowHandle">Row handle</param>
        ''' <param name="columnName">Column name</param>
        ''' <returns></returns>
        ''' <remarks>This version does not allow to set the DisplayFormat.FormatString from here. 
        ''' The event handler version must be used (which handles the displayFormatString byRef)</remarks>
        Public Function GetCustomDisplayText(ByVal cellValue As Object, rowHandle As Integer,
                                             ByVal columnName As String) As String
            ' Passes an empty format string, so Normal columns fall back to ToString, and a
            ' ResourceFormatString result changes nothing outside this call. Exceptions are logged
            ' and give an empty string.
            Try
                Return GetCustomDisplayText(cellValue, rowHandle, columnName, "")
            Catch ex As Exception
                LogErrorMsgWithGridName("Error in GetCustomDisplayText (non-event handler)", ex)
            End Try
            Return ""
        End Function


        ''' <summary>
        ''' Get the custom display text for a cell
        ''' </summary>
        ''' <param name="cellValue">Cell value. Nothing if called by GridDE.GetDisplayText</param>
        ''' <param name="rowHandle">Row handle</param>
        ''' <param name="columnName">Column name</param>
        ''' <param name="displayFormatString">Value passed in by the event handler to set if possible 
        ''' (Not used if called by GridDE.GetDisplayText). Passed ByRef: setting this variable will change
        ''' the format string in the event handler</param>
        ''' <returns>Formatted value</returns>
        Private Function GetCustomDisplayText(ByVal cellValue As Object, rowHandle As Integer,
                                              ByVal columnName As String, ByRef displayFormatString As String) As String
            ' Works in two stages. The Select Case picks either a finished displayString or a
            ' format string dispStrg, from the column's displayType and its resourceFormatProperty
            ' (held in links). A non-empty dispStrg is then applied by value type: DoubleToStr for
            ' Double or Decimal, DateTimeToStr for DateTime, String.Format for anything else.
            ' Nothing or DBNull shows the resource string named by emptyResourceProperty, or an
            ' empty string.
            Dim displayString As String
            Dim col As DataColumn = DataSourceDataTable.Columns(columnName)
            If cellValue Is Nothing OrElse cellValue Is DBNull.Value Then
                Dim resProp As String = CType(col.ExtendedProperties("emptyResourceProperty"), String)
                If Not String.IsNullOrEmpty(resProp) Then
                    displayString = Main.Strings.GetValue(resProp, False)
                Else
                    displayString = ""
                End If
            ElseIf DataSourceDataTable IsNot Nothing Then
                Dim ct As ptGridFormatType = CType(col.ExtendedProperties("displayType"), ptGridFormatType)
                Dim links As String = CType(col.ExtendedProperties("resourceFormatProperty"), String)
                ' Only Double and Decimal count as numbers; Integer and other numeric types fall
                ' outside every isNumber branch.
                Dim isNumber As Boolean = (TypeOf cellValue Is Double) OrElse (TypeOf cellValue Is Decimal)
                Dim isDateTime As Boolean = (TypeOf cellValue Is DateTime)
                Dim dr As DataRow = GetDataRow(rowHandle)
                Dim dispStrg As String

                Select Case CType(col.ExtendedProperties("displayType"), ptGridFormatType)
                    Case ptGridFormatType.Normal
                        ' Normal uses the column's own format string when one is set and leaves
                        ' the final stage to apply it. With none, the value's ToString is used
                        ' directly.
                        dispStrg = displayFormatString
                        If String.IsNullOrEmpty(dispStrg) Then
                            displayString = cellValue.ToString
                        End If
                    Case ptGridFormatType.ProductPriceString
                        If isNumber Then
                            Dim priceStr As String = ""
                            ' The linked column holds the price string passed to
                            ' PriceFormatString. An empty link, or a link to a missing column,
                            ' leaves no format.
                            If Not String.IsNullOrEmpty(links) AndAlso DataSourceDataTable.Columns.Contains(links) Then
                                priceStr = dr.Item(links)
                            End If
                            If Not String.IsNullOrEmpty(priceStr) Then
                                dispStrg = Utilities.Format.PriceFormatString(CType(priceStr, String))
                            End If
                        End If
                    Case ptGridFormatType.StrikePriceString
                        ' The linked column holds an object whose type decides the strike format.
                        ' A position or option quote supplies product or symbol and expiry. A
                        ' quote range uses its first item's symbol and the range itself. An
                        ' Integer is passed straight through. Anything else leaves no format.
                        If isNumber Then
                            Dim obj As Object = Nothing
                            If Not String.IsNullOrEmpty(links) AndAlso DataSourceDataTable.Columns.Contains(links) Then
                                obj = dr.Item(links)
                            End If
                            If (TypeOf obj Is BridgeTraderInterfaces.IBTPosition) Then
                                With CType(obj, BridgeTraderInterfaces.IBTPosition)
                                    dispStrg = Models.Application.ApplicationModel.FinancialDataFormatsInstance.GetStrikeFormatString(.Product, .ExpirationDate)
                                End With
                            ElseIf (TypeOf obj Is MibeVanPricesInterfaces.IOptionQuote) Then
                                With CType(obj, MibeVanPricesInterfaces.IOptionQuote)
                                    dispStrg = Models.Application.ApplicationModel.FinancialDataFormatsInstance.GetStrikeFormatString(.Symbol, .ExpirationDate)
                                End With
                            ElseIf (TypeOf obj Is MibeVanPricesInterfaces.IOptionQuoteRange) Then
                                Dim quoteRange As MibeVanPricesInterfaces.IOptionQuoteRange = CType(obj, MibeVanPricesInterfaces.IOptionQuoteRange)
                                If quoteRange.Count > 0 Then
                                    dispStrg = Models.Application.ApplicationModel.FinancialDataFormatsInstance.GetStrikeFormatString(quoteRange.Item(0).Symbol, quoteRange)
                                End If
                            ElseIf TypeOf obj Is Integer Then
                                dispStrg = Models.Application.ApplicationModel.FinancialDataFormatsInstance.GetStrikeFormatString(CType(obj, Integer))
                            End If
                        End If
                    Case ptGridFormatType.NonPriceValueString
                        If (isNumber) Then
                            dispStrg = Utilities.Format.NonPriceValueFormatString(CType(cellValue, Double))
                        End If
                    Case ptGridFormatType.NonPriceValueStringWithCurrency
                        If (isNumber) Then
                            ' The currency from col.currency, e.g. "USD", is appended to the
                            ' format string itself, so it becomes part of the pattern handed to
                            ' DoubleToStr in the final stage.
                            dispStrg = Utilities.Format.NonPriceValueFormatString(CType(cellValue, Double))
                            If DataSourceDataTable.Columns.Contains("col.currency") AndAlso
                                Not IsDBNull(dr.Item("col.currency")) AndAlso
                                Not String.IsNullOrEmpty(CType(dr.Item("col.currency"), String)) Then
                                dispStrg &= " " & dr.Item("col.currency")
                            End If
                        End If
                    Case ptGridFormatType.DecimalFormatFixed
                        Dim decPlaces As Integer
                        ' resourceFormatProperty holds the number of decimal places as text, e.g.
                        ' "2" gives DecimalFormatString(2). Non-integer text leaves no format.
                        If (isNumber) AndAlso Integer.TryParse(links, decPlaces) Then
                            dispStrg = Utilities.Format.DecimalFormatString(decPlaces)
                        End If
                    Case ptGridFormatType.DecimalFormatByIBTPosition
                        If (isNumber) Then
                            Dim pos As BridgeTraderInterfaces.IBTPosition = Nothing

                            If Not String.IsNullOrEmpty(links) AndAlso DataSourceDataTable.Columns.Contains(links) _
                                Then pos = TryCast(dr.Item(links), BridgeTraderInterfaces.IBTPosition)

                            If (pos IsNot Nothing) Then
                                Dim rdLength As Integer
                                ' A zero value is formatted with 0 decimals; any other value uses
                                ' the position's CashRoundingLength.
                                If (CType(cellValue, Double) = 0.0) Then rdLength = 0 Else rdLength = pos.CashRoundingLength
                                dispStrg = Utilities.Format.DecimalFormatString(rdLength)
                            End If
                        End If
                    Case ptGridFormatType.FixedFormatString
                        ' resourceFormatProperty is used as a composite format string, e.g. "{0}
                        ' lots" with 5 gives "5 lots".
                        displayString = String.Format(links, cellValue)
                    Case ptGridFormatType.DateFormatWithShortDate, ptGridFormatType.DateFormatShortTimeOnly
                        If isDateTime Then
                            If (CType(col.ExtendedProperties("displayType"), ptGridFormatType) = ptGridFormatType.DateFormatWithShortDate) Then dispStrg = Utilities.Conversion.DateTimeShortStrFormat(False)
                            ' "t" is the .NET standard short time pattern.
                            If (CType(col.ExtendedProperties("displayType"), ptGridFormatType) = ptGridFormatType.DateFormatShortTimeOnly) Then dispStrg = "t"
                        End If
                    Case ptGridFormatType.ResourceDisplayString
                        ' The cell value is itself a resource key; the key text is shown when no
                        ' resource exists for it.
                        displayString = Main.Strings.GetValueWithDefault(cellValue.ToString, cellValue.ToString)
                    Case ptGridFormatType.ResourceFormatString   'ISSUE 793
                        ' The resource named by resourceFormatProperty supplies the format. It is
                        ' also written to the ByRef displayFormatString so that the column's
                        ' DisplayFormat keeps it.
                        If Not String.IsNullOrEmpty(links) Then
                            Dim dp As String = Main.Strings.GetValue(links, False)
                            If Not String.IsNullOrEmpty(dp) Then
                                displayFormatString = dp
                                dispStrg = dp
                            End If
                        End If

                End Select

                ' When no format was chosen, displayString keeps whatever the case set.
                If Not String.IsNullOrEmpty(dispStrg) Then
                    If isNumber Then
                        displayString = Utilities.Format.DoubleToStr(CDbl(cellValue), dispStrg)
                    ElseIf isDateTime Then
                        displayString = Utilities.Conversion.DateTimeToStr(CDate(cellValue), dispStrg)
                    Else
                        displayString = String.Format(dispStrg, cellValue)
                    End If
                End If
            End If

            Return displayString
        End Function

#End Region

        ''' <summary>
        ''' Shows a sort image from the band's image list: ascending uses image 1, descending image
        ''' 0, and any other order -1 for no image. The image sits at the far edge.
        ''' </summary>
        Public Sub setBandSortImage(ByRef band As DevExpress.XtraGrid.Views.BandedGrid.GridBand, ByVal sort As ColumnSortOrder)
            Select Case sort
                Case ColumnSortOrder.Ascending
                    band.ImageIndex = 1
                Case ColumnSortOrder.Descending
                    band.ImageIndex = 0
                Case Else
                    band.ImageIndex = -1
            End Select
            band.ImageAlignment = StringAlignment.Far
        End Sub

        Public Property Resizing As Boolean
            Get
                Return m_blnResizing
            End Get
            Set(ByVal value As Boolean)
                m_blnResizing = value
            End Set
        End Property

        ''' <summary>
        ''' Set by callers while a popup is open; RaiseCustomDrawBandHeader then skips its header
        ''' font and filter glyph.
        ''' </summary>
        Public Property ShowingPopup As Boolean
            Get
                Return m_showingPopup
            End Get
            Set(ByVal value As Boolean)
                m_showingPopup = value
            End Set
        End Property

        ''' <summary>
        ''' The parameterless best fit goes through the overload with False, so auto width is
        ''' recalculated from the grid width straight after the base fit.
        ''' </summary>
        Public Overrides Sub BestFitColumns()
            BestFitColumns(False)
        End Sub

        Public Overloads Sub BestFitColumns(ByVal setColAutoWidthAfterFit As Boolean)
            ' Off the UI thread, the call re-runs synchronously through Invoke, so the caller
            ' waits for the layout to finish.
            If (GridControl?.InvokeRequired = True) Then
                'Changing the layout of the columns must be performed on the Grid control UI thread
                GridControl.Invoke(New Action(Of Boolean)(AddressOf BestFitColumns), setColAutoWidthAfterFit)
                Exit Sub
            End If

            MyBase.BestFitColumns()
            If Not setColAutoWidthAfterFit Then
                ' set the column auto width to false so it doesn't maintain the auto width when re-sizing the grid
                CType(Me.GridControl, PTGridDE)?.SetColumnAutoWidthBasedOnGridWidth()
            End If
            If DataSourceDataTable IsNot Nothing Then
                Try
                    For Each dc As DataColumn In DataSourceDataTable.Columns
                        Dim bandPadding As Integer
                        ' A column can widen its band after the fit. bandDepthKey names the band
                        ' in BandCollection and bestFitPaddingWidth gives the extra pixels, e.g.
                        ' key "1col.bid" with padding 12 adds 12 to that band's width. Unknown
                        ' keys are ignored, and errors are logged.
                        If dc.ExtendedProperties.ContainsKey("bestFitPaddingWidth") AndAlso dc.ExtendedProperties.ContainsKey("bandDepthKey") Then
                            Dim bk As String = CType(dc.ExtendedProperties("bandDepthKey"), String)
                            bandPadding = CType(dc.ExtendedProperties("bestFitPaddingWidth"), Integer)
                            Dim b As GridBand = Nothing
                            If BandCollection.TryGetValue(bk, b) Then b.Width += bandPadding
                        End If
                    Next
                Catch ex As Exception
                    LogErrorMsgWithGridName("BestFit error", ex)
                End Try
            End If

            ' Detail views are re-laid out, and rows that were expanded are collapsed and
            ' re-expanded so their details pick up the new widths.
            UpdateDetailViewsLayout()
            ExpandAllRows(True, True)
            If setColAutoWidthAfterFit Then
                CType(Me.GridControl, PTGridDE)?.SetColumnAutoWidthBasedOnGridWidth()
            End If
        End Sub

        ''' <summary>
        ''' Setting a non-null style applies it through UpdateStyle. m_styleInitialized turns True
        ''' only when the setter replaces a Nothing style, after that first UpdateStyle, so the
        ''' first application never triggers BestFitColumns. A style assigned in the constructor
        ''' bypasses the setter and leaves the flag False.
        ''' </summary>
        Public Property Style As PTGridStyle
            Get
                Return m_style
            End Get
            Set(ByVal value As PTGridStyle)
                Dim noStyle As Boolean = (m_style Is Nothing)
                m_style = value
                If value IsNot Nothing Then UpdateStyle()
                If noStyle Then m_styleInitialized = True
            End Set
        End Property

#Region "Font support"

        ' these 3 properties are to track the previous settings to see if font settings has changed
        Public Property SaveRowFont As Font

        ''' <summary>
        ''' Last header font applied. UpdateStyle compares against it to decide whether to reapply
        ''' it, rebuild the bands and best fit.
        ''' </summary>
        Public Property SaveHeaderFont As Font

        ''' <summary>
        ''' Last empty-area background applied. Nothing means none has been applied yet, which
        ''' forces UpdateStyle to set it.
        ''' </summary>
        Public Property SaveEmptyBackColor As Nullable(Of Color)

#End Region


        ''' <summary>
        ''' Resolves the bound DataTable from a BindingSource whose DataSource is a DataTable, or
        ''' from a DataView's Table. Any other data source gives Nothing, which the data methods
        ''' here check for.
        ''' </summary>
        Protected ReadOnly Property DataSourceDataTable As DataTable
            Get
                Dim dt As DataTable
                Dim bsrc As BindingSource = TryCast(Me.DataSource, BindingSource)
                If bsrc IsNot Nothing Then
                    dt = TryCast(bsrc.DataSource, DataTable)
                Else
                    Dim dv As DataView = TryCast(Me.DataSource, DataView)
                    If dv IsNot Nothing Then
                        dt = dv.Table
                    Else
                        dt = Nothing
                    End If
                End If
                Return dt
            End Get
        End Property

        ''' <summary>
        ''' Returns the constant UseViewName, the name this view type reports to the grid.
        ''' </summary>
        Protected Overrides ReadOnly Property ViewName() As String
            Get
                Return UseViewName
            End Get
        End Property

        Public Const UseViewName As String = "PTGridDEView"

        ''' <summary>
        ''' Creates the custom options object so that the shadowed OptionsView property can TryCast
        ''' it back; with a base options object that TryCast would return Nothing.
        ''' </summary>
        Protected Overrides Function CreateOptionsView() As ColumnViewOptionsView
            Return New PTGridDEBandedGridOptionsView()
        End Function

#Region "Setting Detail View Layout"

        ''' <summary>
        ''' Any column width change re-lays out the open detail views before the base handling runs.
        ''' </summary>
        Protected Overrides Sub OnColumnWidthChanged(ByVal column As GridColumn)
            UpdateDetailViewsLayout()
            MyBase.OnColumnWidthChanged(column)
        End Sub

        ''' <summary>
        ''' When the resized band is a top-level band at or after the last visible position, column
        ''' auto width is turned off and the band's first column widened by 5 pixels. For example,
        ''' with four visible bands, index 3 qualifies. The owning PTGridDE then recomputes auto
        ''' width from the grid width. Bands without columns skip both steps but still update detail
        ''' layout.
        ''' </summary>
        Protected Overrides Sub OnBandWidthChanged(ByVal band As GridBand)
            If band.Columns.Count > 0 Then
                If Me.Bands.Contains(band) AndAlso band.Index >= (Bands.VisibleBandCount - 1) Then
                    OptionsView.ColumnAutoWidth = False
                    band.Columns(0).Width += 5
                End If

                If Me.GridControl IsNot Nothing Then
                    CType(Me.GridControl, PTGridDE).SetColumnAutoWidthBasedOnGridWidth()
                End If
            End If
            UpdateDetailViewsLayout()
            MyBase.OnBandWidthChanged(band)
        End Sub

        ''' <summary>
        ''' Expands master rows by data row index, 0 to DataRowCount - 1. With
        ''' onlyIfPreviouslyExpanded, only rows already expanded are touched. condenseFirst
        ''' collapses each row before expanding it again, which rebuilds its detail views. Off the
        ''' UI thread, it re-runs itself synchronously through the dlgExpand delegate.
        ''' </summary>
        Protected Sub ExpandAllRows(ByVal condenseFirst As Boolean, ByVal onlyIfPreviouslyExpanded As Boolean)
            If GridControl IsNot Nothing Then
                If GridControl.InvokeRequired Then
                    GridControl.Invoke(New dlgExpand(AddressOf ExpandAllRows), condenseFirst, onlyIfPreviouslyExpanded)
                Else
                    Try
                        ' with these changes, the left coordinate will not be set until all changes are made. The EndUpdate will set the LeftCoord
                        Me.BeginUpdate()
                        For i As Integer = 0 To DataRowCount - 1
                            If Not onlyIfPreviouslyExpanded OrElse GetMasterRowExpanded(i) Then
                                If condenseFirst Then
                                    SetMasterRowExpanded(i, False)
                                End If
                                SetMasterRowExpanded(i, True)
                            End If
                        Next
                    Finally
                        Me.EndUpdate()
                    End Try

                    UpdateDetailViewsLayout()
                End If
            End If
        End Sub

        Public Sub ExpandAllRows()
            ExpandAllRows(False, False)
        End Sub

        ' route the child expanded to the parent level if that property is set on the detail view
        Protected Overrides Sub RaiseMasterRowExpanded(ByVal rowHandle As Integer, ByVal relationIndex As Integer)
            ' Before the base raises the event, the master's first visible column gets a minimum
            ' width covering the detail's first column plus the detail's level indent, indicator
            ' width and client offset, e.g. 40 + 16 + 20 + 2 = 78. This keeps the master column at
            ' least as wide as the detail column it lines up with.
            Dim detailView As ColumnView = GetDetailView(rowHandle, relationIndex)
            Dim info As GridViewInfo = CType(detailView.GetViewInfo(), GridViewInfo)
            Dim indicatorWidth As Integer = info.ViewRects.Client.X - info.ViewRects.Bounds.X
            VisibleColumns(0).MinWidth = detailView.VisibleColumns(0).MinWidth + info.LevelIndent + info.ViewRects.IndicatorWidth + indicatorWidth
            MyBase.RaiseMasterRowExpanded(rowHandle, relationIndex)
        End Sub

        ''' <summary>
        ''' Calls LayoutChanged on each open detail view of the visible rows, then recurses into
        ''' their own detail views, all inside BeginUpdate/EndUpdate. Only detail views of this
        ''' class are visited. Nothing happens when AutoSynchronizeDetailsLayout is off.
        ''' </summary>
        Protected Overridable Sub UpdateDetailViewsLayout()
            If OptionsView.AutoSynchronizeDetailsLayout Then
                Try
                    ' with these changes, the left coordinate will not be set until all changes are made. The EndUpdate will set the LeftCoord
                    Me.BeginUpdate()
                    Dim rh As Integer = TopRowIndex
                    Dim rhh As Integer = GetVisibleRowHandle(rh)
                    While rhh <> System.Int32.MinValue
                        For i As Integer = 0 To GetRelationCount(rhh) - 1
                            Dim detailView As PTGridDEBandedGridViewBase = TryCast(GetDetailView(rhh, i), PTGridDEBandedGridViewBase)
                            If detailView IsNot Nothing Then
                                detailView.LayoutChanged()
                                detailView.UpdateDetailViewsLayout()
                            End If
                        Next
                        rhh = GetNextVisibleRow(rh)
                        rh = GetVisibleIndex(rhh)
                    End While
                Finally
                    Me.EndUpdate()
                End Try
            End If
        End Sub


        ''' <summary>
        ''' Signature that ExpandAllRows uses to marshal itself onto the UI thread.
        ''' </summary>
        Private Delegate Sub dlgExpand(ByVal condenseFirst As Boolean, ByVal onlyIfPreviouslyExpanded As Boolean)

#End Region

        Private m_style As PTGridStyle
        Private m_styleInitialized As Boolean = False
        Private m_blnResizing As Boolean = False
        Private m_showingPopup As Boolean = False
        ''' <summary>
        ''' Benchmarker for the table event handler, available to subclasses and logged on Dispose.
        ''' </summary>
        Protected m_tableEventHandlerBM As EvtaTro.ProTrader.Model.Interfaces.IBenchmarker

        ''' <summary>
        ''' Shadows the base property with the custom options type created by CreateOptionsView.
        ''' </summary>
        Public Shadows ReadOnly Property OptionsView As PTGridDEBandedGridOptionsView
            Get
                Return TryCast(MyBase.OptionsView, PTGridDEBandedGridOptionsView)
            End Get
        End Property

#Region " Private Menu support"

        ''' <summary>
        ''' Row handle under the mouse, set by callers; it drives the hover highlight and the link
        ''' underline. Int32.MinValue means no row.
        ''' </summary>
        Public Property MouseOverRowHandle() As Integer
            Get
                Return m_mouseOverRowHandle
            End Get
            Set(ByVal value As Integer)
                m_mouseOverRowHandle = value
            End Set
        End Property
        Private m_mouseOverRowHandle As Integer = Int32.MinValue

        ''' <summary>
        ''' Field name of the column under the mouse. It is paired with MouseOverRowHandle to pick
        ''' the one link cell to underline.
        ''' </summary>
        Public Property MouseOverColumnFieldName As String
            Get
                Return m_mouseOverColumnFieldName
            End Get
            Set(ByVal value As String)
                m_mouseOverColumnFieldName = value
            End Set
        End Property
        Private m_mouseOverColumnFieldName As String = ""
#Region "Local function for re-sizing functions"

        ''' <summary>
        ''' Sets each visible band's MinWidth to its caption width in the header font, plus 20 when
        ''' its first column allows sorting, plus 4. A 60-pixel caption on a sortable band gets 84.
        ''' A band that fails measuring, such as one with no columns, keeps its old minimum.
        ''' </summary>
        Private Sub setMinimumWidths()

            ' set the minimum widths for the bands
            Dim gi As New DevExpress.Utils.Drawing.GraphicsInfo
            Try
                ' A measuring Graphics is taken from GraphicsInfo and released in Finally.
                Dim g As Graphics = gi.AddGraphics(Nothing)
                For Each b As DevExpress.XtraGrid.Views.BandedGrid.GridBand In BandCollection.Values
                    ' make sure each band can be read
                    If b.Visible Then
                        Try
                            ' hold onto the minimum width and pass onto the image if adding one
                            Dim minWidth As Integer = g.MeasureString(b.Caption, CType(Style.fontHeader.ToFont, Font)).ToSize.Width
                            If b.Columns(0).OptionsColumn.AllowSort <> DefaultBoolean.False Then minWidth += 20
                            b.MinWidth = minWidth + 4

                        Catch ex As Exception
                        End Try
                    End If
                Next
            Finally
                gi.ReleaseGraphics()
            End Try
        End Sub

#End Region

#End Region
        Private m_bands As New Dictionary(Of String, GridBand)
        ''' <summary>
        ''' Maps row handle, then column name, to the last direction and change count.
        ''' ValueComparisonStatus writes it and ResetValueComparisonStatuses clears it per row.
        ''' </summary>
        Private m_valueComparisonStatuses As New Dictionary(Of Integer, Dictionary(Of String, newValueComparisonStruct))
        Private m_headerMenuItems As New Dictionary(Of String, MenuItem)
        Private m_headerContextMenu As New System.Windows.Forms.ContextMenu
        Protected ReadOnly Property HeaderMenuItems() As Dictionary(Of String, MenuItem)
            Get
                Return m_headerMenuItems
            End Get
        End Property

        Protected ReadOnly Property HeaderContextMenu() As System.Windows.Forms.ContextMenu
            Get
                Return m_headerContextMenu
            End Get
        End Property

        ''' <summary>
        ''' Row handle of the last row-area menu request, or Int32.MinValue when the last request
        ''' hit elsewhere.
        ''' </summary>
        Public MenuShownForRowHandle As Integer = Int32.MinValue

        ''' <summary>
        ''' After an object is dragged and dropped, previously expanded rows are collapsed and
        ''' re-expanded so their detail views match the new layout.
        ''' </summary>
        Protected Overrides Sub RaiseDragObjectDrop(ByVal e As DragObjectDropEventArgs)
            MyBase.RaiseDragObjectDrop(e)
            ExpandAllRows(True, True)
        End Sub

#Region "Language Updates"
        ''' <summary>
        ''' Runs on the workspace language event. It re-captions bands and columns, both context
        ''' menus and the column summaries, then re-measures band minimum widths because captions
        ''' change length.
        ''' </summary>
        Protected Sub UpdateLanguage()
            UpdateBandsCaption(Bands)
            UpdateMenuItemsCaptions(ContextMenu.MenuItems)
            UpdateMenuItemsCaptions(HeaderContextMenu.MenuItems)
            If DataSourceDataTable IsNot Nothing Then
                For Each col As DataColumn In DataSourceDataTable.Columns
                    SetSummaryInfo(col)
                Next
            End If
            setMinimumWidths()
        End Sub

        ''' <summary>
        ''' Looks up the grid column with the same name as the data column; data columns not shown
        ''' in the grid are skipped.
        ''' </summary>
        Private Sub SetSummaryInfo(ByVal col As DataColumn)
            Dim gCol As BandedGridColumn = Columns(col.ColumnName)
            If gCol IsNot Nothing Then
                SetSummaryInfo(col, gCol)
            End If
        End Sub

        ''' <summary>
        ''' Applies the summaryInfo object stored in the column's ExtendedProperties to the grid
        ''' column's summary item, with resource tokens in the format replaced by current text.
        ''' Columns without summaryInfo or a summary item are left alone.
        ''' </summary>
        Protected Shared Sub SetSummaryInfo(ByVal col As DataColumn, ByVal gc As BandedGridColumn)
            Dim sinfo As PTGridDEView.SummaryInfo = CType(col.ExtendedProperties("summaryInfo"), PTGridDEView.SummaryInfo)
            If Not sinfo Is Nothing Then
                If Not gc?.SummaryItem Is Nothing Then
                    gc.SummaryItem.DisplayFormat = Main.Strings.DetokenizeValue(sinfo.Format)
                    gc.SummaryItem.FieldName = sinfo.FieldName
                    gc.SummaryItem.SummaryType = sinfo.SummaryType
                End If
            End If
        End Sub

        ''' <summary>
        ''' Sets captions from resources recursively: a band by its Name, a column by its FieldName.
        ''' Line breaks and runs of whitespace collapse to single spaces, so "Last" plus a newline
        ''' plus "Price" becomes "Last Price".
        ''' </summary>
        Private Sub UpdateBandsCaption(ByRef bnds As GridBandCollection)
            If bnds IsNot Nothing Then
                For Each band As GridBand In bnds
                    If band.Name IsNot Nothing AndAlso band.Name.Length > 0 Then
                        band.Caption = Main.Strings.GetValue(band.Name)
                    End If
                    If (Not String.IsNullOrEmpty(band.Caption)) Then
                        band.Caption = System.Text.RegularExpressions.Regex.Replace(band.Caption.Replace(vbLf, " ").Replace(vbCr, " "), "\s+", " ")
                    End If
                    ' set if for the child bands
                    If band.Children IsNot Nothing AndAlso band.Children.Count > 0 Then
                        UpdateBandsCaption(band.Children)
                    End If
                    For Each col As GridColumn In band.Columns
                        If col.FieldName.Length > 0 Then
                            col.Caption = Main.Strings.GetValue(col.FieldName)
                        End If
                        If Not String.IsNullOrEmpty(col.Caption) Then
                            col.Caption = System.Text.RegularExpressions.Regex.Replace(col.Caption.Replace(vbLf, " ").Replace(vbCr, " "), "\s+", " ")
                        End If
                    Next
                Next
            End If
        End Sub

        ''' <summary>
        ''' Builds each item's text from its Tag. The Tag is split on spaces, each key is looked up,
        ''' and the results are joined by " &gt; ", so a Tag of "a b" yields the text for a, then "
        ''' &gt; ", then the text for b. Items without a Tag keep their text, and sub-items are
        ''' processed recursively either way.
        ''' </summary>
        Private Sub UpdateMenuItemsCaptions(ByRef menuItems As Menu.MenuItemCollection)
            If menuItems IsNot Nothing Then
                For Each mItem As MenuItem In menuItems
                    If mItem.Tag IsNot Nothing AndAlso mItem.Tag.ToString.Length > 0 Then

                        Dim act As String = CType(mItem.Tag, String)
                        mItem.Text = ""
                        If act.Contains(" ") Then
                            Do While act.Contains(" ")
                                mItem.Text += Main.Strings.GetValue(act.Substring(0, act.IndexOf(" ")).Trim) & " > "
                                Try
                                    act = act.Substring(act.IndexOf(" ") + 1)
                                Catch ex As Exception
                                    act = ""
                                End Try
                            Loop
                        End If
                        If Not String.IsNullOrEmpty(act) Then
                            mItem.Text += Main.Strings.GetValue(act)
                        End If
                        mItem.Text = mItem.Text.Replace(vbCrLf, " ").Replace(vbCr, " ").Replace(vbLf, " ").Trim
                    End If
                    UpdateMenuItemsCaptions(mItem.MenuItems)
                Next
            End If
        End Sub

        ''' <summary>
        ''' Reapplies the style inside BeginDataUpdate/EndDataUpdate. Each setting is compared with
        ''' its saved copy, and only changed ones are written: row font and colour, band header font
        ''' and colour, and the empty-area background. A new row or header font also calls for a
        ''' best fit, and a new header font rebuilds the band list and minimum widths. A repaint,
        ''' and a best fit once m_styleInitialized is True, follow only when something changed.
        ''' </summary>
        Protected Sub UpdateStyle()
            Me.BeginDataUpdate()
            Try
                ' Refresh errors are ignored, so a failed refresh does not stop the style from
                ' being applied.
                Me.RefreshRows(False, False)
            Catch ex As Exception
            End Try
            Dim needRepaint As Boolean = False
            Dim needBestFit As Boolean = False

            ' update Row font
            Dim fReferenceRow As PTXmlFont = m_style.fontRow
            If (SaveRowFont Is Nothing) OrElse (SaveRowFont <> fReferenceRow) Then
                appearance.Row.Font = fReferenceRow.ToFont
                ' The saved copy records what was applied, for the next comparison.
                SaveRowFont = New Font(fReferenceRow.ToFont, fReferenceRow.style)
                needRepaint = True
                needBestFit = True
            End If
            If fReferenceRow.foreColor IsNot Nothing AndAlso appearance.Row.ForeColor <> fReferenceRow.foreColor Then
                appearance.Row.ForeColor = fReferenceRow.foreColor.ToColor
                needRepaint = True
            End If
            ' update Header font
            Dim fReferenceHeader As PTXmlFont = m_style.fontHeader
            If (SaveHeaderFont Is Nothing) OrElse (SaveHeaderFont <> fReferenceHeader) Then
                appearance.BandPanel.Font = fReferenceHeader.ToFont
                RefreshBandList()
                SaveHeaderFont = New Font(fReferenceHeader.ToFont, fReferenceHeader.style)
                needRepaint = True
                needBestFit = True
            End If
            If Not fReferenceHeader.foreColor Is Nothing AndAlso Not appearance.BandPanel.ForeColor = fReferenceHeader.foreColor Then
                appearance.BandPanel.ForeColor = CType(fReferenceHeader.foreColor.ToColor, Color)
                needRepaint = True
            End If

            Dim bckColEmpty As PTXmlColor = m_style.backColorEmpty
            If SaveEmptyBackColor Is Nothing OrElse (SaveEmptyBackColor <> bckColEmpty.ToColor) Then
                appearance.Empty.BackColor = bckColEmpty.ToColor
                SaveEmptyBackColor = bckColEmpty.ToColor
                needRepaint = True
            End If
            If needRepaint Then
                If needBestFit And m_styleInitialized Then BestFitColumns()
                Invalidate()
            End If
            Me.EndDataUpdate()
        End Sub

#End Region

        ''' <summary>
        ''' Identity keys for the custom events in each instance's EventHandlerList. They are shared
        ''' because only object identity matters, and Assign relies on both views using the same
        ''' keys.
        ''' </summary>
        Private Shared ReadOnly hoverRowCellKey As New Object()
        Private Shared ReadOnly doubleClickRowCellKey As New [Object]()
        Private Shared ReadOnly linkCellClickedKey As New [Object]()
        Private Shared ReadOnly showRowCellMenuKey As New [Object]()
        Private Shared ReadOnly spinEditClickCellKey As New [Object]()

    End Class
End Namespace
