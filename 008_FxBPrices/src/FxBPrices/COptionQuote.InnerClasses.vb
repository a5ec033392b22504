Namespace FxBPrices
Partial Public Class COptionQuote : Implements IDisposable, FxBPricesInterfaces.IOptionQuote

#Region "Classi Private e Interne"

    Friend Class InterestRateTable

        Inherits Dictionary(Of FxBPricesInterfaces.PriceValueTypes, COptionQuote.CurveSnapshot)

        ''' <summary>
        ''' Set in UTC when the table is constructed, not when its entries are added.
        ''' </summary>
        Public CreatedUtc As Date = Date.UtcNow
        Private _directRates As InterestRates = Nothing
        Private ReadOnly Property DirectRates As InterestRates
            Get
                ' Built once on first read and kept. Later changes to the Buy or Sell entries do
                ' not refresh it, and both keys must be present or Item throws.
                If _directRates Is Nothing Then _directRates = CombineRates(Item(FxBPricesInterfaces.PriceValueTypes.Buy).Rates, Item(FxBPricesInterfaces.PriceValueTypes.Sell).Rates)
                Return _directRates
            End Get
        End Property
        Private _reverseRates As InterestRates = Nothing
        Private ReadOnly Property ReverseRates As InterestRates
            Get
                ' Mirror of DirectRates: the domestic rate comes from Sell and the foreign rate
                ' from Buy. It is also cached after the first read.
                If _reverseRates Is Nothing Then _reverseRates = CombineRates(Item(FxBPricesInterfaces.PriceValueTypes.Sell).Rates, Item(FxBPricesInterfaces.PriceValueTypes.Buy).Rates)
                Return _reverseRates
            End Get
        End Property

        ''' <summary>
        ''' A put with Buy or Bid uses Direct, which takes the domestic rate from Buy and the
        ''' foreign rate from Sell. A call with Buy or Bid gets the swapped Reverse pairing. Every
        ''' ValueType other than Buy or Bid falls to the opposite branch.
        ''' </summary>
        ' The curve of one price side, for the calls that index the table by side alone.
        Friend Default ReadOnly Property RatesFor(ByVal ValueType As FxBPricesInterfaces.PriceValueTypes) As COptionQuote.CurveSnapshot
            Get
                Return MyBase.Item(ValueType)
            End Get
        End Property

        Friend Default ReadOnly Property RatesFor(ByVal DirTo As FxBPricesInterfaces.fxbOptionType, ByVal ValueType As FxBPricesInterfaces.PriceValueTypes) As InterestRates
            Get
                'DirTo Contiene il tipo di opzione richiesta
                'ValueType il tipo di prezzo richiesto
                If DirTo = FxBPricesInterfaces.fxbOptionType.Restituisci_Put Then
                    'Se sto cercando la put
                    If ValueType = FxBPricesInterfaces.PriceValueTypes.Buy Or ValueType = FxBPricesInterfaces.PriceValueTypes.Bid Then
                        Return Me.DirectRates
                    Else
                        Return Me.ReverseRates
                    End If
                Else
                    'Se sto cercando la call
                    If ValueType = FxBPricesInterfaces.PriceValueTypes.Buy Or ValueType = FxBPricesInterfaces.PriceValueTypes.Bid Then
                        Return Me.ReverseRates
                    Else
                        Return Me.DirectRates
                    End If
                End If

            End Get
        End Property

        ''' <summary>
        ''' The domestic rate always comes from Induro and the foreign rate from Straniero, in
        ''' Primary, Secondary and Tertiary alike.
        ''' </summary>
        Private Function CombineRates(ByVal Induro As InterestRates, ByVal Straniero As InterestRates) As InterestRates

            Dim VROriginal As New COptionQuote.IRValues(Induro.Domestic, Straniero.Foreign)
            Dim VRDeposito As COptionQuote.IRValues = Nothing
            Dim VRBondVuolo As COptionQuote.IRValues = Nothing

            ' Unless both sides carry Secondary and Tertiary, the result has Nothing for
            ' both. Callers must handle a result holding only Primary.
            If (Induro.Secondary IsNot Nothing AndAlso Induro.Tertiary IsNot Nothing) AndAlso (Straniero.Secondary IsNot Nothing AndAlso Straniero.Tertiary IsNot Nothing) Then
                VRDeposito = New FxBPrices.COptionQuote.IRValues(Induro.Secondary.Domestic, Straniero.Secondary.Foreign)
                VRBondVuolo = New FxBPrices.COptionQuote.IRValues(Induro.Tertiary.Domestic, Straniero.Tertiary.Foreign)
            End If


            Return New InterestRates(VROriginal, VRDeposito, VRBondVuolo)

        End Function

    End Class

    ''' <summary>
    ''' Classe di cache delle opzioni, evitano calcoli inutili
    ''' </summary>
    ''' <remarks></remarks>
    Public Class volCache

        Friend ReadOnly Current As COptionQuote.volStatusCache
        Friend ReadOnly Lower As COptionQuote.volStatusCache = Nothing
        Friend ReadOnly Upper As COptionQuote.volStatusCache = Nothing

        ''' <summary>
        ''' Status and the other properties read through Current, which every path through
        ''' CreateCache sets.
        ''' </summary>
        Public ReadOnly Property Status As COptionQuote.genericStatus
            Get
                Return Me.Current.Status
            End Get
        End Property

        ''' <summary>
        ''' Private, so instances come only from CreateCache, where the failed sentinels are shared.
        ''' </summary>
        Private Sub New(ByRef primary As COptionQuote.volStatusCache,
                        ByRef lowerCache As COptionQuote.volStatusCache,
                        ByRef higher As COptionQuote.volStatusCache)
            Current = primary
            Me.Lower = lowerCache
            Me.Upper = higher
        End Sub

        Public Shared Function CreateCache(ByRef volValue As COptionQuote.volStatusCache) As COptionQuote.volCache
            Return CreateCache(volValue, CType(Nothing, COptionQuote.volStatusCache), CType(Nothing, COptionQuote.volStatusCache))
        End Function

        Public Shared Function CreateCache(ByRef volValue As COptionQuote.volStatusCache, ByRef lower As COptionQuote.volStatusCache, ByRef upper As COptionQuote.volStatusCache) As COptionQuote.volCache

            ' A zero Raw and Trader with Failed status and no bounds returns one shared instance,
            ' so every such failure is the same object and any Strike or Underlying on volValue is
            ' dropped.
            If volValue.Raw = 0 And volValue.Trader = 0 And volValue.Status = genericStatus.Failed And lower Is Nothing And upper Is Nothing Then
                'Se mi viene passato il "setFailed"
                If modSharedFunctions.VolCache Is Nothing Then
                    'Se non ho mai creato l'oggetto pricefailed
                    modSharedFunctions.VolCache = New COptionQuote.volCache(COptionQuote.volStatusCache.CreateCache(0, 0, genericStatus.Failed, 0, 0), Nothing, Nothing)
                End If

                Return modSharedFunctions.VolCache

            ElseIf volValue.Raw = modSharedFunctions.Tolerance And volValue.Trader = modSharedFunctions.Tolerance And volValue.Status = genericStatus.Failed And lower Is Nothing And upper Is Nothing Then
                'Se mi viene passato il "setFailed"
                If modSharedFunctions.VolCacheSource Is Nothing Then
                    'Se non ho mai creato l'oggetto pricefailed
                    modSharedFunctions.VolCacheSource = New COptionQuote.volCache(COptionQuote.volStatusCache.CreateCache(modSharedFunctions.Tolerance, modSharedFunctions.Tolerance, genericStatus.Failed, 0, 0), Nothing, Nothing)
                End If

                Return modSharedFunctions.VolCacheSource

            Else
                Return New volCache(volValue, lower, upper)

            End If

        End Function

        Public ReadOnly Property Raw As Double
            Get
                Return Me.Current.Raw
            End Get
        End Property
        Public ReadOnly Property Trader As Double
            Get
                Return Me.Current.Trader
            End Get
        End Property
        Public ReadOnly Property Strike As Double
            Get
                Return Me.Current.Strike
            End Get
        End Property
        Public ReadOnly Property Underlying As Double
            Get
                Return Me.Current.Underlying
            End Get

        End Property

    End Class

    ''' <summary>
    ''' Dinamic interest rate values
    ''' </summary>
    ''' <remarks></remarks>
    Public Class IRValues

        Public ReadOnly Domestic As Double
        Public ReadOnly Foreign As Double

        Public Sub New(ByVal Domestic As Double, ByVal Foreign As Double)
            Me.Domestic = Domestic
            Me.Foreign = Foreign
        End Sub

    End Class

    ''' <summary>
    ''' Interest rates (Dynamic and Constant) for the currency pair
    ''' </summary>
    ''' <remarks></remarks>
    Public Class InterestRates

        ''' <summary>
        ''' Original interest rates
        ''' </summary>
        ''' <remarks></remarks>
        Friend ReadOnly Primary As COptionQuote.IRValues

        ''' <summary>
        ''' Deposit based interest rates (for spot move)
        ''' </summary>
        ''' <remarks></remarks>
        Friend ReadOnly Secondary As COptionQuote.IRValues

        ''' <summary>
        ''' BondsLeasing based interest rates (for forward move)
        ''' </summary>
        ''' <remarks></remarks>
        Friend ReadOnly Tertiary As COptionQuote.IRValues

        ''' <summary>
        ''' Domestic and Foreign expose Primary only. Secondary and Tertiary can be Nothing.
        ''' </summary>
        Public ReadOnly Property Domestic As Double
            Get
                Return Me.Primary.Domestic
            End Get
        End Property
        Public ReadOnly Property Foreign As Double
            Get
                Return Me.Primary.Foreign
            End Get
        End Property

        ''' <summary>
        ''' Secondary and Tertiary stay Nothing with this overload.
        ''' </summary>
        Public Sub New(ByRef Original As COptionQuote.IRValues)
            Me.Primary = Original

        End Sub

        Public Sub New(ByRef Original As COptionQuote.IRValues,
                       ByRef Deposit As COptionQuote.IRValues,
                       ByRef Bonds As COptionQuote.IRValues)

            Me.Primary = Original
            Me.Secondary = Deposit
            Me.Tertiary = Bonds

        End Sub

    End Class


    Friend Class CalendarContext

        ''' <summary>
        ''' Il calendario per convertire le date
        ''' </summary>
        ''' <remarks></remarks>
        Public ReadOnly Settings As FxBPricesInterfaces.IPricesSettings
        ''' <summary>
        ''' Il daycache alla transazione
        ''' </summary>
        ''' <remarks></remarks>
        Public ReadOnly DayCache As CFXCalendar.dteDayCache

        Public Sub New(ByVal CalendarObject As FxBPricesInterfaces.IPricesSettings, ByVal DayObject As CFXCalendar.dteDayCache)
            Me.Settings = CalendarObject
            Me.DayCache = DayObject
        End Sub

    End Class

    ''' <summary>
    ''' Classe per il salvataggio dei valore della volatilià
    ''' </summary>
    ''' <remarks></remarks>
    Public Class volStatusCache
        Inherits COptionQuote.valueCache

        ''' <summary>
        ''' Every field is ReadOnly, which matters because failed instances are shared between
        ''' callers.
        ''' </summary>
        Public ReadOnly Status As COptionQuote.genericStatus
        Public ReadOnly Strike As Double
        Public ReadOnly Underlying As Double

        Private Sub New(ByVal Vol As Double, ByVal Trader As Double, ByVal Status As genericStatus, ByVal Strike As Double, ByVal Underlying As Double)
            MyBase.New(Vol, Trader)

            Me.Status = Status
            Me.Strike = Strike
            Me.Underlying = Underlying

        End Sub

        ''' <summary>
        ''' Restituisce un oggetto, attingendo dalla cache se possibile
        ''' </summary>
        ''' <param name="Raw">Volatilità grezza come restituita dai provider</param>
        ''' <param name="Trader">Volatilità del trader</param>
        ''' <param name="Status">Stato della volatilità</param>
        ''' <param name="Strike">Strike Utilizzato per l'implied dal prezzo Trader (NON GREEKS)</param>
        ''' <param name="Underlying">Sottostante Utilizzato per l'implied dal prezzo Trader (NON GREEKS)</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Shared Function CreateCache(ByVal Raw As Double, ByVal Trader As Double, ByVal Status As genericStatus, ByVal Strike As Double, ByVal Underlying As Double) As COptionQuote.volStatusCache

            ' Zero Raw and Trader with Failed status returns one shared instance, created on first
            ' use with Strike and Underlying forced to 0. The caller's Strike and Underlying are
            ' ignored in that case.
            If Raw = 0 And Trader = 0 And Status = genericStatus.Failed Then
                'Se mi viene passato il "setFailed"

                If modSharedFunctions.VolStatusCache Is Nothing Then
                    modSharedFunctions.VolStatusCache = New COptionQuote.volStatusCache(Raw, Trader, Status, 0, 0)
                End If

                Return modSharedFunctions.VolStatusCache

            ElseIf Raw = modSharedFunctions.Tolerance And Trader = modSharedFunctions.Tolerance And Status = genericStatus.Failed Then
                'Se mi viene passato il "setFailed"

                If modSharedFunctions.VolStatusCacheSource Is Nothing Then
                    modSharedFunctions.VolStatusCacheSource = New COptionQuote.volStatusCache(Raw, Trader, Status, 0, 0)
                End If

                Return modSharedFunctions.VolStatusCacheSource

            Else
                Return New COptionQuote.volStatusCache(Raw, Trader, Status, Strike, Underlying)

            End If

        End Function

    End Class

    ''' <summary>
    ''' Valori da mettere nella cacge
    ''' </summary>
    ''' <remarks></remarks>
    Public Class valueCache

        ''' <summary>
        ''' Valore grezzo proveniente dai providers
        ''' </summary>
        ''' <remarks></remarks>

        Public ReadOnly Raw As Double
        ''' <summary>
        ''' Valore aggiustato con gli spread del trader
        ''' </summary>
        ''' <remarks></remarks>
        Public ReadOnly Trader As Double

        Public Sub New(ByVal Raw As Double, ByVal Trader As Double)
            Me.Raw = Raw
            Me.Trader = Trader
        End Sub

    End Class


    ''' <summary>
    ''' Classe dove memorizzare calcoli da ripetere
    ''' </summary>
    ''' <remarks></remarks>
    Partial Friend Class PricingContextView

        Public ReadOnly DaysToExpiry As Double

        Public ReadOnly Property DayCache As CFXCalendar.dteDayCache
            Get
                Return Me.Quote.DayCache
            End Get
        End Property

        Public ReadOnly Property Settings As FxBPricesInterfaces.IPricesSettings
            Get
                Return Me.Quote.Settings
            End Get
        End Property

        Private Quote As COptionQuote.CalendarContext

    End Class

#End Region

#Region "Funzioni Simbolo"

    Private Function GetDisplayCurrency(ByVal RestituisciNome As Boolean) As String

        Dim Risultato As String = Nothing
        Dim Valuta1 As String = Nothing
        Dim Valuta2 As String = Nothing
        Dim Simbolo As FxBPricesInterfaces.ISymbol = Me.SymbolObject
        Dim NomeLungo As String = Simbolo.SymbolLongName
        Dim Nome As String = NomeLungo
        Dim Base As String = Simbolo.BaseCurrency

        ' A symbol without "/" keeps its long name as the display name and its BaseCurrency as the
        ' base.
        If NomeLungo.Contains("/") Then
            Valuta1 = Simbolo.CCY1
            Valuta2 = Simbolo.CCY2
            ' Branches are tested in order and the first match wins. Each one fixes the base and
            ' uses the other leg as the name.
            If Valuta1 = "CCY_A" Or Valuta2 = "CCY_A" Then
                Base = "CCY_B"
                If Valuta1 = "CCY_C" Then Nome = Valuta2 Else Nome = Valuta1
            ElseIf Valuta1 = "CCY_D" Or Valuta2 = "CCY_E" Then
                Base = "CCY_E"
                If Valuta1 = "CCY_F" Then Nome = Valuta2 Else Nome = Valuta1
            ElseIf Valuta1 = "CCY_G" Or Valuta2 = "CCY_H" Then
                Base = "CCY_H"
                If Valuta1 = "CCY_G" Then Nome = Valuta2 Else Nome = Valuta1
            ElseIf Valuta1 = "CCY_I" Or Valuta2 = "CCY_J" Then
                Base = "CCY_K"
                If Valuta1 = "CCY_I" Then Nome = Valuta2 Else Nome = Valuta1
            ElseIf Valuta1 = "CCY_L" Or Valuta2 = "CCY_M" Then
                Base = "CCY_N"
                If Valuta1 = "CCY_O" Then Nome = Valuta2 Else Nome = Valuta1
            ElseIf Valuta1 = "CCY_P" Or Valuta2 = "CCY_Q" Then
                Base = "CCY_P"
                If Valuta1 = "CCY_R" Then Nome = Valuta2 Else Nome = Valuta1
            ElseIf Valuta1 = "CCY_S" Or Valuta2 = "CCY_S" Then
                Nome = "CCY_T"
                If Valuta1 = "CCY_U" Then Base = Valuta2 Else Base = Valuta1
            Else
                Nome = Valuta1
                Base = Valuta2
            End If
        End If

        ' True returns the name and False returns the base.
        If RestituisciNome Then
            Risultato = Nome
        Else
            Risultato = Base
        End If

        Return Risultato

    End Function

    Private Function SelectCurrencyCode(ByVal RestituisciQuotazionein As Integer, ByVal futuro As Boolean) As String

        With Me.SymbolObject
            If .SymbolLongName.Contains("/") Then
                ' Only 1 selects CCY1. Any other value, including 0 or negatives, selects CCY2.
                If RestituisciQuotazionein = 1 Then
                    Return .CCY1
                Else
                    Return .CCY2
                End If
            ElseIf futuro Then
                Return .BaseCurrency
            Else
                Return .SymbolLongName
            End If

        End With

    End Function

#End Region

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Standard dispose pattern: release through the Boolean overload, then suppress
        ' finalization so cleanup does not run again from the finalizer.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

End Class

End Namespace
