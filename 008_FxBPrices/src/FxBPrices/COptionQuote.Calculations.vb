' Derives figures for an option quote from its stored prices and per-side account caches. CalcData
' turns Last, Close, High, Low, Bid and Ask prices into changes, ranges, spread and midpoint,
' rounded to the quote's decimals. OptionCalcData routes through CalcOptionValue, which reads
' either one side's cache or the average of the bid and ask caches. The private sensitivity
' helpers share one setup: the time argument is divided by dt, and a non-positive product of
' volatility-root-time, spot and strike skips d1 and zeroes the main term. Status folds the bid
' and ask statuses into one.
Imports FxBPricesInterfaces
Imports System.Math

Namespace FxBPrices
Partial Public Class COptionQuote
    Implements IDisposable, IOptionQuote

#Region "IOptionQuote Members"

#Region "Private  methods"
    ''' <summary>
    ''' Yields SymbolObject only when both _companyPrices and Symbol are set; if either is missing
    ''' it gives Nothing.
    ''' </summary>
    Private Function ResolveSymbol() As CSymbol
        If _companyPrices IsNot Nothing Then
            If Symbol IsNot Nothing Then
                Return SymbolObject
            Else
                Return Nothing
            End If
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' The getter returns False whatever was assigned, and the setter keeps nothing.
    ''' </summary>
    Public Property CalculateAllPriceTypes() As Boolean Implements IOptionQuote.CalculateAllPriceTypes
        Get
            Return False
        End Get
        Set(value As Boolean)

        End Set
    End Property

    ''' <summary>
    ''' Computes the Garman–Kohlhagen theta form. phi picks call (+1) or put (-1), and d1 and d2
    ''' come from spot S, strike x and volatility v with domestic rate rd and foreign rate rf. The
    ''' sum is divided by dt once more, giving a figure per unit of dt.
    ''' </summary>
    Private Function BlackScholesPrice(ByVal optType As fxbOptionType, ByVal S As Double, ByVal x As Double, _
             ByVal t As Double, ByVal v As Double, ByVal rd As Double, ByVal rf As Double, _
             ByVal dt As Integer) As Double
        Dim d1 As Double
        Dim e_rf_t As Double
        Dim e_rd_t As Double
        Dim vsqrt_T As Double
        Dim d2 As Double
        Dim phi As Integer

        If optType = fxbOptionType.fxbCallOption Then
            phi = 1
        Else
            phi = -1
        End If

        ' t arrives in the same units as dt, so 365 days with dt 365 gives a year fraction of 1.
        t = t / dt

        e_rd_t = Exp(-rd * t)
        e_rf_t = Exp(-rf * t)
        vsqrt_T = v * Sqrt(t)
        ' A zero or negative product (no time left, zero volatility or a zero price) leaves d1 at
        ' 0, so Log is never called on a non-positive ratio. Example: S = x = 1.2, t = 1, v = 0.1,
        ' rd = 0.03, rf = 0.01 gives d1 = (0 + 0.025)/0.1 = 0.25 and d2 = 0.15.
        If vsqrt_T * S * x <= 0 Then
            phi = 0
        Else
            d1 = (Log(S / x) + (rd - rf + (v * v / 2)) * t) / vsqrt_T
        End If
        ' In the guarded case d1 is still 0, so d2 becomes -vsqrt_T and the decay term is
        ' evaluated with NormalPdf(0).
        d2 = d1 - vsqrt_T

        ' The decay term carries no phi, so it is still applied when the guard above has zeroed
        ' phi, unless no time remains.
        Return (phi * (rf * e_rf_t * S * NormalCdf(phi * d1) - rd * e_rd_t * x * NormalCdf(phi * d2)) - If(t > 0, e_rf_t * S * v * NormalPdf(d1) / (2 * Sqrt(t)), 0)) / dt
    End Function

    ''' <summary>
    ''' Returns e^(-rf·t)·S·√t·n(d1) divided by 100, a change per one point of volatility when v is
    ''' a fraction, after the same t/dt scaling as BlackScholesPrice.
    ''' </summary>
    Private Function CalcVega(ByVal optType As fxbOptionType, ByVal S As Double, ByVal x As Double, _
         ByVal t As Double, ByVal v As Double, ByVal rd As Double, ByVal rf As Double, _
         ByVal dt As Integer) As Double
        Dim d1 As Double
        Dim e_rf_t As Double
        Dim e_rd_t As Double
        Dim vsqrt_T As Double


        t = t / dt

        e_rd_t = Exp(-rd * t)
        e_rf_t = Exp(-rf * t)
        vsqrt_T = v * Sqrt(t)
        If vsqrt_T * S * x <= 0 Then
            ' Zeroing the discount factor here makes the whole result 0 when the guard fails.
            e_rf_t = 0
        Else
            d1 = (Log(S / x) + (rd - rf + (v * v / 2)) * t) / vsqrt_T
        End If

        Return e_rf_t * S * Sqrt(t) * NormalPdf(d1) / 100
    End Function

    ''' <summary>
    ''' Returns phi·t·e^(-rd·t)·x·N(phi·d2)/100, the sensitivity to the domestic rate per one
    ''' percentage point, with the same scaling and guard as BlackScholesPrice.
    ''' </summary>
    Private Function CalcRho(ByVal optType As fxbOptionType, ByVal S As Double, ByVal x As Double, _
         ByVal t As Double, ByVal v As Double, ByVal rd As Double, ByVal rf As Double, _
         ByVal dt As Integer) As Double
        Dim d1 As Double
        Dim e_rf_t As Double
        Dim e_rd_t As Double
        Dim vsqrt_T As Double
        Dim d2 As Double
        Dim phi As Integer

        If optType = fxbOptionType.fxbCallOption Then
            phi = 1
        Else
            phi = -1
        End If

        t = t / dt

        e_rd_t = Exp(-rd * t)
        e_rf_t = Exp(-rf * t)
        vsqrt_T = v * Sqrt(t)
        If vsqrt_T * S * x > 0 Then
            d1 = (Log(S / x) + (rd - rf + (v * v / 2)) * t) / vsqrt_T
            d2 = d1 - vsqrt_T
        Else
            ' With phi at 0 the product is 0 whatever d2 holds.
            phi = 0
        End If

        Return phi * t * e_rd_t * x * NormalCdf(phi * d2) / 100
    End Function

    ''' <summary>
    ''' Returns -phi·t·e^(-rf·t)·S·N(phi·d1)/100, the foreign-rate counterpart of CalcRho. It is
    ''' negative for a call, positive for a put, and 0 when the guard fails.
    ''' </summary>
    Private Function CalcOptionSensitivity(ByVal optType As fxbOptionType, ByVal S As Double, ByVal x As Double, _
         ByVal t As Double, ByVal v As Double, ByVal rd As Double, ByVal rf As Double, _
         ByVal dt As Integer) As Double
        Dim d1 As Double
        Dim e_rf_t As Double
        Dim e_rd_t As Double
        Dim vsqrt_T As Double
        Dim phi As Integer

        If optType = fxbOptionType.fxbCallOption Then
            phi = 1
        Else
            phi = -1
        End If

        t = t / dt

        e_rd_t = Exp(-rd * t)
        e_rf_t = Exp(-rf * t)
        vsqrt_T = v * Sqrt(t)
        If vsqrt_T * S * x > 0 Then
            d1 = (Log(S / x) + (rd - rf + (v * v / 2)) * t) / vsqrt_T
        Else
            phi = 0
        End If

        Return -phi * t * e_rf_t * S * NormalCdf(phi * d1) / 100
    End Function

