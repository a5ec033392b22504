Imports System.Net
Imports System.Net.Sockets

''' <summary>
''' Runs the server stand-in (stubs/BridgeTraderServer) as a child process on free 127.0.0.1 ports for the tests of a class.
''' </summary>
Public Class ServerStandIn
    Implements IDisposable

    Public ReadOnly SiteUrl As String
    Private ReadOnly mProcess As Process

    Public Sub New()
        Dim httpPort As Integer = FreePort(), remotingPort As Integer = FreePort()
        Dim root As String = IO.Path.GetFullPath(IO.Path.Combine(IO.Path.GetDirectoryName(GetType(ServerStandIn).Assembly.Location), "..", "..", "..", ".."))
        Dim exe As String = IO.Path.Combine(root, "stubs", "BridgeTraderServer", "bin", "Debug", "BridgeTraderServer.exe")
        mProcess = Process.Start(New ProcessStartInfo("mono", """" & exe & """ --http-port " & httpPort & " --remoting-port " & remotingPort) With {.UseShellExecute = False, .RedirectStandardOutput = True})
        Dim ready As Threading.Tasks.Task(Of String) = mProcess.StandardOutput.ReadLineAsync()
        If Not ready.Wait(30000) OrElse ready.Result Is Nothing OrElse Not ready.Result.Contains("ready") Then
            If Not mProcess.HasExited Then mProcess.Kill()
            Throw New InvalidOperationException("The server stand-in did not start.")
        End If
        SiteUrl = "http://127.0.0.1:" & httpPort
    End Sub

    Private Shared Function FreePort() As Integer
        Dim l As New TcpListener(IPAddress.Loopback, 0)
        l.Start()
        FreePort = CType(l.LocalEndpoint, IPEndPoint).Port
        l.Stop()
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        If Not mProcess.HasExited Then mProcess.Kill()
        mProcess.Dispose()
    End Sub
End Class
