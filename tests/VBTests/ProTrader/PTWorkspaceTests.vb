Imports System.Reflection
Imports System.Xml.Serialization
Imports ProTrader.workspace
Imports Xunit
Imports AppMain = ProTrader.Main.Main

''' <summary>
''' A workspace saved by PTWorkspace.Save and read back as PTWorkspace.Load reads it. Load and the constructor push the
''' styles into the WPF views, which can't run under Mono, so the workspace is left unconstructed and given its content;
''' the restore is Load's deserialization, without the WPF push.
''' </summary>
Public Class PTWorkspaceTests
    <Fact>
    Public Sub EveryKindOfWindowAndTheStylesComeBack()
        ' Every kind the group's XML holds but the WPF price board's (its entry names PTFormCashQuoteNew, a WPF host Mono can't load).
        Dim kinds = GetType(PTWorkspaceWindowGroup).GetField("Items").GetCustomAttributes(Of XmlArrayItemAttribute)().
            Where(Function(k) k.Type IsNot GetType(PTWorkspaceWinCashQuote)).ToList()
        ' Each style section at its defaults, as PTWorkspaceStyles.Reset leaves them before pushing them into the WPF views.
        Dim ws As PTWorkspace = BlankWorkspace()
        Dim saved As PTWorkspace.PersistentWorkspace = Workspace(ws)
        For i As Integer = 0 To kinds.Count - 1
            ' As PTWorkspaceWindowGroup.AddForm makes the entry; the values are what SetFrom copies from the window.
            Dim win As PTWorkspaceWindow = CType(Activator.CreateInstance(kinds(i).Type), PTWorkspaceWindow)
            win.id = i : win.name = kinds(i).ElementName : win.text = "Window " & i
            win.top = 10 + i : win.left = 20 + i : win.width = 300 + i : win.height = 200 + i
            saved.mainGroup.Items.Add(win)
        Next
        saved.styles.radTabStrip.backColor.SetFrom(255, 10, 20, 30)
        Dim tabStyle As New PTRadItemStyle
        tabStyle.Reset()
        saved.workspaceDockLayout.AddTabLayout("Spot Trading", True, False, "<RadDock />", tabStyle)

        Dim file As String = IO.Path.GetTempFileName()
        Try
            ws.changed = True
            ws.Save(file)
            Assert.False(ws.changed)

            Dim restored As PTWorkspace = BlankWorkspace()
            Using fs As New IO.FileStream(file, IO.FileMode.Open, IO.FileAccess.Read)
                Workspace(restored) = CType(New XmlSerializer(GetType(PTWorkspace.PersistentWorkspace)).Deserialize(fs), PTWorkspace.PersistentWorkspace)
            End Using
            Assert.Equal(ws.SaveToString(), restored.SaveToString())
            For i As Integer = 0 To kinds.Count - 1
                Dim win As PTWorkspaceWindow = CType(restored.mainGroup.Items(i), PTWorkspaceWindow)
                Assert.IsType(kinds(i).Type, win)
                Assert.Equal({kinds(i).ElementName, "Window " & i}, {win.name, win.text})
                Dim before As PTWorkspaceWindow = CType(saved.mainGroup.Items(i), PTWorkspaceWindow)
                Assert.Equal({before.top, before.left, before.width, before.height}, {win.top, win.left, win.width, win.height})
                Assert.Equal(before.dockWorkspaceWindowMapperId, win.dockWorkspaceWindowMapperId)
            Next
            Assert.Equal(Drawing.Color.FromArgb(255, 10, 20, 30), restored.styles.radTabStrip.backColor.ToColor)
            Dim tab As PTWorkspaceDockLayout.TabLayout = Assert.Single(restored.DockLayout.TabLayoutList)
            Assert.Equal("Spot Trading", tab.TabTitle)
            Assert.True(tab.IsSelectedTab)
        Finally
            IO.File.Delete(file)
        End Try
    End Sub

    <Fact>
    Public Sub StylesStoredWithoutFontColoursResetToTheirDefaults()
        ' A workspace file whose fonts were stored without a colour, as older files have them: each style section read back,
        ' filled in by its Initialize as Load does, then reset as PTWorkspaceStyles.Reset resets it before the WPF push.
        Dim doc As New Xml.XmlDocument
        doc.LoadXml(BlankWorkspace().SaveToString())
        For Each colour As Xml.XmlNode In doc.SelectNodes("//*[fontFamily]/foreColor").Cast(Of Xml.XmlNode)().ToList()
            colour.ParentNode.RemoveChild(colour)
        Next
        Dim styles As PTWorkspaceStyles
        Using reader As New IO.StringReader(doc.OuterXml)
            styles = CType(New XmlSerializer(GetType(PTWorkspace.PersistentWorkspace)).Deserialize(reader), PTWorkspace.PersistentWorkspace).styles
        End Using
        For Each section As FieldInfo In GetType(PTWorkspaceStyles).GetFields().Where(Function(f) GetType(IPTStyle).IsAssignableFrom(f.FieldType))
            Dim style As IPTStyle = CType(section.GetValue(styles), IPTStyle)
            style.Initialize()
            style.Reset()
        Next

        ' The styles are those of a new workspace, every font colour back.
        Dim reset As PTWorkspace = BlankWorkspace()
        Dim blank As String = reset.SaveToString()
        Workspace(reset).styles = styles
        Assert.Equal(blank, reset.SaveToString())
    End Sub

    <Fact>
    Public Sub RepairingAnOldElementNameKeepsTheStoredRevision()
        ' A workspace saved at revision 2 that still names the order form's cost summary colour as older versions did: the
        ' load repairs the name in the file and leaves the revision as stored.
        Dim doc As New Xml.XmlDocument
        doc.LoadXml(BlankWorkspace().SaveToString())
        doc.SelectSingleNode("/PTWorkspace/revision").InnerText = "2"
        Dim colour As Xml.XmlNode = doc.SelectSingleNode("//orderForm/costSummaryPanelBackgroundColor")
        Dim oldName As Xml.XmlElement = doc.CreateElement("CostSummaryPanelBackgroundColor")
        oldName.InnerXml = colour.InnerXml
        colour.ParentNode.ReplaceChild(oldName, colour)
        Dim file As String = IO.Path.GetTempFileName()
        Try
            doc.Save(file)
            Run(BlankWorkspace(), "ApplyBackwardCompatibility", file)

            Dim repaired As New Xml.XmlDocument
            repaired.Load(file)
            Assert.Equal("2", repaired.SelectSingleNode("/PTWorkspace/revision").InnerText)
            Assert.NotNull(repaired.SelectSingleNode("//orderForm/costSummaryPanelBackgroundColor"))
            Assert.Null(repaired.SelectSingleNode("//orderForm/CostSummaryPanelBackgroundColor"))
        Finally
            IO.File.Delete(file)
        End Try
    End Sub
End Class

''' <summary>
''' New from the Dealer template, as PTFormMain's New loads PTFormNew's choice (PTWorkspace.LoadFromTemplate) and
''' shows it, but the style pushes into the WPF views (Load's styles, ShowWorkspace's ApplyStyles): the template read as
''' Load reads it, then shown.
''' </summary>
<Collection("ProTrader dealer signed in")>
Public Class WorkspaceTemplateTests
    Public Sub New(app As SignedInDealer)
    End Sub

    <Fact>
    Public Sub NewFromTheDealerTemplateOpensItsWindows()
        Dim form As ProTrader.Forms.PTFormMain = Open()
        Try
            ' The templates as PTConfiguration.Load lists them for PTFormNew.
            AppMain.config.workspaceTemplates.Load(AppMain.config.templatesFolder)
            Dim template As PTWorkspaceTemplate = Assert.Single(AppMain.config.workspaceTemplates.dealer.Cast(Of PTWorkspaceTemplate)())
            Dim blankStyles As PTWorkspaceStyles = AppMain.workspace.styles
            Using fs As New IO.FileStream(template.fileName, IO.FileMode.Open, IO.FileAccess.Read)
                Workspace(AppMain.workspace) = CType(New XmlSerializer(GetType(PTWorkspace.PersistentWorkspace)).Deserialize(fs), PTWorkspace.PersistentWorkspace)
            End Using
            ' The template has no styles: Load gives it the default ones (the blank workspace's, reset without the push).
            Workspace(AppMain.workspace).styles = blankStyles
            AppMain.workspace.mainGroup.Show(Models.Application.ApplicationModel.GetBenchmarker())
            Windows.Forms.Application.DoEvents()

            Dim tab As ProTrader.Controls.PTTabItem = Assert.Single(form.MainTabStrip.Items.Cast(Of ProTrader.Controls.PTTabItem)())
            Assert.Equal("Risk Management", tab.Text)
            Dim docked = CType(tab.ContentPanel.Controls(0), Telerik.WinControls.UI.Docking.RadDock).DockWindows.Select(Function(w) w.Controls(0))
            Assert.Equal({GetType(ProTrader.Forms.PTFormDealerCashSummary), GetType(ProTrader.Forms.PTFormDealerOptionSummary), GetType(ProTrader.Forms.PTFormTransListing)}, docked.Select(Function(f) f.GetType()))
            Assert.All(docked, Sub(f) Assert.True(CType(f, ProTrader.Forms.PTForm).IsShown))
        Finally
            CloseMain()
        End Try
    End Sub