#End Region

#Region "OptionQuote Value"
    ''' <summary>
    ''' Each case loads two prices into bid and ask, which serve only as working slots; Spread puts
    ''' the Ask price in bid. An unlisted calcType leaves val at 0 before rounding.
    ''' </summary>
    Public Function CalcData(ByVal calcType As CalcValueTypes) As Double Implements IOptionQuote.CalcData
        Dim bid As Double = 0
        Dim ask As Double = 0
        Dim val As Double = 0
        Dim diff As Double
        If calcType = CalcValueTypes.Change Then
            bid = PriceData(PriceValueTypes.Last)
            ask = PriceData(PriceValueTypes.Close)
            val = bid - ask
        ElseIf calcType = CalcValueTypes.ChangePercent Then
            bid = PriceData(PriceValueTypes.Last)
            ask = PriceData(PriceValueTypes.Close)
            diff = bid - ask
            ' bid - diff equals the Close price, so the result is (Last - Close)/Close as a
            ' fraction. Last 1.25 and Close 1.20 give 0.05/1.20 ≈ 0.0417, and a zero Close gives 0
            ' instead of a division.
            If bid - diff <> 0 Then
                val = diff / (bid - diff)
            Else
                val = 0
            End If
        ElseIf calcType = CalcValueTypes.HighLowRange Then
            bid = PriceData(PriceValueTypes.High)
            ask = PriceData(PriceValueTypes.Low)
            val = bid - ask
        ElseIf calcType = CalcValueTypes.Spread Then
            bid = PriceData(PriceValueTypes.Ask)
            ask = PriceData(PriceValueTypes.Bid)
            val = bid - ask
        ElseIf calcType = CalcValueTypes.HighLowMid Then
            bid = PriceData(PriceValueTypes.High)
            ask = PriceData(PriceValueTypes.Low)
            val = (bid + ask) / 2
        End If
        Return RoundToDecimals(val, RoundDecimals)
    End Function

    ''' <summary>
    ''' Uses the cache of the given price side only.
    ''' </summary>
    Public Function OptionCalcData(ByVal optCalcType As OptionCalcValueTypes, ByVal priceType As PriceValueTypes) As Double Implements IOptionQuote.OptionCalcData
        Return CalcOptionValue(optCalcType, False, priceType)
    End Function
    ''' <summary>
    ''' Uses the midpoint of the bid and ask caches.
    ''' </summary>
    Public Function OptionCalcData(ByVal optCalcType As OptionCalcValueTypes) As Double Implements IOptionQuote.OptionCalcData
        Return CalcOptionValue(optCalcType, True)
    End Function
