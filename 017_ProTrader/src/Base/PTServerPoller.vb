' Base class for background pollers that run one worker thread per instance. While mRunning is
' True, the thread calls the subclass's DoQueryAndRaiseEvent whenever at least one client is
' registered, then sleeps in one-second steps that can be cut short. Register counts a client,
' asks for an immediate update and starts the thread the first time; Unregister only lowers the
' count. StopUpdate clears the running flag so the loop ends at its next check, and BeginUpdate
' waits for an old thread and replaces a finished one before starting again. RequestAccess and
' ReleaseAccess hand out mMonitorLock so callers can coordinate with the thread.
Imports Models.Application

Namespace Base
    Public MustInherit Class PTServerPoller
        Implements IDisposable

        Protected mApplication As PTApplication

        Protected mTimeOutInSec As Integer = 20
        ''' <summary>
        ''' Poll interval in milliseconds; the default 15000 is 15 seconds.
        ''' </summary>
        Protected mPollFrequencyMSec As Integer = 15000
        ''' <summary>
        ''' Number of registered clients, changed with Interlocked; queries run only while it is
        ''' above zero.
        ''' </summary>
        Protected mClients As Integer
        Protected mMonitorLock As New Object
        ''' <summary>
        ''' How long RequestAccess waits for mMonitorLock, in milliseconds.
        ''' </summary>
        Protected mTimeOutInMSec As Integer = 2000
        ''' <summary>
        ''' Set by Register so that DoSleep ends early and the new client gets data without waiting
        ''' a full interval; DoSleep resets it.
        ''' </summary>
        Protected mDoAnUpdate As Boolean
        Protected mUpdateThread As System.Threading.Thread
        Protected mUpdateThreadStarted As Boolean = False
        Protected mRunning As Boolean
        Private ReadOnly mStartLock As New Object
        Protected Event OnUpdateThreadExit()
        Protected MustOverride Sub DoQueryAndRaiseEvent()

        ''' <summary>
        ''' Integer division truncates, so 15500 ms reads back as 15; setting 20 stores 20000.
        ''' </summary>
        Public Property pollFrequencyInSeconds() As Integer
            Get
                Return mPollFrequencyMSec \ 1000
            End Get
            Set(ByVal Value As Integer)
                mPollFrequencyMSec = Value * 1000
            End Set
        End Property

        Public Sub New(ByRef app As PTApplication)
            mApplication = app
            mClients = 0
            mRunning = False
            ' The thread is created here but not started; Register or BeginUpdate starts it.
            CreateUpdateThread()
        End Sub

        Private Sub CreateUpdateThread()
            mUpdateThread = New System.Threading.Thread(AddressOf UpdateThreadMethod)
            ' Gives each poller thread a distinct name built from the runtime type, for example
            ' "ProTrader." followed by the derived class name.
            mUpdateThread.Name = "ProTrader." + Me.GetType.Name
            mUpdateThread.Priority = System.Threading.ThreadPriority.Normal
        End Sub

        ''' <summary>
        ''' Clears the running flag, then aborts the worker thread and drops it; any exception from
        ''' this is ignored.
        ''' </summary>
        Public Overridable Sub Dispose() Implements System.IDisposable.Dispose
            Try
                mRunning = False
                If mUpdateThread IsNot Nothing Then
                    mUpdateThread.Abort()
                    mUpdateThread = Nothing
                End If
            Catch ex As Exception

            End Try
        End Sub

        Protected Overridable Function GetQueryString() As String
            Return ""
        End Function

        Protected Overridable Function GetQueryResults() As ArrayList
            Return Nothing
        End Function

        ''' <summary>
        ''' An exception in one poll is logged and the loop carries on with the next sleep. When the
        ''' loop ends, the started flag is cleared and OnUpdateThreadExit is raised on this worker
        ''' thread.
        ''' </summary>
        Protected Sub UpdateThreadMethod()
            While mRunning
                Try
                    If mClients > 0 Then
                        DoQueryAndRaiseEvent()
                    End If

                Catch ex As Exception
                    Models.Application.ApplicationModel.AppMsgBox.DebugMsg(ex, "")
                End Try

                DoSleep()
            End While
            mUpdateThreadStarted = False
            RaiseEvent OnUpdateThreadExit()
        End Sub

        ''' <summary>
        ''' The loop runs from 0 to pollFrequencyInSeconds, so at the default of 15 seconds it can
        ''' sleep up to 16 one-second steps. It stops early when polling stops, when the client
        ''' count changes, or when an update was requested, and it consumes that request.
        ''' </summary>
        Protected Sub DoSleep()
            Dim count As Integer
            count = mClients
            For index As Integer = 0 To pollFrequencyInSeconds
                If Not mRunning Then Exit For
                If count <> mClients Then Exit For
                If (mDoAnUpdate) Then
                    mDoAnUpdate = False
                    Exit For
                End If
                System.Threading.Thread.Sleep(1000)
            Next
        End Sub

        ''' <summary>
        ''' Returns the result of PTLockHelper.TryEnter on mMonitorLock with a wait of
        ''' mTimeOutInMSec; each successful call must be paired with ReleaseAccess.
        ''' </summary>
        Public Function RequestAccess(ByVal location As String) As Boolean
            Return PTLockHelper.TryEnter(location, mMonitorLock, mTimeOutInMSec)
        End Function

        Public Sub ReleaseAccess(ByVal location As String)
            PTLockHelper.Release(location, mMonitorLock)
        End Sub

        ''' <summary>
        ''' The count is raised before the update flag is set, so the next wake-up sees a client.
        ''' mStartLock keeps two concurrent registrations from both starting the thread.
        ''' </summary>
        Public Sub Register()
            System.Threading.Interlocked.Increment(mClients)
            mDoAnUpdate = True
            SyncLock mStartLock
                If Not mUpdateThreadStarted Then
                    BeginUpdate()
                End If
            End SyncLock
        End Sub

        Public Sub Unregister()
            System.Threading.Interlocked.Decrement(mClients)
        End Sub

        ''' <summary>
        ''' If an earlier run was stopped but its thread is still alive, Join waits for it to leave
        ''' the loop, which can take up to one sleep step plus a running query. A finished thread
        ''' cannot be started again, so a Stopped or Aborted one is replaced. Calling this while the
        ''' thread is running makes Thread.Start throw ThreadStateException, which is why Register
        ''' checks mUpdateThreadStarted first.
        ''' </summary>
        Public Sub BeginUpdate()
            If Not mRunning AndAlso mUpdateThread.IsAlive Then
                mUpdateThread.Join()
            End If
            If mUpdateThread.ThreadState = Threading.ThreadState.Aborted Or mUpdateThread.ThreadState = Threading.ThreadState.Stopped Then
                CreateUpdateThread()
            End If

            mRunning = True
            mUpdateThread.Start()
            mUpdateThreadStarted = True
        End Sub

        ''' <summary>
        ''' Does not wait: the loop ends at its next check of mRunning, either in DoSleep or before
        ''' the next query.
        ''' </summary>
        Public Sub StopUpdate()
            mRunning = False
            mUpdateThreadStarted = False
        End Sub

        ''' <summary>
        ''' Sets the culture the worker thread uses for formatting and resources.
        ''' </summary>
        Public Sub UpdateCulture(ByRef culture As System.Globalization.CultureInfo)
            If mUpdateThread IsNot Nothing Then
                mUpdateThread.CurrentCulture = culture
                mUpdateThread.CurrentUICulture = culture
            End If
        End Sub
    End Class
End Namespace
