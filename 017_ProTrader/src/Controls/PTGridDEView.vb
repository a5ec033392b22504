' Runs a DevExpress banded grid view over one in-memory DataTable whose columns carry their
' display settings in ExtendedProperties. Callers declare columns with CreateDataColumn, where a
' caption path such as Bid|Size decides how bands nest, then call CreateLayout to build bands,
' columns and the header menu and to bind the table. Rows then change through AddData, MergeData,
' ClearColumnData and RemoveDataRows. These match rows on key fields using a cache of Select
' results, insert, update or delete rows, drop the cache when key values or the row set change,
' and raise MergedData. Load and Save copy band order, sort, width, visibility, the filter and
' persistent row values to and from the workspace XML objects. Methods that touch the table move
' to the grid's UI thread when needed and hold the table's Rows.SyncRoot lock, which other code
' changing the table should take as well.
Imports DevExpress.Skins
Imports DevExpress.Utils
Imports DevExpress.Utils.Drawing
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid.Views.BandedGrid
Imports DevExpress.XtraGrid.Views.BandedGrid.ViewInfo
Imports EvtaTro.ProTrader.Model.Interfaces
Imports Models.Application

Namespace Controls
Public Class PTGridDEView
    Inherits PTGridDEBandedGridViewBase
#Region "Local variables"

    ''' <summary>
    ''' The editor items below are created on first request by CellEditor, one per special cell
    ''' type, and shared by every column of that type. The WithEvents ones get their Handles methods
    ''' attached at the moment CellEditor assigns them.
    ''' </summary>
    Dim ptGridRichEdit As DevExpress.XtraEditors.Repository.RepositoryItemRichTextEdit
    Dim WithEvents ptGridSymbolCombo As DevExpress.XtraEditors.Repository.RepositoryItemComboBox
    Dim WithEvents ptGridCheckEdit As DevExpress.XtraEditors.Repository.RepositoryItemCheckEdit
    Dim WithEvents ptGridNumericUpDown As DevExpress.XtraEditors.Repository.RepositoryItemSpinEdit

    Private m_blnCallBestFitOnFirstRefresh As Boolean = True 'Only call our best-fit on first refresh when underlying data changes and we havnt called bestfit (this can be over-ridden in code for stream grids)

    ''' <summary>
    ''' Holds the single underlying table. CreateDataColumn, CreateLayout and Load all use Tables(0)
    ''' and add it when the set is empty. RemoveAllDataColumns replaces the whole set, so the grid
    ''' keeps showing the old table until CreateLayout binds the new one.
    ''' </summary>
    Private m_dsUnderlying As New DataSet
    ''' <summary>
    ''' Maps a row-filter string built in MergeData, such as Symbol = 'ABC' and Side = 'B', to the
    ''' rows DataTable.Select returned for it. Entries are added only for non-empty results of
    ''' updates that carry new data. The whole cache is dropped whenever a key value, the row set or
    ''' the table itself changes.
    ''' </summary>
    Private m_matchingRowsCache As New Dictionary(Of String, DataRow())
    ''' <summary>
    ''' Names of the columns that have taken part in a cached filter. A write to one of them can
    ''' change which rows that filter would return, so UpdateDataSourceRowFieldFromGridCell reports
    ''' such writes and the symbol combo handler clears the caches for them.
    ''' </summary>
    Private m_matchingColumns As New HashSet(Of String)
    ''' <summary>
    ''' Backing flag for VScrollBarChanged; set to True by the scroll handler below.
    ''' </summary>
    Private m_vScrollBarChanged As Boolean = False

    ''' <summary>
    ''' Benchmarker wrapped around each stage of MergeData. It is obtained only when the constructor
    ''' runs with defaultSetup and stays Nothing otherwise.
    ''' </summary>
    Private m_mergeDataBM As IBenchmarker

#End Region
#Region "Private Events"
    ''' <summary>
    ''' Raised by the symbol combo handler after the new symbol has been written to the focused row,
    ''' carrying the old text, the new text and the row handle.
    ''' </summary>
    Public Event SymbolComboValueChanged(ByVal sender As Object, ByVal e As SymbolComboEventArgs)
#End Region
#Region "Constructors"
    ''' <summary>
    ''' The parameterless and grid-only constructors both take the full setup path with defaultSetup
    ''' True.
    ''' </summary>
    Public Sub New()
        Me.New(Nothing, True)
    End Sub

    Public Sub New(ByVal grid As DevExpress.XtraGrid.GridControl)
        Me.New(grid, True)
    End Sub

    ''' <summary>
    ''' Configures fonts, options and look-and-feel: column headers hidden, user sorting, grouping
    ''' and filtering switched off, and editors opened on mouse down. With defaultSetup the skin is
    ''' fixed, its sort shape images are copied into Images and the merge benchmarker is fetched.
    ''' With defaultSetup False none of those three steps run.
    ''' </summary>
    Public Sub New(ByVal grid As DevExpress.XtraGrid.GridControl, ByVal defaultSetup As Boolean)

        MyBase.New(grid)

        Me.Appearance.BandPanel.Font = Me.SaveHeaderFont
        Me.Appearance.BandPanel.Options.UseFont = True
        ' A height of -1 leaves the band panel height, and the row height below, to be worked out
        ' from the fonts just assigned rather than a fixed pixel value.
        Me.BandPanelRowHeight = -1

        Me.Appearance.Row.Font = Me.SaveRowFont
        Me.Appearance.Row.Options.UseFont = True
        Me.RowHeight = -1


        Me.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.FocusRectStyle = DevExpress.XtraGrid.Views.Grid.DrawFocusRectStyle.None
        ' Editor buttons are drawn in every cell, not only the focused one. The numeric spin
        ' button is still hidden separately until its cell is clicked.
        Me.ShowButtonMode = DevExpress.XtraGrid.Views.Base.ShowButtonModeEnum.ShowAlways
        Me.OptionsBehavior.Editable = True

        Me.OptionsBehavior.EditorShowMode = DevExpress.Utils.EditorShowMode.MouseDown

        Me.OptionsCustomization.AllowColumnResizing = True
        Me.OptionsCustomization.AllowColumnMoving = True
        Me.OptionsCustomization.AllowFilter = False
        Me.OptionsCustomization.AllowGroup = False
        Me.OptionsCustomization.AllowQuickHideColumns = False
        Me.OptionsCustomization.AllowSort = False

        Me.OptionsCustomization.AllowChangeBandParent = False
        Me.OptionsCustomization.AllowChangeColumnParent = False

        Me.OptionsSelection.EnableAppearanceFocusedCell = False
        Me.OptionsSelection.EnableAppearanceFocusedRow = False
        Me.OptionsSelection.EnableAppearanceHideSelection = False
        Me.OptionsSelection.UseIndicatorForSelection = False

        Me.OptionsView.ShowColumnHeaders = False
        Me.OptionsView.EnableAppearanceEvenRow = False
        Me.OptionsView.EnableAppearanceOddRow = False

        Me.OptionsView.ShowGroupPanel = False
        Me.OptionsView.ShowIndicator = False
        Me.OptionsView.ShowVertLines = False
        Me.OptionsView.ColumnAutoWidth = True     'Columns will fill the grid control when changed
        Me.OptionsFilter.AllowFilterEditor = False

        Me.Appearance.VertLine.Options.UseBackColor = True
        Me.Appearance.VertLine.BackColor = Color.Black
        Me.OptionsView.ShowHorzLines = False
        Me.Appearance.HorzLine.Options.UseBackColor = True
        Me.Appearance.HorzLine.BackColor = Color.Black

        Me.LookAndFeel.UseDefaultLookAndFeel = True
        Me.LookAndFeel.Style = DevExpress.LookAndFeel.LookAndFeelStyle.Skin
        Me.LookAndFeel.UseWindowsXPTheme = False 'This throws an exception on our software because windows xp does not use manifest file!
        'to under that this needs to be set, this is from the bottom of the Row positioning with sort arrows. It is to do with DevExpress versions.
        If defaultSetup Then
            ' The sort shape element is read from the skin set on this line, so Images holds that
            ' skin's sort arrows.
            Me.LookAndFeel.SetSkinStyle("Seven Classic")
            Dim aSkinElement As SkinElement = GridSkins.GetSkin(Me.LookAndFeel)(GridSkins.SkinSortShape)
            Me.Images = aSkinElement.Image.GetImages
            'hook up performance monitoring
            m_mergeDataBM = ApplicationModel.GetDebugBenchmarker()

        End If
    End Sub
#End Region
#Region "Dispose"
    ''' <summary>
    ''' Merge benchmark stats are logged only on an explicit Dispose (disposing True), and before
    ''' the base view releases its own resources.
    ''' </summary>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            LogBenchmarkerStats("MergeData", m_mergeDataBM)
        End If
        MyBase.Dispose(disposing)
    End Sub
#End Region

    ''' <summary>
    ''' Wraps the row count in event args and raises the custom MergedData event. It is called once
    ''' at the end of each MergeData run on the UI thread.
    ''' </summary>
    Private Sub OnMergedData(ByVal rowsChanged As Integer)
        Dim e As New mergedDataEventArgs(rowsChanged)
        RaiseEvent MergedData(Me, e)
    End Sub

    ''' <summary>
    ''' Both caches are cleared together, so the set of matching columns never refers to filters
    ''' that are no longer cached.
    ''' </summary>
    Private Sub ClearMatchCaches()
        m_matchingColumns.Clear()
        m_matchingRowsCache.Clear()
    End Sub

    ''' <summary>
    ''' A cleared table leaves every cached DataRow array pointing at rows that are gone. The caches
    ''' are therefore dropped under the same rows lock that MergeData holds while it reads and fills
    ''' them.
    ''' </summary>
    Private Sub Table_TableCleared(sender As Object, e As DataTableClearEventArgs)
        Using ApplicationModel.CreateBenchmarkingSection(m_tableEventHandlerBM, "tblcleared")
            SyncLock DataSourceDataTable.Rows.SyncRoot
                Using ApplicationModel.CreateBenchmarkingSection(m_tableEventHandlerBM, "tblcleared-clearcaches")
                    ClearMatchCaches()
                End Using
            End SyncLock
        End Using
    End Sub

    ''' <summary>
    ''' Is used to prevent problems when sorting the grid. So call this from the Scroll change 
    ''' instead then you can tell when the scroll bar has changed. checking the GridcontrolState is not
    ''' complete enough.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property VScrollBarChanged() As Boolean
        Get
            Return m_vScrollBarChanged
        End Get
        Set(ByVal value As Boolean)
            m_vScrollBarChanged = value
        End Set
    End Property

    ''' <summary>
    ''' Marks the flag each time the vertical scroll bar reports a change.
    ''' </summary>
    Private Sub PTGridDE_VScrollBarChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        VScrollBarChanged = True
    End Sub

