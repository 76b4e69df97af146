' Fits soil strength and diffusion parameters from measured or predicted data and writes the
' results back onto the OneSoil object it is given. ShearStrength pools every direct-shear point
' and fits either a power curve, by least squares on logarithms, or a Mohr-Coulomb line. When
' there is no direct-shear data, the Mohr-Coulomb fit uses triaxial principal stresses instead.
' Diffustion builds a predicted diffusion curve from SWCC parameters through DiffusionHelper and
' scores it against measured data with R-squared. It also fits a three-parameter curve to measured
' or predicted points with the private quasi-Newton routine Curve_Fit_Diffusion. Each public
' function returns True on success and reports most failures through the shared ErrorMsg list.
Imports SYMENIA.SVSFEModels.Materials.Constants
Imports SYMENIA.SVSFEModels.EvneRa.Common
Imports SYMENIA.SYMENIAUtilities

Namespace SVSFEModels.Materials
    Partial Public Class MaterialFittingAndEstimation

#Region "Classes"
        Partial Public Class ShearStrength

            ''' <summary>
            ''' Fits tau - C = A * sigma^B, where C is the stored PowerCurve_1.C, by linear
            ''' regression of ln(tau - C) on ln(sigma), and stores B and A on PowerCurve_1. Example:
            ''' with C = 0, the points (1, 2), (4, 4) and (16, 8) give slope B = 0.5 and intercept
            ''' ln 2, so A = 2.
            ''' </summary>
            Public Shared Function Control_Power1(ByVal aSoil As OneSoil) As Boolean
                ' These guards return False without adding to ErrorMsg; only the later failures
                ' explain themselves.
                If aSoil Is Nothing OrElse aSoil.SoilSettings_SVFlux Is Nothing Then Return False
                If aSoil.aSlopeSoil Is Nothing OrElse aSoil.aSlopeSoil.MaterialStrength Is Nothing Then Return False
                If aSoil.soildata Is Nothing Then Return False
                Try
                    ' Points from all groups are pooled into two parallel lists. Group keys play
                    ' no part, and null groups or null items are skipped so both lists stay
                    ' index-aligned.
                    Dim DSDS As Dictionary(Of String, List(Of DirectShear_Experimental)) = ShearHelper.GetShearDataSet(aSoil, False)

                    If DSDS IsNot Nothing Then 'Check direct shear data avialability
                        Dim Normal_Stresses As New List(Of Double)
                        Dim Shear_Stresses As New List(Of Double)
                        For Each kvp As KeyValuePair(Of String, List(Of DirectShear_Experimental)) In DSDS
                            If kvp.Value IsNot Nothing AndAlso kvp.Value.Count > 0 Then
                                For Each item As DirectShear_Experimental In kvp.Value
                                    If item IsNot Nothing Then
                                        Normal_Stresses.Add(item.Normal_Stress)
                                        Shear_Stresses.Add(item.Shear_Stress)
                                    End If
                                Next
                            End If
                        Next

                        ' Because the test is Count <= 2, fitting proceeds only with three or more
                        ' pooled points.
                        If Normal_Stresses Is Nothing OrElse Normal_Stresses.Count <= 2 OrElse Shear_Stresses Is Nothing OrElse Shear_Stresses.Count <= 2 Then
                            ErrorMsg.Add("Need at least 2 group of direct shear data to accomplish the fitting !")
                            Return False
                        End If

                        Dim sumX As Double
                        Dim sumY As Double
                        Dim sumXY As Double
                        Dim sumXX As Double
                        Dim n As Integer

                        n = Normal_Stresses.Count

                        ' n is fixed before the loop, so every pooled point counts in all four
                        ' sums.
                        For i As Integer = 0 To Normal_Stresses.Count - 1
                            ' A valid C is subtracted from each shear stress in place, so the
                            ' regression sees tau - C. The check is repeated for each point, but
                            ' it gives the same answer every time.
                            If Validator.IsValidDouble(aSoil.aSlopeSoil.MaterialStrength.PowerCurve_1.C) Then
                                Shear_Stresses(i) = Shear_Stresses(i) - aSoil.aSlopeSoil.MaterialStrength.PowerCurve_1.C
                            End If

                            ' Math.Log returns NaN for a negative argument and negative infinity
                            ' for zero, so any normal stress or offset shear stress that is not
                            ' positive carries into B and A.
                            sumX = sumX + Math.Log(Normal_Stresses(i))
                            sumY = sumY + Math.Log(Shear_Stresses(i))
                            sumXY = sumXY + Math.Log(Normal_Stresses(i)) * Math.Log(Shear_Stresses(i))
                            sumXX = sumXX + (Math.Log(Normal_Stresses(i)) ^ 2)

                        Next
                        ' Standard least-squares slope, (n*Sxy - Sx*Sy) / (n*Sxx - Sx^2), computed
                        ' in log space.
                        aSoil.aSlopeSoil.MaterialStrength.PowerCurve_1.B = (n * sumXY - sumX * sumY) / (n * sumXX - sumX ^ 2)
                        ' The intercept is the mean of ln(tau) minus B times the mean of
                        ' ln(sigma), which is ln A.
                        Dim lna As Double = (sumY - aSoil.aSlopeSoil.MaterialStrength.PowerCurve_1.B * sumX) / n
                        aSoil.aSlopeSoil.MaterialStrength.PowerCurve_1.A = Math.Exp(lna)
                        Return True
                    Else

                        ' Without direct-shear data the function only explains the failure when
                        ' triaxial data exists; otherwise it returns False silently.
                        If ShearHelper.GetTriaxialDataSet(aSoil, False) IsNot Nothing Then
                            ErrorMsg.Add("Power curve fitting only support direct shear data!")
                            Return False
                        End If

                        Return False
                    End If
                Catch ex As Exception
                    ' Any exception becomes an ErrorMsg entry and a False result, so callers never
                    ' see a throw from this method.
                    ErrorMsg.Add(ex.ToString)
                    Return False
                End Try
            End Function

            ''' <summary>
            ''' Fits the Mohr-Coulomb cohesion C and friction angle Phai in degrees. With
            ''' direct-shear data it regresses shear on normal stress; otherwise it falls back to
            ''' triaxial Sigma_1 against Sigma_3. It returns False when neither data set exists or
            ''' the regression is degenerate.
            ''' </summary>
            Public Shared Function Control_MorhCoulomb(ByVal aSoil As OneSoil) As Boolean
                If aSoil Is Nothing OrElse aSoil.SoilSettings_SVFlux Is Nothing Then Return False
                If aSoil.aSlopeSoil Is Nothing OrElse aSoil.aSlopeSoil.MaterialStrength Is Nothing Then Return False
                If aSoil.soildata Is Nothing Then Return False
                Try
                    Dim DSDS As Dictionary(Of String, List(Of DirectShear_Experimental)) = ShearHelper.GetShearDataSet(aSoil, False)

                    If DSDS IsNot Nothing Then 'Check direct shear data avialability
                        Dim Normal_Stresses As New List(Of Double)
                        Dim Shear_Stresses As New List(Of Double)
                        For Each kvp As KeyValuePair(Of String, List(Of DirectShear_Experimental)) In DSDS
                            If kvp.Value IsNot Nothing AndAlso kvp.Value.Count > 0 Then
                                For Each item As DirectShear_Experimental In kvp.Value
                                    If item IsNot Nothing Then
                                        Normal_Stresses.Add(item.Normal_Stress)
                                        Shear_Stresses.Add(item.Shear_Stress)
                                    End If
                                Next
                            End If
                        Next

                        ' One point is enough to get past this check, but the zero-denominator
                        ' test below then rejects it.
                        If Normal_Stresses Is Nothing OrElse Normal_Stresses.Count = 0 OrElse Shear_Stresses Is Nothing OrElse Shear_Stresses.Count = 0 Then Return False

                        Dim b As Double
                        Dim m As Double
                        Dim sumX2 As Double
                        Dim sumXY As Double
                        Dim SumX As Double
                        Dim SumY As Double
                        ' Example: the points (100, 70), (200, 130) and (300, 190) give SumX =
                        ' 600, SumY = 390, sumX2 = 140000 and sumXY = 90000.
                        SumX = Normal_Stresses.Sum
                        SumY = Shear_Stresses.Sum

                        For j As Integer = 0 To Normal_Stresses.Count - 1
                            sumX2 = sumX2 + (Normal_Stresses(j) ^ 2)
                            sumXY = sumXY + (Normal_Stresses(j) * Shear_Stresses(j))
                        Next

                        ' The denominator is exactly zero when all normal stresses are equal,
                        ' including the single-point case, so the method returns False instead of
                        ' dividing. For the example it is 3*140000 - 600^2 = 60000.
                        If (Normal_Stresses.Count * sumX2 - SumX ^ 2) = 0 Then Return False
                        ' The intercept b is the cohesion; for the example it is (390*140000 -
                        ' 600*90000) / 60000 = 10.
                        b = (SumY * sumX2 - SumX * sumXY) / (Normal_Stresses.Count * sumX2 - SumX ^ 2)
                        m = (Normal_Stresses.Count * sumXY - SumX * SumY) / (Normal_Stresses.Count * sumX2 - SumX ^ 2)
                        ' The slope m is tan(phi), so the example gives m = 36000 / 60000 = 0.6
                        ' and Phai = atan(0.6), about 30.96 degrees.
                        aSoil.aSlopeSoil.MaterialStrength.MorhCoulomb.Phai = Math.Atan(m) * (180 / Math.PI)
                        aSoil.aSlopeSoil.MaterialStrength.MorhCoulomb.C = b
                        Return True
                    Else
                        ' The triaxial fallback fits Sigma_1 = m * Sigma_3 + b, which is the
                        ' Mohr-Coulomb failure line written in principal stresses.
                        Dim tx_dSigma As Dictionary(Of String, List(Of ShearTriaxial_Experimental)) = ShearHelper.GetTriaxialDataSet(aSoil, False)
                        If tx_dSigma IsNot Nothing Then
                            Dim Sigma_1L As New List(Of Double)
                            Dim Sigma_3L As New List(Of Double)


                            For Each kvp As KeyValuePair(Of String, List(Of ShearTriaxial_Experimental)) In tx_dSigma
                                If kvp.Value IsNot Nothing AndAlso kvp.Value.Count > 0 Then
                                    For Each item As ShearTriaxial_Experimental In kvp.Value
                                        If item IsNot Nothing Then
                                            Sigma_1L.Add(item.Sigma_1)
                                            Sigma_3L.Add(item.Sigma_3)
                                        End If
                                    Next
                                End If
                            Next
                            If Sigma_1L Is Nothing OrElse Sigma_1L.Count = 0 OrElse Sigma_3L Is Nothing OrElse Sigma_3L.Count = 0 Then Return False

                            Dim sumX2 As Double
                            Dim sumXY As Double
                            Dim b As Double
                            Dim m As Double
                            Dim sumX As Double
                            Dim sumY As Double
                            ' Here x is Sigma_3 and y is Sigma_1. Both lists get the same number
                            ' of items, so using either count in the formulas gives the same n.
                            sumX = Sigma_3L.Sum
                            sumY = Sigma_1L.Sum


                            For j As Integer = 0 To Sigma_3L.Count - 1
                                sumX2 = sumX2 + (Sigma_3L(j) ^ 2)
                                sumXY = sumXY + (Sigma_3L(j) * Sigma_1L(j))
                            Next
                            If (Sigma_3L.Count * sumX2 - sumX ^ 2) = 0 Then Return False
                            b = (sumY * sumX2 - sumX * sumXY) / (Sigma_1L.Count * sumX2 - sumX ^ 2)
                            m = (Sigma_3L.Count * sumXY - sumX * sumY) / (Sigma_3L.Count * sumX2 - sumX ^ 2)
                            Dim SinPhai As Double
                            ' The slope of the principal-stress line is (1 + sin phi) / (1 - sin
                            ' phi), and solving for sin phi gives (m - 1) / (m + 1). Example: m =
                            ' 3 gives sin phi = 0.5 and phi = 30 degrees.
                            SinPhai = (m - 1) / (m + 1)

                            Dim Phai = Math.Asin(SinPhai)
                            aSoil.aSlopeSoil.MaterialStrength.MorhCoulomb.Phai = Math.Asin(SinPhai) * (180 / Math.PI)
                            ' The intercept equals 2c cos(phi) / (1 - sin phi), and this line
                            ' inverts that relation. Example: b = 20 with phi = 30 degrees gives c
                            ' = 20 * 0.5 / (2 * 0.866), about 5.77.
                            aSoil.aSlopeSoil.MaterialStrength.MorhCoulomb.C = b * (1 - SinPhai) / (2 * Math.Cos(Phai))
                            Return True
                        Else
                            Return False
                        End If

                    End If
                Catch ex As Exception
                    ErrorMsg.Add(ex.ToString)
                    Return False
                End Try
            End Function

        End Class
        ''' <summary>
        ''' Holds the diffusion prediction, its comparison with measured data, and the
        ''' three-parameter curve fit.
        ''' </summary>
        Public Class Diffustion
            ''' <summary>
            ''' Predicts the diffusion curve from the soil's SWCC fit and the Diffusion inputs. When
            ''' measured data exists it stores R-squared against that data in Diffusion_Error. The
            ''' return value is the Diffusion_Predicted flag.
            ''' </summary>
            Public Shared Function Control_Diffusion(ByVal aSoil As OneSoil) As Boolean

                If aSoil Is Nothing OrElse aSoil.Diffusion Is Nothing Then Return False
                Dim SS_Number As Double
                Dim Diffusion_Parameter As Double
                Dim Cf As Double
                Dim DS As Double

                Dim AA As Double
                Dim NN As Double
                Dim MM As Double
                Dim PHI_R As Double

                Dim m1 As Double
                Dim X As List(Of Double)
                Dim Y As List(Of Double)
                X = New List(Of Double)
                Y = New List(Of Double)
                Dim X_EXP As List(Of Double)
                Dim Y_EXP As List(Of Double)
                X_EXP = New List(Of Double)
                Y_EXP = New List(Of Double)

                Dim SStot As Double
                Dim SSResid As Double
                Dim R2 As Double

                ' Both outputs are reset first, so any early return leaves the soil marked as not
                ' predicted with zero error.
                aSoil.Diffusion.Diffusion_Predicted = False
                aSoil.Diffusion.Diffusion_Error = 0
                If (Not Validator.IsValidDouble(aSoil.Diffusion.DS)) OrElse (Not Validator.IsValidDouble(aSoil.Diffusion.Cf)) OrElse (Not Validator.IsValidDouble(aSoil.Diffusion.Diffusion_Parameter)) Then
                    ErrorMsg.Add("InValid Diffusion input variables.")
                    Return False
                End If

                ' Find_Param writes the SWCC fitting parameters into AA, NN, MM and m1 through
                ' ByRef arguments, using the soil's chosen Diffusion_Fit_Type.
                If Not GeneralCode.Find_Param(aSoil.Diffusion.Diffusion_Fit_Type, aSoil, -1, False, AA, NN, MM, m1, -1, -1, -1, -1, 0, 0, 0, 0, 0) Then
                    ErrorMsg.Add("InValid SWCC fitting parameters.")
                    Return False
                End If
                ' PHI_R is nonzero only for the PeltatraAndXing type; every other type passes its
                ' default of 0.
                If aSoil.Diffusion.Diffusion_Fit_Type = SVFlux.SWCC.SWCC_METHOD.PeltatraAndXing Then PHI_R = aSoil.SeepSoilFX.Residual_VWC
                SS_Number = aSoil.SoilSettings_General.satVWC

                Diffusion_Parameter = aSoil.Diffusion.Diffusion_Parameter
                Cf = aSoil.Diffusion.Cf
                DS = aSoil.Diffusion.DS

                ' A positive return from Digi_Diffu_Predict counts as success; the predicted
                ' points arrive in X and Y.
                If DiffusionHelper.Digi_Diffu_Predict(aSoil, SS_Number, PHI_R, AA, NN, MM, m1, Diffusion_Parameter, Cf, DS, aSoil.Diffusion.Diffusion_Fit_Type, X, Y) > 0 Then
                    If (aSoil.soildata IsNot Nothing) AndAlso (aSoil.soildata.difeSuction IsNot Nothing) AndAlso (aSoil.soildata.difeDe IsNot Nothing) Then
                        ' The measured values are copied into local lists, so the sort below does
                        ' not reorder soildata itself.
                        X_EXP.AddRange(aSoil.soildata.difeSuction)
                        Y_EXP.AddRange(aSoil.soildata.difeDe)
                        ' The measured pairs are sorted together into ascending order before they
                        ' are compared with the predicted curve.
                        Algorithms.Bubble_Sort_Ascending_ForDoubleList(X_EXP.Count, Y_EXP, X_EXP)
                        SStot = GeneralCode.CalcSStot(Y_EXP, -1)
                        ' When the measured values have no spread (SStot = 0), R-squared is not
                        ' computed and Diffusion_Error stays 0.
                        If SStot > 0 Then
                            'Calc difference between predicted and experimental values for Y
                            SSResid = GeneralCode.Squared_Residual(X.Count, X_EXP.Count, X, Y, X_EXP, Y_EXP, 0)

                            'Calc R-squared
                            R2 = 1 - SSResid / SStot
                            aSoil.Diffusion.Diffusion_Error = R2
                        End If
                    End If
                    ' The prediction counts as successful even when no measured data is available
                    ' to score it.
                    aSoil.Diffusion.Diffusion_Predicted = True
                End If

                Return aSoil.Diffusion.Diffusion_Predicted
            End Function

            ''' <summary>
            ''' Fits the three diffusion curve parameters add, ndd and mdd, with the fourth
            ''' parameter held at 3000. The points are either measured or predicted, depending on
            ''' Diffusion_Drying_Source. The return value is the Diffusion_Drying_Fit flag.
            ''' </summary>
            Public Shared Function Control_Diffusion_Fit(ByVal aSoil As OneSoil) As Boolean
                Dim Fit_Error As Double
                Dim PHI_R As Double
                Dim AA As Double
                Dim NN As Double
                Dim MM As Double
                Dim m1 As Double
                Dim a_dd As Double
                Dim n_dd As Double
                Dim m_dd As Double
                Dim p4 As Double
                Dim Cf As Double
                Dim Diffusion_Parameter As Double
                Dim DS As Double
                Dim SS_Number As Double
                Dim X As List(Of Double)
                Dim Y As List(Of Double)
                X = New List(Of Double)
                Y = New List(Of Double)

                If aSoil Is Nothing OrElse aSoil.Diffusion Is Nothing Then Return False
                If aSoil.Diffusion Is Nothing OrElse (Not Validator.IsValidDouble(aSoil.Diffusion.DS)) OrElse (Not Validator.IsValidDouble(aSoil.Diffusion.Diffusion_Parameter)) OrElse (Not Validator.IsValidDouble(aSoil.Diffusion.Cf)) Then Return False

                ' The outputs are cleared before fitting, so any failed run leaves zeros and a
                ' False flag.
                aSoil.Diffusion.add = 0
                aSoil.Diffusion.ndd = 0
                aSoil.Diffusion.mdd = 0
                aSoil.Diffusion.Diffusion_Drying_Fit = False
                aSoil.Diffusion.Diffusion_Drying_Fit_Error = 0
                ' Starting guesses for the search; Curve_Fit_Diffusion overwrites them through
                ' ByRef parameters.
                a_dd = 10
                n_dd = 1
                m_dd = 1
                p4 = 3000
                DS = aSoil.Diffusion.DS
                Diffusion_Parameter = aSoil.Diffusion.Diffusion_Parameter
                Cf = aSoil.Diffusion.Cf

                ' Any other source value leaves X empty, and the method then ends at the
                ' point-count message below.
                If aSoil.Diffusion.Diffusion_Drying_Source = Diffusion.DRYING_SOURCE.EXPERMENTAL Then
                    If aSoil.soildata Is Nothing OrElse aSoil.soildata.difeSuction Is Nothing OrElse aSoil.soildata.difeDe Is Nothing Then Return False
                    X.AddRange(aSoil.soildata.difeSuction)
                    Y.AddRange(aSoil.soildata.difeDe)
                    Algorithms.Bubble_Sort_Ascending_ForDoubleList(X.Count, Y, X)
                ElseIf aSoil.Diffusion.Diffusion_Drying_Source = Diffusion.DRYING_SOURCE.LIM_AND_BARBOUR_PTF Then
                    If Not GeneralCode.Find_Param(aSoil.Diffusion.Diffusion_Fit_Type, aSoil, -1, False, AA, NN, MM, m1, -1, -1, -1, -1, 0, 0, 0, 0, 0) Then Return False
                    If aSoil.Diffusion.Diffusion_Fit_Type = SVFlux.SWCC.SWCC_METHOD.PeltatraAndXing Then PHI_R = aSoil.SeepSoilFX.Residual_VWC
                    SS_Number = aSoil.SoilSettings_General.satVWC
                    ' The prediction's return value is not checked here; the X.Count test below
                    ' catches an empty result.
                    DiffusionHelper.Digi_Diffu_Predict(aSoil, SS_Number, PHI_R, AA, NN, MM, m1, Diffusion_Parameter, Cf, DS, aSoil.Diffusion.Diffusion_Fit_Type, X, Y)
                End If

                ' At least three points are needed for three free parameters. Example: two points
                ' add the message and return False.
                If X.Count >= 3 Then
                    ' Y is divided by DS in place inside the fit; it is a local list here, so soil
                    ' data is unchanged.
                    Curve_Fit_Diffusion(X, Y, DS, a_dd, n_dd, m_dd, p4, 400, Fit_Error)
                    aSoil.Diffusion.add = a_dd
                    aSoil.Diffusion.ndd = n_dd
                    aSoil.Diffusion.mdd = m_dd
                    aSoil.Diffusion.Diffusion_Drying_Fit = True
                    aSoil.Diffusion.Diffusion_Drying_Fit_Error = Fit_Error
                Else
                    ErrorMsg.Add("Need at least " & 3 & " points to fit curve")
                End If

                Return aSoil.Diffusion.Diffusion_Drying_Fit
            End Function

            ''' <summary>
            ''' Minimises the sum of squared differences between wc / Theta_S and genu_d(ms, p1, p2,
            ''' p3, p4) over p1 to p3, with p4 held fixed. It uses a quasi-Newton search with a
            ''' backtracking line search. It returns the parameters through ByRef and the final 1 -
            ''' SSE / SStot through err.
            ''' </summary>
            Private Shared Sub Curve_Fit_Diffusion(ByVal ms As List(Of Double), ByVal wc As List(Of Double), ByVal Theta_S As Double, _
        ByRef p1 As Double, ByRef p2 As Double, ByRef p3 As Double, ByRef p4 As Double, _
        ByVal nMaxIterations As Integer, ByRef err As Double)

                ' Static arrays keep their storage between calls, but the first three rows and
                ' columns are fully rewritten before use. Only indices 0 to 2 of the 4 by 4 array
                ' are used.
                Static BJk(3, 3) As Double, Bjm(3) As Double
                Dim a1 As Double, b1 As Double, c1 As Double

                Dim gradientSum As Double
                Dim a2 As Double, b2 As Double, c2 As Double
                Dim i As Integer, j As Integer, k1 As Integer, m1 As Integer
                Dim norm_gmn As Double, dotmn As Double, sum_sq As Double
                Dim gnorm As Double, delta As Double, dgnorm As Double
                Dim a As Double, b As Double, c As Double
                Dim Thresh1 As Double, Thresh2 As Double

                ' A trial value outside these open bounds is replaced by the current value of that
                ' parameter, so p1 stays within 0 to 2500, p2 within 0 to 30 and p3 within 0 to
                ' 100.
                Dim p1Max As Double = 2500
                Dim p2Max As Double = 30
                Dim p3Max As Double = 100
                Dim p1Min As Double = 0
                Dim p2Min As Double = 0
                Dim p3Min As Double = 0
                Dim fac As Double
                Dim R2 As Double
                Dim StotVar As Double

                fac = 2
                sum_sq = 0 : a1 = 0 : b1 = 0 : c1 = 0
                k1 = 0
                ' Dividing the caller's list in place fits a normalised curve and also changes the
                ' list the caller passed in.
                For i = 0 To wc.Count - 1
                    wc(i) = wc(i) / Theta_S
                Next i
                StotVar = GeneralCode.CalcSStot(wc, -1)

                For i = 0 To wc.Count - 1
                    sum_sq = sum_sq + (wc(i) - GeneralCode.genu_d(ms(i), p1, p2, p3, p4)) ^ 2
                Next

                For i = 0 To ms.Count - 1
                    ' a1, b1 and c1 add up residuals weighted by pa_d, pn_d and pm_d; the search
                    ' below treats them as the gradient for p1, p2 and p3.
                    a1 = a1 + (wc(i) - GeneralCode.genu_d(ms(i), p1, p2, p3, p4)) * GeneralCode.pa_d(ms(i), p1, p2, p3, p4)
                    b1 = b1 + (wc(i) - GeneralCode.genu_d(ms(i), p1, p2, p3, p4)) * GeneralCode.pn_d(ms(i), p1, p2, p3, p4)
                    c1 = c1 + (wc(i) - GeneralCode.genu_d(ms(i), p1, p2, p3, p4)) * GeneralCode.pm_d(ms(i), p1, p2, p3, p4)
                Next
                a1 = 2 * a1 : b1 = 2 * b1 : c1 = 2 * c1
                gradientSum = Math.Abs(a1) + Math.Abs(b1) + Math.Abs(c1)

                ' The starting inverse-curvature matrix is diagonal and scaled so a unit step
                ' moves each parameter by half its value. Example: p1 = 10 and a1 = 4 give
                ' BJk(0,0) = 1.25 and a step of -5. A zero gradient uses 2E-20 in place of a1,
                ' giving a very large scale.
                If a1 <> 0 Then
                    BJk(0, 0) = Math.Abs((p1) / (2 * a1))
                Else
                    BJk(0, 0) = Math.Abs(p1 / (2.0E-20))
                End If
                BJk(0, 1) = 0 : BJk(0, 2) = 0 : BJk(1, 0) = 0
                If b1 <> 0 Then
                    BJk(1, 1) = Math.Abs((p2) / (2 * b1))
                Else
                    BJk(1, 1) = Math.Abs(p2 / (2.0E-20))
                End If
                BJk(1, 2) = 0 : BJk(2, 0) = 0 : BJk(2, 1) = 0

                If c1 <> 0 Then
                    BJk(2, 2) = Math.Abs((p3) / (2 * c1))
                Else
                    BJk(2, 2) = Math.Abs(p3 / (2.0E-20))
                End If

                ' Thresh1 and Thresh2 keep their default of zero, so the loop stops when the
                ' gradient sum or squared error reaches zero, or after nMaxIterations passes.
                Do While (gradientSum > Thresh1 And sum_sq > Thresh2 And k1 < nMaxIterations)
                    k1 = k1 + 1
                    Bjm(0) = -BJk(0, 0) * a1 - BJk(0, 1) * b1 - BJk(0, 2) * c1
                    Bjm(1) = -BJk(1, 0) * a1 - BJk(1, 1) * b1 - BJk(1, 2) * c1
                    Bjm(2) = -BJk(2, 0) * a1 - BJk(2, 1) * b1 - BJk(2, 2) * c1
                    ' The direction is reversed if it does not point downhill, meaning its dot
                    ' product with the gradient is positive.
                    If Bjm(0) * a1 + Bjm(1) * b1 + Bjm(2) * c1 > 0 Then
                        Bjm(0) = -Bjm(0) : Bjm(1) = -Bjm(1)
                        Bjm(2) = -Bjm(2)
                    End If
                    ' Each pass divides delta by fac before the trial, so the first trial step is
                    ' 1 while fac = 2. The line search gives up after 20 trials.
                    delta = 2
                    m1 = 0
                    Do
                        m1 = m1 + 1
                        delta = delta / fac
                        a = p1 + delta * Bjm(0)
                        b = p2 + delta * Bjm(1)
                        c = p3 + delta * Bjm(2)

                        ' p1 must stay positive; the step keeps shrinking until it is, or until
                        ' delta falls below 1E-10.
                        Do While a <= 0
                            delta = delta / fac
                            a = p1 + delta * Bjm(0)
                            b = p2 + delta * Bjm(1)
                            c = p3 + delta * Bjm(2)
                            If delta < 0.0000000001 Then
                                Exit Do
                            End If
                        Loop
                        ' Exit Do here leaves only the line-search loop.
                        If p1 <= 0 Then Exit Do
                        If a <= p1Min Then a = p1
                        If b <= p2Min Then b = p2
                        If c <= p3Min Then c = p3
                        If a >= p1Max Then a = p1
                        If b >= p2Max Then b = p2
                        If c >= p3Max Then c = p3
                        norm_gmn = 0
                        For i = 0 To wc.Count - 1
                            norm_gmn = norm_gmn + (wc(i) - GeneralCode.genu_d(ms(i), a, b, c, p4)) ^ 2
                        Next
                    Loop While norm_gmn >= sum_sq And m1 < 20
                    ' The last trial is accepted even after 20 failures, in which case sum_sq may
                    ' rise.
                    sum_sq = norm_gmn
                    ' Only delta = 1 passes this test, which happens when the first trial succeeds
                    ' while fac is still 2. In that case the direction and matrix are rescaled by
                    ' delta.
                    If delta > 0.75 Then
                        Bjm(0) = Bjm(0) * delta : Bjm(1) = Bjm(1) * delta : Bjm(2) = Bjm(2) * delta

                        For i = 0 To 2
                            For j = 0 To 2
                                BJk(i, j) = BJk(i, j) * delta
                            Next
                        Next
                    End If
                    p1 = a : p2 = b : p3 = c
                    a2 = 0 : b2 = 0 : c2 = 0

                    For i = 0 To ms.Count - 1
                        a2 = a2 + (wc(i) - GeneralCode.genu_d(ms(i), p1, p2, p3, p4)) * GeneralCode.pa_d(ms(i), p1, p2, p3, p4)
                        b2 = b2 + (wc(i) - GeneralCode.genu_d(ms(i), p1, p2, p3, p4)) * GeneralCode.pn_d(ms(i), p1, p2, p3, p4)
                        c2 = c2 + (wc(i) - GeneralCode.genu_d(ms(i), p1, p2, p3, p4)) * GeneralCode.pm_d(ms(i), p1, p2, p3, p4)
                    Next
                    a2 = 2 * a2 : b2 = 2 * b2 : c2 = 2 * c2
                    ' Bjm becomes s - H*y, where s is the step, H is BJk and y is the change in
                    ' gradient. This is the vector used in the symmetric rank-one update.
                    Bjm(0) = Bjm(0) - BJk(0, 0) * (a2 - a1) - BJk(0, 1) * (b2 - b1) - BJk(0, 2) * (c2 - c1)
                    Bjm(1) = Bjm(1) - BJk(1, 0) * (a2 - a1) - BJk(1, 1) * (b2 - b1) - BJk(1, 2) * (c2 - c1)
                    Bjm(2) = Bjm(2) - BJk(2, 0) * (a2 - a1) - BJk(2, 1) * (b2 - b1) - BJk(2, 2) * (c2 - c1)
                    dotmn = Bjm(0) * (a2 - a1) + Bjm(1) * (b2 - b1) + Bjm(2) * (c2 - c1)
                    gnorm = Math.Sqrt(Bjm(0) * Bjm(0) + Bjm(1) * Bjm(1) + Bjm(2) * Bjm(2))
                    dgnorm = Math.Sqrt((a2 - a1) * (a2 - a1) + (b2 - b1) * (b2 - b1) + (c2 - c1) * (c2 - c1))

                    a1 = a2 : b1 = b2 : c1 = c2
                    gradientSum = Math.Abs(a1) + Math.Abs(b1) + Math.Abs(c1)
                    ' R2 here is the cosine between s - H*y and y, not a goodness of fit. A zero
                    ' norm replaces the product with 1E-20.
                    If gnorm = 0 Or dgnorm = 0 Then
                        R2 = dotmn / 1.0E-20
                    Else
                        R2 = dotmn / (gnorm * dgnorm)
                    End If
                    ' If that cosine is tiny or the line search failed, the matrix is reset to the
                    ' diagonal scaling from the current gradient. This keeps the update from
                    ' dividing by a near-zero dotmn.
                    If R2 < 0.000001 Or m1 >= 20 Then
                        'Damp Matrix Constants
                        If (a1 <> 0) Then
                            BJk(0, 0) = Math.Abs(p1 / (2 * a1))
                        Else
                            BJk(0, 0) = Math.Abs(p1 / (2.0E-20))
                        End If
                        BJk(0, 1) = 0 : BJk(0, 2) = 0 : BJk(1, 0) = 0
                        If (b1 <> 0) Then
                            BJk(1, 1) = Math.Abs(p2 / (2 * b1))
                        Else
                            BJk(1, 1) = Math.Abs(p2 / (2.0E-20))
                        End If
                        BJk(1, 2) = 0 : BJk(2, 0) = 0 : BJk(2, 1) = 0
                        If c1 <> 0 Then
                            BJk(2, 2) = Math.Abs(p3 / (2 * c1))
                        Else
                            BJk(2, 2) = Math.Abs(p3 / (2.0E-20))
                        End If
                    Else
                        ' Symmetric rank-one update: BJk += v*vT / (vT*y) with v = Bjm. The lower
                        ' triangle is then mirrored from the upper triangle.
                        BJk(0, 0) = BJk(0, 0) + Bjm(0) * Bjm(0) / dotmn
                        BJk(1, 1) = BJk(1, 1) + Bjm(1) * Bjm(1) / dotmn
                        BJk(2, 2) = BJk(2, 2) + Bjm(2) * Bjm(2) / dotmn
                        BJk(0, 1) = BJk(0, 1) + Bjm(0) * Bjm(1) / dotmn
                        BJk(0, 2) = BJk(0, 2) + Bjm(0) * Bjm(2) / dotmn
                        BJk(1, 2) = BJk(1, 2) + Bjm(1) * Bjm(2) / dotmn
                        BJk(1, 0) = BJk(0, 1)
                        BJk(2, 0) = BJk(0, 2)
                        BJk(2, 1) = BJk(1, 2)
                    End If
                    ' Every 25 iterations the shrink factor grows by one, up to 20, making later
                    ' line searches cut the step faster.
                    If (k1 Mod 25) = 0 And fac < 20 Then
                        fac = fac + 1
                    End If
                    If (k1 Mod 20) = 0 Then
                        ' err is refreshed every 20 iterations and again after the loop, so it
                        ' always reflects the last accepted sum_sq relative to the spread of the
                        ' normalised data.
                        err = 1 - (sum_sq / StotVar)
                    End If
                Loop
                err = 1 - (sum_sq / StotVar)
            End Sub
        End Class
        Partial Public Class Thermal
        End Class
#End Region
    End Class
End Namespace
