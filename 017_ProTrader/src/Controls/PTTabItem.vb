' Tab item built from a saved tab layout. It keeps the title given at creation, whether that title
' was user-edited, the dock layout XML for the tab's windows, and a display style. The style
' supplies separate font and fill for the selected and unselected states, and the workspace-wide
' default covers any style that is missing. It is reapplied whenever the item's selected property
' changes.
Imports EvtaTro.Tools.Common.UI.DevEx
Imports Telerik.WinControls.UI
Imports Telerik.WinControls.Primitives

Namespace Controls

Public Class PTTabItem
    Inherits TabItem

    Public Sub New(tabLayoutObject As workspace.PTWorkspaceDockLayout.TabLayout)
        ' A missing title becomes an empty string, so TitleOnCreation and Text are never Nothing.
        If tabLayoutObject.TabTitle Is Nothing Then
            m_titleOnCreation = String.Empty
        Else
            m_titleOnCreation = tabLayoutObject.TabTitle
        End If
        Text = m_titleOnCreation
        m_isTitleEdited = tabLayoutObject.IsTitleEdited
        DockLayoutXml = tabLayoutObject.DockLayoutXmlDocument
        m_tabDisplayStyle = tabLayoutObject.TabDisplayStyle
        If m_tabDisplayStyle Is Nothing Then m_tabDisplayStyle = ProTrader.Main.Main.workspace.styles.radItem
        ' The fill primitive must be resolved before ApplyTabStyle, which paints through it.
        m_fillPrimitive = Me.GetChildByTypeAndClass(Of FillPrimitive)("TabFill")
        ApplyTabStyle(tabLayoutObject.IsSelectedTab)
    End Sub


    Public Sub New(tabTitle As String, isTabTitleEdited As Boolean)
        ' The wrapped layout carries no XML or style, and IsSelectedTab defaults to False, so the
        ' default unselected look is applied.
        Me.New(New workspace.PTWorkspaceDockLayout.TabLayout() With {.TabTitle = tabTitle, .IsTitleEdited = isTabTitleEdited})
    End Sub

    Private Sub ApplyTabStyle(ByVal selected As Boolean)

        Dim controlStyle As workspace.PTRadControlFillStyleData
        ' Fallback has two levels: the item's own state style, then the default item's state
        ' style; if both are Nothing, the current look is left unchanged.
        If selected Then
            controlStyle = m_tabDisplayStyle.selectedStyle
            If controlStyle Is Nothing Then controlStyle = ProTrader.Main.Main.workspace.styles.radItem.selectedStyle
        Else
            controlStyle = m_tabDisplayStyle.unselectedStyle
            If controlStyle Is Nothing Then controlStyle = ProTrader.Main.Main.workspace.styles.radItem.unselectedStyle
        End If

        If controlStyle IsNot Nothing Then
            TextPrimitive.ApplyTextStyle(controlStyle.font)
            m_fillPrimitive.ApplyFillStyle(controlStyle)
        End If

    End Sub


    Private m_isTitleEdited As Boolean = False
    Public Property IsTitleEdited() As Boolean
        Get
            Return Me.m_isTitleEdited
        End Get
        Set(ByVal value As Boolean)
            Me.m_isTitleEdited = value
        End Set
    End Property
    Private m_titleOnCreation As String = String.Empty


    Public ReadOnly Property TitleOnCreation() As String
        Get
            Return Me.m_titleOnCreation
        End Get
    End Property

    Private m_tabDisplayStyle As workspace.PTRadItemStyle

    ReadOnly Property TabDisplayStyle() As workspace.PTRadItemStyle
        Get
            Return m_tabDisplayStyle
        End Get
    End Property

    Private m_fillPrimitive As FillPrimitive

    Protected Overrides ReadOnly Property ThemeEffectiveType() As System.Type
        Get
            Return GetType(TabItem)
        End Get
    End Property

    ''' <summary>
    ''' Contains Dockable window layout (Telerik RadDock XML)
    ''' </summary>
    Friend ReadOnly DockLayoutXml As String

    Protected Overrides Sub OnPropertyChanged(ByVal e As Telerik.WinControls.RadPropertyChangedEventArgs)
        If e.Property.Equals(RadTabStripElement.IsSelectedProperty) Then 'Workaround cause TabItem doesn't have a selected property yet. 
            ' NewValue arrives as a boxed Boolean, and the style is applied before the base
            ' handler runs.
            Dim isSelected As Boolean = CBool(e.NewValue)

            ApplyTabStyle(isSelected)
        End If

        MyBase.OnPropertyChanged(e)
    End Sub

End Class
End Namespace
