' Defines the data carried by a request to open an order, and a subclass that adds option fields,
' so that both DataContract serialization and Json.NET in opt-in mode can read and write it. State
' lives in private fields whose attributes set the wire name, whether a member is required, and
' whether a default value is left out. Enum fields go through StringEnumConverter, so they are
' written as member names. The properties are private and reachable only through the IOrderOpen
' and IOrderOpenOption interfaces, so callers work through those interfaces while the serializers
' read the fields directly. The hedge result can be set only from inside the assembly, through
' setHedgeResult.
Imports BridgeTraderInterfaces
Imports FxBPricesInterfaces
Imports System.Runtime.Serialization
Imports Newtonsoft.Json

''' <summary>
''' Json.NET in opt-in mode picks up fields marked with DataMember and honours their Name and
''' EmitDefaultValue, so one set of attributes drives both serializers.
''' </summary>
<DataContract(), JsonObject(MemberSerialization:=MemberSerialization.OptIn)> _
Public Class COrderOpen
    Inherits COrder
    Implements BridgeTraderInterfaces.IOrderOpen

#Region "Constructor"

#End Region

#Region "Properties"
    ''' <summary>
    ''' JsonRequired makes Json.NET reject input that lacks buyind; the value is written as the
    ''' member name, such as "BTI_BUY", not as a number.
    ''' </summary>
    <JsonRequired(), JsonConverter(GetType(Newtonsoft.Json.Converters.StringEnumConverter)), DataMember(Name:="buyind")>
    Private _buyIndicator As BridgeTraderInterfaces.BridgeTraderBuyIndicator = BridgeTraderBuyIndicator.BTI_BUY
    Private Property BuyIndicator As BridgeTraderInterfaces.BridgeTraderBuyIndicator Implements IOrderOpen.BuyIndicator
        Get
            Return _buyIndicator
        End Get
        Set(value As BridgeTraderInterfaces.BridgeTraderBuyIndicator)
            _buyIndicator = value
        End Set
    End Property

    ''' <summary>
    ''' Left out of the output while it is Nothing.
    ''' </summary>
    <DataMember(Name:="clerk_override", EmitDefaultValue:=False)>
    Private _clerkOverride As String
    Private Property ClerkOverride As String Implements IOrderOpen.ClerkOverride
        Get
            Return _clerkOverride
        End Get
        Set(value As String)
            _clerkOverride = value
        End Set
    End Property

    ''' <summary>
    ''' Nullable so that no override (Nothing, which is left out) stays distinct from an override of
    ''' 0.0, which is written because only null counts as the default here.
    ''' </summary>
    <DataMember(Name:="commission_override", EmitDefaultValue:=False)>
    Private _commissionOverride As Double? = Nothing
    Private Property CommissionOverride As Double? Implements IOrderOpen.CommissionOverride
        Get
            Return _commissionOverride
        End Get
        Set(value As Double?)
            _commissionOverride = value
        End Set
    End Property

    <DataMember(Name:="cont_lim", EmitDefaultValue:=False)>
    Private _contingentLimit As COrderContingent
    Private Property ContingentLimit As BridgeTraderInterfaces.IOrderContingent Implements IOrderOpen.ContingentLimit
        Get
            ' Created on first read, so interface callers never get Nothing; after that read the
            ' field is set, and an empty cont_lim object is written even if no member of it was
            ' assigned.
            If _contingentLimit Is Nothing Then _contingentLimit = New COrderContingent
            Return _contingentLimit
        End Get
        Set(value As BridgeTraderInterfaces.IOrderContingent)
            ' Only a COrderContingent can be stored, and any other IOrderContingent makes CType
            ' throw InvalidCastException; assigning Nothing clears the field, and the next read
            ' creates a fresh one.
            _contingentLimit = CType(value, COrderContingent)
        End Set
    End Property

    <DataMember(Name:="cont_stp", EmitDefaultValue:=False)>
    Private _contingentStop As COrderContingent
    Private Property ContingentStop As BridgeTraderInterfaces.IOrderContingent Implements IOrderOpen.ContingentStop
        Get
            ' Same lazy creation and output effect as ContingentLimit, under the key cont_stp.
            If _contingentStop Is Nothing Then _contingentStop = New COrderContingent
            Return _contingentStop
        End Get
        Set(value As BridgeTraderInterfaces.IOrderContingent)
            _contingentStop = CType(value, COrderContingent)
        End Set
    End Property

    ''' <summary>
    ''' Has no EmitDefaultValue setting, so it is always written; new orders start as
    ''' BTO_MARKET_OR_BETTER.
    ''' </summary>
    <JsonConverter(GetType(Newtonsoft.Json.Converters.StringEnumConverter)), DataMember(Name:="order_type")>
    Private _orderType As BridgeTraderInterfaces.BridgeTraderOrderType = BridgeTraderOrderType.BTO_MARKET_OR_BETTER
    Private Property OrderType As BridgeTraderInterfaces.BridgeTraderOrderType Implements IOrderOpen.OrderType
        Get
            Return _orderType
        End Get
        Set(value As BridgeTraderInterfaces.BridgeTraderOrderType)
            _orderType = value
        End Set
    End Property

    ''' <summary>
    ''' Starts as an empty string instead of Nothing, because JsonRequired also makes Json.NET throw
    ''' when it writes a null value; assigning Nothing through the interface brings that failure
    ''' back.
    ''' </summary>
    <JsonRequired(), DataMember(Name:="person_number")>
    Private _personNumber As String = ""
    Private Property PersonNumber As String Implements IOrderOpen.PersonNumber
        Get
            Return _personNumber
        End Get
        Set(value As String)
            _personNumber = value
        End Set
    End Property

    ''' <summary>
    ''' Required on input, and as a plain Integer it is always written, 0 included.
    ''' </summary>
    <JsonRequired(), DataMember(Name:="qty")>
    Private _quantity As Integer
    Private Property Quantity As Integer Implements IOrderOpen.Quantity
        Get
            Return _quantity
        End Get
        Set(value As Integer)
            _quantity = value
        End Set
    End Property

    ''' <summary>
    ''' Nothing means no requested price and is left out; any set value, 0.0 included, is written.
    ''' </summary>
    <DataMember(Name:="requested_price", EmitDefaultValue:=False)>
    Private _requestedPrice As Double? = Nothing
    Private Property RequestedPrice As Double? Implements IOrderOpen.RequestedPrice
        Get
            Return _requestedPrice
        End Get
        Set(value As Double?)
            _requestedPrice = value
        End Set
    End Property

    <DataMember(Name:="requested_price_tolerance", EmitDefaultValue:=False)>
    Private _requestedPriceTolerance As Double? = Nothing
    Private Property RequestedPriceTolerance As Double? Implements IOrderOpen.RequestedPriceTolerance
        Get
            Return _requestedPriceTolerance
        End Get
        Set(value As Double?)
            _requestedPriceTolerance = value
        End Set
    End Property

    <DataMember(Name:="symbol"), JsonRequired()>
    Private _symbol As String = ""
    Private Property Symbol As String Implements IOrderOpen.Symbol
        Get
            Return _symbol
        End Get
        Set(value As String)
            _symbol = value
        End Set
    End Property

    ''' <summary>
    ''' EmitDefaultValue compares against the enum's zero value, not the BTTIF_DAY initializer, so
    ''' whether a day order appears in the output depends on the numeric value of that member.
    ''' </summary>
    <JsonConverter(GetType(Newtonsoft.Json.Converters.StringEnumConverter)), DataMember(Name:="time_in_force", EmitDefaultValue:=False)>
    Private _timeInForce As BridgeTraderInterfaces.BridgeTraderTimeInForce = BridgeTraderInterfaces.BridgeTraderTimeInForce.BTTIF_DAY
    Private Property TimeInForce As BridgeTraderInterfaces.BridgeTraderTimeInForce Implements IOrderOpen.TimeInForce
        Get
            Return _timeInForce
        End Get
        Set(value As BridgeTraderInterfaces.BridgeTraderTimeInForce)
            _timeInForce = value
        End Set
    End Property

