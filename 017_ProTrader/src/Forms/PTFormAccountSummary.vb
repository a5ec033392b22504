' Shows one account's per-product summary in a grid: buy and sell quantities and averages, net P&L
' and currency. The constructor subscribes to the current user's account. The Update event, the
' Shown event, workspace load and language changes all call UpdateRows, which rebuilds the grid
' from the account's spot summaries. Price ticks only refresh the net P&L cells, using a copy of
' the last published summary list. The Update button either asks the same account to reload, or
' moves the subscription to the newly selected account and rebuilds. mLock guards mAccount and
' mSpotSummary, which the update, price and button paths all read.
Imports System.ComponentModel

Imports ProTrader.Controls

Imports EvtaTro.ProTrader.Model.Interfaces

Imports DevExpress.Utils

Imports ProTrader.Base
Imports ProTrader.Utilities
Imports Models.Application
Imports Models.Application.ApplicationModel
Imports ProTrader.Workspace


Namespace Forms
Public Class PTFormAccountSummary

    '******************************************
    '* private definitions
    '******************************************


#Region "Benchmarkers"

    '---- benchmark objects
    Private m_updateRowsBM As IBenchmarker  ' benchmarks how long it takes to update the whole grid
    Private m_priceUpdateBM As IBenchmarker  ' benchmarks how long it takes to update the grid for pricing updates.

#End Region

    ''' <summary>
    ''' Taken from AccountSelector in DoOnCreate; its SelectedPerson is compared with
    ''' mAccount.AccountNumber to decide whether the Update button reloads or switches accounts.
    ''' </summary>
    Private mAccountManager As PTAccountSelectorManager


