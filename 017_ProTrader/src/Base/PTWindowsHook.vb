Namespace Base
    ''' <summary>
    ''' Managed stand-in for a Windows hook: a message filter on this application's message loop that
    ''' reports the messages of its kind (mouse messages for WH_MOUSE, every message for WH_GETMESSAGE).
    ''' </summary>
    Public Class PTWindowsHook
        Implements IMessageFilter, IDisposable

        Public Enum PTHookType
            WH_GETMESSAGE = 3
            WH_MOUSE = 7
        End Enum

        Public Event OnInvoked(ByVal type As PTHookType, ByVal wParam As IntPtr, ByVal lParam As IntPtr)

        Private ReadOnly mType As PTHookType

        Public Sub New(ByVal type As PTHookType)
            mType = type
            Application.AddMessageFilter(Me)
        End Sub

        Private Function PreFilterMessage(ByRef m As Message) As Boolean Implements IMessageFilter.PreFilterMessage
            If mType = PTHookType.WH_GETMESSAGE OrElse (m.Msg >= &HA0 AndAlso m.Msg <= &HAD) OrElse (m.Msg >= &H200 AndAlso m.Msg <= &H20E) Then
                RaiseEvent OnInvoked(mType, New IntPtr(m.Msg), m.LParam)
            End If
            Return False
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
            Application.RemoveMessageFilter(Me)
        End Sub
    End Class
End Namespace
