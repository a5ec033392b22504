' Holds the order objects that are written to JSON or data-contract text, plus a table of
' liquidity providers filled from XML. COrder is the shared base: cancel and close orders add
' their own fields. Each class exposes its fields only through private explicit interface
' implementations, so callers work through the interface types. Before an order is written,
' Serialize runs Validate, which clears empty extra data and unset contingent legs so that fields
' marked EmitDefaultValue False drop out of the text. CLiquidityProviders keeps one Hashtable
' keyed by provider id, which the refresh fills and the readers query under the same SyncRoot
' lock.
Imports System.Xml
Imports Newtonsoft.Json
Imports System.Runtime.Serialization
Imports System.Web.UI

''' <summary>
''' Opt-in JSON means only fields tagged DataMember are written, so the sync object and the public
''' properties stay out of the output.
''' </summary>
<JsonObject(MemberSerialization.OptIn), DataContract>
Public Class COrder
    Implements BridgeTraderInterfaces.IOrder

#Region "Private variables"
    ''' <summary>
    ''' Stays Nothing until SetResult stores a result, so a new order has no results key.
    ''' </summary>
    <DataMember(Name:="results", EmitDefaultValue:=False)> Private _ExecutionResult As COrderResult
    <DataMember(Name:="client_order_id", EmitDefaultValue:=False)> Private _ClientOrderID As String
    <DataMember(Name:="extradata", EmitDefaultValue:=False)> Private _ExtraData As Dictionary(Of String, String) = Nothing
    <DataMember(Name:="manual_date", EmitDefaultValue:=False)> Private _ManualDate As Date?
    ''' <summary>
    ''' Not a DataMember, so it has to be recreated on every construction path, including
    ''' deserialization.
    ''' </summary>
    Private _ClientOrderIDsync As Object

    Public Sub New()
        InitializeSyncObject()
    End Sub

    Private Sub InitializeSyncObject()
        _ClientOrderIDsync = New Object()
    End Sub

    ''' <summary>
    ''' Data-contract deserialization builds the object without calling New, so without this hook
    ''' _ClientOrderIDsync would be Nothing and the first SyncLock on it would fail.
    ''' </summary>
    <OnDeserializing> Private Sub _OnDeserializing(ByVal s As StreamingContext)
        InitializeSyncObject()
    End Sub

    Private ReadOnly Property _InterfaceExecutionResult As BridgeTraderInterfaces.IOrderResult Implements BridgeTraderInterfaces.IOrder.ExecutionResult
        Get
            Return Me._ExecutionResult
        End Get
    End Property

    ''' <summary>
    ''' Both accessors take _ClientOrderIDsync, so reads and writes from different threads are
    ''' serialized against each other.
    ''' </summary>
    Private Property _InterfaceClientOrderID As String Implements BridgeTraderInterfaces.IOrder.ClientOrderID
        Get
            SyncLock _ClientOrderIDsync
                Return Me._ClientOrderID
            End SyncLock
        End Get
        Set(ByVal value As String)
            SyncLock _ClientOrderIDsync
                Me._ClientOrderID = value
            End SyncLock
        End Set
    End Property
#End Region

#Region "Internal"
    ''' <summary>
    ''' The interface value is converted to COrderResult on assignment, so it must be an instance of
    ''' that class; ByRef hands nothing back.
    ''' </summary>
    Friend Sub SetResult(ByRef result As BridgeTraderInterfaces.IOrderResult)
        Me._ExecutionResult = result
    End Sub

    Friend Sub ClearResult()
        Me._ExecutionResult = Nothing
    End Sub

    ''' <summary>
    ''' Normalizes the order in place before it is written, since Serialize calls it first.
    ''' </summary>
    Friend Sub Validate()
        If Me._ExtraData Is Nothing Then
            Me._ExtraData = Nothing
        ElseIf Me._ExtraData.Count = 0 Then
            ' An empty dictionary, such as one the ExtraData getter created on first read, is
            ' reset to Nothing so the extradata key is omitted instead of written as an empty
            ' object.
            Me._ExtraData = Nothing
        End If

        ' Only subclasses that implement IOrderOpen carry contingent legs; the cancel and close
        ' classes here skip this block.
        If TypeOf Me Is BridgeTraderInterfaces.IOrderOpen Then
            Dim openOrder As BridgeTraderInterfaces.IOrderOpen = Me

            ' A leg whose time in force was never set counts as absent: a stop left at NotSet is
            ' dropped while a limit with a set value stays.
            If openOrder.ContingentLimit.TimeInForce = BridgeTraderInterfaces.BridgeTraderTimeInForce.NotSet Then
                openOrder.ContingentLimit = Nothing
            End If

            If openOrder.ContingentStop.TimeInForce = BridgeTraderInterfaces.BridgeTraderTimeInForce.NotSet Then
                openOrder.ContingentStop = Nothing
            End If
        End If
    End Sub
