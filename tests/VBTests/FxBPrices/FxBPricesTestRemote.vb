Imports BridgeTraderInterfaces
Imports FxBPrices
Imports FxBPricesInterfaces

''' <summary>
''' A prices remote that only has a calendar, one symbol collection and a fixed clock: enough for company
''' prices that are fed by the test itself.
''' </summary>
Friend Class FxBPricesTestRemote
    Implements IFxBPricesRemote2

    Private ReadOnly _calendar As IFXCalendar
    Private ReadOnly _symbols As ISymbolCollection
    Private ReadOnly _link As IBridgeTrader

    ''' <summary>
    ''' Parses the symbol XML once into a single collection, which both GetAllSymbols and
    ''' GetConfiguredSymbols return. A link left out stays Nothing, and BridgeTraderLink hands back
    ''' whatever was given here.
    ''' </summary>
    Public Sub New(calendar As IFXCalendar, symbolsXml As String, Optional link As IBridgeTrader = Nothing)
        _calendar = calendar
        _link = link
        _symbols = New CSymbolCollection
        _symbols.ImportXML(symbolsXml)
    End Sub

    Public ReadOnly Property Calendar As IFXCalendar Implements IFxBPricesRemote2.Calendar
        Get
            Return _calendar
        End Get
    End Property
    Public Function GetAllSymbols() As ISymbolCollection Implements IFxBPricesRemote2.GetAllSymbols
        Return _symbols
    End Function
    ''' <summary>
    ''' Returns one constant instant on every read, so any result that depends on server time comes
    ''' out the same in every run.
    ''' </summary>
    Public ReadOnly Property ServerTime As Date Implements IFxBPricesRemote2.ServerTime
        Get
            Return #12/22/2026 10:00:00 AM#
        End Get
    End Property
    Public ReadOnly Property BridgeTraderLink As IBridgeTrader Implements IFxBPricesRemote2.BridgeTraderLink
        Get
            Return _link
        End Get
    End Property

    ''' <summary>
    ''' These two events are declared to satisfy the interface, but nothing in this class raises
    ''' them.
    ''' </summary>
    Public Event ReceivedUpdate(Symbol As String) Implements IFxBPricesRemote2.ReceivedUpdate
    Public Event SettingsUpdate(Symbol As String) Implements IFxBPricesRemote2.SettingsUpdate
    ''' <summary>
    ''' Throws NotSupportedException, as every member below does except the symbol getters and the
    ''' subscription subs. A test that reaches any of these fails at once.
    ''' </summary>
    Public ReadOnly Property CompanyPrices(Symbol As String) As ICompanyPrices Implements IFxBPricesRemote2.CompanyPrices
        Get
            Throw New NotSupportedException()
        End Get
    End Property
    Public ReadOnly Property HostUsed As String Implements IFxBPricesRemote2.HostUsed
        Get
            Return Nothing
        End Get
    End Property
    Public Function GetOptionQuote(symbol As String, tenor As String, optionType As fxbOptionType, strike As Double) As IOptionQuote Implements IFxBPricesRemote2.GetOptionQuote
        Throw New NotSupportedException()
    End Function
    Public Function GetOptionQuote(symbol As String, expiry As Date, optionType As fxbOptionType, strike As Double, Optional strategy As OptionStrategies = OptionStrategies.Vanilla, Optional barrier As Double? = Nothing) As IOptionQuote Implements IFxBPricesRemote2.GetOptionQuote
        Throw New NotSupportedException()
    End Function
    Public Function GetHistoryOptionQuote(symbol As String, expiry As Date, optionType As fxbOptionType, strike As Double, dateHistory As Date, strategy As OptionStrategies, barrier As Double?) As IOptionQuote Implements IFxBPricesRemote2.GetHistoryOptionQuote
        Throw New NotSupportedException()
    End Function
    Public Function GetHistoryOptionQuoteRange(symbol As String, expiry As Date, optionType As fxbOptionType, dateHistory As Date) As IOptionQuoteRange Implements IFxBPricesRemote2.GetHistoryOptionQuoteRange
        Throw New NotSupportedException()
    End Function
    Public Function GetHistoryPrices(symbol As String, dateRequested As Date) As ICompanyPrices Implements IFxBPricesRemote2.GetHistoryPrices
        Throw New NotSupportedException()
    End Function
    Public Function getTimeSeries(symbol As String, period As TimePeriods, bars As Integer) As ICompanyPricesCollection Implements IFxBPricesRemote2.getTimeSeries
        Throw New NotSupportedException()
    End Function
    ''' <summary>
    ''' Subscribe and Unsubscribe do nothing, so a caller can subscribe without a server behind it.
    ''' </summary>
    Public Sub Subscribe(symbol As String) Implements IFxBPricesRemote2.Subscribe
    End Sub
    Public Sub Unsubscribe(symbol As String) Implements IFxBPricesRemote2.Unsubscribe
    End Sub
    Public Function GetExchangeRate(Symbol As String, BaseCurrency As String, dateRequest As Date) As IPrices Implements IFxBPricesRemote2.GetExchangeRate
        Throw New NotSupportedException()
    End Function
    Public Function GetConfiguredSymbols() As ISymbolCollection Implements IFxBPricesRemote2.GetConfiguredSymbols
        Return _symbols
    End Function
    Public Function GetOptionQuoteRange(symbol As String, tenor As String, optionType As fxbOptionType) As IOptionQuoteRange Implements IFxBPricesRemote2.GetOptionQuoteRange
        Throw New NotSupportedException()
    End Function
    Public Function GetOptionQuoteRange(symbol As String, expiry As Date, optionType As fxbOptionType) As IOptionQuoteRange Implements IFxBPricesRemote2.GetOptionQuoteRange
        Throw New NotSupportedException()
    End Function
