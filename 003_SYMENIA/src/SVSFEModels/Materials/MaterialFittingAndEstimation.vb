' Fits and summarizes grain-size distribution curves for soil materials. Curve_Fit_Grainsize moves
' three parameters of the unimodal genu_g curve towards measured size and percent-passing points.
' It uses a line search along a direction built from a variable-metric matrix, then reports the
' remaining squared error and an R-squared. The three Cal_Percentage_ functions return one flat
' list from fitted unimodal parameters, fitted bimodal parameters or raw points. For the curves,
' that list holds clay, silt, sand and gravel shares for USCS, USDA and AASHTO, followed by eleven
' diameters in ascending passing fraction. Calc_Mode picks the x value where y drops most sharply
' between neighbouring points.
Option Strict On
#Region "Imports"

Imports System.Math

Imports SYMENIA.Utilities
#End Region 'Imports

Namespace SVSFEModels.Materials
Partial Public Class MaterialFittingAndEstimation
#Region "Functions"

    Partial Public Class GrainsizeDistributionMethods

#Region "Members"
#End Region 'Members

#Region "Grain Size Curve Fitting"

        ''' <summary>
        ''' Refines p1, p2 and p3 in place against the first K points of ms and wc, with p4 and sGs
        ''' held fixed; K must not exceed the count of either list. dblMaxa is the exclusive upper
        ''' bound for p1. On return, errr holds the final sum of squared residuals and dblRsquared
        ''' holds 1 - errr/dSStot.
        ''' </summary>
        Private Shared Function Curve_Fit_Grainsize(ByVal nIterations As Integer, ByVal nDest As Integer, ByVal K As Integer, ByVal ms As List(Of Double), ByVal wc As List(Of Double), ByRef p1 As Double, ByRef p2 As Double, ByRef p3 As Double, ByRef p4 As Double, ByVal sGs As Double, ByRef errr As Double, ByRef dblRsquared As Double, ByVal dblMaxa As Double, ByRef iter As Integer) As Boolean
            Dim i As Integer
            Dim j As Integer
            ' Static, so these arrays keep their storage between calls and are shared by every
            ' caller. All nine entries of matrix_dq are reset below, and p is written at Label_1
            ' before any read, so nothing from an earlier call is used.
            Static matrix_dq(3, 3) As Double
            Static p(3) As Double
            Dim dalfa As Double
            Dim dqq As Double
            Dim dpp As Double
            Dim dmm As Double
            Dim dpa As Double
            Dim dpn As Double
            Dim dpm As Double
            Dim daa As Double
            Dim dbb As Double
            Dim dcc As Double
            Dim dCha As Double
            Dim temper As Double
            Dim dess As Double
            Dim rho As Double
            Dim d0 As Double
            Dim FTOL As Double
            Dim errTol As Double
            Dim Cflag As Integer
            Dim stepCount As Integer
            Dim iteration As Integer
            Curve_Fit_Grainsize = False
            ' Replaces a zero sum or zero norm in divisions, so a flat direction gets a very large
            ' diagonal scale instead of a divide-by-zero.
            Dim defInt As Single = 1.0E-20F
            ' Divisor applied to dalfa on each trial. Starting at 2, the first trial uses 2/2 =
            ' 1.0. It grows by one every 25 iterations up to 20, so later line searches shrink
            ' faster (with 3: 0.667, 0.222, ...).
            Dim ITMAX As Integer = 2
            Dim dSStot As Double = CalcSStot(wc, -1)
            ' Open ranges enforced on trial values: a in (0, dblMaxa), n in (0, 35), m in (0, 10).
            ' A trial outside its range is replaced by the current value, so that parameter does
            ' not move on that trial.
            Dim maxParamN As Double = 35.0
            Dim maxParamM As Double = 10.0
            Dim minParamA As Double = 0.0
            Dim minParamN As Double = 0.0
            Dim minParamM As Double = 0.0
            ' Starting sum of squared residuals for the current p1..p3; the line search accepts a
            ' step that lowers it, or gives up after 21 trials.
            errr = 0.0
            dqq = 0.0
            dpp = 0.0
            dmm = 0.0
            iteration = 0
            i = 0
            While i < K
                errr += (wc.Item(i) - genu_g(ms.Item(i), p1, p2, p3, p4, sGs)) ^ 2
                i += 1
            End While
            i = 0
            ' Each of dqq, dpp and dmm sums residual times the matching partial function from
            ' GrainsizeDistribution (pa_g, pn_g, pm_g); the residual is recomputed in each term,
            ' so genu_g runs three times per point.
            While i < K
                'function p is p_j, partial derivative of p with respect to particle size, q is the residual
                dqq += (wc.Item(i) - genu_g(ms.Item(i), p1, p2, p3, p4, sGs)) * GrainsizeDistribution.pa_g(ms.Item(i), p1, p2, p3, p4, sGs)
                dpp += (wc.Item(i) - genu_g(ms.Item(i), p1, p2, p3, p4, sGs)) * GrainsizeDistribution.pn_g(ms.Item(i), p1, p2, p3, p4, sGs)
                dmm += (wc.Item(i) - genu_g(ms.Item(i), p1, p2, p3, p4, sGs)) * GrainsizeDistribution.pm_g(ms.Item(i), p1, p2, p3, p4, sGs)
                i += 1
            End While
            'multiply all by two
            dqq *= 2.0
            dpp *= 2.0
            dmm *= 2.0
            ' temper is the convergence measure tested at Label_3: the sum of absolute values of
            ' the three doubled sums.
            temper = Abs(dqq) + Abs(dpp) + Abs(dmm)
            'set up diagonal matrix for marquadt coefficient
            If dqq <> 0 Then
                ' Each diagonal entry is |p_k / (2 * d_k)|, so at unit step the first direction
                ' moves each parameter by exactly half its own magnitude; e.g. p1 = 4 and dqq =
                ' -0.5 give an entry of 4.0 and a direction component of 2.0.
                matrix_dq(0, 0) = Abs(p1 / (2.0 * dqq))
            Else
                ' A zero sum makes the entry huge (p1 / 2e-20), but the direction component is
                ' that entry times the zero sum, so that parameter does not move.
                matrix_dq(0, 0) = Abs(p1 / (2.0 * defInt))
            End If

            matrix_dq(0, 1) = 0
            matrix_dq(0, 2) = 0
            matrix_dq(1, 0) = 0
            If dpp <> 0 Then
                matrix_dq(1, 1) = Abs(p2 / (2.0 * dpp))
            Else
                matrix_dq(1, 1) = Abs(p2 / (2.0 * defInt))
            End If

            matrix_dq(1, 2) = 0
            matrix_dq(2, 0) = 0
            matrix_dq(2, 1) = 0
            If dmm <> 0 Then
                matrix_dq(2, 2) = Abs(p3 / (2.0 * dmm))
            Else
                matrix_dq(2, 2) = Abs(p3 / (2.0 * defInt))
            End If
            ' Goes straight to the convergence test, so no step is taken when the starting point
            ' already meets it.
            GoTo Label_3

            'start the optimization loop
