' Lets the user choose a report category, report type, account or office and date coverage, then
' builds a query URL and shows the report in an embedded WebView2 browser. Choosing a category
' fills the type combo, and choosing a type fills the coverage combo; each step stores the chosen
' object in mSelectedCategory or mSelectedReport, and SetVisibility then sets up the account
' selector. ButtonUpdate checks the inputs, and GetURL and NavigateToReportURL start a request
' that disables the buttons and arms RequestTimer. NavigationCompleted re-enables the buttons or
' reports an error, and a timer tick reports a timeout. In contract-specification mode the combos
' are bypassed and a fixed category and report run for the current user, and links that ask for a
' new window open in a new instance of this form.
#Region " Imports "

Imports BridgeTraderInterfaces
Imports FxBPricesInterfaces
Imports Models
Imports Microsoft.Web.WebView2.Core

#End Region

Namespace Forms
Public Class PTFormReports
    Inherits PTFormFilterDetail

#Region "Member variables"
    Dim mAccountManager As Utilities.PTAccountSelectorManager
    ''' <summary>
    ''' Set on the first NavigationStarting, so that the NewWindowRequested handler is attached and
    ''' InitializeWebView2 runs only once per form.
    ''' </summary>
    Dim m_initializedCoreWebview2 As Boolean = False
    Private mProgressPercentage As Integer
    Private mProgressText As String
    Private mSelectedReport As Base.PTReports.PTReport
    Private mSelectedCategory As Base.PTReports.PTReportCategory
    Private mAxWebBrowserScrollBug As Integer = 1
    ''' <summary>
    ''' When True, the form runs the report with id "8" in category "1" for the current user's ID
    ''' and locks the selection controls.
    ''' </summary>
    Private mRunContractSpecification As Boolean
    ''' <summary>
    ''' Guards PTFormReports_VisibleChanged so that its work runs on the first visibility change
    ''' only.
    ''' </summary>
    Private mFormReportActivated As Boolean = False
    ''' <summary>
    ''' URL to open when the form loads; ptWebBrowser_NewWindow sets it on forms it creates for
    ''' popped-out links.
    ''' </summary>
    Private mHyperlink As String
    ''' <summary>
    ''' URL of the request in flight; empty means no request is pending. ClearBrowser and
    ''' ButtonUpdateEnabled(True) clear it, and AlertBrowserError and ButtonUpdate_Click read it.
    ''' </summary>
    Private mReportURL As String

    Private Enum ReportTime As Integer
        close
        current
    End Enum

    ''' <summary>
    ''' DoOnCreate must follow InitializeComponent because it uses the designer-created browser,
    ''' account selector and wait control.
    ''' </summary>
    Public Sub New(ByVal LoadedByWorkspace As Boolean, ByVal dockableWindow As Boolean)
        MyBase.New(LoadedByWorkspace, dockableWindow)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        DoOnCreate()

    End Sub


