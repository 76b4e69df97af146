' Converts a single-precision length between seven units (mm, cm, m, km, in, ft, mile), with the
' source and target units given as strings. An outer Select Case picks the source unit and an
' inner one picks the target. Each branch builds one arithmetic chain and stores it in the value
' returned at the end. Metric sources reach imperial targets by scaling to metres, then applying
' METERStoFEET and, for inches, a factor of 12, while imperial sources go back through
' FEETTOMETERS. Kilometre and mile pairs use KMTOMILES and MILESTOKM directly, and every branch
' depends on these shared UNITS constants.
Imports System.Data.SQLite
Imports CytaDex
Imports LZ4

Namespace SVSFEModels
Partial Public Class GeneralDEF


    Partial Public Class UNITS


        ''' <summary>
        ''' Metric-to-imperial paths multiply by this, while imperial-to-metric paths use
        ''' FEETTOMETERS. The two are not exact reciprocals, since their product is about
        ''' 1.00000003, so a round trip can differ in the last digits.
        ''' </summary>
        ' Public Const METERStoFEET As Single = 3.28084
        ' Public Const KMTOMILES As Single = 0.6213712
        ' Public Const MILESTOKM As Single = 1.609344
        ''' <summary>
        ''' Every "km" and "mile" path also uses this constant as the metres-per-kilometre factor,
        ''' so changing it changes all of those results.
        ''' </summary>
        ' Public Const Density_of_water As Single = 1000


        Public Shared Function ConvertLength(ByVal strFromLength As String, ByVal strToLength As String, ByVal sngInputValue As Single) As Single
            ' Starts at 0 and changes only when both unit strings match a case below, so an
            ' unrecognised source or target makes the function return 0 rather than raise an
            ' error.
            Dim sngConvertedValue As Single


            ' Each source branch has a same-unit case that returns the input unchanged, so those
            ' calls add no rounding.
            Select Case strFromLength
                ' Millimetres are divided by 10 and then by 100 to reach metres, and every target
                ' below is computed from that metre value; for example, 2500 mm to m gives 2500 /
                ' 10 / 100 = 2.5.
                Case "mm"
                    Select Case strToLength
                        Case "mm"

                            sngConvertedValue = sngInputValue
                        Case "cm"
                            sngConvertedValue = sngInputValue / 10
                        Case "m"
                            sngConvertedValue = sngInputValue / 10 / 100
                        Case "km"
                            sngConvertedValue = sngInputValue / 10 / 100 / Density_of_water
                        Case "in"
                            ' Inches are reached through feet rather than through a direct
                            ' metre-to-inch factor: metres times METERStoFEET gives feet, and
                            ' times 12 gives inches.
                            sngConvertedValue = sngInputValue / 10 / 100 * METERStoFEET * 12

                        Case "ft"
                            sngConvertedValue = sngInputValue / 10 / 100 * METERStoFEET

                        Case "mile"
                            ' Miles are reached by going to kilometres first and then applying
                            ' KMTOMILES, the same route the cm and m branches use.
                            sngConvertedValue = sngInputValue / 10 / 100 / Density_of_water * KMTOMILES
                    End Select
                ' Centimetre chains are the millimetre chains without the leading division by 10;
                ' for example, 250 cm to m is 250 / 100 = 2.5.
                Case "cm"
                    Select Case strToLength
                        Case "mm"

                            sngConvertedValue = sngInputValue * 10
                        Case "cm"
                            sngConvertedValue = sngInputValue
                        Case "m"
                            sngConvertedValue = sngInputValue / 100
                        Case "km"
                            sngConvertedValue = sngInputValue / 100 / Density_of_water
                        Case "in"
                            sngConvertedValue = sngInputValue / 100 * METERStoFEET * 12

                        Case "ft"
                            sngConvertedValue = sngInputValue / 100 * METERStoFEET

                        Case "mile"
                            sngConvertedValue = sngInputValue / 100 / Density_of_water * KMTOMILES
                    End Select

                ' Metres are the pivot unit, so these chains are the shortest in the metric group.
                Case "m"
                    Select Case strToLength
                        Case "mm"

                            sngConvertedValue = sngInputValue * 10 * 100
                        Case "cm"
                            sngConvertedValue = sngInputValue * 100
                        Case "m"
                            sngConvertedValue = sngInputValue
                        Case "km"
                            sngConvertedValue = sngInputValue / Density_of_water
                        Case "in"
                            sngConvertedValue = sngInputValue * METERStoFEET * 12
                        Case "ft"
                            sngConvertedValue = sngInputValue * METERStoFEET

                        Case "mile"
                            sngConvertedValue = sngInputValue / Density_of_water * KMTOMILES
                    End Select


                ' Kilometres are scaled up to metres before any other metric or foot-based target,
                ' but miles use KMTOMILES on the kilometre value directly.
                Case "km"
                    Select Case strToLength
                        Case "mm"

                            sngConvertedValue = sngInputValue * 10 * 100 * Density_of_water
                        Case "cm"
                            sngConvertedValue = sngInputValue * 100 * Density_of_water
                        Case "m"
                            sngConvertedValue = sngInputValue * Density_of_water
                        Case "km"
                            sngConvertedValue = sngInputValue
                        Case "in"
                            sngConvertedValue = sngInputValue * Density_of_water * METERStoFEET * 12
                        Case "ft"
                            sngConvertedValue = sngInputValue * Density_of_water * METERStoFEET

                        Case "mile"
                            sngConvertedValue = sngInputValue * KMTOMILES
                    End Select

                ' Inch values are divided by 12 to get feet before FEETTOMETERS brings them to
                ' metres; for example, 36 in to ft is 36 / 12 = 3.
                Case "in"
                    Select Case strToLength
                        Case "mm"

                            ' The order is inches to feet, feet to metres, then times 100 for
                            ' centimetres and times 10 for millimetres.
                            sngConvertedValue = sngInputValue / 12 * FEETTOMETERS * 10 * 100
                        Case "cm"
                            sngConvertedValue = sngInputValue / 12 * FEETTOMETERS * 100
                        Case "m"
                            sngConvertedValue = sngInputValue / 12 * FEETTOMETERS
                        Case "km"
                            sngConvertedValue = sngInputValue / 12 * FEETTOMETERS / Density_of_water
                        Case "in"
                            sngConvertedValue = sngInputValue
                        Case "ft"
                            sngConvertedValue = sngInputValue / 12

                        Case "mile"
                            ' Inches to miles takes four steps: to feet, to metres, to kilometres,
                            ' then to miles. Each Single operation can round, so long chains like
                            ' this one carry the most rounding.
                            sngConvertedValue = sngInputValue / 12 * FEETTOMETERS / Density_of_water * KMTOMILES
                    End Select

                ' The feet branch mirrors the inch branch without the first division by 12, and
                ' its ft-to-in case multiplies by 12, so 3 ft gives 36 in.
                Case "ft"
                    Select Case strToLength
                        Case "mm"

                            sngConvertedValue = sngInputValue * FEETTOMETERS * 10 * 100
                        Case "cm"
                            sngConvertedValue = sngInputValue * FEETTOMETERS * 100
                        Case "m"
                            sngConvertedValue = sngInputValue * FEETTOMETERS
                        Case "km"
                            sngConvertedValue = sngInputValue * FEETTOMETERS / Density_of_water
                        Case "in"
                            sngConvertedValue = sngInputValue * 12
                        Case "ft"
                            sngConvertedValue = sngInputValue

                        Case "mile"
                            sngConvertedValue = sngInputValue * FEETTOMETERS / Density_of_water * KMTOMILES
                    End Select
                ' Miles go to kilometres with MILESTOKM first, then to metres and smaller units,
                ' so mile-to-foot results come from the metric chain and not from a fixed
                ' feet-per-mile count.
                Case "mile"
                    Select Case strToLength
                        Case "mm"

                            sngConvertedValue = sngInputValue * MILESTOKM * Density_of_water * 100 * 10
                        Case "cm"
                            sngConvertedValue = sngInputValue * MILESTOKM * Density_of_water * 100
                        Case "m"
                            sngConvertedValue = sngInputValue * MILESTOKM * Density_of_water
                        Case "km"
                            sngConvertedValue = sngInputValue * MILESTOKM
                        Case "in"
                            sngConvertedValue = sngInputValue * MILESTOKM * Density_of_water * METERStoFEET * 12
                        Case "ft"
                            sngConvertedValue = sngInputValue * MILESTOKM * Density_of_water * METERStoFEET

                        Case "mile"
                            sngConvertedValue = sngInputValue

                    End Select

            End Select
            ' The result is a Single, so large results, such as miles converted to millimetres,
            ' keep only about seven significant digits.
            Return sngConvertedValue
        End Function


    End Class

End Class
End Namespace
