' Starts and shuts down the trading desktop application. Main registers exception handlers, works
' out the application name, and creates the configuration, application object and workspace. It
' then applies the language culture, shows the login dialog and, on OK, shows the main form
' modally. Other members read the module fields that Main sets, so SetLanguage needs config loaded
' first. Whatever path Main takes, its Finally block may offer or launch an application download,
' then starts a three-second kill timer, disposes the application and logger, and kills the
' process.
Imports System.Threading
Imports System.IO
Imports ProTrader.Strings
Imports ProTrader.config
Imports Models.Application
Imports ProTrader.log
Imports EvtaTro.ProTrader.Model.Interfaces
Imports ProTrader.workspace
Imports ProTrader.Forms
Imports ProTrader.Base
Imports System.Globalization
Imports System.Runtime.InteropServices
Imports EvtaTro.Tools.Common.Services
Imports EvtaTro.Tools.Common.Services.Language
Imports DevExpress.UserSkins
Imports PTPresentation
Imports System.Windows.Forms

<Assembly: Runtime.CompilerServices.InternalsVisibleTo("VBTests")>

Namespace Main
Module Main

    Public Strings As PTStrings
    Public config As PTConfiguration
    Public workspace As PTWorkspace
    Public ptApplication As PTApplication
    Private strAppName As String = ""
    Public currentCulture As CultureInfo
    ''' <summary>
    ''' Copied from the thread culture when the module is first used, which is before Main replaces
    ''' the thread culture with a Gregorian variant.
    ''' </summary>
    Public systemCulture As New CultureInfo(CultureInfo.CurrentCulture.Name)
    Public mainForm As PTFormMain
    ''' <summary>The account whose trading defaults order tickets use instead of the ordering account's, when set.</summary>
    Public LiquidityManager As PTConfiguration.PTAccount
    ''' <summary>
    ''' The download flags are set by DownloadApplication and read by StartDownload, so the user is
    ''' asked at most once per run.
    ''' </summary>
    Private mDownloadApplication As Boolean = False
    Private mDownloadApplicationAsked As Boolean = False
    Private mDownloadUrl As String

    ' **********************************************************************
    ' Function         :    SetLanguage
    ' Purpose          :    This sets the language code as saved in the config object
    '           and returns strings object
    '--
    ' **********************************************************************
    Public Function SetLanguage() As PTStrings

        Try
            ' The configured language is combined with the system culture name. If that code
            ' cannot be turned into a culture, a culture built from an empty name is used so
            ' start-up can go on.
            Dim strCultureInfoCode As String = PTStrings.LanguageCodes.GetCodeWithSystemCountry(config.parameters.language, systemCulture.Name)
            currentCulture = New CultureInfo(strCultureInfoCode, False)
        Catch ex As Exception
            ApplicationModel.AppMsgBox.DebugMsg(ex, "")
            currentCulture = New CultureInfo("", False)
        End Try

        ' Replace by the one containing the Gregorian Calendar
        currentCulture = GetCultureWithGregorianCalendar(currentCulture)

        ' The same strings instance is given to each shared holder so that they all hold the
        ' strings for the current language.
        Strings = New PTStrings(config.parameters.language)
        ApplicationModel.ResourceStrings = Strings
        Models.MainReferences.Strings = Strings
        Application.CurrentCulture = currentCulture
        ' The guard lets SetLanguage run before the application object exists. Main creates it
        ' first, so on the start-up path the culture and expiries are always refreshed.
        If Not ptApplication Is Nothing Then
            ptApplication.SetCulture(currentCulture, config.parameters.language)
            ptApplication.SetExpiries()
        End If
        Util.Strings.Instance.PTStrings = Strings
        ' Update texts for all Command classes
        Commands.OrderCommands.UpdateTexts()
        Util.Strings.Instance.Culture = currentCulture
        Return Strings

    End Function

    Private Function IsCalendarGregorian(calendar As Calendar) As Boolean
        ' Matches by type name, so GregorianCalendar matches while calendars such as
        ' ThaiBuddhistCalendar or HijriCalendar do not.
        Return calendar.GetType().Name.Contains("Gregorian")
    End Function

    ''' <summary>
    ''' For example, a culture whose default calendar is ThaiBuddhistCalendar but which lists a
    ''' Gregorian optional calendar is returned as a copy that uses the Gregorian calendar. A
    ''' culture that is already Gregorian, or has no Gregorian option, is returned unchanged.
    ''' </summary>
    Private Function GetCultureWithGregorianCalendar(culture As CultureInfo) As CultureInfo

        If Not IsCalendarGregorian(culture.Calendar) Then
            For Each calendar As Calendar In culture.OptionalCalendars
                If IsCalendarGregorian(calendar) Then
                    ' A new instance with user overrides off is changed, so the caller's culture
                    ' object is left untouched.
                    Dim newCulture As New CultureInfo(culture.Name, False)
                    Try
                        ' Setting a calendar the culture does not support throws, so the Catch
                        ' falls back to the Gregorian variant found in the list.
                        newCulture.DateTimeFormat.Calendar = New GregorianCalendar(GregorianCalendarTypes.Localized)
                    Catch ex As Exception
                        ' Re-set to the first Gregorian Calendar found (even if it's another variation than the Localized one 
                        ' if that one is not in the list
                        newCulture.DateTimeFormat.Calendar = calendar
                    End Try
                    Return newCulture
                End If
            Next
        End If

        Return culture
    End Function

    Public Function GetLanguageService() As ILanguageService
        Return New LanguageService(Strings, currentCulture.Name)
    End Function

    Public Sub StartDownload(ByVal strAppName As String)
        ' Does nothing unless the user agreed in DownloadApplication. It prefers the launcher in
        ' the installed files folder, run with /dl, and otherwise opens the stored download URL in
        ' Internet Explorer.
        If mDownloadApplication Then
            ApplicationModel.Logger.WriteToLog("Forking download for updated application", LoggerConstants.LogLevel.NORMAL)
            If File.Exists(config.installedFilesFolder & "\" & strAppName & "-Launch.exe") Then
                Dim psiNewProTraderDL As New Diagnostics.ProcessStartInfo
                psiNewProTraderDL.FileName = strAppName & "-Launch.exe"
                psiNewProTraderDL.Arguments = "/dl"
                psiNewProTraderDL.WorkingDirectory = config.installedFilesFolder
                Diagnostics.Process.Start(psiNewProTraderDL)
            Else
                Diagnostics.Process.Start("IExplore.exe", mDownloadUrl)
            End If
        End If
    End Sub

    Private Sub DownloadApplication(ByVal message As String)
        Try
            ' Main may call this twice (missing templates folder and new version), but only the
            ' first call shows the question. If anything throws, the download is cancelled.
            If Not mDownloadApplicationAsked Then
                mDownloadApplicationAsked = True
                If ApplicationModel.AppMsgBox.Question("title.notice", message, False) Then
                    mDownloadApplication = True
                    mDownloadUrl = ptApplication.downloadURL
                End If
            End If
        Catch
            mDownloadApplication = False
        End Try
    End Sub

    Public Sub UpdateLoginProgress(ByVal ptStrCaption As String, ByVal ProgressPercentIncrement As Integer, Optional ByVal LogFileOnlyMessageSuffix As String = "")
        Dim strCaption As String = ""
        Try
            ' If the key lookup throws, the caption stays empty but progress is still applied and
            ' logged.
            strCaption = Strings.GetValue(ptStrCaption)
        Catch ex As Exception
        End Try

        ApplicationModel.Logger.WriteToLog("Login Progress: " & ptStrCaption & " " & LogFileOnlyMessageSuffix, LoggerConstants.LogLevel.NORMAL)

        ' Skipped before the login form is created and after the Using block has disposed it.
        ' Calls from other threads are marshalled onto the form's UI thread with Invoke.
        If Not mFrmLogin Is Nothing AndAlso Not mFrmLogin.IsDisposed Then
            If mFrmLogin.InvokeRequired Then
                mFrmLogin.Invoke(New PTFormLogin.UpdateProgressDelegate(AddressOf mFrmLogin.UpdateProgress), strCaption, ProgressPercentIncrement)
            Else
                mFrmLogin.UpdateProgress(strCaption, ProgressPercentIncrement)
            End If
        End If
    End Sub

    Private mFrmLogin As PTFormLogin
    ''' <summary>
    ''' Grace period, in milliseconds, given to shutdown before KillApplication ends the process.
    ''' </summary>
    Private Const ApplicationTimeoutInMs As Integer = 3000

    <STAThread()> _
    Public Sub Main(ByVal strArgs() As String)
        Try

            BonusSkins.Register()
            AddHandler Application.ThreadException, AddressOf OnUIThreadException
            AddHandler AppDomain.CurrentDomain.UnhandledException, AddressOf OnUnhandledException
            ' Sends UI-thread exceptions to OnUIThreadException instead of letting them end the
            ' process.
            Application.SetUnhandledExceptionMode(System.Windows.Forms.UnhandledExceptionMode.CatchException)

            Application.EnableVisualStyles()
            strAppName = GetApplicationName(strArgs)
            Thread.CurrentThread.Name = "ProTrader.Main"
            Thread.CurrentThread.Priority = ThreadPriority.AboveNormal
            System.Threading.Thread.CurrentThread.CurrentCulture = GetCultureWithGregorianCalendar(systemCulture)

            ' Note that the LogfilePath and Level are not initialized yet at this point
            ' They are set in PTConfigurationValidator.initialize(config)
            ApplicationModel.CreateLogger(strAppName)

            ' *******************************************************************************
            ' [PTP-3866] Timing issues - Log system culture
            ' *******************************************************************************
            Dim osVersion As OperatingSystem = Environment.OSVersion
            ' The logger exists but, per the note above, has no file path or level set yet.
            ApplicationModel.Logger.WriteToLog("Starting application (" & strAppName & " v" & Application.ProductVersion & ")", LoggerConstants.LogLevel.NORMAL)
            ApplicationModel.Logger.WriteToLog("[ on " & osVersion.ToString() & ", culture: " & systemCulture.Name & " ]", LoggerConstants.LogLevel.NORMAL)

            config = New PTConfiguration()
            ptApplication = New PTApplication(strAppName)

            config.CreateFolder()
            Try
                ' If loading fails, the error is only logged and start-up goes on with the
                ' configuration in whatever state Load left it.
                config.Load()
            Catch ex As Exception
                ApplicationModel.Logger.WriteToLog("ERROR: Invalid default workspace", LoggerConstants.LogLevel.NORMAL)
            End Try
            workspace = New PTWorkspace()

            ApplicationModel.CreateMsgBox(PTApplication.runningDebugBuild)

            ' Must come after config.Load because it reads config.parameters.language.
            SetLanguage()

            If Not Directory.Exists(config.templatesFolder) Then
                DownloadApplication("error.invalid.installed.files.folder")
                ' Exit Try jumps straight to the Finally block, where the download the user may
                ' have accepted is started.
                Exit Try
            End If

            ' If a default workspace was found load it
            If File.Exists(config.defaultStylesFile) Then
                ApplicationModel.Logger.WriteToLog("Loading default styles from default workspace", LoggerConstants.LogLevel.NORMAL)
                workspace.Load(config.defaultStylesFile)
            End If

            'Create login form and show it
            mFrmLogin = New PTFormLogin()
            Dim lRes As DialogResult
            Using mFrmLogin
                'If auto login, initialize username and password
                For Each strArg As String In strArgs
                    ' An auto-login argument has the form "auto:user:pass". A password that
                    ' contains a colon gives more than three parts, so that argument is ignored.
                    Dim strTab() As String = Split(strArg, ":")
                    If strTab.Count = 3 AndAlso strTab(0) = "auto" Then
                        mFrmLogin.AutoUser = strTab(1)
                        mFrmLogin.AutoPass = strTab(2)
                    End If
                Next
                CType(ptApplication.bridgeTrader, CBridgeTrader).RecordScreenView("login", mFrmLogin.Width, mFrmLogin.Height)
                lRes = mFrmLogin.ShowDialog()
            End Using
            ' Any result other than OK, including closing the dialog, is recorded as a bad login.
            If lRes <> DialogResult.OK Then
                ApplicationModel.ExitMode = ApplicationModel.ApplicationExitModes.BadLogin
            Else
                mainForm = New PTFormMain()

                Dim lResult As DialogResult
                Using mainForm
                    ' When the workspace folder was only just created, the main form opens
                    ' maximized.
                    If config.workspaceFolderWasCreated Then
                        mainForm.WindowState = FormWindowState.Maximized
                    End If

                    ApplicationModel.Logger.WriteToLog("Showing main form", LoggerConstants.LogLevel.NORMAL)

                    CType(ptApplication.bridgeTrader, CBridgeTrader).RecordScreenView("main", mainForm.Width, mainForm.Height)

                    mainForm.dateShowDialog = DateTime.UtcNow
                    lResult = mainForm.ShowDialog()
                End Using
                ' Retry restarts the program by launching the same executable with the application
                ' name as its argument. GetApplicationName reads that argument only in debug
                ' builds.
                If lResult = DialogResult.Retry Then
                    Dim strFileToRun As String
                    strFileToRun = Application.ExecutablePath
                    Diagnostics.Process.Start(strFileToRun, strAppName)

                End If
            End If

        Catch ex As Exception
            ' Start-up failures are logged here, and shutdown still happens in Finally.
            LogPTPException("error.initialization.failed", ex)
        Finally
            ' Checked in Finally so a newer version is offered whether login succeeded, failed or
            ' start-up threw.
            If Not ptApplication Is Nothing AndAlso ptApplication.NewVersionAvailable Then
                DownloadApplication("error.invalid.version.download.new")
            End If
            StartDownload(strAppName)
            ' The timer thread ends the process after ApplicationTimeoutInMs even if the disposal
            ' below hangs.
            Dim KillerThread As Thread = New Thread(AddressOf KillApplication)
            KillerThread.Name = "KillApplication"
            KillerThread.Priority = ThreadPriority.Highest
            KillerThread.Start()

            Try
                ApplicationModel.Logger.WriteToLog("Ending application...", LoggerConstants.LogLevel.NORMAL)
            Catch ex As Exception
            End Try

            Try
                ApplicationModel.Logger.WriteToLog("Disposing application", LoggerConstants.LogLevel.FINE)
                If Not ptApplication Is Nothing Then
                    ptApplication.Dispose()
                End If

                ApplicationModel.Logger.CleanLogFiles()
                ' Detach application exceptions handlers
                RemoveHandler Application.ThreadException, AddressOf OnUIThreadException
                RemoveHandler AppDomain.CurrentDomain.UnhandledException, AddressOf OnUnhandledException
                ApplicationModel.Logger.WriteToLog("Stopping process", LoggerConstants.LogLevel.FINE)
                'stop logger service

                ApplicationModel.Logger.DisposeLogger()

                ' The process is killed once disposal finishes. The empty Catch stops any failure
                ' here from escaping Main.
                Diagnostics.Process.GetCurrentProcess.Kill()

            Catch
            End Try

        End Try

    End Sub
    Private Function GetApplicationName(ByVal strArgs() As String) As String

        ' In debug builds, a non-empty first argument names the application. With no arguments,
        ' the index error is swallowed and the executable name is used.
        If PTApplication.runningDebugBuild Then
            Try
                If Len(strArgs(0)) > 0 Then
                    Return strArgs(0)
                End If
            Catch ex As Exception
            End Try
        End If

        Dim strURL As FileInfo = New FileInfo(Application.ExecutablePath)
        If strURL.Extension <> "" Then
            ' Strips the extension, so Trader.exe gives Trader.
            Return strURL.Name.Substring(0, strURL.Name.Length - (strURL.Extension.Length))
        End If
        Return strURL.Name
    End Function

    Private Sub KillApplication()
        Thread.Sleep(ApplicationTimeoutInMs)
        Diagnostics.Process.GetCurrentProcess.Kill()
    End Sub

    ' We *MUST* catch formatted exceptions in exception event, otherwise the process will die
    Private Sub OnUIThreadException(ByVal sender As Object, ByVal e As System.Threading.ThreadExceptionEventArgs)
        LogPTPException("Unhandled UI exception", e.Exception)
    End Sub

    Private Sub OnUnhandledException(ByVal sender As Object, ByVal e As System.UnhandledExceptionEventArgs)
        ' TryCast turns a thrown non-Exception object into Nothing, which LogPTPException ignores.
        LogPTPException("Unhandled application exception", TryCast(e.ExceptionObject, Exception))

        If e.IsTerminating AndAlso Not ApplicationModel.Logger Is Nothing Then
            ApplicationModel.Logger.WriteToLog("Exception thrown while application is terminating", LoggerConstants.LogLevel.FINE)
        End If
    End Sub

    Private Sub LogPTPException(ByVal comment As String, ByVal ex As Exception)
        If ex Is Nothing Then
            Return
        End If

        ' The exception is recorded with the application object first. It is then shown through
        ' the message box service, or through a plain system-modal MsgBox when that service has
        ' not yet been created (before CreateMsgBox in Main).
        If Not ptApplication Is Nothing Then
            ptApplication.RecordException("", ex, True)
        End If

        ' Log exception in a file
        If ApplicationModel.AppMsgBox Is Nothing Then
            MsgBox(ex.Message, MsgBoxStyle.Critical Or MsgBoxStyle.SystemModal, ex.GetType.Name)
        Else
            ApplicationModel.AppMsgBox.LogErrorMsg(comment, ex)
        End If
    End Sub

    ''' <summary>
    ''' Both fields start at offset 0, so IntValue reads the low four bytes of LongValue on
    ''' little-endian hardware.
    ''' </summary>
    <StructLayout(LayoutKind.Explicit)> Private Structure Caster
        <FieldOffset(0)> Public LongValue As Long
        <FieldOffset(0)> Public IntValue As Integer
    End Structure

    ' Applies for 64 bits type convertion into 32 bits
    Public Function LongToIntegerNoOverflow(ByVal value As Long) As Integer
        ' Truncates to the low 32 bits instead of raising an overflow. For example, 4294967297
        ' (2^32+1) gives 1, and 2147483648 gives -2147483648.
        Dim valueCaster As New Caster
        Try
            valueCaster.LongValue = value
            Return valueCaster.IntValue
        Catch ex As Exception
            Return Int32.MaxValue
        End Try
    End Function

    Public Function GetUserOperationType() As Models.PTOrderOperationType
        ' A user allowed both kinds of trading gets the combined type. A user allowed cash only
        ' gets cash. Every other case, including a user allowed neither, gets option.
        If PTUser.currentUser.AllowCashTrading And PTUser.currentUser.AllowOptionTrading Then
            Return Models.PTOrderOperationType.TOTAL_PREMIUM_CASH_OPTION
        ElseIf PTUser.currentUser.AllowCashTrading Then
            Return Models.PTOrderOperationType.TOTAL_PREMIUM_CASH
        Else
            Return Models.PTOrderOperationType.TOTAL_PREMIUM_OPTION
        End If
    End Function

    Public Function FileContainedInFolder(ByVal filePath As String, ByVal folderName As String) As Boolean
        Dim trimChars() As Char = {Path.DirectorySeparatorChar, Path.AltDirectorySeparatorChar}

        ' Only direct containment counts. C:\a\b\f.txt is in C:\a\b\ but C:\a\b\c\f.txt is not.
        ' Trailing separators are trimmed and the comparison is case-sensitive. Only the folder is
        ' expanded to a full path, so a relative filePath does not match.
        Return (Path.GetDirectoryName(filePath).TrimEnd(trimChars) = Path.GetFullPath(folderName).TrimEnd(trimChars))
    End Function
End Module

End Namespace
