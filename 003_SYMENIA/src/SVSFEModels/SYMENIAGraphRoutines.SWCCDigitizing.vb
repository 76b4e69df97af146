' Turns a soil's water-retention settings into the suction and water-content point lists that the
' SWCC graph draws, along with legend text, marker, line and colour codes and an R-squared string.
' Seep_Digi_SWCC_Total is the dispatcher: it reads the requested method, gathers parameters from
' GeneralCode (Get_Theta_S, Find_Param, Get_ResidualVWC) and hands them to Digi_SWCC,
' Digi_SWCC_Linear or Digi_SWCCPeltatra2Point, which sample the curve across the suction range
' from Get_FitEstimationLimits. Laboratory, vertical-AEV, construction and solver-result branches
' assemble their points in place instead. Results go back through ByRef lists, so depending on the
' branch the caller's list objects are replaced, cleared or appended to. The two saturated-line
' entry points share one private helper that draws a flat line at the saturated water content.
Imports SYMENIA.CalroTec.Geometry
Imports SYMENIA.SVSFEModels.Materials
Imports SYMENIA.SVSFEModels.Materials.SVFlux

Namespace SVSFEModels

    Partial Public Class SYMENIAGraphRoutines

        ''' <summary>
        ''' Fills x_values and y_values with the curve for theswccMethod and returns a count; the
        ''' legend and style outputs are set only by branches that get that far. Returns 0 on an
        ''' explicit failure or a caught exception, and -1 when a branch leaves before counting
        ''' anything. When SuctionList and VWCList hold points, the curve is scored against them.
        ''' The solver-result branch fills them so that later calls can use them.
        ''' </summary>
        Public Shared Function Seep_Digi_SWCC_Total(aSoil As SVSFEModels.Materials.OneSoil, theswccMethod As SVSFEModels.Materials.SVFlux.SWCC.SWCC_METHOD,
                                              ByRef x_values As List(Of Double),
                                              ByRef y_values As List(Of Double),
                                              ByRef sLegend As String,
                                              ByRef nMarker As Integer,
                                              ByRef nLine As Integer,
                                              ByRef nColor As Integer,
                                              ByRef fStress As Double,
                                              ByRef nGallery As Integer,
                                              nPts As Integer,
                                              blnShowMsg As Boolean,
                                              objSYMENIAModel As Model.LanroRenModel,
                                              Optional ByRef SWCCRSquared As String = "",
                                              Optional currentTimestep As Integer = -1,
                                              Optional currentStateNumber As Integer = -1,
                                              Optional currentRegionIndex As Integer = -1,
                                              Optional currentLayerName As String = "",
                                              Optional ByRef SuctionList As List(Of Double) = Nothing,
                                              Optional ByRef VWCList As List(Of Double) = Nothing,
                                              Optional intStage As Integer = -1,
                                              Optional blnDataPointsInsteadEquationForMatVer As Boolean = False) As Integer

            ' nCnt starts at -1, so a branch that leaves before counting returns -1. The saturated
            ' and solver-result branches count up from here, so when the lists start empty they
            ' return one less than the number of points they add.
            Dim nCnt = -1, dX As Double
            ' Every parameter slot starts at Double.MinValue, so a slot that no Find_Param call
            ' writes keeps that value rather than a leftover zero.
            Dim suction_value As Double = Double.MinValue, fa As Double = Double.MinValue, m As Double, n As Double, D As Double
            Dim F As Double = Double.MinValue, G As Double = Double.MinValue, H As Double = Double.MinValue, PHI As Double = Double.MinValue, Q1 As Double = Double.MinValue, Q2 As Double = Double.MinValue, Q3 As Double = Double.MinValue, Q4 As Double = Double.MinValue, Q5 As Double = Double.MinValue
            ' The zz slots only receive Find_Param's positional outputs. Which fit parameter lands
            ' in which slot depends on the method code passed, so one slot carries different
            ' quantities in different branches.
            Dim zz1 As Double = Double.MinValue, zz2 As Double = Double.MinValue, zz3 As Double = Double.MinValue, zz4 As Double = Double.MinValue, zz5 As Double = Double.MinValue, zz6 As Double = Double.MinValue, zz7 As Double = Double.MinValue, zz8 As Double = Double.MinValue, zz9 As Double = Double.MinValue, zz10 As Double = Double.MinValue
            Dim zz_180 As Double = Double.MinValue, zz_181 As Double = Double.MinValue, zz_199 As Double = Double.MinValue, zz_199_3 As Double = Double.MinValue, zz_225 As Double = Double.MinValue, zz_19 As Double = Double.MinValue, zz_36 As Double = Double.MinValue, zz_3 As Double = Double.MinValue, zz_20 As Double = Double.MinValue, zz_USER_SWCC As Double = Double.MinValue, zz_2Point As Double = Double.MinValue
            Dim a_value As Double = Double.MinValue, c_value As Double = Double.MinValue, d_value As Double = Double.MinValue, theta_s As Double = Double.MinValue, AEV As Double = Double.MinValue, m_value As Double = Double.MinValue, n_value As Double = Double.MinValue, suct_r As Double = Double.MinValue, VWC_r As Double = Double.MinValue, AirEV As Double = Double.MinValue, slope As Double = Double.MinValue, ordinate As Double = Double.MinValue
            Dim Coefa As Double = Double.MinValue, slope_It As Double = Double.MinValue
            ' In the construction branches Get_Theta_S writes the saturated value into this
            ' variable, which is then passed to Digi_SWCC as thetaS.
            Dim vwc_multiplier As Double = 1.0#
            Dim tRes As Boolean

            ' Suction at which the saturated branch's straight line equals satVWC, taken from
            ' Get_SuctionCutoff.
            Dim suctionModified As Double = Double.MinValue
            ' Smallest positive suction on the digitized fitted curve; it is the left end of the
            ' horizontal segment in the construction lines.
            Dim suctionMinForAEV As Double = Double.MinValue

            Dim unitsstring As String = ""
            ' True for every software ID except RENLELOR. Forwarded unchanged to every Digi_SWCC
            ' call.
            Dim mayIncorrectUnitType = Not GlobalSettings.SoftwareID = GlobalSettings.SYMENIA_SOFTWARE.RENLELOR

            ' Any exception in the branches below is shown in a message box and turns into a
            ' return value of 0.
            Try

                ' The model's unit type; Digi_SWCC may replace it with the soil's own unit when
                ' mayIncorrectUnitType is True.
                Dim unitType As GeneralDEF.UNIT_TYPE = objSYMENIAModel.svFEModelDataSource.GlobalModelSettings.UnitType
                ' Only the Peltatra two-point branch reads unitsstring, to choose its end suction.
                unitsstring = GeneralDEF.UNITS.GetUnits(GlobalSettings.SoftwareID,
                                                        objSYMENIAModel.svFEModelDataSource.GlobalModelSettings.UnitType,
                                                        objSYMENIAModel.svFEModelDataSource.GlobalModelSettings.UnitS.time,
                                                        "Stress", "")

                ' Working copies used only by the Linear branch.
                Dim suction As List(Of Double)
                Dim input As List(Of Double)
                ' Each case fills the ByRef lists differently. Fitted methods clear and refill
                ' them through Digi_SWCC, and the laboratory cases swap in lists built from the
                ' soil data. The construction, vertical-AEV and solver-result cases append to
                ' whatever the caller passed.
                Select Case theswccMethod
                    Case SWCC.SWCC_METHOD.None
                        ' A curve is drawn only for a soil whose SVFlux settings exist and whose
                        ' material type is SATURATED. Any other soil leaves the lists untouched
                        ' and nCnt at -1.
                        If IsNothing(aSoil.SoilSettings_SVFlux) Then
                        ElseIf aSoil.SoilSettings_SVFlux.MaterialType <> SEEP_MATERIAL_TYPE.SATURATED Then
                        Else

                            Dim vw_1 As Double = 0.0F
                            Dim aevMax As Double = 0.0F
                            Dim t_flag As Boolean

                            ' The cutoff is the suction at which the line below passes through
                            ' satVWC.
                            suctionModified = GeneralCode.Get_SuctionCutoff(SYMENIA.SVSFEModels.Materials.SVFlux.SWCC.SWCC_METHOD.None, aSoil)

                            ' Only aevMax, the upper suction end, is used from these limits; the
                            ' lower end is replaced by a fixed 0.001 on the next line.
                            GeneralCode.Get_FitEstimationLimits(SYMENIA.SVSFEModels.Materials.SVFlux.SWCC.SWCC_METHOD.None, unitType, aSoil,
                            suction_value, aevMax, fa, t_flag)
                            suction_value = 0.001


                            ' Natural-log step that splits the range into nPts intervals. Example:
                            ' aevMax = 1000 and nPts = 6 give (ln 1000 - ln 0.001) / 6 = ln 10.
                            ' The suctions are then 0.001, 0.01, ..., 1000, seven points.
                            dX = (Math.Log(aevMax) - Math.Log(suction_value)) / nPts
                            ' The loop ends on the equality test below, or never starts when
                            ' aevMax is under 0.001; in that case no point is added.
                            Do While suction_value <= aevMax
                                ' Straight line of slope mv through (suctionModified, satVWC), so
                                ' water content falls as suction rises. Example: mv = 0.0001,
                                ' satVWC = 0.4 and a cutoff of 0 give 0.4 - 0.1 = 0.3 at suction
                                ' 1000.
                                vw_1 = aSoil.SoilSettings_SVFlux.mv * (-suction_value + suctionModified) + aSoil.SoilSettings_General.satVWC
                                ' The floor keeps the plotted water content positive at large
                                ' suctions or with a steep mv.
                                If vw_1 < 0.0001 Then
                                    vw_1 = 0.0001
                                End If
                                x_values.Add(suction_value)
                                y_values.Add(vw_1)

                                nCnt = nCnt + 1

                                ' An exact comparison works here because the clamp below assigns
                                ' aevMax itself to the final step.
                                If suction_value = aevMax Then
                                    Exit Do
                                End If

                                ' Steps in log space so that the points are evenly spaced on a
                                ' logarithmic suction axis.
                                suction_value = Math.Log(suction_value) + dX
                                suction_value = Math.Exp(suction_value)

                                ' Clamping makes the final point land exactly on aevMax even when
                                ' rounding overshoots it.
                                If suction_value > aevMax Then
                                    suction_value = aevMax
                                End If

                            Loop

                            sLegend = "Saturated"
                            nMarker = 14
                            nLine = 0
                            nColor = 10

                            ' R-squared is computed only when there are reference points. Copies
                            ' of all four lists are passed, so any change the scoring call makes
                            ' stays off the plotted lists.
                            If Not SuctionList Is Nothing AndAlso SuctionList.Count > 0 Then
                                Dim rsqd As Double
                                rsqd = GeneralCode.RSquared_LabData(x_values.Count, New List(Of Double)(x_values), New List(Of Double)(y_values), aSoil.SoilSettings_General.satVWC, SuctionList.Count,
                        New List(Of Double)(SuctionList), New List(Of Double)(VWCList), -1)
                                ' Four decimals; for example 0.98765 becomes 0.9877.
                                SWCCRSquared = String.Format("{0:F4}", rsqd)
                            Else
                                SWCCRSquared = ""
                            End If

                        End If

                    ' Assigning new lists to the ByRef parameters hands the caller fresh objects,
                    ' so the sort below reorders those and not the soil's stored lists.
                    Case SWCC.SWCC_METHOD.LaboratoryData
                        If Not aSoil.SoilData.VoledUserSuction Is Nothing Then
                            x_values = New List(Of Double)(aSoil.SoilData.VoledUserSuction)
                            y_values = New List(Of Double)(aSoil.SoilData.VoledWater_Content)
                        End If
                        ' Without stored suctions the caller's lists are kept and nCnt is their
                        ' count. Here nCnt is the full count, not the count minus one.
                        nCnt = x_values.Count
                        If nCnt > 0 Then
                            ' Reorders both lists together into ascending order so that
                            ' consecutive points join in sequence; the call takes the y list
                            ' before the x list.
                            Call SYMENIAUtilities.Algorithms.Bubble_Sort_Ascending_ForDoubleList(x_values.Count, y_values, x_values)
                        End If
                        sLegend = SWCC.GetSWCCMethodTitle(SWCC.SWCC_METHOD.LaboratoryData)
                        nMarker = 4
                        nLine = 5
                        nColor = 2
                        ' nGallery is set only by the laboratory, construction, vertical-AEV and
                        ' interpolated branches; every other branch leaves the caller's value as
                        ' it was.
                        nGallery = 18

                        If Not SuctionList Is Nothing AndAlso SuctionList.Count > 0 Then
                            Dim rsqd As Double
                            rsqd = GeneralCode.RSquared_LabData(x_values.Count, New List(Of Double)(x_values), New List(Of Double)(y_values), aSoil.SoilSettings_General.satVWC, SuctionList.Count,
                        New List(Of Double)(SuctionList), New List(Of Double)(VWCList), -1)
                            SWCCRSquared = String.Format("{0:F4}", rsqd)
                        Else
                            SWCCRSquared = ""
                        End If


                    ' Gravimetric contents are stored as fractions and plotted in percent, so 0.25
                    ' becomes 25.
                    Case SWCC.SWCC_METHOD.LaboratoryDataGWC
                        If Not aSoil.SoilData.VoledUserSuction Is Nothing Then
                            x_values = New List(Of Double)(aSoil.SoilData.VoledUserSuction)
                            y_values = New List(Of Double)(aSoil.SoilData.GravWater_Content)

                            For i = 0 To y_values.Count - 1
                                y_values(i) = y_values(i) * 100
                            Next

                        End If
                        nCnt = x_values.Count
                        If nCnt > 0 Then
                            Call SYMENIAUtilities.Algorithms.Bubble_Sort_Ascending_ForDoubleList(x_values.Count, y_values, x_values)
                        End If
                        sLegend = SWCC.GetSWCCMethodTitle(SWCC.SWCC_METHOD.LaboratoryDataGWC)
                        nMarker = 4
                        nLine = 5
                        nColor = 2
                        nGallery = 18

                    ' Saturation values are plotted as stored, without scaling. This branch and
                    ' the GWC branch compute no R-squared.
                    Case SWCC.SWCC_METHOD.LaboratoryDataSatruation
                        If Not aSoil.SoilData.VoledUserSuction Is Nothing Then
                            x_values = New List(Of Double)(aSoil.SoilData.VoledUserSuction)
                            y_values = New List(Of Double)(aSoil.SoilData.VoledUserSaturation)
                        End If
                        nCnt = x_values.Count
                        If nCnt > 0 Then
                            Call SYMENIAUtilities.Algorithms.Bubble_Sort_Ascending_ForDoubleList(x_values.Count, y_values, x_values)
                        End If
                        sLegend = SWCC.GetSWCCMethodTitle(SWCC.SWCC_METHOD.LaboratoryDataSatruation)
                        nMarker = 4
                        nLine = 5
                        nColor = 2
                        nGallery = 18
                    ' Builds straight construction lines around the soil's own fitted curve. The
                    ' fit is digitized into phis/vwcs, and Determine_AirEntry_Generic finds an
                    ' intersection point on it. The result is a polyline from the smallest
                    ' positive suction along the top level to the AEV, then down through the
                    ' intersection to a residual point and the curve's last point.
                    Case SWCC.SWCC_METHOD.AEV_Construction_SATURATION, SWCC.SWCC_METHOD.AEV_Construction_GWC,
                         SWCC.SWCC_METHOD.AEV_Construction_VWC, SWCC.SWCC_METHOD.Evap_Construction

                        vwc_multiplier = 1.0#
                        ' phis and vwcs hold the digitized fitted curve. They are working lists
                        ' and are not returned, although their last point can be copied into the
                        ' result.
                        Dim phis As New List(Of Double)
                        Dim vwcs As New List(Of Double)
                        Dim IntersectPoint As New SIMPLE_2D_POINT_D

                        ' Branches on the soil's stored fit method, not on theswccMethod, because
                        ' the construction is drawn over that fit.
                        Select Case aSoil.SoilSettings_SVFlux.swccMethod

                            Case SWCC.SWCC_METHOD.BrooksAndCorey

                                ' AEV validity is checked first and reported in a message box
                                ' whatever blnShowMsg says; an invalid AEV ends the call with 0.
                                If Not aSoil.SeepSoilBC.IsAEVValid Then
                                    MessageBox.Show("AEV value is not valid, AEV line cannot be displayed.", "Brooks and Corey AEV Check", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                                    Return 0
                                End If

                                ' AEV, residual suction and residual water content come from the
                                ' stored fit. They are used later unless the Evap solver result
                                ' replaces them.
                                AEV = aSoil.SeepSoilBC.AEV
                                suct_r = aSoil.SeepSoilBC.Residual_Suction
                                VWC_r = aSoil.SeepSoilBC.VWC_RSS
                                ' Get_Theta_S writes the saturated value into vwc_multiplier.
                                ' Find_Param with code 6 then fills m_value and n_value, the
                                ' parameters this branch digitizes with.
                                If Not GeneralCode.Get_Theta_S(aSoil, blnShowMsg, vwc_multiplier) Then
                                    Return 0
                                ElseIf GeneralCode.Find_Param(6, aSoil, intStage, blnShowMsg, m_value, n_value,
                                                          c_value, d_value, a_value, zz2, zz4, zz6, zz8, zz_181, zz_36, zz_225, zz_20) Then
                                Else
                                    Return 0
                                End If

                                ' Here Get_ResidualVWC writes its output into theta_s, which from
                                ' now on holds the residual water content. It becomes p3 for
                                ' Digi_SWCC and later the lower level of the construction line.
                                tRes = GeneralCode.Get_ResidualVWC(SYMENIA.SVSFEModels.Materials.SVFlux.SWCC.SWCC_METHOD.BrooksAndCorey,
                                                           aSoil, True, intStage, blnShowMsg, theta_s)


                                If tRes = True Then
                                    ' Digitizes the stored fit into phis/vwcs. The returned count
                                    ' is what Determine_AirEntry_Generic later receives as nCnt.
                                    nCnt = Digi_SWCC(unitType, aSoil, vwc_multiplier, m_value, n_value, theta_s, 0, SWCC.SWCC_METHOD.BrooksAndCorey, nPts,
                                                 phis, vwcs, mayIncorrectUnitType, Double.MinValue, Double.MinValue, Double.MinValue, Double.MinValue)
                                Else
                                    Return 0
                                End If


                            Case SWCC.SWCC_METHOD.Burdine

                                If Not aSoil.SeepSoilB.IsAEVValid Then
                                    MessageBox.Show("AEV value is not valid, AEV line cannot be displayed.", "Burdine AEV Check", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                                    Return 0
                                End If

                                ' Same steps as BrooksAndCorey, using the Burdine property set and
                                ' Find_Param code 19.
                                AEV = aSoil.SeepSoilB.AEV
                                suct_r = aSoil.SeepSoilB.Residual_Suction
                                VWC_r = aSoil.SeepSoilB.VWC_RSS
                                If Not GeneralCode.Get_Theta_S(aSoil, blnShowMsg, vwc_multiplier) Then
                                    Return 0
                                ElseIf GeneralCode.Find_Param(19, aSoil, intStage, blnShowMsg, m_value, n_value,
                                                          c_value, d_value, a_value, zz1, zz2, zz3, zz4, zz5, zz_36, zz_225, zz_20) Then
                                Else
                                    Return 0
                                End If
                                tRes = GeneralCode.Get_ResidualVWC(SYMENIA.SVSFEModels.Materials.SVFlux.SWCC.SWCC_METHOD.Burdine,
                                        aSoil, True, intStage, blnShowMsg, theta_s)


                                If tRes = True Then
                                    nCnt = Digi_SWCC(unitType, aSoil, vwc_multiplier, m_value, n_value, theta_s, 0, SWCC.SWCC_METHOD.Burdine, nPts, phis, vwcs, mayIncorrectUnitType, Double.MinValue, Double.MinValue, Double.MinValue, Double.MinValue)
                                Else
                                    Return 0
                                End If


                            Case SWCC.SWCC_METHOD.PeltatraAndXing

                                If Not aSoil.SeepSoilFX.IsAEVValid Then
                                    MessageBox.Show("AEV value is not valid, AEV line cannot be displayed.", "Peltatra AEV Check", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                                    Return 0
                                End If

                                AEV = aSoil.SeepSoilFX.AEV

                                suct_r = aSoil.SeepSoilFX.Residual_Suction
                                VWC_r = aSoil.SeepSoilFX.VWC_RSS
                                If Not GeneralCode.Get_Theta_S(aSoil, blnShowMsg, vwc_multiplier) Then
                                    Return 0
                                ElseIf GeneralCode.Find_Param(2, aSoil, intStage, blnShowMsg, m_value, n_value,
                                                          c_value, d_value, zz_199, zz_3, F, G, H, PHI, Q1, Q3, Q5) Then
                                Else
                                    Return 0
                                End If

                                tRes = GeneralCode.Get_ResidualVWC(SYMENIA.SVSFEModels.Materials.SVFlux.SWCC.SWCC_METHOD.PeltatraAndXing,
                                        aSoil, True, intStage, blnShowMsg, theta_s)


                                ' This branch digitizes with c_value and d_value from Find_Param
                                ' code 2, so the residual in theta_s does not shape the curve. It
                                ' is still used for the construction levels. If Get_ResidualVWC
                                ' fails, the branch carries on with an empty phis instead of
                                ' returning 0.
                                If tRes = True Then
                                    nCnt = Digi_SWCC(unitType, aSoil, vwc_multiplier, m_value, n_value, c_value, d_value, SWCC.SWCC_METHOD.PeltatraAndXing, nPts, phis, vwcs, mayIncorrectUnitType, Double.MinValue, Double.MinValue, Double.MinValue, Double.MinValue)
                                End If


                            Case SWCC.SWCC_METHOD.Gardner

                                If Not aSoil.SeepSoilG.IsAEVValid Then
                                    MessageBox.Show("AEV value is not valid, AEV line cannot be displayed.", "Gardner AEV Check", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                                    Return 0
                                End If

                                AEV = aSoil.SeepSoilG.AEV
                                suct_r = aSoil.SeepSoilG.Residual_Suction
                                VWC_r = aSoil.SeepSoilG.VWC_RSS
                                If Not GeneralCode.Get_Theta_S(aSoil, blnShowMsg, vwc_multiplier) Then
                                    Return 0
                                ElseIf GeneralCode.Find_Param(5, aSoil, intStage, blnShowMsg, m_value, n_value,
                                                          c_value, d_value, zz_3, zz_199_3, zz5, zz6, zz7, zz_36, zz_225, zz_20, zz8) Then
                                Else
                                    Return 0
                                End If

                                tRes = GeneralCode.Get_ResidualVWC(SYMENIA.SVSFEModels.Materials.SVFlux.SWCC.SWCC_METHOD.Gardner,
                                        aSoil, True, intStage, blnShowMsg, theta_s)


                                ' As in PeltatraAndXing, a failed residual lookup does not return
                                ' here, so phis stays empty and nCnt stays -1 for the air-entry
                                ' step.
                                If tRes = True Then
                                    nCnt = Digi_SWCC(unitType, aSoil, vwc_multiplier, m_value, n_value, theta_s, 0, SWCC.SWCC_METHOD.Gardner, nPts, phis, vwcs, mayIncorrectUnitType, Double.MinValue, Double.MinValue, Double.MinValue, Double.MinValue)
                                End If


                            Case SWCC.SWCC_METHOD.GitiranaAndPeltatra

                                If Not aSoil.SeepSoilGF.IsAEVValid Then
                                    MessageBox.Show("AEV value is not valid, AEV line cannot be displayed.", "Gitirana and Peltatra AEV Check", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                                    Return 0
                                End If

                                AEV = aSoil.SeepSoilGF.AEV

                                suct_r = aSoil.SeepSoilGF.Residual_Suction
                                VWC_r = aSoil.SeepSoilGF.VWC_RSS
                                If Not GeneralCode.Get_Theta_S(aSoil, blnShowMsg, vwc_multiplier) Then
                                    Return 0
                                ElseIf GeneralCode.Find_Param(8, aSoil, intStage, blnShowMsg, m_value, n_value,
                                                          c_value, d_value, zz1, zz2, zz3, zz4, zz5, zz6, zz7, zz8, zz9) Then
                                Else
                                    Return 0
                                End If
                                tRes = GeneralCode.Get_ResidualVWC(SYMENIA.SVSFEModels.Materials.SVFlux.SWCC.SWCC_METHOD.GitiranaAndPeltatra,
                                        aSoil, True, intStage, blnShowMsg, theta_s)


                                If tRes = True Then
                                    ' Digitized with c_value and d_value like PeltatraAndXing, but
                                    ' here a failed residual lookup returns 0.
                                    nCnt = Digi_SWCC(unitType, aSoil, vwc_multiplier, m_value, n_value, c_value, d_value, SWCC.SWCC_METHOD.GitiranaAndPeltatra, nPts, phis, vwcs, mayIncorrectUnitType, Double.MinValue, Double.MinValue, Double.MinValue, Double.MinValue)
                                Else
                                    Return 0
                                End If

                            Case SWCC.SWCC_METHOD.vanGenuchten

                                If Not aSoil.SeepSoilVG.IsAEVValid Then
                                    MessageBox.Show("AEV value is not valid, AEV line cannot be displayed.", "van Genuchten AEV Check", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                                    Return 0
                                End If

                                AEV = aSoil.SeepSoilVG.AEV

                                suct_r = aSoil.SeepSoilVG.Residual_Suction
                                VWC_r = aSoil.SeepSoilVG.VWC_RSS
                                If Not GeneralCode.Get_Theta_S(aSoil, blnShowMsg, vwc_multiplier) Then
                                    Return 0
                                ElseIf GeneralCode.Find_Param(3, aSoil, intStage, blnShowMsg, m_value, n_value,
                                                          c_value, zz_19, zz_36, zz_225, zz_20, Coefa, zz6, zz7, zz10, zz8, zz9) Then
                                Else
                                    Return 0
                                End If

                                tRes = GeneralCode.Get_ResidualVWC(SYMENIA.SVSFEModels.Materials.SVFlux.SWCC.SWCC_METHOD.vanGenuchten,
                                        aSoil, True, intStage, blnShowMsg, theta_s)


                                If tRes = True Then
                                    ' Passes c_value and the residual theta_s as the third and
                                    ' fourth parameters. Find_Param code 3 puts the shape
                                    ' parameters in m_value, n_value and c_value.
                                    nCnt = Digi_SWCC(unitType, aSoil, vwc_multiplier, m_value, n_value, c_value, theta_s, SWCC.SWCC_METHOD.vanGenuchten, nPts, phis, vwcs, mayIncorrectUnitType, Double.MinValue, Double.MinValue, Double.MinValue, Double.MinValue)
                                Else
                                    Return 0
                                End If

                            Case SWCC.SWCC_METHOD.vanGenuchtenAndMualem

                                If Not aSoil.SeepSoilVGM.IsAEVValid Then
                                    MessageBox.Show("AEV value is not valid, AEV line cannot be displayed.", "van Genuchten and Mualem AEV Check", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                                    Return 0
                                End If

                                AEV = aSoil.SeepSoilVGM.AEV

                                suct_r = aSoil.SeepSoilVGM.Residual_Suction
                                VWC_r = aSoil.SeepSoilVGM.VWC_RSS
                                If Not GeneralCode.Get_Theta_S(aSoil, blnShowMsg, vwc_multiplier) Then
                                    Return 0
                                ElseIf GeneralCode.Find_Param(4, aSoil, intStage, blnShowMsg, m_value, n_value,
                                                          zz6, c_value, d_value, zz_36, zz_225, zz_20, zz4, zz5, zz7, zz10, theta_s) Then
                                Else
                                    Return 0
                                End If
                                ' Find_Param code 4 also writes theta_s, but Get_ResidualVWC
                                ' overwrites it here, so the residual value is the one that
                                ' counts.
                                tRes = GeneralCode.Get_ResidualVWC(SYMENIA.SVSFEModels.Materials.SVFlux.SWCC.SWCC_METHOD.vanGenuchtenAndMualem,
                                        aSoil, True, intStage, blnShowMsg, theta_s)


                                If tRes = True Then
                                    nCnt = Digi_SWCC(unitType, aSoil, vwc_multiplier, m_value, n_value, theta_s, 0, SWCC.SWCC_METHOD.vanGenuchtenAndMualem, nPts, phis, vwcs, mayIncorrectUnitType, Double.MinValue, Double.MinValue, Double.MinValue, Double.MinValue)
                                Else
                                    Return 0
                                End If

                            ' Any other stored fit method has no construction and ends the call
                            ' with 0.
                            Case Else
                                Return 0
                        End Select

                        nMarker = 14
                        nLine = 1
                        nColor = 0
                        nGallery = 0

                        ' Evap_Construction takes its title from method code 87. The other
                        ' construction methods rename the stored fit's title, putting
                        ' 'Construction' wherever 'Fit' appears.
                        If theswccMethod = SWCC.SWCC_METHOD.Evap_Construction Then
                            sLegend = SWCC.GetSWCCMethodTitle(87) & " Construction"
                        Else
                            sLegend = SWCC.GetSWCCMethodTitle(aSoil.SoilSettings_SVFlux.swccMethod).Replace("Fit", "Construction")
                        End If

                        ' Stays Nothing except for Evap_Construction; the per-method cases below
                        ' test it to decide whether to recompute the line.
                        Dim oneSoilResult As SVSFEModels.Materials.OneSoil = Nothing
                        Dim aev_max_Eval As Double = Double.NaN

                        ' Only the Evap construction refits. The material solver runs the SWCC fit
                        ' on a DeepClone of the soil, and its result replaces aSoil for the rest
                        ' of the call. aSoil is ByVal, so the caller's reference still points at
                        ' its own soil.
                        If theswccMethod = SWCC.SWCC_METHOD.Evap_Construction Then

                            Dim clonespat As SVSFEModels.Materials.OneSoil = SYMENIA.CalroTec.Extensions.CloneExtensions.DeepClone(aSoil, False)

                            oneSoilResult = SYMENIA.SYMENIAUtilities.SYMENIAMaterialSolver.ExecuteMaterialSolver(objSYMENIAModel, clonespat, SYMENIA.SVSFEModels.GeneralDEF.FITTING_ESTIMATION_NAME.SWCC_FIT, True)
                            aSoil = oneSoilResult

                        End If

                        ' Determine_AirEntry_Generic works on the digitized curve and supplies
                        ' IntersectPoint; a False result ends the call with 0.
                        If GeneralCode.Determine_AirEntry_Generic(nCnt, phis, vwcs, m, F, n, D, IntersectPoint) = True Then

                            Select Case theswccMethod
                                Case SWCC.SWCC_METHOD.Evap_Construction, SWCC.SWCC_METHOD.AEV_Construction_SATURATION, SWCC.SWCC_METHOD.AEV_Construction_GWC, SWCC.SWCC_METHOD.AEV_Construction_VWC

                                    ' phis can start at 0 when Digi_SWCC falls back to linear
                                    ' spacing, so the first strictly positive suction is taken. If
                                    ' there is none, the value stays Double.MinValue.
                                    For Each ph As Double In phis
                                        If ph > 0 Then
                                            suctionMinForAEV = ph
                                            Exit For
                                        End If
                                    Next

                                    ' For each fit method the top level starts as the stored
                                    ' VWC_AEV. When a solver result exists, the AEV and the line
                                    ' through (AEV, satVWC) and IntersectPoint are recomputed.
                                    ' Each case repeats the same arithmetic on a different
                                    ' property set.
                                    Select Case aSoil.SoilSettings_SVFlux.swccMethod
                                        Case SWCC.SWCC_METHOD.BrooksAndCorey

                                            aev_max_Eval = aSoil.SeepSoilBC.VWC_AEV

                                            If Not oneSoilResult Is Nothing Then

                                                AEV = oneSoilResult.SeepSoilBC.AEV
                                                ' Slope per decade of suction. Example: satVWC =
                                                ' 0.4, AEV = 10 and IntersectPoint = (1000, 0.1)
                                                ' give (0.1 - 0.4) / (3 - 1) = -0.15.
                                                slope_It = (IntersectPoint.Y - aSoil.SoilSettings_General.satVWC) / (Math.Log10(IntersectPoint.X) - Math.Log10(AEV))
                                                ' Intercept of that line at log10(suction) = 0. With
                                                ' the numbers above it is 0.15 * 1 + 0.4 = 0.55.
                                                ordinate = -slope_It * Math.Log10(AEV) + aSoil.SoilSettings_General.satVWC

                                                ' When the refit's saturated value differs from its
                                                ' VWC_AEV, the top level becomes satVWC and the
                                                ' residual suction is moved onto the line. Otherwise
                                                ' only the residual water content changes.
                                                If Not aSoil.SoilSettings_General.satVWC = oneSoilResult.SeepSoilBC.VWC_AEV Then

                                                    VWC_r = oneSoilResult.SeepSoilBC.Residual_VWC
                                                    aev_max_Eval = oneSoilResult.SoilSettings_General.satVWC

                                                    Dim tempSuctIntr = (theta_s - ordinate) / slope_It
                                                    ' Suction at which the line reaches theta_s. With
                                                    ' theta_s = 0.05, (0.05 - 0.55) / -0.15 = 3.33, so
                                                    ' suct_r = 10^3.33, about 2154.
                                                    suct_r = 10 ^ tempSuctIntr
                                                Else
                                                    VWC_r = oneSoilResult.SeepSoilBC.VWC_RSS
                                                End If

                                            End If

                                        Case SWCC.SWCC_METHOD.Burdine
                                            aev_max_Eval = aSoil.SeepSoilB.VWC_AEV

                                            If Not oneSoilResult Is Nothing Then

                                                AEV = oneSoilResult.SeepSoilB.AEV
                                                slope_It = (IntersectPoint.Y - aSoil.SoilSettings_General.satVWC) / (Math.Log10(IntersectPoint.X) - Math.Log10(AEV))
                                                ordinate = -slope_It * Math.Log10(AEV) + aSoil.SoilSettings_General.satVWC

                                                If Not aSoil.SoilSettings_General.satVWC = oneSoilResult.SeepSoilB.VWC_AEV Then

                                                    VWC_r = oneSoilResult.SeepSoilB.Residual_VWC
                                                    aev_max_Eval = oneSoilResult.SoilSettings_General.satVWC

                                                    Dim tempSuctIntr = (theta_s - ordinate) / slope_It
                                                    suct_r = 10 ^ tempSuctIntr
                                                Else
                                                    VWC_r = oneSoilResult.SeepSoilB.VWC_RSS
                                                End If

                                            End If

                                        Case SWCC.SWCC_METHOD.PeltatraAndXing

                                            aev_max_Eval = aSoil.SeepSoilFX.VWC_AEV

                                            If Not oneSoilResult Is Nothing Then

                                                AEV = oneSoilResult.SeepSoilFX.AEV
                                                slope_It = (IntersectPoint.Y - aSoil.SoilSettings_General.satVWC) / (Math.Log10(IntersectPoint.X) - Math.Log10(AEV))
                                                ordinate = -slope_It * Math.Log10(AEV) + aSoil.SoilSettings_General.satVWC

                                                If Not aSoil.SoilSettings_General.satVWC = oneSoilResult.SeepSoilFX.VWC_AEV Then

                                                    VWC_r = oneSoilResult.SeepSoilFX.Residual_VWC
                                                    aev_max_Eval = oneSoilResult.SoilSettings_General.satVWC

                                                    Dim tempSuctIntr = (theta_s - ordinate) / slope_It
                                                    suct_r = 10 ^ tempSuctIntr
                                                Else
                                                    VWC_r = oneSoilResult.SeepSoilFX.VWC_RSS
                                                End If

                                            End If

                                        Case SWCC.SWCC_METHOD.Gardner

                                            aev_max_Eval = aSoil.SeepSoilG.VWC_AEV

                                            If Not oneSoilResult Is Nothing Then

                                                AEV = oneSoilResult.SeepSoilG.AEV
                                                slope_It = (IntersectPoint.Y - aSoil.SoilSettings_General.satVWC) / (Math.Log10(IntersectPoint.X) - Math.Log10(AEV))
                                                ordinate = -slope_It * Math.Log10(AEV) + aSoil.SoilSettings_General.satVWC

                                                If Not aSoil.SoilSettings_General.satVWC = oneSoilResult.SeepSoilG.VWC_AEV Then

                                                    VWC_r = oneSoilResult.SeepSoilG.Residual_VWC
                                                    aev_max_Eval = oneSoilResult.SoilSettings_General.satVWC

                                                    Dim tempSuctIntr = (theta_s - ordinate) / slope_It
                                                    suct_r = 10 ^ tempSuctIntr
                                                Else
                                                    VWC_r = oneSoilResult.SeepSoilG.VWC_RSS
                                                End If

                                            End If

                                        Case SWCC.SWCC_METHOD.GitiranaAndPeltatra

                                            aev_max_Eval = aSoil.SeepSoilGF.VWC_AEV

                                            If Not oneSoilResult Is Nothing Then

                                                AEV = oneSoilResult.SeepSoilGF.AEV
                                                slope_It = (IntersectPoint.Y - aSoil.SoilSettings_General.satVWC) / (Math.Log10(IntersectPoint.X) - Math.Log10(AEV))
                                                ordinate = -slope_It * Math.Log10(AEV) + aSoil.SoilSettings_General.satVWC

                                                If Not aSoil.SoilSettings_General.satVWC = oneSoilResult.SeepSoilGF.VWC_AEV Then

                                                    VWC_r = oneSoilResult.SeepSoilGF.Residual_VWC
                                                    aev_max_Eval = oneSoilResult.SoilSettings_General.satVWC

                                                    Dim tempSuctIntr = (theta_s - ordinate) / slope_It
                                                    suct_r = 10 ^ tempSuctIntr
                                                Else
                                                    VWC_r = oneSoilResult.SeepSoilGF.VWC_RSS
                                                End If

                                            End If

                                        Case SWCC.SWCC_METHOD.vanGenuchtenAndMualem

                                            aev_max_Eval = aSoil.SeepSoilVGM.VWC_AEV

                                            If Not oneSoilResult Is Nothing Then

                                                AEV = oneSoilResult.SeepSoilVGM.AEV
                                                slope_It = (IntersectPoint.Y - aSoil.SoilSettings_General.satVWC) / (Math.Log10(IntersectPoint.X) - Math.Log10(AEV))
                                                ordinate = -slope_It * Math.Log10(AEV) + aSoil.SoilSettings_General.satVWC

                                                If Not aSoil.SoilSettings_General.satVWC = oneSoilResult.SeepSoilVGM.VWC_AEV Then

                                                    VWC_r = oneSoilResult.SeepSoilVGM.Residual_VWC
                                                    aev_max_Eval = oneSoilResult.SoilSettings_General.satVWC

                                                    Dim tempSuctIntr = (theta_s - ordinate) / slope_It
                                                    suct_r = 10 ^ tempSuctIntr
                                                Else
                                                    VWC_r = oneSoilResult.SeepSoilVGM.VWC_RSS
                                                End If

                                            End If

                                        Case SWCC.SWCC_METHOD.vanGenuchten

                                            aev_max_Eval = aSoil.SeepSoilVG.VWC_AEV

                                            If Not oneSoilResult Is Nothing Then
                                                AEV = oneSoilResult.SeepSoilVG.AEV
                                                slope_It = (IntersectPoint.Y - aSoil.SoilSettings_General.satVWC) / (Math.Log10(IntersectPoint.X) - Math.Log10(AEV))
                                                ordinate = -slope_It * Math.Log10(AEV) + aSoil.SoilSettings_General.satVWC

                                                If Not aSoil.SoilSettings_General.satVWC = oneSoilResult.SeepSoilVG.VWC_AEV Then

                                                    VWC_r = oneSoilResult.SeepSoilVG.Residual_VWC
                                                    aev_max_Eval = oneSoilResult.SoilSettings_General.satVWC

                                                    Dim tempSuctIntr = (theta_s - ordinate) / slope_It
                                                    suct_r = 10 ^ tempSuctIntr
                                                Else
                                                    VWC_r = oneSoilResult.SeepSoilVG.VWC_RSS
                                                End If

                                            End If
                                        ' A stored fit outside these seven cases yields no
                                        ' construction and a return value of 0.
                                        Case Else
                                            Return 0
                                    End Select

                                    ' The Evap points use aev_max_Eval as the top level, which can
                                    ' be the refit's satVWC, instead of the soil's satVWC used by
                                    ' the other construction methods.
                                    If theswccMethod = SWCC.SWCC_METHOD.Evap_Construction Then

                                        x_values.Add(suctionMinForAEV)
                                        y_values.Add(aev_max_Eval)

                                        x_values.Add(AEV)
                                        y_values.Add(aev_max_Eval)

                                        x_values.Add(IntersectPoint.X)
                                        y_values.Add(IntersectPoint.Y)

                                        ' With a positive residual water content, the residual
                                        ' point goes in and then the curve's last point. Otherwise
                                        ' the line is extended down to the last digitized water
                                        ' content.
                                        If theta_s > 0 Then
                                            ' The residual point is kept only when suct_r is still
                                            ' positive after rounding to three decimals, so 0.0004
                                            ' is dropped and 0.0006 is kept.
                                            If Val(Format(suct_r, "0.000")) > 0 Then
                                                x_values.Add(suct_r)
                                                y_values.Add(VWC_r)
                                            End If

                                            x_values.Add(phis.Item(phis.Count - 1))
                                            y_values.Add(vwcs.Item(vwcs.Count - 1))
                                        ElseIf suct_r > 0 Then
                                            ' Uses slope_It and ordinate from the solver case
                                            ' above. Example: the last water content 0.1 on the
                                            ' line above gives (0.1 - 0.55) / -0.15 = 3, which is
                                            ' suction 1000.
                                            suct_r = 10 ^ ((vwcs.Item(vwcs.Count - 1) - ordinate) / slope_It)
                                            x_values.Add(suct_r)
                                            y_values.Add(vwcs.Item(vwcs.Count - 1))
                                        End If

                                    Else

                                        ' AEV construction without a refit. The top level is the
                                        ' soil's satVWC, and AEV is the stored fit's value read
                                        ' before digitizing.
                                        x_values.Add(suctionMinForAEV)
                                        y_values.Add(aSoil.SoilSettings_General.satVWC)

                                        x_values.Add(AEV)
                                        y_values.Add(aSoil.SoilSettings_General.satVWC)

                                        x_values.Add(IntersectPoint.X)
                                        y_values.Add(IntersectPoint.Y)

                                        ' Recomputed here because the cases above set slope_It and
                                        ' ordinate only when a refit exists.
                                        slope_It = (IntersectPoint.Y - aSoil.SoilSettings_General.satVWC) / (Math.Log10(IntersectPoint.X) - Math.Log10(AEV))
                                        ordinate = -slope_It * Math.Log10(AEV) + aSoil.SoilSettings_General.satVWC

                                        If theta_s > 0 Then
                                            ' Ends the line at theta_s and then continues to the
                                            ' last digitized point, so the construction meets the
                                            ' tail of the fitted curve.
                                            Dim tempSuctInt = (theta_s - ordinate) / slope_It
                                            x_values.Add(10 ^ tempSuctInt)
                                            y_values.Add(theta_s)

                                            x_values.Add(phis.Item(phis.Count - 1))
                                            y_values.Add(vwcs.Item(vwcs.Count - 1))
                                        Else
                                            ' Without a residual value the line runs down to the
                                            ' last digitized water content and stops there.
                                            Dim tempSuctInt = (vwcs.Item(vwcs.Count - 1) - ordinate) / slope_It
                                            x_values.Add(10 ^ tempSuctInt)
                                            y_values.Add(vwcs.Item(vwcs.Count - 1))
                                        End If

                                    End If

                                Case Else
                                    Return 0
                            End Select
                            ' The points were added in construction order, so they are sorted
                            ' together before plotting.
                            Call SYMENIAUtilities.Algorithms.Bubble_Sort_Ascending_ForDoubleList(x_values.Count, y_values, x_values)
                        Else
                            Return 0
                        End If

                        ' The constructions are worked out in volumetric terms. GWC converts each
                        ' level with specific gravity and void ratio and scales it to percent;
                        ' saturation goes through GWC without scaling.
                        If theswccMethod = SWCC.SWCC_METHOD.AEV_Construction_GWC Then

                            For index = 0 To y_values.Count - 1
                                y_values(index) = GeneralCode.VWCConvert2GWC(y_values(index), aSoil.SoilSettings_General.SpecificGravity,
                                                            aSoil.SoilSettings_General.VoidRatio) * 100
                            Next

                        ElseIf theswccMethod = SWCC.SWCC_METHOD.AEV_Construction_SATURATION Then

                            For index = 0 To y_values.Count - 1
                                y_values(index) =
                                    GeneralCode.GWCConvert2Satruation(GeneralCode.VWCConvert2GWC(y_values(index), aSoil.SoilSettings_General.SpecificGravity,
                                                            aSoil.SoilSettings_General.VoidRatio), aSoil.SoilSettings_General.SpecificGravity,
                                                            aSoil.SoilSettings_General.VoidRatio)
                            Next

                        End If

                        ' Count after conversion; it replaces the earlier digitizing count.
                        nCnt = x_values.Count
                    ' Draws a vertical line at the stored fit's AEV, from 0 up to a level that
                    ' matches the plotted quantity.
                    Case SWCC.SWCC_METHOD.AEV_Vertical_SATURATION, SWCC.SWCC_METHOD.AEV_Vertical_GWC, SWCC.SWCC_METHOD.AEV_Vertical

                        Dim aevValue As Double = Double.NaN

                        Select Case aSoil.SoilSettings_SVFlux.swccMethod
                            ' BrooksAndCorey and Gardner, like any method not listed, leave
                            ' aevValue at NaN for the IsValidDouble test below.
                            Case SWCC.SWCC_METHOD.BrooksAndCorey
                            Case SWCC.SWCC_METHOD.Burdine
                                ' Validity is checked before the AEV is read; an invalid value
                                ' ends the call with 0.
                                If Not aSoil.SeepSoilB.IsAEVValid Then
                                    MessageBox.Show("AEV value is not valid, Peltatra AEV line cannot be displayed.", "Peltatra AEV Check", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                                    Return 0
                                End If
                                aevValue = aSoil.SeepSoilB.AEV
                            Case SWCC.SWCC_METHOD.PeltatraAndXing
                                If Not aSoil.SeepSoilFX.IsAEVValid Then
                                    MessageBox.Show("AEV value is not valid, Peltatra AEV line cannot be displayed.", "Peltatra AEV Check", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                                    Return 0
                                End If
                                aevValue = aSoil.SeepSoilFX.AEV
                            Case SWCC.SWCC_METHOD.Gardner
                            Case SWCC.SWCC_METHOD.GitiranaAndPeltatra
                                If Not aSoil.SeepSoilGF.IsAEVValid Then
                                    MessageBox.Show("AEV value is not valid, Peltatra AEV line cannot be displayed.", "Peltatra AEV Check", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                                    Return 0
                                End If
                                aevValue = aSoil.SeepSoilGF.AEV
                            Case SWCC.SWCC_METHOD.vanGenuchten
                                If Not aSoil.SeepSoilVG.IsAEVValid Then
                                    MessageBox.Show("AEV value is not valid, Peltatra AEV line cannot be displayed.", "Peltatra AEV Check", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                                    Return 0
                                End If
                                aevValue = aSoil.SeepSoilVG.AEV
                            Case SWCC.SWCC_METHOD.vanGenuchtenAndMualem
                                If Not aSoil.SeepSoilVGM.IsAEVValid Then
                                    MessageBox.Show("AEV value is not valid, Peltatra AEV line cannot be displayed.", "Peltatra AEV Check", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                                    Return 0
                                End If
                                aevValue = aSoil.SeepSoilVGM.AEV
                        End Select

                        ' Both x values are the AEV, and the first y is 0.
                        If SYMENIAUtilities.Validator.IsValidDouble(aevValue) Then
                            x_values.Add(aevValue)
                            x_values.Add(aevValue)

                            y_values.Add(0)
                            ' The top y depends on the plotted quantity: satVWC for volumetric,
                            ' WaterContent times 100 for gravimetric (0.3 becomes 30), and
                            ' Saturation as stored. An invalid or unmatched value falls back to 0,
                            ' which flattens the line.
                            If theswccMethod = SWCC.SWCC_METHOD.AEV_Vertical AndAlso SYMENIAUtilities.Validator.IsValidDouble(aSoil.SoilSettings_General.satVWC) Then
                                y_values.Add(aSoil.SoilSettings_General.satVWC)
                            Else
                                If theswccMethod = SWCC.SWCC_METHOD.AEV_Vertical_GWC AndAlso SYMENIAUtilities.Validator.IsValidDouble(aSoil.SoilSettings_General.WaterContent) Then
                                    y_values.Add(aSoil.SoilSettings_General.WaterContent * 100)
                                Else
                                    If theswccMethod = SWCC.SWCC_METHOD.AEV_Vertical_SATURATION AndAlso SYMENIAUtilities.Validator.IsValidDouble(aSoil.SoilSettings_General.Saturation) Then
                                        y_values.Add(aSoil.SoilSettings_General.Saturation)
                                    Else
                                        y_values.Add(0)
                                    End If
                                End If
                            End If

                            nMarker = 14
                            nLine = 1
                            nColor = 0
                            nGallery = 0
                            ' A title containing 'Fit' gets 'AEV' in its place.
                            sLegend = SWCC.GetSWCCMethodTitle(aSoil.SoilSettings_SVFlux.swccMethod).Replace("Fit", "AEV")

                            ' nCnt reports the two points this branch adds.
                            nCnt = 2
                        Else
                            Return 0
                        End If
                    ' Rebuilds the lists from the laboratory points through Digi_SWCC_Linear,
                    ' which assigns new lists to x_values and y_values. Without stored suctions,
                    ' nCnt stays -1 and the lists are left as passed.
                    Case SWCC.SWCC_METHOD.Linear
                        If Not aSoil.SoilData.VoledUserSuction Is Nothing Then
                            suction = New List(Of Double)(aSoil.SoilData.VoledUserSuction)
                            input = New List(Of Double)(aSoil.SoilData.VoledWater_Content)

                            nCnt = Digi_SWCC_Linear(aSoil, suction, input, x_values, y_values)

                        End If
                        ' The title is looked up by method code 23; this branch computes no
                        ' R-squared.
                        sLegend = SWCC.GetSWCCMethodTitle(23)
                        nMarker = 14
                        nLine = 0
                        nColor = 10

                    Case SWCC.SWCC_METHOD.PeltatraAndXing
                        ' Exit Select on a failed lookup skips digitizing, legend and style, and
                        ' leaves nCnt at -1.
                        If GeneralCode.Get_Theta_S(aSoil, blnShowMsg, theta_s) = False Then
                            Exit Select
                        ElseIf Not GeneralCode.Find_Param(2, aSoil, intStage, blnShowMsg, m_value, n_value,
                                                      c_value, d_value, a_value, zz1, zz_3, F, G, H, PHI, Q1, Q3) Then
                            Exit Select
                        End If

                        ' theta_s from Get_Theta_S serves as thetaS, and m, n, c and d from
                        ' Find_Param code 2 are the four shape parameters. Digi_SWCC clears and
                        ' refills the caller's lists.
                        nCnt = Digi_SWCC(unitType, aSoil, theta_s, m_value, n_value, c_value, d_value, SWCC.SWCC_METHOD.PeltatraAndXing, nPts, x_values, y_values, mayIncorrectUnitType, Double.MinValue, Double.MinValue, Double.MinValue, Double.MinValue)
                        sLegend = SWCC.GetSWCCMethodTitle(2)
                        nMarker = 14
                        nLine = 0
                        nColor = 10

                        If Not SuctionList Is Nothing AndAlso SuctionList.Count > 0 Then
                            Dim rsqd As Double
                            rsqd = GeneralCode.RSquared_LabData(x_values.Count, New List(Of Double)(x_values), New List(Of Double)(y_values), aSoil.SoilSettings_General.satVWC, SuctionList.Count,
                        New List(Of Double)(SuctionList), New List(Of Double)(VWCList), -1)
                            SWCCRSquared = String.Format("{0:F4}", rsqd)
                        Else
                            SWCCRSquared = ""
                        End If


                    Case SWCC.SWCC_METHOD.PeltatraBimodal
                        ' The bimodal curve needs eight parameters; slots zz4, zz6, zz7 and zz8
                        ' from Find_Param code 11 become p5 to p8 for Digi_SWCC.
                        If GeneralCode.Get_Theta_S(aSoil, blnShowMsg, zz_USER_SWCC) = False Then
                            Exit Select
                        ElseIf Not GeneralCode.Find_Param(11, aSoil, intStage, blnShowMsg, m_value, n_value, c_value, zz4, zz6, zz7, zz8, d_value, zz9, zz10, zz_181, zz_36, zz_225) Then
                            Exit Select
                        End If

                        nCnt = Digi_SWCC(unitType, aSoil, zz_USER_SWCC, m_value, n_value, c_value, d_value, SWCC.SWCC_METHOD.PeltatraBimodal, nPts, x_values, y_values, mayIncorrectUnitType, zz4, zz6, zz7, zz8)
                        sLegend = SWCC.GetSWCCMethodTitle(11)
                        nMarker = 14
                        nLine = 0
                        nColor = 10

                        If Not SuctionList Is Nothing AndAlso SuctionList.Count > 0 Then
                            Dim rsqd As Double
                            rsqd = GeneralCode.RSquared_LabData(x_values.Count, New List(Of Double)(x_values), New List(Of Double)(y_values), aSoil.SoilSettings_General.satVWC, SuctionList.Count,
                        New List(Of Double)(SuctionList), New List(Of Double)(VWCList), -1)
                            SWCCRSquared = String.Format("{0:F4}", rsqd)
                        Else
                            SWCCRSquared = ""
                        End If
                    Case SWCC.SWCC_METHOD.vanGenuchten_FEHM
                        ' vanGenuchten_FEHM reuses the vanGenuchten sampler. Find_Param code 17
                        ' fills m_value, n_value and zz_2Point, and the FEHM residual value goes
                        ' into VWC_r.
                        If GeneralCode.Get_Theta_S(aSoil, blnShowMsg, zz_USER_SWCC) = False Then
                            Exit Select
                        End If
                        Dim tResFEHM As Boolean = False
                        If GeneralCode.Find_Param(17, aSoil, intStage, blnShowMsg, m_value, n_value, zz_2Point, zz_20, zz_19, zz_36, zz_225, zz_180, zz6, zz7, zz10, zz1, zz2) Then

                            tResFEHM = GeneralCode.Get_ResidualVWC(SYMENIA.SVSFEModels.Materials.SVFlux.SWCC.SWCC_METHOD.vanGenuchten_FEHM,
                                                      aSoil, True, intStage, blnShowMsg, VWC_r)
                        End If

                        ' If the parameter or residual lookup fails, digitizing is skipped. The
                        ' legend, style and R-squared below still run, on the lists as the caller
                        ' passed them.
                        If tResFEHM = True Then
                            nCnt = Digi_SWCC(unitType, aSoil, zz_USER_SWCC, m_value,
                                             n_value, zz_2Point, VWC_r,
                                             SWCC.SWCC_METHOD.vanGenuchten,
                                             nPts, x_values, y_values, mayIncorrectUnitType, Double.MinValue, Double.MinValue, Double.MinValue, Double.MinValue)
                        End If

                        sLegend = SWCC.GetSWCCMethodTitle(3)
                        nMarker = 14
                        nLine = 3
                        nColor = 1

                        If Not SuctionList Is Nothing AndAlso SuctionList.Count > 0 Then
                            Dim rsqd As Double
                            rsqd = GeneralCode.RSquared_LabData(x_values.Count, New List(Of Double)(x_values), New List(Of Double)(y_values), aSoil.SoilSettings_General.satVWC, SuctionList.Count,
                        New List(Of Double)(SuctionList), New List(Of Double)(VWCList), 1)
                            SWCCRSquared = String.Format("{0:F4}", rsqd)
                        Else
                            SWCCRSquared = ""
                        End If

                    Case Materials.SVFlux.SWCC.SWCC_METHOD.vanGenuchten
                        ' Unlike the PeltatraAndXing and bimodal branches, a failed Find_Param
                        ' does not exit here. It only leaves tRes False, so digitizing is skipped.
                        If GeneralCode.Get_Theta_S(aSoil, blnShowMsg, zz_USER_SWCC) = False Then
                            Exit Select
                        End If
                        tRes = False
                        If GeneralCode.Find_Param(3, aSoil, intStage, blnShowMsg, m_value, n_value, a_value, zz_19, zz_36, zz_225, zz_20, zz6, zz7, zz10, zz1, zz2, zz3) Then

                            tRes = GeneralCode.Get_ResidualVWC(SYMENIA.SVSFEModels.Materials.SVFlux.SWCC.SWCC_METHOD.vanGenuchten,
                                                      aSoil, True, intStage, blnShowMsg, VWC_r)
                        End If

                        If tRes = True Then
                            ' a_value is the third parameter and the residual VWC_r the fourth.
                            ' The R-squared call below passes 1 as its last argument, where most
                            ' branches pass -1.
                            nCnt = Digi_SWCC(unitType, aSoil, zz_USER_SWCC, m_value, n_value, a_value, VWC_r, SWCC.SWCC_METHOD.vanGenuchten,
                                               nPts, x_values, y_values, mayIncorrectUnitType, Double.MinValue, Double.MinValue, Double.MinValue, Double.MinValue)
                        End If

                        sLegend = SWCC.GetSWCCMethodTitle(3)
                        nMarker = 14
                        nLine = 3
                        nColor = 1

                        If Not SuctionList Is Nothing AndAlso SuctionList.Count > 0 Then
                            Dim rsqd As Double
                            rsqd = GeneralCode.RSquared_LabData(x_values.Count, New List(Of Double)(x_values), New List(Of Double)(y_values), aSoil.SoilSettings_General.satVWC, SuctionList.Count,
                        New List(Of Double)(SuctionList), New List(Of Double)(VWCList), 1)
                            SWCCRSquared = String.Format("{0:F4}", rsqd)
                        Else
                            SWCCRSquared = ""
                        End If
                    Case SWCC.SWCC_METHOD.vanGenuchtenAndMualem
                        ' Find_Param code 4 also writes theta_s. The residual passed on, however,
                        ' is VWC_r from Get_ResidualVWC, with 0 as the fourth parameter.
                        If GeneralCode.Get_Theta_S(aSoil, blnShowMsg, zz_USER_SWCC) = False Then
                            Exit Select
                        ElseIf Not GeneralCode.Find_Param(4, aSoil, intStage, blnShowMsg, m_value, n_value,
                                                      zz6, c_value, d_value, zz_36, zz_225, zz_20, zz4, zz5, zz7, zz10, theta_s) Then
                            Exit Select
                        End If
                        tRes = GeneralCode.Get_ResidualVWC(SYMENIA.SVSFEModels.Materials.SVFlux.SWCC.SWCC_METHOD.vanGenuchtenAndMualem,
                                               aSoil, True, intStage, blnShowMsg, VWC_r)

                        If tRes = True Then
                            nCnt = Digi_SWCC(unitType, aSoil, zz_USER_SWCC, m_value, n_value, VWC_r, 0, SWCC.SWCC_METHOD.vanGenuchtenAndMualem, nPts, x_values, y_values, mayIncorrectUnitType, Double.MinValue, Double.MinValue, Double.MinValue, Double.MinValue)
                        End If
                        sLegend = SWCC.GetSWCCMethodTitle(4)
                        nMarker = 14
                        nLine = 4
                        nColor = 2

                        If Not SuctionList Is Nothing AndAlso SuctionList.Count > 0 Then
                            Dim rsqd As Double
                            rsqd = GeneralCode.RSquared_LabData(x_values.Count, New List(Of Double)(x_values), New List(Of Double)(y_values), aSoil.SoilSettings_General.satVWC, SuctionList.Count,
                        New List(Of Double)(SuctionList), New List(Of Double)(VWCList), -1)
                            SWCCRSquared = String.Format("{0:F4}", rsqd)
                        Else
                            SWCCRSquared = ""
                        End If

                    Case SWCC.SWCC_METHOD.Burdine
                        ' Find_Param code 19 puts the two shape parameters in zz_3 and zz_199,
                        ' which are passed on as p1 and p2; this branch computes no R-squared.
                        If GeneralCode.Get_Theta_S(aSoil, blnShowMsg, zz_USER_SWCC) = False Then
                            Exit Select
                        ElseIf Not GeneralCode.Find_Param(19, aSoil, intStage, blnShowMsg, zz_3, zz_199, zz5, zz6, zz7, zz10, c_value, d_value, a_value, zz1, zz2, zz3, zz4) Then
                            Exit Select
                        End If
                        tRes = GeneralCode.Get_ResidualVWC(SYMENIA.SVSFEModels.Materials.SVFlux.SWCC.SWCC_METHOD.Burdine,
                                               aSoil, True, intStage, blnShowMsg, VWC_r)

                        If tRes = True Then
                            nCnt = Digi_SWCC(unitType, aSoil, zz_USER_SWCC, zz_3, zz_199, VWC_r, 0, SWCC.SWCC_METHOD.Burdine, nPts, x_values, y_values, mayIncorrectUnitType, Double.MinValue, Double.MinValue, Double.MinValue, Double.MinValue)
                        End If
                        sLegend = SWCC.GetSWCCMethodTitle(19)
                        nMarker = 14
                        nLine = 4
                        nColor = 2

                    Case SWCC.SWCC_METHOD.Gardner
                        ' Find_Param code 5 puts the shape parameters in zz_199 and zz_180, which
                        ' become p1 and p2, with the residual VWC_r as p3.
                        If GeneralCode.Get_Theta_S(aSoil, blnShowMsg, zz_USER_SWCC) = False Then
                            Exit Select
                        ElseIf Not GeneralCode.Find_Param(5, aSoil, intStage, blnShowMsg, zz_199, zz_180, zz_36,
                                                      zz_225, zz_20, zz6, zz7, zz10,
                                                      a_value, zz2, zz3, zz4, zz5) Then
                            Exit Select
                        End If
                        tRes = GeneralCode.Get_ResidualVWC(SYMENIA.SVSFEModels.Materials.SVFlux.SWCC.SWCC_METHOD.Gardner,
                                                       aSoil, True, intStage, blnShowMsg, VWC_r)

                        If tRes = True Then
                            nCnt = Digi_SWCC(unitType, aSoil, zz_USER_SWCC, zz_199, zz_180, VWC_r, 0,
                                         SWCC.SWCC_METHOD.Gardner, nPts, x_values, y_values, mayIncorrectUnitType, Double.MinValue, Double.MinValue, Double.MinValue, Double.MinValue)
                        End If

                        sLegend = SWCC.GetSWCCMethodTitle(5)
                        nMarker = 14
                        nLine = 1
                        nColor = 4

                        If Not SuctionList Is Nothing AndAlso SuctionList.Count > 0 Then
                            Dim rsqd As Double
                            rsqd = GeneralCode.RSquared_LabData(x_values.Count, New List(Of Double)(x_values), New List(Of Double)(y_values), aSoil.SoilSettings_General.satVWC, SuctionList.Count,
                        New List(Of Double)(SuctionList), New List(Of Double)(VWCList), -1)
                            SWCCRSquared = String.Format("{0:F4}", rsqd)
                        Else
                            SWCCRSquared = ""
                        End If

                    Case SWCC.SWCC_METHOD.Corey_FEHM
                        ' Digitized with the BrooksAndCorey formula, using zz_2Point and zz_20
                        ' from Find_Param code 16 and the Corey_FEHM residual value.
                        If GeneralCode.Get_Theta_S(aSoil, blnShowMsg, zz_USER_SWCC) = False Then
                            Exit Select
                        ElseIf GeneralCode.Find_Param(16, aSoil, intStage, blnShowMsg, zz_2Point, zz_20, zz5, zz6, zz7, zz10, c_value, d_value, a_value, zz1, zz2, zz3, zz4) = False Then
                            Exit Select
                        End If
                        Dim tResFEHM As Boolean = False
                        tResFEHM = GeneralCode.Get_ResidualVWC(SYMENIA.SVSFEModels.Materials.SVFlux.SWCC.SWCC_METHOD.Corey_FEHM,
                                               aSoil, True, intStage, blnShowMsg, VWC_r)

                        If tResFEHM = True Then
                            nCnt = Digi_SWCC(unitType, aSoil, zz_USER_SWCC, zz_2Point, zz_20, VWC_r, 0, SWCC.SWCC_METHOD.BrooksAndCorey,
                                             nPts, x_values, y_values, mayIncorrectUnitType, Double.MinValue, Double.MinValue, Double.MinValue, Double.MinValue)
                        End If

                        sLegend = SWCC.GetSWCCMethodTitle(16)
                        nMarker = 14
                        nLine = 2
                        nColor = 5

                        If Not SuctionList Is Nothing AndAlso SuctionList.Count > 0 Then
                            Dim rsqd As Double
                            rsqd = GeneralCode.RSquared_LabData(x_values.Count, New List(Of Double)(x_values), New List(Of Double)(y_values), aSoil.SoilSettings_General.satVWC, SuctionList.Count,
                        New List(Of Double)(SuctionList), New List(Of Double)(VWCList), -1)
                            SWCCRSquared = String.Format("{0:F4}", rsqd)
                        Else
                            SWCCRSquared = ""
                        End If

                    ' Find_Param code 6 fills zz_199 and zz_199_3, which are passed as p1 and p2,
                    ' with the residual VWC_r as p3.
                    Case SWCC.SWCC_METHOD.BrooksAndCorey

                        If GeneralCode.Get_Theta_S(aSoil, blnShowMsg, zz_USER_SWCC) = False Then
                            Exit Select
                        ElseIf Not GeneralCode.Find_Param(6, aSoil, intStage, blnShowMsg, zz_199, zz_199_3, zz5, zz6, zz7, zz10, c_value, d_value, a_value, zz1, zz2, zz3, zz4) Then
                            Exit Select
                        End If
                        tRes = GeneralCode.Get_ResidualVWC(SYMENIA.SVSFEModels.Materials.SVFlux.SWCC.SWCC_METHOD.BrooksAndCorey,
                                               aSoil, True, intStage, blnShowMsg, VWC_r)

                        If tRes = True Then
                            nCnt = Digi_SWCC(unitType, aSoil, zz_USER_SWCC, zz_199, zz_199_3, VWC_r, 0, SWCC.SWCC_METHOD.BrooksAndCorey, nPts,
                                         x_values, y_values, mayIncorrectUnitType, Double.MinValue, Double.MinValue, Double.MinValue, Double.MinValue)
                        End If

                        sLegend = SWCC.GetSWCCMethodTitle(6)
                        nMarker = 14
                        nLine = 2
                        nColor = 5

                        If Not SuctionList Is Nothing AndAlso SuctionList.Count > 0 Then
                            Dim rsqd As Double
                            rsqd = GeneralCode.RSquared_LabData(x_values.Count, New List(Of Double)(x_values), New List(Of Double)(y_values), aSoil.SoilSettings_General.satVWC, SuctionList.Count,
                        New List(Of Double)(SuctionList), New List(Of Double)(VWCList), -1)
                            SWCCRSquared = String.Format("{0:F4}", rsqd)
                        Else
                            SWCCRSquared = ""
                        End If


                    ' Like LaboratoryData, but the sorted points are resampled by Seep_Linear with
                    ' LINLIN, whereas Digi_SWCC_Linear uses LOGLIN.
                    Case SWCC.SWCC_METHOD.InterpolatedLaboratoryData
                        If Not aSoil.SoilData.VoledUserSuction Is Nothing Then
                            x_values = SYMENIAUtilities.Miscelllaneous.CloneObject(aSoil.SoilData.VoledUserSuction)
                            y_values = SYMENIAUtilities.Miscelllaneous.CloneObject(aSoil.SoilData.VoledWater_Content)
                        End If
                        nCnt = x_values.Count
                        If nCnt > 0 Then
                            Call SYMENIAUtilities.Algorithms.Bubble_Sort_Ascending_ForDoubleList(x_values.Count, y_values, x_values)
                        End If
                        If nCnt > 0 Then
                            ' nCnt becomes the resampled count returned by Seep_Linear.
                            nCnt = GeneralCode.Seep_Linear(aSoil.SoilUnit, nCnt, x_values, y_values, "LINLIN")

                            ' This step runs only with a valid satVWC. The limits call supplies fa
                            ' and t_flag, with m_value acting only as a receiver for the upper
                            ' limit. The start suction becomes the first and smallest laboratory
                            ' suction before both lists go to Digi_vwcNegSuction.
                            If aSoil.SoilSettings_General.IssatVWCValid Then
                                Dim nsize As Integer = 0
                                Dim t_flag As Boolean

                                GeneralCode.Get_FitEstimationLimits(SYMENIA.SVSFEModels.Materials.SVFlux.SWCC.SWCC_METHOD.None,
                                        unitType, aSoil, suction_value, m_value, fa, t_flag)

                                If x_values.Count > 0 Then
                                    suction_value = x_values(0)
                                End If
                                Call Digi_vwcNegSuction(SWCC.SWCC_METHOD.None, aSoil, fa, suction_value, t_flag, True, 100, nsize, x_values, y_values, Nothing)
                            End If
                        End If

                        ' Counted and sorted again, because Digi_vwcNegSuction has received the
                        ' lists.
                        nCnt = x_values.Count

                        If x_values.Count > 0 Then
                            Call SYMENIAUtilities.Algorithms.Bubble_Sort_Ascending_ForDoubleList(x_values.Count, y_values, x_values)
                        End If

                        sLegend = SWCC.GetSWCCMethodTitle(SWCC.SWCC_METHOD.InterpolatedLaboratoryData)
                        nMarker = 14
                        nLine = 0
                        nColor = 11
                        nGallery = 0

                        If Not SuctionList Is Nothing AndAlso SuctionList.Count > 0 Then
                            Dim rsqd As Double
                            rsqd = GeneralCode.RSquared_LabData(x_values.Count, New List(Of Double)(x_values), New List(Of Double)(y_values), aSoil.SoilSettings_General.satVWC, SuctionList.Count,
                        New List(Of Double)(SuctionList), New List(Of Double)(VWCList), -1)
                            SWCCRSquared = String.Format("{0:F4}", rsqd)
                        Else
                            SWCCRSquared = ""
                        End If


                    ' The fit is sampled from m, n, c and d of Find_Param code 8 with no residual
                    ' lookup; AirEV, slope, ordinate and Coefa only fill the remaining slots.
                    Case SWCC.SWCC_METHOD.GitiranaAndPeltatra

                        If GeneralCode.Get_Theta_S(aSoil, blnShowMsg, zz_USER_SWCC) = False Then
                            Exit Select
                        ElseIf Not GeneralCode.Find_Param(8, aSoil, intStage, blnShowMsg, m_value,
                                                         n_value, c_value, d_value, AirEV, slope, ordinate,
                                                         Coefa, zz2, zz3, zz4, zz5, zz6) Then
                            Exit Select
                        End If

                        nCnt = Digi_SWCC(unitType, aSoil, zz_USER_SWCC, m_value, n_value,
                                         c_value, d_value, SWCC.SWCC_METHOD.GitiranaAndPeltatra,
                                         nPts, x_values, y_values, mayIncorrectUnitType, Double.MinValue, Double.MinValue, Double.MinValue, Double.MinValue)

                        sLegend = SWCC.GetSWCCMethodTitle(SYMENIA.SVSFEModels.Materials.SVFlux.SWCC.SWCC_METHOD.GitiranaAndPeltatra)
                        nMarker = 14
                        nLine = 2
                        nColor = 5

                        If Not SuctionList Is Nothing AndAlso SuctionList.Count > 0 Then
                            Dim rsqd As Double
                            rsqd = GeneralCode.RSquared_LabData(x_values.Count, New List(Of Double)(x_values), New List(Of Double)(y_values), aSoil.SoilSettings_General.satVWC, SuctionList.Count,
                        New List(Of Double)(SuctionList), New List(Of Double)(VWCList), -1)
                            SWCCRSquared = String.Format("{0:F4}", rsqd)
                        Else
                            SWCCRSquared = ""
                        End If

                    Case SWCC.SWCC_METHOD.Peltatra2PointMethod
                        ' Suction cutoff for the two-point method; it is the first x of the
                        ' equation form.
                        Dim FitEstimationLimit As Double = GeneralCode.Get_SuctionCutoff(SVSFEModels.Materials.SVFlux.SWCC.SWCC_METHOD.Peltatra2PointMethod, aSoil)

                        If GeneralCode.Get_Theta_S(aSoil, blnShowMsg, zz_USER_SWCC) = False Then
                            Exit Select
                        ElseIf Not GeneralCode.Find_Param(10, aSoil, intStage, blnShowMsg, m_value, n_value,
                                                    a_value, c_value, F, G, H, PHI, Q1, Q2, Q3, Q4, Q5) Then
                            Exit Select
                        End If

                        ' The data form is drawn when the caller asks for data points or when the
                        ' soil's write option is DATA. The soil's DataPoints value is passed as
                        ' the point count.
                        If blnDataPointsInsteadEquationForMatVer OrElse aSoil.SeepSoilF2PM.Write_Option = SVSFEModels.Materials.WRITEOPTION.DATA Then
                            nCnt = Digi_SWCCPeltatra2Point(unitType, aSoil, x_values, y_values, aSoil.SeepSoilF2PM.DataPoints, True)
                        Else
                            ' The equation form has four points: (cutoff, thetaS), (m_value,
                            ' thetaS * n_value), (c_value, thetaS * a_value) and a zero water
                            ' content at the end suction. Example: thetaS = 0.4 and n_value = 0.8
                            ' give 0.32 at m_value. A write option that is neither value leaves
                            ' nCnt at -1.
                            If aSoil.SeepSoilF2PM.Write_Option = SVSFEModels.Materials.WRITEOPTION.EQUATION Then
                                ' The caller's lists are emptied in place rather than replaced.
                                If Not x_values Is Nothing Then
                                    x_values.Clear()
                                End If
                                If Not y_values Is Nothing Then
                                    y_values.Clear()
                                End If

                                x_values.Add(FitEstimationLimit)
                                y_values.Add(zz_USER_SWCC)

                                x_values.Add(m_value)
                                y_values.Add(zz_USER_SWCC * n_value)

                                x_values.Add(c_value)
                                y_values.Add(zz_USER_SWCC * a_value)

                                ' The end suction depends on the stress unit string. It is
                                ' 1,000,000 for kPa and the same 10^6 kPa in psf, 2.088*10^7.
                                If unitsstring.ToLower() = "kpa" Then
                                    x_values.Add(1000000)
                                ElseIf unitsstring.ToLower() = "psf" Then
                                    x_values.Add(2.088 * 10 ^ 7)
                                End If
                                y_values.Add(0.0#)
                                nCnt = 4
                            End If
                        End If

                        sLegend = SWCC.GetSWCCMethodTitle(10)
                        nMarker = 14
                        nLine = 0
                        nColor = 10

                        If Not SuctionList Is Nothing AndAlso SuctionList.Count > 0 Then
                            Dim rsqd As Double
                            rsqd = GeneralCode.RSquared_LabData(x_values.Count, New List(Of Double)(x_values), New List(Of Double)(y_values), aSoil.SoilSettings_General.satVWC, SuctionList.Count,
                        New List(Of Double)(SuctionList), New List(Of Double)(VWCList), -1)
                            SWCCRSquared = String.Format("{0:F4}", rsqd)
                        Else
                            SWCCRSquared = ""
                        End If

                    Case SWCC.SWCC_METHOD.SolverResults_NegativeSuction, SWCC.SWCC_METHOD.SolverResults_PositiveSuction
                        sLegend = "Solver Results"
                        nMarker = 1
                        nLine = 5
                        nColor = 0
                        ' Solver nodes for the requested time step, state, region and layer;
                        ' nothing is added if none come back.
                        Dim nodesList As Zoned = GetNodesInfo(objSYMENIAModel.svFEModelDataSource, currentTimestep, currentStateNumber,
                                            currentRegionIndex, currentLayerName)
                        If Not nodesList Is Nothing Then
                            ' Columns are found by lower-cased name, so 'uw' and 'vwc' match
                            ' whatever case the mesh uses. If either column is missing, no points
                            ' are added, but SuctionList and VWCList are still reset.
                            Dim vars As List(Of String) = Variables.VarListToLower(objSYMENIAModel.svBEModelDataSource.svBEMeshDataSource.VariableNamesList(False))
                            Dim uwIndex As Integer = vars.IndexOf("uw")
                            Dim vwcIndex As Integer = vars.IndexOf("vwc")
                            If uwIndex <> -1 AndAlso vwcIndex <> -1 Then
                                ' Boundary nodes are left out; the set is checked against each
                                ' node's position in nodesList.
                                Dim boundaryNodeHashSet As HashSet(Of Integer) = Get_BoundaryNodeHashSet(objSYMENIAModel.svFEModelDataSource, nodesList)
                                For index = 0 To nodesList.NodeCount - 1
                                    If Not boundaryNodeHashSet.Contains(index) Then
                                        Dim suct As Double = nodesList.Datum(index, uwIndex)
                                        ' Positive-suction mode keeps negative pore-water
                                        ' pressures, flips their sign and keeps only values above
                                        ' 0.01. For example, -5 becomes 5 and is kept, while
                                        ' -0.005 becomes 0.005 and is dropped. Negative mode keeps
                                        ' pressures of 0 and above unchanged.
                                        If suct < 0 AndAlso theswccMethod = SWCC.SWCC_METHOD.SolverResults_PositiveSuction Then
                                            suct = suct * -1
                                            If suct > 0.01 Then
                                                x_values.Add(suct)
                                                y_values.Add(nodesList.Datum(index, vwcIndex))
                                                nCnt = nCnt + 1
                                            End If
                                        ElseIf suct >= 0 AndAlso theswccMethod = SWCC.SWCC_METHOD.SolverResults_NegativeSuction Then
                                            x_values.Add(suct)
                                            y_values.Add(nodesList.Datum(index, vwcIndex))
                                            nCnt = nCnt + 1
                                        End If
                                    End If
                                Next
                            End If

                            ' The collected points replace the caller's reference lists, so later
                            ' curves can be scored against them.
                            SuctionList = New List(Of Double)(x_values)
                            VWCList = New List(Of Double)(y_values)
                        End If
                    ' These methods produce nothing here and return -1. Fit_NegativeSuction and
                    ' NONEIC_FEHM have their own entry points further down.
                    Case SWCC.SWCC_METHOD.ConstantExpression
                    Case SWCC.SWCC_METHOD.Vu
                    Case SWCC.SWCC_METHOD.Constant_FEHM
                    Case SWCC.SWCC_METHOD.Linear_FEHM
                    Case SWCC.SWCC_METHOD.LinearMinRlp_FEHM
                    Case SWCC.SWCC_METHOD.vanGenuchtenBimodal_FEHM
                    Case SWCC.SWCC_METHOD.Fit_NegativeSuction
                    Case SWCC.SWCC_METHOD.NONEIC_FEHM
                End Select

                ' Assigning to the function name sets the return value; branches that leave
                ' through Exit Select also arrive here.
                Seep_Digi_SWCC_Total = nCnt

            Catch excep As Exception
                ' Shown whatever blnShowMsg says, with the full exception text.
                MessageBox.Show(excep.ToString, "", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Return 0
            End Try

        End Function

        ''' <summary>
        ''' Digitizes a fitted SWCC: nPts suctions spaced over the graph's suction range (log or
        ''' linear, GRAPH_PROPERTIES) and the water content of theswccMethod at each, with thetaS
        ''' the saturated value and p1-p4 the fit parameters (p5-p8 only for the bimodal curve).
        ''' The lists are emptied and refilled in place. Returns the point count.
        ''' </summary>
        Public Shared Function Digi_SWCC(ByVal unitType As GeneralDEF.UNIT_TYPE, ByVal aSoil As OneSoil, ByVal thetaS As Double, ByVal p1 As Double, ByVal p2 As Double, ByVal p3 As Double, ByVal p4 As Double,
                                         ByVal theswccMethod As SWCC.SWCC_METHOD, ByVal nPts As Integer, ByRef x_values As List(Of Double), ByRef y_values As List(Of Double),
                                         ByVal mayIncorrectUnitType As Boolean, ByVal p5 As Double, ByVal p6 As Double, ByVal p7 As Double, ByVal p8 As Double) As Integer
            ' Existing lists are cleared in place, so the caller's objects are reused; a list that
            ' is Nothing is replaced by a new one.
            If x_values Is Nothing Then x_values = New List(Of Double) Else x_values.Clear()
            If y_values Is Nothing Then y_values = New List(Of Double) Else y_values.Clear()
            ' A Linear SWCC has no fit parameters: its curve runs through the soil's laboratory points.
            If theswccMethod = SWCC.SWCC_METHOD.Linear Then
                ' Returns 0 without laboratory data; thetaS and the p parameters play no part on
                ' this path.
                If aSoil Is Nothing OrElse aSoil.SoilData.VoledUserSuction Is Nothing OrElse aSoil.SoilData.VoledWater_Content Is Nothing Then Return 0
                Return Digi_SWCC_Linear(aSoil, aSoil.SoilData.VoledUserSuction, aSoil.SoilData.VoledWater_Content, x_values, y_values)
            End If
            ' The unit type handed in may not be the soil's own one: the soil's unit then sets the range.
            If mayIncorrectUnitType AndAlso aSoil IsNot Nothing Then unitType = aSoil.SoilUnit
            Dim minSuction, maxSuction As Double
            Dim isLog As Boolean = True
            ' Writes the minimum and maximum suction. isLog goes in as True for the call to
            ' adjust.
            GeneralCode.Get_FitEstimationLimits(theswccMethod, unitType, aSoil, minSuction, maxSuction, 0, isLog)
            ' The Peltatra correction factor reaches 0 at 10^6 kPa, in the units the suctions are in.
            Dim hmax As Double = If(unitType = GeneralDEF.UNIT_TYPE.IMPERIAL, GeneralDEF.UNITS.ConvertUnits("stress", False, 1000000.0), 1000000.0)
            ' Fewer than two points would make the nPts - 1 divisor zero, so the graph default is
            ' used instead.
            If nPts < 2 Then nPts = GRAPH_PROPERTIES.Digitized_Points
            ' Log spacing needs a positive start, so a zero or negative minimum forces linear
            ' steps.
            If minSuction <= 0 Then isLog = False
            For i As Integer = 0 To nPts - 1
                Dim ms As Double
                If isLog Then
                    ' Evenly spaced in log10. Example: min 0.1, max 10^6 and nPts 8 give exponents
                    ' -1 to 6 in steps of 1, that is 0.1, 1, 10, ..., 10^6.
                    ms = 10 ^ (Math.Log10(minSuction) + (Math.Log10(maxSuction) - Math.Log10(minSuction)) * i / (nPts - 1))
                Else
                    ' Example: 0 to 100 with nPts 5 gives 0, 25, 50, 75 and 100; the first and
                    ' last points fall exactly on the limits.
                    ms = minSuction + (maxSuction - minSuction) * i / (nPts - 1)
                End If
                Dim vwc As Double
                If theswccMethod = SWCC.SWCC_METHOD.PeltatraBimodal Then
                    ' The bimodal formula takes thetaS and all eight parameters in its own order,
                    ' plus the unit type.
                    vwc = GeneralCode.SWCC_Bi(ms, thetaS, p8, p1, p2, p3, p5, p6, p7, p4, unitType)
                Else
                    ' Every other method goes to genu_vwc, which receives hmax and the method so
                    ' it can pick the formula.
                    vwc = GeneralCode.genu_vwc(ms, p1, p2, p3, p4, hmax, theswccMethod, thetaS)
                End If
                x_values.Add(ms)
                y_values.Add(vwc)
            Next
            ' Equals nPts after the adjustment above.
            Return x_values.Count
        End Function

        ''' <summary>
        ''' Linear SWCC through laboratory points: the points sorted by suction and resampled on
        ''' log suction (GeneralCode.Seep_Linear). Returns the point count.
        ''' </summary>
        Public Shared Function Digi_SWCC_Linear(ByVal aSoil As OneSoil, ByVal suction As List(Of Double), ByVal vwc As List(Of Double), ByRef x_values As List(Of Double), ByRef y_values As List(Of Double)) As Integer
            ' New lists replace the caller's references, so the lists passed in as suction and vwc
            ' are not reordered.
            x_values = New List(Of Double)(suction)
            y_values = New List(Of Double)(vwc)
            SYMENIA.SYMENIAUtilities.Algorithms.Bubble_Sort_Ascending_ForDoubleList(x_values.Count, y_values, x_values)
            ' Resamples on log suction. The count Seep_Linear returns, not the list count, is the
            ' result.
            Return GeneralCode.Seep_Linear(aSoil.SoilUnit, x_values.Count, x_values, y_values, "LOGLIN")
        End Function

        ''' <summary>
        ''' Peltatra two-point SWCC (SWCCHelper.CalculateVWC_SWCCF2P) at nPts suctions over the
        ''' graph's suction range. Returns the point count.
        ''' </summary>
        Public Shared Function Digi_SWCCPeltatra2Point(ByVal unitType As GeneralDEF.UNIT_TYPE, ByVal aSoil As OneSoil, ByRef x_values As List(Of Double), ByRef y_values As List(Of Double),
                                                       ByVal nPts As Integer, ByVal mayIncorrectUnitType As Boolean) As Integer
            If mayIncorrectUnitType AndAlso aSoil IsNot Nothing Then unitType = aSoil.SoilUnit
            Dim minSuction, maxSuction As Double
            ' No log flag is read here and sampling is always logarithmic, so minSuction must be
            ' positive.
            GeneralCode.Get_FitEstimationLimits(SWCC.SWCC_METHOD.Peltatra2PointMethod, unitType, aSoil, minSuction, maxSuction)
            If nPts < 2 Then nPts = GRAPH_PROPERTIES.Digitized_Points
            ' A helper tied to this soil evaluates the two-point curve at each suction.
            Dim helper As SWCCHelper = SWCCHelper.Instance(Nothing, aSoil)
            ' Fresh lists replace the caller's, whereas Digi_SWCC clears them in place.
            x_values = New List(Of Double)
            y_values = New List(Of Double)
            For i As Integer = 0 To nPts - 1
                Dim ms As Double = 10 ^ (Math.Log10(minSuction) + (Math.Log10(maxSuction) - Math.Log10(minSuction)) * i / (nPts - 1))
                x_values.Add(ms)
                y_values.Add(helper.CalculateVWC_SWCCF2P(ms))
            Next
            Return x_values.Count
        End Function

        ''' <summary>
        ''' SWCC Positive Fit: at positive pore-water pressures the soil is saturated, so the fit is
        ''' the saturated water content from 0.01 to the largest solver pressure in SuctionList (or
        ''' the right-hand limit), scored against SuctionList/VWCList. False without a saturated
        ''' water content.
        ''' </summary>
        Public Shared Function Seep_Digi_SWCC_Fit_NegativeSuction(ByVal aSoil As OneSoil, ByVal unitType As GeneralDEF.UNIT_TYPE, ByRef intArrayEnd As Integer, ByRef sLegend As String,
                                                                  ByRef nMarker As Integer, ByRef nLine As Integer, ByRef nColor As Integer, ByRef nGallery As Integer,
                                                                  ByRef x_values As List(Of Double), ByRef y_values As List(Of Double), ByVal SuctionList As List(Of Double), ByVal VWCList As List(Of Double),
                                                                  ByRef dblRSquared As Double, ByRef SWCCRSquared As String) As Boolean
            Return Digi_SWCC_SaturatedLine(SWCC.SWCC_METHOD.Fit_NegativeSuction, aSoil, unitType, intArrayEnd, sLegend, nMarker, nLine, nColor, nGallery, x_values, y_values, SuctionList, VWCList, dblRSquared, SWCCRSquared)
        End Function

        ''' <summary>
        ''' Saturated VWC (IC=NONE): an FEHM stage without a head initial condition starts
        ''' saturated, so the curve is the saturated water content over the solver suctions, as in
        ''' Seep_Digi_SWCC_Fit_NegativeSuction.
        ''' </summary>
        Public Shared Function Seep_Digi_SWCC_NONEIC_FEHM(ByVal aSoil As OneSoil, ByVal unitType As GeneralDEF.UNIT_TYPE, ByRef intArrayEnd As Integer, ByRef sLegend As String,
                                                          ByRef nMarker As Integer, ByRef nLine As Integer, ByRef nColor As Integer, ByRef nGallery As Integer,
                                                          ByRef x_values As List(Of Double), ByRef y_values As List(Of Double), ByVal SuctionList As List(Of Double), ByVal VWCList As List(Of Double),
                                                          ByRef dblRSquared As Double, ByRef SWCCRSquared As String) As Boolean
            Return Digi_SWCC_SaturatedLine(SWCC.SWCC_METHOD.NONEIC_FEHM, aSoil, unitType, intArrayEnd, sLegend, nMarker, nLine, nColor, nGallery, x_values, y_values, SuctionList, VWCList, dblRSquared, SWCCRSquared)
        End Function

        ''' <summary>
        ''' Draws two points at satVWC, from suction 0.01 to an end suction, for the two public
        ''' wrappers, and scores them against the solver points when they are given. Returns False
        ''' only when satVWC is invalid.
        ''' </summary>
        Private Shared Function Digi_SWCC_SaturatedLine(ByVal theswccMethod As SWCC.SWCC_METHOD, ByVal aSoil As OneSoil, ByVal unitType As GeneralDEF.UNIT_TYPE, ByRef intArrayEnd As Integer, ByRef sLegend As String,
                                                        ByRef nMarker As Integer, ByRef nLine As Integer, ByRef nColor As Integer, ByRef nGallery As Integer,
                                                        ByRef x_values As List(Of Double), ByRef y_values As List(Of Double), ByVal SuctionList As List(Of Double), ByVal VWCList As List(Of Double),
                                                        ByRef dblRSquared As Double, ByRef SWCCRSquared As String) As Boolean
            If Not aSoil.SoilSettings_General.IssatVWCValid Then Return False
            ' The left end is fixed at 0.01, the same threshold the solver-result branch uses to
            ' keep positive suctions.
            x_values = New List(Of Double) From {0.01}
            ' The end suction is the largest reference suction when there is one. Otherwise it is
            ' 10^6 in metric or 2.088 x 10^7 in imperial units, the same end values the two-point
            ' branch uses for kPa and psf.
            If SuctionList IsNot Nothing AndAlso SuctionList.Count > 0 Then
                x_values.Add(SuctionList.Max())
            ElseIf unitType = GeneralDEF.UNIT_TYPE.IMPERIAL Then
                x_values.Add(2.088 * 10 ^ 7)
            Else
                x_values.Add(10 ^ 6)
            End If
            ' Flat line: both points sit at satVWC.
            y_values = New List(Of Double) From {aSoil.SoilSettings_General.satVWC, aSoil.SoilSettings_General.satVWC}
            ' intArrayEnd reports the two points.
            intArrayEnd = 2
            sLegend = SWCC.GetSWCCMethodTitle(theswccMethod)
            nMarker = 14
            nLine = 1
            nColor = 2
            nGallery = 0
            ' Scoring also needs VWCList. The satVWC argument is -1 here, whereas the dispatcher
            ' passes the soil's satVWC.
            If SuctionList IsNot Nothing AndAlso SuctionList.Count > 0 AndAlso VWCList IsNot Nothing Then
                dblRSquared = GeneralCode.RSquared_LabData(2, New List(Of Double)(x_values), New List(Of Double)(y_values), -1, SuctionList.Count, New List(Of Double)(SuctionList), New List(Of Double)(VWCList), -1)
                SWCCRSquared = String.Format("{0:F4}", dblRSquared)
            Else
                SWCCRSquared = ""
            End If
            Return True
        End Function

    End Class
End Namespace