#Region "ProtraderPlus - PTGridDEView - Underlying Data table handling"
    ''' <summary>
    ''' Starts a fresh, empty DataSet so the next CreateDataColumn call creates a new table, and
    ''' drops caches that refer to the old rows. The grid still shows the old table until
    ''' CreateLayout binds again.
    ''' </summary>
    Public Sub RemoveAllDataColumns()
        m_dsUnderlying = New DataSet
        ClearMatchCaches()
    End Sub
    '''<summary>
    ''' Only needs to be done on non-bandtype grids
    ''' Essentially need to replace this function with some sort of function to layout the data table with an options flag to layout as a band
    ''' </summary>
    ''' <param name="FieldName"></param>
    ''' <param name="DataType"></param>
    ''' <remarks></remarks>
    Public Sub CreateDataColumn(ByVal fieldName As String, DataType As Type, Optional ByVal groupedCaptions As String() = Nothing,
                                Optional ByVal hAlignment As DevExpress.Utils.HorzAlignment = HorzAlignment.Far,
                                Optional ByVal cellType As ptGridColumnType = ptGridColumnType.Normal,
                                Optional ByVal displayType As ptGridFormatType = ptGridFormatType.Normal,
                                Optional ByVal rowPersistentKey As Boolean = False,
                                Optional ByVal compatID As Integer = -1,
                                Optional ByVal formatType As DevExpress.Utils.FormatType = DevExpress.Utils.FormatType.None,
                                Optional ByVal formatString As String = Nothing,
                                Optional ByVal forceIndex As Integer = -1,
                                Optional ByVal summaryInfo As SummaryInfo = Nothing,
                                Optional ByVal resourceFormatProperty As String = Nothing,
                                Optional ByVal emptyResourceProperty As String = Nothing,
                                Optional bestFitPaddingWidth As Integer? = Nothing)
        ' Records the column's display settings in ExtendedProperties, where CreateLayout, Load
        ' and Save read them back. Only the first table of the set is ever used. Adding a second
        ' column with the same field name fails with a DuplicateNameException from the column
        ' collection.
        Dim dtUnderlying As DataTable
        If m_dsUnderlying.Tables.Count = 0 Then dtUnderlying = m_dsUnderlying.Tables.Add Else dtUnderlying = m_dsUnderlying.Tables(0) 'Since we will only have 1 underlying table
        Dim column As New DataColumn(fieldName)

        column.ExtendedProperties.Add("hAlignment", hAlignment)
        column.ExtendedProperties.Add("cellType", cellType)
        column.ExtendedProperties.Add("displayType", displayType)
        column.ExtendedProperties.Add("backwardCompatID", compatID)
        column.ExtendedProperties.Add("rowPersistentKey", rowPersistentKey)

        column.ExtendedProperties.Add("formatType", formatType)
        column.ExtendedProperties.Add("formatString", formatString)
        column.ExtendedProperties.Add("forceIndex", forceIndex)

        column.ExtendedProperties.Add("summaryInfo", summaryInfo)

        column.ExtendedProperties.Add("resourceFormatProperty", resourceFormatProperty)
        column.ExtendedProperties.Add("emptyResourceProperty", emptyResourceProperty)
        ' The padding key exists only when a value is given, so readers must test for the key
        ' rather than expect a Nothing entry.
        If bestFitPaddingWidth.HasValue Then
            column.ExtendedProperties.Add("bestFitPaddingWidth", bestFitPaddingWidth.Value)
        End If

        column.Caption = ""
        Dim bandDepthKey As String = ""

        ' A shown column given no captions uses its field name as the only caption: Price gives
        ' caption Price and band key Price. NotShownInGrid columns keep an empty caption and get
        ' no bandDepthKey, which is what makes CreateLayout leave them out.
        If cellType <> ptGridColumnType.NotShownInGrid And groupedCaptions Is Nothing Then groupedCaptions = {fieldName}

        ' Caption parts are joined with a pipe and the band key by plain concatenation, then the
        ' trailing pipe is cut off: {"Bid", "Size"} gives caption Bid|Size and key BidSize. An
        ' empty caption array from the caller also leaves the column without a band key.
        If cellType <> ptGridColumnType.NotShownInGrid AndAlso groupedCaptions IsNot Nothing AndAlso groupedCaptions.Count > 0 Then
            For Each s As String In groupedCaptions
                column.Caption &= s + "|"
                bandDepthKey &= s
            Next s
            column.Caption = column.Caption.Substring(0, column.Caption.Length - 1)
            column.ExtendedProperties.Add("bandDepthKey", bandDepthKey)
        End If

        ' When no type is given, the column keeps the DataColumn default type of String.
        If DataType IsNot Nothing Then column.DataType = DataType
        dtUnderlying.Columns.Add(column)

    End Sub

#End Region

#Region "ProtraderPlus - PTGridDEView - Sorting"
    ''' <summary>
    ''' columnName is a band key as built by CreateDataColumn; an unknown key leaves the sort
    ''' unchanged. In a banded view the band's first column holds the sort order, and
    ''' setBandSortImage is then given that same order.
    ''' </summary>
    Public Sub SetSort(ByVal columnName As String, ByVal sort As DevExpress.Data.ColumnSortOrder) 'Column sort
        ':GDI Passing DevExpress.Data.ColumnSortOrder as it is the same as prior to devex v8.1
        Dim aBand As GridBand
        BandCollection.TryGetValue(columnName, aBand)
        If aBand IsNot Nothing Then
            aBand.Columns(0).SortOrder = sort  'For bandedgrid, that underlying column has the sort order
            setBandSortImage(aBand, aBand.Columns(0).SortOrder)
        End If
    End Sub

    ''' <summary>
    ''' Builds a DataView sort expression from key and direction pairs in dictionary order and drops
    ''' the final comma: Price DESC then Size ASC gives "Price DESC,Size ASC". The sort goes onto
    ''' the table's DefaultView rather than onto the grid columns.
    ''' </summary>
    Public Sub SetSort(ByVal SortInfo As Dictionary(Of String, String)) 'MultiColumn sort
        Dim strSort As String = ""
        For Each keyValPair As KeyValuePair(Of String, String) In SortInfo
            strSort &= keyValPair.Key & " " & keyValPair.Value & ","
        Next keyValPair
        DataSourceDataTable.DefaultView.Sort = strSort.Substring(0, strSort.Length - 1)
        MyBase.EndSort()  'To get the arro.ws on the columns
    End Sub
#End Region