#End Region

    Public Property contractSpecification() As Boolean
        Get
            Return mRunContractSpecification
        End Get
        Set(ByVal Value As Boolean)
            mRunContractSpecification = Value
        End Set
    End Property

    Public Property hyperlink() As String
        Get
            Return mHyperlink
        End Get
        Set(ByVal Value As String)
            mHyperlink = Value
        End Set
    End Property

    ''' <summary>
    ''' Title of the last page other than about:blank; NavigationCompleted compares against it to
    ''' decide when a new page has arrived.
    ''' </summary>
    Private mPreviousLocationName As String

    ''' <summary>
    ''' Resets all three combos to no selection, limits the close date to the server's current time
    ''' and starts in "current" mode with the date picker disabled. In contract mode the category
    ''' and type are then chosen by display text; otherwise the first category is selected.
    ''' </summary>
    Private Sub InitializeControls()
        cboCategory.SelectedIndex = -1
        cboDateCoverage.SelectedIndex = -1
        cboType.SelectedIndex = -1
        DateTimePicker.MaxDate = main.ptApplication.GetServerTime()
        RadioButtonCurrent_Click(Me, Nothing)
        ClearBrowser()

        If cboCategory.Items.Count > 0 Then
            If mRunContractSpecification Then
                Dim category As Base.PTReports.PTReportCategory = main.ptApplication.reportsInfo.GetCategory("1")
                Dim cboItem As PTListItem(Of Base.PTReports.PTReportCategory) = Nothing

                For Each row As PTListItem(Of Base.PTReports.PTReportCategory) In cboCategory.Items
                    ' If GetCategory returns Nothing, no row matches and the first combo entry's
                    ' category is used below, so category.name is never read from Nothing.
                    If category IsNot Nothing AndAlso category.name = row.display Then
                        cboItem = New PTListItem(Of Base.PTReports.PTReportCategory)(category, category.name)
                        Exit For
                    End If
                Next

                If cboItem Is Nothing Then
                    cboItem = CType(cboCategory.Items(0), PTListItem(Of Base.PTReports.PTReportCategory))
                    category = cboItem.valueObject
                End If
                cboCategory.Text = category.name
                ' The fallback category may have no report "8"; the type combo is then left
                ' without a selection.
                Dim report As Base.PTReports.PTReport = category.GetReport("8")
                If report IsNot Nothing Then
                    cboType.Text = report.name
                End If
            Else
                ' Index 0 differs from the -1 set above, so cboCategory_SelectedIndexChanged runs
                ' and binds the report types.
                cboCategory.SelectedIndex = 0
            End If
        End If
        If Not mAccountManager.Visible Then
            mAccountManager.Visible = True
        End If
    End Sub

    ''' <summary>
    ''' The navigation to about:blank still raises NavigationCompleted, but that handler ignores the
    ''' about:blank title.
    ''' </summary>
    Private Sub ClearBrowser()
        ptWebBrowser.Source = New Uri("about:blank")
        ' Reset the report URL.
        mReportURL = ""
    End Sub

    ''' <summary>
    ''' canResetCustomer is False when only the report type changed, so a person already entered for
    ''' employee or customer categories is kept; admin categories always reset it. The category
    ''' flags are tested in order and the first one that is true wins.
    ''' </summary>
    Private Sub SetVisibility(Optional ByVal canResetCustomer As Boolean = True)
        Try
            Dim enableType As Boolean = False
            Dim enableDateCoverage As Boolean = False
            Dim personNumber As String = ""

            If cboCategory.SelectedIndex >= 0 Then
                enableType = True
            End If
            ' cboType.Enabled is read before the next line updates it, so coverage follows the
            ' type combo's enabled state from before this call together with its current
            ' selection.
            If cboType.Enabled And cboType.SelectedIndex >= 0 Then
                enableDateCoverage = True
            End If
            cboType.Enabled = enableType
            cboDateCoverage.Enabled = enableDateCoverage

            ' With no category the combos' enabled state is still updated, but the account
            ' selector is left as it was.
            If mSelectedCategory Is Nothing Then Exit Sub

            If Not mSelectedReport Is Nothing Then
                ' The report's default number is a person for most categories but an office for
                ' office categories (see the isOffice branch).
                personNumber = mSelectedReport.defaultPersonNumber
            End If

            mAccountManager.PersonType = mSelectedCategory.personType

            If mSelectedCategory.isAdmin Then
                mAccountManager.OfficeIsVisible = False
                mAccountManager.PersonIsTextBox = True
                mAccountManager.PersonIsVisible = True
                mAccountManager.SelectedPerson = personNumber
            ElseIf mSelectedCategory.isAdminEmployee Then
                mAccountManager.OfficeIsVisible = False
                mAccountManager.PersonIsTextBox = True
                mAccountManager.PersonIsVisible = True
                If canResetCustomer Then
                    mAccountManager.SelectedPerson = personNumber
                End If
            ElseIf mSelectedCategory.isOffice Then
                mAccountManager.OfficeIsVisible = True
                mAccountManager.PersonIsTextBox = False
                mAccountManager.PersonIsVisible = False
                If personNumber <> "" Then
                    mAccountManager.SelectedOffice = personNumber
                End If
            ElseIf mSelectedCategory.isOfficeEmployee Then
                mAccountManager.OfficeIsVisible = False
                mAccountManager.PersonIsTextBox = True
                mAccountManager.PersonIsVisible = True
                If canResetCustomer Then
                    mAccountManager.SelectedPerson = personNumber
                End If
            ElseIf mSelectedCategory.isCustomer Then
                ' Only admin-level users see the office list. The person field is a text box only
                ' when the current user is the customer whose ID equals the default number.
                ' Editing starts disabled here and may be re-enabled at the end of this method.
                mAccountManager.OfficeIsVisible = (Base.PTUser.currentUser.isAdmin Or Base.PTUser.currentUser.isAdminEmployee)
                mAccountManager.PersonIsTextBox = (Base.PTUser.currentUser.isCustomer AndAlso Base.PTUser.currentUser.ID = personNumber)
                mAccountManager.PersonIsVisible = True
                mAccountManager.PersonIsEnabled = False
                If canResetCustomer Then
                    mAccountManager.SelectedPerson = personNumber
                End If
            End If

            SetPersonOfficeLabel()
            ' Whether fields can be edited depends on the report's allowEnterPersonNumber; a
            ' customer user can never edit the person field.
            If mSelectedReport Is Nothing Then Exit Sub

            If mAccountManager.OfficeIsVisible Then
                mAccountManager.OfficeIsEnabled = mSelectedReport.allowEnterPersonNumber
            End If
            If mAccountManager.PersonIsVisible Then
                mAccountManager.PersonIsEnabled = mSelectedReport.allowEnterPersonNumber And Not Base.PTUser.currentUser.isCustomer
            End If
        Catch ex As Exception
            ' Errors are shown and not rethrown, so the combo handlers' Finally blocks complete.
            mMsgBox.ErrorMsg(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Replaces the generic person/office label set in UpdateLanguage with the one for the
    ''' category; with no category the label is left unchanged.
    ''' </summary>
    Private Sub SetPersonOfficeLabel()
        If Not mSelectedCategory Is Nothing Then
            If mSelectedCategory.isAdmin Then
                LabelPersonOffice.Text = mStrings.GetValue("lbl.report.admin")
            ElseIf mSelectedCategory.isAdminEmployee Then
                LabelPersonOffice.Text = mStrings.GetValue("lbl.report.admin.employee")
            ElseIf mSelectedCategory.isOffice Then
                LabelPersonOffice.Text = mStrings.GetValue("lbl.report.office")
            ElseIf mSelectedCategory.isOfficeEmployee Then
                LabelPersonOffice.Text = mStrings.GetValue("lbl.report.office.employee")
            ElseIf mSelectedCategory.isCustomer Then
                LabelPersonOffice.Text = mStrings.GetValue("lbl.report.customer")
            End If
        End If
    End Sub

    ''' <summary>
    ''' The number comes from the current user's ID in contract mode, from the selected office for
    ''' office categories, and from the selected person otherwise. An empty number is rejected
    ''' unless the user is a customer or the category is admin; an empty return makes
    ''' NavigateToReportURL load nothing and re-enable the buttons. A coverage must be selected,
    ''' because its item is read without a check.
    ''' </summary>
    Private Function GetURL() As String
        Dim url As String
        Dim number As String
        If mRunContractSpecification Then
            number = Base.PTUser.currentUser.ID
        Else
            If mSelectedCategory.isOffice Then
                number = mAccountManager.SelectedOffice
            Else
                number = mAccountManager.SelectedPerson
            End If

            If Not Base.PTUser.currentUser.isCustomer AndAlso Not mSelectedCategory.isAdmin AndAlso String.IsNullOrEmpty(number) Then
                mMsgBox.ErrorMsg("error.value.is.required")
                Return String.Empty
            End If
        End If
        Dim cboItem As PTListItem(Of BridgeTraderReportCoverages) = cboDateCoverage.SelectedItem
        Dim coverage As BridgeTraderReportCoverages = cboItem.valueObject
        ' Both the Close/Current choice and the picker date are passed; the date is passed even in
        ' Current mode, where the picker is disabled.
        url = main.ptApplication.reportsInfo.GetQueryString(mSelectedCategory.id.ToString(), mSelectedReport.id.ToString(), number, coverage, RadioButtonClose.Checked, DateTimePicker.Value)
        Return url
    End Function

    ''' <summary>
    ''' ClearBrowser runs first and empties mReportURL, which is then set again for the new request.
    ''' Passing clearPreviousLocation=True lets the first page of the new request count as a change
    ''' of page in NavigationCompleted.
    ''' </summary>
    Private Sub NavigateToReportURL(ByVal URL As String, Optional ByVal clearPreviousLocation As Boolean = False)
        ClearBrowser()
        If clearPreviousLocation Then
            mPreviousLocationName = ""
        End If
        Base.PTInternet.RaiseOnBeforeGetURL()
        If Not String.IsNullOrEmpty(URL) Then
            ' Save the report URL.
            mReportURL = URL
            ' Note: Due to lag in webReports, prevent QoS to user.
            EnableButtons(False)
            ' Start timer to lock out report button 
            ' just in case there is no reply from webReports.
            RequestTimer.Interval = main.ptApplication.bridgeTrader.TimeoutReports
            ' RequestTimer_Tick reports a timeout if NavigationCompleted has not re-enabled the
            ' buttons (which stops this timer) by then.
            RequestTimer.Enabled = True
            ptWebBrowser.Source = New Uri(Base.PTInternet.GetUniqueURL(URL))
        Else
            ' Reached when GetURL rejected the input, so the buttons disabled by the caller come
            ' back at once.
            EnableButtons(True)
        End If
    End Sub

    ''' <summary>
    ''' Does nothing if the fixed category or report is missing. If an exception occurs,
    ''' CancelOperationUI restores the cursor and buttons that the normal path restores itself.
    ''' </summary>
    Private Sub RunContractSpecification()
        Try
            Dim category As Base.PTReports.PTReportCategory = main.ptApplication.reportsInfo.GetCategory("1")
            If category Is Nothing Then Exit Sub
            Dim report As Base.PTReports.PTReport = category.GetReport("8")
            If report Is Nothing Then Exit Sub
            mSelectedCategory = category
            mSelectedReport = report
            Me.Cursor = Cursors.WaitCursor
            NavigateToReportURL(GetURL, True)
            Me.Cursor = Cursors.Default
        Catch ex As Exception
            CancelOperationUI()
            mMsgBox.ErrorMsg(ex)
        End Try
    End Sub

    ''' <summary>
    ''' EnsureCoreWebView2Async is not awaited, so CoreWebView2 is not ready here. Attaching its
    ''' event handler is therefore left to the first NavigationStarting.
    ''' </summary>
    Private Sub DoOnCreate()
        ptWebBrowser.EnsureCoreWebView2Async(main.ptApplication.WV2Environment)
        InitializeAccountSelector(Me.AccountSelector, ToolTip)
        mAccountManager = AccountSelector.AccountManager
        With mAccountManager
            .SelectedPerson = ""
            .SelectedValue = ""
            .ShowAllPersonItemForUnselectedOffice = False
        End With
        With WaitControl
            .imgList = ImageList
            .BackgroundImage = Nothing
            .Visible = False
        End With
    End Sub

#Region "Overriding methods"

    Protected Overrides ReadOnly Property DefaultTitle() As String
        Get
            If mRunContractSpecification Then
                Return mStrings.GetValue("ttip.tool.bar.button.report.contract.spec")
            Else
                Return mStrings.GetValue("title.reports")
            End If
        End Get
    End Property

    ''' <summary>
    ''' UpdateLanguage binds the combos before InitializeControls resets and selects them. A
    ''' hyperlink is opened after any contract run, so it replaces that page, and the base load runs
    ''' last.
    ''' </summary>
    Protected Overrides Sub OnLoadCore()
        UpdateLanguage()

        InitializeControls()
        ButtonPrint.Enabled = False
        ButtonCancel.Enabled = False
        Me.Cursor = Cursors.Default

        If mRunContractSpecification Then
            RunContractSpecification()
        End If
        ' VB string comparison treats Nothing as "", so a form with no hyperlink skips this.
        If Not hyperlink = "" Then
            NavigateToReportURL(hyperlink)
        End If

        SetVisibility()

        If mRunContractSpecification Then
            cboCategory.Enabled = False
            cboType.Enabled = False
            AccountSelector.Enabled = False
        End If

        MyBase.OnLoadCore()

    End Sub

    ''' <summary>
    ''' Buttons are disabled at the start, and each failed check re-enables them before returning.
    ''' In contract mode, an empty mReportURL afterwards means no request was started, so the
    ''' buttons are restored here.
    ''' </summary>
    Private Sub ButtonUpdate_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ButtonUpdate.Click
        Try
            Me.EnableButtons(False)

            If mRunContractSpecification Then
                RunContractSpecification()
                If String.IsNullOrEmpty(mReportURL) Then
                    EnableButtons(True)
                End If
                Exit Sub
            End If

            If cboCategory.SelectedIndex < 0 Then
                mMsgBox.ErrorMsg("error.value.is.required")
                EnableButtons(True)
                cboCategory.Focus()
                Exit Sub
            End If

            If cboType.SelectedIndex < 0 Then
                mMsgBox.ErrorMsg("error.value.is.required")
                EnableButtons(True)
                cboType.Focus()
                Exit Sub
            End If

            ' The person is checked only when that field is shown; office-only categories skip it.
            If mAccountManager.PersonIsVisible AndAlso Not AccountSelector.Validateperson(False) Then
                EnableButtons(True)
                Exit Sub
            End If

            If cboDateCoverage.SelectedIndex < 0 Then
                mMsgBox.ErrorMsg("error.value.is.required")
                EnableButtons(True)
                cboDateCoverage.Focus()
                Exit Sub
            End If

            Me.Cursor = Cursors.WaitCursor

            NavigateToReportURL(GetURL, True)

            Me.Cursor = Cursors.Default
        Catch ex As Exception
            CancelOperationUI()
            mMsgBox.ErrorMsg(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Stops the request and blanks the page; CancelOperationUI also stops the timer.
    ''' </summary>
    Private Sub ButtonCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButtonCancel.Click
        Me.CancelOperationUI()
        ClearBrowser()
    End Sub

    ''' <summary>
    ''' EnableButtons(True) goes through ButtonUpdateEnabled, which also clears mReportURL, stops
    ''' RequestTimer and stops the wait animation.
    ''' </summary>
    Protected Overrides Sub CancelOperationUI()
        Me.Cursor = Cursors.Default
        ptWebBrowser.Stop()
        EnableButtons(True)
    End Sub

#End Region

    ''' <summary>
    ''' Cancel is always the opposite of Print and Update, so only Cancel is active while a request
    ''' runs.
    ''' </summary>
    Private Sub EnableButtons(ByVal bEnable As Boolean)
        ButtonPrint.Enabled = bEnable
        ButtonCancel.Enabled = Not bEnable
        ButtonUpdateEnabled(bEnable)
    End Sub

    ''' <summary>
    ''' The two radio buttons are toggled by hand so that exactly one is checked; the date picker is
    ''' usable only in Close mode.
    ''' </summary>
    Private Sub RadioButtonClose_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles RadioButtonClose.Click
        RadioButtonClose.Checked = True
        RadioButtonCurrent.Checked = False
        DateTimePicker.Enabled = True
    End Sub

    Private Sub RadioButtonCurrent_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles RadioButtonCurrent.Click
        RadioButtonClose.Checked = False
        RadioButtonCurrent.Checked = True
        DateTimePicker.Enabled = False
    End Sub

    ''' <summary>
    ''' Both selections are cleared first so that nothing stale survives a failure. The Finally
    ''' block runs SetVisibility even on the early Exit Sub for an empty selection.
    ''' </summary>
    Private Sub cboCategory_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As EventArgs) Handles cboCategory.SelectedIndexChanged
        Try
            Me.Cursor = Cursors.WaitCursor

            mSelectedReport = Nothing
            mSelectedCategory = Nothing

            If cboCategory.SelectedIndex < 0 Then
                ComboBoxExtensions.ClearControl(cboType)
                Exit Sub
            End If

            Dim cboItem As PTListItem(Of Base.PTReports.PTReportCategory) = Me.cboCategory.SelectedItem
            mSelectedCategory = cboItem.valueObject

            'if select "office" or above, set ignoretext to true
            If mSelectedCategory.isOffice And Not Base.PTUser.currentUser.isOfficeEmployee Then
                AccountSelector.IgnorePersonComboText = True
            Else
                AccountSelector.IgnorePersonComboText = False
            End If

            ' Passes index 0 as the type selection, which leads to the coverages being bound in
            ' cboType_SelectedIndexChanged.
            BindTypesDropDown()

        Catch ex As Exception


            Me.Cursor = Cursors.Default
            mMsgBox.ErrorMsg(ex)
        Finally
            SetVisibility(True)
            Me.Cursor = Cursors.Default
        End Try

    End Sub

    ''' <summary>
    ''' Passes False to SetVisibility so that a person already entered survives a change of report
    ''' type. An empty selection clears the coverages and the type tooltip.
    ''' </summary>
    Private Sub cboType_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As EventArgs) Handles cboType.SelectedIndexChanged
        Try
            Me.Cursor = Cursors.WaitCursor

            mSelectedReport = Nothing

            If cboType.SelectedIndex < 0 Then
                ComboBoxExtensions.ClearControl(cboDateCoverage)
                ToolTip.SetToolTip(cboType, "")

                Exit Sub
            End If

            Dim cboItem As PTListItem(Of Base.PTReports.PTReport) = Me.cboType.SelectedItem
            mSelectedReport = cboItem.valueObject

            BindDateCoveragesDropDown()
        Catch ex As Exception
            Me.Cursor = Cursors.Default
            mMsgBox.ErrorMsg(ex)
        Finally
            SetVisibility(False)
            Me.Cursor = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' The URL is copied before CancelOperationUI runs, because that call clears mReportURL; the
    ''' browser's Source is the fallback. A timeout gets the localized timeout text, while any other
    ''' status is shown as "Status (httpCode)".
    ''' </summary>
    Private Sub AlertBrowserError(ByVal webError As CoreWebView2WebErrorStatus, ByVal httpCode As Integer, ByVal defaultURL As String)
        Dim URL As String = mReportURL
        If String.IsNullOrEmpty(URL) Then
            URL = defaultURL
        End If
        CancelOperationUI()
        Dim msg As New Text.StringBuilder(mStrings.GetValue("error.report.exception") & ": ")
        Dim ex As New Exception(String.Format("{0} (URL: {1})", webError.ToString, URL))
        Select Case webError
            Case CoreWebView2WebErrorStatus.Timeout
                msg.Append(mStrings.GetValue("error.report.timeout"))
            Case Else
                msg.AppendFormat("{0} ({1})", webError.ToString, httpCode)
        End Select
        mMsgBox.ErrorMsg("error.technical.difficulties", ex, vbNewLine & vbNewLine & msg.ToString)
    End Sub

    ''' <summary>
    ''' Opens WebView2's own print dialog for the page on display; the cursor is restored on both
    ''' paths.
    ''' </summary>
    Private Sub ButtonPrint_Click(ByVal sender As System.Object, ByVal e As EventArgs) Handles ButtonPrint.Click
        Try
            Me.Cursor = Cursors.WaitCursor
            ptWebBrowser.CoreWebView2.ShowPrintUI()
            Me.Cursor = Cursors.Default
        Catch ex As Exception
            Me.Cursor = Cursors.Default
            mMsgBox.ErrorMsg(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Buttons are re-enabled here when a page other than about:blank loads whose title differs
    ''' from the one recorded; a new request clears the record, so its first page counts. The
    ''' about:blank title is never stored, so clearing the browser does not count as a change of page.
    ''' </summary>
    Private Sub ptWebBrowser_NavigationCompleted(ByVal sender As Object, ByVal e As Microsoft.Web.WebView2.Core.CoreWebView2NavigationCompletedEventArgs) Handles ptWebBrowser.NavigationCompleted
        If e.IsSuccess Then
            If Not ptWebBrowser.CoreWebView2.DocumentTitle.Equals("about:blank") And mPreviousLocationName <> ptWebBrowser.CoreWebView2.DocumentTitle Then
                EnableButtons(True)
            End If
            If Not ptWebBrowser.CoreWebView2.DocumentTitle.Equals("about:blank") Then
                mPreviousLocationName = ptWebBrowser.CoreWebView2.DocumentTitle
            End If
        Else
            ' A failed navigation goes to AlertBrowserError, which stops the browser and
            ' re-enables the buttons.
            AlertBrowserError(e.WebErrorStatus, e.HttpStatusCode, ptWebBrowser.Source.ToString)
        End If
        ' Raised after both success and failure, pairing with RaiseOnBeforeGetURL, which both
        ' NavigationStarting and NavigateToReportURL raise.
        Base.PTInternet.RaiseOnAfterGetURL()
    End Sub

    Private Sub ptWebBrowser_NavigationStarting(ByVal sender As Object, ByVal e As CoreWebView2NavigationStartingEventArgs) Handles ptWebBrowser.NavigationStarting
        ' The first navigation is where CoreWebView2 is first used, after the async setup started
        ' in DoOnCreate.
        If Not m_initializedCoreWebview2 Then
            AddHandler ptWebBrowser.CoreWebView2.NewWindowRequested, AddressOf ptWebBrowser_NewWindow
            main.ptApplication.InitializeWebView2(ptWebBrowser)
            m_initializedCoreWebview2 = True
        End If
        Base.PTInternet.RaiseOnBeforeGetURL()
    End Sub

    ''' <summary>
    ''' No page came back within TimeoutReports: reported as the browser's own timeout, which also
    ''' stops the browser and re-enables the buttons.
    ''' </summary>
    Private Sub RequestTimer_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles RequestTimer.Tick
        ' HTTP code 0 is passed because no response arrived; the Timeout branch of
        ' AlertBrowserError does not show it.
        AlertBrowserError(CoreWebView2WebErrorStatus.Timeout, 0, ptWebBrowser.Source.ToString)
    End Sub

    ''' <summary>
    ''' The timer is stopped so that no timeout alert fires for a form that is closing.
    ''' </summary>
    Private Sub PTFormReports_FormClosing(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.FormClosing
        Try
            'allow the browser to stop current operation
            ptWebBrowser.Stop()
            'stop requesttimer
            RequestTimer.Enabled = False
        Catch ex As Exception
            mMsgBox.ErrorMsg(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Saves the combo indexes and detaches the change handlers, because those handlers clear the
    ''' selections and reset the account selector. The combos are then rebound in the order
    ''' category, type, coverage, the fields are restored directly, and the handlers are attached
    ''' again.
    ''' </summary>
    Public Overrides Sub UpdateLanguage()

        LabelCategory.Text = mStrings.GetValue("lbl.reports.category")
        LabelDate.Text = mStrings.GetValue("lbl.reports.date")
        LabelDateCoverage.Text = mStrings.GetValue("lbl.reports.date.coverate")
        LabelPersonOffice.Text = mStrings.GetValue("lbl.reports.person.office")
        LabelType.Text = mStrings.GetValue("lbl.reports.type")

        ButtonUpdate.Text = mStrings.GetValue("button.update")
        ButtonCancel.Text = mStrings.GetValue("button.cancel")
        RadioButtonClose.Text = mStrings.GetValue("lbl.reports.time.close")
        RadioButtonCurrent.Text = mStrings.GetValue("lbl.reports.time.current")
        ToolTip.SetToolTip(ButtonPrint, mStrings.GetValue("ttip.button.print"))

        Dim categoryIndex As Integer = cboCategory.SelectedIndex
        Dim typeIndex As Integer = cboType.SelectedIndex
        Dim dateCoverage As Integer = cboDateCoverage.SelectedIndex

        RemoveHandler cboCategory.SelectedIndexChanged, AddressOf cboCategory_SelectedIndexChanged
        RemoveHandler cboType.SelectedIndexChanged, AddressOf cboType_SelectedIndexChanged
        BindCategoriesDropDown(categoryIndex)


        Dim cboItem As PTListItem(Of Base.PTReports.PTReportCategory) = Me.cboCategory.SelectedItem
        mSelectedCategory = If(cboItem Is Nothing, Nothing, cboItem.valueObject)
        SetPersonOfficeLabel()

        BindTypesDropDown(typeIndex)
        Dim cboReportItem As PTListItem(Of Base.PTReports.PTReport) = Me.cboType.SelectedItem
        mSelectedReport = If(cboReportItem Is Nothing, Nothing, cboReportItem.valueObject)
        BindDateCoveragesDropDown(dateCoverage)

        AddHandler cboCategory.SelectedIndexChanged, AddressOf cboCategory_SelectedIndexChanged
        AddHandler cboType.SelectedIndexChanged, AddressOf cboType_SelectedIndexChanged


        MyBase.UpdateLanguage()
    End Sub

    ''' <summary>
    ''' Hidden categories are skipped, so combo indexes may differ from positions in
    ''' reportsInfo.categories; the index restored is the combo's own index.
    ''' </summary>
    Private Sub BindCategoriesDropDown(Optional ByVal selectedIndex As Integer = 0)
        Dim rows As New List(Of PTListItem(Of Base.PTReports.PTReportCategory))
        For Each row As Base.PTReports.PTReportCategory In main.ptApplication.reportsInfo.categories
            If Not row.hidden Then
                rows.Add(New PTListItem(Of Base.PTReports.PTReportCategory)(row, row.name))
            End If
        Next


        PTListItem(Of Base.PTReports.PTReportCategory).SetControl(cboCategory, rows, selectedIndex)
    End Sub

    ''' <summary>
    ''' With no category the type combo keeps its current contents.
    ''' </summary>
    Private Sub BindTypesDropDown(Optional ByVal selectedIndex As Integer = 0)
        If mSelectedCategory IsNot Nothing Then
            Dim rows As New List(Of PTListItem(Of Base.PTReports.PTReport))
            For Each row As Base.PTReports.PTReport In mSelectedCategory.reports
                If Not row.hidden Then
                    rows.Add(New PTListItem(Of Base.PTReports.PTReport)(row, row.name))
                End If
            Next

            PTListItem(Of Base.PTReports.PTReport).SetControl(cboType, rows, selectedIndex)
        End If
    End Sub

    ''' <summary>
    ''' Coverages are listed in the fixed order DTD, MTD, YTD, ITD, skipping those the report
    ''' disables. For example, a report that allows only MTD and ITD gives two rows, and index 0 is
    ''' MTD. With no report the combo is left unchanged.
    ''' </summary>
    Private Sub BindDateCoveragesDropDown(Optional ByVal selectedIndex As Integer = 0)
        If mSelectedReport IsNot Nothing Then
            ' Set tooltip to show name of selected report.
            ToolTip.SetToolTip(cboType, mSelectedReport.name)
            Dim rows As New List(Of PTListItem(Of BridgeTraderReportCoverages))
            If mSelectedReport.enableDTD Then
                rows.Add(New PTListItem(Of BridgeTraderReportCoverages)(BridgeTraderReportCoverages.DTD, mStrings.GetValue("lbl.reports.coverage.date.to.date")))
            End If
            If mSelectedReport.enableMTD Then
                rows.Add(New PTListItem(Of BridgeTraderReportCoverages)(BridgeTraderReportCoverages.MTD, mStrings.GetValue("lbl.reports.coverage.month.to.date")))
            End If
            If mSelectedReport.enableYTD Then
                rows.Add(New PTListItem(Of BridgeTraderReportCoverages)(BridgeTraderReportCoverages.YTD, mStrings.GetValue("lbl.reports.coverage.year.to.date")))
            End If
            If mSelectedReport.enableITD Then
                rows.Add(New PTListItem(Of BridgeTraderReportCoverages)(BridgeTraderReportCoverages.ITD, mStrings.GetValue("lbl.reports.coverage.inception.to.date")))
            End If

            PTListItem(Of BridgeTraderReportCoverages).SetControl(cboDateCoverage, rows, selectedIndex)
        End If
    End Sub

    ''' <summary>
    ''' Setting Handled stops WebView2 from opening its own window. Instead, the link opens in a new
    ''' dockable reports form in the main workspace group, which loads it through hyperlink in
    ''' OnLoadCore.
    ''' </summary>
    Private Sub ptWebBrowser_NewWindow(ByVal sender As Object, ByVal e As CoreWebView2NewWindowRequestedEventArgs)
        Try
            e.Handled = True
            Dim newForm As PTFormReports
            newForm = New PTFormReports(False, True)
            newForm.hyperlink = e.Uri
            newForm.workspaceGroup = main.workspace.mainGroup
            Dim newFormId As Guid = main.workspace.mainGroup.GetNewFormId()
            main.workspace.mainGroup.AddForm(newForm, GetType(workspace.PTWorkspaceWinReports), newFormId)
            main.mainForm.DisplayForm(newForm, newFormId)
        Catch ex As Exception
            mMsgBox.ErrorMsg(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Enabling means the request is over: the pending URL is cleared, RequestTimer is stopped and
    ''' the wait animation stops. Disabling only starts the animation, and NavigateToReportURL arms
    ''' the timer.
    ''' </summary>
    Public Sub ButtonUpdateEnabled(ByVal isEnabled As Boolean)
        ButtonUpdate.Enabled = isEnabled
        If isEnabled Then
            mReportURL = ""
            RequestTimer.Enabled = False
            WaitControl.StopAnimation()
        Else
            WaitControl.StartAnimation()
        End If
    End Sub

    ''' <summary>
    ''' No symbol is ever reported as needing price updates, and the price-update override below
    ''' does nothing.
    ''' </summary>
    Protected Overrides Function HasSymbolForUpdate(ByVal Symbol As ISymbol) As Boolean
        Return False
    End Function

    Protected Overrides Sub OnFormUpdatePriceCore(ByVal companyPrice As ICompanyPrices)

    End Sub

    ''' <summary>
    ''' Runs once, on the first visibility change. A contract-mode form restored by a workspace load
    ''' runs its report here, and Print and Cancel are then set to disabled.
    ''' </summary>
    Private Sub PTFormReports_VisibleChanged(ByVal sender As Object, ByVal e As EventArgs) Handles Me.VisibleChanged
        If Not mFormReportActivated Then
            mFormReportActivated = True
            If mCreatedByWorkspaceLoad And mRunContractSpecification Then
                RunContractSpecification()
            End If
            ButtonPrint.Enabled = False
            ButtonCancel.Enabled = False
        End If
    End Sub
End Class

End Namespace
