' Handles soil thermal-conductivity data. It saves one Thermal record through reflection and loads
' it back field by field, and it reads lab suction and conductivity pairs. It estimates quartz
' content from the fitted grain-size curve, derives solid, saturated and dry conductivities, and
' samples conductivity-versus-suction curves for plotting. Digi_Thermal_Total routes each graph
' type. The Johansen path runs Find_Param, then Predict_Quartz (which writes Quartz_Content), then
' Calc_Thermal, then Digi_Thermal. The fit path runs Calc_Thermal, then Digi_Thermal_Fit over
' genu_1 with at, nt and mt. All methods are Shared, and all per-soil state lives on the OneSoil
' passed in.
Option Explicit On

Imports SYMENIA.SVSFEModels.Materials
Imports System.Math
Imports SYMENIA.RenleLor5
Imports System.Reflection
Imports SYMENIA.SYMENIAUtilities
Imports SYMENIA.SVSFEModels.Materials.SVFlux.SWCC
Imports SYMENIA.View
Imports System.Runtime.CompilerServices

Namespace SVSFEModels.Materials
Public Class ThermalHelper
    ''' <summary>
    ''' The imperial value is exactly 3000 × 20.885, the same factor pm_1, pn_1, pa_1 and genu_1
    ''' apply to hd for imperial units, so both residual and end suctions scale alike.
    ''' </summary>
    Public Const THERM_HR As Integer = 3000
    Public Const THERM_HR_IMPERIAL As Double = 62655
    Const GSD_Unimodal As String = "Unimodal"
    Const GSD_Bimodal As String = "Bimodal"

    ''' <summary>
    ''' Any enum value not listed maps to an empty string, with no message shown.
    ''' </summary>
    Public Shared Function GetThermalMethodTitle(ByVal method As Thermal.THERMAL_METHOD) As String
        Select Case method
            Case Thermal.THERMAL_METHOD.NONE
                Return "None"
            Case Thermal.THERMAL_METHOD.PELTATRA_FIT
                Return "Modified Peltatra Fit"
            Case Thermal.THERMAL_METHOD.JOHANSEN
                Return "Johansen PTF"
            Case Else
                Return ""
        End Select
    End Function

    ''' <summary>
    ''' Unlike GetThermalMethodTitle, an unlisted value shows an error box before returning an empty
    ''' string.
    ''' </summary>
    Public Shared Function GetThermalSourceName(ByVal model As Thermal.PELTATRA_FIT_SOURCE) As String
        Select Case model
            Case Thermal.PELTATRA_FIT_SOURCE.EXPERIMENTAL
                Return "Laboratory Data"
            Case Thermal.PELTATRA_FIT_SOURCE.USER_INPUT
                Return "User Input"
            Case Thermal.PELTATRA_FIT_SOURCE.JOHANSEN
                Return "Johansen PTF"
            Case Else
                MessageBox.Show(GlobalSettings.Language.Translate("WrongCaseValue--{param1}", model.ToString, Nothing, Nothing, Nothing, Nothing), "GetEstimationName", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Return ""
        End Select
    End Function
    ''' <summary>
    ''' Returns False without touching the database when the soil or its Thermal is Nothing. Any
    ''' exception raised while building or running the statement is swallowed and also gives False.
    ''' </summary>
    Public Shared Function SaveOneThermalInDB(ByVal aSoil As OneSoil, ByVal isSVCloud As Boolean, ByRef SqlOutput As String) As Boolean
        If (aSoil Is Nothing) OrElse (aSoil.Thermal Is Nothing) Then
            Return False
        End If


        Dim strSQL As String = ""
        Dim strFieldList As String = ""
        Dim strValueList As String = ""
        Dim strTableName As String = "SV5_Thermal"
        Dim sDate As String = ""

        Dim idate As Date
        Dim dictAllKeysVals As New Dictionary(Of String, String)

        Try
            ' Every public property of Thermal is considered, but only the types tested below are
            ' written. A property of any other type is skipped, so it gets no column in the
            ' statement.
            Dim arrPropInfo() As PropertyInfo = GetType(Thermal).GetProperties()

            For Each aPropInfo As PropertyInfo In arrPropInfo
                If aPropInfo.PropertyType.Equals(GetType(Guid)) Then
                    dictAllKeysVals.Add(aPropInfo.Name, Miscelllaneous.ConvertGUIDToSql(aPropInfo.GetValue(aSoil.Thermal), isSVCloud))
                ElseIf aPropInfo.PropertyType.Equals(GetType(Double)) Then
                    dictAllKeysVals.Add(aPropInfo.Name, Miscelllaneous.ConvertDoubleToString(CDbl(aPropInfo.GetValue(aSoil.Thermal))))
                ElseIf aPropInfo.PropertyType.Equals(GetType(Date)) Then
                    ' Only the date part is kept. A test date of 5 March 2021 14:30 becomes
                    ' '2021-03-05', and the time of day is lost.
                    idate = CDate(aPropInfo.GetValue(aSoil.Thermal))
                    sDate = idate.ToString("yyyy-MM-dd")
                    dictAllKeysVals.Add(aPropInfo.Name, "'" & sDate & "'")
                ElseIf aPropInfo.PropertyType.Equals(GetType(String)) Then
                    ' Single quotes are doubled so that a value such as O'Brien becomes 'O''Brien'
                    ' inside the literal.
                    dictAllKeysVals.Add(aPropInfo.Name, "'" & aPropInfo.GetValue(aSoil.Thermal).ToString().Replace("'", "''") & "'")
                ElseIf aPropInfo.PropertyType.Equals(GetType(Boolean)) Then
                    ' VB's CInt turns a boxed True into -1 and False into 0, so Booleans are
                    ' stored as -1 or 0. The enum branches below store the underlying integer
                    ' value.
                    dictAllKeysVals.Add(aPropInfo.Name, CInt(aPropInfo.GetValue(aSoil.Thermal)).ToString())
                ElseIf aPropInfo.PropertyType.Equals(GetType(SVFlux.SWCC.SWCC_METHOD)) Then
                    dictAllKeysVals.Add(aPropInfo.Name, CInt(aPropInfo.GetValue(aSoil.Thermal)).ToString())
                ElseIf aPropInfo.PropertyType.Equals(GetType(Thermal.PELTATRA_FIT_SOURCE)) Then
                    dictAllKeysVals.Add(aPropInfo.Name, CInt(aPropInfo.GetValue(aSoil.Thermal)).ToString())
                ElseIf aPropInfo.PropertyType.Equals(GetType(Thermal.THERMAL_METHOD)) Then
                    dictAllKeysVals.Add(aPropInfo.Name, CInt(aPropInfo.GetValue(aSoil.Thermal)).ToString())
                End If
            Next

            ' REPLACE INTO overwrites any existing row with the same key, so the same call serves
            ' for both first save and update.
            strSQL = "REPLACE INTO " & strTableName & " ("

            ' Field and value lists are built in one pass over the same dictionary, so the nth
            ' column always matches the nth value.
            For Each aKeyPair As KeyValuePair(Of String, String) In dictAllKeysVals
                strFieldList = strFieldList & aKeyPair.Key & ","
                strValueList = strValueList & aKeyPair.Value & ","
            Next

            ' Substring trims the trailing comma. If no property matched, the lists are empty and
            ' Substring(0, -1) throws, which lands in the Catch and returns False.
            strSQL = strSQL & strFieldList.Substring(0, strFieldList.Length - 1) & ") " & "VALUES (" & strValueList.Substring(0, strValueList.Length - 1) & ");"

            If strSQL <> "" Then
                ' In cloud mode the statement is handed back through SqlOutput for the caller to
                ' run, and True only means it was built.
                If isSVCloud Then
                    SqlOutput = strSQL
                    Return True
                Else
                    Return DBController.Instance().DBModify(strSQL)
                End If
            Else
                Return False
            End If
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Rebuilds the Thermal fields from the single row returned for the soil's GUID. Exceptions are
    ''' swallowed, so a bad column leaves the fields read so far in place.
    ''' </summary>
    Public Shared Function LoadOneThermalFromDB(ByVal aSoil As OneSoil) As Boolean
        Try
            If (aSoil Is Nothing) Then
                Exit Function
            End If

            ' A missing Thermal is created first, keyed by the soil's GUID and ID, so the soil has
            ' one even when no row is found.
            If (aSoil.Thermal Is Nothing) Then
                aSoil.Thermal = New Thermal(aSoil.SoilGUID, aSoil.SoilID)
            End If

            Dim dataT As DataTable = DBController.Instance().GetOneThermal(aSoil.SoilGUID)
            If dataT Is Nothing Then Exit Function
            ' Zero rows or more than one row leave the Thermal at its current or freshly
            ' constructed values.
            If dataT.Rows.Count <> 1 Then Exit Function

            aSoil.Thermal.Thermal_Test_Method = DBController.convertDBString(dataT.Rows(0).Item("Thermal_Test_Method"))
            aSoil.Thermal.Thermal_Technician = DBController.convertDBString(dataT.Rows(0).Item("Thermal_Technician"))
            aSoil.Thermal.Thermal_Lab_Notes = DBController.convertDBString(dataT.Rows(0).Item("Thermal_Lab_Notes"))
            aSoil.Thermal.Thermal_Test_Date = DBController.convertDBDate(dataT.Rows(0).Item("Thermal_Test_Date"))
            aSoil.Thermal.Thermal_Fit_Method = DBController.convertDBInteger(dataT.Rows(0).Item("Thermal_Fit_Method"))
            aSoil.Thermal.Quartz_Content = DBController.convertDBDouble(dataT.Rows(0).Item("Quartz_Content"))
            aSoil.Thermal.Quartz_test = DBController.convertDBBoolean(dataT.Rows(0).Item("Quartz_Test"))
            aSoil.Thermal.Johansen_Fit_Type = DBController.convertDBInteger(dataT.Rows(0).Item("Johansen_Fit_Type"))
            aSoil.Thermal.Johansen_Predicted = DBController.convertDBBoolean(dataT.Rows(0).Item("Johansen_Predicted"))
            aSoil.Thermal.Johansen_Error = DBController.convertDBDouble(dataT.Rows(0).Item("Johansen_Error"))
            aSoil.Thermal.Soil_State = DBController.convertDBString(dataT.Rows(0).Item("Soil_State"))
            aSoil.Thermal.Soil_Gradation = DBController.convertDBString(dataT.Rows(0).Item("Soil_Gradation"))
            aSoil.Thermal.at = DBController.convertDBDouble(dataT.Rows(0).Item("at"))
            aSoil.Thermal.nt = DBController.convertDBDouble(dataT.Rows(0).Item("nt"))
            aSoil.Thermal.mt = DBController.convertDBDouble(dataT.Rows(0).Item("mt"))
            aSoil.Thermal.Thermal_Fit = DBController.convertDBBoolean(dataT.Rows(0).Item("Thermal_Fit"))
            aSoil.Thermal.Thermal_Data_Source = DBController.convertDBInteger(dataT.Rows(0).Item("Thermal_Data_Source"))
            aSoil.Thermal.Thermal_Fit_Error = DBController.convertDBDouble(dataT.Rows(0).Item("Thermal_Fit_Error"))

        Catch ex As Exception

        End Try
    End Function

    ''' <summary>
    ''' Fills the soil's paired suction and conductivity lists from the lab table, one entry of each
    ''' per row, in row order.
    ''' </summary>
    Public Shared Function GetThermalLabData(aSoil As OneSoil) As Boolean
        If aSoil.SoilData Is Nothing Then
            aSoil.SoilData = New Soil_Data()
        End If

        If aSoil.SoilData.theeSuction Is Nothing Then
            aSoil.SoilData.theeSuction = New List(Of Double)()
        End If

        If aSoil.SoilData.theeThermal_Conductivity Is Nothing Then
            aSoil.SoilData.theeThermal_Conductivity = New List(Of Double)()
        End If

        ' Both lists are emptied before the query, so a failed or empty query leaves them empty
        ' rather than holding old data.
        aSoil.SoilData.theeSuction.Clear()
        aSoil.SoilData.theeThermal_Conductivity.Clear()

        Dim dataT As DataTable = DBController.Instance().GetThermalLabData(aSoil.SoilGUID)
        If dataT IsNot Nothing AndAlso dataT.Rows.Count > 0 Then
            For i As Integer = 0 To dataT.Rows.Count - 1
                aSoil.SoilData.theeSuction.Add(DBController.convertDBDouble(dataT.Rows(i).Item("theeSuction")))
                aSoil.SoilData.theeThermal_Conductivity.Add(DBController.convertDBDouble(dataT.Rows(i).Item("theeThermal_Conductivity")))
            Next
        End If

        ' True means the query returned a table, even one with zero rows. False means no table
        ' came back, and the lists are then empty.
        Return dataT IsNot Nothing
    End Function

    ''' <summary>
    ''' The weighted sum of curve increments is returned in fQuartzPercent, starting from 0.
    ''' Returns False, with fQuartzPercent unchanged, when there is no unimodal or bimodal
    ''' fit.
    ''' </summary>
    Public Shared Function Predict_Quartz(ByRef fQuartzPercent As Double, ByRef curSoil As OneSoil) As Boolean
        ' Column 0 holds 29 ascending particle sizes and column 1 the matching weights. The table
        ' is refilled on every call and read by Int_Quartz with nNum = 29. The array is larger
        ' than the filled part, and the extra cells stay 0.
        Static wu(30, 2) As Single

        Dim nsize As Double
        Dim agr, bgr, cgr, hrgr, dm, jbi As Double
        Dim kbi, lbi, Fz, Fz_old, delta, split As Double
        Dim nPoints As Integer

        wu(0, 0) = 0.00006
        wu(1, 0) = 0.0001
        wu(2, 0) = 0.0002
        wu(3, 0) = 0.0005
        wu(4, 0) = 0.001
        wu(5, 0) = 0.004
        wu(6, 0) = 0.01
        wu(7, 0) = 0.02
        wu(8, 0) = 0.03
        wu(9, 0) = 0.04
        wu(10, 0) = 0.05
        wu(11, 0) = 0.07
        wu(12, 0) = 0.1
        wu(13, 0) = 0.15
        wu(14, 0) = 0.2
        wu(15, 0) = 0.3
        wu(16, 0) = 0.4
        wu(17, 0) = 0.5
        wu(18, 0) = 0.7
        wu(19, 0) = 1.0
        wu(20, 0) = 1.5
        wu(21, 0) = 2.0
        wu(22, 0) = 3.0
        wu(23, 0) = 4.0
        wu(24, 0) = 6.0
        wu(25, 0) = 10.0
        wu(26, 0) = 20.0
        wu(27, 0) = 50.0
        wu(28, 0) = 100.0

        wu(0, 1) = 0.09
        wu(1, 1) = 0.12
        wu(2, 1) = 0.15
        wu(3, 1) = 0.19
        wu(4, 1) = 0.23
        wu(5, 1) = 0.35
        wu(6, 1) = 0.485
        wu(7, 1) = 0.63
        wu(8, 1) = 0.72
        wu(9, 1) = 0.78
        wu(10, 1) = 0.825
        wu(11, 1) = 0.86
        wu(12, 1) = 0.87
        wu(13, 1) = 0.875
        wu(14, 1) = 0.87
        wu(15, 1) = 0.85
        wu(16, 1) = 0.825
        wu(17, 1) = 0.8
        wu(18, 1) = 0.75
        wu(19, 1) = 0.66
        wu(20, 1) = 0.58
        wu(21, 1) = 0.54
        wu(22, 1) = 0.475
        wu(23, 1) = 0.45
        wu(24, 1) = 0.4
        wu(25, 1) = 0.37
        wu(26, 1) = 0.35
        wu(27, 1) = 0.33
        wu(28, 1) = 0.32

        If (curSoil Is Nothing) OrElse
            (curSoil.Thermal Is Nothing) OrElse
            (curSoil.GrainsizeDistribution Is Nothing) Then
            Return False
        End If

        ' The parameter set is chosen by the fit flags, with unimodal taking priority when both
        ' are set. With neither set the function returns False before fQuartzPercent is reset.
        If curSoil.GrainsizeDistribution IsNot Nothing AndAlso curSoil.GrainsizeDistribution.Unimodal_Fit Then
            agr = curSoil.GrainsizeDistribution.agr
            bgr = curSoil.GrainsizeDistribution.ngr
            cgr = curSoil.GrainsizeDistribution.mgr
            hrgr = curSoil.GrainsizeDistribution.hrgr
            nsize = curSoil.GrainsizeDistribution.Smallest_Particle_Size
        ElseIf curSoil.GrainsizeDistribution IsNot Nothing AndAlso curSoil.GrainsizeDistribution.Bimodal_Fit Then
            agr = curSoil.GrainsizeDistribution.abi
            bgr = curSoil.GrainsizeDistribution.nbi
            cgr = curSoil.GrainsizeDistribution.mbi
            hrgr = curSoil.GrainsizeDistribution.hrbi
            split = curSoil.GrainsizeDistribution.Bimodal_Split
            jbi = curSoil.GrainsizeDistribution.jbi
            kbi = curSoil.GrainsizeDistribution.kbi
            lbi = curSoil.GrainsizeDistribution.lbi
            nsize = curSoil.GrainsizeDistribution.Smallest_Particle_Size
        Else
            Return False
        End If

        ' Sizes start near 1e-6 and are multiplied by e each step. After 19 steps the size passes
        ' 100 (about 178), so it is clamped to 100, giving 20 sampled sizes and 19 summed
        ' intervals.
        dm = 0.000001F
        Dim nPointWaterContentMax As Single = 100.0


        nPoints = 0
        fQuartzPercent = 0
        ' -99 marks that no previous point exists yet, so the first size only primes Fz_old and
        ' curVWC and adds nothing.
        Fz_old = -99
        Dim curVWC As Double = -99
        While (dm <= nPointWaterContentMax)
            ' The curve function is picked by the Grainsize_Stats text, separately from the fit
            ' flags used above to pick parameters.
            If curSoil.GrainsizeDistribution.Grainsize_Stats = GSD_Unimodal Then
                Fz = GrainsizeDistribution.genu_g(dm, agr, bgr, cgr, hrgr, nsize)
            Else
                Fz = GrainsizeDistribution.genu_bi(dm, split, agr, bgr, cgr, jbi, kbi, lbi, hrgr, nsize)
            End If

            If Fz_old <> -99 And curVWC <> -99 Then
                ' The interval's representative size is the arithmetic mean of its two ends. For
                ' 1e-6 and 2.718e-6 it is about 1.86e-6, which lies below the first table size, so
                ' Int_Quartz returns the first weight, 0.09.
                Dim mid As Double = (Fz_old + dm) / 2

                If (curSoil.SoilUnit = GeneralDEF.UNIT_TYPE.IMPERIAL) Then
                    mid = mid * 25.4 'Convert to Metric
                End If

                ' delta is the rise of the cumulative curve over the interval. The deltas
                ' telescope, so with all weights equal to 1 the result would be Fz(100) −
                ' Fz(1e-6).
                delta = Fz - curVWC
                fQuartzPercent = fQuartzPercent + Int_Quartz(wu, 29, mid) * delta
            End If

            nPoints = nPoints + 1

            Fz_old = dm
            curVWC = Fz
            ' Exiting once dm equals the end size keeps the clamped value 100 from being sampled
            ' twice.
            If dm = nPointWaterContentMax Then Exit While

            ' Because nPointWaterContentMax is 100, the log step is exactly 1, so each step
            ' multiplies dm by e.
            dm = (Math.Exp(Math.Log(dm) + nPointWaterContentMax / 100.0))
            If (dm > nPointWaterContentMax) Then dm = nPointWaterContentMax
        End While

        Return True
    End Function

    ''' <summary>
    ''' Looks up the table by linear interpolation against the logarithm of size. Values below the
    ''' first size return the first weight, and values above the last size return the last weight.
    ''' </summary>
    Public Shared Function Int_Quartz(ByVal fQuartz As Single(,), ByVal nNum As Integer, ByVal xAvg As Double) As Double
        Dim i2 As Integer
        Dim x1 As Single
        Dim y1 As Single

        ' This early return means xAvg exceeds the first size on entering the loop. As a result,
        ' x1 and y1 are always set from at least one row before any interpolation uses them.
        If xAvg <= fQuartz(0, 0) Then
            Return fQuartz(0, 1)
        End If

        For i2 = 1 To nNum
            ' Only reached on the final row, and only when xAvg lies beyond every tabulated size.
            If i2 = nNum And xAvg > fQuartz(i2 - 1, 0) Then
                Return fQuartz(i2 - 1, 1)
            ElseIf fQuartz(i2 - 1, 0) > xAvg Then
                ' For example, xAvg = 0.035 lies between 0.03 (weight 0.72) and 0.04 (weight
                ' 0.78). The log fraction is ln(0.035/0.03)/ln(0.04/0.03) ≈ 0.536, which gives
                ' 0.72 + 0.06 × 0.536 ≈ 0.752.
                Return y1 + (Math.Log(xAvg) - Math.Log(x1)) * (fQuartz(i2 - 1, 1) - y1) / (Math.Log(fQuartz(i2 - 1, 0)) - Math.Log(x1))
            Else
                x1 = fQuartz(i2 - 1, 0)
                y1 = fQuartz(i2 - 1, 1)
            End If
        Next

        Return 0
    End Function

    ''' <summary>
    ''' Fills the three conductivities through ByRef arguments. The early exit leaves them exactly
    ''' as the caller passed them in.
    ''' </summary>
    Public Shared Sub Calc_Thermal(ByRef dLambdaSat As Double, ByRef dLambdaS As Double, ByRef dLambdaDry As Double, ByRef curSoil As OneSoil)
        Dim dryDensityLocal As Double

        If (curSoil Is Nothing) OrElse
            (curSoil.SoilSettings_General Is Nothing) OrElse
            (curSoil.Thermal Is Nothing) Then
            Exit Sub
        End If

        dryDensityLocal = curSoil.SoilSettings_General.DryDensity.Value

        If (curSoil.SoilUnit = GeneralDEF.UNIT_TYPE.IMPERIAL) Then
            ' 16.0185 is the factor from pounds per cubic foot to kilograms per cubic metre, so
            ' both dry-conductivity formulas always see a metric density.
            dryDensityLocal = dryDensityLocal * 16.01849937438965#
        End If

        Dim satVwc As Double = curSoil.SoilSettings_General.satVWC
        Dim QC As Double = curSoil.Thermal.Quartz_Content

        ' Geometric mean weighted by QC. For example, QC = 0.5 gives √7.7 × √2 ≈ 3.92. The second
        ' base switches from 3 to 2 above QC = 0.2, so QC = 0.2 gives about 3.62 and just above it
        ' the result drops to about 2.62.
        If QC > 0.2 Then
            dLambdaS = 7.7 ^ QC * 2 ^ (1 - QC)
        Else
            dLambdaS = 7.7 ^ QC * 3 ^ (1 - QC)
        End If

        ' Saturated conductivity is a geometric mean between 0.57 and the solid value, weighted by
        ' saturated water content. For satVwc 0.4 and dLambdaS 3.92, this gives 0.57^0.4 ×
        ' 3.92^0.6 ≈ 0.80 × 2.27 ≈ 1.81.
        dLambdaSat = 0.57 ^ satVwc * dLambdaS ^ (1 - satVwc)

        If curSoil.Thermal.Soil_State = "Natural" Then
            ' For example, a dry density of 1600 gives (219.2 + 64.7) / (2700 − 1515.2) ≈ 0.24.
            dLambdaDry = (0.137 * dryDensityLocal + 64.7) / (2700 - 0.947 * dryDensityLocal)
        Else
            ' Crushed rock: for example, satVwc 0.4 gives 0.039 × 0.4^-2.2 ≈ 0.29. A satVwc of 0 gives infinity.
            dLambdaDry = 0.039 * satVwc ^ -2.2
        End If
    End Sub

    ''' <summary>
    ''' Returns -1 for missing inputs, leaving the lists untouched. Returns 0 when the suction range
    ''' is unavailable. Otherwise returns the point count, as Digi_Thermal_Fit does.
    ''' </summary>
    Public Shared Function Digi_Thermal(ByVal p1 As Double, ByVal p2 As Double, ByVal p3 As Double, ByVal p4 As Double, ByRef x_values As List(Of Double), ByRef y_values As List(Of Double), ByRef curSoil As OneSoil) As Integer
        ' Samples Johansen-style conductivity across the graph's suction range, with p1 to p4
        ' passed through to GeneralCode.genu.
        Dim dLambdaS As Double
        Dim dLambdaSat As Double
        Dim dLambdaDry As Double
        Dim curSuction As Double
        Dim pointNumber As Integer
        Dim pf As Double
        Dim coeb As Double
        Dim coea As Double
        Dim bCurve As Boolean
        Dim nMaxSteps As Integer

        Dim fOld As Double
        Dim overlambdaOld As Double
        Dim fMax As Double
        Dim fMin As Double
        Dim overlambdaCur As Double
        Dim deltaSuction As Double

        If (curSoil Is Nothing) OrElse
            (curSoil.SoilSettings_General Is Nothing) OrElse
            (curSoil.Thermal Is Nothing) Then
            Return -1
        End If

        ' dLambdaSat and dLambdaDry are recomputed here from the soil's current Quartz_Content, so
        ' any quartz prediction must already be stored before this call.
        Call Calc_Thermal(dLambdaSat, dLambdaS, dLambdaDry, curSoil)

        ' Get_SuctionMinMax supplies the range, whether spacing is logarithmic (bCurve) and the
        ' step count. With fMin 0.1, fMax 1000, 4 steps and log spacing, each step multiplies by
        ' 10, giving 0.1, 1, 10, 100 and 1000.
        If Not SV5_Graph_Properties.Get_SuctionMinMax(curSoil.SoilUnit, fMin, fMax, bCurve, nMaxSteps) Then
            Return 0
        End If

        x_values.Clear()
        y_values.Clear()
        If bCurve Then
            deltaSuction = (Log(fMax) - Log(fMin)) / nMaxSteps
        Else
            deltaSuction = (fMax - fMin) / nMaxSteps
        End If
        curSuction = fMin

        'Gets first substantive datapoint
        pointNumber = 1

        While (curSuction <= fMax)
            coea = GeneralCode.genu(curSuction, p1, p2, p3, p4, fMax, curSoil.Thermal.Johansen_Fit_Type, curSoil)

            ' Below 0.1 the fine-grained factor would turn negative, so the curve is instead drawn
            ' straight in log suction from the last computed point to dLambdaDry at fMax. For
            ' example, from 0.5 at suction 100 toward 0.24 at 1e6, suction 1e4 gives 0.37.
            If coea < 0.1 Then
                coeb = (dLambdaDry - overlambdaOld) / (Log(fMax) - Log(fOld))
                overlambdaCur = overlambdaOld + (Log(curSuction) - Log(fOld)) * coeb
            Else
                ' A value of 0.5 gives pf ≈ 0.699 for "Fine" and ≈ 0.789 otherwise. A value of 1
                ' gives pf = 1 for both, so the result equals dLambdaSat.
                If curSoil.Thermal.Soil_Gradation = "Fine" Then
                    pf = Log10(coea) + 1.0
                Else
                    pf = 0.7 * Log10(coea) + 1.0
                End If

                ' The last point computed this way is remembered as the anchor for the log-linear
                ' tail used once the value drops below 0.1.
                overlambdaCur = (dLambdaSat - dLambdaDry) * pf + dLambdaDry
                overlambdaOld = overlambdaCur
                fOld = curSuction
            End If

            x_values.Add(curSuction)

            If curSoil.SoilUnit = GeneralDEF.UNIT_TYPE.IMPERIAL Then
                y_values.Add(GeneralDEF.UNITS.ConvertUnitsWithTime(GlobalSettings.SYMENIA_SOFTWARE.RENLELOR,
                                                        "conductivity", 1,
                                                        2, "s", "s", overlambdaCur, "", ""))
            Else
                y_values.Add(overlambdaCur)
            End If

            pointNumber = pointNumber + 1
            ' The clamp below forces the last point onto fMax exactly, and this test then stops
            ' the loop after that point is added.
            If curSuction = fMax Then Exit While

            If bCurve Then
                curSuction = (Math.Exp(Log(curSuction) + deltaSuction))
            Else
                curSuction = curSuction + deltaSuction
            End If

            If (curSuction > fMax) Then curSuction = fMax
        End While


        ' The lists always grow together, so the count of x values is also the count of y values.
        Return x_values.Count
    End Function

    ''' <summary>
    ''' Unlike Digi_Thermal, the lists are cleared before the range check, and aSoil is not checked
    ''' for Nothing.
    ''' </summary>
    Public Shared Function Digi_Thermal_Fit(ByVal dLambdaSat As Double, ByVal fMinTherm As Double, ByVal p1 As Double, ByVal p2 As Double, ByVal p3 As Double, ByRef x_values As List(Of Double), ByRef y_values As List(Of Double), ByVal aSoil As OneSoil) As Integer
        ' Samples a curve that runs from dLambdaSat at zero suction down toward fMinTherm at the
        ' end suction hd. genu_1 with p1, p2 and p3 as its a, N and m gives the 0-to-1 weight.
        Dim coef As Double
        Dim ms, thermHr, rtheta, fmin, fmax As Double
        Dim deltaSuction As Double

        Dim bCurve As Boolean
        Dim nMaxSteps As Integer
        Dim pointCount As Integer

        x_values.Clear()
        y_values.Clear()

        If Not SV5_Graph_Properties.Get_SuctionMinMax(aSoil.SoilUnit, fmin, fmax, bCurve, nMaxSteps) Then Return 0

        If bCurve Then
            deltaSuction = (Log(fmax) - Log(fmin)) / nMaxSteps
        Else
            deltaSuction = (fmax - fmin) / nMaxSteps
        End If

        ms = fmin
        pointCount = 0

        ' The residual suction constant is chosen by unit system so that genu_1's ratio of
        ' logarithms keeps the same shape in imperial units.
        thermHr = THERM_HR
        If aSoil.SoilUnit = GeneralDEF.UNIT_TYPE.IMPERIAL Then
            thermHr = THERM_HR_IMPERIAL
        End If

        While (ms <= fmax)
            coef = genu_1(ms, p1, p2, p3, thermHr, aSoil.SoilUnit)

            ' For example, with coef 0.5, dLambdaSat 1.8 and fMinTherm 0.2, this gives 0.5 × 1.6 +
            ' 0.2 = 1.0.
            rtheta = coef * (dLambdaSat - fMinTherm) + fMinTherm
            If aSoil.SoilUnit = GeneralDEF.UNIT_TYPE.IMPERIAL Then
                y_values.Add(GeneralDEF.UNITS.ConvertUnitsWithTime(GlobalSettings.SYMENIA_SOFTWARE.RENLELOR, "conductivity", 1, 2, "s", "s", rtheta, "", ""))
            Else
                y_values.Add(rtheta)
            End If

            x_values.Add(ms)
            pointCount = pointCount + 1

            ' Stepping and clamping work as in Digi_Thermal, so the final sample always sits at
            ' fmax.
            If ms = fmax Then Exit While

            If bCurve Then
                ms = (Math.Exp(Log(ms) + deltaSuction))
            Else
                ms = ms + deltaSuction
            End If

            If (ms > fmax) Then ms = fmax
        End While

        Return x_values.Count
    End Function

    ''' <summary>
    ''' Returns -1 when the caller should drop the graph. Otherwise it returns the point count
    ''' produced by Digi_Thermal or Digi_Thermal_Fit, or 0 from the experimental branch.
    ''' </summary>
    Public Shared Function Digi_Thermal_Total(ByVal aSoil As OneSoil, ByVal theData As SYMENIAGraphDataD, ByVal theTemplate As SYMENIAGraphTemplate, ByVal theModel As Model.LanroRenModel, ByVal GraphType As THERMAL_GRAPH) As Integer
        Dim inp1 As Double
        Dim inp2 As Double
        Dim inp3 As Double
        Dim inp4 As Double

        Dim result As Integer
        Dim dLambdaSat As Double
        Dim fMinTherm As Double
        Dim dLambdaS As Double
        Dim dLambdaDry As Double
        Dim x_values As List(Of Double) = New List(Of Double)()
        Dim y_values As List(Of Double) = New List(Of Double)()

        ' A missing template falls back to the model's stored template under key 394, and missing
        ' data gets a new empty container.
        If theTemplate Is Nothing Then
            theTemplate = theModel.viewTemplate.AllSYMENIAGraphTemplates.ItemByKey(394)
        End If

        If theData Is Nothing Then
            theData = New SYMENIAGraphDataD()
        End If

        If (aSoil Is Nothing) OrElse (aSoil.Thermal Is Nothing) Then
            Return -1 'Failed, need to delete Graph
        End If

        Select Case GraphType
            Case THERMAL_GRAPH.EXPERIMENTAL

                If (aSoil.SoilData Is Nothing) OrElse
                    (aSoil.SoilData.theeSuction Is Nothing) OrElse
                    (aSoil.SoilData.theeThermal_Conductivity Is Nothing) Then
                    Return -1 'Failed, need to delete Graph
                End If

                ' result is not set in this branch, so the function returns 0 whatever the point
                ' count.
                x_values.AddRange(aSoil.SoilData.theeSuction)
                y_values.AddRange(aSoil.SoilData.theeThermal_Conductivity)

                Algorithms.Bubble_Sort_Ascending_ForDoubleList(x_values.Count, y_values, x_values)

                theTemplate.AddSeriesDefinition(GraphColorType.Thermal, GraphSymbolType.Thermal, SYMENIAGraphTemplate.SERIES_DISPLAY_TYPE.POINTS, SYMENIAGraphTemplate.SERIES_COLOR_SOURCE.CONTOUR_COLOR)
                theTemplate.AddSeriesLabel("Experimental", SYMENIAGraphTemplate.SERIES_LABEL_LOCATION.HEAD, True)
                theData.AddASeries(x_values, y_values)

            Case THERMAL_GRAPH.JOHANSEN_PTF

                If (Not VolumeMassCalculator.VolumeMessCalcValidated(aSoil)) Then
                    Return -1 'Failed, need to delete Graph
                End If

                ' The Johansen parameters come from Find_Param. A False result aborts before any
                ' series is added to the template or data.
                If GeneralCode.Find_Param(aSoil.Thermal.Johansen_Fit_Type, aSoil, -1, False, inp1, inp2, inp3, inp4) = False Then
                    Return -1
                End If

                ' Passing the property ByRef makes VB copy the predicted value back into
                ' Quartz_Content after the call. If the prediction fails, the old value is written
                ' back unchanged.
                Call Predict_Quartz(aSoil.Thermal.Quartz_Content, aSoil)
                Call ThermalHelper.Calc_Thermal(dLambdaSat, dLambdaS, dLambdaDry, aSoil)
                result = Digi_Thermal(inp1, inp2, inp3, inp4, x_values, y_values, aSoil)

                theTemplate.AddSeriesDefinition(GraphColorType.Thermal, GraphSymbolType.Thermal, SYMENIAGraphTemplate.SERIES_DISPLAY_TYPE.LINE, SYMENIAGraphTemplate.SERIES_COLOR_SOURCE.CONTOUR_COLOR)
                theTemplate.AddSeriesLabel("Johansen PTF", SYMENIAGraphTemplate.SERIES_LABEL_LOCATION.HEAD, True)
                theData.AddASeries(x_values, y_values)
            Case THERMAL_GRAPH.MODIFIED_PELTATRA_FIT

                ' Only dLambdaSat is used from this call. fMinTherm is never assigned, so it stays
                ' 0 and the fit curve becomes genu_1 × dLambdaSat.
                Call Calc_Thermal(dLambdaSat, dLambdaS, dLambdaDry, aSoil)

                If (Not Validator.IsValidDouble(aSoil.Thermal.at)) OrElse
                    (Not Validator.IsValidDouble(aSoil.Thermal.nt)) OrElse
                    (Not Validator.IsValidDouble(aSoil.Thermal.mt)) Then
                    Return -1
                End If

                ' at, nt and mt become genu_1's a, N and m, and all three must pass IsValidDouble
                ' first.
                inp1 = aSoil.Thermal.at
                inp2 = aSoil.Thermal.nt
                inp3 = aSoil.Thermal.mt
                result = Digi_Thermal_Fit(dLambdaSat, fMinTherm, inp1, inp2, inp3, x_values, y_values, aSoil)

                theTemplate.AddSeriesDefinition(GraphColorType.Thermal, GraphSymbolType.Thermal, SYMENIAGraphTemplate.SERIES_DISPLAY_TYPE.LINE, SYMENIAGraphTemplate.SERIES_COLOR_SOURCE.CONTOUR_COLOR)
                theTemplate.AddSeriesLabel("Modified Peltatra Fit", SYMENIAGraphTemplate.SERIES_LABEL_LOCATION.HEAD, True)
                theData.AddASeries(x_values, y_values)
        End Select

        ' Any GraphType not listed falls through with result still 0 and no series added.
        Return result
    End Function

