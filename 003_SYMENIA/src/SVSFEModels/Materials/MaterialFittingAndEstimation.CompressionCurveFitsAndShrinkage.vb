Imports SYMENIA.SVSFEModels.Materials.Classification
Imports SYMENIA.SVSFEModels.Materials.Compression

Imports Compaction
Imports SYMENIA.SVSFEModels.Materials.Statistics

Imports SYMENIA.SVSFEModels.FiniteElements

Imports SYMENIA.CalroTec.Algorithms

Namespace SVSFEModels.Materials
Partial Public Class MaterialFittingAndEstimation

    Partial Public Class Compression

#Region "Two Slope Curve Fitting"


        ''' <summary>
        ''' Fits the two-slope compression model to the soil's experimental data and writes Cc, Cs,
        ''' preconsolidation pressure, swelling pressure and maximum stress onto SoilSettings_SD_NE.
        ''' Any exception is recorded in ErrorMsg and reported as False.
        ''' </summary>
        Public Shared Function Control_TwoSlope(oneSoil As OneSoil) As Boolean
            Dim Cc As Double
            Dim Cs As Double
            Dim e_so As Double
            Dim b1 As Double
            Dim b2 As Double
            Dim maxStress As Double

            Dim history As String = "NC"
            If oneSoil Is Nothing Then Return False
            If oneSoil.SoilData Is Nothing Then Return False 'if we don't have a soil data object, return. 
            If oneSoil.Compression Is Nothing Then Return False
            If oneSoil.SoilSettings_SD_NE Is Nothing Then Return False

            Try
                Dim stress_values As New List(Of Double)
                Dim eps_values As New List(Of Double)

                CompressionHelper.Get_Compression_ExperimentalData(stress_values, eps_values, oneSoil, "")

                Dim n_data_pts As Integer = stress_values.Count
                ' Three points pass this check, but Curve_Fit_TwoSlope still returns False unless
                ' there are at least four.
                If n_data_pts < 3 Then
                    'Log error
                    ErrorMsg.Add(GlobalSettings.Language.Translate("NeedAtLeast{param1}PointsToFitCurve", 4.ToString))
                    Return False
                End If


                ' The void ratio at 1 kPa anchors the first branch when the recompression slope is
                ' dropped, so the fit cannot proceed without it.
                If oneSoil.Compression.IsVoidRatio1kPaValid Then
                    e_so = oneSoil.Compression.Void_Ratio_1kPa
                Else
                    'Log error
                    ErrorMsg.Add(GlobalSettings.Language.Translate("AVoidRatioAt1kPaIsRequiredToApplyAFit"))
                    Return False
                End If

                If Curve_Fit_TwoSlope(n_data_pts, stress_values, eps_values, e_so, Cc, Cs, b1, b2, maxStress, history) Then
                    oneSoil.SoilSettings_SD_NE.Preconsolidation_Pressure = b2
                    oneSoil.SoilSettings_SD_NE.CompressionIndex = Cc
                    oneSoil.SoilSettings_SD_NE.Swelling_Index = Cs
                    oneSoil.SoilSettings_SD_NE.Swelling_Pressure = b1
                    oneSoil.SoilSettings_SD_NE.Maximum_Stress = maxStress
                    oneSoil.SoilSettings_SD_NE.Two_Slope_Fit = True
                    'Calculates r-squared for the two-slope method
                    GeneralCode.Calculate_R_Squared(oneSoil)
                    Return True
                Else
                    'Curve fit not successful
                    ErrorMsg.Add(GlobalSettings.Language.Translate("CurveFitNotSuccessful"))
                    Return False
                End If
            Catch ex As Exception
                ErrorMsg.Add(ex.ToString)
                Return False
            End Try

        End Function

        Private Shared Function Curve_Fit_TwoSlope(ByVal k As Integer, ByVal x_values As List(Of Double), ByVal y_values As List(Of Double), ByVal eo As Double, ByRef Cc As Double, ByRef Cs As Double, ByRef b1 As Double, ByRef b2 As Double, ByRef fMaxStress As Double, ByRef nHistory As String) As Boolean
            ''INPUT:               k=number of data values, x_values(k) and y_values(k) are known data values
            ''INPUT:               e_o=void ratio at stress 1kPa

            ''OUTPUT:              Cc=compression index
            ''OUTPUT:              Cs=recompression index
            ''OUTPUT:              b1=swelling pressure
            ''OUTPUT:              b2=pre-consolidation pressure
            Try

                Dim ll As Integer = 1
                If k > 3 Then
                    Dim lequ As Integer = k - 1
                    'take logs of stress values
                    For i As Integer = 0 To lequ
                        ' The logs are written back into the caller's list, so after this call the
                        ' stress list holds log10 values. Stresses must be positive: zero gives
                        ' negative infinity and a negative value gives NaN.
                        x_values(i) = Math.Log10(x_values(i))
                    Next
                    Dim SqrErrMin As Double = 999999.0#
                    Dim exists As Boolean = False
                    Dim fitCc As Double
                    Dim fitCs As Double
                    Dim fitB1 As Double
                    Dim fitB2 As Double
                    Dim sumx As New List(Of Double)
                    Dim sumy As New List(Of Double)
                    ' Each candidate breakpoint c splits the points into 0..c and c..k-1, and
                    ' point c is shared by both lines. For k = 5, c = 1 gives [0,1] and [1..4],
                    ' and c = 2 gives [0..2] and [2..4]. The second part always keeps at least
                    ' three points.
                    For c2 As Integer = ll To k - 3
                        Dim c As Integer = c2
                        sumx.Clear()
                        sumy.Clear()
                        For i As Integer = 0 To c
                            sumx.Add(x_values(i))
                            sumy.Add(y_values(i))
                        Next
                        Dim res1 As Double
                        Dim s1 As Double
                        Dim i1 As Double
                        res1 = Regress(sumx, sumy, c + 1, s1, i1)
                        ' Void ratio falls as log stress rises, so the slopes are negated to hold
                        ' Cc and Cs as positive numbers.
                        s1 = -s1
                        Dim m As Integer = 0
                        sumx.Clear()
                        sumy.Clear()
                        ' m counts the points from c to k-1, which is k - c.
                        For i As Integer = c To k - 1
                            sumx.Add(x_values(i))
                            sumy.Add(y_values(i))
                            m = m + 1
                        Next
                        Dim res2 As Double
                        Dim s2 As Double
                        Dim i2 As Double
                        res2 = Regress(sumx, sumy, m, s2, i2)
                        s2 = -s2
                        Dim SqrErrSum As Double
                        SqrErrSum = res1 + res2
                        ' The less-than-or-equal test lets a later breakpoint win a tie. A first
                        ' segment with negative s1 is never accepted. A combined error above
                        ' 999999 is never accepted either.
                        If SqrErrSum <= SqrErrMin And s1 >= 0 Then
                            If s2 > s1 Then
                                fitCc = s2
                                fitCs = s1
                                fitB1 = i1
                                fitB2 = i2
                                exists = True
                                SqrErrMin = SqrErrSum
                            Else
                                ' When the second slope is not steeper than the first, the split
                                ' is kept only for a normally consolidated history.
                                If nHistory = "NC" Then
                                    fitCc = s2
                                    fitCs = 0.0#
                                    fitB1 = eo
                                    fitB2 = i2
                                    exists = True
                                    SqrErrMin = SqrErrSum
                                End If
                            End If
                        End If
                    Next
                    ' Exit Try skips to End Function, so the function returns the Boolean default
                    ' False when no breakpoint gave an acceptable pair of slopes.
                    If Not exists Then Exit Try
                    ' The only caller passes "NC", so the fitted recompression slope is always
                    ' dropped here. Cs becomes 0 and the first branch is pinned to eo, which in
                    ' turn makes b1 equal b2 below.
                    If nHistory = "NC" Then fitCs = 0.0# : fitB1 = eo
                    Dim a As Double
                    Dim b As Double
                    Cc = fitCc
                    Cs = fitCs
                    Call GeneralCode.Intercept(fitCs, fitB1, fitCc, fitB2, a, b)
                    ' Both lines were fitted against log10 stress, so 10^a takes the intersection
                    ' back to a stress in the units of the input data.
                    b2 = 10 ^ a
                    If fitCs > 0 Then
                        Call GeneralCode.Intercept(0.0#, eo, fitCs, fitB1, a, b)
                        b1 = 10 ^ a
                    Else
                        b1 = b2
                    End If

                    'Function of maximum curved stress
                    Dim maxCS As Double
                    ' This is 10^(fitB2 / fitCc), the stress at which the fitted compression line
                    ' e = fitB2 - Cc*log10(stress) reaches zero. For fitB2 = 2.0 and Cc = 0.5 it
                    ' gives 10^4 = 10000. A very small Cc overflows to Infinity, which is capped
                    ' to Double.MaxValue below.
                    maxCS = Math.Exp(-fitB2 * Math.Log(10) / -(fitCc))
                    If maxCS < Double.MaxValue Then
                        fMaxStress = maxCS
                    Else
                        fMaxStress = Double.MaxValue
                    End If

                    Return True

                Else
                    'Error message to the user
                    ErrorMsg.Add(GlobalSettings.Language.Translate("NeedAtLeast4PointsToCalculateRegressionLine"))
                    Return False
                End If

            Catch ex As Exception
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Least-squares line through the first N points. The return value is the sum of squared
        ''' residuals, which Curve_Fit_TwoSlope compares across breakpoints.
        ''' </summary>
        Friend Shared Function Regress(ByVal x_values As List(Of Double), ByVal y_values As List(Of Double), ByVal N As Integer, ByRef Slope As Double, ByRef yIntercept As Double) As Double
            'Note that this is only calculating a linear regression which is not our intended purpose in some places this should not be used

            'INPUT x_values(N) and y_values(N) are arrays of known coordinates
            'INPUT N is number of values
            'OUTPUT slope and y_intercept are calculated slope and y intercept for best fit line

            Dim m As Integer
            Dim SumX As Double = 0.0#
            Dim SumY As Double = 0.0#
            Dim SumXY As Double = 0.0#
            Dim SumXX As Double = 0.0#
            'Regress
            For m = 0 To N - 1
                Dim x As Double = x_values(m)
                Dim y As Double = y_values(m)
                SumX = SumX + x
                SumY = SumY + y
                SumXY = SumXY + x * y
                SumXX = SumXX + x * x
            Next
            ' Both formulas share the denominator N*SumXX - SumX^2. If all x values are equal it
            ' is zero, and Slope and yIntercept become NaN or infinite rather than raising an
            ' error.
            Slope = (N * SumXY - SumX * SumY) / (N * SumXX - SumX * SumX)
            yIntercept = (SumY * SumXX - SumX * SumXY) / (N * SumXX - SumX * SumX)
            'Square Error
            Dim errorSquared As Double
            errorSquared = 0.0#
            For m = 0 To N - 1
                errorSquared = errorSquared + CDbl((Slope * x_values(m) + yIntercept - y_values(m)) ^ 2)
            Next
            Return errorSquared
        End Function

#End Region
#Region "Weibull Curve Fitting"


        ''' <summary>
        ''' Gives the intercept b of Y = b + m*log10(X) through the point (X, Y). For X = 100, Y =
        ''' 1.5 and m = -0.2 it gives b = 1.9. Math.Log10 does not throw, so a non-positive X yields
        ''' NaN or infinity rather than False.
        ''' </summary>
        Private Shared Function Convert_LogSlope(ByVal X As Double, ByVal Y As Double, ByVal mslope As Double, ByRef yIntercept As Double) As Boolean
            'm is assumed to be a cohesion or angle of internal friction
            'VS Note Useful For Log Plots Where A Slope Is Available. Returns True Or False
            'Provides Y = b + m*LOG(X)
            Try
                yIntercept = Y - mslope * Math.Log10(X)
                Return True
            Catch ex As Exception
                ErrorMsg.Add(ex.ToString)
                Return False
            End Try
        End Function

        Private Shared Function Curve_Fit_Weibull(ByVal stress As List(Of Double), ByVal vr As List(Of Double), ByRef p1 As Double, ByRef p2 As Double, ByRef p3 As Double, ByRef p4 As Double, ByRef err As Double) As Boolean
            'Note this function is similar in nature to Curve_Fit_ExtendedPower.

            'This Function Performs The Non-Linear Curve Fitting For The Weibull Function Shown Below.  This Is A Four Parameter Function
            'And Not All The Parameters p1-p4 Are Independent.  The Equations Solved In The Original Work Is Another Method For Performing
            'A Least Squares Fit But This Method Still Requires The Points Be Fit.  This Sub Has The Equations Precomputed And Uses The
            'Newton Method To Iteratively Solve For The Best Fit.

            '|Basic Information:
            'This Solves A Weibull Function: V = Vr + p1*e^-[(m-p3)/p4]
            'V = Volume Measure (Or Vertical Distance In Plot)
            'M = Variable To Use To Control Asymptote Appearance (Or Horizontal Distance In Plot)
            'Vr = Residual Value
            'p1 = Input Parameter
            'p2 = Input Parameter
            'p3 = Input Parameter
            'p4 = Input Parameter
            'K = Number Of Data Points For Fit

            Try


                Dim p_testa As Double = 1 'Default Initialize P1 As Double = 1... This Is A Divergent Solution!
                Dim p_testb As Double = -1
                Dim p_testc As Double = 0.1
                Dim p_testd As Double = 0.2
                Dim Iterative_N_Max As Integer = 500000

                'Set Up A Get It Working Approach For Weibull Two Parameter Tolerance Convergence
                Dim Create_X(stress.Count - 1, 3) As Double
                Dim Create_Y(stress.Count - 1) As Double
                Dim cP(3) As Double
                Dim Error_Measure(Iterative_N_Max) As Double
                Dim E_NewtonMax As Double = Double.MaxValue
                Dim E_CurrentWB As Double = 0.0
                Dim P1_A As Double
                Dim P2_A As Double
                Dim P3_A As Double
                Dim P4_A As Double

                ' The loop ends early only when the squared error drops below 1e-6. Otherwise it
                ' runs all 500000 passes, and each pass builds and solves the normal equations.
                For i As Integer = 0 To Iterative_N_Max - 1
                    ' cP is all zeros on the first pass, so the starting guess is evaluated before
                    ' any step is taken.
                    p_testa = p_testa + cP(0) / 10
                    p_testb = p_testb + cP(1) / 10
                    p_testc = p_testc + cP(2) / 100
                    p_testd = p_testd + cP(3) / 1000

                    'Reset Boundaries On P2 And P3 Because These Likely Do Not Need To Be Negative
                    If p_testb >= 0 AndAlso p_testb < 10 ^ -8 Then
                        p_testb = 10 ^ -8
                    End If
                    If p_testb < 0 AndAlso p_testb > -10 ^ -8 Then
                        p_testb = -10 ^ -8
                    End If
                    If p_testa > 2000 Then p_testa = 2000
                    If p_testa < -2000 Then p_testa = -2000
                    If p_testb > 2000 Then p_testb = 2000
                    If p_testb < -2000 Then p_testb = -2000
                    If p_testc > 2.5 Then p_testc = 2.5
                    If p_testc < -2.5 Then p_testc = -2.5
                    If p_testd > 2.5 Then p_testd = 2.5
                    If p_testd < -2.5 Then p_testd = -2.5

                    For J As Integer = 0 To stress.Count - 1
                        'Now We Want The Vector Functions From The Except Matrix
                        'Solved For Each Of The Root Finding Values
                        Create_X(J, 0) = GeneralCode.pa_wb(stress(J), p_testa, p_testb, p_testc, p_testd)
                        Create_X(J, 1) = GeneralCode.pb_wb(stress(J), p_testa, p_testb, p_testc, p_testd)
                        Create_X(J, 2) = GeneralCode.pe_wb(stress(J), p_testa, p_testb, p_testc, p_testd)
                        Create_X(J, 3) = GeneralCode.pf_wb(stress(J), p_testa, p_testb, p_testc, p_testd)
                    Next

                    For J As Integer = 0 To stress.Count - 1
                        'The Except Vector Is Solved Here So That The Solver Can Then Solve
                        'The Matrix Generated Either The Linear System Solver Or
                        'Newton Solver
                        'This Structure Fulfills The Requirements Of Form Vr = f(t)... But
                        'Which Actually Solves For 0 = Vr - f(t)
                        Create_Y(J) = GeneralCode.genu_weibull(stress(J), p_testa, p_testb, p_testc, p_testd) - vr(J)
                    Next

                    Dim eLast As Double = E_CurrentWB
                    E_CurrentWB = 0.0
                    For J As Integer = 0 To stress.Count - 1
                        E_CurrentWB = E_CurrentWB + CDbl((Create_Y(J)) ^ 2)
                    Next
                    Error_Measure(i) = E_CurrentWB
                    ' The lowest-error parameters are kept separately. The result is therefore the
                    ' best iterate seen, not the last one, which may have moved away after a
                    ' random restart.
                    If E_CurrentWB < E_NewtonMax Then
                        E_NewtonMax = E_CurrentWB
                        P1_A = p_testa
                        P2_A = p_testb
                        P3_A = p_testc
                        P4_A = p_testd
                    End If


                    If E_CurrentWB < 10 ^ -6 Then Exit For 'Convergence Check
                    ' On the first pass eLast is 0, so the relative change is 1 and this never
                    ' fires. A zero E_CurrentWB has already left the loop through the check above,
                    ' so this never divides by zero.
                    If Math.Abs((eLast - E_CurrentWB) / E_CurrentWB) < 10 ^ -8 Then 'Change Check
                        If E_NewtonMax <= 0 Then Exit For
                        'We Are Stuck In a Non-Zero Minimum
                        'So Jiggle The Solution And Try Again
                        Static rand As New Random 'we dont have good seeding.
                        ' Only p_testa and p_testb are restarted, to [0, 100) and (-100, 0].
                        ' p_testc and p_testd carry on from where they were.
                        p_testa = rand.NextDouble * 100 ' 3D Space Guess Forward Step
                        p_testb = rand.NextDouble * -100 '3D Space Guess Backward Step
                    End If

                    Dim Matrix1 As Double(,) = LinearAlgebra.MatTransposed(Create_X)
                    Dim Matrix2 As Double(,) = LinearAlgebra.MatMultd(Matrix1, Create_X)
                    Matrix1 = LinearAlgebra.MatTransposed(Create_X)
                    Dim Vector1() As Double = LinearAlgebra.MatMultVecd(Matrix1, Create_Y)
                    Dim VectorY() As Double = LinearAlgebra.VecNegd(Vector1)
                    ' Gauss-Newton step: solves (J^T J) cP = -J^T r, with the Jacobian in Create_X
                    ' and the residuals in Create_Y. The step is applied at the top of the next
                    ' pass, scaled down by 10, 10, 100 and 1000 for the four parameters.
                    cP = LinearAlgebra.MatSolved(Matrix2, VectorY)
                Next
                p1 = P1_A
                p2 = P2_A
                p3 = P3_A
                p4 = P4_A
                ' err is the sum of squared residuals of the best iterate, not an R-squared as in
                ' the single power, linear and logarithmic fits.
                err = E_NewtonMax
                Return True
            Catch ex As Exception
                ErrorMsg.Add(ex.ToString)
                Return False
            End Try

        End Function
