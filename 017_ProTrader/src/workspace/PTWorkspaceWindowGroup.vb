Imports EvtaTro.ProTrader.Model.Interfaces
Imports System.Xml.Serialization
Imports Telerik.WinControls.UI.Docking
Imports ProTrader.Controls
Imports ProTrader.Forms
Imports Models.Application
Imports Models.Workspace
Imports System.ComponentModel
Imports System.IO
Imports System.Math

Namespace workspace

    Public Class PTWorkspaceWindowGroup
        Private mLoading As Boolean
        Private mChanged As Boolean
        Private mFromTemplate As Boolean
        ''' <summary>
        ''' This starts as True. Until AddWorkspaceChangedEventHandlers runs, any change event
        ''' routed to IPeristence_Changed sets changed to False rather than True.
        ''' </summary>
        Private mIsWorkspaceSaveEventHandlersRemoved As Boolean = True

        ''' <summary>
        ''' The XmlArrayItem list maps each element name to a concrete window class, so the
        ''' XmlSerializer can write and rebuild the mixed Items list. XmlSerializer rejects a class
        ''' it was not told about, so a window class put into Items needs an entry here. Every
        ''' listed type must also be a PTWorkspaceWindow, because the Search methods cast each item
        ''' to it.
        ''' </summary>
        <XmlArrayItem(ElementName:="WinDealerOptionSummary", IsNullable:=False, [Type]:=GetType(PTWorkspaceWinDealerOptionSummary), [Namespace]:="http://www.workspace-layout.example")> _
<XmlArrayItem(ElementName:="WinDealerCashSummary", IsNullable:=False, [Type]:=GetType(PTWorkspaceWinDealerCashSummary), [Namespace]:="http://www.workspace-layout.example")> _
<XmlArrayItem(ElementName:="WinChartStation", IsNullable:=False, [Type]:=GetType(PTWorkspaceWinChartStation), [Namespace]:="http://www.workspace-layout.example")> _
<XmlArrayItem(ElementName:="WinAccountOptionsSummary", IsNullable:=False, [Type]:=GetType(PTWorkspaceWinAccountOptionsSummary), [Namespace]:="http://www.workspace-layout.example")> _
<XmlArrayItem(ElementName:="WinClosedCancelledPositions", IsNullable:=False, [Type]:=GetType(PTWorkspaceWinClosedCancelledPositons), [Namespace]:="http://www.workspace-layout.example")> _
<XmlArrayItem(ElementName:="WinHistoricalOptionQuotes", IsNullable:=False, [Type]:=GetType(PTWorkspaceWinHistoricalOptionQuotes), [Namespace]:="http://www.workspace-layout.example")> _
<XmlArrayItem(ElementName:="WinChartFX", IsNullable:=False, [Type]:=GetType(PTWorkspaceWinChartFX), [Namespace]:="http://www.workspace-layout.example")> _
<XmlArrayItem(ElementName:="WinAccounts", IsNullable:=False, [Type]:=GetType(PTWorkspaceWinAccounts), [Namespace]:="http://www.workspace-layout.example")> _
<XmlArrayItem(ElementName:="WinOrder", IsNullable:=False, [Type]:=GetType(PTWorkspaceWinOrder), [Namespace]:="http://www.workspace-layout.example")> _
<XmlArrayItem(ElementName:="WinOptionQuant", IsNullable:=False, [Type]:=GetType(PTWorkspaceWinOptionQuant), [Namespace]:="http://www.workspace-layout.example")> _
<XmlArrayItem(ElementName:="WinReports", IsNullable:=False, [Type]:=GetType(PTWorkspaceWinReports), [Namespace]:="http://www.workspace-layout.example")> _
<XmlArrayItem(ElementName:="WinBTPages", IsNullable:=False, [Type]:=GetType(PTWorkspaceWinBTPages), [Namespace]:="http://www.workspace-layout.example")> _
<XmlArrayItem(ElementName:="WinTraderChat", IsNullable:=False, [Type]:=GetType(PTWorkspaceWinTraderChat), [Namespace]:="http://www.workspace-layout.example")> _
<XmlArrayItem(ElementName:="WinPriceAlerts", IsNullable:=False, [Type]:=GetType(PTWorkspacePriceAlerts), [Namespace]:="http://www.workspace-layout.example")> _
<XmlArrayItem(ElementName:="WinGroupOrder", IsNullable:=False, [Type]:=GetType(PTWorkspaceWinGroupOrder), [Namespace]:="http://www.workspace-layout.example")> _
<XmlArrayItem(ElementName:="WinFXTools", IsNullable:=False, [Type]:=GetType(PTWorkspaceWinFXTools), [Namespace]:="http://www.workspace-layout.example")> _
<XmlArrayItem(ElementName:="WinDealerTransListing", IsNullable:=False, [Type]:=GetType(PTWorkspaceWinDealerTransListing), [Namespace]:="http://www.workspace-layout.example")> _
<XmlArrayItem(ElementName:="WinOrderTicketView", IsNullable:=False, [Type]:=GetType(PTWorkspaceWinOrderTicketView), [Namespace]:="http://www.workspace-layout.example")> _
<XmlArrayItem(ElementName:="WinOptionMap", IsNullable:=False, [Type]:=GetType(PTWorkspaceWinOptionMap), [Namespace]:="http://www.workspace-layout.example")> _
<XmlArrayItem(ElementName:="WinAccountSummary", IsNullable:=False, [Type]:=GetType(PTWorkspaceWinAccountSummary), [Namespace]:="http://www.workspace-layout.example")> _
<XmlArrayItem(ElementName:="WinCashQuoteExp", IsNullable:=False, [Type]:=GetType(PTWorkspaceWinCashQuoteExp), [Namespace]:="http://www.workspace-layout.example")> _
<XmlArrayItem(ElementName:="WinCashQuote", IsNullable:=False, [Type]:=GetType(PTWorkspaceWinCashQuote), [Namespace]:="http://www.workspace-layout.example")> _
<XmlArrayItem(ElementName:="WinHistoricalCashQuotes", IsNullable:=False, [Type]:=GetType(PTWorkspaceWinHistoricalCashQuotes), [Namespace]:="http://www.workspace-layout.example")> _
<XmlArrayItem(ElementName:="Window", IsNullable:=False, [Type]:=GetType(PTWorkspaceWindow), [Namespace]:="http://www.workspace-layout.example")> _
<XmlArrayItem(ElementName:="WinOptionQuotes", IsNullable:=False, [Type]:=GetType(PTWorkspaceWinOptionQuotes), [Namespace]:="http://www.workspace-layout.example")> _
<XmlArrayItem(ElementName:="WinLiquidityProviders", IsNullable:=False, [Type]:=GetType(PTWorkspaceWinLiquidityProviders), [Namespace]:="http://www.workspace-layout.example")> _
<XmlArrayItem(ElementName:="WinConfiguration", IsNullable:=False, [Type]:=GetType(PTWorkspaceWinConfiguration), [Namespace]:="http://www.workspace-layout.example")> _
<XmlArrayItem(ElementName:="WinOptionQuotesSheet", IsNullable:=False, [Type]:=GetType(PTWorkspaceWinOptionQuotesSheet), [Namespace]:="http://www.workspace-layout.example")> _
<XmlArrayItem(ElementName:="WinOpenPositions", IsNullable:=False, [Type]:=GetType(PTWorkspaceWinOpenPositions), [Namespace]:="http://www.workspace-layout.example")> _
        Public Items As New ArrayList

        Public ClientSize As Size


        Public Event OnLoadProgress(ByVal progress As Integer)

        Public Event OnChanged()

        <XmlIgnore()> Public Property loading() As Boolean
            Get
                Return mLoading
            End Get
            Set(ByVal Value As Boolean)
                mLoading = Value
            End Set
        End Property

        <XmlIgnore()> Public Property changed() As Boolean
            Get
                Return mChanged
            End Get
            Set(ByVal Value As Boolean)
                mChanged = Value
                ' OnChanged is raised only when the value becomes True outside a load. Setting
                ' False never raises it, and values set while mLoading is True are stored without
                ' raising it.
                If mChanged And Not mLoading Then
                    RaiseEvent OnChanged()
                End If
            End Set
        End Property

        <XmlIgnore()> Public Property fromTemplate() As Boolean
            Get
                Return mFromTemplate
            End Get
            Set(ByVal Value As Boolean)
                mFromTemplate = Value
            End Set
        End Property

        ''' <summary>
        ''' Only rename the main window tab title if we never edited it.
        ''' </summary>
        ''' <remarks></remarks>
        Private Sub UpdateMainTabStrip()
            Dim ptItem As PTTabItem
            For Each ptItem In Main.Main.mainForm.MainTabStrip.Items
                ' Matching uses the English title the tab was created with, exact and
                ' case-sensitive. Tabs with any other creation title keep their current text.
                If ptItem.IsTitleEdited = False Then
                    If ptItem.TitleOnCreation.Equals("Spot Trading", StringComparison.InvariantCulture) Then
                        ptItem.Text = Main.Main.Strings.GetValue("label.spot.trading.titlecase")
                    ElseIf ptItem.TitleOnCreation.Equals("Options Trading", StringComparison.InvariantCulture) Then
                        ptItem.Text = Main.Main.Strings.GetValue("label.options.trading.titlecase")
                    ElseIf ptItem.TitleOnCreation.Equals("Trading", StringComparison.InvariantCulture) Then
                        ptItem.Text = Main.Main.Strings.GetValue("label.trading.titlecase")
                    ElseIf ptItem.TitleOnCreation.Equals("Tools", StringComparison.InvariantCulture) Then
                        ptItem.Text = Main.Main.Strings.GetValue("menu.view.toolbars.tools")
                    ElseIf ptItem.TitleOnCreation.Equals("Reports", StringComparison.InvariantCulture) Then
                        ptItem.Text = Main.Main.Strings.GetValue("title.reports")
                    ElseIf ptItem.TitleOnCreation.Equals("Risk Management", StringComparison.InvariantCulture) Then
                        ptItem.Text = Main.Main.Strings.GetValue("label.risk.management.titlecase")
                    ElseIf ptItem.TitleOnCreation.Equals("Options Tools", StringComparison.InvariantCulture) Then
                        ptItem.Text = Main.Main.Strings.GetValue("label.options.tools.titlecase")
                    ElseIf ptItem.TitleOnCreation.Equals("Customer Administration", StringComparison.InvariantCulture) Then
                        ptItem.Text = Main.Main.Strings.GetValue("label.customer.administration.titlecase")
                    End If
                End If
            Next
        End Sub

        Public Function Search(ByVal name As String) As PTWorkspaceWindow
            Dim o As Object
            For Each o In Items
                Dim win As PTWorkspaceWindow = CType(o, PTWorkspaceWindow)
                ' The first entry with that name is returned.
                If win.name = name Then
                    Return win
                End If
            Next
            Return Nothing
        End Function

        Public Function Search(ByVal id As Integer) As PTWorkspaceWindow
            Dim o As Object
            For Each o In Items
                Dim win As PTWorkspaceWindow = CType(o, PTWorkspaceWindow)
                If win.id = id Then
                    Return win
                End If
            Next
            Return Nothing
        End Function

        Public Function Search(ByRef aForm As Form) As PTWorkspaceWindow
            Dim o As Object
            For Each o In Items
                Dim win As PTWorkspaceWindow = CType(o, PTWorkspaceWindow)
                If Not win.Form Is Nothing Then
                    If win.Form.GetType.Equals(aForm.GetType) Then
                        ' A form without a FormSettings tag never matches. Type alone is not
                        ' enough, because several windows can host the same form type; the mapper
                        ' id tells them apart.
                        If Not aForm.Tag Is Nothing AndAlso TypeOf (aForm.Tag) Is FormSettings Then
                            If win.dockWorkspaceWindowMapperId.Equals(CType(aForm.Tag, FormSettings).DockWorkspaceWindowMapperId) Then
                                Return win
                            End If
                        End If
                    End If
                End If
            Next
            Return Nothing
        End Function


        ''' <summary>
        ''' Just need to know that a window type is loaded
        ''' </summary>
        ''' <param name="aFormType"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function IsLoaded(ByRef aFormType As Type) As Boolean
            Dim ptwindow As Object
            For Each ptwindow In Items
                Dim win As PTWorkspaceWindow = CType(ptwindow, PTWorkspaceWindow)
                ' This needs an exact type match; a form of a derived type does not count.
                If Not win.Form Is Nothing AndAlso win.Form.GetType.Equals(aFormType) Then
                    Return True
                End If
            Next
            Return False
        End Function

        ''' <summary>
        ''' Create new PTTabItem with RadDock and add to MainTabStrip
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function AddNewRadDockHostedTab() As PTTabItem
            ' The new tab is titled "Tab1" and selected at once, so GetActiveDock can reach its
            ' dock through SelectedTab.
            Dim tabItem As New PTTabItem("Tab1", True)
            Dim dockControl As New PTRadDock(Models.Application.ApplicationModel.AppMsgBox)
            SetPTRadDockProperties(dockControl)
            tabItem.ContentPanel.Controls.Add(dockControl)
            Main.Main.mainForm.MainTabStrip.Items.Add(tabItem)
            Main.Main.mainForm.MainTabStrip.SelectItem(tabItem)
            Return tabItem
        End Function

        Public Function GetNewFormId() As Guid
            Return Guid.NewGuid()
        End Function

        ''' <summary>
        ''' PTRadDock objects are set to invisible during Workspace.Show
        ''' </summary>
        ''' <remarks>to speed up the loading process of dockcontrols (losing its visual state)</remarks>
        ''' 
        Private Sub ShowAllPTRadDockControls()
            Dim tabItem As PTTabItem
            For Each tabItem In Main.Main.mainForm.MainTabStrip.Items
                ' Only the first control of each content panel is treated as its dock.
                If tabItem.ContentPanel.Controls.Count > 0 Then
                    CType(tabItem.ContentPanel.Controls.Item(0), PTRadDock).Visible = True
                End If
            Next
        End Sub

        ''' <summary>
        ''' Figure out the placeholder occurance for a specific window name
        ''' </summary>
        ''' <param name="ptDockWindow"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Private Function DockWindowPlaceholderCount(ByRef dockControl As PTRadDock, ByRef ptDockWindow As DockWindow) As Integer
            ' The count includes ptDockWindow itself. With three placeholders sharing a
            ' DockWindowName, each of them gets 3.
            Dim currentCount As Integer = 1
            Dim dockWin As DockWindow

            'Placeholder window type assumed
            Dim ptDockWindowPlaceholder As DockWindowPlaceholder = ptDockWindow

            For Each dockWin In dockControl.DockWindows
                'Only run this code if dockWindow name is the same as the current being run in Workspace.Show
                If Not dockWin.Equals(ptDockWindow) Then
                    'Since ptDockWindow is a placeholder we compare the name of that 
                    'placeholder window with the name of all the other stored in dockWindows
                    If TypeOf (dockWin) Is DockWindowPlaceholder Then
                        'Compare the DockWindowName property of Placeholder windows
                        If (CType(dockWin, DockWindowPlaceholder).DockWindowName.Equals(ptDockWindowPlaceholder.DockWindowName, StringComparison.InvariantCulture)) Then

                            currentCount += 1
                        End If
                    End If

                End If
            Next

            Return currentCount
        End Function

        ''' <summary>
        ''' Set basic properties and add to the MainTabStrip 
        ''' </summary>
        ''' <param name="dockControl"></param>
        ''' <remarks>This is not called when the user click "New Window" in the UI. This is the internal instantiation to 
        ''' set properties and add the control to a mainTabstrip PTTabItem.</remarks>
        Private Sub SetPTRadDockProperties(ByRef dockControl As PTRadDock)
            ' UnloadPTRadDock removes these same three handlers.
            AddHandler dockControl.Changed, AddressOf IPeristence_Changed

            AddHandler dockControl.DockWindowClosing, AddressOf DockWindow_Closing

            AddHandler dockControl.EditWindowCaptionClick, AddressOf EditWindowCaptionMenuItem_Click
        End Sub

        Public Sub IPeristence_Changed(ByVal sender As Object, ByVal e As EventArgs)
            ' The flag decides the value. After AddWorkspaceChangedEventHandlers it is False, so
            ' every change marks the workspace dirty. After RemoveWorkspaceChangedEventHandlers it
            ' is True, so events from handlers still attached clear changed instead.
            Me.changed = Not mIsWorkspaceSaveEventHandlersRemoved
        End Sub

        ''' <summary>
        '''   for each PTTabItem.RadDock.DockWindows -> PTRadDock.DockWindow -> PTentry.form
        '''   and add an event handler to the workspace changed event
        ''' </summary>
        ''' <remarks>When a workspace is created but not shown 
        ''' then subsequently saved this method was missed out and hence changes to open windows were not 
        ''' detected and so not saved in the XML workspace.</remarks>
        Private Sub AddLoadedFormsWorkspaceChangedEventHandlers()
            Dim tabItem As PTTabItem
            Dim tabContent As PTRadDock
            For Each tabItem In Main.Main.mainForm.MainTabStrip.Items
                If tabItem.ContentPanel.Controls.Count > 0 Then
                    tabContent = tabItem.ContentPanel.Controls.Item(0)
                    For Each dockEntry As DockWindow In tabContent.DockWindows
                        If dockEntry.Controls.Count > 0 Then
                            Dim current_form As Form = Nothing
                            current_form = dockEntry.Controls.Item(0)
                            If (Not current_form Is Nothing) Then
                                ' Only the first control of each dock window is checked, and only
                                ' forms implementing IPersistence are subscribed.
                                If TypeOf current_form Is IPersistence Then
                                    AddHandler CType(current_form, IPersistence).Changed, AddressOf IPeristence_Changed
                                End If
                            End If
                        End If
                    Next
                End If
            Next
        End Sub

        ''' <summary>
        ''' Remove wired events and dispose
        ''' </summary>
        ''' <remarks></remarks>
        Private Sub UnloadPTRadDock(ByVal dockControl As PTRadDock)
            If Not dockControl Is Nothing Then
                ' Windows are closed before the handlers are removed, so any DockWindowClosing
                ' raised by CloseAllWindows still reaches DockWindow_Closing.
                dockControl.CloseAllWindows()

                RemoveHandler dockControl.Changed, AddressOf IPeristence_Changed

                RemoveHandler dockControl.DockWindowClosing, AddressOf DockWindow_Closing

                RemoveHandler dockControl.EditWindowCaptionClick, AddressOf EditWindowCaptionMenuItem_Click

                If Not dockControl.IsDisposed Then
                    dockControl.Dispose()
                End If
            End If
        End Sub

        ''' <summary>
        ''' Runs when a user clicks on the "x" to close a dockwindow
        ''' </summary>
        ''' <param name="sender"></param>
        ''' <param name="e"></param>
        ''' <remarks></remarks>
        Private Sub DockWindow_Closing(ByVal sender As System.Object, ByVal e As DockWindowCancelEventArgs)
            Dim current_form As Form
            Try
                'Windows contain only one form but form can sit on multiple windows
                If Not e.DockWindow Is Nothing AndAlso Not e.DockWindow.CloseAction = DockWindowCloseAction.Hide AndAlso e.DockWindow.Controls.Count > 0 Then
                    current_form = CType(e.DockWindow.Controls.Item(0), Form)

                    ' The chat form is taken out of its window before RemoveWindow, so it is not
                    ' disposed with the window. Its size and settings are reset for the next time it
                    ' is docked, which then goes as its first docking went.
                    If TypeOf current_form Is PTFormTraderChat Then
                        Me.FormClosed(current_form)
                        'Don't dispose of the PTFormTraderChat
                        'Remove the Form and "Minimize" it, so remove it from the PTRadDockWindow
                        e.DockWindow.Controls.RemoveAt(0)
                        current_form.Size = PTFormTraderChat.DefaultWindowSize
                        current_form.Tag = Nothing
                        CType(sender, RadDock).RemoveWindow(e.DockWindow)
                    Else
                        Dim Pers As IPersistence = Nothing
                        If TypeOf current_form Is IPersistence Then
                            Pers = current_form
                        End If
                        If Not Pers Is Nothing Then
                            ' The handler is removed before Close, so the closing form no longer
                            ' reports changes to this group.
                            RemoveHandler Pers.Changed, AddressOf IPeristence_Changed
                        End If

                        current_form.Close()

                        If Not current_form.Tag Is Nothing AndAlso TypeOf (current_form.Tag) Is FormSettings Then

                            'If you already have a  criteria form loaded and cancel the hide it would throw an error 
                            'for an attempt to load a use a disposed of form. So we check if we cancelled the close first
                            'The blocking does not happen for PTFormTraderChat. It would be unfair to the user for the chat server to not always receive messages.
                            If CType(current_form.Tag, FormSettings).IsFormCloseCancelled Then
                                If Not Pers Is Nothing Then
                                    AddHandler Pers.Changed, AddressOf IPeristence_Changed
                                End If
                                e.Cancel = True
                                Return
                            End If
                        End If
                        Me.FormClosed(current_form)
                        ' This is reached only when the close was not cancelled. The window is
                        ' removed from the dock first, and the form is disposed last.
                        CType(sender, RadDock).RemoveWindow(e.DockWindow)
                        current_form.Dispose()
                    End If
                End If
            Catch ex As Exception
                ' Any error is shown to the user instead of escaping from the dock's closing
                ' event.
                ApplicationModel.AppMsgBox.ErrorMsg(ex)
            End Try
        End Sub

        ''' <summary>
        ''' See PTForm.vb "ToolTip.Text = ptMenuStrings.GetValue("workspace.window.captionedit.label")"
        ''' </summary>
        ''' <param name="sender"></param>
        ''' <param name="e"></param>
        ''' <remarks></remarks>
        Private Sub EditWindowCaptionMenuItem_Click(ByVal sender As Object, ByVal e As EventArgs)
            If TypeOf sender Is DockWindow Then
                Dim sdw As DockWindow = CType(sender, DockWindow)
                Dim dlgTitleEditor As New PTTabTitleEditDialog(PTTabTitleEditDialog.TargetType.Window, sdw)
                AddHandler dlgTitleEditor.FormClosing, AddressOf Me.OnWindowTitleDialogClosing
                dlgTitleEditor.Title = sdw.Text
                dlgTitleEditor.TopMost = True
                dlgTitleEditor.Show(Main.Main.mainForm)
            End If

        End Sub

        ''' <summary>
        ''' If PTTabTitleEditDialog.DialogResult is "OK" then set title.
        ''' </summary>
        ''' <param name="sender"></param>
        ''' <param name="e"></param>
        ''' <remarks></remarks>
        Private Sub OnWindowTitleDialogClosing(ByVal sender As Object, ByVal e As FormClosingEventArgs)
            Dim dlgTitleEditor As PTTabTitleEditDialog = CType(sender, PTTabTitleEditDialog)
            If dlgTitleEditor.DialogResult = DialogResult.OK Then
                Dim sdw As DockWindow = CType(dlgTitleEditor.ActiveDockWindow, DockWindow)
                If Not sdw Is Nothing AndAlso sdw.Controls.Count > 0 Then
                    Dim win As Form = CType(sdw.Controls.Item(0), Form)
                    ' changed is set only when the title really differs, using a culture-aware
                    ' comparison. The title and IsTitleEdited are applied even when it is the
                    ' same.
                    If Not win.Text.Equals(dlgTitleEditor.Title, StringComparison.CurrentCulture) Then
                        changed = True
                    End If
                    win.Text = dlgTitleEditor.Title
                    sdw.SetCaption(win.Text)
                    If Not win.Tag Is Nothing AndAlso TypeOf (win.Tag) Is Forms.FormSettings Then
                        CType(win.Tag, Forms.FormSettings).IsTitleEdited = True
                    End If
                End If
            End If
        End Sub

        ''' <summary>
        ''' Search using form class name as Unique Key
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Private Function GetForm(ByRef ptFormType As String, ByRef ptFormGuid As String) As Form
            ' Matching uses both the type name and the mapper guid, compared ordinally. A form
            ' already created for the entry is returned again, so placeholders sharing one guid
            ' share one form instance. A missing form is built here by CreateForm, timed under the
            ' "ctor" benchmark section, and given fresh FormSettings.
            Dim foundForm As Form = Nothing
            Dim o As Object
            For Each o In Items
                Dim win As PTWorkspaceWindow = CType(o, PTWorkspaceWindow)
                If (ptFormType.Equals(win.FormType.ToString(), StringComparison.Ordinal) AndAlso (ptFormGuid.Equals(win.dockWorkspaceWindowMapperId.ToString(), StringComparison.Ordinal))) Then
                    If win.Form Is Nothing Then
                        Dim bm = ApplicationModel.GetBenchmarker()
                        Using ApplicationModel.CreateBenchmarkingSection(bm, "ctor")
                            foundForm = win.CreateForm()
                        End Using
                        If Not foundForm Is Nothing Then
                            win.Form = foundForm
                            Dim settings As Forms.FormSettings = New Forms.FormSettings()
                            foundForm.Tag = settings
                            If TypeOf (foundForm) Is Forms.PTForm Then
                                CType(foundForm, Forms.PTForm).workspaceWindow = win
                                CType(foundForm, Forms.PTForm).FormBM = bm
                            End If
                        End If
                    Else
                        foundForm = win.Form
                    End If
                    ' The mapper id and title-edited flag are copied from the entry on every
                    ' lookup. The loop ends only when the form carries FormSettings; otherwise
                    ' later entries are still checked.
                    If Not foundForm Is Nothing AndAlso Not foundForm.Tag Is Nothing AndAlso TypeOf (foundForm.Tag) Is Forms.FormSettings Then
                        CType(foundForm.Tag, Forms.FormSettings).DockWorkspaceWindowMapperId = win.dockWorkspaceWindowMapperId
                        CType(foundForm.Tag, Forms.FormSettings).IsTitleEdited = win.dockWorkspaceWindowTitleEdited
                        Exit For
                    End If
                End If
            Next
            Return foundForm
        End Function

        ''' <summary>
        ''' Builds the tabs and dock windows of the workspace
        ''' </summary>
        ''' <param name="bm">Benchmarker</param>
        ''' <remarks>Runs when workspace selected in WorkspaceManager</remarks>
        Public Sub Show(ByVal bm As IBenchmarker)
            Dim currentProgress As Integer
            Dim totalProgress As Integer

            Try
                'Clear object that keeps track of open and loaded windows
                totalProgress = 0
                ' mLoading stays True until the Finally block, so changed values set during the
                ' restore raise no OnChanged. CloseAllTabs below unloads every dock of the
                ' previous workspace before the new tabs are added.
                mLoading = True
                'When you select a new workspace close all other workspaces' tabs
                Main.Main.workspace.mainGroup.CloseAllTabs()

                ' The main window's bounds and toolstrips, where the workspace was saved with them.
                If Main.Main.workspace.mainForm IsNot Nothing Then Main.Main.workspace.mainForm.CopyTo(Main.Main.mainForm)

                Dim selectedTabItem As PTTabItem = Nothing

                'MainTabStrip background color
                Main.Main.mainForm.MainTabStrip.BackColor = Main.Main.workspace.styles.radTabStrip.backColor.ToColor

                If Not Main.Main.workspace.DockLayout Is Nothing Then
                    If Main.Main.workspace.DockLayout.TabLayoutList.Count = 0 Then
                        'Show PTRadDock added in Workspace.Load
                        Main.Main.mainForm.MainTabStrip.Visible = True
                    Else
                        For Each tab As PTWorkspaceDockLayout.TabLayout In Main.Main.workspace.DockLayout.TabLayoutList
                            'Triggers Event Main.MainTabStripItems_CollectionChanged
                            Dim ptItem As New PTTabItem(tab)
                            Main.Main.mainForm.MainTabStrip.Items.Add(ptItem)

                            'Trigger event Main.mainForm.MainTabStrip_SelectedTabChanged and sets CurrentTabItemSelected
                            Main.Main.mainForm.MainTabStrip.SelectItem(ptItem)

                            If tab.IsSelectedTab Then
                                selectedTabItem = ptItem
                            End If
                        Next

                        'Trigger event Main.mainForm.MainTabStrip_SelectedTabChanged and sets CurrentTabItemSelected
                        Main.Main.mainForm.MainTabStrip.SelectItem(selectedTabItem)

                        Main.Main.mainForm.MainTabStrip.Visible = True


                        'Depending on the user settings for each one loads the dock layouts
                        Dim dockControl As PTRadDock
                        For Each ptItem As PTTabItem In Main.Main.mainForm.MainTabStrip.Items
                            If Not String.IsNullOrEmpty(ptItem.DockLayoutXml) Then
                                dockControl = New PTRadDock(Models.Application.ApplicationModel.AppMsgBox)
                                ' Docks stay hidden while their layout XML loads.
                                ' ShowAllPTRadDockControls makes them all visible once every tab
                                ' is built.
                                dockControl.Visible = False

                                SetPTRadDockProperties(dockControl)

                                'Trigger event Main.MainTabStripItems_CollectionChanged
                                ptItem.ContentPanel.Controls.Add(dockControl)

                                ' Finally ends the transaction block even when LoadFromXml throws.
                                dockControl.BeginTransactionBlock(False)
                                Try
                                    Using stream As New StringReader(ptItem.DockLayoutXml)
                                        dockControl.LoadFromXml(stream)
                                    End Using
                                Finally
                                    dockControl.EndTransactionBlock()
                                End Try
                            End If
                        Next
                        ShowAllPTRadDockControls()
                        'Trigger Event Main.MainTabStripItems_CollectionChanged
                        For Each tabItem As PTTabItem In Main.Main.mainForm.MainTabStrip.Items
                            ' LoadDockWindows attaches the forms before ShowDockWindows calls
                            ' Show, so each form is already a docked child when it is shown.
                            If TypeOf (tabItem.ContentPanel.Controls.Item(0)) Is PTRadDock Then
                                Dim tabDock As PTRadDock = CType(tabItem.ContentPanel.Controls.Item(0), PTRadDock)
                                Using ApplicationModel.CreateBenchmarkingSection(bm, "loadwindows")
                                    LoadDockWindows(tabDock)
                                End Using
                                Using ApplicationModel.CreateBenchmarkingSection(bm, "showwindows")
                                    ShowDockWindows(tabDock)
                                End Using
                            End If
                            Try
                                'This is a progress base on the total number of screens to be opened
                                totalProgress += 1
                                Dim denominator As Integer
                                If Items.Count = 0 Then
                                    denominator = 1
                                Else
                                    denominator = Items.Count
                                End If
                                ' This is an integer percentage of tabs processed over the window
                                ' count in Items. With 4 items, after the second tab it is 2 * 100
                                ' \ 4 = 50. An Items.Count of zero uses 1 as the denominator.
                                currentProgress = (totalProgress * 100) \ denominator
                                RaiseEvent OnLoadProgress(currentProgress)
                            Catch
                                'Avoid divide by 0
                            End Try
                        Next
                    End If

                    ' Closing the chat window does not dispose the chat form, so it is restyled
                    ' here even when it is not in the restored layout.
                    Dim chatForm = PTFormTraderChat.GetSingleton
                    If chatForm IsNot Nothing Then
                        chatForm.UpdateStyle()
                    End If

                    UpdateMainTabStrip()
                    Return
                Else
                    ' With no saved layout, the window list is emptied and only the tab strip is
                    ' shown.
                    Items.Clear()
                    Main.Main.mainForm.MainTabStrip.Visible = True
                    Return
                End If
            Finally
                ' This runs on both Return paths and on an exception. Resetting changed discards
                ' whatever the restore itself set, and setting False raises no OnChanged. The
                ' change handlers are attached last, after mLoading is cleared.
                changed = False
                mLoading = False

                AddWorkspaceChangedEventHandlers()
            End Try
        End Sub

        ''' <summary>
        ''' Make visible the existing window's components
        ''' </summary>
        ''' <param name="dockControl"></param>
        ''' <remarks></remarks>
        Public Sub ShowDockWindows(ByVal dockControl As PTRadDock)
            ' isShown is set before any form is shown.
            dockControl.isShown = True
            Dim dockWin As DockWindow
            For Each dockWin In dockControl.DockWindows
                For Each childControl As Control In dockWin.Controls
                    If TypeOf childControl Is Form Then
                        CType(childControl, Form).Show()
                    End If
                Next
            Next

        End Sub

        ''' <summary>
        ''' Load Guid-mapped windows into PTRadDock
        ''' </summary>
        ''' <param name="dockControl"></param>
        ''' <remarks></remarks>
        Public Sub LoadDockWindows(ByVal dockControl As PTRadDock)
            ' dockWindowDict collects windows to drop, and dockWindowNameDict collects placeholder
            ' names to apply. Both are acted on only after the loop, so DockWindows is not changed
            ' while it is being enumerated.
            Dim dockWindowDict As New Dictionary(Of DockWindow, RadDock)
            Dim dockWindowNameDict As New Dictionary(Of DockWindow, String)
            Dim dockWin As DockWindow

            dockControl.isInitialized = True

            For Each dockWin In dockControl.DockWindows
                ' Hidden windows are neither loaded nor removed; they stay in the layout
                ' unchanged.
                If dockWin.DockState <> DockState.Hidden Then
                    Dim dockForm As Form = Nothing

                    'The DockWindowName for Placeholder is a GUID that is passed to the workspace's win object's dockWorkspaceWindowMapperId property 
                    Dim dwName = String.Empty
                    ' A name of the form "type;guid" is used as it is, and a placeholder uses its
                    ' DockWindowName instead. Any other window, or a lone placeholder without ';',
                    ' throws and aborts the whole load. Show has no Catch, so the exception
                    ' reaches its caller after Show's Finally runs.
                    If dockWin.Name.Contains(";"c) Then
                        dwName = dockWin.Name
                    ElseIf TypeOf dockWin Is DockWindowPlaceholder Then
                        Dim dockWndPh As DockWindowPlaceholder = CType(dockWin, DockWindowPlaceholder)

                        'There can be only one instance but the form is shared by multiple Windows
                        'The item is a copy of the main item in the tabstrip and we skip it unless it is floating
                        If DockWindowPlaceholderCount(dockControl, dockWin) > 1 AndAlso dockWin.DockState <> DockState.Floating Then
                            If Not dockWindowDict.ContainsKey(dockWin) Then
                                dockWindowDict.Add(dockWin, dockControl)
                                Continue For
                            End If
                        ElseIf dockWndPh.DockWindowName.Contains(";"c) Then
                            dwName = dockWndPh.DockWindowName
                            ' The placeholder gets its "type;guid" name only after the loop.
                            ' FloatDockWindow matches only names containing ';', so it can find
                            ' the placeholder after that.
                            dockWindowNameDict.Add(dockWin, dwName)
                        Else
                            Throw New Exception("Missing semi colon in DockWindowPlaceholder.DockWindowName")
                        End If
                    Else
                        Throw New Exception("Missing semi colon in Dock window name")
                    End If

                    'we're expecting something like
                    '"Form.form assembly name;58672-8b7d-4090-b75f-323aa77b7040"
                    '"Form.assembly name" is the actual namespace and class name of the form
                    '"58672-8b7d-4090-b75f-323aa77b7040" is the workspace unique id.assigned to the form
                    Dim formGuidPair As String() = dwName.Split(";"c)
                    Dim formGuid As String = formGuidPair(1)
                    Dim formType As String = formGuidPair(0)

                    ' Order windows are always dropped from a restored layout. The chat window is
                    ' dropped when no chat URL is set.
                    If formType.Equals("ProTrader.Forms.PTFormOrder", StringComparison.Ordinal) Then
                        dockWindowDict.Add(dockWin, dockControl)
                        Continue For
                    End If

                    If formType.Equals("ProTrader.Forms.PTFormTraderChat", StringComparison.Ordinal) AndAlso String.IsNullOrEmpty(Main.Main.ptApplication.bridgeTrader.ChatURL) Then
                        dockWindowDict.Add(dockWin, dockControl)
                        Continue For
                    End If

                    ' Type.GetType given a name with no assembly looks only in the calling
                    ' assembly and mscorlib. When it returns Nothing, the rights check is skipped
                    ' and GetForm is still tried.
                    Dim TypeToLoad = Type.GetType(formType)

                    If Not TypeToLoad Is Nothing AndAlso Not Base.PTUser.UserHasRightsToSeeForm(TypeToLoad) AndAlso Not dockWindowDict.ContainsKey(dockWin) Then
                        dockWindowDict.Add(dockWin, dockControl)
                        Continue For
                    End If

                    'EventArgs is a single dockform that can then be attached to 
                    'several windows depending on the placeholder number
                    'For each form loaded we update all placholders with that same form
                    dockForm = GetForm(formType, formGuid)

                    ' GetForm returns Nothing when no Items entry matches both type and guid, or
                    ' when CreateForm gives no form. Such windows are dropped.
                    If dockForm Is Nothing AndAlso Not dockWindowDict.ContainsKey(dockWin) Then
                        dockWindowDict.Add(dockWin, dockControl)
                        Continue For
                    Else
                        SetFormDockableProperties(dockForm)
                    End If

                    ' A form whose settings allow titles to follow the language shows its
                    ' PTForm.Title; otherwise the saved window caption is kept. When the saved
                    ' caption is empty, a PTForm shows its Title and any other form keeps its text.
                    If Not String.IsNullOrEmpty(dockWin.Text) Then
                        If TypeOf dockForm Is PTForm AndAlso FormSettings.AllowWindowTitleChangeOnLanguageChange(CType(dockForm, PTForm).Tag) Then
                            dockForm.Text = CType(dockForm, PTForm).Title
                        Else
                            dockForm.Text = dockWin.Text
                        End If
                    Else
                        If TypeOf dockForm Is PTForm Then
                            dockForm.Text = CType(dockForm, PTForm).Title
                        End If
                    End If

                    'Add (and open) the form to the window.
                    dockWin.Controls.Add(dockForm)
                    ' Records the hosting window in the form's settings.
                    If Not dockForm.Tag Is Nothing AndAlso TypeOf (dockForm.Tag) Is Forms.FormSettings Then
                        CType(dockForm.Tag, Forms.FormSettings).AssociatedDockWindow = dockWin
                    End If
                End If
            Next
            'remove invalid windows
            For Each dw As DockWindow In dockWindowDict.Keys
                ' Each dropped window is removed from the RadDock it was recorded with. It is then
                ' disposed unless removal already disposed it.
                dockWindowDict(dw).RemoveWindow(dw)
                If Not dw.IsDisposed Then dw.Dispose()
            Next
            'update unnamed Placeholders
            For Each dw As DockWindow In dockWindowNameDict.Keys
                dw.Name = dockWindowNameDict(dw)
            Next
        End Sub

        ''' <summary>
        ''' Usually detected under Designer, Can't be run in Designer
        ''' </summary>
        ''' <param name="dockForm"></param>
        ''' <remarks></remarks>
        Public Sub SetFormDockableProperties(ByRef dockForm As Form)
            ' This must run before the form is added to a dock window. WinForms will not accept a
            ' top-level form as a child control.
            dockForm.TopLevel = False
            dockForm.FormBorderStyle = FormBorderStyle.None
            dockForm.Dock = DockStyle.Fill
        End Sub

        ''' <summary>
        '''   for each PTTabItem.RadDock.DockWindows -> PTRadDock.DockWindow -> form.Dataview -> form_Datacontrol
        '''   and add an event handler to the workspace changed event
        ''' </summary>
        ''' <remarks>This is when you click on a new workspace and hasn't been saved
        ''' and for the first time after file open or creation of a new workspace</remarks>
        Public Sub AddWorkspaceChangedEventHandlers()

            AddHandler Main.Main.mainForm.MainTabStrip.Changed, AddressOf IPeristence_Changed

            AddLoadedFormsWorkspaceChangedEventHandlers()
            ' From here on, IPeristence_Changed sets changed to True.
            mIsWorkspaceSaveEventHandlersRemoved = False
        End Sub

        ''' <summary>
        ''' If there is anything connected to the changed event remove that 
        ''' (e.g. when a new workspace is opened and the window positions changes, we don't want 
        ''' an alert popping up because this is when the change is the act of opening a new workspace)
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub RemoveWorkspaceChangedEventHandlers()
            ' Only the tab strip handler is removed. Dock and form handlers stay attached, and the
            ' flag makes their events clear changed.
            If mIsWorkspaceSaveEventHandlersRemoved = False Then

                RemoveHandler Main.Main.mainForm.MainTabStrip.Changed, AddressOf IPeristence_Changed

                mIsWorkspaceSaveEventHandlersRemoved = True
            End If
        End Sub

        ''' <summary>
        ''' Should return a hosted dock object
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function GetActiveDock() As PTRadDock
            GetActiveDock = Nothing

            ' With no tabs, a new dock-hosted tab is created and selected. So the result is
            ' Nothing only when the selected tab has no content.
            If Main.Main.mainForm.MainTabStrip.Items.Count > 0 Then
                If CType(Main.Main.mainForm.MainTabStrip.SelectedTab, PTTabItem).ContentPanel.Controls.Count > 0 Then
                    Return CType(CType(Main.Main.mainForm.MainTabStrip.SelectedTab, PTTabItem).ContentPanel.Controls(0), PTRadDock)
                End If
            Else
                If Main.Main.workspace.mainGroup.AddNewRadDockHostedTab.ContentPanel.Controls.Count > 0 Then
                    Return CType(CType(Main.Main.mainForm.MainTabStrip.SelectedTab, PTTabItem).ContentPanel.Controls(0), PTRadDock)
                End If
            End If

        End Function

        ''' <summary>
        ''' Closes the active window of the active dock
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub CloseActiveWindow()
            Dim dockControl As PTRadDock = CType(Me.GetActiveDock(), PTRadDock)
            If Not dockControl Is Nothing AndAlso Not dockControl.ActiveWindow Is Nothing Then
                dockControl.ActiveWindow.Close()
            End If
        End Sub

        ''' <remarks>This closes all Windows opened in MainTabStrip.SelectedTab.ContentPanel.Controls RadDock.dockwindows</remarks>
        Public Sub CloseAllActiveTabWindows()
            Dim dockControl As PTRadDock = CType(Me.GetActiveDock(), PTRadDock)
            If Not dockControl Is Nothing Then
                dockControl.CloseAllWindows()
            End If
        End Sub

        ''' <summary>
        ''' Make a single PTTabItem title editable
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub EditActiveTabCaption()
            Dim ptDlgEditTabCaption As New PTTabTitleEditDialog(PTTabTitleEditDialog.TargetType.Tab)
            ptDlgEditTabCaption.Title = CType(Main.Main.mainForm.MainTabStrip.SelectedTab, PTTabItem).Text

            AddHandler ptDlgEditTabCaption.FormClosing, AddressOf Me.OnTabTitleEditDialogClosing

            ptDlgEditTabCaption.TopMost = True

            ptDlgEditTabCaption.Show(Main.Main.mainForm)
        End Sub

        ''' <summary>
        ''' If PTTabTitleEditDialog.DialogResult is "OK" then set PTTabItem title.
        ''' </summary>
        ''' <param name="sender"></param>
        ''' <param name="e"></param>
        ''' <remarks></remarks>
        Private Sub OnTabTitleEditDialogClosing(ByVal sender As Object, ByVal e As FormClosingEventArgs)
            Dim ptDlgEditTabCaption As PTTabTitleEditDialog = CType(sender, PTTabTitleEditDialog)
            If ptDlgEditTabCaption.DialogResult = DialogResult.OK Then
                ' IsTitleEdited is set only when the text changes. Once it is set,
                ' UpdateMainTabStrip no longer replaces this tab's text on a language change.
                If Not CType(Main.Main.mainForm.MainTabStrip.SelectedTab, PTTabItem).Text.Equals(ptDlgEditTabCaption.Title, StringComparison.CurrentCulture) Then
                    changed = True
                    CType(Main.Main.mainForm.MainTabStrip.SelectedTab, PTTabItem).IsTitleEdited = True
                End If
                CType(Main.Main.mainForm.MainTabStrip.SelectedTab, PTTabItem).Text = ptDlgEditTabCaption.Title
            End If
        End Sub

        ''' <summary>
        ''' Remove selected tab and if PTTabItem.ContentPanel has a PTRadDock then dispose of it.
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub RemoveSelectedTab()
            Dim ptItem As PTTabItem = TryCast(Main.Main.mainForm.MainTabStrip.SelectedTab, PTTabItem)
            If Not ptItem Is Nothing Then
                ' The dock is unloaded before the tab is removed from the strip and disposed.
                Dim dockControl As PTRadDock = CType(ptItem.ContentPanel.Controls.Item(0), PTRadDock)
                UnloadPTRadDock(dockControl)
                'Trigger event Main.MainTabStripItems_CollectionChanged
                Main.Main.mainForm.MainTabStrip.Items.RemoveAt(Main.Main.mainForm.MainTabStrip.Items.IndexOf(ptItem))
                'Dispose the orphan
                ptItem.Dispose()
            End If
        End Sub

        ''' <summary>
        '''  Dispose of tab items
        ''' </summary>
        ''' <remarks>Runs through each PTTabItem.ContentPanel and gets PTRadDock and disposes of it added in sub Update()</remarks>
        Public Sub CloseAllTabs()
            'Triggers event Main.MainTabStrip_SelectedTabChanged that sets Main.mainForm.PTToolBarGeneric.LinkedToolbar
            Main.Main.mainForm.MainTabStrip.Visible = False

            ' Docks are unloaded before the tab items are disposed, so their windows close while
            ' the dock handlers are still wired.
            For Each ptItem As PTTabItem In Main.Main.mainForm.MainTabStrip.Items
                If ptItem.ContentPanel.Controls.Count > 0 Then
                    Dim dockControl As PTRadDock = CType(ptItem.ContentPanel.Controls.Item(0), PTRadDock)
                    UnloadPTRadDock(dockControl)
                End If
            Next

            'This assignement triggers event Main.MainTabStripItems_CollectionChanged.
            Dim tabItems As Telerik.WinControls.RadItem() = Main.Main.mainForm.MainTabStrip.Items.ToArray()
            ' A copy of the items is disposed, so the live collection is not enumerated while
            ' items are disposed. Clear then empties the strip.
            For index As Integer = 0 To (tabItems.Length - 1)
                tabItems(index).Dispose()
            Next

            Main.Main.mainForm.MainTabStrip.Items.Clear()
        End Sub

        ''' <summary>
        ''' Gathers data from window manager components, preferences menu and workspace window components
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub Update()
            If Main.Main.workspace.DockLayout Is Nothing Then
                Main.Main.workspace.DockLayout = New PTWorkspaceDockLayout()
            End If
            ' The tab list is rebuilt from scratch on every save, so tabs closed since the last
            ' save drop out of the layout.
            Main.Main.workspace.DockLayout.TabLayoutList.Clear()

            For Each ptItem As PTTabItem In Main.Main.mainForm.MainTabStrip.Items

                If ptItem.ContentPanel.Controls.Count > 0 Then

                    Dim ptdockcontrol As RadDock = CType(ptItem.ContentPanel.Controls.Item(0), RadDock)
                    If Not ptdockcontrol Is Nothing Then
                        Dim strXML As String
                        Using stream As New StringWriter
                            ptdockcontrol.SaveToXml(stream)
                            strXML = stream.ToString
                        End Using
                        Main.Main.workspace.DockLayout.AddTabLayout(ptItem.Text, ptItem.IsSelected, ptItem.IsTitleEdited, strXML, ptItem.TabDisplayStyle)
                    End If
                End If
            Next

            Dim win As PTWorkspaceWindow
            For Each win In Items
                If Not win.Form Is Nothing Then
                    ' A PTForm is copied into its entry only after it has been shown; other forms
                    ' are always copied.
                    Dim IsFormReady As Boolean = True
                    If TypeOf win.Form Is PTForm Then
                        IsFormReady = CType(win.Form, PTForm).IsShown
                    End If
                    If IsFormReady Then win.SetFrom(win.Form)
                End If
            Next

            ' Setting False here raises no OnChanged.
            changed = False
        End Sub

        Public Sub SetWindowState(ByVal windowState As FormWindowState)
            Dim win As PTWorkspaceWindow
            For Each win In Items
                If Not win.Form Is Nothing Then
                    win.Form.WindowState = windowState
                End If
            Next
        End Sub

        Public Sub AddForm(ByRef aForm As Form, ByVal workspaceWinType As Type, ByRef ptFormId As Guid)
            ' workspaceWinType must derive from PTWorkspaceWindow and have a public parameterless
            ' constructor for Activator.CreateInstance.
            Dim win As PTWorkspaceWindow = CType(Activator.CreateInstance(workspaceWinType), PTWorkspaceWindow)
            win.Form = aForm
            win.dockWorkspaceWindowMapperId = ptFormId
            ' An existing FormSettings tag is kept as it is, with its own mapper id and tab.
            If aForm.Tag Is Nothing OrElse Not TypeOf (aForm.Tag) Is FormSettings Then
                Dim settings As Forms.FormSettings = New Forms.FormSettings()
                settings.DockWorkspaceWindowMapperId = ptFormId
                settings.AssociatedTab = CType(Main.Main.mainForm.MainTabStrip.SelectedTab, PTTabItem)
                aForm.Tag = settings
            End If
            Me.Items.Add(win)
            If TypeOf aForm Is IPersistence Then
                AddHandler CType(aForm, IPersistence).Changed, AddressOf IPeristence_Changed
            End If
            win.SetFrom(aForm)
            ' This marks the workspace dirty and raises OnChanged unless a load is in progress.
            changed = True
        End Sub

        ''' <summary>
        ''' Updates the language of the tab titles and open forms
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub UpdateLanguage()

            Me.UpdateMainTabStrip()
            'asks the workspace windows to refresh they language specific parts

            For Each ptItem As PTTabItem In Main.Main.mainForm.MainTabStrip.Items

                If ptItem.ContentPanel.Controls.Count > 0 Then
                    Dim ptdockcontrol As RadDock = CType(ptItem.ContentPanel.Controls.Item(0), RadDock)
                    If Not ptdockcontrol Is Nothing Then
                        Dim ptobj As Object
                        For Each ptdoccontent As Object In ptdockcontrol.DockWindows
                            Dim dockWin As DockWindow = CType(ptdoccontent, DockWindow)
                            If dockWin.Controls.Count > 0 Then
                                ptobj = CType(dockWin.Controls.Item(0), Control)
                                If TypeOf ptobj Is PTForm Then
                                    CType(ptobj, PTForm).UpdateLanguage()
                                ElseIf TypeOf (ptobj) Is Form Then
                                    Dim targetForm As Form = CType(ptobj, Form)
                                    Me.UpdateLanguageForNonPTForms(dockWin, targetForm)
                                End If
                            End If
                        Next
                    End If
                End If
            Next
        End Sub

        Public Sub UpdateLanguageForNonPTForms(ByRef ptDockWindow As DockWindow, ByRef targetForm As Form)
        End Sub

        Public Sub FormClosed(ByVal sender As Object)
            Dim aForm As Form = CType(sender, Form)
            Dim win As PTWorkspaceWindow = Me.Search(aForm)
            ' changed is set only when an entry was found. A form without matching FormSettings
            ' leaves Items and changed untouched.
            If Not win Is Nothing Then
                Me.Items.Remove(win)
                changed = True
            End If
        End Sub

        ''' <summary>
        ''' Moves an undocked form from being positioned inside a PTTabItem/RadDock.DockWindows to outside.
        ''' </summary>
        ''' <param name="formId"></param>
        ''' <remarks>Condition is explicitely set to "Hidden" because radock won't allow this change by assigning
        ''' a hosted dock state to a window already floating or docked.</remarks>
        Public Sub FloatDockWindow(ByRef formId As Guid)
            Dim dockControl As RadDock
            Dim tabItem As PTTabItem

            For Each tabItem In Main.Main.mainForm.MainTabStrip.Items
                dockControl = CType(tabItem.ContentPanel.Controls.Item(0), RadDock)
                If Not dockControl Is Nothing Then
                    Dim dwName As String
                    For Each dockWin As DockWindow In dockControl.DockWindows
                        ' Only windows named "type;guid" can match, which includes placeholders
                        ' renamed by LoadDockWindows. Exit For leaves only the inner loop, so the
                        ' remaining tabs are still scanned.
                        If dockWin.Name.Contains(";"c) Then
                            Dim guidPair As String() = dockWin.Name.Split(";"c)
                            Dim windowGuid As String = guidPair(1)
                            dwName = guidPair(0)
                            If formId.ToString.Equals(windowGuid, StringComparison.Ordinal) Then
                                dockWin.DockState = DockState.Floating
                                Exit For
                            End If
                        End If
                    Next
                End If
            Next
        End Sub

    End Class

End Namespace
