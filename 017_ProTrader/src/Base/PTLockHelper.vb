Imports System.Threading

Namespace Base
    ''' <summary>Monitor locks taken with a timeout; the location names the caller.</summary>
    Public NotInheritable Class PTLockHelper
        Public Shared Function TryEnter(ByVal location As String, ByVal lockObject As Object, ByVal timeOutInMilliseconds As Integer) As Boolean
            Return Monitor.TryEnter(lockObject, timeOutInMilliseconds)
        End Function

        ''' <summary>Releases the lock if this thread holds it.</summary>
        Public Shared Sub Release(ByVal location As String, ByVal lockObject As Object)
            If Monitor.IsEntered(lockObject) Then Monitor.Exit(lockObject)
        End Sub
    End Class
End Namespace
