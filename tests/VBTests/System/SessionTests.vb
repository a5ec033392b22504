Imports Xunit
Imports BridgeTraderInterfaces
Imports FxBPrices

''' <summary>The login response of the site read into CBridgeTrader's session properties.</summary>
Public Class SessionTests
    Friend Const LoginXml As String = "<BTResponse><login><UserKey>1001</UserKey><SessionKey>S-0123456789</SessionKey>" &
        "<BaseCurrency>USD</BaseCurrency><CompanyID>7</CompanyID><PersonType>1</PersonType><TraderType>1</TraderType>" &
        "<TradeCash>1</TradeCash><TradeOptions>1</TradeOptions><TradeForOthers>1</TradeForOthers><CashRoundingLength>2</CashRoundingLength>" &
        "<PricingServer>127.0.0.1:9101</PricingServer><DirectRatesKey>k1</DirectRatesKey><Tabs>&lt;tabs/&gt;</Tabs></login></BTResponse>"

    ''' <summary>A session signed in with LoginXml (the site's reply), without a server.</summary>
    Friend Shared Function SignedIn(calendar As CFXCalendar) As CBridgeTrader
        Dim bt As New CBridgeTrader(calendar)
        Assert.True(bt.LoadXmlResponseFromBTRemoting(LoginXml, "ProTrader", "", "1001", ""))
        Return bt
    End Function

    <Fact>
    Public Sub LoginResponseGivesSessionProperties()
        Using calendar As New CFXCalendar(False, IO.Path.GetTempPath())
            Dim bt As IBridgeTrader = SignedIn(calendar)
            Assert.Equal("USD", bt.BaseCurrency)
            Assert.Equal(7, bt.CompanyID)
            Assert.Equal("1001", bt.UserID)
            Assert.Equal("S-0123456789", bt.SessionID)
            Assert.True(bt.CanTradeCash)
            Assert.False(bt.CanTradeOptions)
            Assert.False(bt.CanTradeForOthers)
            Assert.Equal({"127.0.0.1:9101"}, bt.PricingServers)
            Assert.Equal("tcp://127.0.0.1:9101/scripts/fxb/k1/fxbprices", DirectCast(bt, CBridgeTrader).getPricingServers()(0).ToString())
        End Using
    End Sub

    <Fact>
    Public Sub ResponseWithoutValidSessionKeyIsRefused()
        Using calendar As New CFXCalendar(False, IO.Path.GetTempPath())
            Dim bt As New CBridgeTrader(calendar)
            Assert.False(bt.LoadXmlResponseFromBTRemoting(LoginXml.Replace("S-0123456789", "S-1"), "ProTrader", "", "1001", ""))
            Assert.True(bt.LoadXmlResponseFromBTRemoting(LoginXml, "ProTrader", "", "", "S-0123456789"))
        End Using
    End Sub

    ''' <summary>
    ''' Sign-in outside a Debug build: PTApplication.Login signs in under the program's name, "ProTrader", whose site the
    ''' program's config file gives (appSettings). Under xunit with -appdomains denied the process's config file is the
    ''' runner's (xunit.console.exe.config); the setting is put into its appSettings for this test, pointing at its own
    ''' stand-in. Mono keeps them in one writable collection once System.Web's configuration is in place, as the
    ''' sign-in's HttpUtility puts it (before, each read is a read-only copy of the file's).
    ''' </summary>
    <Fact>
    Public Sub SignInUnderTheProgramsNameReachesTheSiteOfTheConfigFile()
        Web.HttpUtility.HtmlDecode("&amp;")
        Using server As New ServerStandIn, calendar As New CFXCalendar(False, IO.Path.GetTempPath())
            Configuration.ConfigurationManager.AppSettings.Set("ProTrader", server.SiteUrl)
            Dim bt As IBridgeTrader = New CBridgeTrader(calendar)
            Try
                bt.Login("ProTrader", "customer", "customer1")
                Assert.Equal("1001", bt.UserID)
            Finally
                Configuration.ConfigurationManager.AppSettings.Remove("ProTrader")
                bt.Logout()
            End Try
        End Using
    End Sub
End Class
