' Fits soil-water characteristic curve parameters to suction and water-content points, and writes
' the fitted values onto a soil object. Curve_Fit is the core solver. It improves p1 to p3 by
' gradient steps with a step-halving search and an approximate inverse-curvature matrix, then
' resamples the fitted curve to find an air-entry value and a slope. The 4-parameter wrapper and
' the bimodal routine call Curve_Fit many times; because it changes its ByRef parameters and its
' lists in place, callers pass list copies and reset starting values before each trial. The
' Control_ routines clear the shared ErrorMsg first and add warnings to it, and the Put_ routines
' either store results or reset them to Double.MinValue.
Imports System.Drawing
Imports SYMENIA.CalroTec.Geometry

Namespace SVSFEModels.Materials
Partial Public Class MaterialFittingAndEstimation

    Partial Public Class SWCCMethods
        ''' <summary>
        ''' Only p1, p2 and p3 change in the loop below; p4 and p5 reach genu and its derivative
        ''' functions unchanged. On success the ByRef parameters hold the fitted values, errr the
        ''' final squared error and fCorrectedError 1 minus errr over the total sum of squares. The
        ''' wc list is scaled in place, so the callers in this file hand over copies.
        ''' </summary>
        Private Shared Function Curve_Fit(ByVal unitType As GeneralDEF.UNIT_TYPE, ByVal currentSoil As OneSoil, ByVal nCurveType As Integer, ByVal k As Integer, ByVal ms As List(Of Double), ByVal wc As List(Of Double), ByVal Theta_S As Double, ByRef p1 As Double, ByRef p2 As Double, ByRef p3 As Double, ByRef p4 As Double, ByRef p5 As Double, ByVal theswccMethod As SVFlux.SWCC.SWCC_METHOD, ByRef errr As Double, ByVal nMaxIterations As Integer, ByRef nIterations As Integer, ByRef sngAEV As Double, ByRef m_steep As Double, ByRef fCorrectedError As Double, ByVal nPts As Integer, Optional ByVal blnPeltatraBiModalCurveIndex8 As Boolean = False, Optional xtmp As List(Of Double) = Nothing, Optional ytmp As List(Of Double) = Nothing) As Integer

            'Uses Marquardt/Levenburg method of function minimization
            'Used to fit parameter values on an anlytical equation that predicts water contents
            'Input:  k, wc(A 1 dimensional array of reduced volumetric water contents), ms(A 1 dimensional array of matric suctions corresponding to wc),
            '        nMaxIterations (Maximum number of times the subroutine will cycle through)
            'Output: p1, p2, p3, p4, p5 (Coefficient values),
            '        nIterations (Number of iterations through the routine),
            '        errr (Returns the sum of the squared residuals)
            'Returns the number of iterations, or -1 if an error occurs

            Dim snerror_Fit As Double
            Dim ap, ar, bc, bg As Double
            Dim Line_type As Integer
            Dim betaTolerance, errorTolerance As Double
            Dim a(3, 3) As Double
            Dim atry(3) As Double

            Try
                Line_type = 3

                Dim p1_new, p2_new, p3_new As Double
                Dim chisq As Double
                Dim beta1, beta2, beta3 As Double
                Dim sngWeightedSumA, sngWeightedSumB, sngWeightedSumC As Double
                Dim sngNum As Double
                Dim sngWeight As Double
                Dim sngDeriv_new, sngDeriv_old As Double
                Dim i, j As Integer
                Dim nIter As Integer
                Dim m_cm2 As Integer

                Dim blnHigh_Suction As Boolean = False

                If theswccMethod <> SVFlux.SWCC.SWCC_METHOD.Gardner Then
                    betaTolerance = 0.0001
                    errorTolerance = 0.0001
                Else
                    betaTolerance = 0.003
                    errorTolerance = 0.003
                End If

                'Begin the iterations of the Levenberg-Marquardt's Minimization Method
                m_cm2 = 2
                ' These bounds act per parameter in the step search: a trial value at or below its
                ' minimum, or at or above its maximum, falls back to the current value while the
                ' other parameters still move.
                Dim max_a As Double = 2500
                Dim max_b, max_c As Double
                If theswccMethod = SVFlux.SWCC.SWCC_METHOD.vanGenuchten Then
                    max_b = 3
                    max_c = 8
                Else
                    max_b = 20
                    max_c = 20
                End If
                Dim min_a As Double = 0
                Dim min_b As Double = 0
                Dim min_c As Double = 0

                'Initialize the Error Residual to zero.
                errr = 0
                beta1 = 0
                beta2 = 0
                beta3 = 0

                'INITIALIZE VARIABLES
                nIter = 0

                'Normalize the wc variable
                GeneralCode.Normalize(wc, Theta_S)

                'Calcualte SStot
                Dim sngSStot As Double = GeneralCode.CalcSStot(wc, k)

                'GeneralCode.genu generates an estimate of the reduced volumetric water content
                For i = 0 To k - 1
                    ' This is the squared error of the starting parameters on the scaled wc, and
                    ' the loop's first error test uses it. If the start already meets
                    ' errorTolerance, no iteration runs and the starting parameters are returned.
                    errr += Math.Pow(wc(i) - GeneralCode.genu(ms(i), p1, p2, p3, p4, p5, theswccMethod), 2)
                Next

                ' pa, pn and pm supply the sensitivities for p1, p2 and p3 in that order. Each
                ' beta term is the residual times that sensitivity, summed over the first k points
                ' only.
                For i = 0 To k - 1
                    'Beta is the resideual  derivative of each respective parameter
                    'SIGMA(n+1-k)=(e-f(x))(df(x)/dp1)
                    beta1 += (wc(i) - GeneralCode.genu(ms(i), p1, p2, p3, p4, p5, theswccMethod)) * GeneralCode.pa(ms(i), p1, p2, p3, p4, p5, theswccMethod)
                    beta2 += (wc(i) - GeneralCode.genu(ms(i), p1, p2, p3, p4, p5, theswccMethod)) * GeneralCode.pn(ms(i), p1, p2, p3, p4, p5, theswccMethod)
                    beta3 += (wc(i) - GeneralCode.genu(ms(i), p1, p2, p3, p4, p5, theswccMethod)) * GeneralCode.pm(ms(i), p1, p2, p3, p4, p5, theswccMethod)
                Next i

                ' The factor 2 matches the derivative of a squared residual. The same doubling is
                ' applied to the new sums inside the loop, so old and new beta stay comparable
                ' when their difference is taken.
                beta1 *= 2
                beta2 *= 2
                beta3 *= 2

                'Sum up the residual deriviatives
                'This number is used to determine whether a residuals are still significantly non-zero
                chisq = Math.Abs(beta1) + Math.Abs(beta2) + Math.Abs(beta3)

                'Caluate the initial alpha martix
                If beta1 <> 0 Then
                    ' The starting matrix is diagonal and sized so that the first proposed step
                    ' moves each parameter by half its current value. For example, p1 = 10 and
                    ' beta1 = 4 give a(0,0) = 1.25, and the step -1.25 * 4 = -5 is half of p1.
                    a(0, 0) = Math.Abs(p1 / (2 * beta1))
                Else
                    ' With a zero beta, dividing by 2e-20 gives a very large entry, but its step
                    ' component is that entry times the zero beta, so the parameter does not move
                    ' on the first step.
                    a(0, 0) = Math.Abs(p1 / 0.00000000000000000002)
                End If
                a(0, 1) = 0
                a(0, 2) = 0
                a(1, 0) = 0
                If beta2 <> 0 Then
                    a(1, 1) = Math.Abs(p2 / (2 * beta2))
                Else
                    a(1, 1) = Math.Abs(p2 / 0.00000000000000000002)
                End If
                a(1, 2) = 0
                a(2, 0) = 0
                a(2, 1) = 0
                If beta3 <> 0 Then
                    a(2, 2) = Math.Abs(p3 / (2 * beta3))
                Else
                    a(2, 2) = Math.Abs(p3 / 0.00000000000000000002)
                End If

                ' The loop stops when the summed |beta| falls to betaTolerance, when the squared error
                ' falls to errorTolerance, or after nMaxIterations. Gardner uses looser limits (0.003
                ' against 0.0001).
                Do While chisq > betaTolerance And errr > errorTolerance And nIter < nMaxIterations
                    ' Each pass proposes a direction from the matrix, searches along it for a
                    ' lower error, accepts the point, and then updates the matrix from the change
                    ' in beta.
                    nIter += 1

                    'DELTA IS THE WEIGHTED VALUE OF DERIVATIVE IN EACH OF THE a DIRECTIONS
                    atry(0) = -a(0, 0) * beta1 - a(0, 1) * beta2 - a(0, 2) * beta3

                    ' Each component of the proposed direction is minus the matrix row times the
                    ' beta vector.
                    atry(1) = -a(1, 0) * beta1 - a(1, 1) * beta2 - a(1, 2) * beta3

                    atry(2) = -a(2, 0) * beta1 - a(2, 1) * beta2 - a(2, 2) * beta3

                    ' If the direction has a positive dot product with beta, all three components
                    ' are negated, so the search never proceeds along a direction that makes a
                    ' positive dot product with beta.
                    If atry(0) * beta1 + atry(1) * beta2 + atry(2) * beta3 > 0 Then
                        atry(0) = -atry(0)
                        atry(1) = -atry(1)
                        atry(2) = -atry(2)
                    End If

                    ' Starting at 2 and dividing before the first trial means the first trial
                    ' weight is 2/m_cm2. That is the full step (weight 1) while m_cm2 is 2, and
                    ' 2/3 once m_cm2 has grown to 3.
                    sngWeight = 2

                    Dim n_runs As Integer = 0

                    ' The step search tries up to 30 weights. Each weight is the previous one
                    ' divided by m_cm2, for example 1, 0.5, 0.25 and so on, and the search stops
                    ' at the first trial whose error is below errr.
                    Do
                        n_runs = n_runs + 1

                        sngWeight = sngWeight / m_cm2

                        p1_new = p1 + sngWeight * atry(0)
                        p2_new = p2 + sngWeight * atry(1)
                        p3_new = p3 + sngWeight * atry(2)

                        ' p1 must stay positive, so the weight keeps shrinking until p1_new turns
                        ' positive or the weight drops below 1e-10.
                        Do While p1_new <= 0
                            sngWeight = sngWeight / m_cm2
                            p1_new = p1 + sngWeight * atry(0)
                            p2_new = p2 + sngWeight * atry(1)
                            p3_new = p3 + sngWeight * atry(2)

                            If sngWeight < 0.0000000001 Then Exit Do
                        Loop
                        ' A non-positive current p1 leaves the step search at once, and this
                        ' trial's error is never evaluated.
                        If p1 <= 0 Then Exit Do

                        If p1_new <= min_a Then p1_new = p1
                        If p2_new <= min_b Then p2_new = p2
                        If p3_new <= min_c Then p3_new = p3

                        If p1_new >= max_a Then p1_new = p1
                        If p2_new >= max_b Then p2_new = p2
                        If p3_new >= max_c Then p3_new = p3

                        'error function generates a value for the sum of the squares of the difference between our reduced wc
                        'generated using the trial values of the parameters and the reduced wc we want to match our curve with
                        snerror_Fit = 0
                        ' This trial error uses the bounded trial values with the fixed p4 and p5
                        ' and is compared against errr in the loop condition.
                        For i = 0 To k - 1
                            snerror_Fit = snerror_Fit + Math.Pow((wc(i) - GeneralCode.genu(ms(i), p1_new, p2_new, p3_new, p4, p5, theswccMethod)), 2)
                        Next i
                    Loop While snerror_Fit >= errr And n_runs < 30

                    'Update the new value of the error variable, errr, to be carried over to the next iteration
                    errr = snerror_Fit

                    If sngWeight > 3 / 4 Then
                        atry(0) = atry(0) * sngWeight
                        atry(1) = atry(1) * sngWeight
                        atry(2) = atry(2) * sngWeight

                        For i = 0 To 2
                            For j = 0 To 2
                                a(i, j) = a(i, j) * sngWeight
                            Next j
                        Next i
                    End If

                    'Save our new values of the parameters
                    p1 = p1_new
                    p2 = p2_new
                    p3 = p3_new

                    'We will estimate new residuals using these new values of a
                    sngWeightedSumA = 0
                    sngWeightedSumB = 0
                    sngWeightedSumC = 0

                    ' The beta sums are recomputed at the accepted parameters. The difference
                    ' between these new sums and the old beta drives the matrix update.
                    For i = 0 To k - 1
                        sngWeightedSumA = sngWeightedSumA + (wc(i) - GeneralCode.genu(ms(i), p1, p2, p3, p4, p5, theswccMethod)) * GeneralCode.pa(ms(i), p1, p2, p3, p4, p5, theswccMethod)
                        sngWeightedSumB = sngWeightedSumB + (wc(i) - GeneralCode.genu(ms(i), p1, p2, p3, p4, p5, theswccMethod)) * GeneralCode.pn(ms(i), p1, p2, p3, p4, p5, theswccMethod)
                        sngWeightedSumC = sngWeightedSumC + (wc(i) - GeneralCode.genu(ms(i), p1, p2, p3, p4, p5, theswccMethod)) * GeneralCode.pm(ms(i), p1, p2, p3, p4, p5, theswccMethod)
                    Next i

                    sngWeightedSumA = sngWeightedSumA * 2
                    sngWeightedSumB = sngWeightedSumB * 2
                    sngWeightedSumC = sngWeightedSumC * 2

                    ' atry becomes the step minus the matrix applied to the change in beta, and
                    ' sngNum is its dot product with that change. Both feed the rank-one update
                    ' below.
                    atry(0) = atry(0) - a(0, 0) * (sngWeightedSumA - beta1) - a(0, 1) * (sngWeightedSumB - beta2) - a(0, 2) * (sngWeightedSumC - beta3)
                    atry(1) = atry(1) - a(1, 0) * (sngWeightedSumA - beta1) - a(1, 1) * (sngWeightedSumB - beta2) - a(1, 2) * (sngWeightedSumC - beta3)
                    atry(2) = atry(2) - a(2, 0) * (sngWeightedSumA - beta1) - a(2, 1) * (sngWeightedSumB - beta2) - a(2, 2) * (sngWeightedSumC - beta3)

                    sngNum = atry(0) * (sngWeightedSumA - beta1) + atry(1) * (sngWeightedSumB - beta2) + atry(2) * (sngWeightedSumC - beta3)

                    ' These two norms turn sngNum into the cosine of the angle between atry and
                    ' the change in beta, so the test below does not depend on scale.
                    sngDeriv_new = Math.Sqrt((atry(0) * atry(0)) + (atry(1) * atry(1)) + (atry(2) * atry(2)))
                    sngDeriv_old = Math.Sqrt(((sngWeightedSumA - beta1) * (sngWeightedSumA - beta1)) + ((sngWeightedSumB - beta2) * (sngWeightedSumB - beta2)) + ((sngWeightedSumC - beta3) * (sngWeightedSumC - beta3)))

                    'Update values of residual derivative (beta) to current value
                    beta1 = sngWeightedSumA
                    beta2 = sngWeightedSumB
                    beta3 = sngWeightedSumC

                    chisq = Math.Abs(beta1) + Math.Abs(beta2) + Math.Abs(beta3)

                    'CALCULUTE EPSILON
                    If sngDeriv_new = 0 Or sngDeriv_old = 0 Then
                        ' When either vector has zero length, the cosine is replaced by sngNum
                        ' over 1e-20. Its sign alone then decides between the reset and the
                        ' update, and a zero sngNum leads to the reset.
                        sngWeight = sngNum / 0.00000000000000000001
                    Else
                        sngWeight = sngNum / (sngDeriv_new * sngDeriv_old)
                    End If

                    'EPSILON IS THE ANGLE BETWEEN THE OLD AND NEW FIRST DERIVATIVES.  IT IS A CHECK TO SEE IF THE ANGLE
                    'BETWEEN THE TWO IS BECOMING SMALL
                    If sngWeight < 0.000001 Or n_runs >= 20 Then
                        'FINAL CALCULATION OF ALPHA(I,J) MATRIX
                        If beta1 <> 0 Then
                            ' The reset rebuilds the same diagonal matrix as before the loop, from
                            ' the current parameters and beta. It happens when the cosine is below
                            ' 1e-6, including any negative value, or when the step search needed
                            ' 20 or more trials.
                            a(0, 0) = Math.Abs(p1 / (2 * beta1))
                        Else
                            a(0, 0) = Math.Abs(p1 / 0.00000000000000000002)
                        End If
                        a(0, 1) = 0
                        a(0, 2) = 0
                        a(1, 0) = 0
                        If beta2 <> 0 Then
                            a(1, 1) = Math.Abs(p2 / (2 * beta2))
                        Else
                            a(1, 1) = Math.Abs(p2 / 0.00000000000000000002)
                        End If
                        a(1, 2) = 0
                        a(2, 0) = 0
                        a(2, 1) = 0
                        If beta3 <> 0 Then
                            a(2, 2) = Math.Abs(p3 / (2 * beta3))
                        Else
                            a(2, 2) = Math.Abs(p3 / 0.00000000000000000002)
                        End If
                    Else

                        'Calculate new alpha matrix
                        a(0, 0) = a(0, 0) + atry(0) * atry(0) / sngNum
                        ' This is a symmetric rank-one correction: a plus atry times the transpose
                        ' of atry, divided by sngNum. The test just above keeps sngNum from being
                        ' zero or negative here.
                        a(1, 1) = a(1, 1) + atry(1) * atry(1) / sngNum
                        a(2, 2) = a(2, 2) + atry(2) * atry(2) / sngNum

                        a(0, 1) = a(0, 1) + atry(0) * atry(1) / sngNum
                        a(0, 2) = a(0, 2) + atry(0) * atry(2) / sngNum
                        a(1, 2) = a(1, 2) + atry(1) * atry(2) / sngNum

                        ' The lower triangle is copied from the upper triangle so the matrix stays
                        ' symmetric.
                        a(1, 0) = a(0, 1)
                        a(2, 0) = a(0, 2)
                        a(2, 1) = a(1, 2)

                    End If

                    ' Every 25 iterations the divisor grows by 1, up to 20, so later step searches
                    ' shrink the weight faster and start from a smaller first weight. For Gardner
                    ' the divisor stays at 2.
                    If nIter Mod 25 = 0 And m_cm2 < 20 And theswccMethod <> SVFlux.SWCC.SWCC_METHOD.Gardner Then
                        m_cm2 = m_cm2 + 1
                    End If

                    ' A progress value is written every 10th iteration. A zero sngSStot gives an
                    ' infinite or undefined Double here, not an exception, and the value is
                    ' replaced after the loop only when sngSStot is positive.
                    If nIter Mod 10 = 0 Then
                        fCorrectedError = 1 - errr / sngSStot
                    End If

                Loop

                If Not blnHigh_Suction Then
                    Line_type = 1
                End If

                ' The final fCorrectedError works like a coefficient of determination. For
                ' example, errr = 0.02 and sngSStot = 0.5 give 1 - 0.04 = 0.96.
                If sngSStot > 0 Then
                    fCorrectedError = 1 - errr / sngSStot

                    'Determine Air Entry Value
                    If blnPeltatraBiModalCurveIndex8 AndAlso xtmp IsNot Nothing AndAlso ytmp IsNot Nothing Then
                        ' k is replaced by the count that Digi_SWCC returns for the resampled
                        ' fitted curve. With the bimodal flag and both lists supplied, the
                        ' resampling goes into xtmp and ytmp; otherwise it goes into ms and wc.
                        k = SYMENIAGraphRoutines.Digi_SWCC(unitType, currentSoil, 1.0, p1, p2, p3, p4, theswccMethod, nPts, xtmp, ytmp, False, Double.MinValue, Double.MinValue, Double.MinValue, Double.MinValue)
                    Else
                        k = SYMENIAGraphRoutines.Digi_SWCC(unitType, currentSoil, 1.0, p1, p2, p3, p4, theswccMethod, nPts, ms, wc, False, Double.MinValue, Double.MinValue, Double.MinValue, Double.MinValue)
                    End If

                    ' Three or more resampled points are needed. With fewer, bc and bg keep their
                    ' default of 0, so sngAEV and m_steep become 0.
                    If k > 2 Then GeneralCode.Determine_AirEntry_Generic(k, ms, wc, bc, ap, ar, bg, Nothing)

                    sngAEV = bc
                    m_steep = bg

                End If

                ' This scaling by the reciprocal pairs with the scaling by Theta_S before the fit.
                ' The exception path skips it.
                GeneralCode.Normalize(wc, 1 / Theta_S)

                nIterations = nIter

            Catch ex As Exception
                ErrorMsg.Add(ex.ToString())
                ' On failure the exception text goes to ErrorMsg and -1 is returned. nIterations
                ' is then not written.
                Curve_Fit = -1
                Exit Function
            End Try

            Curve_Fit = nIterations
        End Function

        ''' <summary>
        ''' Curve_Fit with the residual p4 fitted as well: a golden-section search on p4 between 0
        ''' and the smallest normalized data value, each trial a three-parameter Curve_Fit on copies
        ''' of the points from the same starting p1 to p3. The best p4 is then fitted once more for
        ''' the outputs. Returns what Curve_Fit returns.
        ''' </summary>
        Private Shared Function Curve_Fit_4parameter(ByVal unitType As GeneralDEF.UNIT_TYPE, ByVal currentSoil As OneSoil, ByVal nCurveType As Integer, ByVal k As Integer, ByVal ms As List(Of Double), ByVal wc As List(Of Double), ByVal Theta_S As Double, ByRef p1 As Double, ByRef p2 As Double, ByRef p3 As Double, ByRef p4 As Double, ByRef p5 As Double, ByVal theswccMethod As SVFlux.SWCC.SWCC_METHOD, ByRef errr As Double, ByVal nMaxIterations As Integer, ByRef nIterations As Integer, ByRef sngAEV As Double, ByRef m_steep As Double, ByRef fCorrectedError As Double, ByVal nPts As Integer, Optional xtmp As List(Of Double) = Nothing, Optional ytmp As List(Of Double) = Nothing) As Integer
            ' Curve_Fit overwrites its ByRef parameters, so the starting p1, p2, p3 and p5 are
            ' captured once. Every trial then starts from the same point, and the caller's p1 to
            ' p3 stay untouched until the final call.
            Dim p0() As Double = {p1, p2, p3, p5}
            Dim trial = Function(r As Double) As Double
                            Dim a As Double = p0(0), b As Double = p0(1), c As Double = p0(2), d As Double = p0(3), e, aev, slope, fc As Double, it As Integer
                            ' Each trial gets fresh copies of ms and wc, because Curve_Fit scales
                            ' and may resample the lists it is given. Only the error output is
                            ' used; the other outputs go to locals and are discarded.
                            Curve_Fit(unitType, currentSoil, nCurveType, k, New List(Of Double)(ms), New List(Of Double)(wc), Theta_S, a, b, c, r, d, theswccMethod, e, nMaxIterations, it, aev, slope, fc, nPts)
                            Return e
                        End Function
            ' The upper bound is the smallest of the first k water contents divided by Theta_S,
            ' floored at 0. With k of 0, Min throws and nothing catches it here.
            Dim lo As Double = 0, hi As Double = Math.Max(0, wc.Take(k).Min() / Theta_S)
            ' g is about 0.618. Each round keeps that fraction of the interval.
            Dim g As Double = (Math.Sqrt(5) - 1) / 2
            ' After 15 rounds the interval is about 0.618^15, roughly 0.00073, of its first width.
            ' For example, hi = 0.2 ends near 0.00015 wide. Each round calls trial twice, so the
            ' search costs 30 fits before the final one.
            For i As Integer = 1 To 15
                Dim x1 As Double = hi - g * (hi - lo), x2 As Double = lo + g * (hi - lo)
                ' The side with the lower error is kept, and a tie keeps the lower part of the
                ' interval.
                If trial(x1) <= trial(x2) Then hi = x2 Else lo = x1
            Next
            p4 = (lo + hi) / 2
            ' The final fit runs on the caller's own lists with the chosen p4 and writes every
            ' output. Because the flag is False, the resampling for the air-entry value goes into
            ' ms and wc.
            Return Curve_Fit(unitType, currentSoil, nCurveType, k, ms, wc, Theta_S, p1, p2, p3, p4, p5, theswccMethod, errr, nMaxIterations, nIterations, sngAEV, m_steep, fCorrectedError, nPts, False, xtmp, ytmp)
        End Function



