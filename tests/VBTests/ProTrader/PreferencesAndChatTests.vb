Imports System.ComponentModel
Imports System.Reflection
Imports System.Windows.Forms
Imports BridgeTraderInterfaces
Imports ProTrader.Base
Imports ProTrader.Forms
Imports Xunit
Imports AppMain = ProTrader.Main.Main

<Collection("ProTrader signed in")>
Public Class TradingDefaultsWindowTests
    Private ReadOnly mApp As SignedInProTrader

    Public Sub New(app As SignedInProTrader)
        mApp = app
    End Sub

    ''' <summary>
    ''' The settings toolstrip's trading defaults (shown here, not as a dialog): an order size, stop-limit gap and
    ''' mode entered and OK pressed, PTFormMain saves the configuration, and one loaded from the user's folder holds them.
    ''' </summary>
    <Fact>
    Public Sub DefaultsEnteredAndOKdAreSavedAndLoadBack()
        Dim defaults As PTUser.PTTradingDefaults = AppMain.config.GetAccountInfo(PTUser.currentUser).tradingDefaults
        Dim size As Integer = defaults.orderSize, gap As Integer = defaults.stopLimitGap, mode As Models.OrderMode = defaults.orderMode
        ' The order size is checked against the quantity limit Login reads from the session.
        mApp.SetField("m_lngQuantityLimit", CLng(mApp.App.bridgeTrader.MaxOrderQuantity))
        Try
            Using form As New PTFormTradingDefaults(False, False)
                form.Show()
                form.TextBoxOrderSize.Text = "25"
                form.TextBoxStopLimitGap.Text = "5"
                form.SingleClickOrderRadioButton.Checked = True
                form.ButtonOK.PerformClick()
                Assert.Equal(DialogResult.OK, form.DialogResult)
            End Using
            AppMain.config.Save()
            Dim loaded As New ProTrader.config.PTConfiguration With {.userFolder = AppMain.config.userFolder}
            loaded.Load()
            Dim saved As PTUser.PTTradingDefaults = loaded.GetAccountInfo(PTUser.currentUser).TradingProperties
            Assert.Equal(25, saved.orderSize)
            Assert.Equal(5, saved.stopLimitGap)
            Assert.Equal(Models.OrderMode.One_Click, saved.orderMode)
        Finally
            defaults.orderSize = size
            defaults.stopLimitGap = gap
            defaults.orderMode = mode
        End Try
    End Sub
End Class

<Collection("ProTrader signed in")>
Public Class PreferencesWindowTests
    ''' <summary>
    ''' The settings toolstrip's display preferences (shown here, not as a dialog), the main window open, a panel shown
    ''' and Reload's rebuild of the tree made as UpdatePreferences makes it once the styles are reloaded (the reload
    ''' itself pushes the styles into WPF views, which Mono can't load): the tree holds one styles root, and an edit
    ''' made in a panel reached through it is what OK saves to the workspace.
    ''' </summary>
    <Fact>
    Public Sub AnEditAfterReloadIsSaved()
        Open()
        Try
            Using form As New PTFormPreferences(False, False)
                form.Show()
                form.TreeView.SelectedNode = form.TreeView.Nodes(0).Nodes("title.style.window")
                Run(form, "CreateStyles")
                form.TreeView.SelectedNode = CType(Member(form, "mStyles"), TreeNode).Nodes("title.style.window")
                Dim root As TreeNode = Assert.Single(form.TreeView.Nodes.Cast(Of TreeNode))
                form.TreeView.SelectedNode = root.Nodes("title.style.window")
                Dim toolBorder As Boolean = AppMain.workspace.styles.window.toolBorder
                ' The panel's last plain checkbox is its tool border item.
                form.PanelRight.Controls.OfType(Of CheckBox).Last(Function(c) c.Tag Is Nothing).Checked = Not toolBorder
                form.ButtonOK.PerformClick()
                Assert.Equal(Not toolBorder, AppMain.workspace.styles.window.toolBorder)
            End Using
        Finally
            CloseMain()
        End Try
    End Sub
