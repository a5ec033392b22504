' Shows a trading account's open and pending positions in a master-detail DevExpress grid and
' keeps the grid current. UpdateOpenPositionsGrid chooses the account and moves the
' Account_OnUpdate subscription to it. That handler, the Shown event and language changes all
' funnel into CreateRows, which diffs the account's positions against the grid and files
' close-pending positions as detail rows under their parent position. Price ticks reach
' OnFormUpdatePriceCore, which merges only price cells for the positions CreateRows last published
' in mOpenPositions. mAccountLock guards mAccount and mOpenPositions across these paths, and
' menus, double clicks and check boxes turn rows into cancel or close orders.
Imports BridgeTraderInterfaces
Imports DevExpress.Utils
Imports EvtaTro.ProTrader.Model.Interfaces
Imports ProTrader.Base
Imports ProTrader.Controls
Imports ProTrader.Utilities

Namespace Forms
''' <summary>
''' Form built on the accounts grid base; the Overrides members below plug its load, workspace load,
''' style, language, error and price update steps into this grid.
''' </summary>
Public Class PTFormOpenPositions
    Inherits PTFormAccountsGrid

    ''' <summary>
    ''' Debug benchmarkers. The first times the named sections inside CreateRows and the second
    ''' those inside the price update path. Both are created in the constructor outside design mode,
    ''' and their statistics are written to the log when the form closes.
    ''' </summary>
    Private m_createRowsBM As IBenchmarker
    Private m_priceUpdateBM As IBenchmarker

#Region "Properties & Field Declarations"

    ''' <summary>
    ''' Selector manager captured from AccountSelector in the constructor; it stays Nothing in
    ''' design mode, where that assignment is skipped.
    ''' </summary>
    Public ReadOnly Property AccountManager() As PTAccountSelectorManager
        Get
            Return _AccountManager
        End Get
    End Property
    Private _AccountManager As PTAccountSelectorManager

    ''' <summary>
    ''' Guards mAccount and mOpenPositions, which account update events, price ticks and the update
    ''' button all read or replace. CreateRows holds it only while fetching positions and while
    ''' publishing its result, so the row building between those steps runs without it.
    ''' </summary>
    Private mAccountLock As Object = New Object
    ''' <summary>
    ''' Account whose Update event is wired to Account_OnUpdate. Only UpdateOpenPositionsGrid
    ''' replaces it, and it removes the handler from the previous account first, so one form never
    ''' listens to two accounts.
    ''' </summary>
    Private mAccount As IBTAccount
    ''' <summary>
    ''' Positions list last merged into the grid. It is Nothing before the first successful
    ''' CreateRows, and it is reset to Nothing at the start of each rebuild and on an account
    ''' switch. During that window price ticks and HasSymbolForUpdate do nothing until the next
    ''' merge publishes a list.
    ''' </summary>
    Private mOpenPositions As ArrayList = Nothing

    Protected mByDateSelection As ByDateValues
    ''' <summary>
    ''' Row the user last right-clicked or double-clicked. The menu handlers, ChangeOrClose,
    ''' IsSelectedForGroup and the chart items read it without a Nothing check, so they rely on
    ''' ShowRowCellMenu or the double click having set it first.
    ''' </summary>
    Private mSelectedPosition As IBTOpenPosition
    ''' <summary>
    ''' When True the form lists the account's group positions and keeps the account column hidden.
    ''' It also expands each cancel or close into one order per member account.
    ''' </summary>
    Protected mIsGroupOpenPositionsForm As Boolean = False
    Private mShowClientOrderID As Boolean = False
    Private mCanGroupTrade As Boolean
    ''' <summary>
    ''' Group number read from the application in the constructor and stamped on the group close
    ''' order list in MenuItemCancel_Click.
    ''' </summary>
    Private mGroupNumber As Integer

    ''' <summary>
    ''' Account number for newly-initialized forms.
    ''' </summary>

    Private mInitialAccountNumber As String = PTUser.currentUser.ID

    ''' <summary>
    ''' Once created, holds a single table named closepending, cloned from the grid schema. Its rows
    ''' are close-pending positions keyed by col.order.number and linked to their parent by
    ''' pos_number, and the MasterRow handlers build detail rows from it. Tables.Count = 0 means no
    ''' close position has been seen yet.
    ''' </summary>
    Private m_dsClosePendings As New DataSet

    Private mRadioButtonClickParametersArray(1) As Object
    Private mComboDateSelectionParametersArray(1) As Object
    Private mPTGridBeforeSortParametersArray(1) As Object

#End Region

#Region "Methods"

    ''' <summary>
    ''' Default form: not loaded by a workspace, dockable, and opened on the current user's account.
    ''' </summary>
    Public Sub New()
        Me.New(False, True)
    End Sub

    Public Sub New(ByVal dockableWindow As Boolean)
        Me.New(False, dockableWindow)
    End Sub

    ''' <summary>
    ''' Uses the current user's ID as the initial account, which OnLoadCore treats as leaving the
    ''' selector as it is.
    ''' </summary>
    Public Sub New(ByVal LoadedByWorkspace As Boolean, ByVal dockableWindow As Boolean)
        Me.New(LoadedByWorkspace, dockableWindow, PTUser.currentUser.ID)
    End Sub

    ''' <summary>
    ''' All other constructors end here. Outside design mode it reads the application flags, sets up
    ''' the account selector and builds the grid columns. The account itself is attached later by
    ''' UpdateOpenPositionsGrid.
    ''' </summary>
    Public Sub New(ByVal LoadedByWorkspace As Boolean, ByVal dockableWindow As Boolean, ByVal accountNumber As String)
        MyBase.New(LoadedByWorkspace, dockableWindow)

        ' This call is required by the Windows Form Designer.
        Me.InitializeComponent()

        ' Each chart submenu item carries its bar duration in Tag, so ShowChartSubMenuItem_Click
        ' serves them all by reading the Tag back.
        ShowChartTicksMenuItem.Tag = Models.PriceBarDurationCommandIDs.Ticks
        ShowChartOneMinuteMenuItem.Tag = Models.PriceBarDurationCommandIDs.OneMinute
        ShowChartTwoMinutesMenuItem.Tag = Models.PriceBarDurationCommandIDs.TwoMinutes
        ShowChartFiveMinutesMenuItem.Tag = Models.PriceBarDurationCommandIDs.FiveMinutes
        ShowChartFifteenMinutesMenuItem.Tag = Models.PriceBarDurationCommandIDs.FifteenMinutes
        ShowChartThirtyMinutesMenuItem.Tag = Models.PriceBarDurationCommandIDs.ThirtyMinutes
        ShowChartSixtyMinutesMenuItem.Tag = Models.PriceBarDurationCommandIDs.SixtyMinutes
        ShowChartDailyMenuItem.Tag = Models.PriceBarDurationCommandIDs.Daily
        ShowChartExpirysMenuItem.Tag = Models.PriceBarDurationCommandIDs.Expirys

        ' Everything that touches the running application is skipped in the designer.
        If Not DesignMode Then
            ShowChartMenuItem.Visible = Main.Main.ptApplication.CanViewPremiumCharts()

            ' These flags are read before CreateGridColumns runs, because the column set depends
            ' on mShowClientOrderID.
            mShowClientOrderID = Main.Main.ptApplication.ShowClientOrderID
            mCanGroupTrade = Main.Main.ptApplication.CanGroupTrade()
            InitializeAccountSelector(AccountSelector, ToolTip)
            _AccountManager = AccountSelector.AccountManager
            mGroupNumber = Main.Main.ptApplication.GroupNumber()
            ' Replaces the field initializer's current user ID with the constructor argument,
            ' which OnLoadCore and the first UpdateOpenPositionsGrid use.
            mInitialAccountNumber = accountNumber


            CreateGridColumns()
            ' Benchmarkers are created after the columns; CreateRows and the price path pass them
            ' to every benchmarking section.
            m_createRowsBM = Models.Application.ApplicationModel.GetDebugBenchmarker()
            m_priceUpdateBM = Models.Application.ApplicationModel.GetDebugBenchmarker()

        End If
    End Sub

    ''' <summary>
    ''' Workspace path of loading. If the selector already holds a person, that account wins over
    ''' the constructor's account number, and then the grid is filled without best fit. OnLoadCore
    ''' skips its own fill for forms in a workspace window.
    ''' </summary>
    Public Overrides Sub OnWorkspaceLoad()
        If Not String.IsNullOrEmpty(AccountManager.SelectedPerson) Then
            mInitialAccountNumber = AccountManager.SelectedPerson
        End If
        UpdateOpenPositionsGrid(False)
    End Sub

    ''' <summary>
    ''' True on the group form, or when the selected position carries a non-zero group order number
    ''' and the user may group trade. ChangeOrClose uses it to choose the group order form, and the
    ''' context menu uses it to show Change or Close even when the multi-leg ticket is in use.
    ''' </summary>
    Private ReadOnly Property IsSelectedForGroup() As Boolean
        Get
            Return mIsGroupOpenPositionsForm Or _
                (mSelectedPosition.GroupOrderNumber <> 0 And Main.Main.ptApplication.CanGroupTrade())
        End Get
    End Property

    ''' <summary>
    ''' Window title comes from the localised strings.
    ''' </summary>
    Protected Overrides ReadOnly Property DefaultTitle() As String
        Get
            Return mStrings.GetValue("title.open.positions")
        End Get
    End Property

    ''' <summary>
    ''' Errors reported by the base form go to the debug message box under the load tag.
    ''' </summary>
    Protected Overrides Sub HandleError(ByVal ex As Exception)

        mMsgBox.DebugMsg(ex, "PTFormOpenPositions_Load")
    End Sub

    ''' <summary>
    ''' Re-enables the update button before the base resets the rest of the UI, so a reset never
    ''' leaves it disabled.
    ''' </summary>
    Protected Overrides Sub ResetFormUI()
        EnableUpdateButton(ButtonUpdate, True)
        MyBase.ResetFormUI()

    End Sub

    ''' <summary>
    ''' Handles the load operation (performed exclusively by OnLoad() but
    ''' extracted into a separate method to allow easy over-ride by derived
    ''' classes).
    ''' </summary>

    Protected Overrides Sub OnLoadCore()
        ' Texts are set before the layout is adjusted, because the label auto-sizes to its
        ' localised text and the selector and button are placed after its width.
        SetLanguage()
        AdjustControlPositions()

        ' With no selector, the label hides and the update button takes its place at the left
        ' edge.
        LabelAcc.Visible = AccountSelector.Visible
        If Not LabelAcc.Visible Then
            ButtonUpdate.Left = LabelAcc.Left
        End If

        ' Forms inside a workspace window are filled by OnWorkspaceLoad instead, so only
        ' standalone forms load data here.
        If (workspaceWindow Is Nothing) Then
            ' Only a non-default account number is pushed into the selector; otherwise the
            ' selector keeps its own selection.
            If mInitialAccountNumber <> PTUser.currentUser.ID Then
                AccountManager.SetAccount(mInitialAccountNumber)
            End If

            UpdateOpenPositionsGrid(False)
        End If

        ' Base load runs last, after the grid has been given data.
        MyBase.OnLoadCore()
    End Sub

    ''' <summary>
    ''' Applies the workspace grid style to this grid after the base style update.
    ''' </summary>
    Public Overrides Sub UpdateStyle()
        MyBase.UpdateStyle()
        PTOpenPositionsGridView.Style = Main.Main.workspace.styles.grid
    End Sub

    ''' <summary>
    ''' Builds rows once the form is visible, under a wait cursor. Errors go to the debug box and
    ''' the cursor is always reset. CreateRows returns at once when no account is attached yet.
    ''' </summary>
    Private Sub PTFormOpenPositions_Shown(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Shown
        Try
            Me.Cursor = Cursors.WaitCursor
            CreateRows(False)

        Catch ex As Exception
            mMsgBox.DebugMsg(ex, "PTFormOpenPositions_Shown")
        Finally
            Cursor = Cursors.Default
        End Try
    End Sub


#End Region

#Region "Grid Methods"

    ''' <summary>
    ''' Defines the grid schema. rowData fills these columns by name, and DataTableClone copies this
    ''' schema for the close pending table and the detail views. Needs mStrings, and must run after
    ''' mShowClientOrderID and mIsGroupOpenPositionsForm hold their values.
    ''' </summary>
    Protected Sub CreateGridColumns()
        If Not DesignMode AndAlso mStrings IsNot Nothing Then
            ' Detail rows are shown without tabs, synchronised to the master layout and without
            ' indent, so close pending rows sit directly under their parent's columns.
            PTOpenPositionsGridView.OptionsDetail.ShowDetailTabs = False
            PTOpenPositionsGridView.OptionsView.AutoSynchronizeDetailsLayout = True
            PTOpenPositionsGridView.OptionsFilter.AllowFilterEditor = True
            PTOpenPositionsGridView.LevelIndent = 0

            ' Hidden (utility, non-data) columns
            PTOpenPositionsGridView.CreateDataColumn("pos", GetType(Object), Nothing, HorzAlignment.Far, ptGridColumnType.NotShownInGrid, ptGridFormatType.Normal, False, -1, FormatType.None, Nothing, -1, Nothing, Nothing, Nothing, Nothing)
            ' Check box column; MenuItemCloseSelected_Click and the context menu find checked rows
            ' with the [chk] filter.
            PTOpenPositionsGridView.CreateDataColumn("chk", GetType(Boolean), Nothing, HorzAlignment.Far, ptGridColumnType.Checkbox, ptGridFormatType.Normal, False, -1, FormatType.None, Nothing, 0, Nothing, Nothing, Nothing, Nothing)
            ' Parent link. CreateRows maps it to master row handles, and close pending rows are
            ' grouped and filtered by it.
            PTOpenPositionsGridView.CreateDataColumn("pos_number", GetType(Integer), Nothing, HorzAlignment.Far, ptGridColumnType.NotShownInGrid, ptGridFormatType.Normal, False, -1, FormatType.None, Nothing, -1, Nothing, Nothing, Nothing, Nothing)
            ' Per-row decimal places used by the col.strike format, which names this column as its
            ' format argument.
            PTOpenPositionsGridView.CreateDataColumn("strike_precision", GetType(Object), Nothing, HorzAlignment.Far, ptGridColumnType.NotShownInGrid, ptGridFormatType.Normal, False, -1, FormatType.None, Nothing, -1, Nothing, Nothing, Nothing, Nothing)

            ' Order/pos headings
            PTOpenPositionsGridView.CreateDataColumn("col.order.number", GetType(Integer), Nothing, HorzAlignment.Near, ptGridColumnType.Normal, ptGridFormatType.Normal, False, 0, FormatType.None, Nothing, -1, Nothing, Nothing, Nothing, Nothing)
            ' The client order ID column exists only when the application enables it.
            If mShowClientOrderID Then PTOpenPositionsGridView.CreateDataColumn("col.client.order.id", GetType(String), Nothing, HorzAlignment.Near, ptGridColumnType.Normal, ptGridFormatType.Normal, False, 29, FormatType.None, Nothing, -1, Nothing, Nothing, Nothing, Nothing)
            ' The group form still creates the account column but keeps it out of the grid.
            If Not mIsGroupOpenPositionsForm Then
                PTOpenPositionsGridView.CreateDataColumn("col.account", GetType(String), Nothing, HorzAlignment.Far, ptGridColumnType.Normal, ptGridFormatType.Normal, False, 1, FormatType.None, Nothing, -1, Nothing, Nothing, Nothing, Nothing)
            Else
                PTOpenPositionsGridView.CreateDataColumn("col.account", GetType(String), Nothing, HorzAlignment.Far, ptGridColumnType.NotShownInGrid, ptGridFormatType.Normal, False, 1, FormatType.None, Nothing, -1, Nothing, Nothing, Nothing, Nothing)
            End If
            ' Order date uses the general date-time pattern {0:g}.
            PTOpenPositionsGridView.CreateDataColumn("col.order.date", GetType(Date), Nothing, HorzAlignment.Near, ptGridColumnType.Normal, ptGridFormatType.FixedFormatString, False, 2, FormatType.DateTime, Nothing, -1, Nothing, "{0:g}", Nothing, Nothing)
            PTOpenPositionsGridView.CreateDataColumn("col.product", GetType(String), Nothing, HorzAlignment.Near, ptGridColumnType.Normal, ptGridFormatType.Normal, False, 3, FormatType.None, Nothing, -1, Nothing, Nothing, Nothing, Nothing)
            PTOpenPositionsGridView.CreateDataColumn("col.buy.or.sell", GetType(String), Nothing, HorzAlignment.Near, ptGridColumnType.Normal, ptGridFormatType.ResourceDisplayString, False, 4, FormatType.None, Nothing, -1, Nothing, Nothing, Nothing, Nothing)
            ' The expiry pattern comes from a resource key rather than a fixed format string.
            PTOpenPositionsGridView.CreateDataColumn("col.expiry", GetType(DateTime), Nothing, HorzAlignment.Near, ptGridColumnType.Normal, ptGridFormatType.ResourceFormatString, False, 5, FormatType.DateTime, Nothing, -1, Nothing, "other.format.option.sheet.date.pattern.hhmm", Nothing, Nothing)
            PTOpenPositionsGridView.CreateDataColumn("col.strike", GetType(Decimal), Nothing, HorzAlignment.Far, ptGridColumnType.Normal, ptGridFormatType.StrikePriceString, False, 6, FormatType.None, Nothing, -1, Nothing, "strike_precision", Nothing, Nothing)
            PTOpenPositionsGridView.CreateDataColumn("col.type", GetType(String), Nothing, HorzAlignment.Near, ptGridColumnType.Normal, ptGridFormatType.ResourceDisplayString, False, 7, FormatType.None, Nothing, -1, Nothing, Nothing, Nothing, Nothing)
            PTOpenPositionsGridView.CreateDataColumn("col.order.type", GetType(String), Nothing, HorzAlignment.Near, ptGridColumnType.Normal, ptGridFormatType.Normal, False, 8, FormatType.None, Nothing, -1, Nothing, Nothing, Nothing, Nothing)
            PTOpenPositionsGridView.CreateDataColumn("col.quantity", GetType(Integer), Nothing, HorzAlignment.Far, ptGridColumnType.Normal, ptGridFormatType.Normal, False, 9, FormatType.None, Nothing, -1, Nothing, Nothing, Nothing, Nothing)
            ' Filled and offset prices are formatted per product, taking the product from the
            ' col.product cell of the same row.
            PTOpenPositionsGridView.CreateDataColumn("col.filled", GetType(Decimal), Nothing, HorzAlignment.Far, ptGridColumnType.Normal, ptGridFormatType.ProductPriceString, False, 10, FormatType.None, Nothing, -1, Nothing, "col.product", Nothing, Nothing)
            PTOpenPositionsGridView.CreateDataColumn("col.filled.exchange.rate", GetType(Decimal), Nothing, HorzAlignment.Far, ptGridColumnType.Normal, ptGridFormatType.FixedFormatString, False, 11, FormatType.None, Nothing, -1, Nothing, "{0:.########}", Nothing, Nothing)
            PTOpenPositionsGridView.CreateDataColumn("col.offset", GetType(Decimal), Nothing, HorzAlignment.Far, ptGridColumnType.HigherLowerColorStyle, ptGridFormatType.ProductPriceString, False, 12, FormatType.None, Nothing, -1, Nothing, "col.product", Nothing, Nothing)
            PTOpenPositionsGridView.CreateDataColumn("col.offset.exchange.rate", GetType(Decimal), Nothing, HorzAlignment.Far, ptGridColumnType.Normal, ptGridFormatType.FixedFormatString, False, 13, FormatType.None, Nothing, -1, Nothing, "{0:.########}", Nothing, Nothing)
            PTOpenPositionsGridView.CreateDataColumn("col.net", GetType(Decimal), Nothing, HorzAlignment.Far, ptGridColumnType.Normal, ptGridFormatType.DecimalFormatFixed, False, 14, FormatType.None, Nothing, -1, Nothing, "1", Nothing, Nothing)
            ' P&L and cost formatting reads the position object from the hidden pos column.
            PTOpenPositionsGridView.CreateDataColumn("col.unrealised.pl", GetType(Decimal), Nothing, HorzAlignment.Far, ptGridColumnType.Normal, ptGridFormatType.DecimalFormatByIBTPosition, False, 15, FormatType.None, Nothing, -1, Nothing, "pos", Nothing, Nothing)
            PTOpenPositionsGridView.CreateDataColumn("col.currency", GetType(String), Nothing, HorzAlignment.Near, ptGridColumnType.Normal, ptGridFormatType.Normal, False, 20, FormatType.None, Nothing, -1, Nothing, Nothing, Nothing, Nothing)
            PTOpenPositionsGridView.CreateDataColumn("col.stp.number", GetType(String), Nothing, HorzAlignment.Far, ptGridColumnType.Normal, ptGridFormatType.Normal, False, 16, FormatType.None, Nothing, -1, Nothing, Nothing, Nothing, Nothing)
            PTOpenPositionsGridView.CreateDataColumn("col.stp.requested.price", GetType(String), Nothing, HorzAlignment.Far, ptGridColumnType.Normal, ptGridFormatType.Normal, False, 17, FormatType.None, Nothing, -1, Nothing, Nothing, Nothing, Nothing)
            PTOpenPositionsGridView.CreateDataColumn("col.lmt.number", GetType(String), Nothing, HorzAlignment.Far, ptGridColumnType.Normal, ptGridFormatType.Normal, False, 18, FormatType.None, Nothing, -1, Nothing, Nothing, Nothing, Nothing)
            PTOpenPositionsGridView.CreateDataColumn("col.lmt.requested.price", GetType(String), Nothing, HorzAlignment.Far, ptGridColumnType.Normal, ptGridFormatType.Normal, False, 19, FormatType.None, Nothing, -1, Nothing, Nothing, Nothing, Nothing)
            PTOpenPositionsGridView.CreateDataColumn("col.contract.size", GetType(Decimal), Nothing, HorzAlignment.Far, ptGridColumnType.Normal, ptGridFormatType.Normal, False, 21, FormatType.None, Nothing, -1, Nothing, Nothing, Nothing, Nothing)
            PTOpenPositionsGridView.CreateDataColumn("col.total.qty", GetType(String), Nothing, HorzAlignment.Far, ptGridColumnType.Normal, ptGridFormatType.Normal, False, 22, FormatType.None, Nothing, -1, Nothing, Nothing, Nothing, Nothing)
            PTOpenPositionsGridView.CreateDataColumn("col.cost", GetType(Decimal), Nothing, HorzAlignment.Far, ptGridColumnType.Normal, ptGridFormatType.DecimalFormatByIBTPosition, False, 23, FormatType.None, Nothing, -1, Nothing, "pos", Nothing, Nothing)

            ' LP Postion headings - Only showing the columns of information useful at a global level. Other columns can be viewed in the LP Dealing form / LP Order result form
            If Main.Main.ptApplication.bridgeTrader.IsDealer Then
                ' These extra LP columns exist only when the bridge trader reports a dealer.
                PTOpenPositionsGridView.CreateDataColumn("lbl.lp.uppercase", GetType(String), Nothing, HorzAlignment.Center, ptGridColumnType.Normal, ptGridFormatType.Normal, False, 24, FormatType.None, Nothing, -1, Nothing, Nothing, Nothing, Nothing)
                PTOpenPositionsGridView.CreateDataColumn("lbl.lp.filled.titlecase", GetType(Decimal), Nothing, HorzAlignment.Far, ptGridColumnType.Normal, ptGridFormatType.Normal, False, 25, FormatType.None, Nothing, -1, Nothing, Nothing, Nothing, Nothing)
                PTOpenPositionsGridView.CreateDataColumn("lbl.lp.order.id.titlecase", GetType(String), Nothing, HorzAlignment.Far, ptGridColumnType.Normal, ptGridFormatType.Normal, False, 26, FormatType.None, Nothing, -1, Nothing, Nothing, Nothing, Nothing)
            End If

            PTOpenPositionsGridView.CreateDataColumn("label.spotatopen.price.titlecase", GetType(Decimal), Nothing, HorzAlignment.Far, ptGridColumnType.Normal, ptGridFormatType.ProductPriceString, False, 27, FormatType.None, Nothing, -1, Nothing, "col.product", Nothing, Nothing)

            PTOpenPositionsGridView.CreateDataColumn("col.status", GetType(String), Nothing, HorzAlignment.Near, ptGridColumnType.Normal, ptGridFormatType.ResourceDisplayString, False, 28, FormatType.None, Nothing, -1, Nothing, Nothing, Nothing, Nothing)
            ' The layout is created after all columns are defined, filling the form without word
            ' wrap.
            PTOpenPositionsGridView.CreateLayout(System.Windows.Forms.DockStyle.Fill, DevExpress.Utils.WordWrap.NoWrap)

            ' We sort by order number (filtered on position) to place logically related records under their parent position
            PTOpenPositionsGridView.Columns.Item("col.order.number").SortOrder = DevExpress.Data.ColumnSortOrder.Ascending
        End If
    End Sub

    ''' <summary>
    ''' Reconciles the grid with the account's current positions. It first snapshots the positions
    ''' and account number under the lock. It then queues grid rows whose order number no longer
    ''' matches any position, drops close pending rows whose order vanished, builds a merge entry
    ''' per ordinary position, upserts each close position into the close pending table and
    ''' re-expands collapsed master rows. Only if the account is unchanged does it publish the list
    ''' and merge. The update button is re-enabled however the call ends.
    ''' </summary>
    Private Sub CreateRows(forceBestFit As Boolean)

        Try
            Using Models.Application.ApplicationModel.CreateBenchmarkingSection(m_createRowsBM, "all")

                ' Static inside an instance method, so there is one flag per form. The first call
                ' that sees an ordinary position expands all rows, and later calls keep the user's
                ' expansion state.
                Static be As Boolean = False 'only autoexpand all the once

                Dim expandAll As Boolean = False

                ' With no account attached there is nothing to show; the Finally still re-enables
                ' the button.
                If (mAccount Is Nothing) Then Return
                Dim positions As ArrayList
                Dim updatedAccount As String

                ' Positions and account number are taken together under the lock, so the check
                ' before merging compares against the account these positions came from.
                SyncLock mAccountLock
                    ' Get the open positions from the account object.
                    If mIsGroupOpenPositionsForm Then
                        Using Models.Application.ApplicationModel.CreateBenchmarkingSection(m_createRowsBM, "getgrouppositions")
                            positions = mAccount.GroupPositions()
                        End Using
                    Else
                        Using Models.Application.ApplicationModel.CreateBenchmarkingSection(m_createRowsBM, "getopenpositions")
                            positions = mAccount.OpenPositions()
                        End Using
                    End If

                    ' A Nothing list leaves the grid untouched.
                    If (positions Is Nothing) Then Return

                    ' Cache the positions ArrayList for use by the price update event handler, so
                    ' it doesn't call "OPEN_POSITIONS" directly. The cached positions will get 
                    ' replaced when the next account update happens.
                    mOpenPositions = Nothing

                    'as a sanity check, what is the acc number for the positions we are about to process?
                    ' ----> #TR#72923
                    updatedAccount = mAccount.AccountNumber
                    '<---- #TR#72923

                End SyncLock


                ' Create in memory collection where we identify missing columns so these can be deleted
                ' Identify those exising and to be deleted
                Dim orderExistingBulkRows As List(Of PTGridDEView.bulkMatchUpdateData) = New List(Of PTGridDEView.bulkMatchUpdateData)
                ' Despite its name, True here means the grid row still matches a position and is
                ' kept.
                Dim bHasBadOrderRow As Boolean = False
                ' Maps pos_number to the row handle for rows already in the grid. It is used below
                ' to collapse and re-expand the master row that owns close pending detail rows.
                Dim dictPositionNumberToRowHandle As New Dictionary(Of Integer, Integer)
                Using Models.Application.ApplicationModel.CreateBenchmarkingSection(m_createRowsBM, "checkforbadopenorderrows")
                    Dim grid As PTGridTable
                    Using Models.Application.ApplicationModel.CreateBenchmarkingSection(m_createRowsBM, "opgriddatarows")
                        ' An empty filter returns every row currently in the grid.
                        grid = PTOpenPositionsGridView.DataQueryRows("")
                    End Using
                    For irow As Integer = 0 To grid.Count - 1

                        Dim existingGridRow As PTGridRow = grid(irow)
                        ' Rows without a positive position number are not mapped, so their close
                        ' pending children cannot be collapsed or re-expanded by handle.
                        If Not IsDBNull(existingGridRow("pos_number")) AndAlso CInt(existingGridRow("pos_number").ToString) > 0 Then
                            dictPositionNumberToRowHandle(CInt(existingGridRow("pos_number").ToString)) = PTOpenPositionsGridView.GetRowHandle(irow)
                        End If

                        'Loop through each position and check the order number
                        'does a row with this ordernumber exist?
                        Using Models.Application.ApplicationModel.CreateBenchmarkingSection(m_createRowsBM, "checkexistingrows-openorders")
                            bHasBadOrderRow = False
                            ' Linear scan for each grid row, so the cost grows with rows times
                            ' positions; the match is by order number text.
                            For Each pos As IBTOpenPosition In positions
                                Using Models.Application.ApplicationModel.CreateBenchmarkingSection(m_createRowsBM, "checkordermatch-openorders")
                                    Dim idOrder As Long = pos.OrderNumber
                                    If idOrder.ToString() = existingGridRow("col.order.number").ToString Then
                                        bHasBadOrderRow = True
                                        Exit For
                                    End If
                                End Using
                            Next
                            ' The entry carries only the order number key, which marks the row for
                            ' removal in MergeData. For example, grid orders 101 and 102 against
                            ' positions 102 and 103 queue 101 here, while 102 and 103 get full
                            ' entries later.
                            If Not bHasBadOrderRow Then
                                'add row to batch delete
                                Using Models.Application.ApplicationModel.CreateBenchmarkingSection(m_createRowsBM, "markfordeletion-openorders")
                                    Dim rowData2 As New PTGridRow
                                    rowData2.Item("col.order.number") = existingGridRow("col.order.number")
                                    orderExistingBulkRows.Add(New PTGridDEView.bulkMatchUpdateData(rowData2))
                                End Using
                            End If
                        End Using
                    Next irow
                End Using

                ' rowsToExpand collects master rows to re-expand after their children change.
                ' collapsingMasterRows collapses each master at most once per call, since
                ' HashSet.Add returns False on a repeat. dataRowsBeingRemoved, despite its name,
                ' holds position numbers whose close pending rows have no master row in the grid
                ' yet.
                Dim rowsToExpand As New HashSet(Of Integer)
                Dim collapsingMasterRows As New HashSet(Of Integer)
                Dim dataRowsBeingRemoved As New HashSet(Of Integer)

                ' The close pending table exists only after the first close position has been
                ' seen.
                If m_dsClosePendings.Tables.Count > 0 Then
                    Using Models.Application.ApplicationModel.CreateBenchmarkingSection(m_createRowsBM, "checkforbadpendingorderrows")
                        'Identify those in m_dsClosePendings which have been sent to the client as actual trades
                        'Group by position number otherwise will be collapsing + expanding master row per BadPendingOrder iteration
                        Dim bulkPosNumberToBadOrderDataRows As New Dictionary(Of Integer, List(Of DataRow))

                        ' Same order number test as above, this time against the close pending
                        ' rows.
                        For Each badPendingOrderDataRow As DataRow In m_dsClosePendings.Tables(0).Rows

                            'Does an actual trade exist for this close pending?
                            Using Models.Application.ApplicationModel.CreateBenchmarkingSection(m_createRowsBM, "checkexistingrows-pendingorders")
                                bHasBadOrderRow = False
                                For Each pos As IBTOpenPosition In positions
                                    Using Models.Application.ApplicationModel.CreateBenchmarkingSection(m_createRowsBM, "checkordermatch-pendingorders")
                                        If badPendingOrderDataRow("col.order.number").ToString = pos.OrderNumber.ToString() Then
                                            bHasBadOrderRow = True
                                            Exit For
                                        End If
                                    End Using
                                Next
                                ' Rows whose order has left the account are grouped by pos_number,
                                ' so each parent is collapsed once rather than once per row.
                                If Not bHasBadOrderRow Then

                                    Using Models.Application.ApplicationModel.CreateBenchmarkingSection(m_createRowsBM, "markfordeletion-pendingorders")
                                        'add row to batch delete
                                        AddToCollection(bulkPosNumberToBadOrderDataRows, CInt(badPendingOrderDataRow("pos_number")), badPendingOrderDataRow)
                                    End Using
                                End If
                            End Using
                        Next

                        'Remove these bad pending order data rows in bulk
                        For Each posNumberToBadPendingOrderDataRows As KeyValuePair(Of Integer, List(Of DataRow)) In bulkPosNumberToBadOrderDataRows
                            'Start Process of collapsing + expanding associated master row
                            Dim posNumber As Integer = posNumberToBadPendingOrderDataRows.Key
                            Dim masterRowHandle As Integer

                            ' A parent that is not in the grid is not collapsed, but its rows are
                            ' still removed.
                            If dictPositionNumberToRowHandle.TryGetValue(posNumber, masterRowHandle) Then
                                If collapsingMasterRows.Add(masterRowHandle) Then
                                    ' Only an expanded master is collapsed and queued for
                                    ' re-expansion; a collapsed one stays collapsed.
                                    If PTOpenPositionsGridView.GetMasterRowExpanded(masterRowHandle) = True Then
                                        rowsToExpand.Add(masterRowHandle)
                                        'Need to collapse the master row here then in post processing re-expand it
                                        'Otherwise will bug the Columns Cust dialog as data configuration is valid temporarily
                                        'If you imagine we remove a master row column before expanding the master row in update method
                                        'Then when the cust dlg is shown it still thinks the master row column is visible
                                        'as we've used RemoveChildRowDataBefore+AfterExpanding() in MergeChildData
                                        PTOpenPositionsGridView.CollapseMasterRow(masterRowHandle)
                                    End If

                                End If
                            End If

                            'Remove the DataRow from the datatable
                            Dim badPendingOrderDataRows = posNumberToBadPendingOrderDataRows.Value
                            ' Rows are removed after the enumeration over the table has finished,
                            ' so the Rows collection is not modified while it is being walked.
                            For Each badPendingOrderDataRow In badPendingOrderDataRows
                                m_dsClosePendings.Tables(0).Rows.Remove(badPendingOrderDataRow)
                            Next

                        Next
                    End Using
                End If


                'Now ensure all rows in the open pending are up to date
                Try
                    ' Ordinary positions become merge entries; close positions go to the close
                    ' pending table instead of the grid.
                    For Each pos As IBTOpenPosition In positions
                        Try
                            Using Models.Application.ApplicationModel.CreateBenchmarkingSection(m_createRowsBM, "updateorderrow")
                                ' Stops early when the form is closing.
                                If mClosing Then Exit For
                                ' Comparing a number with Nothing compares it with zero, so
                                ' positions with order number 0 are skipped in both branches.
                                If (pos.OrderNumber <> Nothing) AndAlso (Not pos.isClose) Then
                                    Dim rowData As PTGridRow = New PTGridRow
                                    Dim rowCellsData As New PTGridRow
                                    Using Models.Application.ApplicationModel.CreateBenchmarkingSection(m_createRowsBM, "getopenorderrowdata")
                                        'Build a hash of the row data

                                        ''NOTE: The same data object is passed to function as the row is being updated
                                        rowCellsData = Me.rowData(pos)
                                    End Using


                                    'Add the order to bulk list that needs to be expanded so fewer enumerations needed
                                    rowData("col.order.number") = pos.OrderNumber
                                    ' Passes the key row, the cell data, and the key row again as
                                    ' the third argument. These entries join the key-only ones
                                    ' from the scan in one merge list.
                                    orderExistingBulkRows.Add(New PTGridDEView.bulkMatchUpdateData(rowData, rowCellsData, rowData))

                                    ' expandAll is raised only until the first expansion has
                                    ' happened for this form.
                                    If Not be Then
                                        expandAll = True
                                    End If

                                ElseIf (pos.OrderNumber <> Nothing) AndAlso (pos.isClose) Then
                                    'Does this property exist in the close pending dataset?
                                    'If not, add it.
                                    If (m_dsClosePendings.Tables.Count = 0) Then
                                        ' First close position ever: the table is cloned from the
                                        ' grid's schema, so its columns match the detail views
                                        ' built from it.
                                        Using Models.Application.ApplicationModel.CreateBenchmarkingSection(m_createRowsBM, "createclosependingtable")
                                            'Create a datatable using the PTOpenPositions Grid datasource schema
                                            Dim dt As DataTable = PTOpenPositionsGridView.DataTableClone()
                                            dt.TableName = "closepending"

                                            'First time only, add the close pending datatable 
                                            m_dsClosePendings.Tables.Add(dt)
                                        End Using
                                    End If

                                    'close pending data structure has been initialised so start
                                    'filling in the close pending datarows
                                    'since we are adding/removing grid rows close pending rows
                                    'in the below code we will lock
                                    SyncLock m_dsClosePendings.Tables(0).Rows.SyncRoot
                                        'Two cases: either 1. Datarow exists, we want to update.
                                        '           2. Datarow doesn't exist, we need to add it.

                                        Dim posNumber As Integer = CInt(pos.PositionNumber)
                                        ' masterRowHandle is only meaningful when
                                        ' uncheckedLinkedMasterRow becomes True, that is, when the
                                        ' parent row is already in the grid.
                                        Dim masterRowHandle As Integer
                                        Dim uncheckedLinkedMasterRow As Boolean = False
                                        If dictPositionNumberToRowHandle.TryGetValue(posNumber, masterRowHandle) Then
                                            If collapsingMasterRows.Add(masterRowHandle) Then
                                                If PTOpenPositionsGridView.GetMasterRowExpanded(masterRowHandle) Then
                                                    'Need to collapse the master row here then in post processing re-expand it
                                                    'Otherwise will bug the Columns Cust dialog as data configuration is valid temporarily
                                                    'If you imagine we remove a master row column before expanding the master row in update method
                                                    'Then when the cust dlg is shown it still thinks the master row column is visible
                                                    'as we've used RemoveChildRowDataBefore+AfterExpanding() in MergeChildData
                                                    rowsToExpand.Add(masterRowHandle)
                                                    PTOpenPositionsGridView.CollapseMasterRow(masterRowHandle)
                                                End If
                                            End If
                                            ' Records that the parent exists, so a newly added
                                            ' close pending row can queue it for expansion.
                                            uncheckedLinkedMasterRow = True
                                        Else
                                            'happens on workspace load when user first adds a close pending order
                                            dataRowsBeingRemoved.Add(posNumber)
                                        End If

                                        ' Looks up an existing row by order number; for order 123
                                        ' the filter reads [col.order.number] = 123.
                                        Dim dataRowMatch() As DataRow = m_dsClosePendings.Tables(0).Select(String.Format("[{0}] = {1}", "col.order.number", pos.OrderNumber))

                                        'Add new datarow if we haven't already stored the dataet reference
                                        Dim rowDataClosePending As DataRow
                                        ' A new close pending row is created, keyed, and its
                                        ' parent queued for expansion so the new child becomes
                                        ' visible. An existing row is reused and only updated.
                                        If dataRowMatch.Length = 0 Then
                                            'Build a var binding of the row data
                                            'NOTE: The same data object is passed to function as the row is being updated
                                            rowDataClosePending = m_dsClosePendings.Tables(0).Rows.Add()
                                            rowDataClosePending("col.order.number") = pos.OrderNumber
                                            If uncheckedLinkedMasterRow Then
                                                rowsToExpand.Add(masterRowHandle)
                                            End If

                                        Else
                                            rowDataClosePending = dataRowMatch(0)

                                        End If

                                        Dim cellsDataPending As PTGridRow
                                        Using Models.Application.ApplicationModel.CreateBenchmarkingSection(m_createRowsBM, "getclosependingrowdata")
                                            cellsDataPending = Me.rowData(pos)
                                        End Using

                                        'Update the datarow with any changes
                                        For Each cellData As KeyValuePair(Of String, PTGridCell) In cellsDataPending
                                            Using Models.Application.ApplicationModel.CreateBenchmarkingSection(m_createRowsBM, "updatecoldata")
                                                ' Every cell from rowData is copied onto the data
                                                ' row; PTGridRow items are cells, so their Value is
                                                ' what gets stored.
                                                rowDataClosePending.Item(cellData.Key) = cellData.Value.Value
                                            End Using
                                        Next

                                    End SyncLock
                                End If
                            End Using
                        Catch ex As Exception
                            ' A failing position is logged and skipped, and the remaining
                            ' positions are still processed.
                            mMsgBox.LogErrorMsg("ptformopenpositions_createrows_position", ex)
                        End Try
                    Next

                    ' Masters collapsed above, and parents of new close pending rows, are expanded
                    ' before the merge using the handles captured at the start.
                    For Each masterRowHandle In rowsToExpand
                        PTOpenPositionsGridView.ExpandMasterRow(masterRowHandle)
                    Next

                Catch ex As Exception
                    mMsgBox.LogErrorMsg("ptformopenpositions_createrows", ex)
                End Try

                ' Stays False when the account changed meanwhile, which skips the expansion steps
                ' below.
                Dim bResult As Boolean = False


                'is this data still for the selected account?
                ' ----> #TR#72923
                SyncLock mAccountLock
                    ' If the user switched account while rows were built, these positions belong
                    ' to the old account. They are neither published nor merged, and the switching
                    ' path rebuilds the grid itself.
                    If (mAccount.AccountNumber = updatedAccount) Then
                        'yes! > set our open positions array list so the price update event handler can work from it.
                        ' (No need to enumerate the object again)
                        mOpenPositions = positions
                        Using Models.Application.ApplicationModel.CreateBenchmarkingSection(m_createRowsBM, "mergedata")
                            ' The merge happens inside the lock, so a concurrent account switch
                            ' cannot replace mAccount between the check and the merge.
                            PTOpenPositionsGridView.MergeData(orderExistingBulkRows, forceBestFit)
                        End Using
                        bResult = True
                    End If
                End SyncLock

                'on success? > update > else? quit!
                If bResult Then

                    ' Parents that were not yet in the grid exist after the merge, so they are
                    ' found by pos_number and expanded; for positions 7 and 9 the query is
                    ' pos_number in (7, 9).
                    If dataRowsBeingRemoved.Count > 0 Then

                        'Reexpand the master row associated with the corresponding pos_number of the removed data row
                        For Each rowHandle In PTOpenPositionsGridView.DataQueryRowHandles($"pos_number in ({String.Join(", ", dataRowsBeingRemoved.Select(Function(p) CStr(p)).ToArray())})")
                            PTOpenPositionsGridView.ExpandMasterRow(rowHandle)
                        Next
                    End If

                    ' On the first population with ordinary positions, everything is expanded once
                    ' and be is set, so later calls leave expansion alone.
                    If expandAll Then
                        Using Models.Application.ApplicationModel.CreateBenchmarkingSection(m_createRowsBM, "expandrows")
                            PTOpenPositionsGridView.ExpandAllRows()
                        End Using
                        be = True
                    End If
                End If
                ' <---- #TR#72923

            End Using

        Finally
            ' Runs on every exit, including the early returns.
            EnableUpdateButton(ButtonUpdate, True)
        End Try
    End Sub

    ''' <summary>
    ''' Builds the requested price text for a pending order. Market and market-or-break orders get
    ''' an empty string. Any other order gets an optional time-in-force label, then the limit
    ''' prefix, then the price formatted for the product.
    ''' </summary>
    Private Function FormatPendingRequestedPrice(ByVal orderTypeTimeInForceText As String, ByVal reqPrice As Double, ByVal product As String) As String
        ' #TR71754 Open Positions: adding code to add text " (GTC)" to Requested price of Pending GTC Orders
        Dim orderType As BridgeTraderOrderType
        Dim timeInForce As BridgeTraderTimeInForce
        ' Order type and time in force are both decoded from the single order type text and come
        ' back through ByRef arguments.
        Models.PTPosition.GetOrderTypeAndTimeInForceFromString(orderTypeTimeInForceText, orderType, timeInForce)

        Dim reqPriceString As String = String.Empty

        Select Case orderType
            Case BridgeTraderOrderType.Market, BridgeTraderOrderType.MarketOrBreak
            Case Else

                ' Time in force values other than these three add no label, leaving just the
                ' prefix and the price.
                Select Case timeInForce
                    Case (BridgeTraderTimeInForce.GoodTilCancel)
                        reqPriceString = mStrings.GetValue("lbl.order.good.until.cancel")
                    Case (BridgeTraderTimeInForce.GoodForDay)
                        reqPriceString = mStrings.GetValue("lbl.order.end.of.day")
                    Case (BridgeTraderTimeInForce.GoodToWeek)
                        reqPriceString = mStrings.GetValue("lbl.order.good.to.week")
                End Select

                ' For a good-till-cancel limit at 1.25, the text is the GTC label, then the limit
                ' prefix, then 1.25 formatted for the product.
                reqPriceString = reqPriceString & mStrings.GetValue("lbl.open.position.limit.prefix") & Utilities.Format.FormatPrice(reqPrice, product, False)

        End Select

        Return reqPriceString
    End Function

    ''' <summary>
    ''' Builds the position's own cells, the position itself in the hidden pos column that the menus,
    ''' tooltip and cost and P&amp;L formats read, and everything but the price cells that rowPriceData fills.
    ''' </summary>
    Private Function rowData(ByRef pos As IBTOpenPosition) As PTGridRow
        Dim row As New PTGridRow
        row("pos") = pos
        row("pos_number") = pos.PositionNumber
        row("col.account") = pos.AccountNumber
        row("col.order.number") = pos.OrderNumber
        row("col.client.order.id") = pos.ClientOrderID
        row("col.order.date") = pos.OrderDate
        row("col.product") = pos.Product
        ' Buy or sell is stored as a resource key; the column's ResourceDisplayString format turns
        ' it into localised text, as it does for col.type and col.status.
        row("col.buy.or.sell") = If(pos.isBuy, "lbl.order.buy", "lbl.order.sell")
        If pos.isOption Then
            ' Only options get strike, expiry and the strike precision that the col.strike format
            ' reads.
            row("strike_precision") = Models.Application.ApplicationModel.GetStrikeDecimalPlaces(pos.Product, pos.ExpirationDate)
            row("col.strike") = pos.Strike
            row("col.expiry") = pos.ExpirationDate
            ' Knock-out options get their own put or call keys; other options get the plain put or
            ' call keys.
            row("col.type") = If(pos.Strategy = OptionStrategies.KnockOutOption, If(pos.isPut, "lbl.order.type.knockoutput", "lbl.order.type.knockoutcall"), If(pos.isPut, "lbl.order.type.put", "lbl.order.type.call"))
        Else
            ' Non-options are marked cash when spot and forward otherwise.
            row("col.type") = If(pos.isSpot, "lbl.order.type.cash", "lbl.order.type.forward")
        End If
        row("col.order.type") = Utilities.Format.FormatOrderType(pos)
        row("col.quantity") = pos.Quantity
        row("col.total.qty") = pos.TotalQuantity.ToString()
        row("col.currency") = pos.BaseCurrency
        row("col.contract.size") = pos.ContractSize
        row("lbl.lp.order.id.titlecase") = pos.LPOrderId
        ' Pending orders show status pending and put their requested price text into the limit
        ' price column. Filled positions get fill, exchange rate, cost and any attached stop and
        ' limit orders.
        If pos.isPending Then
            row("col.status") = "lbl.pending"
            ' The cast requires the pending position to be a CBTPosition; any other type throws,
            ' and CreateRows logs that per position.
            row("col.lmt.requested.price") = FormatPendingRequestedPrice(DirectCast(pos, CBTPosition).orderTypeStr, pos.RequestedPrice.GetValueOrDefault(), pos.Product)
        Else
            row("col.status") = "lbl.open"
            row("col.filled") = pos.Filled
            row("col.filled.exchange.rate") = pos.OpenExchangeRate
            row("col.cost") = pos.Cost
            ' Zero means no attached stop order, so its columns stay empty; the same holds for the
            ' limit order below.
            If pos.StopOrderNumber <> 0 Then
                row("col.stp.number") = pos.StopOrderNumber.ToString()
                row("col.stp.requested.price") = Utilities.Format.FormatPrice(pos.StopRequestedPrice, pos.Product, False)
            End If
            If pos.LimitOrderNumber <> 0 Then
                row("col.lmt.number") = pos.LimitOrderNumber.ToString()
                row("col.lmt.requested.price") = Utilities.Format.FormatPrice(pos.LimitRequestedPrice, pos.Product, False)
            End If
        End If
        Return row
    End Function

    ''' <summary>
    ''' Returns only the live price cells of a filled position, for merging on price ticks. Each
    ''' getter is read in its own Try, so a failure blanks just that cell with DBNull. A Nothing or
    ''' pending position yields an empty row.
    ''' </summary>
    Private Function rowPriceData(ByRef pos As IBTOpenPosition, ByVal bm As IBenchmarker) As PTGridRow
        Dim rowData As New PTGridRow

        If (Not pos Is Nothing) AndAlso (Not pos.isPending) Then 'this is to do with LMT ections, what pending orders do we need priced values for?
            Using Models.Application.ApplicationModel.CreateBenchmarkingSection(bm, "getpricedata-pos")
                Using Models.Application.ApplicationModel.CreateBenchmarkingSection(bm, "getpricedata-pos-offset")
                    Try
                        rowData("col.offset") = pos.Offset
                    Catch ex As Exception
                        rowData("col.offset") = DBNull.Value
                    End Try
                End Using
                Using Models.Application.ApplicationModel.CreateBenchmarkingSection(bm, "getpricedata-pos-offsetexchrate")
                    Try
                        rowData("col.offset.exchange.rate") = pos.OffsetExchangeRate
                    Catch ex As Exception
                        rowData("col.offset.exchange.rate") = DBNull.Value
                    End Try
                End Using
                Using Models.Application.ApplicationModel.CreateBenchmarkingSection(bm, "getpricedata-pos-net")
                    Try
                        rowData("col.net") = pos.Net
                    Catch ex As Exception
                        rowData("col.net") = DBNull.Value
                    End Try
                End Using
                Using Models.Application.ApplicationModel.CreateBenchmarkingSection(bm, "getpricedata-pos-pnl")
                    Try
                        rowData("col.unrealised.pl") = pos.PnL
                    Catch ex As Exception
                        rowData("col.unrealised.pl") = DBNull.Value
                    End Try
                End Using
            End Using
        End If

        Return rowData
    End Function

    ''' <summary>
    ''' Account Update handler wired in UpdateOpenPositionsGrid. It runs only while the form has a
    ''' handle and is neither disposed nor closing. It logs the update with its reason, if any, and
    ''' then rebuilds the rows.
    ''' </summary>
    Private Sub Account_OnUpdate(ByVal e As accountUpdateEventArgs)
        If (Me.IsHandleCreated AndAlso (Not Me.IsDisposed) AndAlso (Not mClosing)) Then
            Models.Application.ApplicationModel.Logger.WriteToLog($"PTFormOpenPositions_Account_OnUpdate{If(Not String.IsNullOrEmpty(e.ReloadReason), $"({e.ReloadReason})", "")}", LoggerConstants.LogLevel.Info)
            Try
                If e.Exception Is Nothing Then
                    ' A group form whose user has lost group trading rights ignores updates.
                    If mIsGroupOpenPositionsForm AndAlso Not Main.Main.ptApplication.CanGroupTrade() Then Exit Sub
                    ' Events for any other account are dropped. The check is under the lock
                    ' because the account can be swapped concurrently.
                    SyncLock mAccountLock
                        'is this update for the account we are currently monitoring ?
                        If (mAccount.AccountNumber <> e.Account.AccountNumber) Then Exit Sub
                    End SyncLock

                    ' The rebuild runs outside this lock; CreateRows takes the lock itself where
                    ' it needs it.
                    CreateRows(False)
                Else
                    mMsgBox.LogErrorMsg("Inbound PTFormOpenPositions.Account_OnUpdate Exception", e.Exception)
                End If
            Catch ex As Exception
                mMsgBox.LogErrorMsg("PTFormOpenPositions.Account_OnUpdate", ex)
            End Try

        End If
    End Sub

    ''' <summary>
    ''' Answers from the published position list. It returns True as soon as one position's product
    ''' equals the symbol's long name, and False when the list is Nothing or has no match.
    ''' </summary>
    Protected Overrides Function HasSymbolForUpdate(ByVal Symbol As FxBPricesInterfaces.ISymbol) As Boolean
        ' Do we have any open positions on this product?
        SyncLock mAccountLock
            If Not mOpenPositions Is Nothing Then
                For Each position As IBTOpenPosition In mOpenPositions
                    If position.Product = Symbol.SymbolLongName Then
                        Return True
                    End If
                Next
            End If
        End SyncLock

        Return False
    End Function

    ''' <summary>
    ''' Price tick handler. For each non-close position on the ticked product, it merges a key row
    ''' by order number together with the price cells from rowPriceData. It works only while the
    ''' form is visible.
    ''' </summary>
    Protected Overrides Sub OnFormUpdatePriceCore(ByVal companyPrice As FxBPricesInterfaces.ICompanyPrices)
        If Me.IsHandleCreated AndAlso (Not Me.IsDisposed AndAlso Me.Visible) Then
            Try
                ' Exit Try leaves without touching the grid when no account is attached.
                If (mAccount Is Nothing) Then Exit Try

                Using (Models.Application.ApplicationModel.CreateBenchmarkingSection(m_priceUpdateBM, "all"))
                    Dim positions As ArrayList

                    SyncLock mAccountLock
                        ' No published positions, for example while CreateRows is rebuilding,
                        ' means there is nothing to price.
                        If (mOpenPositions Is Nothing) OrElse (mOpenPositions.Count = 0) Then Exit Try
                        Using Models.Application.ApplicationModel.CreateBenchmarkingSection(m_priceUpdateBM, "posclone")
                            ' A shallow copy is taken under the lock, so the loop can run without
                            ' holding the lock while CreateRows replaces the list.
                            positions = CType(mOpenPositions.Clone, ArrayList)
                        End Using
                    End SyncLock
                    Dim bulkMergeData As List(Of PTGridDEView.bulkMatchUpdateData) = New List(Of PTGridDEView.bulkMatchUpdateData)

                    'the price has changed. Does this product appear in any open positions?
                    For Each pos As IBTOpenPosition In positions
                        Try
                            Using Models.Application.ApplicationModel.CreateBenchmarkingSection(m_priceUpdateBM, "searchforposupdates")
                                ' Close positions live in the close pending table rather than as
                                ' grid rows, so they are not priced here.
                                If (Not pos.isClose) AndAlso (pos.Product = companyPrice.Symbol.SymbolLongName) Then
                                    Using Models.Application.ApplicationModel.CreateBenchmarkingSection(m_priceUpdateBM, "rowupdatedata")
                                        'what's the key value ?
                                        Dim rowKeyData As New PTGridRow
                                        Dim rowData As PTGridRow
                                        rowKeyData("col.order.number") = pos.OrderNumber
                                        Using Models.Application.ApplicationModel.CreateBenchmarkingSection(m_priceUpdateBM, "getpricedata")
                                            rowData = rowPriceData(pos, m_priceUpdateBM)
                                        End Using
                                        ' Pending positions on the product still produce an entry,
                                        ' with an empty data row.
                                        bulkMergeData.Add(New PTGridDEView.bulkMatchUpdateData(rowKeyData, rowData, False))
                                    End Using

                                End If
                            End Using
                        Catch ex As Exception
                            mMsgBox.LogErrorMsg("openposition_priceupdate_foreach", ex)
                        End Try
                    Next

                    Using Models.Application.ApplicationModel.CreateBenchmarkingSection(m_priceUpdateBM, "mergedata")
                        ' One merge per tick, without best fit.
                        PTOpenPositionsGridView.MergeData(bulkMergeData, False)
                    End Using

                End Using
            Catch ex As Exception
                mMsgBox.LogErrorMsg("openposition_priceupdate", ex)
            End Try
        End If
    End Sub