#Region "ProtraderPlus - PTGridDEView - Band Handling"
    ''' <summary>
    ''' Builds the bands, columns and header menu from the columns made by CreateDataColumn and binds
    ''' the view to their table. A caption path such as Bid|Size gives band Bid with child band
    ''' Size holding the column; each band's Tag is its path key (BidSize) and its Name the caption
    ''' part, which UpdateLanguage localises. NotShownInGrid columns stay in the table only. Calling
    ''' it again rebuilds the layout for the current columns.
    ''' </summary>
    Public Sub CreateLayout(ByVal dockStyle As System.Windows.Forms.DockStyle, Optional ByVal wordWrap As WordWrap = WordWrap.Default)
        ' With no grid control there is nothing to bind, so the call returns without doing
        ' anything.
        If GridControl Is Nothing Then Exit Sub
        ' Invoke waits for the UI thread to finish the rebuild, so the caller returns with the new
        ' layout already in place.
        If GridControl.InvokeRequired Then
            GridControl.Invoke(New dlgCreateLayout(AddressOf CreateLayout), dockStyle, wordWrap) : Exit Sub
        End If
        If m_dsUnderlying.Tables.Count = 0 Then m_dsUnderlying.Tables.Add()
        Dim dtUnderlying As DataTable = m_dsUnderlying.Tables(0)

        ' BeginUpdate batches the rebuild. EndUpdate sits in Finally so that a failure in any
        ' column step does not leave the view locked against repainting.
        Me.BeginUpdate()
        Try
            ' Everything is cleared and added again, so a second call rebuilds from the table's
            ' current columns instead of adding duplicates.
            Bands.Clear()
            Columns.Clear()
            HeaderContextMenu.MenuItems.Clear()
            HeaderMenuItems.Clear()
            Dim showFooter As Boolean = False
            For Each dc As DataColumn In dtUnderlying.Columns
                Dim bandKey As String = TryCast(dc.ExtendedProperties("bandDepthKey"), String)
                ' Columns without a band key (NotShownInGrid, or given an empty caption array)
                ' stay as table-only data.
                If String.IsNullOrEmpty(bandKey) Then Continue For
                Dim captions As String() = dc.Caption.Split("|"c)
                Dim band As GridBand = LayoutBand(captions, wordWrap)

                Dim col As New BandedGridColumn
                col.Name = dc.ColumnName
                col.FieldName = dc.ColumnName
                col.Caption = dc.ColumnName
                col.AppearanceCell.TextOptions.HAlignment = CType(dc.ExtendedProperties("hAlignment"), HorzAlignment)
                col.AppearanceCell.TextOptions.WordWrap = wordWrap
                col.AppearanceCell.Options.UseTextOptions = True
                col.DisplayFormat.FormatType = CType(dc.ExtendedProperties("formatType"), FormatType)
                col.DisplayFormat.FormatString = CStr(dc.ExtendedProperties("formatString"))
                ' Special cell types share one editor per type. Text-only columns get no editor
                ' and are marked not editable.
                col.ColumnEdit = CellEditor(CType(dc.ExtendedProperties("cellType"), ptGridColumnType))
                col.OptionsColumn.AllowEdit = col.ColumnEdit IsNot Nothing
                band.Columns.Add(col)
                col.Visible = True
                ' The footer is shown if at least one column carries summary info; the flag is
                ' applied once, after the loop.
                If dc.ExtendedProperties("summaryInfo") IsNot Nothing Then showFooter = True

                ' One menu item is made per band key and ticked to match the freshly built visible
                ' band. Its Name is the key that OnBandChanged, Load and the click handler use to
                ' find it.
                If Not HeaderMenuItems.ContainsKey(bandKey) Then
                    ' The Tag lists the caption keys, so the item reads "Expiry > Bid" once localised.
                    Dim menuItem As New System.Windows.Forms.MenuItem(dc.Caption.Replace("|", " > "), AddressOf MenuItemBandItem_Click)
                    menuItem.Name = bandKey
                    menuItem.Tag = String.Join(" ", captions)
                    menuItem.Checked = True
                    HeaderContextMenu.MenuItems.Add(menuItem)
                    HeaderMenuItems(bandKey) = menuItem
                End If
            Next
            OptionsView.ShowFooter = showFooter
            RefreshBandList()
        Finally
            Me.EndUpdate()
        End Try

        ' The table events feed the up/down colouring and drop cached matches after a clear.
        Dim previous As DataTable = DataSourceDataTable
        If previous IsNot Nothing Then
            RemoveHandler previous.ColumnChanging, AddressOf Table_ColumnChanging
            RemoveHandler previous.TableCleared, AddressOf Table_TableCleared
        End If
        AddHandler dtUnderlying.ColumnChanging, AddressOf Table_ColumnChanging
        AddHandler dtUnderlying.TableCleared, AddressOf Table_TableCleared
        ' A BindingSource with an empty DataMember shows the table itself.
        GridControl.DataSource = New BindingSource(dtUnderlying, "")
        GridControl.Dock = dockStyle

        UpdateLanguage()
        CType(GridControl, PTGridDE).SetColumnAutoWidthBasedOnGridWidth()
    End Sub

    ''' <summary>
    ''' Finds or adds the band for each caption level in turn and returns the innermost one.
    ''' </summary>
    Private Function LayoutBand(ByVal captions As String(), ByVal wordWrap As WordWrap) As GridBand
        ' Walks one nesting level per caption. Keys build up as it goes, so for Bid|Size the outer
        ' band is matched on Tag Bid and the inner on Tag BidSize, and columns sharing a leading
        ' caption share the parent band. Split always returns at least one part, so a band is
        ' always returned.
        Dim level As GridBandCollection = Bands
        Dim band As GridBand = Nothing
        Dim key As String = ""
        For Each caption As String In captions
            key &= caption
            band = Nothing
            For Each b As GridBand In level
                ' Only bands at the current level are searched, so the same caption under
                ' different parents makes separate bands.
                If CStr(b.Tag) = key Then band = b : Exit For
            Next
            If band Is Nothing Then
                band = New GridBand
                band.Name = caption
                band.Caption = caption
                band.Tag = key
                band.AppearanceHeader.TextOptions.WordWrap = wordWrap
                band.AppearanceHeader.Options.UseTextOptions = True
                level.Add(band)
            End If
            level = band.Children
        Next
        Return band
    End Function

    ''' <summary>
    ''' The in-place editor of each special cell type, made once per view; other cells show text
    ''' only.
    ''' </summary>
    Private Function CellEditor(ByVal cellType As ptGridColumnType) As DevExpress.XtraEditors.Repository.RepositoryItem
        ' Editors are built on first request and reused afterwards, so all columns of one cell
        ' type share one repository item and one set of event handlers.
        Select Case cellType
            Case ptGridColumnType.RichEdit
                If ptGridRichEdit Is Nothing Then ptGridRichEdit = New DevExpress.XtraEditors.Repository.RepositoryItemRichTextEdit
                Return ptGridRichEdit
            Case ptGridColumnType.ProductCombobox
                If ptGridSymbolCombo Is Nothing Then
                    ptGridSymbolCombo = New DevExpress.XtraEditors.Repository.RepositoryItemComboBox
                    ' The symbol list is filled once, from the cash instrument names, when the
                    ' combo is first created; later changes to that list do not reach this view.
                    ptGridSymbolCombo.Items.AddRange(Models.Instrument.CashInstrumentList.Select(Function(i) i.Name).ToArray())
                End If
                Return ptGridSymbolCombo
            Case ptGridColumnType.Checkbox
                If ptGridCheckEdit Is Nothing Then ptGridCheckEdit = New DevExpress.XtraEditors.Repository.RepositoryItemCheckEdit
                Return ptGridCheckEdit
            Case ptGridColumnType.NumericUpDown
                If ptGridNumericUpDown Is Nothing Then
                    ' One spin button, hidden until the cell is clicked (see ptGridNumericUpDown_Click).
                    ptGridNumericUpDown = New DevExpress.XtraEditors.Repository.RepositoryItemSpinEdit
                    ptGridNumericUpDown.Buttons.Clear()
                    ptGridNumericUpDown.Buttons.Add(New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.SpinUp) With {.Visible = False})
                End If
                Return ptGridNumericUpDown
        End Select
        ' Normal and every other cell type get no editor, and CreateLayout then makes the column
        ' read-only.
        Return Nothing
    End Function

    ''' <summary>
    ''' Whether the band of the column is visible
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Default Public Overloads ReadOnly Property Item(ByVal columnName As String) As Boolean
        Get
            ' Looks up the band by band key; a key with no band reads as hidden.
            Dim aBand As GridBand
            BandCollection.TryGetValue(columnName, aBand)
            If aBand IsNot Nothing Then
                Return aBand.Visible
            Else
                Return False
            End If
        End Get
    End Property

    ''' <summary>
    ''' Keeps the header menu tick in step with band visibility whenever a band change is reported.
    ''' Bands without a menu item, such as parent bands whose key belongs to no column, are skipped.
    ''' Any error in this sync is swallowed, and the base handler runs afterwards in every case.
    ''' </summary>
    Protected Overrides Sub OnBandChanged(ByVal band As DevExpress.XtraGrid.Views.BandedGrid.GridBand)
        Try
            Dim bandColName As String = TryCast(band.Tag, String)
            If Not String.IsNullOrEmpty(bandColName) AndAlso HeaderMenuItems.ContainsKey(bandColName) Then
                HeaderMenuItems(bandColName).Checked = band.Visible
            End If
        Catch ex As Exception

        End Try

        MyBase.OnBandChanged(band)
    End Sub

#End Region
#Region "ProtraderPlus - PTGridDEView - Window pos Handling (to/from XML)"

    ''' <summary>
    ''' Applies a saved layout. From the XML it takes band order, first-column sort and width,
    ''' visibility, header ticks and the filter string. For grids with a persistent key column it
    ''' also restores the saved rows.
    ''' </summary>
    Public Sub Load(ByRef xmlGrid As workspace.PTXmlGrid)
        If GridControl IsNot Nothing Then
            ' A saved layout with columns brings its own widths, so automatic column width and the
            ' first-merge best fit are both switched off. This step runs on the calling thread,
            ' before the call is moved to the UI thread.
            If xmlGrid.columns.Items.Count > 0 Then
                Me.OptionsView.ColumnAutoWidth = False
                m_blnCallBestFitOnFirstRefresh = False
            End If
            If GridControl.InvokeRequired Then
                ' BeginInvoke returns at once; the rest of the load runs later on the UI thread
                ' with the same xmlGrid object.
                GridControl.BeginInvoke(New dlgLoadSave(AddressOf Load), New Object() {xmlGrid}) : Exit Sub
            Else
                Dim dtUnderlying As DataTable
                ' Normally this is the bound table; when nothing is bound, a new table is added to
                ' the data set.
                If DataSourceDataTable Is Nothing Then dtUnderlying = m_dsUnderlying.Tables.Add Else dtUnderlying = DataSourceDataTable

                SyncLock dtUnderlying.Rows.SyncRoot

                    ' currentMappings starts as band key to current index for each top-level band
                    ' and ends up holding each band's target position for the sort below.
                    ' bandKeysFromXml collects every key whose position came from the XML or from
                    ' forceIndex.
                    Dim currentMappings As New Dictionary(Of String, Integer)
                    Dim bandKeysFromXml As New HashSet(Of String)()

                    For Each colBand As GridBand In Bands
                        currentMappings.Item(CType(colBand.Tag, String)) = colBand.Index
                    Next

                    For Each xmlGridColumn As workspace.PTXmlGridColumn In xmlGrid.columns.Items
                        Dim bandFullPath As String = xmlGridColumn.name
                        'MATCH:GDI Checking legacy ids and mapping to bandDepthKeys. Legacy ids are no longer UNIQUE across different grids so may FAIL for some grids
                        If String.IsNullOrEmpty(xmlGridColumn.name) And xmlGridColumn.id >= 0 Then
                            For Each dtCol As DataColumn In dtUnderlying.Columns
                                If dtCol.ExtendedProperties.ContainsKey("backwardCompatID") = True AndAlso
                                    IsNumeric(dtCol.ExtendedProperties.Item("backwardCompatID")) = True AndAlso
                                    CInt(dtCol.ExtendedProperties.Item("backwardCompatID")) = xmlGridColumn.id Then
                                    bandFullPath = CStr(dtCol.ExtendedProperties.Item("bandDepthKey"))
                                    Exit For
                                End If
                            Next
                        End If

                        If Not String.IsNullOrEmpty(bandFullPath) AndAlso BandCollection.ContainsKey(bandFullPath) Then
                            bandKeysFromXml.Add(bandFullPath)
                            Dim xmlBand As GridBand = BandCollection.Item(bandFullPath)

                            ' A saved sort of 0 clears any sort; any other value is cast directly
                            ' to ColumnSortOrder.
                            If xmlGridColumn.sort <> 0 Then
                                xmlBand.Columns(0).SortOrder = CType(xmlGridColumn.sort, DevExpress.Data.ColumnSortOrder)
                                setBandSortImage(xmlBand, xmlBand.Columns(0).SortOrder)
                            Else
                                xmlBand.Columns(0).SortOrder = DevExpress.Data.ColumnSortOrder.None
                            End If
                            ' A saved width of zero or less keeps the current width.
                            If xmlGridColumn.width > 0 Then xmlBand.Columns(0).Width = xmlGridColumn.width
                            'Only set this if the band has indeed been added to the collection - otherwise the order check fails below when assigning positions to columns
                            If xmlBand.Collection IsNot Nothing Then
                                ' The saved order becomes the band's target position. When it
                                ' already equals the current index, the mapping holds that value
                                ' anyway.
                                If xmlBand.Index <> xmlGridColumn.order Then currentMappings.Item(bandFullPath) = xmlGridColumn.order
                            End If

                            ' Visibility and the matching header menu tick are both taken from the
                            ' saved entry.
                            xmlBand.Visible = xmlGridColumn.visible
                            If HeaderContextMenu.MenuItems.ContainsKey(bandFullPath) = True Then
                                HeaderContextMenu.MenuItems.Item(bandFullPath).Checked = xmlBand.Visible
                            End If
                        End If
                    Next

                    'Check whether forceIndex is applicable
                    For Each column As DataColumn In dtUnderlying.Columns()
                        ' A forceIndex set through CreateDataColumn overrides any saved order, so
                        ' such a band lands at its fixed position whatever the XML says. The
                        ' default of -1, or a value that does not parse as an integer, leaves the
                        ' band alone.
                        Dim forceIndex As Integer = -1
                        If column.ExtendedProperties.ContainsKey("forceIndex") Then
                            Integer.TryParse(CStr(column.ExtendedProperties.Item("forceIndex")), forceIndex)
                        End If
                        If forceIndex >= 0 Then
                            Dim bandKey As String = CStr(column.ExtendedProperties.Item("bandDepthKey"))
                            If Not String.IsNullOrEmpty(bandKey) Then
                                bandKeysFromXml.Add(bandKey)
                                Dim xmlBand As GridBand = BandCollection.Item(bandKey)
                                'Only try setting if the band exists in the grid
                                If xmlBand.Collection IsNot Nothing AndAlso xmlBand.Index <> forceIndex Then
                                    currentMappings.Item(bandKey) = forceIndex
                                End If
                            End If
                        End If
                    Next

                    'Accommodate different column sets between screens - was in PTGridDBA
                    ' we noticed the bands in the xml didnt all match in the grid
                    ' essentially we want to just stick them on the end of the gridcollection
                    'Need to increment the mappings this was we just append the bands after the last index.
                    If currentMappings.Count > 0 Then
                        ' Bands that neither the XML nor forceIndex placed are pushed behind the
                        ' placed ones by adding the column count to their index. Example: bands A,
                        ' B, C sit at 0, 1, 2 and the XML gives B order 0 and A order 1. C is
                        ' absent, so its mapping becomes 2 + 3 = 5. The in-place sort of the
                        ' top-level bands that follows, through ArrayList.Adapter and
                        ' ColumnOrderComparer, then gives B, A, C.
                        If bandKeysFromXml.Count < currentMappings.Count Then
                            For i As Integer = 0 To currentMappings.Keys.Count - 1
                                Dim currentKey As String = currentMappings.Keys(i)
                                If Not bandKeysFromXml.Contains(currentKey) Then
                                    currentMappings.Item(currentKey) += Me.Columns.Count
                                End If
                            Next
                        End If
                    End If

                    'Now run sort on bands using the indexes from the mappings
                    ArrayList.Adapter(CType(Bands, System.Collections.IList)).Sort(New ColumnOrderComparer(currentMappings))


                    'PTGridDB needs to see if the 'grid has a status column flagged as presistent
                    Dim aStatusColumn As Boolean = False
                    ' Only grids that have a column flagged rowPersistentKey save and restore
                    ' rows; for those grids the saved rows replace the current ones.
                    For Each Column As DataColumn In dtUnderlying.Columns
                        If Column.ExtendedProperties.Item("rowPersistentKey") = True Then
                            aStatusColumn = True : Exit For
                        End If
                    Next

                    If aStatusColumn = True Then 'As PTGriddb is a persistent db type, need to assign and comstanly save these settinsg
                        ' Existing rows are cleared only when the XML has rows to put back, so an
                        ' empty saved row list keeps whatever the table already holds.
                        If xmlGrid.rows.Items.Count > 0 Then dtUnderlying.Rows.Clear()                      'clear out the rows to be replaced by the saved data
                        For Each xmlGridRow As workspace.PTXmlGridRow In xmlGrid.rows.Items
                            Dim gridRow As DataRow = DataSourceDataTable.Rows.Add()
                            For Each aColumn As DataColumn In dtUnderlying.Columns

                                ' Two row forms are read. If a row's value field is set, that
                                ' value goes into the first persistent column with a non-negative
                                ' backwardCompatID, and the rest of that row's columns are
                                ' skipped. Otherwise each persistent column takes the value stored
                                ' under its own name, if there is one.
                                If Not String.IsNullOrEmpty(xmlGridRow.value) AndAlso aColumn.ExtendedProperties.ContainsKey("backwardCompatID") = True AndAlso _
                                    IsNumeric(aColumn.ExtendedProperties.Item("backwardCompatID")) = True AndAlso _
                                    CInt(aColumn.ExtendedProperties.Item("backwardCompatID")) >= 0 AndAlso _
                                    aColumn.ExtendedProperties.Item("rowPersistentKey") = True Then

                                    gridRow.Item((aColumn.ColumnName)) = xmlGridRow.value : Exit For
                                ElseIf xmlGridRow.ColValueExists(aColumn.ColumnName) And aColumn.ExtendedProperties.Item("rowPersistentKey") = True Then
                                    gridRow.Item((aColumn.ColumnName)) = xmlGridRow.GetColValue(aColumn.ColumnName)
                                End If

                            Next
                        Next
                        RefreshRows(False, False)        'Need to redraw the grid after the underlying table has been updated
                    End If

                End SyncLock

            End If

            ' The saved filter is applied only when non-empty, so an empty string does not clear a
            ' filter that is already set.
            If String.IsNullOrEmpty(xmlGrid.filterString) = False Then Me.ActiveFilterString = xmlGrid.filterString

            CType(GridControl, PTGridDE).SetColumnAutoWidthBasedOnGridWidth()

        End If

    End Sub

    ''' <summary>
    ''' Writes the current layout into xmlGrid and replaces its column list. There is one entry per
    ''' column whose cellType is not NonDisplay, holding band key, visibility, sort, first-column
    ''' width and band index as order. For grids with a persistent key column, the persistent values
    ''' of every row are saved too. Exceptions are logged, not rethrown.
    ''' </summary>
    Public Sub Save(ByRef xmlGrid As workspace.PTXmlGrid)
        Try
            If GridControl Is Nothing Then Exit Sub
            If DataSourceDataTable Is Nothing Then Exit Sub
            Dim aPersistentKeyFound As Boolean = False
            ' The column list is emptied before the call moves to the UI thread. Invoke then
            ' blocks until the UI thread has refilled it, so the caller sees the finished result.
            xmlGrid.columns.Items.Clear()
            If GridControl.InvokeRequired Then
                GridControl.Invoke(New dlgLoadSave(AddressOf Save), New Object() {xmlGrid}) : Exit Sub
            Else
                With DataSourceDataTable
                    SyncLock CType(.Rows.SyncRoot, Object)

                        For Each aColumn As DataColumn In .Columns
                            If aColumn.ExtendedProperties.Item("rowPersistentKey") = True Then aPersistentKeyFound = True
                            If aColumn.ExtendedProperties.ContainsKey("cellType") AndAlso CInt(aColumn.ExtendedProperties.Item("cellType")) <> ptGridColumnType.NonDisplay Then
                                Dim xmlCol As New workspace.PTXmlGridColumn
                                ' An entry whose band is not in the grid is still written, hidden
                                ' and with only its name; Load finds no band for it and skips it.
                                xmlCol.visible = False

                                xmlCol.name = CStr(aColumn.ExtendedProperties.Item("bandDepthKey"))
                                If BandCollection.ContainsKey(CStr(aColumn.ExtendedProperties.Item("bandDepthKey"))) Then
                                    Dim aGridBand As GridBand = BandCollection.Item(CStr(aColumn.ExtendedProperties.Item("bandDepthKey")))
                                    xmlCol.visible = aGridBand.Visible
                                    If aGridBand.Columns(0).SortOrder <> 0 Then xmlCol.sort = CInt(aGridBand.Columns(0).SortOrder)
                                    xmlCol.width = aGridBand.Columns(0).Width
                                    ' Order is the band's index within its own collection; Load
                                    ' feeds it back as the target position for the band sort.
                                    xmlCol.order = aGridBand.Index
                                End If
                                xmlGrid.columns.Items.Add(xmlCol)
                            End If
                        Next

                        If aPersistentKeyFound = True Then
                            xmlGrid.rows.Items.Clear()
                            ' Row ids are written in table order, starting at 0.
                            Dim cURow As Integer = 0        'Since the id is not incremented in the arrylst variable
                            For Each aRow As DataRow In .Rows
                                Dim xmlGridRow As New workspace.PTXmlGridRow
                                xmlGridRow.id = cURow
                                For Each aColumn As DataColumn In .Columns
                                    If aColumn.ExtendedProperties.Item("rowPersistentKey") = True Then
                                        ' DBNull values are left out, so after Load those columns
                                        ' stay empty in the restored row.
                                        If Object.Equals(DBNull.Value, aRow(aColumn.ColumnName)) = False Then
                                            xmlGridRow.AddColValue(aColumn.ColumnName, CStr(aRow(aColumn.ColumnName)))
                                        End If
                                    End If
                                Next
                                xmlGrid.rows.Items.Add(xmlGridRow)
                                cURow += 1
                            Next
                        End If
                        xmlGrid.filterString = Me.ActiveFilterString
                    End SyncLock
                End With
            End If

        Catch ex As Exception
            LogErrorMsgWithGridName("PTGridDEView.Save", ex)
        End Try
    End Sub
