' Holds one leg of a multileg option order: contract terms, pricing inputs, side, quantity,
' optional price and execution result. LegID and ExecutionResult are read-only in public and are
' set only through Friend members; COrderOpenOptionMultileg assigns the ID when legs are added,
' removed or loaded.
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Converters
Imports System.Runtime.Serialization

Imports BridgeTraderInterfaces

<DataContract(), JsonObject(MemberSerialization.OptIn)>
Public Class COrderOptionLeg
    Implements IOrderOptionLeg


#Region "Private members"
    ' Leg identifier in list
    <DataMember(Name:="legID", EmitDefaultValue:=False)> Private _legID As Integer
    ''' <summary>
    ''' Required in JSON and written by name; a new leg starts as a Put.
    ''' </summary>
    <DataMember(Name:="option_type")> <JsonRequired()> <JsonConverter(GetType(StringEnumConverter))> Private _optionType As BridgeTraderOptionType = BridgeTraderOptionType.Put

    ''' <summary>
    ''' A zero strike is omitted and comes back as 0 on load.
    ''' </summary>
    <DataMember(Name:="strike", EmitDefaultValue:=False)> Private _strike As Double
    ''' <summary>
    ''' Required in JSON, because an omitted value would silently become DateTime.MinValue.
    ''' </summary>
    <DataMember(Name:="expire_date")> <JsonRequired()> Private _expireDate As DateTime
    <DataMember(Name:="cutoff", EmitDefaultValue:=False)> Private _expireCuttime As String
    <DataMember(Name:="delta", EmitDefaultValue:=False)> Private _delta As Double
    <DataMember(Name:="vol", EmitDefaultValue:=False)> Private _volatility As Double

    ''' <summary>
    ''' Required in JSON; a new leg starts on the Buy side.
    ''' </summary>
    <JsonRequired()> <DataMember(Name:="buyind")> <JsonConverter(GetType(StringEnumConverter))> Private _buyIndicator As BridgeTraderBuyIndicator = BridgeTraderBuyIndicator.Buy
    ''' <summary>
    ''' Required in JSON even though a new leg starts at 0.
    ''' </summary>
    <JsonRequired()> <DataMember(Name:="qty")> Private _quantity As Integer
    <DataMember(Name:="requested_price", EmitDefaultValue:=False)> Private _requestedPrice As Double? = Nothing
    ''' <summary>
    ''' AllOrderLegsFilled counts a leg as filled as soon as this is not Nothing.
    ''' </summary>
    <DataMember(Name:="results", EmitDefaultValue:=False)> Private _executionResult As COrderResult

#End Region

    Public Property BuyIndicator As BridgeTraderBuyIndicator Implements IOrderOptionLeg.BuyIndicator
        Get
            Return _buyIndicator
        End Get
        Set(value As BridgeTraderBuyIndicator)
            _buyIndicator = value
        End Set
    End Property

    Public Property Delta As Double Implements IOrderOptionLeg.Delta
        Get
            Return _delta
        End Get
        Set(value As Double)
            _delta = value
        End Set
    End Property

    ''' <summary>
    ''' Friend-only, so a leg's result can be set only from inside this assembly.
    ''' </summary>
    Friend Sub SetExecutionResult(ByRef Result As IOrderResult)
        _executionResult = Result
    End Sub

    Public ReadOnly Property ExecutionResult As IOrderResult Implements IOrderOptionLeg.ExecutionResult
        Get
            Return _executionResult
        End Get
    End Property
    Public Property ExpireDate As DateTime Implements IOrderOptionLeg.ExpireDate
        Get
            Return _expireDate
        End Get
        Set(value As DateTime)
            _expireDate = value
        End Set
    End Property

    Public Property ExpireCuttime As String Implements IOrderOptionLeg.ExpireCuttime
        Get
            Return _expireCuttime
        End Get
        Set(value As String)
            _expireCuttime = value
        End Set
    End Property

    ''' <summary>
    ''' Written by AddLeg and UpdateLegIndices so the ID tracks list position plus one.
    ''' </summary>
    Friend WriteOnly Property SetLegID As Integer
        Set(value As Integer)
            _legID = value
        End Set
    End Property

    Public ReadOnly Property LegID As Integer Implements IOrderOptionLeg.LegID
        Get
            Return _legID
        End Get
    End Property
    Public Property OptionType As BridgeTraderOptionType Implements IOrderOptionLeg.OptionType
        Get
            Return _optionType
        End Get
        Set(value As BridgeTraderOptionType)
            _optionType = value
        End Set
    End Property
    Public Property Quantity As Integer Implements IOrderOptionLeg.Quantity
        Get
            Return _quantity
        End Get
        Set(value As Integer)
            _quantity = value
        End Set
    End Property
    Public Property RequestedPrice As Double? Implements IOrderOptionLeg.RequestedPrice
        Get
            Return _requestedPrice
        End Get
        Set(value As Double?)
            _requestedPrice = value
        End Set
    End Property

    Public Property Strike As Double Implements IOrderOptionLeg.Strike
        Get
            Return _strike
        End Get
        Set(value As Double)
            _strike = value
        End Set
    End Property

    Public Property Volatility As Double Implements IOrderOptionLeg.Volatility
        Get
            Return _volatility
        End Get
        Set(value As Double)
            _volatility = value
        End Set
    End Property
End Class
