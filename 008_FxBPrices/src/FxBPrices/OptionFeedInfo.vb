' Turns an integer feed id into a description of an FX option price feed: its name, short name,
' feed type, quote format, tenors and minimum days to expiry. The constructor splits ids above
' 10000 into a base id (the remainder) and an outer part, and only the base id picks the private
' FeedDefinition held in nfo. Name and ShortName compare the full id with the base id to tell
' plain feeds from external-book feeds. The indexed Model property maps a price side to a model
' id, and ComputeAdjustedCalendarTime uses the definition's quote format to choose the time value.
Option Strict On
Namespace FxBPrices
Public Class OptionFeedInfo
    ''' <summary>
    ''' Ids 997 to 999 are matched against BaseID, so an id such as 20998 also resolves to the
    ''' aggregate bid/offer definition.
    ''' </summary>
    Public Const BARRIER_FEEDID As Integer = 997
    Public Const AGGREGATE_FEEDID_BIDOFFER As Integer = 998
    Public Const AGGREGATE_FEEDID_MIDPOINT As Integer = 999
    ''' <summary>
    ''' Chosen by the constructor; every branch of its Select assigns it, so the properties never
    ''' read it unset.
    ''' </summary>
    Private nfo As FeedDefinition

    Public Sub New(feedId As Integer)
        ' Ids above the multiplier carry an outer number in the higher digits: 30005 gives BaseID
        ' 5, BTLPFeedID 30000 and BTLP_lpID 3. An id of exactly 10000 is not greater, so it stays
        ' whole as BaseID and then matches no case.
        If feedId > BTLP_FEEDID_MULTIPLIER Then
            Me.BaseID = feedId Mod BTLP_FEEDID_MULTIPLIER
            Me.BTLPFeedID = feedId - feedId Mod BTLP_FEEDID_MULTIPLIER
            ' The subtraction leaves an exact multiple of 10000, so the division is whole and CInt
            ' does no rounding.
            Me.BTLP_lpID = CInt((feedId - feedId Mod BTLP_FEEDID_MULTIPLIER) / BTLP_FEEDID_MULTIPLIER)
        Else
            Me.BaseID = feedId
            Me.BTLPFeedID = 0
            Me.BTLP_lpID = 0
        End If
        Me.DisplayID = feedId

            ' Only BaseID picks the definition; entries with an empty name and unknown type still
            ' produce a definition, with whole quote format.
            Select Case Me.BaseID
                Case 0 'GBPUSD
                nfo = New FeedDefinition(Me.BaseID, "GBPUSD", FxBPricesInterfaces.FeedTypes.frac_ind_bid, FeedDefinition.QuoteFormat.fractional, "GBP")
                Case 1 'EUR
                nfo = New FeedDefinition(Me.BaseID, "EURUSD", FxBPricesInterfaces.FeedTypes.whole_ind_bid, FeedDefinition.QuoteFormat.whole, "EURUSD")
                Case 2 'JPY
                nfo = New FeedDefinition(Me.BaseID, "", FxBPricesInterfaces.FeedTypes.unknown, FeedDefinition.QuoteFormat.whole, "")
                Case 3 'AUD
                nfo = New FeedDefinition(Me.BaseID, "AUDUSD", FxBPricesInterfaces.FeedTypes.whole_ind_bid, FeedDefinition.QuoteFormat.whole, "AUD")
                Case 4 'CA
                nfo = New FeedDefinition(Me.BaseID, "", FxBPricesInterfaces.FeedTypes.unknown, FeedDefinition.QuoteFormat.whole, "")
                Case 5 'NZD
                nfo = New FeedDefinition(Me.BaseID, "NZDUSD", FxBPricesInterfaces.FeedTypes.whole_ind_bidoffer, FeedDefinition.QuoteFormat.whole, "NZD")
                Case 6 'CHF
                nfo = New FeedDefinition(Me.BaseID, "USDCHF", FxBPricesInterfaces.FeedTypes.whole_ind_bid, FeedDefinition.QuoteFormat.whole, "USDCHF")
                Case 7 'SEK
                nfo = New FeedDefinition(Me.BaseID, "", FxBPricesInterfaces.FeedTypes.unknown, FeedDefinition.QuoteFormat.whole, "")
                Case 8 'NOK
                nfo = New FeedDefinition(Me.BaseID, "USDNOK", FxBPricesInterfaces.FeedTypes.whole_ind_bid, FeedDefinition.QuoteFormat.whole, "NOK")
                Case 9 'MXN
                nfo = New FeedDefinition(Me.BaseID, "", FxBPricesInterfaces.FeedTypes.unknown, FeedDefinition.QuoteFormat.whole, "")
                Case 10 'BRL
                nfo = New FeedDefinition(Me.BaseID, "USDBRL", FxBPricesInterfaces.FeedTypes.ulysses_whole_bidoffer, FeedDefinition.QuoteFormat.whole, "USDBRL")
                Case 11 'ZAR
                nfo = New FeedDefinition(Me.BaseID, "USDZAR", FxBPricesInterfaces.FeedTypes.fxweb_bid, FeedDefinition.QuoteFormat.whole, "USDZAR")
                Case 12 'HUF
                nfo = New FeedDefinition(Me.BaseID, "", FxBPricesInterfaces.FeedTypes.unknown, FeedDefinition.QuoteFormat.whole, "")
                Case 13 'PLN
                nfo = New FeedDefinition(Me.BaseID, "EURPLN", FxBPricesInterfaces.FeedTypes.whole_ind_bid, FeedDefinition.QuoteFormat.whole, "EURPLN")
                Case 14 'RUB
                nfo = New FeedDefinition(Me.BaseID, "", FxBPricesInterfaces.FeedTypes.unknown, FeedDefinition.QuoteFormat.whole, "")
                Case 15 'TRY
                nfo = New FeedDefinition(Me.BaseID, "USDTRY", FxBPricesInterfaces.FeedTypes.whole_ind_bid, FeedDefinition.QuoteFormat.whole, "USDTRY")
                Case 16 'TWI
                nfo = New FeedDefinition(Me.BaseID, "", FxBPricesInterfaces.FeedTypes.unknown, FeedDefinition.QuoteFormat.whole, "")
                Case 17 'SGD
                nfo = New FeedDefinition(Me.BaseID, "USDSGD", FxBPricesInterfaces.FeedTypes.whole_ind_bid, FeedDefinition.QuoteFormat.whole, "USDSGD")
                Case 18 'KRW
                nfo = New FeedDefinition(Me.BaseID, "", FxBPricesInterfaces.FeedTypes.unknown, FeedDefinition.QuoteFormat.whole, "")
                Case 19 'SKK
                nfo = New FeedDefinition(Me.BaseID, "USDSKK", FxBPricesInterfaces.FeedTypes.fxweb_bid, FeedDefinition.QuoteFormat.whole, "USDSKK")
                Case 20 'DKK
                nfo = New FeedDefinition(Me.BaseID, "", FxBPricesInterfaces.FeedTypes.unknown, FeedDefinition.QuoteFormat.whole, "")
                Case OptionFeedInfo.BARRIER_FEEDID
                nfo = New FeedDefinition(Me.BaseID, "Barrier", FxBPricesInterfaces.FeedTypes.barrier, FeedDefinition.QuoteFormat.whole, "EURUSD")
                Case OptionFeedInfo.AGGREGATE_FEEDID_BIDOFFER
                nfo = New FeedDefinition(Me.BaseID, "Aggregate_BidOffer", FxBPricesInterfaces.FeedTypes.aggregated_bidoffer, FeedDefinition.QuoteFormat.fractional, "")
                Case OptionFeedInfo.AGGREGATE_FEEDID_MIDPOINT
                nfo = New FeedDefinition(Me.BaseID, "Aggregate_MidPoint", FxBPricesInterfaces.FeedTypes.aggregated_midpoint, FeedDefinition.QuoteFormat.fractional, "")
                Case Else
                    ' Any other base id is replaced by -1 with an unknown fractional definition;
                    ' DisplayID keeps the raw id, so Name then returns a form like ExtBook.50.-1
                    ' for feed 50.
                    Me.BaseID = -1
                nfo = New FeedDefinition(Me.BaseID, "", FxBPricesInterfaces.FeedTypes.unknown, FeedDefinition.QuoteFormat.fractional, "")

            End Select

    End Sub

    Public ReadOnly Property IsAggregateFeed() As Boolean
        Get
            ' True only for base ids 998 and 999, the only entries built with aggregated types.
            Return Me.Type = FxBPricesInterfaces.FeedTypes.aggregated_bidoffer OrElse Me.Type = FxBPricesInterfaces.FeedTypes.aggregated_midpoint
        End Get
    End Property

    Public ReadOnly Property Name() As String
        Get
            ' The ids are equal only when the feed id was at most 10000 and matched a case; 30005
            ' gives ExtBook.30005.5.
            If Me.BaseID = Me.DisplayID Then
                'single lp feed..dont indicate that this is aggregate or from which LP
                Return nfo.name
            Else
                'aggregate or single LP feed of an external book..specify LP name to the exact name of this feed
                Return String.Format("ExtBook.{0}.{1}", Me.DisplayID, Me.BaseID)
            End If
        End Get
    End Property

    Public ReadOnly Property Type() As FxBPricesInterfaces.FeedTypes
        Get
            Return nfo.type
        End Get
    End Property

    Public ReadOnly Property ShortName() As String
        Get
            ' Same test as Name; every external-book or unmatched id shares the single short name
            ' E.
            If Me.BaseID = Me.DisplayID Then
                'single lp feed..dont indicate that this is aggregate or from which LP
                Return nfo.shortName
            Else
                'aggregate or single LP feed of an external book..specify LP name to the exact name of this feed
                Return "E"
            End If

        End Get
    End Property

    Public ReadOnly Property Tenors() As String()
        Get
            ' Returns the definition's own nine-element array, so changes a caller makes to it
            ' show in later reads on this instance.
            Return Me.nfo.tenors
        End Get
    End Property

    Public Property MinCalendarDTE() As Integer
        Get
            Return nfo.mindte
        End Get
        Set(ByVal value As Integer)
            ' Writes into this instance's definition, which each constructor call creates anew, so
            ' other OptionFeedInfo objects for the same id keep their own value.
            nfo.mindte = value
        End Set
    End Property


    ''' <summary>
    ''' Shared, so it is set before any constructor runs even though it is declared below the
    ''' constructor.
    ''' </summary>
    Public Shared ReadOnly BTLP_FEEDID_MULTIPLIER As Integer = 10000
    Public ReadOnly BaseID As Integer
    Public ReadOnly DisplayID As Integer
    Public ReadOnly BTLPFeedID As Integer
    Public ReadOnly BTLP_lpID As Integer

    ''' <summary>
    ''' For whole_ind_bid and fxweb_bid the offer sides use the next id: USDCHF with id 6 gives 6
    ''' for bid and 7 for offer or offer_volatility. frac_ind_bid and the bid/offer types keep
    ''' BaseID, barrier gives 0, and types no branch names, such as unknown or aggregated, fall
    ''' through to BaseID.
    ''' </summary>
    Default Public ReadOnly Property Model(ByVal priceType As FxBPricesInterfaces.PriceValueTypes) As Integer
        Get
            Dim ret As Integer = Me.BaseID
            Try
                If Me.Type = FxBPricesInterfaces.FeedTypes.frac_ind_bid Or Me.Type = FxBPricesInterfaces.FeedTypes.whole_ind_bidoffer Or Me.Type = FxBPricesInterfaces.FeedTypes.ulysses_whole_bidoffer Then
                    Return Me.BaseID
                ElseIf Me.Type = FxBPricesInterfaces.FeedTypes.whole_ind_bid Or Me.Type = FxBPricesInterfaces.FeedTypes.fxweb_bid Then
                    If priceType = FxBPricesInterfaces.PriceValueTypes.offer Or priceType = FxBPricesInterfaces.PriceValueTypes.offer_volatility Then
                        Return Me.BaseID + 1
                    Else
                        Return Me.BaseID
                    End If
                ElseIf Me.Type = FxBPricesInterfaces.FeedTypes.barrier Then
                    Return 0
                End If
            Catch ex As Exception
            End Try
            ' Reached for types no branch covers, or if anything in the Try throws; either way the
            ' result is BaseID.
            Return ret

        End Get
    End Property

    ''' <summary>
    ''' For whole-format feeds the cached calendar value replaces dte unless it is 0 or dte is below
    ''' one; fractional feeds always use dte. With calendar 0.25, dte 3 gives 0.25 and dte 0.5 gives
    ''' 0.5.
    ''' </summary>
    Friend Function ComputeAdjustedCalendarTime(ByRef datecache As CFXCalendar.dteDayCache, ByVal dte As Double) As Double
        Dim ret As Double = 0.0
        If nfo.display <> FeedDefinition.QuoteFormat.fractional Then
            ret = datecache.calendar
            If ret = 0.0 Or dte < 1.0 Then
                ret = dte

            End If
        Else
            ret = dte
        End If
        ' Clamps zero or negative results to a small positive value, so a fractional feed with dte
        ' 0 yields 0.0000001 rather than 0.
        If ret <= 0.0 Then
            ret = 0.0000001
        End If
        Return ret

    End Function

    ''' <summary>
    ''' Per-feed data built by the outer constructor; only mindte can change after creation.
    ''' </summary>
    Private Class FeedDefinition
        Public ReadOnly id As Integer
        Public ReadOnly name As String
        Public ReadOnly type As FxBPricesInterfaces.FeedTypes
        Public ReadOnly display As QuoteFormat
        Public ReadOnly shortName As String
        ''' <summary>
        ''' Nine empty tenor slots; neither constructor fills them.
        ''' </summary>
        Public ReadOnly tenors As String() = New String() {"", "", "", "", "", "", "", "", ""}
        Public mindte As Integer = 0

        Public Sub New(ByVal id As Integer, ByVal name As String, ByVal type As FxBPricesInterfaces.FeedTypes, ByVal display As QuoteFormat, ByVal shortName As String)
            ' Sets the minimum days to expiry to 0, as every entry in the outer constructor's
            ' table uses this overload.
            Me.New(id, name, type, display, shortName, 0)
        End Sub

        Public Sub New(ByVal id As Integer, ByVal name As String, ByVal type As FxBPricesInterfaces.FeedTypes, ByVal display As QuoteFormat, ByVal shortName As String, ByVal mindte As Integer)
            Me.id = id
            Me.name = name
            Me.type = type
            Me.display = display
            Me.shortName = shortName
            Me.mindte = mindte
        End Sub

        ''' <summary>
        ''' Selects ComputeAdjustedCalendarTime's branch: only fractional skips the cached calendar
        ''' value.
        ''' </summary>
        Public Enum QuoteFormat As Integer
            fractional = 0
            whole = 1
        End Enum
    End Class

End Class


End Namespace