#Region "Local Accounts storage"
    ''' <summary>
    ''' Held whenever mAccount or mSpotSummary is read or replaced, so an account switch cannot
    ''' interleave with a summary snapshot or a price copy.
    ''' </summary>
    Private mLock As New Object
    ''' <summary>
    ''' The account whose Update event is handled. UpdateAccountGrid replaces it under mLock, and
    ''' the form removes its handler on closing.
    ''' </summary>
    Private mAccount As BridgeTraderInterfaces.IBTAccount
    ''' <summary>
    ''' The summary list last merged into the grid. UpdateRows sets it to Nothing while rebuilding
    ''' and publishes the new list only if the account did not change meanwhile. Price updates and
    ''' HasSymbolForUpdate do nothing while it is Nothing.
    ''' </summary>
    Private mSpotSummary As List(Of BridgeTraderInterfaces.IBTAccountProductSummary)
#End Region

#Region "Object Arrays"
    Private mRadioButtonClickParametersArray(1) As Object
    Private mComboSelectionParametersArray(1) As Object
    Private mPTGridBeforeSortParametersArray(1) As Object
#End Region

#Region "Variables for data loading"
    Private mPendingSymbolUpdateList As New List(Of String)
#End Region


    '*********************************************


#Region "Initialization Code"

    ''' <summary>
    ''' InitializeComponent must run before DoOnCreate, because DoOnCreate uses AccountSelector and
    ''' the grid. The account is then taken from the current user's ID, and its Update subscription
    ''' is the one FormClosing later removes.
    ''' </summary>
    Public Sub New(ByVal LoadedByWorkspace As Boolean, ByVal dockableWindow As Boolean)

        MyBase.New(LoadedByWorkspace, dockableWindow)

        InitializeComponent()

        DoOnCreate()

        mAccount = Main.Main.ptApplication.bridgeTrader.Accounts.GetAccount(PTUser.currentUser.ID)
        AddHandler mAccount.Update, AddressOf Account_OnUpdate

    End Sub

    ''' <summary>
    ''' Fills the grid on workspace load without forcing best fit; only the button path forces it.
    ''' </summary>
    Public Overrides Sub OnWorkspaceLoad()
        UpdateAccountGrid(False)
    End Sub

#End Region


    Public ReadOnly Property AccountManager() As PTAccountSelectorManager
        Get

            Return mAccountManager

        End Get

    End Property

    ''' <summary>
    ''' Defines eight columns. Account, product and currency together are the match key that
    ''' UpdateRows and price updates use in their bulkMatchUpdateData rows. The two average columns
    ''' pass "col.product" with ProductPriceString formatting. If mStrings is Nothing, no columns
    ''' are created.
    ''' </summary>
    Private Sub CreateGridColumns()

        If (mStrings Is Nothing) Then
            Return
        End If
        '-- definition for grid
        PTAccountSummaryGridView.CreateDataColumn("col.account", GetType(String), Nothing, HorzAlignment.Far, PTGridColumnType.Normal, PTGridFormatType.Normal, False, 0, FormatType.None, Nothing, -1, Nothing, Nothing, Nothing, Nothing)
        PTAccountSummaryGridView.CreateDataColumn("col.product", GetType(String), Nothing, HorzAlignment.Near, PTGridColumnType.Normal, PTGridFormatType.Normal, False, 1, FormatType.None, Nothing, -1, Nothing, Nothing, Nothing, Nothing)
        PTAccountSummaryGridView.CreateDataColumn("col.buy.quantity", GetType(Integer), Nothing, HorzAlignment.Far, PTGridColumnType.Normal, PTGridFormatType.Normal, False, 2, FormatType.None, Nothing, -1, Nothing, Nothing, Nothing, Nothing)
        PTAccountSummaryGridView.CreateDataColumn("col.average.buy", GetType(Decimal), Nothing, HorzAlignment.Far, PTGridColumnType.Normal, PTGridFormatType.ProductPriceString, False, 3, FormatType.None, Nothing, -1, Nothing, "col.product", Nothing, Nothing)
        PTAccountSummaryGridView.CreateDataColumn("col.sell.quantity", GetType(Integer), Nothing, HorzAlignment.Far, PTGridColumnType.Normal, PTGridFormatType.Normal, False, 4, FormatType.None, Nothing, -1, Nothing, Nothing, Nothing, Nothing)
        PTAccountSummaryGridView.CreateDataColumn("col.average.sell", GetType(Decimal), Nothing, HorzAlignment.Far, PTGridColumnType.Normal, PTGridFormatType.ProductPriceString, False, 5, FormatType.None, Nothing, -1, Nothing, "col.product", Nothing, Nothing)
        PTAccountSummaryGridView.CreateDataColumn("col.net.p.and.l", GetType(Decimal), Nothing, HorzAlignment.Far, PTGridColumnType.Normal, PTGridFormatType.NonPriceValueString, False, 6, FormatType.None, Nothing, -1, Nothing, Nothing, Nothing, Nothing)
        PTAccountSummaryGridView.CreateDataColumn("col.currency", GetType(String), Nothing, HorzAlignment.Near, PTGridColumnType.Normal, PTGridFormatType.Normal, False, 7, FormatType.None, Nothing, -1, Nothing, Nothing, Nothing, Nothing)
        PTAccountSummaryGridView.CreateLayout(DockStyle.Fill, WordWrap.NoWrap)
    End Sub

    ''' <summary>
    ''' Lays out the account label, selector and button left to right, using the label's left margin
    ''' as the gap. Example: LabelAcc.Left 8 and Width 50 put the selector at 66; a selector width
    ''' of 120 puts the button at 194.
    ''' </summary>
    Private Sub AdjustControlPositions()

        Dim mTabSpacing As Integer = LabelAcc.Left

        Dim mNewLabel As New Label
        mNewLabel.AutoSize = True

        AccountSelector.Left = LabelAcc.Left + LabelAcc.Width + mTabSpacing
        ButtonUpdate.Left = AccountSelector.Left + AccountSelector.Width + mTabSpacing

    End Sub

