' Holds an option quote's strike-or-delta pricing mode, its expiry, cut time and calendar dates,
' and its per-price-type feed and depth lookups. The strike and the delta share one mode: setting
' either clears the other, and the option type and the stored delta sign are kept in step.
' Expiration combines a date or text value with a cut time that comes from pricing settings unless
' cached. Calendar-based dates and day counts are anchored on the date of the option resolved by
' ResolveDate.
Imports FxBPricesInterfaces

Namespace FxBPrices
Partial Public Class COptionQuote : Implements IDisposable
    Implements IOptionQuote
#Region "internal"
    Private _cachedUnderlyingPrice? As Double
    Private SpotOverride? As Double
    Private Function IsFeedAvailable(ByVal PriceType As PriceValueTypes) As Boolean
        Return Me.GetAccountCache(PriceType) IsNot Nothing
    End Function
    ''' <summary>
    ''' Returns Nothing when the sorted depth has no entry for this price type, because TryGetValue
    ''' leaves ret unset.
    ''' </summary>
    Public Function OptionDepth(ByVal pricetype As PriceValueTypes) As accountOptionDataCacheList
        Dim ret As accountOptionDataCacheList = Nothing
        Me.getSortedPriceDepth.AccountDataLevels.TryGetValue(pricetype, ret)
        Return ret
    End Function

#End Region

