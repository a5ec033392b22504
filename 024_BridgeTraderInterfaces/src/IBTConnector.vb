Namespace BridgeTraderInterfaces
    ''' <summary>
    ''' Login, Locales, Version, Logoff, TabPrivs, Reports and GetPerson all return String, so
    ''' callers parse the text themselves. Only symbols, exchange rates, company prices and option
    ''' quotes come back as typed interfaces.
    ''' </summary>
    Public Interface IBTConnector
        ''' <summary>
        ''' ExecuteOrders is a Sub and returns nothing. Any outcome has to be read from the IOrders
        ''' object passed in, not from a return value.
        ''' </summary>
        Sub ExecuteOrders(ByVal Orders As IOrders)
        Function Login(ByVal UserID As String, ByVal Password As String, ByVal SessionID As String) As String
        Function Locales() As String
        ''' <summary>
        ''' Host goes in by value, and a host comes back through the ByRef HostOut. The caller must
        ''' pass a variable, not a literal, to receive it.
        ''' </summary>
        Function Version(ByVal Host As String, ByRef HostOut As String) As String
        Function Logoff() As String
        Function TabPrivs() As String
        Function Reports() As String
        Function GetAllSymbols() As ISymbolCollection
        Function GetExchangeRate(ByVal Symbol As String, ByVal BaseCurrency As String, ByVal dateRequest As DateTime) As IPrices
        Function AccountCompanyPrices(ByVal AccountNumber As String, ByVal Symbol As String) As ICompanyPrices
        Function AccountOptionQuote(ByVal AccountNumber As String, ByVal Symbol As String, ByVal ExpirationDate As DateTime, ByVal Strike As Double, ByVal isPut As Boolean, ByVal Strategy As OptionStrategies, ByVal Barrier As Double) As IOptionQuote
        ''' <summary>
        ''' This overload differs from the previous one only by CutTime. Because CutTime is
        ''' Nullable(Of TimeSpan), it can be Nothing.
        ''' </summary>
        Function AccountOptionQuote(ByVal AccountNumber As String, ByVal Symbol As String, ByVal ExpirationDate As DateTime, ByVal CutTime As Nullable(Of TimeSpan), ByVal Strike As Double, ByVal isPut As Boolean, ByVal Strategy As OptionStrategies, ByVal Barrier As Double) As IOptionQuote
        Function GetPerson(ByVal personNumber As String) As String
    End Interface
End Namespace
