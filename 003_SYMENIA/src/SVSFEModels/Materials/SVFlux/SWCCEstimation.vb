Imports SYMENIA.SYMENIAUtilities.Algorithms
Imports SYMENIA.SYMENIAUtilities.Validator
Imports SYMENIA.RenleLor5

Namespace SVSFEModels.Materials.SVFlux

    <Serializable>
    Public Class SWCCEstimation

        ''' <summary>
        ''' Enumerates the soil water characteristic curve estimation
        ''' </summary>
        ''' <remarks>Moved to SWCCEstimation.SWCC_ESTIMATION, since linq to XML cannot serialize a standalone enum type</remarks>
        <Serializable>
        Public Enum SWCC_ESTIMATION
            'master list: "SWCCEstimation.SWCC_ESTIMATION"
            'NOTE: changing these constants require some changes as well
            'to the Get...ByName() Methods below...

            ' Use numbers 0-9 for input methods without grain-size parameters
            PELTATRA_AND_WILSON_PTF = 0
            GUPTA_AND_LARSON_PTF = 1
            ARYA_AND_PARIS_PTF = 2
            SCHEINOST_PTF = 3
            RAWLS_PTF = 4
            VEREECKEN_PTF = 5
            TYLER_PTF = 6
            AUBERTIN_PTF = 7
            EXPERIMENTAL = 8
            USER_INPUT = 9
            DATA_MINING = 10
            LIBRARY = 11

            ' Use numbers 21+ for sample soil input methods
            ZAPATA = 21
            TORRES = 22
            TOUCHET = 23
            COLUMBIA = 24
            YOLO = 25
            GUELPH = 26
            GUELPH_WETTING = 27
            SUPERSITION = 28
        End Enum
        ''' <summary>
        ''' Gets the swcc estimation enumerator from the string.  The SWCCEstimation 
        ''' names should be consistent with the names in the file 
        ''' "SWCCRegressParameters.xml" along with the swccmethod.name
        ''' </summary>
        ''' <param name="swccMethodString">String name of the swcc estimation</param>
        ''' <returns>Returns the swcc estimation enumerator 
        ''' (Note some of these names do not exist in SV7, but are here for SV5 backward capability)</returns>
        Public Shared ReadOnly Property GetSWCCEstimation(ByVal swccMethodString As String) As SWCC_ESTIMATION
            Get
                ' Unknown strings fall back to PELTATRA_AND_WILSON_PTF, while
                ' GetSWCCEstimationName falls back to "Laboratory data". Each string must match
                ' its counterpart exactly for names to round-trip.
                Select Case swccMethodString
                    Case "Peltatra and Wilson" : Return SWCC_ESTIMATION.PELTATRA_AND_WILSON_PTF
                    Case "Gupta and Larson" : Return SWCC_ESTIMATION.GUPTA_AND_LARSON_PTF
                    Case "Arya and Paris" : Return SWCC_ESTIMATION.ARYA_AND_PARIS_PTF
                    Case "Scheinost" : Return SWCC_ESTIMATION.SCHEINOST_PTF
                    Case "Rawls" : Return SWCC_ESTIMATION.RAWLS_PTF
                    Case "Vereecken" : Return SWCC_ESTIMATION.VEREECKEN_PTF
                    Case "Tyler and Wheatcraft" : Return SWCC_ESTIMATION.TYLER_PTF
                    Case "Aubertin" : Return SWCC_ESTIMATION.AUBERTIN_PTF
                    Case "Laboratory data" : Return SWCC_ESTIMATION.EXPERIMENTAL
                    Case "User Input" : Return SWCC_ESTIMATION.USER_INPUT
                    Case "Data Mining" : Return SWCC_ESTIMATION.DATA_MINING

                    Case "Zapata" : Return SWCC_ESTIMATION.ZAPATA
                    Case "Torres" : Return SWCC_ESTIMATION.TORRES
                    Case "Touchet silt (GE3)" : Return SWCC_ESTIMATION.TOUCHET
                    Case "Columbia sandy silt" : Return SWCC_ESTIMATION.COLUMBIA
                    Case "Yolo light clay" : Return SWCC_ESTIMATION.YOLO
                    Case "Guelph silt drying" : Return SWCC_ESTIMATION.GUELPH
                    Case "Guelph silt wetting" : Return SWCC_ESTIMATION.GUELPH_WETTING
                    Case "Supersition sand" : Return SWCC_ESTIMATION.SUPERSITION

                    Case Else : Return SWCC_ESTIMATION.PELTATRA_AND_WILSON_PTF
                End Select
            End Get
        End Property
        ''' <summary>
        ''' Gets the swcc estimation name from the SWCC_ESTIMATION 
        ''' </summary>
        ''' <param name="indexEstimation"></param>
        ''' <remarks>Note the names should be consistent with the names in the file 
        ''' "SWCCRegressParameters.xml" along with the swccmethod.name</remarks>
        Public Shared ReadOnly Property GetSWCCEstimationName(ByVal indexEstimation As SWCC_ESTIMATION) As String
            Get
                Select Case indexEstimation

                    Case SWCC_ESTIMATION.PELTATRA_AND_WILSON_PTF : Return "Peltatra and Wilson"
                    Case SWCC_ESTIMATION.GUPTA_AND_LARSON_PTF : Return "Gupta and Larson"
                    Case SWCC_ESTIMATION.ARYA_AND_PARIS_PTF : Return "Arya and Paris"
                    Case SWCC_ESTIMATION.SCHEINOST_PTF : Return "Scheinost"
                    Case SWCC_ESTIMATION.RAWLS_PTF : Return "Rawls"
                    Case SWCC_ESTIMATION.VEREECKEN_PTF : Return "Vereecken"
                    Case SWCC_ESTIMATION.TYLER_PTF : Return "Tyler and Wheatcraft"
                    Case SWCC_ESTIMATION.AUBERTIN_PTF : Return "Aubertin"
                    Case SWCC_ESTIMATION.EXPERIMENTAL : Return "Laboratory data"
                    Case SWCC_ESTIMATION.USER_INPUT : Return "User Input"
                    Case SWCC_ESTIMATION.DATA_MINING : Return "Data Mining"

                    Case SWCC_ESTIMATION.ZAPATA : Return "Zapata"
                    Case SWCC_ESTIMATION.TORRES : Return "Torres"
                    Case SWCC_ESTIMATION.TOUCHET : Return "Touchet silt (GE3)"
                    Case SWCC_ESTIMATION.COLUMBIA : Return "Columbia sandy silt"
                    Case SWCC_ESTIMATION.YOLO : Return "Yolo light clay"
                    Case SWCC_ESTIMATION.GUELPH : Return "Guelph silt drying"
                    Case SWCC_ESTIMATION.GUELPH_WETTING : Return "Guelph silt wetting"
                    Case SWCC_ESTIMATION.SUPERSITION : Return "Supersition sand"

                    Case Else : Return "Laboratory data"
                End Select
            End Get
        End Property

        Public Shared Function GetEstimationCategory(ByVal estimation As SWCC_ESTIMATION) As String
            ' ZAPATA and TORRES count as "Estimation" although they are numbered with the sample
            ' soils. Values not listed give "".
            Select Case estimation
                Case SWCC_ESTIMATION.PELTATRA_AND_WILSON_PTF,
                     SWCC_ESTIMATION.GUPTA_AND_LARSON_PTF,
                    SWCC_ESTIMATION.ARYA_AND_PARIS_PTF,
                    SWCC_ESTIMATION.SCHEINOST_PTF,
                    SWCC_ESTIMATION.RAWLS_PTF,
                    SWCC_ESTIMATION.VEREECKEN_PTF,
                    SWCC_ESTIMATION.TYLER_PTF,
                    SWCC_ESTIMATION.AUBERTIN_PTF,
                    SWCC_ESTIMATION.ZAPATA,
                    SWCC_ESTIMATION.TORRES : Return "Estimation"
                Case SWCC_ESTIMATION.DATA_MINING : Return "Database"
                Case SWCC_ESTIMATION.TOUCHET,
                    SWCC_ESTIMATION.COLUMBIA,
                    SWCC_ESTIMATION.YOLO,
                    SWCC_ESTIMATION.GUELPH,
                    SWCC_ESTIMATION.GUELPH_WETTING,
                    SWCC_ESTIMATION.SUPERSITION : Return "Sample Soil"
                Case SWCC_ESTIMATION.USER_INPUT : Return "Manual Parameter Entry"
                Case SWCC_ESTIMATION.EXPERIMENTAL : Return "Data"
                Case Else
                    Return ""
            End Select
        End Function
        ''' <summary>
        ''' Given the SWCC method, get the current estimation 
        ''' </summary>
        ''' <param name="aSoil"></param>
        Public Shared Function GetCurrentEstimationSource(aSoil As OneSoil) As SWCCEstimation.SWCC_ESTIMATION
            ' When the parameter object of the selected method is Nothing, or the method is not
            ' listed, the result is EXPERIMENTAL.
            Select Case aSoil.SoilSettings_SVFlux.swccMethod
                Case SWCC.SWCC_METHOD.BrooksAndCorey
                    If Not aSoil.SeepSoilBC Is Nothing Then
                        Return aSoil.SeepSoilBC.Source
                    End If
                Case SWCC.SWCC_METHOD.PeltatraBimodal
                    If Not aSoil.SeepSoilFB Is Nothing Then
                        Return aSoil.SeepSoilFB.Source
                    End If
                Case SWCC.SWCC_METHOD.PeltatraAndXing
                    If Not aSoil.SeepSoilFX Is Nothing Then
                        Return aSoil.SeepSoilFX.Source
                    End If
                Case SWCC.SWCC_METHOD.GitiranaAndPeltatra
                    If Not aSoil.SeepSoilGF Is Nothing Then
                        Return aSoil.SeepSoilGF.Source
                    End If
                Case SWCC.SWCC_METHOD.vanGenuchten
                    If Not aSoil.SeepSoilVG Is Nothing Then
                        Return aSoil.SeepSoilVG.Source
                    End If
                Case SWCC.SWCC_METHOD.Burdine
                    If Not aSoil.SeepSoilB Is Nothing Then
                        Return aSoil.SeepSoilB.Source
                    End If
                Case SWCC.SWCC_METHOD.Gardner
                    If Not aSoil.SeepSoilG Is Nothing Then
                        Return aSoil.SeepSoilG.Source
                    End If
                Case SWCC.SWCC_METHOD.vanGenuchtenAndMualem
                    If Not aSoil.SeepSoilVGM Is Nothing Then
                        Return aSoil.SeepSoilVGM.Source
                    End If
                Case SWCC.SWCC_METHOD.Peltatra2PointMethod
                    If Not aSoil.SeepSoilF2PM Is Nothing Then
                        Return aSoil.SeepSoilF2PM.Source
                    End If
                Case SWCC.SWCC_METHOD.LaboratoryData
                    Return SWCC_ESTIMATION.EXPERIMENTAL
            End Select
            Return SWCC_ESTIMATION.EXPERIMENTAL
        End Function


        ''' <summary>
        ''' Splits the grain-size curve into geometric slices from sGs up to 100. Each slice becomes
        ''' one Peltatra-Xing curve weighted by the water it holds, and the curves are summed over
        ''' the graph's suction range. The lists arrive ByVal, so the caller must pass existing
        ''' lists: a list created further down for Nothing never reaches the caller. Returns the
        ''' number of digitized points; nPoints is not written.
        ''' </summary>
        Public Shared Function Predict_SWCC(ByVal nsource As SWCC_ESTIMATION_FW.FW_PTF_SOURCE,
                                            ByVal a As Double, ByVal N As Double, ByVal m As Double,
                                            ByVal hbi As Double, ByVal ibi As Double, ByVal jbi As Double,
                                            ByVal sbi As Double, ByVal hr As Double, ByVal sGs As Double,
                                            ByVal Gs As Double, ByVal pd As Double,
                                            ByVal pt As Double, ByVal S As Double,
                                            ByVal vr As Double, ByVal vwc As Double,
                                            ByVal VoidFactor As Double, ByRef nPoints As Integer,
                                            ByVal xary As List(Of Double),
                                            ByVal yary As List(Of Double),
                                            ByVal unitType As GeneralDEF.UNIT_TYPE) As Integer
            Dim mpscm(5000) As Double
            Dim mvwcm(5000) As Double
            Dim mewcm(5000) As Double
            Dim aev(5000) As Double
            Dim ProvideTotalWeight As Double = pt * 9.81F / 1000.0
            Dim alpha_v As Double = vr / (vr + 1)


            Dim b, c As Double
            Dim g, f, d, q As Double
            Dim e As Double
            Dim f0 As Double
            Dim j As Integer
            Dim previousj As Integer
            Dim temperature As Double
            Dim tension As Double
            Dim ewc As Double
            Dim SWCC_H As Double
            Dim di As Double
            Dim incremental_dry_density, previous_trial_swcc, increment_swcc As Double
            Dim pre_ewc, rw As Double
            Dim qi, Dw As Double

            previousj = 0
            ewc = 0
            incremental_dry_density = 0.0
            q = 0.0
            f = 1
            di = 3000

            b = sGs
            ' Slice bounds grow geometrically: c is b times e^0.1 (about 1.105) and e is their
            ' arithmetic midpoint. For example, b = 1 gives c = 1.105 and e = 1.053. The 0.1F
            ' literal is a Single, so the step uses the Single value of 0.1 widened to Double.
            c = Math.Exp(Math.Log(b) + 0.1F)
            e = (b + c) / 2

            ' sGs must be positive. The slice count is about ln(100/sGs)/0.1; for example, sGs =
            ' 0.001 gives about 116 slices. Every slice writes one entry into each of the
            ' 5001-entry arrays above. With sGs above about 90.48 the first c already exceeds 100,
            ' no slice is added and every digitized value is 0.
            While c <= 100.0
                If nsource = SWCC_ESTIMATION_FW.FW_PTF_SOURCE.Unimodal Then
                    g = GeneralCode.genu_g(b, a, N, m, hr, sGs)
                    If (g < 0.0) Then g = 0.0
                    f0 = GeneralCode.genu_g(c, a, N, m, hr, sGs)
                Else
                    g = GeneralCode.genu_bi(b, sbi, a, N, m, hbi, ibi, jbi, hr, sGs)
                    If (g < 0.0) Then g = 0.0
                    f0 = GeneralCode.genu_bi(c, sbi, a, N, m, hbi, ibi, jbi, hr, sGs)
                End If
                If (f0 < 0.0) Then f0 = 0.0
                ' d converts the change in the grain-size curve between b and c into a water
                ' share, scaled by pt over Gs times the water density for unitType. Both curve
                ' values are clipped at 0 first.
                d = (f0 - g) * pt / (Gs * GeneralDEF.UNITS.GetDEFWaterDensity(unitType))
                SWCC_H = e / 1000.0
                pre_ewc = e / 1000.0
                ' qi becomes VoidFactor / (1 - VoidFactor); for example, 0.4 gives 0.667.
                ' VoidFactor must stay below 1, because at 1 the division gives Infinity.
                qi = VoidFactor / 1.0 ' volumetric strain based on void ratio
                qi = qi / (1.0 - qi) ' porosity
                'volume of water in voids
                Dw = d * qi
                q += Dw
                ' q is the running water total and is capped at the soil's vwc. Once the cap is
                ' reached, increment_swcc is 0 and the remaining slices carry no weight in the
                ' sum.
                If q > vwc Then q = vwc
                tension = GeneralCode.Surface_Tension(temperature) 'For tensions in N/m
                rw = (e / 3.0) 'radius of voids
                ' f is fixed at 1, so this is q itself. previous_trial_swcc starts at the Double
                ' default of 0, so the first increment is the whole first q.
                incremental_dry_density = (q / f)
                increment_swcc = (incremental_dry_density - previous_trial_swcc)
                'If soil started already wet, calculate the slice volume of voids filled
                previous_trial_swcc = incremental_dry_density
                mvwcm(j) = increment_swcc
                aev(j) = (2.0 * tension) / (rw / 1000)
                ' Per-slice n for the Peltatra-Xing sum, taken from the slice mid-size e. For e =
                ' 10 the inner term 10^-(log10(e)-1) is 1, (1/50)^30 is nearly 0, the Log gives 1
                ' and n = 20. For e = 0.01 the term is 1000, (1000/50)^30 = 20^30, the Log is
                ' about 89.9 and n is about 1.21. n therefore stays between 1 and 20 and falls as
                ' e shrinks. The trailing ^1 leaves the value unchanged.
                mewcm(j) = 1 + 19 * (1 / Math.Log(Math.Exp(1) + Math.Pow(Math.Pow(10, -(Math.Log10(e) - 1)) / 50, 30))) ^ 1
                ' Per-slice m, built the same way with 100 and a power of 10. e = 10 gives 0.5 +
                ' 1.5 = 2.0. e = 0.01 gives 1/ln(e + 10^10), about 0.043, so m is about 0.565. m
                ' stays between 0.5 and 2.0.
                mpscm(j) = 0.5 + 1.5 * (1 / Math.Log(Math.Exp(1) + Math.Pow(Math.Pow(10, -(Math.Log10(e) - 1)) / 100, 10))) ^ 1
                j += 1
                ' After the slice ending exactly at 100 has been processed the loop stops. The
                ' last slice is usually narrower than the others.
                If c = 100.0 Then Exit While
                b = c
                c = Math.Exp(Math.Log(b) + 0.1F)
                e = (b + c) / 2
                ' The midpoint e of the last slice is computed before this clamp, so it uses the
                ' unclamped c, while the curve is evaluated at c = 100.
                If c > 100.0 Then c = 100.0
            End While
            ' The slice arrays are passed as per-slice Peltatra-Xing parameters: aev as a, mewcm
            ' as n and mpscm as m. mvwcm is the weight of each slice and di (3000) is hr. Only the
            ' first j entries are read.
            Predict_SWCC = Digi_mSWCC(j, aev, mewcm, mpscm, di, mvwcm, nPoints, xary, yary, unitType)
            ' The factor passed is vwc / (S * vr / Gs). For vwc 0.3, S 1, vr 0.8 and Gs 2.7 that
            ' is about 1.01. Digi_SWCC_ESTIMATION passes the unit weight as S.
            GeneralCode.Normalize(yary, (vwc / (S * vr / Gs)))
            Return Predict_SWCC
        End Function
        ''' <summary>
        ''' Sums nSlice Peltatra-Xing curves, each scaled by its thetasat entry, at every suction of
        ''' the graph grid. The four arrays must hold at least nSlice entries; with nSlice 0 every
        ''' value is 0. Returns 0 with both lists empty when the graph range cannot be read.
        ''' </summary>
        Public Shared Function Digi_mSWCC(ByVal nSlice As Integer,
                                             ByVal a_param() As Double, ByVal n_param() As Double, ByVal m_param() As Double,
                                              ByVal hr_param As Double, ByVal thetasat() As Double, ByVal nPoints As Integer,
                                              ByRef xary As List(Of Double), ByRef yary As List(Of Double), ByVal unitType As GeneralDEF.UNIT_TYPE) As Integer
            Dim suction_max, suction_min As Double
            Dim suction, increment As Double
            Dim i As Integer
            Dim num_values As Integer
            Dim total_swcc As Double
            Dim swccValue As Double
            Dim is_log As Boolean
            Dim numIntervals As Integer
            If xary Is Nothing Then
                xary = New List(Of Double)
            Else
                xary.Clear()
            End If
            If yary Is Nothing Then
                yary = New List(Of Double)
            Else
                yary.Clear()
            End If

            If Not SV5_Graph_Properties.Get_SuctionMinMax(unitType, suction_min, suction_max, is_log, numIntervals) Then
                Digi_mSWCC = 0
                Exit Function
            End If
            If is_log Then
                ' Log spacing needs suction_min above 0. For example, 0.1 to 1,000,000 with 70
                ' intervals gives a step of ln(10^7) / 70, about 0.230, a factor of about 1.26 per
                ' point.
                increment = (Math.Log(suction_max) - Math.Log(suction_min)) / numIntervals
            Else
                increment = (suction_max - suction_min) / numIntervals
            End If
            'initialize suction
            suction = suction_min
            num_values = 0
            While suction <= suction_max
                total_swcc = 0.0
                For i = 0 To nSlice - 1
                    swccValue = GeneralCode.genu(suction, a_param(i), n_param(i), m_param(i), hr_param, suction_max, SWCC.SWCC_METHOD.PeltatraAndXing) * thetasat(i)
                    total_swcc = total_swcc + swccValue
                Next i
                xary.Add(suction)
                yary.Add(total_swcc)
                num_values = num_values + 1
                ' Stopping after the point at suction_max is added keeps that point exactly once.
                ' The clamp below turns an overshoot into a last point at exactly suction_max, so
                ' a run gives about numIntervals + 1 points.
                If suction = suction_max Then Exit While
                If is_log Then
                    suction = Math.Exp(Math.Log(suction) + increment)
                Else
                    suction = suction + increment
                End If
                If suction > suction_max Then suction = suction_max
            End While

            Digi_mSWCC = num_values
        End Function

        ''' <summary>
        ''' Digitizes the Soil Water Characteristic Curve of the given SWCC method
        ''' over the suction range of the graph.
        ''' </summary>
        Public Shared Function Digi_SWCC(ByVal Theta_S As Double, ByVal a As Double, ByVal N As Double,
                                         ByVal m As Double, ByVal hr As Double, ByVal theSWCCMethod As SWCC.SWCC_METHOD,
                                         ByRef xary As List(Of Double), ByRef yary As List(Of Double), ByVal unitType As GeneralDEF.UNIT_TYPE) As Integer
            Dim suction_max, suction_min As Double
            Dim suction, increment As Double
            Dim num_values As Integer
            Dim swccValue As Double
            Dim is_log As Boolean
            Dim numIntervals As Integer

            If xary Is Nothing Then
                xary = New List(Of Double)
            Else
                xary.Clear()
            End If
            If yary Is Nothing Then
                yary = New List(Of Double)
            Else
                yary.Clear()
            End If

            If Not SV5_Graph_Properties.Get_SuctionMinMax(unitType, suction_min, suction_max, is_log, numIntervals) Then
                Return 0
            End If
            If is_log Then
                increment = (Math.Log(suction_max) - Math.Log(suction_min)) / numIntervals
            Else
                increment = (suction_max - suction_min) / numIntervals
            End If
            'initialize suction
            suction = suction_min
            num_values = 0
            While suction <= suction_max
                swccValue = GeneralCode.genu(suction, a, N, m, hr, suction_max, theSWCCMethod) * Theta_S
                ' Negative values are clipped to 0 here; the slice sum in Digi_mSWCC keeps them.
                If swccValue < 0.0 Then swccValue = 0.0
                xary.Add(suction)
                yary.Add(swccValue)
                num_values = num_values + 1
                If suction = suction_max Then Exit While
                If is_log Then
                    suction = Math.Exp(Math.Log(suction) + increment)
                Else
                    suction = suction + increment
                End If
                If suction > suction_max Then suction = suction_max
            End While

            Return num_values
        End Function
        ''' <summary>
        ''' The water content in the soil data can either be gravity water content(GWC) or volumetric water content(VWC)
        ''' We will always convert the water content back to volumetric water content.
        ''' </summary>
        ''' <param name="aSoil"></param>
        ''' <param name="xary"></param>
        ''' <param name="yary"></param>
        Public Shared Function Get_SWCC_Experimental(ByVal aSoil As OneSoil, ByRef xary As List(Of Double), ByRef yary As List(Of Double)) As Integer
            ' Any missing input or exception returns 0, and an exception also shows a message box.
            ' A missing SeepSWCCEstimationGeneral is read as VWC. In the GWC branch the converted
            ' values are appended to yary as passed in, so the caller must pass an empty, non-null
            ' list.
            Try
                If aSoil Is Nothing Then
                    Return 0
                End If
                If aSoil.SoilData Is Nothing Then
                    Return 0
                End If
                If aSoil.SoilData.VoledUserSuction Is Nothing OrElse aSoil.SoilData.VoledWater_Content Is Nothing Then
                    Return 0
                End If
                xary = New List(Of Double)(aSoil.SoilData.VoledUserSuction)
                If aSoil.SeepSWCCEstimationGeneral Is Nothing OrElse aSoil.SeepSWCCEstimationGeneral.WaterContent_Type = SWCCEstimation.WATER_CONTENT_TYPE.VWC Then
                    yary = New List(Of Double)(aSoil.SoilData.VoledWater_Content)
                ElseIf aSoil.SeepSWCCEstimationGeneral.WaterContent_Type = SWCCEstimation.WATER_CONTENT_TYPE.GWC Then
                    If aSoil.SoilSettings_General Is Nothing Then
                        Return 0
                    End If
                    For Each gwc As Double In aSoil.SoilData.GravWater_Content
                        yary.Add(GeneralCode.GWCConvert2VWC(gwc, aSoil.SoilSettings_General.SpecificGravity, aSoil.SoilSettings_General.VoidRatio))
                    Next
                End If
                ' A count mismatch returns 0 but leaves both lists filled, so callers must go by
                ' the return value.
                If xary.Count = yary.Count Then
                    Return xary.Count
                Else
                    Return 0
                End If
            Catch ex As Exception
                MessageBox.Show(ex.ToString, "SWCC Estimation", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Return 0
            End Try
        End Function

        ''' <summary>
        ''' Arya-Paris style digitizing driven by the fitted grain-size curve on a grid from sGs to
        ''' 100. The lists are appended to, not cleared, so they must exist and normally start
        ''' empty. Returns the number of points kept, which matches the list length only when the
        ''' lists started empty.
        ''' </summary>
        Public Shared Function Digi_SWCCArya(ByVal nPoints As Integer, ByVal Alpha As Double,
                                             ByVal a As Double, ByVal N As Double, ByVal m As Double,
                                             ByVal hr As Double, ByVal sGs As Double,
                                             ByVal evoid As Double, ByVal pd As Double,
                                             ByVal Gs As Double, ByVal Saturation As Double,
                                             ByRef x_values As List(Of Double), ByRef y_values As List(Of Double),
                                             ByVal unitType As GeneralDEF.UNIT_TYPE) As Integer
            Dim suction_max, suction_min As Double
            Dim pre_h As Double
            Dim is_log As Boolean
            Dim numIntervals As Integer
            Dim sngTension As Double = GeneralCode.Surface_Tension(25)
            Dim suction As Double
            Dim J As Integer
            Dim increment As Double
            Dim swccValue As Double
            Dim xhp As Double
            Dim previous_swcc As Double
            Dim h As Double
            Dim num_points As Integer
            Dim dzzz As Double
            Dim increment_swcc As Double
            Dim d_param As Double
            Dim dinc As Double
            Dim vwc As Double = 0.0

            Call SV5_Graph_Properties.Get_GraphMinMax(suction_min, suction_max, is_log, numIntervals)
            ' Only is_log and numIntervals come from the graph settings. The range always runs
            ' from sGs, rounded to Single, up to 100. The step is computed from sGs before the
            ' 0.0005 floor below, so the floor moves the start but not the step.
            suction_max = 100.0
            suction_min = CSng(sGs)
            If is_log Then
                increment = (Math.Log(suction_max) - Math.Log(suction_min)) / numIntervals
            Else
                increment = (suction_max - suction_min) / numIntervals
            End If
            suction = suction_min
            If suction < 0.0005 Then suction = 0.0005
            J = 0
            num_points = 0
            previous_swcc = 0.0
            vwc = 0.0

            If unitType = GeneralDEF.UNIT_TYPE.IMPERIAL Then
                ' Multiplying by 16.0185 turns lb/ft^3 into kg/m^3, so the dry density used below
                ' is always metric.
                pd *= 16.01849937438965
            End If

            While suction <= suction_max
                swccValue = GeneralCode.genu_g(suction, a, N, m, hr, sGs)
                If swccValue < 0.0 Then swccValue = 0.0
                ' The first grid point only starts the loop. pre_h is still 0 at the second point,
                ' so that point's mid-size is half its suction, divided by 10.
                If J > 0 Then
                    'm at throat center from D - d
                    xhp = (suction + pre_h) / 2.0 / 10.0
                    dzzz = Math.Log10(xhp)
                    increment_swcc = swccValue - previous_swcc
                    ' With 12.56636 as 4 pi, this is the increment over Gs times the volume (4/3)
                    ' pi r^3 of a sphere of radius xhp, which gives a particle count for the step.
                    d_param = (3.0 * increment_swcc / (12.56636 * Gs * xhp ^ 3.0))
                    ' Running water share. Each increment is divided by Gs, then multiplied by
                    ' evoid and Saturation, evaluated left to right.
                    dinc = (increment_swcc / Gs * evoid * Saturation)
                    vwc += dinc
                    Dim dw As Double = (vwc * pd) / 1000.0
                    Dim Cdf As Double = (2.0 * evoid / 3.0) ^ 0.5
                    ' Only a positive count makes a point. pre_h and previous_swcc advance only
                    ' here, so a zero or negative increment is carried into the next grid step
                    ' instead of being dropped.
                    If d_param > 0 Then
                        ' Pore radius from particle radius: r = R * sqrt(2 * evoid * n^(1-Alpha) /
                        ' 3). With Alpha = 1 the count drops out and r = R * sqrt(2e/3); for
                        ' example, evoid 0.6 gives r = 0.632 R.
                        Dim aev As Double = xhp * (2.0 * evoid * d_param ^ (1 - Alpha) / 3.0) ^ 0.5
                        Dim Cw As Double = 0.146939 / aev
                        ' Suction is inversely proportional to aev and is then scaled by 9.81/100.
                        ' Points at or below 0.01 are not kept.
                        h = (9.81 * Cw) / 100 'values leading to zero gave an INFINITY error
                        If h > 0.01 Then
                            x_values.Add(h)
                            ' The stored y is dw * (1 + evoid) / Gs, with dw = vwc * pd / 1000.
                            ' For example, vwc 0.2, pd 1600, evoid 0.6 and Gs 2.65 give 0.32 * 1.6
                            ' / 2.65, about 0.193.
                            y_values.Add(dw * (1 + evoid) / Gs)
                            num_points = num_points + 1
                        End If
                        pre_h = suction
                        previous_swcc = swccValue
                    End If
                End If
                J = J + 1
                If suction = suction_max Then Exit While
                If is_log Then
                    suction = Math.Exp(Math.Log(suction) + increment)
                Else
                    suction = suction + increment
                End If
                If suction > suction_max Then suction = suction_max
            End While

            If unitType = GeneralDEF.UNIT_TYPE.IMPERIAL Then
                ' For imperial units only the x axis is scaled by 20.885; y is left as computed.
                GeneralCode.DataUnitConvert(x_values, 20.885F)
            End If
            ' Suction is not produced in increasing order, so the lists are sorted by x and each y
            ' stays paired with its x.
            QuickSortIncreasing_ForDoubleList(x_values, y_values, 0, x_values.Count - 1)
            Return num_points
        End Function

        ''' <summary>
        ''' Digitizes the Soil Water Characteristic Curve for the Aubertin. et. al. 
        ''' prediction equation.
        ''' </summary>
        ''' <param name="intSoilType">Integer that holds the type of soil:  1 = 
        ''' granular material, 2 = plastic material</param>
        ''' <param name="h0">Suction (m) corresponding to the absence of moisture 
        ''' (in meters of water), it is also known as the residual suction.  Most natural 
        ''' materials have a water content that is equal to zero when the suction rises to 
        ''' 6 to 7 m of water (about 10^7 cm of water according to Peltatra.  We choose
        ''' the value of ho equal to 10^7 cm of water.</param>
        ''' <param name="hn">Very low suction (m) that corresponds to the capillary effects 
        ''' within large voids.  A value of 5 to 10 mm water is recommended for most 
        ''' soils.)</param>
        ''' <param name="ac">Air entry value for sand (m); this value decreases with an
        ''' increase in the effective correlation length characterizing the grain size 
        ''' distribution (L). </param>
        ''' <param name="Cu">Uniformity coefficient for the soil grain-size distribution; 
        ''' determined from D10 AND D60: Cu = D60 / D10.</param>
        ''' <param name="hco">Height of the ascension of water in the pores due to hte 
        ''' pore-size distribution effects as determined by capillarity (m).</param>
        ''' <param name="m">Variable related to the width of the volume-size 
        ''' distribution function causing the height of capillary rise in the 
        ''' soil.</param>
        ''' <param name="hr">Equivalent head associated with the residual degree of 
        ''' saturation in the sample (m).</param>
        ''' <param name="sngPorosity">Porosity of the soil.</param>
        ''' <param name="sngDryDensity">Dry density of the soil.</param>
        ''' <param name="xary">List of x-values to graph</param>
        ''' <param name="yary">List of y-values to graph</param>
        ''' <param name="unitType">Type of units to use as x-axis on graph</param>
        ''' <returns>The number of points to graph.</returns>
        Public Shared Function Digi_SWCC_Aubertin(ByVal intSoilType As Integer,
                                                  ByVal h0 As Double, ByVal hn As Double, ByVal ac As Double, ByVal Cu As Double,
                                                  ByVal hco As Double, ByVal m As Double, ByVal hr As Double,
                                                  ByVal sngPorosity As Double, ByVal sngDryDensity As Double,
                                                  ByRef xary As List(Of Double), ByRef yary As List(Of Double), ByVal unitType As GeneralDEF.UNIT_TYPE) As Integer
            ' Works on the graph's suction grid like Digi_SWCC. It clips negative results to 0 and
            ' returns the number of points added.
            Dim suction_max, suction_min As Double
            Dim suction, increment As Double
            Dim num_values As Integer
            Dim is_log As Boolean
            Dim numIntervals As Integer

            If xary Is Nothing Then
                xary = New List(Of Double)
            Else
                xary.Clear()
            End If
            If yary Is Nothing Then
                yary = New List(Of Double)
            Else
                yary.Clear()
            End If

            'A' is the fitting parameter and ys a function that goes to zero when the suction 
            'exceeds a certain degree of saturation value.  This function drastically reduces the water content 
            'at elevated matric suctions, reflecting the reduction in saturated degree of saturation of 
            'the twon components that are associated with solid surfaces.

            If Not SV5_Graph_Properties.Get_SuctionMinMax(unitType, suction_min, suction_max, is_log, numIntervals) Then
                Return 0
            End If
            If is_log Then
                increment = (Math.Log(suction_max) - Math.Log(suction_min)) / numIntervals
            Else
                increment = (suction_max - suction_min) / numIntervals
            End If
            'initialize suction
            suction = suction_min
            num_values = 0

            If unitType = GeneralDEF.UNIT_TYPE.IMPERIAL Then
                ' Multiplying by 16.0185 turns lb/ft^3 into kg/m^3, so the equation always sees
                ' metric density. After the loop only the x axis is scaled back for imperial
                ' units.
                sngDryDensity = (sngDryDensity * 16.01849937438965)
            End If
            While suction <= suction_max
                Dim capillarySaturation, d_param, s_param, c_param, totalSaturation, xhp, waterContent As Double


                ' intSoilType 2 is AUBERTIN_FOR_PLASTIC_MATERIALS. For plastic soil the suction is
                ' multiplied by 10 before it enters the equations; granular soil uses it as is.
                If (intSoilType = SWCCEstimation.SWCC_ESTIMATION_A.AUBERTIN_METHOD_TYPE.AUBERTIN_FOR_PLASTIC_MATERIALS) Then
                    xhp = 10.0 * (suction)
                Else
                    xhp = (suction)
                End If

                ' Capillary part: 1 - ((hco/psi)^2 + 1)^m * exp(-m (hco/psi)^2). It tends to 1 as
                ' psi falls well below hco and to 0 as psi rises well above it. xhp must be above
                ' 0.
                capillarySaturation = 1 - (((((hco / xhp) ^ 2) + 1) ^ m) * Math.Exp((-m) * ((hco / xhp) ^ 2)))
                ' This factor is 1 at zero suction and 0 at psi = h0. hr must be positive so that
                ' both logarithms exist; Digi_Aubertin fixes h0 at 1e7.
                d_param = (1 - (Math.Log(1 + (xhp / hr)) / Math.Log(1 + (h0 / hr))))
                ' In Visual Basic "/" is floating division, so the exponents 2/3, 1/3 and 1/6 stay
                ' fractional. Math.Exp(1)^(1/3) is about 1.396.
                s_param = (ac * d_param * (hco / hn) ^ (2 / 3) / (Math.Exp(1) ^ (1 / 3) * (xhp / hn) ^ (1 / 6)))
                ' This equals the smaller of s_param and 1: s_param 0.4 gives 0.4, and s_param 1.7
                ' gives 1.
                c_param = 1 - (0.5 * (1 - s_param + (Math.Abs(1 - s_param))))
                ' Total degree of saturation: the capillary part plus the adhesive part acting on
                ' the unfilled rest. It stays within 0 to 1 when both parts do.
                totalSaturation = (capillarySaturation + c_param * (1 - capillarySaturation))

                ' Turns degree of saturation into water per dry density, with water at 1000. For
                ' example, porosity 0.4, saturation 1 and dry density 1600 give 0.25.
                ' Digi_SWCC_ESTIMATION converts this value as gravimetric water content.
                waterContent = (sngPorosity * totalSaturation / sngDryDensity * 1000.0)

                If (waterContent < 0.0) Then waterContent = 0.0
                xary.Add(suction)
                yary.Add(waterContent)
                num_values = num_values + 1
                If suction = suction_max Then Exit While
                If is_log Then
                    suction = Math.Exp(Math.Log(suction) + increment)
                Else
                    suction = suction + increment
                End If
                If suction > suction_max Then suction = suction_max
            End While

            If unitType = GeneralDEF.UNIT_TYPE.IMPERIAL Then
                GeneralCode.DataUnitConvert(xary, 20.885F)
            End If

            Return num_values

        End Function

        ''' <summary>
        ''' Builds the curve from a regression table with one row per matric potential. Each row's
        ''' value is a weighted sum of the sand, silt, clay and organic fractions, each times 100,
        ''' plus a term in tuw / 9.81. Rows giving 10 or more are skipped, and points keep the
        ''' table's row order. Returns -1 when the table is missing or empty, after both lists have
        ''' been cleared.
        ''' </summary>
        Public Shared Function Digi_SWCCGupta(ByVal pSand As Double, ByVal pSilt As Double,
                                              ByVal pClay As Double, ByVal pOrg As Double,
                                              ByVal tuw As Double,
                                              ByRef x_values As List(Of Double), ByRef y_values As List(Of Double)) As Integer

            If x_values Is Nothing Then
                x_values = New List(Of Double)
            Else
                x_values.Clear()
            End If
            If y_values Is Nothing Then
                y_values = New List(Of Double)
            Else
                y_values.Clear()
            End If
            Dim i As Integer = 0
            Dim a, b As Double
            b = tuw / 9.81
            Dim dt As DataTable = DBController.Instance().GetGuptaRegression()
            If ((dt IsNot Nothing) AndAlso (dt.Rows.Count > 0)) Then
                For i = 0 To dt.Rows.Count - 1
                    ' Coefficients a, b and c are read in millionths, d as stored and e in
                    ' ten-thousandths.
                    a = ((DBController.convertDBDouble(dt.Rows(i)("a")) / 1000000) * pSand * 100) +
                        ((DBController.convertDBDouble(dt.Rows(i)("b")) / 1000000) * pSilt * 100) +
                        ((DBController.convertDBDouble(dt.Rows(i)("c")) / 1000000) * pClay * 100) +
                        (DBController.convertDBDouble(dt.Rows(i)("d")) * pOrg * 100) +
                        (DBController.convertDBDouble(dt.Rows(i)("e")) / 10000 * b)
                    'multiply results by 100 percent for each different constituents of the soil	

                    If (a < 10.0) Then
                        x_values.Add(DBController.convertDBDouble(dt.Rows(i)("Matric_Potential")))
                        y_values.Add(a)
                    End If
                Next
            Else
                Return -1
            End If

            Return x_values.Count
        End Function
        ''' <summary>
        ''' Arya-Paris style digitizing from the measured grain-size points. The lists arrive ByVal
        ''' and must already exist, because a list created here for Nothing does not reach the
        ''' caller. Returns the number of points in x_values.
        ''' </summary>
        Public Shared Function Digi_SWCCAryaGS(ByVal oneSoil As OneSoil, ByVal Alpha As Double,
                                               ByVal evoid As Double, ByVal pd As Double,
                                               ByVal Gs As Double, ByVal Saturation As Double,
                                               ByVal x_values As List(Of Double), ByVal y_values As List(Of Double)) As Integer
            Dim d_param As Double
            Dim J As Integer
            Dim JSON_Compare As Integer
            Dim dinc As Double
            Dim d As Double
            Dim xhp As Double
            Dim increment_dry_density As Double
            Dim previous_dry_density As Double
            Dim dzzz As Double
            Dim dyyyyy As Double
            Dim i As Integer
            Dim dw As Double
            Dim vwc As Double
            Dim pre_h As Double
            Dim h As Double
            Dim particlediameter As New List(Of Double)
            Dim percentpassing As New List(Of Double)
            Dim ngs_points As Integer


            If x_values Is Nothing Then
                x_values = New List(Of Double)
            Else
                x_values.Clear()
            End If
            If y_values Is Nothing Then
                y_values = New List(Of Double)
            Else
                y_values.Clear()
            End If

            Dim sngTension As Double = GeneralCode.Surface_Tension(25)

            vwc = 0.0
            J = 0
            JSON_Compare = 0
            previous_dry_density = 0.0
            pre_h = 0.0

            If oneSoil.GrainsizeDistribution Is Nothing Then
                Return 0
            End If
            If oneSoil.GrainsizeDistribution.GSDataset Is Nothing Then
                Return 0
            End If

            particlediameter.Clear()
            percentpassing.Clear()
            For Each gsData As GrainsizeData In oneSoil.GrainsizeDistribution.GetMeasuredGrainsizeData
                particlediameter.Add(gsData.ParticleDiameter)
                percentpassing.Add(gsData.PercentPassing)
            Next
            If particlediameter.Count = 0 Then Return 0

            'sort the array based on particlediamter in increasing order
            QuickSortIncreasing_ForDoubleList(particlediameter, percentpassing, 0, particlediameter.Count - 1)

            ' ngs_points is read from GetMeasuredGrainsizeData again. It must equal the number of
            ' points collected into particlediameter above, or the loop reads past the lists.
            ngs_points = oneSoil.GrainsizeDistribution.GetMeasuredGrainsizeData.Count
            vwc = 0.0

            ' IIf evaluates both branches and returns Object, so CDbl brings the factor back to
            ' Double. For imperial units the density becomes kg/m^3.
            pd *= CDbl(IIf(oneSoil.SoilUnit = GeneralDEF.UNIT_TYPE.METRIC, 1, 16.0185F))

            For i = 0 To ngs_points - 1
                If oneSoil.SoilUnit = GeneralDEF.UNIT_TYPE.METRIC Then
                    d = particlediameter(i)
                Else
                    ' Dividing inches by 0.03937 gives millimetres.
                    d = (particlediameter(i) / 0.03937F)
                End If

                dyyyyy = CDbl(percentpassing(i))
                If (dyyyyy < 0) Then dyyyyy = 0
                ' A point with zero percent passing adds nothing, but pre_h still moves on to its
                ' diameter, so the next mid-size is taken from it.
                If (dyyyyy > 0) Then 'm at throat center from D - d
                    ' This is the mean of this diameter and the previous one, halved to a radius
                    ' and divided by 10; on the first point the previous diameter is 0. For
                    ' example, 0.1 and 0.075 give 0.175 / 4 / 10 = 0.004375.
                    xhp = (d + pre_h) / 4.0 / 10.0
                    dzzz = Math.Log10(xhp)
                    increment_dry_density = dyyyyy - previous_dry_density
                    'Standard deviation of the meniscii (m)
                    d_param = (3.0 * increment_dry_density / (12.56636 * Gs * xhp ^ 3.0))
                    'Rhos = 2.65 g/cm3, mass of meniscus
                    dinc = (increment_dry_density / Gs * evoid * Saturation)
                    vwc += dinc
                    dw = (vwc * pd) / 1000.0
                    'gravity water content * (g/cm3 density of water)
                    Dim Cdf, aev, Cw As Double

                    Cdf = (2.0 * evoid / 3.0) ^ 0.5
                    ' previous_dry_density advances only when the count is positive, so a
                    ' non-positive step in percent passing is folded into the next step.
                    If d_param > 0 Then
                        aev = xhp * (2.0 * evoid * d_param ^ (1 - Alpha) / 3.0) ^ 0.5
                        Cw = 0.146939 / aev
                        h = (9.81 * Cw) / 100 'values leading to zero gave an INFINITY error
                        If h > 0.01 Then
                            If oneSoil.SoilUnit = GeneralDEF.UNIT_TYPE.METRIC Then
                                x_values.Add(h)
                            Else
                                ' For imperial units each x is scaled by 20.885 as it is added,
                                ' rather than after the loop as in Digi_SWCCArya.
                                x_values.Add(h * 20.885F)
                            End If
                            y_values.Add(dw * (1 + evoid) / Gs)
                            JSON_Compare = JSON_Compare + 1
                        End If
                        pre_h = d
                        previous_dry_density = dyyyyy
                    End If
                End If
                pre_h = d
                J = J + 1
            Next
            QuickSortIncreasing_ForDoubleList(x_values, y_values, 0, x_values.Count - 1)
            Return x_values.Count
        End Function


        ''' <summary>
        ''' Digitizes the soil water characteristic curve based on Scheinost et al.
        ''' (1997). 
        ''' </summary>
        ''' <param name="pCoarse">Percent coarse material in the soil.</param>
        ''' <param name="pSand">Percent sand in the soil.</param>
        ''' <param name="pSilt">Percent silt in the soil.</param>
        ''' <param name="pClay">Percent clay in the soil.</param>
        ''' <param name="pOrg">Percent organic matter in the soil.</param>
        ''' <param name="Theta_r">The water content at which the free water 
        ''' is completely filled with air void.</param>
        ''' <param name="Alpha">A coefficient used in the soil unsaturated hydraulic 
        ''' conductivity function</param>
        ''' <param name="N">A coefficient used in the soil unsaturated hydraulic 
        ''' conductivity function</param>
        ''' <param name="m">A coefficient used in the soil unsaturated hydraulic 
        ''' conductivity function</param>
        Public Shared Function Digi_Scheinost(ByVal pCoarse As Double, ByVal pSand As Double,
                                              ByVal pSilt As Double, ByVal pClay As Double,
                                              ByVal pOrg As Double, ByRef Theta_r As Double,
                                              ByRef Alpha As Double, ByRef N As Double,
                                              ByRef m As Double) As Boolean
            ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
            'This function calculates the parameters used for the Mualem-van Genuchten
            'equation using Scheinost, et al (1997) 's method.
            ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
            Dim dClay, dSilt As Double
            Dim d0630, d63 As Double
            Dim d00022, d0022, d06322, d632 As Double
            Dim sum, sum2 As Double
            Dim geometricMeanDiameter As Double, geometricStdDeviation As Double, logDiameterStdDeviation As Double
            Dim k_param As Double
            Dim pFine1, pFine2, pFine3 As Double

            'textures
            dClay = (Math.Log(0.00004) + Math.Log(0.002)) / 2.0   'clay
            ' Each class, clay just above included, is represented by the mean of the natural logs
            ' of its bounds in mm. For clay, 0.00004 and 0.002 give (-10.127 - 6.215) / 2 =
            ' -8.171, a diameter of about 0.00028 mm.
            dSilt = (Math.Log(0.002) + Math.Log(0.063)) / 2.0   'silt
            d0630 = (Math.Log(0.063) + Math.Log(2.0)) / 2.0   '0.063-2mm
            d63 = (Math.Log(2.0) + Math.Log(63.0)) / 2.0 '0-63mm

            'textures
            d00022 = dClay ^ 2   '<0.002
            d0022 = dSilt ^ 2   '0.002-0.063mm
            d06322 = d0630 ^ 2   '0.063-2mm
            d632 = d63 ^ 2   '0-63mm

            sum = 0.0
            sum2 = 0.0
            k_param = (1.0)
            pFine3 = pClay + pSilt + pSand
            pFine2 = pClay + pSilt
            pFine1 = pClay
            ' Weighted mean of log diameter. The coarse share is k_param (1) minus the clay, silt
            ' and sand fractions, so the fractions are shares of 1 and must not add up past 1.
            sum = (pFine1 * dClay) + ((pFine2 - pFine1) * dSilt) + ((pFine3 - pFine2) * d0630) + ((k_param - pFine3) * d63)
            sum2 = (pFine1 * d00022) + ((pFine2 - pFine1) * d0022) + ((pFine3 - pFine2) * d06322) + ((k_param - pFine3) * d632)
            ' sum2 - sum^2 is the variance of log diameter. Rounding can push it just below 0, so
            ' it is clipped to 0 instead of being passed to Sqrt.
            If (sum2 - (sum ^ 2) > 0) Then
                logDiameterStdDeviation = Math.Sqrt(sum2 - (sum ^ 2))
            Else
                logDiameterStdDeviation = (0.0)
            End If
            ' These give the geometric mean diameter and the geometric standard deviation,
            ' which is 1 for a single class. For all-clay soil without organic matter: Alpha is
            ' about 0.00025 + 0.0043 * 0.000283 * 10 = 0.000262, N = 0.39 + 2.2 = 2.59 and Theta_r
            ' = 0.52. m is always 1, and the function always returns True.
            geometricMeanDiameter = Math.Exp(sum)
            geometricStdDeviation = Math.Exp(logDiameterStdDeviation)
            Theta_r = (0.52 * pClay + 0.0016 * pOrg)
            Alpha = (0.00025 + 0.0043 * geometricMeanDiameter * 10.0)
            N = (0.39 + (2.2 / geometricStdDeviation))
            m = (1.0)
            Return True
        End Function
        Public Shared Function Digi_Rawls(ByVal pSand As Double,
                                          ByVal pClay As Double, ByVal fPorosity As Double,
                                          ByRef hb As Double, ByRef Lambda As Double,
                                          ByRef Theta_r As Double, ByVal UnitType As GeneralDEF.UNIT_TYPE) As Boolean

            ' Sand and clay arrive as fractions and are turned into percent for the regression;
            ' porosity stays a fraction. The function always returns True.
            pClay = (pClay * 100.0)
            pSand = (pSand * 100.0)

            ''Rawls & Brakensiek (1989) , soil moisture suction described in meters of 								
            ''water 								
            ''Brook & Corey (1966)								
            hb = Math.Exp(5.34 + (0.185 * pClay) - (2.484 * fPorosity) - (0.002 * (pClay ^ 2.0)) - ((0.044 * pSand) * fPorosity) - ((0.617 * pClay) * fPorosity) + ((0.001 * (pSand ^ 2.0)) * (fPorosity ^ 2.0)) - ((0.009 * (pClay ^ 2.0)) * (fPorosity ^ 2.0)) - ((0.00001 * (pSand ^ 2.0)) * pClay) + ((0.009 * (pClay ^ 2.0)) * fPorosity) - ((0.0007 * (pSand ^ 2.0)) * fPorosity) + ((0.0000054 * (pClay ^ 2.0)) * pSand) + ((0.5 * (fPorosity ^ 2.0)) * pClay))
            If UnitType = GeneralDEF.UNIT_TYPE.METRIC Then 'cm (air entry value described as a suction head in cm (or mm) water
                ' Treating hb as cm of water, 9.81/100 turns it into kPa; for example, 30 cm gives
                ' 2.943 kPa. For imperial units it is further multiplied by 20.885.
                hb = ((9.81 * hb)) / 100 '9.81 m/s^2
            Else
                hb = ((9.81 * hb)) / 100 * 20.885F
            End If
            ' ** from meters of water to centimeters of water								
            Lambda = Math.Exp(-0.784 + (0.018 * pSand) - (1.062 * fPorosity) - (0.00005 * (pSand ^ 2.0)) - (0.003 * (pClay ^ 2.0)) + (1.111 * (fPorosity ^ 2.0)) - ((0.031 * pSand) * fPorosity) + ((0.0003 * (pSand ^ 2.0)) * (fPorosity ^ 2.0)) - ((0.006 * (pClay ^ 2.0)) * (fPorosity ^ 2.0)) - ((0.000002 * (pSand ^ 2.0)) * pClay) + ((0.008 * (pClay ^ 2.0)) * fPorosity) - ((0.007 * (fPorosity ^ 2.0)) * pClay))
            ' ** Note: Rawls et al. (1978 , 1982) seem to have based this equation								
            'on soil water retention ** measurements made in suctions of about 								
            'hb: ** 60 - 70 mm of water (i.e residual suction heads). These authors								
            'suggest that Brooks and Corey's equation can be used if these ** 								
            'morphological differences are (neglected). However, the plots ** 								
            'resulting from this approximation suggest that this porosity ** 								
            'increases at suctions closer to Hps. This may account for the ** 								
            'differences in measurements seen by Nimah and Hansen (1973).** 								
            Theta_r = -0.018 + (0.0009 * pSand) + (0.005 * pClay) + (0.029 * fPorosity) - (0.0002 * (pClay ^ 2.0)) - ((0.001 * pSand) * fPorosity) - ((0.0002 * (pClay ^ 2.0)) * (fPorosity ^ 2.0)) + ((0.0003 * (pClay ^ 2.0)) * fPorosity) - ((0.002 * (fPorosity ^ 2.0)) * pClay)

            Return True

        End Function

        ''' <summary>
        ''' Returns the VG soil parameters (Mualem-van Genuchten equation)
        ''' based on Vereeken et al. (1989). 
        ''' </summary>
        ''' <param name="fSand">Percent sand in the soil.</param>
        ''' <param name="fClay">Percent clay in the soil.</param>
        ''' <param name="pt">Bulk density of the soil.</param>
        ''' <param name="pOrg">Percent organic matter in the soil.</param>
        ''' <param name="vgAlpha">VG parameter in the Mualem-van Genuchten equation.</param>
        ''' <param name="vgn">VG parameter in the Mualem-van Genuchten equation.</param>
        ''' <param name="Theta_r">Residual volumetric water content.</param>
        Public Shared Function Digi_Vereecken(ByVal fSand As Double,
                                              ByVal fClay As Double, ByVal pt As Double,
                                              ByVal pOrg As Double, ByRef vgAlpha As Double,
                                              ByRef vgn As Double, ByRef Theta_r As Double, ByVal unitType As GeneralDEF.UNIT_TYPE) As Boolean
            Dim SD As Double 'soil density
            Dim fSand2 As Double, fClay2 As Double, fOrg2 As Double   'new integers of (sand, clay, fOrg) fractions

            ' Fractions are turned into percent for the regression.
            fClay2 = (fClay * 100)
            fSand2 = (fSand * 100.0)
            fOrg2 = (pOrg * 100.0)


            If unitType = GeneralDEF.UNIT_TYPE.IMPERIAL Then 'bulk density in g/cm^3 or lb/ft^3
                pt = GeneralDEF.UNITS.ConvertUnits("density", True, pt)
            End If
            ' Dividing by 1000 turns kg/m^3 into g/cm^3; for example, 1600 becomes 1.6.
            SD = pt / 1000.0   'To convert to kg/m^3 from g/cm^3
            'Equation 1 -Vereeken et al. (1989) 
            ' = e^(-2.486 + 0.025'- Sand - 0.351'- Org - 2.617'- BD - 0.023'- Clay).."
            vgAlpha = (Math.Exp(-2.486 + (0.025 * fSand2) - (0.351 * fOrg2) - (2.617 * SD) - (0.023 * fClay2)))
            vgAlpha = (vgAlpha * 10.0)                      'To convert from cm^-1 to m^-1
            'Equation 2 - Vereeken et al. (1990) 
            ' = e^(0.053 - 0.009'- Sand - 0.0127'- Clay + 0.00015'- Sand^2).."
            vgn = (Math.Exp(0.053 - (0.009 * fSand2) - (0.0127 * fClay2) + (0.00015 * (fSand2 ^ 2))))

            'Equation 3 - Vereeken et al. (1989) 
            ' = 0.015 + 0.005'- Clay + 0.0139'- Org.."
            Theta_r = 0.015 + (0.005 * fClay2) + (0.0139 * fOrg2)
            Return True

        End Function

        ''' <summary>
        ''' Returns the parameters used in fitting graphs with Mualem-van Genuchten
        ''' equation as described in the publication by H. Aubertin, M. Mbonimpa, B. Bussiere
        ''' and R.P. Chapeau (2003) titled "A model to predict the water retention curve
        ''' from basic geotechnical properties".
        ''' </summary>
        ''' <param name="sngPorosity"></param>
        ''' <param name="sngDryDensity"></param>
        ''' <param name="sngLiquidLimit"></param>
        ''' <param name="sngD10"></param>
        ''' <param name="sngD60"></param>
        ''' <param name="Cu"></param>
        ''' <param name="hco"></param>
        ''' <param name="hr"></param>
        ''' <param name="h0"></param>
        ''' <param name="hn"></param>
        ''' <param name="ac"></param>
        ''' <param name="m"></param>
        Public Shared Function Digi_Aubertin(ByVal intSoilType As SWCC_ESTIMATION_A.AUBERTIN_METHOD_TYPE, ByVal sngPorosity As Double, ByVal sngDryDensity As Double, ByVal sngVoidRatio As Double, ByVal sngLiquidLimit As Double, ByVal sngD10 As Double, ByVal sngD60 As Double, ByRef Cu As Double, ByRef hco As Double, ByRef hr As Double, ByRef h0 As Double, ByRef hn As Double, ByRef ac As Double, ByRef m As Double, unitType As GeneralDEF.UNIT_TYPE) As Boolean


            Dim d_param As Double
            Dim c_param As Double

            ' h0 and hn are set for every material type before the type check. Cu is set only for
            ' granular soil, so for plastic soil the caller's Cu is left unchanged.
            h0 = (1.0E+7) 'ho (cm) - value of dry value
            hn = (1.0)


            If unitType = GeneralDEF.UNIT_TYPE.IMPERIAL Then
                ' Convert to mm in order to calculate properly
                sngD60 = (sngD60 / 0.03937F)
                sngD10 = (sngD10 / 0.03937F)
                ' These conversions change only the local copies, because the arguments are ByVal.
                ' D10 and D60 are used in millimetres.
                sngDryDensity = sngDryDensity * 16.01849937438965 '(g/cm3 to lb/ft3)
            End If

            If (intSoilType = SWCCEstimation.SWCC_ESTIMATION_A.AUBERTIN_METHOD_TYPE.AUBERTIN_FOR_GRANULAR_MATERIALS) Then
                'This method applies to soils that have a high coefficient of uniformity 
                'where the coefficient of uniformity (Cu) ranges from 5 to 400

                'Table in paper for parameters to calculate ho, hr, Cu, m	
                Cu = (sngD60 / sngD10) 'Uniformity Coefficient
                ' Worked example with D10 0.1, D60 0.5 and void ratio 0.6: Cu = 5 and d_param =
                ' 0.75 / 1.818 = 0.413, so hco = 0.413 / 0.06 = 6.88. Then c_param = 0.182, hr =
                ' 0.42 / 0.109^1.26, about 6.85, and m = 0.2. D10 must be positive.
                d_param = (0.75 / (1.17 * Math.Log10(Cu) + 1))
                hco = (d_param / (sngVoidRatio * sngD10))
                c_param = ((1 + 1.17 * Math.Log10(Cu)) * sngD10)
                hr = (0.42 / ((sngVoidRatio * c_param) ^ 1.26))
                m = (1 / Cu)
                ac = (0.01)

                Return True 'Successful Run	

            ElseIf (intSoilType = SWCCEstimation.SWCC_ESTIMATION_A.AUBERTIN_METHOD_TYPE.AUBERTIN_FOR_PLASTIC_MATERIALS) Then
                'soil is plastic

                Dim rd As Double
                'Table in paper for parameters to calculate ho, hr, Cu, m	
                rd = (0.15 * sngDryDensity) '15% of dry density

                ' ^ binds before / and *, and / and * are evaluated left to right, so this is (rd
                ' / e) * wL%^1.45. The liquid limit arrives as a fraction and is turned into
                ' percent.
                hco = (rd / sngVoidRatio * (sngLiquidLimit * 100) ^ 1.45)
                hr = (((0.86 * (((rd / sngVoidRatio)) ^ 1.2)) * ((sngLiquidLimit * 100) ^ 1.74))) '86% of wL wL (cm) in %
                'hco (cm), hr (cm)
                '(cm of H2O) - function of (w_L (%) and porosity n (%)), description of function in publication

                m = (0.00003)
                ac = (0.0007) 'cm	

                Return True 'Successful Run		

            Else

                ' NONE or any other value returns False. The outputs other than h0 and hn are left
                ' as passed in.
                Return False
                'Failed Run as the user did not choose a suitable soil type given the D60 and D10 conditions

            End If

        End Function

        'compute the slope of the tangent line of the inflection point (old version of AEV)
        Public Shared Function Tyler_Alpha(ByVal oneSoil As OneSoil) As Double
            ' Returns -1 without grain-size data. With fewer than three measured points it shows a
            ' message box and returns 0. Otherwise it returns |slope| - 2 of the regression on the
            ' translated, log-converted data, or 0 when the log conversion fails.
            ' Digi_SWCC_ESTIMATION uses only results above 0.
            Dim particlediameter As New List(Of Double)
            Dim percentpassing As New List(Of Double)
            Dim tyler_max_slope As Double

            tyler_max_slope = 0.0
            If oneSoil.GrainsizeDistribution Is Nothing Then
                Return -1
            End If
            If oneSoil.GrainsizeDistribution.GSDataset Is Nothing OrElse
                oneSoil.GrainsizeDistribution.GSDataset.Count = 0 Then Return -1

            For Each gsData As GrainsizeData In oneSoil.GrainsizeDistribution.GetMeasuredGrainsizeData
                particlediameter.Add(gsData.ParticleDiameter)
                percentpassing.Add(gsData.PercentPassing)
            Next

            Dim nNumValues As Integer = particlediameter.Count
            ' must have at least 3 numbers for diameter and param regression equations
            If (nNumValues > 2) Then

                ' Fractal_Translate sorts and overwrites both lists in place and returns how many
                ' leading entries now hold segment data. Only that many entries are passed on.
                Dim n As Integer = Fractal_Translate(nNumValues, particlediameter, percentpassing)

                'Next convert to log ** 
                Dim isLogConverted As Boolean = GeneralCode.Log_DoubleList(n, particlediameter, percentpassing)

                Dim CC As Double, XX As Double
                ' Determine fractal parameter D_f
                Call GeneralCode.Regress(particlediameter, percentpassing, n, CC, XX)
                If isLogConverted Then
                    tyler_max_slope = (Math.Abs(CC) - 2.0)
                Else
                    tyler_max_slope = 0
                End If
            Else
                MessageBox.Show("Need at least 3 points on grain-size distribution to estimate Alpha", "SWCCEstimation", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End If
            Return tyler_max_slope
        End Function

        ''' <summary>
        ''' Translates the data to be used for regression analysis prior to 
        ''' performing any curve fitting
        ''' </summary>
        ''' <param name="x_values">List of values in x-axis</param>
        ''' <param name="y_values">List of values in y-axis</param>
        ''' <param name="nNumValues">Number of values</param>
        ''' <returns>An integer with the translated number of values</returns>
        Public Shared Function Fractal_Translate(ByVal nNumValues As Integer, ByRef x_values As List(Of Double), ByRef y_values As List(Of Double)) As Integer
            ' Static locals in a Shared function keep their contents between calls and are shared
            ' by every caller. They hold at most 1001 segments and are never cleared, so only the
            ' first j entries of a call are meaningful.
            Static wx(1000) As Double
            Static wz(1000) As Double
            Dim i As Integer
            Dim j As Integer
            Dim w2 As Double
            Dim w3 As Double
            Dim cc As Double

            ' TRANSLATE TO USE CENTROID OF EACH SEGMENT ; (a) DETERMINE segment mass /centorid dist
            Dim w4 As Double
            Dim x2 As Double
            Dim z1 As Double


            ' Sorting by decreasing diameter makes percent passing fall along the list, so z1 is
            ' the drop from the last kept point.
            SYMENIA.SYMENIAUtilities.Algorithms.QuickSortDecreasing_ForDoubleList(x_values, y_values, 0, x_values.Count - 1)

            j = 0
            w2 = x_values(0)
            w3 = y_values(0)
            For i = 0 To (nNumValues - 2)
                x2 = (w2 + x_values((i + 1))) / 2.0
                z1 = -(y_values((i + 1)) - w3)
                If (z1 < 0) Then z1 = 0
                ' A segment is kept only when its drop is strictly between 0 and 100 percent. w2
                ' and w3 advance only when a segment is kept, so zero drops merge into the next
                ' segment.
                If (z1 > 0) And (z1 < 100) Then
                    ' Each kept drop is divided by a weight that grows with the cube of half the
                    ' mid-diameter, so wz rises steeply for fine segments.
                    cc = 2.3561924999999997 * (x2 / 2.0) ^ 3.0 * 2.65E-06
                    wx(j) = x2
                    wz(j) = z1 / cc
                    j = j + 1
                    w2 = x_values(i + 1)
                    w3 = y_values(i + 1)
                End If
            Next i

            w4 = 0.0
            ' y becomes the running sum of wz. Entries past j keep their sorted values, which is
            ' why callers must use the returned count.
            For i = 0 To j - 1
                x_values(i) = wx(i)
                w4 = w4 + wz(i)
                y_values(i) = w4
            Next

            Fractal_Translate = j
        End Function
        ''' <summary>
        ''' Gets the Volume Mass for the soileditor to paint on the screen.  
        ''' This function returns a dictionary table where the strinig key is one of the following:
        ''' saturation,
        '''voidratio,
        '''porosity,
        '''watercontent,
        '''volumetricwatercontent,
        '''drydensity,
        '''totaldensity,
        '''unitweight,
        ''' specificgravity
        '''
        ''' The user is required to check the Check_InputData method to ensure the input data is adequate.  
        ''' </summary>
        ''' <param name="oneSoil"></param>
        ''' <param name="IsReCalcVWC">This is a boolean to check whether to preset 
        ''' several variables to recompute the VWC or not.</param>
        ''' <returns>Dictionary Table with derived volume mass properties</returns>
        Public Shared Function Get_VolumeMass(ByVal oneSoil As OneSoil, ByVal IsReCalcVWC As Boolean) As Dictionary(Of String, Double)
            ' Returns Nothing when VolumeMessCalcValidated fails, but an empty dictionary when the
            ' recalculation fails, so callers that read keys must handle both. Without IsReCalcVWC
            ' the stored values are returned unchanged, and every nullable one must then have a
            ' value.
            Dim ret As New Dictionary(Of String, Double)
            Dim vr, porosity, sr, Gs As Double
            Dim sats, wc, VWC, dd, td As Double?
            Dim isSuccess As Boolean = True

            If Not VolumeMassCalculator.VolumeMessCalcValidated(oneSoil) Then
                Return Nothing
            End If

            sats = oneSoil.SoilSettings_General.Saturation.Value
            vr = oneSoil.SoilSettings_General.VoidRatio
            porosity = oneSoil.SoilSettings_General.satVWC
            wc = oneSoil.SoilSettings_General.WaterContent.Value
            VWC = oneSoil.SoilSettings_General.VolumetricWaterContent.Value
            dd = oneSoil.SoilSettings_General.DryDensity.Value
            td = oneSoil.SoilSettings_General.TotalDensity.Value
            sr = oneSoil.SoilSettings_General.UnitWeight
            Gs = oneSoil.SoilSettings_General.SpecificGravity

            If IsReCalcVWC Then
                isSuccess = VolumeMassCalculator.Calc_VolumeMass("347", sats, VWC, porosity, vr, wc, dd, td, sr, Gs, oneSoil.SoilSettings_General.SolidContent)

                If Not isSuccess Then
                    ' Happens at low volume of solids, therefore Volume Solids Content is set to a value of 1
                    If sats < 1 Then
                        ' The retry runs only for saturation below 1. It forces saturation to 1
                        ' and recalculates with "137".
                        sats = 1
                        ' this call redoes the calculation with the new Volume Solids Content of 1
                        isSuccess = VolumeMassCalculator.Calc_VolumeMass("137", sats, VWC, porosity, vr, wc, dd, td, sr, Gs, oneSoil.SoilSettings_General.SolidContent)
                    End If
                End If
            End If

            If isSuccess Then
                ret.Add("saturation", sats.Value)
                ret.Add("voidratio", vr)
                ret.Add("porosity", porosity)
                ret.Add("watercontent", wc.Value)
                ret.Add("volumetricwatercontent", VWC.Value)
                ret.Add("drydensity", dd.Value)
                ret.Add("totaldensity", td.Value)
                ret.Add("unitweight", sr)
                ret.Add("specificgravity", Gs)
            End If
            Return ret

        End Function
        ''' <summary>
        ''' Digitizes the Soil Water Characteristic Curve from the SWCC Estimation Method.
        ''' </summary>
        ''' <param name="oneSoil"></param>
        ''' <param name="EstimationType">The SWCC Estimation Model's enumerated value</param>
        ''' <param name="x_values">The x-axis values</param>
        ''' <param name="y_values">The graph y-values</param>
        ''' <param name="GraphType">The Graph Type (Values can be Saturation, VWC or GWC)</param>
        Public Shared Function Digi_SWCC_ESTIMATION(ByVal oneSoil As OneSoil, ByVal EstimationType As SWCC_ESTIMATION, ByRef x_values As List(Of Double), ByRef y_values As List(Of Double), Optional ByVal GraphType As String = "SATURATION") As Integer
            ' For estimation methods, all units are in metric in the calculations, before output conversion
            Dim Alpha, N, m, hb, Lambda, Theta_r, Cu, hco, ac As Double
            ' All branches compute in metric units, and y is treated as gravimetric water content
            ' until the graph conversion at the end. Returns x_values.Count, 0 on an early Exit
            ' Function, or -1 when the FW or Aubertin settings object is missing.
            Dim vgAlpha, vgn As Double
            Dim h0, hn, hr As Double
            Dim nPoints As Integer
            Dim afw, nfw, mfw, hrfw, ibifw, jbifw, lbifw, bipackfw As Double
            Dim DataSuccess As Boolean
            ' Required input parameters and volume mass data to estimate the SWCC using a certain estimation method
            ' not always using all the inputs, depends on the estimation
            Dim voidratio_in, particle_d_in, pcoarse, pSand, pSilt, pClay, pOrg As Double
            Dim porosity, Gs, pd, pt, S, VWC, wc, w_l, d10, d60 As Double
            Dim Dsaturation As Double
            Dim aValue As Double
            Dim volumeMassProps As New Dictionary(Of String, Double)
            Dim i As Integer


            If x_values Is Nothing Then
                x_values = New List(Of Double)
            Else
                x_values.Clear()
            End If
            If y_values Is Nothing Then
                y_values = New List(Of Double)
            Else
                y_values.Clear()
            End If
            ' Creating the object here changes the soil. It guarantees that WaterContent_Type can
            ' be read in the experimental branch.
            If oneSoil.SeepSWCCEstimationGeneral Is Nothing Then oneSoil.SeepSWCCEstimationGeneral = New SWCC_ESTIMATION_GENERAL

            'Get the volume mass properties
            Select Case EstimationType
                Case SWCC_ESTIMATION.PELTATRA_AND_WILSON_PTF
                    If oneSoil.SeepSWCCEstimationFW Is Nothing Then Return -1
                    volumeMassProps = Get_VolumeMass(oneSoil, False)
                    'All volume mass properties should be present
                    'if one is not, then do not digitize
                    If volumeMassProps Is Nothing Then
                        ' Exit Function returns 0 with both lists already emptied.
                        Exit Function
                    End If

                    Dsaturation = volumeMassProps.Item("saturation")
                    VWC = volumeMassProps.Item("volumetricwatercontent")
                    voidratio_in = volumeMassProps.Item("voidratio")
                    pd = volumeMassProps.Item("drydensity")
                    pt = volumeMassProps.Item("totaldensity")
                    S = volumeMassProps.Item("unitweight")
                    Gs = volumeMassProps.Item("specificgravity")

                    If oneSoil.SeepSWCCEstimationFW.Packing_Porosity IsNot Nothing AndAlso IsValidDouble(oneSoil.SeepSWCCEstimationFW.Packing_Porosity.Value) Then
                        ' Without a validated unimodal or bimodal fit, DataSuccess stays False and
                        ' nothing is digitized.
                        If oneSoil.SeepSWCCEstimationFW.Peltatra_PTF_Source = SWCC_ESTIMATION_FW.FW_PTF_SOURCE.Unimodal Then
                            If oneSoil.GrainsizeDistribution.IsUnimodalValidated Then
                                afw = oneSoil.GrainsizeDistribution.agr
                                nfw = oneSoil.GrainsizeDistribution.ngr
                                mfw = oneSoil.GrainsizeDistribution.mgr
                                hrfw = oneSoil.GrainsizeDistribution.hrgr
                                ' Particle Size is in centimeters
                                particle_d_in = oneSoil.GrainsizeDistribution.Smallest_Particle_Size
                                DataSuccess = True
                            End If
                        Else
                            If oneSoil.GrainsizeDistribution.IsBimodalValidated Then
                                afw = oneSoil.GrainsizeDistribution.abi
                                nfw = oneSoil.GrainsizeDistribution.nbi
                                mfw = oneSoil.GrainsizeDistribution.mbi
                                ibifw = oneSoil.GrainsizeDistribution.jbi
                                jbifw = oneSoil.GrainsizeDistribution.kbi
                                bipackfw = oneSoil.GrainsizeDistribution.Bimodal_Split
                                lbifw = oneSoil.GrainsizeDistribution.lbi
                                hrfw = oneSoil.GrainsizeDistribution.hrbi
                                particle_d_in = oneSoil.GrainsizeDistribution.Smallest_Particle_Size
                                DataSuccess = True
                            End If
                        End If

                        If DataSuccess Then
                            ' By argument order, ibifw goes to hbi, jbifw to ibi, lbifw to jbi,
                            ' bipackfw to sbi and the smallest particle size to sGs, the lower
                            ' bound of the slice grid. The count stored in nPoints is not what
                            ' this function returns.
                            nPoints = Predict_SWCC(oneSoil.SeepSWCCEstimationFW.Peltatra_PTF_Source,
                                                   afw, nfw, mfw, ibifw, jbifw, lbifw, bipackfw, hrfw,
                                                   particle_d_in, Gs, pd, pt, Dsaturation, voidratio_in, VWC,
                                                   oneSoil.SeepSWCCEstimationFW.Packing_Porosity.Value,
                                                   50, x_values, y_values, oneSoil.SoilUnit)

                        End If
                    End If
                Case SWCC_ESTIMATION.GUPTA_AND_LARSON_PTF
                    volumeMassProps = Get_VolumeMass(oneSoil, False)
                    If volumeMassProps Is Nothing Then
                        Exit Function
                    End If
                    pt = volumeMassProps.Item("unitweight")
                    If oneSoil.GrainsizeDistribution.IsUSDAPercentageValidated Then
                        pSand = oneSoil.GrainsizeDistribution.USDA_Percent_Sand
                        pSilt = oneSoil.GrainsizeDistribution.USDA_Percent_Silt
                        pClay = oneSoil.GrainsizeDistribution.USDA_Percent_Clay
                        pOrg = oneSoil.GrainsizeDistribution.Percent_Organic

                        ' A -1 from Digi_SWCCGupta is not passed on, because the function ends by
                        ' returning x_values.Count.
                        nPoints = Digi_SWCCGupta(pSand, pSilt, pClay, pOrg, pt, x_values, y_values)
                    End If

                Case SWCC_ESTIMATION.ARYA_AND_PARIS_PTF
                    volumeMassProps = Get_VolumeMass(oneSoil, False)
                    If volumeMassProps Is Nothing Then
                        Exit Function
                    End If
                    Dsaturation = volumeMassProps.Item("saturation")
                    voidratio_in = volumeMassProps.Item("voidratio")
                    pd = volumeMassProps.Item("drydensity")
                    Gs = volumeMassProps.Item("specificgravity")

                    If oneSoil.SeepSWCCEstimationAP IsNot Nothing AndAlso oneSoil.SeepSWCCEstimationAP.Arya_Alpha.HasValue Then
                        nPoints = Digi_SWCCAryaGS(oneSoil, oneSoil.SeepSWCCEstimationAP.Arya_Alpha.Value, voidratio_in, pd, Gs, Dsaturation, x_values, y_values)
                    End If

                Case SWCC_ESTIMATION.SCHEINOST_PTF
                    volumeMassProps = Get_VolumeMass(oneSoil, False)

                    If volumeMassProps Is Nothing OrElse Not oneSoil.GrainsizeDistribution.IsUSDAPercentageValidated Then
                        Exit Function
                    End If
                    wc = volumeMassProps.Item("watercontent")
                    pcoarse = oneSoil.GrainsizeDistribution.USDA_Percent_Coarse
                    pSand = oneSoil.GrainsizeDistribution.USDA_Percent_Sand
                    pSilt = oneSoil.GrainsizeDistribution.USDA_Percent_Silt
                    pClay = oneSoil.GrainsizeDistribution.USDA_Percent_Clay
                    pOrg = oneSoil.GrainsizeDistribution.Percent_Organic

                    If Digi_Scheinost(pcoarse, pSand, pSilt, pClay, pOrg, Theta_r, Alpha, N, m) Then
                        ' Theta_r is passed as a ratio of the water content, so wc must be
                        ' non-zero.
                        Theta_r = Theta_r / wc
                        'calls datagrapher for VG method
                        nPoints = Digi_SWCC(wc, Alpha, N, m, Theta_r, SWCC.SWCC_METHOD.vanGenuchten, x_values, y_values, oneSoil.SoilUnit)
                        GeneralCode.Normalize(x_values, 10)
                    End If

                Case SWCC_ESTIMATION.RAWLS_PTF
                    volumeMassProps = Get_VolumeMass(oneSoil, False)

                    If volumeMassProps Is Nothing OrElse Not oneSoil.GrainsizeDistribution.IsUSDAPercentageValidated Then
                        Exit Function
                    End If
                    VWC = volumeMassProps.Item("watercontent")
                    porosity = volumeMassProps.Item("porosity")
                    pcoarse = oneSoil.GrainsizeDistribution.USDA_Percent_Coarse
                    pSand = oneSoil.GrainsizeDistribution.USDA_Percent_Sand
                    pSilt = oneSoil.GrainsizeDistribution.USDA_Percent_Silt
                    pClay = oneSoil.GrainsizeDistribution.USDA_Percent_Clay
                    pOrg = oneSoil.GrainsizeDistribution.Percent_Organic

                    ' In the Brooks-Corey call the slots carry hb as a, Lambda as N, Theta_r as m
                    ' and 0 as hr.
                    If Digi_Rawls(pSand, pClay, porosity, hb, Lambda, Theta_r, oneSoil.SoilUnit) Then
                        'calls datagrapher for BC method
                        nPoints = Digi_SWCC(VWC, hb, Lambda, Theta_r, 0.0, SWCC.SWCC_METHOD.BrooksAndCorey, x_values, y_values, oneSoil.SoilUnit)
                    End If

                Case SWCC_ESTIMATION.TYLER_PTF
                    volumeMassProps = Get_VolumeMass(oneSoil, False)
                    If volumeMassProps Is Nothing Then
                        Exit Function
                    End If
                    Dsaturation = volumeMassProps.Item("saturation")
                    voidratio_in = volumeMassProps.Item("voidratio")
                    pd = volumeMassProps.Item("drydensity")
                    Gs = volumeMassProps.Item("specificgravity")
                    'are there grain sizes?
                    If oneSoil.GrainsizeDistribution.IsUnimodalValidated Then
                        afw = oneSoil.GrainsizeDistribution.agr
                        nfw = oneSoil.GrainsizeDistribution.ngr
                        mfw = oneSoil.GrainsizeDistribution.mgr
                        hrfw = oneSoil.GrainsizeDistribution.hrgr
                        ' Particle Size is in cm
                        particle_d_in = oneSoil.GrainsizeDistribution.Smallest_Particle_Size

                        If oneSoil.SeepSWCCEstimationT IsNot Nothing AndAlso
                            oneSoil.SeepSWCCEstimationT.Tyler_Alpha IsNot Nothing Then
                            aValue = oneSoil.SeepSWCCEstimationT.Tyler_Alpha.Value
                            'is the slope of the tangent line valid (>0)
                            If aValue > 0 Then
                                ' Only a positive Tyler_Alpha is used; Tyler_Alpha returns -1 or 0
                                ' when it cannot estimate one.
                                nPoints = Digi_SWCCArya(50, aValue, afw, nfw, mfw, hrfw, particle_d_in, voidratio_in, pd, Gs, Dsaturation, x_values, y_values, oneSoil.SoilUnit)
                            End If
                        End If
                    End If

                Case SWCC_ESTIMATION.VEREECKEN_PTF
                    volumeMassProps = Get_VolumeMass(oneSoil, False)
                    If volumeMassProps Is Nothing OrElse Not oneSoil.GrainsizeDistribution.IsUSDAPercentageValidated Then
                        Exit Function
                    End If
                    VWC = volumeMassProps.Item("watercontent")
                    pt = volumeMassProps.Item("totaldensity")
                    pcoarse = oneSoil.GrainsizeDistribution.USDA_Percent_Coarse
                    pSand = oneSoil.GrainsizeDistribution.USDA_Percent_Sand
                    pSilt = oneSoil.GrainsizeDistribution.USDA_Percent_Silt
                    pClay = oneSoil.GrainsizeDistribution.USDA_Percent_Clay
                    pOrg = oneSoil.GrainsizeDistribution.Percent_Organic

                    If Digi_Vereecken(pSand, pClay, pt, pOrg, vgAlpha, vgn, Theta_r, oneSoil.SoilUnit) Then
                        Theta_r = Theta_r / VWC
                        'calls datagrapher for VG method
                        nPoints = Digi_SWCC(VWC, vgAlpha, vgn, 1.0, Theta_r, SWCC.SWCC_METHOD.vanGenuchten, x_values, y_values, oneSoil.SoilUnit)
                    End If

                Case SWCC_ESTIMATION.AUBERTIN_PTF
                    If oneSoil.SeepSWCCEstimationA Is Nothing Then Return -1
                    volumeMassProps = Get_VolumeMass(oneSoil, False)
                    If volumeMassProps Is Nothing Then
                        Exit Function
                    End If
                    porosity = volumeMassProps.Item("porosity")
                    voidratio_in = volumeMassProps.Item("voidratio")
                    pd = volumeMassProps.Item("drydensity")

                    If oneSoil.SeepSWCCEstimationA.Aubertin_Method = SWCC_ESTIMATION_A.AUBERTIN_METHOD_TYPE.AUBERTIN_FOR_GRANULAR_MATERIALS Then
                        If oneSoil.GrainsizeDistribution.IsDiameterValidated Then
                            d10 = oneSoil.GrainsizeDistribution.D10
                            d60 = oneSoil.GrainsizeDistribution.D60
                            DataSuccess = True
                        End If
                    ElseIf oneSoil.SeepSWCCEstimationA.Aubertin_Method = SWCC_ESTIMATION_A.AUBERTIN_METHOD_TYPE.AUBERTIN_FOR_PLASTIC_MATERIALS Then
                        If oneSoil.Classification.Validated Then
                            w_l = oneSoil.Classification.Liquid_Limit.Value
                            DataSuccess = True
                        End If
                    End If

                    If DataSuccess Then
                        If Digi_Aubertin(oneSoil.SeepSWCCEstimationA.Aubertin_Method,
                                         porosity,
                                         pd,
                                         voidratio_in,
                                         w_l,
                                         d10,
                                         d60,
                                         Cu,
                                         hco,
                                         hr, h0, hn, ac, m, oneSoil.SoilUnit) Then
                            nPoints = Digi_SWCC_Aubertin(oneSoil.SeepSWCCEstimationA.Aubertin_Method,
                                            h0, hn, ac, Cu, hco, m,
                                            hr, porosity, pd, x_values, y_values, oneSoil.SoilUnit)
                        End If
                    End If

                Case SWCC_ESTIMATION.EXPERIMENTAL
                    ' After this block y holds saturation. The stored soil data change:
                    ' GravWater_Content is rebuilt from y when the data are VWC, and
                    ' VoledUserSaturation is rebuilt from GravWater_Content.
                    nPoints = Get_SWCC_Experimental(oneSoil, x_values, y_values)
                    If oneSoil.SoilData Is Nothing Then Exit Function
                    'determine the oneSoil.SoilData.GWC
                    If oneSoil.SeepSWCCEstimationGeneral.WaterContent_Type = WATER_CONTENT_TYPE.VWC Then
                        oneSoil.SoilData.GravWater_Content.Clear()
                        For Each vwc2 As Double In y_values
                            oneSoil.SoilData.GravWater_Content.Add(GeneralCode.VWCConvert2GWC(vwc2, oneSoil.SoilSettings_General.SpecificGravity, oneSoil.SoilSettings_General.VoidRatio))
                        Next
                    End If

                    If oneSoil.SoilData.VoledUserSaturation Is Nothing Then
                        oneSoil.SoilData.VoledUserSaturation = New List(Of Double)
                    Else
                        oneSoil.SoilData.VoledUserSaturation.Clear()
                    End If

                    For Each gwc As Double In oneSoil.SoilData.GravWater_Content
                        oneSoil.SoilData.VoledUserSaturation.Add(GeneralCode.GWCConvert2Satruation(gwc,
                                                                                     oneSoil.SoilSettings_General.SpecificGravity,
                                                                                     oneSoil.SoilSettings_General.VoidRatio))
                    Next
                    y_values.Clear()
                    y_values.AddRange(oneSoil.SoilData.VoledUserSaturation)

            End Select

            'PREVENTS LOG10 NEGATIVE Y() CALLS AND CLOSE TO ZERO
            For i = 0 To y_values.Count - 1
                ' Negative values are set to 0, so log-scale graphing never receives them.
                If y_values(i) < 0 Then
                    y_values(i) = 0
                End If
            Next

            'returning graphtype requested by the user in the options
            If Not EstimationType = SWCC_ESTIMATION.EXPERIMENTAL Then
                ' Estimation results are gravimetric and are converted here using specific gravity
                ' and void ratio. "GWC" leaves them as they are, and any other graph type gives
                ' VWC. If the volume-mass data are unavailable, the values stay gravimetric.
                If GraphType.ToUpper = "SATURATION" Then
                    volumeMassProps = Get_VolumeMass(oneSoil, False)
                    If volumeMassProps IsNot Nothing Then
                        voidratio_in = volumeMassProps.Item("voidratio")
                        S = volumeMassProps.Item("specificgravity")
                        For i = 0 To y_values.Count - 1 'not an incremental calculation
                            y_values(i) = GeneralCode.GWCConvert2Satruation(y_values(i), S, voidratio_in) 'Converted to Saturation (%)
                        Next
                    End If
                ElseIf GraphType.ToUpper = "GWC" Then
                    'no conversion
                Else 'incremental calculations
                    volumeMassProps = Get_VolumeMass(oneSoil, False)
                    If volumeMassProps IsNot Nothing Then
                        voidratio_in = volumeMassProps.Item("voidratio")
                        S = volumeMassProps.Item("specificgravity")
                        For i = 0 To y_values.Count - 1 ' VWC (incremental calculations where each point is based on (sum of current point and prior points))
                            y_values(i) = GeneralCode.GWCConvert2VWC(y_values(i), S, voidratio_in) ' Converted from GWC (%) to VWC (%) and using VWC as the digitized data values
                        Next
                    End If
                End If
            Else
                ' Experimental y already holds saturation. For GWC and VWC, the values come
                ' straight from SoilData and replace what was read above.
                If GraphType.ToUpper = "SATURATION" Then
                    'do nothing the output is correct
                ElseIf GraphType.ToUpper = "GWC" Then
                    'use the data from oneSoil.SoilData directly 
                    y_values.Clear()
                    y_values.AddRange(oneSoil.SoilData.GravWater_Content)
                Else 'all data converted to Volumetric Water Content (VWC)
                    y_values.Clear()
                    y_values.AddRange(oneSoil.SoilData.VoledWater_Content)
                End If
            End If

            Return x_values.Count
        End Function


        Public Shared Sub SetSWCCFXPresetFittingValues(ByVal asoil As OneSoil, ds As SYMENIAFrontEndModelSource)
            If asoil Is Nothing Then Exit Sub
            If asoil.SeepSoilFX Is Nothing Then Exit Sub

            ' Put_Peltatra runs before the Select, so EXPERIMENTAL, ZAPATA, TORRES and unlisted
            ' sources keep only what it leaves. Every preset case sets satVWC except SUPERSITION,
            ' which leaves it unchanged.
            GeneralCode.Put_Peltatra(False, 0, 0, 0, 0, 0, 0, False, 0, 0, 0, asoil)
            Select Case asoil.SeepSoilFX.Source
                Case SWCC_ESTIMATION.EXPERIMENTAL
                Case SWCC_ESTIMATION.ZAPATA
                Case SWCC_ESTIMATION.TORRES
                Case SWCC_ESTIMATION.TOUCHET
                    asoil.SeepSoilFX.af = 8.34
                    asoil.SeepSoilFX.nf = 9.9
                    asoil.SeepSoilFX.mf = 0.44
                    asoil.SeepSoilFX.hr = 30
                    asoil.SoilSettings_General.satVWC = 0.43
                    asoil.SeepSoilFX.swcc_fit = True

                Case SWCC_ESTIMATION.COLUMBIA
                    asoil.SeepSoilFX.af = 6.01
                    asoil.SeepSoilFX.nf = 11.86
                    asoil.SeepSoilFX.mf = 0.36
                    asoil.SeepSoilFX.hr = 30
                    asoil.SoilSettings_General.satVWC = 0.458
                    asoil.SeepSoilFX.swcc_fit = True

                Case SWCC_ESTIMATION.YOLO
                    asoil.SeepSoilFX.af = 2.7
                    asoil.SeepSoilFX.nf = 2.05
                    asoil.SeepSoilFX.mf = 0.36
                    asoil.SeepSoilFX.hr = 100
                    asoil.SoilSettings_General.satVWC = 0.375
                    Dim k_yolo As Double = 0.000000123 ' m / s
                    ' The ksat presets are given in m/s and converted to the model's unit type and
                    ' time unit, so ds must be set for YOLO, GUELPH and SUPERSITION.
                    k_yolo = GeneralDEF.UNITS.ConvertUnitsWithTime(GlobalSettings.SYMENIA_SOFTWARE.SVFLUX, "HC", 1, ds.GlobalModelSettings.UnitType, "s", ds.GlobalModelSettings.UnitS.time, k_yolo, "", "")
                    asoil.SoilSettings_SVFlux.ksatUser = k_yolo
                    asoil.SeepSoilFX.swcc_fit = True

                Case SWCC_ESTIMATION.GUELPH
                    asoil.SeepSoilFX.af = 5.61
                    asoil.SeepSoilFX.nf = 2.24
                    asoil.SeepSoilFX.mf = 0.4
                    asoil.SeepSoilFX.hr = 300
                    asoil.SoilSettings_General.satVWC = 0.52
                    Dim k_guelph As Double = 0.000003917 ' m / s
                    k_guelph = GeneralDEF.UNITS.ConvertUnitsWithTime(GlobalSettings.SYMENIA_SOFTWARE.SVFLUX, "HC", 1, ds.GlobalModelSettings.UnitType, "s", ds.GlobalModelSettings.UnitS.time, k_guelph, "", "")
                    asoil.SoilSettings_SVFlux.ksatUser = k_guelph
                    asoil.SeepSoilFX.swcc_fit = True

                Case SWCC_ESTIMATION.GUELPH_WETTING
                    asoil.SeepSoilFX.af = 3.12
                    asoil.SeepSoilFX.nf = 4.86
                    asoil.SeepSoilFX.mf = 0.23
                    asoil.SeepSoilFX.hr = 100
                    asoil.SoilSettings_General.satVWC = 0.43
                    asoil.SeepSoilFX.swcc_fit = True

                Case SWCC_ESTIMATION.SUPERSITION
                    asoil.SeepSoilFX.af = 2.77
                    asoil.SeepSoilFX.nf = 11.2
                    asoil.SeepSoilFX.mf = 0.45
                    asoil.SeepSoilFX.hr = 300
                    Dim k_superstition As Double = 0.0000183 ' m / s
                    k_superstition = GeneralDEF.UNITS.ConvertUnitsWithTime(GlobalSettings.SYMENIA_SOFTWARE.SVFLUX, "HC", 1, ds.GlobalModelSettings.UnitType, "s", ds.GlobalModelSettings.UnitS.time, k_superstition, "", "")
                    asoil.SoilSettings_SVFlux.ksatUser = k_superstition
                    asoil.SeepSoilFX.swcc_fit = True

            End Select
        End Sub

        <Serializable()>
        Public Class SWCC_ESTIMATION_FW
            Implements AcceptsVisitors

            ''' <summary>
            ''' Peltatra and Wilson PTF Integer Constants:
            '''   1 : unimodal,
            '''   2 : bimodal
            ''' </summary>
            <Serializable()>
            Public Enum FW_PTF_SOURCE
                ''' <summary>
                ''' Numbering starts at 1, so a zero value matches neither member;
                ''' GetFW_PTF_SourceName reports it as unimodal.
                ''' </summary>
                Unimodal = 1
                Bimodal = 2
            End Enum

            Public Shared ReadOnly Property GetFW_PTF_Source(theSourceString As String) As FW_PTF_SOURCE
                Get
                    Select Case theSourceString
                        Case "Bimodal Grain Size Distribution" : Return FW_PTF_SOURCE.Bimodal
                        Case Else : Return FW_PTF_SOURCE.Unimodal
                    End Select
                End Get
            End Property

            Public Shared ReadOnly Property GetFW_PTF_SourceName(ByVal indexSource As FW_PTF_SOURCE) As String
                Get
                    Select Case indexSource
                        Case FW_PTF_SOURCE.Bimodal : Return "Bimodal Grain Size Distribution"
                        Case FW_PTF_SOURCE.Unimodal : Return "Unimodal Grain Size Distribution"
                        Case Else : Return "Unimodal Grain Size Distribution"
                    End Select
                End Get
            End Property

            Public Property Peltatra_PTF_Predict() As Boolean
            Public Property Peltatra_PTF_Source As FW_PTF_SOURCE = FW_PTF_SOURCE.Unimodal

            Private _Packing_Porosity As Nullable(Of Double)
            Public Property Packing_Porosity() As Nullable(Of Double)
                Get
                    ' Reading the property clears a NaN or infinite value to Nothing, so such a
                    ' value never reads back.
                    If Not isPackingPorosityValid() Then
                        _Packing_Porosity = Nothing
                    End If
                    Return _Packing_Porosity

                End Get
                Set(ByVal value As Nullable(Of Double))
                    _Packing_Porosity = value
                End Set
            End Property
            Private Function isPackingPorosityValid() As Boolean
                If _Packing_Porosity.HasValue AndAlso Not Double.IsNaN(_Packing_Porosity.Value) AndAlso Not Double.IsInfinity(_Packing_Porosity.Value) Then
                    Return True
                Else
                    Return False
                End If
            End Function

            Public Property Peltatra_PTF_Error() As Nullable(Of Double)
            Public Property Peltatra_PTF_AEV() As Nullable(Of Double)
            Public Property Peltatra_PTF_Max_Slope() As Nullable(Of Double)

            Public Sub Accept(visitor As Visitor) Implements AcceptsVisitors.Accept
                visitor.Visit(Me)
            End Sub
        End Class

        <Serializable()>
        Public Class SWCC_ESTIMATION_GL
            Implements AcceptsVisitors

            Public Property Gupta_Predicted() As Boolean = False
            Public Property Gupta_Error() As Nullable(Of Double) = Nothing
            Public Sub Accept(visitor As Visitor) Implements AcceptsVisitors.Accept
                visitor.Visit(Me)
            End Sub
        End Class

        <Serializable()>
        Public Class SWCC_ESTIMATION_AP
            Implements AcceptsVisitors

            Public Shared ReadOnly Property GetAP_AlphaDisplayName(ByVal theAlphaValue As Nullable(Of Double)) As String
                Get
                    ' Select Case compares the Double exactly, so only these literal values get a
                    ' name; Nothing and any other value return Nothing. The names must match
                    ' GetAP_AlphaDicValue.
                    Select Case theAlphaValue
                        Case 1.285 : Return "Sand: 1.285"
                        Case 1.459 : Return "Sandy loam: 1.459"
                        Case 1.375 : Return "Loam: 1.375"
                        Case 1.15 : Return "Silt loam: 1.150"
                        Case 1.16 : Return "Clay: 1.160"
                        Case Else : Return Nothing
                    End Select
                End Get
            End Property

            Public Shared ReadOnly Property GetAP_AlphaDicValue(ByVal theAlphaDisplayName As String) As Nullable(Of Double)
                Get
                    Select Case theAlphaDisplayName
                        Case "Sand: 1.285" : Return 1.285
                        Case "Sandy loam: 1.459" : Return 1.459
                        Case "Loam: 1.375" : Return 1.375
                        Case "Silt loam: 1.150" : Return 1.15
                        Case "Clay: 1.160" : Return 1.16
                        Case Else : Return Nothing
                    End Select
                End Get
            End Property

            Public Property Arya_Predicted() As Boolean
            Public Property Arya_Alpha() As Nullable(Of Double)
            Public Property Arya_Error() As Nullable(Of Double)
            Public Property Arya_AEV() As Nullable(Of Double)
            Public Property Arya_Max_Slope() As Nullable(Of Double)
            ''' <summary>
            ''' AlphaDic is excluded from XML serialization and rebuilt by the constructor.
            ''' </summary>
            <Xml.Serialization.XmlIgnore()>
            Public ReadOnly Property AlphaDic As List(Of String())

            Public Sub New()
                _AlphaDic = New List(Of String())
                'loam: 1.375, silt loam: 1.150, sand: 1.285, sandy loam: 1.459, clay: 1.160
                _AlphaDic.Clear()
                _AlphaDic.Add(New String() {"1.285", "Sand"})
                _AlphaDic.Add(New String() {"1.459", "Sandy loam"})
                _AlphaDic.Add(New String() {"1.375", "Loam"})
                _AlphaDic.Add(New String() {"1.150", "Silt loam"})
                _AlphaDic.Add(New String() {"1.160", "Clay"})
            End Sub
            Public Sub Accept(visitor As Visitor) Implements AcceptsVisitors.Accept
                visitor.Visit(Me)
            End Sub
        End Class

        <Serializable()>
        Public Class SWCC_ESTIMATION_S
            Implements AcceptsVisitors
            Public Property Scheinost_Predicted() As Boolean
            Public Property Scheinost_avg() As Nullable(Of Double)
            Public Property Scheinost_nvg() As Nullable(Of Double)
            Public Property Scheinost_mvg() As Nullable(Of Double)
            Public Property Scheinost_Residual_WC() As Nullable(Of Double)
            Public Property Scheinost_Error() As Nullable(Of Double)
            Public Property Scheinost_AEV() As Nullable(Of Double)
            Public Property Scheinost_Max_Slope() As Nullable(Of Double)

            Public Sub Accept(visitor As Visitor) Implements AcceptsVisitors.Accept
                visitor.Visit(Me)
            End Sub
        End Class

        <Serializable()>
        Public Class SWCC_ESTIMATION_R
            Implements AcceptsVisitors
            Public Property Rawls_Predicted() As Boolean
            Public Property Rawls_Bubbling_Press() As Nullable(Of Double)
            Public Property Rawls_Lambda() As Nullable(Of Double)
            Public Property Rawls_Error() As Nullable(Of Double)
            Public Property Rawls_AEV() As Nullable(Of Double)
            Public Property Rawls_Max_Slope() As Nullable(Of Double)

            Public Sub Accept(visitor As Visitor) Implements AcceptsVisitors.Accept
                visitor.Visit(Me)
            End Sub
        End Class

        <Serializable()>
        Public Class SWCC_ESTIMATION_V
            Implements AcceptsVisitors

            Public Property Vereecken_Predicted() As Boolean
            Public Property Vereecken_avg() As Nullable(Of Double)
            Public Property Vereecken_nvg() As Nullable(Of Double)
            Public Property Vereecken_mvg() As Nullable(Of Double)
            Public Property Vereecken_Residual_WC() As Nullable(Of Double)
            Public Property Vereecken_Error() As Nullable(Of Double)
            Public Property Vereecken_AEV() As Nullable(Of Double)
            Public Property Vereecken_Max_Slope() As Nullable(Of Double)

            Public Sub Accept(visitor As Visitor) Implements AcceptsVisitors.Accept
                visitor.Visit(Me)
            End Sub
        End Class

        <Serializable()>
        Public Class SWCC_ESTIMATION_T
            Implements AcceptsVisitors
            Public Property Tyler_Predicted() As Boolean
            Public Property Tyler_Alpha() As Nullable(Of Double)
            Public Property Tyler_Error() As Nullable(Of Double)
            Public Property Tyler_AEV() As Nullable(Of Double)
            Public Property Tyler_Max_Slope() As Nullable(Of Double)
            Public Sub Accept(visitor As Visitor) Implements AcceptsVisitors.Accept
                visitor.Visit(Me)
            End Sub
        End Class

        <Serializable()>
        Public Class SWCC_ESTIMATION_A
            Implements AcceptsVisitors
            Public Property Aubertin_Predicted() As Boolean
            Public Property Aubertin_Error() As Nullable(Of Double)
            Public Property Aubertin_AEV() As Nullable(Of Double)
            Public Property Aubertin_Max_Slope() As Nullable(Of Double)
            Public Property Aubertin_Method As AUBERTIN_METHOD_TYPE

            <Serializable()>
            Public Enum AUBERTIN_METHOD_TYPE
                NONE = 0
                AUBERTIN_FOR_GRANULAR_MATERIALS = 1
                AUBERTIN_FOR_PLASTIC_MATERIALS = 2
            End Enum

            Public Shared ReadOnly Property GetAubertinMethodName(ByVal AubertinMethodType As AUBERTIN_METHOD_TYPE) As String
                Get
                    Select Case AubertinMethodType
                        Case AUBERTIN_METHOD_TYPE.AUBERTIN_FOR_GRANULAR_MATERIALS : Return "Granular Materials"
                        Case AUBERTIN_METHOD_TYPE.AUBERTIN_FOR_PLASTIC_MATERIALS : Return "Plastic Materials"
                        Case Else : Return Nothing
                    End Select
                End Get
            End Property

            Public Shared ReadOnly Property GetAubertinMethodType(ByVal methodType As String) As AUBERTIN_METHOD_TYPE
                Get
                    Select Case methodType
                        Case "Granular Materials" : Return AUBERTIN_METHOD_TYPE.AUBERTIN_FOR_GRANULAR_MATERIALS
                        Case "Plastic Materials" : Return AUBERTIN_METHOD_TYPE.AUBERTIN_FOR_PLASTIC_MATERIALS
                        ' NONE makes Digi_Aubertin return False.
                        Case Else : Return AUBERTIN_METHOD_TYPE.NONE
                    End Select
                End Get
            End Property

            Public Sub Accept(visitor As Visitor) Implements AcceptsVisitors.Accept
                visitor.Visit(Me)
            End Sub
        End Class

        <Serializable()>
        Public Class SWCC_ESTIMATION_GENERAL
            Implements AcceptsVisitors

            Public Property SWCC_Test_Method() As String = ""
            Public Property SWCC_Technician() As String = ""
            Public Property SWCC_Lab_Name() As String = ""
            Public Property SWCC_Lab_Location() As String = ""
            Public Property SWCC_Lab_Notes() As String = ""
            ''' <summary>
            ''' The test date defaults to the moment the object is created.
            ''' </summary>
            Public Property SWCC_Test_Date() As DateTime = DateTime.Now
            Public Property WaterContent_Type() As WATER_CONTENT_TYPE = WATER_CONTENT_TYPE.VWC

            Public Sub Accept(visitor As Visitor) Implements AcceptsVisitors.Accept
                visitor.Visit(Me)
            End Sub
        End Class

        <Serializable()>
        Public Enum WATER_CONTENT_TYPE
            VWC = 0
            GWC = 1
        End Enum
    End Class

End Namespace
