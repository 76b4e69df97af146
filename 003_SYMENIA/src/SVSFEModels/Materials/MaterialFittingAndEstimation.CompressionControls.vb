' Fits compression and hydraulic-conductivity curve models to measured stress and void ratio data,
' then copies the fitted coefficients into a soil's settings or into a thaw-compression property
' set. Each public Control_ method checks its target objects, gathers paired stress and void ratio
' lists, and requires a minimum point count. It then calls a Curve_Fit_ routine and stores
' coefficients only when that routine succeeds; the Power, Weibull, consolidation and rebound
' variants reset a fit flag first, so their return value reflects the current attempt. Problems
' are reported by adding translated text to the shared ErrorMsg list, while missing objects return
' False without a message. Curve_Fit_Consol is a three-coefficient quasi-Newton least-squares
' search on measurements normalized by the initial void ratio. Control_Rebound builds its results
' from semi-log line fits and intersections.
Option Strict Off
Option Explicit On

Imports SYMENIA.SVSFEModels.Materials.SVSolid
Imports SYMENIA.SYMENIAUtilities

Namespace SVSFEModels.Materials
Partial Public Class MaterialFittingAndEstimation


    Partial Public Class Compression

        'In this module let u defines a normalized value and U is the material value (field value)
        'To be consistent between all subfunctions, u defines any normalized terms of any kind and U defines any material patrameter or terms of any kind
        'In the code, parameter starts with u denotes a normalized value wheareas parameter starts with U denotes a material value/field value
        'First all calculations are based on normalized variables

        Private Shared Function Curve_Fit_Consol(ByRef ms As List(Of Double), ByRef wc As List(Of Double), _
                          ByRef Void_Ratio As Double, ByRef a As Double, ByRef N As Double, ByRef m As Double, _
                          ByRef hrco As Double, ByRef fCorrectedError As Double, _
                          ByRef iter As Integer, ByVal unitType As GeneralDEF.UNIT_TYPE) As Boolean

            '############################################################################
            'Purpose:   Derives non-linear least-squares regression Power equation
            '           coefficients based on observed saturated hydraulic conductivities and ratio of void to initial void ratio.

            '############################################################################
            ' Parameters:
            ' ms                Stress values vector
            ' wc                Measured values vector
            ' Void_Ratio        Initial Void Ratio
            ' a, N, m           Power equation coefficients
            ' iter              Number of iterations required to achieve convergence
            ' unitType          unit system (SI system)
            '############################################################################
            Static Curve_Fit_Param(3, 3) As Double
            ' Both arrays are Static, so they persist between calls of this Shared function and
            ' are shared by every caller. Each call rewrites every entry the fit reads (rows and
            ' columns 0 to 2, elements 0 to 2) before use, and the index-3 slots from VB's
            ' inclusive bounds are never touched. Curve_Fit_Param holds the matrix H that turns
            ' the sums into a step, and Constant_Matrix_Params holds the search direction d.
            Static Constant_Matrix_Params(3) As Double

            Dim lambda As Double
            Dim s3 As Double
            Dim s4 As Double
            Dim s5 As Double
            Dim s6 As Double
            Dim Kappa As Double
            Dim discr As Double
            Dim a1 As Double
            Dim a2 As Double
            Dim a3 As Double
            Dim b1 As Double
            Dim b2 As Double
            Dim c1 As Double
            Dim p As Double
            Dim q As Double
            Dim r As Double
            ' lambda (from varepsilon) is the bound on the gradient-like total s3, and Kappa (from
            ' phi) is the bound on SSE. The main loop stops once either falls to 1e-4 or below.
            ' discrMin stands in for a zero divisor, so the diagonal seeds and the cosine never
            ' divide by zero.
            Const varepsilon As Double = 0.0001
            Const phi As Double = 0.0001
            Const discrMin As Double = 1.0E-20
            ' init_multiplier is the divisor applied to the step length t on every line-search
            ' trial. It starts at 2 (halving) and is raised every 25 iterations, so later
            ' iterations try shorter steps.
            Dim init_multiplier As Integer

            Dim M1 As Double
            Dim pn1 As Double
            Dim RO2 As Double
            Dim RO3 As Double
            Dim hrcoub As Double

            Dim fCorrectedError_original As Double

            ' The fit works on these local copies, and the ByRef arguments are written back only
            ' after the loop. M1 and hrcoub are never changed, so only pn1, RO2 and RO3 are
            ' adjusted by the search.
            M1 = Void_Ratio
            pn1 = a
            RO2 = N
            RO3 = m
            hrcoub = hrco

            ' This is taken from wc before the loop below divides it by M1, so it is divided by
            ' M1 squared to be on the normalized scale that SSE is measured on.
            fCorrectedError_original = GeneralCode.CalcSStot(wc, -1) / M1 ^ 2

            lambda = varepsilon
            Kappa = phi

            discr = discrMin
            init_multiplier = 2
            Dim t As Double
            ' a1, a2 and a3 are exclusive upper bounds, and b1, b2 and c1 are exclusive lower
            ' bounds, for the three coefficients. A trial value at or past a bound is replaced by
            ' the current value, so a step never moves pn1 out of (0, 2500) or RO2 and RO3 out of
            ' (0, 100) once they are inside.
            a1 = 2500
            a2 = 100
            a3 = 100
            b1 = 0
            b2 = 0
            c1 = 0
            Dim SSE As Double
            Dim iter2 As Integer
            Dim inc As Integer
            Dim suberror As Double
            Dim idx As Integer
            Dim col1 As Integer

            Dim PAN As Double
            Dim PNN As Double
            Dim PMN As Double

            Dim dirNorm As Double
            Dim gradNorm As Double
            Dim cosAngle As Double

            SSE = 0
            s4 = 0
            s5 = 0
            s6 = 0
            iter2 = 0

            '------------------------------------------------------------------------------------------
            'Initialisation
            'Normalizing the measured values
            For idx = 0 To ms.Count - 1
                ' Overwrites each element of the caller's wc list, so after the call wc holds the
                ' measurements divided by Void_Ratio. wc needs at least ms.Count elements, and a
                ' zero Void_Ratio yields infinities or NaN here.
                wc(idx) = wc(idx) / M1
            Next

            'Initial SSE
            For idx = 0 To ms.Count - 1
                ' SSE is the sum of squared differences between the normalized measurements and
                ' genu_c at the starting coefficients. With an empty ms it stays 0, the main loop
                ' never runs, and iter returns 0.
                SSE = SSE + (wc(idx) - GeneralCode.genu_c(ms(idx), pn1, RO2, RO3, hrcoub, unitType)) ^ 2
            Next idx

            'The "Jacobian"
            For idx = 0 To ms.Count - 1
                ' s4, s5 and s6 each accumulate residual times the matching pa_c, pn_c or pm_c
                ' value, one sum per coefficient in the order a, N, m. Doubled below, they form
                ' the gradient-like vector that sets the search direction, and their summed
                ' magnitude is the stopping test.
                s4 = s4 + (wc(idx) - GeneralCode.genu_c(ms(idx), pn1, RO2, RO3, hrcoub, unitType)) * GeneralCode.pa_c(ms(idx), pn1, RO2, RO3, hrcoub)
                s5 = s5 + (wc(idx) - GeneralCode.genu_c(ms(idx), pn1, RO2, RO3, hrcoub, unitType)) * GeneralCode.pn_c(ms(idx), pn1, RO2, RO3, hrcoub)
                s6 = s6 + (wc(idx) - GeneralCode.genu_c(ms(idx), pn1, RO2, RO3, hrcoub, unitType)) * GeneralCode.pm_c(ms(idx), pn1, RO2, RO3, hrcoub)
            Next idx

            s4 = 2 * s4
            s5 = 2 * s5
            s6 = 2 * s6
            ' s3 is the sum of absolute values, e.g. sums of 0.3, -0.2 and 0.1 give 0.6, which is
            ' compared against lambda = 1e-4.
            s3 = Math.Abs(s4) + Math.Abs(s5) + Math.Abs(s6)

            'Constructing the "Hessian Approximation Matrice" SYMENIA ALGORITHM HL16 STEP 2
            If s4 <> 0 Then
                ' The starting matrix is diagonal, with entry |coefficient / (2 * sum)| for each
                ' coefficient, so the first step is scaled to each coefficient's own size; e.g.
                ' pn1 = 10 and s4 = 5 give 1.0. When a sum is exactly zero, discr (1e-20) replaces
                ' it, giving a very large entry.
                Curve_Fit_Param(0, 0) = Math.Abs(pn1 / (2 * s4))
            Else
                Curve_Fit_Param(0, 0) = Math.Abs(pn1 / (2 * discr))
            End If
            Curve_Fit_Param(0, 1) = 0
            Curve_Fit_Param(0, 2) = 0
            Curve_Fit_Param(1, 0) = 0
            If s5 <> 0 Then
                Curve_Fit_Param(1, 1) = Math.Abs(RO2 / (2 * s5))
            Else
                Curve_Fit_Param(1, 1) = Math.Abs(RO2 / (2 * discr))
            End If
            Curve_Fit_Param(1, 2) = 0
            Curve_Fit_Param(2, 0) = 0
            Curve_Fit_Param(2, 1) = 0
            If s6 <> 0 Then
                Curve_Fit_Param(2, 2) = Math.Abs(RO3 / (2 * s6))
            Else
                Curve_Fit_Param(2, 2) = Math.Abs(RO3 / (2 * discr))
            End If

            ' Runs until s3 is at most 1e-4, SSE is at most 1e-4, or iter2 passes 400. Because
            ' iter2 is incremented after the test, at most 401 iterations run.
            Do While s3 > lambda And SSE > Kappa And iter2 <= 400
                iter2 = iter2 + 1
                'Start of SYMENIA ALGORITHM HL16 STEP 3
                Constant_Matrix_Params(0) = -Curve_Fit_Param(0, 0) * (s4) - Curve_Fit_Param(0, 1) * (s5) - Curve_Fit_Param(0, 2) * (s6)
                Constant_Matrix_Params(1) = -Curve_Fit_Param(1, 0) * (s4) - Curve_Fit_Param(1, 1) * (s5) - Curve_Fit_Param(1, 2) * (s6)
                Constant_Matrix_Params(2) = -Curve_Fit_Param(2, 0) * (s4) - Curve_Fit_Param(2, 1) * (s5) - Curve_Fit_Param(2, 2) * (s6)
                ' If the dot product of d with (s4, s5, s6) is positive, the whole direction is
                ' negated, so the step never has a positive dot product with the sums.
                If (Constant_Matrix_Params(0) * s4 + Constant_Matrix_Params(1) * (s5) + Constant_Matrix_Params(2) * (s6)) > 0 Then
                    Constant_Matrix_Params(0) = -Constant_Matrix_Params(0)
                    Constant_Matrix_Params(1) = -Constant_Matrix_Params(1)
                    Constant_Matrix_Params(2) = -Constant_Matrix_Params(2)
                End If

                ' Line search: t starts at 2 and each trial divides it by init_multiplier, so with
                ' a divisor of 2 the trials are 1, 0.5, 0.25 and so on. At most 20 trials run, and
                ' with divisor 2 the smallest is 2/2^20, about 1.9e-6.
                t = 2
                inc = 0
                Do
                    inc = inc + 1
                    'SYMENIA ALGORITHM HL16 STEP 7
                    t = t / init_multiplier
                    p = pn1 + t * (Constant_Matrix_Params(0))
                    q = RO2 + t * (Constant_Matrix_Params(1))
                    r = RO3 + t * (Constant_Matrix_Params(2))

                    ' Shrinks the step further until the first coefficient is positive, giving up
                    ' once t drops below 1e-10. q and r are not tested here, but the bound checks
                    ' below apply to all three.
                    Do While (p <= 0)
                        t = t / init_multiplier
                        p = pn1 + t * (Constant_Matrix_Params(0))
                        q = RO2 + t * (Constant_Matrix_Params(1))
                        r = RO3 + t * (Constant_Matrix_Params(2))
                        If t < 0.0000000001 Then
                            Exit Do
                        End If
                    Loop

                    ' A non-positive current pn1 ends the line search immediately. suberror is
                    ' then left as it was from the previous trial or iteration, or 0 before any
                    ' trial has run.
                    If pn1 <= 0 Then
                        Exit Do
                    End If

                    ' Each trial component at or beyond its bound is reset to its current value,
                    ' so only that component of the step is dropped while the others still move.
                    If p <= b1 Then
                        p = pn1
                    End If
                    If q <= b2 Then
                        q = RO2
                    End If
                    If r <= c1 Then
                        r = RO3
                    End If
                    If p >= a1 Then
                        p = pn1
                    End If
                    If q >= a2 Then
                        q = RO2
                    End If
                    If r >= a3 Then
                        r = RO3
                    End If

                    'SYMENIA ALGORITHM HL16 STEP 7
                    suberror = 0.0
                    ' suberror is the SSE at the trial point. The trial loop accepts the first t
                    ' whose SSE is strictly below the current SSE.
                    For idx = 0 To ms.Count - 1
                        suberror += (wc(idx) - GeneralCode.genu_c(ms(idx), p, q, r, hrcoub, unitType)) ^ 2
                    Next idx

                Loop While ((suberror >= SSE) And (inc < 20))

                ' After 20 trials without improvement, the last trial's SSE is taken anyway and
                ' the coefficients move to that trial point, so SSE can rise in such an iteration.
                ' inc reaching 20 also forces the matrix reset further down.
                SSE = suberror

                'SYMENIA ALGORITHM HL16 STEP 6: applying 0.75 as limit
                If t > 0.75 Then
                    ' The first trial divides t = 2 once, so t is 1 with init_multiplier 2 and 2/3
                    ' with 3. t exceeds 0.75 only when that first trial was accepted while the
                    ' divisor is still 2; in that case the direction and matrix are multiplied by
                    ' t.
                    Constant_Matrix_Params(0) = Constant_Matrix_Params(0) * t
                    Constant_Matrix_Params(1) = Constant_Matrix_Params(1) * t
                    Constant_Matrix_Params(2) = Constant_Matrix_Params(2) * t
                    For idx = 0 To 2
                        For col1 = 0 To 2
                            Curve_Fit_Param(idx, col1) = Curve_Fit_Param(idx, col1) * t
                        Next col1
                    Next idx
                End If

                'SYMENIA ALGORITHM HL16 STEP 8
                pn1 = p
                ' The accepted trial point becomes the current coefficients, and the three sums
                ' below are recomputed there.
                RO2 = q
                RO3 = r

                'SYMENIA ALGORITHM HL16 STEP 9-10
                PAN = 0
                PNN = 0
                PMN = 0
                ' PAN, PNN and PMN repeat the s4, s5 and s6 sums at the new coefficients. Their
                ' differences from the old sums form y = (PAN - s4, PNN - s5, PMN - s6), used in
                ' the matrix update.
                For idx = 0 To ms.Count - 1
                    'SYMENIA ALGORITHM HL16 STEP 2
                    PAN = PAN + (wc(idx) - GeneralCode.genu_c(ms(idx), pn1, RO2, RO3, hrcoub, unitType)) * GeneralCode.pa_c(ms(idx), pn1, RO2, RO3, hrcoub)
                    PNN = PNN + (wc(idx) - GeneralCode.genu_c(ms(idx), pn1, RO2, RO3, hrcoub, unitType)) * GeneralCode.pn_c(ms(idx), pn1, RO2, RO3, hrcoub)
                    PMN = PMN + (wc(idx) - GeneralCode.genu_c(ms(idx), pn1, RO2, RO3, hrcoub, unitType)) * GeneralCode.pm_c(ms(idx), pn1, RO2, RO3, hrcoub)
                Next idx
                PAN = 2 * PAN
                PNN = 2 * PNN
                PMN = 2 * PMN

                'SYMENIA ALGORITHM HL16 STEP 11
                'Calculating the new "subset" of Constant_Matrix_Params
                Constant_Matrix_Params(0) = Constant_Matrix_Params(0) - (Curve_Fit_Param(0, 0) * (PAN - s4)) - (Curve_Fit_Param(0, 1) * (PNN - s5)) - (Curve_Fit_Param(0, 2) * (PMN - s6))
                ' The direction becomes v = d - H * y, and t is reused below to hold v·y; together
                ' they feed the rank-one update or decide a reset.
                Constant_Matrix_Params(1) = Constant_Matrix_Params(1) - (Curve_Fit_Param(1, 0) * (PAN - s4)) - (Curve_Fit_Param(1, 1) * (PNN - s5)) - (Curve_Fit_Param(1, 2) * (PMN - s6))
                Constant_Matrix_Params(2) = Constant_Matrix_Params(2) - (Curve_Fit_Param(2, 0) * (PAN - s4)) - (Curve_Fit_Param(2, 1) * (PNN - s5)) - (Curve_Fit_Param(2, 2) * (PMN - s6))

                'SYMENIA ALGORITHM HL16 STEP 11
                'Check whether the succesive increment of the least-square minimatization procedure behaves well
                t = (Constant_Matrix_Params(0) * (PAN - s4)) + (Constant_Matrix_Params(1) * (PNN - s5)) + (Constant_Matrix_Params(2) * (PMN - s6))
                ' dirNorm and gradNorm are the lengths of v and y, and with t = v·y they give the
                ' cosine of the angle between the two vectors.
                dirNorm = Math.Sqrt((Constant_Matrix_Params(0) * Constant_Matrix_Params(0)) + (Constant_Matrix_Params(1) * Constant_Matrix_Params(1)) + (Constant_Matrix_Params(2) * Constant_Matrix_Params(2)))
                gradNorm = Math.Sqrt(((PAN - s4) * (PAN - s4)) + ((PNN - s5) * (PNN - s5)) + ((PMN - s6) * (PMN - s6)))

                'Updating s4, s5, s6
                s4 = PAN
                ' The new sums replace the old ones only after y has been used above, because y
                ' needs the old values.
                s5 = PNN
                s6 = PMN
                'Updating s3
                s3 = Math.Abs(s4) + Math.Abs(s5) + Math.Abs(s6)
                'Updating the cosine of the angle
                If (dirNorm = 0) Or (gradNorm = 0) Then
                    ' If either vector has zero length, t is also zero, so cosAngle becomes 0 and
                    ' the reset branch below runs.
                    cosAngle = t / discr
                Else
                    cosAngle = t / (dirNorm * gradNorm)
                End If

                'SYMENIA Algorithm HL16 STEP 13; Check if algorith reach the minimum
                If (cosAngle < 0.000001) Or (inc >= 20) Then
                    'Algorithm is "trapped" in a local minimum: Re-Initialisation of Hessian
                    'Instead of returning to zero vector we prefer to record error values

                    'Constructing the "Hessian Approximation Matrice"
                    'SYMENIA ALGORITHM HL16 STEP 2
                    If s4 <> 0 Then
                        ' A cosine below 1e-6 (near-orthogonal or negative v·y), or a line search
                        ' that used all 20 trials, discards the accumulated matrix. The diagonal
                        ' start is then rebuilt from the new coefficients and sums, exactly as
                        ' before the loop.
                        Curve_Fit_Param(0, 0) = Math.Abs(pn1 / (2 * s4))
                    Else
                        Curve_Fit_Param(0, 0) = Math.Abs(pn1 / (2 * discr))
                    End If
                    Curve_Fit_Param(0, 1) = 0
                    Curve_Fit_Param(0, 2) = 0
                    Curve_Fit_Param(1, 0) = 0
                    If s5 <> 0 Then
                        Curve_Fit_Param(1, 1) = Math.Abs(RO2 / (2 * s5))
                    Else
                        Curve_Fit_Param(1, 1) = Math.Abs(RO2 / (2 * discr))
                    End If
                    Curve_Fit_Param(1, 2) = 0
                    Curve_Fit_Param(2, 0) = 0
                    Curve_Fit_Param(2, 1) = 0
                    If s6 <> 0 Then
                        Curve_Fit_Param(2, 2) = Math.Abs(RO3 / (2 * s6))
                    Else
                        Curve_Fit_Param(2, 2) = Math.Abs(RO3 / (2 * discr))
                    End If
                Else
                    'SYMENIA ALGORITHM HL16 STEP 14: Updating the Hessian
                    Curve_Fit_Param(0, 0) = Curve_Fit_Param(0, 0) + ((Constant_Matrix_Params(0) * Constant_Matrix_Params(0)) / t)
                    ' Rank-one update H = H + v v^T / t. On this branch t is at least 1e-6 times
                    ' the product of two nonzero lengths, so the division has a positive, nonzero
                    ' divisor.
                    Curve_Fit_Param(1, 1) = Curve_Fit_Param(1, 1) + ((Constant_Matrix_Params(1) * Constant_Matrix_Params(1)) / t)
                    Curve_Fit_Param(2, 2) = Curve_Fit_Param(2, 2) + ((Constant_Matrix_Params(2) * Constant_Matrix_Params(2)) / t)
                    Curve_Fit_Param(0, 1) = Curve_Fit_Param(0, 1) + ((Constant_Matrix_Params(0) * Constant_Matrix_Params(1)) / t)
                    Curve_Fit_Param(0, 2) = Curve_Fit_Param(0, 2) + ((Constant_Matrix_Params(0) * Constant_Matrix_Params(2)) / t)
                    Curve_Fit_Param(1, 2) = Curve_Fit_Param(1, 2) + ((Constant_Matrix_Params(1) * Constant_Matrix_Params(2)) / t)
                    ' Only the upper triangle is updated, and it is copied into the lower one so
                    ' the matrix stays symmetric.
                    Curve_Fit_Param(1, 0) = Curve_Fit_Param(0, 1)
                    Curve_Fit_Param(2, 0) = Curve_Fit_Param(0, 2)
                    Curve_Fit_Param(2, 1) = Curve_Fit_Param(1, 2)
                End If

                'Increasing the limit that restricts the excessive minimization of SSE,
                'It leads to a slower convergence because smaller t values are associated with small cosine values (SYMENIA HL16 STEP 7 & 13)
                If (iter2 Mod 25 = 0) And (init_multiplier < 20) Then
                    ' Raised once per 25 iterations while below 20: 3 at iteration 25, 4 at 50,
                    ' and so on. Within the 401-iteration cap it reaches at most 18, at iteration
                    ' 400.
                    init_multiplier = init_multiplier + 1
                End If

                ' fCorrectedError is 1 minus SSE over the normalized baseline, so a perfect fit
                ' gives 1 and SSE equal to the baseline gives 0. It is refreshed every 20
                ' iterations and overwritten after the loop; a zero baseline gives an infinite or
                ' NaN value.
                If iter2 Mod 20 = 0 Then
                    'Calculate r2 coefficient of variability called also pearson coefficient
                    fCorrectedError = 1 - (SSE / fCorrectedError_original)
                End If

            Loop

            'Calculate r2 coefficient of variability called also pearson coefficient
            fCorrectedError = 1 - (SSE / fCorrectedError_original)

            ' Void_Ratio and hrco go back unchanged, a, N and m receive the fitted coefficients,
            ' and iter receives the number of loop passes. True is returned on every path, whether
            ' or not a stopping bound was reached.
            Void_Ratio = M1
            a = pn1
            N = RO2
            m = RO3
            hrco = hrcoub

            'Saving iteration number
            iter = iter2

            Return True
        End Function

        ''' <summary>
        ''' Control the fitting of Extended Power Function model from the full displayed list
        ''' </summary>
        ''' <param name="oneSoil"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Shared Function Control_Extended_Power(ByVal oneSoil As OneSoil) As Boolean
            ' A missing soil, data object or settings object returns False without adding a
            ' message; only a short data list is reported through ErrorMsg.
            If oneSoil Is Nothing Then Return False
            If oneSoil.SoilData Is Nothing Then Return False
            If oneSoil.SoilSettings_SD_EPF Is Nothing Then Return False

            ' At least three stress points are required, and only the stress list is counted.
            ' Curve_Fit_Extended_Power receives the stress and void ratio lists plus the Zepf
            ' setting.
            If oneSoil.SoilData.ComtNet_Normal_Stress.Count >= 3 Then
                Dim a As Double
                Dim N As Double
                Dim m As Double
                ' Only a and N are stored, as Aepf and Bepf, and m is discarded. The settings are
                ' left untouched when the fit returns False.
                If Not Compression.Curve_Fit_Extended_Power(oneSoil.SoilData.ComtNet_Normal_Stress, oneSoil.SoilData.ComtVoid_Ratio, oneSoil.SoilSettings_SD_EPF.Zepf, a, N, m) Then Return False
                oneSoil.SoilSettings_SD_EPF.Aepf = a
                oneSoil.SoilSettings_SD_EPF.Bepf = N
                Return True
            Else
                ' Adds the translated message with 3 filled into its {param1} placeholder.
                ErrorMsg.Add(GlobalSettings.Language.Translate("NeedAtLeast{param1}PointsToFitCurve", 3.ToString, Nothing, Nothing, Nothing, Nothing))
                Return False
            End If
        End Function

        ''' <summary>
        ''' Control the fitting of Extended Power Function model from the full displayed list
        ''' </summary>
        ''' <param name="ThawCompressProp"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Shared Function Control_Extended_Power(ByVal ThawCompressProp As ThawCompressProperties) As Boolean
            ' Same flow as the OneSoil overload, but it reads CompressibilityStressData and
            ' CompressibilityVrData and writes to ExtendedPowerFunc.
            If ThawCompressProp Is Nothing Then Return False
            If ThawCompressProp.ExtendedPowerFunc Is Nothing Then Return False

            If ThawCompressProp.CompressibilityStressData.Count >= 3 Then
                Dim a As Double
                Dim N As Double
                Dim m As Double
                If Not Compression.Curve_Fit_Extended_Power(ThawCompressProp.CompressibilityStressData, ThawCompressProp.CompressibilityVrData, ThawCompressProp.ExtendedPowerFunc.Zepf, a, N, m) Then Return False
                ThawCompressProp.ExtendedPowerFunc.Aepf = a
                ThawCompressProp.ExtendedPowerFunc.Bepf = N
                Return True
            Else
                ErrorMsg.Add(GlobalSettings.Language.Translate("NeedAtLeast{param1}PointsToFitCurve", 3.ToString, Nothing, Nothing, Nothing, Nothing))
                Return False
            End If
        End Function

        ''' <summary>
        ''' Control the fitting of logarithmic relation model from the full displayed list of stress and void ratio
        ''' </summary>
        ''' <param name="oneSoil"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Shared Function Control_Logarithmic(ByVal oneSoil As OneSoil) As Boolean
            If oneSoil Is Nothing Then Return False
            If oneSoil.SoilData Is Nothing Then Return False
            If oneSoil.SoilSettings_SD_Logarithmic_Function Is Nothing Then Return False

            If oneSoil.SoilData.ComtNet_Normal_Stress.Count >= 3 Then
                Dim a As Double
                Dim b As Double
                Dim c As Double
                ' The third coefficient c is discarded; Alog and Blog are updated only when the
                ' fit succeeds.
                If Not Curve_Fit_Logarithmic(oneSoil.SoilData.ComtNet_Normal_Stress, oneSoil.SoilData.ComtVoid_Ratio, a, b, c) Then Return False
                oneSoil.SoilSettings_SD_Logarithmic_Function.Alog = a
                oneSoil.SoilSettings_SD_Logarithmic_Function.Blog = b
                Return True
            Else
                ErrorMsg.Add(GlobalSettings.Language.Translate("NeedAtLeast{param1}PointsToFitCurve", 3.ToString, Nothing, Nothing, Nothing, Nothing))
                Return False
            End If
        End Function

        ''' <summary>
        ''' Control the fitting of logarithmic relation model from the full displayed list of stress and void ratio
        ''' </summary>
        ''' <param name="ThawCompressProp"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Shared Function Control_Logarithmic(ByVal ThawCompressProp As ThawCompressProperties) As Boolean
            If ThawCompressProp Is Nothing Then Return False
            If ThawCompressProp.LogFunc Is Nothing Then Return False

            If ThawCompressProp.CompressibilityStressData.Count >= 3 Then
                Dim a As Double
                Dim b As Double
                Dim c As Double
                ' Same as the OneSoil overload, with the thaw-compression stress and void ratio
                ' lists and LogFunc as the target.
                If Not Curve_Fit_Logarithmic(ThawCompressProp.CompressibilityStressData, ThawCompressProp.CompressibilityVrData, a, b, c) Then Return False
                ThawCompressProp.LogFunc.Alog = a
                ThawCompressProp.LogFunc.Blog = b
                Return True
            Else
                ErrorMsg.Add(GlobalSettings.Language.Translate("NeedAtLeast{param1}PointsToFitCurve", 3.ToString, Nothing, Nothing, Nothing, Nothing))
                Return False
            End If
        End Function


        ''' <summary>
        ''' Control the fitting of Power consolidation relation of hydraulic conductivity as a function of void ratio
        ''' </summary>
        ''' <param name="oneSoil"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Shared Function Control_Power_Consolidation(ByVal oneSoil As OneSoil) As Boolean
            If oneSoil Is Nothing Then Return False
            If oneSoil.SoilSettings_Seep_Consolidation Is Nothing Then Return False

            ' Clearing the flag first makes the return value reflect this attempt. A short list or
            ' a failed fit leaves it False, and C, D and Consoilidation_Error keep their previous
            ' values.
            oneSoil.SoilSettings_Seep_Consolidation.Consoilidation_Fit = False

            Dim MStress As New List(Of Double)
            Dim VRatio As New List(Of Double)
            ' Fills MStress and VRatio from SatKAsVrData; the three-point check below counts
            ' MStress.
            TimeSerialDataUtils.ToDataList(oneSoil.SoilSettings_Seep_Consolidation.SatKAsVrData, MStress, VRatio)

            If MStress.Count >= 3 Then
                Dim c, d, Consoilidation_Error As Double
                ' A failed fit adds no message here and is reported only through the flag returned
                ' at the end.
                If Curve_Fit_SinglePower(MStress, VRatio, c, d, Consoilidation_Error) Then
                    oneSoil.SoilSettings_Seep_Consolidation.C = c
                    oneSoil.SoilSettings_Seep_Consolidation.D = d
                    oneSoil.SoilSettings_Seep_Consolidation.Consoilidation_Error = Consoilidation_Error
                    'Enable this flag to indicate that the data has been fitted
                    oneSoil.SoilSettings_Seep_Consolidation.Consoilidation_Fit = True
                End If
            Else
                ErrorMsg.Add(GlobalSettings.Language.Translate("NeedAtLeast{param1}PointsToFitCurve", 3.ToString, Nothing, Nothing, Nothing, Nothing))
            End If
            Return oneSoil.SoilSettings_Seep_Consolidation.Consoilidation_Fit
        End Function

        Public Shared Function Control_Power_thawedSatKProp(ByVal oneSoil As OneSoil) As Boolean
            If oneSoil Is Nothing Then Return False
            If oneSoil.ThawedPermProp Is Nothing Then Return False

            ' Same reset-then-fit pattern as Control_Power_Consolidation, applied to
            ' ThawedPermProp.PowerFunction: A goes to C, B to D, and Eps1 to Consoilidation_Error.
            oneSoil.ThawedPermProp.PowerFunction.Consoilidation_Fit = False

            Dim MStress As New List(Of Double)
            Dim VRatio As New List(Of Double)
            TimeSerialDataUtils.ToDataList(oneSoil.ThawedPermProp.PowerFunction.SatKAsVrData, MStress, VRatio)

            If MStress.Count >= 3 Then
                Dim A As Double
                Dim B As Double
                Dim Eps1 As Double
                If Curve_Fit_SinglePower(MStress, VRatio, A, B, Eps1) Then
                    oneSoil.ThawedPermProp.PowerFunction.C = A
                    oneSoil.ThawedPermProp.PowerFunction.D = B
                    oneSoil.ThawedPermProp.PowerFunction.Consoilidation_Error = Eps1
                    'Enable this flag to indicate that the data has been fitted
                    oneSoil.ThawedPermProp.PowerFunction.Consoilidation_Fit = True
                End If
            Else
                ErrorMsg.Add(GlobalSettings.Language.Translate("NeedAtLeast{param1}PointsToFitCurve", 3.ToString, Nothing, Nothing, Nothing, Nothing))
            End If
            Return oneSoil.ThawedPermProp.PowerFunction.Consoilidation_Fit
        End Function


        ''' <summary>
        ''' Control the fitting of Power relation model from the full displayed list of stress and void ratio
        ''' </summary>
        ''' <param name="oneSoil"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Shared Function Control_Power(ByVal oneSoil As OneSoil) As Boolean
            ' All four objects must exist. A missing one returns False with no message and leaves
            ' Power_Fit as it was, since the flag is cleared only after these checks.
            If oneSoil Is Nothing Then Return False
            If oneSoil.SoilData Is Nothing Then Return False
            If oneSoil.Compression Is Nothing Then Return False
            If oneSoil.SoilSettings_SD_Power_Function Is Nothing Then Return False

            Dim MStress As New List(Of Double)
            Dim VRatio As New List(Of Double)
            Dim MStress1 As New List(Of Double)
            Dim VRatio1 As New List(Of Double)
            oneSoil.SoilSettings_SD_Power_Function.Power_Fit = False

            'OneSoil output
            'Filters experimental data from swell LOAD and UNLOAD tests
            CompressionHelper.Get_Compression_ExperimentalData(MStress, VRatio, oneSoil, "")

            ' Keeps a point only when its void ratio differs from the next point's, and always
            ' keeps the last point, so each run of equal void ratios collapses to its final point.
            ' For example, void ratios 1.0, 1.0, 0.9 keep indices 1 and 2. The comparison is
            ' exact, with no tolerance.
            For ii = 0 To MStress.Count - 1
                If ii <= MStress.Count - 2 Then
                    If VRatio(ii) <> VRatio(ii + 1) Then
                        MStress1.Add(MStress(ii))
                        VRatio1.Add(VRatio(ii))
                    End If
                Else
                    MStress1.Add(MStress(ii))
                    VRatio1.Add(VRatio(ii))
                End If
            Next

            ' The three-point minimum applies after filtering; e.g. four raw points whose first
            ' three void ratios are equal leave two points, and the fit is not attempted.
            If MStress1.Count >= 3 Then
                Dim a As Double
                Dim b As Double
                Dim Power_Error As Double
                If Curve_Fit_SinglePower(MStress1, VRatio1, a, b, Power_Error) Then
                    oneSoil.SoilSettings_SD_Power_Function.Ap = a
                    oneSoil.SoilSettings_SD_Power_Function.Bp = b
                    oneSoil.SoilSettings_SD_Power_Function.Power_Error = Power_Error
                    'Enable this flag to indicate that the data has been fitted
                    oneSoil.SoilSettings_SD_Power_Function.Power_Fit = True
                End If
            Else
                ErrorMsg.Add(GlobalSettings.Language.Translate("NeedAtLeast{param1}PointsToFitCurve", 3.ToString, Nothing, Nothing, Nothing, Nothing))
            End If
            Return oneSoil.SoilSettings_SD_Power_Function.Power_Fit
        End Function

        ''' <summary>
        ''' Control the fitting of Power relation model from the full displayed list of stress and void ratio
        ''' </summary>
        ''' <param name="ThawCompressProp"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Shared Function Control_Power(ByVal ThawCompressProp As ThawCompressProperties) As Boolean
            If ThawCompressProp Is Nothing Then Return False
            If ThawCompressProp.PowerFunc Is Nothing Then Return False

            ThawCompressProp.PowerFunc.Power_Fit = False

            ' Unlike the OneSoil overload, no repeated void ratios are removed before the count
            ' check and the fit.
            If ThawCompressProp.CompressibilityStressData.Count >= 3 Then
                Dim a As Double
                Dim b As Double
                Dim Power_Error As Double
                If Curve_Fit_SinglePower(ThawCompressProp.CompressibilityStressData, ThawCompressProp.CompressibilityVrData, a, b, Power_Error) Then
                    ThawCompressProp.PowerFunc.Ap = a
                    ThawCompressProp.PowerFunc.Bp = b
                    ThawCompressProp.PowerFunc.Power_Error = Power_Error
                    'Enable this flag to indicate that the data has been fitted
                    ThawCompressProp.PowerFunc.Power_Fit = True
                End If
            Else
                ErrorMsg.Add(GlobalSettings.Language.Translate("NeedAtLeast{param1}PointsToFitCurve", 3.ToString, Nothing, Nothing, Nothing, Nothing))
            End If
            Return ThawCompressProp.PowerFunc.Power_Fit
        End Function

        ''' <summary>
        ''' Control the fitting of Weibull model from the full displayed list
        ''' </summary>
        ''' <param name="oneSoil"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Shared Function Control_Weibull(ByVal oneSoil As OneSoil) As Boolean
            If oneSoil Is Nothing Then Return False
            If oneSoil.SoilData Is Nothing Then Return False
            If oneSoil.Compression Is Nothing Then Return False
            If oneSoil.SoilSettings_SD_WB Is Nothing Then Return False

            Dim ms As New List(Of Double)
            Dim VRatio As New List(Of Double)
            Dim MStress As New List(Of Double)
            Dim VRatio1 As New List(Of Double)
            oneSoil.SoilSettings_SD_WB.Weibull_Fit = False

            'OneSoil output
            'Filters experimental data from swell LOAD and UNLOAD tests
            CompressionHelper.Get_Compression_ExperimentalData(MStress, VRatio1, oneSoil, "")

            ' Unlike Control_Power, the experimental points go to the fit without collapsing equal
            ' void ratios.
            If MStress.Count >= 3 Then
                Dim a As Double
                Dim b As Double
                Dim c As Double
                Dim d As Double
                Dim Weibull_Error As Double
                ' The four coefficients map in order to Awb, Bwb, Ewb and Fwb, together with the
                ' fit error, only on success.
                If Curve_Fit_Weibull(MStress, VRatio1, a, b, c, d, Weibull_Error) Then
                    oneSoil.SoilSettings_SD_WB.Awb = a
                    oneSoil.SoilSettings_SD_WB.Bwb = b
                    oneSoil.SoilSettings_SD_WB.Ewb = c
                    oneSoil.SoilSettings_SD_WB.Fwb = d
                    oneSoil.SoilSettings_SD_WB.Weibull_Error = Weibull_Error
                    'Enable this flag to indicate that the data has been fitted
                    oneSoil.SoilSettings_SD_WB.Weibull_Fit = True
                End If
            Else
                ErrorMsg.Add(GlobalSettings.Language.Translate("NeedAtLeast{param1}PointsToFitCurve", 3.ToString, Nothing, Nothing, Nothing, Nothing))
            End If
            Return oneSoil.SoilSettings_SD_WB.Weibull_Fit
        End Function

        ''' <summary>
        ''' Control the fitting of Weibull model from the full displayed list
        ''' </summary>
        ''' <param name="ThawCompressProp"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Shared Function Control_Weibull(ByVal ThawCompressProp As ThawCompressProperties) As Boolean
            If ThawCompressProp Is Nothing Then Return False
            If ThawCompressProp.WeibullFunc Is Nothing Then Return False

            ThawCompressProp.WeibullFunc.Weibull_Fit = False

            If ThawCompressProp.CompressibilityStressData.Count >= 3 Then
                Dim a As Double
                Dim b As Double
                Dim c As Double
                Dim d As Double
                Dim Weibull_Error As Double
                ' Same mapping as the OneSoil overload, fed by CompressibilityStressData and
                ' CompressibilityVrData.
                If Curve_Fit_Weibull(ThawCompressProp.CompressibilityStressData, ThawCompressProp.CompressibilityVrData, a, b, c, d, Weibull_Error) Then
                    ThawCompressProp.WeibullFunc.Awb = a
                    ThawCompressProp.WeibullFunc.Bwb = b
                    ThawCompressProp.WeibullFunc.Ewb = c
                    ThawCompressProp.WeibullFunc.Fwb = d
                    ThawCompressProp.WeibullFunc.Weibull_Error = Weibull_Error
                    'Enable this flag to indicate that the data has been fitted
                    ThawCompressProp.WeibullFunc.Weibull_Fit = True
                End If
            Else
                ErrorMsg.Add(GlobalSettings.Language.Translate("NeedAtLeast{param1}PointsToFitCurve", 3.ToString, Nothing, Nothing, Nothing, Nothing))
            End If
            Return ThawCompressProp.WeibullFunc.Weibull_Fit
        End Function

