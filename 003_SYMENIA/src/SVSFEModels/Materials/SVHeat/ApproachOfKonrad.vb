' Estimates a soil's thermal conductivity in the frozen and unfrozen states and blends the two
' into one value around the freezing point. CalculateThermalConductivity first takes texture
' constants from curMethod. It then builds dry and saturated conductivities from quartz content,
' solid conductivity or lab values, and scales between them with a saturation-dependent factor.
' SimulatedSWAGEFunction mixes the frozen and unfrozen results with a logistic curve. The formulas
' work in metric per-second units, so inputs are converted in and results converted back to the
' model's units. ConvertUnit rescales the stored conductivities when the model's unit system or
' time unit changes.
Imports SYMENIA.Models
Imports SYMENIA.SVSFEModels.GeneralDEF
Imports System.Math
Imports SYMENIA.SYMENIAUtilities

Namespace SVSFEModels.Materials.SVHeat

    ''' <summary>
    ''' Implements the equations of the Johansen, Cote and Konrad Approach (1987)
    ''' </summary>
    <Serializable()>
    Public Class JohansenCoteKonradThermalConductivity
        ''' <summary>
        ''' Texture constants in the order gravel and coarse sand, medium and fine sand, silty and
        ''' clayey soil, organic soil; they match the values the Select Case in
        ''' CalculateThermalConductivity assigns.
        ''' </summary>
        Private _kappa_unfrozen() As Double = New Double() {4.6, 3.55, 1.9, 0.6}
        Private _kappa_frozen() As Double = New Double() {1.7, 0.95, 0.85, 0.25}
        ''' <summary>
        ''' Working constants read by the formulas; the Select Case at the start of each calculation
        ''' overwrites them for the four listed textures, so these starting values last only until
        ''' the first call.
        ''' </summary>
        Private _curKappaUnfrozen As Double = 4.6
        Private _curKappaFrozen As Double = 1.7
        ''' <summary>
        ''' Dry-conductivity constants chi and eta for gravel, for sand and silt (both use 0.75 and
        ''' 1.2), and for organic soil, matching the Select Case values.
        ''' </summary>
        Private _chi() As Double = New Double() {1.7, 0.75, 0.3}
        Private _eta() As Double = New Double() {1.8, 1.2, 0.87}
        Private _curChi As Double = 1.7
        Private _curEta As Double = 1.7
        ''' <summary>
        ''' Setters of these nullable inputs keep the old value when given zero or a negative
        ''' number, but accept Nothing to clear them.
        ''' </summary>
        Private _quartzContent As Double?
        Private _porosity As Double?
        Private _curMethod As COTE_KONRAD_SOIL_TEXTURE = COTE_KONRAD_SOIL_TEXTURE.SILTY_CLAYEY_SOILS
        ''' <summary>
        ''' True prefers the solid conductivity as the estimation source and falls back to quartz
        ''' content when no solid value is set; the flag is ignored when lab data is used.
        ''' </summary>
        Private _bySolidCond As Boolean = False
        Private _solidLamba As Double?
        ''' <summary>
        ''' When True, the three lab conductivities replace the estimated dry and saturated values.
        ''' </summary>
        Private _isLabDataForDryAndSatConductivity As Boolean = False
        Private _dryLabConductivity As Double?
        Private _unfrozenSatLabConductivity As Double?
        Private _frozenSatLabConductivity As Double?
        Private _TransitionWidth As Double = DefaultConstantTransitionWidth

        Public Const DefaultConstantTransitionWidth As Double = 0.01

        Public Property TransitionWidth As Double
            Get
                Return _TransitionWidth
            End Get
            Set(value As Double)
                ' A zero or negative width falls back to 0.01 so the logistic blend keeps a
                ' positive divisor; setting -2, for example, stores 0.01.
                _TransitionWidth = value
                If Not IsTransitionWidthValid() Then _TransitionWidth = DefaultConstantTransitionWidth
            End Set
        End Property

        Public Function IsTransitionWidthValid() As Boolean
            Return TransitionWidth > 0
        End Function

        ''' <summary>
        ''' Blends frozen and unfrozen conductivity with a logistic step s = 1/(1+exp(-(T-c)/w)),
        ''' returning (1-s)*frozen + s*unfrozen. The center c sits five transition widths below the
        ''' material's freezing point, or at 0 when none is set, and w is 0.65 of the width. With
        ''' freezing point 0 and width 0.01: c = -0.05 and w = 0.0065. At T = -0.05, s = 0.5; at T =
        ''' 0, s ≈ 0.9995; at T = -0.1, s ≈ 0.0005.
        ''' </summary>
        Private Function SimulatedSWAGEFunction(ByVal currentMaterial As SOIL_SVHEAT, ByVal inputValue As Double, ByVal frozenValue As Double, ByVal unfrozenValue As Double) As Double?()
            Dim frozenCond As Double? = New Double?(frozenValue)
            Dim unfrozenCond As Double? = New Double?(unfrozenValue)
            Dim newSWAGE_center As Double = 0.0
            Dim newSWAGE_width As Double
            Dim newSmoothFunctionVaue As Double
            Dim SWAGEResult(1) As Double?
            Dim simulatedUnFrozenFun As Double?
            Dim simulatedFrozenFun As Double?
            Dim result As Double?


            If currentMaterial.SoilFreezingPoint IsNot Nothing Then
                newSWAGE_center = currentMaterial.SoilFreezingPoint - 5 * TransitionWidth
            End If

            newSWAGE_width = TransitionWidth
            ' Keeps the exponent's divisor nonzero if the field holds 0 without having passed
            ' through the setter.
            If newSWAGE_width = 0.0 Then
                newSWAGE_width = DefaultConstantTransitionWidth
            End If
            newSWAGE_width = 0.65 * newSWAGE_width
            ' Far below the center Math.Exp overflows to infinity and s becomes 0, so the frozen
            ' value comes back without an exception.
            newSmoothFunctionVaue = 1.0 / (1.0 + Math.Exp(-(inputValue - newSWAGE_center) / newSWAGE_width))

            '''The value of unfrozen part gradually decreases along with the temperature decreases
            simulatedUnFrozenFun = (1.0 - newSmoothFunctionVaue) * frozenCond
            '''The value of unfrozen part gradually increases along with the temperature decreases
            simulatedFrozenFun = newSmoothFunctionVaue * unfrozenCond
            'Return the sum of the partial effects from the ice content and liquid content 
            result = simulatedUnFrozenFun + simulatedFrozenFun
            ' Both slots receive the same blended value, because the block below repeats the same
            ' computation.
            SWAGEResult(0) = result


            '''The value of unfrozen part gradually decreases along with the temperature decreases
            simulatedUnFrozenFun = (1.0 - newSmoothFunctionVaue) * frozenCond
            '''The value of unfrozen part gradually increases along with the temperature decreases
            simulatedFrozenFun = newSmoothFunctionVaue * unfrozenCond
            'Return the sum of the partial effects from the ice content and liquid content 
            result = simulatedUnFrozenFun + simulatedFrozenFun
            SWAGEResult(1) = result

            SimulatedSWAGEFunction = SWAGEResult

        End Function

        Public Sub New()

        End Sub

        Public Property IsLabDataForDryAndSatConductivity As Boolean
            Get
                Return _isLabDataForDryAndSatConductivity
            End Get
            Set(ByVal Value As Boolean)
                _isLabDataForDryAndSatConductivity = Value

            End Set
        End Property

        Public Property DryLabConductivity As Double?
            Get
                Return _dryLabConductivity
            End Get
            Set(ByVal Value As Double?)
                _dryLabConductivity = Value

            End Set
        End Property


        Public Property UnfrozenSatLabConductivity As Double?
            Get
                Return _unfrozenSatLabConductivity
            End Get
            Set(ByVal Value As Double?)
                _unfrozenSatLabConductivity = Value

            End Set
        End Property

        Public Property FrozenSatLabConductivity As Double?
            Get
                Return _frozenSatLabConductivity
            End Get
            Set(ByVal Value As Double?)
                _frozenSatLabConductivity = Value

            End Set
        End Property

        Public Property IsBySolidConduct As Boolean
            Get
                Return _bySolidCond
            End Get
            Set(value As Boolean)
                _bySolidCond = value

            End Set
        End Property
        'SVHEAT is selected when calculating the heat flow
        Public Property SoilQuartzContent As Double?
            Get
                Return _quartzContent
            End Get
            Set(value As Double?)
                If Not value.HasValue OrElse value.Value > 0.0 Then _quartzContent = value

            End Set
        End Property

        Public Property Porosity As Double?
            Get
                Return _porosity
            End Get
            Set(value As Double?)
                If Not value.HasValue OrElse value.Value > 0.0 Then _porosity = value

            End Set
        End Property

        Public Property curMethod As COTE_KONRAD_SOIL_TEXTURE
            Get
                Return _curMethod
            End Get
            Set(value As COTE_KONRAD_SOIL_TEXTURE)
                _curMethod = value

            End Set
        End Property

        Public Property SolidConductivity As Double?
            Get
                Return _solidLamba
            End Get
            Set(value As Double?)
                If Not value.HasValue OrElse value.Value > 0.0 Then _solidLamba = value

            End Set
        End Property

        ''' <summary>
        ''' Returns early when neither the unit system nor the time unit changes; otherwise it
        ''' rescales each stored conductivity that has a value. Quartz content and porosity are
        ''' fractions and stay as they are.
        ''' </summary>
        Public Sub ConvertUnit(ByVal oldUnit As UNIT_TYPE, ByVal oldTimeUnit As String, ByVal newUnit As UNIT_TYPE, ByVal newTimeUnit As String)

            If oldUnit = newUnit AndAlso oldTimeUnit = newTimeUnit Then Exit Sub

            If SolidConductivity.HasValue Then SolidConductivity = UNITS.ConvertUnitsWithTime(GlobalSettings.SYMENIA_SOFTWARE.SVHEAT, "conductivity",
                                                                                        oldUnit, newUnit, oldTimeUnit, newTimeUnit, SolidConductivity.Value)

            If DryLabConductivity.HasValue Then DryLabConductivity = UNITS.ConvertUnitsWithTime(GlobalSettings.SYMENIA_SOFTWARE.SVHEAT, "conductivity",
                                                                                  oldUnit, newUnit, oldTimeUnit, newTimeUnit, DryLabConductivity.Value)

            If UnfrozenSatLabConductivity.HasValue Then UnfrozenSatLabConductivity = UNITS.ConvertUnitsWithTime(GlobalSettings.SYMENIA_SOFTWARE.SVHEAT, "conductivity",
                                                                                  oldUnit, newUnit, oldTimeUnit, newTimeUnit, UnfrozenSatLabConductivity.Value)

            If FrozenSatLabConductivity.HasValue Then FrozenSatLabConductivity = UNITS.ConvertUnitsWithTime(GlobalSettings.SYMENIA_SOFTWARE.SVHEAT, "conductivity",
                                                                                  oldUnit, newUnit, oldTimeUnit, newTimeUnit, FrozenSatLabConductivity.Value)

        End Sub

        ''' <summary>
        ''' Checks only the inputs the selected path needs and shows an error message box for each
        ''' one that is missing. In estimation mode it checks either solid conductivity or quartz
        ''' content, as IsBySolidConduct selects. In lab mode it checks all three lab values.
        ''' </summary>
        Public Function Validate(ByVal materialName As String) As Boolean
            Dim result As Boolean = True
            If Not IsLabDataForDryAndSatConductivity Then
                'using the equations in Johansen, Coté and Konrad to estimate the thermal conductivity
                If IsBySolidConduct Then
                    'source is SVFLUX
                    If Not SolidConductivity.HasValue Then
                        MessageBox.Show(GlobalSettings.Language.Translate("MissingThermalConductivityOfSolidPhaseForMaterial{param1}", materialName), GlobalSettings.Language.Translate("TR_ErrorInInput"), MessageBoxButtons.OK, MessageBoxIcon.Error)
                        Return result
                    End If

                Else
                    'source is SVHEAT only
                    If Not SoilQuartzContent.HasValue Then
                        MessageBox.Show(GlobalSettings.Language.Translate("MissingQuartzContentForMaterial{param1}", materialName), GlobalSettings.Language.Translate("TR_ErrorInInput"), MessageBoxButtons.OK, MessageBoxIcon.Error)
                        Return result
                    End If
                End If
            Else
                If DryLabConductivity Is Nothing Then
                    MessageBox.Show(GlobalSettings.Language.Translate("MissingDryThermalConductivityDataForJohansenApproachForMaterial{param1}", materialName), GlobalSettings.Language.Translate("TR_ErrorInInput"), MessageBoxButtons.OK, MessageBoxIcon.Error)
                End If

                If UnfrozenSatLabConductivity Is Nothing Then
                    MessageBox.Show(GlobalSettings.Language.Translate("MissingUnfrozenSaturatedThermalConductivityDataForJohansenApproachForMaterial{param1}", materialName), GlobalSettings.Language.Translate("TR_ErrorInInput"), MessageBoxButtons.OK, MessageBoxIcon.Error)
                End If

                If FrozenSatLabConductivity Is Nothing Then
                    MessageBox.Show(GlobalSettings.Language.Translate("MissingFrozenSaturatedThermalConductivityDataForJohansenApproachForMaterial{param1}", materialName), GlobalSettings.Language.Translate("TR_ErrorInInput"), MessageBoxButtons.OK, MessageBoxIcon.Error)
                End If

            End If

            Return result
        End Function
        ''' <summary>
        ''' Calculates the thermal conductivity based on Johansen, Coté and Konrad approach (1987)
        ''' </summary>
        ''' <param name="temperature">The temperature at which the thermal conductivity will be calculated.</param>
        ''' <param name="waterContent">volumetric water content (soil susction dependent in svheat, soil moisture content dependent in svflux)</param>
        ''' <param name="porosity">If the thermal conductivity in svheat, the porosity value is passed. If the thermal conductivity is in svflux, the denstiy of soil is passed</param>
        ''' <returns>The thermal conductivity value in the unsaturated porous medium.</returns>
        ''' This function returns a nullable double array. The first element is reserved for 
        ''' the unfrozen conductivity value and the second element for the frozen conductivity.
        Public Function CalculateThermalConductivity(ByVal svDataSource As SYMENIAFrontEndModelSource, curMaterial As SOIL_SVHEAT, ByVal temperature As Double, waterContent As Double, porosity As Double) As Double?()
            Dim dryThermalConduct As Double 'the dry thermal conductivity of the porous medium
            Dim unFrozenThermalConduct As Double 'the thermal conductivity of the porous medium in unfrozen state
            Dim frozenThermalConduct As Double 'the thermal conductivity of the porous medium in frozen state
            Dim solidThermalConduct As Double 'the thermal conductivity of quartz assuming the solid material carrying the heat only
            ' Holds the value from CalculateUVWC first, then is overwritten with the relative
            ' saturation.
            Dim oVWC As Double 'relative saturation
            Dim unFrozenKappa, frozenKappa As Double
            Dim unFrozenLambda, frozenLambda As Double 'the normailized thermal conductivity (The thermal conductivity divided by the differnce 
            'between the thermal conductivity in saturated state and dry conditions
            Dim unfrozenLambda_Result As Double  'the calculated unfrozen thermal conductivity
            Dim frozenLambda_Result As Double  'the calculated frozen thermal conductivity
            Dim LambdaTestConvert As Double
            Dim UR_TestConvert As Double

            'we need to have a fallback if there is not enough data to calculate
            If Not IsLabDataForDryAndSatConductivity AndAlso (Not SoilQuartzContent.HasValue AndAlso Not SolidConductivity.HasValue) Then
                Return Nothing
            ElseIf IsLabDataForDryAndSatConductivity AndAlso (Not DryLabConductivity.HasValue OrElse Not FrozenSatLabConductivity.HasValue OrElse Not UnfrozenSatLabConductivity.HasValue) Then
                Return Nothing
            End If

            ' Converting 1.0 yields factors. LambdaTestConvert takes conductivities from the
            ' model's units to metric per second, and UR_TestConvert takes the results back.
            LambdaTestConvert = UNITS.ConvertUnitsWithTime(GlobalSettings.SYMENIA_SOFTWARE.SVHEAT, "Conductivity", svDataSource.GlobalModelSettings.UnitType, UNIT_TYPE.METRIC, svDataSource.GlobalModelSettings.UnitS.time, "s", 1.0, "")

            UR_TestConvert = UNITS.ConvertUnitsWithTime(GlobalSettings.SYMENIA_SOFTWARE.SVHEAT, "conductivity", UNIT_TYPE.METRIC, svDataSource.GlobalModelSettings.UnitType, "s", svDataSource.GlobalModelSettings.UnitS.time, 1.0, "")

            ' Sets kappa, chi and eta for the texture; medium and fine sand, for example, gives
            ' kappa 3.55 unfrozen and 0.95 frozen, chi 0.75 and eta 1.2.
            Select Case _curMethod
                Case COTE_KONRAD_SOIL_TEXTURE.GRAVEL_COARSE_SANDS
                    _curKappaFrozen = 1.7
                    _curKappaUnfrozen = 4.6
                    _curChi = 1.7
                    _curEta = 1.8
                Case COTE_KONRAD_SOIL_TEXTURE.MEDIDUM_AND_FINE_SAND
                    _curKappaFrozen = 0.95
                    _curKappaUnfrozen = 3.55
                    _curChi = 0.75
                    _curEta = 1.2
                Case COTE_KONRAD_SOIL_TEXTURE.ORGANIC_FIBROUS_SOILS_PEATS
                    _curKappaFrozen = 0.25
                    _curKappaUnfrozen = 0.6
                    _curChi = 0.3
                    _curEta = 0.87
                Case COTE_KONRAD_SOIL_TEXTURE.SILTY_CLAYEY_SOILS
                    _curKappaFrozen = 0.85
                    _curKappaUnfrozen = 1.9
                    _curChi = 0.75
                    _curEta = 1.2
            End Select

            If Not IsLabDataForDryAndSatConductivity Then
                If IsBySolidConduct AndAlso SolidConductivity.HasValue Then
                    ' User-supplied solid conductivity is in model units, so it is moved to metric
                    ' per second.
                    solidThermalConduct = SolidConductivity.Value * LambdaTestConvert
                Else
                    If SoilQuartzContent.HasValue Then
                        ' Geometric mean of 7.7 for the quartz fraction and 2 or 3 for the other
                        ' minerals, already in metric units. Quartz 0.5 gives 7.7^0.5 * 2^0.5 ≈
                        ' 3.92; quartz 0.1 gives 7.7^0.1 * 3^0.9 ≈ 3.30.
                        If _quartzContent.Value > 0.2 Then
                            solidThermalConduct = 7.7 ^ _quartzContent.Value * 2 ^ (1 - _quartzContent.Value)
                        Else
                            solidThermalConduct = 7.7 ^ _quartzContent.Value * 3 ^ (1 - _quartzContent.Value)
                        End If
                    End If

                End If

                ' The value from CalculateUVWC serves as the liquid-water share of the pore space
                ' in the frozen saturated conductivity below.
                oVWC = curMaterial.CalculateUVWC(svDataSource, temperature, waterContent, porosity, Nothing)
                Dim dTemp As Double = temperature
                Dim CAT61 As Double
                ' The ice polynomial is evaluated on a converted temperature when the model is
                ' imperial.
                If svDataSource.GlobalModelSettings.UnitType = UNIT_TYPE.IMPERIAL Then dTemp = UNITS.ConvertUnits("temperature", True, temperature)
                CAT61 = svDataSource.GlobalModelSettings.HeatModelSettings.WaterThermalConductivity * LambdaTestConvert
                ' frozenKappa temporarily holds ice conductivity as a quadratic in temperature:
                ' 2.1932 at 0 and about 2.293 at -10. It is overwritten with the frozen kappa
                ' factor further down.
                frozenKappa = 2.1932 - 0.0097 * dTemp + 0.00003 * dTemp * dTemp
                ' Saturated conductivities are geometric means over the phases. With porosity 0.4,
                ' water 0.6 and solid 3.92, the unfrozen value is 0.6^0.4 * 3.92^0.6 ≈ 1.85. The
                ' frozen form splits the pore exponent between ice (porosity minus liquid water)
                ' and water.
                unFrozenThermalConduct = CAT61 ^ porosity * solidThermalConduct ^ (1 - porosity)
                frozenThermalConduct = frozenKappa ^ (porosity - oVWC) * solidThermalConduct ^ (1 - porosity) * CAT61 ^ oVWC
                ' Dry conductivity is chi*10^(-eta*porosity); silty or clayey soil with porosity
                ' 0.4 gives 0.75*10^-0.48 ≈ 0.25.
                dryThermalConduct = _curChi * 10 ^ (-_curEta * porosity)
            Else
                'thermal conductivity value supplied by user
                dryThermalConduct = DryLabConductivity * LambdaTestConvert
                unFrozenThermalConduct = UnfrozenSatLabConductivity * LambdaTestConvert
                frozenThermalConduct = FrozenSatLabConductivity * LambdaTestConvert
            End If

            'calculate the relative saturation
            oVWC = waterContent / porosity
            ' The factor kappa*Sr/(1+(kappa-1)*Sr) runs from 0 when dry to 1 when saturated; with
            ' kappa 1.9 and Sr 0.5 it is 0.95/1.45 ≈ 0.655.
            unFrozenKappa = _curKappaUnfrozen * oVWC / (1 + (_curKappaUnfrozen - 1) * oVWC)
            frozenKappa = _curKappaFrozen * oVWC / (1 + (_curKappaFrozen - 1) * oVWC)
            ' Interpolates between dry and saturated conductivity. Continuing the examples,
            ' (1.85-0.25)*0.655+0.25 ≈ 1.30 in metric units before UR_TestConvert rescales it.
            unFrozenLambda = (unFrozenThermalConduct - dryThermalConduct) * unFrozenKappa + dryThermalConduct
            frozenLambda = (frozenThermalConduct - dryThermalConduct) * frozenKappa + dryThermalConduct
            unfrozenLambda_Result = unFrozenLambda * UR_TestConvert
            frozenLambda_Result = frozenLambda * UR_TestConvert
            ' The frozen value goes before the unfrozen one to match the helper's parameter order;
            ' both returned slots hold the blended value.
            Return SimulatedSWAGEFunction(curMaterial, temperature, frozenLambda_Result, unfrozenLambda_Result)

        End Function
    End Class

    <Serializable()>
    Public Class PermReduction


    End Class
    <Serializable()>
    Public Class SWCCBasedPermReduction
        Dim condReduction As New PermReduction

        ''' <summary>
        ''' Performs no checks and returns True for any material name.
        ''' </summary>
        Public Function Validate(ByVal materialName As String) As Boolean
            Return True
        End Function
    End Class


End Namespace
