' Holds six fonts, each with its own fore colour, for different kinds of chat text. Initialize
' creates whatever is missing and leaves existing values alone. Reset calls Initialize first so
' that every font and colour exists, then writes the defaults back with SetFrom. The fonts all
' share the same 10-point Arial default and differ only in colour.
Imports System.Drawing

Namespace workspace
Public Class PTChatCntrlStyle
    Implements IPTStyle

    Public receivedTextFont As PTXmlFont
    Public sentTextFont As PTXmlFont
    Public dateTimeFont As PTXmlFont
    Public dealerIdFont As PTXmlFont
    Public clientIdFont As PTXmlFont
    Public enteredTextFont As PTXmlFont

    ''' <summary>
    ''' Each font is handled the same way. A missing font is created as 10-point Arial, and then its
    ''' fore colour is checked on its own. So a font that exists but has no colour still gets one.
    ''' Nothing already set is replaced, so calling this more than once does no harm.
    ''' </summary>
    Public Sub Initialize() Implements IPTStyle.Initialize
        If (receivedTextFont Is Nothing) Then
            receivedTextFont = New PTXmlFont
            receivedTextFont.SetFrom(New Font("Arial", 10))
        End If
        If (receivedTextFont.foreColor Is Nothing) Then receivedTextFont.foreColor = New PTXmlColor(Color.Black)
        If (sentTextFont Is Nothing) Then
            sentTextFont = New PTXmlFont
            sentTextFont.SetFrom(New Font("Arial", 10))
        End If
        If (sentTextFont.foreColor Is Nothing) Then sentTextFont.foreColor = New PTXmlColor(Color.Black)
        If (dateTimeFont Is Nothing) Then
            dateTimeFont = New PTXmlFont
            dateTimeFont.SetFrom(New Font("Arial", 10))
        End If
        ' Only the fore colours differ between the fonts: gray for date and time text, blue for
        ' the dealer id, red for the client id, and black for the rest.
        If (dateTimeFont.foreColor Is Nothing) Then dateTimeFont.foreColor = New PTXmlColor(Color.Gray)
        If (dealerIdFont Is Nothing) Then
            dealerIdFont = New PTXmlFont
            dealerIdFont.SetFrom(New Font("Arial", 10))
        End If
        If (dealerIdFont.foreColor Is Nothing) Then dealerIdFont.foreColor = New PTXmlColor(Color.Blue)
        If (clientIdFont Is Nothing) Then
            clientIdFont = New PTXmlFont
            clientIdFont.SetFrom(New Font("Arial", 10))
        End If
        If (clientIdFont.foreColor Is Nothing) Then clientIdFont.foreColor = New PTXmlColor(Color.Red)
        If (enteredTextFont Is Nothing) Then
            enteredTextFont = New PTXmlFont
            enteredTextFont.SetFrom(New Font("Arial", 10))
        End If
        If (enteredTextFont.foreColor Is Nothing) Then enteredTextFont.foreColor = New PTXmlColor(Color.Black)
    End Sub

    ''' <summary>
    ''' Calling Initialize first makes every font and fore colour non-Nothing, so none of the
    ''' SetFrom calls below can hit a null reference. Each pair of lines restores a font and then
    ''' its colour to the same defaults that Initialize uses.
    ''' </summary>
    Public Sub Reset() Implements IPTStyle.Reset
        Me.Initialize()
        receivedTextFont.SetFrom(New Font("Arial", 10))
        receivedTextFont.foreColor.SetFrom(Color.Black)
        sentTextFont.SetFrom(New Font("Arial", 10))
        sentTextFont.foreColor.SetFrom(Color.Black)
        dateTimeFont.SetFrom(New Font("Arial", 10))
        dateTimeFont.foreColor.SetFrom(Color.Gray)
        dealerIdFont.SetFrom(New Font("Arial", 10))
        dealerIdFont.foreColor.SetFrom(Color.Blue)
        clientIdFont.SetFrom(New Font("Arial", 10))
        clientIdFont.foreColor.SetFrom(Color.Red)
        enteredTextFont.SetFrom(New Font("Arial", 10))
        enteredTextFont.foreColor.SetFrom(Color.Black)
    End Sub

End Class
End Namespace
