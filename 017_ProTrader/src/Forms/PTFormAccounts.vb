' Shows the balances of one trading account, or of every account it groups, in a DevExpress grid
' with two layouts: grid view has one row per account with footer totals, and form view lists a
' single account vertically with one row per field. Full refreshes come from the account's Update
' event, the Update button, a workspace load, a language change and the form first being shown.
' Price ticks only record symbol names; UpdateRows then redraws just the affected accounts, at
' most once every 10 seconds when several accounts are shown, with a one-shot timer catching up
' later. mLock guards the current account, the cached balance list and the layout flag, and
' UpdateRows commits its results only if none of these changed while it ran.
Imports System.Xml
Imports System.Xml.Serialization
Imports System.ComponentModel
Imports System.Collections.Generic
Imports EvtaTro.ProTrader.Model.Interfaces
Imports ProTrader.Controls
Imports BridgeTraderInterfaces
Imports ProTrader.Utilities
Imports ProTrader.Base
Imports ProTrader.Strings
Imports ProTrader.workspace
Imports Models.Application
Imports FxBPricesInterfaces
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraGrid.Views.Base

Namespace Forms
''' <summary>
''' Builds the account columns, fills them in UpdateRows and formats margin cells in CustomDrawCell;
''' PTAccountGrid stays hidden until the first refresh that asks for it.
''' </summary>
Public Class PTFormAccounts
    Inherits PTFormAccountsGrid

    ''' <summary>
    ''' With several accounts, product-driven refreshes run at most once per this many seconds; it
    ''' is also the timer interval (10,000 ms) and the pixel gap used in AdjustControlPositions.
    ''' </summary>
    Private Const THROTTLE_UPDATES_SEC As Integer = 10
    ''' <summary>
    ''' Collects the timings of the named sections in UpdateRows; the stats are written to the log
    ''' when the form closes.
    ''' </summary>
    Private m_updateRowsBM As IBenchmarker