#End Region

    ''' <summary>
    ''' Deltaprice, Deltamax and Gammamax are handled without checking _companyPrices. Every other
    ''' type needs _companyPrices and returns 0 without it.
    ''' </summary>
    Private Function CalcOptionValue(ByVal calcType As OptionCalcValueTypes, ByVal useMid As Boolean, Optional ByVal priceType As PriceValueTypes = PriceValueTypes.Last) As Double
        Dim spotRate As Double = 0
        Dim valueReturn As Double
        Dim volatility As Double
        Dim bidCache As accountOptionDataCache
        Dim askCache As accountOptionDataCache
        Dim cached1 As accountOptionDataCache

        volatility = 0
        ' This runs before any cache read, and the value GetRoundedPrice returns is discarded.
        If Not IsFeedAvailable(PriceValueTypes.Bid) Then
            GetRoundedPrice(PriceValueTypes.Bid, False, True)
        End If

        If calcType = OptionCalcValueTypes.Deltaprice Then
            If useMid = True Then
                bidCache = GetAccountCache(PriceValueTypes.Bid)
                askCache = GetAccountCache(PriceValueTypes.Ask)
                ' In mid mode only the underlying rate, trader volatility and strike are averaged;
                ' the expiry value, days in year and interest rates come from the bid cache alone.
                valueReturn = CalculateDeltaValue(internalOptionType, bidCache.dte_calculate_value, bidCache.daysToExpire.daysInYear, _
                    bidCache.interestRates, (bidCache.underlyingRate + askCache.underlyingRate) / 2, _
                    (bidCache.volatility.Trader + askCache.volatility.Trader) / 2, _
                    (bidCache.Strike + askCache.Strike) / 2)
            Else
                cached1 = GetAccountCache(priceType)
                valueReturn = CalculateDeltaValue(internalOptionType, cached1.dte_calculate_value, cached1.daysToExpire.daysInYear, _
                    cached1.interestRates, cached1.underlyingRate, cached1.volatility.Trader, cached1.Strike)
            End If
        ElseIf calcType = OptionCalcValueTypes.Deltamax Then
            ' A delta of 0 makes this Double division give infinity or NaN rather than throw.
            ' Example: threshold 0.5 and delta 0.4 give |1.25 - 1| = 0.25. Gammamax below does the
            ' same with Ask values.
            valueReturn = Abs(ResolvePriceThreshold(PriceValueTypes.Bid) / GreekData(GreekValueTypes.Delta, PriceValueTypes.Bid) - 1)
        ElseIf calcType = OptionCalcValueTypes.Gammamax Then
            valueReturn = Abs(ResolvePriceThreshold(PriceValueTypes.Ask) / GreekData(GreekValueTypes.Delta, PriceValueTypes.Ask) - 1)
        Else
            If (_companyPrices IsNot Nothing) Then
                If useMid = True Then
                    bidCache = GetAccountCache(PriceValueTypes.Bid)
                    askCache = GetAccountCache(PriceValueTypes.Ask)
                    ' Example: trader volatility 0.12 on the bid side and 0.14 on the ask side
                    ' gives 0.13.
                    volatility = (bidCache.volatility.Trader + askCache.volatility.Trader) / 2
                    spotRate = (bidCache.settings.SpotRate + askCache.settings.SpotRate) / 2
                Else
                    cached1 = GetAccountCache(priceType)
                    volatility = cached1.volatility.Trader
                    spotRate = cached1.settings.SpotRate
                End If
                ' ThetaVega subtracts the spot rate from the volatility; every other remaining
                ' type returns the volatility alone.
                If calcType = OptionCalcValueTypes.ThetaVega Then
                    valueReturn = volatility - spotRate
                Else
                    valueReturn = volatility
                End If
            Else
                Return 0
            End If
        End If
        Return valueReturn
    End Function

    ''' <summary>
    ''' FeedType_Moni, Rulx, News and Main give 0. FxBPrices, BTLP and TWSProvider read BasisSwap
    ''' from feedSettings when BTLPFeedID is 0, and otherwise parse the rate from BTLP_lpID. Any
    ''' other feed type uses the same test but falls back to settings instead of feedSettings.
    ''' </summary>
    Private Function ResolveFeedValue(ByRef settings As IPricesSettings, ByVal feedInfo As OptionFeedInfo, ByVal feedSettings As IPricesSettings) As Double
        Dim valueReturn As Double = 0
        Select Case feedInfo.Type
            Case FeedTypes.FeedType_Moni, FeedTypes.FeedType_Rulx, FeedTypes.FeedType_News, FeedTypes.FeedType_Main
                valueReturn = 0
            Case FeedTypes.FeedType_FxBPrices, FeedTypes.FeedType_BTLP, FeedTypes.FeedType_TWSProvider
                If feedInfo.BTLPFeedID = 0 Then
                    valueReturn = feedSettings.SettingsData(SettingValueTypes.BasisSwap)
                Else
                    valueReturn = ParseRateForMonthAlt(feedInfo.BTLP_lpID)
                End If
            Case Else
                If feedInfo.BTLPFeedID <> 0 Then
                    valueReturn = ParseRateForMonthAlt(feedInfo.BTLP_lpID)
                Else
                    valueReturn = settings.SettingsData(SettingValueTypes.BasisSwap)
                End If
        End Select
        Return valueReturn
    End Function

    ''' <summary>
    ''' Closed on either side outranks everything, and otherwise Out_of_hours on either side wins.
    ''' Active needs both sides Active, and any other mix falls back to Closed.
    ''' </summary>
    Public Function Status() As PriceDataStatus Implements IOptionQuote.Status
        Dim returnValue As PriceDataStatus
        Dim vBidValue As PriceDataStatus = Status(PriceValueTypes.Bid)
        Dim vAskValue As PriceDataStatus = Status(PriceValueTypes.Ask)
        If vBidValue = PriceDataStatus.Closed Or vAskValue = PriceDataStatus.Closed Then
            returnValue = PriceDataStatus.Closed
        Else
            If vBidValue = PriceDataStatus.Out_of_hours Or vAskValue = PriceDataStatus.Out_of_hours Then
                returnValue = PriceDataStatus.Out_of_hours
            ElseIf vBidValue = PriceDataStatus.Active And vAskValue = PriceDataStatus.Active Then
                returnValue = PriceDataStatus.Active
            Else
                returnValue = PriceDataStatus.Closed
            End If
        End If
        Return returnValue
    End Function
#End Region

End Class
End Namespace