Label_1:
            ' Direction p = -matrix_dq times the vector (dqq, dpp, dmm).
            iteration += 1
            p(0) = -matrix_dq(0, 0) * dqq - matrix_dq(0, 1) * dpp - matrix_dq(0, 2) * dmm
            p(1) = -matrix_dq(1, 0) * dqq - matrix_dq(1, 1) * dpp - matrix_dq(1, 2) * dmm
            p(2) = -matrix_dq(2, 0) * dqq - matrix_dq(2, 1) * dpp - matrix_dq(2, 2) * dmm
            'alla is the hypothetical step length
            If (p(0) * dqq + p(1) * dpp + p(2) * dmm) > 0.0 Then
                p(0) = -p(0)
                p(1) = -p(1)
                p(2) = -p(2)
            End If
            ' Set to 2 so the first division by ITMAX inside the loop yields the first trial
            ' length.
            dalfa = 2.0
            stepCount = 0
            Dim conditionMet As Boolean = True

            ' Line search: each pass divides dalfa by ITMAX and tries the current parameters plus
            ' dalfa times p.
            While conditionMet
                stepCount += 1
                dalfa = dalfa / ITMAX
                daa = p1 + dalfa * p(0)
                dbb = p2 + dalfa * p(1)
                dcc = p3 + dalfa * p(2)
                'perform hypothetical change only if p value remains negative
                While True
                    ' Keeps dividing by ITMAX until the trial a is positive or dalfa falls below
                    ' 1e-10; only a is checked here, while n and m are handled by the range checks
                    ' below.
                    If daa > 0.0 Then
                        Exit While
                    End If

                    dalfa = dalfa / ITMAX
                    daa = p1 + dalfa * p(0)
                    dbb = p2 + dalfa * p(1)
                    dcc = p3 + dalfa * p(2)
                    If dalfa < 1 * (10 ^ -10) Then
                        Exit While
                    End If
                End While
                ' Ends the line search when the current a is not positive.
                If (p1 <= 0.0) Then Exit While
                'choose new estimates of a, n and m
                If daa <= minParamA Then
                    daa = p1
                End If

                If (dbb <= minParamN) Then
                    dbb = p2
                End If

                If (dcc <= minParamM) Then
                    dcc = p3
                End If

                ' Upper bounds are checked after the lower ones; e.g. a trial n of 36 reverts to
                ' p2 while a and m may still move.
                If (daa >= dblMaxa) Then
                    daa = p1
                End If

                If (dbb >= maxParamN) Then
                    dbb = p2
                End If

                If (dcc >= maxParamM) Then
                    dcc = p3
                End If

                'calculate functional improvement
                dess = 0.0
                i = 0
                While i < K
                    ' dess is the squared error at the trial point, over the same K points and
                    ' with the same fixed p4 and sGs as errr.
                    dess += (wc.Item(i) - genu_g(ms.Item(i), daa, dbb, dcc, p4, sGs)) ^ 2
                    i += 1
                End While
                'test for maximum number of iterations
                If (dess < errr) OrElse (stepCount > 20) Then
                    ' A trial is accepted once it improves the error; once stepCount passes 20 it
                    ' is accepted even without improvement, so one line search evaluates at most
                    ' 21 trials.
                    conditionMet = False
                Else
                    conditionMet = True
                End If
            End While

            'iteration complete.
            'save iteration value
            errr = dess

            'iteration may have become locked. Readjust actual step length.
            If dalfa > 0.75 Then
                ' dalfa can exceed 0.75 only when ITMAX is 2 and the first trial was accepted
                ' without inner halving, and then it equals 1.0.
                p(0) = p(0) * dalfa
                p(1) = p(1) * dalfa
                p(2) = p(2) * dalfa
                For i = 0 To 2
                    For j = 0 To 2
                        matrix_dq(i, j) = matrix_dq(i, j) * dalfa
                    Next j
                Next i
            End If

            'make actual changes to the matrix of the parameters
            p1 = daa
            ' The accepted trial has already been held inside the ranges above.
            p2 = dbb
            p3 = dcc

            'recalculate the derivatives
            dpa = 0.0
            dpn = 0.0
            dpm = 0.0
            i = 0
            ' Same sums as before the loop, now at the new parameters; the old sums stay in dqq,
            ' dpp and dmm until the difference vector below is formed.
            While i < K
                dpa += (wc.Item(i) - genu_g(ms.Item(i), p1, p2, p3, p4, sGs)) * GrainsizeDistribution.pa_g(ms.Item(i), p1, p2, p3, p4, sGs)
                dpn += (wc.Item(i) - genu_g(ms.Item(i), p1, p2, p3, p4, sGs)) * GrainsizeDistribution.pn_g(ms.Item(i), p1, p2, p3, p4, sGs)
                dpm += (wc.Item(i) - genu_g(ms.Item(i), p1, p2, p3, p4, sGs)) * GrainsizeDistribution.pm_g(ms.Item(i), p1, p2, p3, p4, sGs)
                i += 1
            End While
            'multiply by 2
            dpa = 2.0 * dpa
            dpn = 2.0 * dpn
            dpm = 2.0 * dpm

            'improve the inverse marquadt matrix
            p(0) = p(0) - matrix_dq(0, 0) * (dpa - dqq) - matrix_dq(0, 1) * (dpn - dpp) - matrix_dq(0, 2) * (dpm - dmm)
            ' Like p(0), each component becomes the step minus matrix_dq times the change in the
            ' sums; from here p holds this correction vector, not the search direction.
            p(1) = p(1) - matrix_dq(1, 0) * (dpa - dqq) - matrix_dq(1, 1) * (dpn - dpp) - matrix_dq(1, 2) * (dpm - dmm)
            p(2) = p(2) - matrix_dq(2, 0) * (dpa - dqq) - matrix_dq(2, 1) * (dpn - dpp) - matrix_dq(2, 2) * (dpm - dmm)
            'calculate Step length of the vector
            dalfa = p(0) * (dpa - dqq) + p(1) * (dpn - dpp) + p(2) * (dpm - dmm)
            'calculate the magnitude of "p"
            d0 = Sqrt(p(0) * p(0) + p(1) * p(1) + p(2) * p(2))

            'calculate the magnitude of the vector difference between the two gradients
            rho = Sqrt((dpa - dqq) * (dpa - dqq) + (dpn - dpp) * (dpn - dpp) + (dpm - dmm) * (dpm - dmm))
            ' The new sums replace the old ones only after dalfa (the dot product of p with the
            ' change), d0 and rho have used the difference; temper is then refreshed for the
            ' convergence test.
            dqq = dpa
            dpp = dpn
            dmm = dpm
            temper = Abs(dqq) + Abs(dpp) + Abs(dmm)
            'divide by zero check. replace bad data with a near-zero instead of ignoring it.
            If (d0 = 0.0 Or rho = 0.0) Then
                ' If d0 or rho is zero, the dot product in dalfa is also zero, so dCha is 0 and
                ' the branch below resets the matrix.
                dCha = dalfa / defInt
            Else
                ' dCha is the cosine of the angle between p and the change in sums; e.g. p = (1,
                ' 0, 0) and a change of (1, 1, 0) give 1 / (1 * 1.414) = 0.707.
                dCha = dalfa / (d0 * rho)
            End If

            'the objective of this procedure is to shift the Gauss-vector closer
            'to the Gauss-Newton vector
            If (dCha < 0.000001) Or (stepCount >= 20) Then
                ' The matrix is reset to the starting diagonal form, discarding cross terms, when
                ' the cosine is below 1e-6 (any negative value included) or the line search ran 20
                ' or more trials.
                If (dqq <> 0.0) Then
                    matrix_dq(0, 0) = Abs(p1 / (2.0 * dqq))
                Else
                    matrix_dq(0, 0) = Abs(p1 / (2.0 * defInt))
                End If

                matrix_dq(0, 1) = 0
                matrix_dq(0, 2) = 0
                matrix_dq(1, 0) = 0
                If (dpp <> 0.0) Then
                    matrix_dq(1, 1) = Abs(p2 / (2.0 * dpp))
                Else
                    matrix_dq(1, 1) = Abs(p2 / (2.0 * defInt))
                End If

                matrix_dq(1, 2) = 0
                matrix_dq(2, 0) = 0
                matrix_dq(2, 1) = 0
                If (dmm <> 0.0) Then
                    matrix_dq(2, 2) = Abs(p3 / (2.0 * dmm))
                Else
                    matrix_dq(2, 2) = Abs(p3 / (2.0 * defInt))
                End If
            Else
                ' Otherwise the rank-one term p * p^T / dalfa is added and the upper triangle is
                ' mirrored to keep the matrix symmetric. dalfa is positive here, because dCha >=
                ' 1e-6 with d0 and rho both nonzero.
                matrix_dq(0, 0) = matrix_dq(0, 0) + (p(0) * p(0)) / dalfa
                matrix_dq(1, 1) = matrix_dq(1, 1) + (p(1) * p(1)) / dalfa
                matrix_dq(2, 2) = matrix_dq(2, 2) + (p(2) * p(2)) / dalfa
                matrix_dq(0, 1) = matrix_dq(0, 1) + (p(0) * p(1)) / dalfa
                matrix_dq(0, 2) = matrix_dq(0, 2) + (p(0) * p(2)) / dalfa
                matrix_dq(1, 2) = matrix_dq(1, 2) + (p(1) * p(2)) / dalfa

                matrix_dq(1, 0) = matrix_dq(0, 1)
                matrix_dq(2, 0) = matrix_dq(0, 2)
                matrix_dq(2, 1) = matrix_dq(1, 2)
            End If

            'change the iteration level
            If (iteration Mod 25 = 0) And (ITMAX < 20) Then
                ' On iterations 25, 50, ... the divisor grows by one, up to 20.
                ITMAX = ITMAX + 1
            End If
