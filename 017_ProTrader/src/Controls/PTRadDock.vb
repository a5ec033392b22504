' Wraps the docking control so that any layout change (a window added, removed, closed, redocked
' or resized, or an activation inside a strip holding several tabs) raises one Changed event for
' workspace persistence. As windows change state or activation, their title-bar style is
' reapplied. An activated window's caption is copied from its first hosted control when that
' control implements IPTRadDockHostedControl. The shared constructor installs a localization
' provider once. Each instance hooks the context menu service to hide the Hidden item and append
' an edit-title item, whose click raises EditWindowCaptionClick with the window that was active
' when the menu opened.
Imports System.ComponentModel
Imports EvtaTro.Tools.Common.UI.DevEx
Imports EvtaTro.ProTrader.Model.Interfaces
Imports Telerik.WinControls.Localization
Imports Telerik.WinControls.UI.Docking
Imports Telerik.WinControls.UI.Localization

Namespace Controls

Public Class PTRadDock
    Inherits Telerik.WinControls.UI.Docking.RadDock
    Implements Models.Workspace.IPersistence

    ''' <summary>
    ''' One provider instance serves every PTRadDock; CurrentProvider is a shared setting of the
    ''' RadDockLocalizationProvider type, so the assignment affects every RadDock in the process.
    ''' </summary>
    Shared ReadOnly mPTRadDockLocalizationProvider As New PTRadDockLocalizationProvider

    ''' <summary>
    ''' A shared constructor runs once, before the first instance is built, so the provider is in
    ''' place before any dock menu text is requested.
    ''' </summary>
    Shared Sub New()
        LocalizationProvider(Of RadDockLocalizationProvider).CurrentProvider = mPTRadDockLocalizationProvider
    End Sub

    ''' <summary>
    ''' The message box is used only to report exceptions caught in the state and activation
    ''' overrides; passing Nothing silently drops those reports.
    ''' </summary>
    Public Sub New(ByRef msgBox As IMessageBox)
        MyBase.New

        mMsgBox = msgBox
        Me.MainDocumentContainerVisible = False
        Me.Dock = DockStyle.Fill
        Me.ThemeName = "Office2007Silver"
        ' GetService can return Nothing, so the handler is attached only when the service exists;
        ' Dispose detaches the same handler.
        Dim contextMenuService = Me.GetService(Of ContextMenuService)()
        If contextMenuService IsNot Nothing Then AddHandler contextMenuService.ContextMenuDisplaying, AddressOf Me.DockWindowContextMenu_DropDownOpening
    End Sub

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Detaching before base disposal means the service stops calling back into this instance
        ' once it is disposed.
        Dim contextMenuService = Me.GetService(Of ContextMenuService)()
        If contextMenuService IsNot Nothing Then RemoveHandler contextMenuService.ContextMenuDisplaying, AddressOf Me.DockWindowContextMenu_DropDownOpening
        MyBase.Dispose(disposing)
    End Sub

    ''' <summary>
    ''' Listeners receive only plain EventArgs, so they learn that the layout changed but not which
    ''' window or property changed.
    ''' </summary>
    Public Event Changed(ByVal obj As Object, ByVal e As System.EventArgs) Implements Models.Workspace.IPersistence.Changed
    ''' <summary>
    ''' The sender is the DockWindow that was active when the context menu opened, or the menu item
    ''' itself when none was captured.
    ''' </summary>
    Public Event EditWindowCaptionClick As EventHandler

    Protected Overrides Sub OnDockWindowAdded(e As DockWindowEventArgs)
        ' Each window's resize raises Changed; OnDockWindowRemoved and OnDockWindowClosed detach this handler.
        AddHandler e.DockWindow.Resize, AddressOf DockWindow_ReSize

        MyBase.OnDockWindowAdded(e)

        RaiseEvent Changed(Me, New EventArgs)
    End Sub

    Protected Overrides Sub OnDockWindowRemoved(ByVal e As Telerik.WinControls.UI.Docking.DockWindowEventArgs)
        ' RemoveHandler on a handler that is not attached does nothing, so detaching here and
        ' again in OnDockWindowClosed is harmless.
        RemoveHandler e.DockWindow.Resize, AddressOf DockWindow_ReSize
        MyBase.OnDockWindowRemoved(e)
        RaiseEvent Changed(Me, New EventArgs)
    End Sub

    Private mMsgBox As EvtaTro.ProTrader.Model.Interfaces.IMessageBox

    Protected Overrides Sub OnDockStateChanged(ByVal e As Telerik.WinControls.UI.Docking.DockWindowEventArgs)
        ' Styling errors are reported and swallowed, so base handling and the Changed event still
        ' run.
        Try
            If e.DockWindow IsNot Nothing Then
                e.DockWindow.SetTitleBarStyle()
            End If
        Catch ex As Exception
            If mMsgBox IsNot Nothing Then mMsgBox.ErrorMsg(ex)
        End Try

        MyBase.OnDockStateChanged(e)
        RaiseEvent Changed(Me, New EventArgs)
    End Sub

    Protected Overrides Sub OnDockWindowClosed(ByVal e As Telerik.WinControls.UI.Docking.DockWindowEventArgs)
        RemoveHandler e.DockWindow.Resize, AddressOf DockWindow_ReSize
        MyBase.OnDockWindowClosed(e)
        RaiseEvent Changed(Me, New EventArgs)
    End Sub

    Protected Overrides Sub OnActiveWindowChanged(e As DockWindowEventArgs)
        Try
            If e.DockWindow IsNot Nothing Then
                ' Marks the newly active window's title bar as active; OnActiveWindowChanging
                ' resets the outgoing window with False.
                e.DockWindow.SetTitleBarStyle(True)
                ' Activation counts as a layout change only when the window shares its strip with
                ' other panels. For example, two tabs give Count 2 and Changed is raised; a lone
                ' window gives Count 1 and nothing is raised.
                If e.DockWindow.TabStrip IsNot Nothing AndAlso e.DockWindow.TabStrip.TabPanels IsNot Nothing AndAlso e.DockWindow.TabStrip.TabPanels.Count > 1 Then
                    RaiseEvent Changed(Me, New EventArgs)
                End If
                ' Only the first child control is checked; if it does not implement
                ' IPTRadDockHostedControl, the existing window text is kept.
                If e.DockWindow.Controls.Count > 0 Then
                    Dim obj As IPTRadDockHostedControl = TryCast(e.DockWindow.Controls(0), IPTRadDockHostedControl)
                    If obj IsNot Nothing Then
                        e.DockWindow.Text = obj.CaptionText
                    End If
                End If
            End If
        Catch ex As Exception
            If mMsgBox IsNot Nothing Then mMsgBox.ErrorMsg(ex)
        End Try

        MyBase.OnActiveWindowChanged(e)
    End Sub

    Protected Overrides Sub OnActiveWindowChanging(e As DockWindowCancelEventArgs)
        ' The base call runs first so that a handler can set Cancel; a cancelled change leaves the
        ' title bars untouched.
        MyBase.OnActiveWindowChanging(e)
        Try
            If Not e.Cancel Then
                ' At this point ActiveWindow is still the outgoing window; its title bar is set to
                ' inactive and the same window is assigned back. A Nothing active window makes the
                ' call throw, and the Catch reports it.
                With e.DockWindow.DockManager
                    Dim dc As DockWindow = .ActiveWindow
                    dc.SetTitleBarStyle(False)
                    .ActiveWindow = dc
                End With
            End If
        Catch ex As Exception
            If mMsgBox IsNot Nothing Then mMsgBox.ErrorMsg(ex)
        End Try
    End Sub

    Public isInitialized As Boolean = False

    Public isShown As Boolean = False

    ''' <summary>
    ''' Runs every time the dock shows a context menu. It clears the main form's tab strip menu,
    ''' collapses the first item named Hidden (compared case-insensitively), and appends a new
    ''' edit-title item on every display.
    ''' </summary>
    Private Sub DockWindowContextMenu_DropDownOpening(ByVal sender As Object, ByVal e As ContextMenuDisplayingEventArgs)
        ProTrader.Main.Main.mainForm.MainTabStrip.ContextMenuStrip = Nothing
        For Each menuItem In e.MenuItems
            If menuItem.Name.Equals("Hidden", StringComparison.OrdinalIgnoreCase) Then
                menuItem.Visibility = Telerik.WinControls.ElementVisibility.Collapsed
                Exit For
            End If
        Next
        Dim customEditTitleMenuItem As Telerik.WinControls.UI.RadMenuItem = New Telerik.WinControls.UI.RadMenuItem()
        ' The Tag captures the window that is active when the menu opens, so the click targets
        ' that window even if activation changes before the click.
        customEditTitleMenuItem.Tag = CType(sender, ContextMenuService).DockManager.ActiveWindow
        customEditTitleMenuItem.Text = ProTrader.Main.Main.Strings.GetValue("menu.edit.active.dock.window.title")
        AddHandler customEditTitleMenuItem.Click, AddressOf EditWindowCaptionMenuItem_Click
        e.MenuItems.Add(customEditTitleMenuItem)
    End Sub

    Private Sub EditWindowCaptionMenuItem_Click(sender As Object, e As EventArgs)
        ' A Tag that is not a DockWindow makes the CType throw; a Nothing Tag falls back to the
        ' menu item as sender.
        Dim senderItem As Telerik.WinControls.UI.RadMenuItem = CType(sender, Telerik.WinControls.UI.RadMenuItem)
        If senderItem.Tag IsNot Nothing Then
            Dim parentRedDockWindow As DockWindow = CType(senderItem.Tag, DockWindow)
            RaiseEvent EditWindowCaptionClick(parentRedDockWindow, e)
        Else
            RaiseEvent EditWindowCaptionClick(sender, e)
        End If
        ' Each item is created per menu display, so its handler is removed after its first click.
        RemoveHandler senderItem.Click, AddressOf EditWindowCaptionMenuItem_Click
    End Sub

    ''' <summary>
    ''' Fires on every resize, so dragging a splitter can raise Changed many times in a row.
    ''' </summary>
    Private Sub DockWindow_ReSize(ByVal sender As Object, ByVal e As EventArgs)
        RaiseEvent Changed(Me, New EventArgs)
    End Sub

