' Holds per-form state as a plain settings object: a workspace mapper Guid, an associated dock
' window and tab item, and flags for an edited title and a cancelled close. The shared check
' inspects an object passed as a form tag to decide whether a language change may overwrite the
' window title. The class runs no logic of its own and relies on callers to set and read its
' properties.
Imports Telerik.WinControls.UI
Imports Telerik.WinControls.UI.Docking

Namespace Forms

    ''' <summary>
    ''' This class is used to support various properties inherent to all
    ''' UI forms.
    ''' </summary>
    ''' <history>
    ''' 15-03-2010  CST-8107 - Support moving existing form windows into a document workspace.
    ''' </history>
    Public Class FormSettings

#Region "Private Member Variables"

        Private m_dockWorkspaceWindowMapperId As Guid
        Private m_associatedDockWindow As DockWindow
        ''' <summary>
        ''' Starts False, so a new settings object lets language changes retitle the window until a
        ''' caller marks the title as edited.
        ''' </summary>
        Private m_isTitleEdited As Boolean = False
        Private m_isFormCloseCancelled As Boolean = False
        Private m_associatedTab As Controls.PTTabItem

#End Region

#Region "Public properties"
        ''' <summary>
        ''' Gets/Sets the DockWorkspaceWindowMapperId.
        ''' </summary>
        Public Property DockWorkspaceWindowMapperId() As Guid
            Get
                Return m_dockWorkspaceWindowMapperId
            End Get
            Set(ByVal value As Guid)
                Me.m_dockWorkspaceWindowMapperId = value
            End Set
        End Property

        Public Property AssociatedDockWindow As DockWindow
            Get
                Return m_associatedDockWindow
            End Get
            Set(value As DockWindow)
                m_associatedDockWindow = value
            End Set
        End Property

        Public Property IsTitleEdited As Boolean
            Get
                Return m_isTitleEdited
            End Get
            Set(value As Boolean)
                m_isTitleEdited = value
            End Set
        End Property

        Public Property IsFormCloseCancelled As Boolean
            Get
                Return m_isFormCloseCancelled
            End Get
            Set(value As Boolean)
                m_isFormCloseCancelled = value
            End Set
        End Property

        Public Property AssociatedTab As Controls.PTTabItem
            Get
                Return m_associatedTab
            End Get
            Set(value As Controls.PTTabItem)
                m_associatedTab = value
            End Set
        End Property

#End Region

#Region "Public methods"

#End Region

#Region "Shared Public methods"

        ''' <summary>
        ''' Returns False only when the tag is a FormSettings whose IsTitleEdited is True. A Nothing
        ''' tag or a tag of any other type yields True, so a form without a settings object is
        ''' always retitled.
        ''' </summary>
        Public Shared Function AllowWindowTitleChangeOnLanguageChange(ByRef formTag As Object) As Boolean
            If formTag IsNot Nothing AndAlso TypeOf formTag Is FormSettings Then
                Dim settings As FormSettings = CType(formTag, FormSettings)
                Return Not settings.IsTitleEdited
            End If
            Return True
        End Function

#End Region

    End Class

End Namespace
