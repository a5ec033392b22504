' Extends the close-order settings with a group number, serialized as group_number and reachable
' only through the IOrdersGroupClose interface.
Imports BridgeTraderInterfaces
Imports Newtonsoft.Json

<Runtime.Serialization.DataContract(), JsonObject(MemberSerialization.OptIn)> Public Class COrdersGroupClose
  Inherits COrdersClose
  Implements IOrdersGroupClose

  ''' <summary>
  ''' Always emitted, written as null when never set.
  ''' </summary>
  <Runtime.Serialization.DataMember(Name:="group_number")> Private GroupNumber As String

  Private Property _GroupNumber As String Implements IOrdersGroupClose.GroupNumber
    Get
      Return GroupNumber
    End Get
    Set(ByVal value As String)
      Me.GroupNumber = value
    End Set
  End Property
End Class
