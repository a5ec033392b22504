Namespace Controls
    ''' <summary>One value of a PTGridRow; Nothing or DBNull clears the table cell it is merged into.</summary>
    Public Class PTGridCell
        Public Property Value As Object

        Public Sub New(ByVal value As Object)
            Me.Value = value
        End Sub

        Public Overrides Function ToString() As String
            Return If(Value Is Nothing, "", Value.ToString)
        End Function
    End Class
End Namespace
