Imports System.Runtime.Remoting
Imports System.Runtime.Remoting.Channels
Imports System.Runtime.Remoting.Channels.Tcp
Imports System.Runtime.Serialization.Formatters
Imports FxBPricesInterfaces

Namespace FxBRemotingClient

    ''' <summary>
    ''' Shared .NET Remoting client: one bidirectional TcpChannel per process (port 0, full type filter,
    ''' so server callbacks reach the sinks that clients register), the first reachable URI of the list,
    ''' and one retry on the next reachable URI when a call loses its connection.
    ''' </summary>
    Public MustInherit Class FxBRemotingClient
        Implements IRemotingClient, IDisposable

        Private Shared ReadOnly ChannelLock As New Object
        Private Shared mChannel As TcpChannel

        Private mUris As New List(Of Uri)
        Private mHost As Uri
        Private mProxies As New Dictionary(Of Type, Object)
        Private mDisposed As Boolean

        Public Property ExternalLogger As ElsymLogger.ThreadLogger
        Public ReadOnly Property SessionID As String

        ''' <summary>The server in use (host:port), Nothing while not connected.</summary>
        Public ReadOnly Property HostUsed As String
            Get
                Dim h = mHost
                Return If(h Is Nothing, Nothing, h.Host & ":" & CStr(h.Port))
            End Get
        End Property

        Public ReadOnly Property IsConnected As Boolean
            Get
                Return mHost IsNot Nothing
            End Get
        End Property

        ''' <summary>Security and compression are the channel's own: binary over plain TCP, as the servers listen.</summary>
        Public Sub Connect(uris As List(Of Uri), timeout As Integer, security As SecurityOptions, compression As CompressionOptions, sessionId As String) Implements IRemotingClient.Connect
            _SessionID = sessionId
            mUris = If(uris, New List(Of Uri))
            EnsureChannel(timeout)
            Reconnect(Nothing)
        End Sub

        ''' <summary>Picks the first URI (after the failed one, if given) whose service answers.</summary>
        Protected Sub Reconnect(failed As Uri)
            Dim lastError As Exception = Nothing
            SyncLock mProxies
                Dim ordered As New List(Of Uri)(mUris)
                If failed IsNot Nothing AndAlso ordered.Remove(failed) Then ordered.Add(failed)
                mHost = Nothing
                mProxies.Clear()
                For Each u In ordered
                    Try
                        Dim probe = CType(Activator.GetObject(GetType(IRemotingService), ServiceUrl(u)), IRemotingService)
                        probe.GetServerTime()
                        mHost = u
                        Exit For
                    Catch ex As Exception
                        lastError = ex
                        ExternalLogger?.WriteExceptionEntry(Me.GetType().Name, ex, ElsymLogger.LogLevel.Error)
                    End Try
                Next
                If mHost Is Nothing Then Throw New RemotingException("No remoting server reachable", lastError)
            End SyncLock
        End Sub

        ''' <summary>The service proxy of type T on the host in use.</summary>
        Protected Function Service(Of T)() As T
            If mDisposed Then Throw New ObjectDisposedException(Me.GetType().Name)
            SyncLock mProxies
                If mHost Is Nothing Then Throw New RemotingException("Not connected")
                Dim p As Object = Nothing
                If Not mProxies.TryGetValue(GetType(T), p) Then
                    p = Activator.GetObject(GetType(T), ServiceUrl(mHost))
                    mProxies(GetType(T)) = p
                End If
                Return CType(p, T)
            End SyncLock
        End Function

        ''' <summary>Runs a call on the service; a lost connection moves to the next server and retries once.</summary>
        Protected Function [Call](Of TService, TResult)(f As Func(Of TService, TResult)) As TResult
            Dim host = mHost
            Try
                Return f(Service(Of TService)())
            Catch ex As Exception When IsConnectionFault(ex)
                ExternalLogger?.WriteExceptionEntry(Me.GetType().Name, ex, ElsymLogger.LogLevel.Error)
                Reconnect(host)
                Return f(Service(Of TService)())
            End Try
        End Function

        Protected Sub [Call](Of TService)(f As Action(Of TService))
            [Call](Of TService, Boolean)(Function(s)
                                             f(s)
                                             Return True
                                         End Function)
        End Sub

        Private Shared Function IsConnectionFault(ex As Exception) As Boolean
            Return TypeOf ex Is Net.Sockets.SocketException OrElse TypeOf ex Is IO.IOException OrElse
                (TypeOf ex Is RemotingException AndAlso Not TypeOf ex Is RemotingTimeoutException)
        End Function

        ''' <summary>tcp://host:port/path; the scheme the settings give is replaced by the channel's.</summary>
        Protected Shared Function ServiceUrl(u As Uri) As String
            Return "tcp://" & u.Host & ":" & CStr(u.Port) & u.AbsolutePath
        End Function

        Private Shared Sub EnsureChannel(timeout As Integer)
            SyncLock ChannelLock
                If mChannel IsNot Nothing Then Exit Sub
                Dim props As New Hashtable From {{"name", "FxBRemotingClient"}, {"port", 0}, {"timeout", timeout}}
                Dim server As New BinaryServerFormatterSinkProvider With {.TypeFilterLevel = TypeFilterLevel.Full}
                mChannel = New TcpChannel(props, New BinaryClientFormatterSinkProvider(), server)
                ChannelServices.RegisterChannel(mChannel, False)
            End SyncLock
        End Sub

        Protected Overridable Sub Dispose(disposing As Boolean)
            If mDisposed Then Exit Sub
            mDisposed = True
            SyncLock mProxies
                mProxies.Clear()
                mHost = Nothing
            End SyncLock
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub
    End Class

    ''' <summary>
    ''' Base of the callback sinks that clients hand to a server: lives as long as the client holds it.
    ''' </summary>
    Public MustInherit Class CallbackSink
        Inherits MarshalByRefObject

        Public Overrides Function InitializeLifetimeService() As Object
            Return Nothing
        End Function
    End Class

End Namespace
