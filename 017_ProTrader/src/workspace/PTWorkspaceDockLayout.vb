' Keeps the serializable list of dock tabs, each with its own identifier, title, selection and
' edit flags, a layout XML string and a display style.
Namespace workspace
Public Class PTWorkspaceDockLayout
    Public TabLayoutList As New List(Of TabLayout)

    ''' <summary>
    ''' Each call appends a new entry with a newly generated Guid, so adding the same title twice
    ''' yields two tabs; the ByRef arguments are only read.
    ''' </summary>
    Public Sub AddTabLayout(ByRef tabTitle As String, ByVal isSelectedTab As Boolean, ByVal isTitleEdited As Boolean,
                            ByRef dockLayoutXmlDoc As String, ByVal tabStyle As PTRadItemStyle)

        'Generate a new GUID
        Dim tabId As Guid = System.Guid.NewGuid()

        Dim newTabLayout As New TabLayout()
        newTabLayout.TabGuid = tabId
        newTabLayout.TabTitle = tabTitle
        newTabLayout.IsSelectedTab = isSelectedTab
        newTabLayout.IsTitleEdited = isTitleEdited
        newTabLayout.DockLayoutXmlDocument = dockLayoutXmlDoc
        newTabLayout.TabDisplayStyle = tabStyle

        Me.TabLayoutList.Add(newTabLayout)
    End Sub

    Public Class TabLayout
        Public IsTitleEdited As Boolean = False
        Public IsSelectedTab As Boolean
        Public TabGuid As Guid
        Public TabTitle As String
        Public DockLayoutXmlDocument As String
        Public TabDisplayStyle As PTRadItemStyle

    End Class
End Class
End Namespace
