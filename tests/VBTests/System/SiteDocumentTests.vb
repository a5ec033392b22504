Imports Xunit
Imports BridgeTraderInterfaces

''' <summary>The site's XML documents read whether or not they begin with an XML declaration.</summary>
Public Class SiteDocumentTests
    ''' <summary>
    ''' The declaration is prefixed to each document below, so every reader must get past it before
    ''' it reaches the root element.
    ''' </summary>
    Private Const Declaration As String = "<?xml version=""1.0"" encoding=""utf-8""?>"

    <Fact>
    Public Sub DocumentsWithADeclarationAreRead()
        Dim providers As New CLiquidityProviders
        Assert.True(providers.RefreshLiquidityProviders(Declaration & "<rows><row><lpid>3</lpid><lpname>Bank</lpname><active>1</active>" &
            "<ServiceReady>1</ServiceReady><type>0</type><prefsettingsfeed>0</prefsettingsfeed><dealerenabled>1</dealerenabled></row></rows>"))
        ' Providers are looked up by lpid: the row with lpid 3 is expected under key 3.
        Assert.Equal("Bank", DirectCast(providers, ILiquidityProviders).LiquidityProvider(3).lpName)

        Dim person As New CBTPerson
        ' FirstName is read from the root element's attribute.
        person.Initialize(Declaration & "<person firstname=""Ann""><detail/></person>")
        Assert.Equal("Ann", DirectCast(person, IBridgeTraderPerson).FirstName)

        Dim spreads As New CSpreads(Nothing)
        spreads.ImportXML(Declaration & "<SpreadList><Spread><Account>1001</Account><BridgeTransactionType>1</BridgeTransactionType><Symbol>EURUSD</Symbol>" &
            "<Id>1</Id><Ask>0.0002</Ask><Bid>0.0002</Bid></Spread></SpreadList>")
        ' The row's BridgeTransactionType is 1, and it is expected through OptionAskIncrement for
        ' account 1001 and EURUSD, giving the Ask of 0.0002.
        Assert.Equal(0.0002, DirectCast(spreads, ISpreads).OptionAskIncrement("1001", "EURUSD"))
    End Sub
End Class