#End Region
#Region "ProtraderPlus - PTGridDEView - Data Merge / Row Management"
    ''' <summary>
    ''' Returns the display text of the given field in the first selected row. At least one row must
    ''' be selected, because the first element of the selection is read by index.
    ''' </summary>
    Public Overloads ReadOnly Property GetSelectedCell(ByVal fieldName As String) As String
        Get
            Return GetRowCellDisplayText(GetSelectedRows(0), fieldName)
        End Get
    End Property

    ''' <summary>
    ''' Blanks every column not named in colMatch, in all rows that match colMatch. Each such column
    ''' goes into clearRow with no cell, and UpdateDataSourceRowFieldFromGridCell turns that into
    ''' DBNull. No row is created when nothing matches. Example: colMatch {Symbol: ABC} on a table
    ''' with Symbol, Bid and Ask sets Bid and Ask to DBNull in every ABC row.
    ''' </summary>
    Public Sub ClearColumnData(ByVal colMatch As PTGridRow)
        Dim clearRow As New PTGridRow

        If DataSourceDataTable IsNot Nothing Then
            'Create a dictionary that has all of the columns currently in the datasourcetable
            For Each dtCol As DataColumn In DataSourceDataTable.Columns
                If colMatch.ContainsKey(dtCol.ColumnName) = False Then clearRow.Add(dtCol.ColumnName, Nothing)
            Next
            Dim blnCallBestfit As Boolean = False
            ' If the first-refresh best fit is still pending, the merge below uses it up on the UI
            ' thread and the flag is then set again, so the next data merge best-fits as well.
            If m_blnCallBestFitOnFirstRefresh = True Then blnCallBestfit = True	'temporarily disable the bestfit on first refresh flag so we call the bestfit columns now rather than once all the data has arrived (after calling moficaton) according to button
            MergeData(colMatch, clearRow, Nothing)
            If blnCallBestfit = True Then m_blnCallBestFitOnFirstRefresh = True	'revert to user preference
        End If
    End Sub

    ''' <summary>
    ''' Deletes every row matching all fields of colMatch; because there is no new data, no row is
    ''' ever created.
    ''' </summary>
    Public Sub RemoveDataRows(ByVal colMatch As PTGridRow)
        MergeData(colMatch, Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' Event data for MergedData. RowsChanged counts the rows found, created or removed across all
    ''' updates of one MergeData call.
    ''' </summary>
    Public Class mergedDataEventArgs
        Inherits System.EventArgs
        Public RowsChanged As Integer
        Public Sub New(ByVal RowsChanged As Integer)
            Me.RowsChanged = RowsChanged
        End Sub
    End Class

    ''' <summary>
    ''' Always appends a new row: with no match fields no lookup takes place, and
    ''' createNewRowIfNoMatch forces creation. forceBestFit also best-fits the columns after this
    ''' merge.
    ''' </summary>
    Public Sub AddData(ByVal newData As PTGridRow, Optional ByVal forceBestFit As Boolean = False)
        Dim data As New List(Of bulkMatchUpdateData)
        data.Add(New bulkMatchUpdateData(Nothing, newData, True))
        MergeData(data, forceBestFit)
    End Sub

    ''' <summary>
    ''' Applies a batch of updates on the UI thread in two phases under the table's rows lock.
    ''' First, every update is matched against the rows that existed when the batch started. Then
    ''' rows are removed, created or written, caches are dropped if matching could be affected,
    ''' columns are best-fitted when due, and MergedData reports the total row count. Off the UI
    ''' thread, the call only queues itself and returns.
    ''' </summary>
    Public Sub MergeData(
            ByVal updates As List(Of bulkMatchUpdateData),
            ByVal forceBestFit As Boolean)
        If GridControl IsNot Nothing Then
            If GridControl.InvokeRequired Then
                GridControl.BeginInvoke(New dlgMergeData(AddressOf MergeData), New Object() {updates, forceBestFit}) : Exit Sub
            Else
                Dim beginDataMerge As Boolean = False
                Dim totalRowsUpdated As Integer = 0
                Using ApplicationModel.CreateBenchmarkingSection(m_mergeDataBM, "all")
                    Try
                        'SC:Perhaps tick it to flush via GUI too, however this may slow down an already slow event i.e. possibly more efficient not to update.
                        If MyBase.State <> 0 Then beginDataMerge = False Else Me.BeginDataUpdate() : beginDataMerge = True

                        Dim dtUnderlying As DataTable = DataSourceDataTable
                        ' Returning here still runs the Finally block below, but MergedData is not
                        ' raised.
                        If dtUnderlying Is Nothing OrElse dtUnderlying.Rows Is Nothing Then Return
                        Using ApplicationModel.CreateBenchmarkingSection(m_mergeDataBM, "mergedata")
                            SyncLock dtUnderlying.Rows.SyncRoot
                                Dim allRowData As New List(Of MergedRowData)

                                ' Counted before any change, so rows created by earlier updates in
                                ' this batch are not yet in the table and cannot be matched by
                                ' later updates.
                                Dim existingRowsCount = dtUnderlying.Rows.Count

                                For Each updateData As bulkMatchUpdateData In updates

                                    Dim createNewRow As Boolean = False
                                    Dim hasMatch As Boolean = False
                                    Dim dRowArray As DataRow() = Nothing
                                    ' On an empty table no lookup is done, so each update either
                                    ' creates a row or is skipped.
                                    If existingRowsCount > 0 Then
                                        'FIND ANY MATCHING ROWS TO UPDATE
                                        'Go through each match column and find rows that match ALL of the fields of the match column
                                        If updateData.colMatch IsNot Nothing AndAlso updateData.colMatch.Count > 0 Then
                                            ' Builds one equality condition per match field,
                                            ' joined with "and", with single quotes doubled:
                                            ' {Symbol: X'Y, Side: B} gives Symbol = 'X''Y' and
                                            ' Side = 'B'. A cell whose Value is Nothing
                                            ' contributes ''. The string is also the cache key, so
                                            ' the same fields in the same order reuse a cached
                                            ' result.
                                            Dim filterString As New Text.StringBuilder("")
                                            Using ApplicationModel.CreateBenchmarkingSection(m_mergeDataBM, "constructrowfilter")
                                                For Each keyValPair As KeyValuePair(Of String, PTGridCell) In updateData.colMatch
                                                    Using ApplicationModel.CreateBenchmarkingSection(m_mergeDataBM, "addrowfiltercondition")
                                                        If filterString.Length > 0 Then filterString.Append(" and ")
                                                        Dim matchValue As String = CStr("" & keyValPair.Value.Value)
                                                        filterString.Append(keyValPair.Key & " = '" & matchValue.Replace("'", "''") & "'")
                                                    End Using
                                                Next keyValPair
                                            End Using

                                            ' A cache miss runs DataTable.Select. The result, and
                                            ' the columns it matched on, are cached only when rows
                                            ' were found and the update carries new data, so
                                            ' deletes and misses are never cached. On a cache hit
                                            ' for a delete, the entry is removed because those
                                            ' rows are about to go.
                                            If m_matchingRowsCache.TryGetValue(filterString.ToString(), dRowArray) = False Then
                                                Using ApplicationModel.CreateBenchmarkingSection(m_mergeDataBM, "getmatch")
                                                    Using ApplicationModel.CreateBenchmarkingSection(m_mergeDataBM, "tbl-select")
                                                        dRowArray = dtUnderlying.Select(filterString.ToString())
                                                    End Using
                                                    If dRowArray IsNot Nothing AndAlso dRowArray.Count > 0 AndAlso updateData.newData IsNot Nothing Then
                                                        m_matchingRowsCache(filterString.ToString()) = dRowArray
                                                        For Each keyValPair As KeyValuePair(Of String, PTGridCell) In updateData.colMatch
                                                            Using ApplicationModel.CreateBenchmarkingSection(m_mergeDataBM, "cachematchingcols")
                                                                m_matchingColumns.Add(keyValPair.Key)
                                                            End Using
                                                        Next keyValPair
                                                    End If
                                                End Using
                                            ElseIf updateData.newData Is Nothing Then
                                                'If there is no new data then we presume that we must remove the data,
                                                'so the cached match is dropped.
                                                m_matchingRowsCache.Remove(filterString.ToString())
                                            End If
                                        End If
                                        If dRowArray IsNot Nothing AndAlso dRowArray.Count > 0 Then
                                            hasMatch = True
                                        End If

                                    End If

                                    ' With no match, a row is made if the update has unmatched
                                    ' data or asks for creation; otherwise the update is dropped
                                    ' without touching the table. The new row is only built here
                                    ' and is added to the table in the second phase.
                                    If hasMatch = False AndAlso
                                    (updateData.unmatchedNewData IsNot Nothing OrElse updateData.createNewRowIfNoMatch) Then
                                        dRowArray = New DataRow() {dtUnderlying.NewRow()}
                                        createNewRow = True
                                    ElseIf hasMatch = False Then
                                        'no match and no new row data so leave this row untouched
                                        Continue For
                                    End If

                                    ' Rows found or made are queued with their update, and every
                                    ' one of them adds to the total: a delete that matched three
                                    ' rows adds 3.
                                    allRowData.Add(New MergedRowData(updateData, dRowArray, createNewRow))
                                    totalRowsUpdated += dRowArray.Length
                                Next updateData

                                ' Second phase, which runs only after every update has been
                                ' matched. A failure here is logged separately, and the outer
                                ' Finally still ends the data update.
                                Try
                                    'UPDATE ANY DATA
                                    Dim modified As Boolean = False

                                    For Each mergedData As MergedRowData In allRowData
                                        Dim updateData As bulkMatchUpdateData = mergedData.UpdateData
                                        For Each aRow As DataRow In mergedData.Rows
                                            If updateData.newData Is Nothing Then
                                                'REMOVE DATA FROM UNDERLYING DataSource
                                                Using ApplicationModel.CreateBenchmarkingSection(m_mergeDataBM, "removerow")
                                                    dtUnderlying.Rows.Remove(aRow)
                                                End Using
                                                modified = True
                                            Else
                                                'UPDATE NEW DATA
                                                Dim comment As String = "merge-row-datakey"
                                                ' A new row first receives unmatchedNewData and then
                                                ' has newData written over it, so a field present in
                                                ' both ends with the newData value.
                                                If mergedData.IsNewRow Then
                                                    comment = "new-row-datakey"
                                                    'SET THE KEY VALUE
                                                    If updateData.unmatchedNewData IsNot Nothing Then
                                                        Using ApplicationModel.CreateBenchmarkingSection(m_mergeDataBM, "newrowdata")
                                                            UpdateDataSourceRowFromGridRow(updateData.unmatchedNewData, aRow, comment)
                                                        End Using

                                                    End If
                                                End If

                                                Dim dataChanged As Boolean = False
                                                Using ApplicationModel.CreateBenchmarkingSection(m_mergeDataBM, "mergedrowdata")
                                                    dataChanged = UpdateDataSourceRowFromGridRow(updateData.newData, aRow, comment)
                                                End Using
                                                ' A new row marks the table modified only when the
                                                ' table had rows before the batch. An updated row
                                                ' marks it modified only when
                                                ' UpdateDataSourceRowFromGridRow reports a changed
                                                ' match column.
                                                If mergedData.IsNewRow = True Then
                                                    Using ApplicationModel.CreateBenchmarkingSection(m_mergeDataBM, "addrow")
                                                        dtUnderlying.Rows.Add(aRow)
                                                    End Using

                                                    If existingRowsCount > 0 Then modified = True
                                                ElseIf dataChanged = True Then
                                                    modified = True
                                                End If
                                            End If

                                        Next
                                    Next

                                    ' Cached row arrays can be out of date after rows are added or
                                    ' removed or a key value changes, so both caches are dropped.
                                    If modified Then
                                        Using ApplicationModel.CreateBenchmarkingSection(m_mergeDataBM, "clearcaches")
                                            ClearMatchCaches()
                                        End Using

                                    End If

                                Catch ex As Exception
                                    LogErrorMsgWithGridName("PTGridDEView.MergeData (table update)", ex)
                                End Try
                            End SyncLock
                        End Using

                    Catch ex As Exception
                        LogErrorMsgWithGridName("PTGridDEView.MergeData", ex) ' (Merging Exception) 
                    Finally
                        Try
                            Using ApplicationModel.CreateBenchmarkingSection(m_mergeDataBM, "postmerge")
                                If beginDataMerge = True Then MyBase.EndDataUpdate()
                                ' The first merge after the flag is set best-fits once and clears
                                ' the flag; forceBestFit best-fits on any merge.
                                If m_blnCallBestFitOnFirstRefresh = True OrElse forceBestFit Then
                                    Using ApplicationModel.CreateBenchmarkingSection(m_mergeDataBM, "bestfitcols")
                                        If m_blnCallBestFitOnFirstRefresh = True Then m_blnCallBestFitOnFirstRefresh = False
                                        BestFitColumns()
                                    End Using
                                End If
                            End Using
                        Catch ex As Exception
                            LogErrorMsgWithGridName("PTGridDEView.MergeData (Post-merge)", ex) ' (Merging Exception) 
                        End Try
                    End Try
                End Using

                ' Raised even when nothing matched, with a count of 0. Control only reaches this
                ' point on the UI thread.
                OnMergedData(totalRowsUpdated)

            End If
        End If
    End Sub

    ''' <summary>
    ''' One key object shared by all instances; each view keeps its own handlers under it in its own
    ''' Events list.
    ''' </summary>
    Private Shared ReadOnly mergedDataKey As New Object()

    ''' <summary>
    ''' Handlers are stored in the view's Events list instead of a delegate field. Raising the event
    ''' does nothing when no handler is attached.
    ''' </summary>
    Public Custom Event MergedData As EventHandler(Of mergedDataEventArgs)
        AddHandler(ByVal value As EventHandler(Of mergedDataEventArgs))
            Me.Events.AddHandler(mergedDataKey, value)
        End AddHandler

        RemoveHandler(ByVal value As EventHandler(Of mergedDataEventArgs))
            Me.Events.RemoveHandler(mergedDataKey, value)
        End RemoveHandler

        RaiseEvent(ByVal sender As System.Object, ByVal e As mergedDataEventArgs)
            Dim handler As EventHandler(Of mergedDataEventArgs) = TryCast(Me.Events(mergedDataKey), EventHandler(Of mergedDataEventArgs))
            If handler IsNot Nothing Then
                handler.Invoke(sender, e)
            End If
        End RaiseEvent
    End Event

    Public Event RowDeleted As EventHandler


    ''' <summary>
    ''' Writes each cell of gridRow into row. Returns True if at least one write changed a match
    ''' column; other changes, or a Nothing gridRow, give False.
    ''' </summary>
    Private Function UpdateDataSourceRowFromGridRow(ByVal gridRow As PTGridRow, ByVal row As DataRow, ByVal comment As String) As Boolean
        Dim result As Boolean = False

        If gridRow IsNot Nothing Then
            For Each kvp As KeyValuePair(Of String, PTGridCell) In gridRow
                If UpdateDataSourceRowFieldFromGridCell(row, kvp.Key, kvp.Value, comment, String.Format("{0} {1}", comment, kvp.Key)) Then
                    result = True
                End If
            Next
        End If

        Return result

    End Function


    ''' <summary>
    ''' Compares old and new values as boxed objects and writes only when they differ; a Nothing
    ''' cell, or a cell whose Value is Nothing, becomes DBNull. Equals also compares type, so
    ''' Integer 5 against a stored Decimal 5 counts as a change and is written again. Errors, such
    ''' as an unknown column name, are logged under exceptionTag and count as no change.
    ''' </summary>
    Private Function UpdateDataSourceRowFieldFromGridCell(ByVal row As DataRow,
                                                            ByVal colName As String,
                                                        ByVal colValueObj As PTGridCell,
                                                        ByVal comment As String,
                                                        ByVal exceptionTag As String) As Boolean
        Dim result As Boolean = False


        Try
            Dim oldValue As Object = If(row(colName), DBNull.Value)
            Dim newValue As Object = If(colValueObj?.Value, DBNull.Value)

            If Not newValue.Equals(oldValue) Then
                Using ApplicationModel.CreateBenchmarkingSection(m_mergeDataBM, comment)
                    row.Item(colName) = newValue
                End Using

                ' Only changes to columns used in cached filters are reported, because only those
                ' can make a cached match wrong.
                If m_matchingColumns.Contains(colName) Then
                    result = True
                End If
            End If


        Catch e As Exception
            LogErrorMsgWithGridName(exceptionTag, e)
        End Try


        Return result
    End Function

    ''' <summary>
    ''' Single-update form. If unmatchedNewData is given, a row is created when nothing matches;
    ''' without it, an unmatched update is ignored. A Nothing newData deletes the matching rows.
    ''' </summary>
    Public Sub MergeData(ByVal colMatch As PTGridRow, ByVal newData As PTGridRow, Optional ByVal unmatchedNewData As PTGridRow = Nothing, Optional ByVal forceBestFit As Boolean = False)
        Dim data As New List(Of bulkMatchUpdateData)
        data.Add(New bulkMatchUpdateData(colMatch, newData, unmatchedNewData))
        MergeData(data, forceBestFit)
    End Sub

    ''' <summary>
    ''' One entry of a merge batch. colMatch selects rows, and Nothing or empty means no lookup.
    ''' newData is written to those rows, or, when Nothing, the rows are removed. unmatchedNewData
    ''' and createNewRowIfNoMatch decide whether a row is created when nothing matched.
    ''' </summary>
    Public Class bulkMatchUpdateData
        Public colMatch As PTGridRow
        Public newData As PTGridRow
        Public unmatchedNewData As PTGridRow
        Public createNewRowIfNoMatch As Boolean = False

        ''' <summary>
        ''' A match-only entry deletes every matching row.
        ''' </summary>
        Public Sub New(ByVal deleteMatch As PTGridRow)
            Me.New(deleteMatch, Nothing, False)
        End Sub

        Public Sub New(ByVal colMatch As PTGridRow, ByVal newData As PTGridRow, ByVal createNewRowIfNoMatch As Boolean)
            ' Nothing is cast so that the call resolves to the overload taking unmatchedNewData
            ' rather than to this Boolean one; the flag is then set from the argument.
            Me.New(colMatch, newData, CType(Nothing, PTGridRow))
            Me.createNewRowIfNoMatch = createNewRowIfNoMatch
        End Sub

        Public Sub New(ByVal colMatch As PTGridRow, ByVal newData As PTGridRow, ByVal unmatchedNewData As PTGridRow)
            Me.colMatch = colMatch
            Me.newData = newData
            Me.unmatchedNewData = unmatchedNewData

            ' Supplying unmatched data implies creating a row when nothing matches.
            If unmatchedNewData IsNot Nothing Then
                Me.createNewRowIfNoMatch = True
            End If
        End Sub


    End Class

    ''' <summary>
    ''' Pairs an update with the rows found or made for it in MergeData's first phase, so the second
    ''' phase can apply it without another lookup. IsNewRow marks a row that is not yet in the
    ''' table.
    ''' </summary>
    Private Class MergedRowData
        Public ReadOnly UpdateData As bulkMatchUpdateData
        Public ReadOnly Rows As DataRow()
        Public ReadOnly IsNewRow As Boolean

        Public Sub New(ByVal updateData As bulkMatchUpdateData, ByVal rows As DataRow(), ByVal isNewRow As Boolean)
            Me.UpdateData = updateData
            Me.Rows = rows
            Me.IsNewRow = isNewRow

        End Sub
    End Class
#End Region

#Region "ProtraderPlus - PTGridDEView - Band sort and autosort handling"

    ''' <summary>
    ''' One node of the band tree built by getBandIndexes. NameKey is the band's Tag key, and
    ''' Children holds a SortedList(Of Integer, bandHeirarchy) of the child bands by index, or
    ''' Nothing for a leaf.
    ''' </summary>
    Private Structure bandHeirarchy
        Dim NameKey As String
        Dim Children As Object 'SortedList(Of Integer, bandHeirarchy)
    End Structure

    ''' <summary>
    ''' Orders bands by the key-to-position map built in Load. A band whose Tag is missing from the
    ''' map throws inside Compare; the error is reported through DebugMsg and the two bands count as
    ''' equal.
    ''' </summary>
    Private Class ColumnOrderComparer
        Implements IComparer(Of GridBand)
        Implements IComparer
        Private ReadOnly m_indexMapping As Dictionary(Of String, Integer)

        Public Sub New(ByVal indexMapping As Dictionary(Of String, Integer))
            Me.m_indexMapping = indexMapping
        End Sub

        ''' <summary>
        ''' ArrayList.Sort calls this non-generic form, which forwards to the typed compare.
        ''' </summary>
        Private Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements IComparer.Compare
            Try
                Return Compare(CType(x, GridBand), CType(y, GridBand))
            Catch ex As Exception
                ApplicationModel.AppMsgBox.DebugMsg(ex, "")
            End Try
            Return 0
        End Function

        Private Function Compare(ByVal x As GridBand, ByVal y As GridBand) As Integer Implements IComparer(Of GridBand).Compare
            Try
                Return m_indexMapping(CType(x.Tag, String)).CompareTo(m_indexMapping(CType(y.Tag, String)))
            Catch ex As Exception
                ApplicationModel.AppMsgBox.DebugMsg(ex, "")
            End Try
            Return 0
        End Function
    End Class


    ''' <summary>
    ''' Method that changes the menu index of the bands depending on its index, when we raise the layout event.
    ''' </summary>
    ''' <remarks></remarks>
    Protected Overrides Sub RaiseLayout()
        ' Reorders the header menu to follow the band layout before the base layout event fires.
        ' When a filter item is present it moves to the top and band items start at position 3;
        ' otherwise they start at 0.
        If HeaderContextMenu.MenuItems.Count > 0 Then
            Dim topBandList As SortedList(Of Integer, bandHeirarchy) = getBandIndexes(Me.Bands)
            Dim cIndex As Integer = 0
            If HeaderContextMenu.MenuItems.ContainsKey("lbl.filter") = True Then
                HeaderContextMenu.MenuItems.Item("lbl.filter").Index = 0 : cIndex = 3
            End If
            setMenuIndexes(topBandList, cIndex)
        End If
        MyBase.RaiseLayout()
    End Sub

    ''' <summary>
    ''' Works depth first: each band's item takes the next position, followed by the items of its
    ''' children, and the next free position is returned for the caller's remaining siblings.
    ''' Example: Bid with children Size and Price, then Ask, gives BidSize, BidPrice, Ask at 0, 1,
    ''' 2. Bands without a menu item, such as the parent Bid, take no position.
    ''' </summary>
    Private Function setMenuIndexes(ByRef list As SortedList(Of Integer, bandHeirarchy), ByVal curIndex As Integer) As Integer
        'set the index of the current level of bands
        For Each tmpBandH As bandHeirarchy In list.Values
            If HeaderContextMenu.MenuItems.ContainsKey(tmpBandH.NameKey) = True Then
                HeaderContextMenu.MenuItems.Item(tmpBandH.NameKey).Index = curIndex : curIndex += 1
            End If
            If tmpBandH.Children IsNot Nothing Then
                curIndex = setMenuIndexes(CType(tmpBandH.Children, SortedList(Of Integer, bandHeirarchy)), curIndex)
            End If
        Next
        Return curIndex
    End Function

    ''' <summary>
    ''' Builds the tree keyed by each band's Index, so every level comes out in display order;
    ''' recursion follows the child bands.
    ''' </summary>
    Private Function getBandIndexes(ByVal bands As GridBandCollection) As SortedList(Of Integer, bandHeirarchy)
        Dim toReturn As New SortedList(Of Integer, bandHeirarchy)

        For Each col As GridBand In bands
            Dim newBH As New bandHeirarchy
            newBH.NameKey = CType(col.Tag, String)
            newBH.Children = Nothing
            If col.HasChildren Then newBH.Children = getBandIndexes(col.Children)
            toReturn.Add(col.Index, newBH)
        Next

        Return toReturn
    End Function
