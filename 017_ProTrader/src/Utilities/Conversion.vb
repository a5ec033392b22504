' Converts between text and numbers or dates, and formats dates for display. The numeric parsers
' swallow any conversion error and return 0, and StrToDate relies on that: a year of 0 tells it
' that its month-and-year shortcut does not apply. Parsing and formatting use different cultures.
' Parsing uses the imported currentCulture or the thread culture, while every DateTimeToStr-based
' formatter uses ptApplication.CurrentPTPCulture. The long and short display helpers are built
' from the two-argument DateTimeToStr.
Option Strict On
Imports ProTrader.Main.Main
Imports Models.Application

Namespace Utilities
Module Conversion

    ''' <summary>
    ''' CInt follows Visual Basic string conversion, so "2.5" rounds to even and gives 2.
    ''' Non-numeric or out-of-range text such as "3000000000" throws and lands in the Catch. A
    ''' result of 0 can therefore mean a real zero or a failed conversion.
    ''' </summary>
    Public Function StrToInt(ByVal value As String) As Integer
        Try
            StrToInt = CInt(value)
        Catch
            StrToInt = 0
        End Try
    End Function

    ''' <summary>
    ''' Same pattern as StrToInt at Long width: any conversion that throws returns 0.
    ''' </summary>
    Public Function StrToLong(ByVal value As String) As Long
        Try
            StrToLong = CLng(value)
        Catch
            StrToLong = 0
        End Try
    End Function

    ''' <summary>
    ''' Any text CDbl rejects returns 0.0, so callers cannot tell "0" from unparsable input.
    ''' </summary>
    Public Function StrToDouble(ByVal value As String) As Double
        Try
            StrToDouble = CDbl(value)
        Catch
            StrToDouble = 0
        End Try
    End Function

    ''' <summary>
    ''' Parses with the current thread culture and lets FormatException propagate, unlike the number
    ''' parsers above.
    ''' </summary>
    Public Function StrToDateUsingThreadLocale(ByVal value As String) As Date
        Return DateTime.Parse(value)
    End Function

    Public Function StrToDateEN(ByVal dateInEnglish As String) As Date
        ' This function parses any English culture date regardless of the system locale.
        Dim result As Date
        Try
            ' "N/A" and the localized not-applicable label give the same 1900-01-01 sentinel that
            ' text which is not a date gives.
            If dateInEnglish = "N/A" OrElse dateInEnglish = Strings.GetValue("lbl.no.applicable") Then
                Return New Date(1900, 1, 1)
            End If
            MibeVanPrices.modSharedFunctions.TryParseDateEnglish(dateInEnglish, Globalization.DateTimeStyles.NoCurrentDateDefault, result, New Date(1900, 1, 1))
        Catch ex As FormatException
            ApplicationModel.Logger.WriteToLog(ex.ToString(), EvtaTro.ProTrader.Model.Interfaces.LoggerConstants.LogLevel.Error)
            ' Only FormatException is caught and logged; it returns the same 1900-01-01 sentinel
            ' used for N/A.
            Return New Date(1900, 1, 1)
        End Try
        Return result
    End Function

    Public Function StrToDate(ByVal value As String) As Date
        Dim sValueSplit() As String
        Dim iYear As Integer

        ' Visual Basic string equality treats Nothing and "" as equal, so both give the 1900-01-01
        ' sentinel.
        If value = vbNullString Then
            StrToDate = New System.DateTime(1900, 1, 1)
        Else
            sValueSplit = Split(value, " ")

            ' Only text with exactly one space is tried as a month-name-and-year pair. Anything
            ' else goes straight to Date.Parse with currentCulture, which throws on text it cannot
            ' read.
            If sValueSplit.Length <> 2 Then
                'Assume yyyy-dd-mm HH:mm:ssZ format here
                StrToDate = Date.Parse(value, currentCulture, Globalization.DateTimeStyles.NoCurrentDateDefault)
            Else
                ' A non-numeric second part makes StrToInt return 0, which sends the text back to
                ' the full Date.Parse path below.
                iYear = StrToInt(sValueSplit(1))

                ' if iYear is zero then we fail to convert the date
                If iYear = 0 Then
                    StrToDate = Date.Parse(value, currentCulture, Globalization.DateTimeStyles.NoCurrentDateDefault)
                Else
                    Dim monthVal As Integer

                    ' The first part must equal a localized month label exactly, so "<jan label>
                    ' 2021" becomes 1 January 2021. The day is always set to 1.
                    If sValueSplit(0) = Strings.GetValue("month.jan") Then
                        monthVal = 1
                    ElseIf sValueSplit(0) = Strings.GetValue("month.feb") Then
                        monthVal = 2
                    ElseIf sValueSplit(0) = Strings.GetValue("month.mar") Then
                        monthVal = 3
                    ElseIf sValueSplit(0) = Strings.GetValue("month.apr") Then
                        monthVal = 4
                    ElseIf sValueSplit(0) = Strings.GetValue("month.may") Then
                        monthVal = 5
                    ElseIf sValueSplit(0) = Strings.GetValue("month.jun") Then
                        monthVal = 6
                    ElseIf sValueSplit(0) = Strings.GetValue("month.jul") Then
                        monthVal = 7
                    ElseIf sValueSplit(0) = Strings.GetValue("month.aug") Then
                        monthVal = 8
                    ElseIf sValueSplit(0) = Strings.GetValue("month.sep") Then
                        monthVal = 9
                    ElseIf sValueSplit(0) = Strings.GetValue("month.oct") Then
                        monthVal = 10
                    ElseIf sValueSplit(0) = Strings.GetValue("month.nov") Then
                        monthVal = 11
                    ElseIf sValueSplit(0) = Strings.GetValue("month.dec") Then
                        monthVal = 12
                    End If

                    StrToDate = New Date(iYear, monthVal, 1)

                End If
            End If
        End If
    End Function



    ''' <summary>
    ''' Counts occurrences of chars in str, resuming one character after each match so overlapping
    ''' hits count. StrCount("aa", "aaa") finds index 0, then index 1, then nothing, and returns 2.
    ''' </summary>
    Public Function StrCount(ByVal chars As String, ByVal str As String) As Integer
        Dim i As Integer
        Dim count As Integer = 0
        Dim idx As Integer
        i = 0
        Do
            idx = str.IndexOf(chars, i)
            If idx < 0 Then Exit Do
            i = idx + 1
            count += 1
        Loop

        StrCount = count

    End Function

    ''' <summary>
    ''' Scans backwards from the last character and cuts after the first digit found, e.g.
    ''' "12.5ab" gives "12.5". With no such digit the text comes back unchanged.
    ''' </summary>
    Public Function StrTrimTrailingText(ByVal value As String) As String

        For idx As Integer = value.Length - 1 To 0 Step -1
            If IsNumeric(value.Substring(idx, 1)) Then
                StrTrimTrailingText = value.Substring(0, idx + 1)
                Exit Function
            End If
        Next
        StrTrimTrailingText = value
    End Function

    ''' <summary>
    ''' Orders two dates by year, then month, then day, returning 1, -1 or 0. Time of day is
    ''' ignored, so 5 March 23:00 and 5 March 01:00 compare as 0.
    ''' </summary>
    Public Function CompareDates(ByVal a As Date, ByVal b As Date) As Integer

        If a.Year > b.Year Then
            CompareDates = 1
            Exit Function
        ElseIf a.Year < b.Year Then
            CompareDates = -1
            Exit Function
        End If

        ' years are equal
        If a.Month > b.Month Then
            CompareDates = 1
            Exit Function
        ElseIf a.Month < b.Month Then
            CompareDates = -1
            Exit Function
        End If

        If a.Day > b.Day Then
            CompareDates = 1
            Exit Function
        ElseIf a.Day < b.Day Then
            CompareDates = -1
            Exit Function
        End If

        CompareDates = 0

    End Function

    ''' <summary>
    ''' Joins the long date pattern "D" and the short time pattern "t" of CurrentPTPCulture with a
    ''' space.
    ''' </summary>
    Public Function DateTimeToLongStr(ByVal aDate As Date) As String
        Return DateTimeToStr(aDate, "D") & " " & DateTimeToStr(aDate, "t")

    End Function

    Public Function DateTimeToShortStr(ByVal aDate As Date, Optional ByVal timeFirst As Boolean = False) As String
        Dim timeStr As String = DateTimeToStr(aDate, "t")
        ' Each character the time falls short of eight prepends two spaces. A 4-character time
        ' such as "9:05" runs the loop four times and gains eight spaces; a time of eight or more
        ' characters is left as is.
        For idx As Integer = 1 To 8 - timeStr.Length
            timeStr = "  " & timeStr
        Next
        If timeFirst Then
            DateTimeToShortStr = timeStr & " " & DateTimeToStr(aDate, "d")
        Else
            DateTimeToShortStr = DateTimeToStr(aDate, "d") & " " & timeStr
        End If

    End Function

    ''' <summary>
    ''' Returns the pattern strings in the same order DateTimeToShortStr uses, from the same
    ''' culture, but without its padding.
    ''' </summary>
    Public Function DateTimeShortStrFormat(Optional ByVal timeFirst As Boolean = False) As String
        Dim strDateFormat As String = ProTrader.Main.Main.ptApplication.CurrentPTPCulture.DateTimeFormat.ShortDatePattern
        Dim strTimeFormat As String = ProTrader.Main.Main.ptApplication.CurrentPTPCulture.DateTimeFormat.ShortTimePattern

        If timeFirst Then
            Return strTimeFormat & " " & strDateFormat
        End If
        Return strDateFormat & " " & strTimeFormat
    End Function

    ''' <summary>
    ''' Every date formatter in this module ends here, so they all follow
    ''' ptApplication.CurrentPTPCulture rather than the thread culture.
    ''' </summary>
    Public Function DateTimeToStr(ByVal aDate As Date, ByVal dateFormat As String) As String
        Return aDate.ToString(dateFormat, ptApplication.CurrentPTPCulture)
    End Function

    ' format date with time
    Public Function DateTimeToStr(ByVal aDate As Date) As String
        Return DateTimeToStr(aDate, "G")
    End Function

End Module
End Namespace
