' Computes the thaw strain of frozen soil from its bulk density, using either a power law or a
' logarithmic law, and uses that strain to build a thaw-adjusted compression curve.
' CalCompressThawParameter samples a soil's compression function up to the freeze-thaw
' over-consolidation stress. It lowers each void ratio through _PostVoidRatio and stores paired
' stress and void-ratio lists. FitComressionData must run after it, because it passes those lists
' and the cached soil to the material solver and reads the refitted parameters back.
' SetDefaultThawStrainPara writes unit-dependent defaults into shared fields, so it reaches every
' instance, and the cutoff in _minthawStrain is shared between the indexer and _PostVoidRatio.
Imports SYMENIA.CalroTec.Extensions

Imports SYMENIA.Model
Imports SYMENIA.SYMENIAUtilities


Namespace SVSFEModels.Materials.SVSolid

    <Serializable()>
    Public Class ThawStrainConstitutive

        ''' <summary>
        ''' Coefficient pair for one thaw-strain law. One copy is kept per law, so switching
        ''' ThawStrainMethod does not lose the other law's values.
        ''' </summary>
        <Serializable()>
        Private Structure ThawStrainParemeters
            Public _A_ThawStrain As Double
            Public _B_ThawStrain As Double
        End Structure
        ''' <summary>
        ''' Metric default over-consolidation stress; the imperial branches multiply the same 100 by
        ''' a fixed factor.
        ''' </summary>
        Private Const constantOCStress = 100.0

        Private _freezethawOverConsolidationStress As Double
        ''' <summary>
        ''' Shared across all instances: SetDefaultThawStrainPara writes it and the constructor
        ''' reads it, so its value at construction depends on whether that method ran earlier. A
        ''' Double field starts at zero.
        ''' </summary>
        Public Shared defaultOCStress As Double
        Private PowerFunction As ThawStrainParemeters
        Private LogFunction As ThawStrainParemeters
        Private _A_ThawStrain As Double
        Private _B_ThawStrain As Double
        Private _unit As GeneralDEF.UNIT_TYPE = GeneralDEF.UNIT_TYPE.METRIC
        Private _thawstrainMethod As THAWSTRAIN_CONSTITUTIVE
        Private _voidRatio_Comp As List(Of Double) 'void ratio
        Private _effStress_Comp As List(Of Double) ' effective stress
        Private _voidRatio_Hydraulic As List(Of Double)
        Private _conductivity_Hydraulic As List(Of Double)
        Private _currentSoil As OneSoil

        Private _precompressionMethod As MODEL_THEORY
        ''' <summary>
        ''' Lower stress limit from the last CalCompressThawParameter call, handed back as Lim_p by
        ''' FitComressionData.
        ''' </summary>
        Private _Limp As Double = Double.NaN
        ''' <summary>
        ''' Thaw-strain cutoff, written by _minThawStrainCal and read by _PostVoidRatio, where any
        ''' smaller strain becomes zero. It starts as NaN.
        ''' </summary>
        Private _minthawStrain As Double = Double.NaN
        ''' <summary>
        ''' Void ratio of the compression function at FreezeThawOCStress; it stays NaN until
        ''' CalCompressThawParameter enters a branch with valid parameters.
        ''' </summary>
        Private _minVRatioAtPreConsolPressure As Double = Double.NaN
        Private _bulkDensityAtPreConsolPressure As Double = Double.NaN
        Public ReadOnly Property MinVRatioAtPreConsolPressure As Double
            Get
                Return _minVRatioAtPreConsolPressure
            End Get
        End Property
        ''' <summary>
        ''' Shared defaults that SetDefaultThawStrainPara overwrites, so these initial values hold
        ''' only until its first call.
        ''' </summary>
        Public Shared defaultA As Double = 1.07
        Public Shared defaultB As Double = -5.17

        ''' <summary>
        ''' Default tailings table of bulk densities, paired by index with
        ''' _defaultThawStrainTailing. The constructor multiplies every entry by 1000, so the stored
        ''' first value is 1103.34.
        ''' </summary>
        Private _defaultBulkDensityTailing As New List(Of Double)({1.10334, 1.15338, 1.15476, 1.15615, 1.15747, 1.17982, 1.18259, 1.19114, 1.19372, 1.19945, 1.20386, 1.20502, 1.20506, 1.20643, 1.20918, 1.20949, 1.21182, 1.21229, 1.21363, 1.21611, 1.21621, 1.21631, 1.21882, 1.21885, 1.21905, 1.21911, 1.22587, 1.22709, 1.22861, 1.22988, 1.23122, 1.24529, 1.24531, 1.24794, 1.24804, 1.25077, 1.2564, 1.25656, 1.26607, 1.26889, 1.26904, 1.27319, 1.28286, 1.2829, 1.28709, 1.28863, 1.29567, 1.29704, 1.2998, 1.30115, 1.30248, 1.31065, 1.31624, 1.31778, 1.34579, 1.34949, 1.36226, 1.37734, 1.38025, 1.38173, 1.38598, 1.38599, 1.39275, 1.4039, 1.40934, 1.41756, 1.44128, 1.45391, 1.47188, 1.48149, 1.48151, 1.49158, 1.49706, 1.50686, 1.52766, 1.60684, 1.64302})
        Private _defaultThawStrainTailing As New List(Of Double)({0.598, 0.564, 0.575, 0.573, 0.621, 0.531, 0.537, 0.379, 0.521, 0.396, 0.222, 0.383, 0.355, 0.37, 0.393, 0.168, 0.487, 0.151, 0.188, 0.397, 0.332, 0.256, 0.449, 0.43, 0.283, 0.239, 0.376, 0.493, 0.399, 0.483, 0.519, 0.393, 0.379, 0.483, 0.413, 0.447, 0.395, 0.276, 0.432, 0.396, 0.288, 0.303, 0.34, 0.312, 0.295, 0.189, 0.118, 0.132, 0.145, 0.171, 0.217, 0.333, 0.311, 0.197, 0.034, 0.365, 0.171, 0.316, 0.222, 0.157, 0.091, 0.085, 0.221, 0.194, 0.276, 0.359, 0.276, 0.182, 0.249, 0.325, 0.315, 0.06, 0.114, 0.058, 0.084, 0.073, 0.026})
        ''' <summary>
        ''' Permafrost counterpart, paired by index with _defaultThawStrainPermafrost and scaled by
        ''' 1000 in the constructor like the tailings table.
        ''' </summary>
        Private _defaultBulkDensityPermafrost As New List(Of Double)({0.999, 1.018, 1.045, 1.075, 1.119, 1.164, 1.195, 1.248, 1.292, 1.337, 1.376, 1.429, 1.479, 1.519, 1.548, 1.59, 1.648, 1.703, 1.76, 1.791, 1.846, 1.91, 1.962, 1.997})
        Private _defaultThawStrainPermafrost As New List(Of Double)({0.734, 0.712, 0.687, 0.66, 0.62, 0.578, 0.553, 0.509, 0.473, 0.437, 0.407, 0.376, 0.335, 0.302, 0.292, 0.261, 0.228, 0.191, 0.161, 0.134, 0.113, 0.084, 0.056, 0.031})
        ''' <summary>
        ''' The setter stores the given list as it is; it is not rescaled by 1000 the way the
        ''' initial data is.
        ''' </summary>
        Public Property DefaultBulkDensityTailing As List(Of Double)
            Get
                Return _defaultBulkDensityTailing
            End Get
            Set(ByVal value As List(Of Double))
                _defaultBulkDensityTailing = value
            End Set
        End Property
        Public Property DefaultThawStrainTailing As List(Of Double)
            Get
                Return _defaultThawStrainTailing
            End Get
            Set(ByVal value As List(Of Double))
                _defaultThawStrainTailing = value
            End Set
        End Property
        Public Property DefaultBulkDensityPermafrost As List(Of Double)
            Get
                Return _defaultBulkDensityPermafrost
            End Get
            Set(ByVal value As List(Of Double))
                _defaultBulkDensityPermafrost = value
            End Set
        End Property
        Public Property DefaultThawStrainPermafrost As List(Of Double)
            Get
                Return _defaultThawStrainPermafrost
            End Get
            Set(ByVal value As List(Of Double))
                _defaultThawStrainPermafrost = value
            End Set
        End Property
        ''' <summary>
        ''' Returns the list built by CalCompressThawParameter; replacing it before
        ''' FitComressionData changes the void ratios that get fitted.
        ''' </summary>
        Public Property VoidRatio_Comp As List(Of Double)
            Get
                Return _voidRatio_Comp
            End Get
            Set(ByVal value As List(Of Double))
                _voidRatio_Comp = value
            End Set
        End Property
        ''' <summary>
        ''' Stresses paired by index with VoidRatio_Comp.
        ''' </summary>
        Public Property EffStress As List(Of Double)
            Get
                Return _effStress_Comp
            End Get
            Set(ByVal value As List(Of Double))
                _effStress_Comp = value
            End Set
        End Property
        Public Property VoidRatio_Hydraulic As List(Of Double)
            Get
                Return _voidRatio_Hydraulic
            End Get
            Set(ByVal value As List(Of Double))
                _voidRatio_Hydraulic = value
            End Set
        End Property
        Public Property Conductivity_Hydraulic As List(Of Double)
            Get
                Return _conductivity_Hydraulic
            End Get
            Set(ByVal value As List(Of Double))
                _conductivity_Hydraulic = value
            End Set
        End Property

        Public Property FreezeThawOCStress As Double
            Get
                Return _freezethawOverConsolidationStress
            End Get
            Set(ByVal value As Double)
                _freezethawOverConsolidationStress = value
            End Set
        End Property
        ''' <summary>
        ''' Reads and writes the power-law pair in place; the Log properties below do the same for
        ''' the logarithmic pair.
        ''' </summary>
        Public Property AThawStrain_Power As Double
            Get
                Return PowerFunction._A_ThawStrain
            End Get
            Set(ByVal value As Double)
                PowerFunction._A_ThawStrain = value
            End Set
        End Property
        Public Property BThawStrain_Power As Double
            Get
                Return PowerFunction._B_ThawStrain
            End Get
            Set(ByVal value As Double)
                PowerFunction._B_ThawStrain = value
            End Set
        End Property
        Public Property AThawStrain_Log As Double
            Get
                Return LogFunction._A_ThawStrain
            End Get
            Set(ByVal value As Double)
                LogFunction._A_ThawStrain = value
            End Set
        End Property
        Public Property BThawStrain_Log As Double
            Get
                Return LogFunction._B_ThawStrain
            End Get
            Set(ByVal value As Double)
                LogFunction._B_ThawStrain = value
            End Set
        End Property

        Public Property ThawStrainMethod As THAWSTRAIN_CONSTITUTIVE
            Get
                Return _thawstrainMethod
            End Get
            Set(ByVal value As THAWSTRAIN_CONSTITUTIVE)
                _thawstrainMethod = value
            End Set
        End Property
        ''' <summary>
        ''' Loads the default A, B and over-consolidation stress for the active law and unit into
        ''' the shared defaults, then copies them into the matching coefficient pair. For a method
        ''' with no case, such as DATA, no coefficients change. Call SetUnit first, because the unit
        ''' branch reads _unit.
        ''' </summary>
        Public Sub SetDefaultThawStrainPara()

            Select Case _thawstrainMethod
                Case THAWSTRAIN_CONSTITUTIVE.POWER_FUNCTION
                    If _unit = GeneralDEF.UNIT_TYPE.IMPERIAL Then
                        defaultA = 2.05E+9
                        defaultB = -5.17
                        defaultOCStress = 100.0 * 20.885000228881836
                    Else
                        defaultA = 3.46E+15
                        defaultB = -5.17
                        defaultOCStress = constantOCStress
                    End If
                    PowerFunction._A_ThawStrain = defaultA
                    PowerFunction._B_ThawStrain = defaultB

                Case THAWSTRAIN_CONSTITUTIVE.LOGARITHMIC_FUNCTION
                    If _unit = GeneralDEF.UNIT_TYPE.IMPERIAL Then
                        defaultA = 4.94
                        defaultB = -1.02
                        defaultOCStress = 100.0 * 20.885000228881836
                    Else
                        defaultA = 7.76
                        defaultB = -1.02
                        defaultOCStress = constantOCStress
                    End If

                    LogFunction._A_ThawStrain = defaultA
                    LogFunction._B_ThawStrain = defaultB
            End Select
            ' Runs for every method, outside the Select, so with DATA the stress comes from
            ' whatever defaultOCStress already holds.
            Me.FreezeThawOCStress = defaultOCStress
        End Sub


        ''' <summary>
        ''' Default indexer: obj(bulkDensity) returns the clamped thaw strain. Reading it also
        ''' overwrites the cutoff _minthawStrain that _PostVoidRatio applies.
        ''' </summary>
        Default Public ReadOnly Property ThawStrainCal(ByVal bulkDensity As Double) As Double
            Get
                _minThawStrainCal(bulkDensity)
                Return _minthawStrain
            End Get
        End Property
        ''' <summary>
        ''' Evaluates the active law and clamps the result into 0..1. With the metric power defaults
        ''' (3.46E+15, -5.17), a bulk density of 1200 gives about 0.42; the metric log defaults give
        ''' 7.76 - 1.02 * ln 1200 ≈ 0.53. For DATA neither case runs, so the previous value,
        ''' possibly NaN, passes both clamps unchanged because NaN compares false.
        ''' </summary>
        Private Sub _minThawStrainCal(ByVal bulkDensity As Double)

            Select Case Me._thawstrainMethod
                Case THAWSTRAIN_CONSTITUTIVE.POWER_FUNCTION
                    _minthawStrain = PowerFunction._A_ThawStrain * bulkDensity ^ (PowerFunction._B_ThawStrain)

                Case THAWSTRAIN_CONSTITUTIVE.LOGARITHMIC_FUNCTION
                    ' Math.Log returns NaN for a negative density and -Infinity for zero. With a
                    ' negative B, zero density gives +Infinity here, which is clamped to 1.
                    _minthawStrain = LogFunction._A_ThawStrain + LogFunction._B_ThawStrain * Math.Log(bulkDensity)
            End Select

            _minthawStrain = IIf(_minthawStrain < 0.0, 0, _minthawStrain)
            _minthawStrain = IIf(_minthawStrain > 1.0, 1, _minthawStrain)
        End Sub
        ''' <summary>
        ''' Turns a pre-thaw void ratio into a post-thaw one. Example: Gs 2.65, e 1.0 and rhoW 1000
        ''' give a density of 1825; with the metric power defaults the strain is about 0.048. If
        ''' that is at least the cutoff, e becomes 1.0 - 0.048 * 2 ≈ 0.90.
        ''' </summary>
        Private Function _PostVoidRatio(ByVal bulkDensity As Double, ByVal Gs As Double, ByVal preVRatio As Double, ByVal rhoW As Double) As Double

            ' Bulk density is recomputed from the void ratio and specific gravity, so it tracks
            ' each sampled point.
            bulkDensity = (Gs + preVRatio) * rhoW / (1 + preVRatio)
            Dim thawStrain, postVRatio As Double
            Select Case Me._thawstrainMethod
                Case THAWSTRAIN_CONSTITUTIVE.POWER_FUNCTION
                    thawStrain = PowerFunction._A_ThawStrain * bulkDensity ^ (PowerFunction._B_ThawStrain)
                Case THAWSTRAIN_CONSTITUTIVE.LOGARITHMIC_FUNCTION
                    thawStrain = LogFunction._A_ThawStrain + LogFunction._B_ThawStrain * Math.Log(bulkDensity)
            End Select
            thawStrain = IIf(thawStrain > 1, 1, thawStrain)
            thawStrain = IIf(thawStrain < 0, 0, thawStrain)
            ' A strain smaller than the cutoff, which is set from the over-consolidation state,
            ' counts as no thaw settlement. With a NaN cutoff the comparison is false and the
            ' strain is kept.
            thawStrain = IIf(thawStrain < _minthawStrain, 0, thawStrain)

            ' Thaw strain acts on total volume, so the void ratio drops by strain times (1 + e). A
            ' strain of 1 would give -1, which the next line floors at 0.
            postVRatio = preVRatio - thawStrain * (1.0 + preVRatio)
            postVRatio = IIf((postVRatio < 0), 0, postVRatio)
            Return postVRatio
        End Function

        ''' <summary>
        ''' Builds the thaw-adjusted compression curve for the chosen compression function and
        ''' caches what FitComressionData needs: a DeepClone of the soil, the method and the lower
        ''' limit. Each branch runs only when all of that function's parameters are non-NaN. Returns
        ''' True when at least one point was added. FreezeThawOCStress must exceed the lower limit,
        ''' or the spacing logarithm becomes NaN or -Infinity.
        ''' </summary>
        Public Function CalCompressThawParameter(ByVal currentSoil As OneSoil, ByVal compressionMethod As MODEL_THEORY, ByVal rhoW As Double) As Boolean

            ' Fallback lower limit, kept in _Limp when no branch sets one.
            Dim Limp As Double = 1.0E-05
            ' Number of intervals; each loop adds numstep + 1 = 101 points.
            Dim numstep As Integer = 100
            Dim bulkD As Double
            Dim preVRatio, postVRatio, sigma As Double
            Dim effStress0 As Double
            Dim Gs As Double
            Gs = currentSoil.SoilSettings_General.SpecificGravity

            ' New lists on every call, so earlier results are discarded and the properties return
            ' these new lists from now on.
            _effStress_Comp = New List(Of Double)
            _voidRatio_Comp = New List(Of Double)
            _currentSoil = currentSoil.DeepClone(True)

            _precompressionMethod = compressionMethod

            Dim Ap, Bp, Alog, Blog, Awb, Bwb, Ewb, Fwb As Double
            Dim Aepf, Bepf, Zepf As Double

            Select Case compressionMethod
                Case MODEL_THEORY.POWER_FUNCTION
                    If Not Double.IsNaN(currentSoil.SoilSettings_SD_Power_Function.Ap) AndAlso Not Double.IsNaN(currentSoil.SoilSettings_SD_Power_Function.Bp) Then
                        Ap = currentSoil.SoilSettings_SD_Power_Function.Ap
                        Bp = currentSoil.SoilSettings_SD_Power_Function.Bp

                        Limp = currentSoil.SoilSettings_SD_Power_Function.Lim_p

                        _minVRatioAtPreConsolPressure = Ap * _freezethawOverConsolidationStress ^ Bp
                        _bulkDensityAtPreConsolPressure = (Gs + _minVRatioAtPreConsolPressure) * rhoW / (1.0 + _minVRatioAtPreConsolPressure)
                        ' Sets the cutoff from the void ratio at the over-consolidation stress
                        ' before the loop, because each _PostVoidRatio call compares against it.
                        _minThawStrainCal(_bulkDensityAtPreConsolPressure)

                        ' Log of the span above the lower limit; the loop exponentiates a fraction
                        ' of it.
                        effStress0 = Math.Log(_freezethawOverConsolidationStress - Limp)

                        ' sigma = Limp + (OC - Limp)^(i/100), so sigma starts at Limp + 1 and ends
                        ' exactly at the over-consolidation stress, evenly spaced on a log scale
                        ' of sigma - Limp. Example: Limp 1e-5 and OC 100 give about 1, then 10 at
                        ' i = 50, then 100.
                        For i As Integer = 0 To numstep
                            sigma = Limp + Math.Exp(i / numstep * effStress0)
                            preVRatio = Ap * sigma ^ Bp
                            postVRatio = _PostVoidRatio(bulkD, Gs, preVRatio, rhoW)

                            _effStress_Comp.Add(sigma)
                            _voidRatio_Comp.Add(postVRatio)
                        Next
                    End If
                Case MODEL_THEORY.EXTENDEDPOWERFUNCTION
                    If Not Double.IsNaN(currentSoil.SoilSettings_SD_EPF.Aepf) AndAlso
                       Not Double.IsNaN(currentSoil.SoilSettings_SD_EPF.Bepf) AndAlso
                       Not Double.IsNaN(currentSoil.SoilSettings_SD_EPF.Zepf) Then
                        Aepf = currentSoil.SoilSettings_SD_EPF.Aepf
                        Bepf = currentSoil.SoilSettings_SD_EPF.Bepf
                        Zepf = currentSoil.SoilSettings_SD_EPF.Zepf

                        Limp = currentSoil.SoilSettings_SD_EPF.Lim_epf

                        ' Same sequence as the power branch, with the stress shifted by Zepf
                        ' inside the power.
                        _minVRatioAtPreConsolPressure = Aepf * (_freezethawOverConsolidationStress + Zepf) ^ Bepf
                        _bulkDensityAtPreConsolPressure = (Gs + _minVRatioAtPreConsolPressure) * rhoW / (1.0 + _minVRatioAtPreConsolPressure)
                        _minThawStrainCal(_bulkDensityAtPreConsolPressure)

                        effStress0 = Math.Log(_freezethawOverConsolidationStress - Limp)

                        For i As Integer = 0 To numstep
                            sigma = Limp + Math.Exp(i / numstep * effStress0)
                            preVRatio = Aepf * (sigma + Zepf) ^ Bepf
                            postVRatio = _PostVoidRatio(bulkD, Gs, preVRatio, rhoW)

                            _effStress_Comp.Add(sigma)
                            _voidRatio_Comp.Add(postVRatio)
                        Next
                    End If
                Case MODEL_THEORY.LOG_FUNCTION
                    If Not Double.IsNaN(currentSoil.SoilSettings_SD_Logarithmic_Function.Alog) AndAlso Not Double.IsNaN(currentSoil.SoilSettings_SD_Logarithmic_Function.Blog) Then
                        Alog = currentSoil.SoilSettings_SD_Logarithmic_Function.Alog
                        Blog = currentSoil.SoilSettings_SD_Logarithmic_Function.Blog

                        Limp = currentSoil.SoilSettings_SD_Logarithmic_Function.Lim_p

                        ' The void ratio is linear in ln(stress), so both here and in the loop the
                        ' stress must be positive.
                        _minVRatioAtPreConsolPressure = Alog * Math.Log(_freezethawOverConsolidationStress) + Blog
                        _bulkDensityAtPreConsolPressure = (Gs + _minVRatioAtPreConsolPressure) * rhoW / (1.0 + _minVRatioAtPreConsolPressure)
                        _minThawStrainCal(_bulkDensityAtPreConsolPressure)

                        effStress0 = Math.Log(_freezethawOverConsolidationStress - Limp)

                        For i As Integer = 0 To numstep
                            sigma = Limp + Math.Exp(i / numstep * effStress0)
                            preVRatio = Alog * Math.Log(sigma) + Blog
                            postVRatio = _PostVoidRatio(bulkD, Gs, preVRatio, rhoW)

                            _effStress_Comp.Add(sigma)
                            _voidRatio_Comp.Add(postVRatio)
                        Next
                    End If
                Case MODEL_THEORY.WEIBULLFUNCTION
                    If Not Double.IsNaN(currentSoil.SoilSettings_SD_WB.Awb) AndAlso
                       Not Double.IsNaN(currentSoil.SoilSettings_SD_WB.Bwb) AndAlso
                       Not Double.IsNaN(currentSoil.SoilSettings_SD_WB.Ewb) AndAlso
                       Not Double.IsNaN(currentSoil.SoilSettings_SD_WB.Fwb) Then
                        Awb = currentSoil.SoilSettings_SD_WB.Awb
                        Bwb = currentSoil.SoilSettings_SD_WB.Bwb
                        Ewb = currentSoil.SoilSettings_SD_WB.Ewb
                        Fwb = currentSoil.SoilSettings_SD_WB.Fwb
                        Limp = currentSoil.SoilSettings_SD_WB.Lim_wb

                        ' Weibull form: the void ratio equals Awb - Bwb at zero stress and moves
                        ' toward Awb as Ewb * stress^Fwb grows.
                        _minVRatioAtPreConsolPressure = Awb - Bwb * Math.Exp(-Ewb * _freezethawOverConsolidationStress ^ Fwb)
                        _bulkDensityAtPreConsolPressure = (Gs + _minVRatioAtPreConsolPressure) * rhoW / (1.0 + _minVRatioAtPreConsolPressure)
                        _minThawStrainCal(_bulkDensityAtPreConsolPressure)

                        effStress0 = Math.Log(_freezethawOverConsolidationStress - Limp)

                        For i As Integer = 0 To numstep
                            sigma = Limp + Math.Exp(i / numstep * effStress0)
                            preVRatio = Awb - Bwb * Math.Exp(-Ewb * sigma ^ Fwb)
                            postVRatio = _PostVoidRatio(bulkD, Gs, preVRatio, rhoW)

                            _effStress_Comp.Add(sigma)
                            _voidRatio_Comp.Add(postVRatio)
                        Next
                    End If

                ' No curve is generated for this method; the lists stay empty and the function
                ' returns False.
                Case MODEL_THEORY.COMPRESSIONTHAWSTRAINDATA
            End Select

            ' Stored even when no branch ran, in which case FitComressionData reports the fallback
            ' 1e-5.
            _Limp = Limp
            Dim tmp As Boolean = False
            If _effStress_Comp.Count > 0 Then
                tmp = True
            Else
                tmp = False
            End If

            Return tmp
        End Function
        ''' <summary>
        ''' Refits the selected compression function to the thaw-adjusted points. It needs an
        ''' earlier CalCompressThawParameter call, which supplies the cached soil, lists and method;
        ''' without one, _currentSoil is Nothing. The solver result replaces _currentSoil. E_Out and
        ''' F_Out are set only for Weibull, and Z_Out only for the extended power function. Returns
        ''' True only when every returned parameter is non-NaN.
        ''' </summary>
        Public Function FitComressionData(ByVal theModel As Model.LanroRenModel, ByRef A_Out As Double, ByRef B_Out As Double, ByRef Lim_p As Double, Optional ByRef E_Out As Double = 0.0, Optional ByRef F_Out As Double = 0.0, Optional ByRef Z_Out As Double = 0.0) As Boolean

            ' Loaded before the Select so every method fits the same generated points.
            _currentSoil.SoilData.ComtNet_Normal_Stress = _effStress_Comp
            _currentSoil.SoilData.ComtVoid_Ratio = _voidRatio_Comp

            Lim_p = _Limp

            Select Case _precompressionMethod
                Case MODEL_THEORY.POWER_FUNCTION

                    _currentSoil = SYMENIAMaterialSolver.ExecuteMaterialSolver(theModel, _currentSoil, GeneralDEF.FITTING_ESTIMATION_NAME.POWER_SOIL, True)
                    A_Out = _currentSoil.SoilSettings_SD_Power_Function.Ap
                    B_Out = _currentSoil.SoilSettings_SD_Power_Function.Bp
                    If Not Double.IsNaN(A_Out) AndAlso Not Double.IsNaN(B_Out) Then
                        Return True
                    Else
                        Return False
                    End If

                Case MODEL_THEORY.WEIBULLFUNCTION

                    _currentSoil = SYMENIAMaterialSolver.ExecuteMaterialSolver(theModel, _currentSoil, GeneralDEF.FITTING_ESTIMATION_NAME.WEIBULL_SOIL, True)
                    A_Out = _currentSoil.SoilSettings_SD_WB.Awb
                    B_Out = _currentSoil.SoilSettings_SD_WB.Bwb
                    E_Out = _currentSoil.SoilSettings_SD_WB.Ewb
                    F_Out = _currentSoil.SoilSettings_SD_WB.Fwb
                    If Not Double.IsNaN(A_Out) AndAlso Not Double.IsNaN(B_Out) AndAlso Not Double.IsNaN(E_Out) AndAlso Not Double.IsNaN(F_Out) Then
                        Return True
                    Else
                        Return False
                    End If

                Case MODEL_THEORY.LOG_FUNCTION

                    _currentSoil = SYMENIAMaterialSolver.ExecuteMaterialSolver(theModel, _currentSoil, GeneralDEF.FITTING_ESTIMATION_NAME.LOGARITHMIC_SOIL, True)
                    A_Out = _currentSoil.SoilSettings_SD_Logarithmic_Function.Alog
                    B_Out = _currentSoil.SoilSettings_SD_Logarithmic_Function.Blog
                    If Not Double.IsNaN(A_Out) AndAlso Not Double.IsNaN(B_Out) Then
                        Return True
                    Else
                        Return False
                    End If

                Case MODEL_THEORY.EXTENDEDPOWERFUNCTION

                    _currentSoil = SYMENIAMaterialSolver.ExecuteMaterialSolver(theModel, _currentSoil, GeneralDEF.FITTING_ESTIMATION_NAME.EXTENDED_POWER_SOIL, True)
                    A_Out = _currentSoil.SoilSettings_SD_EPF.Aepf
                    B_Out = _currentSoil.SoilSettings_SD_EPF.Bepf
                    Z_Out = _currentSoil.SoilSettings_SD_EPF.Zepf

                    If Not Double.IsNaN(A_Out) AndAlso Not Double.IsNaN(B_Out) AndAlso Not Double.IsNaN(Z_Out) Then
                        Return True
                    Else
                        Return False
                    End If
            End Select

            ' Reached for COMPRESSIONTHAWSTRAINDATA or any method with no case; the ByRef outputs
            ' keep their incoming values except Lim_p.
            Return False
        End Function
        ''' <summary>
        ''' Only stores the unit; nothing is recomputed until SetDefaultThawStrainPara is called.
        ''' </summary>
        Public Sub SetUnit(ByVal unit As GeneralDEF.UNIT_TYPE)
            _unit = unit
        End Sub
        ''' <summary>
        ''' Sets the power-law coefficients and over-consolidation stress, makes the power function
        ''' the active law, and scales both default bulk-density tables by 1000.
        ''' </summary>
        Public Sub New()
            If _unit = GeneralDEF.UNIT_TYPE.IMPERIAL Then
                PowerFunction._A_ThawStrain = 2.05E+9
                PowerFunction._B_ThawStrain = -5.17
                Me._freezethawOverConsolidationStress = ThawStrainConstitutive.defaultOCStress * 20.885000228881836
            Else
                PowerFunction._A_ThawStrain = 3.46E+15
                PowerFunction._B_ThawStrain = -5.17
                ' Copies the shared default, which is zero unless SetDefaultThawStrainPara has
                ' already run.
                Me._freezethawOverConsolidationStress = ThawStrainConstitutive.defaultOCStress
            End If
            Me._thawstrainMethod = THAWSTRAIN_CONSTITUTIVE.POWER_FUNCTION

            ' Scales in place; the thaw-strain tables stay unscaled.
            For i As Integer = 0 To _defaultBulkDensityTailing.Count - 1
                _defaultBulkDensityTailing(i) = _defaultBulkDensityTailing(i) * 1000
            Next

            For i As Integer = 0 To _defaultBulkDensityPermafrost.Count - 1
                _defaultBulkDensityPermafrost(i) = _defaultBulkDensityPermafrost(i) * 1000
            Next


        End Sub
        ''' <summary>
        ''' Pairs each of the three thaw-strain methods with a display label for option lists.
        ''' </summary>
        Public Shared Function GetThawStrainConstitutiveOptions() As SYMENIAUtilities.SVOptions(Of THAWSTRAIN_CONSTITUTIVE)
            Return New SYMENIAUtilities.SVOptions(Of THAWSTRAIN_CONSTITUTIVE) From {
                {THAWSTRAIN_CONSTITUTIVE.POWER_FUNCTION, "Power Function"},
                {THAWSTRAIN_CONSTITUTIVE.LOGARITHMIC_FUNCTION, "Logarithmic Function"},
                {THAWSTRAIN_CONSTITUTIVE.DATA, "Table data"}
            }
        End Function

    End Class


    ''' <summary>
    ''' Holds lists for void ratio, 1D coordinates, freeze-thaw integers and soil IDs, plus a
    ''' front-end model source. The constructor sets none of them, so each stays Nothing.
    ''' </summary>
    Public Class ThawStrainCalculation
        Private _voidRatio As List(Of Double)
        Private _1D_CoordList As List(Of Double)
        Private _freezethawList As List(Of Integer)
        Private _soilID As List(Of Integer)
        Private _svDataSource As SYMENIAFrontEndModelSource
        Public Sub New()


        End Sub
    End Class
End Namespace
