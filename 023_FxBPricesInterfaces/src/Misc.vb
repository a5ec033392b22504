Namespace FxBPricesInterfaces
    ''' <summary>
    ''' IPrices reads figures with PriceValueTypes and CalcValueTypes keys, as IOptionQuote does.
    ''' PriceData is a read-only parameterized property, while CalcData is a function.
    ''' </summary>
    Public Interface IPrices
        ReadOnly Property SymbolLongName As String
        ReadOnly Property TradeDate As Date
        ReadOnly Property BankName As String
        Function CalcData(ByVal calcType As CalcValueTypes) As Double
        ReadOnly Property PriceData(ByVal priceType As PriceValueTypes) As Double
        Property XMLFormat As FxBXMLFormat
        Property Symbol As String
        Sub ImportXmlMerge(ByVal Xml As String)
    End Interface
    Public Interface IPriceTicks
        ReadOnly Property Bid As Double
    End Interface
    ''' <summary>
    ''' Inherits IDisposable. Each method takes the pair's currencies as separate ccy1 and ccy2
    ''' strings, but the order differs: SpotDate and DeliveryDate put the currencies first, and the
    ''' others put a date first.
    ''' </summary>
    Public Interface IFXCalendar
        Inherits IDisposable
        Function CurrentCalendarDay(ByVal dateTime As Date, ByVal ccy1 As String, ByVal ccy2 As String, ByVal rollToBusinessDay As Boolean) As Date
        Function ExpiryDate(ByVal todayUTC As Date, ByVal tenor As String, ByVal ccy1 As String, ByVal ccy2 As String) As Date
        Function SpotDate(ByVal ccy1 As String, ByVal ccy2 As String, ByVal tradeDate As Date) As Date
        Function DeliveryDate(ByVal ccy1 As String, ByVal ccy2 As String, ByVal expiryDate As Date) As Date
        Function IsValidExpiryDay(ByVal expiryDate As Date, ByVal ccy1 As String, ByVal ccy2 As String) As Boolean
        ''' <summary>
        ''' CalendarDaysFractional returns a Double and CalendarDaysCount a Long for the same
        ''' parameter list.
        ''' </summary>
        Function CalendarDaysFractional(ByVal fromDate As Date, ByVal toDate As Date, ByVal ccy1 As String, ByVal ccy2 As String) As Double
        Function CalendarDaysCount(ByVal fromDate As Date, ByVal toDate As Date, ByVal ccy1 As String, ByVal ccy2 As String) As Long
        ''' <summary>
        ''' The fourth Boolean here is named isUTC, while on CurrentCalendarDay it is
        ''' rollToBusinessDay.
        ''' </summary>
        Function CurrentBusinessDay(ByVal dateTime As Date, ByVal ccy1 As String, ByVal ccy2 As String, ByVal isUTC As Boolean) As Date
    End Interface
    Public Interface IRemotingClient
        Inherits IDisposable
        ''' <summary>
        ''' Connect takes the whole List(Of Uri) in one call. The client inherits IDisposable.
        ''' </summary>
        Sub Connect(ByVal uris As List(Of Uri), ByVal timeout As Integer, ByVal security As SecurityOptions, ByVal compression As CompressionOptions, ByVal sessionID As String)
    End Interface
End Namespace
