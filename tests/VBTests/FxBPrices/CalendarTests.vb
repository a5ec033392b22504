Imports System.Runtime.Serialization
Imports FxBPrices
Imports ICSharpCode.SharpZipLib.Zip
Imports Xunit

Public Class CalendarTests
    ''' <summary>Writes the days file as the prices server ships it: a password zip holding the days as DataContract XML.</summary>
    Private Shared Function WriteDaysFile(ParamArray days As CFXDay()) As String
        Dim dir As String = IO.Path.Combine(IO.Path.GetTempPath(), "fxdays" & Guid.NewGuid().ToString("N"))
        Dim col As New CFXDays.CFXDaysCollection
        For Each d In days
            col(d.Currency.ToUpper() & d.Day.ToString("yyyyMMdd")) = d
        Next
        Using file = IO.File.Create(dir & "<separator><days file>"), zip As New ZipOutputStream(file) With {.Password = "<password>"}
            zip.PutNextEntry(New ZipEntry("FxBPrices.FXDays.dat"))
            Call New DataContractSerializer(GetType(CFXDays.CFXDaysCollection)).WriteObject(zip, col)
        End Using
        Return dir
    End Function

    <Fact>
    Public Sub LoadsTheDaysFileAndCountsOnlyBusinessDaysOfBothCurrencies()
        Dim dir As String = WriteDaysFile(New CFXDay(#12/24/2026#, "EUR", "Christmas Eve", True), New CFXDay(#12/25/2026#, "USD", "Christmas", True),
                                          New CFXDay(#1/1/1900#, "Config", "2.1", False))
        Using calendar As New CFXCalendar(True, dir)
            Assert.True(calendar.FXDays(#12/25/2026#, "usd").IsHoliday)
            Assert.False(calendar.FXDays(#12/25/2026#, "EUR").IsHoliday)
            Assert.Equal(New Version(2, 1), calendar.FXDays.Version)
            ' Trade on Tuesday the 22nd: the 24th (EUR), 25th (USD) and the weekend are skipped.
            Assert.Equal(#12/28/2026#, calendar.SpotDate("EUR", "USD", #12/22/2026 10:00:00 AM#))
            ' After 17:00 in New York the FX day is already the 23rd.
            Assert.Equal(#12/29/2026#, calendar.SpotDate("EUR", "USD", #12/22/2026 11:00:00 PM#))
            Assert.Equal(2.0, calendar(#12/22/2026#, #12/28/2026#, "EUR", "USD").business)
        End Using
        IO.File.Delete(dir & "<separator><days file>")
    End Sub

    <Fact>
    Public Sub AnExportedExpiryWithSlashesImportsAgain()
        ' The export writes the date as the culture does, month/day/year, with its time after a space.
        Dim source As FxBPricesInterfaces.IPricesSettings = New CPricesSettings(Nothing), copy As FxBPricesInterfaces.IPricesSettings = New CPricesSettings(Nothing)
        source.ImportXml("<PS ExpirationDate=""3 22 2027 +22:30:00 -""/>")
        copy.ImportXml(source.ExportXml())
        Assert.Equal(#3/22/2027 10:30:00 PM#, copy.ExpirationDate)
    End Sub

    <Fact>
    Public Sub ADateWithoutATimeOrAtTwelveAmIsMidnight()
        For Each value In {"3/22/2027", "3/22/2027 12:00:00 AM"}
            Dim settings As FxBPricesInterfaces.IPricesSettings = New CPricesSettings(Nothing)
            settings.ImportXml("<PS ExpirationDate=""" & value & """/>")
            Assert.Equal(#3/22/2027#, settings.ExpirationDate)
        Next
    End Sub

    <Fact>
    Public Sub TextThatIsNotADateIsNotAnEnglishDate()
        Dim result As Date
        Assert.False(FxBPrices.modSharedFunctions.IsENDate("3M"))
        Assert.False(FxBPrices.modSharedFunctions.TryParseDateEnglish("", result))
        Assert.True(FxBPrices.modSharedFunctions.IsENDate("3/22/2027"))
    End Sub
End Class
