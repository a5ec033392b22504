Imports FxBPrices
Imports FxBPricesInterfaces
Imports Xunit

''' <summary>
''' Each test uses its own CSymbolCollection; no calendar or remote is needed.
''' </summary>
Public Class SymbolCollectionTests
    <Fact>
    Public Sub ExportedSymbolsImportWithTheirFields()
        Dim source As ISymbolCollection = New CSymbolCollection
        ' Only the first symbol has a long name; XAU has none.
        source.ImportXML("<Symbols><Symbol><ID>7</ID><Symbol>USDJPY</Symbol><SymbolLongName>USD/JPY</SymbolLongName><FSMultiplier>1</FSMultiplier>" &
                         "<DecimalPlaces>2</DecimalPlaces><ProcessSourceIDs>3,5</ProcessSourceIDs></Symbol>" &
                         "<Symbol><ID>8</ID><Symbol>XAU</Symbol><BaseCurrency>USD</BaseCurrency></Symbol></Symbols>")
        Dim copy As ISymbolCollection = New CSymbolCollection
        ' The export and re-import round trip must carry every field shown below.
        copy.ImportXML(source.ExportXML())
        ' Only symbols with a long name have a position, so the export carries USDJPY alone.
        Assert.Equal(1, copy.Count)
        Dim s As ISymbol = copy.Item("USD/JPY")
        Assert.Equal("USDJPY", s.Symbol)
        Assert.Equal(7, s.ID)
        Assert.Equal(2, s.DecimalPlaces)
        ' A pip of 0.01 matches the two decimal places, 10^−2.
        Assert.Equal(0.01, s.PipSize, 10)
        ' The comma-separated text "3,5" becomes two separate IDs.
        Assert.Equal({"3", "5"}, s.ProcessSourceIDs.Cast(Of String)())
        Assert.Equal("JPY", s.CCY2)
    End Sub

    <Fact>
    Public Sub ImportingAgainReplacesTheSymbolsAndTheirLongNames()
        Dim symbols As ISymbolCollection = New CSymbolCollection
        symbols.ImportXML("<Symbols><Symbol><Symbol>EURUSD</Symbol><SymbolLongName>Euro</SymbolLongName></Symbol></Symbols>")
        ' Text saved to a file begins with an XML declaration.
        symbols.ImportXML("<?xml version=""1.0"" encoding=""utf-8""?><Symbols><Symbol><Symbol>EURUSD</Symbol><SymbolLongName>EUR/USD</SymbolLongName></Symbol></Symbols>")
        Assert.Equal("EURUSD", symbols.Item("EUR/USD").Symbol)
        ' The second import replaces the first. The old long name "Euro" no longer finds a symbol,
        ' so the collection keeps only the new one.
        Assert.Null(symbols.Item("Euro"))
    End Sub
End Class
