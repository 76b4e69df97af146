' Holds parameter sets for several soil material models, each in its own serializable class that
' accepts a visitor. Most Double parameters follow one pattern: the setter stores the value, runs
' the matching Is...Valid check, and on failure puts back a fallback. The fallback is NaN (meaning
' not set), a default constant, or Double.MinValue. Every Get_... method copies its parameters to
' ByRef outputs only when all checked parameters pass, and otherwise returns False without writing
' any output, so callers must test the result first. SOIL_SD_WB and SOIL_SD_EPF also evaluate
' their curve in both directions, Vr from effective stress and back, and each creates its own
' SOIL_SD_NEG. The remaining classes are plain holders of public fields with defaults and no
' validation.
Imports SYMENIA.SVSFEModels.EvneRa.Common
Imports SYMENIA.SVSFEModels.EvneRa.FEModels

Namespace SVSFEModels.Materials.SVSolid

    ''' <summary>
    ''' Parameters of the four-constant curve Vr = Awb − Bwb·exp(−Ewb·σ^Fwb), plus a normalisation
    ''' limit, fit status, fit source and initial dewatering settings. An unset constant stays NaN,
    ''' which makes the curve evaluate to NaN and makes Get_Parameters return False.
    ''' </summary>
    <Serializable()>
    Public Class SOIL_SD_WB
        Implements AcceptsVisitors

        ' Practical default values on the safe (conservative) side should help prevent crash

        Public Const DefaultAwb As Double = Double.NaN
        Public Const DefaultBwb As Double = Double.NaN
        Public Const DefaultEwb As Double = Double.NaN
        Public Const DefaultFwb As Double = Double.NaN

        Public Const DefaultLim_wb As Double = 1.0 'normalisation factor
        Public Const DefaultLim_wb_IMPERIAL As Double = 20.885000228881836

        'model parameters
        Private _Awb As Double = Double.NaN
        Private _Bwb As Double = Double.NaN
        Private _Ewb As Double = Double.NaN
        Private _Fwb As Double = Double.NaN
        ''' <summary>
        ''' Starts as NaN, unlike _Lim_epf in SOIL_SD_EPF which starts at 1.0, so Get_Parameters
        ''' with its default blnTestLim = True fails until Lim_wb has been assigned once.
        ''' </summary>
        Private _Lim_wb As Double = Double.NaN

        ''' <summary>
        ''' Each new instance creates its own SOIL_SD_NEG; being a public field, it can still be
        ''' replaced or pointed at another instance by assignment.
        ''' </summary>
        Public sd_NEG As SOIL_SD_NEG = New SOIL_SD_NEG()

        Private _Weibull_Fit As Boolean = False
        Private _Weibull_Error As Double = Double.NaN
        Private _weibull_source As Compression.COMPRESSION_ESTIMATION = Compression.COMPRESSION_ESTIMATION.EXPERIMENTAL

        ''' <summary>
        ''' The initial dewatering settings are public fields with no validation; only the stress
        ''' merge value has a non-zero default.
        ''' </summary>
        Public blnIncludeInitialDewatering As Boolean = False
        Public sngRateofChangeOfVoidRatio As Single
        Public sngInitialDewateringDuration As Single
        Public sngInitialDewateringStressMerge As Single = 100.0F

        Public Property Awb() As Double
            Get
                Return _Awb

            End Get
            Set(ByVal value As Double)
                ' The value is stored before validation because the Is...Valid checks read the
                ' field, not the incoming value. Only NaN is rejected, so the fallback just keeps
                ' NaN, and infinities or negative values are kept as given.
                _Awb = value
                If Not IsAwbValid() Then
                    _Awb = Double.NaN
                End If
            End Set
        End Property

        ''' <summary>
        ''' True for any number other than NaN, including infinities; the same single test is used
        ''' by Bwb, Ewb and Fwb.
        ''' </summary>
        Public Function IsAwbValid() As Boolean
            Return Not Double.IsNaN(_Awb)
        End Function

        Public Property Bwb() As Double
            Get
                Return _Bwb

            End Get
            Set(ByVal value As Double)
                _Bwb = value
                If Not IsBwbValid() Then
                    _Bwb = Double.NaN
                End If
            End Set
        End Property

        Public Function IsBwbValid() As Boolean
            Return Not Double.IsNaN(_Bwb)
        End Function

        Public Property Ewb() As Double
            Get
                Return _Ewb

            End Get
            Set(ByVal value As Double)
                _Ewb = value
                If Not IsEwbValid() Then
                    _Ewb = Double.NaN
                End If
            End Set
        End Property

        Public Function IsEwbValid() As Boolean
            Return Not Double.IsNaN(_Ewb)
        End Function

        Public Property Fwb() As Double
            Get
                Return _Fwb

            End Get
            Set(ByVal value As Double)
                _Fwb = value
                If Not IsFwbValid() Then
                    _Fwb = Double.NaN
                End If
            End Set
        End Property

        Public Function IsFwbValid() As Boolean
            Return Not Double.IsNaN(_Fwb)
        End Function

        Public Property Lim_wb() As Double
            Get
                Return _Lim_wb

            End Get
            Set(ByVal value As Double)
                ' NaN, zero and negative values are replaced by 1.0. For example, setting −5 or 0
                ' leaves Lim_wb = 1.0, so once Lim_wb has been assigned it always passes
                ' IsLim_wbValid.
                _Lim_wb = value
                If Not IsLim_wbValid() Then
                    _Lim_wb = DefaultLim_wb
                End If
            End Set
        End Property

        Public Function IsLim_wbValid() As Boolean
            Return Not Double.IsNaN(_Lim_wb) AndAlso _Lim_wb > 0.0
        End Function


        Public Property Weibull_Error() As Double
            Get
                Return _Weibull_Error
            End Get

            Set(ByVal value As Double)
                ' Every finite value is at least Double.MinValue, so only NaN and negative
                ' infinity fail the check. Both become Double.MinValue, which itself passes.
                _Weibull_Error = value
                If Not Me.IsWeibull_ErrorValid() Then
                    _Weibull_Error = Double.MinValue
                End If
            End Set
        End Property

        Public Function IsWeibull_ErrorValid() As Boolean
            Return Not (Double.IsNaN(_Weibull_Error)) AndAlso _Weibull_Error >= Double.MinValue
        End Function

        Public Property Weibull_Fit() As Boolean
            Get

                Return _Weibull_Fit

            End Get
            Set(ByVal value As Boolean)

                _Weibull_Fit = value

            End Set

        End Property

        Public Property Weibull_Source As Compression.COMPRESSION_ESTIMATION
            Get
                Return _weibull_source
            End Get

            Set(ByVal value As Compression.COMPRESSION_ESTIMATION)
                _weibull_source = value
            End Set

        End Property

        ''' <summary>
        ''' Evaluates the curve directly through the properties with no validity test, so any unset
        ''' constant gives NaN. Example: Awb=1, Bwb=0.5, Ewb=0.1, Fwb=1, σ=10 gives 1 − 0.5·exp(−1)
        ''' ≈ 0.8161.
        ''' </summary>
        Public Function CalculateVrfromEffStress(ByVal sngSeff As Double) As Double

            ' (Baker, 2004)
            Return (Awb - Bwb * Math.Exp(((-Ewb) * (sngSeff ^ Fwb))))

        End Function

        ''' <summary>
        ''' Inverse of CalculateVrfromEffStress: σ = (ln((Vr−Awb)/(−Bwb))/(−Ewb))^(1/Fwb). With the
        ''' constants above, Vr=0.8161 gives (0.8161−1)/(−0.5) ≈ 0.3679, whose ln is −1; dividing by
        ''' −0.1 gives 10, so σ=10. When (Vr−Awb)/(−Bwb) is zero or negative, Math.Log returns
        ''' −Infinity or NaN, and the result follows from that.
        ''' </summary>
        Public Function CalculateEffStressFromVr(ByVal sngVR As Double) As Double

            ' (Baker, 2004)
            Return ((Math.Log((sngVR - Awb) / (-Bwb)) / (-Ewb)) ^ (1.0 / Fwb))

        End Function

        ''' <summary>
        ''' Returns False with every output untouched if any of the four constants is NaN, or, when
        ''' blnTestLim is True, if Lim_wb is invalid. With blnTestLim False, Lim_wb is copied as it
        ''' is, even while it is still NaN.
        ''' </summary>
        Public Function Get_Parameters(ByRef a As Double, ByRef b As Double, ByRef e As Double,
                                       ByRef f As Double, ByRef lim As Double, Optional blnTestLim As Boolean = True) As Boolean

            If Not IsAwbValid() OrElse Not IsBwbValid() OrElse Not IsEwbValid() OrElse Not IsFwbValid() OrElse
               (blnTestLim AndAlso Not IsLim_wbValid()) Then

                Return False
            End If

            a = Awb
            b = Bwb
            e = Ewb
            f = Fwb
            lim = Lim_wb

            Return True

        End Function ' Get_Parameters

        ''' <summary>
        ''' Visitor entry point: the visitor receives this instance under its own class type, which
        ''' lets its Visit overloads tell the material classes apart without type tests.
        ''' </summary>
        Public Sub Accept(visitor As Visitor) Implements AcceptsVisitors.Accept
            visitor.Visit(Me)
        End Sub

    End Class

    ''' <summary>
    ''' Parameters of the power-law curve Vr = Aepf·(σ+Zepf)^Bepf, where Zepf shifts the effective
    ''' stress and Lim_epf is a positive normalisation factor.
    ''' </summary>
    <Serializable()>
    Public Class SOIL_SD_EPF
        Implements AcceptsVisitors

        'model parameters
        'Intercept of normal consolidation line at effective stress of 1 units e normal line = a*((p+z)^b) where P is in k Pascals.

        ' Practical default values on the safe (conservative) side should help prevent crash

        Public Const DefaultAepf As Double = Double.NaN
        Public Const DefaultBepf As Double = Double.NaN
        Public Const DefaultZepf As Double = Double.NaN

        Public Const DefaultLim_epf As Double = 1.0 'normalisation factor

        Private _Aepf As Double = Double.NaN
        Private _Bepf As Double = Double.NaN
        Private _Zepf As Double = Double.NaN
        ''' <summary>
        ''' Starts at 1.0 rather than NaN, so Lim_epf passes validation even if it is never set.
        ''' </summary>
        Private _Lim_epf As Double = 1.0

        Public sd_NEG As SOIL_SD_NEG = New SOIL_SD_NEG()

        Public Property Aepf() As Double
            Get
                Return _Aepf

            End Get
            Set(ByVal value As Double)
                _Aepf = value
                If Not IsAepfValid() Then
                    _Aepf = Double.NaN
                End If
            End Set
        End Property

        Public Function IsAepfValid() As Boolean
            Return Not Double.IsNaN(_Aepf)
        End Function


        Public Property Bepf() As Double
            Get
                Return _Bepf

            End Get
            Set(ByVal value As Double)
                _Bepf = value
                If Not IsBepfValid() Then
                    _Bepf = Double.NaN
                End If
            End Set
        End Property

        Public Function IsBepfValid() As Boolean
            Return Not Double.IsNaN(_Bepf)
        End Function


        Public Property Zepf() As Double
            Get
                Return _Zepf

            End Get
            Set(ByVal value As Double)
                _Zepf = value
                If Not IsZepfValid() Then
                    _Zepf = Double.NaN
                End If
            End Set
        End Property

        ''' <summary>
        ''' Zepf must be non-negative as well as a number. A negative shift is rejected and becomes
        ''' NaN, which in turn makes both curve directions return NaN.
        ''' </summary>
        Public Function IsZepfValid() As Boolean
            Return Not Double.IsNaN(_Zepf) AndAlso _Zepf >= 0.0
        End Function


        Public Property Lim_epf() As Double
            Get
                Return _Lim_epf

            End Get
            Set(ByVal value As Double)
                _Lim_epf = value
                If Not IsLim_epfValid() Then
                    ' NaN, zero and negative values fall back to 1.0, exactly as Lim_wb does.
                    _Lim_epf = DefaultLim_epf
                End If
            End Set
        End Property

        Public Function IsLim_epfValid() As Boolean
            Return Not Double.IsNaN(_Lim_epf) AndAlso _Lim_epf > 0.0
        End Function

        ''' <summary>
        ''' Direct evaluation with no validity test. Example: Aepf=2, Bepf=−0.1, Zepf=0, σ=100 gives
        ''' 2·100^−0.1 ≈ 2·0.631 = 1.262.
        ''' </summary>
        Public Function CalculateVrfromEffStress(ByVal sngSeff As Double) As Double

            ' (Baker, 2004)
            Return Aepf * ((sngSeff + Zepf) ^ (Bepf))

        End Function

        ''' <summary>
        ''' Inverse: σ = (Vr/Aepf)^(1/Bepf) − Zepf. With the constants above, 1.262/2 = 0.631,
        ''' raised to −10 gives about 100, minus 0. A negative Vr/Aepf with a non-integer exponent
        ''' gives NaN, and an Aepf or Bepf of zero divides by zero.
        ''' </summary>
        Public Function CalculateEffStressFromVr(ByVal sngVR As Double) As Double

            ' (Baker, 2004)
            Return (((sngVR / Aepf) ^ (1.0 / Bepf)) - Zepf)

        End Function

        ''' <summary>
        ''' Writes outputs only when all four parameters are valid. Unlike SOIL_SD_WB, the limit is
        ''' always checked here, with no option to skip it.
        ''' </summary>
        Public Function Get_Parameters(ByRef a As Double, ByRef b As Double, ByRef z As Double,
                                       ByRef lim As Double) As Boolean

            If Not IsAepfValid() OrElse Not IsBepfValid() OrElse Not IsZepfValid() OrElse
                Not IsLim_epfValid() Then

                Return False
            End If

            a = Aepf
            b = Bepf
            z = Zepf
            lim = Lim_epf

            Return True

        End Function ' Get_Parameters

        Public Sub Accept(visitor As Visitor) Implements AcceptsVisitors.Accept
            ' Same visitor entry point as in SOIL_SD_WB, typed as SOIL_SD_EPF.
            visitor.Visit(Me)
        End Sub

    End Class

    ''' <summary>
    ''' Holds six constants, Anev to Nnev, with no formula in this class. Each is NaN until set, and
    ''' any non-NaN value is accepted.
    ''' </summary>
    <Serializable()>
    Public Class SOIL_SD_NEV
        Implements AcceptsVisitors

        Public Const DefaultAnev As Double = Double.NaN
        Public Const DefaultBnev As Double = Double.NaN
        Public Const DefaultCnev As Double = Double.NaN
        Public Const DefaultDnev As Double = Double.NaN
        Public Const DefaultMnev As Double = Double.NaN
        Public Const DefaultNnev As Double = Double.NaN

        Private _Anev As Double = Double.NaN
        Private _Bnev As Double = Double.NaN
        Private _Cnev As Double = Double.NaN
        Private _Dnev As Double = Double.NaN
        Private _Mnev As Double = Double.NaN
        Private _Nnev As Double = Double.NaN

        Public Property Anev() As Double
            Get
                Return _Anev

            End Get
            Set(ByVal value As Double)
                _Anev = value
                If Not IsAnevValid() Then
                    _Anev = Double.NaN
                End If
            End Set
        End Property

        Public Function IsAnevValid() As Boolean
            Return Not Double.IsNaN(_Anev)
        End Function


        Public Property Bnev() As Double
            Get
                Return _Bnev

            End Get
            Set(ByVal value As Double)
                _Bnev = value
                If Not IsBnevValid() Then
                    _Bnev = Double.NaN
                End If
            End Set
        End Property

        Public Function IsBnevValid() As Boolean
            Return Not Double.IsNaN(_Bnev)
        End Function


        Public Property Cnev() As Double
            Get
                Return _Cnev

            End Get
            Set(ByVal value As Double)
                _Cnev = value
                If Not IsCnevValid() Then
                    _Cnev = Double.NaN
                End If
            End Set
        End Property

        Public Function IsCnevValid() As Boolean
            Return Not Double.IsNaN(_Cnev)
        End Function


        Public Property Dnev() As Double
            Get
                Return _Dnev

            End Get
            Set(ByVal value As Double)
                _Dnev = value
                If Not IsDnevValid() Then
                    _Dnev = Double.NaN
                End If
            End Set
        End Property

        Public Function IsDnevValid() As Boolean
            Return Not Double.IsNaN(_Dnev)
        End Function


        Public Property Mnev() As Double
            Get
                Return _Mnev

            End Get
            Set(ByVal value As Double)
                _Mnev = value
                If Not IsMnevValid() Then
                    _Mnev = Double.NaN
                End If
            End Set
        End Property

        Public Function IsMnevValid() As Boolean
            Return Not Double.IsNaN(_Mnev)
        End Function


        Public Property Nnev() As Double
            Get
                Return _Nnev

            End Get
            Set(ByVal value As Double)
                _Nnev = value
                If Not IsNnevValid() Then
                    _Nnev = Double.NaN
                End If
            End Set
        End Property

        Public Function IsNnevValid() As Boolean
            Return Not Double.IsNaN(_Nnev)
        End Function

        ''' <summary>
        ''' Copies all six only when every one is non-NaN; otherwise it returns False and leaves the
        ''' outputs as they were.
        ''' </summary>
        Public Function Get_6Parameters(ByRef a As Double, ByRef b As Double, ByRef c As Double, ByRef d As Double,
                                        ByRef m As Double, ByRef n As Double) As Boolean

            If Not IsAnevValid() OrElse Not IsBnevValid() OrElse Not IsCnevValid() OrElse Not IsDnevValid() OrElse
               Not IsMnevValid() OrElse Not IsNnevValid() Then

                Return False
            End If

            a = Anev
            b = Bnev
            c = Cnev
            d = Dnev
            m = Mnev
            n = Nnev

            Return True

        End Function ' Get_6Parameters

        Public Sub Accept(visitor As Visitor) Implements AcceptsVisitors.Accept
            ' Same visitor entry point, typed as SOIL_SD_NEV.
            visitor.Visit(Me)
        End Sub

    End Class

    ''' <summary>
    ''' Holds two constants, Cs and Cm, kept between 1e-8 and 1e10, plus a swell index and a case
    ''' byte stored without checks. Both SOIL_SD_WB and SOIL_SD_EPF embed an instance.
    ''' </summary>
    <Serializable()>
    Public Class SOIL_SD_NEG
        Implements AcceptsVisitors

        Public Const DefaultCs As Double = 0.1
        Public Const DefaultCm As Double = 0.1

        Private _Cs As Double = 0.1
        Private _Cm As Double = 0.1

        Public modelCase As Byte = 0

        ''' <summary>
        ''' Plain Single with no range check, unlike Cs and Cm.
        ''' </summary>
        Private _SwellIndex As Single = 0.0F

        Public Property SwellIndex() As Single
            Get
                Return _SwellIndex
            End Get
            Set(ByVal value As Single)
                _SwellIndex = value
            End Set
        End Property

        Public Property Cs() As Double
            Get
                Return _Cs

            End Get
            Set(ByVal value As Double)
                _Cs = value
                ' Out-of-range or NaN input falls back to 0.1. For example, setting 0 or 2e10
                ' leaves Cs = 0.1, while the bounds 1e-8 and 1e10 are themselves kept.
                If Not IsCsValid() Then
                    _Cs = DefaultCs
                End If
            End Set
        End Property

        Public Function IsCsValid() As Boolean
            Return Not Double.IsNaN(_Cs) AndAlso _Cs <= 10000000000.0 AndAlso _Cs >= 0.00000001
        End Function


        Public Property Cm() As Double
            Get
                Return _Cm

            End Get
            Set(ByVal value As Double)
                _Cm = value
                ' Same range and same 0.1 fallback as Cs.
                If Not IsCmValid() Then
                    _Cm = DefaultCm
                End If
            End Set
        End Property

        Public Function IsCmValid() As Boolean
            Return Not Double.IsNaN(_Cm) AndAlso _Cm <= 10000000000.0 AndAlso _Cm >= 0.00000001
        End Function

        ''' <summary>
        ''' Both setters and both field initialisers keep Cs and Cm in range, so values set through
        ''' the properties pass here and are copied. The check still guards the outputs before they
        ''' are written.
        ''' </summary>
        Public Function Get_VRSParameters(ByRef dblCs As Double, ByRef dblCm As Double) As Boolean

            If Not IsCsValid() OrElse Not IsCmValid() Then
                Return False
            End If

            dblCs = Cs
            dblCm = Cm

            Return True

        End Function ' Get_VRSParameters

        Public Sub Accept(visitor As Visitor) Implements AcceptsVisitors.Accept
            visitor.Visit(Me)
        End Sub

    End Class

    ''' <summary>
    ''' Four constants, m1s, m2s, m1w and m2w, each NaN until set; only NaN is rejected.
    ''' </summary>
    <Serializable()>
    Public Class SOIL_SD_SC
        Implements AcceptsVisitors

        Public Const Defaultm1s As Double = Double.NaN
        Public Const Defaultm2s As Double = Double.NaN
        Public Const Defaultm1w As Double = Double.NaN
        Public Const Defaultm2w As Double = Double.NaN

        Private _m1s As Double = Double.NaN
        Private _m2s As Double = Double.NaN
        Private _m1w As Double = Double.NaN
        Private _m2w As Double = Double.NaN

        Public Property m1s() As Double
            Get
                Return _m1s

            End Get
            Set(ByVal value As Double)
                _m1s = value
                If Not Ism1sValid() Then
                    _m1s = Double.NaN
                End If
            End Set
        End Property

        Public Function Ism1sValid() As Boolean
            Return Not Double.IsNaN(_m1s)
        End Function


        Public Property m2s() As Double
            Get
                Return _m2s

            End Get
            Set(ByVal value As Double)
                _m2s = value
                If Not Ism2sValid() Then
                    _m2s = Double.NaN
                End If
            End Set
        End Property

        Public Function Ism2sValid() As Boolean
            Return Not Double.IsNaN(_m2s)
        End Function


        Public Property m1w() As Double
            Get
                Return _m1w

            End Get
            Set(ByVal value As Double)
                _m1w = value
                If Not Ism1wValid() Then
                    _m1w = Double.NaN
                End If
            End Set
        End Property

        Public Function Ism1wValid() As Boolean
            Return Not Double.IsNaN(_m1w)
        End Function


        Public Property m2w() As Double
            Get
                Return _m2w

            End Get
            Set(ByVal value As Double)
                _m2w = value
                If Not Ism2wValid() Then
                    _m2w = Double.NaN
                End If
            End Set
        End Property

        Public Function Ism2wValid() As Boolean
            Return Not Double.IsNaN(_m2w)
        End Function

        Public Function Get_Parameters(ByRef dblm1s As Double, ByRef dblm2s As Double, ByRef dblm1w As Double, ByRef dblm2w As Double,
                                       ByRef m As Double, ByRef n As Double) As Boolean

            ' Outputs are written only when all four constants are set; otherwise the method
            ' returns False with nothing written.
            If Not Ism1sValid() OrElse Not Ism2sValid() OrElse Not Ism1wValid() OrElse Not Ism2wValid() Then
                Return False
            End If

            dblm1s = m1s
            dblm2s = m2s

            dblm1w = m1w
            dblm2w = m2w

            Return True

        End Function ' Get_Parameters

        Public Sub Accept(visitor As Visitor) Implements AcceptsVisitors.Accept
            visitor.Visit(Me)
        End Sub

    End Class

    ''' <summary>
    ''' Public Single fields with defaults, read and written directly with no validation.
    ''' </summary>
    <Serializable()>
    Public Class SOIL_SD_VM
        Implements AcceptsVisitors

        Public sngYieldStrength As Single = 10.0F
        Public sngHardenCoeff As Single = 0.0F

        Public Sub Accept(visitor As Visitor) Implements AcceptsVisitors.Accept
            visitor.Visit(Me)
        End Sub

    End Class

    <Serializable()>
    Public Class SOIL_SD_MC
        Implements AcceptsVisitors

        ''' <summary>
        ''' Public flag defaulting to True, stored with no other logic in this class.
        ''' </summary>
        Public blnApplyTensionCutoff As Boolean = True

        Public Sub Accept(visitor As Visitor) Implements AcceptsVisitors.Accept
            visitor.Visit(Me)
        End Sub

    End Class

    <Serializable()>
    Public Class SOIL_SD_DP
        Implements AcceptsVisitors

        ''' <summary>
        ''' Public flag and two Single values with defaults, none of them checked.
        ''' </summary>
        Public blnUseMC As Boolean = True
        Public sngA As Single = 10.0F
        Public sngB As Single = 0.2F

        Public Sub Accept(visitor As Visitor) Implements AcceptsVisitors.Accept
            visitor.Visit(Me)
        End Sub

    End Class

    ''' <summary>
    ''' Public Single parameters with defaults and no validation; blnModifiedCamclay defaults to
    ''' False.
    ''' </summary>
    <Serializable()>
    Public Class SOIL_SD_CAM
        Implements AcceptsVisitors

        Public blnModifiedCamclay As Boolean = False
        Public Lamda As Single = 0.15F
        Public Kappa As Single = 0.02F
        Public M As Single = 1.25F
        Public N As Single = 1.7F
        Public OCR As Single = 1.0F
        Public p0 As Single = 100.0F

        Public Sub Accept(visitor As Visitor) Implements AcceptsVisitors.Accept
            visitor.Visit(Me)
        End Sub

    End Class ' CLASS SOIL_SD_CAM

    <Serializable()>
    Public Class SOIL_SD_HB
        Implements AcceptsVisitors

        Public parameters As SYMENIA.SVSFEModels.EvneRa.Common.MaterialStrength.Hoek_Brown_Gen

        ''' <summary>
        ''' Assigns starting values to UCS, mb, s and a of parameters when the object is created.
        ''' Later changes go straight to the field without checks.
        ''' </summary>
        Public Sub New()
            parameters.UCS = 100000.0
            parameters.mb = 1.0
            parameters.s = 0.001
            parameters.a = 0.5
        End Sub

        Public Sub Accept(visitor As Visitor) Implements AcceptsVisitors.Accept
            visitor.Visit(Me)
        End Sub

    End Class

    ''' <summary>
    ''' Compression parameters Aco, Nco, Mco and Hrco, with fit status, error and source. Unlike the
    ''' other classes, rejected values fall back to Double.MinValue or, for Hrco, to DEFAULT_HRCO
    ''' rather than to NaN.
    ''' </summary>
    <Serializable()>
    Public Class SOIL_SD_FD
        Implements AcceptsVisitors

        ' Practical default values on the safe (conservative) side should help prevent crash

        Public Const DEFAULT_HRCO As Double = 1000.0
        ''' <summary>
        ''' Equals DEFAULT_HRCO multiplied by the same 20.885000228881836 that turns DefaultLim_wb
        ''' into DefaultLim_wb_IMPERIAL.
        ''' </summary>
        Public Const DEFAULT_HRCO_IMPERIAL As Double = 20885.000228881836

        'model parameters
        Private _aco As Double = Double.NaN 'Coefficient
        Private _nco As Double = Double.NaN 'Exponent
        Private _mco As Double = Double.NaN 'Exponent
        Private _hrco As Double = Double.NaN 'Hyperbolic reference compression

        Private _Compression_Fit As Boolean = False
        Private _Compression_Error As Double = Double.NaN
        Private _Compression_source As Compression.COMPRESSION_ESTIMATION = Compression.COMPRESSION_ESTIMATION.EXPERIMENTAL

        Public Property Aco() As Double
            Get

                Return _aco

            End Get
            Set(ByVal value As Double)

                _aco = value
                ' NaN and negative infinity become Double.MinValue. Because IsAcoValid demands a
                ' value strictly above Double.MinValue, that fallback still reads as invalid, as
                ' does a direct assignment of Double.MinValue.
                If Not IsAcoValid() Then
                    _aco = Double.MinValue
                End If
            End Set

        End Property

        Public Function IsAcoValid() As Boolean
            Return Not Double.IsNaN(_aco) AndAlso _aco > Double.MinValue
        End Function


        Public Property Nco() As Double
            Get

                Return _nco

            End Get
            Set(ByVal value As Double)

                _nco = value
                If Not IsNcoValid() Then
                    _nco = Double.MinValue
                End If
            End Set


        End Property

        ''' <summary>
        ''' Uses ≥, so a stored Double.MinValue counts as valid here, unlike Aco; only NaN and
        ''' negative infinity fail.
        ''' </summary>
        Public Function IsNcoValid() As Boolean
            Return Not Double.IsNaN(_nco) AndAlso _nco >= Double.MinValue
        End Function

        Public Property Mco() As Double
            Get

                Return _mco

            End Get
            Set(ByVal value As Double)

                _mco = value
                If Not IsMcoValid() Then
                    _mco = Double.MinValue
                End If
            End Set


        End Property

        ''' <summary>
        ''' Same ≥ test and Double.MinValue fallback as Nco.
        ''' </summary>
        Public Function IsMcoValid() As Boolean
            Return Not Double.IsNaN(_mco) AndAlso _mco >= Double.MinValue
        End Function


        Public Property Hrco() As Double
            Get

                Return _hrco

            End Get
            Set(ByVal value As Double)

                _hrco = value
                If Not IsHrcoValid() Then
                    ' NaN or negative infinity becomes DEFAULT_HRCO (1000), which passes. _hrco
                    ' itself still starts as NaN until the setter runs.
                    _hrco = DEFAULT_HRCO
                End If
            End Set

        End Property

        Public Function IsHrcoValid() As Boolean
            Return Not Double.IsNaN(_hrco) AndAlso _hrco >= Double.MinValue
        End Function

        Public Property Compression_Error() As Double
            Get
                Return _Compression_Error
            End Get

            Set(ByVal value As Double)
                _Compression_Error = value
                ' Same rule as Weibull_Error: NaN and negative infinity become Double.MinValue,
                ' which then passes the check.
                If Not Me.IsCompression_ErrorValid() Then
                    _Compression_Error = Double.MinValue
                End If
            End Set
        End Property

        Public Function IsCompression_ErrorValid() As Boolean

            Return Not (Double.IsNaN(_Compression_Error)) AndAlso _Compression_Error >= Double.MinValue

        End Function

        Public Property Compression_Fit() As Boolean
            Get

                Return _Compression_Fit

            End Get
            Set(ByVal value As Boolean)

                _Compression_Fit = value

            End Set

        End Property

        Public Property Compression_Source As Compression.COMPRESSION_ESTIMATION
            Get
                Return _Compression_source
            End Get

            Set(ByVal value As Compression.COMPRESSION_ESTIMATION)
                _Compression_source = value
            End Set

        End Property

        Public Sub Accept(visitor As Visitor) Implements AcceptsVisitors.Accept
            ' Same visitor entry point, typed as SOIL_SD_FD.
            visitor.Visit(Me)
        End Sub

    End Class ' CLASS SOIL_SD_FD

End Namespace
