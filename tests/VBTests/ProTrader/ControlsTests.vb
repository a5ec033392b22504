Imports Xunit

''' <summary>
''' The program's own controls as their windows drive them, on the signed-in fixture.
''' Members the controls keep to themselves are read late-bound.
''' </summary>
<Collection("ProTrader signed in")>
Public Class ControlsTests
    Private ReadOnly mApp As SignedInProTrader

    Public Sub New(app As SignedInProTrader)
        mApp = app
    End Sub

    ''' <summary>
    ''' A chart that holds a single bar: a live quote in that bar moves the bar's date to the quote's time, as the chart
    ''' window's price update does, and the merge of the live copy keeps the chart's bar with the quote in it.
    ''' </summary>
    <Fact>
    Public Sub AChartWithOneBarKeepsItWhenALiveQuoteMovesTheBarsDate()
        Dim chart As Object = New ProTrader.Controls.PTChartFX()
        Dim bars As Object = chart.DataSource
        Dim day As New Date(2026, 1, 5)
        bars.Rows.Add(day, 1.1, 1.2, 1.0, 1.15, Date.MinValue)
        Dim live As Object = chart.UpdatesDT
        live.Rows(0).Item("Date") = day.AddHours(10)
        live.Rows(0).Item("Close") = 1.18
        chart.SyncUpdateswithChartData()
        Assert.Equal(1, CInt(bars.Rows.Count))
        Assert.Equal(1.18, CDbl(bars.Rows(0).Item("Close")))
    End Sub
End Class