' Reached first with iteration 0, before any step.
Label_3:
            'check convergence condition
            If (temper > FTOL) And (errr > errTol) And (iteration <= nIterations) Then GoTo Label_1
            ' Cflag is never assigned, so it stays 0 and the function returns True whenever it
            ' gets here.
            If Cflag = 0 Then Curve_Fit_Grainsize = True

            ' With Double division, a zero dSStot gives infinity or NaN rather than an exception.
            dblRsquared = 1 - (errr / dSStot)
            ' Added, not assigned: iter accumulates across calls unless the caller resets it.
            iter += iteration
            Return Curve_Fit_Grainsize
        End Function

#Region "Hydrometer Percentages"
        ''' <summary>
        ''' Builds a 23-entry list from the unimodal curve. The first 12 entries are clay, silt,
        ''' sand and gravel shares for USCS, USDA and AASHTO, in that order. The remaining 11 are
        ''' diameters from GrainsizeDistribution.dPeltatra at passing fractions 0.05, 0.1, 0.16,
        ''' 0.2, 0.25, 0.3, 0.5, 0.6, 0.75, 0.84 and 0.95.
        ''' </summary>
        Private Shared Function Cal_Percentage_Uni(ByVal amf As Double, ByVal nmf As Double, ByVal mmf As Double, ByVal hr As Double, ByVal sGs As Double, ByVal unitType As UNIT_TYPE) As List(Of Double)

            Dim r As Integer

            Dim dCla As Double
            Dim dSil As Double
            Dim dSan As Double
            Dim dGra As Double
            Dim dp1 As Double
            Dim dp2 As Double
            Dim dp3 As Double
            Dim dp4 As Double
            Dim dp5 As Double
            Dim dp6 As Double
            Dim dp7 As Double
            Dim dp8 As Double
            Dim dp9 As Double
            Dim dp10 As Double
            Dim dp11 As Double
            Dim dp As Double

            Dim dblPercent As List(Of Double) = New List(Of Double)
            'USCS values at significant percentages

            dCla = CSng(genu_g(USCS_CLAY, amf, nmf, mmf, hr, sGs))
            ' Each boundary value goes through CSng, so it is rounded to single precision before
            ' being stored as Double, and negative curve values are clipped to 0.
            If dCla < 0 Then
                dCla = 0
            End If

            dSil = CSng(genu_g(USCS_SILT, amf, nmf, mmf, hr, sGs))
            If dSil < 0 Then
                dSil = 0
            End If

            dSan = CSng(genu_g(USCS_SAND, amf, nmf, mmf, hr, sGs))
            If dSan < 0 Then
                dSan = 0
            End If

            dGra = CSng(genu_g(USCS_COARSE, amf, nmf, mmf, hr, sGs))
            If dGra < 0 Then
                dGra = 0
            End If
            'convert to percentages of the total sample
            dGra = dGra - dSan
            ' Differences of the cumulative values give each band; e.g. 12, 45, 88 and 100 at the
            ' clay, silt, sand and coarse boundaries give clay 12, silt 33, sand 43 and gravel 12.
            ' Subtracting coarsest first matters, because each line reads a value that has not yet
            ' been changed.
            dSan = dSan - dSil
            dSil = dSil - dCla
            dblPercent.Add(dCla)
            dblPercent.Add(dSil)
            dblPercent.Add(dSan)
            dblPercent.Add(dGra)

            ' The four boundaries and differences are repeated for USDA, then AASHTO, each with
            ' its own boundary sizes.
            dCla = CSng(genu_g(USDA_CLAY, amf, nmf, mmf, hr, sGs))
            If dCla < 0 Then
                dCla = 0
            End If

            dSil = CSng(genu_g(USDA_SILT, amf, nmf, mmf, hr, sGs))
            If dSil < 0 Then
                dSil = 0
            End If

            dSan = CSng(genu_g(USDA_SAND, amf, nmf, mmf, hr, sGs))
            If dSan < 0 Then
                dSan = 0
            End If

            dGra = CSng(genu_g(USDA_COARSE, amf, nmf, mmf, hr, sGs))
            If dGra < 0 Then
                dGra = 0
            End If
            'convert to percentages of the total sample
            dGra = dGra - dSan
            dSan = dSan - dSil
            dSil = dSil - dCla

            dblPercent.Add(dCla)
            dblPercent.Add(dSil)
            dblPercent.Add(dSan)
            dblPercent.Add(dGra)

            dCla = CSng(genu_g(AASHTO_CLAY, amf, nmf, mmf, hr, sGs))
            If dCla < 0 Then
                dCla = 0
            End If

            dSil = CSng(genu_g(AASHTO_SILT, amf, nmf, mmf, hr, sGs))
            If dSil < 0 Then
                dSil = 0
            End If

            dSan = CSng(genu_g(AASHTO_SAND, amf, nmf, mmf, hr, sGs))
            If dSan < 0 Then
                dSan = 0
            End If

            dGra = CSng(genu_g(AASHTO_COARSE, amf, nmf, mmf, hr, sGs))
            If dGra < 0 Then
                dGra = 0
            End If
            'convert to percentages of the total sample
            dGra = dGra - dSan
            dSan = dSan - dSil
            dSil = dSil - dCla
            dblPercent.Add(dCla)
            dblPercent.Add(dSil)
            dblPercent.Add(dSan)
            dblPercent.Add(dGra)

            Dim gmin As Double, gmax As Double, logscale As Boolean, showAxis As Integer


            Dim dBase10 As Double
            'calc diameters at sig percents
            Call SV5_Graph_Properties.Get_GraphMinMax(gmax, gmin, logscale, showAxis)
            'convert to imperial units
            If unitType = UNIT_TYPE.IMPERIAL Then
                gmax *= 0.03937
                gmin *= 0.03937
            End If

            'get the values for D10 D60 and D90
            For r = 1 To 11
                ' The loop visits fractions in case order 0.1, 0.2, 0.3, 0.5, 0.6, 0.16, 0.84,
                ' 0.05, 0.25, 0.75, 0.95; the adds afterwards reorder them, so changing a case
                ' also means changing the matching add.
                Select Case r
                    Case 1
                        dBase10 = 0.1
                    Case 2
                        dBase10 = 0.2
                    Case 3
                        dBase10 = 0.3
                    Case 4
                        dBase10 = 0.5
                    Case 5
                        dBase10 = 0.6
                    Case 6
                        dBase10 = 0.16
                    Case 7
                        dBase10 = 0.84
                    Case 8
                        dBase10 = 0.05
                    Case 9
                        dBase10 = 0.25
                    Case 10
                        dBase10 = 0.75
                    Case 11
                        dBase10 = 0.95
                End Select
                ' Each diameter uses the graph maximum and the same curve parameters as the shares
                ' above.
                dp = GrainsizeDistribution.dPeltatra(gmax, dBase10, amf, nmf, mmf, hr, sGs)
                Select Case r
                    Case 1
                        dp1 = dp
                    Case 2
                        dp2 = dp
                    Case 3
                        dp3 = dp
                    Case 4
                        dp4 = dp
                    Case 5
                        dp5 = dp
                    Case 6
                        dp6 = dp
                    Case 7
                        dp7 = dp
                    Case 8
                        dp8 = dp
                    Case 9
                        dp9 = dp
                    Case 10
                        dp10 = dp
                    Case 11
                        dp11 = dp

                End Select
            Next
            ' dp8, dp1, dp6, dp2, dp9, dp3, dp4, dp5, dp10, dp7, dp11 are the fractions 0.05 up to
            ' 0.95, filling zero-based positions 12 to 22.
            dblPercent.Add(dp8)
            dblPercent.Add(dp1)
            dblPercent.Add(dp6)
            dblPercent.Add(dp2)
            dblPercent.Add(dp9)
            dblPercent.Add(dp3)
            dblPercent.Add(dp4)
            dblPercent.Add(dp5)
            dblPercent.Add(dp10)
            dblPercent.Add(dp7)
            dblPercent.Add(dp11)

            Return dblPercent
        End Function
