Option Strict On
Option Explicit On
Option Infer Off




Namespace FxBPrices.Globalization

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    '''     This class represents a specific Daylight Saving Time switch.  This class is
    '''     used along with System.Globalization.DaylightTime to encapsulate all the
    '''     necessary Daylight Saving Time transition information.
    ''' </summary>
    ''' -----------------------------------------------------------------------------
    <Serializable()> _
    Public Class DaylightTimeChange

        ''' <summary>
        ''' Weekday arithmetic below relies on DayOfWeek running from Sunday = 0 to Saturday = 6,
        ''' seven values.
        ''' </summary>
        Private Const NUM_DAYS_IN_WEEK As Integer = 7

        ''' -----------------------------------------------------------------------------
        ''' <summary>
        '''     The month in which this change occurs
        ''' </summary>
        ''' <remarks>
        '''     Valid values = [1-12]
        ''' </remarks>
        ''' -----------------------------------------------------------------------------
        Private _month As Integer

        ''' -----------------------------------------------------------------------------
        ''' <summary>
        '''     The day of the week when this change occurs
        ''' </summary>
        ''' -----------------------------------------------------------------------------
        Private _dayOfWeek As DayOfWeek

        ''' -----------------------------------------------------------------------------
        ''' <summary>
        '''     The index of the day of the week when this change occurs
        '''     [Year - first week, ..., Year - last week]
        ''' </summary>
        ''' <remarks>
        '''     Valid values = [0,4]
        '''     0  = first occurrence of "DayOfWeek" in the month
        '''     1  = second occurrence of "DayOfWeek" in the month
        '''     4  = last occurrence of "DayOfWeek" in the month (not always the 5th occurrence)
        ''' </remarks>
        ''' -----------------------------------------------------------------------------
        Private _dayOfWeekIndex As Integer

        ''' -----------------------------------------------------------------------------
        ''' <summary>
        '''     The time of day at which this change occurs
        ''' </summary>
        ''' -----------------------------------------------------------------------------
        Private _timeOfDay As TimeSpan

        ''' -----------------------------------------------------------------------------
        ''' <summary>
        '''     Private constructor only used (by serialization)
        ''' </summary>
        ''' -----------------------------------------------------------------------------
        Private Sub New()
        End Sub

        ''' -----------------------------------------------------------------------------
        ''' <summary>
        '''     Creates and initializes the the daylight time change data.
        ''' </summary>
        ''' -----------------------------------------------------------------------------
        ''' <param name="month">
        '''     The month in which this daylight time change occurs. Valid values are
        '''     [1-12]
        ''' </param>
        ''' <param name="dayOfWeek">
        '''     The day of the week on which this daylight time change occurs.
        ''' </param>
        ''' <param name="dayOfWeekIndex">
        '''     The occurrence of "DayOfWeek" in "Month" on which this daylight time
        '''     change occurs. Valid values are [0,4]
        '''     0  = first occurrence of "DayOfWeek" in the month
        '''     1  = second occurrence of "DayOfWeek" in the month
        '''     4  = last occurrence of "DayOfWeek" in the month (not always the 5th occurrence)
        ''' </param>
        ''' <param name="timeOfDay">The time of the day when this daylight time change occurred.</param>
        ''' -----------------------------------------------------------------------------
        Public Sub New(ByVal month As Integer, ByVal dayOfWeek As DayOfWeek, ByVal dayOfWeekIndex As Integer, ByVal timeOfDay As TimeSpan)

            'Validate month
            If (month < 1 OrElse month > 12) Then
                ' GetDate builds New Date(year, month, 1), which would throw for a month outside 1
                ' to 12, so it is rejected here instead.
                Throw New ArgumentOutOfRangeException([Module].q(Of String)(485829091UI), month, [Module].p(Of String)(2209233457UI))
            End If
            'Validate dayOfWeek
            If (dayOfWeek < 0 OrElse dayOfWeek > CType(NUM_DAYS_IN_WEEK - 1, DayOfWeek)) Then
                ' A DayOfWeek argument can hold any integer cast to the enum, so only 0 (Sunday)
                ' through 6 (Saturday) are accepted.
                Throw New ArgumentOutOfRangeException([Module].s(Of String)(3016437426UI), dayOfWeek, [Module].s(Of String)(483334238UI))
            End If
            'Validate dayOfWeekIndex
            If (dayOfWeekIndex < 0 OrElse dayOfWeekIndex > 4) Then
                ' Index 4 means last occurrence; GetDate pulls it back a week when the month has
                ' no fifth occurrence.
                Throw New ArgumentOutOfRangeException([Module].u(Of String)(3849561464UI), dayOfWeekIndex, [Module].t(Of String)(157860691UI))
            End If
            'Validate timeOfDay
            If (timeOfDay.Ticks < 0 OrElse timeOfDay.Ticks >= 864000000000L) Then 'TimeSpan.TicksPerDay (initialization order issue)
                ' 864000000000 is 24 h × 3600 s × 10,000,000 ticks, one day; a time of a full day
                ' or more would push the change onto a later date.
                Throw New ArgumentOutOfRangeException([Module].t(Of String)(2222772931UI), timeOfDay, [Module].q(Of String)(2762453425UI))
            End If

            ' Fields are only set after every check passes, so GetDate can rely on these ranges.
            Me._month = month
            Me._dayOfWeek = dayOfWeek
            Me._dayOfWeekIndex = dayOfWeekIndex
            Me._timeOfDay = timeOfDay
        End Sub

        ''' -----------------------------------------------------------------------------
        ''' <summary>
        '''     Constructs a DateTime object that represents the daylight time change
        '''     date for the given year in local time.
        ''' </summary>
        ''' <returns>
        '''     A DateTime representing the daylight saving time change date for a given
        '''     year
        ''' </returns>
        ''' <param name="year">
        '''     The year for which the daylight saving time change date is calculated.
        ''' </param>
        ''' -----------------------------------------------------------------------------
        Public Overridable Function GetDate(ByVal year As Integer) As Date
            ' Built with New Date, so the result has DateTimeKind.Unspecified and is not converted
            ' to or from UTC.
            Dim retval As Date
            'Validate year
            If (year >= 1 AndAlso year <= Date.MaxValue.Year) Then
                'Create a DateTime object for the first day of the specified year and month in local time.
                retval = New Date(year, Me._month, 1)
                'Move the date to the first day of the transition week.  This will change the "retval" day of month to fall between [1-7]
                ' if the DayOfWeek of the day is equal to the defined TransitionDay.
                If (retval.DayOfWeek > Me._dayOfWeek) Then
                    ' The target weekday comes earlier in the week than the 1st, so wrap into the
                    ' next week. Example: the 1st is a Friday (5) and the target is Sunday (0), so
                    ' add 7 - (5 - 0) = 2 days, giving the 3rd.
                    retval = retval.AddDays(NUM_DAYS_IN_WEEK - (retval.DayOfWeek - Me._dayOfWeek))
                ElseIf (retval.DayOfWeek < Me._dayOfWeek) Then
                    ' Example: the 1st is a Sunday (0) and the target is Wednesday (3), so add 3
                    ' days, giving the 4th.
                    retval = retval.AddDays(Me._dayOfWeek - retval.DayOfWeek)
                End If
                'Calculate the appropriate day of month based on the Occurrence value.
                Dim weeks As Integer = Me._dayOfWeekIndex
                If (retval.Day + NUM_DAYS_IN_WEEK * weeks > Date.DaysInMonth(year, Me._month)) Then weeks -= 1
                retval = retval.AddDays(NUM_DAYS_IN_WEEK * weeks)
                'The last occurrence of a specified Day of the Week in any give month is not
                ' always the 5th occurrence.  Keep moving one week back until the month is matched.
                While (retval.Month > Me._month)
                    ' Example: first Sunday on March 5 with index 4 would give 5 + 28 = April 2, so the
                    ' check above already adds one week less, giving March 26.
                    retval = retval.AddDays(-NUM_DAYS_IN_WEEK)
                End While
                'Add the Time Of Day values to the retval.
                retval = retval.Add(Me._timeOfDay)
            Else
                'Validate year
                Throw New ArgumentOutOfRangeException([Module].s(Of String)(3674595270UI))
            End If
            Return retval
        End Function

    End Class

End Namespace
