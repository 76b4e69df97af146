' Converts a value of a named quantity whose unit involves time from one unit system and time unit
' to another by multiplying and dividing conversion factors. A length factor comes from
' ConvertLength and a time factor from ConvertTime, each called with a value of 1. Many quantities
' also apply an energy, mass or temperature factor, chosen by comparing the from and to unit
' systems. The lowercased quantity name decides which powers of these factors are applied; for
' "fluxperarea" the software ID also matters.
Option Strict Off
Option Explicit On

Imports System.Xml.Serialization
Imports System.Data.SqlClient
Imports System.Data.SqlTypes
Imports SYMENIA.SVSFEModels.GlobalSettings
Imports SYMENIA.SVSFEModels.GeneralDEF.General
Imports SYMENIA.SVSFEModels.GeneralDEF.FRAMEWORK

Namespace SVSFEModels
Partial Public Class GeneralDEF

    Partial Public Class UNITS

        ''' <summary>
        ''' intFromUnits and intToUnits are only tested for equality and against SI. Equal systems
        ''' give factors of 1, an SI target takes the first constant of each pair, and any other
        ''' target takes the second. The pairs are reciprocals: 0.5555... and 1.8 multiply to 1, and
        ''' 1055.056 times 0.0009478 is about 1.0000. A name that matches no case, or "fluxperarea"
        ''' with a software ID none of its branches tests, returns the Double default of 0.
        ''' </summary>
        Public Shared Function ConvertUnitsWithTime(ByVal softwareID As GlobalSettings.SYMENIA_SOFTWARE, ByVal strParameter As String, ByVal intFromUnits As Integer, ByVal intToUnits As Integer, ByVal strFromTime As String, ByVal strToTime As String, ByVal theValue As Double, Optional ByVal strFromLength As String = "", Optional ByVal strToLength As String = "") As Double
            Dim dblNum, dblDen, dblFromLengthDTUM As Double
            ' Length units are inferred only when the caller passes neither of them. If only one
            ' is given, the other stays empty and is passed to ConvertLength unchanged. Equal
            ' systems give metres to metres, an SI target gives feet to metres, and any other
            ' target assumes the value starts in metres.
            If strFromLength = "" And strToLength = "" Then
                If (intToUnits = intFromUnits) Then
                    strFromLength = "m" : strToLength = "m"
                ElseIf intToUnits = GlobalSettings.UNITS_SYSTEM.SI Then
                    dblFromLengthDTUM = 0.30480000376701355 : strFromLength = "ft" : strToLength = "m"
                Else
                    strFromLength = "m" : strToLength = "ft"
                End If
            End If
            ' Every case below uses this one per-unit length factor, raised to whatever power its
            ' quantity needs.
            dblFromLengthDTUM = ConvertLength(strFromLength, strToLength, 1)

            ' Lowercasing makes the match case-insensitive. A Nothing strParameter throws here,
            ' before any case runs.
            Select Case strParameter.ToLower

                Case "convection"
                    If intToUnits = intFromUnits Then
                        dblNum = 1 : dblDen = 1
                    ElseIf intToUnits = GlobalSettings.UNITS_SYSTEM.SI Then
                        ' Toward SI the energy-over-temperature part is 1055.056 / 0.5556, about
                        ' 1899.1. The result is then divided by the squared length factor and by
                        ' the time factor.
                        dblNum = 1055.0560302734375 : dblDen = 0.5555555555555556
                    Else
                        dblNum = 0.0009477999992668629 : dblDen = 1.8
                    End If
                    Return (theValue * dblNum / (dblFromLengthDTUM ^ 2 * dblDen * ConvertTime(strFromTime, strToTime, 1)))

                Case "emit"
                    If intToUnits = intFromUnits Then
                        dblNum = 1 : dblDen = 1
                    ElseIf intToUnits = GlobalSettings.UNITS_SYSTEM.SI Then
                        dblNum = 1055.0560302734375 : dblDen = 1
                    Else
                        dblNum = 0.0009477999992668629 : dblDen = 1
                    End If
                    ' Same formula as convection except that dblDen is 1 in every branch, so no
                    ' temperature term applies.
                    Return (theValue * dblNum / (dblFromLengthDTUM ^ 2 * dblDen * ConvertTime(strFromTime, strToTime, 1)))

                Case "conductivity"
                    If intToUnits = intFromUnits Then
                        dblNum = 1 : dblDen = 1
                    ElseIf intToUnits = GlobalSettings.UNITS_SYSTEM.SI Then
                        dblNum = 1055.0560302734375 : dblDen = 0.5555555555555556
                    Else
                        dblNum = 0.0009477999992668629 : dblDen = 1.8
                    End If
                    ' Length enters to the first power here, where convection squares it.
                    Return (theValue * dblNum / (dblFromLengthDTUM * dblDen * ConvertTime(strFromTime, strToTime, 1)))

                Case "performance"
                    If intToUnits = intFromUnits Then
                        dblNum = 1 : dblDen = 1
                    ElseIf intToUnits = GlobalSettings.UNITS_SYSTEM.SI Then
                        dblNum = 1055.0560302734375 : dblDen = 0.5555555555555556
                    Else
                        dblNum = 0.0009477999992668629 : dblDen = 1.8
                    End If
                    ' No length factor is applied; only the energy, temperature and time factors.
                    Return (theValue * dblNum / (dblDen * ConvertTime(strFromTime, strToTime, 1)))

                Case "diffusion"
                    ' Only length squared over time applies, so the unit systems matter only
                    ' through the chosen length units.
                    Return (theValue * dblFromLengthDTUM ^ 2 / ConvertTime(strFromTime, strToTime, 1))

                    ' skip thermal diffusivity and vapor diffusivity
                Case "kvt"
                    If intToUnits = intFromUnits Then
                        dblNum = 1
                    ElseIf intToUnits = GlobalSettings.UNITS_SYSTEM.SI Then
                        dblNum = 0.5555555555555556
                    Else
                        dblNum = 1.8
                    End If
                    ' The temperature factor divides here rather than multiplies. Toward SI that
                    ' is a division by 0.5556, the same as multiplying by 1.8.
                    Return (theValue * dblFromLengthDTUM ^ 2 / dblNum / ConvertTime(strFromTime, strToTime, 1))

                Case "massflux"
                    If intToUnits = intFromUnits Then
                        dblNum = 1
                    ElseIf intToUnits = GlobalSettings.UNITS_SYSTEM.SI Then
                        ' The mass factors 0.4536 and 2.2046 multiply to about 1.0000, so
                        ' converting there and back returns close to the starting value.
                        dblNum = 0.4535999894142151
                    Else
                        dblNum = 2.204590082168579
                    End If
                    Return (theValue * dblNum / dblFromLengthDTUM ^ 2 / ConvertTime(strFromTime, strToTime, 1))

                Case "flux"
                    Return (theValue * dblFromLengthDTUM ^ 3 / ConvertTime(strFromTime, strToTime, 1))

                Case "fluxperarea"
                    ' Each software ID gives this name a different formula: mass or energy over
                    ' squared length and time, or length over time.
                    If softwareID = GlobalSettings.SYMENIA_SOFTWARE.CHEMFLUX Then
                        If intToUnits = intFromUnits Then
                            dblNum = 1
                        ElseIf intToUnits = GlobalSettings.UNITS_SYSTEM.SI Then
                            ' 453.6 is 1000 times the 0.4536 used in massflux, and 0.0022046 is
                            ' one thousandth of 2.2046, so the pair stays reciprocal.
                            dblNum = 453.5999755859375
                        Else
                            dblNum = 0.0022045900113880634
                        End If
                        Return (theValue * dblNum / dblFromLengthDTUM ^ 2 / ConvertTime(strFromTime, strToTime, 1))
                    ElseIf softwareID = GlobalSettings.SYMENIA_SOFTWARE.SVFLUX Then
                        ' SVFLUX and SVAIRFLOW use the same formula: length factor over time
                        ' factor.
                        Return (theValue * dblFromLengthDTUM / ConvertTime(strFromTime, strToTime, 1))
                    ElseIf softwareID = GlobalSettings.SYMENIA_SOFTWARE.SVAIRFLOW Then
                        Return (theValue * dblFromLengthDTUM / ConvertTime(strFromTime, strToTime, 1))
                    ElseIf softwareID = GlobalSettings.SYMENIA_SOFTWARE.SVHEAT Then
                        If intToUnits = intFromUnits Then
                            dblNum = 1
                        ElseIf intToUnits = GlobalSettings.UNITS_SYSTEM.SI Then
                            ' These are the energy constants from convection, applied without any
                            ' temperature term.
                            dblNum = 1055.0560302734375
                        Else
                            dblNum = 0.0009477999992668629
                        End If
                        Return (theValue * dblNum / dblFromLengthDTUM ^ 2 / ConvertTime(strFromTime, strToTime, 1))
                    End If

                ' Both names share one branch: length over time.
                Case "hc", "velocity"
                    Return (theValue * dblFromLengthDTUM / ConvertTime(strFromTime, strToTime, 1))
                Case "heatsink"
                    If intToUnits = intFromUnits Then
                        dblNum = 1
                    ElseIf intToUnits = GlobalSettings.UNITS_SYSTEM.SI Then
                        dblNum = 1055.0560302734375
                    Else
                        dblNum = 0.0009477999992668629
                    End If
                    ' Divides by the length factor cubed, so this is per volume, unlike the
                    ' per-area energy cases.
                    Return (theValue * dblNum / dblFromLengthDTUM ^ 3 / ConvertTime(strFromTime, strToTime, 1))
                Case "airsink"
                    If intToUnits = intFromUnits Then
                        dblNum = 1
                    ElseIf intToUnits = GlobalSettings.UNITS_SYSTEM.SI Then
                        dblNum = 0.4535999894142151
                    Else
                        dblNum = 2.204590082168579
                    End If
                    ' Uses the massflux mass constants but divides by length cubed instead of
                    ' squared.
                    Return (theValue * dblNum / dblFromLengthDTUM ^ 3 / ConvertTime(strFromTime, strToTime, 1))
                Case "unitsink"
                    ' Same formula as inversetime: only the time factor applies.
                    Return (theValue / ConvertTime(strFromTime, strToTime, 1))
                Case "tsb"
                    If intToUnits = intFromUnits Then
                        dblNum = 1
                    ElseIf intToUnits = GlobalSettings.UNITS_SYSTEM.SI Then
                        dblNum = 1055.0560302734375
                    Else
                        dblNum = 0.0009477999992668629
                    End If
                    ' tsb and radiation compute exactly as emit does.
                    Return (theValue * dblNum / (dblFromLengthDTUM ^ 2 * ConvertTime(strFromTime, strToTime, 1)))
                Case "radiation"
                    If intToUnits = intFromUnits Then
                        dblNum = 1
                    ElseIf intToUnits = GlobalSettings.UNITS_SYSTEM.SI Then
                        dblNum = 1055.0560302734375
                    Else
                        dblNum = 0.0009477999992668629
                    End If
                    Return (theValue * dblNum / (dblFromLengthDTUM ^ 2 * ConvertTime(strFromTime, strToTime, 1)))

                Case "dv"
                    If intToUnits = intFromUnits Then
                        dblNum = 1 : dblDen = 1
                    ElseIf intToUnits = GlobalSettings.UNITS_SYSTEM.SI Then
                        ' The result is the squared length factor divided by dblDen and by the
                        ' time factor. 0.0044482 times 224.809 is about 1, so the two directions
                        ' stay reciprocal.
                        dblNum = 0.4535999894142151 : dblDen = 0.004448221530765295
                    Else
                        dblNum = 2.204590082168579 : dblDen = 224.80894470214844
                    End If
                    Return (theValue * dblFromLengthDTUM * dblFromLengthDTUM / (dblDen * ConvertTime(strFromTime, strToTime, 1)))

                Case "resistanceperarea"
                    If intToUnits = intFromUnits Then
                        dblNum = 1 : dblDen = 1
                    ElseIf intToUnits = GlobalSettings.UNITS_SYSTEM.SI Then
                        dblNum = 1055.0560302734375 : dblDen = 0.5555555555555556
                    Else
                        dblNum = 0.0009477999992668629 : dblDen = 1.8
                    End If
                    ' This is the inverse of convection. The time, temperature and area factors
                    ' multiply and the energy factor divides, so converting a convection
                    ' coefficient and its resistance gives reciprocal results.
                    Return (theValue * ConvertTime(strFromTime, strToTime, 1) * dblDen / dblNum * dblFromLengthDTUM ^ 2)

                Case "viscosity"

                    If intToUnits = intFromUnits Then
                        dblNum = 1
                    ElseIf intToUnits = GlobalSettings.UNITS_SYSTEM.SI Then
                        dblNum = 0.4535999894142151
                    Else
                        dblNum = 2.204590082168579
                    End If
                    ' Mass over length over time, with length entering once in the denominator.
                    Return (theValue * dblNum / dblFromLengthDTUM / ConvertTime(strFromTime, strToTime, 1))

                Case "inversetime"
                    Return (theValue / ConvertTime(strFromTime, strToTime, 1))

                Case "time"
                    ' Unlike the other cases, theValue itself is passed to ConvertTime, so the
                    ' result is exactly what that function returns.
                    Return (ConvertTime(strFromTime, strToTime, theValue))


#Region "temporal terms"
                Case "gravity_anytimeunits"
                    ' The time factor is squared because the quantity is length over time squared;
                    ' gravity_comparison below uses the identical formula.
                    Return (theValue * dblFromLengthDTUM / ConvertTime(strFromTime, strToTime, 1) ^ 2)

#Region "meltfactor"
                Case "meltfactor"
                    If intToUnits = intFromUnits Then
                        dblNum = 1 : dblDen = 1
                    ElseIf intToUnits = GlobalSettings.UNITS_SYSTEM.SI Then
                        dblNum = 0.5555555555555556
                    Else
                        dblNum = 1.8
                    End If
                    ' The temperature factor divides together with time. Toward SI the value is
                    ' multiplied by the length factor and by 1.8, then divided by the time factor.
                    Return (theValue * dblFromLengthDTUM / (dblNum * ConvertTime(strFromTime, strToTime, 1)))
#End Region

                Case "gravity_comparison"
                    ' Kept separate from gravity_anytimeunits, so callers may use either name and
                    ' get the same result.
                    Return (theValue * dblFromLengthDTUM / ConvertTime(strFromTime, strToTime, 1) ^ 2)


#End Region

            End Select
        End Function

    End Class

End Class
End Namespace
