Imports System.Reflection
Imports BridgeTraderInterfaces
Imports Models.Application
Imports ProTrader.Base
Imports Xunit

''' <summary>
''' The program's application signed in to the server stand-in, set up as Main.Main and PTApplication.Login do.
''' PTApplication's constructor can't run under Mono (WPF list items, WebView2), so the instance is left unconstructed
''' and given the signed-in CBridgeTrader that CreateBridgeTraderObject would make; the login steps follow Login.
''' </summary>
Public Class SignedInProTrader
    Implements IDisposable

    Public ReadOnly Server As New ServerStandIn
    Public ReadOnly App As PTApplication

    Public Sub New()
        Me.New("customer", "customer1")
    End Sub

    Protected Sub New(user As String, password As String)
        Try
            ApplicationModel.CreateLogger("ProTraderTests")
            ApplicationModel.CreateMsgBox(False)
            App = CType(Runtime.Serialization.FormatterServices.GetUninitializedObject(GetType(PTApplication)), PTApplication)
            Dim bt As IBridgeTrader = New CBridgeTrader(New FxBPrices.CFXCalendar(False, IO.Path.GetTempPath()))
            SetField("m_objBridgeTrader", bt)
            bt.Login(Server.SiteUrl, user, password)
            ApplicationModel.BridgeTraderInstance = bt
            ApplicationModel.DisposePricesRemote()
            ApplicationModel.SetPricesRemote(bt.ConfigureFxBRemote())
            ApplicationModel.InitializeSymbols()
            ProTrader.Main.Main.ptApplication = App
        Catch
            Server.Dispose()
            Throw
        End Try
    End Sub

    Public Sub SetField(name As String, value As Object)
        GetType(PTApplication).GetField(name, BindingFlags.Instance Or BindingFlags.NonPublic).SetValue(App, value)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Try
            App.bridgeTrader.Logout()
        Finally
            Server.Dispose()
        End Try
    End Sub
End Class

<CollectionDefinition("ProTrader signed in")>
Public Class SignedInProTraderCollection
    Implements ICollectionFixture(Of SignedInProTrader)
End Class

''' <summary>The same, signed in as the stand-in's dealer (person 2001, type 8), who sees every account.</summary>
Public Class SignedInDealer
    Inherits SignedInProTrader

    Public Sub New()
        MyBase.New("dealer", "dealer1")
    End Sub
End Class

<CollectionDefinition("ProTrader dealer signed in")>
Public Class SignedInDealerCollection
    Implements ICollectionFixture(Of SignedInDealer)
End Class
