' Adds category, action, label and integer value fields to the base analytics record to describe a
' user event, each serialized under a short name. Both constructors let the base fill the shared
' fields, either from a live IBridgeTrader or from a login snapshot, and then store the four event
' arguments unchanged.
Imports BridgeTraderInterfaces
Imports System.Runtime.Serialization

<DataContract()> _
Public Class CFXBStatEvent
    Inherits CFXBStat


    <DataMember(Name:="ec")> Public Category As String
    <DataMember(Name:="ea")> Public Action As String
    <DataMember(Name:="el")> Public Label As String
    <DataMember(Name:="ev")> Public Value As Integer

    Public Sub New(ByRef s As IBridgeTrader, ByVal screen As String, ByVal category As String, ByVal event_action As String, ByVal event_label As String, ByVal event_value As Integer)
        MyBase.New(s, screen)
        Me.Category = category
        Me.Action = event_action
        Me.Label = event_label
        Me.Value = event_value
    End Sub

    Friend Sub New(ByRef s As CFXBStats.LoginInfo, ByVal screen As String, ByVal category As String, ByVal event_action As String, ByVal event_label As String, ByVal event_value As Integer)
        MyBase.New(s, screen)
        Me.Category = category
        Me.Action = event_action
        Me.Label = event_label
        Me.Value = event_value
    End Sub

End Class
