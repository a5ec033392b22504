' Login dialog: a WinForms form hosting a WPF LoginScreen bound to a LoginViewModel. OK from the
' view, or Shown when both AutoUser and AutoPass are set, goes through StartLogin. StartLogin
' rejects empty input, disables OK and hands the credentials to bgwLogin. DoWork calls Login on
' the application and returns isValidSession, and RunWorkerCompleted turns the outcome into either
' an error text or a closed form. UpdateProgress moves the progress bar up to a cap of 100, and
' ResetProgress returns the view to idle after any attempt that does not close the form.
Imports BridgeTraderInterfaces
Imports Models
Imports ProTrader.Strings
Imports PTPresentation.ViewModels
Imports PTPresentation.Controls
Imports System.ComponentModel
Imports System.Threading
Imports PTPresentation
Imports System.Windows

Namespace Forms
Public Class PTFormLogin
    Inherits System.Windows.Forms.Form

    Private Const LOG_INFO As EvtaTro.ProTrader.Model.Interfaces.LoggerConstants.LogLevel = EvtaTro.ProTrader.Model.Interfaces.LoggerConstants.LogLevel.Info
    Private Const LOG_TRACE As EvtaTro.ProTrader.Model.Interfaces.LoggerConstants.LogLevel = EvtaTro.ProTrader.Model.Interfaces.LoggerConstants.LogLevel.TRACE
    Public bUserWasLoggedOn As Boolean

    Private Delegate Sub dlgLogin(ByVal user As String, ByVal password As String)

    ''' <summary>
    ''' Has the same signature as UpdateProgress.
    ''' </summary>
    Public Delegate Sub UpdateProgressDelegate(ByVal strMessage As String, ByVal progressPercentIncrement As Integer)

    Dim mStrings As PTStrings = Main.Strings
    ''' <summary>
    ''' UTC time of the last login start; RunWorkerCompleted subtracts it to get the elapsed
    ''' milliseconds it passes to RecordTiming.
    ''' </summary>
    Dim mOKClicked As DateTime
    Dim mLoginResult As Base.PTApplication.LoginResult
    ''' <summary>
    ''' Set by CancelClick while bgwLogin is busy and checked first in RunWorkerCompleted.
    ''' </summary>
    Dim mCancelWhenLoginEnds As Boolean

    Private loginView As PTPresentation.Controls.LoginScreen
    Private loginViewModel As New PTPresentation.ViewModels.LoginViewModel


    ''' <summary>
    ''' When both AutoUser and AutoPass are non-empty, Shown starts a login with them without user
    ''' input.
    ''' </summary>
    Friend AutoUser As String = ""
    Friend AutoPass As String = ""

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        loginView = New PTPresentation.Controls.LoginScreen
        loginView.DataContext = loginViewModel

        Dim strImageName As String
        strImageName = Main.config.imageFileName(Main.config.splashScreenImageNoText, False)
        ' The image name is stored before the file is loaded, so it is set even if loading fails.
        ' A missing or unreadable file is swallowed and picSplash stays unset.
        Try
            loginViewModel.splashScreenImageName = strImageName
            loginViewModel.picSplash = Drawing.Image.FromFile(strImageName)
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Adds the increment and caps the result at 100, e.g. 90 + 25 = 115 gives 100. A negative
    ''' increment lowers the value, and nothing keeps it at or above 0.
    ''' </summary>
    Public Sub UpdateProgress(ByVal strMessage As String, ByVal progressPercentIncrement As Integer)
        loginViewModel.lblMessage = strMessage

        If loginViewModel.ProgressValue1 + progressPercentIncrement > 100 Then
            loginViewModel.ProgressValue1 = 100
        Else
            loginViewModel.ProgressValue1 += progressPercentIncrement
        End If
    End Sub

    ''' <summary>
    ''' The version is shown only when there is no error text, so an error from a failed attempt
    ''' stays visible.
    ''' </summary>
    Public Sub ResetProgress()
        loginViewModel.lblMessage = ""
        loginViewModel.ProgressValue1 = 0
        loginViewModel.OKEnabled = True
        loginViewModel.CancelEnabled = True
        loginViewModel.ShowProgress = False

        If loginViewModel.lblError.Length = 0 Then
            loginViewModel.ShowVersion = True
        End If
    End Sub

    Dim Button1MouseDown As Boolean
    Dim Button1MouseDownLocation As System.Drawing.Point

    ''' <summary>
    ''' A press on the splash picture starts a drag and stores the press point in the picture's
    ''' coordinates.
    ''' </summary>
    Private Sub Button1_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picSplash.MouseDown
        Button1MouseDown = True
        Button1MouseDownLocation = e.Location
    End Sub

    ''' <summary>
    ''' Moves the form by the pointer's offset from the press point, e.g. press at (10,10) and move
    ''' to (15,12) shifts the form 5 right and 2 down. Because the picture moves with the form, the
    ''' press point stays under the pointer.
    ''' </summary>
    Private Sub Button1_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picSplash.MouseMove

        If Button1MouseDown Then
            Me.Left = Me.Left + (e.X - Button1MouseDownLocation.X)
            Me.Top = Me.Top + (e.Y - Button1MouseDownLocation.Y)
        End If

    End Sub


    Private Sub Button1_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picSplash.MouseUp
        Button1MouseDown = False
    End Sub

    ''' <summary>
    ''' Anything thrown outside the inner Try blocks stops the rest of the setup, goes to lblError
    ''' and is logged together with any inner exception message.
    ''' </summary>
    Private Sub PTFormLogin_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        Dim strAppStr As String
        Dim strAppVersion As String
        Dim strCopyright As String

        Try
            Me.ResetProgress()

            strAppStr = Main.ptApplication.ApplicationName
            strCopyright = Main.ptApplication.Copyright

            ' The version shown comes from the executing assembly.
            strAppVersion = Reflection.Assembly.GetExecutingAssembly.GetName.Version.ToString

            Dim sVersion As String = mStrings.GetValue("lbl.version") & " " & strAppVersion


            AddHandler loginView.RememberUsernameChanged, AddressOf RememberUsernameChanged
            AddHandler loginView.OKClick, AddressOf OKClick
            AddHandler loginView.CancelClick, AddressOf CancelClick


            Dim strImageName As String
            strImageName = Main.config.imageFileName(Main.config.mainIcon, False)
            ' An empty icon path is skipped, and a failed icon load keeps the default icon.
            Try
                If strImageName.Length > 0 Then
                    Me.Icon = New Drawing.Icon(strImageName)
                End If
            Catch ex As Exception

            End Try


            Try
                Dim strSplash As String
                strSplash = Main.config.imageFileName(Main.config.splashScreenImageNoText, False)

                ' These texts are set before the splash image is loaded, so an image failure
                ' leaves them in place.
                loginViewModel.btnOKText = mStrings.GetValue("button.ok")
                loginViewModel.btnCancelText = mStrings.GetValue("button.cancel")

                loginViewModel.LabelProduct = strAppStr & " " & strAppVersion
                loginViewModel.LabelName = mStrings.GetValue("lbl.user.name")
                loginViewModel.LabelPassword = mStrings.GetValue("lbl.password")
                loginViewModel.RememberUserNameChkBoxText = mStrings.GetValue("lbl.remember.user.name")

                Me.picSplash.Image = Drawing.Image.FromFile(strSplash)

            Catch ex As Exception
            End Try

            Me.Text = mStrings.GetValue("title.logon") & " (" & ProTrader.Main.ptApplication.ApplicationName & " " & strAppVersion & ")"
            bUserWasLoggedOn = False


            loginViewModel.TextBoxName = ""
            loginViewModel.TextBoxPassword = ""
            ' A remembered user name fills the name box, ticks the checkbox and focuses the
            ' password; otherwise focus goes to the user name.
            If Len(Main.config.parameters.remember_user_name) > 0 Then
                loginViewModel.TextBoxName = Main.config.parameters.remember_user_name
                loginView.SetPasswordFocus()
                loginViewModel.RememberUserNameChkBox = True
            Else
                loginView.SetUsernameFocus()
                loginViewModel.RememberUserNameChkBox = False
            End If

            ' The view is attached only after its view model has been filled.
            ElementHost.Child = loginView

            Models.Application.ApplicationModel.Logger.WriteToLog("Login window ready", LOG_INFO)
        Catch ex As Exception
            loginViewModel.lblError = ex.Message
            Models.Application.ApplicationModel.Logger.WriteToLog(ex.Message, LOG_INFO)
            If ex.InnerException IsNot Nothing Then
                Models.Application.ApplicationModel.Logger.WriteToLog(ex.InnerException.Message, LOG_INFO)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Runs on the worker thread. The argument is the two-element array from StartLogin, holding
    ''' the user at index 0 and the password at index 1. An exception from Login reaches
    ''' RunWorkerCompleted as e.Error.
    ''' </summary>
    Private Sub bgwLogin_DoWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles bgwLogin.DoWork
        Dim vPass As String()
        vPass = e.Argument
        Dim user As String = vPass(0)
        Dim password As String = vPass(1)

        Main.ptApplication.Login(user, password)
        e.Result = Main.ptApplication.isValidSession
    End Sub
    ''' <summary>
    ''' Runs on the UI thread. Each outcome adds a suffix to SuccessLabel (canceled, failed,
    ''' success, success-bad), and the timing is recorded for every one of them. A Cancel pressed
    ''' during the login is carried out here instead.
    ''' </summary>
    Private Sub bgwLogin_RunWorkerCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles bgwLogin.RunWorkerCompleted
        'This method is Invoked on the main UI thread
        If mCancelWhenLoginEnds Then
            ' The deferred cancel disposes the application and closes the form; no result is shown
            ' and no timing is recorded.
            CancelClick(Me, EventArgs.Empty)
            Return
        End If
        Dim SuccessLabel As String, bSucess As Boolean
        SuccessLabel = "login-"
        Dim lastTime As Integer
        ' Milliseconds from the OK click to the end of the login, recorded for every outcome
        ' below.
        lastTime = DateTime.UtcNow.Subtract(mOKClicked).TotalMilliseconds
        If (e.Cancelled = True) Then
            loginViewModel.lblError = mStrings.GetValue("message.login.cancelled")
            SuccessLabel = SuccessLabel & "canceled"
        ElseIf (e.Error IsNot Nothing) Then
            Dim ex As Exception = e.Error
            ' The match is a case-insensitive substring test, tried in the order shown; the first
            ' hit wins, and any other error shows a generic text plus the raw message.
            If ex.Message.ToLower.Contains("invalidsession") Then
                loginViewModel.lblError = mStrings.GetValue("error.invalid.user.name.password")
            ElseIf ex.Message.ToLower.Contains("requestrefused") Then
                loginViewModel.lblError = mStrings.GetValue("error.request.refused")
            ElseIf ex.Message.ToLower.Contains("invalidcalendar") Then
                loginViewModel.lblError = mStrings.GetValue("error.invalid.calendar")
            Else
                loginViewModel.lblError = mStrings.GetValue("error.connecting") & vbCrLf & vbCrLf & Main.Strings.GetValue("message.additional.details") & " " & ex.Message
            End If
            SuccessLabel = SuccessLabel & "failed"

            RecordAndLogExceptionOnLogin(ex)
        Else
            Try
                ' A true result sets DialogResult to OK; a false one still closes the form, but
                ' without OK.
                If CType(e.Result, Boolean) Then
                    SuccessLabel = SuccessLabel & "success"
                    Main.UpdateLoginProgress("status.loggedin", 100, "")
                    DialogResult = Windows.Forms.DialogResult.OK
                Else
                    SuccessLabel = SuccessLabel & "success-bad"
                End If
                Models.Application.ApplicationModel.Logger.WriteToLog("Closing login window", LOG_TRACE)
                Me.Close()
                ' Marks that the form was closed, which skips the reset below.
                bSucess = True
            Catch ex As Exception
                loginViewModel.lblError = mStrings.GetValue("error.technical.difficulties") & ControlChars.NewLine & " ( " & ex.Message & " )"
                RecordAndLogExceptionOnLogin(ex)
            Finally
                Me.Cursor = Cursors.Default
            End Try
        End If

        ' Cancelled, failed, or throwing while closing: the form returns to idle so the user can
        ' try again.
        If bSucess = False Then
            Me.ResetProgress()
            Me.Cursor = Cursors.Default
        End If
        ' The label ends up as e.g. "login-failed" or "login-success".
        Main.ptApplication.RecordTiming("Login", "UserClickResponse", "Login", SuccessLabel, lastTime)
    End Sub

    ''' <summary>
    ''' Sends the exception both to the application's exception record and to the message box error
    ''' log.
    ''' </summary>
    Private Sub RecordAndLogExceptionOnLogin(ByVal ex As Exception)
        Main.ptApplication.RecordException("Login", ex, False)
        Models.Application.ApplicationModel.AppMsgBox.LogErrorMsg("Login", ex)
    End Sub

    ''' <summary>
    ''' Empty hook that derived forms can override.
    ''' </summary>
    Overridable Sub RememberUsernameChanged(ByVal sender As System.Object, ByVal e As EventArgs)

    End Sub

    ''' <summary>
    ''' Writes the trimmed values back into the view model, so the boxes show what is actually sent.
    ''' </summary>
    Overridable Sub OKClick(ByVal sender As System.Object, ByVal e As EventArgs)
        loginViewModel.TextBoxName = loginViewModel.TextBoxName.Trim()
        loginViewModel.TextBoxPassword = loginViewModel.TextBoxPassword.Trim()
        StartLogin(loginViewModel.TextBoxName, loginViewModel.TextBoxPassword)
    End Sub

    ''' <summary>
    ''' An empty user or password shows an error in red and returns before the worker starts.
    ''' </summary>
    Private Sub StartLogin(ByVal user As String, ByVal pass As String)

        Me.mOKClicked = DateTime.UtcNow
        loginViewModel.lblMessage = ""
        loginViewModel.lblError = ""
        loginViewModel.MessageColor = loginViewModel.TextColor
        loginViewModel.ShowProgress = True
        loginViewModel.ShowVersion = False

        If user = "" Then
            loginViewModel.lblError = mStrings.GetValue("error.invalid.user.name.password")
            loginViewModel.MessageColor = New System.Windows.Media.SolidColorBrush(System.Windows.Media.Colors.Red)
            Return
        End If

        If pass = "" Then
            loginViewModel.lblError = mStrings.GetValue("error.invalid.user.name.password")
            loginViewModel.MessageColor = New System.Windows.Media.SolidColorBrush(System.Windows.Media.Colors.Red)
            Return
        End If

        Me.Cursor = Cursors.WaitCursor
        loginViewModel.OKEnabled = False
        ' Cancel stays enabled during the login so it can be recorded for when the worker ends.
        loginViewModel.CancelEnabled = True

        ' Both credentials travel in one array because RunWorkerAsync takes a single argument.
        Dim vPass(1) As String
        vPass(0) = user
        vPass(1) = pass

        ' the background worker wraps all this in a try catch, all must be done in the doworkevent
        bgwLogin.RunWorkerAsync(vPass)

        ' Try to store the user in the config file
        If loginViewModel.RememberUserNameChkBox Then
            ' The remembered name is saved or cleared, and the config written, as soon as the
            ' worker starts, whatever the login result.
            Main.config.parameters.remember_user_name = loginViewModel.TextBoxName.Trim()
        Else
            Main.config.parameters.remember_user_name = ""
        End If
        Main.config.Save()

    End Sub

    ''' <summary>
    ''' The form closes even if disposing the application throws. The error is logged and written to
    ''' the label first. A cancel while bgwLogin still runs Login on the application is carried out
    ''' when the worker completes, so the application is not disposed under it.
    ''' </summary>
    Overridable Sub CancelClick(ByVal sender As System.Object, ByVal e As EventArgs)

        ' While the worker runs, the cancel is only flagged and Cancel is disabled, so it cannot
        ' be pressed again.
        If bgwLogin.IsBusy Then
            mCancelWhenLoginEnds = True
            loginViewModel.CancelEnabled = False
            Return
        End If
        Try
            Models.Application.ApplicationModel.Logger.WriteToLog("Cancelled login", LOG_INFO)
            Me.Cursor = Cursors.WaitCursor
            Main.ptApplication.Dispose()
            Me.Cursor = Cursors.Default
        Catch ex As Exception
            Me.Cursor = Cursors.Default
            loginViewModel.lblError = ex.Message
            Models.Application.ApplicationModel.Logger.WriteToLog(ex.Message, LOG_INFO)
            If ex.InnerException IsNot Nothing Then
                Models.Application.ApplicationModel.Logger.WriteToLog(ex.InnerException.Message, LOG_INFO)
            End If
        End Try
        Me.Close()

    End Sub


    ''' <summary>
    ''' Auto-login runs only when both values are non-empty. The name is copied into the view, but
    ''' the password box is left as it is.
    ''' </summary>
    Private Sub PTFormLogin_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        If Not String.IsNullOrEmpty(AutoUser) AndAlso Not String.IsNullOrEmpty(AutoPass) Then
            loginViewModel.TextBoxName = AutoUser
            StartLogin(AutoUser, AutoPass)
        End If
    End Sub
End Class
End Namespace
