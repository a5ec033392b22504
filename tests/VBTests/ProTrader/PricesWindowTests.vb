Imports System.Reflection
Imports System.Windows.Forms
Imports ProTrader.Base
Imports ProTrader.Forms
Imports Xunit

''' <summary>The price feed of a quote window (PTFormPrices) on the signed-in fixture.</summary>
<Collection("ProTrader signed in")>
Public Class PricesWindowTests
    Private ReadOnly mApp As SignedInProTrader

    Public Sub New(app As SignedInProTrader)
        mApp = app
    End Sub

    ''' <summary>The windows the application's price updates reach.</summary>
    Private Function PriceListeners() As Object()
        Dim updates As [Delegate] = CType(GetType(PTApplication).GetField("OnApplicationUpdatePriceEvent", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(mApp.App), [Delegate])
        Return If(updates Is Nothing, {}, updates.GetInvocationList().Select(Function(d) d.Target).ToArray())
    End Function

    ''' <summary>
    ''' A quote window whose close a closing handler cancels stays open and keeps getting the application's price
    ''' updates; closed, it gets them no more.
    ''' </summary>
    <Fact>
    Public Sub AWindowWhoseCloseIsCancelledKeepsItsPrices()
        Using form As New PTFormOptionQuant(False, False)
            form.Show()
            Application.DoEvents()
            Assert.Contains(form, PriceListeners())
            Dim keepOpen As FormClosingEventHandler = Sub(s, e) e.Cancel = True
            AddHandler form.FormClosing, keepOpen
            form.Close()
            Application.DoEvents()
            Assert.False(form.IsDisposed)
            Assert.Contains(form, PriceListeners())
            ' The window that stays open doesn't count as closing, which would drop each update it gets.
            Assert.False(CBool(GetType(PTForm).GetField("mClosing", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(form)))
            RemoveHandler form.FormClosing, keepOpen
            form.Close()
            Application.DoEvents()
            Assert.DoesNotContain(form, PriceListeners())
        End Using
    End Sub
End Class
