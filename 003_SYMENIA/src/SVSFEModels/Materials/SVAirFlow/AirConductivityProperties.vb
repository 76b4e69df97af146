' Holds one material's air-permeability settings and turns them into an air conductivity at a
' given temperature, air pressure and water saturation. The selected AIR_PERM_METHOD decides which
' stored input is used. CalcuAirConductivity multiplies a base conductivity by a relative
' permeability and raises the product to AirPermCutOff when it falls below it. The base value
' comes either from intrinsic permeability (g·k·ρ/μ) or from saturated hydraulic conductivity
' scaled by density and viscosity ratios. The relative permeability comes from a Brooks–Corey
' helper (fitting parameter n) or a van Genuchten helper (fitting parameter m), each of which
' first reduces saturations to an effective saturation. Gravity, densities, viscosities and unit
' settings are read from the passed data source, ConvertUnit rescales stored inputs when units
' change, and Validate throws when the selected method's input is missing.
Imports SYMENIA.SVSFEModels.Materials.SVFluid.Viscosity
Imports SYMENIA.SVSFEModels.Materials.SVFlux.SWCC
Imports SYMENIA.SYMENIAUtilities.Algorithms

Namespace SVSFEModels.Materials.SVAirFlow
    ''' <summary>
    ''' Marked serializable together with both helper classes below, because this object holds
    ''' references to them and binary serialization needs every type in the graph to carry the
    ''' attribute.
    ''' </summary>
    <Serializable()>
    Public Class AirConductivityProperties
        Implements AcceptsVisitors

        'Changing material properties IDs
        Public Const VAR_AIR_K As String = "Ka"
        ''' <summary>
        ''' Keys for the material properties that can change, one short string per property.
        ''' </summary>
        Public Const VAR_AIR_RELATIVE_K As String = "KairR"
        Public Const VAR_INTRINSIC_K As String = "kintr"
        Public Const VAR_AIR_K_DRY As String = "KaDry"
        Public Const VAR_SAT_HYDRO_K As String = "satHydroK"
        Public Const VAR_AIR_ENTRY_SUC As String = "AirEntrySuc"
        Public Const VAR_AIR_K_CUTOFF As String = "KaCutoff"

        Public Const MIN_AIR_CONDUCTIVITY_CUTOFF As Double = 0.00001 '(m3/day) / m2

        ''' <summary>
        ''' The constructor starts these at Constant, None and None, so a new object applies no
        ''' relative-permeability scaling until a method is chosen.
        ''' </summary>
        Private _airPermMethod As AIR_PERM_METHOD
        Private _airRelativePermMethod As AIR_RELATIVE_PERM_METHOD
        Private _swccMethod As SWCC_METHOD

        ''' <summary>
        ''' Constant air permeability in m/s for "ka Constant" option
        ''' </summary>
        ''' <remarks></remarks>
        Private _constantAirPerm As Double?

        ''' <summary>
        ''' An expression in PROMAX format for calculating air permeability.
        ''' </summary>
        ''' <remarks></remarks>
        Private _permExpr As String

        ''' <summary>
        ''' Intrinsic permeability in m2 (SI) / ft2 (English)
        ''' </summary>
        ''' <remarks></remarks>
        Private _intrinsic As Double?

        ''' <summary>
        ''' Saturated hydraulic permeability in m/s
        ''' </summary>
        ''' <remarks></remarks>
        Private _satHydroPerm As Double?

        ''' <summary>
        ''' Minimum cutoff value for permeability in m/s
        ''' </summary>
        ''' <remarks></remarks>
        Private _airPermCuttOff As Double?

        'relative permeability
        Private _relativePermBC As AirRelativePermBC
        ''' <summary>
        ''' Both helpers are created in the constructor, so CalcuRelativePerm can call them without
        ''' a null check unless a setter replaces them with Nothing.
        ''' </summary>
        Private _relativePermVG As AirRelativePermVG

        ' In order to smooth the sharp transition, 
        ' a variable is needed to calculate and control the transition width 
        ' Please notice that the value of _TransitionWidth has to be less than 
        ' _KrPLimit = 0.25 which is found in Global Sub SubPiecewiseEqGen.
        ' Otherwise, Ka does not change at all because the algorithm sets Ka = Kar <= 0.25 * Ka.
        Public Const DefaultKaTransitionWidth As Double = 0.1
        ''' <summary>
        ''' Starts at the default, and the TransitionWidth setter puts it back to this default
        ''' whenever a non-positive value is assigned.
        ''' </summary>
        Private _TransitionWidth As Double = DefaultKaTransitionWidth

        ''' <summary>
        ''' The nullable inputs (constant, expression, intrinsic, saturated hydraulic, cutoff) stay
        ''' empty here and must be set before Validate or the calculation methods can succeed.
        ''' </summary>
        Sub New()
            _airPermMethod = AIR_PERM_METHOD.Constant
            _airRelativePermMethod = AIR_RELATIVE_PERM_METHOD.None
            _swccMethod = SWCC_METHOD.None

            ' The new helpers have empty fitting parameters, so their relative permeability is 0
            ' until FittingParamN or FittingParamM is set.
            _relativePermBC = New AirRelativePermBC()
            _relativePermVG = New AirRelativePermVG()
        End Sub

        ''' <summary>
        ''' Constant air permeability in m/s for "ka Constant" option
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Property ConstantAirPerm() As Double?
            Get
                Return _constantAirPerm
            End Get
            Set(ByVal value As Double?)
                _constantAirPerm = value
            End Set
        End Property

        ''' <summary>
        ''' Intrinsic permeability in m2 (SI) / ft2 (English)
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Property IntrinsicPerm() As Double?
            Get
                Return _intrinsic
            End Get
            Set(ByVal value As Double?)
                _intrinsic = value
            End Set
        End Property

        ''' <summary>
        ''' Saturated hydraulic permeability in m/s (SI) / ft/min (English)
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Property SatHydroPerm() As Double?
            Get
                Return _satHydroPerm
            End Get
            Set(ByVal value As Double?)
                _satHydroPerm = value
            End Set
        End Property

        Property PermExpression() As String
            Get
                Return _permExpr
            End Get
            Set(ByVal value As String)
                _permExpr = value
            End Set
        End Property

        Property AirPermMethod() As AIR_PERM_METHOD
            Get
                Return _airPermMethod
            End Get
            Set(ByVal value As AIR_PERM_METHOD)
                _airPermMethod = value
            End Set
        End Property

        Property AirRelativePermMethod() As AIR_RELATIVE_PERM_METHOD
            Get
                Return _airRelativePermMethod
            End Get
            Set(ByVal value As AIR_RELATIVE_PERM_METHOD)
                _airRelativePermMethod = value
            End Set
        End Property

        Property SWCCMethod() As SWCC_METHOD
            Get
                Return _swccMethod
            End Get
            Set(ByVal value As SWCC_METHOD)
                _swccMethod = value
            End Set
        End Property

        Property RelativePermBC() As AirRelativePermBC
            Get
                Return _relativePermBC
            End Get
            Set(ByVal value As AirRelativePermBC)
                _relativePermBC = value
            End Set
        End Property

        Property RelativePermVG() As AirRelativePermVG
            Get
                Return _relativePermVG
            End Get
            Set(ByVal value As AirRelativePermVG)
                _relativePermVG = value
            End Set
        End Property

        ''' <summary>
        ''' Has no default. CalcuAirConductivity reads its Value, so it must be set first; reading
        ''' Value on an empty Nullable throws InvalidOperationException.
        ''' </summary>
        Public Property AirPermCutOff As Double?
            Get
                Return _airPermCuttOff
            End Get
            Set(value As Double?)
                _airPermCuttOff = value
            End Set
        End Property

        Public Property TransitionWidth As Double
            Get
                Return _TransitionWidth
            End Get
            Set(value As Double)
                ' The value is stored before it is checked because IsTransitionWidthValid reads it
                ' back through the getter.
                _TransitionWidth = value
                ' Zero, negative and NaN all fail the "> 0" test, so setting 0 or -0.2 leaves 0.1,
                ' while setting 0.05 keeps 0.05.
                If (Not IsTransitionWidthValid()) Then
                    _TransitionWidth = AirConductivityProperties.DefaultKaTransitionWidth
                End If
            End Set
        End Property

        Public Function IsTransitionWidthValid() As Boolean
            ' Only strict positivity is checked here; there is no upper bound.
            Return Me.TransitionWidth > 0
        End Function

        ''' <summary>
        ''' Combines the two parts multiplicatively: the relative permeability krW from the chosen
        ''' relative-permeability model, and a base conductivity k. Only the Intrinsic method takes
        ''' the intrinsic branch; every other method takes the saturated-hydraulic branch, which
        ''' throws when SatHydroPerm is empty.
        ''' </summary>
        Public Function CalcuAirConductivity(svDataSource As SYMENIAFrontEndModelSource, temperature As Double, airPressure As Double, waterSat As Double, residualWaterSat As Double, materialName As String) As Double
            ' Returns 1 when AirRelativePermMethod is None, leaving k unscaled. When the chosen
            ' helper lacks its fitting parameter it returns 0, so the product becomes 0 and is
            ' then raised to the cutoff.
            Dim krW = CalcuRelativePerm(waterSat, residualWaterSat)
            Dim k As Double

            If Me.AirPermMethod = AIR_PERM_METHOD.Intrinsic Then 'calculate air conductivity if the intrinsic permeability is used
                k = CalcuAirConductivityWithIntrinsicPerm(svDataSource, temperature, airPressure, materialName)
            Else 'calculate air conductivity if SatHydroPerm is used
                k = CalcuAirConductivityWithSatHydroPerm(svDataSource, temperature, airPressure)
            End If

            ' The result is floored at the cutoff. For example, with krW = 0.2 and k = 1e-4 the
            ' total 2e-5 is returned unchanged against a cutoff of 1e-5; with krW = 0.05 the total
            ' 5e-6 is replaced by 1e-5.
            Dim total = krW * k
            If total < AirPermCutOff.Value Then
                Return AirPermCutOff.Value
            Else
                Return total
            End If

        End Function

        ''' <summary>
        ''' Converts the metric, per-second result of CalcuMetricAirConductivityWithIntrinsicPerm
        ''' into the model's unit system and time unit. The source is given as unit-type code 1 with
        ''' "s", the reverse of the viscosity conversion used inside that method.
        ''' </summary>
        Public Function CalcuAirConductivityWithIntrinsicPerm(svDataSource As SYMENIAFrontEndModelSource, temperature As Double, poreAirPressure As Double, materialName As String) As Double
            Return GeneralDEF.UNITS.ConvertUnitsWithTime(GlobalSettings.SYMENIA_SOFTWARE.SVAIRFLOW, "velocity",
                                                             1, svDataSource.GlobalModelSettings.UnitType,
                                                             "s", svDataSource.GlobalModelSettings.UnitS.time,
                                                             CalcuMetricAirConductivityWithIntrinsicPerm(svDataSource, temperature, poreAirPressure, materialName),
                                                             "", "")
        End Function

        Public Function CalcuMetricAirConductivityWithIntrinsicPerm(svDataSource As SYMENIAFrontEndModelSource, temperature As Double, poreAirPressure As Double, materialName As String) As Double
            ' Validate checks the input of the currently selected method, so it only guarantees
            ' IntrinsicPerm has a value when AirPermMethod is Intrinsic; otherwise
            ' IntrinsicPerm.Value below can still throw.
            Validate(materialName)
            With svDataSource.GlobalModelSettings.AirFlowModelSettings
                Dim viscosityProps As FluidViscosityProperties = .FluidMaterialProperties.ViscosityProperties
                ' Gravity is always taken in metric units, matching the metric basis of the
                ' formula whatever the model's unit system.
                Dim g As Double = GeneralDEF.UNITS.GetDEFGravity(GeneralDEF.UNIT_TYPE.METRIC)
                Dim airDensity As Double = .FluidMaterialProperties.CalcGasDensity(svDataSource.GlobalModelSettings.UnitType, temperature, poreAirPressure)
                ' Converts viscosity from the model's units and time unit into the unit-type-1,
                ' per-second basis, so the quotient below is in the same system as g.
                Dim airDynamicViscosity As Double = GeneralDEF.UNITS.ConvertUnitsWithTime(GlobalSettings.SYMENIA_SOFTWARE.SVAIRFLOW, "viscosity",
                                                                            svDataSource.GlobalModelSettings.UnitType, 1,
                                                                            svDataSource.GlobalModelSettings.UnitS.time, "s",
                                                                            viscosityProps.CalcViscosityWithTemperature(svDataSource, temperature),
                                                                            "", "")

                Dim intrinsicPermeability As Double = IntrinsicPerm.Value
                ' For imperial models, density and area are converted with the flag True, the same
                ' argument ConvertUnit passes when the source units are imperial, so both end up
                ' in the metric basis used by g and the viscosity.
                If svDataSource.GlobalModelSettings.UnitType = GeneralDEF.UNIT_TYPE.IMPERIAL Then
                    airDensity = GeneralDEF.UNITS.ConvertUnits("density", True, airDensity)
                    intrinsicPermeability = GeneralDEF.UNITS.ConvertUnits("area", True, IntrinsicPerm.Value)
                End If

                ' Computes K = g·k·ρ/μ. For example, with g = 9.81, k = 1e-12 m², ρ = 1.2 kg/m³
                ' and μ = 1.8e-5 Pa·s: 9.81 × 1e-12 × 1.2 / 1.8e-5 ≈ 6.54e-7 m/s.
                Return g * intrinsicPermeability * airDensity / airDynamicViscosity
            End With
        End Function

        ''' <summary>
        ''' Applies no unit conversion. The result keeps SatHydroPerm's units, provided each density
        ''' pair and each viscosity pair share units.
        ''' </summary>
        Public Function CalcuAirConductivityWithSatHydroPerm(svDataSource As SYMENIAFrontEndModelSource,
                                                           temperature As Double, airPressure As Double) As Double
            With svDataSource.GlobalModelSettings.AirFlowModelSettings
                Dim viscosityProps As FluidViscosityProperties = .FluidMaterialProperties.ViscosityProperties
                Dim airDensity As Double = .FluidMaterialProperties.CalcGasDensity(svDataSource.GlobalModelSettings.UnitType, temperature, airPressure)
                ' Water density is read directly from the model settings as a single value, while
                ' air density depends on temperature and pressure.
                Dim waterDensity As Double = svDataSource.GlobalModelSettings.ModelSettings.PW
                Dim muW = viscosityProps.WaterViscosityEquation.CalcViscosityWithTempeature(svDataSource, temperature)
                Dim muA = viscosityProps.GasViscosityEquation.CalcViscosityWithTemperature(svDataSource, temperature)
                ' Kair = Ksath * rhoA * muW / rhoW / muA
                If SatHydroPerm.HasValue Then
                    ' Example: Ksat = 1e-6, ρa = 1.2, μw = 1e-3, ρw = 1000, μa = 1.8e-5 gives 1e-6
                    ' × 1.2 × 1e-3 / 1000 / 1.8e-5 ≈ 6.67e-8.
                    Return SatHydroPerm.Value * airDensity * muW / waterDensity / muA
                Else
                    ' Raised explicitly with a message, instead of letting SatHydroPerm.Value
                    ' throw InvalidOperationException.
                    Throw New NullReferenceException("Saturated hydraulic conductivity is not specified to calculate air conductivity")
                End If
            End With

        End Function

#Region "Functions related to rel perm equations"
        ''' <summary>
        ''' Calculate relative permeability based on user's option either Mualem mode or Burdine mode
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function CalcuRelativePerm(waterSat As Double, residualWaterSat As Double) As Double
            ' The van Genuchten helpers are called without a NAPL saturation, so their optional
            ' naplSat stays 0 on this path.
            If AirRelativePermMethod = AIR_RELATIVE_PERM_METHOD.BrooksCorey_Burdine Then
                Return RelativePermBC.CalculateRelativePermBurdineMode(waterSat, residualWaterSat)
            ElseIf AirRelativePermMethod = AIR_RELATIVE_PERM_METHOD.BrooksCorey_Mualem Then
                Return RelativePermBC.CalculateRelativePermMualemMode(waterSat, residualWaterSat)
            ElseIf AirRelativePermMethod = AIR_RELATIVE_PERM_METHOD.VanGenunchten_Mualem Then
                Return RelativePermVG.CalculateRelativePermMualemMode(waterSat, residualWaterSat)
            ElseIf AirRelativePermMethod = AIR_RELATIVE_PERM_METHOD.VanGenunchten_Burdine Then
                Return RelativePermVG.CalculateRelativePermBurdineMode(waterSat, residualWaterSat)
            Else
                ' Covers None and any value not matched above, so the relative permeability has no
                ' effect on the product in CalcuAirConductivity.
                Return 1
            End If

        End Function

        ''' <summary>
        ''' Does nothing when both the unit system and the time unit are unchanged. Every call that
        ''' does convert rescales the stored values again, so applying the same conversion twice
        ''' compounds it.
        ''' </summary>
        Public Sub ConvertUnit(oldUnit As GeneralDEF.UNIT_TYPE, oldTimeUnit As String, newUnit As GeneralDEF.UNIT_TYPE, newTimeUnit As String)
            Dim isoldUnitImperial As Boolean = oldUnit = GeneralDEF.UNIT_TYPE.IMPERIAL

            ' A time-unit change alone still rescales the velocity-type inputs, because their
            ' units are per time.
            If (oldUnit <> newUnit OrElse oldTimeUnit <> newTimeUnit) Then
                'When water density is a function of temperature, water density is not a constant.
                'The equation "PW/rR_ref" does not work.                
                Dim cRef = GeneralDEF.UNITS.ConvertUnitsWithTime(GlobalSettings.SYMENIA_SOFTWARE.SVFLUX, "velocity",
                                                          oldUnit, newUnit,
                                                          oldTimeUnit, newTimeUnit,
                                                          1, "", "")

                'Convert constant air conductivity in m/s
                If ConstantAirPerm.HasValue Then
                    ' Stored conductivity values are multiplied by cRef.
                    ConstantAirPerm = cRef * ConstantAirPerm.Value
                End If

                'Convert air conductivity expression by multiplying the conversion factor in m/s
                If PermExpression IsNot Nothing Then
                    ' The expression is wrapped rather than evaluated. For example, "2*x" with a
                    ' factor of 86400 becomes "(2*x) * 86400", and each later conversion adds
                    ' another layer of wrapping.
                    PermExpression = "(" & PermExpression & ") * " & CStr(cRef)
                End If

                ' Convert saturated hydraulic conductivity in m/s
                If SatHydroPerm.HasValue Then
                    SatHydroPerm = SatHydroPerm * cRef
                End If

                'convert intrinsic permeability
                If (IntrinsicPerm.HasValue AndAlso oldUnit <> newUnit) Then
                    IntrinsicPerm = GeneralDEF.UNITS.ConvertUnits("area", isoldUnitImperial, IntrinsicPerm.Value)
                End If
            End If

        End Sub

        ''' <summary>
        ''' Checks only the input required by the selected AirPermMethod. Data, and any method not
        ''' listed, passes without checks, and AirRelativePermMethod and its fitting parameters are
        ''' never examined. The method either throws or returns True.
        ''' </summary>
        Public Function Validate(materialName As String) As Boolean
            If (AirPermMethod = AIR_PERM_METHOD.Constant) Then
                If (Not ConstantAirPerm.HasValue) Then
                    Throw New SVMaterialException("TR_ErrorEntryRequiredFor{param1}", True, "ka Constant - " & materialName, Nothing, Nothing, Nothing)
                End If
            ElseIf (AirPermMethod = AIR_PERM_METHOD.Equation) Then
                ' A missing expression fails before isExpressionsCorrect is reached, because
                ' OrElse short-circuits.
                If (PermExpression Is Nothing OrElse Not isExpressionsCorrect(PermExpression)) Then
                    Throw New SVMaterialException("TR_ErrorEntryRequiredFor{param1}", True, "ka Expression - " & materialName, Nothing, Nothing, Nothing)
                End If
            ElseIf (AirPermMethod = AIR_PERM_METHOD.Intrinsic) Then
                If (Not IntrinsicPerm.HasValue) Then
                    Throw New SVMaterialException("TR_ErrorEntryRequiredFor{param1}", True, "Intrinsic Permeability - " & materialName, Nothing, Nothing, Nothing)
                End If
            ElseIf (AirPermMethod = AIR_PERM_METHOD.EstimatedByHydroPerm) Then
                If (Not SatHydroPerm.HasValue) Then
                    ' EstimatedByHydroPerm requires SatHydroPerm, which the saturated-hydraulic
                    ' branch of CalcuAirConductivity also needs.
                    Throw New SVMaterialException("TR_ErrorEntryRequiredFor{param1}", True, "ka - " & materialName, Nothing, Nothing, Nothing)
                End If
            End If
            Return True
        End Function

#End Region
        ''' <summary>
        ''' Pairs each of the five AIR_PERM_METHOD values with its translation key, for building a
        ''' list of choices.
        ''' </summary>
        Public Shared Function GetAirPermOptions() As SYMENIA.SYMENIAUtilities.SVOptions(Of AIR_PERM_METHOD)
            Dim p = New SYMENIA.SYMENIAUtilities.SVOptions(Of AIR_PERM_METHOD) From {
                {AIR_PERM_METHOD.Constant, "TR_Constant"},
                {AIR_PERM_METHOD.Equation, "TR_Expression"},
                {AIR_PERM_METHOD.Data, "TR_Data"},
                {AIR_PERM_METHOD.Intrinsic, "Intrinsic"},
                {AIR_PERM_METHOD.EstimatedByHydroPerm, "EstimatedByHydroCond"}
            }

            Return p
        End Function

        ''' <summary>
        ''' Pairs each of the five AIR_RELATIVE_PERM_METHOD values, None included, with its
        ''' translation key.
        ''' </summary>
        Public Shared Function GetRelativePermOptions() As SYMENIA.SYMENIAUtilities.SVOptions(Of AIR_RELATIVE_PERM_METHOD)
            Dim p = New SYMENIA.SYMENIAUtilities.SVOptions(Of AIR_RELATIVE_PERM_METHOD) From {
                {AIR_RELATIVE_PERM_METHOD.None, "None"},
                {AIR_RELATIVE_PERM_METHOD.BrooksCorey_Mualem, "BrooksCoreyMualem"},
                {AIR_RELATIVE_PERM_METHOD.BrooksCorey_Burdine, "BrooksCoreBurdine"},
                {AIR_RELATIVE_PERM_METHOD.VanGenunchten_Mualem, "vanGenuchtenMualem"},
                {AIR_RELATIVE_PERM_METHOD.VanGenunchten_Burdine, "vanGenuchtenBurdine"}
            }

            Return p
        End Function

        Public Function GetCurrentAirPermDesc() As String
            Return GetAirPermMethodDesc(AirPermMethod)
        End Function

        Public Function GetCurrentAirRelativePermDesc() As String
            Return GetAirRelativePermMethodDesc(AirRelativePermMethod)
        End Function

        ''' <summary>
        ''' Returns the translated name of the given method, or an empty string for a value not
        ''' matched here.
        ''' </summary>
        Public Shared Function GetAirPermMethodDesc(airPermMethod As AIR_PERM_METHOD) As String
            If (airPermMethod = AIR_PERM_METHOD.Constant) Then
                Return GlobalSettings.Language.Translate("TR_Constant", Nothing, Nothing, Nothing, Nothing, Nothing)
            ElseIf (airPermMethod = AIR_PERM_METHOD.Equation) Then
                Return GlobalSettings.Language.Translate("TR_Expression", Nothing, Nothing, Nothing, Nothing, Nothing)
            ElseIf (airPermMethod = AIR_PERM_METHOD.Data) Then
                Return GlobalSettings.Language.Translate("Data", Nothing, Nothing, Nothing, Nothing, Nothing)
            ElseIf (airPermMethod = AIR_PERM_METHOD.EstimatedByHydroPerm) Then
                Return GlobalSettings.Language.Translate("EstimatedByHydroCond", Nothing, Nothing, Nothing, Nothing, Nothing)
            ElseIf (airPermMethod = AIR_PERM_METHOD.Intrinsic) Then
                Return GlobalSettings.Language.Translate("Intrinsic", Nothing, Nothing, Nothing, Nothing, Nothing)
            End If
            Return ""
        End Function

        ''' <summary>
        ''' Unlike GetAirPermMethodDesc, this never returns an empty string: None and any unmatched
        ''' value fall through to the translated "None".
        ''' </summary>
        Public Shared Function GetAirRelativePermMethodDesc(relativePermMethod As AIR_RELATIVE_PERM_METHOD) As String
            If (relativePermMethod = AIR_RELATIVE_PERM_METHOD.BrooksCorey_Mualem) Then
                Return GlobalSettings.Language.Translate("BrooksCoreyMualem", Nothing, Nothing, Nothing, Nothing, Nothing)
            ElseIf (relativePermMethod = AIR_RELATIVE_PERM_METHOD.BrooksCorey_Burdine) Then
                Return GlobalSettings.Language.Translate("BrooksCoreBurdine", Nothing, Nothing, Nothing, Nothing, Nothing)
            ElseIf (relativePermMethod = AIR_RELATIVE_PERM_METHOD.VanGenunchten_Mualem) Then
                Return GlobalSettings.Language.Translate("vanGenuchtenMualem", Nothing, Nothing, Nothing, Nothing, Nothing)
            ElseIf (relativePermMethod = AIR_RELATIVE_PERM_METHOD.VanGenunchten_Burdine) Then
                Return GlobalSettings.Language.Translate("vanGenuchtenBurdine", Nothing, Nothing, Nothing, Nothing, Nothing)
            End If
            Return GlobalSettings.Language.Translate("None", Nothing, Nothing, Nothing, Nothing, Nothing)
        End Function

        ''' <summary>
        ''' Part of the visitor pattern: hands this object to the visitor, which decides what to do
        ''' with it.
        ''' </summary>
        Public Sub Accept(ByVal visitor As Visitor) Implements AcceptsVisitors.Accept
            visitor.Visit(Me)
        End Sub

    End Class

    ''' <summary>
    ''' Brooks–Corey relative permeability driven by a single fitting parameter n. Both modes return
    ''' 0 while n is empty.
    ''' </summary>
    <Serializable()>
    Public Class AirRelativePermBC
        ''' <summary>
        ''' default value = 4 is suggested in SVFlux V2, Without SWCC, Vat_Analysis_Methanol_models.xlsx
        ''' </summary>
        ''' <remarks></remarks>
        Dim _paramN As Double?

        ''' <summary>
        ''' Leaves FittingParamN empty, so both relative-permeability modes return 0 until it is
        ''' set.
        ''' </summary>
        Sub New()

        End Sub

        Public Property FittingParamN() As Double?
            Get
                Return _paramN
            End Get
            Set(ByVal value As Double?)
                _paramN = value
            End Set
        End Property

        ''' <summary>
        ''' In this model, the relative air with only constant parameter, n.
        ''' Equation (3) in Vat_Analysis_Methanol_models.pdf
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function CalculateEffectiveAirSat(waterSat As Double, residualWaterSat As Double) As Double
            ' Out-of-range saturations raise InvalidExpressionException instead of being clamped,
            ' so a bad value stops the whole calculation in CalcuAirConductivity.
            If (waterSat > 1 OrElse waterSat < 0) Then 'user should not enter saturation higher than 1
                Throw New InvalidExpressionException("Water saturation cannot be greater than 1 or less than 0")
            End If
            If (residualWaterSat > 1 OrElse residualWaterSat < 0) Then
                Throw New InvalidExpressionException("Residual water saturation cannot be greater than 1 or less than 0")
            End If
            ' Together with the range checks, this keeps the numerator at 0 or above, so the
            ' result lies in 0..1.
            If (waterSat < residualWaterSat) Then
                Throw New InvalidExpressionException("Invalid data found: residual water saturation is greater than water saturation")
            End If
            ' Example: Sw = 0.6 and Sr = 0.2 give (0.6 − 0.2) / (1 − 0.2) = 0.5. If Sr = 1, the
            ' checks only pass when Sw = 1, and then 0/0 evaluates to NaN in Double arithmetic.
            Return (waterSat - residualWaterSat) / (1 - residualWaterSat)
        End Function

        ''' <summary>
        ''' Equation (1) in Vat_Analysis_Methanol_models.pdf
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function CalculateRelativePermBurdineMode(waterSat As Double, residualWaterSat As Double) As Double
            Dim effectiveAirSat As Double = CalculateEffectiveAirSat(waterSat, residualWaterSat)

            If (_paramN.HasValue) Then
                Dim n As Double = _paramN.Value
                ' Example with n = 4 and Se = 0.5: the exponent is 6/4 = 1.5, 0.5^1.5 ≈ 0.354, so
                ' the result is 0.25 × 0.646 ≈ 0.162. Se = 0 gives 1 and Se = 1 gives 0.
                Return (1 - effectiveAirSat) ^ 2 * (1 - effectiveAirSat ^ ((2 + n) / n))
            End If
            Return 0
        End Function

        ''' <summary>
        ''' Mualem relative permeability model
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function CalculateRelativePermMualemMode(waterSat As Double, residualWaterSat As Double) As Double
            ' Uses the same effective saturation as Burdine mode, so Se = 1 gives 0 and Se = 0
            ' gives 1.
            Dim effectiveAirSat As Double = CalculateEffectiveAirSat(waterSat, residualWaterSat)

            If (_paramN.HasValue) Then
                Dim n As Double = _paramN.Value
                ' Example with n = 4 and Se = 0.5: 0.707 * 0.580^2 = 0.2375.
                Return (1 - effectiveAirSat) ^ 0.5 * (1 - effectiveAirSat ^ ((1 + n) / n)) ^ 2
            End If
            ' Returns 0 when no parameter is set; through CalcuAirConductivity this makes the
            ' product 0, which the cutoff then replaces.
            Return 0
        End Function
    End Class

    ''' <summary>
    ''' van Genuchten relative permeability driven by a single fitting parameter m, with an optional
    ''' NAPL saturation added to the water saturation.
    ''' </summary>
    <Serializable()>
    Public Class AirRelativePermVG
        'Default value = 0.5 is suggest in SVFlux V2, Without SWCC, Vat_Analysis_Methanol_models.xlsx
        Dim _paramM As Double?
        Dim _residualVWC As Double? = 0
        ''' <summary>
        ''' Leaves FittingParamM empty, so both modes return 0 until it is set.
        ''' </summary>
        Sub New()

        End Sub

        Public Property FittingParamM() As Double?
            Get
                Return _paramM
            End Get
            Set(ByVal value As Double?)
                _paramM = value
            End Set
        End Property

        ''' <summary>
        ''' In this model, the relative air with only constant parameter, n.
        ''' Equation (3) in Vat_Analysis_Methanol_models.pdf
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function CalculateEffectiveAirSat(waterSat As Double, residualWaterSat As Double, Optional naplSat As Double = 0) As Double
            ' Each saturation is range-checked on its own, in the same way as in the Brooks–Corey
            ' helper.
            If (waterSat > 1 OrElse waterSat < 0) Then 'user should not enter saturation higher than 1
                Throw New InvalidExpressionException("Water saturation cannot be greater than 1 or less than 0")
            End If
            If (residualWaterSat > 1 OrElse residualWaterSat < 0) Then
                Throw New InvalidExpressionException("Residual water saturation cannot be greater than 1 or less than 0")
            End If
            If (naplSat > 1 OrElse naplSat < 0) Then
                Throw New InvalidExpressionException("NAPL saturation cannot be greater than 1 or less than 0")
            End If
            ' The NAPL saturation counts toward the liquid total, so a water saturation below the
            ' residual passes when the NAPL saturation makes up the difference.
            If (waterSat + naplSat < residualWaterSat) Then
                Throw New InvalidExpressionException("Invalid data found: residual water saturation is greater than water saturation")
            End If
            ' Example: Sw = 0.4, Sn = 0.2 and Sr = 0.2 give (0.4 + 0.2 − 0.2) / 0.8 = 0.5. With Sn
            ' = 0 this reduces to the Brooks–Corey formula.
            Return (waterSat + naplSat - residualWaterSat) / (1 - residualWaterSat)
        End Function

        ''' <summary>
        ''' Equation (2) in Vat_Analysis_Methanol_models.pdf
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function CalculateRelativePermMualemMode(waterSat As Double, residualWaterSat As Double, Optional naplSat As Double = 0) As Double
            Dim effectiveAirSat As Double = CalculateEffectiveAirSat(waterSat, residualWaterSat, naplSat)

            If (_paramM.HasValue) Then
                Dim m As Double = _paramM.Value
                ' Example with m = 0.5 and Se = 0.5: √0.5 ≈ 0.707, 0.5^(1/0.5) = 0.25, and (1 −
                ' 0.25)^1 = 0.75, so the result is about 0.530.
                Return (1 - effectiveAirSat) ^ 0.5 * (1 - effectiveAirSat ^ (1 / m)) ^ (2 * m)
            End If
            Return 0
        End Function

        ''' <summary>
        ''' Equation (1) in Vat_Analysis_Methanol_models.pdf
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function CalculateRelativePermBurdineMode(waterSat As Double, residualWaterSat As Double, Optional naplSat As Double = 0) As Double
            Dim effectiveAirSat As Double = CalculateEffectiveAirSat(waterSat, residualWaterSat, naplSat)

            If (_paramM.HasValue) Then
                Dim m As Double = _paramM.Value
                ' Example with m = 0.5 and Se = 0.5: 0.5² = 0.25 and (1 − 0.25)^0.5 ≈ 0.866, so
                ' the result is about 0.217, lower than Mualem mode at the same inputs.
                Return (1 - effectiveAirSat) ^ 2 * (1 - effectiveAirSat ^ (1 / m)) ^ m
            End If
            Return 0
        End Function
    End Class

End Namespace
