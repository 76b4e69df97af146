' Three thermal-conductivity models for soil materials, each with Validate,
' CalculateThermalConductivity and ConvertUnit. Each CalculateThermalConductivity returns a
' two-element nullable array whose first slot is documented for the unfrozen value and second for
' the frozen value. The De Vries model computes both states as phase-weighted averages and blends
' them with a logistic curve around the freezing point, giving both slots the blended value. The
' linear-in-temperature and square-root-of-saturation models put one number in both slots.
' ConvertUnit rescales stored conductivities, temperatures and coefficients when the unit system
' or time unit changes.
Imports SYMENIA.Models
Imports SYMENIA.SVSFEModels.GeneralDEF
Imports SYMENIA.SYMENIAUtilities


Namespace SVSFEModels.Materials.SVHeat

    ''' <summary>
    ''' Implements the equations of the De Vries approach (1963) for calculating the thermal conductivity in unsaturated porous media
    ''' </summary>
    <Serializable()>
    Public Class DeVriesThermalConductivity
        ''' <summary>
        ''' Phase conductivities are kept in the model's units; setters keep the previous value when
        ''' given zero or a negative number, and accept Nothing.
        ''' </summary>
        Private solidLamba, dryAirLamba, liquidLamba As Double?
        Private solidDepolar, liquidDepolar, airDepolar As Double
        Private _TransitionWidth As Double = DefaultConstantTransitionWidth

        Public Const DefaultConstantTransitionWidth As Double = 0.01
        Public Sub New()
            ' One third each is the depolarization of a sphere, where the three factors sum to 1.
            solidDepolar = 1 / 3
            liquidDepolar = 1 / 3
            airDepolar = 1 / 3
        End Sub

        ''' <summary>
        ''' Depolarization factors are stored and returned as given, with no range check.
        ''' </summary>
        Public Property SolidPhaseDepolar As Double
            Get
                Return solidDepolar
            End Get
            Set(value As Double)
                solidDepolar = value
            End Set
        End Property

        Public Property LiquidPhaseDepolar As Double
            Get
                Return liquidDepolar
            End Get
            Set(value As Double)
                liquidDepolar = value
            End Set
        End Property

        Public Property AirPhaseDepolar As Double
            Get
                Return airDepolar
            End Get
            Set(value As Double)
                airDepolar = value
            End Set
        End Property

        Public Property LiquidConductivity As Double?
            Get
                Return liquidLamba
            End Get
            Set(value As Double?)
                If Not value.HasValue OrElse value.Value > 0.0 Then liquidLamba = value
            End Set
        End Property

        Public Property SolidConductivity As Double?
            Get
                Return solidLamba
            End Get
            Set(value As Double?)
                If Not value.HasValue OrElse value.Value > 0.0 Then solidLamba = value
            End Set
        End Property

        Public Property DryAirConductivity As Double?
            Get
                Return dryAirLamba
            End Get
            Set(value As Double?)
                If Not value.HasValue OrElse value.Value > 0.0 Then dryAirLamba = value
            End Set
        End Property

        Public Property TransitionWidth As Double
            Get
                Return _TransitionWidth
            End Get
            Set(value As Double)
                _TransitionWidth = value
                ' A zero or negative width falls back to 0.01 so the logistic blend keeps a
                ' positive divisor.
                If Not IsTransitionWidthValid() Then _TransitionWidth = DefaultConstantTransitionWidth
            End Set
        End Property

        Public Function IsTransitionWidthValid() As Boolean
            Return TransitionWidth > 0
        End Function

        ''' <summary>
        ''' Logistic blend of frozen and unfrozen values, s = 1/(1+exp(-(T-c)/(0.65*width))), with c
        ''' five widths below the freezing point, or 0 without one. With freezing point 0 and width
        ''' 0.02: c = -0.1 and the scaled width is 0.013. At T = -0.1 the result is the mean of the
        ''' two values, and by T = 0 it is almost fully the unfrozen value.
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
            If newSWAGE_width = 0.0 Then
                newSWAGE_width = DefaultConstantTransitionWidth
            End If
            newSWAGE_width = 0.65 * newSWAGE_width
            ' When Math.Exp overflows far below the center, s becomes 0 and the frozen value is
            ' returned without an exception.
            newSmoothFunctionVaue = 1.0 / (1.0 + Math.Exp(-(inputValue - newSWAGE_center) / newSWAGE_width))

            '''The value of unfrozen part gradually decreases along with the temperature decreases
            simulatedUnFrozenFun = (1.0 - newSmoothFunctionVaue) * frozenCond
            '''The value of unfrozen part gradually increases along with the temperature decreases
            simulatedFrozenFun = newSmoothFunctionVaue * unfrozenCond
            'Return the sum of the partial effects from the ice content and liquid content 
            result = simulatedUnFrozenFun + simulatedFrozenFun
            ' Both slots receive the same value because the block below repeats the same blend.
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
        ''' <summary>
        ''' Calculates the thermal conductivity based on De Vries approach (1963)
        ''' </summary>
        ''' <param name="svDataSource"></param>
        ''' <param name="currentMaterial">The current soil material</param>
        ''' <param name="temperature">The temperature at which the thermal conductivity will be calculated.</param>
        ''' <param name="vwc">Volumetric Water Content</param>
        ''' <param name="satVWC">Porosity</param>
        ''' <returns>The thermal conductivity value in the unsaturated porous medium.</returns>
        ''' This function returns a nullable double array. The first element is reserved for 
        ''' the unfrozen conductivity value and the second element for the frozen conductivity.
        Public Function CalculateThermalConductivity(ByVal svDataSource As SYMENIAFrontEndModelSource, currentMaterial As SOIL_SVHEAT, ByVal temperature As Double, ByVal vwc As Double, ByVal satVWC As Double) As Double?()

            ' Returns Nothing when any of the three phase conductivities is missing, so callers
            ' must handle an absent array.
            If Not SolidConductivity.HasValue OrElse Not LiquidConductivity.HasValue OrElse Not DryAirConductivity.HasValue Then Return Nothing

            ' SAT is the relative saturation and AIR the air-filled fraction of the whole volume;
            ' porosity 0.4 with water 0.2 gives SAT = 0.5 and AIR = 0.2. Zero porosity makes SAT
            ' Infinity or NaN.
            Dim SAT As Double = vwc / satVWC
            Dim AIR As Double = satVWC - vwc
            ' The air-pocket shape factor grows with saturation, and the third factor is chosen so
            ' that 2*junk + junk_airwater = 1. At SAT 0.5, junk ≈ 0.184 and junk_airwater ≈ 0.632.
            Dim junk As Double = 0.035 + 0.2983 * SAT  ' (12) in De Vries's original paper
            Dim junk_airwater As Double = 1.0 - 2 * junk  ' (14b)
            Dim temperatureConverted As Double = temperature
            Dim solidThermalCond As Double
            Dim waterThermalCond As Double
            Dim iceThermalCond As Double
            Dim dryAirThermalConduct As Double
            Dim unFrozenWaterShapeFactor As Double
            Dim frozenWaterShapeFactor As Double
            Dim unFrozenWaterThemalCondResult As Double
            Dim frozenWaterThemalCondResult As Double
            Dim waterContent As Double
            Dim thermalConductivity(1) As Double?

            ' convert units to SI
            'Ra-27412 convert temperature backward
            If svDataSource.GlobalModelSettings.UnitType = UNIT_TYPE.IMPERIAL Then
                ' Only the ice polynomial uses the converted temperature; the original temperature
                ' still goes to CalculateUVWC and to the logistic blend.
                temperatureConverted = UNITS.ConvertUnits("temperature", True, temperature)
            End If

            ' The stored conductivities are used unconverted, in the model's units.
            solidThermalCond = SolidConductivity

            waterThermalCond = LiquidConductivity

            ' Originally given as W/cm K below deg. C; fixed at 273.15
            iceThermalCond = (2.1932 - 0.0097 * temperatureConverted + 0.00003 * (temperatureConverted) * (temperatureConverted)) *
                    UNITS.ConvertUnitsWithTime(GlobalSettings.SYMENIA_SOFTWARE.SVHEAT, "conductivity",
                                               1, svDataSource.GlobalModelSettings.UnitType,
                                               "s", svDataSource.GlobalModelSettings.UnitS.time, 1.0, "")

            ' dry air.  Fixed at 21 deg. C
            dryAirThermalConduct = DryAirConductivity

            ' shape factors
            '       These are averages between values of 0 and 1 showing the 
            '       influence of the other phases.
            ' Total water
            unFrozenWaterShapeFactor = (1.0 / 3.0) * ((2.0 / (1.0 + (solidThermalCond / waterThermalCond - 1.0) * 0.125)) + (1.0 / (1.0 + (solidThermalCond / waterThermalCond - 1.0) * 0.75)))
            frozenWaterShapeFactor = (1.0 / 3.0) * ((2.0 / (1.0 + (solidThermalCond / iceThermalCond - 1.0) * 0.125)) + (1.0 / (1.0 + (solidThermalCond / iceThermalCond - 1.0) * 0.75)))

            ' Weight of air relative to water using the saturation-dependent air shapes; with air
            ' 0.026, water 0.6 and SAT 0.5 it is about (2/0.824 + 1/0.396)/3 ≈ 1.65.
            unFrozenWaterThemalCondResult = (1.0 / 3.0) * ((2.0 / (1.0 + (dryAirThermalConduct / waterThermalCond - 1.0) * junk)) + (1.0 / (1.0 + (dryAirThermalConduct / waterThermalCond - 1.0) * junk_airwater)))
            frozenWaterThemalCondResult = (1.0 / 3.0) * ((2.0 / (1.0 + (dryAirThermalConduct / iceThermalCond - 1.0) * junk)) + (1.0 / (1.0 + (dryAirThermalConduct / iceThermalCond - 1.0) * junk_airwater)))

            ' The unfrozen value is the weighted mean of water (weight 1), air and solid over
            ' their volume fractions, with the solid fraction taken as 1 minus porosity.
            ' Continuing the example with porosity 0.4 and water 0.2: numerator 0.12 +
            ' 1.65*0.2*0.026 + 0.528*0.6*3 ≈ 1.079, denominator 0.2 + 0.33 + 0.317 ≈ 0.847, so
            ' about 1.27.
            thermalConductivity(0) = (vwc * waterThermalCond + unFrozenWaterThemalCondResult * AIR * dryAirThermalConduct + unFrozenWaterShapeFactor * (1 - satVWC) * solidThermalCond) /
                (vwc + unFrozenWaterThemalCondResult * AIR + unFrozenWaterShapeFactor * (1 - satVWC))

            ' The value from CalculateUVWC stays liquid in the frozen state and the rest of vwc
            ' counts as ice; the denominator keeps weight 1 for both.
            waterContent = currentMaterial.CalculateUVWC(svDataSource, temperature, vwc, satVWC, Nothing)

            thermalConductivity(1) = ((vwc - waterContent) * iceThermalCond + waterContent * waterThermalCond + frozenWaterThemalCondResult * AIR * dryAirThermalConduct + frozenWaterShapeFactor * (1 - satVWC) * solidThermalCond) /
                (vwc + frozenWaterThemalCondResult * AIR + frozenWaterShapeFactor * (1 - satVWC))

            ' The frozen value goes first to match the helper's parameter order.
            Return SimulatedSWAGEFunction(currentMaterial, temperature, thermalConductivity(1), thermalConductivity(0))
        End Function

        ''' <summary>
        ''' Each check logs to ErrorReportFactory and then throws, so only the first missing or
        ''' negative conductivity is reported. The method either throws or returns True.
        ''' </summary>
        Public Function Validate(ByVal materialName As String) As Boolean
            Dim result As Boolean = True
            If Not SolidConductivity.HasValue OrElse SolidConductivity.Value < 0 Then
                ErrorReportFactory.addError(GlobalSettings.SYMENIA_SOFTWARE.SVHEAT, "missing_deVries_solid_thermal_conductivity", "SVHEAT material",
                      GlobalSettings.Language.Translate("MissingThermalConductivityOfSolidPhaseForMaterial{param1}", materialName),
                      GlobalSettings.Language.Translate("EditThermalConductInSVHeatMaterialProperties"))
                result = False
                Throw New Exception(GlobalSettings.Language.Translate("MissingThermalConductivityOfSolidPhaseForMaterial{param1}", materialName))

            End If

            If Not LiquidConductivity.HasValue OrElse LiquidConductivity.Value < 0 Then
                ErrorReportFactory.addError(GlobalSettings.SYMENIA_SOFTWARE.SVHEAT, "missing_deVries_liquid_thermal_coductivity", "SVHEAT material",
                     GlobalSettings.Language.Translate("MissingThermalConductivityOfLiquidPhaseForMaterial{param1}", materialName),
                      GlobalSettings.Language.Translate("EditThermalConductInSVHeatMaterialProperties"))
                result = False
                Throw New Exception(GlobalSettings.Language.Translate("MissingThermalConductivityOfLiquidPhaseForMaterial{param1}", materialName))
            End If

            If Not DryAirConductivity.HasValue OrElse DryAirConductivity.Value < 0 Then
                ErrorReportFactory.addError(GlobalSettings.SYMENIA_SOFTWARE.SVHEAT, "missing_deVries_air_thermal_coductivity", "SVHEAT material",
                       GlobalSettings.Language.Translate("MissingThermalConductivityOfDryAirForMaterial{param1}", materialName),
                      GlobalSettings.Language.Translate("EditThermalConductInSVHeatMaterialProperties"))
                result = False
                Throw New Exception(GlobalSettings.Language.Translate("MissingThermalConductivityOfDryAirForMaterial{param1}", materialName))

            End If

            Return result

        End Function

        ''' <summary>
        ''' Returns early when nothing changed; otherwise it rescales each conductivity that has a
        ''' value. The depolarization factors are dimensionless and stay as they are.
        ''' </summary>
        Public Sub ConvertUnit(ByVal oldUnit As UNIT_TYPE, ByVal oldTimeUnit As String, ByVal newUnit As UNIT_TYPE, ByVal newTimeUnit As String)

            If oldUnit = newUnit AndAlso oldTimeUnit = newTimeUnit Then Exit Sub

            If SolidConductivity.HasValue Then SolidConductivity = UNITS.ConvertUnitsWithTime(GlobalSettings.SYMENIA_SOFTWARE.SVHEAT, "conductivity",
                                                                                         oldUnit, newUnit, oldTimeUnit, newTimeUnit, SolidConductivity.Value)
            If DryAirConductivity.HasValue Then DryAirConductivity = UNITS.ConvertUnitsWithTime(GlobalSettings.SYMENIA_SOFTWARE.SVHEAT, "conductivity",
                                                                                         oldUnit, newUnit, oldTimeUnit, newTimeUnit, DryAirConductivity.Value)
            If LiquidConductivity.HasValue Then LiquidConductivity = UNITS.ConvertUnitsWithTime(GlobalSettings.SYMENIA_SOFTWARE.SVHEAT, "conductivity",
                                                                                         oldUnit, newUnit, oldTimeUnit, newTimeUnit, LiquidConductivity.Value)

        End Sub

    End Class

    ''' <summary>
    ''' Implements the linear temperature dependent thermal conductivity
    ''' </summary>
    <Serializable()>
    Public Class LinearTempDependentConductivity
        ''' <summary>
        ''' 20 and 68 are the same temperature on the Celsius and Fahrenheit scales.
        ''' </summary>
        Public Const METRIC_REF_TEMPERATURE As Single = 20.0
        Public Const IMPERIAL_REF_TEMPERATURE As Single = 68.0
        Private _refTemperature As Double?
        Private _refConductivity As Double?
        Private _linearCoef As Double?

        Public Sub New()

        End Sub

        ''' <summary>
        ''' Reference temperature and conductivity are stored without range checks; ConvertUnit
        ''' moves them with the model's units.
        ''' </summary>
        Public Property RefTemperature As Double?
            Get
                Return _refTemperature
            End Get
            Set(ByVal Value As Double?)
                _refTemperature = Value
            End Set
        End Property


        Public Property RefConductivity As Double?
            Get
                Return _refConductivity
            End Get
            Set(ByVal Value As Double?)
                _refConductivity = Value
            End Set
        End Property
        ''' <summary>
        ''' Gets/Sets the linear coefficient (dλ/dT). The unit of this factor depends on the temperature unit.
        '''               For SI unit system, dλ/dT has the unit of W/m/K^2
        '''               For IP unit system, dλ/dT has the unit of W/ft/R^2
        ''' </summary>
        ''' <returns>The linear coefficent (dλ/dT).</returns>
        Public Property LinearCoef As Double?
            Get
                Return _linearCoef
            End Get
            Set(ByVal Value As Double?)
                _linearCoef = Value
            End Set
        End Property
        ''' <summary>
        ''' Calculates the thermal conductivity based on linear temperature dependent approach
        ''' </summary>
        ''' <param name="temperature">The temperature at which the thermal conductivity will be calculated.</param>
        ''' <returns>The thermal conductivity value in the unsaturated porous medium.</returns>
        ''' This function returns a nullable double array. The first element is reserved for 
        ''' the unfrozen conductivity value and the second element for the frozen conductivity.
        Public Function CalculateThermalConductivity(currentMaterial As SOIL_SVHEAT, ByVal temperature As Double) As Double?()
            Dim thermalConductivity As Double
            If Not Validate("") Then Return Nothing

            thermalConductivity = RefConductivity.Value + LinearCoef.Value * (temperature - RefTemperature.Value)

            Return New Double?() {thermalConductivity, thermalConductivity}

        End Function

        Public Function Validate(ByVal materialName As String) As Boolean

            If Not RefConductivity.HasValue Then
                Throw New SVMaterialException("Missing thermal conductivity at reference temperature for material: " & materialName)
            End If

            If Not LinearCoef.HasValue Then
                Throw New SVMaterialException("Missing the linear coefficiency for the temperature dependent thermal conductivity for material: " &
                                              materialName)

            End If
            Return True
        End Function


        Public Sub ConvertUnit(ByVal oldUnit As UNIT_TYPE, ByVal oldTimeUnit As String, ByVal newUnit As UNIT_TYPE, ByVal newTimeUnit As String)
            Dim isOldUnitMetric As Boolean
            Dim temperatureFactor, conductivityFactor As Single

            ' True when the old system is imperial; this flag is the direction argument passed to
            ' each temperature conversion.
            isOldUnitMetric = (oldUnit = UNIT_TYPE.IMPERIAL)

            If oldUnit <> newUnit Then
                ' Temperatures depend only on the unit system, not on the time unit.
                If RefTemperature.HasValue Then RefTemperature = UNITS.ConvertUnits("temperature", isOldUnitMetric, RefTemperature.Value)
            End If

            If oldUnit <> newUnit OrElse oldTimeUnit <> newTimeUnit Then
                If RefConductivity.HasValue Then RefConductivity = UNITS.ConvertUnitsWithTime(GlobalSettings.SYMENIA_SOFTWARE.SVHEAT, "conductivity",
                                                                                              oldUnit, newUnit, oldTimeUnit, newTimeUnit, RefConductivity.Value)

                If LinearCoef.HasValue Then
                    ' Converts a one-degree difference rather than a point, so the scale offset
                    ' cancels: Celsius to Fahrenheit gives 33.8 - 32 = 1.8. Without a unit-system
                    ' change the factor is 1.
                    temperatureFactor = If(oldUnit <> newUnit, UNITS.ConvertUnits("temperature", isOldUnitMetric, 1.0) - UNITS.ConvertUnits("temperature", isOldUnitMetric, 0.0), 1)

                    ' Factor from converting 1.0. Both factors are Single, so they carry
                    ' single-precision rounding into the Double coefficient.
                    conductivityFactor = UNITS.ConvertUnitsWithTime(GlobalSettings.SYMENIA_SOFTWARE.SVHEAT, "conductivity",
                                                                    oldUnit, newUnit, oldTimeUnit, newTimeUnit, 1.0)

                    ' The coefficient is conductivity per degree, so it is multiplied by the
                    ' conductivity factor and divided by the degree factor; 0.01 per Celsius
                    ' degree becomes 0.01*conductivityFactor/1.8 per Fahrenheit degree.
                    LinearCoef = LinearCoef.Value * conductivityFactor / temperatureFactor
                End If
            End If

        End Sub


    End Class

    <Serializable()>
    Public Class SatDependentConductivity
        Private _dryConductivity As Double?


        Private _saturatedConductivity As Double?

        Public Property DryConductivity As Double?
            Get
                Return _dryConductivity
            End Get
            Set(ByVal Value As Double?)
                _dryConductivity = Value
            End Set
        End Property

        Public Property SatConductivity As Double?
            Get
                Return _saturatedConductivity
            End Get
            Set(ByVal Value As Double?)
                _saturatedConductivity = Value
            End Set
        End Property

        ''' <summary>
        ''' Throws SVMaterialException on the first missing value instead of returning False, so a
        ''' call that completes always returns True.
        ''' </summary>
        Public Function Validate(ByVal materialName As String) As Boolean

            If Not DryConductivity.HasValue Then
                Throw New SVMaterialException("Missing dry thermal conductivity for material: " & materialName)

            End If


            If Not SatConductivity.HasValue Then
                Throw New SVMaterialException("Missing the saturated thermal conductivity for material: " & materialName)

            End If

            Return True
        End Function

        Public Function CalculateThermalConductivity(ByVal currentMaterial As SOIL_SVHEAT, ByVal saturation As Single) As Double?()

            Dim thermalConduct As Double
            If Not Validate("") Then
                Return Nothing
            End If
            ' Dry value plus the dry-to-saturated gap times the square root of saturation: dry
            ' 0.3, saturated 1.8 and saturation 0.25 give 0.3 + 1.5*0.5 = 1.05. The same value
            ' fills both slots, and a negative saturation makes Math.Sqrt return NaN.
            thermalConduct = DryConductivity.Value + (SatConductivity.Value - DryConductivity.Value) * Math.Sqrt(saturation)
            Return New Double?() {thermalConduct, thermalConduct}
        End Function


        Public Sub ConvertUnit(ByVal oldUnit As UNIT_TYPE, ByVal oldTimeUnit As String, ByVal newUnit As UNIT_TYPE, ByVal newTimeUnit As String)

            ' Returns early when nothing changed; otherwise it rescales both stored conductivities
            ' that have values.
            If oldUnit = newUnit AndAlso oldTimeUnit = newTimeUnit Then Exit Sub

            If DryConductivity.HasValue Then DryConductivity = UNITS.ConvertUnitsWithTime(GlobalSettings.SYMENIA_SOFTWARE.SVHEAT, "conductivity",
                                                                                          oldUnit, newUnit, oldTimeUnit, newTimeUnit, DryConductivity.Value)
            If SatConductivity.HasValue Then SatConductivity = UNITS.ConvertUnitsWithTime(GlobalSettings.SYMENIA_SOFTWARE.SVHEAT, "conductivity",
                                                                                          oldUnit, newUnit, oldTimeUnit, newTimeUnit, SatConductivity.Value)

        End Sub

    End Class

End Namespace
