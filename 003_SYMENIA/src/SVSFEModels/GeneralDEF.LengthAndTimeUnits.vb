' Converts length and time values between fixed sets of unit abbreviations, and picks display
' labels for those units. Both converters are nested Select Case tables: the outer case matches
' the source unit, the inner case matches the target, and each branch returns one chain of
' factors. Length branches step through m, with NTOKN as the m-to-km step, reach imperial units
' through feet, and reach miles through km. Time branches chain through 60, 24 and YEARtoDAY. The
' display helpers fall back to a default unit or echo their input, and no member keeps state.
Imports System.Data.SqlClient

Namespace SVSFEModels
Partial Public Class GeneralDEF
    Partial Public Class UNITS

#Region "Constants"

        ''' <summary>
        ''' This is the factor between m and km, also used when chaining through km toward mile.
        ''' </summary>
        ' Public Const NTOKN As Double = 1000.0

#End Region


#Region "Functions"
        ''' <summary>
        ''' Accepts "mm", "cm", "m", "km", "in", "ft" and "mile" for both units. A source or target
        ''' outside that set matches no Case and leaves the function without a Return, so it yields
        ''' the default Double, 0.
        ''' </summary>
        Public Shared Function ConvertLength(ByVal strFromLength As String, ByVal strToLength As String, ByVal theInputValue As Double) As Double
            Select Case strFromLength
                ' Millimetres first become metres by dividing by 10 and then by 100. Every other
                ' target is reached from metres, so 2500 mm to m gives 2500 / 10 / 100 = 2.5.
                Case "mm"
                    Select Case strToLength
                        Case "mm"
                            Return theInputValue
                        Case "cm"
                            Return theInputValue / 10.0
                        Case "m"
                            Return theInputValue / 10.0 / 100.0
                        Case "km"
                            Return theInputValue / 10.0 / 100.0 / NTOKN
                        Case "in"
                            ' The F suffix makes 3.28084 a Single literal, widened to Double for
                            ' the product, so the result carries Single precision in that factor.
                            ' Metres become feet by multiplying by 3.28084, and feet become inches
                            ' by multiplying by 12. For example, 1000 mm gives 1 m, then 3.28084
                            ' ft, then about 39.37 in.
                            Return theInputValue / 10.0 / 100.0 * 3.28084F * 12
                        Case "ft"
                            Return theInputValue / 10.0 / 100.0 * 3.28084F
                        Case "mile"
                            ' Miles are always reached through km: divide metres by NTOKN, then
                            ' multiply by 0.6213712 miles per km.
                            Return theInputValue / 10.0 / 100.0 / NTOKN * 0.6213712F
                    End Select
                Case "cm"
                    Select Case strToLength
                        Case "mm"
                            Return theInputValue * 10.0
                        Case "cm"
                            Return theInputValue
                        Case "m"
                            Return theInputValue / 100.0
                        Case "km"
                            Return theInputValue / 100.0 / NTOKN
                        Case "in"
                            Return theInputValue / 100.0 * 3.28084F * 12
                        Case "ft"
                            Return theInputValue / 100.0 * 3.28084F
                        Case "mile"
                            Return theInputValue / 100.0 / NTOKN * 0.6213712F
                    End Select
                Case "m"
                    Select Case strToLength
                        Case "mm"
                            Return theInputValue * 10.0 * 100.0
                        Case "cm"
                            Return theInputValue * 100.0
                        Case "m"
                            Return theInputValue
                        Case "km"
                            Return theInputValue / NTOKN
                        Case "in"
                            ' 1 m becomes 3.28084 ft and then about 39.37 in. The reverse path
                            ' from inches uses 0.3048 rather than 1 / 3.28084, so a round trip is
                            ' close to, but not exactly, the starting value.
                            Return theInputValue * 3.28084F * 12
                        Case "ft"
                            Return theInputValue * 3.28084F
                        Case "mile"
                            Return theInputValue / NTOKN * 0.6213712F
                    End Select
                Case "km"
                    Select Case strToLength
                        Case "mm"
                            Return theInputValue * 10.0 * 100.0 * NTOKN
                        Case "cm"
                            Return theInputValue * 100.0 * NTOKN
                        Case "m"
                            Return theInputValue * NTOKN
                        Case "km"
                            Return theInputValue
                        Case "in"
                            Return theInputValue * NTOKN * 3.28084F * 12
                        Case "ft"
                            Return theInputValue * NTOKN * 3.28084F
                        Case "mile"
                            ' Km to mile multiplies directly by 0.6213712 without passing through
                            ' metres.
                            Return theInputValue * 0.6213712F
                    End Select
                Case "in"
                    Select Case strToLength
                        Case "mm"
                            ' Inches go to feet (divide by 12) and then to metres (times 0.3048)
                            ' before any metric scaling. For example, 24 in gives 2 ft, then
                            ' 0.6096 m, then 609.6 mm.
                            Return theInputValue / 12.0 * 0.3048F * 10.0 * 100.0
                        Case "cm"
                            Return theInputValue / 12.0 * 0.3048F * 100.0
                        Case "m"
                            Return theInputValue / 12.0 * 0.3048F
                        Case "km"
                            Return theInputValue / 12.0 * 0.3048F / NTOKN
                        Case "in"
                            Return theInputValue
                        Case "ft"
                            Return theInputValue / 12.0
                        Case "mile"
                            ' This is the longest chain: inches to feet to metres, then metres to
                            ' km with NTOKN, then km to miles with 0.6213712.
                            Return theInputValue / 12.0 * 0.3048F / NTOKN * 0.6213712F
                    End Select
                Case "ft"
                    Select Case strToLength
                        Case "mm"
                            ' 2 ft gives 2 * 0.3048 = 0.6096 m, then 609.6 mm.
                            Return theInputValue * 0.3048F * 10.0 * 100.0
                        Case "cm"
                            Return theInputValue * 0.3048F * 100.0
                        Case "m"
                            Return theInputValue * 0.3048F
                        Case "km"
                            Return theInputValue * 0.3048F / NTOKN
                        Case "in"
                            Return theInputValue * 12.0
                        Case "ft"
                            Return theInputValue
                        Case "mile"
                            Return theInputValue * 0.3048F / NTOKN * 0.6213712F
                    End Select
                Case "mile"
                    Select Case strToLength
                        Case "mm"
                            ' Miles go to km with 1.609344 and to metres with NTOKN, then scale
                            ' down to mm. The mile-to-km factor is a separate literal, not the
                            ' reciprocal of 0.6213712, so mile and km round trips are also
                            ' approximate.
                            Return theInputValue * 1.609344F * NTOKN * 100.0 * 10.0
                        Case "cm"
                            Return theInputValue * 1.609344F * NTOKN * 100.0
                        Case "m"
                            Return theInputValue * 1.609344F * NTOKN
                        Case "km"
                            Return theInputValue * 1.609344F
                        Case "in"
                            ' Mile to inch passes through km, metres and feet: 1 mile gives
                            ' 1.609344 km, then metres by NTOKN, then feet by 3.28084, then inches
                            ' by 12.
                            Return theInputValue * 1.609344F * NTOKN * 3.28084F * 12
                        Case "ft"
                            Return theInputValue * 1.609344F * NTOKN * 3.28084F
                        Case "mile"
                            Return theInputValue
                    End Select
            End Select
        End Function
        ''' <summary>
        ''' Returns the unit unchanged when ConvertLength recognises it. Any other string, including
        ''' an empty one, falls back to "m" for METRIC and to "ft" for every other UNIT_TYPE value.
        ''' </summary>
        Public Shared Function DisplayLengthUnit(ByVal LengthUnit As String, ByVal sysType As GeneralDEF.UNIT_TYPE) As String
            Select Case LengthUnit
                Case "mm", "cm", "m", "km", "in", "ft", "mile"
                    Return LengthUnit
                Case Else
                    If sysType = UNIT_TYPE.METRIC Then
                        Return "m"
                    Else
                        Return "ft"
                    End If
            End Select
        End Function

        ''' <summary>
        ''' Produces the plural label for a time unit. "s" and MinutesString are returned as they
        ''' are, while "hr", "day" and "yr" gain a plural form. Any other input is echoed unchanged,
        ''' so the function never returns an empty label for a non-empty input.
        ''' </summary>
        Public Shared Function DisplayTimeUnitPlural(ByVal TimeUnit As String) As String
            Select Case TimeUnit
                Case "s"
                    Return "s"
                Case MinutesString
                    Return MinutesString
                Case "hr"
                    Return "hrs"
                Case "day"
                    Return "days"
                Case "yr"
                    Return "yrs"
                Case Else
                    Return TimeUnit
            End Select
        End Function

        ''' <summary>
        ''' Works entirely in Single, so large second counts lose precision. Pairs outside the five
        ''' known units fall through without a Return and yield 0. YEARtoDAY is used as the number
        ''' of days in a year.
        ''' </summary>
        Public Shared Function ConvertTime(ByVal strFromTime As String, ByVal strToTime As String, ByVal sngInputValue As Single) As Single
            Select Case strFromTime
                Case "s"
                    Select Case strToTime
                        Case "s"
                            Return sngInputValue
                        Case MinutesString
                            Return sngInputValue / 60.0F
                        Case "hr"
                            Return sngInputValue / 60.0F / 60.0F
                        Case "day"
                            Return sngInputValue / 60.0F / 60.0F / 24.0F
                        Case "yr"
                            ' Seconds to years divides by 60 twice, then by 24, then by YEARtoDAY.
                            Return sngInputValue / 60.0F / 60.0F / 24.0F / YEARtoDAY
                    End Select
                ' The source minutes case is matched against the literal "min", while every target
                ' minutes case is matched against MinutesString.
                Case "min"
                    Select Case strToTime
                        Case "s"
                            Return sngInputValue * 60.0F
                        Case MinutesString
                            Return sngInputValue
                        Case "hr"
                            ' For example, 90 min / 60 gives 1.5 hr.
                            Return sngInputValue / 60.0F
                        Case "day"
                            Return sngInputValue / 60.0F / 24.0F
                        Case "yr"
                            Return sngInputValue / 60.0F / 24.0F / YEARtoDAY
                    End Select
                Case "hr"
                    Select Case strToTime
                        Case "s"
                            ' For example, 2 hr gives 2 * 60 * 60 = 7200 s.
                            Return sngInputValue * 60.0F * 60.0F
                        Case MinutesString
                            Return sngInputValue * 60.0F
                        Case "hr"
                            Return sngInputValue
                        Case "day"
                            Return sngInputValue / 24.0F
                        Case "yr"
                            Return sngInputValue / 24.0F / YEARtoDAY
                    End Select
                Case "day"
                    Select Case strToTime
                        Case "s"
                            Return sngInputValue * 60.0F * 60.0F * 24.0F
                        Case MinutesString
                            Return sngInputValue * 60.0F * 24.0F
                        Case "hr"
                            Return sngInputValue * 24.0F
                        Case "day"
                            Return sngInputValue
                        Case "yr"
                            ' Days to years divides by YEARtoDAY alone. This is the inverse of the
                            ' day branch in the year case below.
                            Return sngInputValue / YEARtoDAY
                    End Select
                Case "yr"
                    Select Case strToTime
                        Case "s"
                            ' Years to seconds multiplies YEARtoDAY days by 24 hours, 60 minutes
                            ' and 60 seconds, mirroring the seconds-to-years chain above.
                            Return sngInputValue * 60.0F * 60.0F * 24.0F * YEARtoDAY
                        Case MinutesString
                            Return sngInputValue * 60.0F * 24.0F * YEARtoDAY
                        Case "hr"
                            Return sngInputValue * 24.0F * YEARtoDAY
                        Case "day"
                            Return sngInputValue * YEARtoDAY
                        Case "yr"
                            Return sngInputValue
                    End Select
            End Select
        End Function


#End Region

    End Class

End Class
End Namespace
