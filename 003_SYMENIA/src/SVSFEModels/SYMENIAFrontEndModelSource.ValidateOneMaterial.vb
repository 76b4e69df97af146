' Brings one soil material up to date and fills in missing values, changing the soil passed in
' (and, for legacy data, the source's scatter data) in place. Which steps run depends on the
' model's modules (flux, solid, heat, air flow, chemical, slope, seismic), its solver and its unit
' settings. The soil is first run through an initializer. Older settings are then copied into each
' module's settings, and model theory and material type are reconciled across modules. After that,
' unit-dependent defaults are written into unset values, and one-time conversion flags are set.
' Order matters: saturated VWC is moved into the general settings before the per-module copies
' read it. A large-strain solid model without flux returns early and skips every later step.
Imports SYMENIA.SVSFEModels.EvneRa.Common.RFEM
Imports System.Xml
Imports System.Xml.Serialization
Imports SYMENIA.SVSFEModels.SVFEM.SVSolid
Imports SYMENIA.SVSFEModels.COLD_REGION.SVSnow
Imports SYMENIA.SVSFEModels.EvneRa.Common
Imports SYMENIA.SVSFEModels.SVFEM.SVHeat
Imports SolidDef = SYMENIA.SVSFEModels.SVFEM.SVSolid.SOLID_DEF
Imports FluxDef = SYMENIA.SVSFEModels.SVFEM.SVFlux.SVFLUX_DEF
Imports SYMENIA.CSPRNG
Imports SYMENIA.SVSFEModels.EvneRa
Imports SYMENIA.SVSFEModels.Materials
Imports SYMENIA.SVSFEModels.COLD_REGION
Imports SYMENIA.SVSFEModels.SVFEM
Imports SYMENIA.CalroTec.Geometry

Namespace SVSFEModels
Partial Public Class SYMENIAFrontEndModelSource
    Inherits SYMENIADataSource
    ''' <summary>
    ''' XmlSerializer reads and writes saved models by these element names. Renaming them stops
    ''' existing files from loading these lists.
    ''' </summary>
    ' <XmlArray("ModelProcessDetails_List"), XmlArrayItem(GetType(GlobalSettings.SYMENIA_SOFTWARE), ElementName:="ModelProcessDetailsList")>
    ' Public ModelProcessDetailsList As ArrayList
#Region "Simulation Parameters Inherited From SYMENIA"
    ' <XmlArray("Regions"), XmlArrayItem(GetType(OneRegion), ElementName:="Region")>
    ' Public RegionInfoList As ArrayList