#End Region

#Region "Bimodal Percentages"
        ''' <summary>
        ''' Produces the same 23-entry layout as Cal_Percentage_Uni, but from genu_bi with W, the
        ''' six curve parameters, hr and sGs. Its diameters come from
        ''' GrainsizeDistribution.DBimodal, which receives the fraction and these parameters but no
        ''' graph limit.
        ''' </summary>
        Private Shared Function Cal_Percentage_Bi(ByVal W As Double,
                                                  ByVal abi As Double,
                                                  ByVal nbi As Double,
                                                  ByVal mbi As Double,
                                                  ByVal jbi As Double,
                                                  ByVal kbi As Double,
                                                  ByVal lbi As Double, ByVal hr As Double, ByVal sGs As Double, ByVal unitType As UNIT_TYPE) As List(Of Double)
            Dim r As Integer
            Dim dblPercent As List(Of Double) = New List(Of Double)
            Dim dCla, dSil, dSan, dGra, dp1, dp2, dp3, dp4, dp5, dp6, dp7, dp8, dp9, dp10, dp11, dp As Double
            'USCS values at significant percentages

            dCla = CSng(genu_bi(USCS_CLAY, W, abi, nbi, mbi, jbi, kbi, lbi, hr, sGs))
            ' As in the unimodal case, each value is rounded through CSng and clipped at 0 before
            ' the band differences.
            If dCla < 0 Then
                dCla = 0
            End If

            dSil = CSng(genu_bi(USCS_SILT, W, abi, nbi, mbi, jbi, kbi, lbi, hr, sGs))
            If dSil < 0 Then
                dSil = 0
            End If

            dSan = CSng(genu_bi(USCS_SAND, W, abi, nbi, mbi, jbi, kbi, lbi, hr, sGs))
            If dSan < 0 Then
                dSan = 0
            End If

            dGra = CSng(genu_bi(USCS_COARSE, W, abi, nbi, mbi, jbi, kbi, lbi, hr, sGs))
            If dGra < 0 Then
                dGra = 0
            End If
            'convert to percentages of the total sample
            dGra = dGra - dSan
            ' Subtraction runs coarsest first, so each band uses the unmodified cumulative value
            ' of the next finer boundary.
            dSan = dSan - dSil
            dSil = dSil - dCla
            dblPercent.Add(dCla)
            dblPercent.Add(dSil)
            dblPercent.Add(dSan)
            dblPercent.Add(dGra)

            ' USDA and then AASHTO repeat the USCS pattern with their own boundaries.
            dCla = CSng(genu_bi(USDA_CLAY, W, abi, nbi, mbi, jbi, kbi, lbi, hr, sGs))
            If dCla < 0 Then
                dCla = 0
            End If

            dSil = CSng(genu_bi(USDA_SILT, W, abi, nbi, mbi, jbi, kbi, lbi, hr, sGs))
            If dSil < 0 Then
                dSil = 0
            End If

            dSan = CSng(genu_bi(USDA_SAND, W, abi, nbi, mbi, jbi, kbi, lbi, hr, sGs))
            If dSan < 0 Then
                dSan = 0
            End If

            dGra = CSng(genu_bi(USDA_COARSE, W, abi, nbi, mbi, jbi, kbi, lbi, hr, sGs))
            If dGra < 0 Then
                dGra = 0
            End If
            'convert to percentages of the total sample
            dGra = dGra - dSan
            dSan = dSan - dSil
            dSil = dSil - dCla

            dblPercent.Add(dCla)
            dblPercent.Add(dSil)
            dblPercent.Add(dSan)
            dblPercent.Add(dGra)

            dCla = CSng(genu_bi(AASHTO_CLAY, W, abi, nbi, mbi, jbi, kbi, lbi, hr, sGs))
            If dCla < 0 Then
                dCla = 0
            End If

            dSil = CSng(genu_bi(AASHTO_SILT, W, abi, nbi, mbi, jbi, kbi, lbi, hr, sGs))
            If dSil < 0 Then
                dSil = 0
            End If

            dSan = CSng(genu_bi(AASHTO_SAND, W, abi, nbi, mbi, jbi, kbi, lbi, hr, sGs))
            If dSan < 0 Then
                dSan = 0
            End If

            dGra = CSng(genu_bi(AASHTO_COARSE, W, abi, nbi, mbi, jbi, kbi, lbi, hr, sGs))
            If dGra < 0 Then
                dGra = 0
            End If
            'convert to percentages of the total sample
            dGra = dGra - dSan
            dSan = dSan - dSil
            dSil = dSil - dCla
            dblPercent.Add(dCla)
            dblPercent.Add(dSil)
            dblPercent.Add(dSan)
            dblPercent.Add(dGra)

            Dim dBase10 As Double
            'calc diameters at sig percents
            'get the values for D10 D60 and D90
            For r = 1 To 11
                ' Same case order as the unimodal version; results are re-added in ascending
                ' fraction order below.
                Select Case r
                    Case 1
                        dBase10 = 0.1
                    Case 2
                        dBase10 = 0.2
                    Case 3
                        dBase10 = 0.3
                    Case 4
                        dBase10 = 0.5
                    Case 5
                        dBase10 = 0.6
                    Case 6
                        dBase10 = 0.16
                    Case 7
                        dBase10 = 0.84
                    Case 8
                        dBase10 = 0.05
                    Case 9
                        dBase10 = 0.25
                    Case 10
                        dBase10 = 0.75
                    Case 11
                        dBase10 = 0.95
                End Select
                dp = GrainsizeDistribution.DBimodal(dBase10, W, abi, nbi, mbi, jbi, kbi, lbi, hr, sGs)
                Select Case r
                    Case 1
                        dp1 = dp
                    Case 2
                        dp2 = dp
                    Case 3
                        dp3 = dp
                    Case 4
                        dp4 = dp
                    Case 5
                        dp5 = dp
                    Case 6
                        dp6 = dp
                    Case 7
                        dp7 = dp
                    Case 8
                        dp8 = dp
                    Case 9
                        dp9 = dp
                    Case 10
                        dp10 = dp
                    Case 11
                        dp11 = dp

                End Select
            Next
            ' Positions 12 to 22 receive the diameters for fractions 0.05 to 0.95.
            dblPercent.Add(dp8)
            dblPercent.Add(dp1)
            dblPercent.Add(dp6)
            dblPercent.Add(dp2)
            dblPercent.Add(dp9)
            dblPercent.Add(dp3)
            dblPercent.Add(dp4)
            dblPercent.Add(dp5)
            dblPercent.Add(dp10)
            dblPercent.Add(dp7)
            dblPercent.Add(dp11)

            Return dblPercent
        End Function
