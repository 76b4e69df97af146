' Fits soil-water characteristic curve (SWCC) parameters for one soil, with the fitting routine
' chosen by the soil's selected SWCC method. Calc_SWCC_Fit is the entry point. It turns away
' laboratory-data and user-input soils, reruns the estimation step for sources that are not
' experimental, then hands off to a per-method Control_ routine and clears that method's swcc_fit
' flag when the routine fails. For Brooks and Corey, Control_Brooks gathers saturation points,
' runs the damped quasi-Newton search in Curve_Fit_12 on three parameters, and writes the results
' through Put_Brooks; Control_Burdine does the same through the shared Curve_Fit and Put_Burdine.
' Messages build up in the shared ErrorMsg list, which Control_Brooks clears when it starts.
Imports SYMENIA.Model
Imports SYMENIA.SVSFEModels.Materials.SVFlux
Imports SYMENIA.SVSFEModels.Materials.SVFlux.SWCC


Namespace SVSFEModels.Materials

    Partial Public Class MaterialFittingAndEstimation

        Partial Public Class SWCCMethods
            ''' <summary>
            ''' Calculates the coefficients for SWCC fitting methods given, or created above, to fit the data specified given
            ''' </summary>
            ''' <param name="oneSoil"></param>
            ''' <returns></returns>
            ''' <remarks></remarks>
            Public Shared Function Calc_SWCC_Fit(ByRef oneSoil As OneSoil, ByRef objSYMENIAModel As LanroRenModel) As Boolean
                ' Passed ByRef to Control_Brooks and Control_Burdine, which write their iteration
                ' counts into it; the value is not read again here.
                Dim nIterations As Integer = 0
                ' Starts False, so any Select branch that never assigns it returns False. This
                ' covers the empty cases at the end, methods not listed, and the two van Genuchten
                ' pedotransfer branches.
                Dim ftn_OK As Boolean = False

                ' Both settings objects are read on every path below, so a missing one ends the
                ' call before the Try block.
                If oneSoil Is Nothing OrElse oneSoil.SoilSettings_SVFlux Is Nothing OrElse oneSoil.SoilSettings_General Is Nothing Then
                    Return False
                End If
                Try
                    ' Laboratory data is used as entered and has no parameters to fit.
                    If oneSoil.SoilSettings_SVFlux.swccMethod = SWCC_METHOD.LaboratoryData Then
                        Return False
                    End If

                    ' A user-input estimation source means the parameters were typed in directly,
                    ' so fitting them would overwrite the user's values.
                    If SWCCEstimation.GetCurrentEstimationSource(oneSoil) = SWCCEstimation.SWCC_ESTIMATION.USER_INPUT Then
                        Return False
                    End If
                    ' Each branch follows the same pattern: require that method's parameter
                    ' object, refresh the estimated points when the source is not EXPERIMENTAL,
                    ' run the fit, and set swcc_fit False on failure.
                    Select Case oneSoil.SoilSettings_SVFlux.swccMethod
                        Case SWCC_METHOD.BrooksAndCorey
                            If oneSoil.SeepSoilBC Is Nothing Then
                                Return False
                            Else
                                ' Experimental points come from measured data already held on the
                                ' soil; any other source is regenerated first, so the fit sees
                                ' current estimates.
                                If oneSoil.SeepSoilBC.Source <> SWCCEstimation.SWCC_ESTIMATION.EXPERIMENTAL Then
                                    MaterialFittingAndEstimation.SWCCMethods.Calc_SWCC_ESTIMATION(oneSoil, objSYMENIAModel, oneSoil.SeepSoilBC.Source)
                                End If
                                ftn_OK = Control_Brooks(nIterations, oneSoil, oneSoil.SoilUnit)
                                If ftn_OK = False Then
                                    oneSoil.SeepSoilBC.swcc_fit = False
                                End If
                            End If
                        Case SWCC_METHOD.Burdine
                            If oneSoil.SeepSoilB Is Nothing Then
                                Return False
                            Else
                                If oneSoil.SeepSoilB.Source <> SWCCEstimation.SWCC_ESTIMATION.EXPERIMENTAL Then
                                    MaterialFittingAndEstimation.SWCCMethods.Calc_SWCC_ESTIMATION(oneSoil, objSYMENIAModel, oneSoil.SeepSoilB.Source)
                                End If
                                ftn_OK = Control_Burdine(nIterations, oneSoil)
                                If ftn_OK = False Then
                                    oneSoil.SeepSoilB.swcc_fit = False
                                End If
                            End If
                        Case SWCC_METHOD.PeltatraBimodal
                            If oneSoil.SeepSoilFB Is Nothing Then
                                Return False
                            Else
                                If oneSoil.SeepSoilFB.Source <> SWCCEstimation.SWCC_ESTIMATION.EXPERIMENTAL Then
                                    MaterialFittingAndEstimation.SWCCMethods.Calc_SWCC_ESTIMATION(oneSoil, objSYMENIAModel, oneSoil.SeepSoilFB.Source)
                                End If
                                ftn_OK = Control_Peltatra_Bimodal(0, oneSoil, "")
                                If ftn_OK = False Then
                                    oneSoil.SeepSoilFB.swcc_fit = False
                                End If
                            End If
                        Case SWCC_METHOD.PeltatraAndXing
                            If oneSoil.SeepSoilFX Is Nothing Then
                                Return False
                            Else
                                If oneSoil.SeepSoilFX.Source <> SWCCEstimation.SWCC_ESTIMATION.EXPERIMENTAL Then
                                    MaterialFittingAndEstimation.SWCCMethods.Calc_SWCC_ESTIMATION(oneSoil, objSYMENIAModel, oneSoil.SeepSoilFX.Source)
                                End If
                                ftn_OK = Control_Peltatra(0, nIterations, oneSoil, objSYMENIAModel, "")
                                If ftn_OK = False Then
                                    oneSoil.SeepSoilFX.swcc_fit = False
                                End If
                            End If
                        ' Linear is the only fitted method here that skips the estimation refresh
                        ' before fitting.
                        Case SWCC_METHOD.Linear
                            If oneSoil.SeepSoilL Is Nothing Then
                                Return False
                            Else
                                ftn_OK = Control_Linear(oneSoil, objSYMENIAModel)
                                If ftn_OK = False Then
                                    oneSoil.SeepSoilL.swcc_fit = False
                                End If
                            End If
                        Case SWCC_METHOD.Gardner
                            If oneSoil.SeepSoilG Is Nothing Then
                                Return False
                            Else
                                If oneSoil.SeepSoilG.Source <> SWCCEstimation.SWCC_ESTIMATION.EXPERIMENTAL Then
                                    MaterialFittingAndEstimation.SWCCMethods.Calc_SWCC_ESTIMATION(oneSoil, objSYMENIAModel, oneSoil.SeepSoilG.Source)
                                End If
                                ftn_OK = Control_Gardner(0, oneSoil, oneSoil.SoilUnit, 0)
                                If ftn_OK = False Then
                                    oneSoil.SeepSoilG.swcc_fit = False
                                End If
                            End If
                        Case SWCC_METHOD.GitiranaAndPeltatra
                            If oneSoil.SeepSoilGF Is Nothing Then
                                Return False
                            Else
                                If oneSoil.SeepSoilGF.Source <> SWCCEstimation.SWCC_ESTIMATION.EXPERIMENTAL Then
                                    MaterialFittingAndEstimation.SWCCMethods.Calc_SWCC_ESTIMATION(oneSoil, objSYMENIAModel, oneSoil.SeepSoilGF.Source)
                                End If
                                ftn_OK = Control_Gitirana(0, oneSoil, objSYMENIAModel.svFEModelDataSource, "")
                                If ftn_OK = False Then
                                    oneSoil.SeepSoilGF.swcc_fit = False
                                End If
                            End If
                        Case SWCC_METHOD.vanGenuchtenAndMualem
                            If oneSoil.SeepSoilVGM Is Nothing Then
                                Return False
                            Else
                                If oneSoil.SeepSoilVGM.Source <> SWCCEstimation.SWCC_ESTIMATION.EXPERIMENTAL Then
                                    MaterialFittingAndEstimation.SWCCMethods.Calc_SWCC_ESTIMATION(oneSoil, objSYMENIAModel, oneSoil.SeepSoilVGM.Source)
                                End If
                                ftn_OK = Control_Mualem(0, oneSoil, oneSoil.SoilUnit, 0)
                                If ftn_OK = False Then
                                    oneSoil.SeepSoilVGM.swcc_fit = False
                                End If
                            End If
                        Case SWCC_METHOD.vanGenuchten
                            If oneSoil.SeepSoilVG Is Nothing Then
                                Return False
                            Else
                                If oneSoil.SeepSoilVG.Source <> SWCCEstimation.SWCC_ESTIMATION.EXPERIMENTAL Then
                                    MaterialFittingAndEstimation.SWCCMethods.Calc_SWCC_ESTIMATION(oneSoil, objSYMENIAModel, oneSoil.SeepSoilVG.Source)
                                End If

                                ' Here the pedotransfer estimate already supplies van Genuchten
                                ' parameters, so they are copied instead of fitted. ftn_OK is not
                                ' assigned on this path, so the function's result stays False even
                                ' though swcc_fit takes the estimate's Predicted flag.
                                If oneSoil.SeepSoilVG.Source = SWCCEstimation.SWCC_ESTIMATION.SCHEINOST_PTF Then
                                    If oneSoil.SeepSWCCEstimationS Is Nothing Then
                                        Return False
                                    End If
                                    oneSoil.SeepSoilVG.avg = oneSoil.SeepSWCCEstimationS.Scheinost_avg
                                    oneSoil.SeepSoilVG.nvg = oneSoil.SeepSWCCEstimationS.Scheinost_nvg
                                    oneSoil.SeepSoilVG.mvg = oneSoil.SeepSWCCEstimationS.Scheinost_mvg
                                    oneSoil.SeepSoilVG.Residual_VWC = oneSoil.SeepSWCCEstimationS.Scheinost_Residual_WC
                                    oneSoil.SeepSoilVG.swcc_fit = oneSoil.SeepSWCCEstimationS.Scheinost_Predicted
                                    oneSoil.SeepSoilVG.error = oneSoil.SeepSWCCEstimationS.Scheinost_Error
                                    oneSoil.SeepSoilVG.AEV = oneSoil.SeepSWCCEstimationS.Scheinost_AEV
                                    oneSoil.SeepSoilVG.Max_Slope = oneSoil.SeepSWCCEstimationS.Scheinost_Max_Slope
                                ElseIf oneSoil.SeepSoilVG.Source = SWCCEstimation.SWCC_ESTIMATION.VEREECKEN_PTF Then
                                    If oneSoil.SeepSWCCEstimationV Is Nothing Then
                                        Return False
                                    End If
                                    oneSoil.SeepSoilVG.avg = oneSoil.SeepSWCCEstimationV.Vereecken_avg
                                    oneSoil.SeepSoilVG.nvg = oneSoil.SeepSWCCEstimationV.Vereecken_nvg
                                    oneSoil.SeepSoilVG.mvg = oneSoil.SeepSWCCEstimationV.Vereecken_mvg
                                    oneSoil.SeepSoilVG.Residual_VWC = oneSoil.SeepSWCCEstimationV.Vereecken_Residual_WC
                                    oneSoil.SeepSoilVG.swcc_fit = oneSoil.SeepSWCCEstimationV.Vereecken_Predicted
                                    oneSoil.SeepSoilVG.error = oneSoil.SeepSWCCEstimationV.Vereecken_Error
                                    oneSoil.SeepSoilVG.AEV = oneSoil.SeepSWCCEstimationV.Vereecken_AEV
                                    oneSoil.SeepSoilVG.Max_Slope = oneSoil.SeepSWCCEstimationV.Vereecken_Max_Slope
                                Else
                                    'Set flag whether residual or saturated water content to be used used in fitting algorithm in SoilWater class.
                                    If Double.IsNaN(oneSoil.SeepSoilVG.Residual_VWC) Then
                                        oneSoil.SeepSoilVG.IncludeRWCinFit = True
                                    Else
                                        oneSoil.SeepSoilVG.IncludeRWCinFit = False
                                    End If

                                    ftn_OK = Control_Genuchten(0, oneSoil, oneSoil.SoilUnit, 0)
                                    If ftn_OK = False Then
                                        oneSoil.SeepSoilVG.swcc_fit = False
                                    End If
                                End If
                            End If
                        ' These three methods have empty branches, so they return the initial
                        ' False.
                        Case SWCC_METHOD.ConstantExpression
                        Case SWCC_METHOD.InterpolatedLaboratoryData

                        Case SWCC_METHOD.Peltatra2PointMethod
                    End Select

                    Return ftn_OK
                Catch e As Exception
                    ErrorMsg.Add(e.ToString())
                    Return False
                End Try
            End Function
            ''' <summary>
            ''' Fits Brooks and Corey parameters ac, nc and a residual term to the soil's
            ''' saturation-versus-suction points. It returns True only when saturated VWC is valid,
            ''' the unit matches, and at least two points exist. Optional nCurveType is forwarded
            ''' unchanged to Curve_Fit_12.
            ''' </summary>
            Private Shared Function Control_Brooks(ByRef nIterations As Integer, ByRef aSoil As OneSoil, ByVal unitType As GeneralDEF.UNIT_TYPE, Optional nCurveType As Integer = 0) As Boolean
                Dim errMax, AEV, maxSlope As Double
                Dim nFoundAt As Integer

                Dim nPointsRet As Integer

                Dim s_Solution As Double
                Dim dblAveCalcError As Double
                Dim nCurveFitIterations As Integer

                ' Relative tolerance of 5 percent between entered saturated VWC and the highest
                ' measured value; it is multiplied by 100 for the warning text.
                Dim maxDifferencePercentage As Double = 0.05
                Dim sat_Highest_Wr As Double


                Dim ac1 As Double
                Dim nc1 As Double
                Dim Residual_VWC As Double
                Dim residVWC As Double
                Dim intIterationsUsed As Integer
                Dim fSumOfSquares As Double

                ' ErrorMsg is shared across calls, so it is emptied here to keep only this fit's
                ' messages. Clearing it also drops messages that Calc_SWCC_Fit's estimation step
                ' may have added just before.
                MaterialFittingAndEstimation.ErrorMsg.Clear()
                ' Upper bound on outer iterations passed to Curve_Fit_12 as nMaxIterations.
                nCurveFitIterations = 400
                'check unit type
                Put_Brooks(False, 0, 0, 0, 0, False, 0, 0, 0, aSoil)

                ' The reset above runs first, so a unit mismatch still leaves the Brooks fields in
                ' their reset state.
                If aSoil.SoilUnit <> unitType Then Return False

                'This is called when digitized data are to be fitted. 
                If aSoil.SoilSettings_General.IssatVWCValid = True Then
                    Dim List_X As New List(Of Double)
                    Dim List_Y As New List(Of Double)
                    ' Fills List_X and List_Y with the points to fit in "SATURATION" form; the
                    ' return value is the point count.
                    nPointsRet = SWCCEstimation.Digi_SWCC_ESTIMATION(aSoil, aSoil.SeepSoilBC.Source, List_X, List_Y, "SATURATION")

                    ' Sorts the paired lists together in descending order before fitting, and only
                    ' when any points were returned.
                    If nPointsRet > 0 Then Call SYMENIA.SYMENIAUtilities.Algorithms.Bubble_Sort_Descending_ForDoubleList(List_Y.Count, List_X, List_Y)

                    'Warn when the first SWCC data point differs too much from the entered saturated VWC,
                    'since a poor fit may occur
                    If aSoil.SeepSoilBC.Source = SWCCEstimation.SWCC_ESTIMATION.EXPERIMENTAL Then
                        ' Highest measured volumetric water content, used as the reference for the
                        ' saturation check below.
                        sat_Highest_Wr = SYMENIA.SYMENIAUtilities.Miscelllaneous.GetMaxValueFromListD(aSoil.SoilData.VoledWater_Content)
                        If List_Y IsNot Nothing Then
                            ' Worked example: satVWC 0.40 against a highest measured 0.45 gives
                            ' |0.40 - 0.45| / 0.45 = 0.111, above 0.05, so a warning is added but
                            ' fitting continues.
                            If List_Y.Count > 0 AndAlso Math.Abs(aSoil.SoilSettings_General.satVWC - sat_Highest_Wr) / sat_Highest_Wr > maxDifferencePercentage Then
                                ErrorMsg.Add(GlobalSettings.Language.Translate("TR_PoorFitOfSWCCDataMayOccurBecauseTheDifferenceBetweenThefirstSWCCDataPointAndTheEnteredSaturatedVWCValueIsgreaterThan{param1}Percent", (maxDifferencePercentage * 100).ToString, Nothing, Nothing, Nothing, Nothing))
                            End If
                        End If
                    End If

                    ' The check comes after the warning, so a soil with too few points can log
                    ' both messages.
                    If nPointsRet < 2 Then
                        ErrorMsg.Add(GlobalSettings.Language.Translate("MustHaveAtLeast{param1}SWCCDataPointsToRun", 2, Nothing, Nothing, Nothing, Nothing))
                        Return False

                    End If

                    ' Starting guess for the third parameter, m in Curve_Fit_12, which comes back
                    ' holding the fitted normalized residual.
                    s_Solution = 0.1
                    ' Converts saturated VWC to gravimetric water content and then to degree of
                    ' saturation, using specific gravity and void ratio. This value is the
                    ' thetasat that Curve_Fit_12 normalizes the data by.
                    Dim vol_WC_Hightest_Wr As Double = GeneralCode.GWCConvert2Satruation(GeneralCode.VWCConvert2GWC(aSoil.SoilSettings_General.satVWC, aSoil.SoilSettings_General.SpecificGravity, aSoil.SoilSettings_General.VoidRatio), aSoil.SoilSettings_General.SpecificGravity, aSoil.SoilSettings_General.VoidRatio)

                    ' Starting guesses for ac and nc; Curve_Fit_12 receives them ByRef and
                    ' overwrites them with the fitted values.
                    ac1 = 1.0
                    nc1 = 0.1

                    ' Besides updating ac1, nc1 and s_Solution, this fills fSumOfSquares with the
                    ' total sum of squares and dblAveCalcError with 1 - SSQ/SStot. It also sets
                    ' intIterationsUsed to the outer iteration count and nIterations to the last
                    ' multiple of 10 reached.
                    nFoundAt = Curve_Fit_12(aSoil.SoilUnit, aSoil, nCurveType, nPointsRet, List_X, List_Y, vol_WC_Hightest_Wr, ac1, nc1, s_Solution, nCurveFitIterations, fSumOfSquares, dblAveCalcError, intIterationsUsed, nIterations)

                    ' Air-entry value and maximum slope are derived from the digitized curve only
                    ' when more than two points came back; otherwise AEV and maxSlope keep their
                    ' default of 0.
                    If nFoundAt > 2 Then
                        Call GeneralCode.Determine_AirEntry_Generic(nFoundAt, List_X, List_Y, AEV, residVWC, Residual_VWC, maxSlope, Nothing)
                    End If

                    'Adjusting vwc to convert to volume basis-saturated water content
                    Put_Brooks(True, ac1, nc1, (s_Solution * aSoil.SoilSettings_General.satVWC), 1 - (errMax / fSumOfSquares), True, intIterationsUsed, AEV, maxSlope, aSoil)
                    ' Runs after Put_Brooks so it works on the newly stored parameters.
                    Call GeneralCode.UpdateRSquaredSWCCBC(aSoil)
                    Return True
                Else
                    ' Reached when IssatVWCValid is False; the Brooks fields stay reset and the
                    ' function returns False.
                    ErrorMsg.Add(GlobalSettings.Language.Translate("Saturated vwc must be present in Material Properties dialog!", Nothing, Nothing, Nothing, Nothing, Nothing))
                End If
                Return False
            End Function


            ''' <summary>
            ''' Fits a, N and m ByRef by minimizing the sum of squared differences between wc and
            ''' genu_12 over the first k points. It uses a preconditioned descent step, a halving
            ''' line search with bounds, and a rank-one update of the Hess matrix between steps. k
            ''' must not exceed the list lengths. The returned integer comes from Digi_SWCC; callers
            ''' use it as a point count.
            ''' </summary>
            Private Shared Function Curve_Fit_12(Unittype As GeneralDEF.UNIT_TYPE, ByVal currentsoil As OneSoil, ByVal nCurveType As Integer, ByVal k As Integer, ByVal ms As List(Of Double), ByVal wc As List(Of Double), ByVal thetasat As Double, ByRef a As Double, ByRef N As Double, ByRef m As Double, ByVal nMaxIterations As Integer, ByRef fSumSquares As Double, ByRef fCorrectedError As Double, ByRef j As Integer, ByRef DataCount As Integer) As Integer

                Dim breglim As Double
                Dim ck As Double
                Dim dblAbsoluteError As Double
                Dim Hess(3, 3) As Double
                Dim deltab(3) As Double
                Dim i As Integer, l As Integer, col As Integer, ms1 As Double
                Dim SSQn As Double, change_al As Double, SSQ1 As Double
                Dim change_n As Double, change_m As Double
                Dim change_nl As Double, change_ml As Double
                ' This is a modification of the Levenberg-Marquardt algorithm for the ordinary least
                ' squares estimation of nonlinear parameters.
                breglim = 0.0001         'tolerance based on relative error
                ' Stop when the residual sum of squares falls to this level, whatever the change.
                ck = 0.0001              'based on SST criteria

                ' Line-search divisor: each trial step is the previous one divided by lamda, and
                ' lamda is raised every 25 iterations to make trial steps shrink faster.
                Dim lamda As Integer = 2
                ' Accepted window for each parameter: a proposed value at or beyond a bound is
                ' replaced by the current value, so that parameter does not move on that trial.
                Dim alphaMax As Double = 2500
                Dim nMax As Double = 10
                Dim mMax As Double = 0.5
                Dim alphaMin As Double = 0
                Dim nMin As Double = 0
                Dim mMin As Double = 0
                Dim Dampen_scaling As Double

                ' Resolution passed to Digi_SWCC when the fitted curve is sampled at the end.
                Dim nDataPts As Integer = SYMENIAGraphRoutines.GRAPH_PROPERTIES.CurveFit_Points

                Dim ErrorMax As Double
                Dim change_a As Double
                Dim CHECKmH As Double
                Dim deltaW As Double
                Dim alnew As Double, anewn As Double, anewm As Double
                Dim trip As Double, dscld As Double, DW(2) As Double, db(2) As Double

                'this part sets up the curve fit initial values
                change_a = 0
                change_n = 0
                change_m = 0
                SSQ1 = 0
                j = 0

                ' Scales the measured contents by thetasat so fitting runs on a relative scale,
                ' matching the later multiplication by satVWC in Control_Brooks.
                GeneralCode.Normalize(wc, thetasat)

                ' Total sum of squares of the normalized data, used only as the denominator of
                ' fCorrectedError.
                fSumSquares = GeneralCode.CalcSStot(wc, -1)

                For i = 0 To k - 1
                    ms1 = ms(i)
                    SSQ1 = SSQ1 + (wc(i) - GeneralCode.genu_12(ms1, a, N, m)) ^ 2
                Next i

                ' Each change_ term is 2 × Σ residual × the matching pa_12, pn_12 or pm_12 value
                ' at the current parameters, giving one search direction per parameter.
                For i = 0 To k - 1
                    ms1 = ms(i)
                    change_a = change_a + (wc(i) - GeneralCode.genu_12(ms1, a, N, m)) * GeneralCode.pa_12(ms1, a, N, m)
                    change_n = change_n + (wc(i) - GeneralCode.genu_12(ms1, a, N, m)) * GeneralCode.pn_12(ms1, a, N, m)
                    change_m = change_m + (wc(i) - GeneralCode.genu_12(ms1, a, N, m)) * GeneralCode.pm_12(ms1, a, N, m)
                Next i

                change_a = change_a * 2
                change_n = change_n * 2
                change_m = change_m * 2

                deltaW = Math.Abs(change_a) + Math.Abs(change_n) + Math.Abs(change_m)

                ' The diagonal is set so a full step moves each parameter by half its current
                ' size. Example: a = 1 and change_a = 0.4 give Hess(0, 0) = 1.25 and deltab(0) =
                ' -0.5.
                Hess(0, 0) = Math.Abs(a / (2 * (change_a)))
                Hess(0, 1) = 0
                Hess(0, 2) = 0
                Hess(1, 0) = 0
                Hess(1, 1) = Math.Abs(N / (2 * (change_n)))
                Hess(1, 2) = 0
                Hess(2, 0) = 0
                Hess(2, 1) = 0
                Hess(2, 2) = Math.Abs(m / (2 * (change_m)))

                'this is the start of the iterative process
                While ((deltaW > breglim) And (SSQ1 > ck) And (j < nMaxIterations))        'convergence 
                    j = j + 1
                    deltab(0) = -Hess(0, 0) * change_a - Hess(0, 1) * change_n - Hess(0, 2) * change_m
                    deltab(1) = -Hess(1, 0) * change_a - Hess(1, 1) * change_n - Hess(1, 2) * change_m
                    deltab(2) = -Hess(2, 0) * change_a - Hess(2, 1) * change_n - Hess(2, 2) * change_m

                    ' Flips the proposed step whenever its dot product with the change vector is
                    ' positive, so the step never points along that vector.
                    If (deltab(0) * change_a + deltab(1) * change_n + deltab(2) * change_m) > 0 Then
                        deltab(0) = -deltab(0)
                        deltab(1) = -deltab(1)
                        deltab(2) = -deltab(2)
                    End If

                    'this part is the LEV algorithm
                    CHECKmH = 2
                    l = 0
                    Do
                        l = l + 1
                        'Damping 
                        CHECKmH = CHECKmH / lamda
                        anewn = N + CHECKmH * deltab(1) 'omega 
                        anewm = m + CHECKmH * deltab(2)
                        alnew = a + CHECKmH * deltab(0)
                        '
                        'keeping alpha>0

                        While (alnew <= 0)
                            CHECKmH = CHECKmH / lamda
                            alnew = a + CHECKmH * deltab(0)
                            anewn = N + CHECKmH * deltab(1)
                            anewm = m + CHECKmH * deltab(2)

                            If (CHECKmH < 0.0000000001) Then 'convergence can not be found
                                Exit While
                            End If
                        End While

                        'relaxation
                        If (a <= 0) Then
                            Exit Do
                        End If

                        'setting bounds on minimal values
                        If (alnew <= alphaMin) Then alnew = a
                        If (anewn <= nMin) Then anewn = N
                        If (anewm <= mMin) Then anewm = m

                        'setting bounds on maximal values 
                        If (alnew >= alphaMax) Then alnew = a
                        If (anewn >= nMax) Then anewn = N
                        If (anewm >= mMax) Then anewm = m

                        ' Sum of squares at the trial parameters, compared with SSQ1 to decide
                        ' whether the trial improves the fit.
                        SSQn = 0
                        For i = 0 To k - 1
                            ms1 = ms(i)
                            SSQn = SSQn + (wc(i) - GeneralCode.genu_12(ms1, alnew, anewn, anewm)) ^ 2
                        Next i

                    Loop While (SSQn >= SSQ1 And l < 20)

                    ' Accepted unconditionally, so SSQ1 can rise when the line search ran out of
                    ' trials.
                    SSQ1 = SSQn   'set error equal to the new minimum squares

                    'reset damping and preconditioner
                    If (CHECKmH > 0.75) Then
                        Dampen_scaling = CHECKmH / 1
                        deltab(0) = deltab(0) * Dampen_scaling
                        deltab(1) = deltab(1) * Dampen_scaling
                        deltab(2) = deltab(2) * Dampen_scaling
                        For i = 0 To 2
                            For col = 0 To 2
                                Hess(i, col) = Hess(i, col) * Dampen_scaling
                            Next col
                        Next i
                    End If

                    ' The trial values become the current parameters before the new change terms
                    ' are computed at them.
                    a = alnew
                    N = anewn
                    m = anewm
                    change_al = 0
                    change_nl = 0
                    change_ml = 0
                    For i = 0 To k - 1
                        ms1 = ms(i)
                        change_al = change_al + (wc(i) - GeneralCode.genu_12(ms1, alnew, anewn, anewm)) * GeneralCode.pa_12(ms1, alnew, anewn, anewm)
                        change_nl = change_nl + (wc(i) - GeneralCode.genu_12(ms1, alnew, anewn, anewm)) * GeneralCode.pn_12(ms1, alnew, anewn, anewm)
                        change_ml = change_ml + (wc(i) - GeneralCode.genu_12(ms1, alnew, anewn, anewm)) * GeneralCode.pm_12(ms1, alnew, anewn, anewm)
                    Next i

                    change_al = change_al * 2
                    change_nl = change_nl * 2
                    change_ml = change_ml * 2

                    'differences used for BFGS Hess estimation
                    DW(0) = deltab(0) - Hess(0, 0) * (change_al - change_a) - Hess(0, 1) * (change_nl - change_n) - Hess(0, 2) * (change_ml - change_m)
                    DW(1) = deltab(1) - Hess(1, 0) * (change_al - change_a) - Hess(1, 1) * (change_nl - change_n) - Hess(1, 2) * (change_ml - change_m)
                    DW(2) = deltab(2) - Hess(2, 0) * (change_al - change_a) - Hess(2, 1) * (change_nl - change_n) - Hess(2, 2) * (change_ml - change_m)

                    dscld = DW(0) * (change_al - change_a) + DW(1) * (change_nl - change_n) + DW(2) * (change_ml - change_m)
                    ' trip and db(0) are the lengths of DW and of the change difference, so
                    ' dblAbsoluteError below is the cosine of the angle between the two vectors.
                    trip = Math.Sqrt(DW(0) * DW(0) + DW(1) * DW(1) + DW(2) * DW(2))
                    db(0) = Math.Sqrt((change_al - change_a) * (change_al - change_a) + (change_nl - change_n) * (change_nl - change_n) + (change_ml - change_m) * (change_ml - change_m))

                    'take difference for relative of error
                    change_a = change_al
                    change_n = change_nl
                    change_m = change_ml
                    deltaW = Math.Abs(change_a) + Math.Abs(change_n) + Math.Abs(change_m)

                    ' Zero lengths would divide by zero, so they count as zero alignment and force
                    ' the reset branch.
                    If (trip = 0 Or db(0) = 0) Then
                        dblAbsoluteError = 0
                    Else
                        dblAbsoluteError = dscld / (trip * db(0))
                    End If

                    ' Poor alignment, or a line search that used all 20 trials, discards the
                    ' curvature estimate and rebuilds the diagonal preconditioner from the current
                    ' parameters and change terms.
                    If (dblAbsoluteError < 0.000001) Or l >= 20 Then
                        'must have a solid SSQ in order to have a good preconditioner
                        If (change_al <> 0) Then
                            Hess(0, 0) = Math.Abs(a / (2 * (change_al)))     'del alpha/del alpha
                        Else 'set preconditioner high if change in wc is zero (to preserve the guess that was made)
                            Hess(0, 0) = Math.Abs(a / (2 * (ErrorMax)))    'del alpha/del alpha
                        End If

                        Hess(0, 1) = 0
                        Hess(0, 2) = 0
                        Hess(1, 0) = 0

                        If (change_n <> 0) Then
                            Hess(1, 1) = Math.Abs(N / (2 * (change_n)))    'del omega/del omega
                        Else 'set preconditioner high if change in wc is zero (to preserve the guess that was made)
                            Hess(1, 1) = Math.Abs(N / (2 * (ErrorMax)))    'del omega/del omega
                        End If

                        Hess(1, 2) = 0
                        Hess(2, 0) = 0
                        Hess(2, 1) = 0

                        If (change_m <> 0) Then
                            Hess(2, 2) = Math.Abs(m / (2 * (change_m)))    'del m/del m
                        Else 'set preconditioner high if change in wc is zero (to preserve the guess that was made)
                            Hess(2, 2) = Math.Abs(m / (2 * (ErrorMax)))    'del m/del m
                        End If

                    Else    'this block adjusts the "K" preconditioning matrix
                        'normal BFGS update
                        Hess(0, 0) = Hess(0, 0) + DW(0) * DW(0) / dscld
                        Hess(1, 1) = Hess(1, 1) + DW(1) * DW(1) / dscld
                        Hess(2, 2) = Hess(2, 2) + DW(2) * DW(2) / dscld
                        Hess(0, 1) = Hess(0, 1) + DW(0) * DW(1) / dscld
                        Hess(0, 2) = Hess(0, 2) + DW(0) * DW(2) / dscld
                        Hess(1, 2) = Hess(1, 2) + DW(1) * DW(2) / dscld
                        Hess(1, 0) = Hess(0, 1)
                        Hess(2, 0) = Hess(0, 2)
                        Hess(2, 1) = Hess(1, 2)

                    End If

                    'relax search if solution is not being found 
                    If (j Mod 25 = 0 And lamda < 20) Then lamda = lamda + 1

                    ' R-squared-style measure: SSQ 0.02 against a total of 0.5 gives 0.96.
                    fCorrectedError = 1 - (SSQ1 / (fSumSquares))

                    ' Records progress only on multiples of 10, so a run that stops at j = 37
                    ' reports 30.
                    If (j Mod 10 = 0) Then
                        DataCount = j
                    End If
                End While

                ' Samples the fitted curve as Brooks and Corey, with scale 1.0 and the fitted a,
                ' N, m, into ms and wc. Control_Brooks checks the result against 2 before reading
                ' List_X and List_Y for air-entry values.
                Return SYMENIAGraphRoutines.Digi_SWCC(Unittype, currentsoil, 1.0, a, N, m, 0, SWCC_METHOD.BrooksAndCorey, nDataPts, ms, wc, False, Double.MinValue, Double.MinValue, Double.MinValue, Double.MinValue)

            End Function


            ''' <summary>
            ''' Either stores a linear-method result on SeepSoilL or, when blnset is False, resets
            ''' each field to the Double.MinValue sentinel and clears swcc_fit; SeepSoilL must not
            ''' be Nothing.
            ''' </summary>
            Private Shared Sub Put_Linear(ByVal blnset As Boolean, ByVal dblError As Double, ByVal vwc As Double, ByVal blnFit As Boolean, ByVal AEV As Double, ByVal maxSlope As Double, ByRef aSoil As OneSoil)

                If blnset Then

                    aSoil.SeepSoilL.error = dblError
                    aSoil.SeepSoilL.swcc_fit = blnFit
                    aSoil.SeepSoilL.Max_Slope = maxSlope
                    aSoil.SeepSoilL.AEV = AEV
                    aSoil.SeepSoilL.Residual_VWC = vwc
                Else

                    aSoil.SeepSoilL.error = Double.MinValue
                    aSoil.SeepSoilL.swcc_fit = False
                    aSoil.SeepSoilL.Max_Slope = Double.MinValue
                    aSoil.SeepSoilL.AEV = Double.MinValue
                    aSoil.SeepSoilL.Residual_VWC = Double.MinValue

                End If
            End Sub

            ''' <summary>
            ''' Writes a fit result onto SeepSoilBC, or resets it when blnSet is False. The reset
            ''' branch writes Double.MinValue to every numeric field except AEV, which keeps its
            ''' previous value, and sets swcc_fit False.
            ''' </summary>
            Private Shared Sub Put_Brooks(ByVal blnSet As Boolean, ByVal ac As Double, ByVal nc As Double, ByVal vwc As Double, ByVal dblerror As Double, ByVal blnFit As Boolean, ByVal nIterations As Integer, ByVal AEV As Double, ByVal maxSlope As Double, ByRef aSoil As OneSoil)

                If blnSet Then
                    aSoil.SeepSoilBC.ac = ac
                    aSoil.SeepSoilBC.nc = nc
                    aSoil.SeepSoilBC.Residual_VWC = vwc
                    aSoil.SeepSoilBC.error = dblerror
                    aSoil.SeepSoilBC.swcc_fit = blnFit
                    aSoil.SeepSoilBC.Max_Slope = maxSlope
                    aSoil.SeepSoilBC.AEV = AEV
                Else
                    aSoil.SeepSoilBC.ac = Double.MinValue
                    aSoil.SeepSoilBC.nc = Double.MinValue
                    aSoil.SeepSoilBC.Residual_VWC = Double.MinValue
                    aSoil.SeepSoilBC.error = Double.MinValue
                    aSoil.SeepSoilBC.swcc_fit = False
                    aSoil.SeepSoilBC.Max_Slope = (Double.MinValue)

                End If

            End Sub

            ''' <summary>
            ''' Fits Burdine parameters through the shared Curve_Fit routine with up to 150
            ''' iterations. It needs at least three points, one more than Brooks and Corey, and does
            ''' not check the unit or saturated-VWC validity first. On success it stores c and Ae
            ''' with a residual of 0 and returns True.
            ''' </summary>
            Private Shared Function Control_Burdine(ByRef nIterations As Integer, ByRef aSoil As OneSoil, Optional formTitleText As String = "") As Boolean
                Dim dblAe, dblc, vwc, dblm, dblSSQ, dblTemp As Double
                Dim AEV, maxSlope, fitError As Double
                Dim nPointsRet As Integer
                Dim nDataPoints As Integer = SYMENIAGraphRoutines.GRAPH_PROPERTIES.CurveFit_Points

                ' Reset runs before point gathering, so a run with too few points leaves the
                ' Burdine fields at their sentinels.
                Put_Burdine(False, 0, 0, 0, 0, False, 0, 0, 0, aSoil)
                Dim List_X As New List(Of Double)
                Dim List_Y As New List(Of Double)
                nPointsRet = SWCCEstimation.Digi_SWCC_ESTIMATION(aSoil, aSoil.SeepSoilB.Source, List_X, List_Y, "SATURATION")
                If nPointsRet >= 3 Then
                    ' Starting guesses, which Curve_Fit receives ByRef; only dblc and dblAe are
                    ' stored afterwards, and the fitted vwc and dblm are not passed to
                    ' Put_Burdine.
                    dblc = 0.1
                    dblAe = 2
                    vwc = 0.1
                    dblm = 0.1
                    nIterations = 0
                    ' Same saturated-VWC to degree-of-saturation conversion as in Control_Brooks,
                    ' used as the normalizing value.
                    Dim vol_WC_Hightest_Wr As Double = GeneralCode.GWCConvert2Satruation(GeneralCode.VWCConvert2GWC(aSoil.SoilSettings_General.satVWC, aSoil.SoilSettings_General.SpecificGravity, aSoil.SoilSettings_General.VoidRatio), aSoil.SoilSettings_General.SpecificGravity, aSoil.SoilSettings_General.VoidRatio)
                    Call Curve_Fit(aSoil.SoilUnit, aSoil, 0, nPointsRet, List_X, List_Y, vol_WC_Hightest_Wr, dblc, dblAe, vwc, dblm, dblSSQ, SWCC_METHOD.Burdine, dblTemp, 150, nIterations, AEV, maxSlope, fitError, nDataPoints, False, Nothing, Nothing)

                    Put_Burdine(True, dblc, dblAe, 0, fitError, True, nIterations, AEV, maxSlope, aSoil)
                    Return True
                Else
                    Return False
                End If
            End Function
        End Class

    End Class

End Namespace
