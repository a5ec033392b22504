' Holds only the alert sound settings. Initialize has nothing to create, and Reset clears the file
' path and turns audio off.
Namespace workspace
Public Class PTPriceAlertStyle
    Implements IPTStyle

    Public audioFile As String
    Public playAudio As Boolean

    Public Sub Initialize() Implements IPTStyle.Initialize

    End Sub

    Public Sub Reset() Implements IPTStyle.Reset
        Me.Initialize()
        audioFile = ""
        playAudio = False
    End Sub

End Class
End Namespace
