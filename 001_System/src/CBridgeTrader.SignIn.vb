' Signs a session in through a remote connector and validates the XML reply it returns. The
' reply's tab categories and tab list are stored, and report categories are then built and tabs
' loaded. m_xmlResponses, m_xmlTabs, m_siteURL, m_appPrefix and m_appName hold the session between
' calls. TabURL and TabNames read the stored tab XML. RefreshSession re-runs Li with empty
' credentials, and SetLocale rebuilds report categories only once a reply has been loaded.
Imports System.Xml
Imports FxBPricesInterfaces
Imports System.Runtime.InteropServices
Imports BridgeTraderInterfaces
Imports System.Web
Imports ElsymLogger

Partial Public Class CBridgeTrader
    Implements IBridgeTrader
    Implements IDisposable
    Implements IBTConnector

    Private m_xmlResponses As XmlDocument
    Private m_xmlTabs As XmlDocument
    Private m_siteURL As String
    Private m_connectToBTRemoting As Boolean
    Private m_userID As String

    ''' <summary>
    ''' The error defaults to AuthenticationFailed with the login-failed description. Only an
    ''' exception whose message contains "internal error" switches it to InternalServerError. If the
    ''' URL is still empty after GetSiteURL, no sign-in is tried, l_failed stays False and no error
    ''' is raised.
    ''' </summary>
    Public Sub Li(url As String, AppName As String, AppPrefix As String, SessionID As String, UserID As String, Password As String, ConnectToBTRemoting As Boolean)
        Dim l_failed As Boolean
        Dim l_errorCode As BridgeTraderErrorCodes
        Dim t_start As DateTime
        Dim l_resp As String
        Dim l_descr As String = BTRLoginFailedDescr

        l_errorCode = BridgeTraderErrorCodes.AuthenticationFailed
        t_start = Date.UtcNow
        If url Is Nothing Then url = ""
        Log("Login, url:" & url & ",AppName:" & AppName & ",AppPrefix:" & _
            AppPrefix & ",SessionID:" & SessionID & ",UserID:" & UserID & ".", LogLevel.Information, False)
        ' Stats are kept only for remoting sign-ins, so the post-login refresh further down runs
        ' only when they survive this line.
        If Not ConnectToBTRemoting Then m_stats = Nothing
        Me.Dispose(False)
        If String.IsNullOrEmpty(url) Then url = GetSiteURL(AppPrefix)
        ' UserID must not be Nothing here. An empty UserID, as RefreshSession passes, keeps the
        ' previous m_userID.
        If UserID.Length > 0 Then m_userID = UserID

        If Len(url) > 0 Then
            m_siteURL = url
            Try
                ' A thrown exception leaves l_resp as Nothing, which sends control to the failure
                ' branch below.
                l_resp = m_btRemote.Login(UserID, Password, SessionID)
            Catch ex As Exception
                l_resp = Nothing
                Log("Login", ex, LogLevel.Information)
                If ex.Message.ToLower.Contains("internal error") Then
                    l_descr = BTRInternalErrorDescr
                    l_errorCode = BridgeTraderErrorCodes.InternalServerError
                End If
            End Try
            If l_resp IsNot Nothing AndAlso LoadXmlResponseFromBTRemoting(l_resp, AppName, AppPrefix, UserID, SessionID) Then
                Try
                    Log("InitStuff", LogLevel.Information, False)
                    ' A failure here is only logged; sign-in still continues to load tabs and
                    ' report categories.
                    InitStuff()
                Catch ex As Exception
                    Log("InitStuff", ex, LogLevel.Information)
                End Try

                Dim a_start = Date.UtcNow
                Call load_tabs(ConnectToBTRemoting)

                Log("Load Tabs completed: " & Date.UtcNow.Subtract(a_start).TotalMilliseconds & "ms", LogLevel.Information, False)

                Try
                    a_start = Date.UtcNow
                    ' Errors from unloading the report categories are logged and do not fail the
                    ' sign-in.
                    CType(m_reportCategories, CReportCatCol).UnLoad()
                    Log("LoadItems completed: " & Date.UtcNow.Subtract(a_start).TotalMilliseconds & "ms", LogLevel.Information, False)
                Catch ex As Exception
                    Log("CReportCatCol.LoadItems", ex, LogLevel.Information)
                End Try
            Else
                l_failed = True
            End If
        End If

        If m_stats IsNot Nothing Then m_stats.RefreshStatsPostLogin()

        ' On failure the app prefix, name and site URL are cleared before the error is raised,
        ' with the code offset by vbObjectError.
        If l_failed Then
            m_appPrefix = ""
            m_appName = ""
            m_siteURL = ""
            Log("Login failed: " & Date.UtcNow.Subtract(t_start).TotalMilliseconds & "ms", LogLevel.Information, False)
            Err.Raise(vbObjectError + l_errorCode, _
                BTRErrorSource, _
                l_descr)
        End If

        Log("Login completed: " & Date.UtcNow.Subtract(t_start).TotalMilliseconds & "ms", LogLevel.Information, False)
    End Sub

    Friend Function LoadXmlResponseFromBTRemoting(ByVal s As String, _
        ByVal AppName As String, ByVal AppPrefix As String, ByVal UserID As String, ByVal SessionID As String) As Boolean
        Dim l_result As Boolean
        Dim l_xnode As XmlNode
        Dim l_resp As String
        ' An empty reply returns False, the Boolean default, without touching m_xmlResponses.
        If Len(s) <= 0 Then Exit Function

        m_xmlResponses = New XmlDocument
        Try
            m_xmlResponses.LoadXml(s)
            ' And binds tighter than Or, so the reply passes in two cases. The first is a
            ' credential sign-in: UserID set, no SessionID, the reply carries a user key and a
            ' session key longer than 5 characters (e.g. "abcdef"). The second is a reply whose
            ' session key equals a non-empty SessionID. And does not short-circuit, so every
            ' lookup runs.
            If Len(UserID) > 0 And Len(SessionID) = 0 And Len(XmlHelperSimpleGetValue(m_xmlResponses, BTRUserKey)) > 0 And Len(XmlHelperSimpleGetValue(m_xmlResponses, BTRSessionKey)) > 5 Or XmlHelperSimpleGetValue(m_xmlResponses, BTRSessionKey) = SessionID And Len(SessionID) > 0 Then
                If Len(AppPrefix) > 0 Then m_appPrefix = AppPrefix
                If Len(AppName) > 0 Then m_appName = AppName
            Else
                Log("Response not validated", LogLevel.Information, False)
                Exit Function
            End If

            Try
                Log("Storing response", LogLevel.Information, False)

                ' Both payloads are read from the first child of the root, each in its own Try, so
                ' a bad category payload does not stop the tabs being stored.
                l_xnode = m_xmlResponses.DocumentElement.ChildNodes(0)

                l_resp = XmlHelperSimpleGetValue(l_xnode, "TabCategories", "")
                ' The payload arrives HTML-encoded inside the reply and must be decoded before it
                ' is stored.
                l_resp = HttpUtility.HtmlDecode(l_resp)
                StoreReportCategorisationResponse(l_resp)
            Catch ex As Exception
                Log("LoadXmlResponseFromBTRemoting", ex, LogLevel.Information)
            End Try

            Try
                Log("Storing tabs", LogLevel.Information, False)

                l_xnode = m_xmlResponses.DocumentElement.ChildNodes(0)
                l_resp = XmlHelperSimpleGetValue(l_xnode, "Tabs", "")

                l_resp = HttpUtility.HtmlDecode(l_resp)
                StoreTabsResponse(l_resp)
            Catch ex As Exception
                Log("LoadXmlResponseFromBTRemoting", ex, LogLevel.Information)
            End Try

            ' The result is True once the reply parses and validates, even if storing either
            ' payload failed.
            l_result = True
        Catch ex As Exception
            Log("Invalid response", LogLevel.Information, False)
            Log("LoadXmlResponseFromBTRemoting", ex, LogLevel.Information)
        End Try

        Return l_result
    End Function

    Private Sub InitStuff()
        ' A fresh collection is built on each call, which discards any categories loaded under the
        ' previous reply or locale.
        m_reportCategories = New CReportCatCol
        CType(m_reportCategories, CReportCatCol).lzInit(Me)
        LocalesXmlAsString("")
    End Sub

    Private Sub Logout() Implements IBridgeTrader.Logout
        Log("Logout", LogLevel.Information, False)
        Me.Dispose(True)
    End Sub

    ''' <summary>
    ''' Logoff errors are ignored; Dispose(True) releases local state whether or not the server
    ''' call succeeds.
    ''' </summary>
    Private Sub IBridgeTrader_Logout()
        ' And does not short-circuit, so SiteURL is read even with no reply. Logoff is attempted
        ' only with both a reply and a URL, and any exception from it is discarded.
        If m_xmlResponses IsNot Nothing And Len(Me.SiteURL) > 0 Then
            Try
                m_btRemote.Logoff()
            Catch ex As Exception
            End Try
        End If
    End Sub

    Friend ReadOnly Property Stats() As CFXBStats
        Get
            Return m_stats
        End Get
    End Property


    Private Function MinimumAppVersion(appType As BridgeTraderAppVersionType) As String Implements IBridgeTrader.MinimumAppVersion
        Try
            Return RemotingClient.Configuration.GetConfigurationString(Me.UserID, Nothing, BTRConfigDLL, "MinimumAppVersion", "0.0.0.0")
        Catch ex As Exception
        End Try
        Return ""
    End Function


    Private Sub RefreshSession() Implements IBridgeTrader.RefreshSession
        ' The user ID and password are empty, so the reply must pass validation through the
        ' session-ID match.
        Li(Me.SiteURL, AppName, Me.AppPrefix, Me.SessionID, "", "", m_connectToBTRemoting)
    End Sub

    Private Sub SetLocale(ByVal Language As String, ByVal Country As String) Implements IBridgeTrader.SetLocale
        ' Nothing is rebuilt unless the language or country actually changes, and report
        ' categories reload only after a reply exists.
        If m_selLocale.Country <> Country Or m_selLocale.Language <> Language Then
            m_selLocale.Country = Country
            m_selLocale.Language = Language
            If m_xmlResponses IsNot Nothing Then
                InitStuff()
                CType(m_reportCategories, CReportCatCol).UnLoad()
            End If
        End If
    End Sub

    Private Function TabURL(ByVal tab_id As Integer) As String Implements IBridgeTrader.TabURL
        Dim l_result As String
        l_result = ""
        Try
            Dim l_xnode As XmlNode
            Dim s As String

            ' The tab is found by its id attribute, and its relative URL is appended to SiteURL.
            ' For example, SiteURL "A/" and value "t.aspx" give "A/t.aspx". A missing tab or empty
            ' value yields "".
            l_xnode = GetNodeFromAttribute(m_xmlTabs, BTRTabID, CStr(tab_id))
            s = XmlHelperSimpleGetValue(l_xnode, BTRTabUrl, "")
            If Len(s) > 0 Then
                l_result = Me.SiteURL & s
            End If
        Catch ex As Exception
            l_result = ""
        End Try
        Return l_result
    End Function

    ''' <summary>
    ''' The session's tabs, id and name, in the order the tab list gives them; empty before sign-in.
    ''' </summary>
    Private Function TabNames() As Dictionary(Of Integer, String) Implements IBridgeTrader.TabNames
        Dim l_result As New Dictionary(Of Integer, String)
        Dim l_id As Integer
        If m_xmlTabs Is Nothing Then Return l_result
        ' Every element carrying the id attribute counts. Ids that do not parse as integers are
        ' skipped, and a repeated id keeps the name of its last element.
        For Each l_xnode As XmlNode In m_xmlTabs.SelectNodes("//*[@" & BTRTabID & "]")
            If Integer.TryParse(l_xnode.Attributes(BTRTabID).Value, l_id) Then l_result(l_id) = XmlHelperSimpleGetValue(l_xnode, BTRTabName, "")
        Next
        Return l_result
    End Function
End Class
