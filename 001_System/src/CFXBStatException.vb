' Extends the base analytics record with an exception description and a fatal flag. Its two
' constructors mirror the base ones (live IBridgeTrader or login snapshot) and then store both
' values unchanged.
Imports BridgeTraderInterfaces
Imports System.Runtime.Serialization

<DataContract()> _
Public Class CFXBStatException
    Inherits CFXBStat

    <DataMember(Name:="ex")> Public Exception As String
    <DataMember(Name:="fatal")> Public IsFatal As Boolean


    Public Sub New(ByRef s As IBridgeTrader, ByVal screen As String, ByVal sException As String, ByVal fatal As Boolean)
        MyBase.New(s, screen)
        Me.Exception = sException
        Me.IsFatal = fatal
    End Sub

    Friend Sub New(ByRef s As CFXBStats.LoginInfo, ByVal screen As String, ByVal sException As String, ByVal fatal As Boolean)
        MyBase.New(s, screen)
        Me.Exception = sException
        Me.IsFatal = fatal
    End Sub

End Class