#End Region

#Region "Interfaces"
    ''' <summary>
    ''' Follows the same nullable rule as the other overrides: Nothing is omitted, and 0.0 is
    ''' written.
    ''' </summary>
    <DataMember(Name:="contract_size_override", EmitDefaultValue:=False)>
    Private _contractSizeOverride As Double? = Nothing
    Private Property ContractSizeOverride As Double? Implements IOrderOpen.ContractSizeOverride
        Get
            Return _contractSizeOverride
        End Get
        Set(value As Double?)
            _contractSizeOverride = value
        End Set
    End Property
#End Region
End Class

''' <summary>
''' Option order that keeps every open-order field and adds option fields under the same
''' serialization rules.
''' </summary>
<JsonObject(MemberSerialization:=MemberSerialization.OptIn), DataContract()> _
Public Class COrderOpenOption
    Inherits COrderOpen
    Implements BridgeTraderInterfaces.IOrderOpenOption

#Region "Constructor"

#End Region

#Region "Properties"
    ''' <summary>
    ''' Required on input; new instances default to BTOTP_CALL.
    ''' </summary>
    <JsonRequired(), JsonConverter(GetType(Newtonsoft.Json.Converters.StringEnumConverter)), DataMember(Name:="option_type")>
    Private _optionType As BridgeTraderOptionType = BridgeTraderInterfaces.BridgeTraderOptionType.BTOTP_CALL
    Private Property OptionType As BridgeTraderOptionType Implements IOrderOpenOption.OptionType
        Get
            Return _optionType
        End Get
        Set(value As BridgeTraderOptionType)
            _optionType = value
        End Set
    End Property

    ''' <summary>
    ''' Not nullable and has EmitDefaultValue off, so a strike of 0.0 is left out and reads back as
    ''' 0.0 anyway; delta, vol and barrier behave the same way.
    ''' </summary>
    <DataMember(Name:="strike", EmitDefaultValue:=False)>
    Private _strike As Double
    Private Property Strike As Double Implements IOrderOpenOption.Strike
        Get
            Return _strike
        End Get
        Set(value As Double)
            _strike = value
        End Set
    End Property

    ''' <summary>
    ''' Required on input; a date that was never set is Date.MinValue, and it is still written
    ''' because EmitDefaultValue is not turned off.
    ''' </summary>
    <DataMember(Name:="expire_date"), JsonRequired()>
    Private _expireDate As Date
    Private Property ExpireDate As Date Implements IOrderOpenOption.ExpireDate
        Get
            Return _expireDate
        End Get
        Set(value As Date)
            _expireDate = value
        End Set
    End Property

    ''' <summary>
    ''' Left out of the output while it is Nothing.
    ''' </summary>
    <DataMember(Name:="cutoff", EmitDefaultValue:=False)>
    Private _expireCuttime As String
    Private Property ExpireCuttime As String Implements IOrderOpenOption.ExpireCuttime
        Get
            Return _expireCuttime
        End Get
        Set(value As String)
            _expireCuttime = value
        End Set
    End Property

    <DataMember(Name:="delta", EmitDefaultValue:=False)>
    Private _delta As Double
    Private Property Delta As Double Implements IOrderOpenOption.Delta
        Get
            Return _delta
        End Get
        Set(value As Double)
            _delta = value
        End Set
    End Property

    <DataMember(Name:="vol", EmitDefaultValue:=False)>
    Private _volatility As Double
    Private Property Volatility As Double Implements IOrderOpenOption.Volatility
        Get
            Return _volatility
        End Get
        Set(value As Double)
            _volatility = value
        End Set
    End Property

    ''' <summary>
    ''' Has no initializer, so it starts at the enum's zero value, which is also the value left out
    ''' of the output.
    ''' </summary>
    <JsonConverter(GetType(Newtonsoft.Json.Converters.StringEnumConverter)), DataMember(Name:="hedge_type", EmitDefaultValue:=False)> _
    Private _hedgeType As FxBPricesInterfaces.HedgeType
    Private Property HedgeType As FxBPricesInterfaces.HedgeType Implements IOrderOpenOption.HedgeType
        Get
            Return _hedgeType
        End Get
        Set(value As FxBPricesInterfaces.HedgeType)
            _hedgeType = value
        End Set
    End Property

    ''' <summary>
    ''' A hedge amount of 0 is left out of the output.
    ''' </summary>
    <DataMember(Name:="hedge_amount", EmitDefaultValue:=False)>
    Private _hedgeAmount As Integer
    Private Property HedgeAmount As Integer Implements IOrderOpenOption.HedgeAmount
        Get
            Return _hedgeAmount
        End Get
        Set(value As Integer)
            _hedgeAmount = value
        End Set
    End Property

    <DataMember(Name:="hedge_rate", EmitDefaultValue:=False)>
    Private _hedgeRate As Double
    Private Property HedgeRate As Double Implements IOrderOpenOption.HedgeRate
        Get
            Return _hedgeRate
        End Get
        Set(value As Double)
            _hedgeRate = value
        End Set
    End Property

    <DataMember(Name:="hedge_result", EmitDefaultValue:=False)>
    Private _hedgeresult As COrderResult
    ''' <summary>
    ''' Read-only through the interface; the value can only come from setHedgeResult or from
    ''' deserialization into the field.
    ''' </summary>
    Private ReadOnly Property HedgeResult As BridgeTraderInterfaces.IOrderResult Implements IOrderOpenOption.HedgeResult
        Get
            Return _hedgeresult
        End Get
    End Property
    ''' <summary>
    ''' Lets code in this assembly attach a result that interface callers can only read; the
    ''' argument is only read, and CType throws for any IOrderResult that is not a COrderResult.
    ''' </summary>
    Friend Sub setHedgeResult(ByRef Value As BridgeTraderInterfaces.IOrderResult)
        _hedgeresult = CType(Value, COrderResult)
    End Sub

    <JsonConverter(GetType(Newtonsoft.Json.Converters.StringEnumConverter)), DataMember(Name:="hedge_buyind", EmitDefaultValue:=False)>
    Private _hedgeBuyIndicator As Nullable(Of BridgeTraderBuyIndicator) = Nothing
    ''' <summary>
    ''' Public and not part of IOrderOpenOption, so only code holding the concrete type sees it;
    ''' Nothing means no hedge side was given and is left out.
    ''' </summary>
    Public Property HedgeBuyIndicator As Nullable(Of BridgeTraderBuyIndicator)
        Get
            Return _hedgeBuyIndicator
        End Get
        Set(value As Nullable(Of BridgeTraderBuyIndicator))
            _hedgeBuyIndicator = value
        End Set
    End Property

    ''' <summary>
    ''' New instances start at BTOST_NONE; it is omitted only when the value equals the enum's zero
    ''' value, whichever member that is.
    ''' </summary>
    <JsonConverter(GetType(Newtonsoft.Json.Converters.StringEnumConverter)), DataMember(Name:="strategy", EmitDefaultValue:=False)>
    Private _strategy As OptionStrategies = OptionStrategies.BTOST_NONE
    Private Property Strategy As OptionStrategies Implements IOrderOpenOption.Strategy
        Get
            Return _strategy
        End Get
        Set(value As OptionStrategies)
            _strategy = value
        End Set
    End Property

    <DataMember(Name:="barrier", EmitDefaultValue:=False)>
    Private _barrier As Double
    Private Property Barrier As Double Implements IOrderOpenOption.Barrier
        Get
            Return _barrier
        End Get
        Set(value As Double)
            _barrier = value
        End Set
    End Property
#End Region

End Class
