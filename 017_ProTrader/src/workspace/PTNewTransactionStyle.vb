' Holds how a new transaction is shown and announced: a text colour, bold and italic flags, a
' display period in seconds, and an optional audio file. GetFontStyle turns the two flags into a
' FontStyle.
Imports System.Drawing

Namespace workspace
Public Class PTNewTransactionStyle
    Implements IPTStyle

    Public fontForeColor As PTXmlColor

    Public bold As Boolean = True
    Public italic As Boolean
    Public displayPeriodInSec As Integer
    Public audioFile As String
    Public playAudio As Boolean

    ''' <summary>
    ''' A missing colour is taken as the sign of an unset style, and only in that case are bold,
    ''' italic and the 30-second period given defaults. The audio fields are left for Reset.
    ''' </summary>
    Public Sub Initialize() Implements IPTStyle.Initialize
        If (fontForeColor Is Nothing) Then
            fontForeColor = New PTXmlColor(Color.Blue)
            bold = True
            italic = False
            displayPeriodInSec = 30
        End If
    End Sub

    Public Sub Reset() Implements IPTStyle.Reset
        Me.Initialize()
        fontForeColor.SetFrom(Color.Blue)
        bold = True
        italic = False
        displayPeriodInSec = 30
        audioFile = ""
        playAudio = False
    End Sub

    ''' <summary>
    ''' Combines the two flags into one FontStyle. For example, bold True and italic False returns
    ''' Bold, and both False returns Regular.
    ''' </summary>
    Public Function GetFontStyle() As FontStyle
        If (Me.bold And Me.italic) Then
            Return FontStyle.Bold Or FontStyle.Italic
        ElseIf (Me.bold) Then
            Return FontStyle.Bold
        ElseIf (Me.italic) Then
            Return FontStyle.Italic
        Else
            Return FontStyle.Regular
        End If
    End Function
End Class
End Namespace