End Class

''' <summary>An interface answered by one function of the member name and arguments; else a default, or a fake for an interface.</summary>
Friend Class Fake
    Inherits System.Runtime.Remoting.Proxies.RealProxy

    ''' <summary>
    ''' Receives the member name and the argument array. A property getter arrives with its accessor
    ''' name, such as "get_UserID". Returning Nothing lets Invoke pick a default.
    ''' </summary>
    Private ReadOnly _answer As Func(Of String, Object(), Object)

    Private Sub New(type As Type, answer As Func(Of String, Object(), Object))
        MyBase.New(type)
        _answer = answer
    End Sub

    ''' <summary>
    ''' Builds a transparent proxy of T whose every member call lands in Invoke with the same answer
    ''' function. It is used here for interface types.
    ''' </summary>
    Public Shared Function [Of](Of T)(answer As Func(Of String, Object(), Object)) As T
        Return CType(New Fake(GetType(T), answer).GetTransparentProxy(), T)
    End Function

    ''' <summary>
    ''' Answers each call from the answer function first. When that gives Nothing, Invoke falls back
    ''' by return type.
    ''' </summary>
    Public Overrides Function Invoke(msg As System.Runtime.Remoting.Messaging.IMessage) As System.Runtime.Remoting.Messaging.IMessage
        Dim c = CType(msg, System.Runtime.Remoting.Messaging.IMethodCallMessage)
        Dim type As Type = CType(c.MethodBase, Reflection.MethodInfo).ReturnType
        ' If the return type is an interface, the result is a new Fake sharing the answer, so
        ' chained calls keep working. Otherwise a value type gets its default, such as 0.0 for
        ' Double or False for Boolean, and Void or a reference type gets Nothing. The If operator
        ' tests only for Nothing, so an answer of boxed 0 is kept as given.
        Dim r As Object = If(_answer(c.MethodName, c.Args), If(type.IsInterface, New Fake(type, _answer).GetTransparentProxy(),
            If(type.IsValueType AndAlso type IsNot GetType(Void), Activator.CreateInstance(type), Nothing)))
        ' With no out arguments and a count of zero, ByRef parameters come back to the caller
        ' unchanged.
        Return New System.Runtime.Remoting.Messaging.ReturnMessage(r, Nothing, 0, c.LogicalCallContext, c)
    End Function
End Class

Public Class CompanySettingsTests
    ''' <summary>
    ''' The fake link answers get_UserID with "1001". GetConfigurationDouble gives 5.0 when its
    ''' fourth argument is "[4096]", 42.0 when it is "[34]", and otherwise its fifth argument. Every
    ''' other GetConfiguration call also returns its fifth argument. All remaining members fall back
    ''' to the defaults that Fake supplies.
    ''' </summary>
    <Xunit.Fact>
    Public Sub TheFixSequenceNumberIsReadFromItsOwnFieldNotTheFullDepthOne()
        ' The account's FieldValues configuration holds the full depth in [4096] and the FIX MsgSeqNum (tag 34) in [34].
        Dim link As IBridgeTrader = Fake.Of(Of IBridgeTrader)(Function(name, a) If(name = "get_UserID", "1001",
            If(name = "GetConfigurationDouble", If(CStr(a(3)) = "[4096]", 5.0, If(CStr(a(3)) = "[34]", 42.0, a(4))), If(name.StartsWith("GetConfiguration"), a(4), Nothing))))
        ' The test remote carries the fake as its BridgeTraderLink. If sequence numbers were read
        ' from the [4096] key, the second assert would get 5.0 instead of 42.0 and fail.
        Dim prices As ICompanyPrices = New CCompanyPrices(New FxBPricesTestRemote(New CFXCalendar(False, IO.Path.GetTempPath()),
            "<Symbols><Symbol><ID>1</ID><Symbol>EURUSD</Symbol><SymbolLongName>EUR/USD</SymbolLongName></Symbol></Symbols>", link))
        prices.ImportXml("<CompanyPrices><Price Symbol=""EURUSD"" Bid=""1.0999"" Offer=""1.1001""/></CompanyPrices>")
        Xunit.Assert.Equal(5.0, prices.Settings.GetSAMData(SAMDataValues.sdFullDepth))
        Xunit.Assert.Equal(42.0, prices.Settings.GetSAMData(SAMDataValues.sdFixMessageSequenceNumber))
    End Sub
End Class

Public Class PricesHistoryTests
    <Xunit.Fact>
    Public Sub AnUpdateOlderThanTheLastSavedOneIsNotSavedAfterIt()
        Dim history As New modSharedFunctions.symbolCacheContainer
        modSharedFunctions.updateCache("EURUSD", #12/22/2026 10:05:00 AM#, Nothing, Nothing, history, 60)
        ' The older update is applied second. The read at 10:06 must still return the 10:05 entry,
        ' so the 10:02 update must not be stored after it.
        modSharedFunctions.updateCache("EURUSD", #12/22/2026 10:02:00 AM#, Nothing, Nothing, history, 60)
        Xunit.Assert.Equal(#12/22/2026 10:05:00 AM#, modSharedFunctions.getCache("EURUSD", #12/22/2026 10:06:00 AM#, history).validDate)
    End Sub
End Class
