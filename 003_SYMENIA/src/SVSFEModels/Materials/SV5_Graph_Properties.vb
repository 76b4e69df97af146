' Supplies fixed axis ranges, log-scale flags and a common point count for digitizing material
' curves: grain size, suction, normal stress and concentration. Each Shared getter writes its
' results through ByRef arguments and always returns True. The suction and normal-stress getters
' also pass their bounds through the stress conversion when the caller asks for imperial units.
Namespace SVSFEModels.Materials
Public Class SV5_Graph_Properties
    ''' <summary>
    ''' Point count returned by every getter, so all digitized curves share the same resolution.
    ''' </summary>
    Const Digitized_Points As Integer = 300

    ' Grain Size curve digitization
    Const Grainsize_Min As Double = 0.000001
    Const Grainsize_Max As Double = 203
    Const Grainsize_Log As Boolean = True
    ' Suction curve digitization
    Const Suction_Min As Single = 0.01
    Const Suction_Max As Double = 1000000
    Const Suction_Log As Boolean = True

    Const Normal_Min As Double = 0.01
    Const Normal_Max As Double = 3500000
    Const Normal_Log As Boolean = True

    Const Temperature_Min As Double = 0.00001
    Const Temperature_Max As Double = 273
    Const Temperature_Log As Boolean = True

    Const Concentration_Min As Double = 0
    Const Concentration_Max As Double = 1
    Const Concentration_Log As Boolean = False

    Const Grainsize_Units As String = "mm"
    Const Stress_Units As String = "kPa"
    Const Borehole_Units As String = "m"
    Const Compaction_Units As String = "kg/m^3"
    Const Permeability_Units As String = "m/s"

    Const Display_Label As String = "Borehole ID - Sample ID"
    Const Grainsize_Calculation As String = "Fit based"

    Const hydrometer_Method As Integer = 1
    Const PackingPorosityOffset As Integer = 1

    Shared Function Get_SuctionMinMax(ByVal unitType As GeneralDEF.UNIT_TYPE, ByRef fMin As Double,
                                      ByRef fMax As Double, ByRef nLog As Boolean, ByRef nPts As Integer) As Boolean
        fMin = Suction_Min
        fMax = Suction_Max
        ' Only the bounds pass through the stress conversion; the log flag and point count are the
        ' same in either unit system, and the constants themselves are never changed.
        If unitType = GeneralDEF.UNIT_TYPE.IMPERIAL Then
            fMin = GeneralDEF.UNITS.ConvertUnits("stress", False, fMin)
            fMax = GeneralDEF.UNITS.ConvertUnits("stress", False, fMax)
        End If
        nLog = Suction_Log
        nPts = Digitized_Points
        Return True

    End Function

    ''' <summary>
    ''' The grain-size range is returned unconverted, since this getter takes no unit argument.
    ''' </summary>
    Shared Function Get_GraphMinMax(ByRef fMin As Double, ByRef fMax As Double, ByRef nLog As Boolean, ByRef nPts As Integer) As Boolean
        fMin = Grainsize_Min
        fMax = Grainsize_Max
        nLog = Grainsize_Log
        nPts = Digitized_Points
        Return True
    End Function


    ''' <summary>
    ''' Concentration is the only linear axis here, spanning 0 to 1.
    ''' </summary>
    Shared Function Get_ConcMinMax(ByRef fMin As Double, ByRef fMax As Double, ByRef nLog As Boolean, ByRef nPts As Integer) As Boolean
        fMin = Concentration_Min
        fMax = Concentration_Max
        nLog = Concentration_Log
        nPts = Digitized_Points
        Return True
    End Function

    Shared Function Get_NormalMinMax(ByVal unitType As GeneralDEF.UNIT_TYPE, ByRef fMin As Double,
                                      ByRef fMax As Double, ByRef nLog As Boolean, ByRef nPts As Integer) As Boolean
        fMin = Normal_Min
        fMax = Normal_Max
        ' Same conversion path as Get_SuctionMinMax, applied to the normal-stress range.
        If unitType = GeneralDEF.UNIT_TYPE.IMPERIAL Then
            fMin = GeneralDEF.UNITS.ConvertUnits("stress", False, fMin)
            fMax = GeneralDEF.UNITS.ConvertUnits("stress", False, fMax)
        End If
        nLog = Normal_Log
        nPts = Digitized_Points
        Return True
    End Function
End Class
End Namespace
