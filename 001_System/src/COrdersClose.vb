' Adds the settings specific to closing orders on top of COrders: an optional clerk override, an
' optional commission override, an order type that starts as limit-market, and a time in force
' that starts as none. Json.NET recognises the DataContract and DataMember attributes, so with
' OptIn serialization only these members are written, under snake_case names. The two enums are
' written as their member names. The IOrdersClose members are implemented privately, so callers
' reach the fields only through an interface reference.
Imports BridgeTraderInterfaces
Imports Newtonsoft.Json

<Runtime.Serialization.DataContract(), JsonObject(MemberSerialization.OptIn)> Public Class COrdersClose
  Inherits COrders
  Implements IOrdersClose

  <Runtime.Serialization.DataMember(Name:="clerk_override", EmitDefaultValue:=False)> Private ClerkOverride As String = Nothing
  ''' <summary>
  ''' Nullable, so "no override" (Nothing) stays distinct from an override of zero; with
  ''' EmitDefaultValue False, Nothing is left out of the output.
  ''' </summary>
  <Runtime.Serialization.DataMember(Name:="commission_override", EmitDefaultValue:=False)> Private CommissionOverride As Double? = Nothing
  ''' <summary>
  ''' No EmitDefaultValue here, so order_type is always written, as the enum name such as
  ''' btlOrderLimitMarket rather than its number.
  ''' </summary>
  <Runtime.Serialization.DataMember(Name:="order_type"), JsonConverter(GetType(Newtonsoft.Json.Converters.StringEnumConverter))> Private OrderType As BridgeTraderInterfaces.BridgeTraderOrderType = BridgeTraderOrderType.btlOrderLimitMarket
  ''' <summary>
  ''' Left out of the output whenever it equals the enum type's default (zero) value.
  ''' </summary>
  <Runtime.Serialization.DataMember(Name:="time_in_force", EmitDefaultValue:=False), JsonConverter(GetType(Newtonsoft.Json.Converters.StringEnumConverter))> Private TimeInForce As BridgeTraderInterfaces.BridgeTraderTimeInForce = BridgeTraderTimeInForce.btlOrderTIFNone

  Private Property _ClerkOverride As String Implements BridgeTraderInterfaces.IOrdersClose.ClerkOverride
    Get
      Return ClerkOverride
    End Get
    Set(ByVal value As String)
      ClerkOverride = value
    End Set
  End Property
  Private Property _CommissionOverride As Double? Implements BridgeTraderInterfaces.IOrdersClose.CommissionOverride
    Get
      Return CommissionOverride
    End Get
    Set(ByVal value As Double?)
      CommissionOverride = value
    End Set
  End Property
  Private Property _OrderType As BridgeTraderInterfaces.BridgeTraderOrderType Implements BridgeTraderInterfaces.IOrdersClose.OrderType
    Get
      Return OrderType
    End Get
    Set(ByVal value As BridgeTraderInterfaces.BridgeTraderOrderType)
      OrderType = value
    End Set
  End Property
  Private Property _TimeInForce As BridgeTraderInterfaces.BridgeTraderTimeInForce Implements BridgeTraderInterfaces.IOrdersClose.TimeInForce
    Get
      Return TimeInForce
    End Get
    Set(ByVal value As BridgeTraderInterfaces.BridgeTraderTimeInForce)
      TimeInForce = value
    End Set
  End Property
End Class
