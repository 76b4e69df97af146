' Fills in and normalizes the global model settings for the flux, chemistry, air-flow, heat and
' solid modules, and passes validation of the pseudo-3D model to that model. Each module routine
' does nothing unless the module is present and its settings object exists. Missing or zero values
' then receive defaults: metric models get the literal value, imperial models get the same literal
' passed through the unit converter. An imperial value still equal to the metric literal is
' treated as never converted and is replaced too. The flux, chemistry and air-flow routines all
' route their fluid records through one shared helper that fills density, pressure, molecular
' weight and viscosity fields.
Imports System.Xml.Serialization
Imports SYMENIA.SVSFEModels.GeneralDEF
Imports SYMENIA.ModelDef
Imports SYMENIA.FrontEndDef
Imports SYMENIA.CommonDEF
Imports SYMENIA.NamingFunctions
Imports SYMENIA.SVFinite
Imports SYMENIA.SVFiniteModeling
Imports SYMENIA.SVSFEModels.SEEP2D
Imports SYMENIA.SVSFEModels.EvneRa
Imports SYMENIA.SVSFEModels.SVFlux
Imports SYMENIA.SVSFEModels.SVSolid
Imports SYMENIA.SVSFEModels.SVChem
Imports SYMENIA.SVSFEModels.SVHeat
Imports SYMENIA.SVSFEModels.SVAirFlow
Imports SYMENIA.SVSFEModels.Materials
Imports SYMENIA.SVSFEModels.Materials.SVFluid
Imports SYMENIA.SVSFEModels.Materials.EvneRa
Imports SYMENIA.SVSFEModels.Materials.SVSolid
Imports SYMENIA.Lookups
Imports SYMENIA.SVFFiles
Imports SYMENIA.SVSFEModels.StructuralImprovements
Imports SYMENIA.SVSFEModels.StructuralImprovements.Seismic
Imports SYMENIA.SVSFEModels.SVChem.SoluteProperties
Imports StageProperty = SYMENIA.SVSFEModels.EvneRa.Common.StageProperty
Imports SYMENIA.SVSFEModels.Materials.SVHeat
Imports Utilities_MicrosoftOfflineCryptoLibrary