#End Region

#Region "Account Methods"

    ''' <summary>
    ''' Manual refresh, with best fit.
    ''' </summary>
    Protected Sub ButtonUpdate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonUpdate.Click

        UpdateOpenPositionsGrid(True)

    End Sub

    ''' <summary>
    ''' Attaches the selected account or, if the account is unchanged, asks it to reload. Under the
    ''' lock it decides the target account. On a switch it clears the cache, moves the Update
    ''' handler, clears the grid and rebuilds at once.
    ''' </summary>
    Private Sub UpdateOpenPositionsGrid(forceBestFit As Boolean)
        ' The button stays disabled for the whole run; the Finally enables it on every exit,
        ' including the Exit Sub below.
        ButtonUpdate.Enabled = False

        Dim oldAccount As IBTAccount
        Try
            Cursor = Cursors.WaitCursor

            ' This duplicates what code already exists in order entry (and many other forms) but users
            ' want to force an update in the worst of times.
            EnableUpdateButton(ButtonUpdate, False)

            oldAccount = Nothing
            ' oldAccount holds the account to switch to; it stays Nothing when no switch is
            ' needed.
            SyncLock mAccountLock
                'Get the selected account. If the account selector is visible, get the selected
                'account from that. Otherwise, get the account based on the initial account number.
                If AccountSelector.Visible Then
                    ' An invalid selection ends the call; the Exit Sub releases the lock and runs
                    ' the Finally.
                    If Not AccountSelector.Validateperson(False) Then Exit Sub


                    'If its the same as what we already have, then there's nothing to do
                    If (mAccount IsNot Nothing AndAlso mAccount.AccountNumber <> AccountManager.SelectedPerson) Then
                        'This is a new account ! do we need to unregister off the old one ?
                        oldAccount = Main.Main.ptApplication.bridgeTrader.Accounts.GetAccount(AccountManager.SelectedPerson)
                    End If

                End If

                ' On the first call there is no account yet, so the initial account number is
                ' looked up. If that returns Nothing, the form stays without an account.
                If (mAccount Is Nothing) Then
                    oldAccount = Main.Main.ptApplication.bridgeTrader.Accounts.GetAccount(mInitialAccountNumber)
                End If

                ' On a switch the cached list is cleared, so price ticks stop using the old
                ' account's positions until CreateRows publishes the new ones.
                If Not (oldAccount Is Nothing) Then

                    ' Setup the account object so we get notified when there are updates, and trigger an update now.
                    mOpenPositions = Nothing

                    'do we use an old account ?
                    If (Not mAccount Is Nothing) Then
                        ' The handler is removed from the old account before the new one is wired,
                        ' so updates never arrive from two accounts.
                        RemoveHandler mAccount.Update, AddressOf Account_OnUpdate
                    End If

                    'set our new account
                    mAccount = oldAccount
                    AddHandler mAccount.Update, AddressOf Account_OnUpdate

                End If
            End SyncLock
            If (Not mAccount Is Nothing) Then
                ' With no switch, the account reloads itself. After a switch, the grid is cleared
                ' and rebuilt immediately.
                If oldAccount Is Nothing Then
                    'this request came from the update button
                    mAccount.Reload()
                Else
                    'user changed person
                    'clean the current open position grid before creating new data.. why? because user can
                    'select an option with lower history number which in turn will not expand the 
                    'grid and might leave some rows with old data..
                    PTOpenPositionsGridView.DataClear(False)
                    CreateRows(forceBestFit) 'new data required immediately.
                End If
            End If

        Catch ex As Exception
            ' Errors here are shown to the user rather than only logged.
            mMsgBox.ErrorMsg(ex)
        Finally
            ' Enable update buttons again
            EnableUpdateButton(ButtonUpdate, True)
            Cursor = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' Runs only when the close was not cancelled. It detaches the update handler and disposes the
    ''' selector. The benchmark statistics and a cleanup entry are logged even if that fails.
    ''' </summary>
    Protected Sub PTFormOpenPositions_FormClosing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.FormClosing
        If Not e.Cancel Then
            Try
                If (Not mAccount Is Nothing) Then
                    RemoveHandler mAccount.Update, AddressOf Account_OnUpdate
                End If

                AccountSelector.Dispose()
            Catch ex As Exception
                Models.Application.ApplicationModel.AppMsgBox.DebugMsg(ex, "")
            Finally
                Models.Application.ApplicationModel.LogBenchmarkerStats("PTFormOpenPositions.CreateRows", m_createRowsBM, LoggerConstants.LogLevel.Info, True)
                Models.Application.ApplicationModel.LogBenchmarkerStats("PTFormOpenPositions price update", m_priceUpdateBM, LoggerConstants.LogLevel.Info, True)
                Models.Application.ApplicationModel.Logger.WriteToLog("PTFormOpenPositions_FormClosing_CleanUpDone", LoggerConstants.LogLevel.Info)
            End Try
        End If
    End Sub

