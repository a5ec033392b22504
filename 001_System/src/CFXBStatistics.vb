Imports System.Runtime.Serialization
Imports BridgeTraderInterfaces

<DataContract()> _
Public Class CFXBStats

    ''' <summary>
    ''' The DataMember names here and in the stat classes are the keys written to the serialized
    ''' output. Renaming one changes what gets sent.
    ''' </summary>
    <DataMember(Name:="stats")> Private m_mibevanStats As New List(Of CFXBStat)

    Private mBridgetrader As IBridgeTrader
    Private m_ready As Boolean
    Private mLogin As LoginInfo = Nothing

    Sub New(ByRef bridgeTrader As IBridgeTrader)

        mBridgetrader = bridgeTrader

        ' The session start and first heartbeat are only queued when a bridge trader is supplied.
        If mBridgetrader IsNot Nothing Then
            addStat(New CFXBStatSession(mBridgetrader, True))
            SendHeartbeat()
        End If

        ' Stats queued by this constructor are not ready to send until RefreshStatsPostLogin has
        ' run.
        m_ready = False
    End Sub

    Sub New(ByVal AppName As String, ByVal AppVersion As String, ByVal AppFirm As String, ByVal OS As String, ByVal OSVersion As String, ByVal ScreenRes As String, ByVal Language As String, ByVal LoginTime As Date, ByVal UserEmail As String, ByVal UserToken As String, ByVal CID As String)
        mBridgetrader = Nothing
        ' LoginInfo takes the OS version second, ahead of the app version, so the argument order
        ' here differs from this constructor's own parameters.
        mLogin = New LoginInfo(AppName, OSVersion, AppVersion, AppFirm, OS, ScreenRes, Language, LoginTime, UserEmail, UserToken, CID)
        m_ready = True
    End Sub

    ' Special version of the class for Bridgetrader to edit, the original keeps a copy of this for itself which is refreshed after each successful send
    Private Sub New(ByRef original As CFXBStats)
        'for BT internal use only, so that original will contain all of the saved stats that 
        'have been queued for sending to the server since the class instantiation but before
        'they have actually been sent. So when we successfully send, we empty the new instance
        'where BT will be adding stats, and leave the sends inside the original.
        m_mibevanStats = original.m_mibevanStats.ToList()
    End Sub

    Private Sub addStat(ByVal newStat As CFXBStat)
        ' Every lock in this class uses this list's SyncRoot, so the field must not be reassigned
        ' after construction.
        SyncLock (CType(m_mibevanStats, ICollection).SyncRoot)
            m_mibevanStats.Add(newStat)
        End SyncLock
    End Sub

    ''' <summary>
    ''' This returns the live list, not a copy, so later additions and clears show through it.
    ''' </summary>
    Public ReadOnly Property Stats As List(Of CFXBStat)
        Get
            Return m_mibevanStats
        End Get
    End Property

    Public ReadOnly Property StatCount As Integer
        Get
            SyncLock (CType(m_mibevanStats, ICollection).SyncRoot)
                Return m_mibevanStats.Count
            End SyncLock
        End Get
    End Property

    Public ReadOnly Property ReadyToSend As Boolean
        Get
            Return m_ready
        End Get
    End Property

    ''' <summary>
    ''' Each Record method takes details from the bridge trader when one is set. Otherwise it builds
    ''' the stat from the login info, so it can be queued before login.
    ''' </summary>
    Public Sub RecordTiming(ByVal ScreenName As String, ByVal Category As String, ByVal Variable As String, ByVal Label As String, ByVal Time_ms As Integer)
        If mBridgetrader IsNot Nothing Then
            addStat(New CFXBStatTiming(mBridgetrader, ScreenName, Category, Variable, Label, Time_ms))
        Else
            addStat(New CFXBStatTiming(mLogin, ScreenName, Category, Variable, Label, Time_ms))
        End If
    End Sub

    Public Sub RecordException(ByVal ScreenName As String, ByVal ExMessage As String, ByVal Fatal As Boolean)
        If mBridgetrader IsNot Nothing Then
            addStat(New CFXBStatException(mBridgetrader, ScreenName, ExMessage, Fatal))
        Else
            addStat(New CFXBStatException(mLogin, ScreenName, ExMessage, Fatal))
        End If
    End Sub

    Public Sub RecordScreenView(ByVal ScreenName As String, ByVal Width As Integer, ByVal Height As Integer)
        If mBridgetrader IsNot Nothing Then
            addStat(New CFXBStatScreenView(mBridgetrader, ScreenName, Width, Height))
        Else
            addStat(New CFXBStatScreenView(mLogin, ScreenName, Width, Height))
        End If
    End Sub

    Public Sub RecordEvent(ByVal ScreenName As String, ByVal Category As String, ByVal Action As String, ByVal Label As String, ByVal Value As Integer)
        If mBridgetrader IsNot Nothing Then
            addStat(New CFXBStatEvent(mBridgetrader, ScreenName, Category, Action, Label, Value))
        Else
            addStat(New CFXBStatEvent(mLogin, ScreenName, Category, Action, Label, Value))
        End If
    End Sub

    Public Sub RecordPageView(locationPath As String, ScreenName As String)
        If mBridgetrader IsNot Nothing Then
            addStat(New CFXBStatPageView(mBridgetrader, locationPath, ScreenName))
        Else
            addStat(New CFXBStatPageView(mLogin, locationPath, ScreenName))
        End If
    End Sub

    Public Sub SendHeartbeat()
        If mBridgetrader IsNot Nothing Then
            RecordEvent("", CType(mBridgetrader, CBridgeTrader).AppName, "Heartbeat", "", 1)
        Else
            RecordEvent("", mLogin.AppName, "Heartbeat", "", 1)
        End If
    End Sub

    Public Function SerializeAndClear(ByVal sessionEnd As Boolean) As String
        SyncLock (CType(m_mibevanStats, ICollection).SyncRoot)
            If sessionEnd = True Then
                ' The session-end stat is added inside the lock so it goes out in the same batch
                ' that is about to be cleared.
                If mBridgetrader IsNot Nothing Then
                    m_mibevanStats.Add(New CFXBStatSession(mBridgetrader, False))
                ElseIf mLogin IsNot Nothing Then
                    m_mibevanStats.Add(New CFXBStatSession(mLogin, False))
                End If
            End If

            Return Serialize(True)
        End SyncLock
    End Function

    ''' <summary>
    ''' The snapshot and the Clear happen under one lock. Every queued stat ends up in exactly one
    ''' of the two instances, and stats added after this returns go only into this one.
    ''' </summary>
    Public Function CopyAndClear() As CFXBStats
        SyncLock (CType(m_mibevanStats, ICollection).SyncRoot)
            'This method is safe because the original only gets updated on a successful send/wwwsend resp for multiple bridgetraders
            'when there is another instance or within bridgetrader if it has another instance on references and hence flushes the original
            'therefore we can use a copy and then clear the original and because the calling thread is fxbsend, there is no concurrency issue
            'because in fact whatever else is running will be throttled while fxbsend is running and hence will have finished working
            'on the copy returned here. New stats calculated after the copy and before the clear of the original instance herein will never
            'get written in twice because either the ones prior get sent successfully, or to overwrite any that had already been sent when
            'the original is overwritten.
            Dim statscopy As CFXBStats = Me
            ' The returned instance holds only a copy of the list. Its bridge trader and login
            ' info are Nothing and ReadyToSend is False.
            Dim mainStats As New CFXBStats(statscopy)
            m_mibevanStats.Clear()
            Return mainStats
        End SyncLock
    End Function

    Public Function Serialize() As String
        SyncLock (CType(m_mibevanStats, ICollection).SyncRoot)
            Return Serialize(False)
        End SyncLock
    End Function

    ''' <summary>
    ''' This does not lock. Callers must already hold the SyncRoot lock, which both public entry
    ''' points do, so that serializing and clearing happen as one step.
    ''' </summary>
    Private Function Serialize(ByVal clear As Boolean) As String
        ' The known types let the derived stat classes in the list be written and read back.
        ' Deserialize must use the same set.
        Dim result As String = modBridgeTraderHelper.SerializeDataContract(Me, GetType(CFXBStats), modBridgeTraderHelper.GetStatKnownTypes(), True)
        If clear = True Then
            m_mibevanStats.Clear()
        End If
        Return result
    End Function

    Public Shared Function Deserialize(ByVal str As String) As CFXBStats
        Return CType(modBridgeTraderHelper.DeserializeDataContract(str, GetType(CFXBStats), modBridgeTraderHelper.GetStatKnownTypes()), CFXBStats)
    End Function

    Public Sub RefreshStatsPostLogin()

        ' Grab current stats
        SyncLock (CType(m_mibevanStats, ICollection).SyncRoot)

            ' m_ready is overwritten for every stat, so it ends up holding the result for the last
            ' stat in the list. An empty list leaves it unchanged.
            For Each fstat As CFXBStat In m_mibevanStats

                ' Refresh post login (if there is a n issue then the whole batch of stats will be rejected due to the fact they are sent in a List)
                m_ready = fstat.ResetPostLogin(mBridgetrader)

                If m_ready Then
                    If TypeOf fstat Is CFXBStatEvent Then
                        ' Only "Launch" events get their Category reset. It is replaced with the
                        ' app name now available from the bridge trader.
                        If CType(fstat, CFXBStatEvent).Action = "Launch" Then
                            ' Refresh the app name in case it was wrong
                            CType(fstat, CFXBStatEvent).Category = CType(mBridgetrader, CBridgeTrader).AppName
                        End If
                    End If
                End If

            Next

        End SyncLock

    End Sub

    ''' <summary>
    ''' All fields are read-only and set once in the constructor.
    ''' </summary>
    Friend Class LoginInfo
        Public ReadOnly AppName As String
        Public ReadOnly AppVersion As String
        Public ReadOnly AppFirm As String
        Public ReadOnly OS As String
        Public ReadOnly OSVersion As String
        Public ReadOnly ScreenRes As String
        Public ReadOnly Language As String
        Public ReadOnly LoginTime As Date
        Public ReadOnly UserEmail As String
        Public ReadOnly UserToken As String
        Public ReadOnly CID As String

        Sub New(applicationName As String, operatingSystemVersion As String, applicationVersion As String, firm As String, operatingSystem As String, screenResolution As String, lang As String, loginDate As Date, email As String, token As String, clientId As String)
            AppName = applicationName
            AppVersion = applicationVersion
            AppFirm = firm
            OS = operatingSystem
            OSVersion = operatingSystemVersion
            Language = lang
            ScreenRes = screenResolution
            LoginTime = loginDate
            UserEmail = email
            UserToken = token
            CID = clientId
        End Sub

        ' The names a CFXBStat copies from a stored login.
        Public ReadOnly Property ClientID As String
            Get
                Return CID
            End Get
        End Property
        Public ReadOnly Property Locale As String
            Get
                Return Language
            End Get
        End Property
        Public ReadOnly Property EventDate As Date
            Get
                Return LoginTime
            End Get
        End Property
        Public ReadOnly Property UserID As String
            Get
                Return UserEmail
            End Get
        End Property
        Public ReadOnly Property Domain As String
            Get
                Return AppFirm
            End Get
        End Property
        Public ReadOnly Property UserAgent As String
            Get
                Return OS & " " & OSVersion
            End Get
        End Property
        Public ReadOnly Property ColorDepth As String
            Get
                Return ""
            End Get
        End Property
        Public ReadOnly Property AccountType As String
            Get
                Return ""
            End Get
        End Property

    End Class