End Class

<Collection("ProTrader cash trader signed in")>
Public Class TraderChatFormTests
    Implements IClassFixture(Of ChatServerStandIn)
    Private ReadOnly mApp As SignedInTrader
    Private ReadOnly mChat As ChatServerStandIn

    Public Sub New(app As SignedInTrader, chat As ChatServerStandIn)
        mApp = app
        mChat = chat
    End Sub

    ''' <summary>
    ''' The chat window as the main window's Chat opens it: the workspace's show makes it (GetSingleton), and its
    ''' constructor's worker logs in at the settings' chat port, where no chat server runs (the error is logged); its control is
    ''' pointed at the stand-in's port and the form's own SetLoginInfo run again. A message sent in the docked window reaches
    ''' support, and the receipt comes back. Closed by "close all", support's reply waits on the status bar's chat indicator,
    ''' and Chat docks the window again.
    ''' </summary>
    <Fact>
    Public Sub CashTradersMessageReachesSupport()
        ' The window outlives a fixture: one an earlier main window made holds that session's prices remote. Disposed,
        ' GetSingleton makes another.
        CType(GetType(PTFormTraderChat).GetField("_thisInstance", BindingFlags.Static Or BindingFlags.NonPublic).GetValue(Nothing), Form)?.Dispose()
        Dim bt As IBridgeTrader = mApp.App.bridgeTrader
        Dim form As PTFormMain = Open()
        Using support As New PTJabber.TraderChat With {.Port = mChat.Port}
            Try
                Dim chat As PTFormTraderChat = PTFormTraderChat.GetSingleton()
                Dim worker As BackgroundWorker = CType(Member(chat, "backgroundWorker1"), BackgroundWorker)
                Assert.True(WaitFor(Function() Not worker.IsBusy), "the window's login ended")
                chat.TraderChat1.Port = mChat.Port
                Run(chat, "SetLoginInfo")
                support.SetLoginInfo("2001", "2001", bt.ChatURL, "Dario", "Dealer", bt.SiteName, "dealer@" & bt.ChatURL, bt.ChatSupportID & "@workgroup." & bt.ChatURL)
                Click(form, "title.chat")
                Dim received As Boolean = False, acknowledged As Boolean = False
                AddHandler support.MessageReceived, Sub(s, e) received = True
                AddHandler chat.MessageAcknowledged, Sub(s, e) acknowledged = True
                chat.TraderChat1.Controls.Find("EnteredText", True).Single().Text = "EURUSD 1M quote please"
                CType(chat.TraderChat1.Controls.Find("SendButton", True).Single(), Button).PerformClick()
                Assert.True(WaitFor(Function() received, 10), "support got it")
                Assert.True(WaitFor(Function() acknowledged, 10), "receipt came back")
                Dim person As IBridgeTraderPerson = bt.GetPerson(bt.UserID)
                Assert.Contains(person.FirstName & " " & person.LastName & ": EURUSD 1M quote please", support.Controls.Find("History", True).Single().Text)

                Click(form, "menu.window.close.all")
                Assert.Null(chat.Parent)
                support.Controls.Find("EnteredText", True).Single().Text = "1.1000/05"
                CType(support.Controls.Find("SendButton", True).Single(), Button).PerformClick()
                Assert.True(WaitFor(Function() form.ChatStatusLabel.Text = "Chat (1)", 10), "indicator: " & form.ChatStatusLabel.Text)
                Click(form, "title.chat")
                Assert.Equal("Chat", form.ChatStatusLabel.Text)
                Assert.Contains(Assert.IsAssignableFrom(Of Telerik.WinControls.UI.Docking.DockWindow)(chat.Parent), AppMain.workspace.mainGroup.GetActiveDock().DockWindows)
            Finally
                CloseMain()
            End Try
        End Using
    End Sub
End Class
