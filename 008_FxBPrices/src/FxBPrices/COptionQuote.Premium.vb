' Prices FX vanilla options with the Black-Scholes (Garman-Kohlhagen) formula and related
' sensitivities, using a spot rate, a strike, days to expiry, a volatility and a domestic/foreign
' rate pair. calculateRawPremium is the entry point and hands non-zero volatilities to
' CalculateBlackScholesPrice, which, like the other calculators, builds d1 and d2 and evaluates
' them with NormalCdf or NormalPdf. Other members combine several price-depth entries into one
' volatility cache or one rate pair, and read, copy and audit the per-account option caches kept
' in getSortedPriceDepth, whose SyncRoot lock guards reads.
Imports System
Imports FxBPricesInterfaces.fxbOptionType
Imports System.Math
Imports System.Collections.Generic
Imports System.Xml
Imports FxBPricesInterfaces
Imports BridgeTraderInterfaces
Imports FxBPrices.modSharedFunctions
Namespace FxBPrices
Partial Public Class COptionQuote
    Implements IDisposable, FxBPricesInterfaces.IOptionQuote

    Protected Overridable Function calculateRawPremium(ByVal underlyingSpotRate As Double, ByVal strike As Double, ByVal dte As Double, ByVal vol As Double, ByVal ir As InterestRates, ByVal daysInYear As Integer) As Double

        ' When vol is exactly zero no Case matches, so the function ends with the Double default
        ' of 0.
        Select Case vol

            Case Is <> 0

                Return CalculateBlackScholesPrice(internalOptionType, underlyingSpotRate, strike, dte, vol, ir, daysInYear)

        End Select


    End Function
    ''' <summary>
    ''' Every value goes into lstAtts; only values whose two ids match also go into cEis.
    ''' </summary>
    Private Shared Sub AppendToLists(ByVal lstAtts As List(Of String), ByVal optionid1 As Integer, ByVal cEis As List(Of String), ByVal optionid2 As Integer, ByVal cEi As String)

        lstAtts.Add(cEi)

        If optionid1 = optionid2 Then

            cEis.Add(cEi)

        End If


    End Sub
    ''' <summary>
    ''' A single entry is returned as it is. Otherwise Raw and Trader are averaged, weighted by each
    ''' entry's Double, and any non-success status overrides Success, with the last one seen
    ''' winning.
    ''' </summary>
    Private Function PickVolCache(ByRef priceDepth As Dictionary(Of Integer, KeyValuePair(Of volCache, Double))) As volCache

        Dim ei As KeyValuePair(Of volCache, Double) = Nothing

        If priceDepth.Count = 1 Then

            Dim kvp = priceDepth.First

            ei = kvp.Value

            Return ei.Key

        End If

        Dim raws, v As Double

        raws = 0
        v = 0

        Dim w As Double = 0

        Dim status As genericStatus = genericStatus.Success

        For Each cEi In priceDepth

            Dim entry = cEi.Value

            w += entry.Value

            If entry.Key.Status <> genericStatus.Success Then

                status = entry.Key.Status

            End If

            raws += (entry.Key.Raw * entry.Value)

            v += (entry.Key.Trader * entry.Value)

        Next

        ' Zero total weight would divide by zero, so the result becomes a zero-valued Failed cache
        ' instead.
        If w = 0 Then

            raws = 0

            v = 0.0

            status = genericStatus.Failed

        Else

            raws /= w

            v /= w

        End If

        Dim statusCache = volStatusCache.CreateCache(raws, v, status, 0, 0)

        Return volCache.CreateCache(statusCache)

    End Function
    ''' <summary>
    ''' A single rate pair is returned directly. Otherwise the domestic and foreign rates are
    ''' reduced separately to their medians, so the result may combine values from different
    ''' entries.
    ''' </summary>
    Private Function AverageInterestRates(ByRef rates As List(Of InterestRates)) As InterestRates

        If rates.Count = 1 Then

            Return rates(0)

        End If


        Dim domesticVols, foreignVols As New List(Of Double)

        For Each x In rates

            domesticVols.Add(x.Domestic)

            foreignVols.Add(x.Foreign)

        Next

        Dim z = New IRValues(GetMedian(domesticVols), GetMedian(foreignVols))

        Return New InterestRates(z)

    End Function
    Friend ReadOnly Property GetAccountCache(ByVal priceType As PriceValueTypes) As accountOptionDataCache
        Get

            Try

                With getSortedPriceDepth

                    ' Reading the level under the depth's SyncRoot keeps the list from changing
                    ' between the Count check and the Item(0) read.
                    SyncLock .SyncRoot

                        Dim aodc As accountOptionDataCache = Nothing

                        Dim cElist As accountOptionDataCacheList = Nothing

                        If .AccountDataLevels.TryGetValue(priceType, cElist) Then

                            If cElist.Count > 0 Then

                                aodc = cElist.Item(0)

                            End If

                        End If

                        Return aodc

                    End SyncLock

                End With

            Catch ex As Exception

                ' Any failure in the lookup gives Nothing, the same result as a missing or empty
                ' price level.
                Return Nothing

            End Try

        End Get
    End Property
    ''' <summary>
    ''' Returns a single XML string: an AuditDepthRecords root tagged with the price type, and one
    ''' child per cache from OptionDepth, each given its position, starting at 0.
    ''' </summary>
    Public Function AuditDepth(ByVal priceType As PriceValueTypes) As String

        Dim aod As List(Of accountOptionDataCache) = OptionDepth(priceType)

        Dim xmlDoc As New Xml.XmlDocument

        Dim rootXMLNode As XmlNode = CreateElement(xmlDoc, "AuditDepthRecords")

        xmlDoc.AppendChild(rootXMLNode)

        SetAttribute(rootXMLNode, "PriceType", priceType.ToString)

        Dim x =
                0

        For Each accCache As accountOptionDataCache In aod

            rootXMLNode.AppendChild(accCache.exportAuditXMLNode(xmlDoc, x))
            x += 1

        Next

        Return xmlDoc.OuterXml

    End Function
    ''' <summary>
    ''' The caches are copied into a new list before sorting, so the caller's list keeps its order.
    ''' The comparer is built from RoundDecimals.
    ''' </summary>
    Private Function CopySortedCaches(ByVal priceType As PriceValueTypes, ByRef thisAccountsDepth As accountOptionDataCacheList) As accountOptionDataCacheList

        Dim cEix = 1

        Dim s2 As New accountOptionDataCacheList

        For Each ei As accountOptionDataCache In thisAccountsDepth

            s2.Add(ei)

            cEix += 1

        Next

        s2.Sort(New AccountOptionCacheComparer(RoundDecimals))

        Return s2

    End Function
    Private Function CalculateBlackScholesPrice(ByVal optionType As fxbOptionType, ByVal spot As Double, ByVal strike As Double, ByVal dte As Double, _
                         ByVal vol As Double, ByVal ir As InterestRates, ByVal daysInYear As Integer) As Double

        ' 999 is far beyond the ±10 cutoff in NormalCdf, so a degenerate d1 makes both CDF terms
        ' exactly 0 or 1.
        Const priceModifier = 999

        Dim r = ir.Domestic

        Dim s, f, d1, nd1, d2, nd2, p, dDf, fDf, vSqrT As Double

        Dim sign As Integer

        f = ir.Foreign

        If optionType = fxbo_Call Then

            sign = 1

        Else

            sign = -1

        End If

        s = dte / daysInYear

        fDf = Exp(-f * s)

        dDf = Exp(-r * s)

        vSqrT = vol * Sqrt(s)

        ' With zero volatility, time, spot or strike, d1 cannot be computed. A call then prices
        ' fDf*spot - dDf*strike, and a put prices dDf*strike - fDf*spot, each floored at zero.
        If vSqrT * spot * strike > 0 Then

            d1 = (Log(spot / strike) + ((r - f) + vol * vol / 2) * s) / vSqrT

        Else

            d1 = sign * priceModifier

        End If

        d2 = d1 - vSqrT

        nd1 = NormalCdf(sign * d1)

        nd2 = NormalCdf(sign * d2)

        ' Example: spot = strike = 1, both rates 0, vol 0.1, dte = daysInYear = 365 gives s = 1,
        ' d1 = 0.05, d2 = -0.05, and a call price of about 0.5199 - 0.4801 = 0.0399.
        p = sign * (fDf * spot * nd1 - dDf * strike * nd2)

        If p < 0 Then

            p = 0

        End If

        Return p

    End Function
    Private Function CalculateDeltaValue(ByVal optionType As fxbOptionType, ByVal dte As Double, ByVal daysInYear As Integer, ByVal ir As InterestRates, _
                         ByVal spot As Double, ByVal vol As Double, ByVal strike As Double) As Double

        Const priceModifier = 999

        Dim sign As Integer

        Dim s, vSqrT, d1, d2 As Double

        If optionType = fxbo_Call Then

            sign = 1

        Else

            sign = -1

        End If

        s = dte / daysInYear

        vSqrT = vol * Sqrt(s)

        If vSqrT * spot * strike > 0 Then

            d1 = (Log(spot / strike) + (ir.Domestic - ir.Foreign + vol ^ 2 / 2) * s) / vSqrT

        Else

            d1 = sign * priceModifier

        End If

        d2 = d1 - vSqrT

        ' The result is N(sign*d2) from the same d1/d2 setup as the price, and it falls to 0 or 1
        ' when the inputs are degenerate.
        Return NormalCdf(sign * d2)

    End Function
    ''' <summary>
    ''' Inside ±10 a polynomial in t is evaluated by Horner steps and scaled by exp(-X²/2). The X
    ''' &lt;= 0 branch mirrors the X &gt; 0 branch. Example: X = 0 gives t = 1, w = -0.50001014,
    ''' result about 0.50001.
    ''' </summary>
    Private Function NormalCdf(ByVal X As Double) As Double

        Dim result, t, w As Double

        If X > -10 Then

            If X < 10 Then

                If X <= 0 Then

                    t = 4.3170082787 / (4.3170082787 - X)
                    w = 0.72657606 + t * -0.53070257
                    w = -0.71070693 + t * w
                    w = 0.14223809 + t * w
                    w = -0.12741479 + t * w
                    w = t * w
                    result = -Exp(-X ^ 2 / 2) * w

                Else

                    t = 4.3170082787 / (4.3170082787 + X)
                    w = 0.72657606 + t * -0.53070257
                    w = -0.71070693 + t * w
                    w = 0.14223809 + t * w
                    w = -0.12741479 + t * w
                    w = t * w
                    result = 1 + Exp(-X ^ 2 / 2) * w

                End If

            Else

                result = 1

            End If

        Else

            result = 0

        End If

        Return result

    End Function
    ''' <summary>
    ''' Standard normal density, set to 0 for |X| &gt;= 10 to match the cutoff in NormalCdf.
    ''' </summary>
    Private Function NormalPdf(ByVal X As Double) As Double

        Dim result As Double

        If Abs(X) >= 10 Then

            result = 0

        Else

            result = 0.3989423 * Exp(-X ^ 2 / 2)

        End If

        Return result

    End Function
    Private Function CalculateVegaValue(ByVal optionType As fxbOptionType, ByVal spot As Double, ByVal strike As Double, ByVal dte As Double, _
                         ByVal vol As Double, ByVal domesticIR As Double, ByVal foreignIR As Double, ByVal daysInYear As Integer) As Double

        Dim sign As Integer

        Dim result, s, fDf, vSqrT, d1 As Double

        If optionType = fxbo_Call Then

            sign = 1

        Else

            sign = -1

        End If

        s = dte / daysInYear

        fDf = Exp(-foreignIR * s)

        vSqrT = vol * Sqrt(s)

        If vSqrT * spot * strike > 0 Then

            d1 = (Log(spot / strike) + ((domesticIR - foreignIR) + vol * vol / 2) * s) / vSqrT

        Else

            ' A zero sign makes the general formula below return 0 when d1 is undefined and vol is
            ' not exactly zero.
            sign = 0

        End If

        ' With zero volatility the result is a step: a call gives 1 when the strike is below spot,
        ' and a put gives -1 when the strike is above spot.
        If vol = 0 Then

            If optionType = fxbo_Call Then

                If strike >= spot Then

                    result = 0

                Else

                    result = 1

                End If

            Else

                If strike > spot Then

                    result = -1

                Else

                    result = 0

                End If

            End If

        Else

            ' The general result is sign*fDf*N(sign*d1), which is negative for puts.
            result = sign * fDf * NormalCdf(sign * d1)

        End If

        Return result

    End Function
    Private Function CalculateDigitalPremium(ByVal optionType As fxbOptionType, ByVal spot As Double, ByVal strike As Double, ByVal dte As Double, _
                         ByVal vol As Double, ByVal domesticIR As Double, ByVal foreignIR As Double, ByVal inPips As Boolean, ByVal daysInYear As Integer) As Double

        Dim result, pipFactor, s, fDf, vSqrT, d1 As Double

        Dim symbol As CSymbol = Nothing

        ' When pips are requested but ResolveSymbol finds no symbol, pipFactor stays 0 and the
        ' guard below returns 0.
        If inPips Then

            symbol = ResolveSymbol()

            If symbol IsNot Nothing Then

                pipFactor = symbol.GetPipSize(False) * 100

            End If

        Else

            pipFactor = 1

        End If

        s = dte / daysInYear

        fDf = Exp(-foreignIR * s)

        vSqrT = vol * Sqrt(s)

        If vSqrT * spot * strike * pipFactor > 0 Then

            d1 = (Log(spot / strike) + ((domesticIR - foreignIR) + vol * vol / 2) * s) / vSqrT

            ' The result is fDf*pdf(d1)/(spot*vol*sqrt(s)), multiplied by 100 pip sizes when in
            ' pips, or by 1 otherwise.
            result = fDf * (NormalPdf(d1) / (spot * vSqrT))

            result *= pipFactor

        Else

            result = 0

        End If

        Return result

    End Function
End Class
End Namespace