End Class

<DataContract()> _
Public Class CFXBStatScreenView
    Inherits CFXBStat

    <DataMember(Name:="vp")> Public WindowSize As String

    Sub New(ByRef bridgeTrader As IBridgeTrader, ByVal ScreenName As String, ByVal Width As Integer, ByVal Height As Integer)
        MyBase.New(bridgeTrader, ScreenName)
        Me.ScreenName = ScreenName
        ' WindowSize is only set when both sizes are positive, so 1280 and 720 give "1280x720". A
        ' zero or negative size leaves it Nothing.
        If Width > 0 And Height > 0 Then WindowSize = CStr(Width) + "x" + CStr(Height)
    End Sub

    'special version for when user not logged in and events need queueing until login achieved
    Friend Sub New(ByRef account As CFXBStats.LoginInfo, ByVal ScreenName As String, ByVal Width As Integer, ByVal Height As Integer)
        MyBase.New(account, ScreenName)
        Me.ScreenName = ScreenName
        If Width > 0 And Height > 0 Then WindowSize = CStr(Width) + "x" + CStr(Height)
    End Sub
End Class

<DataContract()> _
Public Class CFXBStatSession
    Inherits CFXBStat

    <DataMember(Name:="sessstart")> Public isSessionStart As Boolean

    Sub New(ByRef bridgeTrader As IBridgeTrader, ByVal isStart As Boolean)
        MyBase.New(bridgeTrader, If(isStart, "SessionStart", "SessionEnd"))
        Me.isSessionStart = isStart
    End Sub

    'special version for when user not logged in and events need queueing until login achieved
    Friend Sub New(ByRef account As CFXBStats.LoginInfo, ByVal isStart As Boolean)
        MyBase.New(account, If(isStart, "SessionStart", "SessionEnd"))
        Me.isSessionStart = isStart
    End Sub
