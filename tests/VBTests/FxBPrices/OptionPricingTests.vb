Imports BridgeTraderInterfaces
Imports FxBPrices
Imports FxBPricesInterfaces
Imports Xunit

''' <summary>
''' Each test gets a fresh instance, so the constructor builds a new CCompanyPrices every time.
''' Tests that re-import or change settings therefore don't affect one another. Quote fixes every
''' market input, so premiums and greeks depend only on the constants below.
''' </summary>
Public Class OptionPricingTests
    ''' <summary>
    ''' The remote needs EURUSD defined with a long name before the company prices can import its
    ''' spot and settings.
    ''' </summary>
    Private Const SymbolsXml As String = "<Symbols><Symbol><ID>1</ID><Symbol>EURUSD</Symbol><SymbolLongName>EUR/USD</SymbolLongName><FSMultiplier>1</FSMultiplier></Symbol></Symbols>"
    ' The company prices as the prices service sends them: the spot and one settings model with a 3-month tenor.
    Private Const PricesXml As String = "<CompanyPrices><Price Symbol=""EURUSD"" Bid=""1.0999"" Offer=""1.1001""/>" &
        "<CompanySettings><SettingsModel Symbol=""EURUSD""><PricesSettingsEntry ExpirationDate=""2027-03-22T00:00:00"" EntryDate=""2026-12-22T00:00:00"" " &
        "VolatilityPercent=""0.1"" MinimumSpread=""0.0004"" SvtModel=""0"" Enabled=""1""><PS Tenor=""3M""/></PricesSettingsEntry></SettingsModel></CompanySettings></CompanyPrices>"
    ''' <summary>
    ''' Expiry is 90 days after ValueDate's date, but ValueDate is at 10:00, so the span is 89.5833
    ''' days. As a year fraction that is t = 89.5833 / 365 ≈ 0.24543.
    ''' </summary>
    Private Shared ReadOnly ValueDate As Date = #12/22/2026 10:00:00 AM#
    Private Shared ReadOnly Expiry As Date = #3/22/2027#
    ''' <summary>
    ''' The strike equals the spot of 1.1, so the default quotes are at the money on spot.
    ''' </summary>
    Private Const Rd As Double = 0.02, Rf As Double = 0.01, Strike As Double = 1.1

    Private ReadOnly _prices As ICompanyPrices

    ''' <summary>
    ''' The calendar reads its data from the temp directory. Importing PricesXml gives _prices a
    ''' spot and a 3M settings entry, which the status, tenor and diff tests read.
    ''' </summary>
    Public Sub New()
        Dim remote As IFxBPricesRemote2 = New FxBPricesTestRemote(New CFXCalendar(False, IO.Path.GetTempPath()), SymbolsXml)
        _prices = New CCompanyPrices(remote)
        _prices.ImportXml(PricesXml)
    End Sub

    ''' <summary>
    ''' The forward is derived from spot and the two rates by covered interest parity, with days
    ''' counted over 365. With spot 1.1: 1.1 × exp(0.01 × 0.24543) ≈ 1.10270. Tests that shift the
    ''' spot get a forward that stays consistent with it.
    ''' </summary>
    Private Function Quote(type As fxbOptionType, vol As Double, Optional spot As Double = 1.1) As IOptionQuote
        Dim q As New COptionQuote(_prices, Nothing)
        q.OverrideDateOfOption = ValueDate
        q.ExpirationDate = Expiry
        q.OptionType = type
        q.StrikePrice = Strike
        q.OverrideVolatility = vol
        q.OverrideDomesticInterest = Rd
        q.OverrideForeignInterest = Rf
        q.OverrideUnderlyingValue = spot
        q.OverrideForwardRate = spot * Math.Exp((Rd - Rf) * Expiry.Subtract(ValueDate).TotalDays / 365)
        ' This is far larger than any settings age, so the age of the imported settings never
        ' stops the quote from pricing.
        q.OverrideMaxTradeableSettingsAgeMilliseconds = 1.0E+15
        Return q
    End Function

    <Fact>
    Public Sub CallAndPutKeepParityAndTheSpreadOfTheSettings()
        Dim c As IOptionQuote = Quote(fxbOptionType.Call, 0.1), p As IOptionQuote = Quote(fxbOptionType.Put, 0.1)
        Dim callMid As Double = c.PriceDataUnrounded(PriceValueTypes.Mid), putMid As Double = p.PriceDataUnrounded(PriceValueTypes.Mid)
        Dim t As Double = Expiry.Subtract(ValueDate).TotalDays / 365
        ' An at-the-money call should cost roughly 0.4 × 1.1 × 0.1 × √0.24543 ≈ 0.0218. That lies
        ' well inside this range.
        Assert.InRange(callMid, 0.005, 0.05)
        ' Put-call parity: C − P = S·e^(−rf·t) − K·e^(−rd·t) = 1.097304 − 1.094613 ≈ 0.002691. It
        ' is checked to 9 decimals.
        Assert.Equal(1.1 * Math.Exp(-Rf * t) - Strike * Math.Exp(-Rd * t), callMid - putMid, 9)
        ' Bid and ask sit around the premium at least the settings' minimum spread apart.
        Assert.True(c.PriceDataUnrounded(PriceValueTypes.Ask) - c.PriceDataUnrounded(PriceValueTypes.Bid) >= 0.0004 - 0.0000000001)
        Assert.Equal(PriceDataStatus.Active, c.Status())
    End Sub

    <Fact>
    Public Sub DeltaIsTheSlopeOfThePremiumInTheSpot()
        ' The step is one ten-thousandth of the spot. The central difference below has error of
        ' order h², well under the 3-decimal tolerance.
        Dim h As Double = 0.0001
        Dim slope As Double = (Quote(fxbOptionType.Call, 0.1, 1.1 + h).PriceDataUnrounded(PriceValueTypes.Mid) - Quote(fxbOptionType.Call, 0.1, 1.1 - h).PriceDataUnrounded(PriceValueTypes.Mid)) / (2 * h)
        Assert.Equal(slope, Quote(fxbOptionType.Call, 0.1).GreekDataRaw(GreekValueTypes.Delta), 3)
    End Sub

    <Fact>
    Public Sub ImpliedVolatilityComesBackFromThePremium()
        Dim premium As Double = Quote(fxbOptionType.Put, 0.123).PriceDataUnrounded(PriceValueTypes.Mid)
        ' This is a bisection on volatility. It works because a put's premium rises with
        ' volatility, so a premium below the target means the volatility is too low.
        Dim low As Double = 0.01, high As Double = 1
        ' Forty halvings shrink the bracket of 0.99 to about 9E-13, far tighter than the 5-decimal
        ' check.
        For i = 1 To 40
            Dim mid As Double = (low + high) / 2
            If Quote(fxbOptionType.Put, mid).PriceDataUnrounded(PriceValueTypes.Mid) < premium Then low = mid Else high = mid
        Next
        Assert.Equal(0.123, (low + high) / 2, 5)
    End Sub

    <Fact>
    Public Sub GammaIsTheSlopeOfTheDeltaInTheSpot()
        Dim h As Double = 0.0001
        Dim slope As Double = (Quote(fxbOptionType.Call, 0.1, 1.1 + h).GreekDataRaw(GreekValueTypes.Delta) - Quote(fxbOptionType.Call, 0.1, 1.1 - h).GreekDataRaw(GreekValueTypes.Delta)) / (2 * h)
        ' Gamma is given for a move of 100 pips.
        Dim perMove As Double = CType(_prices.Symbol, CSymbol).GetPipSize(False) * 100
        ' The comparison is a ratio within 0.1%, not an absolute tolerance. Gamma expressed per
        ' move is then compared with the numerical slope of delta scaled to the same move.
        Assert.InRange(Quote(fxbOptionType.Call, 0.1).GreekDataRaw(GreekValueTypes.Gamma) / (slope * perMove), 0.999, 1.001)
    End Sub

    <Fact>
    Public Sub ConfiguredTenorsKeepTheTenorNamesOfTheSettings()
        ' A fixed-expiry tenor expiring the day 3M does stays beside it, with its own settings.
        _prices.ImportXml(PricesXml.Replace("</SettingsModel>", "<PricesSettingsEntry ExpirationDate=""2027-03-22T00:00:00"" EntryDate=""2026-12-22T00:00:00"" " &
            "VolatilityPercent=""0.12"" SvtModel=""0"" Enabled=""1""><PS Tenor=""3MF""/></PricesSettingsEntry></SettingsModel>"))
        ' Both entries share the 3M expiry date, and each remains listed under its own tenor name.
        ' Listing order is 3M first, then the 3MF entry added after it.
        Dim tenors As String() = _prices.ConfiguredTenors.Cast(Of IPricesSettings)().Select(Function(s) s.Tenor).ToArray()
        Assert.Equal({"3M", "3MF"}, tenors)
        Assert.Equal(Expiry, _prices.Settings.PricesSettings(tenors(0), ValueDate).ExpirationDate)
        ' The volatilities come back per tenor name: 0.1 for 3M and 0.12 for 3MF. Neither entry
        ' overwrote the other.
        Assert.Equal({0.1, 0.12}, tenors.Select(Function(t) _prices.Settings.PricesSettings(t, ValueDate).SettingsData(SettingValueTypes.VolatilityPercent)))
    End Sub

    <Fact>
    Public Sub AFixedExpiryTenorTheSettingsDoNotNameIsLookedUpByItsDate()
        ' The tools ask for "1MF" (OptionQuoteHelper.GetATMStrike): with no entry of that name the calendar dates it a month on.
        Assert.Equal(#1/22/2027#, _prices.Settings.PricesSettings("1MF", ValueDate).ExpirationDate.Date)
    End Sub

    <Fact>
    Public Sub AnExpiryBetweenTwoTenorsPricesWithVolatilityAndRatesBetweenTheirs()
        ' The bridge's configuration gives option prices from settings model 0 (feed 0) alone.
        Dim link As IBridgeTrader = Fake.Of(Of IBridgeTrader)(Function(name, a) If(name = "get_UserID", "1001", If(name = "LiquidityProviders", New Hashtable(),
            If(name = "GetConfigurationArrayList", New ArrayList(If(CStr(a(2)) = "MarketPrices", {"0"}, New String() {})), If(name.StartsWith("GetConfiguration"), a(4), Nothing)))))
        ' The fake link returns "1001" as user ID and an empty Hashtable for the liquidity
        ' providers. For "MarketPrices" it lists only settings model 0; other configuration lists
        ' are empty. Other GetConfiguration calls return their fifth argument.
        Dim prices As ICompanyPrices = New CCompanyPrices(New FxBPricesTestRemote(New CFXCalendar(False, IO.Path.GetTempPath()), SymbolsXml, link))
        ' The invariant culture keeps the decimal point in the volatilities and rates, whatever
        ' the current culture is.
        Dim entry = Function(expiry As String, tenor As String, vol As Double, rd As Double, rf As Double) String.Format(System.Globalization.CultureInfo.InvariantCulture,
            "<PricesSettingsEntry ExpirationDate=""{0}T00:00:00"" EntryDate=""2026-12-22T00:00:00"" VolatilityPercent=""{2}"" DOM_INTEREST=""{3}"" FOR_INTEREST=""{4}"" " &
            "MinimumSpread=""0.0004"" SvtModel=""0"" Enabled=""1""><PS Tenor=""{1}""/></PricesSettingsEntry>", expiry, tenor, vol, rd, rf)
        ' 1M expires on 2027-01-22 with vol 0.08 and rates 0.02/0.01. 3M expires on 2027-03-22
        ' with vol 0.12 and rates 0.04/0.03.
        prices.ImportXml("<CompanyPrices><Price Symbol=""EURUSD"" Bid=""1.0999"" Offer=""1.1001""/><CompanySettings><SettingsModel Symbol=""EURUSD"">" &
            entry("2027-01-22", "1M", 0.08, 0.02, 0.01) & entry("2027-03-22", "3M", 0.12, 0.04, 0.03) & "</SettingsModel></CompanySettings></CompanyPrices>")
        Dim q As IOptionQuote = New COptionQuote(prices, Nothing)
        ' 22 Feb lies 31 days after the 1M expiry and 28 days before the 3M expiry. The ranges
        ' below exclude both endpoints by 0.001, so the values must lie strictly between the two
        ' tenors' values.
        q.ExpirationDate = #2/22/2027#
        q.OptionType = fxbOptionType.Call
        q.StrikePrice = Strike
        Assert.Equal(PriceDataStatus.Active, q.Status())
        Assert.InRange(q.OptionCalcData(OptionCalcValueTypes.Volatility), 0.081, 0.119)
        Dim rates As COptionQuote.InterestRates = CType(q, COptionQuote).IRUsed(PriceValueTypes.Mid)
        Assert.InRange(rates.Domestic, 0.021, 0.039)
        Assert.InRange(rates.Foreign, 0.011, 0.029)
    End Sub

    <Fact>
    Public Sub CrossedBidAndAskVolatilitiesAreSpreadAroundTheirMiddle()
        ' Feed 1 (EUR/USD) quotes bids on settings model 1 and offers on model 2; the skew comes from model 0.
        Dim link As IBridgeTrader = Fake.Of(Of IBridgeTrader)(Function(name, a) If(name = "get_UserID", "1001", If(name = "LiquidityProviders", New Hashtable(),
            If(name = "GetConfigurationArrayList", New ArrayList(If(CStr(a(2)) = "MarketPrices", {"1"}, New String() {})), If(name.StartsWith("GetConfiguration"), a(4), Nothing)))))
        Dim prices As ICompanyPrices = New CCompanyPrices(New FxBPricesTestRemote(New CFXCalendar(False, IO.Path.GetTempPath()), SymbolsXml, link))
        ' All three models share the 3M entry. Only model 0 carries BaseStrike and
        ' DeltaVolatility, so only model 0 adds a skew.
        Dim model = Function(number As Integer, skew As String) String.Format("<SettingsModel Symbol=""EURUSD""><PricesSettingsEntry ExpirationDate=""2027-03-22T00:00:00"" EntryDate=""2026-12-22T00:00:00"" " &
            "VolatilityPercent=""0.1"" DOM_INTEREST=""0.02"" FOR_INTEREST=""0.01"" {1}SvtModel=""{0}"" Enabled=""1""><PS Tenor=""3M""/></PricesSettingsEntry></SettingsModel>", number, skew)
        prices.ImportXml("<CompanyPrices><Price Symbol=""EURUSD"" Bid=""1.0999"" Offer=""1.1001""/><CompanySettings>" &
            model(0, "BaseStrike=""1"" DeltaVolatility=""0.5"" ") & model(1, "") & model(2, "") & "</CompanySettings></CompanyPrices>")
        ' A 25-delta put solves its strike from each side's spot; under the put skew the bid's lower strike has the higher vol, so bid and ask vols cross by about 0.0001.
        Dim q As New COptionQuote(prices, Nothing)
        q.ExpirationDate = Expiry
        ' The quote is specified by delta instead of a strike, so the strike must be solved for
        ' each side.
        q.Delta = -0.25
        Assert.Equal(PriceDataStatus.Active, CType(q, IOptionQuote).Status())
        ' Crossed vols are replaced by trader vols 0.0073 apart around their middle.
        Assert.Equal(0.0073, q.VolatilityUsed(PriceValueTypes.Ask) - q.VolatilityUsed(PriceValueTypes.Bid), 9)
    End Sub

    <Fact>
    Public Sub ATenorExpiryWithNoSettingsHasAMidnightCutTime()
        ' Nothing is imported here, so no settings entry exists for the 3M tenor.
        Dim q As IOptionQuote = New COptionQuote(New CCompanyPrices(New FxBPricesTestRemote(New CFXCalendar(False, IO.Path.GetTempPath()), SymbolsXml)), Nothing)
        q.ExpirationTenor = "3M"
        Assert.Equal(TimeSpan.Zero, q.CutTime)
    End Sub

    <Fact>
    Public Sub ARangeOfOneStrikeGivesTheExpiryOfItsQuote()
        ' A range for one strike, priced at ValueDate. The assertion checks that the expiry set on
        ' the range is read back unchanged.
        Dim range As IOptionQuoteRange = New COptionQuoteRange(_prices, ValueDate)
        range.Strikes = {Strike}
        range.ExpirationDate = Expiry
        Assert.Equal(Expiry, range.ExpirationDate)
    End Sub

    <Fact>
    Public Sub ADiffExportLeavesADayAdjustmentOfMinusOneAsItWas()
        ' The export raises a day adjustment by one while it builds the diff, then lowers it again.
        Dim settings As IPricesSettings = _prices.Settings.PricesSettings("3M", ValueDate)
        ' The diff export must restore this value after changing it.
        settings.SettingsData(SettingValueTypes.OptionExpirationDayAdjustment) = -1
        ' Among the quoted values in PricesXml, only the VolatilityPercent attribute ends in 0.1
        ' followed by a quote mark. This re-import therefore changes only the volatility, to 0.12.
        _prices.ImportXml(PricesXml.Replace("0.1""", "0.12"""))
        settings.ExportXmlDiff(_prices.Settings.PricesSettings("3M", ValueDate))
        Assert.Equal(-1.0, settings.SettingsData(SettingValueTypes.OptionExpirationDayAdjustment))
    End Sub

    <Fact>
    Public Sub CompanyPricesImportPassesOverEmptyTextAndALeadingXmlDeclaration()
        ' Empty text must be passed over without an exception and without clearing the imported
        ' settings.
        _prices.ImportXml("")
        _prices.ImportXml("<?xml version=""1.0"" encoding=""utf-8""?>" & PricesXml.Replace("0.1""", "0.12"""))
        Assert.Equal(0.12, _prices.Settings.PricesSettings("3M", ValueDate).SettingsData(SettingValueTypes.VolatilityPercent))
    End Sub
End Class