#Region " Class level members "
    ''' <summary>
    ''' Taken from AccountSelector in DoOnCreate; its SelectedPerson is compared with mAccount to
    ''' decide between reloading the same account and switching to another.
    ''' </summary>
    Private mAccountManager As PTAccountSelectorManager
    ''' <summary>
    ''' Guards mAccount swaps, mBalances and the snapshot of formView taken in UpdateRows; the
    ''' pending product list uses its own SyncRoot instead.
    ''' </summary>
    Private mLock As New Object()
    ''' <summary>
    ''' The account whose balances are shown. It starts as the current user's account and its Update
    ''' handler is attached only while it is the current account.
    ''' </summary>
    Private mAccount As IBTAccount
    ''' <summary>
    ''' Last committed balance list. Nothing means there is no usable cache: product updates return
    ''' early and HasSymbolForUpdate answers False until a full refresh stores a list again.
    ''' </summary>
    Private mBalances As New ArrayList
    ''' <summary>
    ''' Set by the row context menu so that MenuItemOpenPositions knows which account was clicked.
    ''' </summary>
    Private mSelectedAccount As String = Nothing
    Private WithEvents m_ProductUpdateTimer As System.Timers.Timer 'The timer is reponsible for throttling GUI updates to 1-per-10s
    ''' <summary>
    ''' Symbol long names priced since the last refresh, without duplicates; UpdateRows takes and
    ''' clears them in one step.
    ''' </summary>
    Private m_updatedProductsSinceUpdate As New List(Of String)
    ''' <summary>
    ''' Set 100 seconds in the past so the first product update always passes the 10-second throttle
    ''' check.
    ''' </summary>
    Private m_lastUpdate As DateTime = System.DateTime.UtcNow.AddSeconds(-100)
    Private FormViewMenu As New ContextMenu()
    ''' <summary>
    ''' True selects the vertical single-account layout and False the one-row-per-account layout;
    ''' the formView property changes it and rebuilds the columns.
    ''' </summary>
    Private mFormView As Boolean
#End Region

#Region " Public Authorable properties "
    Private Const COL_SUFFIX_BASECUR As String = "BaseCur" ' xxxBaseCur is used for storing baseCurrency amounts, e.g "col.balanceBaseCur".
    ''' <summary>
    ''' Hidden Boolean columns that hold each account's deficit flags; CustomDrawCell reads them in
    ''' grid view to colour the percent cell.
    ''' </summary>
    Private Const COL_INMARGINDEFICIT As String = "margindeficitstatus"
    Private Const COL_INMARGINMAINTENANCE As String = "marginmaintstatus"
    ''' <summary>
    ''' Form-view columns: header holds the field's resource key, which is translated when drawn,
    ''' data holds the value, and the hidden fieldname is the key that identifies each vertical row.
    ''' </summary>
    Private Const COL_FV_HEADER As String = "header"
    Private Const COL_FV_DATA As String = "data"
    Private Const COL_FV_FIELDNAME As String = "fieldname"
    ''' <summary>
    ''' Holds the grid-view layout, captured when switching into form view and loaded again when
    ''' switching back.
    ''' </summary>
    Public SavedGridView As PTXmlGrid = Nothing

#End Region

#Region " clsXmlCutLossResult support class "
    ''' <summary>
    ''' XML shape for serialization: each entry of queryresults is written as a "row" element of
    ''' type PTXmlCutLossResult.
    ''' </summary>
    Public Class PTXmlCutLossResults
        <XmlArrayItem(ElementName:="row", Type:=GetType(PTXmlCutLossResult), IsNullable:=False)> _
        Public queryresults As New ArrayList
    End Class
    ''' <summary>
    ''' Each field maps to a snake_case element; activityDate is kept as a string, so the serializer
    ''' passes its text through unparsed.
    ''' </summary>
    Public Class PTXmlCutLossResult
        <XmlElement(ElementName:="transaction_count")> Public transactionCount As Double
        <XmlElement(ElementName:="activity_success")> Public activitySuccess As Double
        <XmlElement(ElementName:="activity_date")> Public activityDate As String
    End Class
#End Region

    ''' <summary>
    ''' Defaults to a dockable form that was not loaded by the workspace.
    ''' </summary>
    Public Sub New()
        Me.New(False, True)
    End Sub

    ''' <summary>
    ''' Order matters here: the timer and the columns must exist before UpdateLanguage runs, and the
    ''' account is assigned last.
    ''' </summary>
    Public Sub New(ByVal LoadedByWorkspace As Boolean, ByVal dockableWindow As Boolean)
        MyBase.New(LoadedByWorkspace, dockableWindow)

        'Quirk of the forms is that constructor runs before all things are loaded (but can still run updatelanguage etc)
        InitializeComponent()
        ' Stays hidden until an UpdateRows call with setGridVisible True completes (Shown, account
        ' update or account switch), so empty columns never flash up.
        PTAccountGrid.Visible = False
        'throttling
        m_ProductUpdateTimer = New System.Timers.Timer
        ' One-shot: each enable raises Elapsed once, and a throttled UpdateRows enables it again
        ' only if it is not already pending.
        m_ProductUpdateTimer.AutoReset = False
        m_ProductUpdateTimer.Enabled = False
        m_ProductUpdateTimer.Interval = (1000 * THROTTLE_UPDATES_SEC)
        m_updateRowsBM = ApplicationModel.GetDebugBenchmarker()
        ' No rows are needed yet; UpdateLanguage below calls UpdateRows, which returns at once
        ' because mAccount is still Nothing.
        CreateGridColumns(False)
        UpdateLanguage()
        DoOnCreate()
        ' The handler attached here is removed in FormClosing or when UpdateAccountGrid switches
        ' to another account.
        mAccount = main.ptApplication.bridgeTrader.Accounts.GetAccount(PTUser.currentUser.ID)
        AddHandler mAccount.Update, AddressOf Account_OnUpdate
    End Sub

    ''' <summary>
    ''' A workspace load takes the same path as the Update button but without best-fitting the
    ''' columns.
    ''' </summary>
    Public Overrides Sub OnWorkspaceLoad()
        UpdateAccountGrid(False)

    End Sub

    Public ReadOnly Property AccountManager() As PTAccountSelectorManager
        Get
            Return mAccountManager
        End Get
    End Property

    ''' <summary>
    ''' Changing this value rebuilds the columns and runs a full refresh; UpdateRows also turns it
    ''' off when more than one account arrives.
    ''' </summary>
    Public Property formView() As Boolean
        Get
            Return mFormView
        End Get
        Set(ByVal value As Boolean)
            ' Only a real change does anything. Clearing the cache makes product updates skip
            ' until fresh balances are committed, and any UpdateRows already running fails its
            ' commit check because its formView snapshot no longer matches.
            If value <> mFormView Then
                SyncLock mLock
                    mBalances = Nothing
                End SyncLock
                mFormView = value
                ' Rebuilds the column set for the new layout and then refreshes fully, since rows
                ' of the old layout cannot be merged into the new one.
                CreateGridColumns(True)
            End If
        End Set
    End Property

    Private Delegate Sub dlgCreateGridColumns(ByVal updateRows As Boolean)
    ''' <summary>
    ''' Removes and recreates every data column for the current layout, keeping the grid-view layout
    ''' across a trip through form view.
    ''' </summary>
    Private Sub CreateGridColumns(ByVal updateRows As Boolean)
        ' Does nothing until string resources exist, because the summary text and the column
        ' captions need them.
        If Not mStrings Is Nothing Then
            ' Grid changes must happen on the control's thread, so calls from other threads are
            ' re-sent there with the same argument.
            If PTAccountGrid.InvokeRequired Then
                PTAccountGrid.Invoke(New dlgCreateGridColumns(AddressOf CreateGridColumns), updateRows)
                Exit Sub
            End If

            ' The setter has already stored the new value, so when entering form view the grid
            ' still holds the grid-view columns, and that is the layout saved here.
            If formView Then
                SavedGridView = New PTXmlGrid
                PTAccountGridView.Save(SavedGridView)
            End If

            PTAccountGridView.RemoveAllDataColumns()
            PTAccountGridView.OptionsFilter.AllowFilterEditor = True

            Dim formViewColumnType As ptGridColumnType = ptGridColumnType.Normal
            Dim gridViewColumnType As ptGridColumnType = ptGridColumnType.Normal
            ' Each layout shows only its own columns: the form-view pair is hidden in grid view
            ' and the account columns are hidden in form view.
            If formView Then
                PTAccountGridView.OptionsView.ShowBands = False
                formViewColumnType = ptGridColumnType.Normal
                gridViewColumnType = ptGridColumnType.NotShownInGrid
            Else
                PTAccountGridView.OptionsView.ShowBands = True
                formViewColumnType = ptGridColumnType.NotShownInGrid
                gridViewColumnType = ptGridColumnType.Normal
            End If

            ' fieldname stays hidden in both layouts because it is only the match key for the
            ' vertical rows.
            PTAccountGridView.CreateDataColumn(COL_FV_HEADER, GetType(String), Nothing, DevExpress.Utils.HorzAlignment.Near, formViewColumnType, ptGridFormatType.ResourceDisplayString, False, 0, DevExpress.Utils.FormatType.None, Nothing, -1, Nothing, Nothing, Nothing, Nothing)
            PTAccountGridView.CreateDataColumn(COL_FV_FIELDNAME, GetType(String), Nothing, DevExpress.Utils.HorzAlignment.Far, ptGridColumnType.NotShownInGrid, ptGridFormatType.Normal, False, -1, DevExpress.Utils.FormatType.None, Nothing, -1, Nothing, Nothing, Nothing, Nothing)
            PTAccountGridView.CreateDataColumn(COL_FV_DATA, GetType(Object), Nothing, DevExpress.Utils.HorzAlignment.Far, formViewColumnType, ptGridFormatType.Normal, False, -1, DevExpress.Utils.FormatType.None, Nothing, -1, Nothing, Nothing, Nothing, Nothing)

            ' Hidden companions holding each amount converted to the application base currency;
            ' they exist only as sources for the footer sums, so totals never add up different
            ' currencies.
            PTAccountGridView.CreateDataColumn("col.balanceBaseCur", GetType(Decimal), Nothing, DevExpress.Utils.HorzAlignment.Far, ptGridColumnType.NotShownInGrid, ptGridFormatType.Normal, False, -1, DevExpress.Utils.FormatType.None, Nothing, -1, Nothing, Nothing, Nothing, Nothing)
            PTAccountGridView.CreateDataColumn("col.required.marginBaseCur", GetType(Decimal), Nothing, DevExpress.Utils.HorzAlignment.Far, ptGridColumnType.NotShownInGrid, ptGridFormatType.Normal, False, -1, DevExpress.Utils.FormatType.None, Nothing, -1, Nothing, Nothing, Nothing, Nothing)
            PTAccountGridView.CreateDataColumn("col.cash.excessBaseCur", GetType(Decimal), Nothing, DevExpress.Utils.HorzAlignment.Far, ptGridColumnType.NotShownInGrid, ptGridFormatType.Normal, False, -1, DevExpress.Utils.FormatType.None, Nothing, -1, Nothing, Nothing, Nothing, Nothing)
            PTAccountGridView.CreateDataColumn("col.current.balanceBaseCur", GetType(Decimal), Nothing, DevExpress.Utils.HorzAlignment.Far, ptGridColumnType.NotShownInGrid, ptGridFormatType.Normal, False, -1, DevExpress.Utils.FormatType.None, Nothing, -1, Nothing, Nothing, Nothing, Nothing)
            PTAccountGridView.CreateDataColumn("col.net.option.valueBaseCur", GetType(Decimal), Nothing, DevExpress.Utils.HorzAlignment.Far, ptGridColumnType.NotShownInGrid, ptGridFormatType.Normal, False, -1, DevExpress.Utils.FormatType.None, Nothing, -1, Nothing, Nothing, Nothing, Nothing)
            PTAccountGridView.CreateDataColumn("col.unrealised.spot.plBaseCur", GetType(Decimal), Nothing, DevExpress.Utils.HorzAlignment.Far, ptGridColumnType.NotShownInGrid, ptGridFormatType.Normal, False, -1, DevExpress.Utils.FormatType.None, Nothing, -1, Nothing, Nothing, Nothing, Nothing)
            PTAccountGridView.CreateDataColumn(COL_INMARGINMAINTENANCE, GetType(Boolean), Nothing, DevExpress.Utils.HorzAlignment.Far, ptGridColumnType.NotShownInGrid, ptGridFormatType.Normal, False, -1, DevExpress.Utils.FormatType.None, Nothing, -1, Nothing, Nothing, Nothing, Nothing)
            PTAccountGridView.CreateDataColumn(COL_INMARGINDEFICIT, GetType(Boolean), Nothing, DevExpress.Utils.HorzAlignment.Far, ptGridColumnType.NotShownInGrid, ptGridFormatType.Normal, False, -1, DevExpress.Utils.FormatType.None, Nothing, -1, Nothing, Nothing, Nothing, Nothing)

            ' The footer counts the accounts and sums each amount from its BaseCur companion,
            ' labelled with the base currency; two accounts worth 100 and 50 in base currency show
            ' 150 in the footer.
            PTAccountGridView.CreateDataColumn("col.account", GetType(String), Nothing, DevExpress.Utils.HorzAlignment.Far, gridViewColumnType, ptGridFormatType.Normal, False, 0, DevExpress.Utils.FormatType.None, Nothing, -1, New PTGridDEView.SummaryInfo(DevExpress.Data.SummaryItemType.Count, "col.account", "{0} " & PTStrings.TokenizeResource("col.total")), Nothing, Nothing, Nothing)
            PTAccountGridView.CreateDataColumn("col.balance", GetType(Decimal), Nothing, DevExpress.Utils.HorzAlignment.Far, gridViewColumnType, ptGridFormatType.NonPriceValueStringWithCurrency, False, 1, DevExpress.Utils.FormatType.None, Nothing, -1, New PTGridDEView.SummaryInfo(DevExpress.Data.SummaryItemType.Sum, "col.balanceBaseCur", "{0:###,###,###,###,##0.##} " & main.ptApplication.BaseCurrency), Nothing, Nothing, Nothing)
            PTAccountGridView.CreateDataColumn("col.net.option.value", GetType(Decimal), Nothing, DevExpress.Utils.HorzAlignment.Far, gridViewColumnType, ptGridFormatType.NonPriceValueStringWithCurrency, False, -1, DevExpress.Utils.FormatType.None, Nothing, -1, New PTGridDEView.SummaryInfo(DevExpress.Data.SummaryItemType.Sum, "col.net.option.valueBaseCur", "{0:###,###,###,###,##0.##} " & main.ptApplication.BaseCurrency), Nothing, Nothing, Nothing)
            PTAccountGridView.CreateDataColumn("col.unrealised.spot.pl", GetType(Decimal), Nothing, DevExpress.Utils.HorzAlignment.Far, gridViewColumnType, ptGridFormatType.NonPriceValueStringWithCurrency, False, -1, DevExpress.Utils.FormatType.None, Nothing, -1, New PTGridDEView.SummaryInfo(DevExpress.Data.SummaryItemType.Sum, "col.unrealised.spot.plBaseCur", "{0:###,###,###,###,##0.##} " & main.ptApplication.BaseCurrency), Nothing, Nothing, Nothing)
            PTAccountGridView.CreateDataColumn("col.current.balance", GetType(Decimal), Nothing, DevExpress.Utils.HorzAlignment.Far, gridViewColumnType, ptGridFormatType.NonPriceValueStringWithCurrency, False, -1, DevExpress.Utils.FormatType.None, Nothing, -1, New PTGridDEView.SummaryInfo(DevExpress.Data.SummaryItemType.Sum, "col.current.balanceBaseCur", "{0:###,###,###,###,##0.##} " & main.ptApplication.BaseCurrency), Nothing, Nothing, Nothing)
            PTAccountGridView.CreateDataColumn("col.required.margin", GetType(Decimal), Nothing, DevExpress.Utils.HorzAlignment.Far, gridViewColumnType, ptGridFormatType.NonPriceValueStringWithCurrency, False, 3, DevExpress.Utils.FormatType.None, Nothing, -1, New PTGridDEView.SummaryInfo(DevExpress.Data.SummaryItemType.Sum, "col.required.marginBaseCur", "{0:###,###,###,###,###.##} " & main.ptApplication.BaseCurrency), Nothing, Nothing, Nothing)
            PTAccountGridView.CreateDataColumn("col.cash.excess", GetType(Decimal), Nothing, DevExpress.Utils.HorzAlignment.Far, gridViewColumnType, ptGridFormatType.NonPriceValueStringWithCurrency, False, 5, DevExpress.Utils.FormatType.None, Nothing, -1, New PTGridDEView.SummaryInfo(DevExpress.Data.SummaryItemType.Sum, "col.cash.excessBaseCur", "{0:###,###,###,###,###.##} " & main.ptApplication.BaseCurrency), Nothing, Nothing, Nothing)
            ' Currency is always hidden but stored for every row.
            PTAccountGridView.CreateDataColumn("col.currency", GetType(String), Nothing, DevExpress.Utils.HorzAlignment.Near, ptGridColumnType.NotShownInGrid, ptGridFormatType.Normal, False, 6, DevExpress.Utils.FormatType.None, Nothing, -1, Nothing, Nothing, Nothing, Nothing)
            PTAccountGridView.CreateDataColumn("col.margin.deficit.percent", GetType(Decimal), Nothing, DevExpress.Utils.HorzAlignment.Far, gridViewColumnType, ptGridFormatType.Normal, False, 4, DevExpress.Utils.FormatType.None, Nothing, -1, Nothing, Nothing, Nothing, Nothing)

            PTAccountGridView.CreateLayout(DockStyle.Fill, DevExpress.Utils.WordWrap.NoWrap)

            ' Sorting by account and reloading the saved layout only make sense for
            ' one-row-per-account; loading after CreateLayout puts back the column setup from
            ' before form view.
            If Not formView Then
                PTAccountGridView.Columns("col.account").SortOrder = DevExpress.Data.ColumnSortOrder.Ascending
                If SavedGridView IsNot Nothing Then
                    PTAccountGridView.Load(SavedGridView)
                End If
            End If

            ' Only the constructor passes False, since no account is assigned at that point.
            If updateRows Then
                Me.UpdateRows(True, False, False)
            End If
        End If
    End Sub

    Public Overrides Sub UpdateStyle()
        MyBase.UpdateStyle()
        PTAccountGridView.Style = main.workspace.styles.grid
    End Sub

    Private Delegate Sub dlgSetFooterUp(ByVal balancesCount As Integer)
    ''' <summary>
    ''' Shows a bold footer of totals only in grid view with more than one account; a single row or
    ''' the vertical layout has nothing to total.
    ''' </summary>
    Private Sub tmpSetFooterUp(ByVal balancesCount As Integer)
        If PTAccountGrid.InvokeRequired Then
            PTAccountGrid.Invoke(New dlgSetFooterUp(AddressOf tmpSetFooterUp), balancesCount)
            Exit Sub
        End If

        If Not formView And balancesCount > 1 Then
            PTAccountGridView.OptionsView.ShowFooter = True
            ' The bold font is derived from the current footer font each time, so style changes
            ' are kept.
            PTAccountGridView.Appearance.FooterPanel.Font = New Font(PTAccountGridView.Appearance.FooterPanel.Font, FontStyle.Bold)
        Else
            PTAccountGridView.OptionsView.ShowFooter = False

        End If
    End Sub

    ''' <summary>
    ''' Runs on a System.Timers thread when a throttled product update is due; at least 10 seconds
    ''' have passed since the last refresh by then, so the throttle check passes.
    ''' </summary>
    Private Sub m_t_Elapsed(ByVal sender As Object, ByVal e As System.Timers.ElapsedEventArgs) Handles m_ProductUpdateTimer.Elapsed
        If mClosing OrElse Me.IsDisposed Then Exit Sub
        UpdateRows(False, True, False)
    End Sub

    ''' <summary>
    ''' Refreshes the grid from the account's balances. A full refresh (ProductUpdate False) fetches
    ''' fresh balances, removes accounts that are gone and rewrites every row. A product update
    ''' reuses the cache, rewrites only accounts holding a recently priced symbol, and is throttled
    ''' when several accounts are shown. Results are merged only if the account and the layout did
    ''' not change while it ran.
    ''' </summary>
    Private Sub UpdateRows(ByVal bestFitColumns As Boolean, ByVal ProductUpdate As Boolean, ByVal setGridVisible As Boolean)
        Using ApplicationModel.CreateBenchmarkingSection(m_updateRowsBM, "all")
            Try
                Dim bal As System.Collections.ArrayList = Nothing
                ' Stops here while no account is assigned, for example during the constructor's
                ' UpdateLanguage call.
                If mAccount Is Nothing Then Exit Sub
                Dim thisaccount As String
                Dim thisFormview As Boolean
                Using ApplicationModel.CreateBenchmarkingSection(m_updateRowsBM, "getbalances")
                    ' Takes a consistent snapshot of the layout, the balance list and the account
                    ' number, so that the commit check at the end can spot changes.
                    SyncLock mLock
                        thisFormview = formView

                        ' A full refresh drops the cache before building rows from the fresh list;
                        ' a product update works on a shallow clone so the cached list object
                        ' itself is never changed.
                        If Not ProductUpdate Then
                            Using ApplicationModel.CreateBenchmarkingSection(m_updateRowsBM, "balances-btl")
                                bal = mAccount.Balances()
                            End Using
                            mBalances = Nothing
                        Else
                            ' Without a committed list there is nothing to update row by row; a
                            ' full refresh has to run first.
                            If mBalances Is Nothing Then Exit Sub
                            bal = mBalances.Clone()
                        End If

                        If bal Is Nothing Then
                            Exit Sub
                        End If

                        thisaccount = mAccount.AccountNumber
                    End SyncLock
                End Using
                ' Throttling applies only to product updates with more than one account; a single
                ' account redraws on every tick.
                If bal.Count > 1 Then
                    If ProductUpdate Then
                        'throttle
                        Dim n = System.DateTime.UtcNow
                        ' Example: last refresh at 12:00:00 and a tick at 12:00:04 gives 4 < 10,
                        ' so the timer is armed and the symbol stays pending until the timer fires
                        ' at 12:00:14.
                        Dim msSinceLastUpdate As TimeSpan = n.Subtract(m_lastUpdate)
                        If msSinceLastUpdate.TotalSeconds < (THROTTLE_UPDATES_SEC) Then
                            ' A timer that is already pending keeps its schedule, so a burst of
                            ' ticks produces only one catch-up refresh.
                            If Not m_ProductUpdateTimer.Enabled Then
                                m_ProductUpdateTimer.Enabled = True
                            End If
                            Exit Sub
                        End If
                    End If
                End If
                ' Any refresh that gets this far uses the pending symbols now, so a pending
                ' catch-up would have nothing new to do.
                If m_ProductUpdateTimer.Enabled Then
                    m_ProductUpdateTimer.Enabled = False
                End If
                m_lastUpdate = System.DateTime.UtcNow
                Dim updatedProductsSinceUpdate As New List(Of String)

                ' Taken and cleared under the same lock that OnFormUpdatePriceCore adds under, so
                ' a symbol priced during this pass goes into the next batch and is not lost; a
                ' full refresh clears the list too.
                SyncLock CType(m_updatedProductsSinceUpdate, ICollection).SyncRoot
                    updatedProductsSinceUpdate = m_updatedProductsSinceUpdate.ToList()
                    m_updatedProductsSinceUpdate.Clear()
                End SyncLock

                If Not ProductUpdate Then
                    ' The vertical layout can show only one account. Setting formView rebuilds the
                    ' columns and runs its own full UpdateRows, so this pass stops.
                    If formView And bal.Count > 1 Then
                        'there are definitely multiple rows, so we cannot be in form view. Change the mode and dont allow any flickering by updating the mode args.
                        formView = False
                        Exit Sub
                    Else
                        tmpSetFooterUp(bal.Count)

                    End If
                End If

                ' Collects deletions, per-account updates or per-field updates, all applied
                ' together by a single MergeData call.
                Dim UtilitymergeData As New List(Of PTGridDEView.bulkMatchUpdateData)
                ' Removals run only on a full refresh in grid view: a product update covers only
                ' some accounts, and form-view rows are fields, not accounts.
                If Not ProductUpdate AndAlso Not formView Then
                    ' deleteMissingAccounts
                    Using ApplicationModel.CreateBenchmarkingSection(m_updateRowsBM, "deletemissingaccts")
                        Dim accountsReturned As New HashSet(Of String)
                        Using ApplicationModel.CreateBenchmarkingSection(m_updateRowsBM, "getaccounts")
                            For Each bc As IBTAccountBalanceInfo In bal
                                accountsReturned.Add(bc.AccountNumber)
                            Next
                        End Using

                        Dim localaccounts As PTGridTable
                        Using ApplicationModel.CreateBenchmarkingSection(m_updateRowsBM, "copylocalaccounts")
                            ' The accounts now in the grid are read back and each is checked
                            ' against the set just returned.
                            localaccounts = PTAccountGridView.DataQueryRows("")
                        End Using
                        For Each accountRowIn As PTGridRow In localaccounts
                            Dim accountRowName = accountRowIn.Item("col.account").ToString
                            ' borrow the data authoring format for the ugrid filter simply for compatibility with the command structure
                            If Not accountsReturned.Contains(accountRowName) Then
                                Using ApplicationModel.CreateBenchmarkingSection(m_updateRowsBM, "add-deletedata")
                                    ' An entry that carries only the account key is queued for
                                    ' each displayed account missing from the fresh balances.
                                    Dim accountRow = New PTGridRow
                                    accountRow("col.account") = accountRowName
                                    UtilitymergeData.Add(New PTGridDEView.bulkMatchUpdateData(accountRow))
                                End Using
                            End If
                        Next
                    End Using
                End If

                For Each BalanceInfo As IBTAccountBalanceInfo In bal
                    Using ApplicationModel.CreateBenchmarkingSection(m_updateRowsBM, "updateacctrow")
                        Dim proceed As Boolean = False
                        'test if production update includes new information
                        If Not ProductUpdate Then
                            proceed = True
                        Else
                            For Each prodName As String In updatedProductsSinceUpdate
                                If BalanceInfo.ContainsProduct(prodName) Then
                                    proceed = True
                                    Exit For
                                End If
                            Next
                        End If
                        If Not proceed Then Continue For

                        Dim row As PTGridRow
                        Dim rowBaseCur As PTGridRow

                        Try
                            Dim accountNumber As String = BalanceInfo.AccountNumber
                            Dim currency As String = BalanceInfo.BaseCurrency
                            Dim balance As Double = BalanceInfo.EndBalance
                            Dim marginRequirement As Double = BalanceInfo.InitialMargin
                            Dim cashexcess As Double = BalanceInfo.CashExcess
                            ' These stay Nothing when liquidity figures are NaN or cannot be read,
                            ' which leaves those cells empty.
                            Dim marginDeficitPercent As Double? = Nothing
                            Dim optionValue As Double? = Nothing
                            Dim unrealised As Double? = Nothing
                            Dim currentbalance As Double? = Nothing
                            Dim inMaintMarginDeficit As Boolean? = Nothing
                            Dim inMarginDeficit As Boolean? = Nothing
                            ' A liquidity failure is logged and does not stop the row: balance,
                            ' margin and cash excess are still written.
                            Try
                                Dim liqinfo As IAccountLiquidityInfo
                                Using ApplicationModel.CreateBenchmarkingSection(m_updateRowsBM, "getliqinfo")
                                    liqinfo = BalanceInfo.GetCurrentLiquidityInfo()
                                End Using
                                If Not Double.IsNaN(liqinfo.OptionValue) Then optionValue = liqinfo.OptionValue
                                If Not Double.IsNaN(liqinfo.DayCashPNL) Then unrealised = liqinfo.DayCashPNL
                                ' The margin percent and the deficit flags depend on net
                                ' liquidity, so without it they stay Nothing.
                                If Not Double.IsNaN(liqinfo.NetLiquidity) Then
                                    currentbalance = liqinfo.NetLiquidity
                                    If liqinfo.MarginPercentApplicable Then
                                        ' The workspace style chooses between showing margin
                                        ' utilisation and margin percent; both are rounded to 5
                                        ' places.
                                        If main.workspace.styles.marginLevel.showMarginUtilization = True Then
                                            marginDeficitPercent = modBridgeTraderHelper.Round(liqinfo.MarginUtilizationPercent, 5)
                                        Else
                                            marginDeficitPercent = modBridgeTraderHelper.Round(liqinfo.MarginPercent, 5)
                                        End If
                                    End If
                                    inMaintMarginDeficit = liqinfo.InMaintMarginDeficit
                                    inMarginDeficit = liqinfo.InMarginDeficit

                                ElseIf formView Then
                                    ' In form view, NaN makes CustomDrawCell leave the cell blank,
                                    ' while Nothing would show the "not applicable" text.
                                    marginDeficitPercent = Double.NaN
                                End If
                            Catch ex As Exception
                                mMsgBox.LogErrorMsg("ptformaccounts.getliqinfo", ex)
                            End Try

                            ' Each field becomes its own row, keyed by field name, so the merge
                            ' updates the eight vertical rows in place.
                            If formView Then
                                UtilitymergeData.Add(verticalViewUpdate_hlpr("col.account", accountNumber, currency))
                                UtilitymergeData.Add(verticalViewUpdate_hlpr("col.balance", balance, currency))
                                UtilitymergeData.Add(verticalViewUpdate_hlpr("col.net.option.value", optionValue, currency))
                                UtilitymergeData.Add(verticalViewUpdate_hlpr("col.unrealised.spot.pl", unrealised, currency))
                                UtilitymergeData.Add(verticalViewUpdate_hlpr("col.current.balance", currentbalance, currency))
                                UtilitymergeData.Add(verticalViewUpdate_hlpr("col.required.margin", marginRequirement, currency))
                                UtilitymergeData.Add(verticalViewUpdate_hlpr("col.cash.excess", cashexcess, currency))
                                UtilitymergeData.Add(verticalViewUpdate_hlpr("col.margin.deficit.percent", marginDeficitPercent, currency))

                            Else
                                ' ** Calculate exchange rates to bring all monetary values to base currency. e.g. GBP/USD, USD -> GBP. **

                                Dim exchangeRteAcct2BaseCurr As Double = 1
                                ' Amounts are converted into the application base currency; the
                                ' rate stays 1 when the account already uses it.
                                Dim baseCurr As String = main.ptApplication.BaseCurrency

                                ' No need for exchange rate calculation if account currency = baseCurrency.
                                If currency <> baseCurr Then

                                    Dim pair As String = String.Format("{0}/{1}", baseCurr, currency) ' This is the base-account currency combination. e.g. GBP and USD -> GBP/USD on the rates server.
                                    ' N.B. this function will handle finding the appropriate quote on the rates server. I.e. If it finds USD/GBP instead then it will use it
                                    ' appropriately. I.e. it inverts it to get the correct rate.
                                    exchangeRteAcct2BaseCurr = main.ptApplication.GetExchangeRate(pair, baseCurr, main.ptApplication.GetServerTime(), False)

                                End If

                                ' row holds only the account number and is the match key;
                                ' rowBaseCur carries every value written to the matched row.
                                row = New PTGridRow
                                rowBaseCur = New PTGridRow

                                row("col.account") = accountNumber
                                rowBaseCur("col.balance") = balance
                                ' Example: with a rate of 0.8, a balance of 1000 stores 800 in
                                ' col.balanceBaseCur; a nullable amount that is Nothing stays
                                ' Nothing after multiplying.
                                rowBaseCur("col.balanceBaseCur") = (balance * exchangeRteAcct2BaseCurr)
                                rowBaseCur("col.net.option.value") = optionValue
                                rowBaseCur("col.net.option.valueBaseCur") = (optionValue * exchangeRteAcct2BaseCurr)
                                rowBaseCur("col.unrealised.spot.pl") = unrealised
                                rowBaseCur("col.unrealised.spot.plBaseCur") = (unrealised * exchangeRteAcct2BaseCurr)
                                rowBaseCur("col.current.balance") = currentbalance
                                rowBaseCur("col.current.balanceBaseCur") = (currentbalance * exchangeRteAcct2BaseCurr)
                                rowBaseCur("col.required.margin") = marginRequirement
                                rowBaseCur("col.required.marginBaseCur") = (marginRequirement * exchangeRteAcct2BaseCurr)
                                rowBaseCur("col.cash.excess") = cashexcess
                                rowBaseCur("col.cash.excessBaseCur") = (cashexcess * exchangeRteAcct2BaseCurr)
                                rowBaseCur("col.currency") = currency
                                rowBaseCur("col.margin.deficit.percent") = marginDeficitPercent
                                rowBaseCur(COL_INMARGINMAINTENANCE) = inMaintMarginDeficit
                                rowBaseCur(COL_INMARGINDEFICIT) = inMarginDeficit

                            End If
                        Catch ex As Exception
                            mMsgBox.LogErrorMsg("ptformaccounts.balupdate", ex)

                        End Try
                        ' rowBaseCur is assigned only in the grid-view branch, so form view queues
                        ' only the per-field entries added above.
                        If Not rowBaseCur Is Nothing Then
                            UtilitymergeData.Add(New PTGridDEView.bulkMatchUpdateData(row, rowBaseCur, row))
                        End If
                    End Using
                Next


                Dim success As Boolean = False
                SyncLock mLock
                    ' Results are discarded if the account or the layout changed since the
                    ' snapshot, for example when the user switched accounts during the fetch; the
                    ' newer call's refresh wins.
                    If mAccount.AccountNumber = thisaccount AndAlso thisFormview = formView Then
                        success = True
                        ' Cached for later product updates, HasSymbolForUpdate and the context
                        ' menu's single-account check.
                        mBalances = bal
                    End If
                End SyncLock


                If success Then
                    Using ApplicationModel.CreateBenchmarkingSection(m_updateRowsBM, "mergedata")
                        ' Every queued change is applied in one call; bestFitColumns resizes the
                        ' columns only when the caller asked for it.
                        PTAccountGridView.MergeData(UtilitymergeData, bestFitColumns)
                    End Using
                End If

            Catch ex As Exception
                mMsgBox.LogErrorMsg("ptformaccounts.updaterows", ex)
            Finally
                ' Runs on every exit from the Try, early returns included, so the Update button
                ' disabled by callers always comes back.
                EnableUpdateButton(Me.ButtonUpdate, True)
            End Try
        End Using
        ' Not reached on an early Exit Sub, so the grid stays hidden until a call that asked for
        ' visibility finishes.
        If PTAccountGrid.Visible = False Then
            If setGridVisible Then
                PTAccountGrid.Visible = True
            End If
        End If
    End Sub
    ''' <summary>
    ''' Builds one vertical-row entry: the key matches on field name, and the header gets the
    ''' field's resource key, which CustomDrawCell translates and prefixes when drawing.
    ''' </summary>
    Private Function verticalViewUpdate_hlpr(ByVal fieldName As String, ByVal value As Object, ByVal currency As String) As PTGridDEView.bulkMatchUpdateData
        Dim key As New PTGridRow
        Dim values As New PTGridRow

        key.Add(COL_FV_FIELDNAME, fieldName)
        values.Add(COL_FV_HEADER, fieldName)
        values.Add(COL_FV_DATA, value)
        values.Add("col.currency", currency)
        Return (New PTGridDEView.bulkMatchUpdateData(key, values, key))
    End Function
    ''' <summary>
    ''' Formats the margin percent cell and the form-view cells while they are drawn, and colours
    ''' the margin percent cell by deficit level.
    ''' </summary>
    Private Sub PTAccountGridView_CustomDrawCell(ByVal sender As Object, ByVal e As DevExpress.XtraGrid.Views.Base.RowCellCustomDrawEventArgs) Handles PTAccountGridView.CustomDrawCell
        Dim found As Boolean = False
        Dim percentValue As Double? = Nothing
        Dim inMarginDeficit As Boolean = False
        Dim inMaintenanceMarginDeficit As Boolean = False
        Dim dr As DataRow = PTAccountGridView.GetDataRow(e.RowHandle)
        Dim fn As String = e.Column.FieldName
        ' In form view the hidden fieldname of the row, not the column, decides how a cell is
        ' formatted.
        If formView Then
            Dim vertfieldname As String = CStr(dr(COL_FV_FIELDNAME))
            If fn = COL_FV_DATA Then
                If vertfieldname IsNot Nothing Then
                    Dim rawval As Object = dr(COL_FV_DATA)
                    'format percent column.
                    If vertfieldname = "col.margin.deficit.percent" Then
                        found = True
                        ' A missing value leaves percentValue as Nothing, which is drawn as the
                        ' "not applicable" text.
                        If rawval Is Nothing OrElse DBNull.Value.Equals(rawval) Then
                            percentValue = Nothing
                        Else
                            'extract double
                            If Not rawval Is Nothing Then
                                Dim pp As Double
                                ' The value goes through text; if parsing fails, percentValue
                                ' stays Nothing and the cell reads "not applicable".
                                If Double.TryParse(CStr(rawval), pp) Then
                                    percentValue = pp
                                End If

                                ' The flags come from the first cached balance because form view
                                ' holds a single account; a NaN value skips colouring.
                                If Not Double.IsNaN(percentValue.GetValueOrDefault(0)) Then
                                    SyncLock mLock
                                        If Not mBalances Is Nothing AndAlso mBalances.Count > 0 Then
                                            Dim bi As IBTAccountBalanceInfo = mBalances(0)
                                            Dim liq As IAccountLiquidityInfo = bi.GetCurrentLiquidityInfo
                                            inMarginDeficit = liq.InMarginDeficit
                                            inMaintenanceMarginDeficit = liq.InMaintMarginDeficit
                                        End If
                                    End SyncLock
                                End If
                            End If
                        End If
                    ElseIf Not rawval Is Nothing Then
                        ' Formats the value as the named grid column would, so currency and number
                        ' formats match the grid view.
                        e.DisplayText = PTAccountGridView.GetCustomDisplayText(rawval, e.RowHandle, vertfieldname)
                    End If
                End If
            ElseIf fn = COL_FV_HEADER Then
                'format header
                Dim prefix As String = ""
                ' The prefixes make the header column read as a sum: balance + option value +
                ' unrealised P/L = current balance.
                If vertfieldname = "col.balance" Or vertfieldname = "col.net.option.value" Or vertfieldname = "col.unrealised.spot.pl" Then
                    prefix = " + "
                ElseIf vertfieldname = "col.current.balance" Then
                    prefix = " = "
                End If
                ' The header cell holds a resource key, so translation happens here and follows
                ' the current language.
                e.DisplayText = prefix & mStrings.GetValue(e.CellValue.ToString)
            End If

            ' The font is applied to both cells of these rows, so whole rows turn bold or italic.
            If vertfieldname = "col.current.balance" Then
                e.Appearance.Font = e.Cache.GetFont(e.Appearance.Font, FontStyle.Bold)
            ElseIf vertfieldname = "col.required.margin" Or vertfieldname = "col.cash.excess" Or vertfieldname = "col.margin.deficit.percent" Then
                e.Appearance.Font = e.Cache.GetFont(e.Appearance.Font, FontStyle.Italic)
            End If
        Else
            If fn = "col.margin.deficit.percent" Then
                found = True
                Dim rawval As Object = dr("col.margin.deficit.percent")
                Dim rawInMarginDeficit As Object = dr(COL_INMARGINDEFICIT)
                Dim rawInMaintMarginDeficit As Object = dr(COL_INMARGINMAINTENANCE)
                ' Missing flags mean no liquidity data was available; NaN then leaves the cell
                ' blank whatever the percent holds.
                If rawInMarginDeficit Is Nothing OrElse IsDBNull(rawInMarginDeficit) Then
                    percentValue = Double.NaN
                ElseIf rawval Is Nothing OrElse IsDBNull(rawval) Then
                    percentValue = Nothing
                ElseIf Not rawval Is Nothing AndAlso Not rawInMarginDeficit Is Nothing AndAlso Not rawInMaintMarginDeficit Is Nothing Then
                    'extract double
                    Dim pp As Double
                    If Double.TryParse(CStr(rawval), pp) Then
                        percentValue = pp
                    End If
                    inMarginDeficit = CBool(rawInMarginDeficit)
                    inMaintenanceMarginDeficit = CBool(rawInMaintMarginDeficit)
                End If
            End If
        End If
        If found Then
            If Not percentValue.HasValue Then
                e.DisplayText = mStrings.GetValue("lbl.no.applicable")
            ElseIf Not Double.IsNaN(percentValue.Value) Then
                ' The % format multiplies by 100, so 0.1234 shows as "12.34 %".
                e.DisplayText = Microsoft.VisualBasic.Strings.Format(percentValue.GetValueOrDefault(0), "0.00 %")
            Else
                e.DisplayText = String.Empty
            End If
            ' The minimum-margin colour wins when both deficits are set.
            If inMarginDeficit Then
                e.Appearance.ForeColor = main.workspace.styles.marginLevel.foreColorMinimum.ToColor
            ElseIf inMaintenanceMarginDeficit Then
                e.Appearance.ForeColor = main.workspace.styles.marginLevel.foreColorMaintenance.ToColor
            End If

        End If
    End Sub

    Private Sub GridViewMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        formView = False
    End Sub


    Private Sub AdjustControlPositions()
        ' Adjust control positions
        Dim difference As Integer = THROTTLE_UPDATES_SEC
        ' Example: LabelAcc at left 10 with width 50 puts the selector at 70, with the button 10
        ' pixels after the selector.
        AccountSelector.Left = LabelAcc.Left + LabelAcc.Width + difference
        ButtonUpdate.Left = AccountSelector.Left + AccountSelector.Width + difference
    End Sub

    ''' <summary>
    ''' Must run before UpdateAccountGrid or the same-account check, both of which read
    ''' mAccountManager.
    ''' </summary>
    Private Sub DoOnCreate()
        InitializeAccountSelector(AccountSelector, ToolTip)
        mAccountManager = AccountSelector.AccountManager()
    End Sub

    Protected Overrides ReadOnly Property DefaultTitle() As String
        Get
            Return mStrings.GetValue("title.accounts")
        End Get
    End Property

    Protected Overrides Sub OnLoadCore()

        ' The label follows the selector's visibility; with both hidden, the button moves into the
        ' label's place.
        LabelAcc.Visible = AccountSelector.Visible
        AdjustControlPositions()

        If Not LabelAcc.Visible Then
            ButtonUpdate.Left = LabelAcc.Left

        End If
        MyBase.OnLoadCore()
    End Sub
    Private Sub MenuItemOpenPositions_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItemOpenPositions.Click

        ' mSelectedAccount is set only by a right-click on a data row, so this opens nothing
        ' before such a click.
        If mSelectedAccount IsNot Nothing Then
            Dim form As New PTFormOpenPositions(False, True, mSelectedAccount)

            Try
                Dim wndId As Guid
                wndId = Main.workspace.mainGroup.GetNewFormId()
                ' The new form is registered with the workspace's main group under a fresh id
                ' before it is configured and displayed.
                Main.workspace.mainGroup.AddForm(form, GetType(PTWorkspaceWinOpenPositions), wndId)
                With form
                    ' The new form starts on the chosen account with its Update button disabled.
                    .ButtonUpdate.Enabled = False
                    .AccountManager.SelectedPerson = mSelectedAccount
                End With
                Main.mainForm.DisplayForm(form, wndId)
            Catch ex As Exception
                mMsgBox.ErrorMsg(ex)
            End Try
        End If

    End Sub

    ''' <summary>
    ''' Cleanup runs only if closing was not cancelled; the benchmark stats and the log line are
    ''' written even when cleanup throws.
    ''' </summary>
    Private Sub PTFormAccounts_FormClosing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.FormClosing
        If Not e.Cancel Then
            Try
                If mAccount IsNot Nothing Then
                    RemoveHandler mAccount.Update, AddressOf Account_OnUpdate
                End If

                ' Stops any pending catch-up refresh so the timer thread does not run UpdateRows
                ' during teardown.
                m_ProductUpdateTimer.Stop()

                AccountSelector.Dispose()

            Catch ex As Exception
                mMsgBox.ErrorMsg(ex)
            Finally
                'Called here because it is only used here and here is the best place to
                'be sure that it will be called upon shutdown of the application.
                ApplicationModel.LogBenchmarkerStats("PTFormAccounts.UpdateRows", m_updateRowsBM, LoggerConstants.LogLevel.Info, True)
                ApplicationModel.Logger.WriteToLog("PTFormAccounts_FormClosing_CleanUpDone", LoggerConstants.LogLevel.Info)
            End Try

        End If
    End Sub

    ''' <summary>
    ''' Handles the account's Update event with a full refresh that also makes the grid visible; it
    ''' is ignored once the form is closing or disposed.
    ''' </summary>
    Private Sub Account_OnUpdate(ByVal e As BridgeTraderInterfaces.accountUpdateEventArgs)
        If Me.IsHandleCreated AndAlso Not Me.IsDisposed And Not mClosing Then
            ' Example: reload reason R logs "PTFormAccounts_Account_OnUpdate(R)"; an empty reason
            ' adds nothing.
            Dim reloadReasonMsg = If(String.IsNullOrEmpty(e.ReloadReason), "", String.Format("({0})", e.ReloadReason))
            ApplicationModel.Logger.WriteToLog(String.Format("PTFormAccounts_Account_OnUpdate{0}", reloadReasonMsg), LoggerConstants.LogLevel.Info)

            Try
                SyncLock mLock
                    ' An event from the previous account can still arrive after a switch; its data
                    ' must not overwrite the new account's rows.
                    If mAccount.AccountNumber <> e.Account.AccountNumber Then
                        Exit Sub
                    End If
                End SyncLock

                ' UpdateRows turns the button back on in its Finally block.
                EnableUpdateButton(Me.ButtonUpdate, False)
                UpdateCursor(Cursors.WaitCursor)

                UpdateRows(False, False, True)
            Catch ex As Exception
                mMsgBox.DebugMsg(ex, "PTFormAccounts.AccountUpdate")
            Finally
                If mClosing = False Then
                    UpdateCursor(Cursors.Default)
                End If
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Answers True if any cached account holds the symbol; with no cache, after a switch or a
    ''' layout change, it answers False.
    ''' </summary>
    Protected Overrides Function HasSymbolForUpdate(ByVal Symbol As ISymbol) As Boolean

        SyncLock mLock
            If mBalances IsNot Nothing Then
                For Each bal As IBTAccountBalanceInfo In mBalances
                    Dim str As String = Symbol.SymbolLongName
                    If bal.ContainsProduct(str) Then
                        Return True
                    End If
                Next
            End If
        End SyncLock

        Return False
    End Function

    ''' <summary>
    ''' Records the priced symbol once and asks for a product refresh; under throttling the call
    ''' returns early and the symbol waits for the timer.
    ''' </summary>
    Protected Overrides Sub OnFormUpdatePriceCore(ByVal companyPrice As ICompanyPrices)
        Try
            'Throttle: if no account or updates throttled then return immediately
            SyncLock CType(m_updatedProductsSinceUpdate, ICollection).SyncRoot
                If Not m_updatedProductsSinceUpdate.Contains(companyPrice.Prices.SymbolLongName) Then
                    m_updatedProductsSinceUpdate.Add(companyPrice.Prices.SymbolLongName)
                End If
            End SyncLock

            UpdateRows(False, True, False)
        Catch ex As Exception
            mMsgBox.DebugMsg(ex, "")
        End Try
    End Sub

    ''' <summary>
    ''' Reloads the current account; on success the button stays disabled, and EnableUpdateButton in
    ''' UpdateRows' Finally is what turns it back on when Account_OnUpdate refreshes.
    ''' </summary>
    Private Sub ButtonUpdate_Click_SameAccount()
        Cursor = Cursors.WaitCursor
        Try
            ButtonUpdate.Enabled = False
            mAccount.Reload()
        Catch ex As Exception
            ButtonUpdate.Enabled = True
            mMsgBox.ErrorMsg(ex)
        Finally
            Cursor = Cursors.Default
        End Try
    End Sub

    Private Sub ButtonUpdate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonUpdate.Click
        UpdateAccountGrid(True)
    End Sub

    ''' <summary>
    ''' Reloads the current account when the selection still matches it, otherwise switches to the
    ''' validated selection and refreshes the grid from scratch.
    ''' </summary>
    Public Sub UpdateAccountGrid(ByVal forceBestFit As Boolean)
        Try
            EnableUpdateButton(Me.ButtonUpdate, False)

            If Not mAccount Is Nothing Then
                ' Same account means either the current account has a number and nothing is
                ' selected, or the selection equals it; forceBestFit is not used on this path.
                If ((Not String.IsNullOrEmpty(mAccount.AccountNumber) AndAlso (mAccountManager.SelectedPerson Is Nothing))) OrElse
                    (mAccount.AccountNumber = mAccountManager.SelectedPerson) Then
                    'We will now go and reload the same account
                    ButtonUpdate_Click_SameAccount()
                    Exit Sub
                End If
            End If

            ' 2023.05.09 Bug#6333, prevent Operator-Symbol-Name error if no account selected
            If Not AccountSelector.Validateperson(False) Then
                ' An invalid selection leaves the current account and the grid untouched.
                EnableUpdateButton(Me.ButtonUpdate, True)
                Exit Sub
            End If

            UpdateCursor(Cursors.WaitCursor)

            Dim account As BridgeTraderInterfaces.IBTAccount = main.ptApplication.bridgeTrader.Accounts.GetAccount(mAccountManager.SelectedPerson)
            SyncLock mLock
                ' The cache is cleared in the same lock as the swap, so product updates stop until
                ' the new account's balances are committed.
                mBalances = Nothing

                If mAccount IsNot Nothing Then
                    RemoveHandler mAccount.Update, AddressOf Account_OnUpdate
                End If
                mAccount = account
                AddHandler mAccount.Update, AddressOf Account_OnUpdate
            End SyncLock

            ' The old account's rows are removed first, so the full refresh does not merge them
            ' with the new account's rows.
            PTAccountGridView.DataClear(False)
            UpdateRows(forceBestFit, False, True)

        Catch ex As Exception
            mMsgBox.ErrorMsg(ex)
        Finally
            UpdateCursor(Cursors.Default)
        End Try
    End Sub

    ''' <summary>
    ''' Re-reads the control texts and refreshes with best fit, since translated headers change the
    ''' column widths.
    ''' </summary>
    Public Overrides Sub UpdateLanguage()
        Try
            EnableUpdateButton(Me.ButtonUpdate, False)
            UpdateCursor(Cursors.WaitCursor)

            LabelAcc.Text = mStrings.GetValue("lbl.account")

            ButtonUpdate.Text = mStrings.GetValue("button.update")
            MenuItemOpenPositions.Text = mStrings.GetValue("title.open.positions")

            MenuItemFormView.Text = mStrings.GetValue("menu.account.form.view")
            ' From the constructor this returns at once because mAccount is not yet assigned.
            UpdateRows(True, False, False)

        Catch ex As Exception
            mMsgBox.ErrorMsg(ex)
        Finally
            UpdateCursor(Cursors.Default)
        End Try
        MyBase.UpdateLanguage()
    End Sub

    Private Sub MenuItemFormView_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItemFormView.Click
        formView = True
    End Sub

    Private Sub CloseDockWindow()

        If Me.Tag IsNot Nothing AndAlso TypeOf Me.Tag Is FormSettings AndAlso CType(Me.Tag, FormSettings).AssociatedDockWindow IsNot Nothing Then

            ' The cancelled flag is cleared before the dock window is closed.
            CType(Me.Tag, FormSettings).IsFormCloseCancelled = False
            CType(Me.Tag, FormSettings).AssociatedDockWindow.Close()

            ApplicationModel.Logger.WriteToLog(String.Format("{0}.CloseDockWindow", Me.GetType().ToString), LoggerConstants.LogLevel.Info)
        End If
    End Sub


    ''' <summary>
    ''' Rebuilds the row context menu on every right-click, offering open positions and a switch to
    ''' whichever layout is not active.
    ''' </summary>
    Private Sub PTAccountGridView_ShowRowCellMenu(ByVal sender As Object, ByVal e As DevExpress.XtraGrid.Views.Grid.GridMenuEventArgs) Handles PTAccountGridView.ShowRowCellMenu
        Dim gv As PTGridDEBandedGridViewBase = CType(sender, PTGridDEBandedGridViewBase)
        'figure out selected row.
        Dim mia As Menu.MenuItemCollection = gv.ContextMenu.MenuItems
        ' Starting empty keeps items from earlier clicks from piling up.
        mia.Clear()
        Dim dr As DataRow = gv.GetDataRow(e.HitInfo.RowHandle)
        If Not dr Is Nothing Then

            ' In form view rows are fields, so the account is the current one; in grid view it is
            ' the clicked row's account.
            If formView Then
                mSelectedAccount = mAccount.AccountNumber
            Else
                mSelectedAccount = CStr(dr("col.account"))
            End If

            mia.Add(MenuItemOpenPositions)
            ' Form view is offered only when exactly one account is cached, matching UpdateRows,
            ' which leaves form view when there is more than one.
            If Not formView AndAlso Not mBalances Is Nothing AndAlso mBalances.Count = 1 Then
                mia.Add("-")
                mia.Add(MenuItemFormView)
            ElseIf formView Then
                mia.Add("-")
                ' A new grid-view item with its own handler is created on each right-click in form
                ' view.
                Dim mi As New MenuItem
                mi.Text = mStrings.GetValue("menu.account.grid.view")
                AddHandler mi.Click, AddressOf GridViewMenuItem_Click
                mia.Add(mi)
            End If
        End If
    End Sub

    ''' <summary>
    ''' The first full refresh, which also makes the grid visible.
    ''' </summary>
    Private Sub PTFormAccounts_Shown(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Shown
        UpdateRows(False, False, True)
    End Sub

End Class


End Namespace
