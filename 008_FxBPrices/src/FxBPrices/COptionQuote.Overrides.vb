' Holds the user overrides for an option quote and the pricing helpers that use them. Most
' override setters replace _cacheStamp with a new FxOptionCache.OptionCache whenever an input to
' pricing changes. The IOptionQuote members wrap the internal getters in Try/Catch. They return
' zero on failure, or fall back to a mid price or to ComputeForwardRate, which itself honours
' OverrideForwardRate. SolveImpliedVolatility runs a bounded Newton iteration driven by
' SpotOverride and the resolved volatility.
Option Strict On
Option Explicit On

Imports FxBPricesInterfaces.clsPricesProvider
Imports FxBPricesInterfaces
Imports FxBPrices.CFXCalendar
Imports ElsymLogger.clsLogMessages
Imports BridgeTraderInterfaces
Imports FxBPricesInterfaces.modFunctions

Namespace FxBPrices
	Partial Public Class COptionQuote
		Implements IDisposable, IOptionQuote

#Region "Properties"

		''' <summary>
		''' Returns Nothing when no override is set, and assigning Nothing clears it; any assignment
		''' resets the cache stamp.
		''' </summary>
		Public Property OverrideForeignInterest() As Double?
			Get
				If _foreignInterestOverride.HasValue Then
					If IsNumeric(_foreignInterestOverride) Then Return _foreignInterestOverride.Value
				End If
				Return Nothing
			End Get
			Set(ByVal value As Double?)
				If value.HasValue Then
					If Not IsNumeric(value) Then Return
				End If
				_foreignInterestOverride = value
				_cacheStamp = New FxOptionCache.OptionCache
			End Set
		End Property

		Public Property OverrideDomesticInterest() As Double?
			Get
				If _domesticInterestOverride.HasValue Then
					If IsNumeric(_domesticInterestOverride) Then Return _domesticInterestOverride.Value
				End If
				Return Nothing
			End Get
			Set(ByVal value As Double?)
				If value.HasValue Then
					If Not IsNumeric(value) Then Return
				End If
				_domesticInterestOverride = value
				_cacheStamp = New FxOptionCache.OptionCache
			End Set
		End Property

		Public Property OverrideDateOfOption() As Date?
			Get
				Return _dateOfOptionOverride
			End Get
			Set(ByVal value As Date?)
				' Skips the cache reset when nothing changes. If both old and new are Nothing,
				' both GetValueOrDefault calls give the default date, Compare returns 0, and the
				' property exits.
				If value.HasValue = _dateOfOptionOverride.HasValue AndAlso Date.Compare(value.GetValueOrDefault, _dateOfOptionOverride.GetValueOrDefault) = 0 Then Exit Property
				_dateOfOptionOverride = value
				_cacheStamp = New FxOptionCache.OptionCache
			End Set
		End Property

		''' <summary>
		''' Object-typed: a non-numeric value such as "abc" is ignored and the previous value is
		''' kept, while a numeric string "1.25" is stored and read back as the Double 1.25.
		''' </summary>
		Public Property OverrideUnderlyingValue() As Object
			Get
				If _extraState Is Nothing Then Return Nothing
				If IsNumeric(_extraState) Then
					Return CDbl(_extraState)
				Else
					Return Nothing
				End If
			End Get
			Set(ByVal value As Object)
				If value IsNot Nothing Then
					If Not IsNumeric(value) Then Return
				End If
				_extraState = value
				_cacheStamp = New FxOptionCache.OptionCache
			End Set
		End Property

		Public Property OverrideAggregateFeedType() As AggregateFeedType?
			Get
				Return _aggregateFeedTypeOverride
			End Get
			Set(ByVal value As AggregateFeedType?)
				_aggregateFeedTypeOverride = value
				_cacheStamp = New FxOptionCache.OptionCache
			End Set
		End Property

		Public Property AggregateFeedIncludeOutOfRangeVols() As Boolean
			Get
				Return _aggregateIncludeOutOfRangeVols
			End Get
			Set(ByVal value As Boolean)
				_aggregateIncludeOutOfRangeVols = value
				_cacheStamp = New FxOptionCache.OptionCache
			End Set
		End Property

		''' <summary>
		''' Unlike the other overrides, this setter leaves _cacheStamp unchanged.
		''' </summary>
		Public Property OverrideAggregateShowDepth() As Boolean?
			Get
				Return _aggregateShowDepthOverride
			End Get
			Set(ByVal value As Boolean?)
				_aggregateShowDepthOverride = value
			End Set
		End Property

		Public Property OverrideForwardRate() As Double?
			Get
				If _forwardRateOverride Is Nothing Then Return Nothing
				Return _forwardRateOverride.GetValueOrDefault
			End Get
			Set(ByVal value As Double?)
				_forwardRateOverride = value
				_cacheStamp = New FxOptionCache.OptionCache
			End Set
		End Property

		Public Property OverrideVolatility() As Object
			Get
				If _auxiliaryState Is Nothing Then Return Nothing
				If IsNumeric(_auxiliaryState) Then
					Return CDbl(_auxiliaryState)
				Else
					Return Nothing
				End If
			End Get
			Set(ByVal value As Object)
				If value IsNot Nothing Then
					If Not IsNumeric(value) Then Return
				End If
				_auxiliaryState = value
				_cacheStamp = New FxOptionCache.OptionCache
			End Set
		End Property

		''' <summary>
		''' Plain stored value; the setter does not reset _cacheStamp.
		''' </summary>
		Public Property ATMVolatilityAdjustment() As Double
			Get
				Return _atmAdjustment
			End Get
			Set(ByVal value As Double)
				_atmAdjustment = value
			End Set
		End Property