#End Region

#Region "Column: CheckEdit"

    ''' <summary>
    ''' Toggles the underlying value of the checkbox cell under the mouse instead of reading the
    ''' editor's value: True becomes False, and False or DBNull becomes True. The hit test uses the
    ''' grid's focused view, reached through the editor's parent grid control. Clicks off a row
    ''' cell, or on other cell types, do nothing.
    ''' </summary>
    Private Sub ptGridCheckEdit_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ptGridCheckEdit.CheckedChanged
        If GridControl IsNot Nothing Then
            Dim mp As Point = GridControl.PointToClient(System.Windows.Forms.Control.MousePosition)
            Dim aGrid As PTGridDEBandedGridViewBase = CType(CType(DirectCast(sender, CheckEdit).Parent, PTGridDE).FocusedView, PTGridDEBandedGridViewBase)  'Must get the grid view as it has the context

            Dim mInfo As BandedGridHitInfo = aGrid.CalcHitInfo(mp)

            If mInfo.HitTest = BandedGridHitTest.RowCell Then
                Dim objDataType = aGrid.Item(mInfo.Column.FieldName, "cellType")
                If objDataType IsNot Nothing AndAlso CInt(objDataType) = ptGridColumnType.CheckBox Then
                    ' Sets the editors value to the underlying datasource.
                    Dim dataRow As DataRow = aGrid.GetDataRow(mInfo.RowHandle)
                    If Not IsDBNull(dataRow(mInfo.Column.FieldName)) AndAlso dataRow(mInfo.Column.FieldName) = True Then
                        dataRow(mInfo.Column.FieldName) = False
                    Else
                        dataRow(mInfo.Column.FieldName) = True
                    End If
                End If
            End If
        End If
    End Sub