#End Region

#Region "Grid Methods"

    ''' <summary>
    ''' Double click acts on the row's position: pending orders go to the cancel flow and filled
    ''' positions to the close ticket. It needs at least one of cash or option trading allowed, and
    ''' a row holding a position.
    ''' </summary>
    Private Sub PTOpenPositionsGridView_DoubleClickRowCell(sender As Object, e As PTGridDEBandedGridViewBase.rowCellClickArgs) Handles PTOpenPositionsGridView.DoubleClickRowCell

        ' The negated And is True when at least one of the two trading rights is allowed.
        If Not (PTUser.currentUser.AllowOptionTrading = False And PTUser.currentUser.AllowCashTrading = False) _
                AndAlso e.Row IsNot Nothing AndAlso e.Row("pos") IsNot Nothing Then
            mSelectedPosition = DirectCast(e.Row("pos"), IBTOpenPosition)
            ' The position is stored first because the menu handlers called next read
            ' mSelectedPosition.
            If mSelectedPosition.isPending Then
                MenuItemCancel_Click(MenuItemCancel, Nothing)
            Else
                MenuItemClose_Click(MenuItemClose, Nothing)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Texts are reset, then the rows are rebuilt with best fit, so localised cells and column
    ''' widths follow the new language.
    ''' </summary>
    Public Overrides Sub UpdateLanguage()
        SetLanguage()
        CreateRows(True)
        MyBase.UpdateLanguage()
    End Sub
#End Region

    ''' <summary>
    ''' Sets control and menu texts from the localised strings; skipped in design mode.
    ''' </summary>
    Protected Sub SetLanguage()

        If Not DesignMode Then
            LabelAcc.Text = mStrings.GetValue("lbl.account")
            ButtonUpdate.Text = mStrings.GetValue("button.update")
            MenuItemCancel.Text = mStrings.GetValue("menu.open.position.cancel")
            MenuItemChange.Text = mStrings.GetValue("menu.open.position.change")
            MenuItemClose.Text = mStrings.GetValue("menu.open.position.close")
            MenuItemCloseSelected.Text = mStrings.GetValue("menu.open.position.close.cancel.selected.orders")
            ShowChartMenuItem.Text = mStrings.GetValue("menu.show.chart.titlecase")
            ShowChartTicksMenuItem.Text = mStrings.GetValue("menu.show.chart.ticks.titlecase")
            ShowChartOneMinuteMenuItem.Text = mStrings.GetValue("menu.show.chart.one.minute.titlecase")
            ShowChartTwoMinutesMenuItem.Text = mStrings.GetValue("menu.show.chart.two.minutes.titlecase")
            ShowChartFiveMinutesMenuItem.Text = mStrings.GetValue("menu.show.chart.five.minutes.titlecase")
            ShowChartFifteenMinutesMenuItem.Text = mStrings.GetValue("menu.show.chart.fifteen.minutes.titlecase")
            ShowChartThirtyMinutesMenuItem.Text = mStrings.GetValue("menu.show.chart.thirty.minutes.titlecase")
            ShowChartSixtyMinutesMenuItem.Text = mStrings.GetValue("menu.show.chart.sixty.minutes.titlecase")
            ShowChartDailyMenuItem.Text = mStrings.GetValue("menu.show.chart.daily.titlecase")
            ShowChartExpirysMenuItem.Text = mStrings.GetValue("menu.show.chart.monthly.titlecase")

            ' The update button's tooltip is localised along with the texts.
            ToolTip.SetToolTip(ButtonUpdate, mStrings.GetValue("ttip.button.open.pos.update"))
        End If
    End Sub

