Namespace BridgeTraderInterfaces
    ''' <summary>
    ''' Serializable marks the structure for .NET serialization, which requires every field to be
    ''' serializable. Integer, Boolean and List(Of String) all are.
    ''' </summary>
    <Serializable>
    Public Structure accountInfoStruct
        Public PersonNumber As Integer
        Public PersonType As Integer
        Public PersonLevel As Integer
        Public OfficeNumber As Integer
        Public GroupNumber As Integer
        ''' <summary>
        ''' Multiplier is Integer here but Double on IBTAccountBalanceInfo and IBTPosition.
        ''' </summary>
        Public Multiplier As Integer
        Public IsDemoAccount As Boolean
        Public IsErrorAccount As Boolean
        ''' <summary>
        ''' RestrictedAccess is a reference. Copying the structure copies only the reference, so
        ''' both copies share one list.
        ''' </summary>
        Public RestrictedAccess As List(Of String)
    End Structure

    <Serializable>
    Public Structure lpRowStruct
        Public lpID As Integer
        Public lpName As String
        ''' <summary>
        ''' active, serviceReady, txnType, prefSettingsFeed and dealerEnabled are Integers rather
        ''' than Booleans, so tests compare them against numbers.
        ''' </summary>
        Public active As Integer
        Public serviceReady As Integer
        Public txnType As Integer
        Public prefSettingsFeed As Integer
        Public dealerEnabled As Integer
    End Structure

    <Serializable>
    Public Structure quoteAttributes
        Public feedID As Integer
        Public feedName As String
        Public lpID As Integer
        Public lpName As String
        ''' <summary>
        ''' QuoteIdentifier is a Guid, and validUntil is a Date.
        ''' </summary>
        Public QuoteIdentifier As Guid
        Public Status As QuoteStatus
        Public validUntil As Date
        Public Tradeable As Boolean
        Public StatusText As String
        ''' <summary>
        ''' Hedge is typed as an interface. Serializing the structure succeeds only if the object
        ''' actually stored here is itself serializable.
        ''' </summary>
        Public Hedge As ILPHedgeQuote
    End Structure

    ''' <summary>
    ''' Not an EventArgs class but a Structure passed ByVal to AccountUpdateHandler. A handler gets
    ''' a copy of its fields, although UpdatedAccounts and Account still point to shared objects.
    ''' </summary>
    Public Structure accountUpdateEventArgs
        Public Account As IBTAccount
        Public UpdatedAccounts As HashSet(Of String)
        Public ReloadReason As String
        Public Exception As Exception
        ''' <summary>
        ''' Benchmarker is typed Object, so users must cast it.
        ''' </summary>
        Public Benchmarker As Object
    End Structure

    Public Enum QuoteRequestStatus
        ''' <summary>
        ''' The values are fixed at 0 and 1, so they keep their meaning when passed as a plain
        ''' Integer, as in IBridgeTraderCallback.QuoteStatus.
        ''' </summary>
        Executable = 0 : Cancelled = 1
    End Enum

    ''' <summary>
    ''' The arguments are public fields, not properties, so handlers can overwrite them.
    ''' </summary>
    Public Class ExecutionStatusEventArgs
        Inherits EventArgs
        Public Orders As IOrders
        Public UnknownResults As List(Of IOrderResult)
    End Class

    Public Class QuoteResponseEventArgs
        Inherits EventArgs
        Public Orders As IOrders
    End Class

    Public Class QuoteRequestStatusEventArgs
        Inherits EventArgs
        ''' <summary>
        ''' ClientOrdersID is a String here, while IOrders.ClientOrdersID is a Guid.
        ''' </summary>
        Public ClientOrdersID As String
        Public Status As QuoteRequestStatus
    End Class

    ''' <summary>
    ''' These three handlers follow the sender-and-args pattern. AccountUpdateHandler below takes
    ''' only the args structure.
    ''' </summary>
    Public Delegate Sub ExecutionStatusEventHandler(ByVal sender As Object, ByVal e As ExecutionStatusEventArgs)
    Public Delegate Sub QuoteResponseEventHandler(ByVal sender As Object, ByVal e As QuoteResponseEventArgs)
    Public Delegate Sub QuoteRequestStatusEventHandler(ByVal sender As Object, ByVal e As QuoteRequestStatusEventArgs)
    Public Delegate Sub AccountUpdateHandler(ByVal e As accountUpdateEventArgs)
    ''' <summary>
    ''' These three delegates carry no data, so a handler has to re-read configuration, spreads or
    ''' liquidity providers to see what changed.
    ''' </summary>
    Public Delegate Sub ConfigurationEventHandler()
    Public Delegate Sub SpreadsEventHandler()
    Public Delegate Sub LPConfigurationEventHandler()

    ''' <summary>
    ''' Inherits IDisposable, so its owner must dispose it. Events declared with inline parameters
    ''' get implicitly generated delegate types, while ConfigurationEvent, SpreadsEvent and
    ''' LPConfigurationEvent use the named delegates above.
    ''' </summary>
    Public Interface IBTRemotingClient
        Inherits IDisposable
        Sub ExecuteAsync(ByVal orders As IOrders)
        Function Configuration() As IConfiguration
        ReadOnly Property Spreads As ISpreads
        Function LiquidityProviders() As Hashtable
        ''' <summary>
        ''' Returns the non-generic IEnumerable, so the rows come back as Object.
        ''' </summary>
        Function GetConfigRows(ByVal tag As String) As IEnumerable
        Event DealCreated(ByVal xml As String)
        ''' <summary>
        ''' Typed as BridgeTraderServerEvents, while IBridgeTraderCallback.ServerEvent receives an
        ''' Integer documented as such a value. A cast maps between the two.
        ''' </summary>
        Event ServerEvent(ByVal eventType As BridgeTraderServerEvents)
        Event PersonMarginUpdate(ByVal personNumber As Integer)
        ''' <summary>
        ''' Typed IEnumerable(Of String). A String() such as the one
        ''' IBridgeTraderCallback.OpenPositionsUpdated receives can be passed in directly, because
        ''' arrays implement that interface.
        ''' </summary>
        Event OpenPositionsUpdated(ByVal accounts As IEnumerable(Of String), ByVal reason As String)
        Event ConfigurationEvent As ConfigurationEventHandler
        Event SpreadsEvent As SpreadsEventHandler
        Event LPConfigurationEvent As LPConfigurationEventHandler
        Event AccountUpdateEvent()
    End Interface

    Public Interface IAccountInfoList
        ''' <summary>
        ''' Returns an untyped Hashtable, so keys and values need casting.
        ''' </summary>
        Function GetAccounts() As Hashtable
    End Interface

    ''' <summary>
    ''' accountNumber is an Integer in every getter, while ConfigurationRow.Account and
    ''' IBTAccounts.GetAccount use Strings.
    ''' </summary>
    Public Interface IConfiguration
        ''' <summary>
        ''' An omitted modificationDate becomes Nothing, which for a Date is Date.MinValue. An
        ''' implementation therefore cannot tell an omitted date from an explicit MinValue.
        ''' </summary>
        Function GetConfigurationString(ByVal accountNumber As Integer, ByVal symbol As String, ByVal category As String, ByVal tag As String, ByVal defaultValue As String, Optional ByVal modificationDate As Date = Nothing) As String
        Function GetConfigurationInt(ByVal accountNumber As Integer, ByVal symbol As String, ByVal category As String, ByVal tag As String, ByVal defaultValue As Integer) As Integer
        Function GetConfigurationDouble(ByVal accountNumber As Integer, ByVal symbol As String, ByVal category As String, ByVal tag As String, ByVal defaultValue As Double, Optional ByVal modificationDate As Date = Nothing) As Double
        ''' <summary>
        ''' The default is a single String even though the result is an ArrayList of Object
        ''' elements.
        ''' </summary>
        Function GetConfigurationArrayList(ByVal accountNumber As Integer, ByVal symbol As String, ByVal category As String, ByVal tag As String, ByVal defaultValue As String) As ArrayList
        Function GetConfigurationDisplay(ByVal accountNumber As Integer, ByVal symbol As String, ByVal category As String, ByVal tag As String, ByVal defaultValue As String) As String
    End Interface
End Namespace