#End Region

#Region "Column: Button"
    ''' <summary>
    ''' Paints a skinned button frame for the given look and feel, then draws the caption centred in
    ''' an area moved down 2 pixels and shortened by 2. Example: bounds at top 20 with height 24
    ''' give a caption box at top 22 with height 22.
    ''' </summary>
    Public Sub DrawButton(ByRef btn As DevExpress.XtraEditors.Controls.EditorButton, ByVal cache As GraphicsCache, ByVal bounds As Rectangle, ByVal lookAndFeel As DevExpress.LookAndFeel.ActiveLookAndFeelStyle, ByVal appearance As AppearanceObject, ByVal state As ObjectState, ByVal Caption As String)
        Dim info As New DevExpress.XtraEditors.Drawing.EditorButtonObjectInfoArgs(cache, btn, appearance)
        info.Bounds = bounds
        Dim painter As DevExpress.LookAndFeel.BaseLookAndFeelPainters = DevExpress.LookAndFeel.LookAndFeelPainterHelper.GetPainter(lookAndFeel)
        info.State = state
        painter.Button.DrawObject(info)

        'SC:Get DevExpress to draw their default platform specific borders but then we need to put up ours, trying a smaller size
        info.Bounds = New Rectangle(info.Bounds.Left, info.Bounds.Top + 2, info.Bounds.Width, info.Bounds.Height - 2)
        Using aStringFormat As New StringFormat()
            aStringFormat.LineAlignment = StringAlignment.Center
            aStringFormat.Alignment = StringAlignment.Center
            painter.Button.DrawCaption(info, Caption, appearance.Font, SystemBrushes.ControlText, info.Bounds, aStringFormat)
        End Using
    End Sub

    ''' <summary>
    ''' A cell is Hot only when both the hovered row handle and the hovered field name match; every
    ''' other cell paints as Normal.
    ''' </summary>
    Public Function GetObjectState(ByVal rowHandle As Integer, ByVal fieldToCheck As String) As ObjectState
        If MouseOverRowHandle = rowHandle And MouseOverColumnFieldName = fieldToCheck Then
            Return ObjectState.Hot
        End If
        Return ObjectState.Normal
    End Function
#End Region

#Region "Context Menu"

    ''' <summary>
    ''' Adds a localised Add Row item and keeps its resource key in Tag.
    ''' </summary>
    Public Sub ContextMenuCreateAddRowItem()
        Dim menuItem As System.Windows.Forms.MenuItem = ContextMenu.MenuItems.Add(ProTrader.Main.Main.Strings.GetValue("menu.grid.add.row"), AddressOf MenuItemAddRow_Click)
        menuItem.Tag = "menu.grid.add.row"
    End Sub

    ''' <summary>
    ''' Adds a localised Delete Row item, which removes the focused row, and keeps its resource key
    ''' in Tag.
    ''' </summary>
    Public Sub ContextMenuCreateDeleteRowItem()
        Dim menuItem As System.Windows.Forms.MenuItem = ContextMenu.MenuItems.Add(ProTrader.Main.Main.Strings.GetValue("menu.grid.delete.row"), AddressOf MenuItemDeleteRow_Click)
        menuItem.Tag = "menu.grid.delete.row"
    End Sub

