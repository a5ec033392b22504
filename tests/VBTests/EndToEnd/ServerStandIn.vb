Imports System.Net
Imports System.Net.Sockets

''' <summary>
''' Runs the server stand-in (stubs/BridgeTraderServer) as a child process on free 127.0.0.1 ports for the tests of a class.
''' </summary>
Public Class ServerStandIn
    Inherits StandIn

    Public ReadOnly SiteUrl As String

    Public Sub New()
        Me.New(Nothing)
    End Sub

    ''' <summary>On the data file given (Nothing: the one beside it).</summary>
    Protected Sub New(data As String)
        ' A port found free can be taken before the stand-in binds it (by another process's listener or connection, as
        ' under load): the stand-in then stops at once, "Address already in use", and is started again on other ports.
        Dim httpPort As Integer
        For attempt As Integer = 1 To 3
            httpPort = FreePort()
            Dim remotingPort As Integer = FreePort()
            Try
                Start("BridgeTraderServer", "--http-port " & httpPort & " --remoting-port " & remotingPort & If(data Is Nothing, "", " --data """ & data & """"))
                Exit For
            Catch ex As Exception When attempt < 3
            End Try
        Next
        SiteUrl = "http://127.0.0.1:" & httpPort
    End Sub
End Class

''' <summary>A stand-in of stubs/ run under Mono as a child process, started once it says it is ready.</summary>
Public MustInherit Class StandIn
    Implements IDisposable

    Private mProcess As Process

    ''' <summary>A file of the stand-in's build.</summary>
    Protected Shared Function Built(name As String, file As String) As String
        Return IO.Path.GetFullPath(IO.Path.Combine(IO.Path.GetDirectoryName(GetType(StandIn).Assembly.Location), "..", "..", "..", "..", "stubs", name, "bin", "Debug", file))
    End Function

    Protected Sub Start(name As String, args As String)
        Dim exe As String = Built(name, name & ".exe")
        mProcess = Process.Start(New ProcessStartInfo("mono", """" & exe & """ " & args) With {.UseShellExecute = False, .RedirectStandardOutput = True})
        Dim ready As Threading.Tasks.Task(Of String) = mProcess.StandardOutput.ReadLineAsync()
        If Not ready.Wait(30000) OrElse ready.Result Is Nothing OrElse Not ready.Result.Contains("ready") Then
            MyClass.Dispose()
            Throw New InvalidOperationException("The " & name & " stand-in did not start.")
        End If
    End Sub

    Protected Shared Function FreePort() As Integer
        Dim l As New TcpListener(IPAddress.Loopback, 0)
        l.Start()
        FreePort = CType(l.LocalEndpoint, IPEndPoint).Port
        l.Stop()
    End Function

    Public Overridable Sub Dispose() Implements IDisposable.Dispose
        If Not mProcess.HasExited Then mProcess.Kill()
        mProcess.Dispose()
    End Sub
End Class
