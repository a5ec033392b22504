' Shows liquidity-provider routing settings and product settings in one filterable grid, either as
' every stored row or as the value that applies to one selected account. InitializeTheRows drives
' each refresh: it reads the provider table and configuration rows from the remoting client, fills
' both filter combos, and merges the built rows into the grid. The filter fields, the
' m_initializing flag and the provider table are shared between that method, the combo handlers
' and getUpdateData. Grid columns must exist before any refresh. Refreshes are triggered by load,
' language change, filter changes, the update button and two application configuration events.
Imports Models
Imports DevExpress.XtraGrid.Views.Base
Imports BridgeTraderInterfaces
Imports ProTrader.Controls
Imports EvtaTro.ProTrader.Model.Interfaces

Namespace Forms
Public Class PTFormConfiguration
    Inherits PTForm

    ''' <summary>
    ''' Supplies the selected office and person for the per-account view; captured from the account
    ''' selector in DoOnCreate.
    ''' </summary>
    Private m_accountManager As Utilities.PTAccountSelectorManager

    ''' <summary>
    ''' Chains to the overload with Integer.MinValue, which means no provider is preselected.
    ''' </summary>
    Public Sub New(ByVal LoadedByWorkspace As Boolean, ByVal dockableWindow As Boolean)
        Me.New(LoadedByWorkspace, dockableWindow, Integer.MinValue)
    End Sub

    ''' <summary>
    ''' lpID is stored before InitializeComponent so that the first refresh can preselect that
    ''' provider's classification.
    ''' </summary>
    Public Sub New(ByVal LoadedByWorkspace As Boolean, ByVal dockableWindow As Boolean, ByVal lpID As Integer)
        MyBase.New(LoadedByWorkspace, dockableWindow)
        m_initializingLPID = lpID

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        DoOnCreate()
    End Sub

    Public Sub New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        DoOnCreate()
    End Sub

    Protected Overrides ReadOnly Property DefaultTitle() As String
        Get
            Return mStrings.GetValue("title.configurations")
        End Get
    End Property

    Public Overrides Sub UpdateStyle()
        MyBase.UpdateStyle()
        ' Re-applies the workspace grid style after the base style update, since the grid carries
        ' its own style.
        PtGridView.Style = Main.Main.workspace.styles.grid
    End Sub
    ''' <summary>
    ''' Stays False until the columns exist; rdoViewAll_CheckedChanged checks it so that a radio
    ''' change before setup does not refresh an empty layout.
    ''' </summary>
    Private m_gridColumnsCreated As Boolean = False
    ''' <summary>
    ''' Does nothing when the string table is not yet available, which leaves m_gridColumnsCreated
    ''' False. The hidden columns (ix, tag, key, tooltip and the provider struct) carry data for
    ''' sorting, drawing and tooltips, and the visible columns are keyed by string-table names.
    ''' </summary>
    Private Sub CreateGridColumns()
        If mStrings Is Nothing Then Return
        PtGridView.OptionsFilter.AllowFilterEditor = True
        PtGridView.CreateDataColumn("ix", GetType(System.Int32), Nothing, DevExpress.Utils.HorzAlignment.Far, ptGridColumnType.NotShownInGrid, ptGridFormatType.Normal, False, -1, DevExpress.Utils.FormatType.None, Nothing, -1, Nothing, Nothing, Nothing, Nothing)
        PtGridView.CreateDataColumn("tag", GetType(System.String), Nothing, DevExpress.Utils.HorzAlignment.Far, ptGridColumnType.NotShownInGrid, ptGridFormatType.Normal, False, -1, DevExpress.Utils.FormatType.None, Nothing, -1, Nothing, Nothing, Nothing, Nothing)
        PtGridView.CreateDataColumn("key", GetType(System.String), Nothing, DevExpress.Utils.HorzAlignment.Far, ptGridColumnType.NotShownInGrid, ptGridFormatType.Normal, False, -1, DevExpress.Utils.FormatType.None, Nothing, -1, Nothing, Nothing, Nothing, Nothing)
        PtGridView.CreateDataColumn("col.cfg.classification", GetType(System.String), Nothing, DevExpress.Utils.HorzAlignment.Center, ptGridColumnType.Normal, ptGridFormatType.Normal, False, -1, DevExpress.Utils.FormatType.None, Nothing, -1, Nothing, Nothing, Nothing, Nothing)
        PtGridView.CreateDataColumn("col.cfg.level", GetType(System.String), Nothing, DevExpress.Utils.HorzAlignment.Center, ptGridColumnType.Normal, ptGridFormatType.Normal, False, -1, DevExpress.Utils.FormatType.None, Nothing, -1, Nothing, Nothing, Nothing, Nothing)
        PtGridView.CreateDataColumn("lbl.symbol.titlecase", GetType(System.String), Nothing, DevExpress.Utils.HorzAlignment.Center, ptGridColumnType.Normal, ptGridFormatType.Normal, False, -1, DevExpress.Utils.FormatType.None, Nothing, -1, Nothing, Nothing, Nothing, Nothing)
        PtGridView.CreateDataColumn("col.cfg.configuration", GetType(System.String), Nothing, DevExpress.Utils.HorzAlignment.Center, ptGridColumnType.Normal, ptGridFormatType.Normal, False, -1, DevExpress.Utils.FormatType.None, Nothing, -1, Nothing, Nothing, Nothing, Nothing)
        PtGridView.CreateDataColumn("col.cfg.value", GetType(System.String), Nothing, DevExpress.Utils.HorzAlignment.Center, ptGridColumnType.Normal, ptGridFormatType.Normal, False, -1, DevExpress.Utils.FormatType.None, Nothing, -1, Nothing, Nothing, Nothing, Nothing)
        PtGridView.CreateDataColumn("ConfigValueTooltip", GetType(System.String), Nothing, DevExpress.Utils.HorzAlignment.Far, ptGridColumnType.NotShownInGrid, ptGridFormatType.Normal, False, -1, DevExpress.Utils.FormatType.None, Nothing, -1, Nothing, Nothing, Nothing, Nothing)
        PtGridView.CreateDataColumn("lpRowStruct", GetType(lpRowStruct), Nothing, DevExpress.Utils.HorzAlignment.Far, ptGridColumnType.NotShownInGrid, ptGridFormatType.Normal, False, -1, DevExpress.Utils.FormatType.None, Nothing, -1, Nothing, Nothing, Nothing, Nothing)
        PtGridView.CreateLayout(DockStyle.Fill, DevExpress.Utils.WordWrap.NoWrap)
        m_gridColumnsCreated = True
    End Sub


    Private Sub AdjustControlPositions()
        Dim Label3 As New System.Windows.Forms.Label
        Label3.AutoSize = True
    End Sub

    Private Sub InitCboClass(sl As SortedList(Of String, PTListItem(Of String)))
        InitComboBox(Me.cboClassifications, sl)
    End Sub


    Private Sub InitCboCategories(sl As SortedList(Of String, PTListItem(Of String)))
        InitComboBox(Me.cboCategories, sl)
    End Sub

    ''' <summary>
    ''' Builds the combo contents with an ALL entry first, followed by the sorted list's values in
    ''' key order. It reselects the current filter for that combo. Example: keys LP3 and LP7 with
    ''' filter LP7 give ALL, LP3, LP7, so index 2 is selected. A filter of ALL gives index 0, and a
    ''' filter whose key is no longer present gives -1.
    ''' </summary>
    Private Sub InitComboBox(ByVal combo As ComboBox, ByVal list As SortedList(Of String, PTListItem(Of String)))
        Dim selCurrency As String = ""
        If combo Is cboCategories Then selCurrency = m_filterConfigName
        If combo Is cboClassifications Then selCurrency = m_filterClassification

        Dim selIndex As Integer = -1
        If selCurrency = "ALL" Then selIndex = 0
        Dim currencyList As New List(Of PTListItem(Of String))
        currencyList.Add(New PTListItem(Of String)("ALL", mStrings.GetValue("label.all.uppercase")))

        For Each li In list
            currencyList.Add(li.Value)
            If li.Key = selCurrency Then selIndex = currencyList.Count - 1
        Next

        PTListItem(Of String).SetControl(combo, currencyList, selIndex)
    End Sub


    ''' <summary>
    ''' Has ByRef outputs so it can be marshalled through dlgGetSelectedAccount. An office of All or
    ''' * is mapped to 1. The account falls back to the office number unless a single person is
    ''' chosen.
    ''' </summary>
    Private Sub GetSelectedAccount(ByRef office_number As String, ByRef account_number As String)
        office_number = m_accountManager.SelectedOffice
        If (office_number = "All" Or office_number = "*") Then
            office_number = "1"
        End If
        account_number = office_number
        If Not m_accountManager.AllPersonsSelected Then account_number = m_accountManager.SelectedPerson
    End Sub

    ''' <summary>
    ''' Builds a display name in the form provider name, localized transaction-type text, then LP
    ''' inside brackets.
    ''' </summary>
    Private Function getLPClassificationName(lpRow As lpRowStruct) As String
        Return lpRow.lpName & " (" & mStrings.GetValue(Main.Main.ptApplication.getLPTxnTypeString(lpRow.txnType)) & " LP)"
    End Function

    ''' <summary>
    ''' A non-null ex is wrapped and thrown at once, so the Catch below logs it and the grid stays
    ''' cleared. m_initializing is set for the whole run and reset in Finally, which keeps the combo
    ''' handlers from starting a nested refresh while the combos are repopulated.
    ''' </summary>
    Private Sub InitializeTheRows(ex As Exception)
        Try
            m_initializing = True
            PtGridView.DataClear(False)
            If ex IsNot Nothing Then
                Throw New Exception("InitializeTheRows() init exception: " & ex.Message, ex)
            End If


            ' Holds one PRODUCT1 entry whose value is a product tag string, plus one entry per
            ' provider under the key LP followed by its ID. Each entry becomes one classification.
            Dim htFilterTypes As New Dictionary(Of String, Object)
            Dim rowCount As Integer = 0
            htFilterTypes("PRODUCT1") = "BEST_PRICE_OPTION_FEEDS"
            m_hashLP_byLPID = Main.Main.ptApplication.BTRemotingClient.LiquidityProviders()
            Dim lpRow As lpRowStruct
            For Each lpKeyVal As DictionaryEntry In m_hashLP_byLPID
                lpRow = CType(lpKeyVal.Value, lpRowStruct)
                Dim key As String = "LP" & lpRow.lpID

                htFilterTypes(key) = lpRow
                ' A provider ID passed to the constructor selects that provider's classification
                ' once. The ID is then reset so that later refreshes keep the user's choice.
                If m_initializingLPID = lpRow.lpID Then m_filterClassification = key
            Next
            If m_initializingLPID > Integer.MinValue Then
                m_initializingLPID = Integer.MinValue
            End If

            Dim office_number As String = ""
            Dim account_number As String = ""
            ' When called off the UI thread, the account is read through Invoke. The ByRef results
            ' come back in the argument array and are read from it afterwards.
            If TopLevelControl IsNot Nothing AndAlso TopLevelControl.InvokeRequired Then
                Dim accountArgs As Object() = {office_number, account_number}
                TopLevelControl.Invoke(New dlgGetSelectedAccount(AddressOf GetSelectedAccount), accountArgs)
                office_number = CStr(accountArgs(0))
                account_number = CStr(accountArgs(1))
            Else
                GetSelectedAccount(office_number, account_number)
            End If

            Dim configNames As New SortedList(Of String, PTListItem(Of String))
            Dim ClassificationName As New SortedList(Of String, PTListItem(Of String))
            Dim updateRows As New List(Of PTGridDEView.bulkMatchUpdateData)
            ' A classification item is registered for every entry before filtering, so the
            ' classification combo always lists every provider and product setting. Configuration
            ' rows are fetched only for the classifications that pass the filter.
            For Each rec As KeyValuePair(Of String, Object) In htFilterTypes
                Dim tag As String
                Dim ClassificationDisplayName As String
                Dim classificationLookupName As String
                Dim isProductSetting As Boolean = False
                If rec.Key.StartsWith("LP") Then
                    Dim lpRowItem = CType(rec.Value, lpRowStruct)
                    tag = lpRowItem.lpID.ToString
                    classificationLookupName = rec.Key
                    ClassificationDisplayName = getLPClassificationName(lpRowItem)
                    isProductSetting = False
                Else
                    tag = rec.Value.ToString
                    classificationLookupName = "Product Setting"
                    ClassificationDisplayName = mStrings.GetValue("lbl.product.setting")
                    isProductSetting = True
                End If

                Dim ConfigListItem As PTListItem(Of String) = Nothing
                If Not ClassificationName.TryGetValue(classificationLookupName, ConfigListItem) Then
                    ConfigListItem = New PTListItem(Of String)(classificationLookupName, ClassificationDisplayName)
                    ClassificationName.Add(classificationLookupName, ConfigListItem)
                End If

                If (m_filterClassification = "ALL" Or m_filterClassification = classificationLookupName) Then

                    Dim configRows = Main.Main.ptApplication.BTRemotingClient.GetConfigRows(tag)

                    Dim cfgNames As New HashSet(Of String)

                    For Each configRow As CConfiguration.CConfigurationRow In configRows
                        ' Product settings keep every row. Provider classifications keep only rows
                        ' whose category contains ROUTE.
                        If isProductSetting OrElse configRow.category.Contains("ROUTE") Then
                            Dim cfgDupeItem As String = configRow.symbol & "-" & configRow.category & "-" & configRow.tag
                            'effective per account search
                            Dim colValue As String = Nothing
                            Dim colLevel As String = Nothing
                            Dim addConfig As Boolean = True
                            ' In the per-account view, only the first row for each symbol,
                            ' category and tag combination is resolved to the account's effective
                            ' value. ROUTE_ENABLED defaults to DISABLED and other categories
                            ' default to 0. A Nothing result drops the row, and later duplicates
                            ' are dropped. In the view-all view, every row is kept with its own
                            ' value and level.
                            If rdoViewPer.Checked And Not cfgNames.Contains(cfgDupeItem) Then
                                Dim defaultValue As String
                                If configRow.category = "ROUTE_ENABLED" Then
                                    defaultValue = "DISABLED"
                                Else
                                    defaultValue = "0"
                                End If
                                ' CInt throws on a non-numeric account number, and the outer Catch
                                ' logs that exception.
                                colValue = Main.Main.ptApplication.BTRemotingClient.Configuration().GetConfigurationDisplay(CInt(account_number), configRow.symbol, configRow.category, configRow.tag, defaultValue)
                                If colValue Is Nothing Then
                                    addConfig = False
                                End If
                                colLevel = account_number
                            ElseIf rdoViewPer.Checked Then
                                addConfig = False
                            End If

                            cfgNames.Add(cfgDupeItem)

                            If addConfig Then
                                Dim configName As String
                                ' Product settings are named by their tag and provider rows by
                                ' their category. The name feeds both the configuration combo and
                                ' the grid column.
                                If isProductSetting Then
                                    configName = configRow.tag
                                Else
                                    configName = configRow.category
                                End If

                                ' Names containing BTLP are left out of both the configuration
                                ' combo and the grid.
                                If Not configName.Contains("BTLP") Then
                                    If Not configNames.ContainsKey(configName) Then
                                        configNames.Add(configName, New PTListItem(Of String)(configName, configName))
                                    End If

                                    ' The configuration combo collects names from every
                                    ' classification that passes the filter, even when the
                                    ' configuration filter then hides the row. rowCount numbers
                                    ' the kept rows 0, 1, 2 and so on as their ix.
                                    If m_filterConfigName = "ALL" Or m_filterConfigName = configName Then
                                        Dim row As New PTGridRow
                                        row.Item("ix") = rowCount
                                        Dim updateRow As PTGridRow = getUpdateData(rowCount, configRow, ConfigListItem, configName, colValue, colLevel)
                                        updateRows.Add(New PTGridDEView.bulkMatchUpdateData(row, updateRow, True))
                                        rowCount += 1
                                    End If
                                End If
                            End If
                        End If
                    Next
                End If

            Next

            ' The combos are filled on the UI thread before the grid merge. Filling them changes
            ' the selection, which is ignored while m_initializing is True.
            If TopLevelControl IsNot Nothing AndAlso TopLevelControl.InvokeRequired Then
                TopLevelControl.Invoke(New dlgInitCbo(AddressOf InitCboClass), ClassificationName)
                TopLevelControl.Invoke(New dlgInitCbo(AddressOf InitCboCategories), configNames)
            Else
                InitCboClass(ClassificationName)
                InitCboCategories(configNames)
            End If
            PtGridView.MergeData(updateRows, True)
            ' The grid is sorted by classification key, then configuration name, then level, then
            ' symbol.
            PtGridView.SetSort(New Dictionary(Of String, String) From {
                               {"key", "ASC"},
                               {"col.cfg.configuration", "ASC"},
                               {"col.cfg.level", "ASC"},
                               {"lbl.symbol.titlecase", "ASC"}})
        Catch rowsEx As Exception
            mMsgBox.LogErrorMsg("InitializeTheRows error", rowsEx)
        Finally
            m_initializing = False
        End Try
    End Sub

    ''' <summary>
    ''' Styles only ROUTE_ENABLED rows. Values without "enable", or containing "disable", are gray
    ''' italic; for example, "DISABLED" lowercased does not contain "enable". Enabled values are
    ''' gray italic when the provider's dealer flag is 0, red bold when service is not ready, and
    ''' green otherwise.
    ''' </summary>
    Private Sub PtGridView_CustomDrawCell(sender As Object, e As DevExpress.XtraGrid.Views.Base.RowCellCustomDrawEventArgs) Handles PtGridView.CustomDrawCell
        Dim currentRow As DataRow = PtGridView.GetDataRow(e.RowHandle)
        Dim lpRow As lpRowStruct = CType(currentRow("lpRowStruct"), lpRowStruct)
        If currentRow("col.cfg.configuration").ToString = "ROUTE_ENABLED" Then
            If Not currentRow("col.cfg.value").ToString.ToLower.Contains("enable") Or
               currentRow("col.cfg.value").ToString.ToLower.Contains("disable") Then
                e.Appearance.ForeColor = Color.Gray
                e.Appearance.Font = e.Cache.GetFont(e.Appearance.Font, FontStyle.Italic)
            ElseIf lpRow.dealerEnabled = 0 Then
                e.Appearance.ForeColor = Color.Gray
                e.Appearance.Font = e.Cache.GetFont(e.Appearance.Font, FontStyle.Italic)
            ElseIf lpRow.serviceReady = 0 Then
                e.Appearance.ForeColor = Color.Red
                e.Appearance.Font = e.Cache.GetFont(e.Appearance.Font, FontStyle.Bold)
            Else
                e.Appearance.ForeColor = Color.Green
                e.Appearance.Font = e.Cache.GetFont(e.Appearance.Font, FontStyle.Regular)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Builds the cell values for one grid row. overrideValue and overrideLevel come from the
    ''' per-account lookup; when they are Nothing, the row's own display value and person number are
    ''' used.
    ''' </summary>
    Private Function getUpdateData(ix As Integer, ByRef cfgRow As CConfiguration.CConfigurationRow, ClassificationItem As PTListItem(Of String), ConfigurationName As String, overrideValue As String, overrideLevel As String) As PTGridRow
        Dim row As New PTGridRow
        Dim lpID As Integer
        Dim lpRow As New lpRowStruct
        ' The tag is read as a provider ID. When the tag is not numeric, the exception is
        ' swallowed and lpRow keeps its freshly constructed value, which is the case for
        ' product-setting tags.
        Try
            lpID = CType(cfgRow.tag, Integer)
            lpRow = CType(m_hashLP_byLPID.Item(lpID), lpRowStruct)
        Catch ex As Exception

        End Try

        Dim configValueTooltip As String = ""
        ' Only ROUTE_ENABLED rows get a tooltip. It shows the classification, then the connection
        ' status (down when serviceReady is 0, otherwise up), then the route status (off when
        ' dealerEnabled is 0, otherwise on).
        If ConfigurationName = "ROUTE_ENABLED" Then
            configValueTooltip = ClassificationItem.display & "  " & mStrings.GetValue("col.lp.connection.status") & ": "
            If lpRow.serviceReady = 0 Then
                configValueTooltip &= mStrings.GetValue("status.lp.down")
            Else
                configValueTooltip &= mStrings.GetValue("status.lp.up")
            End If
            configValueTooltip &= "  " & mStrings.GetValue("col.lp.route.status") & ": "
            If lpRow.dealerEnabled = 0 Then
                configValueTooltip &= mStrings.GetValue("status.lp.off")
            Else
                configValueTooltip &= mStrings.GetValue("status.lp.on")
            End If
        End If
        row.Item("ix") = ix
        row.Item("configValueTooltip") = configValueTooltip
        row.Item("tag") = cfgRow.tag
        row.Item("key") = ClassificationItem.value
        row.Item("lpRowStruct") = lpRow
        row.Item("col.cfg.classification") = ClassificationItem.display

        If overrideLevel Is Nothing Then
            row.Item("col.cfg.level") = cfgRow.personNumber.ToString
        Else
            row.Item("col.cfg.level") = overrideLevel
        End If

        ' The symbol cell is filled from symbolName only when the row has a symbol; otherwise it
        ' stays unset.
        If cfgRow.symbol IsNot Nothing Then
            row.Item("lbl.symbol.titlecase") = cfgRow.symbolName
        End If
        row.Item("col.cfg.configuration") = ConfigurationName
        If overrideValue Is Nothing Then
            row.Item("col.cfg.value") = cfgRow.displayConfigValue
        Else
            row.Item("col.cfg.value") = overrideValue
        End If
        Return row
    End Function

    ''' <summary>
    ''' Columns are created before the account selector and event hookups, so any event-driven
    ''' refresh finds the layout in place. Both configuration-update events share one refresh
    ''' handler.
    ''' </summary>
    Private Sub DoOnCreate()
        CreateGridColumns()
        InitializeAccountSelector(AccountSelector, ToolTip)
        m_accountManager = AccountSelector.AccountManager
        AddHandler Main.Main.ptApplication.OnLPConfigurationUpdate, AddressOf OnUpdate
        AddHandler Main.Main.ptApplication.OnConfigurationUpdate, AddressOf OnUpdate
    End Sub

    Protected Overrides Sub OnLoadCore()
        AdjustControlPositions()
        InitializeTheRows(Nothing)
    End Sub

    ''' <summary>
    ''' Relabels the controls, then rebuilds the rows so that localized classification names and
    ''' combo entries follow the new language. Errors are only debug-logged, and the cursor is
    ''' always restored.
    ''' </summary>
    Public Overrides Sub UpdateLanguage()
        Try
            UpdateCursor(Cursors.WaitCursor)

            btnUpdatePersonView.Text = mStrings.GetValue("button.update")
            Label1.Text = mStrings.GetValue("lbl.filter.by.classification")
            Label2.Text = mStrings.GetValue("lbl.filter.by.configuration")
            rdoViewAll.Text = mStrings.GetValue("lbl.view.all.configs")
            rdoViewPer.Text = mStrings.GetValue("lbl.view.for.account")

            'Grid title info
            InitializeTheRows(Nothing)

        Catch ex As Exception
            mMsgBox.DebugMsg(ex, "PTFormConfiguration.UpdateLanguage")
        Finally
            UpdateCursor(Cursors.Default)
        End Try
        MyBase.UpdateLanguage()
    End Sub


    Private Sub CloseDockWindow()
        'This controls a bug in Telerik. If you try to close a floating docked window, Telerik
        'cancels the close event and then raises it again. But, if you attempt this on an MDI child
        'form (Telerik bug), the OnClosingCheck never fires because the form never sees the close flow request.
        If Me.Tag IsNot Nothing AndAlso TypeOf Me.Tag Is FormSettings AndAlso CType(Me.Tag, FormSettings).AssociatedDockWindow IsNot Nothing Then
            CType(Me.Tag, FormSettings).IsFormCloseCancelled = False 'setting this false allows closure to continue
            CType(Me.Tag, FormSettings).AssociatedDockWindow.Close()
            Models.Application.ApplicationModel.Logger.WriteToLog(Me.GetType.ToString() & ".CloseDockWindow", LoggerConstants.LogLevel.Info)
        End If
    End Sub
    ''' <summary>
    ''' Filter values that match combo item values; ALL means no filtering. They are kept across
    ''' refreshes so that InitComboBox can reselect them.
    ''' </summary>
    Private m_filterConfigName As String = "ALL"
    Private m_filterClassification As String = "ALL"

    ''' <summary>
    ''' Integer.MinValue means no provider is waiting to be preselected.
    ''' </summary>
    Private m_initializingLPID As Integer = Integer.MinValue

    ''' <summary>
    ''' Maps provider ID to its lpRowStruct; it is refilled on every refresh and read by
    ''' getUpdateData.
    ''' </summary>
    Private m_hashLP_byLPID As Hashtable

    ''' <summary>
    ''' True only while InitializeTheRows runs; the combo handlers check it to ignore selection
    ''' changes made during repopulation.
    ''' </summary>
    Private m_initializing As Boolean = False
    Private Sub cboLP_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboClassifications.SelectedIndexChanged
        ' A new classification filter is stored and triggers a full refresh, which also rebuilds
        ' the configuration combo for the new classification.
        If Not m_initializing Then
            m_filterClassification = CType(cboClassifications.SelectedItem, PTListItem(Of String)).value
            InitializeTheRows(Nothing)
        End If
    End Sub


    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        InitializeTheRows(Nothing)
    End Sub

    Private Sub rdoViewPer_CheckedChanged(sender As Object, e As EventArgs) Handles rdoViewPer.CheckedChanged

        ' Switching to the per-account view clears the grid and enables the account selector and
        ' update button. Rows are loaded only when the update button is pressed.
        If rdoViewPer.Checked = True Then
            AccountSelector.Enabled = True
            btnUpdatePersonView.Enabled = True
            PtGridView.DataClear(False)
        Else
            btnUpdatePersonView.Enabled = False
            AccountSelector.Enabled = False
        End If
    End Sub

    Private Sub rdoViewAll_CheckedChanged(sender As Object, e As EventArgs) Handles rdoViewAll.CheckedChanged
        ' Switching back to view-all reloads at once, but only after the grid columns have been
        ' created.
        If rdoViewAll.Checked AndAlso m_gridColumnsCreated Then
            InitializeTheRows(Nothing)
        End If
    End Sub

    Private Sub btnUpdatePersonView_Click(sender As Object, e As EventArgs) Handles btnUpdatePersonView.Click
        InitializeTheRows(Nothing)
    End Sub

    Private Sub cboCategories_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cboCategories.SelectedIndexChanged
        If Not m_initializing Then
            Dim selCategory As String = CType(cboCategories.SelectedItem, PTListItem(Of String)).value
            ' A refresh happens only when the category really changed, so reselecting the same
            ' item does nothing.
            If m_filterConfigName <> selCategory Then
                m_filterConfigName = selCategory
                InitializeTheRows(Nothing)
            End If
        End If
    End Sub

    Private Delegate Sub AnyConfigChangeDelegate()
    ''' <summary>
    ''' Used with Control.Invoke so the account can be read on the UI thread while the ByRef values
    ''' are passed back.
    ''' </summary>
    Private Delegate Sub dlgGetSelectedAccount(ByRef office_number As String, ByRef account_number As String)
    Private Delegate Sub dlgInitCbo(sl As SortedList(Of String, PTListItem(Of String)))

    ''' <summary>
    ''' Handles both configuration-update events. The handle and disposal check skips refreshes for
    ''' forms that are not shown yet or already closed, and InitializeTheRows itself deals with
    ''' calls from other threads.
    ''' </summary>
    Private Sub OnUpdate()
        If Me.IsHandleCreated AndAlso Not Me.IsDisposed Then
            Models.Application.ApplicationModel.Logger.WriteToLog("PTFormConfiguration_OnUpdate", LoggerConstants.LogLevel.Info)
            InitializeTheRows(Nothing)
        End If
    End Sub

    ''' <summary>
    ''' Shows the hidden ConfigValueTooltip cell of the hovered row, which is empty for rows that
    ''' are not ROUTE_ENABLED.
    ''' </summary>
    Private Sub PtGridView_HoverRowCell(sender As Object, e As PTGridDEBandedGridViewBase.hoverRowCellArgs) Handles PtGridView.HoverRowCell
        Dim getRow As DataRow = PtGridView.GetDataRow(e.rowHandle)
        If getRow IsNot Nothing Then
            e.tooltipText = getRow("ConfigValueTooltip").ToString
        End If
    End Sub

End Class
End Namespace
