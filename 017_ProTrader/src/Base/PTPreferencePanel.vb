' Lays out a set of preference items on a Windows Forms panel in a grid of columns, and passes
' save, reset and value-refresh calls on to every item. Items are registered through AddNewItem,
' whose list order becomes the top-to-bottom layout order. CreateControls must run after the items
' are added: it measures label texts and button sizes to set column widths and left edges, has
' each item build its control at a growing vertical offset, widens every control to the widest
' text, recomputes the later columns and asks each item to reposition. Any item's
' OnValidateControl is re-raised as OnChanged, with the panel as the sender.
Imports ProTrader.Utilities
Imports System.Windows.Forms


Namespace Base
Public Class PTPreferencePanel
    Public Delegate Sub OnSaveEventHandler(ByRef sender As PTPreferencePanel)
    Public panel As Panel
    Public items As New ArrayList
    ''' <summary>
    ''' VB array bounds are inclusive, so this holds six column slots (0 to 5); only slots 0 to 4
    ''' are given positions here.
    ''' </summary>
    Public columns(5) As PTPreferencePanelColumn
    Public Strings As PTStrings = Main.Strings
    Public toolTip As ToolTip
    ''' <summary>
    ''' Set to True in CreateControls when any item reports a button, and never set back to False.
    ''' </summary>
    Public thereAreControls As Boolean
    Public Event OnSave As OnSaveEventHandler
    Public Delegate Sub OnChangedEventHandler(ByVal sender As Object)
    Public Event OnChanged As OnChangedEventHandler
    ''' <summary>
    ''' Top offset for the first item's control; mInitialLeft serves both as the left margin of
    ''' column 0 and as the gap between columns.
    ''' </summary>
    Private mInitialTop As Integer = 20
    Private mInitialLeft As Integer = 20

    Public Sub New(ByRef aPanel As Panel, ByRef aToolTip As ToolTip)
        panel = aPanel
        toolTip = aToolTip

        ' Setup initial column positions and widths
        columns(0).left = 24 : columns(0).width = 30
        columns(1).left = 60 : columns(1).width = 30
        columns(2).left = 120 : columns(2).width = 30
        columns(3).left = 180 : columns(3).width = 30
        columns(4).left = 240 : columns(4).width = 30
    End Sub

    Public Sub ClearControls()
        If (panel Is Nothing) Then Return
        panel.Controls.Clear()
    End Sub

    ''' <summary>
    ''' Called from CreateControls after its null check on panel, which matters because this method
    ''' uses panel without checking it.
    ''' </summary>
    Friend Sub SetColumns()
        ' Create a label so we can extract its required width
        Dim w As New Label
        ' This is read before AutoSize is turned on, so column 1 starts at a plain Label's default
        ' width.
        columns(1).width = w.Width
        w.AutoSize = True

        ' Calculate widest label width
        columns(0).width = 0
        Dim item As PTPreferenceItem
        ' Column 0 becomes as wide as the widest item text; with no items it stays 0.
        For Each item In items
            w.Text = item.Text
            If (columns(0).width < w.PreferredWidth) Then columns(0).width = w.PreferredWidth
        Next
        Dim b As New Button
        ' Columns 2 and 3 take a default Button's width, and column 4 keeps the width set in the
        ' constructor.
        columns(2).width = b.Width
        columns(3).width = b.Width

        columns(0).left = mInitialLeft
        ' Each left edge is the previous left plus the previous width plus a 20-pixel gap: with a
        ' widest label of 80, column 0 starts at 20 and column 1 at 20+80+20=120.
        columns(1).left = columns(0).left + columns(0).width + mInitialLeft
        columns(2).left = columns(1).left + columns(1).width + mInitialLeft
        columns(3).left = columns(2).left + columns(2).width + mInitialLeft
        columns(4).left = columns(3).left + columns(3).width + mInitialLeft

        panel.AutoScroll = True
    End Sub

    Public Sub CreateControls()
        If (panel Is Nothing) Then Return

        Dim item As PTPreferenceItem
        For Each item In items
            If (item.hasButton) Then thereAreControls = True
        Next item

        SetColumns()

        Dim y As Integer = mInitialTop

        For Each item In items
            item.CreateControl(y)
            ' Each control is followed by a gap equal to its own height, so 20-pixel-high controls
            ' sit 40 pixels apart.
            y += item.control.Height * 2
            If (item.selectButton IsNot Nothing) Then
                thereAreControls = True
                If thereAreControls = False Then Models.Application.ApplicationModel.AppMsgBox.DebugMsg(Nothing, "thereAreControls is not set correctly")
            End If
        Next item

        ' Use a label to measure each control's width in order
        ' to set the control column to the widest one
        Dim w As New Label
        ' The measuring label starts at its default width, so dx never falls below that width even
        ' when every control text is shorter.
        Dim dx As Integer = w.Width
        w.AutoSize = True
        For Each item In items
            w.Text = item.control.Text
            w.Font = item.control.Font
            If (w.Width > dx) Then dx = w.Width
        Next item
        columns(1).width = dx

        For Each item In items
            item.control.Width = dx
        Next

        ' Column 0 and the left edge of column 1 are unchanged, so only columns 2 to 4 need to
        ' move after column 1's width changes; the controls were placed before this, so
        ' UpdateControlPositions must follow.
        columns(2).left = columns(1).left + columns(1).width + mInitialLeft
        columns(3).left = columns(2).left + columns(2).width + mInitialLeft
        columns(4).left = columns(3).left + columns(3).width + mInitialLeft

        For Each item In items
            item.UpdateControlPositions()
        Next
    End Sub

    Public Sub Save()
        Dim item As PTPreferenceItem
        For Each item In items
            item.Save()
        Next item
        ' Every item is saved before listeners hear OnSave, so handlers see the stored values.
        RaiseEvent OnSave(Me)
    End Sub

    Public Sub Reset()
        Dim item As PTPreferenceItem
        For Each item In items
            item.Reset()
        Next item
    End Sub

    Public Sub UpdateValues()
        Dim item As PTPreferenceItem
        For Each item In items
            item.UpdateValue()
        Next item
    End Sub

    Public Function AddNewNode(ByVal nodes As TreeNodeCollection, ByVal resourceKey As String) As TreeNode
        AddNewNode = nodes.Add(resourceKey, Strings.GetValue(resourceKey))
        ' The node's Tag holds this panel, so code that has the node can reach the panel.
        AddNewNode.Tag = Me
    End Function

    Public Function AddNewItem(ByVal resourceKey As String) As PTPreferenceItem
        AddNewItem = New PTPreferenceItem(Me, resourceKey)
        items.Add(AddNewItem)
        ' Validation of any single item is reported to this panel's OnChanged listeners.
        AddHandler AddNewItem.OnValidateControl, AddressOf PreferenceItem_OnChanged
    End Function

    Private Sub PreferenceItem_OnChanged(ByVal sender As Object)
        RaiseEvent OnChanged(Me)
    End Sub

End Class

End Namespace
