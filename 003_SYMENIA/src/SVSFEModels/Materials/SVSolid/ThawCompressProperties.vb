' Holds the post-thaw compressibility settings of a solid material and exposes them to callers as
' four generic curve parameters, A to D. CompressibilityMethod decides the route. With
' ESTIMATED_BY_NEVER_FROZEN, every GetParam call first rebuilds the post-thaw curve for the soil's
' model type. It builds it from the soil's own pre-freeze parameters, ReducedFactor and
' OverConsolidateStress, writes the result into this object's function objects and then reads it
' back. The stored pre-freeze model type only decides which methods GetThawCompressibilityOptions
' offers.
Option Strict On
Option Explicit On
Imports SYMENIA.SYMENIAUtilities

Namespace SVSFEModels.Materials.SVSolid

    <Serializable>
    Public Class ThawCompressProperties

        ''' <summary>
        ''' Starting value for OverConsolidateStress, so that property has a value from the start
        ''' while ReducedFactor starts as Nothing.
        ''' </summary>
        Private Const OVER_SOLIDATED_STRESS As Single = 100

        ''' <summary>
        ''' Each of these is created lazily by its property getter. Even after a setter stores
        ''' Nothing, the next read hands back a fresh default object instead of Nothing.
        ''' </summary>
        Private _powerFunc As SOIL_SD_Power_Equation
        Private _extendedPowerFunc As SOIL_SD_EPF
        Private _logFunc As SOIL_SD_Logarithmic_Function
        Private _weibullFunc As SOIL_SD_WB

        Private _compressibilityMethod As THAW_COMPRESSIBILITY = THAW_COMPRESSIBILITY.PRE_FREEZE_THAW_FUNCTION
        Private _reducedFactor As System.Nullable(Of Double)

        ''' <summary>
        ''' The getters return these same list instances, so callers that add to them change this
        ''' object's data directly.
        ''' </summary>
        Private _compressibilityStressData As New List(Of Double)
        Private _compressibilityVrData As New List(Of Double)

        Public thawstrainConstitutive As New ThawStrainConstitutive

        Private _overSolidatedStress As Double? = OVER_SOLIDATED_STRESS

        Private _preCompressibilityMethod As MODEL_THEORY = MODEL_THEORY.POWER_FUNCTION             ' this allows to display selection of reduced modulus based on pre-freeze-thaw function used, in this case Power Function

        <Serializable>
        Public Enum THAW_COMPRESSIBILITY
            PRE_FREEZE_THAW_FUNCTION    ' use the same parameters a before freeze-thaw
            ESTIMATED_BY_NEVER_FROZEN   ' estimate function base on x * bulk modulus of same soil before freeze-thaw reduced by k
            THAW_STRAIN_CONSTITUTIVE    ' estimate function based on e = shFt * el
        End Enum

        Public Property SetPreCompressibilityMethod As MODEL_THEORY
            Get
                Return _preCompressibilityMethod
            End Get
            Set(value As MODEL_THEORY)
                _preCompressibilityMethod = value
            End Set
        End Property

        Public Property CompressibilityMethod As THAW_COMPRESSIBILITY
            Get
                Return _compressibilityMethod
            End Get
            Set(value As THAW_COMPRESSIBILITY)
                _compressibilityMethod = value
            End Set
        End Property

        Public Property PowerFunc As SOIL_SD_Power_Equation
            Get
                ' Lazy creation keeps the reduction routine and the GetParam methods free of null
                ' checks when they read or write PowerFunc.
                If _powerFunc Is Nothing Then
                    _powerFunc = New SOIL_SD_Power_Equation
                End If
                Return _powerFunc
            End Get
            Set(value As SOIL_SD_Power_Equation)
                _powerFunc = value
            End Set
        End Property

        Public Property ExtendedPowerFunc As SOIL_SD_EPF
            Get
                If _extendedPowerFunc Is Nothing Then
                    _extendedPowerFunc = New SOIL_SD_EPF
                End If
                Return _extendedPowerFunc
            End Get
            Set(value As SOIL_SD_EPF)
                _extendedPowerFunc = value
            End Set
        End Property

        Public Property LogFunc As SOIL_SD_Logarithmic_Function
            Get
                If _logFunc Is Nothing Then
                    _logFunc = New SOIL_SD_Logarithmic_Function
                End If
                Return _logFunc
            End Get
            Set(value As SOIL_SD_Logarithmic_Function)
                _logFunc = value
            End Set
        End Property

        Public Property WeibullFunc As SOIL_SD_WB
            Get
                If _weibullFunc Is Nothing Then
                    _weibullFunc = New SOIL_SD_WB
                End If
                Return _weibullFunc
            End Get
            Set(value As SOIL_SD_WB)
                _weibullFunc = value
            End Set
        End Property

        Public Property CompressibilityStressData As List(Of Double)
            Get
                Return _compressibilityStressData
            End Get
            Set(value As List(Of Double))
                _compressibilityStressData = value
            End Set
        End Property

        Public Property CompressibilityVrData As List(Of Double)
            Get
                Return _compressibilityVrData
            End Get
            Set(value As List(Of Double))
                _compressibilityVrData = value
            End Set
        End Property

        ' reduced factor
        Public Property ReducedFactor As System.Nullable(Of Double)
            Get
                Return _reducedFactor
            End Get
            Set(value As System.Nullable(Of Double))
                _reducedFactor = value
            End Set
        End Property

        Public Property OverConsolidateStress As System.Nullable(Of Double)
            Get
                Return _overSolidatedStress
            End Get
            Set(value As System.Nullable(Of Double))
                _overSolidatedStress = value
            End Set
        End Property

        ''' <summary>
        ''' Maps the active model's first parameter into the generic A slot: Ap, Aepf, Alog, or the
        ''' negated Bwb. Model types not listed fall out of the Select, and the function returns the
        ''' Double default of 0.
        ''' </summary>
        Public Function GetParamA(ByVal aSoil As OneSoil) As Double
            ' The estimate is recomputed on every call from the soil's settings. Any values
            ' written into PowerFunc and its siblings are overwritten, but repeated calls give the
            ' same result while the inputs are unchanged.
            If Me.CompressibilityMethod = THAW_COMPRESSIBILITY.ESTIMATED_BY_NEVER_FROZEN Then
                EstimatePostThawed_PowerFunction_CompressByReduction(aSoil)
            End If
            Select Case aSoil.SoilModelType
                Case MODEL_THEORY.POWER_FUNCTION
                    Return PowerFunc.Ap
                Case MODEL_THEORY.EXTENDEDPOWERFUNCTION
                    Return ExtendedPowerFunc.Aepf
                Case MODEL_THEORY.LOG_FUNCTION
                    Return LogFunc.Alog
                Case MODEL_THEORY.WEIBULLFUNCTION
                    ' Weibull parameters enter the generic form with sign flips: A is -Bwb here
                    ' and B is -Ewb in GetParamB.
                    Return -WeibullFunc.Bwb
            End Select
        End Function

        Public Function GetParamB(ByVal aSoil As OneSoil) As Double
            If Me.CompressibilityMethod = THAW_COMPRESSIBILITY.ESTIMATED_BY_NEVER_FROZEN Then
                EstimatePostThawed_PowerFunction_CompressByReduction(aSoil)
            End If
            Select Case aSoil.SoilModelType
                Case MODEL_THEORY.POWER_FUNCTION
                    Return PowerFunc.Bp
                Case MODEL_THEORY.EXTENDEDPOWERFUNCTION
                    Return ExtendedPowerFunc.Bepf
                Case MODEL_THEORY.LOG_FUNCTION
                    ' The logarithmic model has no B term, so it contributes 0. Unlisted model
                    ' types also end up at 0.
                    Return 0
                Case MODEL_THEORY.WEIBULLFUNCTION
                    Return -WeibullFunc.Ewb
            End Select
        End Function

        ''' <summary>
        ''' Slot C carries only the shift Zepf for the extended power function and Fwb for Weibull.
        ''' The other listed models give 0.
        ''' </summary>
        Public Function GetParamC(ByVal aSoil As OneSoil) As Double
            If Me.CompressibilityMethod = THAW_COMPRESSIBILITY.ESTIMATED_BY_NEVER_FROZEN Then
                EstimatePostThawed_PowerFunction_CompressByReduction(aSoil)
            End If
            Select Case aSoil.SoilModelType
                Case MODEL_THEORY.POWER_FUNCTION
                    Return 0
                Case MODEL_THEORY.EXTENDEDPOWERFUNCTION
                    Return ExtendedPowerFunc.Zepf
                Case MODEL_THEORY.LOG_FUNCTION
                    Return 0
                Case MODEL_THEORY.WEIBULLFUNCTION
                    Return WeibullFunc.Fwb
            End Select
        End Function

        ''' <summary>
        ''' Slot D carries the logarithmic intercept Blog or the Weibull Awb. Both power forms give
        ''' 0.
        ''' </summary>
        Public Function GetParamD(ByVal aSoil As OneSoil) As Double
            If Me.CompressibilityMethod = THAW_COMPRESSIBILITY.ESTIMATED_BY_NEVER_FROZEN Then
                EstimatePostThawed_PowerFunction_CompressByReduction(aSoil)
            End If
            Select Case aSoil.SoilModelType
                Case MODEL_THEORY.POWER_FUNCTION
                    Return 0
                Case MODEL_THEORY.EXTENDEDPOWERFUNCTION
                    Return 0
                Case MODEL_THEORY.LOG_FUNCTION
                    Return LogFunc.Blog
                Case MODEL_THEORY.WEIBULLFUNCTION
                    Return WeibullFunc.Awb
            End Select
        End Function

        ''' <summary>
        ''' Builds a new curve through two points. The first point is the stress Nr where the
        ''' original curve reaches the initial void ratio, with the void ratio scaled by
        ''' ReducedFactor. The second is the original curve's own void ratio at
        ''' OverConsolidateStress. ReducedFactor and OverConsolidateStress must both hold values for
        ''' the three reduced models, because Nullable.Value throws InvalidOperationException when
        ''' empty.
        ''' </summary>
        Private Sub EstimatePostThawed_PowerFunction_CompressByReduction(ByVal aSoil As OneSoil)
            ' E' = k * E
            ' M' = γa * E' / (1 + E')

            ' E = ApON^Bp 
            ' M = γa * E / ( 1 + E)
            ' Me = 1 / (γa * Ap *N^Bp + 1/ ( γa *Ap *N^Bp + 1 ) ) 
            ' --> apparent sigmaC
            Dim aIn As Double    ' slope
            Dim Bn As Double
            Dim C0 As Double
            Dim Eo As Double    ' original void at ON
            Dim Nr As Double    ' original value at the intersect of the reduced Vr
            Dim Sc0 As Double   ' stress at the intercrsect or the original Vr

            ' new parameters
            Select Case aSoil.SoilModelType
                Case MODEL_THEORY.POWER_FUNCTION
                    aIn = aSoil.SoilSettings_SD_Power_Function.Ap
                    Bn = aSoil.SoilSettings_SD_Power_Function.Bp
                    Eo = aSoil.SoilSettings_General.VoidRatio
                    ' Inverts e = Ap*N^Bp to get the stress at which the original curve gives the
                    ' initial void ratio Eo.
                    Nr = (Eo / aIn) ^ (1 / Bn)
                    C0 = Me.ReducedFactor.Value     ' check this value
                    Sc0 = Me.OverConsolidateStress.Value


                    Dim ANew As Double
                    ' Worked example: Ap=2, Bp=-0.5, Eo=1, Sc0=100, C0=0.5. This gives Nr=4 and
                    ' ANew=0.2, then Bp=log10(0.4)/log10(25)≈-0.2847 and Ap=0.5/4^-0.2847≈0.742,
                    ' and the new curve returns 0.2 at 100. If Sc0 equals Nr, the denominator is
                    ' log10(1)=0, and Double division gives Infinity or NaN rather than an
                    ' exception.
                    ANew = aIn * Sc0 ^ Bn
                    PowerFunc.Bp = System.Math.Log10(ANew / (C0 * Eo)) / System.Math.Log10(Sc0 / Nr)
                    PowerFunc.Ap = Eo * C0 / (Nr ^ PowerFunc.Bp)


                Case MODEL_THEORY.EXTENDEDPOWERFUNCTION
                    Dim Zn As Double
                    aIn = aSoil.SoilSettings_SD_EPF.Aepf
                    Bn = aSoil.SoilSettings_SD_EPF.Bepf
                    Zn = aSoil.SoilSettings_SD_EPF.Zepf
                    Eo = aSoil.SoilSettings_General.VoidRatio
                    ' Same inversion in the shifted stress N+Zepf, so Nr is expressed back in
                    ' unshifted stress.
                    Nr = (Eo / aIn) ^ (1 / Bn) - Zn
                    C0 = Me.ReducedFactor.Value
                    Sc0 = Me.OverConsolidateStress.Value                  ' this is complicated

                    Dim ANew As Double
                    ANew = aIn * (Sc0 + Zn) ^ Bn
                    ' The two points are fitted in shifted stress, (Nr+Zn, C0*Eo) and (Sc0+Zn,
                    ' ANew), which makes the rebuilt curve reuse the original shift.
                    ExtendedPowerFunc.Bepf = System.Math.Log10(ANew / (C0 * Eo)) / System.Math.Log10((Sc0 + Zn) / (Nr + Zn))
                    ExtendedPowerFunc.Aepf = Eo * C0 / ((Nr + Zn) ^ ExtendedPowerFunc.Bepf)
                    ExtendedPowerFunc.Zepf = aSoil.SoilSettings_SD_EPF.Zepf               ' don't know what this should it be, don't change it

                Case MODEL_THEORY.LOG_FUNCTION
                    aIn = aSoil.SoilSettings_SD_Logarithmic_Function.Alog
                    Bn = aSoil.SoilSettings_SD_Logarithmic_Function.Blog
                    Eo = aSoil.SoilSettings_General.VoidRatio
                    ' Inverts e = Alog*ln(N)+Blog for the stress where the original line reaches
                    ' Eo.
                    Nr = System.Math.Exp((Eo - Bn) / aIn)         ' assume original yield reached at void ratio at the first point of log function
                    C0 = Me.ReducedFactor.Value
                    Sc0 = Me.OverConsolidateStress.Value

                    Dim ANew = aIn * System.Math.Log(Sc0) + Bn      ' original void ratio at yield point
                    ' The new line in ln(N) passes through (ln Nr, Eo*C0) and (ln Sc0, ANew). The
                    ' slope comes from those two points, and the intercept comes from the first
                    ' point.
                    LogFunc.Alog = (ANew - Eo * C0) / (System.Math.Log(Sc0) - System.Math.Log(Nr))      ' new one
                    LogFunc.Blog = Eo * C0 - LogFunc.Alog * System.Math.Log(Nr)

                Case MODEL_THEORY.WEIBULLFUNCTION
                    ' Weibull is not reduced. Its four parameters are copied unchanged from the
                    ' soil, which keeps GetParam reads consistent with the soil's curve.
                    WeibullFunc.Awb = aSoil.SoilSettings_SD_WB.Awb
                    WeibullFunc.Bwb = aSoil.SoilSettings_SD_WB.Bwb
                    WeibullFunc.Ewb = aSoil.SoilSettings_SD_WB.Ewb
                    WeibullFunc.Fwb = aSoil.SoilSettings_SD_WB.Fwb
            End Select


        End Sub

        ''' <summary>
        ''' Builds the choices offered for CompressibilityMethod, each paired with a display label.
        ''' </summary>
        Public Function GetThawCompressibilityOptions() As SVOptions(Of THAW_COMPRESSIBILITY)
            Dim theOptions As New SVOptions(Of THAW_COMPRESSIBILITY)

            theOptions.Add(THAW_COMPRESSIBILITY.PRE_FREEZE_THAW_FUNCTION, "Use Function")

            ' The reduction option is offered only for the three models that the reduction routine
            ' actually rebuilds. Weibull is only copied there, so it is left out.
            If _preCompressibilityMethod = MODEL_THEORY.POWER_FUNCTION OrElse
                    _preCompressibilityMethod = MODEL_THEORY.LOG_FUNCTION OrElse
                    _preCompressibilityMethod = MODEL_THEORY.EXTENDEDPOWERFUNCTION Then
                theOptions.Add(THAW_COMPRESSIBILITY.ESTIMATED_BY_NEVER_FROZEN, "EstimatedByReduction")
            End If

            theOptions.Add(THAW_COMPRESSIBILITY.THAW_STRAIN_CONSTITUTIVE, "EstimatedByThawStrainConstitutive")

            Return theOptions
        End Function
    End Class


End Namespace
