' Holds the application's workspace (window group, styles, preferences window, main-window
' snapshot, price alerts and dock layout) in one PersistentWorkspace object that XmlSerializer
' writes to and reads from XML. Load first runs ApplyBackwardCompatibility, which can rewrite the
' file on disk to fix old element names and values. It then deserializes either the whole
' workspace or only its styles, and rebuilds parts the file left out. Changes in the window group
' and in the price alerts reach the changed property, which raises OnChanged once per
' clean-to-dirty transition. Save, Initialize, Reset and a Load without a legacy alert audio file
' clear the flags through ResetChanged. Handlers on mainGroup and priceAlert belong to the objects
' they were added to, so Initialize and Load add them again whenever those objects are replaced.
Namespace workspace
Public Class PTWorkspace

    ''' <summary>
    ''' Root of the whole workspace file; its public fields become XML elements. An element missing
    ''' from the file leaves its field Nothing, and Load repairs that for mainGroup,
    ''' preferencesForm, styles and priceAlert.
    ''' </summary>
    <Xml.Serialization.XmlRoot("PTWorkspace")> _
    Public Class PersistentWorkspace

        ''' <summary>
        ''' version and revision are checked by IsPreviousTo on load, and UpdateVersionAndSave
        ''' raises revision to 1 after a file is patched.
        ''' </summary>
        Public version As Integer
        Public revision As Integer
        Public blankTemplateDescription As String
        Public templateDescription As String

        Public styles As PTWorkspaceStyles
        Public mainGroup As PTWorkspaceWindowGroup
        Public preferencesForm As PTWorkspaceWindow
        ''' <summary>The main window's bounds and toolstrips, as Update last took them; Nothing until then.</summary>
        Public mainForm As PTWorkspaceWinMain
        Public priceAlert As PTWorkspacePriceAlerts
        Public workspaceDockLayout As PTWorkspaceDockLayout

        Public Sub Intialize()

        End Sub

    End Class

    ''' <summary>
    ''' Uses the same root name as PersistentWorkspace, so a full workspace file can be deserialized
    ''' into just its version and revision, with every other element ignored, before the real load.
    ''' </summary>
    <Xml.Serialization.XmlRoot("PTWorkspace")> _
   Public Class PersistentWorkspaceVersion

        Public version As Integer
        Public revision As Integer

        ''' <summary>
        ''' Compares version first and looks at revision only when the versions are equal. Example
        ''' against (2, 1): a file at 2.0 gives True, a file at 1.5 gives True from the version test
        ''' alone, and a file at 2.1 or 3.0 gives False.
        ''' </summary>
        Public Function IsPreviousTo(ByVal version As Integer, ByVal revision As Integer) As Boolean

            If Me.version < version Then
                ' Preceding version

                Return True

            ElseIf Me.version = version AndAlso Me.revision < revision Then
                ' Preceding revision

                Return True

            Else
                Return False

            End If

        End Function

    End Class

    ''' <summary>
    ''' Also rooted at PTWorkspace, so LoadStyles can take only the styles element out of a full
    ''' workspace file.
    ''' </summary>
    <Xml.Serialization.XmlRoot("PTWorkspace")> _
    Public Class PersistentWorkspaceStyle

        Public styles As PTWorkspaceStyles

    End Class

    ''' <summary>
    ''' OnChanged fires from the changed setter only when the flag goes from False to True;
    ''' OnStyleChange fires at the end of ApplyStyles.
    ''' </summary>
    Public Event OnChanged()
    Public Event OnStyleChange()
    Public Event OnLanguageUpdate()

    Public Sub RaiseOnUpdateLanguage()
        RaiseEvent OnLanguageUpdate()
    End Sub

    ''' <summary>
    ''' Set by New through Initialize, so it exists from construction on; a full Load replaces it
    ''' with a freshly deserialized object.
    ''' </summary>
    Private mPersistentWorkSpace As PersistentWorkspace
    ''' <summary>
    ''' Empty means the workspace is tied to no file; loading the default styles file,
    ''' LoadFromTemplate and Reset all leave it empty.
    ''' </summary>
    Private mFileName As String
    Private mChanged As Boolean
    ''' <summary>
    ''' True only while ApplyStyles pushes the styles to views and forms.
    ''' </summary>
    Private mStyleChanged As Boolean

    Public Property styleChanged() As Boolean
        Get
            Return mStyleChanged
        End Get
        Set(ByVal Value As Boolean)
            mStyleChanged = Value
        End Set
    End Property

    Public ReadOnly Property fileName() As String
        Get
            Return mFileName
        End Get
    End Property

    Public ReadOnly Property styles() As PTWorkspaceStyles
        Get
            Return mPersistentWorkSpace.styles
        End Get
    End Property

    Public ReadOnly Property mainGroup() As PTWorkspaceWindowGroup
        Get
            Return mPersistentWorkSpace.mainGroup
        End Get
    End Property

    Public ReadOnly Property preferencesForm() As PTWorkspaceWindow
        Get
            Return mPersistentWorkSpace.preferencesForm
        End Get
    End Property

    Public ReadOnly Property mainForm() As PTWorkspaceWinMain
        Get
            Return mPersistentWorkSpace.mainForm
        End Get
    End Property

    Public Property version() As Integer
        Get
            Return mPersistentWorkSpace.version
        End Get
        Set(ByVal Value As Integer)
            mPersistentWorkSpace.version = Value
        End Set
    End Property

    Public Property revision() As Integer
        Get
            Return mPersistentWorkSpace.revision
        End Get
        Set(ByVal Value As Integer)
            mPersistentWorkSpace.revision = Value
        End Set
    End Property

    ''' <summary>
    ''' Setting True while already True raises nothing, so listeners get one OnChanged per dirty
    ''' period; setting False never raises it.
    ''' </summary>
    Public Property changed() As Boolean
        Get
            Return mChanged
        End Get
        Set(ByVal Value As Boolean)
            If Value And Not mChanged Then
                RaiseEvent OnChanged()
            End If

            mChanged = Value
        End Set
    End Property

    Public ReadOnly Property priceAlerts() As PTWorkspacePriceAlerts
        Get
            Return mPersistentWorkSpace.priceAlert
        End Get
    End Property

    Public Property DockLayout() As PTWorkspaceDockLayout
        Get
            Return mPersistentWorkSpace.workspaceDockLayout
        End Get
        Set(ByVal value As PTWorkspaceDockLayout)
            mPersistentWorkSpace.workspaceDockLayout = value
        End Set
    End Property

    Public Sub LoadStyles(ByVal fileName As String)
        Load(fileName, True)
    End Sub

    Public Sub Load(ByVal fileName As String)
        Load(fileName, False)
    End Sub

    ''' <summary>
    ''' The order matters: the compatibility fixes rewrite the file before it is opened for
    ''' deserialization, and the old group's items and handlers are dropped before
    ''' mPersistentWorkSpace is replaced.
    ''' </summary>
    Private Sub Load(ByVal fileName As String, ByVal loadStylesOnly As Boolean)
        ' Loading the configured default styles file leaves fileName empty instead of pointing it
        ' at that file.
        If fileName <> Main.Main.config.defaultStylesFile Then
            mFileName = fileName
        Else
            mFileName = ""
        End If

        ApplyBackwardCompatibility(fileName)

        If Not loadStylesOnly Then
            ' The old group is cleared and detached only when Main.Main.mainForm exists.
            If Main.Main.mainForm IsNot Nothing Then
                mPersistentWorkSpace.mainGroup.Items.Clear()
                mPersistentWorkSpace.mainGroup.RemoveWorkspaceChangedEventHandlers()
            End If

        End If

        ' Fichier de paramètres
        Using fs As New IO.FileStream(fileName, IO.FileMode.Open, IO.FileAccess.Read, IO.FileShare.None)
            ' A styles-only load swaps just the styles object and keeps the rest of the current
            ' workspace; FileShare.None denies other opens of the file while it is read.
            If loadStylesOnly Then
                Dim serializerStyle As New Xml.Serialization.XmlSerializer(GetType(PersistentWorkspaceStyle))
                mPersistentWorkSpace.styles = CType(serializerStyle.Deserialize(fs), PersistentWorkspaceStyle).styles
            Else
                Dim serializer As New Xml.Serialization.XmlSerializer(GetType(PersistentWorkspace))
                ' The whole object is replaced, so handlers added by Initialize or an earlier Load
                ' stay on discarded objects and are added again below.
                mPersistentWorkSpace = CType(serializer.Deserialize(fs), PersistentWorkspace)
            End If

        End Using

        ' Reconstruction des données manquantes
        If Not loadStylesOnly Then
            ' Elements absent from the file come back as Nothing; empty defaults are created so
            ' later code can use them without checks.
            If mPersistentWorkSpace.mainGroup Is Nothing Then
                mPersistentWorkSpace.mainGroup = New PTWorkspaceWindowGroup
            End If

            If mPersistentWorkSpace.preferencesForm Is Nothing Then
                mPersistentWorkSpace.preferencesForm = New PTWorkspaceWindow
            End If

            AddHandler mPersistentWorkSpace.mainGroup.OnChanged, AddressOf Group_OnChanged
        End If

        ' An older file can carry no styles element; the styles are then rebuilt from defaults
        ' with Reset.
        If mPersistentWorkSpace.styles Is Nothing Then
            ' Le chargement du fichier de params n'a pas eu les styles car deserialisation d'un
            '   ficier précédent (defaut à null)

            ' On copie les styles par defaut du fichier default.prw
            mPersistentWorkSpace.styles = New PTWorkspaceStyles
            mPersistentWorkSpace.styles.Reset()

        End If

        ' Runs on every load, on deserialized styles and on freshly reset ones alike.
        mPersistentWorkSpace.styles.Initialize()

        If Not loadStylesOnly Then
            If mPersistentWorkSpace.priceAlert Is Nothing Then mPersistentWorkSpace.priceAlert = New PTWorkspacePriceAlerts
            ' Captured before OnAfterLoad, because OnAfterLoad moves a non-empty value into the
            ' styles, clears it and sets workspace.changed to True.
            Dim audioFile As String = mPersistentWorkSpace.priceAlert.audioFile
            AddHandler mPersistentWorkSpace.priceAlert.OnChange, AddressOf PriceAlerts_OnChange

            mPersistentWorkSpace.priceAlert.OnAfterLoad()
            ' With no audio file nothing was moved and the freshly loaded workspace is marked
            ' clean; after a move the changed flag stays set.
            If String.IsNullOrEmpty(audioFile) Then
                ResetChanged()
            End If
        End If

    End Sub

    ''' <summary>
    ''' FileMode.Create truncates an existing file. mFileName is recorded before writing, while the
    ''' changed flags are cleared only after Serialize returns, so an exception leaves them as they
    ''' were.
    ''' </summary>
    Public Sub Save(ByVal fileName As String)
        mFileName = fileName

        Using fs As New IO.FileStream(fileName, IO.FileMode.Create)
            Dim serializer As New Xml.Serialization.XmlSerializer(GetType(PersistentWorkspace))
            serializer.Serialize(fs, mPersistentWorkSpace)
        End Using

        ResetChanged()

    End Sub

    ''' <summary>
    ''' Produces the same XML as Save, but as a string, and leaves the file name and the changed
    ''' flags untouched.
    ''' </summary>
    Public Function SaveToString() As String
        Using sw As New IO.StringWriter
            Dim serializer As New Xml.Serialization.XmlSerializer(GetType(PersistentWorkspace))
            serializer.Serialize(sw, mPersistentWorkSpace)
            Return sw.ToString
        End Using
    End Function

    ''' <summary>
    ''' Builds the default object graph only on the first call; later calls keep the existing
    ''' windows, alerts and dock layout, and only reset styles and clear the changed flags.
    ''' </summary>
    Public Sub Initialize()
        If mPersistentWorkSpace Is Nothing Then
            mPersistentWorkSpace = New PersistentWorkspace
            mPersistentWorkSpace.mainGroup = New PTWorkspaceWindowGroup
            mPersistentWorkSpace.styles = New PTWorkspaceStyles
            mPersistentWorkSpace.preferencesForm = New PTWorkspaceWindow
            mPersistentWorkSpace.priceAlert = New PTWorkspacePriceAlerts
            mPersistentWorkSpace.workspaceDockLayout = New PTWorkspaceDockLayout

            ' Chaque fois qu'on a un changement dans le groupe (menu principal + tous les formulaires ouverts)
            AddHandler mPersistentWorkSpace.mainGroup.OnChanged, AddressOf Group_OnChanged

            AddHandler mPersistentWorkSpace.priceAlert.OnChange, AddressOf PriceAlerts_OnChange
        End If

        ' Réinitialisation des styles par defaut (à partir de default.prw)
        mPersistentWorkSpace.styles.Reset()

        ResetChanged()
    End Sub

    Public Sub ApplyStyles()
        ' styleChanged stays True while the presentation adapters and every open PTForm take the
        ' new styles.
        Me.styleChanged = True

        ' Mise à jour de styles des Views
        Utilities.PTPresentationAdapters.SetQuoteBottonStyle(Me.styles)
        Utilities.PTPresentationAdapters.SetOptionQuoteStyle(Me.styles)
        Utilities.PTPresentationAdapters.SetQuoteViewStyle(Me.styles)
        Utilities.PTPresentationAdapters.SetOrderFormStyle(Me.styles)
        Utilities.PTPresentationAdapters.SetOptionMapStyle(Me.styles)
        Utilities.PTPresentationAdapters.SetCalendarStyle(Me.styles)

        Dim wf As PTWorkspaceWindow
        For Each wf In mPersistentWorkSpace.mainGroup.Items

            ' Windows whose Form is Nothing or not a PTForm are skipped. An exception from one
            ' form's UpdateStyle is caught and ignored, so the loop still reaches the other
            ' windows and OnStyleChange is still raised.
            If Not wf.Form Is Nothing AndAlso TypeOf wf.Form Is Forms.PTForm Then
                Try
                    CType(wf.Form, Forms.PTForm).UpdateStyle()
                Catch ex As Exception

                End Try
            End If

        Next
        RaiseEvent OnStyleChange()
        Me.styleChanged = False
    End Sub

    ''' <summary>
    ''' Returns to an empty workspace: windows, dock tabs, main-window snapshot, styles and alerts
    ''' are cleared, the file name is dropped and the flags are cleared. Parts that are Nothing are
    ''' skipped, not re-created.
    ''' </summary>
    Public Sub Reset()
        If Not mainGroup Is Nothing Then mainGroup.Items.Clear()
        If Not Me.DockLayout Is Nothing Then Me.DockLayout.TabLayoutList.Clear()
        ' With the snapshot gone, the next Update builds a fresh PTWorkspaceWinMain.
        mPersistentWorkSpace.mainForm = Nothing
        If Not Me.styles Is Nothing Then Me.styles.Reset()
        mFileName = ""
        If Not Me.priceAlerts Is Nothing Then Me.priceAlerts.Reset()

        ResetChanged()
    End Sub

    ''' <summary>
    ''' Also takes the main window's bounds and toolstrips, which PTWorkspaceWindowGroup.Show puts back.
    ''' </summary>
    Public Sub Update()
        ' The group is captured first and even when there is no main window to read.
        mainGroup.Update()
        Dim mainWindow As Form = Main.Main.mainForm
        If mainWindow Is Nothing Then Return
        ' Created on the first Update, and again after Reset has set it to Nothing.
        If mPersistentWorkSpace.mainForm Is Nothing Then
            mPersistentWorkSpace.mainForm = New PTWorkspaceWinMain
            mPersistentWorkSpace.mainForm.Initialize()
        End If
        mPersistentWorkSpace.mainForm.SetFrom(mainWindow)
    End Sub

    ''' <summary>
    ''' Handler for mainGroup.OnChanged; it goes through the changed property so OnChanged is raised
    ''' only for the first change.
    ''' </summary>
    Private Sub Group_OnChanged()
        Me.changed = True
    End Sub

    ''' <summary>
    ''' Clears the flags of styles and mainGroup as well as the workspace's own; setting changed to
    ''' False raises no event.
    ''' </summary>
    Private Sub ResetChanged()
        If Not Me.styles Is Nothing Then Me.styles.changed = False
        If Not Me.mainGroup Is Nothing Then Me.mainGroup.changed = False
        Me.changed = False

    End Sub

    ''' <summary>
    ''' Reads only version and revision, then runs the alignment fix for files older than 2.1 and,
    ''' for every file, the text fixes. Each fix writes the file back only when it changed
    ''' something.
    ''' </summary>
    Private Sub ApplyBackwardCompatibility(ByVal fileName As String)
        ' Chargement pour déterminer la version d'enregistrement du fichier de paramètres.
        Dim serializer As New Xml.Serialization.XmlSerializer(GetType(PersistentWorkspaceVersion))
        Dim pws1 As PersistentWorkspaceVersion
        ' The file is opened for reading only, so it need not be writable when nothing needs
        ' fixing.
        Using fs As New IO.FileStream(fileName, IO.FileMode.Open, IO.FileAccess.Read)
            pws1 = CType(serializer.Deserialize(fs), PersistentWorkspaceVersion)
        End Using

        ' Example: a file at version 2 revision 0 gets the fix; 2.1 or later skips it.
        If pws1.IsPreviousTo(2, 1) Then
            ' Défauts de concéption en ProTrader 2.0, RTM, SP1 et SP2 : l'alignement du texte qui est horizontal uniquement mais par vertical
            Version2_0_FixHorizontalTextAlignmentGrids(fileName)
        End If

        FixTextErrors(fileName)
    End Sub

    ''' <summary>
    ''' Any textAlign value other than Left, Right or Center is replaced with Right; a value such as
    ''' TopLeft, for instance, becomes Right.
    ''' </summary>
    Private Sub Version2_0_FixHorizontalTextAlignmentGrids(ByVal fileName As String)

        Dim doc As New Xml.XmlDocument
        Using reader As New Xml.XmlTextReader(fileName)
            ' With no resolver the reader fetches no external DTDs or entities while loading.
            reader.XmlResolver = Nothing
            doc.Load(reader)
        End Using

        Dim elements As Xml.XmlNodeList = doc.GetElementsByTagName("textAlign")
        Dim foundChange As Boolean = False
        If elements IsNot Nothing AndAlso elements.Count > 0 Then
            For Each element As Xml.XmlNode In elements
                ' The comparison is exact and case-sensitive on the raw inner XML, so left, or
                ' Left with spaces around it, is also rewritten to Right.
                If element.InnerXml <> "Left" And element.InnerXml <> "Right" And element.InnerXml <> "Center" Then
                    element.InnerXml = "Right"
                    foundChange = True
                End If
            Next
        End If

        ' Nothing is written when every textAlign value was already one of the three.
        If foundChange Then UpdateVersionAndSave(doc, fileName)

    End Sub

    ''' <summary>
    ''' Collects value corrections, element renames and missing font blocks in one in-memory
    ''' document and writes it once, only if at least one of them applied.
    ''' </summary>
    Private Sub FixTextErrors(ByVal fileName As String)
        Dim doc As New Xml.XmlDocument
        Using reader As New Xml.XmlTextReader(fileName)
            reader.XmlResolver = Nothing
            doc.Load(reader)
        End Using

        Dim elements As Xml.XmlNodeList = doc.GetElementsByTagName("fxToolType")
        Dim needsToSave As Boolean = False
        If elements IsNot Nothing AndAlso elements.Count > 0 Then
            For Each element As Xml.XmlNode In elements
                ' Only this exact misspelled value is replaced; other fxToolType values stay as
                ' they are.
                If element.InnerText = "StartegyOptimizer" Then
                    element.InnerText = "StrategyOptimizer"
                    needsToSave = True
                End If
            Next
        End If

        ' The call is the left operand and Or does not short-circuit, so each rename runs even
        ' when an earlier fix already set needsToSave.
        needsToSave = RenameXMLElement(doc, "CostSummaryPanelBackgroundColor", "costSummaryPanelBackgroundColor") Or needsToSave
        needsToSave = RenameXMLElement(doc, "backColorQuoteButtonButtom", "backColorQuoteButtonBottom") Or needsToSave


        elements = doc.GetElementsByTagName("window")
        If elements IsNot Nothing AndAlso elements.Count > 0 Then
            Dim forColors As New List(Of Xml.XmlNode)
            For Each windowElement As Xml.XmlNode In elements
                ' The relative path font matches only direct font children of the window.
                Dim fonts As Xml.XmlNodeList = windowElement.SelectNodes("font")
                If fonts Is Nothing OrElse fonts.Count = 0 Then
                    'We have been reported the FC alert new lines not showing in dark mode
                    'We do have the same text comming with font in other none affected items 
                    'We have also seen (but not in this instance) that in some instances the font entry is missing altogether 
                    'We need to add font and foreColor 
                    For Each itemElement As Xml.XmlNode In windowElement.ChildNodes
                        ' Only direct foreColor children of windows without a font child are
                        ' collected. The list is complete before any insertion, so the document is
                        ' not modified during the enumeration.
                        If itemElement.Name = "foreColor" Then
                            forColors.Add(itemElement)
                        End If
                    Next
                End If
            Next
            'we will assume to have the 'right' foreColor element, I will create the font elemnt with the same foreColor children
            For Each foreColorElement As Xml.XmlNode In forColors
                ' Each collected foreColor gets a new font element with fixed family, unit,
                ' charset, size and style, plus deep copies of that foreColor's children. The font
                ' element is inserted as the window's first child, and the original foreColor
                ' stays where it was.
                Dim fontElement As Xml.XmlElement = doc.CreateElement("font")
                fontElement.AppendChild(doc.CreateElement("fontFamily")).InnerText = "Microsoft Sans Serif"
                fontElement.AppendChild(doc.CreateElement("graphicsUnit")).InnerText = "Point"
                fontElement.AppendChild(doc.CreateElement("charSet")).InnerText = "0"
                fontElement.AppendChild(doc.CreateElement("isVertical")).InnerText = "false"
                fontElement.AppendChild(doc.CreateElement("size")).InnerText = "8.25"
                fontElement.AppendChild(doc.CreateElement("style")).InnerText = "Regular"
                Dim fcHolder As Xml.XmlNode = fontElement.AppendChild(doc.CreateElement("foreColor"))
                For Each fcProp As Xml.XmlNode In foreColorElement.ChildNodes
                    fcHolder.AppendChild(fcProp.CloneNode(True))
                Next
                foreColorElement.ParentNode.PrependChild(fontElement)
                needsToSave = True
            Next

        End If

        If needsToSave Then UpdateVersionAndSave(doc, fileName)

    End Sub

    ''' <summary>
    ''' Replaces every element named oldName with a new element named newName that holds deep copies
    ''' of its child nodes; the old element's attributes are not carried over. Returns True when at
    ''' least one element was replaced. The live node list is copied first because ReplaceChild
    ''' takes the old nodes out of it.
    ''' </summary>
    Private Shared Function RenameXMLElement(ByVal doc As Xml.XmlDocument, ByVal oldName As String, ByVal newName As String) As Boolean
        Dim elements As Xml.XmlNodeList = doc.GetElementsByTagName(oldName)
        Dim hasChanges As Boolean = False
        If elements IsNot Nothing AndAlso elements.Count > 0 Then
            'we cannot change a list IE while we loop through it
            Dim actual As List(Of Xml.XmlNode) = New List(Of Xml.XmlNode)
            For Each oldElement As Xml.XmlNode In elements
                actual.Add(oldElement)
            Next
            For Each oldFound As Xml.XmlNode In actual
                Dim newElement As Xml.XmlElement = doc.CreateElement(newName)
                'copy any children under the new one - single or all...
                For pickup As Integer = 0 To oldFound.ChildNodes.Count - 1
                    Dim toCopy As Xml.XmlNode = oldFound.ChildNodes(pickup)
                    newElement.AppendChild(toCopy.CloneNode(True))
                Next
                oldFound.ParentNode.ReplaceChild(newElement, oldFound)
                hasChanges = True
            Next
        End If
        Return hasChanges
    End Function

    ''' <summary>
    ''' Raises the first revision element in document order to 1 if it is lower, and leaves version as it was. For
    ''' example, 2.0 becomes 2.1, so a file fixed once passes IsPreviousTo(2, 1) next time.
    ''' </summary>
    Private Shared Sub UpdateVersionAndSave(ByVal doc As Xml.XmlDocument, ByVal fileName As String)
        Dim revisionElements As Xml.XmlNodeList = doc.GetElementsByTagName("revision")
        If revisionElements IsNot Nothing AndAlso revisionElements.Count > 0 Then
            Dim currentRevision As Integer
            ' A non-numeric revision is also set to 1; a revision of 1 or more is kept, so 3 stays
            ' 3.
            If Not Integer.TryParse(revisionElements(0).InnerXml, currentRevision) OrElse currentRevision < 1 Then revisionElements(0).InnerXml = "1"
        End If
        ' The document is saved even when it has no revision element.
        doc.Save(fileName)
    End Sub

    ''' <summary>
    ''' A blank template becomes an empty default workspace; otherwise the template file is loaded
    ''' and its group is flagged as coming from a template. The Finally block runs even when Load
    ''' throws, and leaves the workspace with no file name and marked changed.
    ''' </summary>
    Public Sub LoadFromTemplate(ByVal template As PTWorkspaceTemplate)
        Try
            If template.isBlank Then
                ' Initialize alone keeps the existing windows and alerts, so Reset follows to
                ' clear them.
                Initialize()
                Reset()
            Else
                Load(template.fileName)

                Me.mainGroup.fromTemplate = True
            End If
        Finally
            mFileName = ""

            Me.changed = True
        End Try
    End Sub

    ''' <summary>
    ''' Handler for priceAlert.OnChange; like Group_OnChanged, it raises OnChanged only when the
    ''' workspace was clean.
    ''' </summary>
    Private Sub PriceAlerts_OnChange()
        Me.changed = True
    End Sub


    ''' <summary>
    ''' Initialize runs here, so mPersistentWorkSpace and its parts exist before any property is
    ''' read.
    ''' </summary>
    Public Sub New()
        Initialize()

    End Sub


End Class
End Namespace
