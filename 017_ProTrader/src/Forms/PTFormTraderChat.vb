' Hosts the TraderChat control in one shared window, which GetSingleton creates only when the
' bridge trader has a chat URL. The constructor hands the control its logger and remote. It
' re-raises the control's MessageReceived and MessageAcknowledged events as this window's own
' events. It also starts a background worker that builds login details from the current user's
' person record. Language and style updates copy application resource strings and workspace fonts
' and colours into the control. Closing is cancelled unless the application is restarting, so the
' same instance survives ordinary close requests.
Imports PTJabber
Imports BridgeTraderInterfaces
Imports System.ComponentModel
Imports Models.Application.ApplicationModel
Imports ProTrader.Main.Main

Namespace Forms
    Public Class PTFormTraderChat


#Region "Declarations"

        'The current instance of this window if it exists
        Private Shared _thisInstance As PTFormTraderChat

        ''' <summary>
        ''' Runs SetLoginInfo off the UI thread; it is created, wired and started inside the
        ''' constructor.
        ''' </summary>
        Private backgroundWorker1 As BackgroundWorker

        ''' <summary>
        ''' Raised with this form as sender each time the hosted control raises its event of the
        ''' same name, so listeners need no reference to the control.
        ''' </summary>
        Public Event MessageReceived As EventHandler
        Public Event MessageAcknowledged As EventHandler

        ''' <summary>
        ''' Stays 100x100 until GetSingleton creates the first instance and stores that instance's
        ''' size; an instance created later to replace a disposed one does not update it.
        ''' </summary>
        Private Shared m_defaultWindowSize As System.Drawing.Size = New Size(100, 100)

        'The Flag is used to override to and force the enabled status of chat
        '  to be available (Obviously assuming server is available
        Private Const FORCE_CHAT_SERVER_AVAILABLE As Boolean = False '=True If you want to force chat available server


#End Region 'Declarations

