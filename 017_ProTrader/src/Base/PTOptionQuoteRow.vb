' Wraps one tenor of a company's option prices. Initialize resolves the price settings and strike
' increment for the tenor, and the GetOptionValues, GetOptionQuote and CreateGreekValuesCollection
' methods then fetch live or historical quotes for a strike and option type from the current
' remote price source. Overloads that take a position, or that omit strategy and barrier, fill in
' the position's strategy and barrier or vanilla defaults and then call the full overload. The
' tenor is read either as a literal expiry date or as a key looked up in the first settings model.
' The most recently fetched quote is kept and feeds noOfferThisExpiry and ExpDate, so those
' reflect whichever fetch ran last.
Imports FxBPricesInterfaces
Imports Models.Application
Imports BridgeTraderInterfaces

Namespace Base

    Public Class PTOptionQuoteRow

        Public firstRow As Integer = 0
        Public lastRow As Integer = 59

        ''' <summary>
        ''' Set once by the constructor and used for the server time in daysToExpiration and for the
        ''' settings lookup in Initialize.
        ''' </summary>
        Private mApplication As PTApplication
        Protected mTenor As String
        Protected mPriceSettings As IPricesSettings
        Protected mCompanyPrices As ICompanyPrices
        Private mStrikeInc As Double
        ''' <summary>
        ''' Overwritten by each GetOptionValues and CreateGreekValuesCollection call, so ExpDate
        ''' needs one of those to have run first.
        ''' </summary>
        Private mOptQuote As IOptionQuote
        Private Const mNOMINAL As Double = 0.00005

        ''' <summary>
        ''' The declared order fixes the order of entries in CreateGreekValuesCollection. volPercent
        ''' is not a greek; its value comes from the option calculation data.
        ''' </summary>
        Enum PTGreek
            delta = 0
            gamma = 1
            theta = 2
            vega = 3
            rho = 4
            psi = 5
            volPercent = 6
        End Enum

        ''' <summary>
        ''' Fractional calendar days from the server time to the settings' expiration date. It
        ''' returns 0 while the settings or the application are missing, which includes before
        ''' Initialize.
        ''' </summary>
        Public ReadOnly Property daysToExpiration() As Double
            Get
                Dim r As Double = 0
                If Not mPriceSettings Is Nothing And Not mApplication Is Nothing Then
                    r = ApplicationModel.FxbRemoteCurrent.Calendar.CalendarDaysFractional(mApplication.GetServerTime, mPriceSettings.ExpirationDate, "", "")
                End If
                Return r
            End Get
        End Property

        ''' <summary>
        ''' Either of two conditions sets the result: the last fetched quote reported no data, or
        ''' all five of spread, volatility, max size, min size and size increment are zero in the
        ''' settings. Nothing resets it once one of them holds.
        ''' </summary>
        Public ReadOnly Property noOfferThisExpiry() As Boolean
            Get
                Dim r As Boolean = False
                If Not mOptQuote Is Nothing Then
                    If mOptQuote.Status = PriceDataStatus.pdsNoData Then
                        r = True
                    End If
                End If
                If Not mPriceSettings Is Nothing Then
                    If mPriceSettings.SettingsData(SettingValueTypes.svtPriceSpread) = 0 And mPriceSettings.SettingsData(SettingValueTypes.svtPriceVolatility) = 0 And mPriceSettings.SettingsData(SettingValueTypes.svtMaxSize) = 0 And mPriceSettings.SettingsData(SettingValueTypes.svtMinSize) = 0 And mPriceSettings.SettingsData(SettingValueTypes.svtSizeIncrement) = 0 Then
                        r = True
                    End If
                End If
                Return r
            End Get
        End Property

        Public ReadOnly Property IsOptionSupported() As Boolean
            Get
                Return Not noOfferThisExpiry
            End Get
        End Property

        Public ReadOnly Property ExpDate() As Date
            Get
                Return mOptQuote.ExpirationDate
            End Get
        End Property

        Public ReadOnly Property strikeIncrement() As Double
            Get
                Return mStrikeInc
            End Get
        End Property

        Public ReadOnly Property SettingsEntryDate() As Date
            Get
                ' Falls back to a fixed early sentinel date when Initialize found no settings for
                ' the tenor.
                Return If(mPriceSettings?.EntryDate, #1/1/1900#)
            End Get
        End Property


        Public Sub New(ByRef app As PTApplication)
            mApplication = app
        End Sub

        ''' <summary>
        ''' Must run before any quote method, because they all read mTenor and mCompanyPrices.
        ''' requestedDate selects which settings apply to the tenor. With no settings, the strike
        ''' increment becomes 0.
        ''' </summary>
        Public Sub Initialize(ByVal tenor As String, ByRef companyPrices As ICompanyPrices, ByVal requestedDate As Date)
            mTenor = tenor
            mCompanyPrices = companyPrices
            mPriceSettings = mApplication.GetPricesSettings(companyPrices, tenor, requestedDate)

            If Not mPriceSettings Is Nothing Then
                mStrikeInc = mPriceSettings.SettingsData(SettingValueTypes.svtStrikeIncrement)
            Else
                mStrikeInc = 0
            End If
        End Sub

        ''' <summary>
        ''' A zero strike counts as not above. Otherwise it is compared with the underlying mid. For
        ''' example, strike 1.1000 against mid 1.0950 gives True.
        ''' </summary>
        Public Function AboveTheMoney(ByVal strike As Double, ByRef optionQuote As IOptionQuote) As Boolean
            If strike = 0 Then
                Return False
            End If
            Return strike > optionQuote.UnderlyingValue(PriceValueTypes.pvtMid)
        End Function

        Public Function GetOptionValues(ByVal strike As Double, ByRef askValue As Double, ByRef bidValue As Double, ByVal optType As fxbOptionType, ByVal Historical As Boolean, ByVal DateHistory As Date) As Boolean
            Return GetOptionValues(strike, askValue, bidValue, optType, Historical, DateHistory, OptionStrategies.Vanilla, Nothing)
        End Function

        ''' <summary>
        ''' Only a CBTPosition carries a strategy and barrier. Any other position type, and Nothing,
        ''' falls back to vanilla with no barrier.
        ''' </summary>
        Public Function GetOptionValues(ByVal strike As Double, ByRef askValue As Double, ByRef bidValue As Double, ByVal optType As fxbOptionType, ByVal pos As IBTOpenPosition, ByVal Historical As Boolean, ByVal DateHistory As Date) As Boolean
            Dim myStrategy As OptionStrategies = OptionStrategies.Vanilla
            Dim myBarrier As Double? = Nothing
            If TypeOf (pos) Is CBTPosition Then
                Dim myPos As CBTPosition = pos
                myStrategy = myPos.Strategy
                myBarrier = myPos.Barrier
            End If
            Return GetOptionValues(strike, askValue, bidValue, optType, Historical, DateHistory, myStrategy, myBarrier)
        End Function

        ''' <summary>
        ''' On success, bid and ask come from the fetched quote. A zero strike returns False and
        ''' leaves both outputs as they were.
        ''' </summary>
        Public Function GetOptionValues(ByVal strike As Double, ByRef askValue As Double, ByRef bidValue As Double, ByVal optType As fxbOptionType, ByVal Historical As Boolean, ByVal DateHistory As Date, ByVal strategy As OptionStrategies, ByVal barrier As Double?) As Boolean
            Dim r As Boolean = True

            If Not mCompanyPrices Is Nothing Then

                If strike = 0 Then
                    r = False
                ElseIf CLng(strike * 100000) Mod CLng(strike * 100000) <> 0 Then
                    r = False

                Else
                    ' Storing the quote in mOptQuote lets noOfferThisExpiry and ExpDate report on
                    ' this strike.
                    mOptQuote = GetOptionQuote(optType, strike, Historical, DateHistory, strategy, barrier)
                    Try
                        bidValue = mOptQuote.PriceData(PriceValueTypes.pvtBid)
                        askValue = mOptQuote.PriceData(PriceValueTypes.pvtOffer)
                        ' When the application prices in volatility, both outputs are replaced by
                        ' the trader volatility of the first depth level on each side. Any
                        ' exception here, such as a quote of another concrete type or an empty
                        ' depth, also gives the -1 pair and False.
                        If Main.Main.ptApplication.PriceInVol Then
                            askValue = DirectCast(mOptQuote, FxBPrices.COptionQuote).OptionDepth(PriceValueTypes.pvtOffer).Item(0).volatility.Trader
                            bidValue = DirectCast(mOptQuote, FxBPrices.COptionQuote).OptionDepth(PriceValueTypes.pvtBid).Item(0).volatility.Trader
                        End If
                    Catch ex As Exception
                        'with boolean strike, the exception indicates no data for the strike, so return -1
                        bidValue = -1
                        askValue = -1
                        r = False
                    End Try

                End If
            End If
            Return r
        End Function

        ''' <summary>
        ''' Works like the strategy overload but takes the expiration date directly, always prices
        ''' vanilla, and never substitutes volatility.
        ''' </summary>
        Public Function GetOptionValues(ByVal strike As Double, ByRef askValue As Double, ByRef bidValue As Double, ByVal optType As fxbOptionType, ByVal expirationDate As Date, ByVal Historical As Boolean, ByVal DateHistory As Date) As Boolean
            Dim r As Boolean = True

            If Not mCompanyPrices Is Nothing Then

                If strike = 0 Then
                    r = False
                ElseIf CLng(strike * 100000) Mod CLng(strike * 100000) <> 0 Then
                    r = False

                Else
                    mOptQuote = GetOptionQuote(optType, strike, expirationDate, Historical, DateHistory)
                    Try
                        bidValue = mOptQuote.PriceData(PriceValueTypes.pvtBid)
                        askValue = mOptQuote.PriceData(PriceValueTypes.pvtOffer)
                    Catch ex As Exception
                        'with boolean strike, the exception indicates no data for the strike, so return -1
                        bidValue = -1
                        askValue = -1
                        r = False
                    End Try

                End If
            End If
            Return r
        End Function

        ''' <summary>
        ''' Live requests pass the tenor as a date when it parses as one, and otherwise as the raw
        ''' tenor string. Historical requests resolve the expiration through the first settings
        ''' model as of DateHistory.
        ''' </summary>
        Public Function newUpdatedOptionQuoteRange(ByVal optType As fxbOptionType, ByVal Historical As Boolean, ByVal DateHistory As Date) As IOptionQuoteRange
            Dim r As IOptionQuoteRange
            If Not Historical Then 'New
                If IsDate(mTenor) Then
                    r = ApplicationModel.FxbRemoteCurrent.GetOptionQuoteRange(mCompanyPrices.Prices.Symbol, CDate(mTenor), optType)
                Else
                    r = ApplicationModel.FxbRemoteCurrent.GetOptionQuoteRange(mCompanyPrices.Prices.Symbol, mTenor, optType)
                End If
            Else
                Dim Touch As Date = mCompanyPrices.SettingsModels(0).PricesSettings(mTenor, DateHistory).ExpirationDate
                r = ApplicationModel.FxbRemoteCurrent.GetHistoryOptionQuoteRange(mCompanyPrices.Prices.Symbol, Touch, optType, DateHistory)
            End If
            ' Results are cached for 500 ms, so repeated reads within that window reuse the same
            ' data.
            r.CacheTimeout_ms = 500
            Return r
        End Function

        Public Function GetOptionQuote(ByVal optType As fxbOptionType, ByVal strike As Double, ByVal Historical As Boolean, ByVal DateHistory As Date) As IOptionQuote
            Return GetOptionQuote(optType, strike, Historical, DateHistory, OptionStrategies.Vanilla, Nothing)
        End Function

        ''' <summary>
        ''' Resolves the expiry before fetching. A tenor that parses as a date is used as-is.
        ''' Otherwise the first settings model gives the expiration as of the bridge server time, or
        ''' as of DateHistory for historical requests.
        ''' </summary>
        Public Function GetOptionQuote(ByVal optType As fxbOptionType, ByVal strike As Double, ByVal Historical As Boolean, ByVal DateHistory As Date, ByVal strategy As OptionStrategies, ByVal barrier As Double?) As IOptionQuote
            Dim Touch As Date
            If IsDate(mTenor) Then
                Touch = CDate(mTenor)
            Else
                Dim optnSearchDate As Date = mApplication.bridgeTrader.ServerDateTime
                If Historical Then optnSearchDate = DateHistory
                Touch = mCompanyPrices.SettingsModels(0).PricesSettings(mTenor, optnSearchDate).ExpirationDate

            End If
            Return GetOptionQuote(optType, strike, Touch, Historical, DateHistory, strategy, barrier)
        End Function

        Public Function GetOptionQuote(ByVal optType As fxbOptionType, ByVal strike As Double, ByVal expirationDate As Date, ByVal Historical As Boolean, ByVal DateHistory As Date) As IOptionQuote
            Return GetOptionQuote(optType, strike, expirationDate, Historical, DateHistory, OptionStrategies.Vanilla, Nothing)
        End Function

        ''' <summary>
        ''' Uses the same position rule as the GetOptionValues position overload: only a CBTPosition
        ''' supplies a strategy and barrier.
        ''' </summary>
        Public Function GetOptionQuote(ByVal opType As fxbOptionType, ByVal strike As Double, ByVal pos As IBTOpenPosition, ByVal Historical As Boolean, ByVal DateHistory As Date) As IOptionQuote
            Dim myStrategy As OptionStrategies = OptionStrategies.Vanilla
            Dim myBarrier As Double? = Nothing
            If TypeOf (pos) Is CBTPosition Then
                Dim myPos As CBTPosition = pos
                myStrategy = myPos.Strategy
                myBarrier = myPos.Barrier
            End If
            Return GetOptionQuote(opType, strike, Historical, DateHistory, myStrategy, myBarrier)
        End Function

        ''' <summary>
        ''' Only the live quote is stamped with the requested expiration date; the historical quote
        ''' keeps whatever the history source set. Both get the 500 ms cache timeout.
        ''' </summary>
        Public Function GetOptionQuote(ByVal optType As fxbOptionType, ByVal strike As Double, ByVal expirationDate As Date, ByVal Historical As Boolean, ByVal DateHistory As Date, ByVal strategy As OptionStrategies, ByVal barrier As Double?) As IOptionQuote
            Dim r As IOptionQuote

            If Not Historical Then 'New
                r = ApplicationModel.FxbRemoteCurrent.GetOptionQuote(mCompanyPrices.Prices.Symbol, expirationDate, optType, strike, strategy, barrier)
                r.ExpirationDate = expirationDate
            Else
                r = ApplicationModel.FxbRemoteCurrent.GetHistoryOptionQuote(mCompanyPrices.Prices.Symbol, expirationDate, optType, strike, DateHistory, strategy, barrier)
            End If

            r.CacheTimeout_ms = 500
            Return r
        End Function

        ''' <summary>
        ''' Returns an empty dictionary when the quote has no bid data. Otherwise it holds one entry
        ''' for every PTGreek value, seven in all.
        ''' </summary>
        Public Function CreateGreekValuesCollection(ByVal optType As fxbOptionType, ByVal strike As Double, ByVal Historical As Boolean, ByVal DateHistory As Date) As Dictionary(Of PTGreek, Double)
            Dim greeks As New Dictionary(Of PTGreek, Double)
            Dim val As PTGreek
            Dim greekVal As Double
            Dim Err As Boolean = False

            mOptQuote = GetOptionQuote(optType, strike, Historical, DateHistory)
            ' The bid read is only a probe: an exception here means the strike has no data, so no
            ' greek is read.
            Try
                mOptQuote.PriceData(PriceValueTypes.pvtBid)
            Catch e As Exception
                Err = True
            End Try

            If Not Err Then
                ' Iterating the enum values keeps the dictionary in step with PTGreek, so a new
                ' member needs a matching Case here or it is stored through Case Else.
                For Each val In [Enum].GetValues(GetType(PTGreek))
                    Select Case val
                        Case PTGreek.delta
                            greekVal = mOptQuote.GreekData(GreekValueTypes.gtvDelta)
                        Case PTGreek.gamma
                            greekVal = mOptQuote.GreekData(GreekValueTypes.gtvGamma)
                        Case PTGreek.psi
                            greekVal = mOptQuote.GreekData(GreekValueTypes.gtvPsi)
                        Case PTGreek.rho
                            greekVal = mOptQuote.GreekData(GreekValueTypes.gtvRho)
                        Case PTGreek.theta
                            greekVal = mOptQuote.GreekData(GreekValueTypes.gtvTheta)
                        Case PTGreek.vega
                            greekVal = mOptQuote.GreekData(GreekValueTypes.gtvVega)
                        Case PTGreek.volPercent
                            greekVal = mOptQuote.OptionCalcData(OptionCalcValueTypes.optvtVolPercent)
                        Case Else
                            greekVal = Nothing
                    End Select
                    greeks.Add(val, greekVal)
                Next
            End If
            Return greeks
        End Function

        ''' <summary>
        ''' Maps each PTGreek to the library's greek type. volPercent has no counterpart and falls
        ''' to Case Else, where Nothing becomes the enum's zero value.
        ''' </summary>
        Private Function ConvertToFxGreekType(ByVal greekType As PTGreek) As GreekValueTypes
            Select Case greekType
                Case PTGreek.delta : Return GreekValueTypes.gtvDelta
                Case PTGreek.psi : Return GreekValueTypes.gtvPsi
                Case PTGreek.gamma : Return GreekValueTypes.gtvGamma
                Case PTGreek.rho : Return GreekValueTypes.gtvRho
                Case PTGreek.theta : Return GreekValueTypes.gtvTheta
                Case PTGreek.vega : Return GreekValueTypes.gtvVega
                Case Else
                    Return Nothing
            End Select
        End Function

    End Class

End Namespace
