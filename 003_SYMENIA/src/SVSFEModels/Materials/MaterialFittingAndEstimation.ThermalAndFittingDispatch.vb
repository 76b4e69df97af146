' Fits and predicts soil thermal-conductivity curves, and routes a requested fitting or estimation
' method for one soil to the routine that performs it. Control_Thermal_Fit gathers points in one
' of two ways: the soil's measured suction and conductivity values, or points digitised from SWCC
' parameters of the Johansen fit type. It hands them to Curve_Fit_Thermal, a quasi-Newton
' least-squares search whose three fitted parameters and R² value are written back onto
' curSoil.Thermal. Control_Thermal instead scores a Johansen prediction against the measured
' conductivities and stores only that score. ExecuateFittingEstimationFunction checks the model,
' the soil and their unit types, starts a new ErrorMsg list, and dispatches on the method name,
' with two of its cases reaching the thermal routines.
Option Strict On
Option Explicit On
Imports System.Collections.Generic
Imports SYMENIA.SVSFEModels.Materials.Thermal
Imports SYMENIA.Model
Imports System.Math
Imports SYMENIA.SYMENIA_Data.DataTable
Imports SYMENIA.SYMENIAUtilities
Imports SYMENIA.Utilities._General
Imports SYMENIA.SVSFEModels.Materials.SVFlux
Imports SYMENIA.SVSFEModels.Materials.Shrinkage
Imports SYMENIA.SVSFEModels.Materials.General

Namespace SVSFEModels.Materials


