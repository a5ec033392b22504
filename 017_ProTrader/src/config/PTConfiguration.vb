Imports System.IO
Imports System.Xml.Serialization
Imports ProTrader.Base

Namespace config
    ''' <summary>
    ''' The user's settings (language, remembered user name, trading defaults per account), kept as XML in the
    ''' user's folder under AppData, and the folders of the installed files (templates, styles, sounds, images).
    ''' </summary>
    <XmlRoot("PTConfiguration")>
    Public Class PTConfiguration
        ''' <summary>
        ''' Load and Save both use this name under userFolder (through configFile), so a setting
        ''' read at start-up is written back to the same file.
        ''' </summary>
        Public Const configFileName As String = "ProTrader.config.xml"

        ''' <summary>
        ''' Its field defaults are what a first run gets, and PTConfigurationValidator.initialize
        ''' copies the language from a fresh instance when a loaded file leaves it empty.
        ''' </summary>
        Public Class PTParameters
            Public language As String = "en-US"
            Public remember_user_name As String = ""
        End Class

        ''' <summary>Trading defaults of one account; TradingProperties is the same object.</summary>
        Public Class PTAccountWorkspaces
            Public accountNumber As String = ""
            ''' <summary>
            ''' This is the element that is written to the XML; the TradingProperties property
            ''' returns this same instance, so changes made through either one are saved.
            ''' </summary>
            Public tradingDefaults As New PTUser.PTTradingDefaults

            <XmlIgnore()> Public ReadOnly Property TradingProperties As PTUser.PTTradingDefaults
                Get
                    Return tradingDefaults
                End Get
            End Property
        End Class

        Public Class PTAccount
            <XmlAttribute()> Public Name As String = ""
            ''' <summary>
            ''' GetWorkspace reads only the first entry, and GetAccountInfo adds exactly one entry
            ''' when it creates an account.
            ''' </summary>
            Public Workspaces As New List(Of PTAccountWorkspaces)
        End Class

        ''' <summary>
        ''' Only these two public read/write members reach the XML; Load replaces both with the ones
        ''' it reads from the file.
        ''' </summary>
        Public parameters As New PTParameters
        Public Accounts As New List(Of PTAccount)

        <XmlIgnore()> Public userFolder As String
        <XmlIgnore()> Public installedFilesFolder As String
        ''' <summary>
        ''' Only CreateFolder sets this, and only when it actually created userFolder; nothing here
        ''' resets it to False.
        ''' </summary>
        <XmlIgnore()> Public workspaceFolderWasCreated As Boolean
        ''' <summary>
        ''' Load fills this from templatesFolder after validation; XmlIgnore keeps it out of the
        ''' saved file.
        ''' </summary>
        <XmlIgnore()> Public ReadOnly workspaceTemplates As New workspace.PTWorkspaceTemplates

        ''' <summary>
        ''' XmlSerializer skips ReadOnly fields, so these file names are never written to the config
        ''' and a saved file cannot change them.
        ''' </summary>
        Public ReadOnly mainIcon As String = "ProTrader.ico"
        Public ReadOnly splashScreenImageNoText As String = "splash.png"
        Public ReadOnly generalWorkspaceIcon As String = "workspace_general.ico"
        Public ReadOnly dealerWorkspaceIcon As String = "workspace_dealer.ico"
        Public ReadOnly blankWorkspaceIcon As String = "workspace_blank.ico"
        Public ReadOnly optionQuoteRepeatButtonIcon As String = "option_quote_repeat.png"

        Public Sub New()
            ' The trailing separator lets the folder properties below append names directly; for
            ' example, a start-up path of C:\App gives C:\App\templates\.
            installedFilesFolder = Application.StartupPath & Path.DirectorySeparatorChar
            ' The folder is AppData plus the executable's name without its extension, so
            ' ProTrader.exe uses AppData\ProTrader\. XmlSerializer also runs this constructor for
            ' the instance it deserializes.
            userFolder = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), Path.GetFileNameWithoutExtension(Application.ExecutablePath)) & Path.DirectorySeparatorChar
        End Sub

        ''' <summary>
        ''' Each folder property is rebuilt on every read from installedFilesFolder, so changing
        ''' that field moves all of them.
        ''' </summary>
        Public ReadOnly Property templatesFolder As String
            Get
                Return installedFilesFolder & "templates" & Path.DirectorySeparatorChar
            End Get
        End Property

        Public ReadOnly Property soundsFolder As String
            Get
                Return installedFilesFolder & "sounds" & Path.DirectorySeparatorChar
            End Get
        End Property

        Public ReadOnly Property imagesFolder As String
            Get
                Return installedFilesFolder & "images" & Path.DirectorySeparatorChar
            End Get
        End Property

        Public ReadOnly Property defaultStylesFile As String
            Get
                Return installedFilesFolder & "default.prw"
            End Get
        End Property

        Public ReadOnly Property configFile As String
            Get
                Return userFolder & configFileName
            End Get
        End Property

        ''' <summary>The image's path, or "" when the images folder has no such file.</summary>
        Public Function imageFileName(ByVal name As String, Optional ByVal fullPath As Boolean = False) As String
            ' The path is built before the checks, but an empty or missing name still returns ""
            ' instead of the bare folder.
            Dim file As String = imagesFolder & name
            If String.IsNullOrEmpty(name) OrElse Not System.IO.File.Exists(file) Then Return ""
            Return If(fullPath, Path.GetFullPath(file), file)
        End Function

        ''' <summary>
        ''' Save calls this before it writes, because StreamWriter cannot open a file in a folder
        ''' that does not exist.
        ''' </summary>
        Public Sub CreateFolder()
            If Not Directory.Exists(userFolder) Then
                Directory.CreateDirectory(userFolder)
                workspaceFolderWasCreated = True
            End If
        End Sub

        Public Sub Load()
            ' With no file present, the constructor's defaults stay in place and still go through
            ' validation.
            If File.Exists(configFile) Then
                Dim loaded As PTConfiguration
                Using reader As New StreamReader(configFile)
                    ' A malformed file throws out of Load here, before validation and template
                    ' loading run.
                    loaded = CType(New XmlSerializer(GetType(PTConfiguration)).Deserialize(reader), PTConfiguration)
                End Using
                ' Only the persisted members are copied, so this instance keeps its own folder
                ' paths and templates.
                parameters = loaded.parameters
                Accounts = loaded.Accounts
            End If
            ' Validation runs whether or not a file was read, and fills in members the XML may
            ' have left null or empty.
            PTConfigurationValidator.initialize(Me)
            workspaceTemplates.Load(templatesFolder)
        End Sub

        Public Sub Save()
            CreateFolder()
            ' StreamWriter(path) overwrites the existing file instead of appending to it.
            Using writer As New StreamWriter(configFile)
                Call New XmlSerializer(GetType(PTConfiguration)).Serialize(writer, Me)
            End Using
        End Sub

        ''' <summary>The trading defaults of the user's account, created on first use.</summary>
        Public Function GetAccountInfo(ByVal user As PTUser) As PTAccountWorkspaces
            Dim acc As PTAccountWorkspaces = GetWorkspace(user.ID)
            ' A new account exists only in memory until Save is called.
            If acc Is Nothing Then
                Dim account As New PTAccount With {.Name = user.ID}
                acc = New PTAccountWorkspaces With {.accountNumber = user.ID}
                account.Workspaces.Add(acc)
                Accounts.Add(account)
            End If
            Return acc
        End Function

        Public Function GetWorkspace(ByVal accountName As String) As PTAccountWorkspaces
            For Each account As PTAccount In Accounts
                ' The first account with this name that has at least one workspace wins; later
                ' matches are never reached.
                If account.Name = accountName AndAlso account.Workspaces.Count > 0 Then Return account.Workspaces(0)
            Next
            Return Nothing
        End Function
    End Class

    ''' <summary>Puts a loaded configuration in order before it is used.</summary>
    Public Class PTConfigurationValidator
        Public Shared Sub initialize(ByVal config As PTConfiguration)
            ' For example, a loaded language of "" becomes "en-US", taken from a new PTParameters.
            If config.parameters Is Nothing Then config.parameters = New PTConfiguration.PTParameters
            If String.IsNullOrEmpty(config.parameters.language) Then config.parameters.language = New PTConfiguration.PTParameters().language
            If config.parameters.remember_user_name Is Nothing Then config.parameters.remember_user_name = ""
            If config.Accounts Is Nothing Then config.Accounts = New List(Of PTConfiguration.PTAccount)
            ' When Logger is Nothing, ?. skips the whole call, including the evaluation of its
            ' arguments.
            Models.Application.ApplicationModel.Logger?.WriteToLog("Configuration " & config.configFile & ", logs in " & Models.Application.ApplicationModel.Logger.LogDirectoryPath, EvtaTro.ProTrader.Model.Interfaces.LoggerConstants.LogLevel.Medium)
        End Sub
    End Class
End Namespace