End Class

<DataContract()> _
Public Class CFXBStatTiming
    Inherits CFXBStat

    <DataMember(Name:="utc")> Public Category As String
    <DataMember(Name:="utv")> Public Variable As String
    <DataMember(Name:="utt")> Public Time_ms As Integer
    <DataMember(Name:="utl")> Public Label As String

    Sub New(ByRef bridgeTrader As IBridgeTrader, ByVal ScreenName As String, ByVal Category As String, ByVal Variable As String, ByVal Label As String, ByVal Time_ms As Integer)
        MyBase.New(bridgeTrader, ScreenName)
        Me.Category = Category
        Me.Variable = Variable
        Me.Label = Label
        Me.Time_ms = Time_ms
    End Sub

    'special version for when user not logged in and events need queueing until login achieved
    Friend Sub New(ByRef account As CFXBStats.LoginInfo, ByVal ScreenName As String, ByVal Category As String, ByVal Variable As String, ByVal Label As String, ByVal Time_ms As Integer)
        MyBase.New(account, ScreenName)
        Me.Category = Category
        Me.Variable = Variable
        Me.Label = Label
        Me.Time_ms = Time_ms
    End Sub
End Class

<DataContract()> _
Public Class CFXBStatPageView
    Inherits CFXBStat

    <DataMember(Name:="dp")> Public LocationPath As String

    Sub New(ByRef bridgeTrader As IBridgeTrader, ByVal locationPath As String, ScreenName As String)
        MyBase.New(bridgeTrader, ScreenName)
        Me.LocationPath = locationPath
    End Sub

    'special version for when user not logged in and events need queueing until login achieved
    Friend Sub New(ByRef account As CFXBStats.LoginInfo, ByVal locationPath As String, ScreenName As String)
        MyBase.New(account, ScreenName)
        Me.LocationPath = locationPath
    End Sub
End Class
