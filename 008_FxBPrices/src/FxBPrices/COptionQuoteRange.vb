' Builds a range of option quotes for one company's prices from one of three sources: a
' caller-supplied list of deltas, a caller-supplied list of strikes, or a generated ladder of Size
' strikes spaced by StrikeIncrement around the underlying mid price. Deltas take precedence over
' strikes, and strikes over the ladder, in Count, FirstIndex, AtTheMoneyIndex, StrikePrice and
' Item. Item creates a new COptionQuote for each request and copies this range's feeds, no-data
' behavior, overrides, option type and cache timeout onto it. The generated ladder is held in
' m_StrikeCache, stamped with m_CacheDate, and rebuilt when an index is missing or CacheTimeout_ms
' has passed. Setters that change the ladder's inputs clear the cache.
Imports FxBPricesInterfaces

Namespace FxBPrices
Public Class COptionQuoteRange
    Implements IOptionQuoteRange

    ''' <summary>
    ''' Passed to every quote built in Item; the public CalculateAllPriceTypes property neither
    ''' reads nor writes this field, so it stays True.
    ''' </summary>
    Private m_CalculateAllPriceTypes As Boolean = True

#Region "Constructor"
    ''' <summary>
    ''' In AtTheMoneyIndex, fxbAnyType places the estimated at-the-money point at a different ladder
    ''' position than a specific option type does.
    ''' </summary>
    Private m_OptionType As fxbOptionType = fxbOptionType.fxbAnyType ' Value set when we start workinkg on the option usually
    Private m_SetStrikeFromDelta As Boolean = True
    ''' <summary>
    ''' Used by StrikeIncrementPips to reach the symbol's pip size.
    ''' </summary>
    Friend ReadOnly Property CompanyPrices As ICompanyPrices
        Get
            Return m_objCompanyPrices
        End Get
    End Property
    Private m_objCompanyPrices As ICompanyPrices
    Private m_objCCompanyPrices As CCompanyPrices
    ''' <summary>
    ''' Set only by the constructor. It is separate from m_DateOfOption, which OverrideDateOfOption
    ''' sets. DateOfOption prefers m_DateOfOption and falls back to resolving this value through
    ''' COptionQuote.ResolveCompanyDate.
    ''' </summary>
    Private m_OverrideDateOfOption As Date?
    ''' <summary>
    ''' Holds either an expiration date, from the ExpirationDate setter, or a tenor text, from the
    ''' ExpirationTenor setter. Whether TextValue is Nothing decides which PricesSettings lookup
    ''' StrikeIncrement uses. The key is also handed to each quote that Item builds.
    ''' </summary>
    Private m_CompiledOptionKey As New COptionQuote.DateOrTextKey

    Public Sub New(ByRef r As ICompanyPrices, x As Date?)
        m_objCompanyPrices = r
        m_OverrideDateOfOption = x
        ' Fails with an invalid cast if r is an ICompanyPrices implementation other than
        ' CCompanyPrices; a Nothing argument stays Nothing.
        m_objCCompanyPrices = CType(m_objCompanyPrices, CCompanyPrices)
    End Sub
#End Region

    ''' <summary>
    ''' Maps ladder indexes 1..Count to boxed Double strikes.
    ''' </summary>
    Private m_StrikeCache As New Hashtable
    Private m_CacheDate As Date

    ''' <summary>
    ''' Two thirds by default: with Size 60, round(60 × 0.6667) = 40, which AtTheMoneyIndex turns
    ''' into position 20 for any type or 40 for a specific type.
    ''' </summary>
    Private m_PercentageOutOfMoney As Double = 0.6666666666666666
    Public Property PercentageOutOfMoney As Double Implements IOptionQuoteRange.PercentageOutOfMoney
        Get
            Return m_PercentageOutOfMoney
        End Get
        Set(value As Double)
            ' Returning early on an unchanged value keeps the cached ladder.
            If (m_PercentageOutOfMoney = value) Then Exit Property
            m_PercentageOutOfMoney = value
            m_StrikeCache.Clear()
        End Set
    End Property
    ''' <summary>
    ''' Used as the ladder length only when neither deltas nor strikes are set.
    ''' </summary>
    Private m_Size As Integer = 60

    Public Property Size As Integer Implements IOptionQuoteRange.Size
        Get
            Return m_Size
        End Get
        Set(value As Integer)
            If (value = m_Size) Then Exit Property
            m_Size = value
            m_StrikeCache.Clear()
        End Set
    End Property
    ''' <summary>
    ''' Nothing means the increment comes from the first settings model instead.
    ''' </summary>
    Private m_StrikeIncrement As Double?

    Public Property StrikeIncrement As Double Implements IOptionQuoteRange.StrikeIncrement
        Get
            Dim theSetting As IPricesSettings = Nothing
            Dim R As Double = 0
            ' An explicit increment wins. Otherwise the first settings model is asked for the
            ' date-keyed settings, or for the tenor-keyed settings as of DateOfOption.
            If (m_StrikeIncrement.HasValue) Then
                R = m_StrikeIncrement.GetValueOrDefault()
            Else
                If (Not m_objCompanyPrices Is Nothing) Then
                    If (Not m_objCompanyPrices.SettingsModels(0) Is Nothing) Then
                        If (m_CompiledOptionKey.TextValue Is Nothing) Then
                            theSetting = m_objCompanyPrices.SettingsModels(0).PricesSettings(m_CompiledOptionKey.DateValue.GetValueOrDefault())
                        Else
                            theSetting = m_objCompanyPrices.SettingsModels(0).PricesSettings(m_CompiledOptionKey.TextValue, DateOfOption)
                        End If
                    End If
                End If

                If (Not theSetting Is Nothing) Then
                    R = theSetting.SettingsData(SettingValueTypes.StrikeIncrement)
                End If
            End If
            ' A zero from either source becomes 0.00001, so generated strikes never collapse onto
            ' a single value.
            If (R = 0) Then
                R = 0.00001
            End If
            Return R
        End Get
        Set(value As Double)
            ' A value of 0 clears the explicit increment, and only if one is set. Any other value
            ' is stored when it differs. Either change clears the cache.
            If (
                (value = 0 And m_StrikeIncrement.HasValue) _
                Or Not (value = m_StrikeIncrement.GetValueOrDefault())) Then
                m_StrikeIncrement = If(value = 0, CType(Nothing, Double?), value)
                m_StrikeCache.Clear()
            End If
        End Set
    End Property
    ''' <summary>
    ''' Example: an increment of 0.0005 with a pip size of 0.0001 reads as 5 pips. Returning Nothing
    ''' from a Double property yields 0.
    ''' </summary>
    Public Property StrikeIncrementPips As Double Implements IOptionQuoteRange.StrikeIncrementPips
        Get
            With Me.CompanyPrices.Symbol
                If .PipSize = 0 Then Return Nothing
                Return StrikeIncrement / .PipSize
            End With
        End Get
        Set(value As Double)
            ' Nothing assigned to a Double is 0, so this removes the explicit increment and falls
            ' back to settings.
            If value = 0 Then StrikeIncrement = Nothing : Exit Property
            With Me.CompanyPrices.Symbol
                If .PipSize = 0 Then Throw New Exception("pip size is not defined")
                StrikeIncrement = value * .PipSize
            End With
        End Set
    End Property
    Private m_UnderlyingValue As Object

    ''' <summary>
    ''' Non-numeric values are dropped silently and the previous value is kept; Nothing removes the
    ''' override. The getter returns a Double or Nothing.
    ''' </summary>
    Public Property OverrideUnderlying As Object Implements IOptionQuoteRange.OverrideUnderlying
        Get
            If (m_UnderlyingValue Is Nothing) Then Return Nothing
            If (Not IsNumeric(m_UnderlyingValue)) Then Return Nothing
            Return CDbl(m_UnderlyingValue)
        End Get
        Set(value As Object)
            If (Not value Is Nothing) Then
                If (Not IsNumeric(value)) Then Exit Property
            End If
            m_UnderlyingValue = value
            m_StrikeCache.Clear()
        End Set
    End Property
    Private m_DateOfOption As Date?
    Public Property OverrideDateOfOption As Date? Implements IOptionQuoteRange.OverrideDateOfOption
        Get
            Return m_DateOfOption
        End Get
        Set(value As Date?)
            ' Unlike the other overrides, changing this date does not clear the strike cache.
            If (Nullable.Equals(value, m_DateOfOption)) Then Exit Property
            m_DateOfOption = value
        End Set
    End Property

    Dim m_AtTheMoneyIndex As Integer = 0

    ''' <summary>
    ''' With deltas, returns the index of the first delta whose absolute value is 0.5, or -1 if none
    ''' is. With given strikes, returns 0. Otherwise it returns the index found by the last ladder
    ''' build, or an estimate when that index is 0.
    ''' </summary>
    Private ReadOnly Property AtTheMoneyIndex As Integer Implements IOptionQuoteRange.AtTheMoneyIndex
        Get
            Dim i As Integer, N As Integer
            i = m_AtTheMoneyIndex

            If (Not m_Deltas Is Nothing AndAlso m_Deltas.Length <> 0) Then
                i = -1
                N = m_Deltas.Length - 1
                For j As Integer = 0 To N
                    If (Math.Abs(m_Deltas(j)) = 0.5) Then i = j : Exit For
                Next
                Return i
            End If

            If (Not m_Strikes Is Nothing AndAlso m_Strikes.Length <> 0) Then Return 0

            If (i = 0) Then
                If (m_OptionType = fxbOptionType.fxbAnyType) Then
                    ' Example: Size 60 and a percentage of 2/3 give 60 − 40 = 20 for any type, and
                    ' 40 for a specific type.
                    i = Size - CInt(RoundToDecimals(Size * Me.PercentageOutOfMoney, 0))
                Else
                    i = CInt(RoundToDecimals(Size * Me.PercentageOutOfMoney, 0))
                End If
                If (i < 0) Then i = 0
                ' Clamps the estimate into the ladder; a percentage above 1 would otherwise point
                ' past the end.
                If (i > Size) Then i = Size - 1
            End If
            Return i
        End Get
    End Property

    ''' <summary>
    ''' Given deltas or strikes count from 0; the generated ladder counts from 1.
    ''' </summary>
    Private ReadOnly Property FirstIndex As Integer
        Get
            If (Not m_Deltas Is Nothing AndAlso m_Deltas.Length > 0) OrElse (Not m_Strikes Is Nothing AndAlso m_Strikes.Length > 0) Then Return 0
            Return 1
        End Get
    End Property

    ''' <summary>
    ''' Zero without company prices, whatever lists are set.
    ''' </summary>
    Private ReadOnly Property Count As Integer Implements IOptionQuoteRange.Count
        Get
            If (m_objCompanyPrices Is Nothing) Then Return 0
            If (Not m_Deltas Is Nothing AndAlso m_Deltas.Length > 0) Then Return m_Deltas.Length
            If (Not m_Strikes Is Nothing AndAlso m_Strikes.Length > 0) Then Return m_Strikes.Length
            Return Size
        End Get
    End Property

    Private ReadOnly Property DateOfOption As Date Implements IOptionQuoteRange.DateOfOption

        Get
            If (Not m_DateOfOption Is Nothing) Then Return CType(m_DateOfOption, Date)
            Return COptionQuote.ResolveCompanyDate(m_OverrideDateOfOption, m_objCCompanyPrices)
        End Get
    End Property

    Private Property ExpirationDate As Date Implements IOptionQuoteRange.ExpirationDate

        Get
            ' Builds the quote at the first valid index just to read its expiry; if construction
            ' fails, the default Date is returned. The setter only writes the key.
            Dim Q As IOptionQuote = Me.Item(FirstIndex)
            If (Not Q Is Nothing) Then Return Q.ExpirationDate
            Return Nothing
        End Get
        Set(value As Date)
            m_CompiledOptionKey.SetDate(value)
        End Set
    End Property

    Public Sub SetOverrideFeeds(FeedsCSV As String)
        ' Nothing, an empty string or whitespace-only text all clear the feed override.
        If (Len(Trim(FeedsCSV)) = 0) Then UnsetOverrideFeeds() : Exit Sub
        m_FeedsCSV = FeedsCSV
    End Sub
    ''' <summary>
    ''' Passed to each quote that Item builds.
    ''' </summary>
    Dim m_FeedsCSV As String = Nothing
    Public Sub UnsetOverrideFeeds()
        m_FeedsCSV = Nothing
    End Sub
    ''' <summary>
    ''' Out-of-range indexes throw from Delta or StrikePrice, which are called outside the Try
    ''' blocks. Any failure while building or configuring the quote returns Nothing instead.
    ''' </summary>
    Private ReadOnly Property Item(Index As Integer) As IOptionQuote Implements IOptionQuoteRange.Item
        Get
            Dim ResultOption As IOptionQuote = Nothing
            Dim Strike As Double

            If Not m_Deltas Is Nothing Then
                If m_Deltas.Length <> 0 Then

                    Dim Delta As Double = Me.Delta(Index)

                    Try
                        ResultOption = New COptionQuote(m_objCompanyPrices,
                                                        m_OverrideDateOfOption,
                                                        m_CompiledOptionKey)
                        CType(ResultOption, COptionQuote).SetOverrideFeeds(m_FeedsCSV)
                        ResultOption.Delta = Delta
                        CType(ResultOption, COptionQuote).NoDataBehavior = Me.NoDataBehavior
                        CType(ResultOption, COptionQuote).UseSharedPriceDepthCache = Me.UseSharedPriceDepthCache
                        ResultOption.CalculateAllPriceTypes = m_CalculateAllPriceTypes
                        CType(ResultOption, COptionQuote).OverrideUnderlyingValue = Me.OverrideUnderlying
                        CType(ResultOption, COptionQuote).OverrideDateOfOption = Me.OverrideDateOfOption
                        ResultOption.OptionType = Me.OptionType
                        ResultOption.CacheTimeout_ms = Me.CacheTimeout_ms
                        ' Runs only when this range's SetStrikeFromDelta flag is on, which is the
                        ' default.
                        If Me.SetStrikeFromDelta Then ResultOption.SetStrikeFromDelta(Delta)
                    Catch ex As Exception
                        ResultOption = Nothing
                    End Try

                    Return ResultOption
                End If
            End If

            ' For a generated ladder, valid indexes run from 1 to Count; index 0 gives a strike of
            ' 0.
            Strike = StrikePrice(Index)

            Try
                ResultOption = New COptionQuote(m_objCompanyPrices,
                                                m_OverrideDateOfOption,
                                                m_CompiledOptionKey)
                CType(ResultOption, COptionQuote).SetOverrideFeeds(m_FeedsCSV)
                CType(ResultOption, COptionQuote).NoDataBehavior = Me.NoDataBehavior
                CType(ResultOption, COptionQuote).OverrideDateOfOption = Me.OverrideDateOfOption
                ResultOption.CalculateAllPriceTypes = m_CalculateAllPriceTypes
                CType(ResultOption, COptionQuote).OverrideUnderlyingValue = Me.OverrideUnderlying
                ResultOption.CacheTimeout_ms = Me.CacheTimeout_ms
                CType(ResultOption, COptionQuote).UseSharedPriceDepthCache = Me.UseSharedPriceDepthCache
                ResultOption.OptionType = Me.OptionType
                ResultOption.StrikePrice = Strike
            Catch ex As Exception
                ResultOption = Nothing
            End Try

            Return ResultOption
        End Get
    End Property

    Private Property OptionType As fxbOptionType Implements IOptionQuoteRange.OptionType
        Get
            Return m_OptionType
        End Get
        Set(value As fxbOptionType)
            m_OptionType = value
        End Set
    End Property

    ''' <summary>
    ''' Always reports False and ignores assignments; quotes receive m_CalculateAllPriceTypes
    ''' instead.
    ''' </summary>
    Public Property CalculateAllPriceTypes As Boolean Implements IOptionQuoteRange.CalculateAllPriceTypes
        Get
            Return False
        End Get
        Set(Value As Boolean)
        End Set
    End Property

    ''' <summary>
    ''' Controls how long the generated ladder stays valid, and is also copied onto each quote.
    ''' </summary>
    Property CacheTimeout_ms As Integer = 250 Implements IOptionQuoteRange.CacheTimeout_ms

    Private m_Deltas As Double() = Nothing
    Private Property Deltas As Double() Implements IOptionQuoteRange.Deltas
        Get
            Return m_Deltas
        End Get
        Set(value As Double())
            m_Deltas = value
        End Set
    End Property
    Private Function Delta(Index As Integer) As Double Implements IOptionQuoteRange.Delta
        If Not m_Deltas Is Nothing Then
            If m_Deltas.Length <> 0 Then
                ' Accepts 0 to Length − 1, matching FirstIndex = 0 for given deltas.
                If Index > m_Deltas.Length - 1 Or Index < 0 Then Throw New Exception("Delta index is out of range")

                Return m_Deltas(Index)
            End If
        End If
        Throw New Exception("No deltas have been defined")
    End Function

    Private m_Strikes As Double() = Nothing
    Private Property Strikes As Double() Implements IOptionQuoteRange.Strikes
        Get
            Return m_Strikes
        End Get
        Set(value As Double())
            m_Strikes = value
        End Set
    End Property
    Private Function StrikePrice(Index As Integer) As Double Implements IOptionQuoteRange.StrikePrice
        ' Strikes are not available while deltas define the range.
        If (Not m_Deltas Is Nothing AndAlso m_Deltas.Length <> 0) Then Throw New Exception("No strike prices available")

        If (Not Me.m_Strikes Is Nothing AndAlso Me.m_Strikes.Length > 0) Then
            ' The message refers to a name that does not exist here; the actual bound is the given
            ' strikes array length.
            If Me.m_Strikes.Length <= Index Then
                Throw New Exception("Index is too high. it has to be within me.CacheSize")
            End If
            Return m_Strikes(Index)
        End If

        'If Strike Prices are undefined
        'Add them to Cache
        If Not m_StrikeCache.ContainsKey(Index) _
                    Or DateTime.UtcNow > m_CacheDate.AddMilliseconds(CacheTimeout_ms) Then
            ' Rebuilds the whole ladder when this index is missing or the cache is older than
            ' CacheTimeout_ms. Because Or evaluates both sides, both conditions are always
            ' checked.
            InitializeStrikePrices()
        End If

        If m_StrikeCache.ContainsKey(Index) Then Return CDbl(m_StrikeCache(Index))
        ' An index outside 1..Count, such as 0, is still missing after the rebuild and yields 0.
        Return 0
    End Function

    ''' <summary>
    ''' Example: an underlying of 1.2345 and an increment of 0.0005 round to the base 1.2345. The
    ''' estimated at-the-money index 20 shifts the start to 1.2345 − 0.0100 + 0.0005 = 1.2250.
    ''' Strike j = 20 is then 1.2345, the first strike at or above the underlying, so
    ''' m_AtTheMoneyIndex becomes 20.
    ''' </summary>
    Private Sub InitializeStrikePrices()
        Dim Increment As Double
        Dim UnderlyingValue As Double
        Dim BaseStrike As Double
        Dim StepCount As Integer
        Dim Strike As Double
        Dim k As Integer = 0

        ' Resetting to 0 makes AtTheMoneyIndex below return a fresh estimate, and lets the loop
        ' record the first strike at or above the underlying.
        m_AtTheMoneyIndex = 0
        Increment = StrikeIncrement
        ' The site mid price is the default underlying; a numeric override replaces it.
        UnderlyingValue = GetMidPrice(m_objCompanyPrices.Prices, PriceSource.SiteCore)
        If (Not OverrideUnderlying Is Nothing) Then
            UnderlyingValue = CDbl(OverrideUnderlying)
        End If

        If (Increment = 0) Then
            BaseStrike = 0
        Else
            BaseStrike = CInt(RoundToDecimals(UnderlyingValue / Increment, 0)) * Increment
        End If
        BaseStrike = BaseStrike - Increment * AtTheMoneyIndex + Increment

        ' The added step grows by one increment each pass (0, 1×, 2× …), which pushes a
        ' non-positive start above zero. Example: −0.0012 with an increment of 0.0005 becomes
        ' −0.0012, then −0.0007, then 0.0003.
        Do While BaseStrike <= 0
            BaseStrike += k * Increment
            k += 1
        Loop

        StepCount = Count
        For j As Integer = 1 To StepCount
            ' Rounding to 6 decimals removes floating-point drift from repeated additions.
            Strike = RoundToDecimals(BaseStrike + (j - 1) * Increment, 6)
            If m_AtTheMoneyIndex = 0 And Strike >= UnderlyingValue Then
                m_AtTheMoneyIndex = j
            End If
            m_StrikeCache(j) = Strike
        Next
        ' UTC matches the comparison in StrikePrice.
        m_CacheDate = Date.UtcNow

    End Sub
    Public Property ExpirationTenor As String Implements IOptionQuoteRange.ExpirationTenor
        Get
            ' Built the same way as in ExpirationDate; an empty string is returned if the quote
            ' cannot be built. The setter stores a tenor in the key.
            Dim Q As IOptionQuote = Me.Item(FirstIndex)
            If (Not Q Is Nothing) Then Return Q.ExpirationTenor
            Return ""
        End Get
        Set(value As String)
            m_CompiledOptionKey.SetText(value)
        End Set
    End Property

#Region "Dispose"

    ''' <summary>
    ''' Company price references are released only when disposing. The cache is cleared either way,
    ''' and m_disposed makes later calls do nothing.
    ''' </summary>
    Protected Overridable Sub Dispose(disposing As Boolean)
        If Not Me.m_disposed Then
            If disposing Then
                m_objCompanyPrices = Nothing
                m_objCCompanyPrices = Nothing
            End If

            If (m_StrikeCache Is Nothing = False) Then
                m_StrikeCache.Clear()
                m_StrikeCache = Nothing
            End If

        End If
        Me.m_disposed = True
    End Sub   'Dispose

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
        Dispose(True)
        ' No finalizer work remains once Dispose(True) has run.
        GC.SuppressFinalize(Me)
    End Sub 'Dispose

    Private m_disposed As Boolean

#End Region

    Private Property SetStrikeFromDelta As Boolean Implements IOptionQuoteRange.SetStrikeFromDelta
        Get
            Return m_SetStrikeFromDelta
        End Get
        Set(value As Boolean)
            m_SetStrikeFromDelta = value
        End Set
    End Property

    ''' <summary>
    ''' Both defaults are copied onto every quote built by Item.
    ''' </summary>
    Public Property NoDataBehavior As NoDataHandlingMode = NoDataHandlingMode.UseLastKnownPrice Implements IOptionQuoteRange.NoDataBehavior
    Public Property UseSharedPriceDepthCache As Boolean = True Implements IOptionQuoteRange.UseSharedPriceDepthCache
End Class
End Namespace
