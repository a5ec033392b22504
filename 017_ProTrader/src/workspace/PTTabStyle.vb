' Holds back colours, fonts and text colours for selected and unselected tabs. Initialize creates
' any missing object, using 8.25-point Arial fonts with the selected one bold, and then links each
' font to its text colour. Reset calls Initialize so that every field exists, then writes the
' defaults back through SetFrom.
Imports System.Drawing

Namespace workspace
Public Class PTTabStyle
    Implements IPTStyle

    Public backColorUnselectedTab As PTXmlColor
    Public backColorSelectedTab As PTXmlColor
    Public fontUnselectedTab As PTXmlFont
    Public fontSelectedTab As PTXmlFont
    Public fontForeColorUnselectedTab As PTXmlColor
    Public fontForeColorSelectedTab As PTXmlColor

    Public Sub Initialize() Implements IPTStyle.Initialize
        If (backColorUnselectedTab Is Nothing) Then backColorUnselectedTab = New PTXmlColor(SystemColors.Control)
        If (backColorSelectedTab Is Nothing) Then backColorSelectedTab = New PTXmlColor(SystemColors.Control)
        If (fontUnselectedTab Is Nothing) Then
            fontUnselectedTab = New PTXmlFont
            fontUnselectedTab.SetFrom(New Font("Arial", 8.25))
        End If
        If (fontSelectedTab Is Nothing) Then
            fontSelectedTab = New PTXmlFont
            fontSelectedTab.SetFrom(New Font("Arial", 8.25, FontStyle.Bold))
        End If
        If (fontForeColorUnselectedTab Is Nothing) Then fontForeColorUnselectedTab = New PTXmlColor(Color.Black)
        If (fontForeColorSelectedTab Is Nothing) Then fontForeColorSelectedTab = New PTXmlColor(Color.Black)
        ' These two assignments run on every call, not only when something was missing. Afterward
        ' each font's foreColor is the same object as the matching text-colour field, so a later
        ' SetFrom on that field also changes the font's colour.
        fontUnselectedTab.foreColor = fontForeColorUnselectedTab
        fontSelectedTab.foreColor = fontForeColorSelectedTab
    End Sub

    ''' <summary>
    ''' Initialize must run first because every SetFrom call below needs its field to be
    ''' non-Nothing.
    ''' </summary>
    Public Sub Reset() Implements IPTStyle.Reset
        Me.Initialize()
        backColorUnselectedTab.SetFrom(Color.Silver)
        backColorSelectedTab.SetFrom(Color.Gray)
        fontUnselectedTab.SetFrom(New Font("Arial", 8.25))
        fontSelectedTab.SetFrom(New Font("Arial", 8.25, FontStyle.Bold))
        fontForeColorUnselectedTab.SetFrom(Color.Black)
        fontForeColorSelectedTab.SetFrom(Color.Black)
    End Sub

End Class
End Namespace
