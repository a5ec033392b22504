Namespace ProtectedWithCyberLock

    ''' <summary>
    ''' Stands in for the obfuscator's encrypted string store, which is not shipped: each string is
    ''' its id as text.
    ''' </summary>
    Friend NotInheritable Class StringsRepository
        Friend Shared Function GetString(ByVal id As ULong) As String
            Return id.ToString()
        End Function
    End Class
End Namespace
