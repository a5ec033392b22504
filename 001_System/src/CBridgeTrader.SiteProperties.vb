' Exposes site settings read from the stored response XML, resolves trading symbols, builds the
' pricing remote, lists customers and handles person lookups and logins. Most properties call
' GetConfValue on m_xmlResponses each time they are read, so they reflect whatever responses the
' last login stored. ConfigureFxBRemote creates the pricing remote once from the URIs that
' getPricingServers builds, then passes it to ConfigureFxBRemoteByRef to attach the logger and
' spread setting. GetPerson fetches XML through m_BTConnector, and the IBTConnector.GetPerson
' implementation here requests the person page with the current session ID.
Option Strict On

Imports BridgeTraderInterfaces
Imports FxBPricesInterfaces
Imports System.Threading

Partial Public Class CBridgeTrader
    Implements IBridgeTrader
    Implements IDisposable
    Implements IBTConnector

    ''' <summary>
    ''' Set to True only by Login, after LoginToSite returns; LoginWithSession never changes it.
    ''' </summary>
    Private m_LoggedInWithPassword As Boolean
    ''' <summary>
    ''' Symbol cache filled on the first Item lookup; it stays Nothing if the fetch fails or returns
    ''' Nothing, so a later lookup tries again.
    ''' </summary>
    Private m_Symbols As FxBPricesInterfaces.ISymbolCollection

    Private ReadOnly Property ChatURL() As String Implements IBridgeTrader.ChatURL
        Get
            Return GetConfValue(m_xmlResponses, ChatURLTag)
        End Get
    End Property

    Private ReadOnly Property ChatSupportID() As String Implements IBridgeTrader.ChatSupportID
        Get
            Return GetConfValue(m_xmlResponses, ChatSupportIDTag)
        End Get
    End Property

    Private ReadOnly Property PricingServers() As String() Implements IBridgeTrader.PricingServers
        Get
            ' The array starts with one slot; if neither server is configured, that single element
            ' is returned as Nothing rather than an empty array.
            Dim servers(0) As String
            Dim server As String = GetConfValue(m_xmlResponses, PricingServerTag)
            If Len(server) > 0 Then servers(0) = server
            server = GetConfValue(m_xmlResponses, PricingServer2Tag)
            If Len(server) > 0 Then
                ' When only the second server is set, it moves into slot 0, so callers never see a
                ' gap before a real entry.
                If Len(servers(0)) > 0 Then
                    ReDim Preserve servers(1)
                    servers(1) = server
                Else
                    servers(0) = server
                End If
            End If
            Return servers
        End Get
    End Property

    Private ReadOnly Property ReportCategories() As BridgeTraderInterfaces.IReportCategoryCollection Implements IBridgeTrader.ReportCategories
        Get
            Return m_ReportCategories
        End Get
    End Property

    Private ReadOnly Property ServerVersion() As String Implements IBridgeTrader.ServerVersion
        Get
            Return m_strServerVersion
        End Get
    End Property

    Private ReadOnly Property SessionID() As String Implements IBridgeTrader.SessionID
        Get
            Return GetConfValue(m_xmlResponses, BTRSessionKey)
        End Get
    End Property

    Private ReadOnly Property SiteName() As String Implements IBridgeTrader.SiteName
        Get
            Return GetConfValue(m_xmlResponses, SiteNameTag)
        End Get
    End Property

    Private ReadOnly Property SiteURL() As String Implements IBridgeTrader.SiteURL
        Get
            ' An empty configured URL falls back to m_siteURL; one trailing slash is then dropped,
            ' so "host/site/" becomes "host/site".
            Dim url As String = GetConfValue(m_xmlResponses, SiteURLTag)
            If Len(url) = 0 Then url = m_siteURL
            If Right(url, 1) = "/" Then url = Left(url, Len(url) - 1)
            Return url
        End Get
    End Property

    Private ReadOnly Property SupportedLocales() As BridgeTraderInterfaces.IBridgeTraderLocale() Implements IBridgeTrader.SupportedLocales
        Get
            Return m_locales
        End Get
    End Property

    ''' <summary>
    ''' Backed by m_RunForDays; GetPage passes this value as the web request timeout.
    ''' </summary>
    Private Property Timeout() As Integer Implements IBridgeTrader.Timeout
        Get
            Return m_RunForDays
        End Get
        Set(ByVal value As Integer)
            m_RunForDays = value
        End Set
    End Property

    ''' <summary>
    ''' Backed by m_ConnEstablishingTimeout.
    ''' </summary>
    Private Property TimeoutReports() As Integer Implements IBridgeTrader.TimeoutReports
        Get
            Return m_ConnEstablishingTimeout
        End Get
        Set(ByVal value As Integer)
            m_ConnEstablishingTimeout = value
        End Set
    End Property

    Private ReadOnly Property TraderType() As BridgeTraderInterfaces.BridgeTraderTraderTypes Implements IBridgeTrader.TraderType
        Get
            ' A missing or unreadable trader type defaults to 0 before the cast to the enum.
            Return CType(GetIntConfValue(m_xmlResponses, TraderTypeTag, 0), BridgeTraderInterfaces.BridgeTraderTraderTypes)
        End Get
    End Property

    Private ReadOnly Property UseExchangeRate() As Boolean Implements IBridgeTrader.UseExchangeRate
        Get
            Return GetBoolConfValue(m_xmlResponses, UseExchangeRateTag, False)
        End Get
    End Property

    Private ReadOnly Property UserID() As String Implements IBridgeTrader.UserID
        Get
            Return GetConfValue(m_xmlResponses, BTRUserKey)
        End Get
    End Property

    Private ReadOnly Property OptionsWorksURL() As String Implements IBridgeTrader.OptionsWorksURL
        Get
            Return GetConfValue(m_xmlResponses, OptionsWorksURLTag)
        End Get
    End Property

    Private ReadOnly Property OptionsWorksName() As String Implements IBridgeTrader.OptionsWorksName
        Get
            Return GetConfValue(m_xmlResponses, OptionsWorksNameTag)
        End Get
    End Property

    Friend ReadOnly Property PricesRemote() As FxBPricesInterfaces.IFxBPricesRemote2
        Get
            Return Me.m_PricesRemote
        End Get
    End Property

    Friend ReadOnly Property SymbolLongName(ByVal s As String) As String
        Get
            ' A symbol that Item returns as Nothing fails here with a NullReferenceException, so
            ' both unknown and unreachable symbols surface as "not supported" with the cause
            ' attached.
            Try
                Return Me.Item(s).SymbolLongName
            Catch ex As Exception
                Throw New Exception(String.Format("Symbol {0} is not supported", s), ex)
            End Try
        End Get
    End Property

    Friend Default ReadOnly Property Item(ByVal s As String) As FxBPricesInterfaces.ISymbol
        Get
            ' The symbols are fetched only on first use; a failure leaves the cache empty, so the
            ' next lookup retries the fetch.
            If Me.m_Symbols Is Nothing Then
                Try
                    Me.m_Symbols = m_BTConnector.GetAllSymbols
                Catch ex As Exception
                    Throw New Exception("Can not obtain symbols from Bridge Trader. Check connectivity to BT", ex)
                End Try
            End If
            If Me.m_Symbols Is Nothing Then Return Nothing
            ''''''''''''''''''
            ' Optimize search
            Dim id As Integer
            ' A numeric string is first matched against symbol IDs, walking the collection from
            ' index 1 to Count; if no ID matches, it still falls through to the name lookup, so
            ' "12" is tried as an ID and then as the key "12".
            If Integer.TryParse(s, id) Then
                Dim i As Integer
                For i = 1 To Me.m_Symbols.Count
                    If Me.m_Symbols(i).ID = id Then
                        Return Me.m_Symbols(i)
                    End If
                Next
            End If
            ' Name lookups are upper-cased, so "eurusd" and "EURUSD" find the same symbol.
            Return Me.m_Symbols(s.ToUpper)
        End Get
    End Property

    Private Function ConfigureFxBRemote() As FxBPricesInterfaces.IFxBPricesRemote2 Implements IBridgeTrader.ConfigureFxBRemote
        ''''''''''''''''''''
        ' Configures FxB Remote
        If Me.m_PricesRemote Is Nothing Then
            ' The remote is created only when at least one pricing server is configured; otherwise
            ' Nothing is returned and a later call checks again.
            If Len(GetConfValue(m_xmlResponses, PricingServerTag)) > 0 Or _
               Len(GetConfValue(m_xmlResponses, PricingServer2Tag)) > 0 Then
                Me.m_PricesRemote = New FxBPrices.CPricesRemote(Me.getPricingServers, 30 * 10000, Me, Me.Calendar)
                ''''''''''''''''''''
                ' Hook functions
                Me.IBridgeTrader_ConfigureFxBRemoteByRef(Me.m_PricesRemote)
            End If
        End If
        Return Me.m_PricesRemote
    End Function

    Public Function getPricingServers() As System.Collections.Generic.List(Of System.Uri)
        Dim PricingServer As String = GetConfValue(m_xmlResponses, PricingServerTag)
        Dim PricingServer2 As String = GetConfValue(m_xmlResponses, PricingServer2Tag)
        Dim DirectRatesKey As String = GetConfValue(m_xmlResponses, DirectRatesKeyTag)
        Dim DirectRatesKey2 As String = GetConfValue(m_xmlResponses, DirectRatesKey2Tag)
        Dim res As New List(Of Uri)
        Dim server As Uri = Nothing
        If Uri.TryCreate("tcp://" & PricingServer & "/scripts/fxb/" & DirectRatesKey & "/fxbprices", UriKind.Absolute, server) Then res.Add(server)
        server = Nothing
        If Uri.TryCreate("tcp://" & PricingServer2 & "/scripts/fxb/" & DirectRatesKey2 & "/fxbprices", UriKind.Absolute, server) Then res.Add(server)
        Return res
    End Function

    Private Sub IBridgeTrader_ConfigureFxBRemoteByRef(ByRef FxBRemote As IFxBPricesRemote2) Implements IBridgeTrader.ConfigureFxBRemoteByRef
        ' The spread setting is stored in the field before the Nothing check, so it updates even
        ' when no remote exists yet.
        _askAboveBidIsMinimumSpread = GetBoolConfValue(m_xmlResponses, AskAboveBidIsMinimumSpreadTag, False)
        If Not (FxBRemote Is Nothing) Then
            ' The remote is cast to CPricesRemote, so an object of another IFxBPricesRemote2 type
            ' raises an InvalidCastException here.
            CType(FxBRemote, FxBPrices.CPricesRemote).ExternalLogger = mLogger
            With CType(FxBRemote, FxBPrices.CPricesRemote)
                .AskAboveBidIsMinimumSpread = Me._askAboveBidIsMinimumSpread
            End With
        End If
    End Sub

    ''' <summary>
    ''' Collects person numbers from the remoting client's account table: with no office number it
    ''' takes accounts of person type 2, and with one it takes type 1 accounts in that office.
    ''' </summary>
    Private Function CustomerList(ByVal OfficeNumber As String) As String() Implements BridgeTraderInterfaces.IBridgeTrader.CustomerList
        Dim Accounts As System.Collections.Hashtable = CType(RemotingClient, BridgeTraderInterfaces.IAccountInfoList).GetAccounts
        Dim accountEnumerator As System.Collections.IDictionaryEnumerator
        Dim scanning As DictionaryEntry
        Dim scanningAccount As BridgeTraderInterfaces.accountInfoStruct
        Dim LimitOfficeNumber As Integer
        Dim personNumbers As New SortedList(Of Integer, Integer)
        If Accounts IsNot Nothing Then
            If Not String.IsNullOrEmpty(OfficeNumber) Then
                If Not Integer.TryParse(OfficeNumber, LimitOfficeNumber) Then
                    ' An office number that does not parse becomes -99, so only accounts whose
                    ' office number is -99 can match.
                    LimitOfficeNumber = -99
                End If
            End If
            accountEnumerator = Accounts.GetEnumerator
            While accountEnumerator.MoveNext
                scanning = CType(accountEnumerator.Current, DictionaryEntry)
                scanningAccount = CType(scanning.Value, BridgeTraderInterfaces.accountInfoStruct)
                If String.IsNullOrEmpty(OfficeNumber) AndAlso scanningAccount.PersonType = 2 Then
                    ' A person number seen twice is kept only once.
                    personNumbers(scanningAccount.PersonNumber) = scanningAccount.PersonNumber
                ElseIf scanningAccount.OfficeNumber = LimitOfficeNumber AndAlso scanningAccount.PersonType = 1 Then
                    ' The SortedList keys on the person number, so duplicates collapse and the
                    ' numbers come out in ascending order.
                    personNumbers(scanningAccount.PersonNumber) = scanningAccount.PersonNumber
                End If
            End While
        End If
        ' Returns the numbers as strings, e.g. 7, 3, 7 gives "3", "7"; a Nothing account table
        ' gives an empty array.
        Return (From personNumber In personNumbers.Values.ToArray Select personText = personNumber.ToString).ToArray
    End Function

    Private Function GetPerson(ByVal personNumber As String) As IBridgeTraderPerson Implements IBridgeTrader.GetPerson
        Dim result As New CBTPerson
        ' The connector returns the person as XML, which CBTPerson.Initialize parses into the
        ' result.
        Dim PersonXML As String = m_BTConnector.GetPerson(personNumber)
        result.Initialize(PersonXML)
        Return result
    End Function

    Private Function IBTConnector_GetPerson(ByVal s As String) As String Implements IBTConnector.GetPerson
        ' The session ID comes from the stored responses, so this needs a prior login that filled
        ' them.
        Return Me.IBridgeTrader_GetPage(PERSON_PAGE, "ssid=" & Me.SessionID & "&p0=" & s)
    End Function

    Private Function IBridgeTrader_GetPage(ByVal URI As String, ByVal queryString As String) As String Implements IBridgeTrader.GetPage
        Dim response As String = ""
        ' Uses SiteURL with its trailing slash already removed and issues a GET bounded by
        ' Timeout.
        Return GetWebPage(Me.SiteURL, URI, queryString, modBridgeTraderHelper.btlGetPost.btlGet, Me.Timeout, response, True)
    End Function

    Private Sub IBridgeTrader_Login(ByVal AppName As String, ByVal UserID As String, ByVal Password As String) Implements IBridgeTrader.Login
        Call Me.LoginToSite(AppName, "", UserID, Password)
        ' If LoginToSite throws, this line is skipped and the flag keeps its earlier value.
        Me.m_LoggedInWithPassword = True
    End Sub

    Private Sub LoginWithSession(ByVal AppName As String, ByVal SessionID As String) Implements IBridgeTrader.LoginWithSession
        Call Me.LoginToSite(AppName, SessionID, "", "")
    End Sub

    Private Function StripBtPath(ByVal url As String) As String
        Dim res As String = url
        ' The suffix check ignores case, so "Trader/ElsymFxB/BT" becomes "Trader"; other names
        ' pass through unchanged.
        If url.ToLower.EndsWith("/elsymfxb/bt") Then res = Left(url, url.Length - "/elsymfxb/bt".Length)
        Return res
    End Function

    Private Sub LoginToSite( _
        ByVal appName As String, _
        ByVal sessionID As String, _
        ByVal userID As String, _
        ByVal password As String)
        ' Passes both the raw and the stripped app name, plus either the session ID or the user ID
        ' and password, with the unused values empty.
        Li("", appName, Me.StripBtPath(appName), sessionID, userID, password, True)
    End Sub
End Class
