' Decides whether a cached account option result can be reused, and writes a cached option's state
' into an audit XML element. NeedsRecalculation checks the cache against the owning COptionQuote:
' cache age, the price fetch time, the settings date, the calendar day and whether rate overrides
' exist. exportAuditXMLNode writes value, delta, volatility, rate, status, strike and settings
' attributes onto one element. When paired data is present, it also adds lower and upper child
' elements. It hands volatility and interest rates to two helpers, which write empty attributes
' for a missing input.
Imports FxBPricesInterfaces

Namespace FxBPrices
Partial Public Class COptionQuote
    Implements IDisposable, IOptionQuote

    Partial Public Class accountOptionDataCache


        ''' <summary>
        ''' Starts at True and becomes False only when every nested check passes, so any failing
        ''' check forces recalculation. For example, with a timeout of 5000 ms and DateOfOption at
        ''' 10:00:00, a quote time of 10:00:04 passes the age check, since 10:00:05 &gt; 10:00:04,
        ''' while 10:00:06 fails it.
        ''' </summary>
        Public Function NeedsRecalculation(ByVal cacheTimeout_ms As Integer, ByRef coq As COptionQuote) As Boolean
            Dim recalcNeeded As Boolean = True
            coq.TraceCall("NeedsRecalculation")
            Dim quoteTime As Date = coq.ResolveDate(False)
            ' A timeout of zero or less turns caching off, so the result stays True.
            If cacheTimeout_ms > 0 Then
                If DateOfOption.AddMilliseconds(cacheTimeout_ms) > quoteTime Then
                    Dim thisCOP As CCompanyPrices = coq.Prices
                    ' Looks up the price entry for this cache's expiration date at the quote time;
                    ' Nothing leaves recalculation required.
                    Dim exp As CCompanyPrices.PriceEntry = thisCOP(New DateOrTextKey(Me.daysToExpire.ExpirationDate), quoteTime)

                    If Not exp Is Nothing Then
                        ' Exact timestamp equality is required, so a price fetched after the cache
                        ' was built invalidates it.
                        If exp.FetchedAt = Me.model0Date Then
                            If thisCOP.GetSettingsDate(Me.feedInfoUsed(Me.priceTypeForSort)) = settings.ValueDate Then
                                Dim companyPrices As ICompanyPrices = coq._companyPrices
                                Dim df As IFXCalendar = companyPrices.Calendar
                                Dim coqSymbol As ISymbol = companyPrices.Symbol
                                Dim baseC As String = coqSymbol.CCY1
                                Dim termC As String = coqSymbol.CCY2
                                ' Both times are reduced to calendar days for the currency pair,
                                ' so a cache that crosses a day boundary is recalculated even
                                ' inside the timeout.
                                Dim curDay As Date = df.CurrentCalendarDay(quoteTime, baseC, termC, True)
                                Dim quoteDay As Date = df.CurrentCalendarDay(Me.DateOfOption, baseC, termC, True)
                                If curDay = quoteDay Then
                                    ' Reuse also requires the quote to report rate overrides;
                                    ' without them the result is recalculated.
                                    If (coq.HasRateOverrides()) Then
                                        recalcNeeded = False
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            End If
            coq.TraceCall("NeedsRecalculation")
            Return recalcNeeded
        End Function

        ''' <summary>
        ''' Reads the default indexer with ReferencePrice; the export compares this with value.Raw
        ''' to decide whether to write the selected price.
        ''' </summary>
        Friend ReadOnly Property original_raw() As Double
            Get
                Return Me(ReferencePrice)
            End Get
        End Property
        ''' <summary>
        ''' Gives the earliest EntryDate across entries that are not Nothing and have Settings. It
        ''' is Date.MinValue when settings or Entries is missing or empty, and Date.MaxValue when no
        ''' entry qualifies. For example, entries at 09:00 and 08:30 give 08:30.
        ''' </summary>
        Public ReadOnly Property settingsDate() As Date
            Get
                Dim r As Date = Date.MaxValue
                If Not settings Is Nothing Then
                    If Not settings.Entries Is Nothing Then
                        If settings.Entries.Count > 0 Then
                            For Each dse As PricingContextView In settings.Entries
                                If Not dse Is Nothing Then
                                    If Not dse.Settings Is Nothing Then
                                        If dse.Settings.EntryDate < r Then
                                            r = dse.Settings.EntryDate
                                        End If
                                    End If
                                End If
                            Next
                            Return r
                        End If
                    End If
                End If
                Return Date.MinValue
            End Get
        End Property
        ''' <summary>
        ''' Builds and returns one audit element, tagged with the caller's depthOrder. Optional
        ''' attributes are left out when they add nothing, so a missing attribute means the default
        ''' or equal case.
        ''' </summary>
        Public Function exportAuditXMLNode(ByVal xmlDoc As System.Xml.XmlDocument, ByVal depthOrder As Integer) As System.Xml.XmlNode
            Dim r As System.Xml.XmlNode = CreateElement(xmlDoc, NOUIAcccountOptionAuditNodeName)
            SetAttribute(r, NOUIAcccountOptionDataSetDepthOrder, depthOrder)
            SetAttribute(r, NOUIAcccountOptionDataSetValueNode, Me.value.Raw)
            ' The selected price is written only when it differs from the raw value; its absence
            ' means the two agree.
            If Me.value.Raw <> Me.original_raw Then
                SetAttribute(r, NOUIAcccountOptionPriceSelectedNode, Me.original_raw)
            End If
            SetAttribute(r, NOUIAcccountOptionPriceDataValueNode, Me.value.Trader)
            ' Takes the stored _cachedSettingsDate, while the settings-date attribute further down
            ' recomputes it from the settings entries, so the two can differ.
            SetAttribute(r, NOUIAcccountOptionPriceDataTimeNode, Me._cachedSettingsDate.ToString(m_debugTimeFormat))
            SetAttribute(r, NOUIAcccountOptionStatusCodeNode, Me.feedInfoUsed.BaseID)
            SetAttribute(r, NOUIAcccountOptionFeedNameNode, Me.feedInfoUsed.ShortName)
            SetAttribute(r, NOUIAcccountOptionPriceFilteredNode, IIf(Me.FilteredOut, 1, 0))
            SetAttribute(r, NOUIAcccountOptionUnderlyingRateNode, Me.underlyingRate)
            SetAttribute(r, NOUIAcccountOptionModel0FwdRateNode, Me.ForwardRate.ToString(m_CurrencyConverterFormat))
            ' A missing volatility still goes through the helper, so the vol attributes are
            ' present but empty.
            If Me.volatility Is Nothing Then
                Me.exportAuditXMLVolStatus(r, Nothing)
            Else
                exportAuditXMLVolStatus(r, Me.volatility.Current)
            End If
            SetAttribute(r, NOUIAcccountOptionSettingsDateNode, Me.settingsDate.ToString(m_debugTimeFormat))
            SetAttribute(r, NOUIAcccountOptionSettingsDateIsStaleNode, IIf((settingsDateStale), 1, 0))
            SetAttribute(r, NOUIAcccountOptionPricePriorityNode, underlying(1))
            SetAttribute(r, NOUIAcccountOptionDataSetLMXPricePriorityNode, underlying(2))
            If Not Me.interestRates Is Nothing Then
                exportAuditXMLIrValue(r, Me.interestRates.Primary)
            Else
                exportAuditXMLIrValue(r, Nothing)
            End If
            Me.WriteCacheXml(r, daysToExpire, Me.TimeValue)
            ' The day-convention status appears only when it is not Success.
            If Me.dteStatus <> genericStatus.Success Then
                SetAttribute(r, NOUIAcccountOptionDayconventionStatusnode, Me.dteStatus.ToString)
            End If
            SetAttribute(r, NOUIAcccountOptionSortPriorityNode, sortPriority)
            SetAttribute(r, NOUIAcccountOptionDeltaTraderNode, Me.Delta.Trader)
            ' Raw delta is written only when it differs from the trader delta.
            If Me.Delta.Trader <> Me.Delta.Raw Then
                SetAttribute(r, NOUIAcccountOptionDeltaRawNode, Me.Delta.Raw)
            End If
            SetAttribute(r, NOUIAcccountOptionValueStatusNode, deltaStatus.ToString)
            SetAttribute(r, NOUIAcccountOptionStatusnode, Me.status.ToString)
            ' A blank or whitespace-only status text is left out.
            If StatusText.Trim.Length > 0 Then
                SetAttribute(r, NOUIAcccountOptionStatusTextNode, StatusText.Trim)
            End If
            SetAttribute(r, NOUIAcccountOptionStrikeNode, Me.Strike)
            SetAttribute(r, NOUIAcccountOptionStrikeStatusNode, Me.strikeStatus.ToString)
            If Not Me.settings Is Nothing Then
                SetAttribute(r, NOUIAcccountOptionSpotRateNode, Me.settings.SpotRate.ToString(m_CurrencyConverterFormat))
            End If
            ' A zero reference price is left out.
            If Me.ReferencePrice <> 0 Then
                SetAttribute(r, NOUIAcccountOptionReferencePriceNode, Me.ReferencePrice)
            End If
            ' The lower and upper children are added when any one of three groups is complete:
            ' both vol bounds, exactly two settings entries, or secondary and tertiary rates. Each
            ' group below is written only if that group is complete, so a child may hold only some
            ' groups. For example, two settings entries with no vol bounds produce children that
            ' carry only the cache data.
            If (Not Me.volatility Is Nothing AndAlso Not Me.volatility.Lower Is Nothing AndAlso Not Me.volatility.Upper Is Nothing) Or (Not Me.settings Is Nothing AndAlso Not Me.settings.Entries Is Nothing AndAlso Me.settings.Entries.Count = 2) Or (Not Me.interestRates Is Nothing AndAlso Not Me.interestRates.Secondary Is Nothing AndAlso Not Me.interestRates.Tertiary Is Nothing) Then
                Dim ibidNd As System.Xml.XmlNode = CreateElement(xmlDoc, NOUIAcccountOptionLowerNodeName)
                Dim obidNd As System.Xml.XmlNode = CreateElement(xmlDoc, NOUIAcccountOptionUpperNodeName)
                If Not Me.volatility Is Nothing Then
                    If Not Me.volatility.Lower Is Nothing Then
                        If Not Me.volatility.Upper Is Nothing Then
                            exportAuditXMLVolStatus(ibidNd, Me.volatility.Lower)
                            exportAuditXMLVolStatus(obidNd, Me.volatility.Upper)
                        End If
                    End If
                End If
                If Not Me.settings Is Nothing Then
                    If Not Me.settings.Entries Is Nothing Then
                        If Me.settings.Entries.Count = 2 Then
                            ' Entry 0 feeds the lower node and entry 1 the upper node, the same
                            ' pairing used for vol bounds and rates.
                            Dim ibid As PricingContextView = settings.Entries(0)
                            Dim obid As PricingContextView = settings.Entries(1)
                            WriteCacheXml(ibidNd, ibid.DayCache, ibid.DaysToExpiry)
                            WriteCacheXml(obidNd, obid.DayCache, obid.DaysToExpiry)
                        End If
                    End If
                End If
                If Not Me.interestRates Is Nothing Then
                    If Not Me.interestRates.Secondary Is Nothing Then
                        If Not Me.interestRates.Tertiary Is Nothing Then
                            exportAuditXMLIrValue(ibidNd, Me.interestRates.Secondary)
                            exportAuditXMLIrValue(obidNd, Me.interestRates.Tertiary)
                        End If
                    End If
                End If
                ' Both children are appended, lower first, even if some groups wrote nothing into
                ' them.
                r.AppendChild(ibidNd)
                r.AppendChild(obidNd)
            End If

            Return r
        End Function
        ''' <summary>
        ''' Nothing writes empty vol and raw attributes so the element shape stays stable. Otherwise
        ''' the trader vol is written when it is nonzero or equals raw, and raw is written when it
        ''' differs or trader is zero. For example, Trader 0 with Raw 0.12 writes raw only, Trader
        ''' 0.1 with Raw 0.1 writes trader only, and both 0 writes both.
        ''' </summary>
        Private Sub exportAuditXMLVolStatus(ByRef r As System.Xml.XmlNode, ByVal x As volStatusCache)
            If x Is Nothing Then
                SetAttribute(r, NOUIAcccountOptionVolNode, "")
                SetAttribute(r, NOUIAcccountOptionVolRawNode, "")
            Else
                If (x.Trader <> 0) Or (x.Trader = x.Raw) Then
                    SetAttribute(r, NOUIAcccountOptionVolNode, x.Trader.ToString(m_ConversionTimeFormat))
                End If
                If (x.Trader <> x.Raw) Or (x.Trader = 0) Then
                    SetAttribute(r, NOUIAcccountOptionVolRawNode, x.Raw.ToString(m_DefaultTimeFormat))
                End If
                ' The vol strike is written only when it is positive and differs from the option's
                ' strike.
                If x.Strike > 0 And x.Strike <> Strike Then
                    SetAttribute(r, NOUIAcccountOptionVolStrike, x.Strike)
                End If
                ' The vol underlying is written only when it is positive and differs from the
                ' option's underlyingRate.
                If x.Underlying > 0 And x.Underlying <> underlyingRate Then
                    SetAttribute(r, NOUIAcccountOptionUndervalue, x.Underlying)
                End If
                SetAttribute(r, NOUIAcccountOptionVolStatusNode, x.Status.ToString)
            End If
        End Sub
        ''' <summary>
        ''' Writes domestic and foreign rates; for Nothing both attributes are still written as
        ''' empty strings.
        ''' </summary>
        Private Sub exportAuditXMLIrValue(ByRef r As System.Xml.XmlNode, ByVal x As IRValues)
            If x Is Nothing Then
                SetAttribute(r, NOUIAcccountOptionIRDomestic, "")
                SetAttribute(r, NOUIAcccountOptionIRForeign, "")
            Else
                SetAttribute(r, NOUIAcccountOptionIRDomestic, x.Domestic)
                SetAttribute(r, NOUIAcccountOptionIRForeign, x.Foreign)
            End If

        End Sub
    End Class
End Class
End Namespace