End Class

''' <summary>
''' Replaces the ten dock context-menu captions with application strings looked up by key; every
''' other ID falls through to the library's default text.
''' </summary>
Public Class PTRadDockLocalizationProvider
    Inherits RadDockLocalizationProvider

    ' Context menu
    Public Const MenuFloatingId As String = "ContextMenuFloating"

    Public Const MenuDockableId As String = "ContextMenuDockable"

    Public Const MenuTabbedDocumentId As String = "ContextMenuTabbedDocument"

    Public Const MenuAutoHideId As String = "ContextMenuAutoHide"

    Public Const MenuHideId As String = "ContextMenuHide"

    Public Const MenuCloseId As String = "ContextMenuClose"

    Public Const MenuCloseAllButThisId As String = "ContextMenuCloseAllButThis"

    Public Const MenuCloseAllId As String = "ContextMenuCloseAll"

    Public Const MenuNewHorizontalTabGroupId As String = "ContextMenuNewHorizontalTabGroup"

    Public Const MenuNewVerticalTabGroupId As String = "ContextMenuNewVerticalTabGroup"

    ''' <summary>
    ''' The lookup runs on each call, so a change in the application strings shows up the next time
    ''' a caption is requested.
    ''' </summary>
    Public Overrides Function GetLocalizedString(Id As String) As String
        Select Case Id

            ' Context menu
            Case MenuFloatingId
                Return Main.Main.Strings.GetValue("dock.context.menu.floating")

            Case MenuDockableId
                Return Main.Main.Strings.GetValue("dock.context.menu.dockable")

            Case MenuTabbedDocumentId
                Return Main.Main.Strings.GetValue("dock.context.menu.tabbed.document")

            Case MenuAutoHideId
                Return Main.Main.Strings.GetValue("dock.context.menu.auto.hide")

            Case MenuHideId
                Return Main.Main.Strings.GetValue("dock.context.menu.hide")

            Case MenuCloseId
                Return Main.Main.Strings.GetValue("dock.context.menu.close")

            Case MenuCloseAllButThisId
                Return Main.Main.Strings.GetValue("dock.context.menu.close.all.but.this")

            Case MenuCloseAllId
                Return Main.Main.Strings.GetValue("dock.context.menu.close.all")

            Case MenuNewHorizontalTabGroupId
                Return Main.Main.Strings.GetValue("dock.context.menu.new.horizontal.tab.group")

            Case MenuNewVerticalTabGroupId
                Return Main.Main.Strings.GetValue("dock.context.menu.new.vertical.tab.group")

            Case Else
                Return MyBase.GetLocalizedString(Id)

        End Select
    End Function

End Class
End Namespace