#Region "Control Methods"

    ''' <summary>
    ''' Lays out label, selector and button in a row with 5 pixel gaps. A label 50 wide at 10 puts
    ''' the selector at 65, and a selector 120 wide then puts the button at 190.
    ''' </summary>
    Protected Sub AdjustControlPositions()
        If Not DesignMode Then
            Dim lbl As New Label

            Dim space As Integer = 5
            lbl.AutoSize = True
            LabelAcc.AutoSize = True
            LabelAcc.Left = space * 2
            AccountSelector.Left = LabelAcc.Left + LabelAcc.Width + space
            If (AccountSelector.Visible) Then
                ButtonUpdate.Left = AccountSelector.Left + AccountSelector.Width + space
            Else
                ' Without the selector, the button moves into the label's slot.
                ButtonUpdate.Left = LabelAcc.Left
            End If
        End If
    End Sub

#End Region

#Region "Context Menu Methods"

    Private bContextMenuShown As Boolean = False

    ''' <summary>
    ''' Shows an order result form for the built orders and this form's account. The form is
    ''' centred, owned by this form and does not block it.
    ''' </summary>
    Private Sub openOrderResultsForm(ByRef orders As IOrders, ByVal orderMethod As PTOrder.orderMethods)

        Dim openOrderResultForm As New PTFormOrderResult(False, False, orders, False, orderMethod, Nothing, mAccount)

        If (Not openOrderResultForm Is Nothing) Then
            If (Not openOrderResultForm.PTOrderResultGrid Is Nothing) Then
                openOrderResultForm.StartPosition = FormStartPosition.CenterScreen
                openOrderResultForm.Owner = Me
                openOrderResultForm.Show()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Cancel for the selected row. On the group form, every member account in the balances list
    ''' contributes an order for the position with the same group order number: a cancel if pending,
    ''' else a close. Otherwise a single cancel for the selected order number is sent.
    ''' </summary>
    Private Sub MenuItemCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItemCancel.Click
        ' Get the open positions' order numbers
        Dim orders As IOrders
        Dim cancelOrder As IOrder
        Dim accountBalances As ArrayList

        If mIsGroupOpenPositionsForm Then
            orders = New COrdersGroupClose
            accountBalances = New ArrayList
            accountBalances = mAccount.Balances()


            ' With no member balances, the event is logged and no order form is opened.
            If accountBalances IsNot Nothing AndAlso accountBalances.Count > 0 Then
                For Each accountBalanceInfo As IBTAccountBalanceInfo In accountBalances
                    Dim Position As IBTOpenPosition = mAccount.OpenPositionByGroupOrderNumber(mSelectedPosition.GroupOrderNumber, accountBalanceInfo.AccountNumber)
                    ' The group number is set on the list for each member account, whether or not
                    ' a position is found.
                    DirectCast(orders, IOrdersGroupClose).GroupNumber = mGroupNumber.ToString()
                    If Position IsNot Nothing Then
                        If Position.isPending Then
                            cancelOrder = createCancelOrder(Position)
                        Else
                            cancelOrder = createCloseOrder(Position)
                        End If
                        orders.Add(cancelOrder)
                    End If
                Next
            Else
                Models.Application.ApplicationModel.Logger.WriteToLog("Group account balances is null or empty", LoggerConstants.LogLevel.Info)
                Exit Sub
            End If
        Else
            'non group order
            orders = New COrdersClose

            ' The order number is converted to Integer for the order builder.
            cancelOrder = Models.Application.ApplicationModel.OrderBuilderInstance.GetCancelOrder(CType(mSelectedPosition.OrderNumber, Integer))
            orders.Add(DirectCast(cancelOrder, IOrder))

        End If


        Dim PTOrderMethod As PTOrder.orderMethods = PTOrder.orderMethods.openpos_grid
        openOrderResultsForm(orders, PTOrderMethod)

    End Sub

    ''' <summary>
    ''' Change and Close share ChangeOrClose and differ only in the operation type; errors are shown
    ''' to the user.
    ''' </summary>
    Private Sub MenuItemChange_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItemChange.Click
        Try
            ChangeOrClose(Models.PTOrderOperationType.Modify)
        Catch ex As Exception
            mMsgBox.ErrorMsg(ex)
        End Try

    End Sub
    Private Sub MenuItemClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItemClose.Click
        Try
            ChangeOrClose(Models.PTOrderOperationType.CloseTrade)
        Catch ex As Exception
            mMsgBox.ErrorMsg(ex)
        End Try

    End Sub

    ''' <summary>
    ''' Opens an order form on the selected position: the group form when IsSelectedForGroup, else
    ''' the ticket view. Put or call comes from isPut, so non-option positions pass call, and the
    ''' expiry is passed as text.
    ''' </summary>
    Private Sub ChangeOrClose(operationType As Models.PTOrderOperationType)
        Dim orderForm As Base.IOrderForm

        If IsSelectedForGroup Then
            orderForm = New PTFormGroupOrder(False, False)
        Else
            orderForm = New PTFormOrderTicketView(False, False)
        End If

        Dim strSymbol As String = Models.Application.ApplicationModel.SymbolShortName(mSelectedPosition.Product)
        Dim putCall As FxBPricesInterfaces.fxbOptionType
        If mSelectedPosition.isPut Then
            putCall = FxBPricesInterfaces.fxbOptionType.put
        Else
            putCall = FxBPricesInterfaces.fxbOptionType.call_
        End If

        orderForm.InitializeForm(operationType, strSymbol, 0, mSelectedPosition, putCall, 0, Utilities.Conversion.DateTimeToStr(mSelectedPosition.ExpirationDate))

        Dim form As PTForm = DirectCast(orderForm, PTForm)
        ' The order form is shown non-modal, on top of this form.
        form.ShowNonModalOnTop()
    End Sub

    ''' <summary>
    ''' Closes or cancels all checked rows. Checked rows are gathered from every view, so checked
    ''' close pending detail rows count too. Pending positions get cancels and others get market
    ''' closes, with one order per member account on the group form.
    ''' </summary>
    Private Sub MenuItemCloseSelected_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItemCloseSelected.Click
        Dim orders As IOrders
        Dim order As IOrder
        orders = New COrdersClose

        'Get checked grid rows 
        Dim posList As New List(Of IBTOpenPosition)
        For Each view As Controls.PTGridDEBandedGridViewBase In PTOpenPositionsGrid.ViewCollection
            For Each row As PTGridRow In view.DataQueryRows("[chk]")
                ' Rows from DataQueryRows hold PTGridCell items, so the position is read from the
                ' cell's Value.
                posList.Add(DirectCast(DirectCast(row("pos"), PTGridCell).Value, IBTOpenPosition))
            Next
        Next

        For Each pos In posList
            ' Member balances are fetched again for each checked position.
            If (mIsGroupOpenPositionsForm) Then
                Dim accountBalances As New ArrayList
                accountBalances = mAccount.Balances()
                If accountBalances IsNot Nothing AndAlso accountBalances.Count > 0 Then
                    For Each accountBalanceInfo As IBTAccountBalanceInfo In accountBalances
                        Dim Position As IBTOpenPosition = mAccount.OpenPositionByGroupOrderNumber(pos.GroupOrderNumber, accountBalanceInfo.AccountNumber)
                        If Position IsNot Nothing Then
                            If Position.isPending Then
                                order = createCancelOrder(Position)
                            Else
                                order = createCloseOrder(Position)
                            End If
                            orders.Add(order)
                        End If
                    Next
                Else
                    Models.Application.ApplicationModel.Logger.WriteToLog("Group account balances is null or empty", LoggerConstants.LogLevel.Info)
                    ' An empty balances list aborts the whole action; orders already built for
                    ' earlier positions are not sent.
                    Exit Sub
                End If
            Else
                If pos.isPending Then
                    order = createCancelOrder(pos)
                Else
                    order = createCloseOrder(pos)
                End If
                orders.Add(order)
            End If
        Next

        ' If nothing was collected, for example because every checked group position is gone in
        ' all member accounts, only a debug message is shown.
        If orders.Count > 0 Then
            Dim PTOrderMethod As PTOrder.orderMethods = PTOrder.orderMethods.openpos_grid
            openOrderResultsForm(orders, PTOrderMethod)
        Else
            Models.Application.ApplicationModel.AppMsgBox.DebugMsg(Nothing, "Error: The selected position(s) have already been closed or canceled.")
        End If
    End Sub

    ''' <summary>
    ''' Cancel order for the position's order number, converted to Integer for the builder.
    ''' </summary>
    Private Shared Function createCancelOrder(ByRef openPosition As IBTOpenPosition) As IOrderCancel
        Return Models.Application.ApplicationModel.OrderBuilderInstance.GetCancelOrder(CType(openPosition.OrderNumber, Integer))
    End Function

    ''' <summary>
    ''' Market close of the position's full quantity against its current offset, with no time in
    ''' force.
    ''' </summary>
    Private Shared Function createCloseOrder(ByRef OpenPosition As IBTOpenPosition) As IOrderClose
        Return Models.Application.ApplicationModel.OrderBuilderInstance.GetCloseOrder(
            CType(OpenPosition.Quantity, Integer),
            CType(OpenPosition.OrderNumber, Integer),
            OpenPosition.Offset,
            -1,
            BridgeTraderOrderType.Market,
            BridgeTraderTimeInForce.None)
    End Function