#End Region
#Region "Extended Power Curve Fitting"


        'Note this function is similar in nature to Curve_Fit_Weibull.

        'This Function Performs The Non-Linear Curve Fitting For The Extended Power Function Shown Below.  This Is A Three Parameter Function
        'And Not All The Parameters p1-p3 Are Independent.  The Equations Solved In The Original Work Is Another Method For Performing
        'A Least Squares Fit But This Method Still Requires The Points Be Fit.  This Sub Has The Equations Precomputed And Uses The
        'Newton Method To Iteratively Solve For The Best Fit.

        '|Basic Information:
        'This Solves An Extended Power: V = Vr * (p1*stress^p2)^p3
        'V = Volume Measure (Or Vertical Distance In Plot)
        'M = Variable To Use To Control Asymptote Appearance (Or Horizontal Distance In Plot)
        'Vr = Residual Value
        'p1 = Input Parameter
        'p2 = Input Parameter
        'p3 = Input Parameter
        'K = Number Of Data Points For Fit
        Private Shared Function Curve_Fit_Extended_Power(ByVal stress As List(Of Double), ByVal vr As List(Of Double), ByVal z As Double, ByRef p1 As Double, ByRef p2 As Double, ByRef err As Double) As Boolean
            ' Same Gauss-Newton scheme as the Weibull fit, but with two parameters, no clamping
            ' and no random restart. z is passed unchanged to every model function. At most 5000
            ' passes are made.
            Try

                Dim p_testa As Double = 1 'Default Initialize P1 As Double = 1... This Is NOT A Divergent Solution!
                Dim p_testb As Double = -1
                Dim Iterative_N_Max As Integer = 5000

                'Set Up A Get It Working Approach For Two Parameter Tolerance Convergence
                Dim Create_X(stress.Count - 1, 1) As Double
                Dim Create_Y(stress.Count - 1) As Double
                Dim cP(1) As Double
                Dim Error_Measure(Iterative_N_Max) As Double
                Dim E_NewtonMax As Double = Double.MaxValue
                Dim E_CurrentEP As Double = 0.0
                Dim P1_A As Double
                Dim P2_A As Double

                For i As Integer = 0 To Iterative_N_Max - 1
                    p_testa = p_testa + cP(0) / 10
                    p_testb = p_testb + cP(1) / 10

                    For J As Integer = 0 To stress.Count - 1
                        'Now We Want The Vector Functions From The Except Matrix
                        'Solved For Each Of The Root Finding Values
                        Create_X(J, 0) = GeneralCode.pa_epf(stress(J), z, p_testa, p_testb)
                        Create_X(J, 1) = GeneralCode.pb_epf(stress(J), z, p_testa, p_testb)
                    Next

                    For J As Integer = 0 To stress.Count - 1
                        'The Except Vector Is Solved Here So That The Solver Can Then Solve
                        'The Matrix Generated Either The Linear System Solver Or
                        'Newton Solver
                        'This Structure Fulfills The Requirements Of Form Vr = f(t)... But
                        'Which Actually Solves For 0 = Vr - f(t)
                        Create_Y(J) = GeneralCode.genu_extended_power(stress(J), z, p_testa, p_testb) - vr(J)
                    Next

                    E_CurrentEP = 0.0
                    For J As Integer = 0 To stress.Count - 1
                        E_CurrentEP = E_CurrentEP + CDbl((Create_Y(J)) ^ 2)
                    Next

                    Error_Measure(i) = E_CurrentEP
                    If E_CurrentEP < E_NewtonMax Then
                        E_NewtonMax = E_CurrentEP
                        P1_A = p_testa
                        P2_A = p_testb
                    End If

                    If E_CurrentEP < 10 ^ -6 Then Exit For

                    Dim Matrix1 As Double(,) = LinearAlgebra.MatTransposed(Create_X)
                    Dim Matrix2 As Double(,) = LinearAlgebra.MatMultd(Matrix1, Create_X)
                    Matrix1 = LinearAlgebra.MatTransposed(Create_X)
                    Dim Vector1() As Double = LinearAlgebra.MatMultVecd(Matrix1, Create_Y)
                    Dim VectorY() As Double = LinearAlgebra.VecNegd(Vector1)
                    cP = LinearAlgebra.MatSolved(Matrix2, VectorY)

                Next
                p1 = P1_A
                p2 = P2_A
                ' Sum of squared residuals of the lowest-error pair, not an R-squared.
                err = E_NewtonMax
                Return True
            Catch ex As Exception
                ErrorMsg.Add(ex.ToString)
                Return False
            End Try
        End Function