#Region "Rebound model"

        ''' <summary>
        ''' Control the fitting of Rebound model from the full displayed list
        ''' </summary>
        ''' <param name="oneSoil"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Shared Function Control_Rebound(ByVal oneSoil As OneSoil) As Boolean
            ' Missing objects return False without a message. Past these checks, each failed
            ' requirement adds a message and returns False, and any exception is caught, its text
            ' added to ErrorMsg, and False returned.
            If oneSoil Is Nothing Then Return False
            If oneSoil.SoilData Is Nothing Then Return False
            If oneSoil.Compression Is Nothing Then Return False
            If oneSoil.SoilSettings_SD_NE Is Nothing Then Return False

            Dim testType As COMPTESTMETHOD = oneSoil.SoilSettings_SD_NE.Comp_Test_Method


            'Reset before regression
            oneSoil.SoilSettings_SD_NE.Rebound_Fit = False

            ' Rebound_Fit was cleared just above, so it becomes True only after every rebound
            ' quantity below has been saved.
            Try
                Dim a1 As Double
                Dim b1 As Double
                Dim stress As List(Of Double)
                Dim voidratio As List(Of Double)

                Dim CC As Double

                ' Inputs are checked in order: compression index, swelling index, preconsolidation
                ' pressure, swelling pressure, then maximum stress. The first invalid one adds its
                ' message and stops the fit.
                If oneSoil.SoilSettings_SD_NE.IsLambdaValid Then
                    CC = oneSoil.SoilSettings_SD_NE.CompressionIndex
                Else
                    ErrorMsg.Add(GlobalSettings.Language.Translate("TR_Error{param1}ValueMustBePositive", "Cc", Nothing, Nothing, Nothing, Nothing))
                    Return False
                End If

                Dim SwellingIndex As Double
                If oneSoil.SoilSettings_SD_NE.IsSwellingIndexValid Then
                    SwellingIndex = oneSoil.SoilSettings_SD_NE.Swelling_Index
                Else
                    ErrorMsg.Add(GlobalSettings.Language.Translate("SwellingIndexMustBeProvided", Nothing, Nothing, Nothing, Nothing, Nothing))
                    Return False
                End If

                Dim Preconsolidation_Pressure As Double
                If oneSoil.SoilSettings_SD_NE.IsPreconsolidationPressureValid Then
                    Preconsolidation_Pressure = oneSoil.SoilSettings_SD_NE.Preconsolidation_Pressure
                Else
                    ErrorMsg.Add(GlobalSettings.Language.Translate("TR_Error{param1}ValueMustBePositive", "Preconsolidation Pressure", Nothing, Nothing, Nothing, Nothing))
                    Return False
                End If

                Dim SwellingPressure As Double
                If oneSoil.SoilSettings_SD_NE.IsSwellingPressureValid Then
                    SwellingPressure = oneSoil.SoilSettings_SD_NE.Swelling_Pressure
                Else
                    ErrorMsg.Add(GlobalSettings.Language.Translate("SwellingPressureMustBeProvided", Nothing, Nothing, Nothing, Nothing, Nothing))
                    Return False
                End If

                'Could be 0 or missing
                If oneSoil.SoilSettings_SD_NE.IsMaximumStressValid Then
                    Dim Kc As Double = oneSoil.SoilSettings_SD_NE.Maximum_Stress
                Else
                    'Blank kick out
                    ErrorMsg.Add(GlobalSettings.Language.Translate("TR_ErrorEntryRequiredFor{param1}", "Maximum Pressure", Nothing, Nothing, Nothing, Nothing))
                    Return False
                End If

                stress = New List(Of Double)
                voidratio = New List(Of Double)
                ' stress and voidratio receive the rebound points, and at least two are needed for
                ' the regression line.
                CompressionHelper.Get_Rebound_ExperimentalData(stress, voidratio, oneSoil)

                Dim Size As Integer = stress.Count
                Dim k As Integer
                If Size > 1 Then
                    Dim Void_Ratio_1kPa As Double
                    If oneSoil.Compression.IsVoidRatio1kPaValid Then
                        Void_Ratio_1kPa = oneSoil.Compression.Void_Ratio_1kPa
                    Else
                        ErrorMsg.Add(GlobalSettings.Language.Translate("AVoidRatioAt1kPaIsRequiredToApplyAFit", Nothing, Nothing, Nothing, Nothing, Nothing))
                        Return False
                    End If


                    ' a1 comes from the swelling pressure, the void ratio at 1 kPa and the negated
                    ' swelling index. A False return stops the fit without a message being added
                    ' here.
                    If Not Convert_LogSlope(SwellingPressure, Void_Ratio_1kPa, -SwellingIndex, a1) Then
                        Return False
                    End If
                    ' b1 evaluates a1 - SwellingIndex * log10(stress) at the preconsolidation
                    ' pressure; e.g. SwellingIndex 0.05, pressure 100 and a1 = 1.0 give 0.9.
                    b1 = -SwellingIndex * Math.Log10(Preconsolidation_Pressure) + a1
                    ' Adding CC * log10(Pc) to b1 gives the value at log10 stress = 0 of a line
                    ' with slope -CC through (log10 Pc, b1); continuing the example with CC = 0.3
                    ' gives 0.9 + 0.6 = 1.5.
                    Dim Swelling_Void_Ratio As Double = -SwellingIndex * Math.Log10(Preconsolidation_Pressure) + a1 + CC * Math.Log10(Preconsolidation_Pressure)
                    If Not Convert_LogSlope(Preconsolidation_Pressure, b1, -CC, Swelling_Void_Ratio) Then Return False
                    ' Converts the stresses to log10 in place, so the regression below is on the
                    ' semi-log scale. A zero stress gives negative infinity and a negative one
                    ' gives NaN.
                    For k = 0 To Size - 1
                        stress(k) = Math.Log10(stress(k))
                    Next k

                    Dim Kappa As Double, Alpha As Double
                    ' Regress fills Kappa and Alpha from the log stresses and void ratios. Kappa
                    ' is negated into a swelling index, so a falling line gives a positive index.
                    ' This local Kappa is separate from the SoilSettings_SD_NE.Kappa set at the
                    ' end.
                    Regress(stress, voidratio, Size, Kappa, Alpha)
                    SwellingIndex = -Kappa
                    Dim a As Double
                    Dim b As Double
                    ' Uses the first rebound void ratio with SwellingIndex and Alpha. a is on the
                    ' log10 stress scale, so 10 ^ a turns it back into a pressure; e.g. a = 2
                    ' gives 100.
                    If Not GeneralCode.Intercept(0, voidratio(0), SwellingIndex, Alpha, a, b) Then Return False
                    Dim Rebound_Preconsolidation_Pressure As Double = 10 ^ a
                    Dim Rebound_Swelling_Pressure As Double
                    'The regression line may stop at point where Ps>Rebound_Swelling_Pressure
                    'Another physical limit applies: VRfirst<=1
                    If Not GeneralCode.Intercept(SwellingIndex, Alpha, CC, Swelling_Void_Ratio, a, b) Then Return False
                    ' The second Intercept call overwrites a and b, which is why the rebound
                    ' preconsolidation pressure was taken from a before it. The new a gives the
                    ' rebound swelling pressure, and the first measured void ratio is kept as the
                    ' rebound void ratio.
                    Dim Rebound_Void_Ratio As Double = voidratio(0)
                    Rebound_Swelling_Pressure = 10 ^ a

                    'Save the results
                    oneSoil.SoilSettings_SD_NE.Rebound_Preconsolidation_Pressure = Rebound_Preconsolidation_Pressure
                    oneSoil.SoilSettings_SD_NE.Rebound_Void_Ratio = Rebound_Void_Ratio
                    oneSoil.SoilSettings_SD_NE.Rebound_Swelling_Pressure = Rebound_Swelling_Pressure
                    oneSoil.SoilSettings_SD_NE.ReboundSwellingIndex = SwellingIndex

                    ' The flag is set only after all four rebound values have been written.
                    oneSoil.SoilSettings_SD_NE.Rebound_Fit = True

                    ' Divides by ln 10 (about 2.3026, cast to Single) to restate the log10-based
                    ' index against the natural log of stress; e.g. an index of 0.23 gives about
                    ' 0.0999.
                    oneSoil.SoilSettings_SD_NE.Kappa = oneSoil.SoilSettings_SD_NE.ReboundSwellingIndex / CSng(Math.Log(10))

                Else
                    ' With fewer than two rebound points, this message is added and False
                    ' returned. The void ratio at 1 kPa is required only once there are enough
                    ' points.
                    ErrorMsg.Add(GlobalSettings.Language.Translate("NeedAtLeast2PointsToCalculateRegressionLine", Nothing, Nothing, Nothing, Nothing, Nothing))
                    Return False
                End If

                Return oneSoil.SoilSettings_SD_NE.Rebound_Fit

            Catch ex As Exception
                ' Any exception during validation or fitting, such as an out-of-range list index,
                ' is reported with its full text, and the method returns False.
                ErrorMsg.Add(ex.ToString)
                Return False
            End Try

        End Function

#End Region

    End Class

End Class
End Namespace