#End Region

    Private Sub CloseDockWindow()
        If (Me.Tag IsNot Nothing) AndAlso (TypeOf Me.Tag Is FormSettings) AndAlso (CType(Me.Tag, FormSettings).AssociatedDockWindow IsNot Nothing) Then
            CType(Me.Tag, FormSettings).IsFormCloseCancelled = False
            CType(Me.Tag, FormSettings).AssociatedDockWindow.Close()
            Models.Application.ApplicationModel.Logger.WriteToLog(Me.GetType.ToString + ".CloseDockWindow", LoggerConstants.LogLevel.Info)
        End If
    End Sub

    ''' <summary>
    ''' Opens a chart of the selected position's product, using the bar duration the constructor
    ''' stored in the clicked item's Tag. Items without such a Tag do nothing.
    ''' </summary>
    Private Sub ShowChartSubMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ShowChartTicksMenuItem.Click, _
        ShowChartOneMinuteMenuItem.Click, ShowChartTwoMinutesMenuItem.Click, ShowChartFiveMinutesMenuItem.Click, ShowChartFifteenMinutesMenuItem.Click, _
        ShowChartThirtyMinutesMenuItem.Click, ShowChartSixtyMinutesMenuItem.Click, ShowChartDailyMenuItem.Click, ShowChartExpirysMenuItem.Click
        Dim symbol As String = Models.Application.ApplicationModel.SymbolShortName(mSelectedPosition.Product)
        Dim menuItem As MenuItem = CType(sender, MenuItem)
        If (menuItem IsNot Nothing) AndAlso (menuItem.Tag IsNot Nothing) AndAlso (TypeOf menuItem.Tag Is Models.PriceBarDurationCommandIDs) Then
            Dim barDuration As Models.PriceBarDurationCommandIDs = CType(menuItem.Tag, Models.PriceBarDurationCommandIDs)
            Utilities.PTChartManager.LaunchChart(symbol, barDuration)
        End If
    End Sub

    ''' <summary>
    ''' Tooltip for the hovered row, built from its position. It is cleared first, so rows without
    ''' data show no tooltip.
    ''' </summary>
    Private Sub PTOpenPositionsGridView_HoverRowCell(sender As Object, e As PTGridDEBandedGridViewBase.hoverRowCellArgs) Handles PTOpenPositionsGridView.HoverRowCell
        e.tooltipText = ""
        Dim view As PTGridDEBandedGridViewBase = DirectCast(sender, PTGridDEBandedGridViewBase)
        Dim row As System.Data.DataRow = view.GetDataRow(e.rowHandle)

        If row IsNot Nothing Then

            ' TryCast gives Nothing when the cell holds no position.
            Dim pos As BridgeTraderInterfaces.IBTPosition = TryCast(row.Item("pos"), BridgeTraderInterfaces.IBTPosition)
            e.tooltipText = Utilities.Format.FormatToolTip(pos)
        End If
    End Sub

    Protected Enum ByDateValues
        all = 0
        on_ = 1
        after = 2
        before = 3
    End Enum

    ''' <summary>
    ''' Tells the grid whether a master row has detail rows. Rows start empty, and a main-view row
    ''' gets children only when the close pending table holds a row with its pos_number; pos_number
    ''' 7 with two close pending rows is not empty. Detail views keep every row empty, so detail
    ''' rows never nest.
    ''' </summary>
    Private Sub PTOpenPositionsGridView_MasterRowEmpty(sender As Object, e As DevExpress.XtraGrid.Views.Grid.MasterRowEmptyEventArgs) Handles PTOpenPositionsGridView.MasterRowEmpty
        Try
            e.IsEmpty = True

            Dim view As PTGridDEBandedGridViewBase = DirectCast(sender, PTGridDEBandedGridViewBase)
            If Not view.IsDetailView And m_dsClosePendings.Tables.Count > 0 Then
                Dim dataRow As DataRow = PTOpenPositionsGridView.GetDataRow(e.RowHandle)
                If dataRow IsNot Nothing AndAlso (Not Object.Equals(dataRow("pos_number"), DBNull.Value)) Then
                    If m_dsClosePendings.Tables(0).Select("pos_number = " & CInt(dataRow("pos_number"))).Count > 0 Then
                        e.IsEmpty = False
                    End If
                End If
            Else
                'you're setting the pendings view master rows only here(param passed)
            End If
        Catch ex As Exception
            mMsgBox.LogErrorMsg("masterrowempty", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Supplies a master row's detail rows: close pending rows with the same pos_number, copied
    ''' into a fresh table with the grid's schema and wrapped in a DataView. Because it is a copy,
    ''' edits in the detail view do not reach m_dsClosePendings.
    ''' </summary>
    Private Sub PTOpenPositionsGridView_MasterRowGetChildList(sender As Object, e As DevExpress.XtraGrid.Views.Grid.MasterRowGetChildListEventArgs) Handles PTOpenPositionsGridView.MasterRowGetChildList
        'This event is raised before the expanded state of the row adorners is updated when all
        'rows are expanded by clicking the expand all button

        Try
            Dim view As PTGridDEBandedGridViewBase = DirectCast(sender, PTGridDEBandedGridViewBase)
            'just set child list for open pos grid and not pending
            'if child list isn't set for pending grid.therefore many separated pending trade message
            'in db will be displayed beneath open pos row
            If Not view.IsDetailView And e.RowHandle <> Integer.MinValue Then
                Dim openPosDataRow As DataRow = PTOpenPositionsGridView.GetDataRow(e.RowHandle)
                Dim datarows = m_dsClosePendings.Tables(0).AsEnumerable().Where(Function(order) order.Field(Of Integer)("pos_number") = CInt(openPosDataRow("pos_number"))).[Select](Function(order) order)
                Dim dt As DataTable = PTOpenPositionsGridView.DataTableClone()
                datarows.CopyToDataTable(dt, LoadOption.PreserveChanges)
                Dim view2 As New DataView(dt)
                e.ChildList = view2
            End If
        Catch ex As Exception
            mMsgBox.LogErrorMsg("getchildlist", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Builds the detail view for close pending rows. It copies the main view's settings, then
    ''' hides headers, group panel, bands, detail tabs and horizontal scroll with no indent, so
    ''' child rows line up under the parent's columns.
    ''' </summary>
    Private Sub PTOpenPositionsGridView_MasterRowGetLevelDefaultView(sender As Object, e As DevExpress.XtraGrid.Views.Grid.MasterRowGetLevelDefaultViewEventArgs) Handles PTOpenPositionsGridView.MasterRowGetLevelDefaultView
        Try

            Dim pendingView As New PTGridDEView(PTOpenPositionsGrid, False)

            pendingView.Assign(PTOpenPositionsGrid.MainView, True)
            'will always be the list of columns
            pendingView.Name = pendingView.Name & ".child"

            pendingView.OptionsView.ShowGroupPanel = False
            pendingView.OptionsView.ShowColumnHeaders = False

            pendingView.OptionsDetail.ShowDetailTabs = False
            pendingView.OptionsView.ShowBands = False
            pendingView.HorzScrollVisibility = DevExpress.XtraGrid.Views.Base.ScrollVisibility.Never
            pendingView.LevelIndent = 0

            e.DefaultView = pendingView
        Catch ex As Exception
            mMsgBox.LogErrorMsg("defaultview", ex)
        End Try

    End Sub

    ''' <summary>
    ''' Relation count for a master row. When the main view asks and the table exists, it is the
    ''' number of close pending rows with that pos_number; otherwise it is 1, and it is 0 after an
    ''' error.
    ''' </summary>
    Private Sub PTOpenPositionsGridView_MasterRowGetRelationCount(sender As Object, e As DevExpress.XtraGrid.Views.Grid.MasterRowGetRelationCountEventArgs) Handles PTOpenPositionsGridView.MasterRowGetRelationCount
        Try
            e.RelationCount = 1    'filled with the sample "Pending" info
            Dim view As PTGridDEBandedGridViewBase = DirectCast(sender, PTGridDEBandedGridViewBase)
            If Not view.IsDetailView AndAlso m_dsClosePendings.Tables.Count > 0 Then
                Dim dataRow As DataRow = PTOpenPositionsGridView.GetDataRow(e.RowHandle)
                If dataRow IsNot Nothing AndAlso Not Object.Equals(dataRow("pos_number"), DBNull.Value) Then
                    e.RelationCount = m_dsClosePendings.Tables(0).Select("pos_number = " & CInt(dataRow("pos_number"))).Count()
                End If
            End If
        Catch ex As Exception
            mMsgBox.LogErrorMsg("relationcount", ex)
            e.RelationCount = 0
        End Try
    End Sub

    ''' <summary>
    ''' Names the relation after the main view when the row exists; left unset while no close
    ''' pending table exists.
    ''' </summary>
    Private Sub PTOpenPositionsGridView_MasterRowGetRelationName(sender As Object, e As DevExpress.XtraGrid.Views.Grid.MasterRowGetRelationNameEventArgs) Handles PTOpenPositionsGridView.MasterRowGetRelationName
        Try
            If m_dsClosePendings.Tables.Count > 0 Then
                Dim row As DataRow = PTOpenPositionsGridView.GetDataRow(e.RowHandle)
                If row IsNot Nothing Then
                    e.RelationName = PTOpenPositionsGridView.Name
                Else
                    e.RelationName = ""
                End If
            End If
        Catch ex As Exception
            mMsgBox.LogErrorMsg("relationname", ex)
        End Try
    End Sub

#Region "Context Menu"
    ''' <summary>
    ''' Rebuilds the context menu on each right click. On a real row it records the position. Users
    ''' with cash or option rights get Close selected if any row anywhere is checked, a disabled
    ''' owner-drawn title with the order number, then Change and Cancel for pending orders or Close
    ''' for filled ones. Every real row gets Show chart, while empty space leaves the menu empty.
    ''' </summary>
    Private Sub PTOpenPositionsGridView_ShowRowCellMenu(sender As Object, e As DevExpress.XtraGrid.Views.Grid.GridMenuEventArgs) Handles PTOpenPositionsGridView.ShowRowCellMenu
        Dim view As PTGridDEBandedGridViewBase = DirectCast(sender, PTGridDEBandedGridViewBase)
        Dim menu As Menu.MenuItemCollection
        menu = view.ContextMenu.MenuItems
        ' Cleared first, since the same menu collection is refilled on each click.
        menu.Clear()

        Dim dataRow As DataRow = view.GetDataRow(e.HitInfo.RowHandle)

        ' Is a real row selected?
        If dataRow IsNot Nothing Then

            mSelectedPosition = CType(dataRow("pos"), IBTOpenPosition)

            If PTUser.currentUser.AllowCashTrading Or PTUser.currentUser.AllowOptionTrading Then

                'are there any checked rows and does user want to close selected>show close selected menu item
                For Each _view As PTGridDEBandedGridViewBase In PTOpenPositionsGrid.ViewCollection
                    ' Hide close selected menu item if account in read only
                    ' Hide these selected rows here according to user privileges
                    If _view.DataQueryRows("[chk]").Take(1).Count > 0 Then
                        ' The separator divides Close selected from the per-row items, and Exit
                        ' For stops after the first view with a checked row.
                        menu.Add(MenuItemCloseSelected)
                        menu.Add("-")
                        Exit For
                    End If
                Next

                Dim openPosTitle As New MenuItem()
                AddHandler openPosTitle.DrawItem, AddressOf OnDrawItem
                AddHandler openPosTitle.MeasureItem, AddressOf OnMeasureItem
                openPosTitle.Text = mStrings.GetValue("lbl.order.number") & " " & CStr(mSelectedPosition.OrderNumber)
                ' Disabled so clicking the title does nothing; the Tag value title is what
                ' OnDrawItem checks.
                openPosTitle.Enabled = False
                openPosTitle.Tag = "title"
                menu.Add(openPosTitle)


                ' Change and Close show for group selections, or whenever the multi-leg ticket is
                ' not in use; Cancel always shows for pending orders.
                Dim displayModifyOption As Boolean = IsSelectedForGroup OrElse Not Main.Main.ptApplication.UseMultiLegTicket

                'Modify , close order
                If mSelectedPosition.isPending Then

                    If displayModifyOption Then menu.Add(MenuItemChange)

                    menu.Add(MenuItemCancel)

                Else
                    If displayModifyOption Then menu.Add(MenuItemClose) ' Close trade...
                End If
            End If

            ' Add show chart menu item for all rows
            ' ---------------------------------------------
            menu.Add(ShowChartMenuItem)

        End If

    End Sub

    ''' <summary>
    ''' Draws only the title item: its background first, then the text in bold at 80 percent of the
    ''' menu font, which gives 8 points for a 10 point font.
    ''' </summary>
    Private Sub OnDrawItem(sender As Object, e As DrawItemEventArgs)
        If TypeOf (sender) Is MenuItem Then
            Dim menuItem As MenuItem = DirectCast(sender, MenuItem)
            If (menuItem.Tag IsNot Nothing AndAlso menuItem.Tag.ToString() = "title") Then
                e.DrawBackground()
                Dim size As Single = CSng(e.Font.Size * 0.8)
                Using subHeaderFont As New Font(e.Font.FontFamily, size, FontStyle.Bold, e.Font.Unit)
                    e.Graphics.DrawString(menuItem.Text, subHeaderFont, Brushes.Black, e.Bounds)
                End Using
            End If
        End If
    End Sub

    ''' <summary>
    ''' Fixed 25 by 75 size for the owner-drawn title item.
    ''' </summary>
    Private Sub OnMeasureItem(sender As Object, e As MeasureItemEventArgs)
        e.ItemHeight = 25
        e.ItemWidth = 75
    End Sub
#End Region

End Class
End Namespace
