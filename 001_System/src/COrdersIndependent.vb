' Exposes the base order fields under the IOrdersIndependent interface without adding members.
Imports Newtonsoft.Json
Imports BridgeTraderInterfaces

<Runtime.Serialization.DataContract(), JsonObject(MemberSerialization.OptIn)> Public Class COrdersIndependent
  Inherits COrders
  Implements IOrdersIndependent
End Class