#Region "Update Rows"

    ''' <summary>
    ''' Builds one batch of grid changes and merges it in a single call. First come removal entries
    ''' for rows with no matching summary, then one keyed update for each summary. forceBestFit is
    ''' passed to MergeData.
    ''' </summary>
    Private Sub UpdateRows(ByVal forceBestFit As Boolean)
        Try

            Using CreateBenchmarkingSection(m_updateRowsBM, "all")
                Dim mUpdate As New List(Of PTGridDEView.bulkMatchUpdateData)
                Dim mSpotSummaryUpdate As List(Of BridgeTraderInterfaces.IBTAccountProductSummary)
                Dim mOriginalAccount As String
                Dim mSameAccount As Boolean

                ' With no account nothing is built, but Finally still re-enables the button.
                If (mAccount Is Nothing) Then
                    Return
                End If
                ' The snapshot and the account number are taken together so that a switch during
                ' the build can be detected at the end. Clearing mSpotSummary makes price updates
                ' skip while rows are rebuilt.
                SyncLock (mLock)
                    Using CreateBenchmarkingSection(m_updateRowsBM, "getspotsummaries")
                        mSpotSummaryUpdate = mAccount.SpotSummaries()
                    End Using
                    ' When the account returns no summaries, the previous mSpotSummary stays in
                    ' place and the grid is left unchanged.
                    If (mSpotSummaryUpdate Is Nothing) Then
                        Return
                    End If
                    mSpotSummary = Nothing
                    mOriginalAccount = mAccount.AccountNumber()
                End SyncLock
                Using CreateBenchmarkingSection(m_updateRowsBM, "checkforbadsummaryrows")
                    '---- firstly remove any products not on the list
                    Dim rows As ProTrader.Controls.PTGridTable
                    Using CreateBenchmarkingSection(m_updateRowsBM, "summarygriddatarows")
                        rows = PTAccountSummaryGridView.DataQueryRows("")
                    End Using
                    ' Each existing row is compared with every summary on account, product and
                    ' currency, so the cost grows as rows times summaries. A row with no match
                    ' gets a key-only entry, which marks it for removal.
                    For Each existingRow As ProTrader.Controls.PTGridRow In rows
                        Using CreateBenchmarkingSection(m_updateRowsBM, "checkexistingrows")
                            mSameAccount = False
                            For Each spotSummary As BridgeTraderInterfaces.IBTAccountProductSummary In mSpotSummaryUpdate
                                If (mClosing) Then
                                    Exit For
                                End If
                                Using CreateBenchmarkingSection(m_updateRowsBM, "checkforcategorymatch")
                                    If (existingRow("col.account").ToString = mAccount.AccountNumber) AndAlso (existingRow("col.product").ToString = spotSummary.Product) AndAlso (existingRow("col.currency").ToString = spotSummary.BaseCurrency) Then
                                        mSameAccount = True
                                        Exit For
                                    End If
                                End Using
                            Next
                            If (mSameAccount = False) Then
                                Using CreateBenchmarkingSection(m_updateRowsBM, "markfordeletion")
                                    Dim mRow As New PTGridRow
                                    mRow("col.account") = existingRow("col.account")
                                    mRow("col.product") = existingRow("col.product")
                                    mRow("col.currency") = existingRow("col.currency")
                                    mUpdate.Add(New PTGridDEView.bulkMatchUpdateData(mRow))
                                End Using
                            End If
                        End Using
                    Next
                End Using
                Using CreateBenchmarkingSection(m_updateRowsBM, "updatesummaries")
                    ' Every summary produces an entry keyed by account, product and currency, with
                    ' the full row from rowData. Existing rows are updated; MergeData handles rows
                    ' not yet in the grid.
                    For Each accSum As BridgeTraderInterfaces.IBTAccountProductSummary In mSpotSummaryUpdate
                        If (mClosing) Then
                            Exit For
                        End If
                        Using CreateBenchmarkingSection(m_updateRowsBM, "updatesummaryrow")
                            Dim mOldRow As New PTGridRow
                            Dim mNewRow As New PTGridRow
                            Using CreateBenchmarkingSection(m_updateRowsBM, "getrowdata")
                                mNewRow = rowData(accSum)
                            End Using
                            mOldRow("col.account") = mAccount.AccountNumber
                            mOldRow("col.product") = accSum.Product
                            mOldRow("col.currency") = accSum.BaseCurrency
                            mUpdate.Add(New PTGridDEView.bulkMatchUpdateData(mOldRow, mNewRow, mOldRow))
                        End Using
                    Next
                End Using
                ' The batch is merged only if mAccount still has the number recorded at the
                ' snapshot. If UpdateAccountGrid switched accounts in between, the batch is
                ' dropped and mSpotSummary stays Nothing until the next run.
                Dim mUpdateSpotSummary As Boolean = False
                SyncLock (mLock)
                    If (mAccount.AccountNumber = mOriginalAccount) Then
                        mSpotSummary = mSpotSummaryUpdate
                        mUpdateSpotSummary = True
                    End If
                End SyncLock
                If (mUpdateSpotSummary) Then
                    Using CreateBenchmarkingSection(m_updateRowsBM, "mergedata")
                        PTAccountSummaryGridView.MergeData(mUpdate, forceBestFit)
                    End Using
                End If

            End Using

        Catch ex As Exception
            ' Errors are logged under this key rather than shown to the user.
            mMsgBox.LogErrorMsg("ptformaccountsummary_updaterows", ex)
        Finally
            ' This runs on every exit, including the early Returns above. It re-enables the
            ' button after UpdateAccountGrid or ButtonUpdate_Click_SameAccount disables it, except
            ' when validation or the reload request fails, which re-enable it themselves.
            Me.EnableUpdateButton(ButtonUpdate, True)
        End Try
    End Sub

    ''' <summary>
    ''' A zero quantity blanks both that side's quantity and its average. Example: QuantityBuy 0 and
    ''' QuantitySell 5 leave the buy cells Nothing and fill sell quantity 5 with AverageSell. Net
    ''' P&amp;L is then added by rowPriceData.
    ''' </summary>
    Private Function rowData(ByVal accSum As BridgeTraderInterfaces.IBTAccountProductSummary) As PTGridRow

        Dim mRow As New PTGridRow

        If (accSum.QuantityBuy = 0) Then
            mRow("col.buy.quantity") = Nothing
            mRow("col.average.buy") = Nothing
        Else
            Using CreateBenchmarkingSection(m_updateRowsBM, "getrowdata-buyqty")
                mRow("col.buy.quantity") = accSum.QuantityBuy
            End Using
            Using CreateBenchmarkingSection(m_updateRowsBM, "getrowdata-avgbuypremium")
                mRow("col.average.buy") = accSum.AverageBuy
            End Using
        End If

        If (accSum.QuantitySell = 0) Then
            mRow("col.sell.quantity") = Nothing
            mRow("col.average.sell") = Nothing
        Else
            Using CreateBenchmarkingSection(m_updateRowsBM, "getrowdata-sellqty")
                mRow("col.sell.quantity") = accSum.QuantitySell
            End Using
            Using CreateBenchmarkingSection(m_updateRowsBM, "getrowdata-avgsellpremium")
                mRow("col.average.sell") = accSum.AverageSell
            End Using
        End If

        rowPriceData(mRow, accSum, m_updateRowsBM)

        Return mRow

    End Function

    ''' <summary>
    ''' Fills only the net P&amp;L cell, and is shared by full row builds and price ticks, each with
    ''' its own benchmarker. If NetPNL throws, the cell is set to Nothing and a debug message is
    ''' raised, so one bad product does not stop the batch.
    ''' </summary>
    Private Sub rowPriceData(ByRef data As PTGridRow, _
                             ByRef accSum As BridgeTraderInterfaces.IBTAccountProductSummary, _
                             ByVal bm As IBenchmarker)
        Using CreateBenchmarkingSection(bm, "getrowpricedata")
            Try
                data("col.net.p.and.l") = accSum.NetPNL
            Catch ex As Exception
                AppMsgBox.DebugMsg(ex, "UpdateRow (" & accSum.Product & ")")
                data("col.net.p.and.l") = Nothing
            End Try
        End Using
    End Sub

#End Region

    ''' <summary>
    ''' The selector must be initialized before its AccountManager is read. This runs before the
    ''' constructor assigns mAccount.
    ''' </summary>
    Private Sub DoOnCreate()

        InitializeAccountSelector(Me.AccountSelector, ToolTip)

        mAccountManager = AccountSelector.AccountManager

        CreateGridColumns()

        m_updateRowsBM = GetDebugBenchmarker()
        m_priceUpdateBM = GetDebugBenchmarker()

    End Sub

    Protected Overrides ReadOnly Property DefaultTitle() As String
        Get
            Return mStrings.GetValue("title.account.summary")
        End Get
    End Property

    ''' <summary>
    ''' Sets the localized texts, lays out the controls, then shows the filter panel, label and
    ''' button only when the selector is visible. With the label hidden, the button moves to the
    ''' label's old left position.
    ''' </summary>
    Protected Overrides Sub OnLoadCore()

        LabelAcc.Text = mStrings.GetValue("lbl.account")
        ButtonUpdate.Text = mStrings.GetValue("button.update")

        AdjustControlPositions()

        PanelFilter.Visible = AccountSelector.Visible
        LabelAcc.Visible = AccountSelector.Visible
        ButtonUpdate.Visible = AccountSelector.Visible
        If LabelAcc.Visible = False Then
            ButtonUpdate.Left = LabelAcc.Left
        End If

        MyBase.OnLoadCore()

    End Sub

    ''' <summary>
    ''' Base styling is applied first, and the grid then takes the workspace grid style.
    ''' </summary>
    Public Overrides Sub UpdateStyle()

        MyBase.UpdateStyle()

        PTAccountSummaryGridView.Style = Main.Main.workspace.styles.grid

    End Sub

    ''' <summary>
    ''' Unless the close is cancelled, removes the account handler and disposes the selector. The
    ''' benchmarker statistics and the clean-up log entry are written even when that fails.
    ''' </summary>
    Private Sub PTFormAccountSummary_FormClosing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.FormClosing
        If Not e.Cancel Then
            Try

                If (Not (mAccount Is Nothing)) Then
                    RemoveHandler mAccount.Update, AddressOf Account_OnUpdate
                End If
                AccountSelector.Dispose()

            Catch ex As Exception
                mMsgBox.ErrorMsg(ex)
            Finally
                ApplicationModel.LogBenchmarkerStats("PTFormAccountSummary.UpdateRows", m_updateRowsBM, EvtaTro.ProTrader.Model.Interfaces.LoggerConstants.LogLevel.Info, True)
                ApplicationModel.LogBenchmarkerStats("PTFormAccountSummary price update", m_priceUpdateBM, EvtaTro.ProTrader.Model.Interfaces.LoggerConstants.LogLevel.Info, True)
                ApplicationModel.Logger.WriteToLog("PTFormAccountSummary_FormClosing_CleanUpDone", EvtaTro.ProTrader.Model.Interfaces.LoggerConstants.LogLevel.Info)
            End Try
        End If

    End Sub

    ''' <summary>
    ''' Ignores events before the handle exists, after disposal, or while closing, because
    ''' UpdateRows touches the grid and the cursor.
    ''' </summary>
    Private Sub Account_OnUpdate(ByVal e As BridgeTraderInterfaces.accountUpdateEventArgs)
        If (Me.IsHandleCreated = False) Then
            Return
        End If

        If (Me.IsDisposed) Then
            Return
        End If

        If (mClosing) Then
            Return
        End If

        ' A ReloadReason of "manual" logs "PTFormAccountSummary_Account_OnUpdate(manual)"; an
        ' empty reason drops the parentheses.
        ApplicationModel.Logger.WriteToLog(String.Format("PTFormAccountSummary_Account_OnUpdate{0}", If(String.IsNullOrEmpty(e.ReloadReason), "", String.Format("({0})", e.ReloadReason))), EvtaTro.ProTrader.Model.Interfaces.LoggerConstants.LogLevel.Info)

        Try

            SyncLock (mLock)
                ' Events from an account other than the current mAccount are dropped, for example
                ' one raised just before a switch.
                If (mAccount.AccountNumber <> e.Account.AccountNumber) Then
                    Return
                End If
            End SyncLock

            ' The outer Finally always restores the cursor, whatever UpdateRows does.
            UpdateCursor(Cursors.WaitCursor)

            Try
                UpdateRows(False)
            Catch ex As Exception
                Me.UpdateCursor(Cursors.Default)
                mMsgBox.DebugMsg(ex, "PTFormAccountSummary.AccountUpdate")
            End Try

        Catch ex As Exception
            mMsgBox.DebugMsg(ex, "PTFormAccountSummary.AccountUpdate")
        Finally
            Me.UpdateCursor(Cursors.Default)
        End Try
    End Sub


    ''' <summary>
    ''' Returns True when any summary's Product equals the symbol's SymbolLongName. It returns False
    ''' while mSpotSummary is Nothing, so no price work is requested during a rebuild.
    ''' </summary>
    Protected Overrides Function HasSymbolForUpdate(ByVal Symbol As MibeVanPricesInterfaces.ISymbol) As Boolean
        '---- look at the current spot information to see if this symbol is being used.
        SyncLock (mLock)
            If mSpotSummary IsNot Nothing Then
                For Each summary As BridgeTraderInterfaces.IBTAccountProductSummary In mSpotSummary
                    If summary.Product = Symbol.SymbolLongName Then
                        Return True
                    End If
                Next
            End If
        End SyncLock

        Return False
    End Function

    ''' <summary>
    ''' Copies the summary list under mLock, then builds entries outside the lock. Each entry is
    ''' keyed by account, product and currency and carries only the net P&amp;L cell for summaries
    ''' whose product matches the priced symbol. The batch is merged without best fit.
    ''' </summary>
    Protected Overrides Sub OnFormUpdatePriceCore(ByVal companyPrice As MibeVanPricesInterfaces.ICompanyPrices)

        Using CreateBenchmarkingSection(m_priceUpdateBM, "all")
            Dim mSpotSummaries As New List(Of BridgeTraderInterfaces.IBTAccountProductSummary)  ' We need to work on copies for thread safety so copy the relevant ctcy data here.

            SyncLock (mLock)
                ' With no published summaries, nothing is merged.
                If (mSpotSummary Is Nothing) OrElse (mSpotSummary.Count = 0) Then
                    Return
                End If

                mSpotSummaries.AddRange(mSpotSummary.ToArray())
            End SyncLock

            Dim mUpdate As New List(Of PTGridDEView.bulkMatchUpdateData)

            For Each summaryItem As BridgeTraderInterfaces.IBTAccountProductSummary In mSpotSummaries
                If summaryItem.Product = companyPrice.Symbol.SymbolLongName Then
                    Using CreateBenchmarkingSection(m_priceUpdateBM, "updatesummaryprice")
                        Dim mData As New PTGridRow
                        Dim mPriceRow As New PTGridRow
                        mData("col.account") = mAccount.AccountNumber
                        mData("col.product") = summaryItem.Product
                        mData("col.currency") = summaryItem.BaseCurrency
                        rowPriceData(mPriceRow, summaryItem, m_priceUpdateBM)
                        mUpdate.Add(New PTGridDEView.bulkMatchUpdateData(mData, mPriceRow, False))
                    End Using
                End If
            Next
            ' MergeData is called even when no summary matched and the list is empty.
            Using CreateBenchmarkingSection(m_priceUpdateBM, "mergedata")
                PTAccountSummaryGridView.MergeData(mUpdate, False)
            End Using
        End Using
    End Sub


    ''' <summary>
    ''' Asks the account to reload without touching the grid. The button stays disabled until
    ''' UpdateRows runs again, or is enabled at once if the reload request fails.
    ''' </summary>
    Private Sub ButtonUpdate_Click_SameAccount()
        Try
            ButtonUpdate.Enabled = False
            ' A successful reload is expected to raise Update, which reaches UpdateRows through
            ' Account_OnUpdate and re-enables the button there.
            mAccount.Reload()
        Catch ex As Exception
            Me.EnableUpdateButton(ButtonUpdate, True)
            mMsgBox.ErrorMsg(ex)
        Finally
            Me.Cursor = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' A manual refresh forces best fit, unlike the automatic update paths.
    ''' </summary>
    Private Sub ButtonUpdate_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButtonUpdate.Click
        UpdateAccountGrid(True)
    End Sub

    ''' <summary>
    ''' Disables the button, then takes one of three paths. A hidden selector reloads. A failed
    ''' validation re-enables the button and stops. A selected account equal to mAccount reloads.
    ''' Otherwise it switches accounts. Example: with mAccount "A1", selecting "A1" only reloads,
    ''' while selecting "B2" moves the subscription, clears the grid and rebuilds it.
    ''' </summary>
    Private Sub UpdateAccountGrid(ByVal forceBestFit As Boolean)
        Try

            Me.EnableUpdateButton(ButtonUpdate, False)

            '----
            If AccountSelector.Visible = False Then
                '---- just an inhouse product.
                ButtonUpdate_Click_SameAccount()
                Return
            End If

            If Not AccountSelector.Validateperson(False) Then
                Me.EnableUpdateButton(ButtonUpdate, True)
                Return
            End If

            '---- check if the account has changed
            ButtonUpdate.Enabled = False

            If mAccount IsNot Nothing Then
                If (AccountSelector.Visible = False) OrElse (mAccount.AccountNumber = mAccountManager.SelectedPerson) Then
                    ButtonUpdate_Click_SameAccount()
                    Return
                End If
            End If

            UpdateCursor(Cursors.WaitCursor)

            '---- the account has changed so re-load the result
            SyncLock (mLock)
                ' The old handler is removed and the new one added under mLock. That way
                ' Account_OnUpdate's account check and UpdateRows' snapshot see either the old
                ' account or the new one, and only one subscription exists at a time.
                Dim mOldAccount As BridgeTraderInterfaces.IBTAccount = Main.Main.ptApplication.bridgeTrader.Accounts.GetAccount(mAccountManager.SelectedPerson)
                If mAccount IsNot Nothing Then
                    RemoveHandler mAccount.Update, AddressOf Account_OnUpdate
                End If
                mAccount = mOldAccount
                AddHandler mAccount.Update, AddressOf Account_OnUpdate
            End SyncLock

            '---- notify the grid.
            PTAccountSummaryGridView.DataClear(False)
            ' The grid was cleared just before, so every row comes from the new account's
            ' summaries. UpdateRows' Finally re-enables the button.
            UpdateRows(forceBestFit)

        Catch ex As Exception
            mMsgBox.ErrorMsg(ex)
        Finally
            ' Only the cursor is reset here; re-enabling the button is left to UpdateRows or the
            ' reload path.
            Me.UpdateCursor(Cursors.Default)
        End Try
    End Sub

    ''' <summary>
    ''' Relabels the controls and rebuilds every row with best fit. The base UpdateLanguage runs
    ''' afterwards even if the rebuild fails.
    ''' </summary>
    Public Overrides Sub UpdateLanguage()
        Try
            UpdateCursor(Cursors.WaitCursor)

            LabelAcc.Text = mStrings.GetValue("lbl.account")
            ButtonUpdate.Text = mStrings.GetValue("button.update")

            '---- just update all the rows. This will be quick
            UpdateRows(True)

        Catch ex As Exception
            mMsgBox.DebugMsg(ex, "PTFormAccountSummary.UpdateLanguage")
        Finally
            UpdateCursor(Cursors.Default)
        End Try

        MyBase.UpdateLanguage()
    End Sub


    ''' <summary>
    ''' Acts only when Tag is a FormSettings with an associated dock window. It clears the cancelled
    ''' flag before closing that window, then logs the close. Otherwise it does nothing.
    ''' </summary>
    Private Sub CloseDockWindow()
        If (Me.Tag IsNot Nothing) AndAlso (TypeOf Me.Tag Is FormSettings) AndAlso (CType(Me.Tag, FormSettings).AssociatedDockWindow IsNot Nothing) Then
            CType(Me.Tag, FormSettings).IsFormCloseCancelled = False
            CType(Me.Tag, FormSettings).AssociatedDockWindow.Close()
            ApplicationModel.Logger.WriteToLog(Me.GetType().ToString() & ".CloseDockWindow", EvtaTro.ProTrader.Model.Interfaces.LoggerConstants.LogLevel.Info)
        End If
    End Sub

    ''' <summary>
    ''' Fills the grid when the form is first shown, without forcing best fit.
    ''' </summary>
    Private Sub PTFormAccountSummary_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
        UpdateRows(False)

    End Sub

End Class
End Namespace