#End Region
#Region "Single Power Curve Fitting"


        'This Function Is Used To Fit A Specific Line. (U.S. & S.M.)
        Private Shared Function Curve_Fit_SinglePower(ByVal X As List(Of Double), ByVal Y As List(Of Double), ByRef A As Double, ByRef B As Double, ByRef err As Double) As Boolean
            ' Fits ln Y = ln A + B*ln X, that is Y = A*X^B. Every X and Y must be positive. For
            ' the points (1, 2) and (10, 20) it gives B = 1 and A = 2.
            Try
                Dim Sx As Double = 0.0 'Sum Of X In Regression Math
                Dim Sy As Double = 0.0 'Sum Of Y In Regression Math
                Dim Sxy As Double = 0.0 'Sum Of X*Y In Regression Math
                Dim Sxx As Double = 0.0 'Sum Of X*X In Regression Math

                If X Is Nothing OrElse Y Is Nothing OrElse X.Count = 0 OrElse Y.Count = 0 Then
                    Return False
                End If

                ' Only X.Count drives the loops, so Y must have at least as many entries as X.
                Dim NumCoord As Integer = X.Count
                Dim AscaleIntercept As Double

                Dim XM As New List(Of Double)
                Dim YM As New List(Of Double)
                Dim yReg_XM As New List(Of Double)
                Dim yReg_YM As New List(Of Double)
                Dim residual_rss As Double
                Dim total_variance_tss As Double

                If X.Count > 1 Then
                    'Purpose: Regression Coefficients Of A Line A + B*X=PublicY

                    'Here All Points Are Used To Determine
                    'Regression Line Ascale And Bvalues
                    'Because Points Are Regressed In Log Space They Must
                    'First Be Logged
                    For I As Integer = 0 To X.Count - 1
                        XM.Add(X(I))
                        YM.Add(Y(I))
                        Sx = Sx + Math.Log(X(I))
                        'Log Y To Avoid Double Logging Y On The Graph
                        'Will Need To Invert This Out For Later
                        Sy = Sy + Math.Log(Y(I))
                        Sxy = Sxy + Math.Log(X(I)) * Math.Log(Y(I))
                        Sxx = Sxx + Math.Log(X(I)) ^ 2
                    Next

                    B = (NumCoord * Sxy - Sx * Sy) / (NumCoord * Sxx - Sx ^ 2)

                    'Inidividual Intercepts
                    AscaleIntercept = (Sy - B * Sx) / NumCoord
                    A = Math.Exp(AscaleIntercept) 'VS Inverts The Natural Log For True Intercept

                    yReg_XM.AddRange(XM)
                    For I As Integer = 0 To yReg_XM.Count - 1
                        'Regress Both X/Y The Same Amount Of Values So One Isn't Under Or Over Represented While Summing
                        Dim LogYval As Double = A * yReg_XM(I) ^ B 'VS Note: ^ In VisualBasic Is The Same As Math.Pow
                        yReg_YM.Add(LogYval)
                    Next

                    'Compute Both Square Error And R-Squared
                    'Determine Residual Sum Of Squares
                    If yReg_XM.Count > 0 Then
                        Dim HistorySlope As Integer = 1
                        residual_rss = GeneralCode.Squared_Residual(yReg_XM.Count, NumCoord, yReg_XM, yReg_YM, XM, YM, HistorySlope)
                        'Determine Total Sum Of Squares (TSS)
                        'Compute Variance Of Each Point Against The Experimental Data
                        For i As Integer = 0 To NumCoord - 1
                            ' With HistorySlope 1 the residual sum above compares log10 values, so
                            ' YM is converted to log10 before the total sum of squares below, and
                            ' both sums are in log10 space.
                            YM(i) = Math.Log10(YM(i)) 'Manipulates YM So It Is Consistant With X Space
                        Next
                        'Now Calculate Total Variance Of The Points
                        'This Function Calculates Total Variance (Tss)
                        total_variance_tss = GeneralCode.CalcSStot(YM, -1)
                        If residual_rss >= 0 And total_variance_tss > 0 Then
                            'Now Copy Everything Out
                            Dim rSquared As Double = 1 - (residual_rss / total_variance_tss)
                            err = rSquared
                        Else
                            ' A negative residual or a non-positive total sum lands here. err
                            ' then holds Double.MinValue, the most negative Double, rather than
                            ' an R-squared.
                            err = Double.MinValue
                        End If
                    End If
                    Return True
                Else
                    'Error Message
                    Return False
                End If 'NumericalPass
            Catch ex As Exception
                ErrorMsg.Add(ex.ToString)
                Return False
            End Try
        End Function
