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
