' Wraps a company-prices object with per-option settings for one expiry and reads its values back.
' Most configuration comes from the "sharedsettingsforcompanyprices" section of that prices
' object: rates, month-indexed level lists and feed lists. Each override field replaces its
' configured value while it is set. Computed results (underlying, forward, volatility, interest
' rates, entry date) are read from the account option data cache that GetAccountCache returns for
' a price type. IRUsed calls ResolvePrice first so that the cache holds current levels before it
' is read.
Option Strict On

Imports FxBPricesInterfaces
Imports FxBPrices.modIOUtils
Imports System.Collections.Specialized
Imports System.Globalization
Imports ElsymLogger


Namespace FxBPrices
Partial Public Class COptionQuote
    Implements IOptionQuote, IDisposable

    Private _optionType As fxbOptionType = fxbOptionType.Call_Option

    ''' <summary>
    ''' The interface view of the prices object; _companyPrices2 refers to the same instance as the
    ''' concrete class.
    ''' </summary>
    Private _companyPrices As ICompanyPrices

    Private _companyPrices2 As CCompanyPrices

    Private _expiryDate As Date? = Nothing

    ''' <summary>
    ''' Replaced with a fresh instance whenever the override feed list changes.
    ''' </summary>
    Private _cacheStamp As FxOptionCache.OptionCache = New FxOptionCache.OptionCache

    ''' <summary>
    ''' Integer feed IDs parsed by SetOverrideFeeds. Nothing means no override is in place.
    ''' </summary>
    Private _feedSettingsCache As ArrayList

    Private _extraState As Object
    Private _auxiliaryState As Object
    Private _forwardRateOverride As Double?
    Private _domesticInterestOverride As Double?
    Private _foreignInterestOverride As Double?
    Private _maxTradeableAgeOverride As Object
    Private _dateOfOptionOverride As Date?
    Private _aggregateFeedTypeOverride As AggregateFeedType?
    Private _aggregateShowDepthOverride As Boolean?
    Private _aggregateIncludeOutOfRangeVols As Boolean = False
    Private _atmAdjustment As Double = 0
    ''' <summary>
    ''' Returned and set through the CacheTimeout_ms interface property; 250 is only the starting
    ''' value.
    ''' </summary>
    Private _cacheTimeoutMs As Integer = 250
    Private _expiration As DateOrTextKey = New DateOrTextKey
    Private _cachedExpiryOffset As TimeSpan? = Nothing
    Private _keyedCache As HybridDictionary
    Private _contractStyle As OptionContractStyle? = Nothing
    Private mDefaultDealType As String = Nothing
    Private _alternateLabel As String = Nothing
    Public RoundDecimals As Integer = 6
    Public RoundLevelsDecimals As Integer = 6
    Public NoDataBehavior As NoDataHandlingMode = NoDataHandlingMode.Undefined
    Public UseSharedPriceDepthCache As Boolean = False
    Private _depthCacheFlag As Boolean = False

    Public Sub New(ByRef r As ICompanyPrices, x As Date?)
        Me.New(r, x, Nothing)
    End Sub

    ''' <summary>
    ''' The parameter is only read, never reassigned, even though it is ByRef. CType throws
    ''' InvalidCastException when the object is not a CCompanyPrices. A Nothing key leaves the
    ''' default DateOrTextKey in place.
    ''' </summary>
    Friend Sub New(ByRef r As ICompanyPrices, x As Date?, y As DateOrTextKey)
        _companyPrices = r
        'point to same object
        _companyPrices2 = CType(_companyPrices, CCompanyPrices)
        If Not y Is Nothing Then
            _expiration = y
        End If
        _expiryDate = x
    End Sub


    Private Sub TraceCall(r As String)
    End Sub

    Friend ReadOnly Property Prices() As CCompanyPrices
        Get
            Return _companyPrices2
        End Get
    End Property

    ''' <summary>
    ''' Looks up the price entry by the expiration key and the date from ResolveDate(False). Returns
    ''' Nothing when there is no prices object or no matching entry. TraceCall has an empty body, so
    ''' the tracing calls have no effect.
    ''' </summary>
    Private ReadOnly Property lookupModel0Cache() As IPricesSettings
        Get
            Dim entry As CCompanyPrices.PriceEntry
            TraceCall("begin lookupModel0Cache")
            Try
                If Not _companyPrices2 Is Nothing Then
                    entry = _companyPrices2(_expiration, ResolveDate(False))
                    If Not entry Is Nothing Then
                        Return entry.PricesSettings
                    End If
                End If
            Finally
                TraceCall("")
            End Try
            Return Nothing
        End Get
    End Property


    Private Property IOptionQuote_CacheTimeout_ms As Integer Implements IOptionQuote.CacheTimeout_ms
        Get
            Return _cacheTimeoutMs
        End Get
        Set(value As Integer)
            _cacheTimeoutMs = value
        End Set
    End Property

    ''' <summary>
    ''' Default indexer, so quote(priceType) returns the settings date from the cache for that price
    ''' type.
    ''' </summary>
    Default Public ReadOnly Property EntryDateUsed(ByVal PriceType As PriceValueTypes) As Date
        Get
            Return GetAccountCache(PriceType).settingsDate
        End Get
    End Property

    ''' <summary>
    ''' Returns an empty list, not Nothing, when no prices object is attached.
    ''' </summary>
    Private ReadOnly Property ShowModelIfDealMode0() As ArrayList
        Get
            Dim s_v As New ArrayList
            If Not _companyPrices2 Is Nothing Then
                s_v = _companyPrices2.GetConfigurationList("sharedsettingsforcompanyprices", "ShowModelIfDealMode0", "")
            End If
            Return s_v
        End Get
    End Property


    ''' <summary>
    ''' gets / stores the trader IDs that allow
    ''' us to access the averaged quote
    ''' </summary>
    ''' <param name="FeedsCSV"></param>
    ''' <remarks></remarks>
    Public Sub SetOverrideFeeds(ByVal FeedsCSV As String)
        ' The cache stamp is renewed before parsing, so even a call that later throws on a bad
        ' item discards it.
        _cacheStamp = New FxOptionCache.OptionCache

        ' An empty or whitespace-only string clears the overrides instead of setting an empty
        ' list.
        If Len(Trim(FeedsCSV)) = 0 Then
            UnsetOverrideFeeds()
            Exit Sub
        End If
        Dim s_feeds As New ArrayList
        Dim v = Split(FeedsCSV, ",")
        For k = 0 To v.Length - 1
            Dim h = v(k)
            ' Each item must convert with CInt; "1,,2" throws on the empty item and the
            ' previous overrides stay in place.
            s_feeds.Add(CInt(h))
        Next
        ' The list is assigned only after every item has converted, so a failed parse never leaves
        ' a partial list.
        _feedSettingsCache = s_feeds
    End Sub

    ''' <summary>
    ''' reverts to using live feeds
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub UnsetOverrideFeeds()
        _feedSettingsCache = Nothing
    End Sub

    ''' <summary>
    ''' the override for the maximum tradeable settings age in milliseconds
    ''' </summary>
    ''' <value></value>
    ''' <returns>nothing, or the numeric value in ms</returns>
    ''' <remarks></remarks>
    Public Property OverrideMaxTradeableSettingsAgeMilliseconds() As Object
        Get
            'it can be empty
            If _maxTradeableAgeOverride Is Nothing Then
                Return Nothing
            End If
            ' A stored value that is not numeric reads back as Nothing. For example, "500" returns
            ' 500.0, while "abc" returns Nothing, and the configured value is then used.
            If IsNumeric(_maxTradeableAgeOverride) Then
                Return CDbl(_maxTradeableAgeOverride)
            Else
                Return Nothing
            End If
        End Get
        Set(value As Object)
            _maxTradeableAgeOverride = value
        End Set
    End Property


    ''' <summary>
    ''' uses the override if set, otherwise the configured value. We always call this to get the value.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private ReadOnly Property MaxTradeableSettingsAgeMilliseconds As Double
        Get
            Dim s_value As Object
            Dim s_ret As Double
            s_value = OverrideMaxTradeableSettingsAgeMilliseconds()
            If s_value Is Nothing Then
                ' Falls back to the configured value, with Double.MaxValue as the default. The
                ' prices object is used here without a Nothing check.
                s_ret = _companyPrices2.GetConfigurationDouble( _
                 "sharedsettingsforcompanyprices", "MaxTradeableSettingsAgeMilliseconds", _
                 Double.MaxValue, _
                 #9/9/9999#)
            Else
                s_ret = CDbl(s_value)
            End If
            Return s_ret
        End Get
    End Property

    ''' <summary>
    ''' The integer is used as the configuration key name. The result is 0 when there is no prices
    ''' object, and otherwise the configured double with a default of 0.
    ''' </summary>
    Private Function LookupRate(ByVal r As Integer) As Double
        Dim s_interval As Double
        s_interval = 0
        If Not _companyPrices2 Is Nothing Then
            s_interval = _companyPrices2.GetConfigurationDouble("sharedsettingsforcompanyprices", _
                                              r.ToString, 0, #9/9/9999#)

        End If
        Return s_interval
    End Function

    Private Function LookupBackupRate(ByVal r As Integer) As Double
        Dim s_v As Double

        s_v = 0

        If Not _companyPrices2 Is Nothing Then
            s_v = _companyPrices2.GetConfigurationDouble("sharedsettingsforcompanyprices", _
                                                  r.ToString, 0, #9/9/9999#)
        End If

        Return s_v
    End Function

    'get the value for the expiration month from the node list
    Private Function ParseRateForMonth(ByVal r As Integer) As Double
        Dim s_levels As ArrayList
        Dim s_v As Double = 0
        If Not _companyPrices2 Is Nothing Then
            s_levels = _companyPrices2.GetConfigurationList("sharedsettingsforcompanyprices", r.ToString, "")
            If Not s_levels Is Nothing Then
                If s_levels.Count - 1 >= Me.ExpirationDate.Month - 1 Then
                    s_v = Double.Parse(s_levels(Me.ExpirationDate.Month - 1).ToString, CultureInfo.InvariantCulture)
                End If
            End If
        End If
        Return s_v

    End Function

    ''' <summary>
    ''' Uses the same month-indexed lookup as ParseRateForMonth: index Month - 1, returning 0 when
    ''' the list is too short.
    ''' </summary>
    Private Function ParseRateForMonthAlt(ByVal r As Integer) As Double
        Dim s_levels As ArrayList
        Dim s_v As Double = 0
        If Not _companyPrices2 Is Nothing Then
            s_levels = _companyPrices2.GetConfigurationList("sharedsettingsforcompanyprices", r.ToString, "")
            If Not s_levels Is Nothing Then
                If s_levels.Count - 1 >= Me.ExpirationDate.Month - 1 Then
                    s_v = Double.Parse(s_levels(Me.ExpirationDate.Month - 1).ToString, CultureInfo.InvariantCulture)
                End If
            End If
        End If
        Return s_v
    End Function

    ''' <summary>
    ''' A feed is usable only when its lp ID has a configuration list. A feed whose DisplayID equals
    ''' its BaseID is then accepted without checking the month. Any other feed needs a non-zero
    ''' entry for the expiry month; for a May expiry with list "0,0,0,0,1.2" this returns True.
    ''' </summary>
    Private Function IsFeedUsable(ByVal r As OptionFeedInfo) As Boolean
        Dim s As ArrayList
        Dim f_isOpen As Boolean
        'if feeds are disabled/blocked for a currency then it is set to zero.


        s = Nothing
        f_isOpen = False
        If Not _companyPrices2 Is Nothing Then
            s = _companyPrices2.GetConfigurationList("sharedsettingsforcompanyprices", _
                                                      r.BTLP_lpID.ToString, "")
        End If

        If Not s Is Nothing Then
            If r.DisplayID = r.BaseID Then
                f_isOpen = True
            Else
                'we know it is open for business right now if there is a price in this Eg "May'10" 
                If s.Count - 1 >= Me.ExpirationDate.Month - 1 Then
                    If Double.Parse(s(Me.ExpirationDate.Month - 1).ToString, CultureInfo.InvariantCulture) <> 0 Then
                        f_isOpen = True
                    End If
                End If

            End If
        End If
        Return f_isOpen
    End Function

    ''' <summary>
    ''' Returns 0 when GetAccountCache gives Nothing.
    ''' </summary>
    Private Function GetUnderlyingRate(ByVal r As PriceValueTypes) As Double
        Dim s_account_option_cache As accountOptionDataCache
        s_account_option_cache = GetAccountCache(r)
        'if the cache is nothing then
        'underlying rate ==0
        Dim ret As Double

        ret = 0
        If Not s_account_option_cache Is Nothing Then
            ret = s_account_option_cache.underlyingRate
        End If
        Return ret
    End Function

    'this is a different function do not mix up with above.
    Private Function GetUnderlyingValueType1(ByVal r As PriceValueTypes) As Double
        Dim s_account_option_cache As accountOptionDataCache
        s_account_option_cache = GetAccountCache(r)
        'if the cache is nothing then
        'underlying lookup ==0
        Dim ret As Double

        ret = 0
        If s_account_option_cache Is Nothing Then
            Exit Function
        End If
        Return CDbl(s_account_option_cache.underlying(PriceValueTypes.call_put))
    End Function

    'this is a different function do not mix up with above.
    Private Function GetUnderlyingValueType2(ByVal r As PriceValueTypes) As Double
        Dim s_account_option_cache As accountOptionDataCache
        s_account_option_cache = GetAccountCache(r)
        'if the cache is nothing then
        'underlying lookup ==0
        Dim ret As Double

        ret = 0
        If s_account_option_cache Is Nothing Then
            Exit Function
        End If
        Return CDbl(s_account_option_cache.underlying(PriceValueTypes.cash_premiumAdjustedDelta))
    End Function

    ''' <summary>
    ''' Unlike the underlying getters, this reads the cache without a Nothing check.
    ''' </summary>
    Private Function GetForwardRate(ByVal r As PriceValueTypes) As Double
        Return GetAccountCache(r).ForwardRate
    End Function

    Private Function GetForwardIntrinsicValue(ByVal r As PriceValueTypes) As Double
        Return Me.GetAccountCache(r).ForwardIntrinsicValue
    End Function

    Private Function GetSpotIntrinsicValue(ByVal r As PriceValueTypes) As Double
        Return GetAccountCache(r).SpotIntrinsicValue
    End Function

    ''' <summary>
    ''' Returns the trader volatility from the cache. With no cache the function ends without a
    ''' Return, so it yields the Double default of 0.
    ''' </summary>
    Public Function VolatilityUsed(ByVal PriceType As PriceValueTypes) As Double

        Dim s_account_option_cache As accountOptionDataCache
        s_account_option_cache = GetAccountCache(PriceType)
        'if the cache is nothing then
        'volatility ==0
        Dim ret As Double

        ret = 0
        If Not s_account_option_cache Is Nothing Then
            Return s_account_option_cache.volatility.Trader
        End If

    End Function

    ''' <summary>
    ''' returns the interest rates used to compute option values.
    ''' </summary>
    ''' <param name="priceType"></param>
    ''' <returns>end user price value </returns>
    ''' <remarks></remarks>
    Public Function IRUsed(ByVal priceType As PriceValueTypes) As InterestRates
        'end user value
        Dim s_accountdata As accountOptionDataCache
        ' The level of the type (the mid one too) is built before it is read.
        ResolvePrice(priceType, False, True)
        ' The cache is read only after ResolvePrice has run for the same price type.
        s_accountdata = Me.GetAccountCache(priceType)

        If Not s_accountdata Is Nothing Then
            Return s_accountdata.interestRates
        Else
            ' With no cache, the shared default interest rate set is returned instead of Nothing.
            Return modSharedFunctions.InterestRateSet
        End If

    End Function

End Class

End Namespace
