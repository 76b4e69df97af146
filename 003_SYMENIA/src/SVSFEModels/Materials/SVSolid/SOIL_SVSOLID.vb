' Holds the editable, serializable parameter sets for soil materials: general solid settings,
' anisotropic settings, an empty linear-elastic set and hyperbolic settings. Almost every
' validated property follows one pattern. The setter stores the value, runs the matching public
' Is...Valid check against the stored field, and falls back to the class's public default constant
' if the check fails. Each class passes itself to a visitor through Accept, so code that walks a
' material calls Accept and gets the Visit overload for that concrete type. The shared
' ChangeDataType helper runs after a material's model theory changes. It carries related curve
' parameters across and tells the user which ones still need entry.
Imports Newtonsoft.Json
Imports System.Xml.Serialization

Namespace SVSFEModels.Materials.SVSolid
    ''' <summary>
    ''' General solid parameters for one soil material. These are stiffness, Poisson ratio,
    ''' horizontal body loads, pore-water-pressure option, the A and B parameters with their option
    ''' and function references, Ko, dilation angle and two flags. Validated setters never leave a
    ''' NaN or out-of-range value in the backing field; they substitute the defaults declared below.
    ''' </summary>
    <Serializable()>
    Public Class SOIL_SVSOLID
        Implements AcceptsVisitors

        ''' <summary>
        ''' These defaults are both the initial field values and the fallback values used by the
        ''' setters. Each default passes its own validity check: 0.3 lies in [0, 0.499], and 1.0 for
        ''' Ko is above zero.
        ''' </summary>
        Public Const DefaultPoissonRatio As Double = 0.3
        Public Const DefaultE As Double = 50000.0
        Public Const DefaultEImperial As Double = 1.04425E+06
        Public Const DefaultBodyLoad As Double = 0.0
        Public Const DefaultPWPCalculation As PWP_OPTION = PWP_OPTION.DRAINED
        Public Const Default_A_Option As A_B_OPTION = A_B_OPTION.CONSTANT
        Public Const Default_B_Option As A_B_OPTION = A_B_OPTION.CONSTANT
        Public Const Default_A_Constant As Double = 0.33
        Public Const Default_AFunctionID As String = ""
        Public Const Default_B_Constant As Double = 1.0
        Public Const Default_BFunctionID As String = ""
        Public Const DefaultKo As Double = 1.0
        Public Const DefaultApplyVertBL As Boolean = False
        Public Const DefaultBasedOnVrData As Boolean = False
        Public Const DefaultDilationAngle As Double = 0.0

        Private _PoissonRatio As Double = SOIL_SVSOLID.DefaultPoissonRatio
        ''' <summary>
        ''' This field starts at NaN rather than DefaultE, so E reads NaN and IsEValid returns False
        ''' until something assigns E. Any assignment through the property, including NaN, leaves a
        ''' positive value.
        ''' </summary>
        Private _E As Double = Double.NaN
        Private _BodyLoadHorz1 As Double = SOIL_SVSOLID.DefaultBodyLoad
        Private _BodyLoadHorz2 As Double = SOIL_SVSOLID.DefaultBodyLoad

        Private _PWPCalculation As PWP_OPTION = SOIL_SVSOLID.DefaultPWPCalculation
        ''' <summary>
        ''' The number of names in PWP_OPTION is taken once per instance. IsPWPCalculationValid then
        ''' accepts only values from 0 to this count minus 1. That check matches the enum only while
        ''' its members are numbered consecutively from zero.
        ''' </summary>
        Private _numPWPCalculations As Integer = System.Enum.GetNames(GetType(PWP_OPTION)).Length
        Private _A_Option As A_B_OPTION = SOIL_SVSOLID.Default_A_Option
        Private _B_Option As A_B_OPTION = SOIL_SVSOLID.Default_B_Option
        ''' <summary>
        ''' This count is shared by the A and B option checks, because both properties use the same
        ''' A_B_OPTION enum.
        ''' </summary>
        Private _num_A_B_Options As Integer = System.Enum.GetNames(GetType(A_B_OPTION)).Length
        Private _A_Constant As Double = SOIL_SVSOLID.Default_A_Constant
        Private _AFunctionID As String = SOIL_SVSOLID.Default_AFunctionID
        Private _B_Constant As Double = SOIL_SVSOLID.Default_B_Constant
        Private _BFunctionID As String = SOIL_SVSOLID.Default_BFunctionID
        Private _Ko As Double = SOIL_SVSOLID.DefaultKo

        Private _ApplyVertBL As Boolean = SOIL_SVSOLID.DefaultApplyVertBL
        Private _BasedOnVrData As Boolean = SOIL_SVSOLID.DefaultBasedOnVrData


        Private _DilationAngle As Double = SOIL_SVSOLID.DefaultDilationAngle

        ''' <summary>
        ''' This field has no initializer, so the property returns Nothing until it is set, and its
        ''' setter applies no validation.
        ''' </summary>
        Private _thawCompressProp As ThawCompressProperties

        ''' <summary>
        ''' This is a public field rather than a property. It starts at 0.0 and accepts any value,
        ''' NaN included, with no check.
        ''' </summary>
        Public RuValue As Double

        Property ThawCompressProp As ThawCompressProperties
            Get
                Return _thawCompressProp
            End Get
            Set(value As ThawCompressProperties)
                _thawCompressProp = value
            End Set
        End Property

        Property PoissonRatio As Double
            Get
                Return _PoissonRatio
            End Get
            Set(value As Double)
                ' The value is stored before it is validated because IsPoissonRatioValid reads the
                ' field rather than a parameter. For example, assigning 0.5 fails the 0.499 upper
                ' bound and becomes 0.3. Assigning 0.25 is kept.
                _PoissonRatio = value
                If (Not Me.IsPoissonRatioValid) Then
                    _PoissonRatio = SOIL_SVSOLID.DefaultPoissonRatio
                End If
            End Set
        End Property

        Public Function IsPoissonRatioValid() As Boolean
            ' Both bounds are inclusive, so 0.0 and 0.499 are accepted. A NaN already fails both
            ' comparisons, so the final IsNaN test never changes the result.
            Return ((_PoissonRatio >= 0.0) AndAlso (_PoissonRatio <= 0.499) AndAlso (Not Double.IsNaN(_PoissonRatio)))
        End Function


        Property E As Double
            Get
                Return _E
            End Get
            Set(value As Double)
                ' A value that is zero, negative or NaN is replaced, so the field ends up
                ' positive. For example, assigning -10 stores 50000.0. The metric default is used
                ' whatever unit system is in force.
                _E = value
                If (Not Me.IsEValid) Then
                    _E = SOIL_SVSOLID.DefaultE
                End If
            End Set
        End Property

        Public Function IsEValid() As Boolean
            Return ((_E > 0.0) AndAlso (Not Double.IsNaN(_E)))
        End Function

        Property BodyLoadHorz1 As Double
            Get
                Return _BodyLoadHorz1
            End Get
            Set(value As Double)
                ' Only NaN is rejected here. Negative values, zero and infinities are stored as
                ' given, and NaN becomes 0.0.
                _BodyLoadHorz1 = value
                If (Not Me.IsBodyLoadHorz1Valid) Then
                    _BodyLoadHorz1 = SOIL_SVSOLID.DefaultBodyLoad
                End If
            End Set
        End Property

        Public Function IsBodyLoadHorz1Valid() As Boolean
            Return (Not Double.IsNaN(_BodyLoadHorz1))
        End Function

        Property BodyLoadHorz2 As Double
            Get
                Return _BodyLoadHorz2
            End Get
            Set(value As Double)
                ' This follows the same rule as BodyLoadHorz1: only NaN is replaced, and it is
                ' replaced with 0.0.
                _BodyLoadHorz2 = value
                If (Not Me.IsBodyLoadHorz2Valid) Then
                    _BodyLoadHorz2 = SOIL_SVSOLID.DefaultBodyLoad
                End If
            End Set
        End Property

        Public Function IsBodyLoadHorz2Valid() As Boolean
            Return (Not Double.IsNaN(_BodyLoadHorz2))
        End Function

        Property PWPCalculation As PWP_OPTION
            Get
                Return _PWPCalculation
            End Get
            Set(value As PWP_OPTION)
                ' An enum property can still receive an integer cast to PWP_OPTION. For example, a
                ' value equal to the number of enum names fails the range check and reverts to
                ' DRAINED.
                _PWPCalculation = value
                If (Not Me.IsPWPCalculationValid) Then
                    _PWPCalculation = SOIL_SVSOLID.DefaultPWPCalculation
                End If
            End Set
        End Property

        Public Function IsPWPCalculationValid() As Boolean
            ' The comparison works on the enum's underlying integer. With two enum names, only 0
            ' and 1 pass.
            Return ((_PWPCalculation >= 0) AndAlso (_PWPCalculation < _numPWPCalculations))
        End Function

        Property A_Option As A_B_OPTION
            Get
                Return _A_Option
            End Get
            Set(value As A_B_OPTION)
                ' Out-of-range option values revert to CONSTANT. The B option below uses the same
                ' rule and the same count.
                _A_Option = value
                If (Not Me.Is_A_OptionValid) Then
                    _A_Option = SOIL_SVSOLID.Default_A_Option
                End If
            End Set
        End Property

        Public Function Is_A_OptionValid() As Boolean
            Return ((_A_Option >= 0) AndAlso (_A_Option < _num_A_B_Options))
        End Function

        Property B_Option As A_B_OPTION
            Get
                Return _B_Option
            End Get
            Set(value As A_B_OPTION)
                _B_Option = value
                If (Not Me.Is_B_OptionValid) Then
                    _B_Option = SOIL_SVSOLID.Default_B_Option
                End If
            End Set
        End Property

        Public Function Is_B_OptionValid() As Boolean
            Return ((_B_Option >= 0) AndAlso (_B_Option < _num_A_B_Options))
        End Function

        Property A_Constant As Double
            Get
                Return _A_Constant
            End Get
            Set(value As Double)
                ' Only NaN is rejected. Zero is a storable value, and IsSkemptonParameterSet
                ' treats zero as "not set".
                _A_Constant = value
                If (Not Me.Is_A_ConstantValid) Then
                    _A_Constant = SOIL_SVSOLID.Default_A_Constant
                End If
            End Set
        End Property

        Public Function Is_A_ConstantValid() As Boolean
            Return (Not Double.IsNaN(_A_Constant))
        End Function

        Property AFunctionID As String
            Get
                Return _AFunctionID
            End Get
            Set(value As String)
                ' Is_AFunctionIDValid always returns True, so whatever string is assigned,
                ' including Nothing, is kept. The default branch is never reached. BFunctionID
                ' behaves the same way.
                _AFunctionID = value
                If (Not Me.Is_AFunctionIDValid) Then
                    _AFunctionID = SOIL_SVSOLID.Default_AFunctionID
                End If
            End Set
        End Property

        Public Function Is_AFunctionIDValid() As Boolean
            Return True
        End Function

        Property B_Constant As Double
            Get
                Return _B_Constant
            End Get
            Set(value As Double)
                _B_Constant = value
                If (Not Me.Is_B_ConstantValid) Then
                    _B_Constant = SOIL_SVSOLID.Default_B_Constant
                End If
            End Set
        End Property

        Public Function Is_B_ConstantValid() As Boolean
            Return (Not Double.IsNaN(_B_Constant))
        End Function

        Property BFunctionID As String
            Get
                Return _BFunctionID
            End Get
            Set(value As String)
                _BFunctionID = value
                If (Not Me.Is_BFunctionIDValid) Then
                    _BFunctionID = SOIL_SVSOLID.Default_BFunctionID
                End If
            End Set
        End Property

        Public Function Is_BFunctionIDValid() As Boolean
            Return True
        End Function
        ''' <summary>
        ''' This returns True only when three conditions all hold: the pore-water-pressure option is
        ''' UNDRAINED, A_Constant is nonzero, and B_Constant is nonzero. The choice of A_Option or
        ''' B_Option is not considered. With the defaults (A = 0.33, B = 1.0) and UNDRAINED, the
        ''' result is True. Under DRAINED, or with either constant set to 0, the result is False.
        ''' </summary>
        Public Function IsSkemptonParameterSet() As Boolean
            If Me.PWPCalculation = PWP_OPTION.UNDRAINED AndAlso Me.A_Constant <> 0.0 AndAlso Me.B_Constant <> 0.0 Then
                Return True
            Else
                Return False
            End If
        End Function

        Property Ko As Double
            Get
                Return _Ko
            End Get
            Set(value As Double)
                ' Ko must be strictly positive. For example, assigning 0 or a negative value
                ' stores 1.0.
                _Ko = value
                If (Not Me.IsKoValid) Then
                    _Ko = SOIL_SVSOLID.DefaultKo
                End If
            End Set
        End Property

        Public Function IsDilationAngleValid() As Boolean
            ' Any non-NaN angle is accepted, including negative values and values outside a usual
            ' degree range. NaN becomes 0.0.
            Return (Not Double.IsNaN(_DilationAngle))
        End Function

        Property DilationAngle As Double
            Get
                Return _DilationAngle
            End Get
            Set(value As Double)
                _DilationAngle = value
                If (Not Me.IsDilationAngleValid) Then
                    _DilationAngle = SOIL_SVSOLID.DefaultDilationAngle
                End If
            End Set
        End Property

        Public Function IsKoValid() As Boolean
            Return ((_Ko > 0.0) AndAlso (Not Double.IsNaN(_Ko)))
        End Function

        Property ApplyVertBL As Boolean
            Get
                Return _ApplyVertBL
            End Get
            Set(value As Boolean)
                ' This flag and BasedOnVrData are plain stores with no validity check and no
                ' fallback.
                _ApplyVertBL = value
            End Set
        End Property

        Property BasedOnVrData As Boolean
            Get
                Return _BasedOnVrData
            End Get
            Set(value As Boolean)
                _BasedOnVrData = value
            End Set
        End Property

        ''' <summary>
        ''' This runs after aMaterial.SoilModelType has already been switched to its new value, and
        ''' theOldMaterialType holds the previous theory. It copies equivalent curve parameters from
        ''' the old settings object to the new one where a counterpart exists. It also collects the
        ''' names of parameters that have no counterpart and shows them in one dialog. aMaterial's
        ''' settings objects are changed in place, and the parameter itself is never reassigned.
        ''' </summary>
        Public Shared Sub ChangeDataType(theOldMaterialType As MODEL_THEORY, ByRef aMaterial As OneSoil)

            ' This is an ordered list of parameter labels. Each label becomes one " - label" line
            ' of the dialog, in the order it was added.
            Dim Message As New ArrayList

            ' This is called before any branch reads or writes the settings objects below.
            aMaterial.Validate_soilSettings_SD

            Select Case aMaterial.SoilModelType
    
                ' For the elastic and plastic targets, Young's Modulus is flagged only when the
                ' old theory belongs to the group of curve-based or consolidation theories listed
                ' in the condition. Moving between theories outside that group flags nothing. For
                ' example, LINEAR_ELASTIC to MOHR_COULOMB produces no dialog.
                Case MODEL_THEORY.LINEAR_ELASTIC, MODEL_THEORY.ANISOTROPIC_LINEAR_ELASTIC
                    If theOldMaterialType = MODEL_THEORY.HYPERBOLIC OrElse theOldMaterialType = MODEL_THEORY.NON_LINEAR_ELASTIC OrElse theOldMaterialType = MODEL_THEORY.POWER_FUNCTION OrElse theOldMaterialType = MODEL_THEORY.LOG_FUNCTION OrElse theOldMaterialType = MODEL_THEORY.WEIBULLFUNCTION OrElse theOldMaterialType = MODEL_THEORY.EXTENDEDPOWERFUNCTION OrElse theOldMaterialType = MODEL_THEORY.NE_GITIRANA OrElse theOldMaterialType = MODEL_THEORY.NE_VU OrElse theOldMaterialType = MODEL_THEORY.SIMPLECONSOLIDATION Then
                        Message.Add("Young's Modulus")
                    End If

                    ' Only NON_LINEAR_ELASTIC as the previous theory flags the initial void ratio.
                    ' For example, switching from NON_LINEAR_ELASTIC to LINEAR_ELASTIC lists
                    ' "Young's Modulus" and then "Initial Void Ratio".
                    If theOldMaterialType = MODEL_THEORY.NON_LINEAR_ELASTIC Then Message.Add("Initial Void Ratio")

                ' Gitirana parameters are flagged whatever the old theory was. That includes
                ' switching from NON_LINEAR_ELASTIC to itself.
                Case MODEL_THEORY.NON_LINEAR_ELASTIC
                    Message.Add("Gitirana Equation Parameters - Parameters 2 Tab")
                Case MODEL_THEORY.HYPERBOLIC
                    ' The hyperbolic parameters are always flagged, but unlike the other targets
                    ' this branch never flags Young's Modulus.
                    Message.Add("Hyperbolic Equation Parameters - Parameters Tab")
                    If theOldMaterialType = MODEL_THEORY.NON_LINEAR_ELASTIC Then Message.Add("Initial Void Ratio")

                Case MODEL_THEORY.VON_MISES
                    aMaterial.SoilSettings_General.FrictionAngle = 0 'We may delete the old friction angle in the future. 
                    'Assuming von Mises does not need Young's modulus
                    If theOldMaterialType = MODEL_THEORY.HYPERBOLIC OrElse theOldMaterialType = MODEL_THEORY.NON_LINEAR_ELASTIC OrElse theOldMaterialType = MODEL_THEORY.POWER_FUNCTION OrElse theOldMaterialType = MODEL_THEORY.LOG_FUNCTION OrElse theOldMaterialType = MODEL_THEORY.WEIBULLFUNCTION OrElse theOldMaterialType = MODEL_THEORY.EXTENDEDPOWERFUNCTION OrElse theOldMaterialType = MODEL_THEORY.NE_GITIRANA OrElse theOldMaterialType = MODEL_THEORY.NE_VU OrElse theOldMaterialType = MODEL_THEORY.SIMPLECONSOLIDATION Then
                        Message.Add("Young's Modulus")
                    End If
                    If theOldMaterialType = MODEL_THEORY.NON_LINEAR_ELASTIC Then Message.Add("Initial Void Ratio")

                    ' The friction angle has already been zeroed for every old theory. The user is
                    ' told only when the old theory is HYPERBOLIC, MOHR_COULOMB or DRUCKER_PRAGER.
                    Select Case theOldMaterialType
                        Case MODEL_THEORY.HYPERBOLIC, MODEL_THEORY.MOHR_COULOMB, MODEL_THEORY.DRUCKER_PRAGER
                            Message.Add("Friction Angle set to 0 (automatic)")

                    End Select

                Case MODEL_THEORY.MOHR_COULOMB, MODEL_THEORY.DRUCKER_PRAGER
                    If theOldMaterialType = MODEL_THEORY.HYPERBOLIC OrElse theOldMaterialType = MODEL_THEORY.NON_LINEAR_ELASTIC OrElse theOldMaterialType = MODEL_THEORY.POWER_FUNCTION OrElse theOldMaterialType = MODEL_THEORY.LOG_FUNCTION OrElse theOldMaterialType = MODEL_THEORY.WEIBULLFUNCTION OrElse theOldMaterialType = MODEL_THEORY.EXTENDEDPOWERFUNCTION OrElse theOldMaterialType = MODEL_THEORY.NE_GITIRANA OrElse theOldMaterialType = MODEL_THEORY.NE_VU OrElse theOldMaterialType = MODEL_THEORY.SIMPLECONSOLIDATION Then
                        Message.Add("Young's Modulus")
                    End If
                    If theOldMaterialType = MODEL_THEORY.NON_LINEAR_ELASTIC Then Message.Add("Initial Void Ratio")

                Case MODEL_THEORY.POWER_FUNCTION
                    ' The EPF settings are created here when absent, because the
                    ' EXTENDEDPOWERFUNCTION branch below reads Aepf and Lim_epf from them.
                    If aMaterial.SoilSettings_SD_EPF Is Nothing Then aMaterial.SoilSettings_SD_EPF = New SOIL_SD_EPF()
                    If theOldMaterialType = MODEL_THEORY.NON_LINEAR_ELASTIC Then Message.Add("Initial Void Ratio")

                    ' Only the A coefficient and the limit carry over from the logarithmic
                    ' settings. B has no counterpart there, so it is listed for entry.
                    If theOldMaterialType = MODEL_THEORY.LOG_FUNCTION Then 'from logarithmic values
                        aMaterial.SoilSettings_SD_Power_Function.Ap = aMaterial.SoilSettings_SD_Logarithmic_Function.Alog
                        Message.Add("B")
                        aMaterial.SoilSettings_SD_Power_Function.Lim_p = aMaterial.SoilSettings_SD_Logarithmic_Function.Lim_p
                    ElseIf theOldMaterialType = MODEL_THEORY.WEIBULLFUNCTION Then 'weibull function values
                        Message.Add("A")
                        Message.Add("B")
                        aMaterial.SoilSettings_SD_Power_Function.Lim_p = aMaterial.SoilSettings_SD_WB.Lim_wb
                    ElseIf theOldMaterialType = MODEL_THEORY.EXTENDEDPOWERFUNCTION Then 'from extended power function
                        aMaterial.SoilSettings_SD_Power_Function.Ap = aMaterial.SoilSettings_SD_EPF.Aepf
                        aMaterial.SoilSettings_SD_Power_Function.Bp = aMaterial.SoilSettings_SD_EPF.Bepf
                        aMaterial.SoilSettings_SD_Power_Function.Lim_p = aMaterial.SoilSettings_SD_EPF.Lim_epf
                    End If

                Case MODEL_THEORY.LOG_FUNCTION
                    If theOldMaterialType = MODEL_THEORY.NON_LINEAR_ELASTIC Then Message.Add("Initial Void Ratio")

                    ' This mirrors the power-function case: A and the limit are copied, and B is
                    ' listed.
                    If theOldMaterialType = MODEL_THEORY.POWER_FUNCTION Then 'from power function
                        aMaterial.SoilSettings_SD_Logarithmic_Function.Alog = aMaterial.SoilSettings_SD_Power_Function.Ap
                        Message.Add("B")
                        aMaterial.SoilSettings_SD_Logarithmic_Function.Lim_p = aMaterial.SoilSettings_SD_Power_Function.Lim_p
                    ElseIf theOldMaterialType = MODEL_THEORY.WEIBULLFUNCTION Then 'from weibull function
                        Message.Add("A")
                        Message.Add("B")
                        aMaterial.SoilSettings_SD_Logarithmic_Function.Lim_p = aMaterial.SoilSettings_SD_WB.Lim_wb
                    ElseIf theOldMaterialType = MODEL_THEORY.EXTENDEDPOWERFUNCTION Then 'from extended power function
                        aMaterial.SoilSettings_SD_Logarithmic_Function.Alog = aMaterial.SoilSettings_SD_EPF.Aepf
                        Message.Add("B")
                        aMaterial.SoilSettings_SD_Logarithmic_Function.Lim_p = aMaterial.SoilSettings_SD_EPF.Lim_epf
                    End If

                Case MODEL_THEORY.WEIBULLFUNCTION
                    If theOldMaterialType = MODEL_THEORY.NON_LINEAR_ELASTIC Then Message.Add("Initial Void Ratio")

                    ' Whatever the old curve was, only the limit is carried into Weibull settings.
                    ' A, B, E and F are always listed, in that order.
                    If theOldMaterialType = MODEL_THEORY.POWER_FUNCTION Then 'from power function
                        Message.Add("A")
                        Message.Add("B")
                        aMaterial.SoilSettings_SD_WB.Lim_wb = aMaterial.SoilSettings_SD_Power_Function.Lim_p
                        Message.Add("E")
                        Message.Add("F")
                    ElseIf theOldMaterialType = MODEL_THEORY.LOG_FUNCTION Then 'from logarithmic function
                        Message.Add("A")
                        Message.Add("B")
                        aMaterial.SoilSettings_SD_WB.Lim_wb = aMaterial.SoilSettings_SD_Logarithmic_Function.Lim_p
                        Message.Add("E")
                        Message.Add("F")

                    ElseIf theOldMaterialType = MODEL_THEORY.EXTENDEDPOWERFUNCTION Then 'from extended power function
                        Message.Add("A")
                        Message.Add("B")
                        aMaterial.SoilSettings_SD_WB.Lim_wb = aMaterial.SoilSettings_SD_EPF.Lim_epf
                        Message.Add("E")
                        Message.Add("F")
                    End If

                Case MODEL_THEORY.EXTENDEDPOWERFUNCTION
                    If theOldMaterialType = MODEL_THEORY.NON_LINEAR_ELASTIC Then Message.Add("Initial Void Ratio")

                    ' From the power function, A, B and the limit all map directly, and only Z is
                    ' new. From the logarithmic function, B and Z are listed. From Weibull, A, B
                    ' and Z are listed.
                    If theOldMaterialType = MODEL_THEORY.POWER_FUNCTION Then 'from power function
                        aMaterial.SoilSettings_SD_EPF.Aepf = aMaterial.SoilSettings_SD_Power_Function.Ap
                        aMaterial.SoilSettings_SD_EPF.Bepf = aMaterial.SoilSettings_SD_Power_Function.Bp
                        aMaterial.SoilSettings_SD_EPF.Lim_epf = aMaterial.SoilSettings_SD_Power_Function.Lim_p
                        Message.Add("Z")
                    ElseIf theOldMaterialType = MODEL_THEORY.LOG_FUNCTION Then 'from logarithmic values
                        aMaterial.SoilSettings_SD_EPF.Aepf = aMaterial.SoilSettings_SD_Logarithmic_Function.Alog
                        Message.Add("B")
                        aMaterial.SoilSettings_SD_EPF.Lim_epf = aMaterial.SoilSettings_SD_Logarithmic_Function.Lim_p
                        Message.Add("Z")
                    ElseIf theOldMaterialType = MODEL_THEORY.WEIBULLFUNCTION Then 'weibull function values
                        Message.Add("A")
                        Message.Add("B")
                        aMaterial.SoilSettings_SD_EPF.Lim_epf = aMaterial.SoilSettings_SD_WB.Lim_wb
                        Message.Add("Z")
                    End If

                ' These targets list fixed labels and copy nothing, whatever the old theory.
                Case MODEL_THEORY.NE_GITIRANA
                    Message.Add("Volume Change Index with respect to Net Mean Stress")
                    Message.Add("Volume Change Index with respect to Matric Suction")

                Case MODEL_THEORY.NE_VU
                    Message.Add("6 fitting parameters")

                Case MODEL_THEORY.SIMPLECONSOLIDATION
                    Message.Add("all")

                ' These theories have no branch work, so Message stays empty and no dialog is
                ' shown.
                Case MODEL_THEORY.NONFROST_SVSOLID, MODEL_THEORY.FROST_SALINE

            End Select

            ' The dialog appears only when at least one label was collected. For example,
            ' switching from LOG_FUNCTION to POWER_FUNCTION gives the heading followed by a new
            ' line and " - B".
            If Message.Count > 0 Then
                Dim Msg As String = "The following parameters require entry before the new material type will be valid:"
                For i As Integer = 0 To Message.Count - 1
                    Msg = Msg & Environment.NewLine & " - " & CStr(Message(i))
                Next

                ' The whole assembled text, labels included, is passed to Translate as a single
                ' string. The title is translated from its own key.
                MessageBox.Show(GlobalSettings.Language.Translate(Msg), GlobalSettings.Language.Translate("ChangeMaterialType"), MessageBoxButtons.OK, MessageBoxIcon.Information)

            End If

        End Sub

        ''' <summary>
        ''' This gives double dispatch: the visitor's Visit overload for SOIL_SVSOLID is chosen
        ''' because Me has this static type.
        ''' </summary>
        Public Sub Accept(ByVal visitor As Visitor) Implements AcceptsVisitors.Accept
            visitor.Visit(Me)
        End Sub


    End Class
    ''' <summary>
    ''' Anisotropy settings, holding a parameter and an angle, which use the same store, check and
    ''' fall back pattern.
    ''' </summary>
    <Serializable()>
    Public Class SOIL_SD_ALE
        Implements AcceptsVisitors

        Public Const DefaultAnisotropyParameter As Double = 1.0
        Public Const DefaultAnisotropyAngle As Double = 0.0

        Private _AnisotropyParameter As Double = SOIL_SD_ALE.DefaultAnisotropyParameter
        Private _AnisotropyAngle As Double = SOIL_SD_ALE.DefaultAnisotropyAngle

        Property AnisotropyParameter As Double
            Get
                Return _AnisotropyParameter
            End Get
            Set(value As Double)
                ' Only NaN is rejected. Zero, negative and infinite values are kept, and NaN
                ' becomes 1.0.
                _AnisotropyParameter = value
                If (Not Me.IsAnisotropyParameterValid) Then
                    _AnisotropyParameter = SOIL_SD_ALE.DefaultAnisotropyParameter
                End If
            End Set
        End Property

        Public Function IsAnisotropyParameterValid() As Boolean
            Return (Not Double.IsNaN(_AnisotropyParameter))
        End Function

        Property AnisotropyAngle As Double
            Get
                Return _AnisotropyAngle
            End Get
            Set(value As Double)
                ' The angle is kept as given, with no range limit. Only NaN reverts to 0.0.
                _AnisotropyAngle = value
                If (Not Me.IsAnisotropyAngleValid) Then
                    _AnisotropyAngle = SOIL_SD_ALE.DefaultAnisotropyAngle
                End If
            End Set
        End Property

        Public Function IsAnisotropyAngleValid() As Boolean
            Return (Not Double.IsNaN(_AnisotropyAngle))
        End Function

        Public Sub Accept(ByVal visitor As Visitor) Implements AcceptsVisitors.Accept
            visitor.Visit(Me)
        End Sub
    End Class
    ''' <summary>
    ''' This class carries no parameters. It exists so that visitors can be dispatched on it like
    ''' the other settings classes.
    ''' </summary>
    <Serializable()>
    Public Class SOIL_SD_LE
        Implements AcceptsVisitors

        Public Sub Accept(ByVal visitor As Visitor) Implements AcceptsVisitors.Accept
            visitor.Visit(Me)
        End Sub
    End Class
    ''' <summary>
    ''' Hyperbolic model parameters. Each Double property is hidden from XmlSerializer and mirrored
    ''' by a String or nullable property that is written under the original element name. Both views
    ''' share one backing field, so either can be used at run time.
    ''' </summary>
    <Serializable()>
    Public Class SOIL_SD_H
        Implements AcceptsVisitors

        Public Const DefaultFailureRatio As Double = 0.9
        Public Const DefaultInitialElasticModulus As Double = 800.0
        Public Const DefaultExponent As Double = 0.7
        Public Const DefaultMetricAtmPressure As Double = 101.15
        Public Const DefaultImperialAtmPressure As Double = 2116.2


        Private _Failure_Ratio As Double = SOIL_SD_H.DefaultFailureRatio
        Private _InitialElasticModulus As Double = SOIL_SD_H.DefaultInitialElasticModulus
        Private _Exponent As Double = SOIL_SD_H.DefaultExponent
        ''' <summary>
        ''' No initializer is set, so the value stays Nothing until it is assigned. The
        ''' atmospheric-pressure constants above are not applied to this field in this class.
        ''' </summary>
        Private _Atm_Pressure As Nullable(Of Double)

        <XmlIgnore>
        Property Failure_Ratio As Double
            Get
                Return _Failure_Ratio
            End Get
            Set(value As Double)
                _Failure_Ratio = value
                If (Not Me.IsFailure_RatioValid) Then
                    _Failure_Ratio = SOIL_SD_H.DefaultFailureRatio
                End If
            End Set
        End Property

        ''' <summary>
        ''' This property is what XmlSerializer reads and writes for the failure ratio. An empty
        ''' element restores 0.9. Any other text goes through Visual Basic's implicit
        ''' String-to-Double conversion, which throws for non-numeric text before the validity check
        ''' runs.
        ''' </summary>
        <XmlElement("Failure_Ratio")>
        Public Property Failure_RatioFromSVM As String
            Get
                Return _Failure_Ratio.ToString
            End Get
            Set(value As String)
                If value = "" Then
                    _Failure_Ratio = SOIL_SD_H.DefaultFailureRatio
                Else
                    _Failure_Ratio = value

                End If
                ' This check runs after both branches, so a parsed value of 0 or less also
                ' reverts. For example, "-0.2" gives 0.9.
                If (Not Me.IsFailure_RatioValid) Then
                    _Failure_Ratio = SOIL_SD_H.DefaultFailureRatio
                End If
            End Set
        End Property
        Public Function IsFailure_RatioValid() As Boolean
            ' The lower bound excludes zero, and there is no upper bound, so 1.5 is accepted.
            Return ((_Failure_Ratio > 0.0) AndAlso (Not Double.IsNaN(_Failure_Ratio)))
        End Function

        <XmlIgnore>
        Property InitialElasticModulus As Double
            Get
                Return _InitialElasticModulus
            End Get
            Set(value As Double)
                _InitialElasticModulus = value
                If (Not Me.IsInitialElasticModulusValid) Then
                    _InitialElasticModulus = SOIL_SD_H.DefaultInitialElasticModulus
                End If
            End Set
        End Property

        <XmlElement("InitialElasticModulus")>
        Public Property InitialElasticModulusFromSVM As String
            Get
                Return _InitialElasticModulus.ToString
            End Get
            Set(value As String)
                ' This follows the same rule as the failure ratio: an empty element means 800.0. A
                ' parsed value of zero or less also reverts to 800.0.
                If value = "" Then
                    _InitialElasticModulus = SOIL_SD_H.DefaultInitialElasticModulus
                Else
                    _InitialElasticModulus = value

                End If
                If (Not Me.IsInitialElasticModulusValid) Then
                    _InitialElasticModulus = SOIL_SD_H.DefaultInitialElasticModulus
                End If
            End Set
        End Property

        Public Function IsInitialElasticModulusValid() As Boolean
            Return ((_InitialElasticModulus > 0.0) AndAlso (Not Double.IsNaN(_InitialElasticModulus)))
        End Function

        <XmlIgnore>
        Property Exponent As Double
            Get
                Return _Exponent
            End Get
            Set(value As Double)
                _Exponent = value
                If (Not Me.IsExponentValid) Then
                    _Exponent = SOIL_SD_H.DefaultExponent
                End If
            End Set
        End Property

        <XmlElement("Exponent")>
        Public Property ExponentFromSVM As String
            Get
                Return _Exponent.ToString
            End Get
            Set(value As String)
                ' An empty element restores 0.7. Unlike the other two parameters, an exponent of
                ' exactly 0 is kept, because its check uses >= 0.
                If value = "" Then
                    _Exponent = SOIL_SD_H.DefaultExponent
                Else
                    _Exponent = value

                End If
                If (Not Me.IsExponentValid) Then
                    _Exponent = SOIL_SD_H.DefaultExponent
                End If
            End Set
        End Property
        Public Function IsExponentValid() As Boolean
            Return ((_Exponent >= 0.0) AndAlso (Not Double.IsNaN(_Exponent)))
        End Function

        <XmlIgnore>
        Public Property Atm_Pressure As Nullable(Of Double)
            Get
                Return _Atm_Pressure
            End Get
            Set(value As Nullable(Of Double))
                _Atm_Pressure = value
            End Set
        End Property

        ''' <summary>
        ''' This is the serialized view of the same field. It is nullable rather than a string, so a
        ''' missing value and an empty element need no default handling. No range check is applied
        ''' in either direction.
        ''' </summary>
        <XmlElement("Atm_Pressure")>
        Public Property Atm_PressureFromSVM As Nullable(Of Double)
            Get
                Return _Atm_Pressure
            End Get
            Set(value As Nullable(Of Double))
                _Atm_Pressure = value
            End Set
        End Property

        ''' <summary>
        ''' Visitors receive the hyperbolic settings object itself through its own Visit overload.
        ''' </summary>
        Public Sub Accept(ByVal visitor As Visitor) Implements AcceptsVisitors.Accept
            visitor.Visit(Me)
        End Sub
    End Class
End Namespace
