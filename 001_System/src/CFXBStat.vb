' Abstract base for analytics records that DataContractSerializer writes under short wire names;
' the event and exception records inherit from it. One constructor gathers the fields from a live
' IBridgeTrader, which must be a CBridgeTrader because it is cast directly, together with local
' screen settings. The other copies everything from a CFXBStats.LoginInfo snapshot. The
' login-dependent fields (user, locale, domain, account type, app name and event date) are filled
' by ResetPostLogin, which the first constructor calls and which can be called again after login.
Imports BridgeTraderInterfaces
Imports System.Windows.Forms
Imports System.Runtime.Serialization

<DataContract()> _
Public MustInherit Class CFXBStat

    <DataMember(Name:="ua")> Public UserAgent As String
    <DataMember(Name:="dt")> Public EventDate As Date
    <DataMember(Name:="appname")> Public AppName As String
    <DataMember(Name:="sr")> Public ScreenRes As String
    <DataMember(Name:="sd")> Public ColorDepth As String
    <DataMember(Name:="cid")> Public ClientID As String
    <DataMember(Name:="uid")> Public UserID As String
    <DataMember(Name:="ul")> Public Locale As String
    <DataMember(Name:="av")> Public AppVersion As String
    <DataMember(Name:="dh")> Public Domain As String
    <DataMember(Name:="cd")> Public ScreenName As String
    <DataMember(Name:="accttype")> Public AccountType As String

    ''' <summary>
    ''' Set when EventDate had to fall back to local UTC because server time was unavailable. A
    ''' later ResetPostLogin then shifts that date once by the server offset.
    ''' </summary>
    Private mFirst As Boolean

    Public Sub New(ByRef s As IBridgeTrader, ByVal screen As String)
        'Some stuff doesn't change....
        EventDate = Date.MinValue
        UserAgent = DirectCast(s, CBridgeTrader).GetUserAgent()
        ScreenRes = SystemInformation.PrimaryMonitorSize.Width & " x " & SystemInformation.PrimaryMonitorSize.Height
        ColorDepth = My.Computer.Screen.BitsPerPixel.ToString & " bit"
        ClientID = DirectCast(s, CBridgeTrader).ClientID
        AppVersion = DirectCast(s, CBridgeTrader).ExeVersion.ToString
        ScreenName = screen
        _ResetPostLogin(s)
    End Sub

    ''' <summary>
    ''' In this path mFirst stays False, so a later ResetPostLogin never applies the offset shift to
    ''' the copied EventDate.
    ''' </summary>
    Friend Sub New(ByRef s As CFXBStats.LoginInfo, ByVal screen As String)
        EventDate = Date.MinValue
        Domain = s.Domain
        ScreenName = screen
        UserAgent = s.UserAgent
        ScreenRes = s.ScreenRes

        ColorDepth = s.ColorDepth
        ClientID = s.ClientID
        AppVersion = s.AppVersion
        AppName = s.AppName
        EventDate = s.EventDate
        UserID = s.UserID
        Locale = s.Locale
        AccountType = s.AccountType
    End Sub

    ''' <summary>
    ''' Returns True only when the server time was read and AppName is non-empty.
    ''' </summary>
    Private Function _ResetPostLogin(ByRef s As IBridgeTrader) As Boolean
        Dim offset As Double
        Dim ret As Boolean = False
        Dim d As Date

        AppName = DirectCast(s, CBridgeTrader).AppName
        Try
            d = s.ServerDateTime()
            ' offset is server time minus local UTC, in milliseconds. For example, server 12:00:05
            ' against local 12:00:00 gives 5000, and offset stays 0 when ServerDateTime throws.
            Dim elapsed As System.TimeSpan = d.Subtract(Date.UtcNow)
            offset = elapsed.TotalMilliseconds
            If AppName.Length > 0 Then
                ret = True
            End If
        Catch ex As Exception
            d = Date.MinValue
        End Try
        ' Only the first call, with EventDate still at MinValue, picks the timestamp; later calls
        ' either adjust it once or leave it alone.
        If EventDate = Date.MinValue Then
            If d > Date.MinValue Then
                EventDate = d
            Else
                EventDate = Date.UtcNow
                mFirst = True
            End If
        ElseIf mFirst Then
            ' The local fallback date is moved by the server offset (for example +5000 ms), and
            ' the flag is cleared so the shift happens only once.
            EventDate = EventDate.AddMilliseconds(offset)
            mFirst = False
        End If

        'set login
        UserID = s.UserID
        Locale = (s.CurrentLocale.Language & "-" & s.CurrentLocale.Country)
        'set website
        Me.Domain = s.SiteURL
        If s.IsDemo Then
            AccountType = "D"
        Else
            AccountType = ""
        End If

        ' MIBEVANUser and User both add "U", and an unlisted type adds nothing. A demo Customer at
        ' level 2 gives "DC-2".
        Select Case s.PersonType
            Case BridgeTraderPersonTypes.Customer
                AccountType &= "C"
            Case BridgeTraderPersonTypes.MIBEVANUser
                AccountType &= "U"
            Case BridgeTraderPersonTypes.IRUser
                AccountType &= "IR"
            Case BridgeTraderPersonTypes.MIB
                AccountType &= "MIB"
            Case BridgeTraderPersonTypes.Division
                AccountType &= "D"
            Case BridgeTraderPersonTypes.User
                AccountType &= "U"
        End Select
        ' The person level is always appended, even when no type letter matched.
        AccountType &= "-" & s.PersonLevel
        Return ret
    End Function

    Public Function ResetPostLogin(ByRef bt As IBridgeTrader) As Boolean
        Return _ResetPostLogin(bt)
    End Function
End Class
