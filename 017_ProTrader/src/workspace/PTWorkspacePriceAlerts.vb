' Stores the price alert list together with the alerts window's grid layout, and extends
' PTWorkspaceWindow so that state can be copied to and read back from a PTFormAlerts form. Add,
' Remove and changes in any listed alert raise OnChange, which PTWorkspace turns into its changed
' flag. OnAfterLoad must run after deserialization to attach the per-alert handlers and to move a
' legacy audio setting into the workspace styles.
Namespace workspace
Public Class PTWorkspacePriceAlerts
    Inherits PTWorkspaceWindow

    Public xmlGrid As PTXmlGrid
    Public audioFile As String = ""
    Public playAudio As Boolean = False

    ''' <summary>
    ''' Items are written as PriceAlerts elements typed as PTPriceAlert, and the loops below cast
    ''' every entry to that type.
    ''' </summary>
    <Xml.Serialization.XmlArrayItem(ElementName:="PriceAlerts", IsNullable:=False, Type:=GetType(Base.PTPriceAlert), Namespace:="http://www.tradingdesk.example")> _
    Public items As New ArrayList

    Public Event OnChange()

    'Add so not to serials empty values:
    Public Function ShouldSerializeaudioFile() As Boolean
        Return Not String.IsNullOrEmpty(Me.audioFile)
    End Function

    Public Function ShouldSerializeplayAudio() As Boolean
        Return Not String.IsNullOrEmpty(Me.audioFile)
    End Function

    Public Sub Reset()
        ResetAudioFile()
        items.Clear()

    End Sub

    Private Sub ResetAudioFile()
        audioFile = ""
        playAudio = False
    End Sub

    Public Sub OnAfterLoad()
        MigrateAudioFileDataToStyle()

        ' Handles OnChange at alert level
        For Each alert As Base.PTPriceAlert In items
            AddHandler alert.OnChange, AddressOf Alert_OnChange
        Next
    End Sub
    ''' <summary>
    ''' Moves a legacy audio setting into the workspace styles, keeping only the file name when the
    ''' file sits in the configured sounds folder. It then clears the local fields and marks the
    ''' workspace changed. With an empty audioFile it returns at once, so a second call does
    ''' nothing.
    ''' </summary>
    Private Sub MigrateAudioFileDataToStyle()
        If String.IsNullOrEmpty(Me.audioFile) Then Return

        'Backware compatiblity 
        If Main.Main.workspace.styles.priceAlerts Is Nothing Then
            Main.Main.workspace.styles.priceAlerts = New PTPriceAlertStyle()
        End If

        If Main.Main.FileContainedInFolder(Me.audioFile, Main.Main.config.soundsFolder) Then
            Me.audioFile = System.IO.Path.GetFileName(Me.audioFile)
        End If
        Main.Main.workspace.styles.priceAlerts.audioFile = Me.audioFile
        Main.Main.workspace.styles.priceAlerts.playAudio = Me.playAudio
        Me.ResetAudioFile()
        Main.Main.workspace.changed = True
    End Sub

    Public Sub Add(ByRef alert As Base.PTPriceAlert)
        AddHandler alert.OnChange, AddressOf Alert_OnChange

        items.Add(alert)
        RaiseEvent OnChange()
    End Sub

    ''' <summary>
    ''' An index outside the list throws. The handler is removed first, so the removed alert no
    ''' longer raises OnChange here.
    ''' </summary>
    Public Sub Remove(ByVal index As Integer)
        RemoveHandler CType(items(index), Base.PTPriceAlert).OnChange, AddressOf Alert_OnChange

        items.RemoveAt(index)
        RaiseEvent OnChange()   ' The group remains unchanged (there is no workspace event)

    End Sub

    Public Sub Remove(ByRef alert As Base.PTPriceAlert)
        ' An alert not in the list gives IndexOf -1, which makes Remove(Integer) throw.
        Remove(items.IndexOf(alert))
    End Sub

    ''' <summary>
    ''' Removes only the first alert whose alertID matches; an unknown id changes nothing and raises
    ''' nothing.
    ''' </summary>
    Public Sub Remove(ByVal alertId As String)

        Dim pricealert As Base.PTPriceAlert = Nothing
        For Each alert As Base.PTPriceAlert In items
            If alert.alertID = alertId Then
                pricealert = alert
                Exit For
            End If
        Next

        If pricealert IsNot Nothing Then Remove(pricealert)
    End Sub

    Private Sub Alert_OnChange(ByRef alert As Base.PTPriceAlert)
        ' Seul l'état interne (non global) des alertes peut être modifié
        '   Pour le moment il faut enregistrer dans le workspace 
        RaiseEvent OnChange()

    End Sub

    Protected Overrides Sub CopyToCore(ByVal target As System.Windows.Forms.Form)
        MyBase.CopyToCore(target)
        ' The migration also runs here; with no saved grid the form keeps its own layout and no
        ' rows are built.
        MigrateAudioFileDataToStyle()

        If Me.xmlGrid Is Nothing Then Return

        CType(target, Forms.PTFormAlerts).PtGridView.Load(xmlGrid)
        CType(target, Forms.PTFormAlerts).CreateGridRows(False)
    End Sub

    Public Overrides Sub SetFrom(ByRef source As System.Windows.Forms.Form)
        MyBase.SetFrom(source)

        ' The grid snapshot is created on the first SetFrom and overwritten by each later call.
        If Me.xmlGrid Is Nothing Then Me.xmlGrid = New PTXmlGrid()
        CType(source, Forms.PTFormAlerts).PtGridView.Save(xmlGrid)
    End Sub

    Public Overrides Function IsEqual(ByRef source As System.Windows.Forms.Form) As Boolean
        If Not MyBase.IsEqual(source) Then Return False

        Dim formAlert As Forms.PTFormAlerts = CType(source, Forms.PTFormAlerts)
        Dim grid As New PTXmlGrid
        ' Compares a fresh snapshot of the form's grid with the saved one; with none saved, they differ.
        CType(source, Forms.PTFormAlerts).PtGridView.Save(grid)

        If Me.xmlGrid Is Nothing OrElse Not Me.xmlGrid.IsEqual(grid) Then Return False

        Return True

    End Function

End Class
End Namespace
