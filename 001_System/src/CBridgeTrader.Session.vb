Imports System.Xml
Imports BridgeTraderInterfaces
Imports ElsymLogger

<Assembly: Runtime.CompilerServices.InternalsVisibleTo("VBTests")>

Partial Public Class CBridgeTrader

    Private Const _MyClassName As String = "CBridgeTrader"

    Friend Sub Log(ByVal message As String, ByVal level As LogLevel, ByVal forceWrite As Boolean)
        LogState(message, level, forceWrite)
    End Sub

    Friend Sub Log(ByVal message As String, ByVal ex As Exception, ByVal level As LogLevel)
        LogException(message, ex, level)
    End Sub

    Friend Sub LogMessage(ByVal message As String, ByVal level As LogLevel, ByVal forceWrite As Boolean)
        LogState(message, level, forceWrite)
    End Sub

    Friend Sub WriteLog(ByVal message As String, ByVal level As LogLevel, ByVal forceWrite As Boolean)
        LogState(message, level, forceWrite)
    End Sub

    Friend Sub LogError(ByVal message As String, ByVal ex As Exception, ByVal level As LogLevel)
        LogException(message, ex, level)
    End Sub

    Friend Sub WriteToLog(ByVal message As String, ByVal ex As Exception, ByVal level As LogLevel)
        LogException(message, ex, level)
    End Sub

    Friend Sub LogLine(ByVal message As String, ByVal ex As Exception, ByVal level As LogLevel)
        LogException(message, ex, level)
    End Sub

    Private Function GetComponentAssembly() As Reflection.Assembly
        Return GetType(CBridgeTrader).Assembly
    End Function

    ''' <summary>
    ''' The site is the application prefix when that is an absolute address, else the site that the
    ''' program's config file gives that prefix (appSettings, key: the prefix, value: the site's
    ''' address); with neither there is no site and Li attempts no sign-in.
    ''' </summary>
    Private Function GetSiteURL(ByVal appPrefix As String) As String
        If Uri.IsWellFormedUriString(appPrefix, UriKind.Absolute) Then Return appPrefix.TrimEnd("/"c)
        Dim site As String = Global.System.Configuration.ConfigurationManager.AppSettings(appPrefix)
        If Uri.IsWellFormedUriString(site, UriKind.Absolute) Then Return site.TrimEnd("/"c)
        Return ""
    End Function

    Private Sub StoreTabsResponse(ByVal s As String)
        Dim doc As New XmlDocument
        doc.LoadXml(s)
        m_xmlTabs = doc
    End Sub

    Private Sub StoreReportCategorisationResponse(ByVal s As String)
        If Len(s) > 0 Then LoadUserPreferences(s)
    End Sub

    Private Sub load_tabs(ByVal connectToBTRemoting As Boolean)
        m_connectToBTRemoting = connectToBTRemoting
        If m_xmlTabs Is Nothing Then StoreTabsResponse(m_BTConnector.TabPrivs())
        ConnectRemoting(connectToBTRemoting)
    End Sub

    ''' <summary>
    ''' Forgets the signed-in session: the login response, the tabs and the cached symbols.
    ''' </summary>
    Private Sub ResetSession(ByVal keepStats As Boolean)
        m_xmlResponses = Nothing
        m_xmlTabs = Nothing
        m_Symbols = Nothing
    End Sub

    Private Sub OnDaysReloaded()
        UpdateCalendar()
    End Sub

    Private Sub ExecuteLocal(ByVal orders As IOrders)
        m_BTConnector.ExecuteOrders(orders)
    End Sub

    ''' <summary>
    ''' Runs a position report for the user: "POSIT" (open positions) or "POSSTMT" (closed and
    ''' cancelled positions) in XML.
    ''' </summary>
    Friend Function Download(ByVal reportName As String, ByVal userID As String, ByVal reportDate As DateTime, ByVal coverage As BridgeTraderReportCoverages) As String
        Return RunReport(reportName, userID, reportDate, coverage)
    End Function

    ''' <summary>
    ''' The tenors configured for an asset and tenor type, from the "TENORS" settings.
    ''' </summary>
    Private Function GetConfiguredTenors(ByVal assetType As Global.Data.BridgeTrader.CSymbol.AssetTypeEnum, ByVal tenorType As Global.Data.BridgeTrader.CSymbol.TenorTypeEnum) As ArrayList Implements IBridgeTrader.GetConfiguredTenors
        Return RemotingClient.Configuration().GetConfigurationArrayList(CompanyID, Nothing, "TENORS", assetType.ToString() & "_" & tenorType.ToString(), "")
    End Function

    Friend Function GetCurrencyDecimals(ByVal currency As String) As Integer
        Return CashRoundingLength
    End Function
End Class

''' <summary>
''' Keys of CBridgeTrader's per-session cache.
''' </summary>
Friend Enum CacheKeys
    Symbols
End Enum
