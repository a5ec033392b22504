Imports ProTrader.Base
Imports ProTrader.Controls
Imports ProTrader.workspace
Imports Models.Application

Namespace Forms
''' <summary>
''' The main window shown after login: the workspace tab strip, whose tabs host the docked windows,
''' and the toolstrips that open them.
''' </summary>
Public Class PTFormMain
    Inherits Form

    ''' <summary>
    ''' Declared WithEvents so that MainTabStrip_SelectedTabChanged can handle its Changed event and
    ''' pass it on to the workspace's main group.
    ''' </summary>
    Friend WithEvents MainTabStrip As PTRadTabStrip
    ''' <summary>
    ''' The panel that holds all thirteen toolstrips. NewToolStrip joins each strip to it in two
    ''' rows.
    ''' </summary>
    Friend ToolStripPanelTop As ToolStripPanel
    Friend FileToolStrip As ToolStrip
    Friend QuotesToolStrip As ToolStrip
    Friend HistoryToolStrip As ToolStrip
    Friend DealerToolStrip As ToolStrip
    Friend DealFlowToolStrip As ToolStrip
    Friend SettingsToolStrip As ToolStrip
    Friend AccountsToolStrip As ToolStrip
    Friend AdjustmentsToolStrip As ToolStrip
    Friend ReportsToolStrip As ToolStrip
    Friend ChartsToolStrip As ToolStrip
    Friend ToolsToolStrip As ToolStrip
    Friend ContractSpecToolStrip As ToolStrip
    Friend OrdersToolStrip As ToolStrip
    Friend MainStatusStrip As StatusStrip
    Friend OptionQuantDateLabel As ToolStripStatusLabel
    Friend ConnectionLabel As ToolStripStatusLabel
    Friend ActivityIndicator As PTActivityControl
    Friend ActivityIndicatorHost As ToolStripControlHost
    Friend ServerTimeLabel As ToolStripStatusLabel
    Friend OrderPreferenceLabel As ToolStripStatusLabel
    Friend ChatStatusLabel As ToolStripStatusLabel
    ''' <summary>
    ''' Ticks every 60000 ms, which is one minute. Each tick raises
    ''' OptionQuoteDaysToExpiryTimerTick. OnLoad starts the timer and OnFormClosing stops it.
    ''' </summary>
    Private WithEvents DaysToExpiryTimer As Timer
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' WithEvents, so the Handles clauses on the session, version, configuration, server time,
    ''' status and traffic events attach only when OnLoad assigns this field.
    ''' </summary>
    Private WithEvents mApplication As PTApplication
    ''' <summary>
    ''' Assigned in OnLoad. From then on, TargetReached reaches PriceAlert_TargetReached, and the
    ''' notification results remove alerts from this manager.
    ''' </summary>
    Private WithEvents mAlertManager As PTPriceAlertManager
    ''' <summary>
    ''' Assigned in StartStatusStrip and again in Chat_Click, so MessageReceived is handled on
    ''' whatever instance GetSingleton last returned.
    ''' </summary>
    Private WithEvents mTraderChat As PTFormTraderChat
    ''' <summary>
    ''' Counts the messages that arrived while the chat window had no parent. ShowChatStatus shows
    ''' the count, and Chat_Click resets it to zero.
    ''' </summary>
    Private mChatMessagesWaiting As Integer

    ''' <summary>
    ''' The window bounds in the normal (not maximised) state. OnLoad records them first, and
    ''' OnResizeEnd updates them only while the window state is Normal.
    ''' </summary>
    Public normalWindowRect As Rectangle
    Public dateShowDialog As DateTime
    ''' <summary>
    ''' Set by OnFormClosing, OnSessionEnded and OnInvalidVersion. Once it is true, the cross-thread
    ''' handlers stop posting work to this form. It also makes OnFormClosing skip the save prompt
    ''' when a session or version event closed the window.
    ''' </summary>
    Private mIsClosing As Boolean

    ''' <summary>
    ''' Raised every minute so option quote views refresh their days to expiry.
    ''' </summary>
    Public Event OptionQuoteDaysToExpiryTimerTick As EventHandler

    ''' <summary>
    ''' The language handler attached here is on the shared workspace, so Dispose detaches it.
    ''' Otherwise the workspace would keep calling into a disposed form.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
        Dim iconFile As String = Main.config.imageFileName(Main.config.mainIcon, False)
        ' When the configuration gives an empty icon file name, the form keeps its default icon.
        If iconFile <> "" Then Me.Icon = New Icon(iconFile)
        Me.Text = Main.ptApplication.ApplicationName
        AddHandler Main.workspace.OnLanguageUpdate, AddressOf Workspace_OnLanguageUpdate
    End Sub

    Private Sub InitializeComponent()
        components = New System.ComponentModel.Container()
        MainTabStrip = New PTRadTabStrip()
        ToolStripPanelTop = New ToolStripPanel()
        MainStatusStrip = New StatusStrip()
        OptionQuantDateLabel = New ToolStripStatusLabel()
        ConnectionLabel = New ToolStripStatusLabel()
        ActivityIndicator = New PTActivityControl()
        ActivityIndicatorHost = New ToolStripControlHost(ActivityIndicator)
        ServerTimeLabel = New ToolStripStatusLabel()
        OrderPreferenceLabel = New ToolStripStatusLabel()
        ChatStatusLabel = New ToolStripStatusLabel()
        DaysToExpiryTimer = New Timer(components)
        SuspendLayout()
        MainTabStrip.Dock = DockStyle.Fill
        MainTabStrip.Name = "MainTabStrip"
        ToolStripPanelTop.Dock = DockStyle.Top
        ToolStripPanelTop.Name = "ToolStripPanelTop"
        FileToolStrip = NewToolStrip("FileToolStrip")
        QuotesToolStrip = NewToolStrip("QuotesToolStrip")
        HistoryToolStrip = NewToolStrip("HistoryToolStrip")
        DealerToolStrip = NewToolStrip("DealerToolStrip")
        DealFlowToolStrip = NewToolStrip("DealFlowToolStrip")
        SettingsToolStrip = NewToolStrip("SettingsToolStrip")
        AccountsToolStrip = NewToolStrip("AccountsToolStrip")
        AdjustmentsToolStrip = NewToolStrip("AdjustmentsToolStrip")
        ReportsToolStrip = NewToolStrip("ReportsToolStrip")
        ChartsToolStrip = NewToolStrip("ChartsToolStrip")
        ToolsToolStrip = NewToolStrip("ToolsToolStrip")
        ContractSpecToolStrip = NewToolStrip("ContractSpecToolStrip")
        OrdersToolStrip = NewToolStrip("OrdersToolStrip")
        OptionQuantDateLabel.Spring = True
        OptionQuantDateLabel.TextAlign = ContentAlignment.MiddleLeft
        ActivityIndicator.Size = New Size(16, 16)
        MainStatusStrip.Items.AddRange(New ToolStripItem() {OptionQuantDateLabel, ConnectionLabel, ActivityIndicatorHost,
                                       ServerTimeLabel, OrderPreferenceLabel, ChatStatusLabel})
        MainStatusStrip.Name = "MainStatusStrip"
        DaysToExpiryTimer.Interval = 60000
        ClientSize = New Size(1024, 700)
        Controls.Add(MainTabStrip)
        Controls.Add(ToolStripPanelTop)
        Controls.Add(MainStatusStrip)
        Name = "PTFormMain"
        StartPosition = FormStartPosition.CenterScreen
        ResumeLayout(False)
        PerformLayout()
    End Sub

    ''' <summary>
    ''' Creates a strip that the top panel lays out itself, which is why Dock is None. It joins the
    ''' panel on a row chosen by how many strips are already there.
    ''' </summary>
    Private Function NewToolStrip(name As String) As ToolStrip
        Dim strip As New ToolStrip()
        strip.Name = name
        strip.Dock = DockStyle.None
        strip.GripStyle = ToolStripGripStyle.Visible
        ' Integer division puts seven strips on each row. The first seven calls see counts 0 to 6,
        ' so they go to row 0. The eighth call sees a count of 7 and 7 \ 7 = 1, so it starts row
        ' 1. The thirteen strips therefore form rows of 7 and 6.
        ToolStripPanelTop.Join(strip, ToolStripPanelTop.Controls.Count \ 7)
        Return strip
    End Function

    ''' <summary>
    ''' Undoes the constructor's subscription and then disposes the component container. That
    ''' container owns DaysToExpiryTimer, because the timer was created with it.
    ''' </summary>
    Protected Overrides Sub Dispose(disposing As Boolean)
        If disposing Then
            RemoveHandler Main.workspace.OnLanguageUpdate, AddressOf Workspace_OnLanguageUpdate
            If components IsNot Nothing Then components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    ''' <summary>
    ''' True from the moment the window starts closing or a session or version event ends it. Other
    ''' code can check it before touching this form.
    ''' </summary>
    Public ReadOnly Property IsClosing As Boolean
        Get
            Return mIsClosing
        End Get
    End Property

    ''' <summary>
    ''' Group trading items (group order tickets and menus) are offered only when the company allows it.
    ''' </summary>
    Public ReadOnly Property GroupItemsVisible As Boolean
        Get
            ' Evaluated on every read, so it follows the application's current group trading
            ' permission. BuildToolStrips uses it for the group order button.
            Return Main.ptApplication.CanGroupTrade()
        End Get
    End Property

    ''' <summary>
    ''' Shared, so callers do not need the form instance. It returns False before Main.mainForm
    ''' exists. Otherwise it returns the visibility that BuildToolStrips last gave the deal flow
    ''' strip.
    ''' </summary>
    Public Shared Function DealFeedToolbarIsVisible() As Boolean
        Return Main.mainForm IsNot Nothing AndAlso Main.mainForm.DealFlowToolStrip.Visible
    End Function

    ''' <summary>
    ''' The order matters. mApplication is assigned first so its events attach before anything else
    ''' runs. The toolstrips are built and the workspace's alerts are handed to the manager.
    ''' Instrument and product lists are filled, then the workspace windows are shown. Only after
    ''' that do the timer and the status strip start.
    ''' </summary>
    Protected Overrides Sub OnLoad(e As EventArgs)
        MyBase.OnLoad(e)
        mApplication = Main.ptApplication
        UpdateToolStrips()
        mAlertManager = Main.ptApplication.priceAlertMger
        ' Loads the saved workspace's price alerts into the manager. ShowWorkspace repeats this
        ' step whenever another workspace is loaded.
        mAlertManager.Update(Main.workspace.priceAlerts.items)
        ' The product list and, through InstrumentAdapter's shared constructor, the instrument lists
        ' that quote, chart and ticket windows read: filled before the workspace opens any window.
        Runtime.CompilerServices.RuntimeHelpers.RunClassConstructor(GetType(Utilities.PTPresentationAdapters.InstrumentAdapter).TypeHandle)
        Utilities.PTPresentationAdapters.UpdateProductList()
        ' Records the starting bounds before the workspace shows its windows, so normalWindowRect
        ' is never empty even if the user never resizes the window.
        normalWindowRect = Bounds
        Main.workspace.mainGroup.Show(ApplicationModel.GetBenchmarker())
        UpdateStyle()
        DaysToExpiryTimer.Start()
        StartStatusStrip()
    End Sub

    Protected Overrides Sub OnResizeEnd(e As EventArgs)
        MyBase.OnResizeEnd(e)
        ' A resize that ends while the window is maximised or minimised is ignored. The remembered
        ' normal rectangle stays as it was.
        If WindowState = FormWindowState.Normal Then normalWindowRect = Bounds
    End Sub

    ''' <summary>
    ''' The save prompt appears only when the window is not already closing, the workspace has
    ''' changed and it has a file name. An unnamed workspace is closed without asking. Update
    ''' gathers the windows' current state before Save writes the file.
    ''' </summary>
    Protected Overrides Sub OnFormClosing(e As FormClosingEventArgs)
        If Not mIsClosing AndAlso Main.workspace.changed AndAlso Main.workspace.fileName <> "" AndAlso
            ApplicationModel.AppMsgBox.Question("title.notice", "do.you.want.to.save.workspace") Then
            Main.workspace.Update()
            Main.workspace.Save(Main.workspace.fileName)
        End If
        ' Set before the base call raises FormClosing, so handlers arriving from other threads see
        ' it and stop posting work.
        mIsClosing = True
        DaysToExpiryTimer.Stop()
        ActivityIndicator.StopAnimation()
        MyBase.OnFormClosing(e)
    End Sub

    ''' <summary>
    ''' Docks the form in the selected tab's dock, where its category places it, or floats it.
    ''' </summary>
    Public Sub DisplayForm(form As Form, guid As Guid)
        ' A new positioner is built on each call, always on the dock of the currently selected
        ' tab.
        Dim positioner As IPTPositioner = New PTPositioner(Main.workspace.mainGroup.GetActiveDock())
        positioner.DisplayForm(form, guid)
    End Sub

    ''' <summary>
    ''' The form gets a new workspace id and is registered under its workspace window type before it
    ''' is displayed, so the workspace can save and restore it.
    ''' </summary>
    Public Sub OpenPTFormInWorkspace(form As Form, workspaceWinType As Type)
        Dim formId As Guid = Main.workspace.mainGroup.GetNewFormId()
        Main.workspace.mainGroup.AddForm(form, workspaceWinType, formId)
        DisplayForm(form, formId)
    End Sub

    ''' <summary>
    ''' The order ticket that quote and chart windows open: the WPF ticket where the company uses the
    ''' multileg ticket, else the WinForms one.
    ''' </summary>
    Public Function GetOrderForm() As IOrderForm
        ' Both ticket kinds are created with the same two flags. Callers work with them only
        ' through IOrderForm.
        If Main.ptApplication.UseMultiLegTicket Then
            Return New PTFormOrderTicketView(False, True)
        End If
        Return New PTFormOrder(False, True)
    End Function

    Public Sub UpdateOptionQuantViewDate(dateUpdated As Date)
        ' The localised caption, a space and the date in short date format ("d") for the current
        ' culture.
        OptionQuantDateLabel.Text = Main.Strings.GetValue("title.optionquantfx.trade.recommendations.updated") & " " & dateUpdated.ToString("d", Main.currentCulture)
    End Sub

    ''' <summary>
    ''' Style sources in order: the open workspace file first, then the configured default styles
    ''' file if it exists. If neither applies, the styles already loaded are applied again.
    ''' </summary>
    Public Sub ReloadWorkspaceStyles()
        If Main.workspace.fileName <> "" Then
            Main.workspace.LoadStyles(Main.workspace.fileName)
        ElseIf IO.File.Exists(Main.config.defaultStylesFile) Then
            Main.workspace.LoadStyles(Main.config.defaultStylesFile)
        End If
        Main.workspace.ApplyStyles()
        UpdateStyle()
    End Sub

    Public Sub UpdateStyle()
        ' Only the tab strip's back colour is taken from the workspace styles here. ApplyStyles
        ' handles the rest.
        MainTabStrip.BackColor = Main.workspace.styles.radTabStrip.backColor.ToColor
    End Sub

    ''' <summary>
    ''' Handles the strip's Changed event, despite the method's name. It forwards the sender and the
    ''' arguments unchanged to the main group's persistence handler.
    ''' </summary>
    Private Sub MainTabStrip_SelectedTabChanged(sender As Object, e As EventArgs) Handles MainTabStrip.Changed
        Main.workspace.mainGroup.IPeristence_Changed(sender, e)
    End Sub

    Private Sub DaysToExpiryTimer_Tick(sender As Object, e As EventArgs) Handles DaysToExpiryTimer.Tick
        ' This form is the sender, so subscribers can tell where the tick came from.
        RaiseEvent OptionQuoteDaysToExpiryTimerTick(Me, e)
    End Sub

    ''' <summary>
    ''' One handler serves both expired and invalid sessions. The mIsClosing check means only the
    ''' first of several events shows the message. Off the UI thread, it re-posts itself through
    ''' BeginInvoke and returns, and the re-posted call checks mIsClosing again.
    ''' </summary>
    Private Sub OnSessionEnded() Handles mApplication.OnSessionExpired, mApplication.OnInvalidSession
        If mIsClosing Then Return
        If InvokeRequired Then
            BeginInvoke(New MethodInvoker(AddressOf OnSessionEnded))
            Return
        End If
        ' Set before the message box so that an event arriving while the box is open returns at
        ' once.
        mIsClosing = True
        ApplicationModel.AppMsgBox.ErrorMsg("error.invalid.session.logout")
        ' Retry is the same result the logout button gives through CloseMain. Setting DialogResult
        ' ends the window with that result.
        DialogResult = DialogResult.Retry
    End Sub

    ''' <summary>
    ''' Main offers the new version's download once this window has closed.
    ''' </summary>
    Private Sub OnInvalidVersion() Handles mApplication.OnInvalidVersion
        ' Same guard and thread marshalling as OnSessionEnded, but it shows no message. The Abort
        ' result lets the caller tell a version problem apart from logout (Retry) and exit
        ' (Cancel).
        If mIsClosing Then Return
        If InvokeRequired Then
            BeginInvoke(New MethodInvoker(AddressOf OnInvalidVersion))
            Return
        End If
        mIsClosing = True
        DialogResult = DialogResult.Abort
    End Sub

    ''' <summary>
    ''' Runs on the price thread: the alert is marked at once so it fires once, then its popup opens
    ''' on the UI thread.
    ''' </summary>
    Private Sub PriceAlert_TargetReached(sender As Object, e As PTPriceAlertEventArgs) Handles mAlertManager.TargetReached
        e.Alert.popupShown = True
        ' The alert goes to BeginInvoke as the argument, so the notification is built on the UI
        ' thread.
        BeginInvoke(New Action(Of PTPriceAlert)(AddressOf ShowAlertNotification), e.Alert)
    End Sub

    ''' <summary>
    ''' Each target reached gets its own non-modal window. The FormClosed handler attached here
    ''' decides what happens to the alert afterwards.
    ''' </summary>
    Private Sub ShowAlertNotification(alert As PTPriceAlert)
        Dim notification As New PTFormAlertNotification(False, False)
        notification.alert = alert
        AddHandler notification.FormClosed, AddressOf AlertNotification_FormClosed
        notification.ShowNonModalOnTop()
    End Sub

    ''' <summary>
    ''' A reset alert is checked again; a dismissed one, which the notification removed from the
    ''' workspace, leaves the manager too. Cancelled keeps it shown.
    ''' </summary>
    Private Sub AlertNotification_FormClosed(sender As Object, e As FormClosedEventArgs)
        ' Any result other than reset or dismissed, such as cancelled, leaves popupShown as True.
        ' The alert is then not shown again.
        Dim notification As PTFormAlertNotification = CType(sender, PTFormAlertNotification)
        Select Case notification.result
            Case PTFormAlertNotification.PTAlertNotificationResult.reset
                ' Clearing the flag lets the same alert fire again when its target is reached.
                notification.alert.popupShown = False
            Case PTFormAlertNotification.PTAlertNotificationResult.dismissed
                mAlertManager.RemoveAlert(notification.alert)
        End Select
    End Sub

    ''' <summary>
    ''' What the toolstrips show depends on the configuration and the report flags, which arrive
    ''' after login: on a configuration update and when the price initialisation completes.
    ''' </summary>
    Private Sub Application_OnConfigurationUpdate() Handles mApplication.OnConfigurationUpdate
        ' Posted to the UI thread, because the toolstrips are controls. Nothing is posted once
        ' closing has started.
        If Not mIsClosing Then BeginInvoke(New MethodInvoker(AddressOf UpdateToolStrips))
    End Sub

    Private Sub Application_OnPriceInitializationProgress(ptStrCaption As String, progress As Integer) Handles mApplication.OnPriceInitializationProgress
        ' Each report at 100 or more triggers a rebuild. Repeated reports at 100 each rebuild the
        ' strips again.
        If progress >= 100 Then Application_OnConfigurationUpdate()
    End Sub

    ''' <summary>
    ''' Clearing every strip first makes the rebuild repeatable. Without it, each configuration
    ''' update would append a second set of buttons.
    ''' </summary>
    Private Sub UpdateToolStrips()
        For Each strip As ToolStrip In AllToolStrips
            strip.Items.Clear()
        Next
        BuildToolStrips()
    End Sub
#Region " Status strip "
    ''' <summary>
    ''' The indicators, from load on: the connection (the window opens once signed in), the traffic
    ''' the application reports, the server time it raises about every second, the order preference
    ''' of the user's trading defaults, and the trader chat's messages that came while its window was
    ''' closed (the chat logs in when the workspace is first shown).
    ''' </summary>
    Private Sub StartStatusStrip()
        ' No activity art ships: four blank placeholder frames (none, download, upload, both).
        Dim images As New ImageList()
        ' Four 16x16 frames, indices 0 to 3, which the indices below refer to.
        For frame As Integer = 0 To 3
            images.Images.Add(New Bitmap(16, 16))
        Next
        ActivityIndicator.SetImages(images)
        ' Each traffic state has a first and a last frame that are the same, so every state shows
        ' a single frame: 0 none, 1 download, 2 upload, 3 both.
        ActivityIndicator.indexNone = 0
        ActivityIndicator.indexDonwloadFirst = 1
        ActivityIndicator.indexDonwloadLast = 1
        ActivityIndicator.indexUploadFirst = 2
        ActivityIndicator.indexUploadLast = 2
        ActivityIndicator.indexUploaDownloadFirst = 3
        ActivityIndicator.indexUploadDonwloadLast = 3
        ActivityIndicator.StartAnimation()
        ' The label's Tag holds the string key, not the text. UpdateStatusStripLanguage turns the
        ' key into text, so a language change or a status change can re-read it.
        ConnectionLabel.Tag = "status.connected"
        ShowOrderPreference()
        ' The chat indicator shows only when the chat server is available. The Chat toolstrip
        ' button uses the same check.
        ChatStatusLabel.Visible = PTFormTraderChat.IsChatServerAvailable
        mTraderChat = PTFormTraderChat.GetSingleton()
        UpdateStatusStripLanguage()
    End Sub

    Private Sub UpdateStatusStripLanguage()
        ConnectionLabel.ToolTipText = Main.Strings.GetValue(PTStrings.Tooltips.stbarConnection)
        ActivityIndicatorHost.ToolTipText = Main.Strings.GetValue(PTStrings.Tooltips.stbarActivityInd)
        ServerTimeLabel.ToolTipText = Main.Strings.GetValue(PTStrings.Tooltips.stbarServerTimestamp)
        OrderPreferenceLabel.ToolTipText = Main.Strings.GetValue(PTStrings.Tooltips.stbarOrderPreferenceIndicator)
        ChatStatusLabel.ToolTipText = Main.Strings.GetValue(PTStrings.Tooltips.stbarChatStatusIndicator)
        ' Text comes from the Tag keys that ShowOrderPreference and Application_OnStatusChanged
        ' store. That is why those methods set the Tag and not the Text.
        ConnectionLabel.Text = Main.Strings.GetValue(CStr(ConnectionLabel.Tag))
        OrderPreferenceLabel.Text = Main.Strings.GetValue(CStr(OrderPreferenceLabel.Tag))
        ' The chat caption is rebuilt too, keeping the waiting count in the new language.
        ShowChatStatus()
    End Sub

    Private Sub ShowOrderPreference()
        ' One-click and double-click modes have their own captions. Every other order mode falls
        ' to the "show ticket" caption.
        Select Case Main.config.GetAccountInfo(PTUser.currentUser).tradingDefaults.orderMode
            Case Models.OrderMode.One_Click
                OrderPreferenceLabel.Tag = "lbl.single.click.order"
            Case Models.OrderMode.Double_Click
                OrderPreferenceLabel.Tag = "lbl.double.click.order"
            Case Else
                OrderPreferenceLabel.Tag = "lbl.show.ticket.order"
        End Select
        OrderPreferenceLabel.Text = Main.Strings.GetValue(CStr(OrderPreferenceLabel.Tag))
    End Sub

    Private Sub ShowChatStatus()
        ' With three messages waiting, the text is the localised chat title followed by " (3)".
        ' With zero waiting, the title appears alone.
        ChatStatusLabel.Text = Main.Strings.GetValue("title.chat") & If(mChatMessagesWaiting > 0, " (" & mChatMessagesWaiting & ")", "")
    End Sub

    Private Sub Application_OnServerTime(serverTime As DateTime) Handles mApplication.OnServerTime
        ' The time travels as the BeginInvoke argument and is formatted on the UI thread with the
        ' "G" pattern (short date, long time) of the current culture.
        If Not mIsClosing Then BeginInvoke(New Action(Of DateTime)(Sub(t) ServerTimeLabel.Text = t.ToString("G", Main.currentCulture)), serverTime)
    End Sub

    Private Sub Application_OnStatusChanged(status As FxBStatusCodes) Handles mApplication.OnStatusChanged
        ' Only Connected maps to the connected key. Every other status code shows disconnected.
        ' The Tag is set on the calling thread, and the text is refreshed through the posted
        ' language update.
        ConnectionLabel.Tag = If(status = FxBStatusCodes.Connected, "status.connected", "status.disconnected")
        If Not mIsClosing Then BeginInvoke(New MethodInvoker(AddressOf UpdateStatusStripLanguage))
    End Sub

    Private Sub Application_OnTrafficStarts(traffic As PTInternet.PTTraffic) Handles mApplication.OnTrafficStarts
        ' Passes the traffic to the activity control, which picks the frame for download, upload
        ' or both.
        ActivityIndicator.TrafficStarts(traffic)
    End Sub

    Private Sub Application_OnTrafficEnds(traffic As PTInternet.PTTraffic) Handles mApplication.OnTrafficEnds
        ActivityIndicator.TrafficEnds(traffic)
    End Sub

    ''' <summary>
    ''' A message that comes while the chat window is closed (not docked) waits, counted on the
    ''' indicator, until Chat opens the window. Raised on the chat's reader thread while the chat
    ''' control has no window.
    ''' </summary>
    Private Sub TraderChat_MessageReceived(sender As Object, e As EventArgs) Handles mTraderChat.MessageReceived
        ' If the call is off the UI thread, it re-posts itself with the same sender and arguments.
        ' On the UI thread, it counts the message only when the chat form has no parent, meaning
        ' its window is closed. A docked chat shows the message itself.
        If mIsClosing Then Return
        If InvokeRequired Then
            BeginInvoke(New EventHandler(AddressOf TraderChat_MessageReceived), sender, e)
        ElseIf CType(sender, Control).Parent Is Nothing Then
            mChatMessagesWaiting += 1
            ShowChatStatus()
        End If
    End Sub
