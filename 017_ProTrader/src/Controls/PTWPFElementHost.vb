' Host for WPF content that stays hidden from construction until a child is assigned; clearing the
' child later does not hide it again.
Namespace Controls
Public Class PTWPFElementHost
    Inherits System.Windows.Forms.Integration.ElementHost

    Public Sub New()
        Me.Visible = False
    End Sub

    Private Sub PTWPFElementHost_ChildChanged(sender As Object, e As System.Windows.Forms.Integration.ChildChangedEventArgs) Handles Me.ChildChanged
        If Me.Child IsNot Nothing Then
            Me.Visible = True
        End If
    End Sub

End Class
End Namespace
