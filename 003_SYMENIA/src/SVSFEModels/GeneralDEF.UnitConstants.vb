Option Strict On
Option Explicit On

Imports System.Runtime.InteropServices
Imports Microsoft.Win32
Imports SYMENIA.Utilities
Imports SYMENIA.Prinotec
Imports SYMENIA.PRINOTECOutputDEF
Imports SYMENIA.GlobalSettings

Namespace SVSFEModels
    Partial Public Class GeneralDEF

        <Serializable()>
        Partial Public Class UNITS

            ''' <summary>
            ''' Each To/From pair should multiply to about 1 at Single precision, for example
            ''' 3.28084 * 0.3048 = 1.00000.
            ''' </summary>
            Public Const METERStoFEET As Single = 3.28084F ' # of feet in a meter
            Public Const FEETTOMETERS As Single = 0.3048F ' # of meters in a foot
            Public Const KPATOPSF As Single = 20.885F ' # of psf in a kPa or kN/sq.m.
            Public Const PSFTOKPA As Single = 0.0478813F

            Public Const KGM3TOLBFT3 As Single = 0.062473F ' # of lbs/ft^3 in a kg/m^3
            Public Const LBFT3TOKGM3 As Single = 16.0185F

            Public Const FT2OZTOGM2 As Single = 305.15F
            ''' <summary>
            ''' 1 m/s = 3.28084 ft * 86400 s/day, which is about 283464.6 ft/day.
            ''' </summary>
            Public Const MSTOFTDAY As Single = 283464.56F
            ''' <summary>
            ''' This is the reciprocal of MSTOFTDAY: 1 / 283464.56 is about 3.5278E-06.
            ''' </summary>
            Public Const FTDAYTOMS As Single = 3.527778E-06F
            Public Const BTUTOJ As Single = 1055.056F
            Public Const JTOBTU As Single = 0.0009478F

            Public Const KGTOLB As Single = 2.20459F
            Public Const LBTOKG As Single = 0.4536F

            Public Const KNM3TOPCF As Single = 6.3658805F
            Public Const PCFTOKNM3 As Single = 0.1572F

            Public Const KNTOLBS As Single = 224.80894F
            Public Const LBSTOKN As Single = 0.0044482215F

            Public Const M3TOFT3 As Double = 35.3147 ' Cubic FEET in a cubic METER
            Public Const FT3TOM3 As Double = 0.0283168 ' Cubic METERS in a cubic FOOT

            ''' <summary>
            ''' This is ln(10), relating the natural-log slope lambda to the base-10 index Cc (Cc =
            ''' 2.3026 * lambda).
            ''' </summary>
            Public Const LAMBDATOCC As Single = 2.3025851F 'just log base conversion factor

            Public Const NTOKN As Double = 1000

            ''' <summary>
            ''' This is the mean tropical year in days.
            ''' </summary>
            Public Const YEARtoDAY As Single = 365.2422F

            Public Const KMTOMILES As Single = 0.6213712F
            Public Const MILESTOKM As Single = 1.609344F

            ''' <summary>
            ''' This is the Single twin of MMTOIN; both carry the same value, so change them
            ''' together.
            ''' </summary>
            Public Const MMTOINCH As Single = 0.03937F ' MM to INCH
            Public Const MMTOIN As Double = 0.03937 ' MM to INCH
            Public Const INTOMM As Double = 25.4 ' # of millimeters in an inch

            Public Const Density_of_water As Single = 1000F                    '  kg/m^3
            ''' <summary>
            ''' Given in m/s^2, to match Density_of_water in kg/m^3.
            ''' </summary>
            Public Const Acceleration_of_gravity As Single = 9.81F

            Public Const BTUTOFTLBF As Double = 778.1693986
            Public Const FTLBFTOBTU As Double = 0.001285067

            ''' <summary>
            ''' This is the lbm-ft/(lbf-s^2) constant, needed wherever pound-mass and pound-force
            ''' meet.
            ''' </summary>
            Public Const GC As Double = 32.174 ' (v1.3.1.0) Gc for units conversions

#Region "Units Representation Strings"
            ''' <summary>
            ''' This is a per-instance, serializable field defaulting to seconds, unlike the shared
            ''' constants below; GetUnits reads it from the model settings.
            ''' </summary>
            Public time As String = "s"

            Public Const SecondsString As String = "s"
            Public Const MinutesString As String = "min"
            Public Const HoursString As String = "h"
            Public Const DaysString As String = "d"

#End Region

            ''' <summary>
            ''' Unknown types give an empty string here, whereas the time-unit helpers below throw.
            ''' </summary>
            Public Shared Function UnitTypeStr(ByVal theType As GeneralDEF.UNIT_TYPE) As String
                'returns a string representation for a unit type
                Select Case theType
                    Case GeneralDEF.UNIT_TYPE.METRIC
                        Return "Metric"
                    Case GeneralDEF.UNIT_TYPE.IMPERIAL
                        Return "Imperial"
                    Case Else
                        Return ""
                End Select
            End Function

            Public Shared Function GetUnitContains(ByVal strParameter As String) As UNIT_CONTAINS
                ' Matching ignores case because the input is lowered first, so every Case label
                ' must be written in lower case or it can never match. A Nothing parameter throws
                ' here.
                Select Case strParameter.ToLower
                    Case "time", "hc", "velocity", "heatsink", "airsink", "unitsink", "fluxperarea", "flux", "hyddisp", _
                         "conductivity", "resistanceperarea", "resistance", "performance", "ugs", "radiation", "tsb", _
                         "diffusion", "inversetime", "dv", "mm/day", _
                         "massflux", "viscosity", "kvt", "gravity_anytimeunits", "gravity_comparison", "meltfactor", "convection" : Return UNIT_CONTAINS.TIME
                    Case "stress"
                        Return UNIT_CONTAINS.NOTIME
                    Case "pressure"
                        Return UNIT_CONTAINS.NOTIME
                    Case "inversestress"
                        Return UNIT_CONTAINS.NOTIME
                    Case "force"
                        Return UNIT_CONTAINS.NOTIME
                    Case "forceperlength" 'This needs to be moved to a LINELOAD OR LINESINK variable
                        Return UNIT_CONTAINS.NOTIME
                    Case "forceperarea" 'This needs to be moved to a DISTRIBUTEDLOAD OR UNITSINK
                        Return UNIT_CONTAINS.NOTIME

                    Case "area"
                        Return UNIT_CONTAINS.NOTIME
                    Case "volume"
                        Return UNIT_CONTAINS.NOTIME
                    Case "tensile"
                        Return UNIT_CONTAINS.NOTIME
                    Case "pointload"
                        Return UNIT_CONTAINS.NOTIME
                    Case "lineload"
                        Return UNIT_CONTAINS.NOTIME
                    Case "distributedload"
                        Return UNIT_CONTAINS.NOTIME
                    Case "concentration" : Return UNIT_CONTAINS.NOTIME
                    Case "inverseconcentration" : Return UNIT_CONTAINS.NOTIME

                    Case "mass" : Return UNIT_CONTAINS.NOTIME
                    Case "density" : Return UNIT_CONTAINS.NOTIME
                    Case "unitweight" : Return UNIT_CONTAINS.NOTIME
                    Case "temperature" : Return UNIT_CONTAINS.NOTIME
                    Case "vhc" : Return UNIT_CONTAINS.NOTIME
                    Case "heatfusion" : Return UNIT_CONTAINS.NOTIME
                    Case "massspecificheat" : Return UNIT_CONTAINS.NOTIME
                    Case "volspecificheat" : Return UNIT_CONTAINS.NOTIME
                    Case "wa", "a" : Return UNIT_CONTAINS.NOTIME
                    Case "gradient" : Return UNIT_CONTAINS.NOTIME
                    Case "thermalexpansion" : Return UNIT_CONTAINS.NOTIME
                    Case "gravity_seconds" : Return UNIT_CONTAINS.NOTIME
                    Case "reversedensity" : Return UNIT_CONTAINS.NOTIME
                    Case "adsorption" : Return UNIT_CONTAINS.NOTIME

                    Case "percent" : Return UNIT_CONTAINS.NOTIME

                    ' This is the only name classed as LENGTH.
                    Case "length" : Return UNIT_CONTAINS.LENGTH

                End Select
                ' Any name not listed falls through to NONE rather than raising an error.
                Return UNIT_CONTAINS.NONE
            End Function

            ''' <summary>
            ''' Non-time parameters return 0, including "length", because only TIME-classified names
            ''' are looked at further; callers cannot tell "length" apart from "stress" by this
            ''' result alone.
            ''' </summary>
            Public Shared Function hasLengthUnit(ByVal strParameter As String) As Integer
                'retuns 0 if variable does not contain length units

                Dim ArrInvIgnore() As String = {"time", "performance", "inversetime"}
                Dim ArrINVVelocityIgnore() As String = {"diffusion", "hc", "velocity", "gravity_anytimeunits", "gravity_comparison"}
                If GetUnitContains(strParameter) = UNIT_CONTAINS.TIME Then
                    For Each ss As String In ArrInvIgnore
                        If ss = strParameter.ToLower Then
                            Return 0
                        End If
                    Next
                    For Each ss As String In ArrINVVelocityIgnore
                        If ss = strParameter.ToLower Then
                            Return 2
                        End If
                    Next
                    ' TIME-classified names return 0 when listed in ArrInvIgnore, 2 when listed in
                    ' ArrINVVelocityIgnore, and 3 otherwise; the list entries are lower case to
                    ' match the lowered input.
                    Return 3
                Else
                    Return 0
                End If

            End Function


            ''' <summary>
            ''' Get's the unit of a variable based for the current active software (e.g: SLEDGE_2D_VADOSEANDSATURATED.)
            ''' </summary>
            ''' <param name="svDataSource"></param>
            ''' <param name="strVariable"></param>
            ''' <returns></returns>
            ''' <remarks></remarks>
            Public Shared Function GetUnits(ByVal svDataSource As SYMENIAFrontEndModelSource, ByVal strVariable As String) As String

                ' Only the first software the variable exists in is used for the unit lookup.
                Dim prd As List(Of SYMENIA_SOFTWARE) = Variables.GetModelProcessDetailsListVariableExistsIn(svDataSource, strVariable)

                ' Falls back to SYMENIA_SOFTWARE.NULL so that prd(0) below always exists. This
                ' adds to the list that was returned rather than to a new list.
                If prd.Count = 0 Then
                    prd.Add(SYMENIA_SOFTWARE.NULL)
                End If

                Return GetUnits(prd(0), svDataSource.GlobalModelSettings.UnitType, svDataSource.GlobalModelSettings.UnitS.time, Variables.GetVariableUnitType(prd(0), strVariable), "")


            End Function

#Region "Time Units"
            ''' <summary>
            ''' Returns the char of the time enumeration.
            ''' </summary>
            ''' <param name="unit">The unit to convert.</param>
            ''' <param name="fullWord">Specify true if you want the full string of the unit (e.g:  "seconds")</param>
            ''' <returns></returns>
            ''' <remarks></remarks>
            Public Shared Function TimeUnitString(ByVal unit As TimeUnits, Optional ByVal fullWord As Boolean = False) As String
                If fullWord Then
                    Select Case unit
                        Case GeneralDEF.TimeUnits.Days : Return "days"
                        Case GeneralDEF.TimeUnits.Hours : Return "hours"
                        Case GeneralDEF.TimeUnits.Minutes : Return "minutes"
                        Case GeneralDEF.TimeUnits.Seconds : Return "seconds"
                        Case Else
                            Throw New Exception("Unknown time unit type")
                    End Select
                Else
                    Select Case unit
                        ' These literals equal DaysString and HoursString; keep both in step.
                        Case GeneralDEF.TimeUnits.Days : Return "d"
                        Case GeneralDEF.TimeUnits.Hours : Return "h"
                        Case GeneralDEF.TimeUnits.Minutes : Return MinutesString
                        Case GeneralDEF.TimeUnits.Seconds : Return SecondsString
                        Case Else
                            Throw New Exception("Unknown time unit type")
                    End Select
                End If
            End Function
            ''' <summary>
            ''' Gets the date based on the current time in the simulation. This is using PRINOTEC as a reference.
            ''' </summary>
            ''' <param name="time"></param>
            ''' <param name="unit"></param>
            ''' <param name="referenceDate"></param>
            ''' <returns></returns>
            ''' <remarks></remarks>
            Public Shared Function GetDate(ByVal time As Double, ByVal unit As TimeUnits, ByVal referenceDate As Date) As DateTime
                Dim ts As New TimeSpan
                With unit
                    Select Case unit
                        Case TimeUnits.Days
                            ' For example, time 1.5 with Days gives referenceDate plus 36 hours.
                            ts = TimeSpan.FromDays(time)
                        Case TimeUnits.Hours
                            ts = TimeSpan.FromHours(time)
                        Case TimeUnits.Minutes
                            ts = TimeSpan.FromMinutes(time)
                        Case TimeUnits.Seconds
                            ts = TimeSpan.FromSeconds(time)
                    End Select
                End With
                ' A unit outside the four cases leaves ts at zero, so referenceDate comes back
                ' unchanged. The TimeSpan factories throw for NaN or out-of-range values, and the
                ' addition throws if the result passes the DateTime range.
                Return referenceDate + ts

            End Function
            ''' <summary>
            ''' Converts days to whatever time unit is given
            ''' </summary>
            ''' <param name="time">The time in days</param>
            ''' <param name="toUnit">The unit we want to convert to</param>
            ''' <returns></returns>
            ''' <remarks></remarks>
            Public Shared Function ConvertDaysToTimeUnit(ByVal time As Double, ByVal toUnit As TimeUnits) As Double
                Select Case toUnit

                    Case GeneralDEF.TimeUnits.Days : Return time
                    Case GeneralDEF.TimeUnits.Hours : Return time * 24.0
                    Case GeneralDEF.TimeUnits.Minutes : Return time * 24.0 * 60.0
                    ' For example, 2 days gives 2 * 86400 = 172800 seconds. An unknown unit throws
                    ' rather than returning the input.
                    Case GeneralDEF.TimeUnits.Seconds : Return time * 24.0 * 60.0 * 60.0
                    Case Else
                        Throw New Exception("Unknown time unit type")
                End Select
            End Function


#End Region

        End Class

    End Class
End Namespace
