Imports FxBPricesInterfaces

Namespace FxBPrices
    ''' <summary>
    ''' FX calendar over the holiday file (CFXDays): the FX day rolls at 17:00 New York time, business
    ''' days are weekdays that are holidays in neither currency, spot is two business days on.
    ''' </summary>
    Public Class CFXCalendar
        Implements IFXCalendar, IDisposable

        ''' <summary>Day counts between two dates for a currency pair.</summary>
        Public Class dteDayCache
            Public ExpirationDate As Date
            Public calendar As Double
            Public business As Double
            Public volweight As Double
            Public daysInYear As Integer = 365
        End Class

        Private Shared ReadOnly DstStart As New Globalization.DaylightTimeChange(3, DayOfWeek.Sunday, 1, New TimeSpan(2, 0, 0))
        Private Shared ReadOnly DstEnd As New Globalization.DaylightTimeChange(11, DayOfWeek.Sunday, 0, New TimeSpan(2, 0, 0))
        Private Shared ReadOnly RollTime As New TimeSpan(17, 0, 0)

        Public ReadOnly Property FXDays As CFXDays

        Public Sub New(ByVal LoadNow As Boolean, ByVal dataPath As String)
            FXDays = New CFXDays(LoadNow, dataPath)
        End Sub

        Public Shared Function DaysFractional(ByVal fromDate As Date, ByVal toDate As Date) As Double
            Return toDate.Subtract(fromDate).TotalDays
        End Function

        Private Shared Function NewYorkTime(ByVal utc As Date) As Date
            Dim ny As Date = utc.AddHours(-5)
            If ny >= DstStart.GetDate(ny.Year) AndAlso ny < DstEnd.GetDate(ny.Year) Then ny = ny.AddHours(1)
            Return ny
        End Function

        Private Function IsBusinessDay(ByVal day As Date, ByVal ccy1 As String, ByVal ccy2 As String) As Boolean
            Return FXDays(day, If(ccy1, "")).GoodBusinessDay AndAlso FXDays(day, If(ccy2, "")).GoodBusinessDay
        End Function

        Private Function AddBusinessDays(ByVal day As Date, ByVal count As Integer, ByVal ccy1 As String, ByVal ccy2 As String) As Date
            day = day.Date
            Do While count > 0 OrElse Not IsBusinessDay(day, ccy1, ccy2)
                day = day.AddDays(1)
                If IsBusinessDay(day, ccy1, ccy2) Then count -= 1
            Loop
            Return day
        End Function

        ''' <summary>The FX day a moment belongs to (after the 17:00 New York roll it is the next day).</summary>
        Public Function CurrentCalendarDay(ByVal moment As Date, ByVal ccy1 As String, ByVal ccy2 As String, ByVal isUTC As Boolean) As Date Implements IFXCalendar.CurrentCalendarDay
            Dim local As Date = If(isUTC, NewYorkTime(moment), moment)
            Return If(local.TimeOfDay >= RollTime, local.Date.AddDays(1), local.Date)
        End Function

        Public Function CurrentBusinessDay(ByVal moment As Date, ByVal ccy1 As String, ByVal ccy2 As String, ByVal isUTC As Boolean) As Date Implements IFXCalendar.CurrentBusinessDay
            Return AddBusinessDays(CurrentCalendarDay(moment, ccy1, ccy2, isUTC), 0, ccy1, ccy2)
        End Function

        Public Function IsValidExpiryDay(ByVal expiry As Date, ByVal ccy1 As String, ByVal ccy2 As String) As Boolean Implements IFXCalendar.IsValidExpiryDay
            Return IsBusinessDay(expiry.Date, ccy1, ccy2)
        End Function

        Public Function SpotDate(ByVal ccy1 As String, ByVal ccy2 As String, ByVal tradeDate As Date) As Date Implements IFXCalendar.SpotDate
            Return AddBusinessDays(CurrentCalendarDay(tradeDate, ccy1, ccy2, True), 2, ccy1, ccy2)
        End Function

        Public Function DeliveryDate(ByVal ccy1 As String, ByVal ccy2 As String, ByVal expiry As Date) As Date Implements IFXCalendar.DeliveryDate
            Return AddBusinessDays(expiry, 2, ccy1, ccy2)
        End Function

        ''' <summary>
        ''' Expiry of a tenor from today: TOD, TOM/ON, SP/SPOT, or a count with D, W, M or Y (1W, 3M...),
        ''' also as the settings' fixed-expiry names (1MF), moved on to a business day.
        ''' </summary>
        Public Function ExpiryDate(ByVal todayUTC As Date, ByVal tenor As String, ByVal ccy1 As String, ByVal ccy2 As String) As Date Implements IFXCalendar.ExpiryDate
            Dim today As Date = CurrentBusinessDay(todayUTC, ccy1, ccy2, True)
            Dim t As String = UCase(Trim(tenor))
            If t Like "#*[DWMY]F" Then t = Left(t, Len(t) - 1)
            Select Case t
                Case "TOD", "" : Return today
                Case "TOM", "ON" : Return AddBusinessDays(today, 1, ccy1, ccy2)
                Case "SP", "SPOT" : Return AddBusinessDays(today, 2, ccy1, ccy2)
            End Select
            Dim n As Integer = CInt(Val(t))
            Dim d As Date
            Select Case Right(t, 1)
                Case "D" : d = today.AddDays(n)
                Case "W" : d = today.AddDays(7 * n)
                Case "M" : d = today.AddMonths(n)
                Case "Y" : d = today.AddYears(n)
                Case Else : Throw New ArgumentException("Unknown tenor " & tenor)
            End Select
            Return AddBusinessDays(d, 0, ccy1, ccy2)
        End Function

        Public Function CalendarDaysFractional(ByVal fromDate As Date, ByVal toDate As Date, ByVal ccy1 As String, ByVal ccy2 As String) As Double Implements IFXCalendar.CalendarDaysFractional
            Return DaysFractional(fromDate, toDate)
        End Function

        Public Function CalendarDaysCount(ByVal fromDate As Date, ByVal toDate As Date, ByVal ccy1 As String, ByVal ccy2 As String) As Long Implements IFXCalendar.CalendarDaysCount
            Return toDate.Date.Subtract(fromDate.Date).Days
        End Function

        ''' <summary>Moves a date past weekends, keeping its time of day.</summary>
        Public Function AdjustDate(ByVal moment As Date) As Date
            Do While moment.DayOfWeek = DayOfWeek.Saturday OrElse moment.DayOfWeek = DayOfWeek.Sunday
                moment = moment.AddDays(1)
            Loop
            Return moment
        End Function

        ''' <summary>
        ''' Days from fromDate to toDate: fractional calendar days, business days and the summed volatility
        ''' weights of the days after fromDate up to toDate (each the smaller of the two currencies').
        ''' </summary>
        Default Public ReadOnly Property Item(ByVal fromDate As Date, ByVal toDate As Date, ByVal ccy1 As String, ByVal ccy2 As String) As dteDayCache
            Get
                Dim r As New dteDayCache With {.ExpirationDate = toDate, .calendar = DaysFractional(fromDate, toDate)}
                Dim day As Date = fromDate.Date.AddDays(1)
                Do While day <= toDate.Date
                    Dim d1 As CFXDay = FXDays(day, If(ccy1, "")), d2 As CFXDay = FXDays(day, If(ccy2, ""))
                    If d1.GoodBusinessDay AndAlso d2.GoodBusinessDay Then r.business += 1
                    r.volweight += Math.Min(d1.VolWeight + d1.VolWeightModifier, d2.VolWeight + d2.VolWeightModifier)
                    day = day.AddDays(1)
                Loop
                Return r
            End Get
        End Property

        Public Sub Dispose() Implements IDisposable.Dispose
            FXDays.Dispose()
        End Sub
    End Class
End Namespace
