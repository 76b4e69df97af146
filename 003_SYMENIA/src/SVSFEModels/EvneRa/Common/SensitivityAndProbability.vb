' Statistical helpers for probabilistic slope analysis, plus a geometry entity for slip-surface
' shear points. The shared routines name distribution types, start 2D random-field generation, and
' derive two-point-estimate parameters from a mean and standard deviation, writing them into the
' passed parameter object. They also compute sample statistics, evaluate densities and cumulative
' values for several distributions, and validate a parameter set before sampling. Most density
' routines catch their own exceptions, show them in a message box and then return the Double
' default of 0. Density_Gamma and beta work in log space through gammln. SlipShearPoints keeps a
' Points3 collection, measures how far a circular slip surface lies from it, and rebuilds its
' bounding box and point tree from that collection.
Imports SYMENIA.SYMENIAEntities
Imports SYMENIA.SYMENIA2D3D
Imports SYMENIA.SYMENIAUtilities
Imports SYMENIA.SYMENIAUtilities.MonteCarlo
Imports System.Runtime.InteropServices
Imports System.Xml.Serialization
Imports SYMENIA.SVSFEModels.EvneRa.Common
Imports SYMENIA.CalroTec.Geometry
Imports SYMENIA.CalroTec.Extensions
Imports System.Math
Namespace SVSFEModels.EvneRa.Common

    <Serializable()>
    Public Class SensitivityAndProbability

        ''' <summary>
        ''' Maps the distribution index 1 to 10 to a display name; only index 4 goes through the
        ''' language translator, and any other index yields an empty string.
        ''' </summary>
        Public Shared Function Get_Probability_DistribututionTypeName(ByVal i As Integer) As String
            Select Case i
                Case 1
                    Get_Probability_DistribututionTypeName = "Point 3"
                Case 2
                    Get_Probability_DistribututionTypeName = "Point 5"
                Case 3
                    Get_Probability_DistribututionTypeName = "Normal"
                Case 4
                    Get_Probability_DistribututionTypeName = GlobalSettings.Language.Translate("TR_LogNormal")
                Case 5
                    Get_Probability_DistribututionTypeName = "Triangular"
                Case 6
                    Get_Probability_DistribututionTypeName = "Uniform"
                Case 7
                    Get_Probability_DistribututionTypeName = "Exponential"
                Case 8
                    Get_Probability_DistribututionTypeName = "Beta"
                Case 9
                    Get_Probability_DistribututionTypeName = "Gamma"
                Case 10
                    Get_Probability_DistribututionTypeName = "Poisson"
                Case Else
                    Get_Probability_DistribututionTypeName = ""
            End Select

        End Function


        ''' <summary>
        ''' Returns False without generating anything when the random-field settings or
        ''' spatial-variability settings are Nothing, or when the variability type is not Two_D.
        ''' Otherwise it returns whatever RFEM.Generate_Random_Fields returns.
        ''' </summary>
        Public Shared Function Generate_RandomField(svFEDataSource As SYMENIAFrontEndModelSource, ByVal ShowMessage As Boolean) As Boolean

            If svFEDataSource.GlobalModelSettings.SlopeAnalysisSettings.RandomFieldSettings Is Nothing Then
                Return False
            End If
            If svFEDataSource.GlobalModelSettings.SlopeAnalysisSettings.SpatialVariabilityType <> Constant.SPATIAL_VARIABILITY_TYPE.Two_D Then
                Return False
            End If
            If svFEDataSource.GlobalModelSettings.SlopeAnalysisSettings.SpatiaVariability Is Nothing Then
                Return False
            End If

            ' Soil parameters are checked before any grid work; the error box appears only when
            ' ShowMessage is True, so silent callers just get False.
            If RFEM.HasValidFieldProperties(svFEDataSource.SoilInfoList) = False Then
                If ShowMessage Then
                    MessageBox.Show(GlobalSettings.Language.Translate("Please define parameters for Random Field first!"), GlobalSettings.Language.Translate("slpUtilitiesGenerateRandomField"), MessageBoxButtons.OK, MessageBoxIcon.Error)
                End If
                Return False
            End If

            ' Runs before generation and receives the same RandomFieldSettings object that
            ' Generate_Random_Fields is given next.
            RFEM.Calculate_MinXY_dxdy(svFEDataSource.RegionInfoList, svFEDataSource.GlobalModelSettings.SlopeAnalysisSettings.RandomFieldSettings, svFEDataSource.SoilInfoList)
            Return RFEM.Generate_Random_Fields(svFEDataSource.GlobalModelSettings.SlopeAnalysisSettings.SpatiaVariability.iSeed, svFEDataSource.SoilInfoList, svFEDataSource.GlobalModelSettings.SlopeAnalysisSettings.SpatiaVariability, svFEDataSource.GlobalModelSettings.SlopeAnalysisSettings.RandomFieldSettings)

        End Function

        ''' <summary>
        ''' Sets skewness rx1 and kurtosis rx2, then derives the two evaluation points and their
        ''' weights. Example: mean 10 and SD 2 with rx1 = 0 give keziPlus 1, keziMinus −1, both
        ''' weights 0.5, PropertyPlus 12 and PropertyMinus 8.
        ''' </summary>
        Shared Sub Set_PEM_Parameters(aPara As Slope_DEF.ProbabilityParameters)
            Dim dbl_Mean As Double = aPara.mean
            Dim dbl_SDeviation As Double = aPara.SDeviation


            ' The monte_carlo method gets skewness 0 and kurtosis 3, which are the values of a
            ' normal distribution, so its points fall symmetrically at mean ± SD.
            If aPara.method = VariablesStageable.DISTRIBUTION_METHOD.monte_carlo Then
                aPara.ParaPEM.rx1 = 0
                aPara.ParaPEM.rx2 = 3
            Else
                ' Log-normal skewness from the arithmetic mean and SD: μ = Log(m²/√(s²+m²)) and σ²
                ' = Log((s²+m²)/m²). Because VB's ^ is left-associative, (…)^0.5^2 equals the log
                ' term itself, i.e. σ². The expression is the third central moment over the
                ' variance^1.5 and needs a nonzero mean; ValidateOneProbParamter rejects
                ' SDeviation <= 0 for log_normal.
                aPara.ParaPEM.rx1 = Exp(3 * Log(dbl_Mean ^ 2 / (dbl_SDeviation ^ 2 + dbl_Mean ^ 2) ^ 0.5) _
                    + 1.5 * (Log((dbl_SDeviation ^ 2 + dbl_Mean ^ 2) / dbl_Mean ^ 2)) ^ 0.5 ^ 2) _
                    * (Exp((Log((dbl_SDeviation ^ 2 + dbl_Mean ^ 2) / dbl_Mean ^ 2)) ^ 0.5 ^ 2) - 1) ^ 2 _
                    * (Exp((Log((dbl_SDeviation ^ 2 + dbl_Mean ^ 2) / dbl_Mean ^ 2)) ^ 0.5 ^ 2) + 2) _
                    / (Exp(2 * Log(dbl_Mean ^ 2 / (dbl_SDeviation ^ 2 + dbl_Mean ^ 2) ^ 0.5) + (Log((dbl_SDeviation ^ 2 + dbl_Mean ^ 2) / dbl_Mean ^ 2)) ^ 0.5 ^ 2) _
                    * (Exp((Log((dbl_SDeviation ^ 2 + dbl_Mean ^ 2) / dbl_Mean ^ 2)) ^ 0.5 ^ 2) - 1)) ^ 1.5
                ' Log-normal kurtosis as the fourth central moment over variance squared. The
                ' exp(4μ+2σ²)(e^σ²−1)² factor cancels with the denominator, leaving
                ' e^{4σ²}+2e^{3σ²}+3e^{2σ²}−3. Since rx2 is not used below, only the skewness
                ' affects the points computed here.
                aPara.ParaPEM.rx2 = Exp(4 * Log(dbl_Mean ^ 2 / (dbl_SDeviation ^ 2 + dbl_Mean ^ 2) ^ 0.5) _
                    + 2 * (Log((dbl_SDeviation ^ 2 + dbl_Mean ^ 2) / dbl_Mean ^ 2)) ^ 0.5 ^ 2) _
                    * (Exp((Log((dbl_SDeviation ^ 2 + dbl_Mean ^ 2) / dbl_Mean ^ 2)) ^ 0.5 ^ 2) - 1) ^ 2 _
                    * (Exp(4 * (Log((dbl_SDeviation ^ 2 + dbl_Mean ^ 2) / dbl_Mean ^ 2)) ^ 0.5 ^ 2) + 2 * Exp(3 _
                    * (Log((dbl_SDeviation ^ 2 + dbl_Mean ^ 2) / dbl_Mean ^ 2)) ^ 0.5 ^ 2) + 3 * Exp(2 _
                    * (Log((dbl_SDeviation ^ 2 + dbl_Mean ^ 2) / dbl_Mean ^ 2)) ^ 0.5 ^ 2) - 3) _
                    / (Exp(2 * Log(dbl_Mean ^ 2 / (dbl_SDeviation ^ 2 + dbl_Mean ^ 2) ^ 0.5) + (Log((dbl_SDeviation ^ 2 + dbl_Mean ^ 2) / dbl_Mean ^ 2)) ^ 0.5 ^ 2) _
                    * (Exp((Log((dbl_SDeviation ^ 2 + dbl_Mean ^ 2) / dbl_Mean ^ 2)) ^ 0.5 ^ 2) - 1)) ^ 2
            End If

            Dim dbl_k As Double = aPara.ParaPEM.rx1
            ' Standardized offsets are k/2 ± √(1+(k/2)²), so keziPlus is always positive and
            ' keziMinus always negative, and their product is −1. Positive skew moves both offsets
            ' upward.
            aPara.ParaPEM.keziPlus = dbl_k / 2 + (1 + (dbl_k / 2) ^ 2) ^ 0.5
            aPara.ParaPEM.keziMinus = dbl_k / 2 - (1 + (dbl_k / 2) ^ 2) ^ 0.5
            ' roPlus takes the minus sign and roMinus the plus sign, so the weights sum to 1. With
            ' positive skew, the farther upper point gets the smaller weight.
            aPara.ParaPEM.roPlus = 0.5 * (1 - (1 - 1 / (1 + (dbl_k / 2) ^ 2)) ^ 0.5)
            aPara.ParaPEM.roMinus = 0.5 * (1 + (1 - 1 / (1 + (dbl_k / 2) ^ 2)) ^ 0.5)

            aPara.ParaPEM.PropertyPlus = dbl_Mean + dbl_SDeviation * aPara.ParaPEM.keziPlus
            aPara.ParaPEM.PropertyMinus = dbl_Mean + dbl_SDeviation * aPara.ParaPEM.keziMinus
        End Sub

        ''' <summary>
        ''' Sample mean and standard deviation using the n−1 divisor. An empty list leaves Mean and
        ''' Std unchanged, and a one-element list divides 0 by 0. Example: {2, 4, 6} gives mean 4
        ''' and variance (4+0+4)/2 = 4, so Std is 2.
        ''' </summary>
        Public Shared Sub CalculateMean_StandardDerivation(ByVal randomList As List(Of Double), ByRef Mean As Double, ByRef Std As Double)

            Dim i As Integer
            Dim sum As Double
            If randomList.Count = 0 Then
                Return
            End If
            For i = 0 To randomList.Count - 1
                sum += randomList(i)
            Next
            Mean = sum / randomList.Count
            sum = 0
            For i = 0 To randomList.Count - 1
                sum += ((randomList(i) - Mean) * (randomList(i) - Mean)) / (randomList.Count - 1)
            Next
            Std = Math.Sqrt(sum)

        End Sub

        ''' <summary>
        ''' Array form that reads only the first n entries and counts only strictly positive values,
        ''' so zeros and negatives are left out of both the mean and the divisor. Example: {0, 3, 5}
        ''' with n = 3 gives mean 4 and Std √((1+1)/1) ≈ 1.414.
        ''' </summary>
        Public Shared Sub CalculateMean_StandardDerivation(ByVal StageValue() As Double, ByVal n As Integer, ByRef Mean As Double, ByRef Std As Double)

            Dim i As Integer
            Dim sngSum As Double
            Dim lngCount As Integer
            If n = 0 Then
                Return
            End If

            For i = 0 To n - 1
                If StageValue(i) > 0 Then
                    sngSum = sngSum + StageValue(i)
                    lngCount += 1
                End If
            Next

            Mean = sngSum / lngCount
            sngSum = 0

            For i = 0 To n - 1
                If StageValue(i) > 0 Then
                    sngSum = sngSum + ((StageValue(i) - Mean) * (StageValue(i) - Mean)) / (lngCount - 1)
                End If
            Next

            Std = Math.Sqrt(sngSum)

        End Sub
        ''' <summary>
        ''' The value InverseERFX returns for p is used as the standard score. Example: m = 10, s =
        ''' 2 and a score of 1 give 12.
        ''' </summary>
        Public Shared Function ValueFromPercent_Normal(ByVal p As Double, ByVal m As Double, ByVal s As Double) As Double
            'X = m + s*Z
            Dim z As Double = InverseERFX(p)
            Return m + s * z
        End Function

        ''' <summary>
        ''' Converts the arithmetic mean and SD to log-space location sngX and spread sngY, then
        ''' exponentiates. With a score of 0 the result is the median m²/√(s²+m²); for m = 4 and s =
        ''' 3 that is 16/5 = 3.2.
        ''' </summary>
        Public Shared Function ValueFromPercent_LogNormal(ByVal p As Double, ByVal m As Double, ByVal s As Double) As Double
            'X = Exp(lm + ls * Z)
            Dim sngX As Double
            sngX = System.Math.Log(m * m / System.Math.Sqrt(s * s + m * m))
            Dim sngY As Double
            sngY = System.Math.Sqrt(System.Math.Log((s * s + m * m) / (m * m)))
            Dim sngZ As Double
            sngZ = InverseERFX(p)
            ValueFromPercent_LogNormal = System.Math.Exp(sngX + sngY * sngZ)
        End Function

        ''' <summary>
        ''' A zero SD returns the mean itself rather than a density. 0.3989422804014327 is 1/√(2π),
        ''' so x = m with s = 1 gives about 0.399.
        ''' </summary>
        Public Shared Function Density_Normal(ByVal m As Double, ByVal s As Double, ByVal x As Double) As Double 'm: mean
            's: standard devaition
            's >=0
            Try
                If s = 0 Then
                    Density_Normal = m
                    Exit Function
                End If
                Dim y As Double = (x - m) / s
                Density_Normal = Math.Exp(-0.5 * y * y) / s * 0.3989422804014327
            Catch ex As Exception
                System.Windows.Forms.MessageBox.Show(ex.ToString, GlobalSettings.Language.Translate("NormalDistribution"), MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try
        End Function

        ''' <summary>
        ''' Uses 0.5 + 0.5·ERF((x−m)/(s·√2)), with 1.414213562 as √2. Unlike the density routine,
        ''' there is no guard for s = 0.
        ''' </summary>
        Public Shared Function Cumulative_Normal(ByVal x As Double, ByVal m As Double, ByVal s As Double) As Double
            'm: mean
            's: standard devaition
            's >=0
            Cumulative_Normal = 0.5 + 0.5 * MonteCarlo.ERF((x - m) / s / 1.414213562)
        End Function

        ''' <summary>
        ''' A zero SD returns m, and a zero mean is nudged to 1E-06 so the log-space conversion
        ''' stays finite. x must be positive because Log(x) is taken. ls² = Log(1 + s²/m²) is the
        ''' same σ² used in Set_PEM_Parameters.
        ''' </summary>
        Public Shared Function Density_LogNormal(ByVal m As Double, ByVal s As Double, ByVal x As Double) As Double
            Try
                If s = 0 Then
                    Density_LogNormal = m
                    Exit Function
                End If

                If m = 0 Then
                    m = 1E-06
                End If
                Dim lm As Double = Math.Log(m * m / Math.Sqrt(s * s + m * m))
                Dim ls As Double = Math.Sqrt(Math.Log(s * s / (m * m) + 1))
                Density_LogNormal = Math.Exp(-(Math.Log(x) - lm) * (Math.Log(x) - lm) / (ls * ls * 2)) / ls / x / Math.Sqrt(Math.PI * 2)
            Catch ex As Exception
                System.Windows.Forms.MessageBox.Show(ex.ToString, GlobalSettings.Language.Translate("LogNormalDistribution"), MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try
        End Function
        Public Shared Function Cumulative_LogNormal(ByVal x As Double, ByVal m As Double, ByVal s As Double) As Double
            Dim lm As Double = Math.Log(m * m / Math.Sqrt(s * s + m * m))
            Dim ls As Double = Math.Sqrt(Math.Log(s * s / (m * m) + 1))
            ' Non-positive x is clamped to 0.001 so its log exists. The result is the normal
            ' cumulative value of Log(x) with the log-space parameters.
            If x <= 0 Then x = 0.001
            Cumulative_LogNormal = Cumulative_Normal(Math.Log(x), lm, ls)
        End Function

        ''' <summary>
        ''' A range narrower than Constant.calculate_error is treated as a single point: 1 at Xmin,
        ''' 0 elsewhere. Otherwise the value is constant inside the range; for example, Xmin 2 and
        ''' Xmax 6 give 0.25.
        ''' </summary>
        Public Shared Function Density_Uniform(ByVal Xmin As Double, ByVal Xmax As Double, ByVal x As Double) As Double
            Try
                If Math.Abs(Xmax - Xmin) < Constant.calculate_error Then
                    If Math.Abs(x - Xmin) < Constant.calculate_error Then
                        Density_Uniform = 1
                        Exit Function
                    Else
                        Density_Uniform = 0
                        Exit Function
                    End If
                End If
                If x > Xmax OrElse x < Xmin Then
                    Density_Uniform = 0
                    Exit Function
                End If
                Density_Uniform = 1 / (Xmax - Xmin)
            Catch ex As Exception
                System.Windows.Forms.MessageBox.Show(ex.ToString, GlobalSettings.Language.Translate("UniformDistribution"), MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try
        End Function

        ''' <summary>
        ''' Triangular density with lower bound Xmin, mode c and upper bound Xmax. Values outside
        ''' the bounds give 0, and a fully collapsed triangle gives 1 exactly at its point.
        ''' </summary>
        Public Shared Function Density_Triangular(ByVal Xmin As Double, ByVal c As Double, ByVal Xmax As Double, ByVal x As Double) As Double
            Try
                If x > Xmax Or x < Xmin Then
                    Density_Triangular = 0
                    Exit Function
                End If
                If (Xmin = c AndAlso Xmin = Xmax) Then
                    If x = Xmin Then
                        Density_Triangular = 1
                    Else
                        Density_Triangular = 0
                    End If
                    Exit Function
                End If

                ' When the mode sits on one end, a single right-triangle formula is used so there
                ' is no division by a zero side width.
                If (Xmin = c AndAlso Xmin <> Xmax) Or (Xmin <> c AndAlso c = Xmax) Then
                    If x > Math.Max(Xmin, Xmax) AndAlso x < Math.Min(Xmin, Xmax) Then
                        Density_Triangular = 0
                    Else
                        ' Mode at the lower end: the density falls linearly from 2/(Xmax−Xmin).
                        ' Example: bounds 0 and 2 with x = 0 give 2·2/4 = 1.
                        If Xmin = c Then
                            Density_Triangular = 2 * (Xmax - x) / (Xmax - Xmin) / (Xmax - Xmin)
                        Else
                            Density_Triangular = 2 * (x - Xmin) / (Xmax - Xmin) / (Xmax - Xmin)
                        End If
                    End If
                    Exit Function
                End If

                ' General case: the density rises to a peak of 2/(Xmax−Xmin) at c, then falls.
                ' Example: Xmin 0, c 1, Xmax 4 and x = 1 give 2·1/4/1 = 0.5.
                If x >= Xmin AndAlso x <= c Then
                    Density_Triangular = 2 * (x - Xmin) / (Xmax - Xmin) / (c - Xmin)
                ElseIf c <= x And x <= Xmax Then
                    Density_Triangular = 2 * (Xmax - x) / (Xmax - Xmin) / (Xmax - c)
                End If

            Catch ex As Exception
                System.Windows.Forms.MessageBox.Show(ex.ToString, GlobalSettings.Language.Translate("TriangularDistribution"), MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try
        End Function
        ''' <summary>
        ''' A negative mean gives 0. x is turned into a count with CInt, which rounds to the nearest
        ''' integer with ties to even, and a count of 0 or less leaves the factorial at 1. Example:
        ''' m = 2 and x = 3 give 8/6·e⁻² ≈ 0.180.
        ''' </summary>
        Public Shared Function Density_Poisson(ByVal m As Double, ByVal x As Double) As Double 'm: mean

            Try
                If m < 0 Then
                    Density_Poisson = 0

                    Exit Function
                End If
                Dim z As Integer
                Dim f As Double
                z = CInt(x)
                f = 1
                For i As Integer = 1 To z
                    f = i * f
                Next
                Density_Poisson = (Math.Pow(m, z) / f) * Math.Exp(-m)
            Catch ex As Exception
                System.Windows.Forms.MessageBox.Show(ex.ToString, "DensityDistributePoissson", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try
        End Function
        ''' <summary>
        ''' Shifted exponential with location a and scale b, giving 0 below a. Example: a = 0, b = 2
        ''' and x = 0 give 0.5.
        ''' </summary>
        Public Shared Function Density_Exponential(ByVal a As Double, ByVal b As Double, ByVal x As Double) As Double
            Try
                If x < a Then
                    Density_Exponential = 0
                    Exit Function
                End If
                Density_Exponential = 1 / b * Math.Exp((a - x) / b)
            Catch ex As Exception
                System.Windows.Forms.MessageBox.Show(ex.ToString, "Density_Exponential", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try
        End Function

        ''' <summary>
        ''' After rescaling, shape parameters come from moment matching: ad = m(m(1−m)/s² − 1) and
        ''' bd = ad(1−m)/m. Example: a scaled mean of 0.5 and variance of 0.05 give ad = bd = 2. The
        ''' final division by the range returns the density in the original units; x outside the
        ''' bounds throws, is caught, and yields 0.
        ''' </summary>
        Public Shared Function Density_Beta(ByVal m As Double, ByVal s As Double, ByVal x As Double, ByVal sngMin As Double, ByVal sngMax As Double) As Double 'm: mean
            Try
                '将最小值最大值作为边界转化为[0 1]正常分布再进行计算，结果转化回数据整体的特征值
                x = (x - sngMin) / (sngMax - sngMin)
                If x < 0 OrElse x > 1 Then Throw New Exception("bad arg in Density_Beta!")

                m = (m - sngMin) / (sngMax - sngMin)
                s = s / (sngMax - sngMin)
                Dim ad As Double = (m * m * (1 - m) - m * s * s) / (s * s)
                Dim bd As Double = (ad - m * ad) / m
                Density_Beta = Math.Pow(x, ad - 1) * Math.Pow(1 - x, bd - 1) / beta(ad, bd) / (sngMax - sngMin)
            Catch ex As Exception
                System.Windows.Forms.MessageBox.Show(ex.ToString, "Density_Beta", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try
        End Function

        ''' <summary>
        ''' Shape gm = m²/s² and scale gs = s²/m; gs is then inverted to a rate, and the density is
        ''' evaluated in log space. Example: m = 2 and s = √2 give shape 2 and rate 1, so x = 1
        ''' gives e⁻¹ ≈ 0.368. A non-positive shape or scale throws, and nothing here catches it.
        ''' </summary>
        Public Shared Function Density_Gamma(ByVal m As Double, ByVal s As Double, ByVal x As Double) As Double 'm: mean
            If x <= 0 Then
                Density_Gamma = 0
                Exit Function
            End If
            Dim gm As Double = m * m / (s * s)
            Dim gs As Double = m / gm
            If gm <= 0 OrElse gs <= 0 Then Throw New Exception("bad arg in Density_Gamma!")
            gs = 1 / gs
            Dim m1 As Double = gm * Math.Log(gs) - gammln(gm)
            Density_Gamma = Math.Exp(-gs * x + (gm - 1) * Math.Log(x) + m1)
        End Function

        ''' <summary>
        ''' Serves as the logarithm of the gamma function for beta and Density_Gamma, so large
        ''' arguments do not overflow. A non-positive argument throws.
        ''' </summary>
        Public Shared Function gammln(ByVal xx As Double) As Double
            Dim x, tmp, ser As Double
            Dim cof() As Double
            ReDim cof(13)
            Dim j As Integer
            cof(0) = 57.156235665862923
            cof(1) = -59.597960355475492
            cof(2) = 14.136097974741746
            cof(3) = -0.49191381609762019
            cof(4) = 0.000033994649984811893
            cof(5) = 0.000046523628927048581
            cof(6) = -0.000098374475304879564
            cof(7) = 0.00015808870322491248
            cof(8) = -0.00021026444172410488
            cof(9) = 0.00021743961811521265
            cof(10) = -0.00016431810653676389
            cof(11) = 0.000084418223983852743
            cof(12) = -0.000026190838401581408
            cof(13) = 0.0000036899182659531625
            If (xx <= 0) Then Throw New Exception("bad arg in gammln!")
            x = xx
            tmp = xx
            tmp = tmp + 5.2421875
            tmp = (xx + 0.5) * Math.Log(tmp) - tmp
            ser = 0.999999999999997092
            For j = 0 To 13
                x = x + 1
                ser = ser + cof(j) / x
            Next j
            gammln = tmp + Math.Log(2.5066282746310007 * ser / xx)
        End Function

        ''' <summary>
        ''' Beta function Γ(a1)Γ(a2)/Γ(a1+a2), combined as log terms before one Exp. Both arguments
        ''' must be positive; for example, beta(2, 2) = 1·1/6.
        ''' </summary>
        Public Shared Function beta(ByVal a1 As Double, ByVal a2 As Double) As Double
            beta = Math.Exp(gammln(a1) + gammln(a2) - gammln(a1 + a2))
        End Function

        ''' <summary>
        ''' Returns False for Nothing. For monte_carlo, log_normal, Beta and Gamma it also requires
        ''' a positive SDeviation, and that check alone is enough under PEM sampling.
        ''' </summary>
        Public Shared Function ValidateOneProbParamter(aPara As Slope_DEF.ProbabilityParameters, ByVal mean As Double, ByVal SampleMethodIndex As Constant.PROBABILITY_SAMPLE_METHOD) As Boolean
            If aPara Is Nothing Then Return False

            If aPara.method = VariablesStageable.DISTRIBUTION_METHOD.monte_carlo _
                OrElse aPara.method = VariablesStageable.DISTRIBUTION_METHOD.log_normal _
                OrElse aPara.method = VariablesStageable.DISTRIBUTION_METHOD.Beta _
                OrElse aPara.method = VariablesStageable.DISTRIBUTION_METHOD.Gamma Then

                If aPara.SDeviation <= 0 Then
                    Return False
                End If

            End If

            If SampleMethodIndex = Constant.PROBABILITY_SAMPLE_METHOD.PEM Then
                Return True
            End If
            ' For other sampling methods, these four distributions also need RelMin and RelMax
            ' above 5% of |mean|, with RelMin no larger than |mean|; monte_carlo also caps RelMax
            ' at |mean|. Example: mean 20 requires RelMin in (1, 20]. Other distribution methods
            ' skip these checks.
            If aPara.method = VariablesStageable.DISTRIBUTION_METHOD.monte_carlo _
               OrElse aPara.method = VariablesStageable.DISTRIBUTION_METHOD.log_normal _
               OrElse aPara.method = VariablesStageable.DISTRIBUTION_METHOD.Beta _
               OrElse aPara.method = VariablesStageable.DISTRIBUTION_METHOD.Gamma Then
                If aPara.RelMin <= 0 OrElse aPara.RelMax <= 0 Then
                    Return False
                End If

                If aPara.RelMin <= Math.Abs(mean * 0.05) OrElse aPara.RelMax <= Math.Abs(mean) * 0.05 Then
                    Return False
                End If

                If aPara.RelMin > Math.Abs(mean) Then
                    Return False
                End If
                If aPara.method = VariablesStageable.DISTRIBUTION_METHOD.monte_carlo Then
                    If aPara.RelMax > Math.Abs(mean) Then
                        Return False
                    End If
                End If

            End If

            Return True
        End Function
    End Class

    ''' <summary>
    ''' Geometry entity holding a Points3 collection of shear points, which drives its fit measure,
    ''' bounding box and selection data.
    ''' </summary>
    Public Class SlipShearPoints
        Inherits FilledEntity
        Implements IGeometry3
        Implements IDeepCopy
        Public Const TypeName As String = "Slip Surface Shear Points"
        Public Const TypeNamePlural As String = "Slip Surface Shear Points"
        Public Points As Points3

        Public Sub New()
            MyBase.New()
            Points = New Points3
        End Sub


        Public Sub New(ByVal key As Integer)
            MyBase.New(key, "Shear Points")
            Points = New Points3
            PointKey = 398
        End Sub

        ''' <summary>
        ''' Root-mean-square gap between each point's 2D distance from the circle centre and the
        ''' slip radius, so 0 means every point lies on the circle. Only plain circular surfaces are
        ''' handled. Example: distances 5 and 7 with radius 6 give √((1+1)/2) = 1. An empty
        ''' collection divides 0 by 0.
        ''' </summary>
        Public Function EvaluateFit(ByVal slip As Slope_DEF.OneSlipSurface) As Double

            If slip.blnCircle = False OrElse slip.blnComposite Then
                Throw New NotImplementedException
            End If

            Dim ctr As Vec2 = slip.centerPoint.ToVector2d.ToVec2
            Dim r As Double = slip.SlipRadius

            Dim sum As Double = 0
            For Each p As Vec3 In Points.P
                Dim d As Double = (p.ToVec2 - ctr).Length
                sum += (d - r) * (d - r)
            Next

            Return Math.Sqrt(sum / Points.Count)

        End Function


        ''' <summary>
        ''' The bounding box is rebuilt from every point before the point tree is reallocated with
        ''' it, and selection arrays are sized to the point count before the points are added.
        ''' </summary>
        Public Overrides Sub RebuildGeometryCache()
            MyBase.RebuildGeometryCache()

            internalBoundingBox = New BoundingBox3d
            For Each p As Vec3 In Points.P
                internalBoundingBox.Combine(p)
            Next

            ResizeSelectionArrays(Points.Count, 0, 0)
            EntityBase.ReallocatePointsTree(pointsTree, internalBoundingBox)
            AddPointsToRTC(Points)

        End Sub

        Public Function GetPoints() As Points3 Implements IGeometry3.GetPoints
            Return Points
        End Function

        Public Overrides ReadOnly Property EntityTypeName As String
            Get
                Return TypeName
            End Get
        End Property
        Public Overrides ReadOnly Property EntityTypeNamePlural As String
            Get
                Return TypeNamePlural
            End Get
        End Property

        ''' <summary>
        ''' Assigns a new Points3 object built from the source's points instead of reusing the
        ''' source's reference.
        ''' </summary>
        Public Overrides Sub MemberCopy(entity As EntityBase)
            MyBase.MemberCopy(entity)
            Dim e = DirectCast(entity, SlipShearPoints)
            Points = New Points3(e.Points)
        End Sub

        ''' <summary>
        ''' Builds a blank instance with the parameterless constructor and fills it with MemberCopy;
        ''' DeepCopy simply returns this clone.
        ''' </summary>
        Public Overrides Function Clone() As EntityBase
            Dim r As New SlipShearPoints
            r.MemberCopy(Me)
            Return r
        End Function

        Public Function DeepCopy() As Object Implements IDeepCopy.DeepCopy
            Return Clone()
        End Function
    End Class

End Namespace