#End Region

#Region "Native Data Percentages"
        ''' <summary>
        ''' Works from the measured points instead of a fitted curve. Calc_PercentPassing receives
        ''' the same list three times, for USCS, USDA and AASHTO. The eleven diameters from
        ''' Calc_GrainDiameter are appended after whatever those calls add.
        ''' </summary>
        Private Shared Function Cal_Percentage_Data(ByVal xValues As List(Of Double), ByVal yValues As List(Of Double), ByVal unitType As UNIT_TYPE) As List(Of Double)
            Dim r As Integer
            Dim dblPercent As List(Of Double) = New List(Of Double)

            ' Null or empty input on either side returns an empty list, so a caller cannot rely on
            ' any fixed number of entries here.
            If xValues Is Nothing OrElse xValues.Count = 0 OrElse yValues Is Nothing OrElse yValues.Count = 0 Then
                Return dblPercent
            End If
            'calc diameters at sig percents
            Call Calc_PercentPassing(xValues.Count, xValues, yValues, "USCS", dblPercent)
            ' The order of these three calls fixes the order of the system blocks in the list.
            Call Calc_PercentPassing(xValues.Count, xValues, yValues, "USDA", dblPercent)
            Call Calc_PercentPassing(xValues.Count, xValues, yValues, "AASHTO", dblPercent)

            Dim dBase10 As Double
            Dim dp1, dp2, dp3, dp4, dp5, dp6, dp7, dp8, dp9, dp10, dp11 As Double
            Dim dp As Double
            'get the values for D10 D60 and D90
            For r = 1 To 11
                Select Case r
                    Case 1
                        dBase10 = 0.1
                    Case 2
                        dBase10 = 0.2
                    Case 3
                        dBase10 = 0.3
                    Case 4
                        dBase10 = 0.5
                    Case 5
                        dBase10 = 0.6
                    Case 6
                        dBase10 = 0.16
                    Case 7
                        dBase10 = 0.84
                    Case 8
                        dBase10 = 0.05
                    Case 9
                        dBase10 = 0.25
                    Case 10
                        dBase10 = 0.75
                    Case 11
                        dBase10 = 0.95
                End Select
                ' xValues.Count is passed as the point count for both lists.
                dp = Calc_GrainDiameter(xValues.Count, xValues, yValues, dBase10)
                Select Case r
                    Case 1
                        dp1 = dp
                    Case 2
                        dp2 = dp
                    Case 3
                        dp3 = dp
                    Case 4
                        dp4 = dp
                    Case 5
                        dp5 = dp
                    Case 6
                        dp6 = dp
                    Case 7
                        dp7 = dp
                    Case 8
                        dp8 = dp
                    Case 9
                        dp9 = dp
                    Case 10
                        dp10 = dp
                    Case 11
                        dp11 = dp

                End Select
            Next
            ' Same ascending-fraction order as the curve-based versions, 0.05 through 0.95.
            dblPercent.Add(dp8)
            dblPercent.Add(dp1)
            dblPercent.Add(dp6)
            dblPercent.Add(dp2)
            dblPercent.Add(dp9)
            dblPercent.Add(dp3)
            dblPercent.Add(dp4)
            dblPercent.Add(dp5)
            dblPercent.Add(dp10)
            dblPercent.Add(dp7)
            dblPercent.Add(dp11)

            Return dblPercent
        End Function
#End Region

        ''' <summary>
        ''' Returns the x value at the point where y falls most from the previous point; xValues
        ''' must have at least as many entries as yValues. Example: y = 100, 90, 40, 35 with x = 10,
        ''' 5, 2, 1 give drops of 10, 50 and 5, so the result is 2.
        ''' </summary>
        Private Shared Function Calc_Mode(ByVal xValues As List(Of Double), ByVal yValues As List(Of Double)) As Double
            Dim yDiff As Double = 0
            Dim yValue As Double = 0
            Dim yValueTemp As Double = 0
            Dim yMode As Double
            ' Empty input returns 0; if y never decreases, yMode keeps its default of 0 as well.
            If xValues.Count = 0 OrElse yValues.Count = 0 Then Return 0
            yValue = yValues.Item(0)

            With xValues
                ' Index 0 compares the first value with itself (a drop of 0), so the search
                ' effectively starts at the second point; ties keep the earlier point because the
                ' test is strictly greater.
                For i As Integer = 0 To yValues.Count - 1 Step 1
                    yValueTemp = yValues.Item(i)

                    If (yValue - yValueTemp > yDiff) Then
                        yMode = xValues(i)
                        yDiff = yValue - yValueTemp
                    End If
                    ' The current value becomes the reference for the next point, so only drops
                    ' between neighbours are measured.
                    yValue = yValueTemp
                Next
            End With

            Return yMode
        End Function

#End Region 'Grain Size Curve Fitting
    End Class 'GrainSizeDistributionMethods
#End Region 'Functions

End Class 'MaterialFittingAndEstimation
End Namespace 'SYMENIA.SVSFEModels.Materials