#End Region

		''' <summary>
		''' Newton iteration on estimate, starting from spotRate, so that CalculateVegaValue matches
		''' SpotOverride, with CalculateDigitalPremium as the slope. Returns 0 when the target is 0,
		''' spotRate is at most 0, calendar days are at most 0, no volatility is found, or the final
		''' estimate is not positive.
		''' </summary>
		Private Function SolveImpliedVolatility(ByVal spotRate As Double, ByVal strikeRate As Double, ByVal daysToExpiry As dteDayCache, ByVal timeToExpiry As Double, ByRef nearContext As CalendarContext, ByRef farContext As CalendarContext, ByVal interestRate As Double, ByVal feedType As FeedTypes, ByVal domesticRate As Double, ByVal foreignRate As Double, Optional ByVal fixedVolatility As Double = Double.MinValue) As Double
			Dim estimate, target, stepSize As Double
			Dim iteration As Integer
			Dim volatility As Double
			Dim vol As volCache
			Dim nearStatus, farStatus As volStatusCache
			Dim result As Double = 0
			Dim vegaValue, premiumSlope As Double
			Dim settings As IPricesSettings

			estimate = spotRate
			target = SpotOverride.GetValueOrDefault()

			If Not (target = 0 Or spotRate <= 0 Or daysToExpiry.calendar <= 0) Then
				stepSize = 1
				iteration = 0
				volatility = 0

				' The valuation below is always computed for internalOptionType, so the target's
				' sign is flipped when OptionType differs.
				If OptionType <> internalOptionType Then target *= -1

				' Stops once a step is no larger than 1e-6 in magnitude, or after 100 iterations,
				' whichever comes first.
				While Math.Abs(stepSize) > 0.000001 And iteration < 100
					' Double.MinValue means no fixed volatility was passed. The volatility is then
					' re-resolved on each pass, because the lookup depends on the current
					' estimate.
					If fixedVolatility = Double.MinValue Then
						settings = nearContext.Settings
						nearStatus = ResolveVolatilityCache(settings, feedType, estimate, strikeRate, True)
						' With no far calendar, the near cache is used alone; otherwise
						' BuildVolCache combines the near and far caches by their day counts.
						If farContext Is Nothing Then
							vol = volCache.CreateCache(nearStatus)
						Else
							settings = farContext.Settings
							farStatus = ResolveVolatilityCache(settings, feedType, estimate, strikeRate, True)
							vol = BuildVolCache(daysToExpiry, timeToExpiry, nearContext.DayCache, farContext.DayCache, nearStatus, farStatus, AllowOneOfOutRangeMaxDTE)
						End If
						' A missing volatility forces estimate to 0, so the function returns 0.
						If vol.Status = volStatus.NONE Then
							estimate = 0
							Exit While
						End If
						volatility = vol.Raw
					Else
						volatility = fixedVolatility
					End If

					vegaValue = CalculateVegaValue(internalOptionType, spotRate, estimate, interestRate, volatility, domesticRate, foreignRate, daysToExpiry.daysInYear)
					premiumSlope = CalculateDigitalPremium(internalOptionType, spotRate, estimate, interestRate, volatility, domesticRate, foreignRate, False, daysToExpiry.daysInYear)
					' Example: target 0.5, vegaValue 0.45 and premiumSlope 0.1 give a step of 0.5,
					' so estimate rises by 0.5.
					stepSize = (target - vegaValue) / premiumSlope
					estimate -= stepSize
					iteration += 1
				End While

				If estimate > 0 Then result = estimate
			End If

			Return result
		End Function

