' Holds the chart control's title font and the two colours of its background gradient. Initialize
' fills in only the fields that are Nothing and keeps any values already there. Reset first calls
' Initialize so that every object exists, then writes the defaults back into those same objects.
Imports System.Drawing

Namespace workspace
Public Class PTChartCntrlStyle
    Implements IPTStyle

    Public titleFont As PTXmlFont
    Public backgroundTopGradientColor As PTXmlColor
    Public backgroundBottomGradientColor As PTXmlColor

    Public Sub Initialize() Implements IPTStyle.Initialize
        ' The title colour is created whenever it is missing, since Reset calls
        ' titleFont.foreColor.SetFrom, which needs that colour to be non-Nothing.
        If (titleFont Is Nothing) Then
            titleFont = New PTXmlFont
            titleFont.SetFrom(New Font("Arial", 10))
        End If
        If (titleFont.foreColor Is Nothing) Then titleFont.foreColor = New PTXmlColor(Color.Black)
        If (backgroundTopGradientColor Is Nothing) Then backgroundTopGradientColor = New PTXmlColor(255, 182, 187, 198)
        If (backgroundBottomGradientColor Is Nothing) Then backgroundBottomGradientColor = New PTXmlColor(Color.White)
    End Sub

    ''' <summary>
    ''' Reset changes the existing font and colour objects through SetFrom instead of assigning new
    ''' ones. It therefore relies on Initialize having created them. The values written here match
    ''' the ones Initialize creates.
    ''' </summary>
    Public Sub Reset() Implements IPTStyle.Reset
        Me.Initialize()
        titleFont.SetFrom(New Font("Arial", 10))
        titleFont.foreColor.SetFrom(Color.Black)
        backgroundTopGradientColor.SetFrom(255, 182, 187, 198)
        backgroundBottomGradientColor.SetFrom(Color.White)
    End Sub
End Class
End Namespace
