Namespace SYMENIAUtilities

    Public Class MonteCarlo

        Public Shared lockObj As New Object
        Private Shared ran2Lock As New Object

        Public Const e As Double = 2.71828182845905
        Public Const norm As Double = 2.32830654929573E-10
        Public Const m1 As Double = 4294967087.0#
        Public Const m2 As Double = 4294944443.0#
        Public Const a12 As Double = 1403580.0#
        Public Const a13n As Double = 810728.0#
        Public Const a21 As Double = 527612.0#
        Public Const a23n As Double = 1370589.0#
        Public Shared s10 As Double
        Public Shared s11 As Double
        Public Shared s12 As Double
        Public Shared s20 As Double
        Public Shared s21 As Double
        Public Shared s22 As Double

        Public Shared Function GenNormal(ByVal m As Double, ByVal s As Double) As Double
            ' Generates a Normally distributed random number using the Box-Muller transformation
            ' m = mean
            ' s = standard deviation
            ' return error code -1 for standard deviation less than 0
            Dim randomnumber, X1 As Double
            ' s < 0 returns -1 instead of raising. s = 0 returns the mean without consuming a
            ' draw.
            If s < 0.0# Then
                randomnumber = -1.0#
            ElseIf s = 0 Then
                randomnumber = m
            Else
                ' Two separate YRandom draws are used, one for the radius and one for the angle.
                ' Only the sine half of the pair is kept, so each result consumes two uniforms.
                ' YRandom never returns 0, so the log stays finite.
                X1 = (-2.0# * Math.Log(YRandom)) ^ 0.5 * Math.Sin(2.0# * Math.PI * YRandom)
                randomnumber = m + s * X1
            End If
            Return randomnumber
        End Function

        Public Shared Function GenTriangular(ByVal a As Double, ByVal b As Double, ByVal c As Double) As Double
            ' a = minimum value
            ' b = most likely value
            ' c = maximum value
            Dim randomnumber, u, p As Double
            ' Returns a for bad ordering (a > b or b > c) and for a zero-width range, so no
            ' division by c - a = 0 occurs.
            If a > b Or b > c Then GoTo 20
            If c = a Then GoTo 10
            ' p is the peak height of the density and (b - a)/(c - a) is the CDF at the mode.
            ' Example: a = 0, b = 1, c = 4 gives p = 0.5 and split 0.25; u = 0.25 gives
            ' Sqrt(2*0.25*1/0.5) = 1 = b, and u near 1 gives values near c.
            p = 2.0# / (c - a)
            u = YRandom()
            If (u <= (b - a) / (c - a)) Then GoTo 30
            randomnumber = c - Math.Sqrt(2.0# * (1.0# - u) * (c - b) / p)
            GoTo 40
10:         randomnumber = a
            GoTo 40
20:         randomnumber = a
            GoTo 40
30:         randomnumber = Math.Sqrt(2.0# * u * (b - a) / p) + a
40:         Return randomnumber
        End Function
        ''' <summary>
        ''' The parameter order differs from GenTriangular: here b is the maximum and c the mode. x
        ''' outside [a, b] returns 0 because y keeps its default. At x = c both branches agree on
        ''' 2/(b - a); for example, a = 0, b = 4, c = 1, x = 1 gives 0.5.
        ''' </summary>
        Public Shared Function Triangular_Y(ByVal a As Double, ByVal b As Double, ByVal c As Double, ByVal x As Double) As Double
            ' equation of y for triangular distribution
            ' a = minimum value
            ' b = maximum value
            ' c = most likely value

            Dim y As Double
            If (a <= x) AndAlso (x <= c) Then
                y = 2.0# * (x - a) / ((b - a) * (c - a))
            ElseIf (c <= x) AndAlso (x <= b) Then
                y = 2.0# * (b - x) / ((b - a) * (b - c))
            End If
            Return y
        End Function
        Public Shared Function Uniform_Y(ByVal a As Double, ByVal b As Double, ByVal x As Double) As Double
            ' Equation of y for uniform distribution
            ' a = minimum value
            ' b = maximum value

            Dim y As Double
            If x < a OrElse x > b Then
                y = 0.0#
            ElseIf (a <= x) AndAlso (x <= b) Then
                y = 1.0# / (b - a)
            End If
            Return y
        End Function

        Public Shared Function GenUniform(ByVal a As Double, ByVal b As Double) As Double
            ' Generates a uniformed distributed random number 
            ' a = minimum value
            ' b = maximum value
            Dim randomnumber As Double
            If a > b Then
                randomnumber = a
            ElseIf a = b Then
                randomnumber = a
            Else
                ' YRandom lies strictly inside (0, 1), so results lie strictly between a and b.
                randomnumber = YRandom() * (b - a) + a
            End If
            Return randomnumber
        End Function
        ''' <summary>
        ''' a is the rate, so the mean is 1/a, and a &lt;= 0 returns -1. Example: a = 2 with a
        ''' uniform of 0.5 gives Log(2)/2, about 0.347.
        ''' </summary>
        Public Shared Function GenExpon(ByVal a As Double) As Double
            ' Generates an exponentially distributed random number
            ' a = Scalar
            Dim randomnumber As Double
            If a <= 0.0# Then
                randomnumber = -1.0#
            Else
                ' 1 - YRandom also lies in (0, 1), so the log is finite.
                randomnumber = -(1.0# / a) * Math.Log(1.0# - YRandom)
            End If
            Return randomnumber
        End Function
        ''' <summary>
        ''' Means up to m_limit use the product method, whose number of draws grows with the mean.
        ''' Larger means go to the accept-reject routine.
        ''' </summary>
        Public Shared Function GenPoisson(ByVal m As Double) As Double
            ' Generates a Poisson distributed random number
            ' m = mean
            Dim randomnumber As Double
            Dim m_limit As Long
            m_limit = 35
            If m < 0.0# Then
                randomnumber = -1.0#
            ElseIf m = 0.0# Then
                randomnumber = 0.0#
            ElseIf m <= m_limit Then
                randomnumber = PoissonTest1(m)
            ElseIf m > m_limit Then
                randomnumber = PoissonTest2(m)
            End If
            Return randomnumber
        End Function
        ''' <summary>
        ''' Uses only the six shared s fields and is independent of ran2. Each call advances both
        ''' streams once, so the value any caller gets depends on every draw made before it.
        ''' </summary>
        Public Shared Function YRandom() As Double
            ' Generates a uniform random number from two combined multiple recursive streams

            Dim randomnumber, YI, YL, YL2 As Double
            Dim Yarray As Int64
            ' All six zero means unseeded, so setting all of them to zero restarts the default
            ' sequence. Each stream needs at least one nonzero state value, or it would stay at
            ' zero forever.
            If s10 = 0.0# And s11 = 0.0# And s12 = 0.0# And (s20 = 0.0# And s21 = 0.0# And s22 = 0.0#) Then
                ' Initial Seed Values
                s10 = 64785.0
                s11 = 3546.0
                s12 = 123456.0
                s20 = 658478.0
                s21 = 73575.0
                s22 = 234567.0
            End If
            ' First Stream
            YL = a12 * s11 - a13n * s10
            ' Conversion to Int64 rounds to nearest rather than truncating, so the remainder below
            ' can be negative by up to half of m1. The next step adds m1 back, leaving YL in
            ' 0..m1-1.
            Yarray = YL / m1
            YL = YL - (Yarray) * m1
            If YL < 0.0# Then
                YL = YL + m1
            End If
            s10 = s11
            s11 = s12
            s12 = YL
            ' Second Stream
            YL2 = a21 * s22 - a23n * s20
            Yarray = YL2 / m2
            YL2 = YL2 - (Yarray) * m2
            If YL2 < 0.0# Then
                YL2 = YL2 + m2
            End If
            s20 = s21
            s21 = s22
            s22 = YL2
            ' Combination
            If YL <= YL2 Then
                YI = (YL - YL2 + m1) * norm
            Else
                YI = (YL - YL2) * norm
            End If
            randomnumber = YI
            Return randomnumber
        End Function
        ''' <summary>
        ''' Multiplies uniforms until the product falls to e^-lambda or below, and returns the
        ''' number of factors drawn before that. For example, lambda = 2 stops once the product is
        ''' at most about 0.135. Each uniform lies in (0, 1), so the product strictly decreases.
        ''' </summary>
        Public Shared Function PoissonTest1(ByVal lambda As Double) As Double
            ' Generates poisson random number
            ' lambda = mean
            ' lambda <= 35

            Dim poissonNumber, randomnumber, Y, prod As Double
            prod = e ^ -lambda
            Y = 1
            Do
                randomnumber = YRandom()
                Y = Y * randomnumber
                If Y <= prod Then
                    Exit Do
                Else
                    poissonNumber = poissonNumber + 1.0#
                End If
            Loop
            PoissonTest1 = poissonNumber
        End Function

        ''' <summary>
        ''' Precondition m &gt;= 1: mu = Int(m) is used as a divisor and inside Math.Log, so a
        ''' mean below 1 makes it 0. The result is mu + x, an offset from the integer
        ''' part of the mean.
        ''' </summary>
        Public Shared Function PoissonTest2(ByVal m As Double) As Double
            ' Generates a Poisson distributed random number
            ' The PTRUA procedure defined here is a C-language function by W.Hoermann and G.Derflinger
            ' This is a version of the PTPE procedure described by Schmeiser and Kachitvichyanukul

            Dim ftab1, ftab2, ftabdiff, ftabk, ftabexp As Double
            Dim kExit As Boolean
            Dim mu, delta, x As Long
            Dim Test, uVariate As Double

            ' step 0 compute table size necessary
            mu = Int(m)
            ' The Long assignment rounds the square root. Example m = 50: Sqrt(2*50*Log(6400/PI))
            ' = Sqrt(761.9), about 27.6, giving delta = 28; ftab1 = Sqrt(PI*50/2) is about
            ' 8.86.
            delta = Math.Sqrt(2 * mu * Math.Log(128 * mu / Math.PI))
            ' step 1 set up the four regions used in the tail focused accept-reject step
            ftab1 = Math.Sqrt(Math.PI * mu / 2.0#)   'coeff of variation
            ftab2 = ftab1 + Math.Sqrt(Math.PI * (mu + delta / 2.0#) / 2.0#) * e ^ (1 / (2 * mu + delta))    'coefficient of variation
            ftabexp = ftab2 + 1  'constant
            ftabdiff = ftabexp + 1.0129030479320018  'constant
            ftabk = ftabdiff + 2 / delta * (2 * mu + delta) * e ^ -(delta / (2 * mu + delta) * (1.0# + delta / 2.0#))    'constant

            ' ftab1, ftab2, ftabexp, ftabdiff and ftabk are cumulative boundaries, so the If
            ' chain must test them in ascending order. The uniform scaled by ftabk picks each
            ' region in proportion to its width.
            Do
                ' step 2 Generate a uniform random value u
                Dim uRandomValue As Double = YRandom() * ftabk

                'Generate an exponential random value 1
                Dim extest As Double = GenExpon(1.0#)

                kExit = False

                ' step 3 If then u falls in region 1, result meets goal
                If uRandomValue <= ftab1 Then
                    ' region 1 normal hat
                    Dim NormY As Double = GenNormal(0.0#, 1.0#)
                    uVariate = -Math.Abs(NormY) * Math.Sqrt(mu)
                    ' Int floors toward negative infinity, so -2.3 gives -3.
                    x = Int(uVariate)
                    ' Each Test subtracts x*Log(m/mu), which folds in the fractional
                    ' part of m. The later exact bound can then be written in terms of the integer
                    ' mu alone.
                    Test = -(NormY ^ 2 / 2.0#) - extest - x * Math.Log(m / mu)
                    If x <= -mu Then       ' reject if result < 0
                        ' This literal is the rejection marker. The check after the If chain
                        ' compares against the same literal, so both must change together.
                        Test = 1.79769313486231E+308
                    End If
                ElseIf uRandomValue <= ftab2 Then
                    ' region 2 normal hat
                    Dim NormY As Double = GenNormal(0.0#, 1.0#)
                    uVariate = 1.0# + Math.Abs(NormY) * Math.Sqrt(mu + (delta / 2.0#))
                    x = Int(uVariate) + 1
                    Test = (-uVariate ^ 2 + 2.0# * uVariate) / (2 * mu + delta) - extest - x * Math.Log(m / mu)
                    If x >= delta Then       ' reject if result > decile number of intervals
                        Test = 1.79769313486231E+308
                    End If
                ElseIf uRandomValue <= ftabexp Then      ' region 3 exponential hat
                    x = 0
                    Test = -extest
                ElseIf uRandomValue <= ftabdiff Then        ' region 4 exponential hat
                    x = 1
                    Test = -extest - Math.Log(m / mu)
                Else    ' (u > ftabdiff) region 5 exponential hat
                    Dim expoRandomValue As Double = GenExpon(1.0#)
                    uVariate = delta + expoRandomValue * (2.0# / delta) * (2 * mu + delta)
                    x = Int(uVariate) + 1
                    Test = -(delta / (2 * mu + delta) * (1.0# + uVariate / 2.0#)) - extest - x * Math.Log(m / mu)
                End If

                ' ftab3 to ftab5 form cheap bounds; the exact log ratio is computed only when Test
                ' falls between them.
                If Test < 1.79769313486231E+308 Then
                    Dim ftab3 As Double = (x * (x + 1)) / (2 * mu)
                    Dim ftab4 As Double = (ftab3 * (2 * x + 1)) / (6 * mu)
                    Dim ftab5 As Double = (ftab3 * ftab3) / 3
                    Dim ftab6, ftab7 As Double
                    ftab6 = -ftab3 + ftab4
                    If uVariate > 0.0# Then
                        ftab7 = -ftab3
                    Else
                        ftab7 = -ftab3 + ftab4 - (ftab5 / (mu + x + 1))
                    End If

                    ' Step 4: if s <= t, then result meets goal
                    If Test <= ftab7 Then
                        kExit = True
                    ElseIf Test > ftab6 Then    ' step 5: If s > t, then result does not meet goal
                        kExit = False
                    Else        ' Step 6: If s > t and z <= s, then result meets goal
                        ' this latter check can be performed with successive multiplications
                        If Test <= (x * Math.Log(mu) - logMuPlusXFactorialOverMuFactorial(mu, x)) Then
                            kExit = True
                        Else        ' Step7 If s > t and z > s, then reject
                            kExit = False
                        End If
                    End If
                End If
            Loop Until kExit
            Return x + mu
        End Function
        ''' <summary>
        ''' Costs |X| logarithms. For X &lt; 0 it subtracts Log(mu) down to Log(mu + X + 1), so mu +
        ''' X must stay at least 0. Example: mu = 5, X = -2 gives -(Log 5 + Log 4) = Log(3!/5!) =
        ''' -Log 20.
        ''' </summary>
        Public Shared Function logMuPlusXFactorialOverMuFactorial(ByVal mu As Long, ByVal X As Long) As Double
            ' Returns log(mu+1)(mu+2)...(mu+X) = log(mu+X)! - log(mu)!

            Dim ftabprod As Double
            Dim Y As Double
            If X = 0 Then
                logMuPlusXFactorialOverMuFactorial = 0.0#
            Else
                ftabprod = 0.0#
                If X > 0 Then
                    For Y = mu + 1 To mu + X
                        ftabprod = ftabprod + Math.Log(Y)
                    Next Y
                    logMuPlusXFactorialOverMuFactorial = ftabprod
                ElseIf X < 0 Then
                    For Y = 1 To -X
                        ftabprod = ftabprod - Math.Log(mu - Y + 1.0#)
                    Next Y
                    logMuPlusXFactorialOverMuFactorial = ftabprod
                End If
            End If
        End Function
        ''' <summary>
        ''' Unlike GenPoisson, this sends every mean of 1 or more to the accept-reject routine, whose
        ''' precondition is m &gt;= 1; smaller positive means use the product method. N2Current receives the last raw ran2 uniform,
        ''' which a caller can pass back as N1Pre to chain correlated draws.
        ''' </summary>
        Public Shared Function RandomValue_Poisson(ByVal iSeed As Integer, ByVal m As Double, ByVal N1Pre As Double, ByRef N2Current As Double, ByVal blnCorrelation As Boolean, ByVal Correlation As Double) As Double
            ' Generates a Poisson distributed random number
            ' m = mean
            ' Returns -1 if m<0
            Dim randomnumber As Double
            Dim m_limit As Long
            m_limit = 35
            If m < 0.0# Then
                randomnumber = -1.0#
            ElseIf m = 0.0# Then
                randomnumber = 0.0#
            ElseIf m < 1.0# Then
                randomnumber = PoissonTest1_Correlation(iSeed, m, N1Pre, N2Current, blnCorrelation, Correlation)
            Else
                randomnumber = PoissonTest2_Correlation(iSeed, m, N1Pre, N2Current, blnCorrelation, Correlation)
            End If
            Return randomnumber
        End Function
        ''' <summary>
        ''' Draws from ran2 rather than YRandom. As in PoissonTest1, the loop ends once the product
        ''' drops to e^-lambda or below.
        ''' </summary>
        Public Shared Function PoissonTest1_Correlation(ByVal iSeed As Integer, ByVal lambda As Double, ByVal N1Pre As Double, ByRef N2Current As Double, ByVal blnCorrelation As Boolean, ByVal Correlation As Double) As Double
            ' Generates poisson random number
            ' lambda = mean
            ' lambda <= 35

            Dim poissonNumber, randomnumber, Y, prod As Double

            prod = e ^ -lambda
            Y = 1
            Do
                randomnumber = NaRandom(iSeed, N1Pre, N2Current, blnCorrelation, Correlation)
                Y = Y * randomnumber
                If Y <= prod Then
                    Exit Do
                Else
                    poissonNumber = poissonNumber + 1.0#
                End If
            Loop
            PoissonTest1_Correlation = poissonNumber
        End Function
        Public Shared Function PoissonTest2_Correlation(ByVal iSeed As Integer, ByVal m As Double, ByVal N1Pre As Double, ByRef N2Current As Double, ByVal blnCorrelation As Boolean, ByVal Correlation As Double) As Double
            ' Generates a Poisson distributed random number
            ' The PTRUA procedure defined here is a C-language function by W.Hoermann and G.Derflinger
            ' This is a version of the PTPE procedure described by Schmeiser and Kachitvichyanukul

            Dim ftab1, ftab2, ftabdiff, ftabk, ftabexp As Double
            Dim kExit As Boolean
            Dim mu, delta, x As Long
            Dim Test, uVariate As Double

            ' step 0 compute table size necessary
            mu = Int(m)
            delta = Math.Sqrt(2 * mu * Math.Log(128 * mu / Math.PI))
            ' step 1 set up the four regions used in the tail focused accept-reject step
            ftab1 = Math.Sqrt(Math.PI * mu / 2.0#)   'coeff of variation
            ftab2 = ftab1 + Math.Sqrt(Math.PI * (mu + delta / 2.0) / 2.0#) * e ^ (1 / (2 * mu + delta))    'coefficient of variation
            ftabexp = ftab2 + 1  'constant
            ftabdiff = ftabexp + 1.0129030479320018  'constant
            ftabk = ftabdiff + 2 / delta * (2 * mu + delta) * e ^ -(delta / (2 * mu + delta) * (1.0# + delta / 2.0#))    'constant

            Do
                ' step 2 Generate a uniform random value u
                Dim uRandomValue As Double = NaRandom(iSeed, N1Pre, N2Current, blnCorrelation, Correlation)
                If blnCorrelation Then
                    ' Mixes the previous uniform N1Pre with the new one using weights Correlation
                    ' and Sqrt(1 - Correlation^2); Correlation = 0.6 gives weights 0.6 and 0.8.
                    ' Only this region-selecting uniform is correlated, because the normal and
                    ' exponential draws come from YRandom.
                    uRandomValue = Correlation * N1Pre + Math.Sqrt(1.0# - Correlation * Correlation) * uRandomValue
                End If
                uRandomValue = uRandomValue * ftabk

                'Generate an exponential random value 1
                Dim extest As Double = GenExpon(1.0#)

                kExit = False

                ' step 3 If then u falls in region 1, result meets goal
                If uRandomValue <= ftab1 Then
                    ' region 1 normal hat
                    Dim NormY As Double = GenNormal(0.0#, 1.0#)
                    uVariate = -Math.Abs(NormY) * Math.Sqrt(mu)
                    x = Int(uVariate)
                    Test = -(NormY ^ 2 / 2.0#) - extest - x * Math.Log(m / mu)
                    If x <= -mu Then       ' reject if result < 0
                        Test = 1.79769313486231E+308
                    End If
                ElseIf uRandomValue <= ftab2 Then
                    ' region 2 normal hat
                    Dim NormY As Double = GenNormal(0.0#, 1.0#)
                    uVariate = 1.0# + Math.Abs(NormY) * Math.Sqrt(mu + (delta / 2.0#))
                    x = Int(uVariate) + 1
                    Test = (-uVariate ^ 2 + 2.0# * uVariate) / (2 * mu + delta) - extest - x * Math.Log(m / mu)
                    If x >= delta Then       ' reject if result > decile number of intervals
                        Test = 1.79769313486231E+308
                    End If
                ElseIf uRandomValue <= ftabexp Then      ' region 3 exponential hat
                    x = 0
                    Test = -extest
                ElseIf uRandomValue <= ftabdiff Then        ' region 4 exponential hat
                    x = 1
                    Test = -extest - Math.Log(m / mu)
                Else    ' (u > ftabdiff) region 5 exponential hat
                    Dim expoRandomValue As Double = GenExpon(1.0#)
                    uVariate = delta + expoRandomValue * (2.0# / delta) * (2 * mu + delta)
                    x = Int(uVariate) + 1
                    Test = -(delta / (2 * mu + delta) * (1.0# + uVariate / 2.0#)) - extest - x * Math.Log(m / mu)
                End If

                If Test < 1.79769313486231E+308 Then
                    Dim ftab3 As Double = (x * (x + 1)) / (2 * mu)
                    Dim ftab4 As Double = (ftab3 * (2 * x + 1)) / (6 * mu)
                    Dim ftab5 As Double = (ftab3 * ftab3) / 3
                    Dim ftab6, ftab7 As Double
                    ftab6 = -ftab3 + ftab4
                    If uVariate > 0.0# Then
                        ftab7 = -ftab3
                    Else
                        ftab7 = -ftab3 + ftab4 - (ftab5 / (mu + x + 1))
                    End If

                    ' Step 4: if s <= t, then result meets goal
                    If Test <= ftab7 Then
                        kExit = True
                    ElseIf Test > ftab6 Then    ' step 5: If s > t, then result does not meet goal
                        kExit = False
                    Else        ' Step 6: If s > t and z <= s, then result meets goal
                        ' this latter check can be performed with successive multiplications
                        If Test <= (x * Math.Log(mu) - logMuPlusXFactorialOverMuFactorial(mu, x)) Then
                            kExit = True
                        Else        ' Step7 If s > t and z > s, then reject
                            kExit = False
                        End If
                    End If
                End If
            Loop Until kExit
            Return x + mu
        End Function

        Public Shared Function PoissonTest2_Correlation_orig(ByVal iSeed As Integer, ByVal m As Double, ByVal N1Pre As Double, ByRef N2Current As Double, ByVal blnCorrelation As Boolean, ByVal Correlation As Double) As Double
            ' Generates a Poisson distributed random number
            ' The PTRUA procedure defined here is a C-language function by W.Hoermann and G.Derflinger
            ' This is a version of the PTPE procedure described by Schmeiser and Kachitvichyanukul

            Dim ftab1, ftab2, ftabdiff, ftabk, ftabexp As Double
            Dim kExit As Boolean
            Dim mu, delta, x As Long
            Dim Test, uVariate As Double

            ' step 0 compute table size necessary
            mu = Int(m)
            delta = Math.Sqrt(2 * mu * Math.Log(128 * mu / Math.PI))
            ' step 1 set up the four regions used in the tail focused accept-reject step
            ftab1 = Math.Sqrt(Math.PI * mu / 2.0#)   'coeff of variation
            ftab2 = ftab1 + Math.Sqrt(Math.PI * (mu + delta / 2.0) / 2.0#) * e ^ (1 / (2 * mu + delta))    'coefficient of variation
            ftabexp = ftab2 + 1  'constant
            ftabdiff = ftabexp + 1.0129030479320018  'constant
            ftabk = ftabdiff + 2 / delta * (2 * mu + delta) * e ^ -(delta / (2 * mu + delta) * (1.0# + delta / 2.0#))    'constant

            Do
                ' step 2 Generate a uniform random value u
                NaRandom(iSeed, N1Pre, N2Current, blnCorrelation, Correlation)
                Dim uRandomValue As Double = 0.084224 * ftabk

                'Generate an exponential random value 1
                Dim extest As Double = GenExpon(1.0#)

                kExit = False

                ' step 3 If then u falls in region 1, result meets goal
                If uRandomValue <= ftab1 Then
                    ' region 1 normal hat
                    Dim NormY As Double = GenNormal(0.0#, 1.0#)
                    uVariate = -Math.Abs(NormY) * Math.Sqrt(mu)
                    x = Int(uVariate)
                    Test = -(NormY ^ 2 / 2.0#) - extest - x * Math.Log(m / mu)
                    If x <= -mu Then       ' reject if result < 0
                        Test = 1.79769313486231E+308
                    End If
                ElseIf uRandomValue <= ftab2 Then
                    ' region 2 normal hat
                    Dim NormY As Double = GenNormal(0.0#, 1.0#)
                    uVariate = 1.0# + Math.Abs(NormY) * Math.Sqrt(mu + (delta / 2.0#))
                    x = Int(uVariate) + 1
                    Test = (-uVariate ^ 2 + 2.0# * uVariate) / (2 * mu + delta) - extest - x * Math.Log(m / mu)
                    If x >= delta Then       ' reject if result > decile number of intervals
                        Test = 1.79769313486231E+308
                    End If
                ElseIf uRandomValue <= ftabexp Then      ' region 3 exponential hat
                    x = 0
                    Test = -extest
                ElseIf uRandomValue <= ftabdiff Then        ' region 4 exponential hat
                    x = 1
                    Test = -extest - Math.Log(m / mu)
                Else    ' (u > ftabdiff) region 5 exponential hat
                    Dim expoRandomValue As Double = GenExpon(1.0#)
                    uVariate = delta + expoRandomValue * (2.0# / delta) * (2 * mu + delta)
                    x = Int(uVariate) + 1
                    Test = -(delta / (2 * mu + delta) * (1.0# + uVariate / 2.0#)) - extest - x * Math.Log(m / mu)
                End If

                If Test < 1.79769313486231E+308 Then
                    Dim ftab3 As Double = (x * (x + 1)) / (2 * mu)
                    Dim ftab4 As Double = (ftab3 * (2 * x + 1)) / (6 * mu)
                    Dim ftab5 As Double = (ftab3 * ftab3) / 3
                    Dim ftab6, ftab7 As Double
                    ftab6 = -ftab3 + ftab4
                    If uVariate > 0.0# Then
                        ftab7 = -ftab3
                    Else
                        ftab7 = -ftab3 + ftab4 - (ftab5 / (mu + x + 1))
                    End If

                    ' Step 4: if s <= t, then result meets goal
                    If Test <= ftab7 Then
                        kExit = True
                    ElseIf Test > ftab6 Then    ' step 5: If s > t, then result does not meet goal
                        kExit = False
                    Else        ' Step 6: If s > t and z <= s, then result meets goal
                        ' this latter check can be performed with successive multiplications
                        If Test <= (x * Math.Log(mu) - logMuPlusXFactorialOverMuFactorial(mu, x)) Then
                            kExit = True
                        Else        ' Step7 If s > t and z > s, then reject
                            kExit = False
                        End If
                    End If
                End If
            Loop Until kExit
            Return x + mu
        End Function
        ''' <summary>
        ''' Stores the ran2 draw in N2Current as well as returning it. A positive iSeed reseeds ran2
        ''' on every call.
        ''' </summary>
        Public Shared Function NaRandom(ByVal iSeed As Integer, ByVal N1Pre As Double, ByRef N2Current As Double, ByVal blnCorrelation As Boolean, ByVal Correlation As Double) As Double
            N2Current = ran2(iSeed)
            Return N2Current
        End Function
        Public Shared Function GenPoisson_Latin(ByVal iSeed As Integer, ByVal m As Double, ByVal SegmentMin As Double, ByVal SegmentSize As Double) As Double
            ' Generates a Poisson distributed random number
            ' m = mean
            Dim randomnumber As Double
            Dim m_limit As Long
            m_limit = 35
            If m < 0.0# Then
                randomnumber = -1.0#
            ElseIf m = 0.0# Then
                randomnumber = 0.0#
            ElseIf m < 1.0# Then
                randomnumber = PoissonTest1_Latin(iSeed, m, SegmentMin, SegmentSize)
            Else
                randomnumber = PoissonTest2_Latin(iSeed, m, SegmentMin, SegmentSize)
            End If
            Return randomnumber
        End Function
        Public Shared Function PoissonTest1_Latin(ByVal iSeed As Integer, ByVal lambda As Double, ByVal SegmentMin As Double, ByVal SegmentSize As Double) As Double
            ' Generates poisson random number
            ' lambda = mean
            ' lambda <= 35
            Dim poissonNumber, randomnumber, Y, prod As Double
            prod = e ^ -lambda
            Y = 1
            Do
                randomnumber = NaRandom_NoCorrelation(iSeed)
                ' Every factor of the product is mapped into the same stratum, not just the first.
                randomnumber = SegmentMin + randomnumber * SegmentSize
                Y = Y * randomnumber
                If Y <= prod Then
                    Exit Do
                Else
                    poissonNumber = poissonNumber + 1.0#
                End If
            Loop
            PoissonTest1_Latin = poissonNumber
        End Function
        Public Shared Function PoissonTest2_Latin(ByVal iSeed As Integer, ByVal m As Double, ByVal SegmentMin As Double, ByVal SegmentSize As Double) As Double
            ' Generates a Poisson distributed random number
            ' The PTRUA procedure defined here is a C-language function by W.Hoermann and G.Derflinger
            ' This is a version of the PTPE procedure described by Schmeiser and Kachitvichyanukul

            Dim ftab1, ftab2, ftabdiff, ftabk, ftabexp As Double
            Dim kExit As Boolean
            Dim mu, delta, x As Long
            Dim Test, uVariate As Double

            ' step 0 compute table size necessary
            mu = Int(m)
            delta = Math.Sqrt(2 * mu * Math.Log(128 * mu / Math.PI))
            ' step 1 set up the four regions used in the tail focused accept-reject step
            ftab1 = Math.Sqrt(Math.PI * mu / 2.0#)   'coeff of variation
            ftab2 = ftab1 + Math.Sqrt(Math.PI * (mu + delta / 2.0) / 2.0#) * e ^ (1 / (2 * mu + delta))    'coefficient of variation
            ftabexp = ftab2 + 1  'constant
            ftabdiff = ftabexp + 1.0129030479320018  'constant
            ftabk = ftabdiff + 2 / delta * (2 * mu + delta) * e ^ -(delta / (2 * mu + delta) * (1.0# + delta / 2.0#))    'constant

            Do
                ' step 2 Generate a uniform random value u
                Dim uRandomValue As Double = NaRandom_NoCorrelation(iSeed)
                ' Stratified draw: the region-selecting uniform is confined to [SegmentMin,
                ' SegmentMin + SegmentSize). For example, stratum 3 of 10 uses SegmentMin = 0.3
                ' and SegmentSize = 0.1. The normal and exponential parts still come from YRandom.
                uRandomValue = SegmentMin + uRandomValue * SegmentSize
                uRandomValue = uRandomValue * ftabk

                'Generate an exponential random value 1
                Dim extest As Double = GenExpon(1.0#)

                kExit = False

                ' step 3 If then u falls in region 1, result meets goal
                If uRandomValue <= ftab1 Then
                    ' region 1 normal hat
                    Dim NormY As Double = GenNormal(0.0#, 1.0#)
                    uVariate = -Math.Abs(NormY) * Math.Sqrt(mu)
                    x = Int(uVariate)
                    Test = -(NormY ^ 2 / 2.0#) - extest - x * Math.Log(m / mu)
                    If x <= -mu Then       ' reject if result < 0
                        Test = 1.79769313486231E+308
                    End If
                ElseIf uRandomValue <= ftab2 Then
                    ' region 2 normal hat
                    Dim NormY As Double = GenNormal(0.0#, 1.0#)
                    uVariate = 1.0# + Math.Abs(NormY) * Math.Sqrt(mu + (delta / 2.0#))
                    x = Int(uVariate) + 1
                    Test = (-uVariate ^ 2 + 2.0# * uVariate) / (2 * mu + delta) - extest - x * Math.Log(m / mu)
                    If x >= delta Then       ' reject if result > decile number of intervals
                        Test = 1.79769313486231E+308
                    End If
                ElseIf uRandomValue <= ftabexp Then      ' region 3 exponential hat
                    x = 0
                    Test = -extest
                ElseIf uRandomValue <= ftabdiff Then        ' region 4 exponential hat
                    x = 1
                    Test = -extest - Math.Log(m / mu)
                Else    ' (u > ftabdiff) region 5 exponential hat
                    Dim expoRandomValue As Double = GenExpon(1.0#)
                    uVariate = delta + expoRandomValue * (2.0# / delta) * (2 * mu + delta)
                    x = Int(uVariate) + 1
                    Test = -(delta / (2 * mu + delta) * (1.0# + uVariate / 2.0#)) - extest - x * Math.Log(m / mu)
                End If

                If Test < 1.79769313486231E+308 Then
                    Dim ftab3 As Double = (x * (x + 1)) / (2 * mu)
                    Dim ftab4 As Double = (ftab3 * (2 * x + 1)) / (6 * mu)
                    Dim ftab5 As Double = (ftab3 * ftab3) / 3
                    Dim ftab6, ftab7 As Double
                    ftab6 = -ftab3 + ftab4
                    If uVariate > 0.0# Then
                        ftab7 = -ftab3
                    Else
                        ftab7 = -ftab3 + ftab4 - (ftab5 / (mu + x + 1))
                    End If

                    ' Step 4: if s <= t, then result meets goal
                    If Test <= ftab7 Then
                        kExit = True
                    ElseIf Test > ftab6 Then    ' step 5: If s > t, then result does not meet goal
                        kExit = False
                    Else        ' Step 6: If s > t and z <= s, then result meets goal
                        ' this latter check can be performed with successive multiplications
                        If Test <= (x * Math.Log(mu) - logMuPlusXFactorialOverMuFactorial(mu, x)) Then
                            kExit = True
                        Else        ' Step7 If s > t and z > s, then reject
                            kExit = False
                        End If
                    End If
                End If
            Loop Until kExit
            Return x + mu
        End Function

        Public Shared Function NaRandom_NoCorrelation(ByVal iSeed As Integer) As Double
            Return ran2(iSeed)
        End Function
        Private Shared iCount As Integer
        Private Shared b As Single
        Private Shared blnFirst As Boolean = True
        Private Shared iv() As Int32
        Private Shared iy As Int32
        Private Shared idum, idum2 As Int32

        ''' <summary>
        ''' Returns the seed actually used; 0 becomes 2 because ran2 only reseeds for a positive
        ''' seed. A negative kSeed is returned unchanged and reseeds nothing unless ran2 has not run
        ''' yet. ran2 itself takes no lock; this function and ran2_D serialize on ran2Lock.
        ''' </summary>
        Public Shared Function iSeed(ByVal kSeed As Int32) As Int32
            SyncLock ran2Lock
                iSeed = kSeed
                If kSeed = 0 Then iSeed = 2
                ran2(iSeed)
            End SyncLock
        End Function
        ''' <summary>
        ''' Every call with jseed &gt; 0 reseeds and restarts the sequence, so after seeding once,
        ''' callers pass 0 or a negative number to get successive values. The state (idum, idum2,
        ''' iy, iv, blnFirst) is shared with ran2_D, so calls to either one advance a single common
        ''' sequence.
        ''' </summary>
        Public Shared Function ran2(ByVal jseed As Int32) As Single
            ' Returns a uniform random deviate between 0.0 and 1.0. Set jseed > 0 to initialize the sequence.
            ' Based on a generator with two combined L'Ecuyer sequences with Bays-Durham shuffling

            Dim im1 As Int32 = 2147483563
            Dim im2 As Int32 = 2147483399
            Dim am As Single = 1 / im1
            Dim imm1 As Int32 = im1 - 1
            Dim ia1 As Int32 = 40014
            Dim ia2 As Int32 = 40692
            Dim iq1 As Int32 = 53668
            Dim iq2 As Int32 = 52774
            Dim ir1 As Int32 = 12211
            Dim ir2 As Int32 = 3791
            Dim ntab As Int32 = 32
            Dim ndiv As Int32 = 1 + imm1 / ntab
            Dim eps As Single = 1.2e-07
            Dim rnmx As Single = 1 - eps
            Dim j, k As Int32

            ' The first call always seeds the sequence, even for jseed <= 0, in which case the
            ' seed becomes 1.
            If blnFirst Then
                idum2 = 123456789
                iy = 0
                ReDim iv(ntab + 1)
            End If

            If (jseed > 0) Or blnFirst = True Then
                blnFirst = False
                idum = Math.Max(jseed, 1)
                idum2 = idum
                ' The first 8 of the 40 steps are discarded as warm-up. The last 33 fill iv(33)
                ' down to iv(1), and iv(1) seeds iy.
                For j = (ntab + 8) To 1 Step -1
                    ' This uses "/" (rounded) where the main step uses "\" (truncated). The
                    ' expression equals ia1*idum - k*im1 for any k, so a k one too high only
                    ' shifts the result by im1. The single +im1 below brings it back into range.
                    k = idum / iq1
                    idum = ia1 * (idum - k * iq1) - k * ir1
                    If idum < 0 Then
                        idum = idum + im1
                    End If
                    If j <= (ntab + 1) Then
                        iv(j) = idum
                    End If
                Next j
                iy = iv(1)
            End If
            ' Schrage's split: with iq1 = im1 \ ia1 and ir1 = im1 Mod ia1 (53668 and 12211 for
            ' 2147483563 and 40014), ia1*(idum - k*iq1) - k*ir1 equals ia1*idum - k*im1. That is
            ' ia1*idum modulo im1, computed without leaving Int32. VB integer arithmetic throws
            ' OverflowException rather than wrapping, so this order of operations is required.
            k = idum \ iq1
            idum = ia1 * (idum - k * iq1) - k * ir1
            If idum < 0 Then idum = idum + im1
            k = idum2 \ iq2
            idum2 = ia2 * (idum2 - k * iq2) - k * ir2
            If idum2 < 0 Then idum2 = idum2 + im2
            ' iy stays within 1..imm1, so j stays within 1..32. For example, iy = 2147483562 with
            ' ndiv = 67108862 gives j = 32.
            j = 1 + iy \ ndiv
            iy = iv(j) - idum2
            iv(j) = idum
            ' iv(j) - idum2 can be as low as about 1 - im2. Adding imm1 keeps iy at 1 or more,
            ' which both the index j and the output rely on.
            If iy < 1 Then iy = iy + imm1
            ' The Single product am*iy can round up to 1.0 for iy near im1. Clamping to rnmx keeps
            ' the result strictly below 1, and iy >= 1 keeps it above 0.
            ran2 = Math.Min(am * iy, rnmx)
        End Function

        ''' <summary>
        ''' Same generator and same shared state as ran2, returning Double and holding ran2Lock
        ''' while the state changes.
        ''' </summary>
        Public Shared Function ran2_D(ByVal jseed As Int32) As Double
            ' Returns a uniform random deviate between 0.0 and 1.0. Set jseed > 0 to initialize the sequence.
            ' Based on a generator with two combined L'Ecuyer sequences with Bays-Durham shuffling

            Dim im1 As Int32 = 2147483563
            Dim im2 As Int32 = 2147483399
            Dim am As Double = 1 / im1
            Dim imm1 As Int32 = im1 - 1
            Dim ia1 As Int32 = 40014
            Dim ia2 As Int32 = 40692
            Dim iq1 As Int32 = 53668
            Dim iq2 As Int32 = 52774
            Dim ir1 As Int32 = 12211
            Dim ir2 As Int32 = 3791
            Dim ntab As Int32 = 32
            Dim ndiv As Int32 = 1 + imm1 / ntab
            Dim eps As Double = 1.2e-07
            Dim rnmx As Double = 1 - eps
            Dim j, k As Int32

            SyncLock ran2Lock
                If blnFirst Then
                    idum2 = 123456789
                    iy = 0
                    ReDim iv(ntab + 1)
                End If

                If (jseed > 0) Or blnFirst = True Then
                    blnFirst = False
                    idum = Math.Max(jseed, 1)
                    idum2 = idum
                    For j = (ntab + 8) To 1 Step -1
                        k = idum / iq1
                        idum = ia1 * (idum - k * iq1) - k * ir1
                        If idum < 0 Then
                            idum = idum + im1
                        End If
                        If j <= (ntab + 1) Then
                            iv(j) = idum
                        End If
                    Next j
                    iy = iv(1)
                End If
                k = idum \ iq1
                idum = ia1 * (idum - k * iq1) - k * ir1
                If idum < 0 Then idum = idum + im1
                k = idum2 \ iq2
                idum2 = ia2 * (idum2 - k * iq2) - k * ir2
                If idum2 < 0 Then idum2 = idum2 + im2
                j = 1 + iy \ ndiv
                iy = iv(j) - idum2
                iv(j) = idum
                If iy < 1 Then iy = iy + imm1
                Return Math.Min(am * iy, rnmx)
            End SyncLock
        End Function
        ''' <summary>
        ''' The formula depends only on x squared, so the sign is restored afterwards. ERF(0) = 0,
        ''' and the result approaches 1 as x grows because the exponential tends to 0.
        ''' </summary>
        Public Shared Function ERF(ByVal x As Double) As Double
            ' approximates the error function ERF(x) = (2 / sqrt(PI)) * integrate(0, xerf, exp(-t*t))dt
            ' based on a formula from Sergei Winitzki's article On error function erf (or error integral)

            Dim xerf As Double
            Dim a1 As Double = 0.14001228868666650184652114618719
            Dim xSquared As Double = x * x
            xerf = Math.Sqrt(1.0 - Math.Exp((-xSquared) * ((4.0 / Math.PI) + (a1 * xSquared)) / (1.0 + (a1 * xSquared))))
            If (x < 0.0) Then
                xerf = -xerf
            End If
            Return xerf
        End Function
        ''' <summary>
        ''' Na is a cumulative probability: 2*Na - 1 maps it onto erf's range (-1, 1), and the final
        ''' Sqrt(2) factor turns erfinv into a standard normal quantile. Example: Na = 0.975 gives
        ''' about 1.957, and Na = 0.5 gives 0.
        ''' </summary>
        Public Shared Function InverseERFX(ByVal Na As Double) As Double
            ' Returns variant (X value) of standard normal distribution give input Na that is less than 1
            ' Approximate inverse error function (erfinv) by a non Infinity X value
            ' wikipedia:  https://en.wikipedia.org/wiki/Error_function#Inverse_functions
            ' Approximation to inverse error function from Sergei Winitzki's article "Approximating the erfinv function"

            Dim a As Double = 0.14001228868666650184652114618719
            Dim x As Double

            Dim xSquared As Double

            x = (2.0 * Na) - 1.0
            Dim term As Double = Math.Log(1.0 - (x * x))
            Dim Term1 As Double = (4.0 / Math.PI) + (a * term)
            xSquared = (-Term1 + Math.Sqrt((Term1 * Term1) - (4.0 * a * term))) / (2.0 * a)
            ' Rounding can make xSquared slightly negative near Na = 0.5. Clamping avoids taking
            ' Sqrt of a negative number.
            If (xSquared < 0.0) Then
                xSquared = 0.0
            End If
            If x > 0.0 Then
                InverseERFX = Math.Sqrt(2.0 * xSquared)
            Else
                InverseERFX = -Math.Sqrt(2.0 * xSquared)
            End If
        End Function

    End Class

End Namespace
