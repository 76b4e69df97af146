' Converts between reporting-period names, model time-unit abbreviations and their enums, and
' turns an elapsed model time into a period number for reports. ParseTimeUnit feeds two methods.
' GetAvailableDatePeriod lists the period names a model's unit can be grouped into. GetDatePeriod
' picks a conversion from the unit and the period type. Day-based months come from
' GetMonthForDays, which uses the shared cumulative day table, and day-based years come from
' GetYearsForDays. Pairings it does not handle, and day counts these helpers reject, yield
' Integer.MinValue.
Namespace SYMENIAUtilities

<Serializable>
Public Class ReportUtils
    <Serializable>
    Public Enum TimeUnit
        Second
        Minute
        Hour
        Day
        Month
        Year
        Undefined
    End Enum

    <Serializable>
    Public Enum DatePeriodType
        secondly
        minutely
        hourly
        daily
        monthly
        yearly
        undefined
    End Enum

    ''' <summary>
    ''' Cumulative day count at the end of each month of a 365-day year with a 28-day February,
    ''' ending at 365 for December. Shared initializers run in textual order, so each line must stay
    ''' after the one it adds to, or it would read 0.
    ''' </summary>
    Private Shared daysAfterJan As Integer = 31
    Private Shared daysAfterFeb As Integer = 28 + daysAfterJan
    Private Shared daysAfterMarch As Integer = 31 + daysAfterFeb
    Private Shared daysAfterApr As Integer = 30 + daysAfterMarch
    Private Shared daysAfterMay As Integer = 31 + daysAfterApr
    Private Shared daysAfterJune As Integer = 30 + daysAfterMay
    Private Shared daysAfterJuly As Integer = 31 + daysAfterJune
    Private Shared daysAfterAug As Integer = 31 + daysAfterJuly
    Private Shared daysAfterSept As Integer = 30 + daysAfterAug
    Private Shared daysAfterOct As Integer = 31 + daysAfterSept
    Private Shared daysAfterNov As Integer = 30 + daysAfterOct
    Private Shared daysAfterDec As Integer = 31 + daysAfterNov

    ''' <summary>
    ''' Gives each period type its capitalized display name. Any value outside the six named
    ''' periods, including undefined, falls to "Undefined".
    ''' </summary>
    Public Shared Function GetDatePeriodDesc(periodType As DatePeriodType) As String
        Dim desc As String
        If periodType = DatePeriodType.secondly Then
            desc = "Secondly"
        ElseIf periodType = DatePeriodType.minutely Then
            desc = "Minutely"
        ElseIf periodType = DatePeriodType.hourly Then
            desc = "Hourly"
        ElseIf periodType = DatePeriodType.daily Then
            desc = "Daily"
        ElseIf periodType = DatePeriodType.monthly Then
            desc = "Monthly"
        ElseIf periodType = DatePeriodType.yearly Then
            desc = "Yearly"
        Else
            desc = "Undefined"
        End If
        Return desc
    End Function

    ''' <summary>
    ''' Inverse of GetDatePeriodDesc: only its exact display strings map back, so a name produced
    ''' there round-trips. Anything else, including Nothing and "Undefined", becomes undefined.
    ''' </summary>
    Public Shared Function ParseDatePeriod(datePeriodDesc As String) As DatePeriodType
        Dim result As DatePeriodType
        If datePeriodDesc = "Secondly" Then
            result = DatePeriodType.secondly
        ElseIf datePeriodDesc = "Minutely" Then
            result = DatePeriodType.minutely
        ElseIf datePeriodDesc = "Hourly" Then
            result = DatePeriodType.hourly
        ElseIf datePeriodDesc = "Daily" Then
            result = DatePeriodType.daily
        ElseIf datePeriodDesc = "Monthly" Then
            result = DatePeriodType.monthly
        ElseIf datePeriodDesc = "Yearly" Then
            result = DatePeriodType.yearly
        Else
            result = DatePeriodType.undefined
        End If
        Return result
    End Function

    ''' <summary>
    ''' Accepts only the abbreviations s, min, hr, day and yr, and any other text yields Undefined.
    ''' </summary>
    Public Shared Function ParseTimeUnit(tUnit As String) As TimeUnit
        Dim result As TimeUnit
        If tUnit = "s" Then
            result = TimeUnit.Second
        ElseIf tUnit = "min" Then
            result = TimeUnit.Minute
        ElseIf tUnit = "hr" Then
            result = TimeUnit.Hour
        ElseIf tUnit = "day" Then
            result = TimeUnit.Day
        ElseIf tUnit = "yr" Then
            result = TimeUnit.Year
        Else
            result = TimeUnit.Undefined
        End If
        Return result
    End Function

    ''' <summary>
    ''' Lists the display names of the periods at or coarser than the model's unit, finest first, so
    ''' results can only be grouped upward. For example, "hr" gives Hourly, Daily, Monthly, Yearly.
    ''' An unrecognized unit returns an empty list.
    ''' </summary>
    Public Shared Function GetAvailableDatePeriod(modelTimeUnit As String) As List(Of String)
        Dim periods As New List(Of String)
        Dim unit As TimeUnit = ParseTimeUnit(modelTimeUnit)
        If unit = TimeUnit.Second Then
            periods.Add(GetDatePeriodDesc(DatePeriodType.secondly))
            periods.Add(GetDatePeriodDesc(DatePeriodType.minutely))
            periods.Add(GetDatePeriodDesc(DatePeriodType.hourly))
            periods.Add(GetDatePeriodDesc(DatePeriodType.daily))
            periods.Add(GetDatePeriodDesc(DatePeriodType.monthly))
            periods.Add(GetDatePeriodDesc(DatePeriodType.yearly))
        ElseIf unit = TimeUnit.Minute Then
            periods.Add(GetDatePeriodDesc(DatePeriodType.minutely))
            periods.Add(GetDatePeriodDesc(DatePeriodType.hourly))
            periods.Add(GetDatePeriodDesc(DatePeriodType.daily))
            periods.Add(GetDatePeriodDesc(DatePeriodType.monthly))
            periods.Add(GetDatePeriodDesc(DatePeriodType.yearly))
        ElseIf unit = TimeUnit.Hour Then
            periods.Add(GetDatePeriodDesc(DatePeriodType.hourly))
            periods.Add(GetDatePeriodDesc(DatePeriodType.daily))
            periods.Add(GetDatePeriodDesc(DatePeriodType.monthly))
            periods.Add(GetDatePeriodDesc(DatePeriodType.yearly))
        ElseIf unit = TimeUnit.Day Then
            periods.Add(GetDatePeriodDesc(DatePeriodType.daily))
            periods.Add(GetDatePeriodDesc(DatePeriodType.monthly))
            periods.Add(GetDatePeriodDesc(DatePeriodType.yearly))
        ElseIf unit = TimeUnit.Month Then
            periods.Add(GetDatePeriodDesc(DatePeriodType.monthly))
            periods.Add(GetDatePeriodDesc(DatePeriodType.yearly))
        ElseIf unit = TimeUnit.Year Then
            periods.Add(GetDatePeriodDesc(DatePeriodType.yearly))
        End If
        Return periods
    End Function

    ''' <summary>
    ''' Only day-based models (daily, monthly, yearly) and year-based models (yearly) are converted.
    ''' Every other pairing returns Integer.MinValue as a no-period marker, so callers must check
    ''' for it.
    ''' </summary>
    Public Shared Function GetDatePeriod(elapsedTime As Double,
                                          modelTimeUnit As String,
                                          theDatePeriodType As DatePeriodType) As Integer
        Dim period As Integer
        ' CInt rounds to nearest with ties to even, so 2.5 days gives day 2 and 3.5 gives 4.
        ' Values beyond the Integer range raise OverflowException.
        If ParseTimeUnit(modelTimeUnit) = TimeUnit.Day AndAlso theDatePeriodType = DatePeriodType.daily Then
            period = CInt(elapsedTime)
        ElseIf ParseTimeUnit(modelTimeUnit) = TimeUnit.Day AndAlso theDatePeriodType = DatePeriodType.monthly Then
            period = GetMonthForDays(elapsedTime)
        ElseIf ParseTimeUnit(modelTimeUnit) = TimeUnit.Day AndAlso theDatePeriodType = DatePeriodType.yearly Then
            period = GetYearsForDays(elapsedTime)
        ElseIf ParseTimeUnit(modelTimeUnit) = TimeUnit.Year AndAlso theDatePeriodType = DatePeriodType.yearly Then
            period = CInt(elapsedTime)
        Else
            period = Integer.MinValue
        End If
        Return period
    End Function

    Private Shared Function GetMonthForDays(elapsedTime As Double) As Integer
        Dim rt As Integer
        ' Whole years are truncated on a 365.25-day year, then the rounded remainder is the day
        ' within that year. For 400 days, years is 1 and dayOfYear is CInt(34.75) = 35.
        Dim years As Integer = CInt(Fix(elapsedTime / 365.25))
        Dim dayOfYear As Integer = CInt(elapsedTime - years * 365.25)
        Dim monthOffset As Integer = 12 * years
        ' Each bucket includes its upper bound, so days 0 through 31 are month 1 and day 32 starts
        ' month 2. Day 35 lands in month 2, and with offset 12 the 400-day example returns 14.
        ' Month numbers keep counting across years rather than resetting.
        If dayOfYear >= 0 AndAlso dayOfYear <= daysAfterJan Then
            rt = monthOffset + 1
        ElseIf dayOfYear > daysAfterJan AndAlso dayOfYear <= daysAfterFeb Then
            rt = monthOffset + 2
        ElseIf dayOfYear > daysAfterFeb AndAlso dayOfYear <= daysAfterMarch Then
            rt = monthOffset + 3
        ElseIf dayOfYear > daysAfterMarch AndAlso dayOfYear <= daysAfterApr Then
            rt = monthOffset + 4
        ElseIf dayOfYear > daysAfterApr AndAlso dayOfYear <= daysAfterMay Then
            rt = monthOffset + 5
        ElseIf dayOfYear > daysAfterMay AndAlso dayOfYear <= daysAfterJune Then
            rt = monthOffset + 6
        ElseIf dayOfYear > daysAfterJune AndAlso dayOfYear <= daysAfterJuly Then
            rt = monthOffset + 7
        ElseIf dayOfYear > daysAfterJuly AndAlso dayOfYear <= daysAfterAug Then
            rt = monthOffset + 8
        ElseIf dayOfYear > daysAfterAug AndAlso dayOfYear <= daysAfterSept Then
            rt = monthOffset + 9
        ElseIf dayOfYear > daysAfterSept AndAlso dayOfYear <= daysAfterOct Then
            rt = monthOffset + 10
        ElseIf dayOfYear > daysAfterOct AndAlso dayOfYear <= daysAfterNov Then
            rt = monthOffset + 11
        ElseIf dayOfYear > daysAfterNov AndAlso dayOfYear <= daysAfterDec Then
            rt = monthOffset + 12
        Else
            ' Reached for negative time: Fix truncates toward zero, so -10 days gives years 0 and
            ' dayOfYear -10. The remainder stays below 365.25, so it never rounds past 365.
            rt = Integer.MinValue
        End If
        Return rt
    End Function

    Public Shared Function GetYearsForDays(t As Double) As Integer
        Dim numY As Integer
        ' Counts years from 1: any t above 0 and up to just under 365.25 is year 1, and 400 gives
        ' Fix(1.095)+1 = 2. Zero or negative time returns Integer.MinValue, unlike
        ' GetMonthForDays, where day 0 is month 1.
        If t > 0 Then
            numY = CInt(Fix(t / 365.25)) + 1
        Else
            numY = Integer.MinValue
        End If
        Return numY
    End Function

End Class

End Namespace
