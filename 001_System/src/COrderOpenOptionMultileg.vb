' Models a multileg option order: order-wide settings, optional hedge settings and an ordered list
' of option legs, all serializable through DataContract and Newtonsoft JSON. The leg list and its
' lock are created in the constructor and again before deserialization. Adding, removing and
' deserializing legs renumber them so each LegID is its list position plus one.
' CreateOptionOrderFromLeg turns one leg into a standalone option order. AllOrderLegsFilled and
' the hedge result, set through Friend members, track execution.
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Converters
Imports System.Runtime.Serialization

Imports BridgeTraderInterfaces
Imports FxBPricesInterfaces

''' <summary>
''' Enumeration and the default Item property both expose the legs in list order.
''' </summary>
<JsonObject(MemberSerialization.OptIn), DataContract()> Public Class COrderOpenOptionMultileg
    Inherits COrder
    Implements IOrderOpenOptionMultileg, IEnumerable

#Region "Private members"

    ''' <summary>
    ''' StringEnumConverter writes the enum member name to JSON, and EmitDefaultValue False drops
    ''' the field while it holds the enum's zero value.
    ''' </summary>
    <DataMember(Name:="hedge_type", EmitDefaultValue:=False)>
    <JsonConverter(GetType(StringEnumConverter))>
    Private _hedgeType As HedgeType

    <DataMember(Name:="clerk_override", EmitDefaultValue:=False)>
    Private _clerkOverride As String
    ''' <summary>
    ''' Omitted from output while Nothing, and copied onto each single-leg order built by
    ''' CreateOptionOrderFromLeg.
    ''' </summary>
    <DataMember(Name:="commission_override", EmitDefaultValue:=False)>
    Private _commissionOverride As Double? = Nothing

    ''' <summary>
    ''' Always written, even at its Limit default, because EmitDefaultValue is left on.
    ''' </summary>
    <DataMember(Name:="order_type")>
    <JsonConverter(GetType(StringEnumConverter))>
    Private _orderType As BridgeTraderOrderType = BridgeTraderOrderType.Limit

    ''' <summary>
    ''' JsonRequired makes Newtonsoft throw when the value is missing or null, so the empty-string
    ''' default lets a fresh order serialize.
    ''' </summary>
    <DataMember(Name:="person_number")>
    <JsonRequired()>
    Private _personNumber As String = ""

    ''' <summary>
    ''' Order-level price; CreateOptionOrderFromLeg uses each leg's own price instead.
    ''' </summary>
    <DataMember(Name:="requested_price", EmitDefaultValue:=False)>
    Private _requestedPrice As Double? = Nothing
    <DataMember(Name:="symbol")>
    <JsonRequired()>
    Private _symbol As String = ""
    <DataMember(Name:="contract_size_override", EmitDefaultValue:=False)>
    Private _contractSizeOverride As Double? = Nothing
    ''' <summary>
    ''' Defaults to GoodTillCancel for new orders, but the field is left out of the output only when
    ''' it holds the enum's zero value.
    ''' </summary>
    <DataMember(Name:="time_in_force", EmitDefaultValue:=False)>
    <JsonConverter(GetType(StringEnumConverter))>
    Private _timeInForce As BridgeTraderTimeInForce = BridgeTraderTimeInForce.GoodTillCancel

#End Region

    ''' <summary>
    ''' The list and lock must exist before any leg method runs, because every one of them uses
    ''' both.
    ''' </summary>
    Public Sub New()
        CreateOptionMultilegOrderList()
    End Sub

#Region "Option spread list"

    ''' <summary>
    ''' List position decides each leg's LegID; index 0 holds LegID 1.
    ''' </summary>
    <DataMember(Name:="legs")>
    Private _legs As List(Of COrderOptionLeg)

    <DataMember(Name:="strategy")>
    <JsonConverter(GetType(StringEnumConverter))>
    Private _strategy As OptionStrategies

    ''' <summary>
    ''' Not a data member, so it is never serialized and has to be rebuilt on load.
    ''' </summary>
    Private _legsLock As Object

    Private Sub CreateOptionMultilegOrderList()
        ' Create new order collection
        _legs = New List(Of COrderOptionLeg)
        _legsLock = New Object()
    End Sub

    ''' <summary>
    ''' DataContractSerializer skips constructors, so without this callback _legs and _legsLock
    ''' would be Nothing; under Newtonsoft the constructor runs first and this replaces its empty
    ''' list.
    ''' </summary>
    <OnDeserializing()>
    Private Sub CreateOptionMultilegOrderListBeforeDeserialization(s As StreamingContext)
        ' Reversely create new order collection, just in case
        CreateOptionMultilegOrderList()
    End Sub

    ''' <summary>
    ''' Any legID values read from the data are overwritten by their position in the loaded list.
    ''' </summary>
    <OnDeserialized()>
    Private Sub ProcessCollectionOnDeserialize(s As StreamingContext)
        ' Update leg IDs
        UpdateLegIndices()
    End Sub

    ''' <summary>
    ''' Besides deserialization, this Friend setter is the only place HedgeResult gets a value.
    ''' </summary>
    Friend Sub SetOpenOrderExecutionResult(ByRef Result As IOrderResult)
        _hedgeResult = Result
    End Sub

    ''' <summary>
    ''' DirectCast accepts only COrderOptionLeg, so other IOrderOptionLeg implementations raise
    ''' InvalidCastException and Nothing raises NullReferenceException; with two legs present, the
    ''' new leg gets ID 3.
    ''' </summary>
    Public Sub AddLeg(leg As IOrderOptionLeg) Implements IOrderOpenOptionMultileg.AddLeg
        SyncLock _legsLock
            ' Update ID
            DirectCast(leg, COrderOptionLeg).SetLegID = _legs.Count + 1
            ' Add leg to list
            _legs.Add(DirectCast(leg, COrderOptionLeg))
        End SyncLock
    End Sub

    ''' <summary>
    ''' Adds a leg holding COrderOptionLeg defaults: Put, Buy, quantity 0.
    ''' </summary>
    Public Sub AddLeg() Implements IOrderOpenOptionMultileg.AddLeg
        AddLeg(New COrderOptionLeg)
    End Sub

    ''' <summary>
    ''' legIx is the zero-based list position, not LegID; an out-of-range index throws
    ''' ArgumentOutOfRangeException, and a Nothing entry returns Nothing.
    ''' </summary>
    Public Function CreateOptionOrderFromLeg(legIx As Integer) As IOrder
        Dim sl As Object = _legsLock
        Dim so As IOrderOpenOption = Nothing
        Dim LegOption As IOrderOptionLeg
        SyncLock sl
            ' Select option leg
            LegOption = _legs(legIx)
            ' Check for option leg integrity
            If LegOption IsNot Nothing Then
                ' Create new option
                so = New COrderOpenOption
                ' Set up option from leg (and attributes from this object)
                With so
                    ' Order-wide fields come from this object; ClerkOverride, ContractSizeOverride
                    ' and the leg's cut time, delta and volatility are not carried over.
                    .PersonNumber = Me.PersonNumber
                    .Symbol = Me.Symbol
                    .CommissionOverride = Me.CommissionOverride
                    .OrderType = Me.OrderType
                    .TimeInForce = Me.TimeInForce
                    .OptionType = LegOption.OptionType
                    .BuyIndicator = LegOption.BuyIndicator
                    .Quantity = LegOption.Quantity
                    ' Takes the leg's requested price, not this order's RequestedPrice.
                    .RequestedPrice = LegOption.RequestedPrice

                    .Strike = LegOption.Strike
                    .ExpireDate = LegOption.ExpireDate
                End With
            End If
        End SyncLock
        Return so
    End Function

    Public Property ClerkOverride As String Implements IOrderOpenOptionMultileg.ClerkOverride
        Get
            Return _clerkOverride
        End Get
        Set(value As String)
            _clerkOverride = value
        End Set
    End Property

    Public Property CommissionOverride As Double? Implements IOrderOpenOptionMultileg.CommissionOverride
        Get
            Return _commissionOverride
        End Get
        Set(value As Double?)
            _commissionOverride = value
        End Set
    End Property

    Public Property ContractSizeOverride As Double? Implements IOrderOpenOptionMultileg.ContractSizeOverride
        Get
            Return _contractSizeOverride
        End Get
        Set(value As Double?)
            _contractSizeOverride = value
        End Set
    End Property

    Public ReadOnly Property Count As Integer Implements IOrderOpenOptionMultileg.Count
        Get
            ' The count is read under the lock, but it can change as soon as the lock is released.
            SyncLock _legsLock
                Return _legs.Count
            End SyncLock
        End Get
    End Property

    Public Property HedgeType As HedgeType Implements IOrderOpenOptionMultileg.HedgeType
        Get
            Return _hedgeType
        End Get
        Set(value As HedgeType)
            _hedgeType = value
        End Set
    End Property

    ''' <summary>
    ''' Zero-based, so Item(0) is the leg with LegID 1.
    ''' </summary>
    Default Public ReadOnly Property Item(Index As Integer) As IOrderOptionLeg Implements IOrderOpenOptionMultileg.Item
        Get
            SyncLock _legsLock
                Return _legs(Index)
            End SyncLock
        End Get
    End Property

    Public Property OrderType As BridgeTraderOrderType Implements IOrderOpenOptionMultileg.OrderType
        Get
            Return _orderType
        End Get
        Set(value As BridgeTraderOrderType)
            _orderType = value
        End Set
    End Property

    Public Property PersonNumber As String Implements IOrderOpenOptionMultileg.PersonNumber
        Get
            Return _personNumber
        End Get
        Set(value As String)
            _personNumber = value
        End Set
    End Property

    ''' <summary>
    ''' With legs numbered 1, 2, 3, removing the first leaves the old 2 and 3 renumbered to 1 and 2.
    ''' </summary>
    Private Sub UpdateLegIndices()
        SyncLock _legsLock
            ' Reorganize leg indices
            Dim o As Integer = 1
            For Each fOrder As COrderOptionLeg In _legs
                ' Give correct indices
                fOrder.SetLegID = o
                o += 1
            Next
        End SyncLock
    End Sub

    Public Sub RemoveLeg(Index As Integer) Implements IOrderOpenOptionMultileg.RemoveLeg
        ' Monitor locks are reentrant, so the nested SyncLock in UpdateLegIndices does not block
        ' here.
        SyncLock _legsLock
            ' Remove order from list
            _legs.RemoveAt(Index)
            ' Update leg indices
            UpdateLegIndices()
        End SyncLock
    End Sub

    Public Property RequestedPrice As Double? Implements IOrderOpenOptionMultileg.RequestedPrice
        Get
            Return _requestedPrice
        End Get
        Set(value As Double?)
            _requestedPrice = value
        End Set
    End Property

    Public Property Strategy As OptionStrategies Implements IOrderOpenOptionMultileg.Strategy
        Get
            Return _strategy
        End Get
        Set(value As OptionStrategies)
            _strategy = value
        End Set
    End Property

    Public Property Symbol As String Implements IOrderOpenOptionMultileg.Symbol
        Get
            Return _symbol
        End Get
        Set(value As String)
            _symbol = value
        End Set
    End Property

    Public Property TimeInForce As BridgeTraderTimeInForce Implements IOrderOpenOptionMultileg.TimeInForce
        Get
            Return _timeInForce
        End Get
        Set(value As BridgeTraderTimeInForce)
            _timeInForce = value
        End Set
    End Property

    ''' <summary>
    ''' Runs over the live list without the lock, so adding or removing legs mid-loop makes the List
    ''' enumerator throw.
    ''' </summary>
    Public Function GetEnumerator() As System.Collections.IEnumerator Implements IEnumerable.GetEnumerator
        Return _legs.GetEnumerator
    End Function

    ''' <summary>
    ''' Each Item call takes the lock separately; for three legs where the second has no result, it
    ''' returns False at i = 1.
    ''' </summary>
    Friend Function AllOrderLegsFilled() As Boolean
        ' Get highest ID of leg
        Dim HighestID As Integer = Count - 1
        Dim i As Integer
        Dim Result As Boolean = False
        For i = 0 To HighestID
            ' Leg without execution result
            If Item(i).ExecutionResult Is Nothing Then Return Result
        Next
        ' All legs have an execution result
        Result = True
        Return Result
    End Function