Partial Public Class MaterialFittingAndEstimation



    Partial Public Class Thermal


        ''' Curve fitting based on Peltatra 1994 curve fit

        Public Shared Function Control_Thermal_Fit(ByRef curSoil As OneSoil) As Integer
            ' Returns -1 in these cases: the soil or its thermal, general-settings or data objects
            ' are missing; the suction or conductivity list is empty; Find_Param fails; or fewer
            ' than three points are available. Otherwise it returns 0 whether or not a fit ran, so
            ' the fit outcome shows only in Thermal_Fit. The local Err holds a point count, not an
            ' error code.
            Dim Err As Integer
            If curSoil Is Nothing OrElse curSoil.Thermal Is Nothing OrElse curSoil.SoilSettings_General Is Nothing OrElse curSoil.SoilData Is Nothing Then
                Return -1
            End If
            If curSoil.SoilData.theeSuction Is Nothing OrElse curSoil.SoilData.theeSuction.Count = 0 Then
                Return -1
            End If
            If curSoil.SoilData.theeThermal_Conductivity Is Nothing OrElse curSoil.SoilData.theeThermal_Conductivity.Count = 0 Then
                Return -1
            End If

            ' x_dataArr and y_dataArr carry the measured points for the USER source, while ms and
            ' wc are filled by Digi_Thermal on the Johansen path.
            Dim x_dataArr As New List(Of Double) : x_dataArr.Clear()
            Dim y_dataArr As New List(Of Double) : y_dataArr.Clear()

            Dim ms As New List(Of Double) : ms.Clear()
            Dim wc As New List(Of Double) : wc.Clear()

            Dim emph_factor1 As Double
            Dim emph_factor2 As Double
            Dim emph_factor3 As Double

            Dim iter As Integer
            Dim ResidualError As Double
            Dim a_fit As Double
            Dim n_fit As Double
            Dim m_fit As Double
            Dim hr_swcc As Double
            Dim hr_fit As Double
            Dim kIntrinsicQuartz As Double
            Dim kIntrinsicOther As Double
            Dim lambda_Ref As Double
            Dim epsilon As Double

            ' The three emphasis factors are the starting guesses for the fitted parameters.
            ' Curve_Fit_Thermal takes them ByRef and overwrites them, and they are copied to at,
            ' nt and mt only after a fit.
            emph_factor1 = 10
            emph_factor2 = 10
            emph_factor3 = 10

            ' hr_fit is passed as the fourth model parameter, which Curve_Fit_Thermal never
            ' changes; it is 3000 for metric soils and is replaced by 62655 for imperial soils.
            hr_fit = 3000
            ' With a valid quartz content, Calc_Thermal fills the intrinsic conductivities and
            ' epsilon, and the quartz value becomes the upper reference. Otherwise the first
            ' measured conductivity is the reference and epsilon keeps its default of zero, so the
            ' lower bound of the normalisation is zero.
            If Validator.IsValidDouble(curSoil.Thermal.Quartz_Content) Then
                Call ThermalHelper.Calc_Thermal(kIntrinsicQuartz, kIntrinsicOther, epsilon, curSoil)
                lambda_Ref = kIntrinsicQuartz
            Else
                lambda_Ref = curSoil.SoilData.theeThermal_Conductivity(0)
            End If

            ' For the USER source the point count is the length of the suction list. Otherwise the
            ' curve is digitised from the SWCC parameters that Find_Param returns for the Johansen
            ' fit type, and Digi_Thermal's return value becomes the point count.
            If curSoil.Thermal.Thermal_Data_Source = Global.SYMENIA.SVSFEModels.Materials.Thermal.PELTATRA_FIT_SOURCE.USER Then
                x_dataArr.AddRange(curSoil.SoilData.theeSuction)
                y_dataArr.AddRange(curSoil.SoilData.theeThermal_Conductivity)
                Err = x_dataArr.Count
            Else
                Dim Swcc_Method As SYMENIA.SVSFEModels.Materials.SVFlux.SWCC.SWCC_METHOD = curSoil.Thermal.Johansen_Fit_Type
                If GeneralCode.Find_Param(Swcc_Method, curSoil, -1, False, a_fit, n_fit, m_fit, hr_swcc, -1, -1, -1, -1, 0, 0, 0, 0, 0) = False Then Return -1
                Err = ThermalHelper.Digi_Thermal(a_fit, n_fit, m_fit, hr_swcc, ms, wc, curSoil)
            End If

            ' Two or fewer points are too few for a three-parameter fit; for example, two
            ' digitised points add this message to ErrorMsg and return -1.
            If Err <= 2 Then

                'A minimum of 3 points are required as the basis for a fitting the thermal curve
                ErrorMsg.Add("A minimum of 3 points are required as the basis for a fitting the thermal curve")
                Return -1
            Else

                ' For imperial soils, epsilon is converted with the conductivity conversion.
                ' lambda_Ref is converted only on the quartz path; on the other path it is the
                ' first measured value, used as it stands.
                If curSoil.SoilUnit = GeneralDEF.UNIT_TYPE.IMPERIAL Then

                    epsilon = GeneralDEF.UNITS.ConvertUnitsWithTime(GlobalSettings.SYMENIA_SOFTWARE.RENLELOR, "conductivity", 1, 2, "s", "s", epsilon, "", "")
                    If Validator.IsValidDouble(curSoil.Thermal.Quartz_Content) Then lambda_Ref = GeneralDEF.UNITS.ConvertUnitsWithTime(GlobalSettings.SYMENIA_SOFTWARE.RENLELOR, "conductivity", 1, 2, "s", "s", lambda_Ref, "", "")
                    hr_fit = 62655


                End If


                ' Only the USER and JOHANSEN sources run a fit. Any other source leaves
                ' Thermal_Fit unchanged, and the function still returns 0.
                If curSoil.Thermal.Thermal_Data_Source = Global.SYMENIA.SVSFEModels.Materials.Thermal.PELTATRA_FIT_SOURCE.USER Then
                    curSoil.Thermal.Thermal_Fit = Curve_Fit_Thermal(Err, x_dataArr, y_dataArr, lambda_Ref, emph_factor1,
                                                                        emph_factor2, emph_factor3, hr_fit,
                                                                        400, epsilon,
                                                                        ResidualError, iter, curSoil.SoilUnit)
                ElseIf curSoil.Thermal.Thermal_Data_Source = Global.SYMENIA.SVSFEModels.Materials.Thermal.PELTATRA_FIT_SOURCE.JOHANSEN Then
                    curSoil.Thermal.Thermal_Fit = Curve_Fit_Thermal(Err, ms, wc, lambda_Ref, emph_factor1,
                                                                        emph_factor2, emph_factor3, hr_fit,
                                                                        400, epsilon,
                                                                        ResidualError, iter, curSoil.SoilUnit)
                End If

                ' ResidualError comes back from Curve_Fit_Thermal as R² rather than a residual
                ' sum, so Thermal_Fit_Error stores a goodness-of-fit score.
                If curSoil.Thermal.Thermal_Fit = True Then
                    curSoil.Thermal.at = emph_factor1
                    curSoil.Thermal.nt = emph_factor2
                    curSoil.Thermal.mt = emph_factor3
                    curSoil.Thermal.Thermal_Fit_Error = ResidualError
                End If


                Return 0
            End If

        End Function



        ''' <summary>
        ''' Predicts conductivity from the Johansen fit type and scores it against the measured
        ''' points. Johansen_Predicted becomes True when Digi_Thermal yields any points, and
        ''' Johansen_Error receives R² = 1 - SSres/SStot; for example, SStot 4 and SSres 1 give
        ''' 0.75. If Find_Param fails, the sub exits before the reset below, so the earlier flag and
        ''' score stay in place.
        ''' </summary>
        Public Shared Sub Control_Thermal(ByRef curSoil As OneSoil)

            If curSoil Is Nothing OrElse curSoil.SoilData Is Nothing OrElse curSoil.Thermal Is Nothing Then Exit Sub

            Dim at As Double
            Dim nt As Double
            Dim mt As Double
            Dim hr As Double

            Dim n_num As Integer
            Dim x As New List(Of Double) : x.Clear()
            Dim wc As New List(Of Double) : wc.Clear()
            Dim x_msd As New List(Of Double) : x_msd.Clear()
            x_msd.AddRange(curSoil.SoilData.theeSuction)

            Dim y_msd As New List(Of Double) : y_msd.Clear()
            y_msd.AddRange(curSoil.SoilData.theeThermal_Conductivity)

            Dim sumsq1 As Double

            Dim SStot As Double
            Dim SSres As Double

            '--- try fitting using Johansen

            If GeneralCode.Find_Param(curSoil.Thermal.Johansen_Fit_Type, curSoil, -1, False, at, nt, mt, hr, -1, -1, -1, -1, 0, 0, 0, 0, 0) = False Then Exit Sub

            ' Both outputs are reset before predicting. A prediction with no points therefore
            ' leaves Johansen_Predicted False, and measured data with no spread (SStot 0) keeps
            ' Johansen_Error at 0.
            sumsq1 = 0
            curSoil.Thermal.Johansen_Predicted = False
            curSoil.Thermal.Johansen_Error = 0

            n_num = ThermalHelper.Digi_Thermal(at, nt, mt, hr, x, wc, curSoil)

            If n_num > 0 Then
                curSoil.Thermal.Johansen_Predicted = True
                'Calculate R2
                SStot = GeneralCode.CalcSStot(y_msd, -1)
                If y_msd.Count > 0 And SStot > 0# Then
                    ' Squared_Residual compares the n_num predicted pairs in x and wc with the
                    ' measured pairs; its first two arguments give the predicted and measured
                    ' counts.
                    SSres = UnfrozenFit.Squared_Residual(n_num, y_msd.Count, x, wc, x_msd, y_msd, -1)
                    sumsq1 = 1.0# - SSres / SStot

                End If

            End If
            curSoil.Thermal.Johansen_Error = sumsq1

        End Sub


        ''' <summary>
        ''' Minimises the sum of squared differences between normalised data and
        ''' ThermalHelper.genu_1 over p1, p2 and p3, holding p4 fixed. Each pass finds a direction
        ''' from an approximate inverse Hessian, runs a dividing line search, then applies a
        ''' rank-one matrix update or resets to a diagonal matrix. On return p1 to p3 hold the
        ''' fitted values, errr holds R² of the normalised data and iter the iteration count. The
        ''' result is always True, and K must not exceed the lengths of ms and wc.
        ''' </summary>
        Public Shared Function Curve_Fit_Thermal(ByVal K As Integer,
                                      ByVal ms As List(Of Double), ByVal wc As List(Of Double),
                                      ByVal Theta_S As Double,
                                      ByRef p1 As Double, ByRef p2 As Double, ByRef p3 As Double, ByRef p4 As Double,
                                      ByVal nMaxIterations As Integer,
                                      ByVal fMinTherm As Double,
                                      ByRef errr As Double,
                                      ByRef iter As Integer,
                                      Optional ByVal unitType As GeneralDEF.UNIT_TYPE = GeneralDEF.UNIT_TYPE.METRIC) As Boolean
            Dim a1_MIN As Double
            Dim n1_MIN As Double
            Dim m1_MIN As Double


            ' These static arrays persist between calls, but every hess and diff entry is assigned
            ' before it is read in each call, so no values carry over.
            Static hess(3, 3) As Double
            Static diff(3) As Double

            Dim i As Integer
            Dim j As Integer
            Dim nIter As Integer
            Dim nStart As Double
            Dim pa2 As Double
            Dim pn2 As Double
            Dim pm2 As Double
            Dim abserror As Double
            Dim divlim As Integer
            Dim a1 As Double
            Dim n1 As Double
            Dim m1 As Double
            Dim a1_MAX As Double
            Dim n1_MAX As Double
            Dim m1_MAX As Double
            Dim sumerr As Double
            Dim abstol As Double
            Dim reltol As Double
            Dim lineSearchTrials As Integer
            Dim dp1 As Double
            Dim dp2 As Double
            Dim dp3 As Double
            Dim sumerr_1 As Double
            Dim cosangle_1 As Double
            Dim lenn1 As Double
            Dim lenn2 As Double
            Dim startval As Double
            Dim R2 As Double


            ' divlim is the divisor of the line-search step. Fitted values must stay strictly
            ' inside (0, 2500) for p1 and (0, 100) for p2 and p3. abstol and reltol are never
            ' assigned and stay zero, so the main loop ends only on an exactly zero gradient sum
            ' or error, or after nMaxIterations.
            divlim = 2
            a1_MAX = 2500.0#
            n1_MAX = 100.0#
            m1_MAX = 100.0#
            a1_MIN = 0.0#
            n1_MIN = 0.0#
            m1_MIN = 0.0#
            errr = 0
            pa2 = 0.0#
            pn2 = 0.0#
            pm2 = 0.0#
            nIter = 0
            Dim ms_norm As New List(Of Double) : ms_norm.Clear()

            ' Each conductivity is scaled between fMinTherm and Theta_S: with fMinTherm 0.5 and
            ' Theta_S 2.5, a value of 1.5 becomes (1.5 - 0.5) / 2.0 = 0.5. Theta_S must differ
            ' from fMinTherm.
            For i = 0 To K - 1
                ms_norm.Add((wc(i) - fMinTherm) / (Theta_S - fMinTherm))
            Next

            'calc SS tot
            startval = GeneralCode.CalcSStot(ms_norm, -1)

            ' errr starts as the sum of squared residuals at the initial guesses.
            For i = 0 To K - 1
                errr = errr + Math.Pow(ms_norm(i) - ThermalHelper.genu_1(ms(i), p1, p2, p3, p4, unitType), 2)
            Next

            ' pa2, pn2 and pm2 are the gradient terms: twice the residual-weighted sums of pa_1,
            ' pn_1 and pm_1. abserror, their absolute sum, is the loop's convergence measure.
            For i = 0 To K - 1
                pa2 = pa2 + (ms_norm(i) - ThermalHelper.genu_1(ms(i), p1, p2, p3, p4, unitType)) * ThermalHelper.pa_1(ms(i), p1, p2, p3, p4, unitType)
                pn2 = pn2 + (ms_norm(i) - ThermalHelper.genu_1(ms(i), p1, p2, p3, p4, unitType)) * ThermalHelper.pn_1(ms(i), p1, p2, p3, p4, unitType)
                pm2 = pm2 + (ms_norm(i) - ThermalHelper.genu_1(ms(i), p1, p2, p3, p4, unitType)) * ThermalHelper.pm_1(ms(i), p1, p2, p3, p4, unitType)
            Next

            pa2 = 2.0# * pa2
            pn2 = 2.0# * pn2
            pm2 = 2.0# * pm2

            abserror = Abs(pa2) + Abs(pn2) + Abs(pm2)



            ' No zero denominators allowed
            If pa2 <> 0.0# Then
                ' The starting inverse Hessian is diagonal with entries |p/(2g)|, so a full step
                ' of -hess·g moves each parameter by half its current value. For example, p1 10
                ' and pa2 4 give an entry of 1.25 and a step of 5. A zero gradient term is
                ' replaced by a tiny divisor, giving a very large entry.
                hess(0, 0) = Abs(p1 / (2.0# * pa2))
            Else
                hess(0, 0) = Abs(p1 / 2.0E-20)
            End If

            hess(0, 1) = 0.0#
            hess(0, 2) = 0.0#
            hess(1, 0) = 0.0#

            If pn2 <> 0.0# Then
                hess(1, 1) = Abs(p2 / (2.0# * pn2))
            Else
                hess(1, 1) = Abs(p2 / 2.0E-20)
            End If

            hess(1, 2) = 0.0#
            hess(2, 0) = 0.0#
            hess(2, 1) = 0.0#

            If pm2 <> 0.0# Then
                hess(2, 2) = Abs(p3 / (2.0# * pm2))
            Else
                hess(2, 2) = Abs(p3 / 2.0E-20)
            End If

            Do While abserror > abstol And errr > reltol And nIter < nMaxIterations
                nIter = nIter + 1

                ' diff is the search direction -hess·g. If its dot product with the gradient terms
                ' is positive it is negated, so that product is never positive.
                diff(0) = (-hess(0, 0) * pa2 - hess(0, 1) * pn2 - hess(0, 2) * pm2)
                diff(1) = (-hess(1, 0) * pa2 - hess(1, 1) * pn2 - hess(1, 2) * pm2)
                diff(2) = (-hess(2, 0) * pa2 - hess(2, 1) * pn2 - hess(2, 2) * pm2)

                If diff(0) * pa2 + diff(1) * pn2 + diff(2) * pm2 > 0.0# Then
                    diff(0) = -diff(0)
                    diff(1) = -diff(1)
                    diff(2) = -diff(2)
                End If

                ' nStart starts at 2 and is divided by divlim before each trial, so with divlim 2
                ' the trials use steps of 1, 0.5, 0.25 and so on. A trial is accepted once its
                ' error is below errr, or after 20 trials regardless.
                nStart = 2
                lineSearchTrials = 0
                'Line search
                Do
                    lineSearchTrials = lineSearchTrials + 1
                    nStart = nStart / divlim
                    a1 = p1 + nStart * diff(0)
                    n1 = p2 + nStart * diff(1)
                    m1 = p3 + nStart * diff(2)

                    ' A trial that makes p1 non-positive is shrunk further until p1 is positive or
                    ' the step falls below 1e-10.
                    Do While a1 <= 0.0#
                        nStart = nStart / divlim
                        a1 = p1 + nStart * diff(0)
                        n1 = p2 + nStart * diff(1)
                        m1 = p3 + nStart * diff(2)
                        If nStart < 0.0000000001 Then Exit Do
                    Loop


                    ' The search stops if the current p1 is not positive. After that, any trial
                    ' value on or outside its bound is replaced by the current value, so that
                    ' parameter does not move in this trial.
                    If p1 <= 0.0# Then Exit Do

                    'Stay within bounds
                    If a1 <= a1_MIN Then a1 = p1
                    If n1 <= n1_MIN Then n1 = p2
                    If m1 <= m1_MIN Then m1 = p3

                    If a1 >= a1_MAX Then a1 = p1
                    If n1 >= n1_MAX Then n1 = p2
                    If m1 >= m1_MAX Then m1 = p3

                    sumerr = 0.0#
                    For i = 0 To K - 1
                        sumerr = sumerr + Math.Pow(ms_norm(i) - ThermalHelper.genu_1(ms(i), a1, n1, m1, p4, unitType), 2)
                    Next
                Loop While ((sumerr >= errr) And (lineSearchTrials < 20))


                ' errr takes the last trial's error even when all 20 trials failed to improve on
                ' it.
                errr = sumerr

                ' With divlim 2, only the first trial step of 1.0 exceeds 0.75; in that case the
                ' direction and the matrix are scaled by the accepted step.
                If nStart > 0.75 Then
                    diff(0) = diff(0) * nStart
                    diff(1) = diff(1) * nStart
                    diff(2) = diff(2) * nStart
                    For i = 0 To 2
                        For j = 0 To 2
                            hess(i, j) = hess(i, j) * nStart
                        Next
                    Next
                End If


                p1 = a1
                p2 = n1
                p3 = m1

                ' dp1 to dp3 are the gradient terms at the accepted point; their change from pa2,
                ' pn2 and pm2 drives the matrix update.
                dp1 = 0.0#
                dp2 = 0.0#
                dp3 = 0.0#
                For i = 0 To K - 1
                    dp1 = dp1 + (ms_norm(i) - ThermalHelper.genu_1(ms(i), p1, p2, p3, p4, unitType)) * ThermalHelper.pa_1(ms(i), p1, p2, p3, p4, unitType)
                    dp2 = dp2 + (ms_norm(i) - ThermalHelper.genu_1(ms(i), p1, p2, p3, p4, unitType)) * ThermalHelper.pn_1(ms(i), p1, p2, p3, p4, unitType)
                    dp3 = dp3 + (ms_norm(i) - ThermalHelper.genu_1(ms(i), p1, p2, p3, p4, unitType)) * ThermalHelper.pm_1(ms(i), p1, p2, p3, p4, unitType)
                Next
                dp1 = 2.0# * dp1
                dp2 = 2.0# * dp2
                dp3 = 2.0# * dp3


                ' diff becomes u = s - hess·y, where s is the stored direction and y the change in
                ' the gradient terms. sumerr_1 is u·y, the denominator of the update.
                diff(0) = diff(0) - hess(0, 0) * (dp1 - pa2) - hess(0, 1) * (dp2 - pn2) - hess(0, 2) * (dp3 - pm2)
                diff(1) = diff(1) - hess(1, 0) * (dp1 - pa2) - hess(1, 1) * (dp2 - pn2) - hess(1, 2) * (dp3 - pm2)
                diff(2) = diff(2) - hess(2, 0) * (dp1 - pa2) - hess(2, 1) * (dp2 - pn2) - hess(2, 2) * (dp3 - pm2)

                sumerr_1 = diff(0) * (dp1 - pa2) + diff(1) * (dp2 - pn2) + diff(2) * (dp3 - pm2)

                ' lenn1 and lenn2 are the lengths of u and y; dividing u·y by their product gives
                ' the cosine that decides whether to update or reset.
                lenn1 = Math.Sqrt(diff(0) * diff(0) + diff(1) * diff(1) + diff(2) * diff(2))

                lenn2 = Math.Sqrt((dp1 - pa2) * (dp1 - pa2) + (dp2 - pn2) * (dp2 - pn2) + (dp3 - pm2) * (dp3 - pm2))

                ' The new gradient terms replace the old ones only after y has been formed from
                ' both.
                pa2 = dp1
                pn2 = dp2
                pm2 = dp3

                abserror = Abs(pa2) + Abs(pn2) + Abs(pm2)

                ' When either length is zero, the cosine is u·y divided by 1e-20; this is zero
                ' when u·y is zero, which forces the reset below.
                If lenn1 = 0.0# Or lenn2 = 0.0# Then
                    cosangle_1 = sumerr_1 / 1.0E-20
                Else
                    cosangle_1 = sumerr_1 / (lenn1 * lenn2)
                End If

                ' A cosine below 1e-6, including any negative value, or a line search that used
                ' all 20 trials, discards the accumulated matrix. The diagonal start is then
                ' rebuilt from the new parameters and gradient terms.
                If cosangle_1 < 0.000001 Or lineSearchTrials >= 20 Then
                    If pa2 <> 0.0# Then
                        hess(0, 0) = Abs(p1 / (2.0# * pa2))
                    Else
                        hess(0, 0) = Abs(p1 / 2.0E-20)
                    End If

                    hess(0, 1) = 0.0#
                    hess(0, 2) = 0.0#
                    hess(1, 0) = 0.0#
                    If pn2 <> 0.0# Then
                        hess(1, 1) = Abs(p2 / (2.0# * pn2))
                    Else
                        hess(1, 1) = Abs(p2 / 2.0E-20)
                    End If

                    hess(1, 2) = 0.0#
                    hess(2, 0) = 0.0#
                    hess(2, 1) = 0.0#

                    If pm2 <> 0.0# Then
                        hess(2, 2) = Abs(p3 / (2.0# * pm2))
                    Else
                        hess(2, 2) = Abs(p3 / 2.0E-20)
                    End If
                Else
                    'Update hessian using BFGS Davidon-Fletcher-Powell equation
                    hess(0, 0) = hess(0, 0) + diff(0) * diff(0) / sumerr_1
                    ' Each diagonal and upper entry gains u_i·u_j/(u·y), a rank-one change built
                    ' from u.
                    hess(1, 1) = hess(1, 1) + diff(1) * diff(1) / sumerr_1
                    hess(2, 2) = hess(2, 2) + diff(2) * diff(2) / sumerr_1
                    hess(0, 1) = hess(0, 1) + diff(0) * diff(1) / sumerr_1
                    hess(0, 2) = hess(0, 2) + diff(0) * diff(2) / sumerr_1
                    hess(1, 2) = hess(1, 2) + diff(1) * diff(2) / sumerr_1
                    ' The lower entries are copied from the upper ones, keeping hess symmetric.
                    hess(1, 0) = hess(0, 1)
                    hess(2, 0) = hess(0, 2)
                    hess(2, 1) = hess(1, 2)
                End If

                ' Every 25 iterations the divisor grows by one, up to 20, which shortens
                ' line-search steps. At iteration 25 divlim becomes 3 and the first trial step is
                ' 2/3; with 400 iterations it reaches 18.
                If nIter Mod 25 = 0 And divlim < 20 Then divlim = divlim + 1
            Loop

            ' R² = 1 - errr/startval on the normalised data; for example, errr 0.2 and startval
            ' 1.0 give 0.8, and data with no spread gives 0. errr is overwritten with this value,
            ' so callers receive R², not the residual sum.
            If startval > 0 Then
                R2 = 1.0# - errr / startval
            Else
                R2 = 0.0#
            End If

            errr = R2
            iter = nIter
            Return True
        End Function


    End Class


    Partial Public Class MaterialDataStructureIO


        ''' <summary>
        ''' Runs the fitting or estimation routine that MethodName selects on CurrentSoil. Returns
        ''' False when the model, soil or data source is missing, when the model's unit type differs
        ''' from the soil's, for NONE, or when a case's required sub-object is missing. Every other
        ''' path returns True, including names with no case and routines such as Control_Thermal_Fit
        ''' whose own failure result is ignored here.
        ''' </summary>
        Public Shared Function ExecuateFittingEstimationFunction(ByVal objSYMENIAModel As Model.LanroRenModel, ByVal CurrentSoil As OneSoil, ByVal MethodName As GeneralDEF.FITTING_ESTIMATION_NAME) As Boolean

            If objSYMENIAModel Is Nothing Then Return False
            If CurrentSoil Is Nothing Then Return False
            If objSYMENIAModel.svFEModelDataSource Is Nothing Then Return False
            If objSYMENIAModel.svFEModelDataSource.GetUnitType <> CurrentSoil.SoilUnit Then Return False
            If MethodName = GeneralDEF.FITTING_ESTIMATION_NAME.NONE Then Return False

            ' ErrorMsg starts each dispatch as a new empty list, so messages added by the called
            ' routine, such as the thermal point-count message, come only from this call.
            ErrorMsg = New List(Of String)

            Select Case MethodName

                Case GeneralDEF.FITTING_ESTIMATION_NAME.NONE

                    Return False


                Case GeneralDEF.FITTING_ESTIMATION_NAME.GRAINSIZE_RESETCALCULATIONSDATA
                    If CurrentSoil.GrainsizeDistribution Is Nothing Then Return False
                    GrainsizeDistributionMethods.ResetCalculationsData(CurrentSoil.GrainsizeDistribution, CurrentSoil.SoilUnit)

                Case GeneralDEF.FITTING_ESTIMATION_NAME.GRAINSIZE_CALRESULTS
                    If CurrentSoil.GrainsizeDistribution Is Nothing Then Return False
                    GrainsizeDistributionMethods.CalResults(CurrentSoil.GrainsizeDistribution, CurrentSoil.SoilUnit)

                Case GeneralDEF.FITTING_ESTIMATION_NAME.GRAINSIZE_CALPERCENTAGESANDSTATS
                    If CurrentSoil.GrainsizeDistribution Is Nothing Then Return False
                    GrainsizeDistributionMethods.CalPercentagesAndStats(CurrentSoil.GrainsizeDistribution, CurrentSoil.SoilUnit)

                Case GeneralDEF.FITTING_ESTIMATION_NAME.CLASSIFICATION_USCS_CLASSIFY

                    ClassificationMethods.USCS_Classify(CurrentSoil)

                Case GeneralDEF.FITTING_ESTIMATION_NAME.CLASSIFICATION_USDA_CLASSIFY

                    ClassificationMethods.USDA_Classify(CurrentSoil)

                Case GeneralDEF.FITTING_ESTIMATION_NAME.CLASSIFICATION_AASHTO_CLASSIFY

                    ClassificationMethods.AASHTO_Classify(CurrentSoil)

                Case GeneralDEF.FITTING_ESTIMATION_NAME.SWCC_FIT

                    SWCCMethods.Calc_SWCC_Fit(CurrentSoil, objSYMENIAModel)


                Case GeneralDEF.FITTING_ESTIMATION_NAME.SWCC_ESTIMATION

                    ' Estimation runs only when GetSWCCEstimationMethod yields a non-negative
                    ' method; otherwise nothing is done and True is still returned.
                    Dim EstimationMethod As SWCCEstimation.SWCC_ESTIMATION = GetSWCCEstimationMethod(CurrentSoil)

                    If EstimationMethod >= 0 Then

                        Call SWCCMethods.Calc_SWCC_ESTIMATION(CurrentSoil, objSYMENIAModel, EstimationMethod)

                    End If

                Case GeneralDEF.FITTING_ESTIMATION_NAME.SATURATED_PERMEABILITY_ESTIMATION

                    Call SaturatedPermeability.SaturatedKsatEstimation(CurrentSoil)


                Case GeneralDEF.FITTING_ESTIMATION_NAME.UNSATURATED_PERMEABILITY_METHODS

                    Call UnsaturatedPermeability.Control_Unsaturated_Permeability(CurrentSoil, objSYMENIAModel)


                Case GeneralDEF.FITTING_ESTIMATION_NAME.KVOID_SINGLEPOWER
                    ' Single-power kVoid works on the seep and consolidation settings object
                    ' rather than on the soil itself.
                    If CurrentSoil.SoilSettings_Seep_Consolidation Is Nothing Then Return False
                    Call kVoid.Control_SinglePower(CurrentSoil.SoilSettings_Seep_Consolidation)



                Case GeneralDEF.FITTING_ESTIMATION_NAME.KVOID_TAYLOR
                    Call kVoid.Control_Taylor_Pred(CurrentSoil)

                Case GeneralDEF.FITTING_ESTIMATION_NAME.COMPRESSION_FITTING
                    Call Compression.Control_Compression(CurrentSoil)

                Case GeneralDEF.FITTING_ESTIMATION_NAME.COMPRESSION_TWOSLOPE
                    Call Compression.Control_TwoSlope(CurrentSoil)

                Case GeneralDEF.FITTING_ESTIMATION_NAME.COMPRESSION_REBOUND
                    Call Compression.Control_Rebound(CurrentSoil)

                Case GeneralDEF.FITTING_ESTIMATION_NAME.SHRINKAGE_ESTIMATION
                    Call Shrinkage.Control_Shrinkage_PTF(CurrentSoil)

                Case GeneralDEF.FITTING_ESTIMATION_NAME.SHRINKAGE_FITTING
                    Call Shrinkage.Control_Shrinkage_Fit(CurrentSoil)

                Case GeneralDEF.FITTING_ESTIMATION_NAME.EXTENDED_POWER_SOIL
                    Call Compression.Control_Extended_Power(CurrentSoil)

                Case GeneralDEF.FITTING_ESTIMATION_NAME.EXTENDED_POWER_THAW
                    ' The thaw variants pass the thaw compression properties to the same routines
                    ' used for the soil, and require SoilSettings_SVSolid and ThawCompressProp to
                    ' exist.
                    If CurrentSoil.SoilSettings_SVSolid Is Nothing OrElse CurrentSoil.SoilSettings_SVSolid.ThawCompressProp Is Nothing Then Return False
                    Call Compression.Control_Extended_Power(CurrentSoil.SoilSettings_SVSolid.ThawCompressProp)

                Case GeneralDEF.FITTING_ESTIMATION_NAME.LOGARITHMIC_SOIL
                    Call Compression.Control_Logarithmic(CurrentSoil)

                Case GeneralDEF.FITTING_ESTIMATION_NAME.LOGARITHMIC_THAW
                    If CurrentSoil.SoilSettings_SVSolid Is Nothing OrElse CurrentSoil.SoilSettings_SVSolid.ThawCompressProp Is Nothing Then Return False
                    Call Compression.Control_Logarithmic(CurrentSoil.SoilSettings_SVSolid.ThawCompressProp)

                Case GeneralDEF.FITTING_ESTIMATION_NAME.POWER_CONSOLIDATION
                    Call Compression.Control_Power_Consolidation(CurrentSoil)

                Case GeneralDEF.FITTING_ESTIMATION_NAME.POWER_THAWEDSATKPROP
                    Call Compression.Control_Power_thawedSatKProp(CurrentSoil)

                Case GeneralDEF.FITTING_ESTIMATION_NAME.POWER_SOIL
                    Call Compression.Control_Power(CurrentSoil)

                Case GeneralDEF.FITTING_ESTIMATION_NAME.POWER_THAW
                    If CurrentSoil.SoilSettings_SVSolid Is Nothing OrElse CurrentSoil.SoilSettings_SVSolid.ThawCompressProp Is Nothing Then Return False
                    Call Compression.Control_Power(CurrentSoil.SoilSettings_SVSolid.ThawCompressProp)

                Case GeneralDEF.FITTING_ESTIMATION_NAME.WEIBULL_SOIL
                    Call Compression.Control_Weibull(CurrentSoil)

                Case GeneralDEF.FITTING_ESTIMATION_NAME.WEIBULL_THAW
                    If CurrentSoil.SoilSettings_SVSolid Is Nothing OrElse CurrentSoil.SoilSettings_SVSolid.ThawCompressProp Is Nothing Then Return False
                    Call Compression.Control_Weibull(CurrentSoil.SoilSettings_SVSolid.ThawCompressProp)


                Case GeneralDEF.FITTING_ESTIMATION_NAME.SWCC_PELTATRA_ZAPATA

                    Call SWCCMethods.Control_Peltatra_Zapata(CurrentSoil, objSYMENIAModel, "")

                Case GeneralDEF.FITTING_ESTIMATION_NAME.SHINKAGE_AEVSUCTION

                    Call Shrinkage.Calc_ShrinkAEV_Suction(CurrentSoil)

                Case GeneralDEF.FITTING_ESTIMATION_NAME.COOLING_FIT

                    Call Unfrozen.Control_Unfrozen_Fit(CurrentSoil)

                Case GeneralDEF.FITTING_ESTIMATION_NAME.BLACK_COOLING_PTF

                    Call Unfrozen.Control_Unfrozen_Estimation(CurrentSoil)

                Case GeneralDEF.FITTING_ESTIMATION_NAME.SHEAR_UNSAT, GeneralDEF.FITTING_ESTIMATION_NAME.SHEAR_TRIAXIAL

                    ' Both shear names share one routine, which receives MethodName.
                    Call ShearStrength.Control_Shear(CurrentSoil, MethodName)

                Case GeneralDEF.FITTING_ESTIMATION_NAME.SHEAR_FIT

                    Call ShearStrength.Shear_Strength_Fit(CurrentSoil)

                Case GeneralDEF.FITTING_ESTIMATION_NAME.DIFFUSION_FIT

                    Call Diffustion.Control_Diffusion_Fit(CurrentSoil)

                Case GeneralDEF.FITTING_ESTIMATION_NAME.DIFFUSION_PTF

                    Call Diffustion.Control_Diffusion(CurrentSoil)


                Case GeneralDEF.FITTING_ESTIMATION_NAME.THERMAL_JOHANSEN_PTF

                    ' Only scores the Johansen prediction against measured data; no parameters are
                    ' fitted.
                    Call Thermal.Control_Thermal(CurrentSoil)

                Case GeneralDEF.FITTING_ESTIMATION_NAME.THERMAL_FIT

                    ' Fits the thermal parameters; a -1 result from this call is discarded, so the
                    ' dispatcher still returns True.
                    Call Thermal.Control_Thermal_Fit(CurrentSoil)


            End Select

            Return True
        End Function

    End Class

End Class

End Namespace