End Class

''' <summary>A workspace's window entries compared with the open windows, as PTWorkspaceWindow.IsEqual does for a save.</summary>
<Collection("ProTrader signed in")>
Public Class WorkspaceWindowCompareTests
    Public Sub New(app As SignedInProTrader)
    End Sub

    <Fact>
    Public Sub WindowsSavedWithoutAGridLayoutDiffer()
        For Each win As PTWorkspaceWindow In {New PTWorkspacePriceAlerts, New PTWorkspaceWinHistoricalCashQuotes}
            Using form As Windows.Forms.Form = If(TypeOf win Is PTWorkspacePriceAlerts, New ProTrader.Forms.PTFormAlerts(False, True), New ProTrader.Forms.PTFormHistoricalCashQuote(False, True))
                win.SetFrom(form)
                Assert.True(win.IsEqual(form))
                ' As a workspace file without the window's xmlGrid loads it.
                win.GetType().GetField("xmlGrid").SetValue(win, Nothing)
                Assert.False(win.IsEqual(form))
            End Using
        Next
    End Sub

    ''' <summary>
    ''' PTFormOptionQuotes can't be made under Mono (see MarketWindowsTests): its grids stand in for it, the option grid
    ''' laid out unlike the quote grid.
    ''' </summary>
    <Fact>
    Public Sub AnUnchangedOptionQuotesWindowIsEqual()
        Dim form = CType(Runtime.Serialization.FormatterServices.GetUninitializedObject(GetType(ProTrader.Forms.PTFormOptionQuotes)), ProTrader.Forms.PTFormOptionQuotes)
        Using alerts As New ProTrader.Forms.PTFormAlerts(False, True)
            form.PTQuoteGridView = New ProTrader.Controls.PTGridDEView
            form.PtGridOptionView = alerts.PtGridView
            form.RadioButtonPuts = New Windows.Forms.RadioButton
            form.TabControlExpiries = New DevExpress.XtraTab.XtraTabControl
            Dim win As New PTWorkspaceWinOptionQuotes
            win.SetFrom(form)
            Assert.True(win.IsEqual(form))
        End Using
    End Sub

    ''' <summary>
    ''' PTFormAccounts can't be made under Mono (see AccountWindowsTests): its grid stands in for it, in grid view, against
    ''' an entry saved in form view with no layout kept aside.
    ''' </summary>
    <Fact>
    Public Sub AnAccountsWindowSavedWithoutALayoutDiffersInGridView()
        Dim form = CType(Runtime.Serialization.FormatterServices.GetUninitializedObject(GetType(ProTrader.Forms.PTFormAccounts)), ProTrader.Forms.PTFormAccounts)
        form.PTAccountGridView = New ProTrader.Controls.PTGridDEView
        Assert.False(New PTWorkspaceWinAccounts With {.formView = True}.IsEqual(form))
    End Sub

    ''' <summary>
    ''' The windows storing an account selection, their forms stood in by their grid and an account manager over a
    ''' selector that answers nothing (the forms can't be made under Mono, see AccountWindowsTests).
    ''' </summary>
    <Fact>
    Public Sub WindowsSavedWithoutAnAccountSelectionDiffer()
        Dim cases As (PTWorkspaceWindow, Type, String, String)() = {
            (New PTWorkspaceWinOpenPositions, GetType(ProTrader.Forms.PTFormOpenPositions), "PTOpenPositionsGridView", "_AccountManager"),
            (New PTWorkspaceWinAccounts, GetType(ProTrader.Forms.PTFormAccounts), "PTAccountGridView", "mAccountManager"),
            (New PTWorkspaceWinAccountOptionsSummary, GetType(ProTrader.Forms.PTFormOptionSummary), "PTOptionSummaryGridView", "_AccountManager"),
            (New PTWorkspaceWinAccountSummary, GetType(ProTrader.Forms.PTFormAccountSummary), "PTAccountSummaryGridView", "mAccountManager"),
            (New PTWorkspaceWinClosedCancelledPositons, GetType(ProTrader.Forms.PTFormClosedCancelledPositions), "PTClosedPositionsGridView", "mAccountManager")}
        Dim flags As BindingFlags = BindingFlags.Instance Or BindingFlags.NonPublic
        For Each c In cases
            Dim win As PTWorkspaceWindow = c.Item1
            Dim form = CType(Runtime.Serialization.FormatterServices.GetUninitializedObject(c.Item2), Windows.Forms.Form)
            c.Item2.GetProperty(c.Item3, flags).SetValue(form, New ProTrader.Controls.PTGridDEView)
            Dim manager As Object = Runtime.Serialization.FormatterServices.GetUninitializedObject(GetType(ProTrader.Utilities.PTAccountSelectorManager))
            GetType(ProTrader.Utilities.PTAccountsManagerBase(Of String)).GetField("mDataProvider", flags).SetValue(manager, Fake.Of(Of Models.Accounts.IAccountManagerDataProvider(Of String))(Function(n, a) Nothing))
            c.Item2.GetField(c.Item4, flags).SetValue(form, manager)
            win.SetFrom(form)
            Assert.True(win.IsEqual(form))
            ' As a workspace file without the window's xmlAccount loads it.
            win.GetType().GetField("xmlAccount").SetValue(win, Nothing)
            Assert.False(win.IsEqual(form), c.Item2.Name)
        Next
    End Sub
End Class