#Region "Header Context-menu Logic"
    ''' <summary>
    ''' Handling clicking the menu items -> in this case all just band items
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub MenuItemBandItem_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Filter entries act as commands. They are unticked at once and open the filter popup or
        ' the filter editor for the first column of the band named by
        ' HeaderContextMenuColumNameOver. Any other entry is a band item: its tick and the band's
        ' visibility flip together, after which column widths are recalculated and all rows are
        ' expanded.
        Dim mI As System.Windows.Forms.MenuItem = CType(sender, System.Windows.Forms.MenuItem)

        'lbl.filter -> this is the special item header filter
        If mI.Name = "lbl.filter" OrElse mI.Name = "lbl.advancedfilter" Then
            mI.Checked = False
            Dim aBand As GridBand = Me.Bands.Item(HeaderContextMenuColumNameOver)
            If aBand IsNot Nothing Then
                If mI.Name = "lbl.filter" Then
                    'This is our standard filterpopup
                    Me.ShowFilterPopup(aBand.Columns.Item(0))
                ElseIf mI.Name = "lbl.advancedfilter" Then
                    'This is the advanced filter dialog
                    Me.ShowFilterEditor(aBand.Columns.Item(0))
                End If
            End If
        Else
            mI.Checked = Not mI.Checked

            If BandCollection.ContainsKey(mI.Name) Then
                BandCollection(mI.Name).Visible = mI.Checked
                If GridControl IsNot Nothing Then
                    CType(GridControl, PTGridDE).SetColumnAutoWidthBasedOnGridWidth()
                End If
                ExpandAllRows(True, True)
            End If

        End If
    End Sub