#Region "Thermal Plot"
    ''' <summary>
    ''' Selects which Select Case branch in Digi_Thermal_Total builds the series.
    ''' </summary>
    Public Enum THERMAL_GRAPH
        EXPERIMENTAL
        JOHANSEN_PTF
        MODIFIED_PELTATRA_FIT
    End Enum
#End Region

    ''' <summary>
    ''' Returns the negative of genu_1's partial derivative with respect to m, which is
    ''' Y·ln(temp)/temp^m. The end suction hd is 1e6, scaled by 20.885 for imperial as in genu_1.
    ''' </summary>
    Public Shared Function pm_1(ByVal ms As Double, ByVal a As Double, ByVal N As Double, ByVal m As Double, ByVal hr As Double, Optional ByVal unitType As GeneralDEF.UNIT_TYPE = GeneralDEF.UNIT_TYPE.METRIC) As Double
        Dim del_pm_1 As Double
        Dim denom As Double
        Dim term1 As Double
        Dim temp As Double
        Dim hd As Double

        hd = 1000000#

        If unitType = GeneralDEF.UNIT_TYPE.IMPERIAL Then
            hd = hd * 20.885000228881836
        End If

        ' term1 is minus genu_1's Y factor, the log-scaled fall from 1 at zero suction to 0 at hd.
        term1 = -(1 - Log(1 + ms / hr) / Log(1 + hd / hr))
        temp = Log(2.71828182846 + (ms / a) ^ N)
        denom = temp ^ m
        del_pm_1 = term1 / denom * Log(temp)

        Return -del_pm_1
    End Function
    ''' <summary>
    ''' Returns the negative of genu_1's partial derivative with respect to N. That derivative
    ''' carries ln(ms/a), so ms must be positive.
    ''' </summary>
    Public Shared Function pn_1(ByVal ms As Double, ByVal a As Double, ByVal N As Double, ByVal m As Double, ByVal hr As Double, Optional ByVal unitType As GeneralDEF.UNIT_TYPE = GeneralDEF.UNIT_TYPE.METRIC) As Double
        Dim del_pn_1 As Double
        Dim jm As Double
        Dim term1 As Double
        Dim denom As Double
        Dim temp As Double
        Dim hd As Double

        hd = 1000000

        If unitType = GeneralDEF.UNIT_TYPE.IMPERIAL Then
            hd = hd * 20.885000228881836
        End If

        del_pn_1 = 0
        ' Suction of zero or below returns 0, which avoids the logarithm of a non-positive ratio.
        If ms > 0 Then
            term1 = -(1 - Log(1 + ms / hr) / Log(1 + hd / hr))
            temp = Log(2.71828182846 + (ms / a) ^ N)
            denom = temp ^ m
            jm = ((ms / a) ^ N) * (Log(ms / a))
            del_pn_1 = term1 / denom * m * jm / ((2.71828182846 + (ms / a) ^ N) * (Log(2.71828182846 + (ms / a) ^ N)))
            Return -del_pn_1
        End If

        Return 0.0#
    End Function
    ''' <summary>
    ''' Returns the negative of genu_1's partial derivative with respect to a. Here term1 is +Y,
    ''' because differentiating (ms/a)^N by a brings in −N/a.
    ''' </summary>
    Public Shared Function pa_1(ByVal ms As Double, ByVal a As Double, ByVal N As Double, ByVal m As Double, ByVal hr As Double, Optional ByVal unitType As GeneralDEF.UNIT_TYPE = GeneralDEF.UNIT_TYPE.METRIC) As Double
        Dim term1 As Double
        Dim denom As Double
        Dim temp As Double
        Dim jm As Double
        Dim del_pa_1 As Double
        Dim hd As Double

        hd = 1000000

        If unitType = GeneralDEF.UNIT_TYPE.IMPERIAL Then
            hd = hd * 20.885000228881836
        End If

        term1 = (1 - Log(1 + ms / hr) / Log(1 + hd / hr))
        temp = Log(2.71828182846 + (ms / a) ^ N)
        denom = temp ^ m
        jm = ((ms / a) ^ N) * (N)
        del_pa_1 = term1 / denom * m * jm / ((a) * ((2.71828182846 + (ms / a) ^ N) * (Log(2.71828182846 + (ms / a) ^ N))))

        Return -del_pa_1
    End Function
    ''' <summary>
    ''' Product of two factors. X = ln(e + (ms/a)^N)^−m equals 1 at zero suction, and Y falls from 1
    ''' at zero suction to 0 at hd. For example, ms = hr = 3000, a = 100, N = 2 and m = 1 give X ≈
    ''' 0.147, Y ≈ 0.881 and a result of about 0.129.
    ''' </summary>
    Public Shared Function genu_1(ByVal ms As Double, ByVal a As Double, ByVal N As Double, ByVal m As Double, ByVal hr As Double, Optional ByVal unitType As GeneralDEF.UNIT_TYPE = GeneralDEF.UNIT_TYPE.METRIC) As Double
        Dim X As Double
        Dim Y As Double

        Dim hd As Double

        hd = 1000000

        If unitType = GeneralDEF.UNIT_TYPE.IMPERIAL Then
            hd = hd * 20.885000228881836
        End If

        ' When a is not positive, X stays 0, so for positive m the result is 0.
        If a > 0 Then X = 1.0 / Log(2.71828182846 + (ms / a) ^ N)


        X = X ^ m

        ' When hr is not positive, Y stays 0 and the whole result is 0.
        If hr > 0 Then Y = 1 - Log(1 + ms / hr) / Log(1 + hd / hr)


        Return X * Y
    End Function

End Class
End Namespace
