' Spot open order with no members of its own beyond its bases.
Imports Newtonsoft.Json
Imports System.Runtime.Serialization

Imports BridgeTraderInterfaces

<DataContract(), JsonObject(MemberSerialization.OptIn)>
Public Class COrderOpenSpot
    Inherits COrderOpen
    Implements IOrderOpenSpot

End Class