#Region "STORAGE SUBROUTINES ---------------------------------------------------"
        ''' <summary>
        ''' Stores the fit results on SeepSoilB when blnSet is True. Otherwise it resets the same
        ''' fields to Double.MinValue with swcc_fit False. nIterations is accepted but not stored.
        ''' </summary>
        Private Shared Sub Put_Burdine(ByVal blnSet As Boolean, ByVal ab As Double, ByVal nb As Double, ByVal vwc As Double, ByVal sngError As Double, ByVal blnFit As Boolean, ByVal nIterations As Integer, ByVal AEV As Double,
                         ByVal slope As Double, ByRef aSoil As OneSoil)
            If blnSet Then
                aSoil.SeepSoilB.ab = ab
                aSoil.SeepSoilB.nb = nb
                aSoil.SeepSoilB.Residual_VWC = vwc
                aSoil.SeepSoilB.error = sngError
                aSoil.SeepSoilB.AEV = AEV
                aSoil.SeepSoilB.swcc_fit = blnFit
                aSoil.SeepSoilB.Max_Slope = slope
            Else
                aSoil.SeepSoilB.ab = Double.MinValue
                aSoil.SeepSoilB.nb = Double.MinValue
                aSoil.SeepSoilB.Residual_VWC = Double.MinValue
                aSoil.SeepSoilB.error = Double.MinValue
                aSoil.SeepSoilB.AEV = Double.MinValue
                aSoil.SeepSoilB.swcc_fit = False
                aSoil.SeepSoilB.Max_Slope = Double.MinValue
            End If
        End Sub


        ''' <summary>
        ''' Finds a split point in the points sorted by water content. The drier tail and the wetter
        ''' head are fitted separately, and the split with the smallest summed error is kept. It
        ''' refits the winning split, runs a full-range fit for the first three parameters and
        ''' stores everything on SeepSoilFB. Returns True after storing, and False with a message
        ''' when satVWC is invalid or fewer than 3 points exist.
        ''' </summary>
        Private Shared Function Control_Peltatra_Bimodal(ByVal nCurveType As Integer, ByRef aSoil As OneSoil, ByVal formTitleText As String) As Boolean

            Dim SWCC_Pts As Integer = SYMENIAGraphRoutines.GRAPH_PROPERTIES.CurveFit_Points

            'Only one bimodal curve fit method
            Dim afb, nfb, mfb, jfb, kfb, lfb As Double
            Dim fxParam4, Residual As Double
            Dim nIndex As Integer
            Dim theErrorIndex, PEF_Error, bimodal_error_general As Double
            Dim A_last, A_base As Double
            Dim AEV, Slope, sngError As Double
            Dim m, n, n_max_pts As Integer
            Dim paramB, LowVol, error_low As Double
            Dim A_max, A_min As Double
            Dim listA, listB As List(Of Double)

            ' For example, satVWC 0.40 against a measured maximum of 0.45 differs by 0.05/0.45,
            ' about 11%, which is above 5%, so a warning is added. The fit still goes on.
            Dim acceptable_difference_as_proportion As Double = 0.05         'percent different to throw an error

            ErrorMsg.Clear()

            If aSoil.SoilSettings_General.IssatVWCValid() Then
                Dim ms1 As New List(Of Double)
                Dim wc1 As New List(Of Double)
                'convert from experimental to theoretical, vwc will be from 0 to 1
                n_max_pts = SVFlux.SWCCEstimation.Digi_SWCC_ESTIMATION(aSoil, aSoil.SeepSoilFB.Source, ms1, wc1, "SATURATION")

                ' Three points is the hard minimum here. The split search itself needs more, since
                ' it only runs when n_max_pts exceeds 6.
                If n_max_pts >= 3 Then
                    SYMENIAUtilities.Algorithms.Bubble_Sort_Descending_ForDoubleList(ms1.Count, ms1, wc1)
                    listA = New List(Of Double)
                    listB = New List(Of Double)

                    Dim num As Integer

                    If aSoil.SeepSoilFB.Source = SVFlux.SWCCEstimation.SWCC_ESTIMATION.EXPERIMENTAL Then

                        Dim max_vwc As Double = SYMENIAUtilities.Miscelllaneous.GetMaxValueFromListD(aSoil.SoilData.VoledWater_Content)
                        If Not wc1 Is Nothing AndAlso wc1.Count > 0 _
                        AndAlso (Math.Abs(aSoil.SoilSettings_General.satVWC - max_vwc) / max_vwc) > acceptable_difference_as_proportion Then       'if the satvwc is radically different to the absolute max then throw a warning, we will still use satvwc for all our conversaions

                            ErrorMsg.Add(GlobalSettings.Language.Translate("TR_PoorFitOfSWCCDataMayOccurBecauseTheDifferenceBetweenThefirstSWCCDataPointAndTheEnteredSaturatedVWCValueIsgreaterThan{param1}Percent", (acceptable_difference_as_proportion * 100).ToString(), Nothing, Nothing, Nothing, Nothing))

                        End If
                    End If
                    ' The saturated water content is converted to a gravimetric value and then to
                    ' the saturation basis. The full-range fit at the end uses this as its
                    ' Theta_S.
                    Dim swcc_satGWC As Double = GeneralCode.GWCConvert2Satruation(GeneralCode.VWCConvert2GWC(aSoil.SoilSettings_General.satVWC, aSoil.SoilSettings_General.SpecificGravity, aSoil.SoilSettings_General.VoidRatio), aSoil.SoilSettings_General.SpecificGravity, aSoil.SoilSettings_General.VoidRatio)
                    'just sort in case of rescaling of vwc - ensure that order by suction with no duplicates
                    If n_max_pts > 0 Then
                        GeneralCode.Normalize(wc1, swcc_satGWC)
                        SYMENIAUtilities.Algorithms.Bubble_Sort_Descending_ForDoubleList(ms1.Count, wc1, ms1)
                    End If

                    ' An upper limit of 1,000,000 kPa is passed as p5 to every fit in this routine
                    ' and converted when the soil uses Imperial units.
                    A_max = 1000000        '1,000,000 kPa
                    'Set the units of A_max if the user has the units set to Imperial
                    If aSoil.SoilUnit = GeneralDEF.UNIT_TYPE.IMPERIAL Then
                        A_max = GeneralDEF.UNITS.ConvertUnits("Stress", False, A_max)
                    End If

                    ' num holds the candidate count n_max_pts - 6, so no splits are tried with
                    ' fewer than 7 points. num is also passed to Curve_Fit as its ByRef iteration
                    ' output, so after the first fit it holds an iteration count. The For bound
                    ' below was evaluated once, so the number of candidates does not change.
                    num = n_max_pts - 6

                    'Initialize
                    A_min = 999999        'this will be the best point for fitting number of times ave. deviates
                    paramB = 3000
                    error_low = 0

                    For m = 1 To num

                        ' The starting values are reset for every candidate because each Curve_Fit
                        ' call overwrites them through ByRef.
                        afb = 12
                        nfb = 1
                        mfb = 1
                        jfb = 100
                        kfb = 1
                        lfb = 0.8

                        ' Split indices run from 2 to n_max_pts - 5. For example, 10 points give
                        ' num = 4 and try n = 2, 3, 4, 5.
                        n = 1 + m
                        LowVol = wc1(n)

                        ' A split is only considered when the water content at the split lies
                        ' strictly between 0.1 and 0.9.
                        If LowVol > 0.1 AndAlso LowVol < 0.9 Then

                            ' The tail segment starting at index n, with n_max_pts - n points,
                            ' goes into listA and listB. Its value range must exceed 0.1 before it
                            ' is fitted.
                            GeneralCode.List_Transfer(listA, listB, ms1, wc1, n, n_max_pts - n)
                            GeneralCode.Array_Range(n_max_pts - n, listB, A_last, A_base)

                            If A_base - A_last > 0.1 Then

                                ' The tail values are rescaled by LowVol and 1.0 before fitting,
                                ' and the tail is fitted with the PeltatraBimodal method, with
                                ' paramB as p4 and 100 iterations.
                                GeneralCode.Normalize_Min(n_max_pts - n, listB, LowVol, 1.0)


                                Curve_Fit( _
                                    aSoil.SoilUnit, _
                                    aSoil, _
                                    nCurveType, _
                                    n_max_pts - n, _
                                    New List(Of Double)(listA), _
                                    New List(Of Double)(listB), _
                                    1.0, _
                                    afb, nfb, mfb, paramB, A_max, _
                                    SVFlux.SWCC.SWCC_METHOD.PeltatraBimodal, _
                                    theErrorIndex, 100, _
                                    num, AEV, Slope, sngError, SWCC_Pts, _
                                    False, Nothing, Nothing)


                                ' The head segment holds the first n points, the wetter side after
                                ' sorting. It is scaled by LowVol and fitted with PEF from the
                                ' jfb, kfb, lfb starting values.
                                GeneralCode.List_Transfer(listA, listB, ms1, wc1, 0, n)
                                GeneralCode.Array_Range(n, listB, A_last, A_base)

                                If A_base - A_last > 0.1 Then

                                    GeneralCode.Normalize(n, listB, LowVol)

                                    ' In Visual Basic, wrapping PEF_Error in parentheses passes a
                                    ' copy, so Curve_Fit's error output is not written back to
                                    ' PEF_Error.
                                    Curve_Fit( _
                                    aSoil.SoilUnit, _
                                    aSoil, _
                                    nCurveType, _
                                    n, _
                                    New List(Of Double)(listA), _
                                    New List(Of Double)(listB), _
                                    1.0, _
                                    jfb, kfb, lfb, paramB, A_max, _
                                    SVFlux.SWCC.SWCC_METHOD.PEF, _
                                    (PEF_Error), 100, _
                                    num, _
                                    AEV, _
                                    Slope, sngError, SWCC_Pts, _
                                    True, Nothing, Nothing)

                                    ' The split with the smallest summed tail and head error wins.
                                    ' Its index and the water content at the split are remembered
                                    ' for the final fit.
                                    If theErrorIndex + PEF_Error < A_min Then
                                        A_min = theErrorIndex + PEF_Error
                                        nIndex = n
                                        error_low = LowVol
                                    End If

                                End If

                            End If

                        End If ' end if concept valid

                    Next m

                    'Special get the final bimodal fit done last
                    If A_min <> 999999 Then
                        ' A_min still holding 999999 means no split qualified, and this refit is
                        ' skipped. In that case afb to lfb and bimodal_error_general are never
                        ' assigned and stay 0.
                        n = nIndex
                        LowVol = error_low
                        ' FBS stores the water-content share above the split, for example 1 - 0.35
                        ' = 0.65.
                        aSoil.SeepSoilFB.FBS = 1 - LowVol

                        GeneralCode.List_Transfer(listA, listB, ms1, wc1, n, n_max_pts - n)
                        GeneralCode.Normalize_Min(n_max_pts - n, listB, LowVol, 1.0)
                        ' The tail is refitted with PEF and 200 iterations, starting from the afb,
                        ' nfb, mfb values left by the last candidate fit, not from the fixed
                        ' starting values.
                        Curve_Fit( _
                        aSoil.SoilUnit, _
                        aSoil, _
                        nCurveType, _
                        n_max_pts - n, _
                        New List(Of Double)(listA), _
                        New List(Of Double)(listB), _
                        1.0, _
                        afb, nfb, mfb, paramB, A_max, _
                        SVFlux.SWCC.SWCC_METHOD.PEF, _
                        (theErrorIndex), _
                        200, _
                        num, _
                        AEV, _
                        Slope, (sngError), SWCC_Pts, _
                        False, Nothing, Nothing)

                        GeneralCode.List_Transfer(listA, listB, ms1, wc1, 0, n)
                        GeneralCode.Normalize(n, listB, LowVol)

                        ' la and lb are sorted copies of the head segment, ordered by descending
                        ' water content. With the flag True, Curve_Fit resamples into them instead
                        ' of into its own list copies.
                        Dim la, lb As List(Of Double)
                        la = New List(Of Double)(listA)
                        lb = New List(Of Double)(listB)
                        If la.Count > 0 AndAlso lb.Count > 0 Then
                            SYMENIAUtilities.Algorithms.Bubble_Sort_Descending_ForDoubleList(la.Count, lb, la)
                        End If

                        ' The head fit runs twice with the same arguments. The second run starts
                        ' from the jfb, kfb and lfb that the first run wrote back, so it continues
                        ' from where the first stopped.
                        Curve_Fit( _
                        aSoil.SoilUnit, _
                        aSoil, _
                        nCurveType, _
                        n, _
                        New List(Of Double)(listA), _
                        New List(Of Double)(listB), _
                        1.0, _
                        jfb, kfb, lfb, paramB, A_max, _
                        SVFlux.SWCC.SWCC_METHOD.PEF, _
                        (PEF_Error), 200, num, AEV, Slope, sngError, SWCC_Pts, _
                        True, la, lb)

                        Curve_Fit( _
                        aSoil.SoilUnit, _
                        aSoil, _
                        nCurveType, _
                        n, _
                        New List(Of Double)(listA), _
                        New List(Of Double)(listB), _
                        1.0, _
                        jfb, kfb, lfb, paramB, A_max, _
                        SVFlux.SWCC.SWCC_METHOD.PEF, _
                        (PEF_Error), 200, num, AEV, Slope, sngError, SWCC_Pts, _
                        True, la, lb)

                        'bimodal_error_general is the error of the bimodal with respect to the actual points on the swcc displayed, not only those on the fit-lines
                        bimodal_error_general = GeneralCode.Bimodal_SWCC_Error(n_max_pts, wc1, ms1, 1.0, afb, nfb, mfb, jfb, kfb, lfb, paramB, 1.0 - LowVol)
                    End If

                    ' This check only warns; the Peltatra and Xing fit below runs regardless.
                    If ms1.Count < 7 Then             '7 is the minimum number of points our method needs
                        ErrorMsg.Add(GlobalSettings.Language.Translate("MustHaveAtLeast{param1}SWCCDataPointsToRun", CStr(7), Nothing, Nothing, Nothing, Nothing))
                    End If

                    ' This fit writes its results into afb, nfb and mfb, which are the values
                    ' Put_Peltatra_Bimodal stores below; bimodal_error_general was computed before
                    ' it. fxParam4 is never assigned, so it enters as 0.
                    Curve_Fit( _
                    aSoil.SoilUnit, _
                    aSoil, _
                    nCurveType, _
                    n_max_pts, _
                    New List(Of Double)(ms1), _
                    New List(Of Double)(wc1), _
                    swcc_satGWC, _
                    afb, nfb, mfb, fxParam4, A_max, _
                    SVFlux.SWCC.SWCC_METHOD.PeltatraAndXing, _
                    Residual, _
                    150, _
                    num, _
                    AEV, _
                    Slope, sngError, SWCC_Pts, _
                    False, Nothing, Nothing)

                    ' Stored values: afb, nfb and mfb come from the full-range fit above, jfb, kfb
                    ' and lfb from the head refits, and the error from the all-points bimodal
                    ' check. Residual_VWC receives satVWC.
                    Put_Peltatra_Bimodal(aSoil, True, afb, nfb, mfb, jfb, kfb, lfb, bimodal_error_general, aSoil.SoilSettings_General.satVWC, True, num, AEV)

                    Control_Peltatra_Bimodal = True
                    Exit Function


                Else
                    ErrorMsg.Add(GlobalSettings.Language.Translate("MustHaveAtLeast{param1}SWCCDataPointsToRun", CStr(3), Nothing, Nothing, Nothing, Nothing))
                End If
            Else
                ErrorMsg.Add(GlobalSettings.Language.Translate("Saturated vwc must be present in Material Properties dialog!", Nothing, Nothing, Nothing, Nothing, Nothing))
            End If


            Control_Peltatra_Bimodal = False
        End Function

        ''' <summary>
        ''' Writes the six bimodal parameters, Residual_VWC, the error and the fit flag when blnSet
        ''' is True. Otherwise it resets them to Double.MinValue. Only the reset branch touches AEV,
        ''' and nIterations is not stored.
        ''' </summary>
        Private Shared Sub Put_Peltatra_Bimodal(ByRef aSoil As OneSoil, ByVal blnSet As Boolean, ByVal afb As Double, ByVal nfb As Double, ByVal mfb As Double, ByVal jfb As Double, ByVal kfb As Double, ByVal lfb As Double, ByVal dblError As Double,
                         ByVal vwc As Double, ByVal blnFit As Boolean, ByVal nIterations As Integer, ByVal AEV As Double)
            If blnSet Then
                aSoil.SeepSoilFB.afb = afb
                aSoil.SeepSoilFB.nfb = nfb
                aSoil.SeepSoilFB.mfb = mfb
                aSoil.SeepSoilFB.jfb = jfb
                aSoil.SeepSoilFB.kfb = kfb
                aSoil.SeepSoilFB.lfb = lfb
                aSoil.SeepSoilFB.Residual_VWC = vwc
                aSoil.SeepSoilFB.error = dblError
                aSoil.SeepSoilFB.swcc_fit = blnFit
            Else
                aSoil.SeepSoilFB.afb = Double.MinValue
                aSoil.SeepSoilFB.nfb = Double.MinValue
                aSoil.SeepSoilFB.mfb = Double.MinValue
                aSoil.SeepSoilFB.jfb = Double.MinValue
                aSoil.SeepSoilFB.kfb = Double.MinValue
                aSoil.SeepSoilFB.lfb = Double.MinValue
                aSoil.SeepSoilFB.Residual_VWC = Double.MinValue
                aSoil.SeepSoilFB.error = Double.MinValue
                aSoil.SeepSoilFB.AEV = Double.MinValue
                aSoil.SeepSoilFB.swcc_fit = False
            End If
        End Sub

        ''' <summary>
        ''' Builds a linear-interpolation curve from the estimation points by stepping suction from
        ''' the lower to the upper fit limit. It then finds the air-entry value from the sampled
        ''' points and stores it with Put_Linear.
        ''' </summary>
        Private Shared Function Control_Linear(ByRef aSoil As OneSoil, ByRef objSYMENIAModel As SYMENIA.Model.LanroRenModel) As Boolean

            Dim SWCC_Pts As Integer = SYMENIAGraphRoutines.GRAPH_PROPERTIES.CurveFit_Points
            Dim acceptable_difference_as_proportion As Double = 0.05         'percent different to throw an error

            Dim iterations As Integer

            Dim SuctionListInit, VolListInit As List(Of Double)

            Dim max_vol As Double
            Dim current_suction As Double
            Dim iterate_suction As Double
            Dim LinearValue As Double

            Dim log_max_suction, log_min_suction As Double
            Dim vol_list_I, suction_list_I As List(Of Double)
            Dim bg, ar, ab, bc As Double

            vol_list_I = New List(Of Double)
            suction_list_I = New List(Of Double)
            ErrorMsg.Clear()

            ' The linear results are cleared first, so any path that skips the sampling leaves
            ' them cleared.
            Put_Linear(False, 0, 0, False, 0, 0, aSoil)

            SuctionListInit = New List(Of Double)
            VolListInit = New List(Of Double)

            'get and refine values from the experimental data
            Dim nPoints As Integer = SVFlux.SWCCEstimation.Digi_SWCC_ESTIMATION(aSoil, aSoil.SeepSoilFX.Source, SuctionListInit, VolListInit, "SATURATION")
            ' The points are ordered by descending suction before LinearInterpolation.LinearFit
            ' reads them.
            SYMENIAUtilities.Algorithms.Bubble_Sort_Descending_ForDoubleList(SuctionListInit.Count, SuctionListInit, VolListInit)
            ' Sampling needs at least 3 points and an experimental source on SeepSoilL. Otherwise
            ' the routine still returns True with the cleared results.
            If nPoints >= 3 AndAlso aSoil.SeepSoilL.Source = SVFlux.SWCCEstimation.SWCC_ESTIMATION.EXPERIMENTAL Then
                'if issat and rmse are off then throw error
                max_vol = SYMENIAUtilities.Miscelllaneous.GetMaxValueFromListD(aSoil.SoilData.VoledWater_Content)
                If Not VolListInit Is Nothing AndAlso VolListInit.Count > 0 _
                    AndAlso (Math.Abs(aSoil.SoilSettings_General.satVWC - max_vol) / max_vol) > acceptable_difference_as_proportion Then    'if the satvwc is radically different to the absolute max then throw a warning, we will still use satvwc for all our conversaions

                    ErrorMsg.Add(GlobalSettings.Language.Translate("TR_PoorFitOfSWCCDataMayOccurBecauseTheDifferenceBetweenThefirstSWCCDataPointAndTheEnteredSaturatedVWCValueIsgreaterThan{param1}Percent", (acceptable_difference_as_proportion * 100).ToString(), Nothing, Nothing, Nothing, Nothing))

                End If

                Dim A_last, A_base As Double
                Dim highVolLinear As Double
                Dim blnLog_Scale As Boolean
                GeneralCode.Get_FitEstimationLimits(SVFlux.SWCC.SWCC_METHOD.Linear, aSoil.SoilUnit, aSoil, A_last, A_base, highVolLinear, blnLog_Scale)

                ' On a log scale the step is a fixed increment of the natural log. For example,
                ' limits of 1 and 1,000,000 with 100 points give a step of ln(1e6)/100, about
                ' 0.138, so each sample's suction is about 1.148 times the previous one. A
                ' non-positive A_last makes Math.Log return negative infinity or NaN.
                If blnLog_Scale Then
                    log_max_suction = Math.Log(A_base)
                    log_min_suction = Math.Log(A_last)
                    iterate_suction = (log_max_suction - log_min_suction) / SWCC_Pts
                Else
                    iterate_suction = (A_base - A_last) / SWCC_Pts
                End If

                current_suction = A_last
                ' The loop collects at most SWCC_Pts samples. iterations starts at its default of
                ' 0.
                Do While current_suction <= A_base And iterations < SWCC_Pts
                    'Put swcc_vol and swcc_suction into a dataseries to be displayed later
                    LinearValue = LinearInterpolation.LinearFit(current_suction, SuctionListInit, VolListInit)
                    ' Negative interpolated values are clamped to 0, and any value below 0.0001
                    ' ends the sampling, so the curve stops where the water content runs out.
                    If LinearValue < 0 Then
                        LinearValue = 0
                    End If
                    If LinearValue < 0.0001 Then
                        Exit Do
                    End If

                    ' vol_list_I receives the suction and suction_list_I the interpolated value.
                    ' This is the suction-first order that Curve_Fit also uses for
                    ' Determine_AirEntry_Generic.
                    vol_list_I.Add(current_suction)
                    suction_list_I.Add(LinearValue)
                    iterations = iterations + 1
                    ' Once a sample has been taken exactly at A_base, the loop ends.
                    If current_suction = A_base Then
                        Exit Do
                    End If
                    If blnLog_Scale Then
                        current_suction = Math.Exp(Math.Log(current_suction) + iterate_suction)
                    Else
                        current_suction = current_suction + iterate_suction
                    End If

                    'don't want to overshoot the fit curve
                    If current_suction > A_base Then
                        ' An overshoot is clamped so the next sample lands exactly on A_base and
                        ' does not pass the fit limit.
                        current_suction = A_base
                    End If
                Loop

                'Calculate AEV with actual suction values
                If vol_list_I.Count > 2 Then
                    ' The air-entry search needs at least 3 samples. With fewer, bg and bc stay 0
                    ' when Put_Linear stores them.
                    GeneralCode.Determine_AirEntry_Generic(vol_list_I.Count, vol_list_I, suction_list_I, bg, ar, ab, bc, Nothing)
                End If

                Put_Linear(True, 1, 0, True, bg, bc, aSoil)

            End If


            ' True is returned on every path, including when no sampling took place.
            Control_Linear = True
        End Function


#End Region



    End Class


End Class
End Namespace