#End Region

    ''' <summary>
    ''' Appends a blank row under the rows lock. Off the UI thread the call is only queued, so the
    ''' row may not exist yet when the caller continues. Nothing happens when there is no grid or no
    ''' bound table.
    ''' </summary>
    Public Overrides Sub AddNewRow()
        If GridControl IsNot Nothing AndAlso DataSourceDataTable IsNot Nothing Then
            If GridControl.InvokeRequired = True Then
                GridControl.BeginInvoke(New System.Windows.Forms.MethodInvoker(AddressOf AddNewRow)) : Exit Sub
            Else
                SyncLock DataSourceDataTable.Rows.SyncRoot
                    DataSourceDataTable.Rows.Add()
                End SyncLock
            End If
        End If
    End Sub

    Private Sub MenuItemAddRow_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        AddNewRow()
    End Sub

    ''' <summary>
    ''' Deletes the focused row on the UI thread. Cached matches may hold that row, so they are
    ''' cleared under the same lock before RowDeleted is raised. Nothing happens when no row is
    ''' focused.
    ''' </summary>
    Private Sub MenuItemDeleteRow_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        If GridControl IsNot Nothing Then
            If GridControl.InvokeRequired = True Then
                GridControl.BeginInvoke(New guiEvent(AddressOf MenuItemDeleteRow_Click), New Object() {sender, e}) : Exit Sub
            Else
                Dim rowToDel As DataRow = GetDataRow(FocusedRowHandle)
                If rowToDel IsNot Nothing Then
                    SyncLock DataSourceDataTable.Rows.SyncRoot
                        DataSourceDataTable.Rows.Remove(rowToDel)
                        ClearMatchCaches()
                    End SyncLock
                    RaiseRowDeleted(EventArgs.Empty)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Derived views can override this to change how RowDeleted is raised.
    ''' </summary>
    Protected Overridable Sub RaiseRowDeleted(ByVal e As System.EventArgs)
        RaiseEvent RowDeleted(Me, e)
    End Sub

    ''' <summary>
    ''' Event data for SymbolComboValueChanged; OldSymbol is empty when the cell held DBNull.
    ''' </summary>
    Public Class SymbolComboEventArgs
        Inherits EventArgs
        ''' <summary>
        ''' The orignal Symbol
        ''' </summary>
        ''' <remarks></remarks>
        Public OldSymbol As String
        ''' <summary>
        ''' The new Symbol
        ''' </summary>
        ''' <remarks></remarks>
        Public NewSymbol As String

        ''' <summary>
        ''' The handle of the row
        ''' </summary>
        ''' <remarks></remarks>
        Public RowHandle As Integer
        Public Sub New(ByVal OldSymbol As String, ByVal NewSymbol As String, ByVal RowHandle As Integer)
            Me.OldSymbol = OldSymbol
            Me.NewSymbol = NewSymbol
            Me.RowHandle = RowHandle
        End Sub
    End Class

    ''' <summary>
    ''' Footer summary for one column, stored in that column's ExtendedProperties; CreateLayout only
    ''' checks whether one exists to decide on showing the footer.
    ''' </summary>
    Public Class SummaryInfo
        Public SummaryType As DevExpress.Data.SummaryItemType
        Public FieldName As String
        Public Format As String

        Public Sub New(ByVal SummaryType As DevExpress.Data.SummaryItemType, ByVal FieldName As String, ByVal Format As String)
            Me.SummaryType = SummaryType
            Me.FieldName = FieldName
            Me.Format = Format
        End Sub
    End Class

#Region "Column: Symbol Combo"
    ''' <summary>
    ''' Writes the chosen symbol into the focused cell at once. If that column is used in cached
    ''' filters the caches are cleared, because the cached matches were keyed on the old value.
    ''' Comparison statuses for the row are then reset, and the old and new symbols are reported.
    ''' </summary>
    Private Sub ptGridSymbolCombo_EditValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ptGridSymbolCombo.EditValueChanged
        Dim aCombo As BaseEdit = CType(sender, BaseEdit)
        Dim dataRow As DataRow = Me.GetDataRow(Me.FocusedRowHandle)
        If dataRow IsNot Nothing Then

            Dim currentVal As String = ""
            ' The old value is read first so the event can report it; DBNull or Nothing reads as
            ' an empty string.
            If dataRow.Item(Me.FocusedColumn.FieldName) IsNot Nothing AndAlso Not Object.Equals(dataRow.Item(Me.FocusedColumn.FieldName), DBNull.Value) Then currentVal = CStr(dataRow.Item(Me.FocusedColumn.FieldName))
            dataRow.Item(Me.FocusedColumn.FieldName) = aCombo.EditValue
            SyncLock DataSourceDataTable.Rows.SyncRoot
                If m_matchingColumns.Contains(Me.FocusedColumn.FieldName) Then ClearMatchCaches()
            End SyncLock
            Me.ResetValueComparisonStatuses(Me.FocusedRowHandle)
            RaiseEvent SymbolComboValueChanged(Me, New SymbolComboEventArgs(currentVal, CStr(aCombo.EditValue), Me.FocusedRowHandle))
        End If

    End Sub


    ''' <summary>
    ''' While the drop-down list is open, the focused view's ShowingPopup is True; the Closed
    ''' handler below sets it back to False.
    ''' </summary>
    Private Sub ptGridSymbolCombo_Popup(ByVal sender As Object, ByVal e As System.EventArgs) Handles ptGridSymbolCombo.Popup
        Dim aParentGrid As PTGridDE = TryCast(CType(sender, DevExpress.XtraEditors.ComboBoxEdit).Parent, PTGridDE)
        If aParentGrid IsNot Nothing Then
            CType(aParentGrid.FocusedView, PTGridDEBandedGridViewBase).ShowingPopup = True
        End If
    End Sub

    Private Sub ptGridSymbolCombo_Closed(ByVal sender As Object, ByVal e As DevExpress.XtraEditors.Controls.ClosedEventArgs) Handles ptGridSymbolCombo.Closed
        Dim aParentGrid As PTGridDE = TryCast(CType(sender, DevExpress.XtraEditors.ComboBoxEdit).Parent, PTGridDE)
        If aParentGrid IsNot Nothing Then
            CType(aParentGrid.FocusedView, PTGridDEBandedGridViewBase).ShowingPopup = False
        End If
    End Sub

#End Region

    Private Sub PTGridDEView_InvalidValueException(sender As Object, e As DevExpress.XtraEditors.Controls.InvalidValueExceptionEventArgs) Handles Me.InvalidValueException
        ' Invalid editor input shows the view's error prompt.
        e.ExceptionMode = DevExpress.XtraEditors.Controls.ExceptionMode.DisplayError
    End Sub

    ''' <summary>
    ''' Hides the spin button again when the editor loses focus, both on the shared repository item
    ''' and on this editor's own properties.
    ''' </summary>
    Private Sub ptGridNumericUpDown_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles ptGridNumericUpDown.Leave
        With CType(sender, DevExpress.XtraEditors.SpinEdit)
            ptGridNumericUpDown.Buttons(0).Visible = False
            .Properties.Buttons(0).Visible = False
        End With

    End Sub

    ''' <summary>
    ''' On each click the range is set for that row. The clicked data row goes out through
    ''' OnSpinEditCellClick, or Nothing if the click was not on a row cell. The MinValue and
    ''' MaxValue filled into args become the editor's limits before the button is shown.
    ''' </summary>
    Private Sub ptGridNumericUpDown_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ptGridNumericUpDown.Click
        Dim numericUpDown As SpinEdit = DirectCast(sender, SpinEdit)

        Dim args As New PTGridDEBandedGridViewBase.spinEditCellClickArgs

        Dim mp As Point = GridControl.PointToClient(System.Windows.Forms.Control.MousePosition)
        Dim mI As BandedGridHitInfo = Me.CalcHitInfo(mp)

        If mI.HitTest = BandedGridHitTest.RowCell Then
            args.Row = Me.GetDataRow(mI.RowHandle)
        End If
        OnSpinEditCellClick(args)
        numericUpDown.Properties.MinValue = CDec(args.MinValue)
        numericUpDown.Properties.MaxValue = CDec(args.MaxValue)

        numericUpDown.Properties.Buttons(0).Visible = True
    End Sub

    ''' <summary>
    ''' Each spin step is written straight to the focused cell and the total summary is
    ''' recalculated, so footers follow the value while it is being edited.
    ''' </summary>
    Private Sub ptGridNumericUpDown_EditValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ptGridNumericUpDown.EditValueChanged
        Dim numericUpDown As SpinEdit = DirectCast(sender, SpinEdit)
        Me.SetRowCellValue(Me.FocusedRowHandle, Me.FocusedColumn, numericUpDown.EditValue)
        Me.UpdateTotalSummary()
    End Sub
#End Region

    ''' <summary>
    ''' Delegate signatures used to move CreateLayout, Load and Save, MergeData and the delete
    ''' handler onto the grid's UI thread.
    ''' </summary>
    Private Delegate Sub dlgCreateLayout(ByVal dockStyle As System.Windows.Forms.DockStyle, ByVal wordWrap As WordWrap)
    Private Delegate Sub dlgLoadSave(ByRef xmlGrid As workspace.PTXmlGrid)
    Private Delegate Sub dlgMergeData(ByVal updates As List(Of bulkMatchUpdateData), ByVal forceBestFit As Boolean)
    Private Delegate Sub guiEvent(ByVal sender As Object, ByVal e As System.EventArgs)

End Class
End Namespace
