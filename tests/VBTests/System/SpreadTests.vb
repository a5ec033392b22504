Imports Xunit
Imports BridgeTraderInterfaces

''' <summary>The spreads of the service's list, added to an account's ask and bid prices.</summary>
Public Class SpreadTests
    <Fact>
    Public Sub EachSideTakesItsOwnSpread()
        Dim spreads As New CSpreads(Nothing)
        spreads.ImportXML("<SpreadList><Spread><Account>1001</Account><BridgeTransactionType>0</BridgeTransactionType><Symbol>EURUSD</Symbol>" &
            "<Id>0</Id><Ask>0.0003</Ask><Bid>0.0001</Bid></Spread></SpreadList>")
        Dim s As ISpreads = spreads

        ' A symbol the list does not hold has none, and asking for it first changes nothing for the others.
        Assert.Equal(0.0, s.SpotAskIncrement("1001", "USDJPY"))
        Assert.Equal(0.0003, s.SpotAskIncrement("1001", "EURUSD"))
        Assert.Equal(0.0001, s.SpotBidIncrement("1001", "EURUSD"))
    End Sub
End Class