#End Region

    ''' <summary>
    ''' A zero amount is left out of the output.
    ''' </summary>
    <DataMember(Name:="hedge_amount", EmitDefaultValue:=False)> Private _hedgeAmount As Integer
    Public Property HedgeAmount As Integer Implements IOrderOpenOptionMultileg.HedgeAmount
        Get
            Return _hedgeAmount
        End Get
        Set(value As Integer)
            _hedgeAmount = value
        End Set
    End Property
    <DataMember(Name:="hedge_rate", EmitDefaultValue:=False)> Private _hedgeRate As Double
    Public Property HedgeRate As Double Implements IOrderOpenOptionMultileg.HedgeRate
        Get
            Return _hedgeRate
        End Get
        Set(value As Double)
            _hedgeRate = value
        End Set
    End Property
    ''' <summary>
    ''' Stored as COrderResult for serialization but exposed read-only as IOrderResult.
    ''' </summary>
    <DataMember(Name:="hedge_result", EmitDefaultValue:=False)> Private _hedgeResult As COrderResult
    Public ReadOnly Property HedgeResult As IOrderResult Implements IOrderOpenOptionMultileg.HedgeResult
        Get
            Return _hedgeResult
        End Get
    End Property
    ''' <summary>
    ''' Nullable, so Nothing means no hedge side and the field is left out of JSON.
    ''' </summary>
    <DataMember(Name:="hedge_buyind", EmitDefaultValue:=False)> <JsonConverter(GetType(StringEnumConverter))> Private _hedgeBuyIndicator As BridgeTraderBuyIndicator? = Nothing
    Public Property HedgeBuyIndicator As BridgeTraderBuyIndicator? Implements IOrderOpenOptionMultileg.HedgeBuyIndicator
        Get
            Return _hedgeBuyIndicator
        End Get
        Set(value As BridgeTraderBuyIndicator?)
            _hedgeBuyIndicator = value
        End Set
    End Property
End Class
