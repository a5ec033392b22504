Imports System.Globalization
Imports System.Threading
Imports CybeBex.Strings
Imports Xunit

Namespace Strings
    ''' <summary>
    ''' xUnit makes a new instance for each test and disposes it afterwards, so every test starts
    ''' from and returns to the thread's cultures captured below.
    ''' </summary>
    Public Class PTStringsTests
        Implements IDisposable

        Private ReadOnly savedCulture As CultureInfo = Thread.CurrentThread.CurrentCulture
        Private ReadOnly savedUICulture As CultureInfo = Thread.CurrentThread.CurrentUICulture

        <Theory>
        <InlineData("en-US")>
        <InlineData("de-DE")>
        Public Sub GetValueGivesEnglishTextAndSatellitesFallBack(language As String)
            ' Each language given, including German, is expected to yield the English caption.
            Assert.Equal("Open Positions", New PTStrings(language).GetValue(PTStrings.Captions.titleOpenPositions))
        End Sub

        <Fact>
        Public Sub DeveloperLanguageGivesTheKey()
            ' For the code zz-ZZ the lookup is expected to return the key itself, not text.
            Assert.Equal(PTStrings.Captions.titleOpenPositions, New PTStrings("zz-ZZ").GetValue(PTStrings.Captions.titleOpenPositions))
        End Sub

        <Fact>
        Public Sub GetValueWithParmsFillsParameters()
            Assert.Contains("BridgeTrader", New PTStrings("en-US").GetValueWithParms(PTStrings.Paragraph.chartQuoteDisclaimer1, "BridgeTrader"))
        End Sub

        <Fact>
        Public Sub CultureCodeWithANeutralSystemCultureIsKept()
            ' A full culture code stays as given when the system culture passed is only the
            ' neutral fr.
            Assert.Equal("fr-FR", PTStrings.LanguageCodes.GetCodeWithSystemCountry("fr-FR", "fr"))
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Thread.CurrentThread.CurrentCulture = savedCulture
            Thread.CurrentThread.CurrentUICulture = savedUICulture
        End Sub
    End Class
End Namespace