#Region "Derived Methods mapped to Bridge Integration"

		''' <summary>
		''' An override takes precedence. Otherwise F = S·(1+rd·d/360)/(1+rf·d/360), for example
		''' S=1.2, rd=0.05, rf=0.02, d=90 gives 1.2·1.0125/1.005 ≈ 1.20896. Rates outside the open
		''' range (-1, 1) yield 0.
		''' </summary>
		Private Function ComputeForwardRate(ByVal underlyingRate As Double, ByVal rates As InterestRates, ByVal daysToValue As Double, ByVal daysInYear As Integer) As Double
			Dim forwardRate As Double
			Dim foreignFactor As Double

			If OverrideForwardRate.HasValue Then
				forwardRate = OverrideForwardRate.Value
			Else
				If rates.Domestic > -1 And rates.Domestic < 1 And rates.Foreign > -1 And rates.Foreign < 1 Then
					foreignFactor = 1 + rates.Foreign * daysToValue / 360.0#
					' A zero denominator, where rf·d/360 = -1, is replaced by 1 to avoid dividing
					' by zero.
					If foreignFactor = 0 Then foreignFactor = 1
					forwardRate = underlyingRate * (1 + rates.Domestic * daysToValue / 360.0#) / foreignFactor
					' Non-finite results are reported as 0, the same value returned for invalid
					' rates.
					If Double.IsInfinity(forwardRate) Or Double.IsNaN(forwardRate) Then forwardRate = 0
				Else
					forwardRate = 0
				End If
			End If
			Return forwardRate
		End Function

		Public Function Price_(priceType As PriceValueTypes, gr As Boolean, incs As Boolean) As Double
			Return GetRoundedPrice(priceType, gr, incs)
		End Function

		''' <summary>
		''' gr selects RoundDecimals; otherwise RoundLevelsDecimals is used.
		''' </summary>
		Private Function GetRoundedPrice(ByVal priceType As PriceValueTypes, ByVal gr As Boolean, ByVal incs As Boolean) As Double
			Dim decimals As Integer
			If gr Then
				decimals = RoundDecimals
			Else
				decimals = RoundLevelsDecimals
			End If
			Return RoundToDecimals(ResolvePrice(priceType, gr, incs), decimals)
		End Function

#End Region

#Region "IPricesProvider Implementation"

		''' <summary>
		''' Any exception from the intrinsic-value calculation is turned into 0.
		''' </summary>
		Friend Function GetPriceSafe(priceType As PriceValueTypes) As Double
			Try
				Return GetForwardIntrinsicValue(priceType)
			Catch ex As Exception
				Return 0.0#
			End Try
		End Function

		Private Function UnderlyingValue(ByVal priceType As PriceValueTypes) As Double Implements IOptionQuote.UnderlyingValue
			Dim d As Double
			Try
				d = GetUnderlyingRate(priceType)
			Catch ex As Exception
				d = 0
			End Try
			' A zero result, or the enum's default priceType, falls back to the SiteRaw mid price
			' of _companyPrices.
			If d = 0 Or priceType = Nothing Then
				d = GetMidPrice(_companyPrices.Prices, PriceSource.SiteRaw)
			End If
			Return d
		End Function

		Private Function ForwardRate(priceType As PriceValueTypes) As Double Implements IOptionQuote.ForwardRate
			Dim accountCache As accountOptionDataCache
			Dim r As Double = 0.0#
			Try
				r = GetForwardRate(priceType)
			Catch ex As Exception
				r = 0
			End Try
			Try
				' A zero forward rate, or the default priceType, is recomputed from the account
				' cache through ComputeForwardRate.
				If r = 0 Or priceType = Nothing Then
					accountCache = GetAccountCache(priceType)
					r = ComputeForwardRate(accountCache.underlyingRate, accountCache.interestRates, accountCache.dte_calculate_value, accountCache.daysToExpire.daysInYear)
				End If
			Catch ex As Exception
				' Assigning Nothing to a Double sets it to 0, so failures return 0.
				r = Nothing
			End Try
			Return r
		End Function

		Private Function SpotIntrinsicValue(ByVal priceType As PriceValueTypes) As Double Implements IOptionQuote.SpotIntrinsicValue
			Try
				Return GetSpotIntrinsicValue(priceType)
			Catch ex As Exception
				Return 0.0#
			End Try
		End Function

#End Region

		''' <summary>
		''' Passes gr False and incs True, so the result is rounded to RoundLevelsDecimals.
		''' </summary>
		Private Function PriceData(ByVal priceType As PriceValueTypes) As Double Implements IOptionQuote.PriceData
			Return GetRoundedPrice(priceType, False, True)
		End Function

		''' <summary>
		''' Same arguments as PriceData, but the result is not rounded.
		''' </summary>
		Private Function PriceDataUnrounded(ByVal priceType As PriceValueTypes) As Double Implements IOptionQuote.PriceDataUnrounded
			Return ResolvePrice(priceType, False, True)
		End Function

	End Class

End Namespace
