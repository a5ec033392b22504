' Converts System.Drawing-style values (byte ARGB channels, FontStyle flags, millisecond
' durations, family names) into the matching WPF media types. Each function is stateless and
' independent of the others.
Namespace Utilities
    Module PTPresentationStyleMapper

        Public Function GetColorFromARGB(A As Byte, R As Byte, G As Byte, B As Byte) As System.Windows.Media.Color
            Return System.Windows.Media.Color.FromArgb(A, R, G, B)
        End Function

        ''' <summary>
        ''' Only exact flag combinations match. Bold alone maps to Normal because boldness is
        ''' handled by GetFontWeight. Any value with Underline or Strikeout falls to Case Else, so
        ''' Italic Or Underline (2 Or 4 = 6) becomes Normal.
        ''' </summary>
        Public Function GetFontStyle(style As System.Drawing.FontStyle) As System.Windows.FontStyle
            Select Case style
                Case System.Drawing.FontStyle.Bold : Return System.Windows.FontStyles.Normal
                Case System.Drawing.FontStyle.Bold Or System.Drawing.FontStyle.Italic : Return System.Windows.FontStyles.Italic
                Case System.Drawing.FontStyle.Regular : Return System.Windows.FontStyles.Normal
                Case System.Drawing.FontStyle.Italic : Return System.Windows.FontStyles.Italic
                Case Else : Return System.Windows.FontStyles.Normal
            End Select
        End Function

        ''' <summary>
        ''' The match is exact here as well, so Bold Or Underline (1 Or 4 = 5) falls through to
        ''' Regular.
        ''' </summary>
        Public Function GetFontWeight(style As System.Drawing.FontStyle) As System.Windows.FontWeight
            Select Case style
                Case System.Drawing.FontStyle.Bold : Return System.Windows.FontWeights.Bold
                Case System.Drawing.FontStyle.Bold Or System.Drawing.FontStyle.Italic : Return System.Windows.FontWeights.Bold
                Case Else : Return System.Windows.FontWeights.Regular
            End Select
        End Function

        Public Function GetDuration(duration As UInteger) As System.Windows.Duration
            ' One millisecond is 10,000 TimeSpan ticks. For example, 250 becomes 2,500,000 ticks,
            ' which is 0.25 seconds.
            Return New System.Windows.Duration(New System.TimeSpan(duration * 10000)) 'convert milliseconds to ticks
        End Function

        Public Function GetFontFamily(fontFamilyName As String) As System.Windows.Media.FontFamily
            Return New System.Windows.Media.FontFamily(fontFamilyName)
        End Function

        Public Function GetBrush(A As Byte, R As Byte, G As Byte, B As Byte) As System.Windows.Media.Brush
            Return New System.Windows.Media.SolidColorBrush(System.Windows.Media.Color.FromArgb(A, R, G, B))
        End Function

#Region "Types"

        Public Enum FontStyleMapping
            BoldNormal
            BoldItalic
            Normal
            Italics
        End Enum

#End Region
    End Module
End Namespace
