Imports FxBPricesInterfaces
Imports FxOptionCache

Namespace FxBPrices
    ''' <summary>
    ''' Spot prices of one symbol over a PriceSnapshot (shared with the account copies of the same
    ''' company prices). Option sides read them as commitable = bid side, indicative = ask side.
    ''' </summary>
    Public Class CPrices
        Implements IPrices, IDisposable

        ''' <summary>One spot price as the three sources give it.</summary>
        Public Class spotPriceCacheBase
            Public ReadOnly Raw As Double
            Public ReadOnly SiteRaw As Double
            Public ReadOnly Core As Double

            ''' <summary>
            ''' The arguments are stored in a different order of names: price goes to Raw, basePrice
            ''' to SiteRaw and corePrice to Core.
            ''' </summary>
            Public Sub New(ByVal price As Double, ByVal basePrice As Double, ByVal corePrice As Double)
                Raw = price
                SiteRaw = basePrice
                Core = corePrice
            End Sub
        End Class

        ''' <summary>One price type as the option pricing reads it.</summary>
        Public Class PriceCacheEntry
            Public ReadOnly Price As Double
            Public ReadOnly Raw2 As Double
            Public ReadOnly Core2 As Double

            ''' <summary>
            ''' GetPriceCaches fills this with the unadjusted price as Price, the base price as Raw2
            ''' and the core price as Core2. All three come from GetPrice in this class, so for a
            ''' given type they hold the same value.
            ''' </summary>
            Public Sub New(ByVal price As Double, ByVal raw As Double, ByVal core As Double)
                Me.Price = price
                Raw2 = raw
                Core2 = core
            End Sub
        End Class

        ''' <summary>
        ''' This may be Nothing, as in GetExchangeRate, so SymbolLongName reads it with a
        ''' null-conditional.
        ''' </summary>
        Private ReadOnly _companyPrices As ICompanyPrices
        Private ReadOnly _snapshot As PriceSnapshot

        Friend Sub New(ByVal companyPrices As ICompanyPrices, ByVal snapshot As PriceSnapshot)
            _companyPrices = companyPrices
            ' A missing snapshot is replaced by an empty one, so every member can use _snapshot
            ' without a null check.
            _snapshot = If(snapshot, New PriceSnapshot)
        End Sub

        Friend Sub New(ByVal companyPrices As ICompanyPrices)
            Me.New(companyPrices, Nothing)
        End Sub

        ''' <summary>
        ''' Returns the snapshot object itself, not a copy. Writing through it, as getTimeSeries
        ''' does, changes what this instance and every holder of the same snapshot report.
        ''' </summary>
        Friend ReadOnly Property PriceData() As PriceSnapshot
            Get
                Return _snapshot
            End Get
        End Property

        ''' <summary>
        ''' This indexed overload goes through GetPrice, so option sides are mapped to spot and the
        ''' fallbacks for a missing mid or last apply.
        ''' </summary>
        Public ReadOnly Property PriceData(ByVal priceType As PriceValueTypes) As Double Implements IPrices.PriceData
            Get
                Return GetPrice(priceType)
            End Get
        End Property

        Public Property Symbol As String Implements IPrices.Symbol
            Get
                Return _snapshot.Symbol
            End Get
            Set(value As String)
                _snapshot.Symbol = value
            End Set
        End Property

        Public Property XMLFormat As FxBXMLFormat Implements IPrices.XMLFormat
            Get
                ' The format is kept on the snapshot, so every CPrices over the same snapshot sees
                ' one value.
                Return _snapshot._xmlFormat
            End Get
            Set(value As FxBXMLFormat)
                _snapshot._xmlFormat = value
            End Set
        End Property

        Public ReadOnly Property TradeDate As Date Implements IPrices.TradeDate
            Get
                Return _snapshot.QuoteTime
            End Get
        End Property

        Public ReadOnly Property SymbolLongName As String Implements IPrices.SymbolLongName
            Get
                Dim sym As ISymbol = Nothing
                Try
                    ' Any exception from reading the company symbol is swallowed. The property
                    ' then falls back to the plain symbol, just as it does when there are no
                    ' company prices or they give no symbol or long name.
                    sym = _companyPrices?.Symbol
                Catch ex As Exception
                End Try
                Return If(sym?.SymbolLongName, Symbol)
            End Get
        End Property

        ''' <summary>Where the price comes from.</summary>
        Public ReadOnly Property BankName As String Implements IPrices.BankName
            Get
                Return _snapshot.Source
            End Get
        End Property

        Public Sub ImportXml(ByVal Xml As String)
            ' ImportXml and ImportXmlMerge differ only in the Boolean given to LoadXml: True here,
            ' False for the merge.
            _snapshot.LoadXml(Xml, True)
        End Sub

        Public Sub ImportXmlMerge(ByVal Xml As String) Implements IPrices.ImportXmlMerge
            _snapshot.LoadXml(Xml, False)
        End Sub

        ''' <summary>Change, range, spread and mid of the day's prices.</summary>
        Public Function CalcData(ByVal calcType As CalcValueTypes) As Double Implements IPrices.CalcData
            Select Case calcType
                Case CalcValueTypes.Change
                    ' A price without the day's prices has no close and so no change.
                    Dim close As Double = GetPrice(PriceValueTypes.Close)
                    Return If(close = 0, 0, GetPrice(PriceValueTypes.Last) - close)
                Case CalcValueTypes.ChangePercent
                    Dim close As Double = GetPrice(PriceValueTypes.Close)
                    ' The result is a ratio, not a percentage. For example, close 1.2000 and last
                    ' 1.2120 give 0.0120 / 1.2000 = 0.01.
                    Return If(close = 0, 0, (GetPrice(PriceValueTypes.Last) - close) / close)
                Case CalcValueTypes.HighLowRange : Return GetPrice(PriceValueTypes.High) - GetPrice(PriceValueTypes.Low)
                ' Example: bid 1.1000 and ask 1.1004 give 0.0004. Bid and ask have no fallback in
                ' GetPrice, so a missing side yields a spread against 0.
                Case CalcValueTypes.Spread : Return GetPrice(PriceValueTypes.Ask) - GetPrice(PriceValueTypes.Bid)
                Case CalcValueTypes.HighLowMid : Return (GetPrice(PriceValueTypes.High) + GetPrice(PriceValueTypes.Low)) / 2
            End Select
            ' Any calc type not handled above gives 0.
            Return 0
        End Function

        ''' <summary>The snapshot price behind a price type: option sides map to bid, ask or mid.</summary>
        Private Shared Function SpotType(ByVal priceType As PriceValueTypes) As PriceValueTypes
            Select Case priceType
                ' For example, commitableSite reads the bid, Theoretical reads the mid, and Open
                ' passes through unchanged.
                Case PriceValueTypes.commitable, PriceValueTypes.commitableSite, PriceValueTypes.BidReference : Return PriceValueTypes.Bid
                Case PriceValueTypes.indicative, PriceValueTypes.indicativeSite, PriceValueTypes.AskReference : Return PriceValueTypes.Ask
                Case PriceValueTypes.Theoretical : Return PriceValueTypes.Mid
            End Select
            Return priceType
        End Function

        ''' <summary>The price as quoted; a missing mid is the mean of bid and ask, a missing last the mid.</summary>
        Friend Function GetPrice(ByVal priceType As PriceValueTypes) As Double
            ' Mapping first means Theoretical, which becomes Mid, also gets the mid fallback
            ' below.
            priceType = SpotType(priceType)
            Dim p As Double = _snapshot(priceType)
            ' Only an exact 0 counts as missing. A zero last re-enters with Mid, which does not
            ' recurse again, so the chain ends. Example: last 0, mid 0, bid 1.1000, ask 1.1004
            ' gives (1.1000 + 1.1004) / 2 = 1.1002.
            If p = 0 AndAlso priceType = PriceValueTypes.Last Then Return GetPrice(PriceValueTypes.Mid)
            If p = 0 AndAlso priceType = PriceValueTypes.Mid Then p = (_snapshot(PriceValueTypes.Bid) + _snapshot(PriceValueTypes.Ask)) / 2
            Return p
        End Function

        Friend Function GetBasePrice(ByVal priceType As PriceValueTypes) As Double
            ' This, GetCorePrice and GetUnadjustedPrice all return GetPrice, so the flags of
            ' GetPriceFromSource choose among equal values.
            Return GetPrice(priceType)
        End Function

        Friend Function GetCorePrice(ByVal priceType As PriceValueTypes) As Double
            Return GetPrice(priceType)
        End Function

        Friend Function GetUnadjustedPrice(ByVal priceType As PriceValueTypes) As Double
            Return GetPrice(priceType)
        End Function

        ''' <summary>A price from the source the flags pick: trader (unadjusted), site core, site or as quoted.</summary>
        Public Function GetPriceFromSource(ByVal priceType As PriceValueTypes, ByVal site As Boolean, ByVal core As Boolean, ByVal unadjusted As Boolean) As Double
            ' The flags are tested in the order unadjusted, core, site. The first True wins, and
            ' when none is set the quoted price is used.
            If unadjusted Then Return GetUnadjustedPrice(priceType)
            If core Then Return GetCorePrice(priceType)
            If site Then Return GetBasePrice(priceType)
            Return GetPrice(priceType)
        End Function

        Friend Function GetPriceCaches() As Dictionary(Of PriceValueTypes, PriceCacheEntry)
            Dim r As New Dictionary(Of PriceValueTypes, PriceCacheEntry)
            For Each t As PriceValueTypes In [Enum].GetValues(GetType(PriceValueTypes))
                ' Enum.GetValues lists aliased members that share a numeric value more than once.
                ' The ContainsKey check keeps the dictionary assignment from repeating for such a
                ' value.
                If Not r.ContainsKey(t) Then r(t) = New PriceCacheEntry(GetUnadjustedPrice(t), GetBasePrice(t), GetCorePrice(t))
            Next
            Return r
        End Function

        ''' <summary>A copy that later price changes do not reach (kept in the price history).</summary>
        Friend Function GetInnerPrices() As IPrices
            ' The new instance keeps the same company prices reference but holds the snapshot's
            ' GetSnapshot result instead of the shared snapshot.
            Return New CPrices(_companyPrices, _snapshot.GetSnapshot())
        End Function

        Friend Sub ClearCache()
            ' The invalidation acts on the snapshot object, so it reaches every CPrices that holds
            ' this same snapshot.
            _snapshot.InvalidateSpotCaches()
        End Sub

        ''' <summary>
        ''' Nothing is released here. The snapshot stays with whatever else holds it.
        ''' </summary>
        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class
End Namespace