Namespace SVSFEModels
Partial Public Class SYMENIAFrontEndModelSource
  Inherits SYMENIADataSource


  ''' <summary>
  ''' Does nothing when no pseudo-3D model is attached; otherwise the model validates itself against
  ''' this data source.
  ''' </summary>
  Public Sub SYMENIAValidate_Pseudo3DModel()
    If Pseudo3DModel Is Nothing Then Return
    Pseudo3DModel.Validate(Me)
  End Sub

  ''' <summary>
  ''' Runs only when flux is present, apart from the PEST check at the end. The surface correction
  ''' rules are applied in order, so reordering them changes the final flags.
  ''' </summary>
  Private Sub SYMENIAValidate_SVFLUXModelOptions()
    If HasSVFlux() AndAlso GlobalModelSettings.FluxModelSettings IsNot Nothing Then
      ' Spatial variability is kept only for two-dimensional systems; any other system type has
      ' the type reset to None, while the variability object itself is left in place.
      If GlobalModelSettings.FluxModelSettings.SpatiaVariability IsNot Nothing AndAlso
          GlobalModelSettings.FluxModelSettings.SpatialVariabilityType <> EvneRa.Common.Constant.SPATIAL_VARIABILITY_TYPE.None AndAlso
          SystemType <> SYSTEM_TYPE.TWO_DIMMENSION Then GlobalModelSettings.FluxModelSettings.SpatialVariabilityType = EvneRa.Common.Constant.SPATIAL_VARIABILITY_TYPE.None

      With GlobalModelSettings.FluxModelSettings
        ' Uses the same fluid-property defaults helper as the chemistry and air-flow routines.
        SYMENIAValidate_FluidMaterialProperties(.FluidMaterialProperties)
      End With

      ' An imperial model whose coefficient still equals the default constant was never converted,
      ' so the default is run through the unit converter. A metric model keeps the constant
      ' unchanged.
      If GlobalModelSettings.UnitType = UNIT_TYPE.IMPERIAL AndAlso GlobalModelSettings.FluxModelSettings.ThermalExpansionCoefficient.Value = SVFluxModelSettings.DEFAULT_THERMAL_EXPANSION Then
        GlobalModelSettings.FluxModelSettings.ThermalExpansionCoefficient = UNITS.ConvertUnits("thermalexpansion", False, SVFluxModelSettings.DEFAULT_THERMAL_EXPANSION)
      End If

      ' Follows the same rule as the thermal expansion default, using the temperature conversion.
      If GlobalModelSettings.UnitType = UNIT_TYPE.IMPERIAL AndAlso GlobalModelSettings.FluxModelSettings.TemperatureAtMaxDensity.Value = SVFluxModelSettings.DEFAULT_TEMPERATURE_AT_MAX_DENSITY Then
        GlobalModelSettings.FluxModelSettings.TemperatureAtMaxDensity = UNITS.ConvertUnits("temperature", False, SVFluxModelSettings.DEFAULT_TEMPERATURE_AT_MAX_DENSITY)
      End If

      ' This test sees the method value before the remapping further down, so a model that arrives
      ' with SurfSuctionCorrection does not get ApplyGradientLimit set here.
      If GlobalModelSettings.FluxModelSettings.SurfaceRHsCorrectionMethod = SurfRHsCorrectMethod.MaxGradient Then GlobalModelSettings.FluxModelSettings.ApplyGradientLimit = True

      ' A negative factor is flipped to its magnitude, so -0.5 becomes 0.5. Zero and positive
      ' values pass through unchanged.
      If GlobalModelSettings.FluxModelSettings.SurfaceSuctionCorrectionFactor < 0 Then GlobalModelSettings.FluxModelSettings.SurfaceSuctionCorrectionFactor = Math.Abs(GlobalModelSettings.FluxModelSettings.SurfaceSuctionCorrectionFactor)

      ' When the method is MaxGradient, the surface suction factor flag is switched off.
      If GlobalModelSettings.FluxModelSettings.SurfaceRHsCorrectionMethod = SurfRHsCorrectMethod.MaxGradient OrElse GlobalModelSettings.FluxModelSettings.SurfaceRHsCorrectionMethod = SurfRHsCorrectMethod.MaxGradient Then GlobalModelSettings.FluxModelSettings.ApplySurfSuctionFactor = False

      ' SurfSuctionCorrection is stored as the combined MaxGradient_and_SurfSuctionCorrection
      ' method. No other method value is changed.
      If GlobalModelSettings.FluxModelSettings.SurfaceRHsCorrectionMethod = SurfRHsCorrectMethod.SurfSuctionCorrection Then GlobalModelSettings.FluxModelSettings.SurfaceRHsCorrectionMethod = SurfRHsCorrectMethod.MaxGradient_and_SurfSuctionCorrection

    End If

    ' With the GP solver the PEST option is always cleared, even when the flux settings object is
    ' missing.
    If HasSVFlux() AndAlso CurrentSolver() = GlobalSettings.SOLVER.GP AndAlso GlobalModelSettings IsNot Nothing AndAlso GlobalModelSettings.PESTOption Then GlobalModelSettings.PESTOption = False
  End Sub

  ''' <summary>
  ''' Fills unset gas diffusion coefficients and then the aqueous and gas fluid records.
  ''' </summary>
  Private Sub SYMENIAValidate_SVCHEMModelOptions()
    If HasChemFlux() AndAlso GlobalModelSettings.ChemModelSettings IsNot Nothing Then
      If GlobalModelSettings.ChemModelSettings.GasDiffusion IsNot Nothing Then
        ' The defaults are per-second literals converted into the model's unit system and time
        ' unit. HasValue is the only test, so an explicit zero is kept.
        If Not GlobalModelSettings.ChemModelSettings.GasDiffusion.GasDeAir.HasValue Then
          GlobalModelSettings.ChemModelSettings.GasDiffusion.GasDeAir = UNITS.ConvertUnitsWithTime(GlobalSettings.SYMENIA_SOFTWARE.CHEMFLUX, "diffusion", 1,
                                                                              GlobalModelSettings.UnitType, "s", GlobalModelSettings.UnitS.time, 0.000018F, "", "")
        End If

        If Not GlobalModelSettings.ChemModelSettings.GasDiffusion.GasDeWater.HasValue Then
          GlobalModelSettings.ChemModelSettings.GasDiffusion.GasDeWater = UNITS.ConvertUnitsWithTime(GlobalSettings.SYMENIA_SOFTWARE.CHEMFLUX, "diffusion", 1,
                                                                              GlobalModelSettings.UnitType, "s", GlobalModelSettings.UnitS.time, 0.0000000022F, "", "")
        End If

      End If

      ' Both the aqueous and the gas fluid record go through the shared fluid helper.
      With GlobalModelSettings.ChemModelSettings
        SYMENIAValidate_FluidMaterialProperties(.AquFluidProperties)
        SYMENIAValidate_FluidMaterialProperties(.GasFluidProperties)
      End With

    End If

  End Sub

  ''' <summary>
  ''' The air-flow module only needs its fluid record defaulted.
  ''' </summary>
  Private Sub SYMENIAValidate_SVAIRModelOptions()
    If HasSVAirFlow() AndAlso GlobalModelSettings.AirFlowModelSettings IsNot Nothing Then

      With GlobalModelSettings.AirFlowModelSettings
        SYMENIAValidate_FluidMaterialProperties(.FluidMaterialProperties)
      End With
    End If
  End Sub

  ''' <summary>
  ''' Each heat property is reset when it has no value, or when an imperial model still holds the
  ''' metric literal. Metric models keep any value they already hold.
  ''' </summary>
  Private Sub SYMENIAValidate_SVHEATModelOptions()
    If HasSVHeat() AndAlso GlobalModelSettings.HeatModelSettings IsNot Nothing Then

      ' The well and tunnel defaults come from HeatModelSettings, which is given this source. For
      ' example, an imperial model storing 70.0 is reset to that default.
      If Not GlobalModelSettings.HeatModelSettings.WellHeatPerformance.HasValue OrElse (GlobalModelSettings.UnitType = UNIT_TYPE.IMPERIAL AndAlso GlobalModelSettings.HeatModelSettings.WellHeatPerformance.Value = 70.0F) Then GlobalModelSettings.HeatModelSettings.WellHeatPerformance = HeatModelSettings.DefaultWellHeatPerformance(Me)
      If Not GlobalModelSettings.HeatModelSettings.TunnelHeatPerformance.HasValue OrElse (GlobalModelSettings.UnitType = UNIT_TYPE.IMPERIAL AndAlso GlobalModelSettings.HeatModelSettings.TunnelHeatPerformance.Value = 70.0F) Then GlobalModelSettings.HeatModelSettings.TunnelHeatPerformance = HeatModelSettings.DefaultTunnelHeatPerformance(Me)

      ' The conductivity defaults come from the metric lookup table and are converted with the
      ' model's time unit, from a seconds basis. The same lookup value is used to detect an
      ' unconverted imperial entry.
      If Not GlobalModelSettings.HeatModelSettings.WaterThermalConductivity.HasValue OrElse (GlobalModelSettings.UnitType = UNIT_TYPE.IMPERIAL AndAlso
         GlobalModelSettings.HeatModelSettings.WaterThermalConductivity.Value = ThermalConductivity.LookupMetricThermalConductivity(ThermalConductivity.Material.water)) Then
        GlobalModelSettings.HeatModelSettings.WaterThermalConductivity = UNITS.ConvertUnitsWithTime(GlobalSettings.SYMENIA_SOFTWARE.SVHEAT, "conductivity", 1,
                                                                               GlobalModelSettings.UnitType, "s", GlobalModelSettings.UnitS.time, ThermalConductivity.LookupMetricThermalConductivity(ThermalConductivity.Material.water), "", "")
      End If

      If Not GlobalModelSettings.HeatModelSettings.VaporThermalConductivity.HasValue OrElse (GlobalModelSettings.UnitType = UNIT_TYPE.IMPERIAL AndAlso
         GlobalModelSettings.HeatModelSettings.VaporThermalConductivity.Value = ThermalConductivity.LookupMetricThermalConductivity(ThermalConductivity.Material.evaporates)) Then
        GlobalModelSettings.HeatModelSettings.VaporThermalConductivity = UNITS.ConvertUnitsWithTime(GlobalSettings.SYMENIA_SOFTWARE.SVHEAT, "conductivity", 1,
                                                                                GlobalModelSettings.UnitType, "s", GlobalModelSettings.UnitS.time, ThermalConductivity.LookupMetricThermalConductivity(ThermalConductivity.Material.evaporates), "", "")
      End If

      If Not GlobalModelSettings.HeatModelSettings.IceThermalConductivity.HasValue OrElse (GlobalModelSettings.UnitType = UNIT_TYPE.IMPERIAL AndAlso GlobalModelSettings.HeatModelSettings.IceThermalConductivity.Value = ThermalConductivity.LookupMetricThermalConductivity(ThermalConductivity.Material.ice)) Then
        GlobalModelSettings.HeatModelSettings.IceThermalConductivity = UNITS.ConvertUnitsWithTime(GlobalSettings.SYMENIA_SOFTWARE.SVHEAT, "conductivity", 1,
                                                                            GlobalModelSettings.UnitType, "s", GlobalModelSettings.UnitS.time, ThermalConductivity.LookupMetricThermalConductivity(ThermalConductivity.Material.ice), "", "")
      End If

      If Not GlobalModelSettings.HeatModelSettings.AirThermalConductivity.HasValue OrElse (GlobalModelSettings.UnitType = UNIT_TYPE.IMPERIAL AndAlso GlobalModelSettings.HeatModelSettings.AirThermalConductivity.Value = ThermalConductivity.LookupMetricThermalConductivity(ThermalConductivity.Material.dryAir)) Then
        GlobalModelSettings.HeatModelSettings.AirThermalConductivity = UNITS.ConvertUnitsWithTime(GlobalSettings.SYMENIA_SOFTWARE.SVHEAT, "conductivity", 1,
                                                                              GlobalModelSettings.UnitType, "s", GlobalModelSettings.UnitS.time, ThermalConductivity.LookupMetricThermalConductivity(ThermalConductivity.Material.dryAir), "", "")
      End If

      ' The heat capacity blocks share one pattern. Metric gets the literal, imperial gets it
      ' through the "vhc" conversion. An imperial value equal to the literal, for example 1173.26,
      ' counts as unconverted.
      If Not GlobalModelSettings.HeatModelSettings.AirHeatCapacity.HasValue OrElse (GlobalModelSettings.UnitType = UNIT_TYPE.IMPERIAL AndAlso GlobalModelSettings.HeatModelSettings.AirHeatCapacity.Value = 1173.26F) Then
        If GlobalModelSettings.UnitType = UNIT_TYPE.IMPERIAL Then
          GlobalModelSettings.HeatModelSettings.AirHeatCapacity = UNITS.ConvertUnits("vhc", False, 1173.26F)
        Else
          GlobalModelSettings.HeatModelSettings.AirHeatCapacity = 1173.26F
        End If
      End If

      If Not GlobalModelSettings.HeatModelSettings.WaterVaporHeatCapactiy.HasValue OrElse (GlobalModelSettings.UnitType = UNIT_TYPE.IMPERIAL AndAlso GlobalModelSettings.HeatModelSettings.WaterVaporHeatCapactiy.Value = 186.0F) Then
        If GlobalModelSettings.UnitType = UNIT_TYPE.IMPERIAL Then
          GlobalModelSettings.HeatModelSettings.WaterVaporHeatCapactiy = UNITS.ConvertUnits("vhc", False, 186.0F)
        Else
          GlobalModelSettings.HeatModelSettings.WaterVaporHeatCapactiy = 186.0F
        End If
      End If

      If Not GlobalModelSettings.HeatModelSettings.WaterHeatCapacity.HasValue OrElse (GlobalModelSettings.UnitType = UNIT_TYPE.IMPERIAL AndAlso GlobalModelSettings.HeatModelSettings.WaterHeatCapacity.Value = 4187000.0F) Then
        If GlobalModelSettings.UnitType = UNIT_TYPE.IMPERIAL Then
          GlobalModelSettings.HeatModelSettings.WaterHeatCapacity = UNITS.ConvertUnits("vhc", False, 4187000.0F)
        Else
          GlobalModelSettings.HeatModelSettings.WaterHeatCapacity = 4187000.0F
        End If
      End If

      If Not GlobalModelSettings.HeatModelSettings.IceHeatCapacity.HasValue OrElse (GlobalModelSettings.UnitType = UNIT_TYPE.IMPERIAL AndAlso GlobalModelSettings.HeatModelSettings.IceHeatCapacity.Value = 2094000.0F) Then
        If GlobalModelSettings.UnitType = UNIT_TYPE.IMPERIAL Then
          GlobalModelSettings.HeatModelSettings.IceHeatCapacity = UNITS.ConvertUnits("vhc", False, 2094000.0F)
        Else
          GlobalModelSettings.HeatModelSettings.IceHeatCapacity = 2094000.0F
        End If
      End If

      ' The ice density follows the same pattern, using the density conversion.
      If Not GlobalModelSettings.HeatModelSettings.sgldensity_ice.HasValue OrElse (GlobalModelSettings.UnitType = UNIT_TYPE.IMPERIAL AndAlso GlobalModelSettings.HeatModelSettings.sgldensity_ice.Value = 920.0F) Then
        If GlobalModelSettings.UnitType = UNIT_TYPE.IMPERIAL Then
          GlobalModelSettings.HeatModelSettings.sgldensity_ice = UNITS.ConvertUnits("density", False, 920.0F)
        Else
          GlobalModelSettings.HeatModelSettings.sgldensity_ice = 920.0F
        End If
      End If

    End If
  End Sub

  ''' <summary>
  ''' Changes go into the passed object's fields. A Nothing record skips every block, and each
  ''' nested viscosity object is checked for Nothing before it is used.
  ''' </summary>
  Private Sub SYMENIAValidate_FluidMaterialProperties(ByRef theFluidMaterialProperties As Material_SVFluid)
    If theFluidMaterialProperties IsNot Nothing Then
      ' Nothing or zero density counts as missing. Only the METRIC and IMPERIAL branches assign,
      ' so any other unit type leaves the field unchanged.
      If theFluidMaterialProperties.NormalDensity Is Nothing OrElse theFluidMaterialProperties.NormalDensity = 0 OrElse (GlobalModelSettings.UnitType = UNIT_TYPE.IMPERIAL AndAlso theFluidMaterialProperties.NormalDensity.Value = 1.1969641F) Then
        If GlobalModelSettings.UnitType = UNIT_TYPE.METRIC Then
          theFluidMaterialProperties.NormalDensity = 1.1969641!
        ElseIf GlobalModelSettings.UnitType = UNIT_TYPE.IMPERIAL Then
          theFluidMaterialProperties.NormalDensity = UNITS.ConvertUnits("density", False, 1.1969641!)
        End If
      End If
      ' The molecular weight has no imperial re-check. Any nonzero stored value is kept and only a
      ' missing or zero one is replaced.
      If theFluidMaterialProperties.MolecularWeight Is Nothing OrElse theFluidMaterialProperties.MolecularWeight = 0 Then
        theFluidMaterialProperties.MolecularWeight = UNITS.GetAirMolecularWeight(GlobalModelSettings.UnitType)
      End If
      ' Pressure follows the same rule as density: missing, zero or an unconverted imperial
      ' literal is replaced by a unit-specific default.
      If theFluidMaterialProperties.AtmPressure Is Nothing OrElse theFluidMaterialProperties.AtmPressure = 0 OrElse (GlobalModelSettings.UnitType = UNIT_TYPE.IMPERIAL AndAlso theFluidMaterialProperties.AtmPressure.Value = 101.325F) Then
        If GlobalModelSettings.UnitType = UNIT_TYPE.METRIC Then
          theFluidMaterialProperties.AtmPressure = 101.325!
        ElseIf GlobalModelSettings.UnitType = UNIT_TYPE.IMPERIAL Then
          theFluidMaterialProperties.AtmPressure = UNITS.ConvertUnits("pressure", False, 101.325!)
        End If
      End If
    End If

    ' Fills gas viscosity equation parameters only when the equation object exists.
    If theFluidMaterialProperties IsNot Nothing AndAlso theFluidMaterialProperties.ViscosityProperties IsNot Nothing AndAlso theFluidMaterialProperties.ViscosityProperties.GasViscosityEquation IsNot Nothing Then
      ' A zero or missing ParamC is replaced by the converted default. There is no
      ' unconverted-value test here, so an imperial model holding -153.15 keeps it.
      If theFluidMaterialProperties.ViscosityProperties.GasViscosityEquation.ParamC Is Nothing OrElse theFluidMaterialProperties.ViscosityProperties.GasViscosityEquation.ParamC = 0 Then
        If GlobalModelSettings.UnitType = UNIT_TYPE.METRIC Then
          theFluidMaterialProperties.ViscosityProperties.GasViscosityEquation.ParamC = -153.15F
        Else
          theFluidMaterialProperties.ViscosityProperties.GasViscosityEquation.ParamC = UNITS.ConvertUnits("temperature", False, -153.15F)
        End If
      End If

      If theFluidMaterialProperties.ViscosityProperties.GasViscosityEquation.RefTemperature Is Nothing OrElse theFluidMaterialProperties.ViscosityProperties.GasViscosityEquation.RefTemperature = 0 Then
        If GlobalModelSettings.UnitType = UNIT_TYPE.METRIC Then
          theFluidMaterialProperties.ViscosityProperties.GasViscosityEquation.RefTemperature = 18.0F
        Else
          theFluidMaterialProperties.ViscosityProperties.GasViscosityEquation.RefTemperature = UNITS.ConvertUnits("temperature", False, 18.0F)
        End If
      End If

      ' The viscosity depends on time units. A value equal to the per-second literal is recomputed
      ' whenever the model's time unit is not "s", and the conversion runs from "s" to the model
      ' unit.
      If theFluidMaterialProperties.ViscosityProperties.GasViscosityEquation.RefGasViscosity Is Nothing OrElse theFluidMaterialProperties.ViscosityProperties.GasViscosityEquation.RefGasViscosity = 0 OrElse (GlobalModelSettings.UnitS.time <> "s" AndAlso theFluidMaterialProperties.ViscosityProperties.GasViscosityEquation.RefGasViscosity.Value = 0.00001827F) Then
        theFluidMaterialProperties.ViscosityProperties.GasViscosityEquation.RefGasViscosity = UNITS.ConvertUnitsWithTime(GlobalSettings.SYMENIA_SOFTWARE.SVFLUX, "viscosity", 1, GlobalModelSettings.UnitType, "s", GlobalModelSettings.UnitS.time, 0.00001827F, "", "")
      End If
    End If

    If theFluidMaterialProperties IsNot Nothing AndAlso theFluidMaterialProperties.ViscosityProperties IsNot Nothing AndAlso theFluidMaterialProperties.ViscosityProperties.WaterViscosityEquation IsNot Nothing Then
      ' ParamA uses the same time-unit rule as the reference gas viscosity, but passes the
      ' SVAIRFLOW software key to the converter.
      If theFluidMaterialProperties.ViscosityProperties.WaterViscosityEquation.ParamA Is Nothing OrElse theFluidMaterialProperties.ViscosityProperties.WaterViscosityEquation.ParamA = 0 OrElse (GlobalModelSettings.UnitS.time <> "s" AndAlso theFluidMaterialProperties.ViscosityProperties.WaterViscosityEquation.ParamA.Value = 0.00002414F) Then
        theFluidMaterialProperties.ViscosityProperties.WaterViscosityEquation.ParamA = UNITS.ConvertUnitsWithTime(GlobalSettings.SYMENIA_SOFTWARE.SVAIRFLOW, "viscosity", 1, GlobalModelSettings.UnitType, "s", GlobalModelSettings.UnitS.time, 0.00002414F, "", "")
      End If

      ' ParamB and ParamC are temperature parameters. Metric stores the literal, and any other
      ' unit type stores the converted literal.
      If theFluidMaterialProperties.ViscosityProperties.WaterViscosityEquation.ParamB Is Nothing OrElse theFluidMaterialProperties.ViscosityProperties.WaterViscosityEquation.ParamB = 0 Then
        If GlobalModelSettings.UnitType = UNIT_TYPE.METRIC Then
          theFluidMaterialProperties.ViscosityProperties.WaterViscosityEquation.ParamB = -25.35F
        Else
          theFluidMaterialProperties.ViscosityProperties.WaterViscosityEquation.ParamB = UNITS.ConvertUnits("temperature", False, -25.35F)
        End If
      End If

      If theFluidMaterialProperties.ViscosityProperties.WaterViscosityEquation.ParamC Is Nothing OrElse theFluidMaterialProperties.ViscosityProperties.WaterViscosityEquation.ParamC = 0 Then
        If GlobalModelSettings.UnitType = UNIT_TYPE.METRIC Then
          theFluidMaterialProperties.ViscosityProperties.WaterViscosityEquation.ParamC = -133.15F
        Else
          theFluidMaterialProperties.ViscosityProperties.WaterViscosityEquation.ParamC = UNITS.ConvertUnits("temperature", False, -133.15F)
        End If
      End If

      ' The reference temperature is filled only for the FEHM solver and only when it is Nothing.
      ' Unlike the other fields, zero is kept here.
      If theFluidMaterialProperties.ViscosityProperties.WaterViscosityEquation.RefT_FEHM Is Nothing AndAlso CurrentSolver() = GlobalSettings.SOLVER.FEHM Then
        If GlobalModelSettings.UnitType = UNIT_TYPE.METRIC Then
          theFluidMaterialProperties.ViscosityProperties.WaterViscosityEquation.RefT_FEHM = 20.0F
        Else
          theFluidMaterialProperties.ViscosityProperties.WaterViscosityEquation.RefT_FEHM = UNITS.ConvertUnits("temperature", False, 20.0F)
        End If
      End If
    End If

    If theFluidMaterialProperties IsNot Nothing AndAlso theFluidMaterialProperties.ViscosityProperties IsNot Nothing Then
      ' The normal and constant viscosities follow the time-unit rule. Missing, zero, or a
      ' per-second literal kept under a non-second time unit is recomputed from the literal.
      If theFluidMaterialProperties.ViscosityProperties.WaterNormalViscosity Is Nothing OrElse theFluidMaterialProperties.ViscosityProperties.WaterNormalViscosity = 0 OrElse (GlobalModelSettings.UnitS.time <> "s" AndAlso theFluidMaterialProperties.ViscosityProperties.WaterNormalViscosity.Value = 0.001009F) Then
        theFluidMaterialProperties.ViscosityProperties.WaterNormalViscosity = UNITS.ConvertUnitsWithTime(GlobalSettings.SYMENIA_SOFTWARE.SVAIRFLOW, "viscosity", 1, GlobalModelSettings.UnitType, "s", GlobalModelSettings.UnitS.time, 0.001009F, "", "")
      End If
      If theFluidMaterialProperties.ViscosityProperties.GasNormalViscosity Is Nothing OrElse theFluidMaterialProperties.ViscosityProperties.GasNormalViscosity = 0 OrElse (GlobalModelSettings.UnitS.time <> "s" AndAlso theFluidMaterialProperties.ViscosityProperties.GasNormalViscosity.Value = 0.0000175F) Then
        theFluidMaterialProperties.ViscosityProperties.GasNormalViscosity = UNITS.ConvertUnitsWithTime(GlobalSettings.SYMENIA_SOFTWARE.SVAIRFLOW, "viscosity", 1, GlobalModelSettings.UnitType, "s", GlobalModelSettings.UnitS.time, 0.0000175F, "", "")
      End If
      If theFluidMaterialProperties.ViscosityProperties.FluidViscosityConstant Is Nothing OrElse theFluidMaterialProperties.ViscosityProperties.FluidViscosityConstant = 0 OrElse (GlobalModelSettings.UnitS.time <> "s" AndAlso theFluidMaterialProperties.ViscosityProperties.FluidViscosityConstant.Value = 0.001009F) Then
        theFluidMaterialProperties.ViscosityProperties.FluidViscosityConstant = UNITS.ConvertUnitsWithTime(GlobalSettings.SYMENIA_SOFTWARE.SVAIRFLOW, "viscosity", 1, GlobalModelSettings.UnitType, "s", GlobalModelSettings.UnitS.time, 0.001009F, "", "")
      End If
    End If
  End Sub

  ''' <summary>
  ''' Makes the stress analysis type follow whether flux is present, then makes the pore pressure
  ''' equation agree with that type.
  ''' </summary>
  Private Sub SYMENIAValidate_SVSOLIDModelOptions()

    ' Unlike the other module routines, this one also guards against missing global settings.
    If GlobalModelSettings Is Nothing OrElse GlobalModelSettings.SolidModelSettings Is Nothing Then Return

    ' With solid and flux together, the analysis is forced to EFFECTIVE. Solid without flux is
    ' forced to TOTAL, and without solid the type is left alone.
    If HasSVSolid() AndAlso HasSVFlux() AndAlso GlobalModelSettings.SolidModelSettings.StressAnalysisType <> SolidModelSettings.STRESS_ANALYSIS_TYPE.EFFECTIVE Then
      GlobalModelSettings.SolidModelSettings.StressAnalysisType = SolidModelSettings.STRESS_ANALYSIS_TYPE.EFFECTIVE
    ElseIf HasSVSolid() AndAlso HasSVFlux() = False AndAlso GlobalModelSettings.SolidModelSettings.StressAnalysisType <> SolidModelSettings.STRESS_ANALYSIS_TYPE.TOTAL Then
      GlobalModelSettings.SolidModelSettings.StressAnalysisType = SolidModelSettings.STRESS_ANALYSIS_TYPE.TOTAL
    End If

    ' This check must run after the stress type is settled above. CLASSICSKEMPTON is kept only
    ' under TOTAL analysis, so under EFFECTIVE it becomes SVSORIGINAL.
    If GlobalModelSettings.SolidModelSettings.PorePressureEquation = SolidModelSettings.PORE_PRESSURE_EQUATION.CLASSICSKEMPTON AndAlso GlobalModelSettings.SolidModelSettings.StressAnalysisType <> SolidModelSettings.STRESS_ANALYSIS_TYPE.TOTAL Then GlobalModelSettings.SolidModelSettings.PorePressureEquation = SolidModelSettings.PORE_PRESSURE_EQUATION.SVSORIGINAL
  End Sub

End Class

End Namespace