#Region "Interface"
    ''' <summary>
    ''' Falls back to the first feed's display ID whenever no account cache exists for the price
    ''' type.
    ''' </summary>
    Public Function SettingsFeedUsed(ByVal PriceType As PriceValueTypes) As Integer
        Return If(Me.IsFeedAvailable(PriceType), Me.GetAccountCache(PriceType).feedInfoUsed.DisplayID, Me.firstFeedInfo.DisplayID)
    End Function

    Public Function SettingsFeedInfoUsed(ByVal PriceType As PriceValueTypes) As OptionFeedInfo
        Return If((Me.IsFeedAvailable(PriceType)), Me.GetAccountCache(PriceType).feedInfoUsed, Me.firstFeedInfo)
    End Function
    Public Function PriceException(ByVal priceType As PriceValueTypes) As Exception
        With Me.getSortedPriceDepth
            SyncLock .SyncRoot
                Dim temp As priceDataLevels = Nothing
                ' Returning inside SyncLock still releases the lock; a missing price level yields
                ' Nothing rather than an exception.
                If .PriceLevels.TryGetValue(priceType, temp) Then Return temp.Exception
            End SyncLock
            Return Nothing
        End With
    End Function
    Public ReadOnly Property internalOptionType As fxbOptionType
        Get
            ' With a nonzero contract style the type is flipped when its product is not the
            ' selected currency, e.g. a call whose CallProduct differs becomes otPut.
            If Me.ContractStyle <> 0 Then
                If Me.OptionType = fxbOptionType.otCall Then
                    Return If(Me.CallProduct = Me.SelectCurrencyCode(1, False), fxbOptionType.otCall, fxbOptionType.otPut)
                Else
                    Return If(Me.PutProduct = Me.SelectCurrencyCode(1, False), fxbOptionType.otPut, fxbOptionType.otCall)
                End If
            End If
            Return Me.OptionType
        End Get
    End Property

    Property OptionType As fxbOptionType Implements IOptionQuote.OptionType
        Get
            Return Me._optionType
        End Get
        Set(ByVal value As fxbOptionType)
            ' A stored delta keeps the sign of the type: switching to otPut turns 0.25 into -0.25,
            ' and switching back to otCall turns it into 0.25 again.
            If Me.SpotOverride IsNot Nothing Then
                If Me.SpotOverride > 0 AndAlso value = fxbOptionType.otPut Then
                    Me.SpotOverride = -1 * Me.SpotOverride
                End If
                If Me.SpotOverride < 0 AndAlso value = fxbOptionType.otCall Then
                    Me.SpotOverride = Math.Abs(Me.SpotOverride.GetValueOrDefault())
                End If
            End If
            Me._optionType = value
        End Set
    End Property
    Private ReadOnly Property IsUsingStrike As Boolean
        Get
            ' Strike mode holds when no delta is stored or a strike is cached, so a new quote with
            ' neither set counts as strike-based and reads a strike of 0.
            Return (Me.SpotOverride Is Nothing) OrElse (Me._cachedUnderlyingPrice IsNot Nothing)
        End Get
    End Property
    Property StrikePrice As Double Implements IOptionQuote.StrikePrice
        Get
            If Me.IsUsingStrike Then Return Me._cachedUnderlyingPrice.GetValueOrDefault() Else Throw New Exception("option is being priced from delta value not strike value.")
        End Get
        Set(ByVal value As Double)
            ' Assigning a strike discards any delta, which switches the quote back to strike mode.
            Me._cachedUnderlyingPrice = value : Me.SpotOverride = Nothing
        End Set
    End Property
    ''' <summary>
    ''' Order matters: the delta is stored first so the delta-strike greek is read in delta mode,
    ''' then assigning the strike leaves the quote in strike mode.
    ''' </summary>
    Sub SetStrikeFromDelta(ByVal delta As Double) Implements IOptionQuote.SetStrikeFromDelta
        Me.Delta = delta
        Me.StrikePrice = Me.GreekData(GreekValueTypes.gvkDeltaStrike)
    End Sub
    Property Delta As Double Implements IOptionQuote.Delta
        Get
            If Not Me.IsUsingStrike Then Return Me.ApplySign(Me.SpotOverride.GetValueOrDefault()) Else Throw New Exception("Delta value is not available.")
        End Get
        Set(ByVal value As Double)
            Me._cachedUnderlyingPrice = Nothing
            Me.SpotOverride = value
            ' The sign picks the type, so a delta of 0 counts as a call.
            If value >= 0 Then Me.OptionType = fxbOptionType.otCall Else Me.OptionType = fxbOptionType.otPut
        End Set
    End Property
    Private Function ApplySign(ByVal value As Double) As Double
        Select Case Me.OptionType
            Case fxbOptionType.otPut : Return -1 * Math.Abs(value)
            Case Else : Return Math.Abs(value)
        End Select
    End Function

    Friend Shared Function ResolveCompanyDate(ByVal value As DateTime?, ByRef datesObject As CCompanyPrices) As DateTime
        ' An explicit value wins, then the company's current time, then UTC now; datesObject is
        ' only read, never reassigned.
        Return If(value Is Nothing, If(datesObject Is Nothing, DateTime.UtcNow, datesObject.GetCurrentTime()), value.Value)
    End Function
    ReadOnly Property DateOfOption As DateTime Implements IOptionQuote.DateOfOption
        Get
            Return Me.ResolveDate(True)
        End Get
    End Property
    Private Function ResolveDate(ByVal shortWay As Boolean) As DateTime
        If shortWay Then
            Dim temp = Me.GetAccountCache(PriceValueTypes.fxvDateOpened)
            ' The shortcut uses the date on the date-opened account cache when one exists, before
            ' OverrideDateOfOption and the expiry date are consulted.
            If temp IsNot Nothing Then Return temp.DateOfOption
        End If
        Return If(Me.OverrideDateOfOption, COptionQuote.ResolveCompanyDate(Me._expiryDate, Me._companyPrices2))
    End Function
    Private ReadOnly Property OptionIsCurrent As Boolean
        Get
            Dim overrideDate = Me.OverrideDateOfOption
            ' True only when neither an override date nor an expiry date is set.
            Return If(overrideDate Is Nothing, If(Me._expiryDate IsNot Nothing, False, True), False)
        End Get
    End Property
    ReadOnly Property DeliveryDate As DateTime Implements IOptionQuote.DeliveryDate
        Get
            ' Without a calendar this falls back to 1/1/2000; otherwise the delivery date is
            ' computed from the expiration date and the time is dropped.
            Return If(Me._companyPrices?.Calendar Is Nothing, #1/1/2000#, Me._companyPrices.Calendar.DeliveryDate(Me.SymbolObject.CCY1, Me.SymbolObject.CCY2, Me.ExpirationDate).Date)
        End Get
    End Property
    ReadOnly Property SettlementDate As DateTime Implements IOptionQuote.SettlementDate
        Get
            Return If(Me._companyPrices?.Calendar Is Nothing, #1/1/2000#, Me._companyPrices.Calendar.SpotDate(Me.SymbolObject.CCY1, Me.SymbolObject.CCY2, Me.ResolveDate(True)).Date)
        End Get
    End Property
    Property CutTime As TimeSpan Implements IOptionQuote.CutTime
        Get
            If Me._cachedExpiryOffset Is Nothing Then
                Dim settings As IPricesSettings = Me.lookupModel0Cache
                ' A text expiration takes its time of day from the settings' expiration date,
                ' while a dated one asks the settings indexer for that date, with a missing date
                ' passed as DateTime.MinValue.
                If Me._expiration.TextValue IsNot Nothing AndAlso settings IsNot Nothing Then Return settings.ExpirationDate.TimeOfDay
                If settings IsNot Nothing Then Return DirectCast(settings, CPricesSettings)(Me._expiration.DateValue.GetValueOrDefault(DateTime.MinValue))
            End If
            ' Reached when a value is cached or no settings exist; in the latter case it yields
            ' MinValue's time of day, which is zero.
            Return Me._cachedExpiryOffset.GetValueOrDefault(DateTime.MinValue.TimeOfDay)
        End Get
        Set(ByVal value As TimeSpan)
            Me._cachedExpiryOffset = value
        End Set
    End Property
    Property ExpirationDate As DateTime Implements IOptionQuote.ExpirationDate
        Get
            With Me._expiration
                ' A dated expiration is its date part plus the cut time, so 3/15 with a 10:00 cut
                ' gives 3/15 10:00.
                If .TextValue Is Nothing Then Return .DateValue.GetValueOrDefault(DateTime.MinValue).Date + Me.CutTime
            End With
            Dim settings As IPricesSettings = Me.lookupModel0Cache
            Return If(settings Is Nothing, DateTime.MinValue, settings.ExpirationDate)
        End Get
        Set(ByVal value As DateTime)
            Me._expiration.SetDate(value)
            ' Clearing the cached offset makes CutTime derive its value from the settings again
            ' for the new date.
            Me._cachedExpiryOffset = Nothing
        End Set
    End Property
    Public ReadOnly Property DaysToExpire As Double Implements IOptionQuote.DaysToExpire
        Get
            ' Empty currency codes are passed here, unlike DaysToExpireWhole, which passes the
            ' pair's currencies.
            Return Me._companyPrices.Calendar.CalendarDaysFractional(Me.ResolveDate(True), Me.ExpirationDate, "", "")
        End Get
    End Property
    Public ReadOnly Property DaysToExpireWhole As Long Implements IOptionQuote.DaysToExpireWhole
        Get
            With Me.SymbolObject
                Return Me._companyPrices.Calendar.CalendarDaysCount(Me.ResolveDate(True), Me.ExpirationDate, .CCY1, .CCY2)
            End With
        End Get
    End Property
    Private Shared Function ClampValue(ByVal lower As Double, ByVal upper As Double, ByVal value As Double) As Double
        Dim result As Double
        Dim clamped As Double

        ' Zero is returned unchanged, and a bound applies only when it is positive: with lower 0.1
        ' and upper 0.5, 0.7 gives 0.5, -0.2 gives 0.1, and 0 stays 0.
        If value <> 0 Then
            clamped = value
            If (lower > 0 And clamped < lower) Then
                clamped = lower
            End If
            If (upper > 0 And clamped > upper) Then
                clamped = upper
            End If
            result = clamped
        Else : result = 0
        End If
        Return result
    End Function
#End Region

End Class
End Namespace
