' Holds a material's gas diffusion settings and turns them into an effective diffusion coefficient
' from porosity n and volumetric water content vwc. GasDiffusionProperties selects one of four
' methods: a constant, a numeric expression string, the Millington 1961 form, or the Aachib 2004
' form. The Aachib form is handed to a GasDiffusion_Aach04 instance, which is created on first
' access and picks its tortuosity exponents from stored values, a cubic fit or numeric strings.
' Both classes read the air and water diffusion coefficients and the Henry coefficient from the
' global chemistry settings. Validate checks the inputs of the selected method, and ConvertUnit
' rescales the constant and the expression when units change.
Namespace SVSFEModels.Materials.SVFluid
''' <summary>
''' Gas diffusion settings of a material
''' </summary>
''' <remarks></remarks>
<Serializable()>
Public Class GasDiffusionProperties

    ''' <summary>
    ''' Defaults to the Aachib 2004 method, whose object defaults to the fitted exponents. A new
    ''' instance therefore needs no per-material diffusion input, apart from ReactionRateCoeff when
    ''' decay is enabled.
    ''' </summary>
    Private _diffCoefMethod As GAS_DE_METHOD = GAS_DE_METHOD.MMQ_Aachib04
    ''' <summary>
    ''' Methods for calculating gas diffusion coefficients
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks> 
    Property GasDeMethod As GAS_DE_METHOD
        Get
            Return _diffCoefMethod
        End Get
        Set(value As GAS_DE_METHOD)
            _diffCoefMethod = value
        End Set
    End Property

    ''' <summary>
    ''' The gas diffusion coefficent is a constant number
    ''' </summary>
    ''' <remarks></remarks>
    Public Property DeConstant As Double?

    ''' <summary>
    ''' Used only when GasDeMethod is Expression. Validate checks it with ValidateExpression, while
    ''' CalcEffectiveDiffusionCoeff uses it only when ValidateNonNegativeNumber accepts it.
    ''' </summary>
    Public Property DeExpr As String

    ''' <summary>
    ''' Gas diffusion defined by Aachib 2004
    ''' </summary>
    ''' <remarks></remarks>
    Private _gasDeAach04 As GasDiffusion_Aach04

    ''' <summary>
    ''' The getter creates a default instance whenever the field is Nothing, including after the
    ''' setter was given Nothing, so reading this property never yields Nothing.
    ''' </summary>
    Property GasDe_Aach04 As GasDiffusion_Aach04
        Get
            If _gasDeAach04 Is Nothing Then
                _gasDeAach04 = New GasDiffusion_Aach04
            End If
            Return _gasDeAach04
        End Get
        Set(value As GasDiffusion_Aach04)
            _gasDeAach04 = value
        End Set
    End Property

    ''' <summary>
    ''' The reaction rate methods
    ''' </summary>
    ''' <remarks></remarks>
    Private _reactionRateMethod As REACTION_RATE_METHOD = REACTION_RATE_METHOD.DECAY_HALF_LIFE
    ''' <summary>
    ''' The decay of the gas, and the parameter for controling the kinetic cheimcal process
    ''' </summary>
    ''' <remarks></remarks>
    Property ReactionRateMethod As REACTION_RATE_METHOD
        Get
            Return _reactionRateMethod
        End Get
        Set(value As REACTION_RATE_METHOD)
            _reactionRateMethod = value
        End Set
    End Property

    ''' <summary>
    ''' The coefficient for defining the kinetic chemical process
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property ReactionRateCoeff As Double?

    ''' <summary>
    ''' Dispatches on GasDeMethod. Constant returns DeConstant, whose .Value throws
    ''' InvalidOperationException when it is unset. Expression returns a value only when DeExpr is a
    ''' non-negative number. Any method not listed throws NotSupportedException.
    ''' </summary>
    Public Function CalcEffectiveDiffusionCoeff(svDataSource As SYMENIAFrontEndModelSource, n As Double, vwc As Double) As Double?
        If GasDeMethod = GAS_DE_METHOD.Constant Then

            Return DeConstant.Value
        ElseIf GasDeMethod = GAS_DE_METHOD.Expression Then
            If SYMENIAUtilities.Validator.ValidateNonNegativeNumber(DeExpr) = True Then

                Return CDbl(DeExpr)
            End If
        ElseIf GasDeMethod = GAS_DE_METHOD.MQ_Millington61 Then
            ' Millington 1961 gives De = DeAir·(n − vwc)^(10/3)/n². For n = 0.4 and vwc = 0.1,
            ' 0.3^(10/3) ≈ 0.0181, and dividing by 0.16 gives ≈ 0.113·DeAir. With n = 0, Double
            ' arithmetic yields a non-finite result instead of an exception.
            Return 1 / (n ^ 2) * (n - vwc) ^ (10 / 3) * svDataSource.GlobalModelSettings.ChemModelSettings.GasDiffusion.GasDeAir.Value
        ElseIf GasDeMethod = GAS_DE_METHOD.MMQ_Aachib04 Then
            Return Me.GasDe_Aach04.CalculateEffectiveDiffCoeff(svDataSource, n, vwc)
        Else
            Throw New System.NotSupportedException("Not support for the gas diffusion method: " & CStr(CInt(GasDeMethod)))
        End If
        ' Reached only from the Expression branch when DeExpr is not a non-negative number, so the
        ' caller gets a Double? with no value.
        Return Nothing
    End Function
    ''' <summary>
    ''' Get the gas diffusion coefficients, where 
    ''' "constant defines", "MQ (Millington1961)" and "MMQ (Aachib2004)"
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function GetGasDiffCoefMethod() As SYMENIAUtilities.SVOptions(Of GAS_DE_METHOD)

        ' GetGasDiffusionCurrentMethodDesc searches this list, so a method left out here has no
        ' description.
        Return New SYMENIAUtilities.SVOptions(Of GAS_DE_METHOD) From {
            {GAS_DE_METHOD.Constant, "Constant"},
            {GAS_DE_METHOD.Expression, "Expression"},
            {GAS_DE_METHOD.MQ_Millington61, "MQ(Millington1961)"},
            {GAS_DE_METHOD.MMQ_Aachib04, "MMQ(Aachib2004)"}
        }
    End Function

    Public Shared Function GetRactionRateMethod() As SYMENIAUtilities.SVOptions(Of REACTION_RATE_METHOD)

        ' Only the half-life decay option is offered, which matches the default of
        ' ReactionRateMethod.
        Return New SYMENIAUtilities.SVOptions(Of REACTION_RATE_METHOD) From {
            {REACTION_RATE_METHOD.DECAY_HALF_LIFE, "HalfTimeLife"}
            }

    End Function

    Public Shared Function GetTortuosityMethod() As SYMENIAUtilities.SVOptions(Of TORTUOSITY_METHOD)

        Return New SYMENIAUtilities.SVOptions(Of TORTUOSITY_METHOD) From {
            {TORTUOSITY_METHOD.Constant, "Constant"},
            {TORTUOSITY_METHOD.Expression, "Expression"},
            {TORTUOSITY_METHOD.Data_Fitting, "GasDePaPwAachib04"}
        }
    End Function

    ''' <summary>
    ''' Does nothing when both the unit system and the time unit are unchanged. DeConstant is
    ''' converted whenever it has a value, regardless of the selected method, and a numeric DeExpr
    ''' is converted as a number and stored back as text.
    ''' </summary>
    Public Sub ConvertUnit(oldUnit As GeneralDEF.UNIT_TYPE, oldTimeUnit As String, newUnit As GeneralDEF.UNIT_TYPE, newTimeUnit As String)
        If oldUnit <> newUnit OrElse oldTimeUnit <> newTimeUnit Then
            If Me.DeConstant.HasValue = True Then
                Me.DeConstant = GeneralDEF.UNITS.ConvertUnitsWithTime(GlobalSettings.SYMENIA_SOFTWARE.CHEMFLUX, "diffusion", oldUnit, newUnit, oldTimeUnit, newTimeUnit, Me.DeConstant.Value, "", "")
            End If

            If Me.DeExpr Is Nothing = False Then
                If SYMENIAUtilities.Validator.ValidateNonNegativeNumber(Me.DeExpr) = True Then
                    Me.DeExpr = CStr(GeneralDEF.UNITS.ConvertUnitsWithTime(GlobalSettings.SYMENIA_SOFTWARE.CHEMFLUX, "diffusion", oldUnit, newUnit, oldTimeUnit, newTimeUnit, CDbl(Me.DeExpr), "", ""))
                Else
                    'The expression does not include special definitions of SYMENIA
                    'Therefore, the following statement is OK.
                    Dim ratio As Double = GeneralDEF.UNITS.ConvertUnitsWithTime(GlobalSettings.SYMENIA_SOFTWARE.CHEMFLUX, "diffusion", oldUnit, newUnit, oldTimeUnit, newTimeUnit, 1, "", "")
                    ' Other expressions are scaled by the factor that 1 converts to, which treats
                    ' the conversion as pure multiplication. For example, with a factor of 2,
                    ' "a+b" becomes "(a+b)*2". The parentheses apply the factor to the whole
                    ' expression, and each later conversion wraps the text again.
                    Me.DeExpr = "(" & Me.DeExpr & ")*" & CStr(ratio)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' The first failing check returns False. A reaction rate coefficient is required whenever the
    ''' global settings enable gas decay; then the selected method's own inputs are checked.
    ''' MQ_Millington61 has no per-material input and passes this part.
    ''' </summary>
    Public Function Validate(svDataSource As SYMENIAFrontEndModelSource) As Boolean
        If svDataSource.GlobalModelSettings.ChemModelSettings.GasDiffusion.IsGasDecay = True Then
            If Me.ReactionRateCoeff Is Nothing Then
                Return False
            End If
        End If
        If Me.GasDeMethod = GAS_DE_METHOD.Constant Then
            If Me.DeConstant Is Nothing Then
                Return False
            End If
        End If
        If Me.GasDeMethod = GAS_DE_METHOD.Expression Then
            If Me.DeExpr Is Nothing OrElse SYMENIAUtilities.Validator.ValidateExpression(Me.DeExpr) = False Then
                Return False
            End If
        End If

        ' This goes through the lazy getter, so a missing Aachib object is created with defaults
        ' before it is validated.
        If Me.GasDeMethod = GAS_DE_METHOD.MMQ_Aachib04 Then
            If Me.GasDe_Aach04.Validate = False Then
                Return False
            End If
        End If

        Return True

    End Function


    ''' <summary>
    ''' Looks up the current method in the option list and returns that item's ToString(), or
    ''' Nothing when the method is not listed.
    ''' </summary>
    Public Function GetGasDiffusionCurrentMethodDesc() As String
        For Each item As SYMENIAUtilities.SVOptionItem(Of GAS_DE_METHOD) In GetGasDiffCoefMethod()
            If item.Key = Me.GasDeMethod Then
                Return item.ToString()
            End If
        Next
        Return Nothing
    End Function
End Class

''' <summary>
''' Define the gas diffusion properties
''' </summary>
''' <remarks></remarks>
<Serializable()>
Public Class GasDiffusion_Aach04

    'Gas diffusion is defined by Aachib et al, 2004
    ''' <summary>
    ''' Constants for calculating the gas diffusion, in the range of embedded materials
    ''' </summary>
    ''' <remarks></remarks>
    Public Const Aachib_A As Double = 1.201
    ''' <summary>
    ''' These feed only the Data_Fitting branch. The cubic's derivative has no real root, so it
    ''' rises steadily from 3.119 at x = 0 to 3.792 at x = 1.
    ''' </summary>
    Public Const Aachib_B As Double = 1.515
    Public Const Aachib_C As Double = 0.987
    Public Const Aachib_D As Double = 3.119

    ''' <summary>
    ''' The coefficients for calculating gas diffusion for air (component A) calculation
    ''' </summary>
    ''' <remarks></remarks>
    Public Const PA_AACHIB As Double = 3.4


    ''' <summary>
    ''' The coefificent for calculating gas diffusion for water (component W) calculation
    ''' </summary>
    ''' <remarks></remarks>
    Public Const PW_AACHIB As Double = 3.4

    ''' <summary>
    ''' Data_Fitting uses none of the stored exponents. gasPa and gasPw start at 3.4, so switching
    ''' to Constant validates at once. The expression strings start as Nothing, which Validate
    ''' rejects for Expression.
    ''' </summary>
    Private _tortuosityMethod As TORTUOSITY_METHOD = TORTUOSITY_METHOD.Data_Fitting
    Private _gasPa As Double? = PA_AACHIB
    Private _gasPw As Double? = PW_AACHIB
    Private _gasPaExpr As String
    Private _gasPwExpr As String

    Property TortusotyMethod As TORTUOSITY_METHOD
        Get
            Return Me._tortuosityMethod
        End Get
        Set(value As TORTUOSITY_METHOD)
            Me._tortuosityMethod = value
        End Set
    End Property

    ''' <summary>
    ''' The coefX in 1/porosity^2 * (porosity - VWC)^coefX
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Property gasPa As Double?

        Get
            Return _gasPa

        End Get

        Set(value As Double?)
            _gasPa = value
        End Set
    End Property

    ''' <summary>
    ''' The coefX in 1/porosity^2 * (VWC) ^coefX
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Property gasPw As Double?

        Get
            Return _gasPw
        End Get

        Set(value As Double?)
            _gasPw = value
        End Set
    End Property

    Property gasPaExpr As String
        Get
            Return _gasPaExpr
        End Get
        Set(value As String)
            _gasPaExpr = value
        End Set
    End Property


    Property gasPwExpr As String

        Get
            Return _gasPwExpr
        End Get


        Set(value As String)
            _gasPwExpr = value

        End Set
    End Property

    ''' <summary>
    ''' Adds the Henry-coefficient share of the water-filled pores to the air-filled porosity. For
    ''' example, n = 0.4, vwc = 0.1 and H = 0.03 give 0.3 + 0.003 = 0.303.
    ''' CalculateEffectiveDiffCoeff does not call this and uses n − vwc alone.
    ''' </summary>
    Public Function CalcuateEffectivePorosity(svDataSource As SYMENIAFrontEndModelSource, n As Double, vwc As Double) As Double
        Return n - vwc + svDataSource.GlobalModelSettings.ChemModelSettings.GasDiffusion.HenryCoeff * vwc
    End Function


    ''' <summary>
    ''' DeAir, DeWater and the Henry coefficient come from the global gas diffusion settings, and
    ''' .Value throws when DeAir or DeWater is unset. Every branch combines an air term (n − vwc)^pa
    ''' and a water term H·DeW·vwc^pw, divided by n²; the branches differ only in how the exponents
    ''' are found.
    ''' </summary>
    Public Function CalculateEffectiveDiffCoeff(svDataSource As SYMENIAFrontEndModelSource, n As Double, vwc As Double) As Double?
        Dim gasDiffusion = svDataSource.GlobalModelSettings.ChemModelSettings.GasDiffusion
        Dim gasDeA As Double = gasDiffusion.GasDeAir.Value
        Dim gasDeW As Double = gasDiffusion.GasDeWater.Value
        Dim henryCoef As Double = gasDiffusion.HenryCoeff
        Dim effectivePorosity As Double = n - vwc
        If Me.TortusotyMethod = TORTUOSITY_METHOD.Constant Then
            ' With the default 3.4 exponents, n = 0.4 and vwc = 0.1: 0.3^3.4 ≈ 0.0167 and 0.1^3.4
            ' ≈ 0.000398. Multiplied by 1/0.16 = 6.25, this gives De ≈ 0.104·DeA + 0.0025·H·DeW.
            Return 1 / (n ^ 2) * (gasDeA * effectivePorosity ^ gasPa.Value + henryCoef * gasDeW * vwc ^ gasPw.Value)
        ElseIf TortusotyMethod = TORTUOSITY_METHOD.Data_Fitting Then
            ' The cubic A·x^3 - B·x^2 + C·x + D. With n - vwc = 0.3, pa ≈ 0.0324 - 0.1364 +
            ' 0.2961 + 3.119 ≈ 3.311. pw uses the same polynomial in vwc.
            Dim pa As Double = GasDiffusion_Aach04.Aachib_A * effectivePorosity ^ 3 - GasDiffusion_Aach04.Aachib_B * effectivePorosity ^ 2 + GasDiffusion_Aach04.Aachib_C * effectivePorosity + GasDiffusion_Aach04.Aachib_D
            ' For vwc = 0.1 this gives pw ≈ 0.0012 − 0.0152 + 0.0987 + 3.119 ≈ 3.204.
            Dim pw As Double = GasDiffusion_Aach04.Aachib_A * vwc ^ 3 - GasDiffusion_Aach04.Aachib_B * vwc ^ 2 + GasDiffusion_Aach04.Aachib_C * vwc + GasDiffusion_Aach04.Aachib_D
            Return 1 / (n ^ 2) * (gasDeA * effectivePorosity ^ pa + henryCoef * gasDeW * vwc ^ pw)
        ElseIf Me.TortusotyMethod = TORTUOSITY_METHOD.Expression Then
            ' Both strings must pass ValidateNonNegativeNumber before CDbl converts them. Otherwise
            ' Nothing is returned.
            If SYMENIAUtilities.Validator.ValidateNonNegativeNumber(gasPaExpr) = True AndAlso SYMENIAUtilities.Validator.ValidateNonNegativeNumber(gasPwExpr) = True Then
                Return 1 / (n ^ 2) * (gasDeA * effectivePorosity ^ CDbl(gasPaExpr) + henryCoef * gasDeW * vwc ^ CDbl(gasPwExpr))
            End If
        Else
            ' Throws for any tortuosity method other than the three handled above.
            Throw New System.NotSupportedException("No support for the gas diffusion method: " & CStr(CInt(Me.TortusotyMethod)))
        End If
        ' Reached only from the Expression branch when either exponent string fails the number
        ' check.
        Return Nothing
    End Function

    ''' <summary>
    ''' Only Constant and Expression have stored inputs to check. Data_Fitting computes its
    ''' exponents and always passes.
    ''' </summary>
    Public Function Validate() As Boolean
        If Me.TortusotyMethod = TORTUOSITY_METHOD.Constant Then
            If Me.gasPa Is Nothing OrElse Me.gasPw Is Nothing Then
                Return False
            End If
        ElseIf Me.TortusotyMethod = TORTUOSITY_METHOD.Expression Then
            If Me.gasPaExpr Is Nothing OrElse SYMENIAUtilities.Validator.ValidateExpression(Me.gasPaExpr) = False OrElse _
            Me.gasPwExpr Is Nothing OrElse SYMENIAUtilities.Validator.ValidateExpression(Me.gasPwExpr) = False Then
                Return False
            End If
        End If

        Return True
    End Function
End Class
End Namespace