#End Region
#Region " Toolstrips "
    ''' <summary>
    ''' One button per window; an item shows only where the checks that guard its window on workspace
    ''' restore (user rights, company flags) let it open.
    ''' </summary>
    Private Sub BuildToolStrips()
        ' Read once per build. A later change of user rights takes effect on the next rebuild from
        ' a configuration update.
        Dim user As PTUser = PTUser.currentUser
        Dim app As PTApplication = Main.ptApplication
        AddItem(FileToolStrip, "menu.file.new", AddressOf NewWorkspace_Click)
        AddItem(FileToolStrip, "menu.file.open", AddressOf OpenWorkspace_Click)
        AddItem(FileToolStrip, "menu.file.save", AddressOf SaveWorkspace_Click)
        AddItem(FileToolStrip, "menu.file.save.as", AddressOf SaveWorkspaceAs_Click)
        AddItem(FileToolStrip, "menu.new.tab", Sub() Main.workspace.mainGroup.AddNewRadDockHostedTab())
        AddItem(FileToolStrip, "menu.edit.active.tab.title", Sub() Main.workspace.mainGroup.EditActiveTabCaption())
        AddItem(FileToolStrip, "menu.close.active.tab", Sub() Main.workspace.mainGroup.RemoveSelectedTab())
        AddItem(FileToolStrip, "menu.window.close.active.window", Sub() Main.workspace.mainGroup.CloseActiveWindow())
        AddItem(FileToolStrip, "menu.window.close.all", Sub() Main.workspace.mainGroup.CloseAllActiveTabWindows())
        ' Logout closes with Retry and exit closes with Cancel. CloseMain turns these into the
        ' restart or exit mode.
        AddItem(FileToolStrip, "menu.file.logout", Sub() CloseMain(DialogResult.Retry))
        AddItem(FileToolStrip, "menu.file.exit", Sub() CloseMain(DialogResult.Cancel))

        AddItem(QuotesToolStrip, "menu.cash.quote.condensed.spot", Sub() OpenWindow(New PTFormCashQuoteNew(False, True, PTDefaultQuotes.QuoteTypes.Spot), GetType(PTWorkspaceWinCashQuote)))
        AddItem(QuotesToolStrip, "menu.cash.quote.condensed.cfd", Sub() OpenWindow(New PTFormCashQuoteNew(False, True, PTDefaultQuotes.QuoteTypes.CFD), GetType(PTWorkspaceWinCashQuote)))
        AddItem(QuotesToolStrip, "menu.cash.quote.condensed.options", Sub() OpenWindow(New PTFormCashQuoteNew(False, True, PTDefaultQuotes.QuoteTypes.Options), GetType(PTWorkspaceWinCashQuote)))
        AddItem(QuotesToolStrip, "menu.cash.quote.condensed.new", Sub() OpenWindow(New PTFormCashQuoteNew(False, True, PTDefaultQuotes.QuoteTypes.CreateNew), GetType(PTWorkspaceWinCashQuote)))
        AddItem(QuotesToolStrip, "menu.cash.quote.expanded", Sub() OpenWindow(New PTFormCashQuoteExp(False, True, PTDefaultQuotes.QuoteGridTypes.Spot), GetType(PTWorkspaceWinCashQuoteExp)))
        ' AddItem returns the button, so visibility is set inline. The button stays in the strip
        ' but is hidden when option trading is not allowed.
        AddItem(QuotesToolStrip, "menu.option.quotes", Sub() OpenWindow(New PTFormOptionQuotes(False, True), GetType(PTWorkspaceWinOptionQuotes))).Visible = user.AllowOptionTrading
        AddItem(QuotesToolStrip, "menu.option.quotes.sheet", Sub() OpenWindow(New PTFormOptionQuotesSheet(False, True), GetType(PTWorkspaceWinOptionQuotesSheet))).Visible = user.AllowOptionTrading
        AddItem(QuotesToolStrip, "menu.option.map", Sub() OpenWindow(New PTFormOptionMap(False, True), GetType(PTWorkspaceWinOptionMap))).Visible = app.ShowOptionMap
        AddItem(QuotesToolStrip, "title.instrument.finder", Sub() OpenWindow(New PTFormFinder(False, True), GetType(PTWorkspaceWindow)))

        AddItem(HistoryToolStrip, "menu.historical.quotes.cash", Sub() OpenWindow(New PTFormHistoricalCashQuote(False, True), GetType(PTWorkspaceWinHistoricalCashQuotes)))
        AddItem(HistoryToolStrip, "menu.historical.quotes.options", Sub() OpenWindow(New PTFormHistoricalOptionQuotes(False, True), GetType(PTWorkspaceWinHistoricalOptionQuotes)))

        AddItem(DealerToolStrip, "menu.dealer.cash.summary", Sub() OpenWindow(New PTFormDealerCashSummary(False, True), GetType(PTWorkspaceWinDealerCashSummary)))
        AddItem(DealerToolStrip, "menu.dealer.option.summary", Sub() OpenWindow(New PTFormDealerOptionSummary(False, True), GetType(PTWorkspaceWinDealerOptionSummary)))
        AddItem(DealerToolStrip, "menu.dealer.routes", Sub() OpenWindow(New PTFormLiquidityProviders(False, True), GetType(PTWorkspaceWinLiquidityProviders)))
        AddItem(DealerToolStrip, "menu.dealer.configurations", Sub() OpenWindow(New PTFormConfiguration(False, True), GetType(PTWorkspaceWinConfiguration)))
        ' The whole dealer strip hides unless the user is a dealer and the dealer summary report
        ' is available, even though its buttons were added.
        DealerToolStrip.Visible = user.isDealer AndAlso app.reportsInfo.dealerSummaryIsAvailable

        AddItem(DealFlowToolStrip, "menu.dealer.deal.feed", Sub() OpenWindow(New PTFormTransListing(False, True), GetType(PTWorkspaceWinDealerTransListing)))
        ' DealFeedToolbarIsVisible reports exactly this value.
        DealFlowToolStrip.Visible = user.isDealer AndAlso app.reportsInfo.transactionListingIsAvailable

        AddItem(SettingsToolStrip, "menu.preferences", AddressOf Preferences_Click)
        AddItem(SettingsToolStrip, "title.trading.defaults", AddressOf TradingDefaults_Click)
        AddItem(SettingsToolStrip, "title.alerts", Sub() OpenWindow(New PTFormAlerts(False, True), GetType(PTWorkspaceWindow)))
        AddItem(SettingsToolStrip, "title.about", Sub() ShowDialogForm(New PTFormAbout(False, False)))

        AddItem(AccountsToolStrip, "menu.accounts", Sub() OpenWindow(New PTFormAccounts(False, True), GetType(PTWorkspaceWinAccounts)))
        AddItem(AccountsToolStrip, "menu.account.open.positions", Sub() OpenWindow(New PTFormOpenPositions(False, True), GetType(PTWorkspaceWinOpenPositions)))
        AddItem(AccountsToolStrip, "menu.account.closed.cancelled.positions", Sub() OpenWindow(New PTFormClosedCancelledPositions(False, True), GetType(PTWorkspaceWinClosedCancelledPositons)))
        AddItem(AccountsToolStrip, "menu.account.summary", Sub() OpenWindow(New PTFormAccountSummary(False, True), GetType(PTWorkspaceWinAccountSummary)))
        AddItem(AccountsToolStrip, "menu.account.options.summary", Sub() OpenWindow(New PTFormOptionSummary(False, True), GetType(PTWorkspaceWinAccountOptionsSummary))).Visible = user.AllowOptionTrading

        AddItem(ReportsToolStrip, "menu.reports", Sub() OpenWindow(New PTFormReports(False, True), GetType(PTWorkspaceWinReports)))
        AddItem(ContractSpecToolStrip, "menu.report.contract.spec", AddressOf ContractSpec_Click)

        AddItem(ChartsToolStrip, "menu.charts", Sub() OpenWindow(New PTFormChartFX(False, True), GetType(PTWorkspaceWinChartFX)))
        ' Only the strip's visibility depends on the premium chart permission. Its single button
        ' is always added.
        ChartsToolStrip.Visible = app.CanViewPremiumCharts()

        ' One button per tool type, each hidden unless the application shows that tool.
        AddToolItem("menu.tools.calculator", PTFormFXTools.FXToolTypes.OptionCalculator)
        AddToolItem("menu.tools.margin", PTFormFXTools.FXToolTypes.MarginCalculator)
        AddToolItem("menu.tools.model", PTFormFXTools.FXToolTypes.PricingModel)
        AddToolItem("menu.tools.risk.manager", PTFormFXTools.FXToolTypes.RiskManager)
        AddToolItem("menu.tools.strategy.optimizer.beta", PTFormFXTools.FXToolTypes.StrategyOptimizer)
        AddItem(ToolsToolStrip, "menu.optionquantfx", Sub() OpenWindow(New PTFormOptionQuant(False, True), GetType(PTWorkspaceWinOptionQuant))).Visible = app.ShowOptionQuant
        AddItem(ToolsToolStrip, "title.chat", AddressOf Chat_Click).Visible = PTFormTraderChat.IsChatServerAvailable

        ' The order ticket button shows when either cash or option trading is allowed.
        AddItem(OrdersToolStrip, "menu.order", AddressOf Order_Click).Visible = user.AllowCashTrading OrElse user.AllowOptionTrading
        AddItem(OrdersToolStrip, "title.create.group.order", Sub() OpenWindow(New PTFormGroupOrder(False, True), GetType(PTWorkspaceWinGroupOrder))).Visible = GroupItemsVisible
        ' Adjustments holds the site pages the session's tab list offers (CanViewTab: the tab has a URL).
        For Each tab As KeyValuePair(Of Integer, String) In app.bridgeTrader.TabNames()
            ' Copied into locals so that each button's lambda keeps its own tab id and title.
            Dim tabId As Integer = tab.Key
            Dim title As String = tab.Value
            ' These buttons carry no Tag, so Workspace_OnLanguageUpdate leaves their titles as the
            ' tab list gave them.
            If app.CanViewTab(tabId) Then AdjustmentsToolStrip.Items.Add(New ToolStripButton(title, Nothing, Sub() OpenBTPage(tabId, title)))
        Next
        ' The strip is hidden when no tab in the list has a page to view.
        AdjustmentsToolStrip.Visible = AdjustmentsToolStrip.Items.Count > 0
    End Sub

    ''' <summary>
    ''' Stores the string key in the Tag, so a language update can re-translate the text. The button
    ''' is returned so the caller can set its visibility.
    ''' </summary>
    Private Function AddItem(strip As ToolStrip, textKey As String, onClick As EventHandler) As ToolStripButton
        Dim item As New ToolStripButton(Main.Strings.GetValue(textKey), Nothing, onClick)
        item.Tag = textKey
        strip.Items.Add(item)
        Return item
    End Function

    Private Sub AddToolItem(textKey As String, toolType As PTFormFXTools.FXToolTypes)
        ' toolType is captured by the lambda, so each button opens its own tool. It also decides
        ' visibility through ShowTool.
        AddItem(ToolsToolStrip, textKey, Sub() OpenWindow(New PTFormFXTools(False, True, toolType, ""), GetType(PTWorkspaceWinFXTools))).Visible = Main.ptApplication.ShowTool(toolType)
    End Sub

    Private ReadOnly Property AllToolStrips As ToolStrip()
        Get
            ' A new array on every read, always holding the same thirteen strips in the order they
            ' were created.
            Return New ToolStrip() {FileToolStrip, QuotesToolStrip, HistoryToolStrip, DealerToolStrip, DealFlowToolStrip, SettingsToolStrip, AccountsToolStrip, AdjustmentsToolStrip, ReportsToolStrip, ChartsToolStrip, ToolsToolStrip, ContractSpecToolStrip, OrdersToolStrip}
        End Get
    End Property

    Private Sub Workspace_OnLanguageUpdate()
        For Each strip As ToolStrip In AllToolStrips
            For Each item As ToolStripItem In strip.Items
                ' Only items with a string Tag are re-translated, which means the ones added by
                ' AddItem.
                If TypeOf item.Tag Is String Then item.Text = Main.Strings.GetValue(CStr(item.Tag))
            Next
        Next
        UpdateStatusStripLanguage()
        Utilities.PTPresentationAdapters.InstrumentAdapter.UpdateLanguage(Me)
    End Sub

    ''' <summary>
    ''' The usual way a window opens: registered in the workspace, then docked where its category
    ''' places it.
    ''' </summary>
    Private Sub OpenWindow(form As Form, workspaceWinType As Type)
        ' The wait cursor is restored in Finally, so it resets even when opening fails. Errors are
        ' shown in a message box and not passed to the button's caller.
        Try
            Cursor = Cursors.WaitCursor
            OpenPTFormInWorkspace(form, workspaceWinType)
        Catch ex As Exception
            ApplicationModel.AppMsgBox.ErrorMsg(ex)
        Finally
            Cursor = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' A site page of the session's tab list, titled with the tab's name; its pop-ups open the same way.
    ''' </summary>
    Private Sub OpenBTPage(tabId As Integer, title As String)
        ' The tab id and title are set before OpenWindow, so the page is complete when the
        ' workspace registers and docks it.
        Dim page As New PTFormBTPages(False, True)
        page.tab_id = tabId
        page.Text = title
        OpenWindow(page, GetType(PTWorkspaceWinBTPages))
    End Sub

    Private Function ShowDialogForm(form As Form) As DialogResult
        ' The Using block disposes the dialog after it closes. Callers read only the returned
        ' result, never the form.
        Using form
            Return form.ShowDialog(Me)
        End Using
    End Function

    ''' <summary>
    ''' Log off restarts the program: the trader chat lets its window close only then; both modes
    ''' keep message boxes from showing while the program ends.
    ''' </summary>
    Private Sub CloseMain(result As DialogResult)
        ' Only Retry selects Restart. Any other result, Cancel here, selects a full application
        ' exit.
        ApplicationModel.ExitMode = If(result = DialogResult.Retry, ApplicationModel.ApplicationExitModes.Restart, ApplicationModel.ApplicationExitModes.ApplicationExit)
        ' Set before Close, so whoever shows this window reads the chosen result once it closes.
        DialogResult = result
        Close()
    End Sub

    ''' <summary>
    ''' A language chosen in the preferences is saved in the configuration and applied to every window.
    ''' </summary>
    Private Sub Preferences_Click(sender As Object, e As EventArgs)
        ' The language is captured before the dialog, and the follow-up runs only if it differs
        ' afterwards. This is checked whatever button closed the preferences dialog.
        Dim language As String = Main.config.parameters.language
        ShowDialogForm(New PTFormPreferences(False, False))
        If language <> Main.config.parameters.language Then
            ' Saves the configuration first, then reloads the strings, then updates the docked
            ' windows, and finally raises the workspace's language event.
            Main.config.Save()
            Main.SetLanguage()
            Main.workspace.mainGroup.UpdateLanguage()
            Main.workspace.RaiseOnUpdateLanguage()
        End If
    End Sub

    Private Sub ContractSpec_Click(sender As Object, e As EventArgs)
        Dim report As New PTFormReports(False, True)
        ' Opens the same reports window as the Reports button, with the contract specification
        ' flag set first.
        report.contractSpecification = True
        OpenWindow(report, GetType(PTWorkspaceWinReports))
    End Sub

    ''' <summary>
    ''' A closed chat window (close window, close all) is kept without a parent, still Visible: it is
    ''' docked again as at its first opening. Its waiting messages are then read.
    ''' </summary>
    Private Sub Chat_Click(sender As Object, e As EventArgs)
        Dim chat As PTFormTraderChat = PTFormTraderChat.GetSingleton()
        ' If no chat instance is available, nothing happens and the waiting count is kept.
        If chat Is Nothing Then Return
        mTraderChat = chat
        ' A chat that is still docked is only activated. A parentless one goes through OpenWindow
        ' again, like any new window.
        If chat.Parent IsNot Nothing Then
            chat.Activate()
        Else
            OpenWindow(chat, GetType(PTWorkspaceWinTraderChat))
        End If
        ' Opening the chat counts as reading the waiting messages, so the indicator returns to the
        ' bare title.
        mChatMessagesWaiting = 0
        ShowChatStatus()
    End Sub

    Private Sub TradingDefaults_Click(sender As Object, e As EventArgs)
        ' Only OK saves the configuration and refreshes the order preference label. Any other
        ' result leaves both unchanged.
        If ShowDialogForm(New PTFormTradingDefaults(False, False)) = DialogResult.OK Then
            Main.config.Save()
            ShowOrderPreference()
        End If
    End Sub

    Private Sub Order_Click(sender As Object, e As EventArgs)
        Dim orderForm As IOrderForm = GetOrderForm()
        ' The ticket is initialised with the user's operation type before it displays itself.
        orderForm.InitializeForm(Main.GetUserOperationType())
        orderForm.DisplayForm()
    End Sub

    Private Sub NewWorkspace_Click(sender As Object, e As EventArgs)
        Using wizard As New PTFormNew(False, False)
            ' The new workspace loads only when the wizard returns OK and a template is selected.
            If wizard.ShowDialog(Me) = DialogResult.OK AndAlso wizard.selectedTemplate IsNot Nothing Then
                Main.workspace.LoadFromTemplate(wizard.selectedTemplate)
                ShowWorkspace()
            End If
        End Using
    End Sub

    Private Sub OpenWorkspace_Click(sender As Object, e As EventArgs)
        Using dialog As New OpenFileDialog()
            dialog.Filter = Main.Strings.GetValue("other.filter.open.save.workspace.file")
            ' Cancelling the file dialog leaves the current workspace untouched.
            If dialog.ShowDialog(Me) <> DialogResult.OK Then Return
            Try
                ' If Load throws, ShowWorkspace is skipped and the error is shown instead.
                Main.workspace.Load(dialog.FileName)
                ShowWorkspace()
            Catch ex As Exception
                ApplicationModel.AppMsgBox.ErrorMsg("error.cannot.load.workspace", ex)
            End Try
        End Using
    End Sub

    Private Sub SaveWorkspace_Click(sender As Object, e As EventArgs)
        ' An unnamed workspace is sent through Save As, so the user picks a file.
        If Main.workspace.fileName = "" Then
            SaveWorkspaceAs_Click(sender, e)
        Else
            SaveWorkspace(Main.workspace.fileName)
        End If
    End Sub

    Private Sub SaveWorkspaceAs_Click(sender As Object, e As EventArgs)
        Using dialog As New SaveFileDialog()
            dialog.Filter = Main.Strings.GetValue("other.filter.open.save.workspace.file")
            If dialog.ShowDialog(Me) = DialogResult.OK Then SaveWorkspace(dialog.FileName)
        End Using
    End Sub

    Private Sub SaveWorkspace(fileName As String)
        Try
            ' Update gathers the open windows' state into the workspace before Save writes it.
            ' Failures are reported in a message box and not rethrown.
            Main.workspace.Update()
            Main.workspace.Save(fileName)
        Catch ex As Exception
            ApplicationModel.AppMsgBox.ErrorMsg("error.cannot.save.workspace", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Mirrors the later steps of OnLoad after a load. It applies styles, replaces the manager's
    ''' alerts with the loaded workspace's, shows its windows and sets the tab strip colour.
    ''' </summary>
    Private Sub ShowWorkspace()
        Main.workspace.ApplyStyles()
        mAlertManager.Update(Main.workspace.priceAlerts.items)
        Main.workspace.mainGroup.Show(ApplicationModel.GetBenchmarker())
        UpdateStyle()
    End Sub
#End Region
End Class
End Namespace