#End Region
#Region "Linear Correlation"


        ''' <summary>
        ''' Fits Y = A*X + B. Unlike the power fit, A is the slope and B the intercept. For the
        ''' points (0, 1) and (1, 3) it gives A = 2 and B = 1. If every X is equal, the denominator
        ''' is zero.
        ''' </summary>
        Private Shared Function Curve_Fit_Linear(ByVal X As List(Of Double), ByVal Y As List(Of Double), ByRef A As Double, ByRef B As Double, ByRef err As Double) As Boolean

            'Prepare Functional Needs (U.S.)
            Try
                Dim Sx As Double = 0.0# 'Sum Of X In Regression Math
                Dim Sy As Double = 0.0# 'Sum Of Y In Regression Math
                Dim Sxy As Double = 0.0# 'Sum Of X*Y In Regression Math
                Dim Sxx As Double = 0.0# 'Sum Of X*X In Regression Math

                If X Is Nothing OrElse Y Is Nothing OrElse X.Count = 0 OrElse Y.Count = 0 Then
                    Return False
                End If

                Dim NumCoord As Integer = X.Count

                Dim XM As New List(Of Double)
                Dim YM As New List(Of Double)
                Dim yReg_XM As New List(Of Double)
                Dim yReg_YM As New List(Of Double)
                Dim residual_rss As Double
                Dim total_variance_tss As Double

                If X.Count > 1 Then
                    'Purpose: Regression Coefficients Of A Line A + B*X=PublicY
                    'Here All Points Are Used To Determine
                    'Regression Line Ascale And Bvalues

                    For I As Integer = 0 To X.Count - 1
                        'Toss All The Data Into A Computational Array
                        XM.Add(X(I))
                        YM.Add(Y(I))
                        Sx = Sx + X(I)
                        Sy = Sy + Y(I)
                        Sxy = Sxy + X(I) * Y(I)
                        Sxx = Sxx + X(I) ^ 2
                    Next

                    A = (NumCoord * Sxy - Sx * Sy) / (NumCoord * Sxx - Sx ^ 2) 'Slope m
                    B = (Sy * Sxx - Sxy * Sx) / (NumCoord * Sxx - Sx ^ 2) 'intercept

                    'Regression Verification
                    yReg_XM.AddRange(XM)
                    For i As Integer = 0 To yReg_XM.Count - 1
                        'Regress Both X/Y The Same Amount Of Values So One Isn't Under Or Over Represented While Summing
                        Dim yFit As Double = A * yReg_XM(i) + B
                        yReg_YM.Add(yFit)
                    Next

                    'Compute Both Square Error And R-Squared
                    'Determine Residual Sum Of Squares
                    If yReg_XM.Count > 0 Then
                        Dim HistorySlope As Integer = 0
                        residual_rss = GeneralCode.Squared_Residual(yReg_XM.Count, NumCoord, yReg_XM, yReg_YM, XM, YM, HistorySlope)
                        'Determine Total Sum Of Squares (TSS)
                        'This Function Calculates Total Variance (Tss)
                        total_variance_tss = GeneralCode.CalcSStot(YM, -1)
                        If residual_rss >= 0 And total_variance_tss > 0 Then
                            'Now Copy Everything Out
                            Dim rSquared As Double = 1 - (residual_rss / total_variance_tss)
                            err = rSquared

                        Else
                            err = Double.MinValue
                        End If
                    End If
                    Return True
                Else
                    'Error Message
                    Return False
                End If 'If X.Count>1 Then
            Catch ex As Exception
                ErrorMsg.Add(ex.ToString)
                Return False
            End Try
        End Function
#End Region
#Region "Logarithmic Correlation"


        ''' <summary>
        ''' Fits Y = A*ln X + B and needs at least three points, all with positive X. For X = 1, e,
        ''' e^2 and Y = 1, 3, 5 it gives A = 2 and B = 1.
        ''' </summary>
        Private Shared Function Curve_Fit_Logarithmic(ByVal X As List(Of Double), ByVal Y As List(Of Double), ByRef A As Double, ByRef B As Double, ByRef err As Double) As Boolean

            'Prepare Functional Needs (U.S.)
            Try

                Dim Sy As Double = 0.0# 'Sum Of Y In Regression Math
                Dim Sxy As Double = 0.0# 'Sum Of Y*Ln(X) In Regression Math
                Dim Sxx As Double = 0.0# 'Sum Of X*X In Regression Math
                Dim lnX As Double = 0.0#
                Dim lnXlnX As Double = 0.0#

                If X Is Nothing OrElse Y Is Nothing OrElse X.Count = 0 OrElse Y.Count = 0 Then
                    Return False
                End If

                Dim NumCoord As Integer = X.Count

                Dim XM As New List(Of Double)
                Dim YM As New List(Of Double)
                Dim yReg_XM As New List(Of Double)
                Dim yReg_YM As New List(Of Double)

                If X.Count > 2 Then
                    'Purpose: Regression Coefficients Of A Line A + B*X=PublicY
                    'Here All Points Are Used To Determine
                    'Regression Line Ascale And Bvalues

                    For I As Integer = 0 To X.Count - 1
                        'Toss All The Data Into A Computational Array
                        XM.Add(X(I))
                        YM.Add(Y(I))
                        Sy = Sy + Y(I)
                        Sxx = Sxx + X(I) ^ 2
                        lnX = lnX + Math.Log(X(I))
                        lnXlnX = lnXlnX + (Math.Log(X(I)) * Math.Log(X(I)))

                        Sxy = Sxy + (Y(I) * Math.Log(X(I)))
                        Sxx = Sxx + X(I) ^ 2
                    Next I

                    A = (NumCoord * Sxy - Sy * lnX) / (NumCoord * lnXlnX - (lnX ^ 2)) 'Slope m
                    B = (Sy - A * lnX) / NumCoord 'intercept
                    'VS The A,B Line Describes The Log Function

                    yReg_XM.AddRange(XM)
                    For I As Integer = 0 To yReg_XM.Count - 1
                        'Regress Both X/Y The Same Amount Of Values So One Isn't Under Or Over Represented While Summing
                        Dim yFit As Double = A * Math.Log(yReg_XM(I)) + B
                        yReg_YM.Add(yFit)
                    Next

                    'Compute Both Square Error And R-Squared
                    'Determine Residual Sum Of Squares
                    If yReg_XM.Count > 0 Then
                        Dim HistorySlope As Integer = 0 'This Is Linear... But Here To Show Compatibility To All Methods
                        Dim residual_rss As Double = GeneralCode.Squared_Residual(yReg_XM.Count, NumCoord, yReg_XM, yReg_YM, XM, YM, HistorySlope)
                        'Determine Total Sum Of Squares (TSS)
                        'This Function Calculates Total Variance (Tss)
                        Dim total_variance_tss As Double = GeneralCode.CalcSStot(YM, -1)
                        If residual_rss >= 0 And total_variance_tss > 0 Then
                            'Now Copy Everything Out
                            Dim rSquared As Double = 1 - (residual_rss / total_variance_tss)
                            err = rSquared

                        Else
                            err = Double.MinValue
                        End If
                    End If
                    Return True
                Else
                    'Error Message
                    Return False
                End If 'If X.Count>2 Then
            Catch ex As Exception
                ErrorMsg.Add(ex.ToString)
                Return False
            End Try

        End Function
#End Region

    End Class

    Partial Public Class Shrinkage

        Public Const GA_START As Single = 1.2
        Public Const GC_START As Integer = 3
        Public Const MIN_SHRINKAGE_PTS As Integer = 3

        ''' <summary>
        ''' Estimates the shrinkage curve parameters for a USCS-classified soil and stores them with
        ''' the R-squared against the experimental shrinkage data. Returns the stored
        ''' Shrinkage_Estimated flag.
        ''' </summary>
        Public Shared Function Control_Shrinkage_PTF(ByVal aSoil As OneSoil) As Boolean
            'Estimate Shrinkage Vc, Ash, Bsh, Csh and AEV
            If aSoil Is Nothing Then Return False
            If aSoil.Shrinkage Is Nothing Then Return False
            If aSoil.Shrinkage.Shrinkage_Peltatra_Estimation Is Nothing Then Return False
            If aSoil.Classification Is Nothing OrElse aSoil.TextureStandard.ToUpper <> "USCS" Then Return False

            Try
                Dim Csh As Single 'Peltatra must always use the proper phi
                Dim ash As Double, Bsh As Double, AEV As Double
                Dim NSHRINK_EXPERIMENT As Integer, NSHRINK_FITTED As Integer
                Dim p_e_exp As New List(Of Double)
                Dim e_exp As New List(Of Double)
                Dim p_e_fitted As New List(Of Double)
                Dim e_fitted As New List(Of Double)
                Dim fit_error As Double
                Dim R_squared As Double
                Dim yTotExperimention As Double

                Dim yShrinkCell As String = ""
                Dim yAirCell As String = ""
                Dim yWaterCell As String = ""

                'Initialize Values To Default For Each Method To Avoid Mixing
                aSoil.Shrinkage.Shrinkage_Peltatra_Estimation.Estimated_ash = 0
                aSoil.Shrinkage.Shrinkage_Peltatra_Estimation.Estimated_bsh = 0
                aSoil.Shrinkage.Shrinkage_Peltatra_Estimation.Estimated_csh = 0
                aSoil.Shrinkage.Shrinkage_Peltatra_Estimation.Estimated_air_entry_value = 0
                aSoil.Shrinkage.Shrinkage_Peltatra_Estimation.Estimated_Shrinkage_Limit = 0
                aSoil.Shrinkage.Shrinkage_Peltatra_Estimation.Shrinkage_Estimated_Error = 0
                aSoil.Shrinkage.Shrinkage_Peltatra_Estimation.Shrinkage_Estimated = False 'Initialize

                If VolumeMassCalculator.VolumeMessCalcValidated(aSoil) Then
                    Dim PI As Double = aSoil.Classification.Plastic_Limit.Value
                    ' The states are checked in this order, so an undisturbed sample uses 9.57
                    ' even if it is also marked compacted. These exact-case tests must select the
                    ' same branch as the upper-cased tests in Calc_ash, or Csh and ash come from
                    ' different sample states.
                    If aSoil.Disturbed = "No" Then
                        Csh = 9.57
                    ElseIf aSoil.Compacted = "Yes" Then
                        Csh = 8.47
                    ElseIf aSoil.Remoulded = "Yes" Then
                        Csh = 25.31
                    End If
                    ' Csh starts at 0 and only the branches above set it, so zero here means none
                    ' of the three states matched.
                    If Csh = 0.0 Then
                        ErrorMsg.Add("Material must be undisturbed, compacted or remoulded to perform this estimation!")
                        Return False
                    End If
                    If Calc_ash(aSoil, ash) Then
                        If Calc_ShrinkAEV_Suction(aSoil, ash, Csh, aSoil.SoilSettings_General.Saturation.Value, aSoil.SoilSettings_General.SpecificGravity, AEV) Then
                            ' For ash = 0.65, saturation 1.0 and specific gravity 2.7, Bsh is
                            ' about 0.24. The same value is stored as the estimated shrinkage
                            ' limit.
                            Bsh = ash * aSoil.SoilSettings_General.Saturation.Value / aSoil.SoilSettings_General.SpecificGravity 'Doesn't Matter Currently If Saturation Is Conservative... Shrink Curve Isn't Impacted By This Max Or Min Value

                            'Collect Data On Solution
                            If ShrinkageHelper.Digi_Shrink_Total(aSoil, SYMENIA.SVSFEModels.Materials.Shrinkage.SHRINKAGE_TYPE.EXPERIMENTAL, p_e_exp, e_exp, yShrinkCell, yAirCell, yWaterCell) Then
                                NSHRINK_EXPERIMENT = p_e_exp.Count 'Get Number Of Data Points In The Original Dataset
                                yTotExperimention = GeneralCode.CalcSStot(e_exp, -1) 'Obtain The Error Offset From Experimental Data

                                'Collect Data On Solution
                                NSHRINK_FITTED = ShrinkageHelper.Digi_Shrink(150, ash, Bsh, Csh, aSoil.SoilSettings_General.Saturation.Value, aSoil.SoilSettings_General.SpecificGravity, aSoil.SoilSettings_General.VoidRatio, p_e_fitted, e_fitted)

                                ' Without experimental points R_squared stays 0. With no spread in
                                ' the measured values it is set to -999. In both cases the
                                ' estimate is still stored as valid.
                                If NSHRINK_EXPERIMENT > 0 AndAlso NSHRINK_FITTED > 0 Then
                                    fit_error = GeneralCode.Squared_Residual(NSHRINK_FITTED, NSHRINK_EXPERIMENT, p_e_fitted, e_fitted, p_e_exp, e_exp, 0)
                                    If yTotExperimention > 0 Then
                                        R_squared = 1 - (fit_error / yTotExperimention)
                                    Else
                                        R_squared = -999
                                    End If
                                End If
                            End If

                            aSoil.Shrinkage.Shrinkage_Peltatra_Estimation.Estimated_ash = ash
                            aSoil.Shrinkage.Shrinkage_Peltatra_Estimation.Estimated_bsh = Bsh
                            aSoil.Shrinkage.Shrinkage_Peltatra_Estimation.Estimated_csh = Csh
                            aSoil.Shrinkage.Shrinkage_Peltatra_Estimation.Estimated_air_entry_value = AEV
                            aSoil.Shrinkage.Shrinkage_Peltatra_Estimation.Estimated_Shrinkage_Limit = Bsh
                            aSoil.Shrinkage.Shrinkage_Peltatra_Estimation.Shrinkage_Estimated_Error = R_squared
                            aSoil.Shrinkage.Shrinkage_Peltatra_Estimation.Shrinkage_Estimated = True
                        End If
                    End If
                End If

                Return aSoil.Shrinkage.Shrinkage_Peltatra_Estimation.Shrinkage_Estimated
            Catch ex As Exception
                ErrorMsg.Add(ex.ToString)
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Fits the hyperbolic shrinkage curve (GeneralCode.genu_sh, b = a·S/Gs) to the measured
        ''' void ratios by a pattern search on a and c from GA_START and GC_START, and stores a, b, c,
        ''' the shrinkage limit b and R² (−999 without spread) on the hyperbolic fit.
        ''' </summary>
        Public Shared Function Control_Shrinkage_Fit(ByVal aSoil As OneSoil) As Boolean
            If aSoil Is Nothing OrElse aSoil.Shrinkage Is Nothing OrElse aSoil.Shrinkage.Shrinkage_Hyperbolic_Fit Is Nothing OrElse aSoil.SoilData Is Nothing Then Return False
            Dim fit As Shrinkage_Fit_Hyperbolic = aSoil.Shrinkage.Shrinkage_Hyperbolic_Fit
            fit.Shrinkage_Fit = False
            Dim w As List(Of Double) = aSoil.SoilData.shreGWC, e As List(Of Double) = aSoil.SoilData.shreVoid_Ratio
            If w Is Nothing OrElse e Is Nothing OrElse Math.Min(w.Count, e.Count) < MIN_SHRINKAGE_PTS Then
                ErrorMsg.Add(GlobalSettings.Language.Translate("NeedAtLeast{param1}PointsToFitCurve", MIN_SHRINKAGE_PTS.ToString, Nothing, Nothing, Nothing, Nothing))
                Return False
            End If
            If Not VolumeMassCalculator.VolumeMessCalcValidated(aSoil) Then Return False
            Dim S As Double = aSoil.SoilSettings_General.Saturation.Value, Gs As Double = aSoil.SoilSettings_General.SpecificGravity
            Dim sse = Function(q As Double()) Enumerable.Range(0, Math.Min(w.Count, e.Count)).Sum(Function(i) (e(i) - GeneralCode.genu_sh(w(i), q(0), q(1), S, Gs)) ^ 2)
            Dim p() As Double = {GA_START, GC_START}, stp() As Double = {0.1 * GA_START, 0.1 * GC_START}
            Dim best As Double = sse(p)
            ' A step up or down on each parameter is kept when it lowers the error; the steps are
            ' halved when none does.
            For iter As Integer = 1 To 100000
                Dim moved As Boolean = False
                For k As Integer = 0 To 1
                    For Each sgn As Integer In {1, -1}
                        Dim q() As Double = CType(p.Clone(), Double()) : q(k) += sgn * stp(k)
                        If q(k) <= 0 Then Continue For
                        Dim v As Double = sse(q)
                        If v < best Then best = v : p = q : moved = True
                    Next
                Next
                If Not moved Then stp(0) /= 2 : stp(1) /= 2
                If stp(0) < 0.000001 AndAlso stp(1) < 0.000001 Then Exit For
            Next
            Dim SStot As Double = GeneralCode.CalcSStot(e, -1)
            fit.Ash = p(0) : fit.Csh = p(1) : fit.Bsh = p(0) * S / Gs : fit.Shrinkage_Limit = fit.Bsh
            fit.Shrinkage_Error = If(SStot > 0, 1 - best / SStot, -999)
            fit.Shrinkage_Fit = True
            Return True
        End Function

        ''' <summary>
        ''' Air-entry suction from the shrinkage curve: the water of the curve at the shrinkage limit
        ''' b = a·S/Gs (void ratio genu_sh there) is found on the soil's Peltatra and Xing SWCC by
        ''' bisection in log10(suction) over the graph suction range. False without that SWCC or
        ''' when the water content lies outside the range.
        ''' </summary>
        Public Shared Function Calc_ShrinkAEV_Suction(ByVal aSoil As OneSoil, ByVal ash As Double, ByVal Csh As Double, ByVal S As Double, ByVal Gs As Double, ByRef AEV As Double) As Boolean
            Dim thetaS, a, n, m, hr As Double
            If Csh <= 0 OrElse Gs <= 0 OrElse Not GeneralCode.Get_Theta_S(aSoil, False, thetaS) OrElse
               Not GeneralCode.Find_Param(SVFlux.SWCC.SWCC_METHOD.PeltatraAndXing, aSoil, -1, False, a, n, m, hr) Then Return False
            Dim w As Double = ash * S / Gs
            Dim theta As Double = GeneralCode.GWCConvert2VWC(w, Gs, GeneralCode.genu_sh(w, ash, Csh, S, Gs))
            Dim vwc = Function(l As Double) GeneralCode.genu_vwc(10 ^ l, a, n, m, hr, 1000000.0, SVFlux.SWCC.SWCC_METHOD.PeltatraAndXing, thetaS)
            Dim lo As Double = Math.Log10(SYMENIAGraphRoutines.GRAPH_PROPERTIES.Suction_Min), hi As Double = Math.Log10(SYMENIAGraphRoutines.GRAPH_PROPERTIES.Suction_Max)
            If theta >= vwc(lo) OrElse theta <= vwc(hi) Then Return False
            For i As Integer = 1 To 60
                If vwc((lo + hi) / 2) > theta Then lo = (lo + hi) / 2 Else hi = (lo + hi) / 2
            Next
            AEV = 10 ^ ((lo + hi) / 2)
            Return True
        End Function

        ''' <summary>Air-entry suction of the hyperbolic fit, stored as its True_air_entry_value.</summary>
        Public Shared Function Calc_ShrinkAEV_Suction(ByVal aSoil As OneSoil) As Boolean
            If aSoil Is Nothing OrElse aSoil.Shrinkage Is Nothing OrElse aSoil.Shrinkage.Shrinkage_Hyperbolic_Fit Is Nothing OrElse Not VolumeMassCalculator.VolumeMessCalcValidated(aSoil) Then Return False
            Dim fit As Shrinkage_Fit_Hyperbolic = aSoil.Shrinkage.Shrinkage_Hyperbolic_Fit, AEV As Double
            If Not fit.Shrinkage_Fit OrElse Not Calc_ShrinkAEV_Suction(aSoil, fit.Ash, fit.Csh, aSoil.SoilSettings_General.Saturation.Value, aSoil.SoilSettings_General.SpecificGravity, AEV) Then Return False
            fit.True_air_entry_value = AEV
            Return True
        End Function

        Private Shared Function Calc_ash(ByVal asoil As OneSoil, ByRef ash As Double) As Boolean
            If asoil Is Nothing Then Return False
            If asoil.Shrinkage Is Nothing Then Return False
            If asoil.Shrinkage.Shrinkage_Peltatra_Estimation Is Nothing Then Return False
            If asoil.Classification Is Nothing OrElse asoil.TextureStandard.ToUpper <> "USCS" Then Return False

            ash = 0
            ' If no sample state matches, PercentWater stays 0, so ash is 0 and the function still
            ' returns True.
            Dim PercentWater As Double

            'if statements test what the material is
            If asoil.Disturbed.ToUpper = "NO" Then
                PercentWater = 0.3559 * asoil.Classification.Plastic_Limit.Value + 0.1528
            ElseIf asoil.Compacted.ToUpper = "YES" Then
                PercentWater = 0.3559 * asoil.Classification.Plastic_Limit.Value + 0.1528
            ElseIf asoil.Remoulded.ToUpper = "YES" Then
                PercentWater = 0.2907 * asoil.Classification.Plastic_Limit.Value + 0.11431
            End If
            ' e = w*Gs. For Plastic_Limit 0.25 on the undisturbed or compacted branch, w =
            ' 0.3559*0.25 + 0.1528, about 0.2418. With Gs 2.7 that makes ash about 0.653.
            Dim e As Double = PercentWater * asoil.SoilSettings_General.SpecificGravity 'convert percent water to e
            ash = e
            Return True
        End Function

    End Class

End Class
End Namespace