#End Region
#Region "SVSolder Validation"
    ''' <summary>
    ''' Takes the soil ByRef, but every change is made to its members, so callers see the updated
    ''' soil after the call returns. Most steps first check that the relevant settings object exists
    ''' and that the module is active, so a soil lacking a section simply skips the steps for that
    ''' section.
    ''' </summary>
    Public Sub SYMENIAValidate_Materials_One(ByRef aSoil As OneSoil)
        ' The initializer gets the process list, unit type, time unit and the soil itself. It must
        ' run first, because every later step reads settings it may prepare.
        Dim common As InitializeMaterialForUse = New InitializeMaterialForUse(Me.ModelProcessDetailsList, Me.GlobalModelSettings.UnitType, Me.GlobalModelSettings.UnitS.time, aSoil)

        ' Passes the initializer to the soil's Accept method, which is how it reaches the soil's
        ' data.
        aSoil.Accept(common)

        ' Older general settings are copied into the slope-soil settings only when both objects
        ' exist. A soil without slope data is left unchanged here.
        If Not aSoil.aSlopeSoil Is Nothing Then
            If Not aSoil.SoilSettings_General Is Nothing Then aSoil.aSlopeSoil.CopyOldSettings(aSoil.SoilSettings_General)
        End If

        ' Flux and air-flow settings copy older values out of the region list. The copy is skipped
        ' when the list is Nothing, for example in models that never stored regions.
        If Not aSoil.SoilSettings_SVFlux Is Nothing Then
            If Not RegionInfoList Is Nothing Then aSoil.SoilSettings_SVFlux.CopyOldSettings(Me.RegionInfoList, aSoil)
        End If
        If Not aSoil.SoilSettings_AIRFLOW Is Nothing Then
            If Not RegionInfoList Is Nothing Then aSoil.SoilSettings_AIRFLOW.CopyOldSettings(Me.RegionInfoList, aSoil)
        End If

        ' Without flux, a solid model theory that needs flux cannot run, so it is dropped to
        ' LINEAR_ELASTIC. The one exception is a large-strain solid model.
        If Not HasSVFlux() Then
            If Not aSoil.SoilSettings_SVSolid Is Nothing Then
                If Materials.SVSolid.ModelTheory.ModelTheoryRequiresSVFlux(aSoil.SoilModelType) Then
                    ' Exit Sub leaves the whole method, not just this block. A large-strain
                    ' solid-only soil therefore keeps its theory and also gets none of the
                    ' defaults, copies or conversions further down.
                    If HasLargeStrain() AndAlso Not HasSVFlux() AndAlso HasSVSolid() Then
                        Exit Sub
                    Else
                        aSoil.SoilModelType = Materials.SVSolid.MODEL_THEORY.LINEAR_ELASTIC
                    End If
                End If
            End If
        End If

        ' Without solid, the consolidation material types have no solid counterpart. They map to
        ' the matching seepage types: CONSOLIDATION becomes SATURATED, and UNSAT_CONSOLIDATION
        ' becomes UNSATURATED. Each mapping produces a value the other check does not match, so
        ' neither can fire twice.
        If Not HasSVSolid() Then
            If Not aSoil.SoilSettings_SVFlux Is Nothing Then
                If aSoil.SoilSettings_SVFlux.MaterialType = Materials.SVFlux.SEEP_MATERIAL_TYPE.CONSOLIDATION Then
                    aSoil.SoilSettings_SVFlux.MaterialType = Materials.SVFlux.SEEP_MATERIAL_TYPE.SATURATED
                End If
            End If
            If Not aSoil.SoilSettings_SVFlux Is Nothing Then
                If aSoil.SoilSettings_SVFlux.MaterialType = Materials.SVFlux.SEEP_MATERIAL_TYPE.UNSAT_CONSOLIDATION Then
                    aSoil.SoilSettings_SVFlux.MaterialType = Materials.SVFlux.SEEP_MATERIAL_TYPE.UNSATURATED
                End If
            End If
        End If

        ' In a flux-only model, a SATURATED material that still has an SWCC method or a
        ' permeability method is treated as UNSATURATED. Because this runs after the mapping
        ' above, a CONSOLIDATION soil with an SWCC method goes CONSOLIDATION, then SATURATED, then
        ' UNSATURATED in a single call.
        If Not HasSVSolid() AndAlso HasSVFlux() Then
            If Not aSoil.SoilSettings_SVFlux Is Nothing Then
                If aSoil.SoilSettings_SVFlux.MaterialType = Materials.SVFlux.SEEP_MATERIAL_TYPE.SATURATED Then
                    If aSoil.SoilSettings_SVFlux.swccMethod <> Materials.SVFlux.SWCC.SWCC_METHOD.None OrElse aSoil.SoilSettings_SVFlux.permMethod <> Materials.SVFlux.Permeability.PERM_METHOD.None Then
                        aSoil.SoilSettings_SVFlux.MaterialType = Materials.SVFlux.SEEP_MATERIAL_TYPE.UNSATURATED
                    End If
                End If
            End If

        End If
        ' With no permeability method, kunsatExpression may hold a plain number. If it parses (for
        ' example "1e-5" gives 1E-05) and no valid ksatUser is stored yet, that number becomes
        ' ksatUser. Text that does not parse, or an already valid ksatUser, leaves the value
        ' alone. This step runs before the power-function conversion further down, so a soil
        ' converted there gets no ksatUser from this step in the same call.
        If aSoil.SoilSettings_SVFlux IsNot Nothing AndAlso aSoil.SoilSettings_SVFlux.permMethod = Materials.SVFlux.Permeability.PERM_METHOD.None Then
            Dim svfluxksat As Single
            If Single.TryParse(aSoil.SoilSettings_SVFlux.kunsatExpression, svfluxksat) Then
                If Not aSoil.SoilSettings_SVFlux.IsksatUserValid Then
                    aSoil.SoilSettings_SVFlux.ksatUser = svfluxksat
                End If
            End If
        End If
        ' With solid and flux both active, the SIMPLECONSOLIDATION theory is run without an SWCC,
        ' so any SWCC method is reset to None.
        If HasSVSolid() AndAlso HasSVFlux() Then
            If Not aSoil.SoilSettings_SVFlux Is Nothing Then
                If aSoil.SoilModelType = Materials.SVSolid.MODEL_THEORY.SIMPLECONSOLIDATION Then
                    If aSoil.SoilSettings_SVFlux.swccMethod <> Materials.SVFlux.SWCC.SWCC_METHOD.None Then
                        aSoil.SoilSettings_SVFlux.swccMethod = Materials.SVFlux.SWCC.SWCC_METHOD.None
                    End If
                End If
            End If
        End If

        ' Each probability array is grown, never shrunk, to TotalNumberProbability(NULL) entries.
        ' ReDim Preserve keeps the existing elements and gives the new ones their type's default.
        ' For example, a length of 10 against a total of 12 becomes indices 0 to 11, and slots 10
        ' and 11 are new. Arrays that are already long enough are left unchanged.
        If aSoil.ProbStatData IsNot Nothing Then
            If aSoil.ProbStatData.blnProbabilityPropertyChecked.Length < aSoil.ProbStatData.TotalNumberProbability(GlobalSettings.SYMENIA_SOFTWARE.NULL) Then
                ReDim Preserve aSoil.ProbStatData.blnProbabilityPropertyChecked(0 To aSoil.ProbStatData.TotalNumberProbability(GlobalSettings.SYMENIA_SOFTWARE.NULL) - 1)
            End If
            If aSoil.ProbStatData.blnRandomFieldPropertyChecked.Length < aSoil.ProbStatData.TotalNumberProbability(GlobalSettings.SYMENIA_SOFTWARE.NULL) Then
                ReDim Preserve aSoil.ProbStatData.blnRandomFieldPropertyChecked(0 To aSoil.ProbStatData.TotalNumberProbability(GlobalSettings.SYMENIA_SOFTWARE.NULL) - 1)
            End If
            If aSoil.ProbStatData.blnSensitivityPropertyChecked.Length < aSoil.ProbStatData.TotalNumberProbability(GlobalSettings.SYMENIA_SOFTWARE.NULL) Then
                ReDim Preserve aSoil.ProbStatData.blnSensitivityPropertyChecked(0 To aSoil.ProbStatData.TotalNumberProbability(GlobalSettings.SYMENIA_SOFTWARE.NULL) - 1)
            End If
            If aSoil.ProbStatData.blnUserSpecifiedFieldPropertyChecked.Length < aSoil.ProbStatData.TotalNumberProbability(GlobalSettings.SYMENIA_SOFTWARE.NULL) Then
                ReDim Preserve aSoil.ProbStatData.blnUserSpecifiedFieldPropertyChecked(0 To aSoil.ProbStatData.TotalNumberProbability(GlobalSettings.SYMENIA_SOFTWARE.NULL) - 1)
            End If
            If aSoil.ProbStatData.ProbabilityParameters.Length < aSoil.ProbStatData.TotalNumberProbability(GlobalSettings.SYMENIA_SOFTWARE.NULL) Then
                ReDim Preserve aSoil.ProbStatData.ProbabilityParameters(0 To aSoil.ProbStatData.TotalNumberProbability(GlobalSettings.SYMENIA_SOFTWARE.NULL) - 1)
            End If
            If aSoil.ProbStatData.RandomFieldParameters.Length < aSoil.ProbStatData.TotalNumberProbability(GlobalSettings.SYMENIA_SOFTWARE.NULL) Then
                ReDim Preserve aSoil.ProbStatData.RandomFieldParameters(0 To aSoil.ProbStatData.TotalNumberProbability(GlobalSettings.SYMENIA_SOFTWARE.NULL) - 1)
            End If
            If aSoil.ProbStatData.UserSpecifiedFieldParameters.Length < aSoil.ProbStatData.TotalNumberProbability(GlobalSettings.SYMENIA_SOFTWARE.NULL) Then
                ReDim Preserve aSoil.ProbStatData.UserSpecifiedFieldParameters(0 To aSoil.ProbStatData.TotalNumberProbability(GlobalSettings.SYMENIA_SOFTWARE.NULL) - 1)
            End If
            ' Legacy SY and SZ lists stored on a user-specified field are copied point by point
            ' into Scatter3 of the scatter entry whose Key equals the soil's SoilIndex. Point l
            ' receives Y from LegacySY(l) and Z from LegacySZ(l).
            For i As Integer = 0 To aSoil.ProbStatData.UserSpecifiedFieldParameters.Length - 1
                If aSoil.ProbStatData.UserSpecifiedFieldParameters(i) IsNot Nothing Then
                    If aSoil.ProbStatData.UserSpecifiedFieldParameters(i).LegacySY IsNot Nothing Then
                        If aSoil.ProbStatData.UserSpecifiedFieldParameters(i).LegacySY.Count > 0 Then
                            For k As Integer = 0 To Me.SourceData.AllScatterData.Count - 1
                                If Me.SourceData.AllScatterData(k).Key = aSoil.SoilIndex Then
                                    For l As Integer = 0 To aSoil.ProbStatData.UserSpecifiedFieldParameters(i).LegacySY.Count - 1
                                        Me.SourceData.AllScatterData(k).Scatter3(l).Y = aSoil.ProbStatData.UserSpecifiedFieldParameters(i).LegacySY(l)
                                        Me.SourceData.AllScatterData(k).Scatter3(l).Z = aSoil.ProbStatData.UserSpecifiedFieldParameters(i).LegacySZ(l)
                                    Next
                                    ' Clearing the legacy lists after the copy means the Count
                                    ' check above fails on later validations, so the copy happens
                                    ' only once.
                                    aSoil.ProbStatData.UserSpecifiedFieldParameters(i).LegacySY = Nothing
                                    aSoil.ProbStatData.UserSpecifiedFieldParameters(i).LegacySZ = Nothing
                                End If
                            Next
                        End If
                    End If
                End If
            Next
        End If

        ' For the two unsaturated strength models, a positive VWCS stored on the strength data is
        ' moved into the general satVWC and then zeroed. For example, VWCS 0.4 gives satVWC 0.4
        ' and VWCS 0. The "> 0" guard then stops a second move. This must happen before the module
        ' copies of satVWC further down, so that they read the moved value.
        If HasEvneRa() Then
            If aSoil.MaterialStrengthIndex = SYMENIA.SVSFEModels.EvneRa.Common.Constant.MATERIAL_STRENGTH_INDEX.Unsaturated_Soil_NonLinear Then
                If aSoil.aSlopeSoil.MaterialStrength.UnsaturatedNonLinear.VWCS > 0.0 Then
                    aSoil.SoilSettings_General.satVWC = aSoil.aSlopeSoil.MaterialStrength.UnsaturatedNonLinear.VWCS
                    aSoil.aSlopeSoil.MaterialStrength.UnsaturatedNonLinear.VWCS = 0.0
                End If
            ElseIf aSoil.MaterialStrengthIndex = SYMENIA.SVSFEModels.EvneRa.Common.Constant.MATERIAL_STRENGTH_INDEX.Unsaturated_Soil_Vanapalli Then
                If aSoil.aSlopeSoil.MaterialStrength.UnsaturatedNonLinear_Vanapalli.VWCS > 0.0 Then
                    aSoil.SoilSettings_General.satVWC = aSoil.aSlopeSoil.MaterialStrength.UnsaturatedNonLinear_Vanapalli.VWCS
                    aSoil.aSlopeSoil.MaterialStrength.UnsaturatedNonLinear_Vanapalli.VWCS = 0.0
                End If
            End If
        End If

        ' Undrained strength ignores friction, so any positive FrictionAngle is set to 0. Zero and
        ' negative values are left as they are.
        If HasEvneRa() AndAlso aSoil.MaterialStrengthIndex = SYMENIA.SVSFEModels.EvneRa.Common.Constant.MATERIAL_STRENGTH_INDEX.Undrained_Strength Then
            If aSoil.SoilSettings_General.FrictionAngle > 0.0 Then
                aSoil.SoilSettings_General.FrictionAngle = 0.0
            End If
        End If

        ' The chemical, heat, air-flow and flux settings each take the saturated VWC from the
        ' general settings. Each does so only when its module is active and its settings exist.
        If HasChemFlux() AndAlso Not aSoil.SoilSettings_CHEMFLUX Is Nothing Then
            aSoil.SoilSettings_CHEMFLUX.CopyOldsatVWC(aSoil.SoilSettings_General)
        End If

        If HasSVHeat() AndAlso Not aSoil.SoilSettings_SVHeat Is Nothing Then
            aSoil.SoilSettings_SVHeat.CopyOldsatVWC(aSoil.SoilSettings_General)
            If aSoil.SoilSettings_SVHeat.ThermalCondProperties IsNot Nothing Then
                If aSoil.SoilSettings_SVHeat.ThermalCondProperties.DevriesConductivity IsNot Nothing Then
                    ' Missing De Vries air and liquid conductivities are filled from the
                    ' model-wide heat settings. A filled value is copied only when the global
                    ' value itself is present, and values already set on the soil are kept.
                    If IsNothing(aSoil.SoilSettings_SVHeat.ThermalCondProperties.DevriesConductivity.DryAirConductivity) AndAlso Not IsNothing(Me.GlobalModelSettings.HeatModelSettings.AirThermalConductivity) Then
                        aSoil.SoilSettings_SVHeat.ThermalCondProperties.DevriesConductivity.DryAirConductivity = Me.GlobalModelSettings.HeatModelSettings.AirThermalConductivity.Value
                    End If
                    If IsNothing(aSoil.SoilSettings_SVHeat.ThermalCondProperties.DevriesConductivity.LiquidConductivity) AndAlso Not IsNothing(Me.GlobalModelSettings.HeatModelSettings.WaterThermalConductivity) Then
                        aSoil.SoilSettings_SVHeat.ThermalCondProperties.DevriesConductivity.LiquidConductivity = Me.GlobalModelSettings.HeatModelSettings.WaterThermalConductivity.Value
                    End If
                End If
            End If
        End If
        If HasSVAirFlow() AndAlso Not aSoil.SoilSettings_AIRFLOW Is Nothing Then
            aSoil.SoilSettings_AIRFLOW.CopyOldsatVWC(aSoil.SoilSettings_General)
        End If
        If HasSVFlux() Then
            If Not aSoil.SoilSettings_SVFlux Is Nothing Then
                aSoil.SoilSettings_SVFlux.CopyOldsaturated_VWC(aSoil.SoilSettings_General)
            End If
        End If


        ' Flux write options are checked against the current solver.
        If HasSVFlux() Then
            aSoil.Validate_WriteOptions(CurrentSolver)
        End If

        ' A single or dual power function stored as the permeability method is moved to the
        ' matching saturated-conductivity method, and the permeability method becomes None. The
        ' move is made on every flux validation; a soil with any other method is untouched. This
        ' step reads SoilSettings_SVFlux whenever flux is active.
        If HasSVFlux() Then
            If aSoil.SoilSettings_SVFlux.permMethod = Materials.SVFlux.Permeability.PERM_METHOD.SINGLE_POWER_FUNCTION Then
                aSoil.SoilSettings_SVFlux.permMethod = Materials.SVFlux.Permeability.PERM_METHOD.None
                aSoil.SoilSettings_SVFlux.SatConductivityMethod = Materials.SVFlux.Permeability.SEEP_SATURATED_K_METHOD.PowerFunction
            ElseIf aSoil.SoilSettings_SVFlux.permMethod = Materials.SVFlux.Permeability.PERM_METHOD.DUAL_POWER_FUNCTION Then
                aSoil.SoilSettings_SVFlux.permMethod = Materials.SVFlux.Permeability.PERM_METHOD.None
                aSoil.SoilSettings_SVFlux.SatConductivityMethod = Materials.SVFlux.Permeability.SEEP_SATURATED_K_METHOD.DUAL_POWER_FUNCTION
            End If
        End If
        ' An invalid unit weight gets a default: 127.0 for IMPERIAL units and 20 for every other
        ' unit type.
        If Not aSoil.SoilSettings_General.IsUnitWeightValid Then
            If Me.GlobalModelSettings.UnitType = GeneralDEF.UNIT_TYPE.IMPERIAL Then
                aSoil.SoilSettings_General.UnitWeight = 127.0
            Else
                aSoil.SoilSettings_General.UnitWeight = 20
            End If
        End If

        ' An unset kmin_NonEstimationMethod gets the default kmin for the model's unit type and
        ' time unit.
        If aSoil.SoilSettings_General.kmin_NonEstimationMethod Is Nothing Then
            aSoil.SoilSettings_General.kmin_NonEstimationMethod = Materials.SVFlux.Permeability.DefaultkMin(Me.GlobalModelSettings.UnitType, Me.GlobalModelSettings.UnitS.time)
        End If

        ' When solid includes thaw strain, the thawed-permeability and thaw-compression property
        ' objects are created if missing. The pseudo-coupling check runs between the two
        ' creations.
        If HasSVSolid() AndAlso Me.GlobalModelSettings.SolidModelSettings.IncludeThawStrain Then
            If aSoil.ThawedPermProp Is Nothing Then aSoil.ThawedPermProp = New Materials.SVFlux.ThawedPermProperties
            Me.SYMENIAValidate_IsPseudoCouplingSVSolidAndHeat(aSoil)
            If aSoil.SoilSettings_SVSolid.ThawCompressProp Is Nothing Then aSoil.SoilSettings_SVSolid.ThawCompressProp = New Materials.SVSolid.ThawCompressProperties

        End If
        ' An invalid Young's modulus E gets 1044250.0 for IMPERIAL units and 50000.0 otherwise.
        ' This happens only when solid is active and its settings exist.
        If HasSVSolid() AndAlso Not aSoil.SoilSettings_SVSolid Is Nothing AndAlso Not aSoil.SoilSettings_SVSolid.IsEValid Then
            If Me.GlobalModelSettings.UnitType = GeneralDEF.UNIT_TYPE.IMPERIAL Then
                aSoil.SoilSettings_SVSolid.E = 1044250.0
            Else
                aSoil.SoilSettings_SVSolid.E = 50000.0
            End If
        End If

        ' A missing atmospheric pressure gets 2116.2 for IMPERIAL units and 101.15 otherwise. It
        ' is filled only when both the solid settings and SoilSettings_SD_H exist.
        If HasSVSolid() AndAlso Not aSoil.SoilSettings_SVSolid Is Nothing AndAlso Not aSoil.SoilSettings_SD_H Is Nothing Then
            If aSoil.SoilSettings_SD_H.Atm_Pressure Is Nothing Then
                If Me.GlobalModelSettings.UnitType = GeneralDEF.UNIT_TYPE.IMPERIAL Then
                    aSoil.SoilSettings_SD_H.Atm_Pressure = 2116.2
                Else
                    aSoil.SoilSettings_SD_H.Atm_Pressure = 101.15
                End If
            End If
        End If

        If HasSVAirFlow() AndAlso Not aSoil.SoilSettings_AIRFLOW Is Nothing AndAlso Not aSoil.SoilSettings_AIRFLOW.AirPermProperties Is Nothing Then
            If aSoil.SoilSettings_AIRFLOW.AirPermProperties.AirPermCutOff Is Nothing Then
                ' A missing air-permeability cutoff is built from 0.00001 with a time unit of "s",
                ' converted through ConvertUnitsWithTime to the model's unit type and time unit.
                aSoil.SoilSettings_AIRFLOW.AirPermProperties.AirPermCutOff = GeneralDEF.UNITS.ConvertUnitsWithTime(GlobalSettings.SYMENIA_SOFTWARE.SVAIRFLOW, "HC", 1, Me.GlobalModelSettings.UnitType, "s", Me.GlobalModelSettings.UnitS.time, 0.00001, "", "")
            End If
        End If

        ' For the FEHM solver, a missing reference temperature gets 20.0 for METRIC units. Every
        ' other unit type, not only IMPERIAL, gets 68.0.
        If HasSVHeat() AndAlso CurrentSolver() = GlobalSettings.SOLVER.FEHM AndAlso Not IsNothing(aSoil.SoilSettings_SVHeat) Then
            If Not aSoil.SoilSettings_SVHeat.ThermalCondProperties Is Nothing Then
                If Not aSoil.SoilSettings_SVHeat.ThermalCondProperties.FehmLinearTempConductivity Is Nothing Then
                    If aSoil.SoilSettings_SVHeat.ThermalCondProperties.FehmLinearTempConductivity.RefTemperature Is Nothing Then
                        If Me.GlobalModelSettings.UnitType = GeneralDEF.UNIT_TYPE.METRIC Then
                            aSoil.SoilSettings_SVHeat.ThermalCondProperties.FehmLinearTempConductivity.RefTemperature = 20.0
                        Else
                            aSoil.SoilSettings_SVHeat.ThermalCondProperties.FehmLinearTempConductivity.RefTemperature = 68.0
                        End If
                    End If
                End If
            End If
        End If

        If HasSVHeat() AndAlso Not IsNothing(aSoil.SoilSettings_SVHeat) Then
            ' The freezing point is reset when it is missing, or when a non-metric model still
            ' holds the metric literal -0.01. IMPERIAL models get -0.01 passed through
            ' ConvertUnits for temperature; others get -0.01 as is.
            If aSoil.SoilSettings_SVHeat.SoilFreezingPoint Is Nothing OrElse (Me.GlobalModelSettings.UnitType <> GeneralDEF.UNIT_TYPE.METRIC AndAlso aSoil.SoilSettings_SVHeat.SoilFreezingPoint.Value = -0.01) Then
                If Me.GlobalModelSettings.UnitType = GeneralDEF.UNIT_TYPE.IMPERIAL Then
                    aSoil.SoilSettings_SVHeat.SoilFreezingPoint = GeneralDEF.UNITS.ConvertUnits("temperature", False, -0.01)
                Else
                    aSoil.SoilSettings_SVHeat.SoilFreezingPoint = -0.01
                End If
            End If
            ' The phase-end temperature follows the same rule as the freezing point, using -0.5 in
            ' place of -0.01.
            If aSoil.SoilSettings_SVHeat.PhaseEndTemperature Is Nothing OrElse (Me.GlobalModelSettings.UnitType <> GeneralDEF.UNIT_TYPE.METRIC AndAlso aSoil.SoilSettings_SVHeat.PhaseEndTemperature.Value = -0.5) Then
                If Me.GlobalModelSettings.UnitType = GeneralDEF.UNIT_TYPE.IMPERIAL Then
                    aSoil.SoilSettings_SVHeat.PhaseEndTemperature = GeneralDEF.UNITS.ConvertUnits("temperature", False, -0.5)
                Else
                    aSoil.SoilSettings_SVHeat.PhaseEndTemperature = -0.5
                End If
            End If
        End If


        ' One default kmin, computed from the unit type and time unit, is given to each
        ' permeability function present whose kmin is not valid. Functions that are absent, or
        ' that already hold a valid kmin, keep their state.
        Dim kmin As Double = Materials.SVFlux.Permeability.DefaultkMin(Me.GlobalModelSettings.UnitType, Me.GlobalModelSettings.UnitS.time)
        If aSoil.SeepPermeabilityBC IsNot Nothing Then If Not aSoil.SeepPermeabilityBC.IskminValid Then aSoil.SeepPermeabilityBC.kmin = kmin
        If aSoil.SeepPermeabilityLeong IsNot Nothing Then If Not aSoil.SeepPermeabilityLeong.IskminValid Then aSoil.SeepPermeabilityLeong.kmin = kmin
        If aSoil.SeepPermeabilityCamp IsNot Nothing Then If Not aSoil.SeepPermeabilityCamp.IskminValid Then aSoil.SeepPermeabilityCamp.kmin = kmin
        If aSoil.SeepPermeabilityMcamp IsNot Nothing Then If Not aSoil.SeepPermeabilityMcamp.IskminValid Then aSoil.SeepPermeabilityMcamp.kmin = kmin
        If aSoil.SeepPermeabilityM IsNot Nothing Then If Not aSoil.SeepPermeabilityM.IskminValid Then aSoil.SeepPermeabilityM.kmin = kmin
        If aSoil.SeepPermeabilityVG IsNot Nothing Then If Not aSoil.SeepPermeabilityVG.IskminValid Then aSoil.SeepPermeabilityVG.kmin = kmin
        If aSoil.SeepPermeabilityFX IsNot Nothing Then If Not aSoil.SeepPermeabilityFX.IskminValid Then aSoil.SeepPermeabilityFX.kmin = kmin
        If aSoil.SeepPermeabilityG IsNot Nothing Then If Not aSoil.SeepPermeabilityG.IskminValid Then aSoil.SeepPermeabilityG.kmin = kmin
        If aSoil.SeepPermeabilityKunze IsNot Nothing Then If Not aSoil.SeepPermeabilityKunze.IskminValid Then aSoil.SeepPermeabilityKunze.kmin = kmin
        If aSoil.SeepPermeabilityF2PM IsNot Nothing Then If Not aSoil.SeepPermeabilityF2PM.IskminValid Then aSoil.SeepPermeabilityF2PM.kmin = kmin

        If aSoil.SeepPermeabilityVu IsNot Nothing Then If Not aSoil.SeepPermeabilityVu.IskminValid Then aSoil.SeepPermeabilityVu.kmin = kmin

        ' Each saturated-conductivity estimate without a valid value is set to the same default
        ' kmin.
        If aSoil.SeepSaturatedK IsNot Nothing Then
            If Not aSoil.SeepSaturatedK.IsInverseksatValid Then aSoil.SeepSaturatedK.Inverse_ksat = kmin
            If Not aSoil.SeepSaturatedK.IsAirEntryksatValid Then aSoil.SeepSaturatedK.Air_Entry_ksat = kmin
            If Not aSoil.SeepSaturatedK.IsHazensksatValid Then aSoil.SeepSaturatedK.Hazens_ksat = kmin
            If Not aSoil.SeepSaturatedK.IsKozenyCarmanksatValid Then aSoil.SeepSaturatedK.Kozeny_Carman_ksat = kmin
            If Not aSoil.SeepSaturatedK.IsRawls1983ksatValid Then aSoil.SeepSaturatedK.Rawls_1983_ksat = kmin
            If Not aSoil.SeepSaturatedK.IsRawls1993ksatValid Then aSoil.SeepSaturatedK.Rawls_1993_ksat = kmin
            If Not aSoil.SeepSaturatedK.IsSlichterksatValid Then aSoil.SeepSaturatedK.Slichter_ksat = kmin
            If Not aSoil.SeepSaturatedK.IsTerzaghiksatValid Then aSoil.SeepSaturatedK.Terzaghi_ksat = kmin
            If Not aSoil.SeepSaturatedK.IsKozenyksatValid Then aSoil.SeepSaturatedK.Kozeny_ksat = kmin
            If Not aSoil.SeepSaturatedK.IsUSBRksatValid Then aSoil.SeepSaturatedK.USBR_ksat = kmin
            If Not aSoil.SeepSaturatedK.IsBeyerksatValid Then aSoil.SeepSaturatedK.Beyer_ksat = kmin
            If Not aSoil.SeepSaturatedK.IsKrugerksatValid Then aSoil.SeepSaturatedK.Kruger_ksat = kmin
            If Not aSoil.SeepSaturatedK.IsZamarinksatValid Then aSoil.SeepSaturatedK.Zamarin_ksat = kmin
            If Not aSoil.SeepSaturatedK.IsFairHatchksatValid Then aSoil.SeepSaturatedK.FairHatch_ksat = kmin
            If Not aSoil.SeepSaturatedK.IsNAVFACksatValid Then aSoil.SeepSaturatedK.k_NAVFAC = kmin
            If Not aSoil.SeepSaturatedK.IsChapuisksatValid Then aSoil.SeepSaturatedK.k_Chapuis = kmin
        End If
        ' The FX permeability function is always written as DATA, whatever write option was
        ' loaded.
        If aSoil.SeepPermeabilityFX IsNot Nothing Then
            If aSoil.SeepPermeabilityFX.Write_Option <> WRITEOPTION.DATA Then aSoil.SeepPermeabilityFX.Write_Option = WRITEOPTION.DATA
        End If


        ' With flux active, all R-squared fits are updated before Validate_Error runs, so the
        ' error check sees the refreshed fits.
        If Me.HasSVFlux Then
            GeneralCode.UpdateALLRSquared(Me, aSoil, False)
            aSoil.Validate_Error()
        End If

        ' Without user suction and conductivity data there is nothing to fit against. The Error of
        ' each listed permeability function is therefore set to 0.0, overwriting any value
        ' computed just above.
        If aSoil.SoilData Is Nothing OrElse aSoil.SoilData.HydeUserSuction Is Nothing OrElse aSoil.SoilData.HydeUserSuction.Count = 0 OrElse aSoil.SoilData.HydeUserConductivity Is Nothing OrElse aSoil.SoilData.HydeUserConductivity.Count = 0 Then
            If Not aSoil.SeepPermeabilityBC Is Nothing Then aSoil.SeepPermeabilityBC.Error = 0.0
            If Not aSoil.SeepPermeabilityLeong Is Nothing Then aSoil.SeepPermeabilityLeong.Error = 0.0
            If Not aSoil.SeepPermeabilityCamp Is Nothing Then aSoil.SeepPermeabilityCamp.Error = 0.0
            If Not aSoil.SeepPermeabilityMcamp Is Nothing Then aSoil.SeepPermeabilityMcamp.Error = 0.0
            If Not aSoil.SeepPermeabilityM Is Nothing Then aSoil.SeepPermeabilityM.Error = 0.0
            If Not aSoil.SeepPermeabilityVG Is Nothing Then aSoil.SeepPermeabilityVG.Error = 0.0
            If Not aSoil.SeepPermeabilityFX Is Nothing Then aSoil.SeepPermeabilityFX.Error = 0.0
            If Not aSoil.SeepPermeabilityG Is Nothing Then aSoil.SeepPermeabilityG.Error = 0.0
            If Not aSoil.SeepPermeabilityKunze Is Nothing Then aSoil.SeepPermeabilityKunze.Error = 0.0

            If Not aSoil.SeepPermeabilityVu Is Nothing Then aSoil.SeepPermeabilityVu.Error = 0.0

        End If

        ' With the FEHM solver, a positive mv is zeroed unless aquifer compressibility is
        ' included.
        If CurrentSolver() = GlobalSettings.SOLVER.FEHM AndAlso HasSVFlux() Then
            If Not aSoil.SoilSettings_SVFlux.IncludeAquiferCompressibility AndAlso aSoil.SoilSettings_SVFlux.mv > 0 Then
                aSoil.SoilSettings_SVFlux.mv = 0
            End If
        End If

        ' A one-time conversion turns on anisotropy when the stored ratios or angles differ from
        ' their neutral values (ratio 1, angle 0). In 3D, the y and z ratios and both angles are
        ' checked; other system types check only kyratio and alpha. For example, kyratio 0.5 sets
        ' applyAnisotropy. The flag is only ever set to True here, never cleared.
        If Not IsNothing(aSoil.SoilSettings_SVFlux) Then
            If Not aSoil.SoilSettings_SVFlux.IsanisotropyConverted Then

                If HasSVFlux() Then
                    If SystemType() = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then
                        If aSoil.SoilSettings_SVFlux.kyratio <> 1.0 OrElse aSoil.SoilSettings_SVFlux.alpha <> 0 OrElse aSoil.SoilSettings_SVFlux.kzratio <> 1 OrElse aSoil.SoilSettings_SVFlux.beta <> 0 Then
                            aSoil.SoilSettings_SVFlux.applyAnisotropy = True
                        End If
                    Else
                        If aSoil.SoilSettings_SVFlux.kyratio <> 1.0 OrElse aSoil.SoilSettings_SVFlux.alpha <> 0 Then
                            aSoil.SoilSettings_SVFlux.applyAnisotropy = True
                        End If
                    End If
                End If
                ' The converted flag is set even when flux is inactive, so later validations never
                ' run this conversion again.
                aSoil.SoilSettings_SVFlux.IsanisotropyConverted = True
            End If
        End If

        ' The same one-time conversion is applied to diffusion anisotropy, using the Dm ratios and
        ' the dm angles and its own converted flag.
        If Not IsNothing(aSoil.SoilSettings_SVFlux) Then
            If Not aSoil.SoilSettings_SVFlux.IsanisotropyDiffusionConverted Then

                If HasSVFlux() Then

                    If SystemType() = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then
                        If aSoil.SoilSettings_SVFlux.Dmyratio <> 1.0 OrElse aSoil.SoilSettings_SVFlux.dmAlpha <> 0 OrElse aSoil.SoilSettings_SVFlux.Dmzratio <> 1 OrElse aSoil.SoilSettings_SVFlux.dmBeta <> 0 Then
                            aSoil.SoilSettings_SVFlux.applyAnisotropyDiffusion = True
                        End If
                    Else
                        If aSoil.SoilSettings_SVFlux.Dmyratio <> 1.0 OrElse aSoil.SoilSettings_SVFlux.dmAlpha <> 0 Then
                            aSoil.SoilSettings_SVFlux.applyAnisotropyDiffusion = True
                        End If
                    End If
                End If
                aSoil.SoilSettings_SVFlux.IsanisotropyDiffusionConverted = True
            End If
        End If
        ' A seismic material whose theory is NONE is given LINEAR_ELASTIC. Any theory already
        ' chosen is left as it is.
        If HasSVSeismic() Then
            If Not aSoil.SoilSettings_SVSeismic Is Nothing AndAlso (aSoil.SoilSettings_SVSeismic.SVSeismicTheoryType = Materials.SVSeismic.SVSEISMIC_MODEL_THEORY.NONE) Then

                aSoil.SoilSettings_SVSeismic.SVSeismicTheoryType = Materials.SVSeismic.SVSEISMIC_MODEL_THEORY.LINEAR_ELASTIC
            End If
        End If

    End Sub
#End Region

End Class
End Namespace
