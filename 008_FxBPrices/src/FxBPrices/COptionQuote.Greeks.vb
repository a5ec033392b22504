' Computes option volatility and Greek values for an option quote by combining feed selection,
' smile-curve volatility models and the account caches for bid and ask. UseSettingsFeeds supplies
' an ordered list of feed ids, and firstFeedInfo walks that list to find the first feed with a
' settings model. ResolveVolatilityCache reads the ATM volatility, clamps both rates into the
' strike range, picks one of two curve formulas, and caps the result at a multiple of ATM.
' ComputeGreek reads one cache side (raw) or averages both sides (adjusted), then passes the
' inputs to a pricing routine chosen by Greek type; GreekData rounds that result.
Imports FxBPricesInterfaces

Namespace FxBPrices
Partial Public Class COptionQuote
    Implements IOptionQuote, IDisposable

    ''' <summary>
    ''' Returns the first feed whose BidPrice entry indexes a non-Nothing settings model. Lookups
    ''' that throw are swallowed, so that feed is skipped. If no feed matches, the last feed
    ''' examined is returned, or Nothing when the list is empty.
    ''' </summary>
    Private ReadOnly Property firstFeedInfo() As OptionFeedInfo
        Get
            Dim bottomFeed As Integer
            Dim ctr As Integer
            Dim useKey As Integer
            Dim feedsUsed As List(Of Integer) = UseSettingsFeeds
            Dim dblValue As OptionFeedInfo

            dblValue = Nothing
            bottomFeed = feedsUsed.Count - 1
            ctr = 0
            Do While ctr <= bottomFeed
                useKey = -1
                useKey = feedsUsed(ctr)
                dblValue = _companyPrices2.SettingsFeeds(useKey)
                Dim idx = dblValue(PriceValueTypes.BidPrice)
                Try
                    If _companyPrices.SettingsModels(idx) IsNot Nothing Then
                        Exit Do
                    End If
                Catch ex As Exception
                    ' drop through
                End Try
                ctr += 1
            Loop

            Return dblValue
        End Get
    End Property

    Private ReadOnly Property UseSettingsFeeds() As List(Of Integer)
        Get
            ' A parsed feed-settings cache takes priority over the best-feeds list. The result is
            ' never Nothing, so callers can loop over it without a null check.
            Dim feeds As List(Of Integer) = Nothing

            If _feedSettingsCache IsNot Nothing Then
                feeds = _companyPrices2.ParseFeedIds2(_feedSettingsCache)
            ElseIf _companyPrices2 IsNot Nothing Then
                feeds = _companyPrices2.BestSettingsFeedsList
            End If

            If feeds Is Nothing Then
                feeds = New List(Of Integer)
            End If

            Return feeds
        End Get
    End Property

    ''' <summary>
    ''' With OverrideVolatility set, all lookups are skipped: the override is returned with the
    ''' unclamped rates and Success status. Otherwise the status is Failed with zero vol when ATM
    ''' volatility is not positive. It is OutOfRange when a non-cross rate was clamped or vol hit
    ''' the cap, and Failed with Tolerance vol when the curve gives a non-positive or NaN value.
    ''' </summary>
    Private Function ResolveVolatilityCache(ByRef modelSettings As IPricesSettings, ByVal feedTyp As FeedTypes, ByVal srcFeedRate As Double, ByVal crossRate As Double, ByVal isCross As Boolean) As volStatusCache
        Dim srcStrike As Double
        Dim trgStrike As Double
        Dim maxVol As Double
        Dim workVol As Double
        Dim Minimum As Double
        Dim Maximum As Double
        Dim vol As Double
        Dim volLimit As Double
        Dim status As genericStatus = genericStatus.Success
        Dim dataFound As Boolean

        If OverrideVolatility Is Nothing Then
            workVol = modelSettings.SettingsData(SettingValueTypes.VolatilityPercent)
            ' Written as Not (x > 0) so that NaN also counts as unavailable.
            If Not (workVol > 0) Then
                GoTo VolUnavailable
            End If
        Else
            GoTo volAvailable
        End If

        Minimum = modelSettings.MinimumStrike(feedTyp)
        Maximum = modelSettings.MaximumStrike(feedTyp)

        ' added 4/2/2009 ability to limit maximums to some multiple of the ATM volatility
        Try
            ' Cap example: ATM 10 with a multiple of 3 gives a limit of 30, so a curve value of 35
            ' is returned as 30 with OutOfRange. If the multiple is Double.MaxValue or reading it
            ' throws, there is no cap.
            maxVol = _companyPrices2.MaxVolatilityMultipleOfAtm
            If maxVol >= Double.MaxValue Then
                volLimit = Double.MaxValue
            Else
                volLimit = workVol * maxVol
            End If
        Catch ex As Exception
            ' drop through 
            volLimit = Double.MaxValue
        End Try

        dataFound = False
        srcStrike = ClampValue(Minimum, Maximum, srcFeedRate)
        trgStrike = ClampValue(Minimum, Maximum, crossRate)

        ' Any difference between a ClampValue result and its input rate marks the data as out of
        ' range. For cross quotes this mark is ignored.
        If srcStrike <> srcFeedRate Then
            dataFound = True
        End If
        If trgStrike <> crossRate Then
            dataFound = True
        End If

        If Not isCross Then
            If dataFound Then
                status = genericStatus.OutOfRange
            End If
        End If

        ' Feed types from asDailyPAIRRate through asIMMRate use the log-ratio polynomial, with the
        ' clamped cross rate as its base strike. All other types use the moneyness skew.
        Select Case feedTyp
            Case FeedTypes.asDailyPAIRRate To FeedTypes.asIMMRate
                vol = ComputeSettingsPolynomial(srcStrike, feedTyp, modelSettings, trgStrike)
            Case Else
                vol = ComputeSkewAdjustedVol(srcStrike, trgStrike)
        End Select

        ' This Failed status replaces any OutOfRange set earlier, and the volatility cap is not
        ' applied.
        If vol <= 0 Or Double.IsNaN(vol) Then
            vol = modSharedFunctions.Tolerance
            status = genericStatus.Failed
            GoTo FinishUp
        End If

        If vol > volLimit Then
            vol = volLimit
            status = genericStatus.OutOfRange
        End If

        GoTo FinishUp

VolUnavailable:
        vol = 0#
        status = genericStatus.Failed
        GoTo FinishUp

volAvailable:
        vol = CDbl(OverrideVolatility)
        srcStrike = srcFeedRate
        trgStrike = crossRate

FinishUp:
        Return volStatusCache.CreateCache(vol, vol, status, srcStrike, trgStrike)

    End Function

    ''' <summary>
    ''' Uses the cached model-0 settings. With m = r/x - 1, below the threshold BaseStrike*x the
    ''' result is vc+adj - dv*m + kc*m^2. Otherwise it is vc+adj + kc1*m + d1*m^2. Example: r=1.10,
    ''' x=1.00, BaseStrike=1, vc=10, adj=0, kc1=2, d1=5 gives m=0.1 and 10+0.2+0.05=10.25.
    ''' </summary>
    Private Function ComputeSkewAdjustedVol(ByVal r As Double, ByVal x As Double) As Double
        Dim lookupAtm As IPricesSettings
        Dim baseVolatility As Double
        Dim dv As Double
        Dim vc As Double
        Dim kc As Double
        Dim kc1 As Double
        Dim d1 As Double
        Dim vol As Double

        lookupAtm = Me.lookupModel0Cache

        baseVolatility = lookupAtm.SettingsData(SettingValueTypes.BaseStrike)
        vc = lookupAtm.SettingsData(SettingValueTypes.VolatilityPercent)
        dv = lookupAtm.SettingsData(SettingValueTypes.DeltaVolatility)
        kc = lookupAtm.SettingsData(SettingValueTypes.VcA1)
        kc1 = lookupAtm.SettingsData(SettingValueTypes.VcA9)
        d1 = lookupAtm.SettingsData(SettingValueTypes.VcB1)

        If r < (baseVolatility * x) Then
            vol = (vc + Me._atmAdjustment) _
                - (dv * ((r / x) - 1)) _
                + kc * ((r / x) - 1) ^ 2
        Else
            vol = (vc + Me._atmAdjustment) _
                + kc1 * ((r / x) - 1) _
                + d1 * (((r / x) - 1) ^ 2)
        End If

        Return vol
    End Function

    Private Function ComputeSettingsPolynomial(ByVal r As Double, ByVal x As FeedTypes, ByVal y As IPricesSettings, ByVal baseStrike As Double) As Double
        Dim transVol As Double
        Dim lnRatio As Double
        Dim k As Integer
        Dim tmp(6) As Double

        ' volatility
        tmp(0) = y.SettingsData(SettingValueTypes.VolatilityPercent)
        tmp(1) = y.SettingsData(SettingValueTypes.DeltaVolatility)
        tmp(2) = y.SettingsData(SettingValueTypes.VcA9)
        tmp(3) = y.SettingsData(SettingValueTypes.VcA1)
        tmp(4) = y.SettingsData(SettingValueTypes.VcB1)

        ' from settings collections
        tmp(5) = y.SettingsData(SettingValueTypes.VcBase)
        tmp(6) = y.SettingsData(SettingValueTypes.BaseStrike)

        ' The ATM term carries the same _atmAdjustment as the skew formula, so both curves shift
        ' together.
        tmp(0) += Me._atmAdjustment
        lnRatio = Math.Log(r / baseStrike)

        Dim pwr As Double

        transVol = tmp(0)
        ' When r equals baseStrike, lnRatio is zero and only the adjusted ATM term is returned.
        If lnRatio <> 0 Then
            For k = 1 To 6 Step 1
                ' Zero coefficients are skipped.
                If tmp(k) <> 0 Then
                    pwr = 0
                    ' Fixing and IMM feeds use separate wings. Coefficients 1-3 apply only when
                    ' lnRatio < 0, using powers 1-3. Coefficients 4-6 apply only when lnRatio > 0,
                    ' using powers 1-3. Example: lnRatio=0.1 and tmp(4)=2 add 2*0.1=0.2. Other
                    ' feed types apply lnRatio^k for all six terms.
                    If (x = FeedTypes.asFixingRate) _
                    Or (x = FeedTypes.asIMMRate) Then
                        If lnRatio < 0 Then
                            If k >= 4 Then
                                pwr = 0
                            Else
                                pwr = lnRatio ^ k
                            End If
                        Else
                            If k >= 4 Then
                                pwr = lnRatio ^ (k - 3)
                            Else
                                pwr = 0
                            End If
                        End If
                    Else
                        pwr = lnRatio ^ k
                    End If
                    transVol += tmp(k) * pwr
                End If
            Next
        End If

        Return transVol
    End Function

    ''' <summary>
    ''' Raw values come from one price side's cache without averaging.
    ''' </summary>
    Private Function GreekDataRaw(ByVal greekType As GreekValueTypes, ByVal priceType As PriceValueTypes) As Double Implements IOptionQuote.GreekDataRaw
        'RAW values retrieve values that need no adjustments
        Return ComputeGreek(greekType, False, priceType)
    End Function

    ''' <summary>
    ''' Without a price type, the adjusted path is used, which averages the bid and ask caches.
    ''' </summary>
    Private Function GreekDataRaw(ByVal greekType As GreekValueTypes) As Double Implements IOptionQuote.GreekDataRaw
        Return ComputeGreek(greekType, True, PriceValueTypes.MidPrice)
    End Function

    Private Function GreekData(ByVal greekType As GreekValueTypes, ByVal priceType As PriceValueTypes) As Double Implements IOptionQuote.GreekData
        ' Rounds the raw value to RoundDecimals. Both GreekData overloads differ from GreekDataRaw
        ' only by this rounding.
        Return modSharedFunctions.RoundToDecimals(GreekDataRaw(greekType, priceType), RoundDecimals)
    End Function

    Private Function GreekData(ByVal greekType As GreekValueTypes) As Double Implements IOptionQuote.GreekData
        Return modSharedFunctions.RoundToDecimals(GreekDataRaw(greekType), RoundDecimals)
    End Function

    ' if rounding occurs when fetching global greeks there are inconsistencies
    ' but these should not come into play
    Private Function ComputeGreek(ByVal greekType As GreekValueTypes, ByVal adjust As Boolean, Optional ByVal priceType As PriceValueTypes = PriceValueTypes.MidPrice) As Double
        Dim rtn As Double
        Dim greekValue As Double
        Dim r As Double
        Dim rf As Double
        Dim ts As Double
        Dim U As Double
        Dim vol As Double
        Dim X As Double
        Dim daysInYear As Integer
        Dim cacheBid As accountOptionDataCache
        Dim cacheAsk As accountOptionDataCache
        Dim askDomestic As Double
        Dim bidDomestic As Double
        Dim volRaw As Double

        ' With no company prices, every Greek, including Strike, is 0.
        If _companyPrices Is Nothing Then
            rtn = 0
            Return rtn
        End If

        If Not IsFeedAvailable(PriceValueTypes.BidPrice) Then
            ' The return value is discarded, so this call matters only for what it does before the
            ' account caches are read below.
            GetRoundedPrice(PriceValueTypes.BidPrice, False, True)
        End If

        r = 0
        rf = 0
        X = 0

        If adjust Then
            'added needs for midquote calculations.....
            cacheBid = GetAccountCache(PriceValueTypes.BidPrice)
            cacheAsk = GetAccountCache(PriceValueTypes.AskPrice)

            ' If either side lacks interest rates, every input stays zero and the Greek is
            ' computed from zeros.
            If cacheBid.interestRates IsNot Nothing AndAlso cacheAsk.interestRates IsNot Nothing Then
                askDomestic = cacheAsk.interestRates.Domestic
                bidDomestic = cacheBid.interestRates.Domestic
                ' Example: bid domestic 2% and ask 3% give r = 2.5%. Time to expiry and days in
                ' year come from the bid side only.
                r = (askDomestic + bidDomestic) / 2
                rf = (cacheAsk.interestRates.Foreign + cacheBid.interestRates.Foreign) / 2
                ts = cacheBid.dte_calculate_value
                U = (cacheBid.underlyingRate + cacheAsk.underlyingRate) / 2
                vol = (cacheBid.volatility.Trader + cacheAsk.volatility.Trader) / 2
                daysInYear = cacheBid.daysToExpire.daysInYear

                ' Without a spot override, the strike is the bid/ask average. With one, X comes
                ' from SolveImpliedVolatility, driven by the averaged raw volatility and the bid
                ' side's time value.
                If Not SpotOverride.HasValue Then
                    X = (cacheBid.Strike + cacheAsk.Strike) / 2
                Else
                    volRaw = (cacheBid.volatility.Raw + cacheAsk.volatility.Raw) / 2
                    X = SolveImpliedVolatility(U, U, cacheBid.daysToExpire, cacheBid.TimeValue, Nothing, Nothing, cacheBid.dte_calculate_value, cacheBid.feedInfoUsed.Type, r, rf, volRaw)
                End If
            End If
        Else
            ' The raw path reads every input from the single cache for the requested price side.
            With GetAccountCache(priceType)
                r = .interestRates.Domestic
                rf = .interestRates.Foreign
                ts = .dte_calculate_value
                U = .underlyingRate
                vol = .volatility.Trader
                X = .Strike
                daysInYear = .daysToExpire.daysInYear
            End With
        End If

        ' Each Greek type passes the same option type and market inputs to its own routine. Strike
        ' returns X directly, and an unmatched type leaves 0.
        Select Case greekType
            Case GreekValueTypes.Delta
                greekValue = ApplySign(CalculateVegaValue(internalOptionType, U, X, ts, vol, r, rf, daysInYear))
            Case GreekValueTypes.Gamma
                greekValue = CalculateDigitalPremium(internalOptionType, U, X, ts, vol, r, rf, True, daysInYear)
            Case GreekValueTypes.Theta
                greekValue = BlackScholesPrice(internalOptionType, U, X, ts, vol, r, rf, daysInYear)
            Case GreekValueTypes.Psi
                greekValue = CalcOptionSensitivity(internalOptionType, U, X, ts, vol, r, rf, daysInYear)
            Case GreekValueTypes.Rho
                greekValue = CalcRho(internalOptionType, U, X, ts, vol, r, rf, daysInYear)
            Case GreekValueTypes.Vega
                greekValue = CalcVega(internalOptionType, U, X, ts, vol, r, rf, daysInYear)
            Case GreekValueTypes.Strike
                greekValue = X
        End Select

        rtn = greekValue
        Return rtn

    End Function

End Class
End Namespace
