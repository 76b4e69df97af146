Namespace My.Resources

    Partial Friend Class SVCStrings

        Friend Shared ReadOnly Property TR_UnableToFindPParameterForMaterial_param1_() As String
            Get
                Return ResourceManager.GetString("TR_UnableToFindPParameterForMaterial{param1}", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Unabletoimport() As String
            Get
                Return ResourceManager.GetString("TR_Unabletoimport", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_UncheckingTheDistributionTagWillClearAnyOtherInternalPUBLICDistributionTagsSetContinue() As String
            Get
                Return ResourceManager.GetString("TR_UncheckingTheDistributionTagWillClearAnyOtherInternalPUBLICDistributionTagsSetCo" & _
                        "ntinue", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_UnderRelaxationFactor() As String
            Get
                Return ResourceManager.GetString("TR_UnderRelaxationFactor", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_UnderRelaxationFactormustbebetween0and1() As String
            Get
                Return ResourceManager.GetString("TR_UnderRelaxationFactormustbebetween0and1", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Undisturbed() As String
            Get
                Return ResourceManager.GetString("TR_Undisturbed", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_UndrainedStrengthCu() As String
            Get
                Return ResourceManager.GetString("TR_UndrainedStrengthCu", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_UnfrozenData() As String
            Get
                Return ResourceManager.GetString("TR_UnfrozenData", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_UnfrozenMaterial() As String
            Get
                Return ResourceManager.GetString("TR_UnfrozenMaterial", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_UnfrozenWaterContent() As String
            Get
                Return ResourceManager.GetString("TR_UnfrozenWaterContent", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Uniform() As String
            Get
                Return ResourceManager.GetString("TR_Uniform", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_UniformSupportDistribution() As String
            Get
                Return ResourceManager.GetString("TR_UniformSupportDistribution", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_UniformSupports() As String
            Get
                Return ResourceManager.GetString("TR_UniformSupports", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Unimodal() As String
            Get
                Return ResourceManager.GetString("TR_Unimodal", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_UnimodalFit() As String
            Get
                Return ResourceManager.GetString("TR_UnimodalFit", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_UniqueFluxSectionNameRequired() As String
            Get
                Return ResourceManager.GetString("TR_UniqueFluxSectionNameRequired", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_UnitComparison() As String
            Get
                Return ResourceManager.GetString("TR_UnitComparison", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_UnitConversion() As String
            Get
                Return ResourceManager.GetString("TR_UnitConversion", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_UnitFormatErrorInTRNFile() As String
            Get
                Return ResourceManager.GetString("TR_UnitFormatErrorInTRNFile", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_UnitMissingInTRNFile() As String
            Get
                Return ResourceManager.GetString("TR_UnitMissingInTRNFile", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Units() As String
            Get
                Return ResourceManager.GetString("TR_Units", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_UnitsInDatFilesDoNotMatchCurrentModelUnits() As String
            Get
                Return ResourceManager.GetString("TR_UnitsInDatFilesDoNotMatchCurrentModelUnits", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_UnitsInTrnFilesDoNotMatchCurrentModelUnits() As String
            Get
                Return ResourceManager.GetString("TR_UnitsInTrnFilesDoNotMatchCurrentModelUnits", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_UnitsMatchError() As String
            Get
                Return ResourceManager.GetString("TR_UnitsMatchError", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_UnitsMatchWarning() As String
            Get
                Return ResourceManager.GetString("TR_UnitsMatchWarning", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_UnitSystem() As String
            Get
                Return ResourceManager.GetString("TR_UnitSystem", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_UnitWeight() As String
            Get
                Return ResourceManager.GetString("TR_UnitWeight", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_UnitWeightAboveWaterTableWillBeSetToFalseForAllMaterials() As String
            Get
                Return ResourceManager.GetString("TR_UnitWeightAboveWaterTableWillBeSetToFalseForAllMaterials", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_UnitWeightAboveWT() As String
            Get
                Return ResourceManager.GetString("TR_UnitWeightAboveWT", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_UnitWeightOfWater() As String
            Get
                Return ResourceManager.GetString("TR_UnitWeightOfWater", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_UnitWeightOption() As String
            Get
                Return ResourceManager.GetString("TR_UnitWeightOption", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_UnitWeightuwt() As String
            Get
                Return ResourceManager.GetString("TR_UnitWeightuwt", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Unknown() As String
            Get
                Return ResourceManager.GetString("TR_Unknown", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_UnknownLineStyle() As String
            Get
                Return ResourceManager.GetString("TR_UnknownLineStyle", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_UnprocessedRequests() As String
            Get
                Return ResourceManager.GetString("TR_UnprocessedRequests", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_UnsatConditionsNote() As String
            Get
                Return ResourceManager.GetString("TR_UnsatConditionsNote", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_UnsatEstimationMethod() As String
            Get
                Return ResourceManager.GetString("TR_UnsatEstimationMethod", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_UnsatProperties() As String
            Get
                Return ResourceManager.GetString("TR_UnsatProperties", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Unsaturated() As String
            Get
                Return ResourceManager.GetString("TR_Unsaturated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_UnsaturatedConditionsNote() As String
            Get
                Return ResourceManager.GetString("TR_UnsaturatedConditionsNote", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_UnsaturatedConsolidation() As String
            Get
                Return ResourceManager.GetString("TR_UnsaturatedConsolidation", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_UnsaturatedMaterial0() As String
            Get
                Return ResourceManager.GetString("TR_UnsaturatedMaterial0", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_UnsaturatedPermMethodsDoNotCurrentlyWorkWithSpatialVariability() As String
            Get
                Return ResourceManager.GetString("TR_UnsaturatedPermMethodsDoNotCurrentlyWorkWithSpatialVariability", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_UnsuccessfulAssignments() As String
            Get
                Return ResourceManager.GetString("TR_UnsuccessfulAssignments", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Up() As String
            Get
                Return ResourceManager.GetString("TR_Up", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_UpdateAvailable() As String
            Get
                Return ResourceManager.GetString("TR_UpdateAvailable", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_UpdateFEMSolverRuntime() As String
            Get
                Return ResourceManager.GetString("TR_UpdateFEMSolverRuntime", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_UpdateHeatPerformance() As String
            Get
                Return ResourceManager.GetString("TR_UpdateHeatPerformance", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_UpdateMethod() As String
            Get
                Return ResourceManager.GetString("TR_UpdateMethod", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_UpdateMethodModelStartandEndTimes() As String
            Get
                Return ResourceManager.GetString("TR_UpdateMethodModelStartandEndTimes", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_UpdateModelGroups() As String
            Get
                Return ResourceManager.GetString("TR_UpdateModelGroups", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_UpdatesAvailableFor() As String
            Get
                Return ResourceManager.GetString("TR_UpdatesAvailableFor", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Updatewellheatperformanceantunnelheatperformancevaluesto1000xtheaveragevolumetricheatcapacity() As String
            Get
                Return ResourceManager.GetString("TR_Updatewellheatperformanceantunnelheatperformancevaluesto1000xtheaveragevolumetric" & _
                        "heatcapacity", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_uploadmodels() As String
            Get
                Return ResourceManager.GetString("TR_uploadmodels", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_UploadSoils() As String
            Get
                Return ResourceManager.GetString("TR_UploadSoils", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_UptoDepth() As String
            Get
                Return ResourceManager.GetString("TR_UptoDepth", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_UpwindTransmissibilityIncludingPermeability() As String
            Get
                Return ResourceManager.GetString("TR_UpwindTransmissibilityIncludingPermeability", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_USCSPercentages() As String
            Get
                Return ResourceManager.GetString("TR_USCSPercentages", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_USDAPercentages() As String
            Get
                Return ResourceManager.GetString("TR_USDAPercentages", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_USDAPercentageValidated() As String
            Get
                Return ResourceManager.GetString("TR_USDAPercentageValidated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_USDAPercentClay() As String
            Get
                Return ResourceManager.GetString("TR_USDAPercentClay", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_USDAPercentSand() As String
            Get
                Return ResourceManager.GetString("TR_USDAPercentSand", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Use0ToDisableGeo_referencing() As String
            Get
                Return ResourceManager.GetString("TR_Use0ToDisableGeo-referencing", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_UseAnalyzeToRunTheSolverAndWaitUntilTheSolverHasFinishedRunning() As String
            Get
                Return ResourceManager.GetString("TR_UseAnalyzeToRunTheSolverAndWaitUntilTheSolverHasFinishedRunning", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_UseDeterministicPiezometricLineas() As String
            Get
                Return ResourceManager.GetString("TR_UseDeterministicPiezometricLineas", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_UseDeterministicWaterTableLineas() As String
            Get
                Return ResourceManager.GetString("TR_UseDeterministicWaterTableLineas", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_UseFEHMPLAXISLEoutputfile_internal_() As String
            Get
                Return ResourceManager.GetString("TR_UseFEHMPLAXISLEoutputfile(internal)", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_UseFlexPDEMeshINTERNAL() As String
            Get
                Return ResourceManager.GetString("TR_UseFlexPDEMeshINTERNAL", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_UseLocalContourLines() As String
            Get
                Return ResourceManager.GetString("TR_UseLocalContourLines", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_UseMaterialColorsForLines() As String
            Get
                Return ResourceManager.GetString("TR_UseMaterialColorsForLines", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_UseModelGrouping() As String
            Get
                Return ResourceManager.GetString("TR_UseModelGrouping", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_UseModelOrdering() As String
            Get
                Return ResourceManager.GetString("TR_UseModelOrdering", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_UseProjectOrdering() As String
            Get
                Return ResourceManager.GetString("TR_UseProjectOrdering", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_UserAccessibility() As String
            Get
                Return ResourceManager.GetString("TR_UserAccessibility", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_userctrl() As String
            Get
                Return ResourceManager.GetString("TR_userctrl", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_UserDefinedGeometry() As String
            Get
                Return ResourceManager.GetString("TR_UserDefinedGeometry", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_UserDefinedTexture() As String
            Get
                Return ResourceManager.GetString("TR_UserDefinedTexture", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_UseRelativeDisplacement() As String
            Get
                Return ResourceManager.GetString("TR_UseRelativeDisplacement", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_UserInfo() As String
            Get
                Return ResourceManager.GetString("TR_UserInfo", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_UserInputElevationAcumesh1D() As String
            Get
                Return ResourceManager.GetString("TR_UserInputElevationAcumesh1D", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_UserInputs() As String
            Get
                Return ResourceManager.GetString("TR_UserInputs", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_UserManagement() As String
            Get
                Return ResourceManager.GetString("TR_UserManagement", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_UserManual() As String
            Get
                Return ResourceManager.GetString("TR_UserManual", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_username() As String
            Get
                Return ResourceManager.GetString("TR_username", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_UsernameIsInvalid() As String
            Get
                Return ResourceManager.GetString("TR_UsernameIsInvalid", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_userstatus() As String
            Get
                Return ResourceManager.GetString("TR_userstatus", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_UseSaturatedSolutionasIntermediateStep() As String
            Get
                Return ResourceManager.GetString("TR_UseSaturatedSolutionasIntermediateStep", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_UseTheBoundaryConditionsDialogToSpecifyAWaterBoundaryConditiononTheSegmentsThatLieBelowTheWaterTable() As String
            Get
                Return ResourceManager.GetString("TR_UseTheBoundaryConditionsDialogToSpecifyAWaterBoundaryConditiononTheSegmentsThatLieBelo" & _
                        "wTheWaterTable", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_UseTheMouseCursorToChooseTheRegionSegment() As String
            Get
                Return ResourceManager.GetString("TR_UseTheMouseCursorToChooseTheRegionSegment", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_UseTheMouseCursorToDrawTheSupport() As String
            Get
                Return ResourceManager.GetString("TR_UseTheMouseCursorToDrawTheSupport", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_UseTheNewButtonToAddBoundaryConditionsToTheModel() As String
            Get
                Return ResourceManager.GetString("TR_UseTheNewButtonToAddBoundaryConditionsToTheModel", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_UsetheStageSettingsdialogtomaketherequiredchanges() As String
            Get
                Return ResourceManager.GetString("TR_UsetheStageSettingsdialogtomaketherequiredchanges", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_UseThisFormToReplaceOneMaterialWithAnotherWithoutTheNeedToSelect_param1_Individually() As String
            Get
                Return ResourceManager.GetString("TR_UseThisFormToReplaceOneMaterialWithAnotherWithoutTheNeedToSelect{param1}Individually", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_UseTimePeriod() As String
            Get
                Return ResourceManager.GetString("TR_UseTimePeriod", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Usingmorethan30plotoutputtimescansignificantlyincreasemodelruntimeandoutputprocessingtime() As String
            Get
                Return ResourceManager.GetString("TR_Usingmorethan30plotoutputtimescansignificantlyincreasemodelruntimeandoutputprocessin" & _
                        "gtime", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Validate() As String
            Get
                Return ResourceManager.GetString("TR_Validate", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ValidatePrecipitationDailyIntensity() As String
            Get
                Return ResourceManager.GetString("TR_ValidatePrecipitationDailyIntensity", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Value() As String
            Get
                Return ResourceManager.GetString("TR_Value", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ValueOfUpstreamWeighting() As String
            Get
                Return ResourceManager.GetString("TR_ValueOfUpstreamWeighting", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_VaporEnhancdFactor() As String
            Get
                Return ResourceManager.GetString("TR_VaporEnhancdFactor", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_VaporRelativePermeability() As String
            Get
                Return ResourceManager.GetString("TR_VaporRelativePermeability", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Variable() As String
            Get
                Return ResourceManager.GetString("TR_Variable", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_VariableLegend() As String
            Get
                Return ResourceManager.GetString("TR_VariableLegend", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_VariableMatchError() As String
            Get
                Return ResourceManager.GetString("TR_VariableMatchError", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_VariableName() As String
            Get
                Return ResourceManager.GetString("TR_VariableName", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Variables() As String
            Get
                Return ResourceManager.GetString("TR_Variables", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_VariablesaremissingfromtheDATfile() As String
            Get
                Return ResourceManager.GetString("TR_VariablesaremissingfromtheDATfile", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_VariablesInFile() As String
            Get
                Return ResourceManager.GetString("TR_VariablesInFile", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_VariousDontchange() As String
            Get
                Return ResourceManager.GetString("TR_VariousDontchange", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_VarsRequiredToImportInSVChem() As String
            Get
                Return ResourceManager.GetString("TR_VarsRequiredToImportInSVChem", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Vectors() As String
            Get
                Return ResourceManager.GetString("TR_Vectors", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_VectorSettings() As String
            Get
                Return ResourceManager.GetString("TR_VectorSettings", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_VectorShownInterval() As String
            Get
                Return ResourceManager.GetString("TR_VectorShownInterval", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_VereeckenEstimation() As String
            Get
                Return ResourceManager.GetString("TR_VereeckenEstimation", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Verification() As String
            Get
                Return ResourceManager.GetString("TR_Verification", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_VerificationGraphs() As String
            Get
                Return ResourceManager.GetString("TR_VerificationGraphs", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_VerificationLog() As String
            Get
                Return ResourceManager.GetString("TR_VerificationLog", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_VerificationManual() As String
            Get
                Return ResourceManager.GetString("TR_VerificationManual", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_VerificationManuals() As String
            Get
                Return ResourceManager.GetString("TR_VerificationManuals", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_VerificationModelsList() As String
            Get
                Return ResourceManager.GetString("TR_VerificationModelsList", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Version() As String
            Get
                Return ResourceManager.GetString("TR_Version", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Version2009ExampleModelFileFolder() As String
            Get
                Return ResourceManager.GetString("TR_Version2009ExampleModelFileFolder", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_VersionCheck() As String
            Get
                Return ResourceManager.GetString("TR_VersionCheck", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_VertexReduction() As String
            Get
                Return ResourceManager.GetString("TR_VertexReduction", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Vertical() As String
            Get
                Return ResourceManager.GetString("TR_Vertical", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_VerticalAnchor() As String
            Get
                Return ResourceManager.GetString("TR_VerticalAnchor", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_VerticalBearingMethod() As String
            Get
                Return ResourceManager.GetString("TR_VerticalBearingMethod", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_VerticalForce() As String
            Get
                Return ResourceManager.GetString("TR_VerticalForce", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_VerticalLabels() As String
            Get
                Return ResourceManager.GetString("TR_VerticalLabels", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_VerticalLineEncounteredInInitialWaterTable() As String
            Get
                Return ResourceManager.GetString("TR_VerticalLineEncounteredInInitialWaterTable", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_VerticalLoadComponent() As String
            Get
                Return ResourceManager.GetString("TR_VerticalLoadComponent", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Verticalloadcomponentgeneratesexcesspore() As String
            Get
                Return ResourceManager.GetString("TR_Verticalloadcomponentgeneratesexcesspore", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_VerticalLoadComponentGeneratesExcessPorePressureWhenMaterialsWithBBarGTZero() As String
            Get
                Return ResourceManager.GetString("TR_VerticalLoadComponentGeneratesExcessPorePressureWhenMaterialsWithBBarGTZero", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_VerticalLoadGeneratesEPP() As String
            Get
                Return ResourceManager.GetString("TR_VerticalLoadGeneratesEPP", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_VerticalSeismicCoefficient() As String
            Get
                Return ResourceManager.GetString("TR_VerticalSeismicCoefficient", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_VerticalTitle() As String
            Get
                Return ResourceManager.GetString("TR_VerticalTitle", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_VerticalZComponent() As String
            Get
                Return ResourceManager.GetString("TR_VerticalZComponent", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_VerySmall() As String
            Get
                Return ResourceManager.GetString("TR_VerySmall", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_VGFittingParameter() As String
            Get
                Return ResourceManager.GetString("TR_VGFittingParameter", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_VGRealativePermeabilityProperties() As String
            Get
                Return ResourceManager.GetString("TR_VGRealativePermeabilityProperties", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_View() As String
            Get
                Return ResourceManager.GetString("TR_View", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ViewLog() As String
            Get
                Return ResourceManager.GetString("TR_ViewLog", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ViewModelInformation() As String
            Get
                Return ResourceManager.GetString("TR_ViewModelInformation", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ViewTimeFrame() As String
            Get
                Return ResourceManager.GetString("TR_ViewTimeFrame", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Viscosity() As String
            Get
                Return ResourceManager.GetString("TR_Viscosity", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ViscosityOptions() As String
            Get
                Return ResourceManager.GetString("TR_ViscosityOptions", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_VisibleIn3D() As String
            Get
                Return ResourceManager.GetString("TR_VisibleIn3D", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_VisualizationPerformance() As String
            Get
                Return ResourceManager.GetString("TR_VisualizationPerformance", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Visualize() As String
            Get
                Return ResourceManager.GetString("TR_Visualize", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_VisualizePonding() As String
            Get
                Return ResourceManager.GetString("TR_VisualizePonding", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_VoidRatio() As String
            Get
                Return ResourceManager.GetString("TR_VoidRatio", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_VoidRatio__1kPa_() As String
            Get
                Return ResourceManager.GetString("TR_VoidRatio(@1kPa)", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_VoidRatio__20_89psf_() As String
            Get
                Return ResourceManager.GetString("TR_VoidRatio(@20.89psf)", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_VoidRatioConstitutiveSurface() As String
            Get
                Return ResourceManager.GetString("TR_VoidRatioConstitutiveSurface", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_VoidRatioe() As String
            Get
                Return ResourceManager.GetString("TR_VoidRatioe", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Volume() As String
            Get
                Return ResourceManager.GetString("TR_Volume", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_VolumeChangeIndexWithRespectToNmsCs() As String
            Get
                Return ResourceManager.GetString("TR_VolumeChangeIndexWithRespectToNmsCs", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_VolumeFractionForFractureNodes() As String
            Get
                Return ResourceManager.GetString("TR_VolumeFractionForFractureNodes", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_VolumeLegend() As String
            Get
                Return ResourceManager.GetString("TR_VolumeLegend", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_VolumeMass() As String
            Get
                Return ResourceManager.GetString("TR_VolumeMass", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_VolumeMassParameters() As String
            Get
                Return ResourceManager.GetString("TR_VolumeMassParameters", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_VolumetricAirHeatCapacity() As String
            Get
                Return ResourceManager.GetString("TR_VolumetricAirHeatCapacity", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_VolumetricHeatCapacityData() As String
            Get
                Return ResourceManager.GetString("TR_VolumetricHeatCapacityData", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_VolumetricIceHeatCapacity() As String
            Get
                Return ResourceManager.GetString("TR_VolumetricIceHeatCapacity", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_VolumetricResidualWaterContent() As String
            Get
                Return ResourceManager.GetString("TR_VolumetricResidualWaterContent", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_VolumetricSpecificHeat() As String
            Get
                Return ResourceManager.GetString("TR_VolumetricSpecificHeat", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_VolumetricVaporHeatCapacity() As String
            Get
                Return ResourceManager.GetString("TR_VolumetricVaporHeatCapacity", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_VolumetricWaterContent() As String
            Get
                Return ResourceManager.GetString("TR_VolumetricWaterContent", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_VolumetricWaterContentOption() As String
            Get
                Return ResourceManager.GetString("TR_VolumetricWaterContentOption", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_VolumetricWaterHeatCapacity() As String
            Get
                Return ResourceManager.GetString("TR_VolumetricWaterHeatCapacity", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_VWC() As String
            Get
                Return ResourceManager.GetString("TR_VWC", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_VWCAndWaterFlux() As String
            Get
                Return ResourceManager.GetString("TR_VWCAndWaterFlux", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_VwcGroundwater() As String
            Get
                Return ResourceManager.GetString("TR_VwcGroundwater", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_VWCOutputNotAvailable_param1_() As String
            Get
                Return ResourceManager.GetString("TR_VWCOutputNotAvailable{param1}", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_VWCProperties() As String
            Get
                Return ResourceManager.GetString("TR_VWCProperties", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_VWCTransferredFromTRNFile() As String
            Get
                Return ResourceManager.GetString("TR_VWCTransferredFromTRNFile", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Warning() As String
            Get
                Return ResourceManager.GetString("TR_Warning", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_WARNING_param1_ModelsHaveABadOriginSetting() As String
            Get
                Return ResourceManager.GetString("TR_WARNING{param1}ModelsHaveABadOriginSetting", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_WARNING_param1_ModelsHaveABadSystemSetting() As String
            Get
                Return ResourceManager.GetString("TR_WARNING{param1}ModelsHaveABadSystemSetting", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_WarningCoordinatesFallOutsideOfModel() As String
            Get
                Return ResourceManager.GetString("TR_WarningCoordinatesFallOutsideOfModel", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_WarningEnteredVolumetricWaterContentIsAbnormallyHigh() As String
            Get
                Return ResourceManager.GetString("TR_WarningEnteredVolumetricWaterContentIsAbnormallyHigh", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_WarningLargeNumberOfDataPointsInput() As String
            Get
                Return ResourceManager.GetString("TR_WarningLargeNumberOfDataPointsInput", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_WarningMessageTextHere() As String
            Get
                Return ResourceManager.GetString("TR_WarningMessageTextHere", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_WarningRecheckYourModelOutputSettingsAfterUsingThisFeature() As String
            Get
                Return ResourceManager.GetString("TR_WarningRecheckYourModelOutputSettingsAfterUsingThisFeature", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_WarningTheRecommendedRangeIs_param1_To_param2_() As String
            Get
                Return ResourceManager.GetString("TR_WarningTheRecommendedRangeIs{param1}To{param2}", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_WarningThevaluefortheminimumheadconstraintisbelowthebottomelevationofthewellDoyouwishtocontinue() As String
            Get
                Return ResourceManager.GetString("TR_WarningThevaluefortheminimumheadconstraintisbelowthebottomelevationofthewellDoyou" & _
                        "wishtocontinue", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_WaterBalance() As String
            Get
                Return ResourceManager.GetString("TR_WaterBalance", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_WaterFlowConvection() As String
            Get
                Return ResourceManager.GetString("TR_WaterFlowConvection", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_WaterID() As String
            Get
                Return ResourceManager.GetString("TR_WaterID", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_WaterNormalViscosity() As String
            Get
                Return ResourceManager.GetString("TR_WaterNormalViscosity", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_WaterPhase() As String
            Get
                Return ResourceManager.GetString("TR_WaterPhase", resourceCulture)
            End Get
        End Property
    End Class
End Namespace