#End Region

#Region "Functions"
    ''' <summary>
    ''' pretty is passed through to the helper; Validate runs first so the text reflects the
    ''' normalized order.
    ''' </summary>
    Friend Function Serialize(pretty As Boolean) As String
        Me.Validate()
        Return modBridgeTraderHelper.SerializeObject(Me, GetType(COrder), modBridgeTraderHelper.OrderSerializationName(), pretty)
    End Function

    ''' <summary>
    ''' Builds a new COrder from the text; the instance it is called on is neither read nor changed.
    ''' </summary>
    Friend Function Deserialize(data As String)
        Return CType(modBridgeTraderHelper.DeserializeObject(data, GetType(COrder), modBridgeTraderHelper.OrderSerializationName()), COrder)
    End Function
#End Region

    ''' <summary>
    ''' Created on first read so callers can add entries without a null check; Validate drops it
    ''' again if it stays empty.
    ''' </summary>
    Public ReadOnly Property ExtraData As Dictionary(Of String, String) Implements BridgeTraderInterfaces.IOrder.ExtraData
        Get
            If Me._ExtraData Is Nothing Then Me._ExtraData = New Dictionary(Of String, String)
            Return Me._ExtraData
        End Get
    End Property

    Public Property ManualDate As Date?
        Get
            Return Me._ManualDate
        End Get
        Set(value As Date?)
            Me._ManualDate = value
        End Set
    End Property
End Class

Public Class CLiquidityProviders
    Implements BridgeTraderInterfaces.ILiquidityProviders

    Private lpList As New Hashtable

    ''' <summary>
    ''' Returns False only when xml is Nothing; malformed XML makes LoadXml throw out of this
    ''' method, and otherwise the result is True even if every row was skipped. Rows are added or
    ''' replaced by id, and providers missing from the new XML remain in the table.
    ''' </summary>
    Friend Function RefreshLiquidityProviders(ByRef xml As String) As Boolean

        Dim objXmlDoc As System.Xml.XmlDocument
        Dim xmlnode As System.Xml.XmlNode
        Dim i As Integer
        Dim lpRow As BridgeTraderInterfaces.lpRowStruct

        RefreshLiquidityProviders = True

        objXmlDoc = New XmlDocument
        ' With no resolver, external DTDs and entities referenced by the text are not fetched
        ' while loading.
        objXmlDoc.XmlResolver = Nothing
        If xml Is Nothing Then
            RefreshLiquidityProviders = False
            Exit Function
        End If
        objXmlDoc.LoadXml(xml)

        SyncLock lpList.SyncRoot
            ' The row list is the document's root element. A leading XML declaration or comment
            ' is passed over.
            For i = 0 To objXmlDoc.DocumentElement.ChildNodes.Count - 1

                Try
                    xmlnode = objXmlDoc.DocumentElement.ChildNodes(i)

                    ' SelectSingleNode returns Nothing for a missing child, so a row lacking any
                    ' of these seven elements, or with text that cannot convert to its field's
                    ' type, throws here and the Catch skips it.
                    lpRow.lpID = xmlnode.SelectSingleNode("lpid").InnerText
                    lpRow.lpName = xmlnode.SelectSingleNode("lpname").InnerText
                    lpRow.active = xmlnode.SelectSingleNode("active").InnerText
                    lpRow.serviceReady = xmlnode.SelectSingleNode("ServiceReady").InnerText
                    lpRow.txnType = xmlnode.SelectSingleNode("type").InnerText
                    lpRow.prefSettingsFeed = xmlnode.SelectSingleNode("prefsettingsfeed").InnerText
                    lpRow.dealerEnabled = xmlnode.SelectSingleNode("dealerenabled").InnerText

                    ' Reached only after every field is read, so a failed row never overwrites a
                    ' stored one. The struct is boxed into the table as a copy, so reusing lpRow
                    ' for the next row leaves stored entries unchanged.
                    lpList(lpRow.lpID) = lpRow
                Catch ex As Exception
                End Try

            Next
        End SyncLock
    End Function

    ''' <summary>
    ''' Returns the table itself, not a copy; the lock covers only fetching the reference.
    ''' </summary>
    Public Function GetLiquidityProviders() As Hashtable Implements BridgeTraderInterfaces.ILiquidityProviders.GetLiquidityProviders
        SyncLock lpList.SyncRoot
            Return lpList
        End SyncLock
    End Function

    ''' <summary>
    ''' With no matching id the result is an empty struct whose lpID is -1, which callers can test
    ''' for.
    ''' </summary>
    Public Function LiquidityProvider(ByVal lpID As Integer) As BridgeTraderInterfaces.lpRowStruct Implements BridgeTraderInterfaces.ILiquidityProviders.LiquidityProvider
        Dim lp As BridgeTraderInterfaces.lpRowStruct = Nothing

        lp.lpID = -1
        SyncLock lpList.SyncRoot
            If lpList.ContainsKey(lpID) Then
                lp = lpList(lpID)
            End If
        End SyncLock

        Return lp
    End Function
End Class

<DataContract>
<JsonObject(MemberSerialization.OptIn)>
Public Class COrderCancel
    Inherits COrder
    Implements BridgeTraderInterfaces.IOrderCancel

    ''' <summary>
    ''' JsonRequired makes Json.NET require this key with a non-null value; the empty default is
    ''' what a new object sends.
    ''' </summary>
    <DataMember(Name:="open_transaction_number"), JsonRequired> Private _OpenTransactionNumber As String = ""

    Private Property _InterfaceOpenTransactionNumber As String Implements BridgeTraderInterfaces.IOrderCancel.OpenTransactionNumber
        Get
            Return Me._OpenTransactionNumber
        End Get
        Set(ByVal value As String)
            Me._OpenTransactionNumber = value
        End Set
    End Property
End Class

<DataContract>
<JsonObject(MemberSerialization.OptIn)>
Public Class COrderClose
    Inherits COrder
    Implements BridgeTraderInterfaces.IOrderClose

    <DataMember(Name:="clerk_override", EmitDefaultValue:=False)> Private _ClerkOverride As String = Nothing
    <DataMember(Name:="commission_override", EmitDefaultValue:=False)> Private _CommissionOverride As Double? = Nothing
    ''' <summary>
    ''' Set to an empty string by InitializeFields, both in New and before deserialization fills
    ''' members, so it is only non-empty when set or supplied by the data.
    ''' </summary>
    <DataMember(Name:="open_transaction_number"), JsonRequired> Private _OpenTransactionNumber As String
    ''' <summary>
    ''' Always written, as the enum member's name because of StringEnumConverter, and A unless
    ''' changed.
    ''' </summary>
    <DataMember(Name:="order_type"), JsonConverter(GetType(Newtonsoft.Json.Converters.StringEnumConverter))> Private _OrderType As BridgeTraderInterfaces.BridgeTraderOrderType = BridgeTraderInterfaces.BridgeTraderOrderType.A
    <DataMember(Name:="qty", EmitDefaultValue:=False)> Private _Quantity As Integer? = Nothing
    <DataMember(Name:="requested_price", EmitDefaultValue:=False)> Private _RequestedPrice As Double? = Nothing
    <DataMember(Name:="requested_price_tolerance", EmitDefaultValue:=False)> Private _RequestedPriceTolerance As Double? = Nothing
    <JsonConverter(GetType(Newtonsoft.Json.Converters.StringEnumConverter)), DataMember(Name:="time_in_force", EmitDefaultValue:=False)> Private _TimeInForce As BridgeTraderInterfaces.BridgeTraderTimeInForce = BridgeTraderInterfaces.BridgeTraderTimeInForce.NotSet

    Public Sub New()
        InitializeFields()
    End Sub

    Private Sub InitializeFields()
        Me._OpenTransactionNumber = ""
    End Sub

    <OnDeserializing> Private Sub _OnDeserializing(ByVal s As StreamingContext)
        InitializeFields()
    End Sub

    ''' <summary>
    ''' This and the following properties are private, so they are reachable only through
    ''' IOrderClose.
    ''' </summary>
    Private Property _InterfaceClerkOverride As String Implements BridgeTraderInterfaces.IOrderClose.ClerkOverride
        Get
            Return Me._ClerkOverride
        End Get
        Set(ByVal value As String)
            Me._ClerkOverride = value
        End Set
    End Property

    Private Property _InterfaceCommissionOverride As Double? Implements BridgeTraderInterfaces.IOrderClose.CommissionOverride
        Get
            Return Me._CommissionOverride
        End Get
        Set(ByVal value As Double?)
            Me._CommissionOverride = value
        End Set
    End Property

    Private Property _InterfaceOpenTransactionNumber As String Implements BridgeTraderInterfaces.IOrderClose.OpenTransactionNumber
        Get
            Return Me._OpenTransactionNumber
        End Get
        Set(ByVal value As String)
            Me._OpenTransactionNumber = value
        End Set
    End Property

    Private Property _InterfaceOrderType As BridgeTraderInterfaces.BridgeTraderOrderType Implements BridgeTraderInterfaces.IOrderClose.OrderType
        Get
            Return Me._OrderType
        End Get
        Set(ByVal value As BridgeTraderInterfaces.BridgeTraderOrderType)
            Me._OrderType = value
        End Set
    End Property

    Private Property _InterfaceQuantity As Integer? Implements BridgeTraderInterfaces.IOrderClose.Quantity
        Get
            Return Me._Quantity
        End Get
        Set(ByVal value As Integer?)
            Me._Quantity = value
        End Set
    End Property

    Private Property _InterfaceRequestedPrice As Double? Implements BridgeTraderInterfaces.IOrderClose.RequestedPrice
        Get
            Return Me._RequestedPrice
        End Get
        Set(ByVal value As Double?)
            Me._RequestedPrice = value
        End Set
    End Property

    Private Property _InterfaceRequestedPriceTolerance As Double? Implements BridgeTraderInterfaces.IOrderClose.RequestedPriceTolerance
        Get
            Return Me._RequestedPriceTolerance
        End Get
        Set(ByVal value As Double?)
            Me._RequestedPriceTolerance = value
        End Set
    End Property

    Private Property _InterfaceTimeInForce As BridgeTraderInterfaces.BridgeTraderTimeInForce Implements BridgeTraderInterfaces.IOrderClose.TimeInForce
        Get
            Return Me._TimeInForce
        End Get
        Set(ByVal value As BridgeTraderInterfaces.BridgeTraderTimeInForce)
            Me._TimeInForce = value
        End Set
    End Property
End Class

''' <summary>
''' One contingent leg of an open order; Validate removes a leg whose TimeInForce is still NotSet
''' before the order is written.
''' </summary>
<JsonObject(MemberSerialization.OptIn)>
<DataContract>
Public Class COrderContingent
    Implements BridgeTraderInterfaces.IOrderContingent

    ''' <summary>
    ''' Without EmitDefaultValue False the key is written even when Nothing, and JsonRequired makes
    ''' Json.NET require a non-null value.
    ''' </summary>
    <DataMember(Name:="requested_price"), JsonRequired> Private _RequestedPrice As Double? = Nothing
    <JsonConverter(GetType(Newtonsoft.Json.Converters.StringEnumConverter)), DataMember(Name:="time_in_force", EmitDefaultValue:=False)> Private _TimeInForce As BridgeTraderInterfaces.BridgeTraderTimeInForce = BridgeTraderInterfaces.BridgeTraderTimeInForce.NotSet

    Private Property _InterfaceRequestedPrice As Double? Implements BridgeTraderInterfaces.IOrderContingent.RequestedPrice
        Get
            Return Me._RequestedPrice
        End Get
        Set(ByVal value As Double?)
            Me._RequestedPrice = value
        End Set
    End Property

    Private Property _InterfaceTimeInForce As BridgeTraderInterfaces.BridgeTraderTimeInForce Implements BridgeTraderInterfaces.IOrderContingent.TimeInForce
        Get
            Return Me._TimeInForce
        End Get
        Set(ByVal value As BridgeTraderInterfaces.BridgeTraderTimeInForce)
            Me._TimeInForce = value
        End Set
    End Property
End Class