#Region "Properties"

        ''' <summary>
        ''' Status if the chat server exists (Often a sever is not configured to use chat features
        ''' </summary>
        ''' <value>True if the url for the using the chatserver is registered</value>
        ''' <remarks>this reflects the actual state no matter what the setting is</remarks>
        Public Shared ReadOnly Property IsChatServerAvailable() As Boolean
            Get
                ' Only tests that the URL is non-empty; no connection is tried, and a Nothing or
                ' empty ChatURL gives False.
                Dim retVal As Boolean = Not String.IsNullOrEmpty(ProTrader.Main.Main.ptApplication.bridgeTrader.ChatURL)

                Return retVal
            End Get
        End Property

        ''' <summary>
        ''' Size of the window when the first instance was created
        ''' </summary>
        ''' <value>Size of the window when the first instance was created</value>
        ''' <returns>return the default size of the window</returns>
        ''' <remarks></remarks>
        Public Shared ReadOnly Property DefaultWindowSize() As System.Drawing.Size
            Get
                Return m_defaultWindowSize
            End Get
        End Property

#End Region 'Properties

#Region "Constructors"

        Protected Sub New()
            ' The shorter overloads both delegate to the full constructor with LoadedByWorkspace
            ' set to False.
            Me.New(False, False)
        End Sub
        Protected Sub New(ByVal dockableWindow As Boolean)
            Me.New(False, dockableWindow)
        End Sub
        Protected Sub New(ByVal LoadedByWorkspace As Boolean, ByVal dockableWindow As Boolean)
            MyBase.New(LoadedByWorkspace, dockableWindow)

            Me.Visible = False

            InitializeComponent()

            backgroundWorker1 = New System.ComponentModel.BackgroundWorker()


            ' Logger and PTResourceStrings are shared members of TraderChat, so assigning them
            ' affects every TraderChat, not just TraderChat1.
            PTJabber.TraderChat.Logger = DirectCast(Models.Application.ApplicationModel.Logger, EvtaTro.ProTrader.Model.Interfaces.ILogger)

            Me.TraderChat1.FxBRemote = Models.Application.ApplicationModel.FxbRemoteCurrent
            AddHandler Me.TraderChat1.MessageReceived, AddressOf Me.OnMessageReceived
            AddHandler Me.TraderChat1.MessageAcknowledged, AddressOf Me.OnMessageAcknowledged


            AddHandler Me.backgroundWorker1.DoWork, New System.ComponentModel.DoWorkEventHandler(AddressOf Me.backgroundWorker1_DoWork)
            AddHandler Me.backgroundWorker1.RunWorkerCompleted, New System.ComponentModel.RunWorkerCompletedEventHandler(AddressOf Me.backgroundWorker1_RunWorkerCompleted)
            ' Started only after both worker handlers are attached, so the completed handler
            ' cannot be missed.
            Me.backgroundWorker1.RunWorkerAsync()
        End Sub


#End Region

        Private Sub backgroundWorker1_DoWork(ByVal sender As System.Object, ByVal e As System.ComponentModel.DoWorkEventArgs)
            ' Any exception thrown here is captured by the BackgroundWorker and delivered as
            ' e.Error to the completed handler.
            SetLoginInfo()
        End Sub

        Private Sub backgroundWorker1_RunWorkerCompleted(ByVal sender As System.Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs)
            If e.Error IsNot Nothing Then
                ' Only reports failures; a successful login setup needs no follow-up here.
                mMsgBox.ErrorMsg(e.Error)
            End If
        End Sub

        Protected Overrides ReadOnly Property DefaultTitle() As String
            Get
                Return mStrings.GetValue("title.chat")
            End Get
        End Property

        Protected Overrides Sub OnLoadCore()
            SetLanguage()
        End Sub

        Private Sub PTFormTraderChat_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
            ' Only restart mode detaches the forwarding handlers and lets the close go ahead;
            ' every other close is cancelled, so the singleton keeps its handlers.
            If (ExitMode = ApplicationExitModes.Restart) Then
                RemoveHandler Me.TraderChat1.MessageReceived, AddressOf Me.OnMessageReceived
                RemoveHandler Me.TraderChat1.MessageAcknowledged, AddressOf Me.OnMessageAcknowledged
            Else
                e.Cancel = True
            End If
        End Sub

        Private Sub SetLoginInfo()
            Dim personTest As IBridgeTraderPerson
            Dim retVal As String = String.Empty

            '
            ' get the chat server config information
            '

            personTest = ptApplication.bridgeTrader.GetPerson(ptApplication.bridgeTrader.UserID)

            ' Email may be Nothing or a bare account name, and the three branches below normalise
            ' both cases.
            retVal = personTest.Email

            If (retVal Is Nothing) Then
                retVal = String.Empty
            Else
                ' For example an Email of "abc" gets the fixed domain appended, one already
                ' containing "@" passes unchanged, and Nothing became an empty string above.
                If (False = retVal.Contains("@")) Then
                    'In some configurations the EMail address is the login account only (without the domain)
                    retVal = retVal & "@mail.example"
                End If
            End If

            ' UserID fills both of the first two arguments; the final argument joins
            ' ChatSupportID, "@workgroup." and the chat URL into the support address.
            Me.TraderChat1.SetLoginInfo(ptApplication.bridgeTrader.UserID, ptApplication.bridgeTrader.UserID, _
                ptApplication.bridgeTrader.ChatURL, personTest.FirstName, personTest.LastName, _
                ptApplication.siteName(), retVal, ptApplication.bridgeTrader.ChatSupportID & "@workgroup." & ptApplication.bridgeTrader.ChatURL)

        End Sub

        ' send message received and acknowledged events up the line
        Private Sub OnMessageReceived(ByVal sender As Object, ByVal e As EventArgs)
            RaiseEvent MessageReceived(Me, e)
        End Sub

        Private Sub OnMessageAcknowledged(ByVal sender As Object, ByVal e As EventArgs)
            RaiseEvent MessageAcknowledged(Me, e)
        End Sub

        Public Overrides Sub UpdateLanguage()
            SetLanguage()

            ' The control's strings are refreshed before the base class runs its own language
            ' update.
            MyBase.UpdateLanguage()
        End Sub

        Public Sub SetLanguage()
            Try
                ' Must be assigned before UpdateLanguage so the control reads the current strings;
                ' any failure is logged rather than thrown.
                PTJabber.TraderChat.PTResourceStrings = ProTrader.Main.Main.Strings
                Me.TraderChat1.UpdateLanguage()
            Catch ex As Exception
                Models.Application.ApplicationModel.AppMsgBox.LogErrorMsg(ex)
            End Try
        End Sub

        Public Overrides Sub UpdateStyle()
            Try
                MyBase.UpdateStyle()

                ' Each of the six text areas takes its font and foreground colour from the same
                ' workspace style entry, and ApplyStyle is called only after all twelve properties
                ' are set.
                Me.TraderChat1.ReceivedTextFont = Main.workspace.styles.chartCntrl.receivedTextFont.ToFont
                Me.TraderChat1.ReceivedTextColor = Main.workspace.styles.chartCntrl.receivedTextFont.foreColor.ToColor

                Me.TraderChat1.SentTextFont = Main.workspace.styles.chartCntrl.sentTextFont.ToFont
                Me.TraderChat1.SentTextColor = Main.workspace.styles.chartCntrl.sentTextFont.foreColor.ToColor

                Me.TraderChat1.DateTimeFont = Main.workspace.styles.chartCntrl.dateTimeFont.ToFont
                Me.TraderChat1.DateTimeColor = Main.workspace.styles.chartCntrl.dateTimeFont.foreColor.ToColor

                Me.TraderChat1.DealerIdTextFont = Main.workspace.styles.chartCntrl.dealerIdFont.ToFont
                Me.TraderChat1.DealerIdTextColor = Main.workspace.styles.chartCntrl.dealerIdFont.foreColor.ToColor

                Me.TraderChat1.ClientIdTextFont = Main.workspace.styles.chartCntrl.clientIdFont.ToFont
                Me.TraderChat1.ClientIdTextColor = Main.workspace.styles.chartCntrl.clientIdFont.foreColor.ToColor

                Me.TraderChat1.EnteredTextFont = Main.workspace.styles.chartCntrl.enteredTextFont.ToFont
                Me.TraderChat1.EnteredTextColor = Main.workspace.styles.chartCntrl.enteredTextFont.foreColor.ToColor

                Me.TraderChat1.ApplyStyle()
            Catch ex As Exception
                Models.Application.ApplicationModel.AppMsgBox.LogErrorMsg(ex)
            End Try
        End Sub

        Public Shared Function GetSingleton() As PTFormTraderChat

            ' Checked on every call, so callers receive Nothing whenever the chat URL is empty,
            ' even if an instance already exists.
            If (PTFormTraderChat.IsChatServerAvailable = False) Then
                Return Nothing
            ElseIf (_thisInstance Is Nothing) Then
                _thisInstance = New PTFormTraderChat()
                m_defaultWindowSize = _thisInstance.Size 'Find the default size of the window
                GetSingleton = _thisInstance
            ElseIf _thisInstance.IsDisposed Then
                _thisInstance = New PTFormTraderChat()
                GetSingleton = _thisInstance
            Else
                GetSingleton = _thisInstance
            End If

            ' Returns the implicit function variable assigned in whichever branch ran.
            Return GetSingleton
        End Function

    End Class
End Namespace
