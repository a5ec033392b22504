' Adds a group number, serialized as group_number, to the base order fields for group opens; it
' does not inherit the close-only settings.
Imports BridgeTraderInterfaces
Imports Newtonsoft.Json

<Runtime.Serialization.DataContract(), JsonObject(MemberSerialization.OptIn)> Public Class COrdersGroupOpen
  Inherits COrders
  Implements IOrdersGroupOpen

  ''' <summary>
  ''' Always emitted, written as null when never set.
  ''' </summary>
  <Runtime.Serialization.DataMember(Name:="group_number")> Private GroupNumber As String

  Private Property _GroupNumber As String Implements IOrdersGroupOpen.GroupNumber
    Get
      Return GroupNumber
    End Get
    Set(ByVal value As String)
      Me.GroupNumber = value
    End Set
  End Property
End Class
