''' <summary>
''' The logger shared by the threads of the program; each line names the thread that wrote it.
''' </summary>
Public Class ThreadLogger
    Inherits GenericLogger

    Public Sub New(name As String)
        MyBase.New(name)
    End Sub

    Public Sub SetState(message As String, level As LogLevel, Optional forceWrite As Boolean = False)
        WriteEntry(message, level, forceWrite)
    End Sub

    Public Sub WriteStackedEntry(message As String, level As LogLevel)
        WriteEntry(message & Environment.NewLine & Environment.StackTrace, level, False)
    End Sub

    Public Sub WriteExceptionEntry(message As String, ex As Exception, level As LogLevel)
        WriteEntry(message & Environment.NewLine & ex?.ToString(), level, False)
    End Sub
End Class
