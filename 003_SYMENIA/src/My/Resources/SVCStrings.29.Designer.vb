Namespace My.Resources

    Partial Friend Class SVCStrings

        Friend Shared ReadOnly Property TR_TemperatureValue() As String
            Get
                Return ResourceManager.GetString("TR_TemperatureValue", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_TemperatureWellFactor() As String
            Get
                Return ResourceManager.GetString("TR_TemperatureWellFactor", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_TensileCapacity() As String
            Get
                Return ResourceManager.GetString("TR_TensileCapacity", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_TensileStrength() As String
            Get
                Return ResourceManager.GetString("TR_TensileStrength", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_TensionCrackLoading() As String
            Get
                Return ResourceManager.GetString("TR_TensionCrackLoading", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_TensionCrackSurfaceProperties() As String
            Get
                Return ResourceManager.GetString("TR_TensionCrackSurfaceProperties", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_TerminateDrawing() As String
            Get
                Return ResourceManager.GetString("TR_TerminateDrawing", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_TestDate() As String
            Get
                Return ResourceManager.GetString("TR_TestDate", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_TestMethod() As String
            Get
                Return ResourceManager.GetString("TR_TestMethod", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_TetrahedronFilled() As String
            Get
                Return ResourceManager.GetString("TR_TetrahedronFilled", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_TetrahedronOutline() As String
            Get
                Return ResourceManager.GetString("TR_TetrahedronOutline", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Text() As String
            Get
                Return ResourceManager.GetString("TR_Text", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_TextPosition() As String
            Get
                Return ResourceManager.GetString("TR_TextPosition", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_texture() As String
            Get
                Return ResourceManager.GetString("TR_texture", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_TextureAASHTO() As String
            Get
                Return ResourceManager.GetString("TR_TextureAASHTO", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_TextureUSCS() As String
            Get
                Return ResourceManager.GetString("TR_TextureUSCS", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_TextureUSDA() As String
            Get
                Return ResourceManager.GetString("TR_TextureUSDA", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ThawCompressReductionFactor() As String
            Get
                Return ResourceManager.GetString("TR_ThawCompressReductionFactor", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ThawedPermEnhancedFactor() As String
            Get
                Return ResourceManager.GetString("TR_ThawedPermEnhancedFactor", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ThawedSatKOptions() As String
            Get
                Return ResourceManager.GetString("TR_ThawedSatKOptions", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ThawOverConsolidStress() As String
            Get
                Return ResourceManager.GetString("TR_ThawOverConsolidStress", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ThawStrainConstitutive() As String
            Get
                Return ResourceManager.GetString("TR_ThawStrainConstitutive", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ThawStrainConstitutiveInputs() As String
            Get
                Return ResourceManager.GetString("TR_ThawStrainConstitutiveInputs", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ThawStrainConstitutiveOption() As String
            Get
                Return ResourceManager.GetString("TR_ThawStrainConstitutiveOption", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ThawStrainData() As String
            Get
                Return ResourceManager.GetString("TR_ThawStrainData", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ThawStrainDataDialog() As String
            Get
                Return ResourceManager.GetString("TR_ThawStrainDataDialog", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ThawStrainMustBeBetweenZeroAndOne() As String
            Get
                Return ResourceManager.GetString("TR_ThawStrainMustBeBetweenZeroAndOne", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_The_param1_coordinatevalueislargerthanthemaximumallowable() As String
            Get
                Return ResourceManager.GetString("TR_The{param1}coordinatevalueislargerthanthemaximumallowable", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_The_param1_DataMustIncludeTheEndOfTheSimulationTimeRange__param2__param3__() As String
            Get
                Return ResourceManager.GetString("TR_The{param1}DataMustIncludeTheEndOfTheSimulationTimeRange({param2}{param3})", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_The_param1_DataMustIncludeTheStartOfTheSimulationTimeRange__param2__param3__() As String
            Get
                Return ResourceManager.GetString("TR_The{param1}DataMustIncludeTheStartOfTheSimulationTimeRange({param2}{param3})", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_The_param1_MethodRequiresThe_param2_SWCCMethod() As String
            Get
                Return ResourceManager.GetString("TR_The{param1}MethodRequiresThe{param2}SWCCMethod", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_The_param1_OfADistributedLoadMustBeOnTheSameRegionBoundarySegmentAsThe_param2_() As String
            Get
                Return ResourceManager.GetString("TR_The{param1}OfADistributedLoadMustBeOnTheSameRegionBoundarySegmentAsThe{param2}", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_TheAEVCloseTo0_1() As String
            Get
                Return ResourceManager.GetString("TR_TheAEVCloseTo0.1", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_TheAEVLessThanTheSaturationSuction() As String
            Get
                Return ResourceManager.GetString("TR_TheAEVLessThanTheSaturationSuction", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_TheAreNoPointGraphsDefinedInTheModel() As String
            Get
                Return ResourceManager.GetString("TR_TheAreNoPointGraphsDefinedInTheModel", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_thebodyloadisautomaticallyaddedforConstructionlayer() As String
            Get
                Return ResourceManager.GetString("TR_thebodyloadisautomaticallyaddedforConstructionlayer", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ThecombinationofFullySpecifiedWedgesandGeneralSurfacesinthismodelwillresultinalargenumberofsliptrialsandmayleadtolonganalysistimesConsiderreducingthenumberofslipsurfacesdefinedinthemodel() As String
            Get
                Return ResourceManager.GetString("TR_ThecombinationofFullySpecifiedWedgesandGeneralSurfacesinthismodelwillresultinalargenumberofsliptrialsandmayleadtolonganalysistimesConsiderreducingthenumberofslipsurfacesdefinedinthemodel", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_TheCommonSettingsOfTheCurrentResultWillTakeOnTheCommonSettingsOfTheGroupContinue() As String
            Get
                Return ResourceManager.GetString("TR_TheCommonSettingsOfTheCurrentResultWillTakeOnTheCommonSettingsOfTheGroupContinue", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Thecomplexhasnotbeenassignedanycomponents() As String
            Get
                Return ResourceManager.GetString("TR_Thecomplexhasnotbeenassignedanycomponents", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_TheComponent_param1_IsCurrentlyInUseRemoveAssociationsBeforeDeletingTheComponent_() As String
            Get
                Return ResourceManager.GetString("TR_TheComponent{param1}IsCurrentlyInUseRemoveAssociationsBeforeDeletingTheComponent.", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Thecurrentmodelisnotthesamesystemastheimportedonetheimportwillbecancelled() As String
            Get
                Return ResourceManager.GetString("TR_Thecurrentmodelisnotthesamesystemastheimportedonetheimportwillbecancelled", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_TheCurrentSettingsLimitTheAnalysisToSaturatedOnlyFlowIfYouWantToUseUnsaturatedMaterialsPleaseGoToTheModelSettingsDialogAndSelectTheUnsaturatedFlowOption() As String
            Get
                Return ResourceManager.GetString("TR_TheCurrentSettingsLimitTheAnalysisToSaturatedOnlyFlowIfYouWantToUseUnsaturatedMaterialsPleaseGoToTheModelSettingsDialogAndSelectTheUnsaturatedFlowOption", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_TheCuttingPlaneEquationIs() As String
            Get
                Return ResourceManager.GetString("TR_TheCuttingPlaneEquationIs", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_TheDatFileForThisModelIsNotTurnedOn() As String
            Get
                Return ResourceManager.GetString("TR_TheDatFileForThisModelIsNotTurnedOn", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_TheDatFileMustContainTheVariablesSxSySxyS1S3() As String
            Get
                Return ResourceManager.GetString("TR_TheDatFileMustContainTheVariablesSxSySxyS1S3", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_TheDrawPiezometricLineOptionOnTheInitialConditionsDialogMustBeSelectedToDefineAPiezometricLine() As String
            Get
                Return ResourceManager.GetString("TR_TheDrawPiezometricLineOptionOnTheInitialConditionsDialogMustBeSelectedToDefineAPiezometricLine", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_TheDurationForPrecipitationIntensityIsInvalid() As String
            Get
                Return ResourceManager.GetString("TR_TheDurationForPrecipitationIntensityIsInvalid", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_TheEndPoint_InsideSlopePoint_CoordinateOfTheSupportLine() As String
            Get
                Return ResourceManager.GetString("TR_TheEndPoint(InsideSlopePoint)CoordinateOfTheSupportLine", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_TheFile_param1_DoesNotExist() As String
            Get
                Return ResourceManager.GetString("TR_TheFile{param1}DoesNotExist", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_TheFileHasBeenCopiedToTheLocalDirectoryButThePathToTheOriginalFileWillNotBeStored() As String
            Get
                Return ResourceManager.GetString("TR_TheFileHasBeenCopiedToTheLocalDirectoryButThePathToTheOriginalFileWillNotBeStored", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Thefollowingentitieswereimportedfrom() As String
            Get
                Return ResourceManager.GetString("TR_Thefollowingentitieswereimportedfrom", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ThefollowingmaterialsparameterswerenotimportedfromthemodelTheuserhastoenterthemmanuallyin() As String
            Get
                Return ResourceManager.GetString("TR_ThefollowingmaterialsparameterswerenotimportedfromthemodelTheuserhastoenterthemmanuallyin", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_TheFollowingModelFilesWereREMOVEDFromYourModelList() As String
            Get
                Return ResourceManager.GetString("TR_TheFollowingModelFilesWereREMOVEDFromYourModelList", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_TheFollowingModelsFailedToOpen() As String
            Get
                Return ResourceManager.GetString("TR_TheFollowingModelsFailedToOpen", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_TheFollowingPlotsHaveATimeIncrementThatExceedsTheModelDuration() As String
            Get
                Return ResourceManager.GetString("TR_TheFollowingPlotsHaveATimeIncrementThatExceedsTheModelDuration", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ThePeltatra2PointSWCCFitNotAvailableForTheGTSolver() As String
            Get
                Return ResourceManager.GetString("TR_ThePeltatra2PointSWCCFitNotAvailableForTheGTSolver", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_TheGeneralSlipSurfaceWillDeleted() As String
            Get
                Return ResourceManager.GetString("TR_TheGeneralSlipSurfaceWillDeleted", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_TheGlobalHistoryWindowHasBeenAppliedButAValidIntervalHasNotBeenProvided() As String
            Get
                Return ResourceManager.GetString("TR_TheGlobalHistoryWindowHasBeenAppliedButAValidIntervalHasNotBeenProvided", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_TheGSI___param1_DoesNotExist() As String
            Get
                Return ResourceManager.GetString("TR_TheGSI--{param1}DoesNotExist", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_TheHeatCapacityCurveMustHaveAtLeast2PointsForMaterial_param1_() As String
            Get
                Return ResourceManager.GetString("TR_TheHeatCapacityCurveMustHaveAtLeast2PointsForMaterial{param1}", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_TheHistoryWindowHasBeenAppliedToGraph_param1_ButAValidIntervalHasNotBeenProvidedSeeTheGraphPropertiesDialog() As String
            Get
                Return ResourceManager.GetString("TR_TheHistoryWindowHasBeenAppliedToGraph{param1}ButAValidIntervalHasNotBeenProvidedSeeTheGraphPropertiesDialog", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_TheImported_param1_NameHasBeenShortenedTo60CharactersToConformToRENLELORRequirements() As String
            Get
                Return ResourceManager.GetString("TR_TheImported{param1}NameHasBeenShortenedTo60CharactersToConformToRENLELORRequirements", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_TheimportedmodelcontainsmesheswhicharenotsupportedbyFlexPDEtheimportwillbecancelled() As String
            Get
                Return ResourceManager.GetString("TR_TheimportedmodelcontainsmesheswhicharenotsupportedbyFlexPDEtheimportwillbecancelled", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_TheinitialHeadOptionMustNotBeNoneInOrderToOutputVariable_param1__param2_() As String
            Get
                Return ResourceManager.GetString("TR_TheinitialHeadOptionMustNotBeNoneInOrderToOutputVariable{param1}{param2}", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Theintrinsicpermeabilityhasnotbeenprovidedforamaterial() As String
            Get
                Return ResourceManager.GetString("TR_Theintrinsicpermeabilityhasnotbeenprovidedforamaterial", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_TheksatValueShouldMatchTheFirstKDataValueForMaterial_param1_() As String
            Get
                Return ResourceManager.GetString("TR_TheksatValueShouldMatchTheFirstKDataValueForMaterial{param1}", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_TheMagnitudeMustBeAPositiveValue() As String
            Get
                Return ResourceManager.GetString("TR_TheMagnitudeMustBeAPositiveValue", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_TheManualTimeSteppingMethodWillBeUsedAndTheInitialTimeIncrementValuesInTheStageSettingsDialogWillBeUsedAsTheTimeIncrementForDifferentStages() As String
            Get
                Return ResourceManager.GetString("TR_TheManualTimeSteppingMethodWillBeUsedAndTheInitialTimeIncrementValuesInTheStageSettingsDialogWillBeUsedAsTheTimeIncrementForDifferentStages", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_TheMaterialNameCannotContainSingleQuoteCharacters() As String
            Get
                Return ResourceManager.GetString("TR_TheMaterialNameCannotContainSingleQuoteCharacters", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_TheMaterialNameCannotIncludeSomeSpecialCharactersRemoveThe_param1_Character() As String
            Get
                Return ResourceManager.GetString("TR_TheMaterialNameCannotIncludeSomeSpecialCharactersRemoveThe{param1}Character", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_TheMaterialPropertiesWillNeedToBeEnteredAsTheModuleBeingImportedFromIsNotTheSameAsTheCurrentModule() As String
            Get
                Return ResourceManager.GetString("TR_TheMaterialPropertiesWillNeedToBeEnteredAsTheModuleBeingImportedFromIsNotTheSameAsTheCurrentModule", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_TheMaterialTheRegionWillUse() As String
            Get
                Return ResourceManager.GetString("TR_TheMaterialTheRegionWillUse", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_TheMeshGrowthCoefficientMustBeGreaterThan0PleaseCheck_param1_() As String
            Get
                Return ResourceManager.GetString("TR_TheMeshGrowthCoefficientMustBeGreaterThan0PleaseCheck{param1}", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_TheMeshIsNotValid() As String
            Get
                Return ResourceManager.GetString("TR_TheMeshIsNotValid", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_TheMinimumValueMustBeLessThanTheMaximumValue() As String
            Get
                Return ResourceManager.GetString("TR_TheMinimumValueMustBeLessThanTheMaximumValue", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_TheMixed_MassConservative_FormulationHasBeenChosenAndAMaterialSWCCOptionIsSetToData() As String
            Get
                Return ResourceManager.GetString("TR_TheMixed(MassConservative)FormulationHasBeenChosenAndAMaterialSWCCOptionIsSetToData", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_TheModel_param1_WasCreatedInVersion_param2_WhichIsGreaterThanTheVersionCurrentlyInUse_param3_() As String
            Get
                Return ResourceManager.GetString("TR_TheModel{param1}WasCreatedInVersion{param2}WhichIsGreaterThanTheVersionCurrentlyInUse{param3}", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_TheModelNameCannotContainSlashCharacters() As String
            Get
                Return ResourceManager.GetString("TR_TheModelNameCannotContainSlashCharacters", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Thename() As String
            Get
                Return ResourceManager.GetString("TR_Thename", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ThenameofMasterSpeciesalreadyexists() As String
            Get
                Return ResourceManager.GetString("TR_ThenameofMasterSpeciesalreadyexists", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_TheNumberOfNodesGeneratedByTheseMeshSettingsMayExceedTheLimitForThisModelGeometryAMeshMayNotBeGenerated() As String
            Get
                Return ResourceManager.GetString("TR_TheNumberOfNodesGeneratedByTheseMeshSettingsMayExceedTheLimitForThisModelGeometryAMeshMayNotBeGenerated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Theory() As String
            Get
                Return ResourceManager.GetString("TR_Theory", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_TheoryManual() As String
            Get
                Return ResourceManager.GetString("TR_TheoryManual", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_TheoryManuals() As String
            Get
                Return ResourceManager.GetString("TR_TheoryManuals", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_TheOutputFileDoesNotContainTheRequestedTimeStepsPleaseSolveTheModelAgain() As String
            Get
                Return ResourceManager.GetString("TR_TheOutputFileDoesNotContainTheRequestedTimeStepsPleaseSolveTheModelAgain", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_TheOutputTimeStepInAcuMeshMayNotBeCorrectIfTheTimeStepMultiplierIsNotEqualTo1() As String
            Get
                Return ResourceManager.GetString("TR_TheOutputTimeStepInAcuMeshMayNotBeCorrectIfTheTimeStepMultiplierIsNotEqualTo1", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Thepositionsvaluemustbebetweentheminimumandmaximumvaluesofthe() As String
            Get
                Return ResourceManager.GetString("TR_Thepositionsvaluemustbebetweentheminimumandmaximumvaluesofthe", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ThePrecipitationIntensityEndTimeIsNotGreaterThanTheIntensityStartTimeForClimateDataset_param1_() As String
            Get
                Return ResourceManager.GetString("TR_ThePrecipitationIntensityEndTimeIsNotGreaterThanTheIntensityStartTimeForClimateDataset{param1}", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ThePrecipitationIntensityStartAndEndTimesAreNotGreaterThan0AndLessThan100_ForClimateDataset_param1_() As String
            Get
                Return ResourceManager.GetString("TR_ThePrecipitationIntensityStartAndEndTimesAreNotGreaterThan0AndLessThan100%ForClimateDataset{param1}", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ThePrecipitationToleranceValueIsNotGreaterThan0AndLessThan1ForClimateDataset_param1_() As String
            Get
                Return ResourceManager.GetString("TR_ThePrecipitationToleranceValueIsNotGreaterThan0AndLessThan1ForClimateDataset{param1}", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ThePrecipitationToleranceValueIsNotGreaterThan0AndNotLessThan24HoursAtTime_param1_ForClimateDataset_param2_() As String
            Get
                Return ResourceManager.GetString("TR_ThePrecipitationToleranceValueIsNotGreaterThan0AndNotLessThan24HoursAtTime{param1}ForClimateDataset{param2}", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ThePrecipitationToleranceValueIsNotLessThanTheDifferenceOfTheIntensityValuesForClimateDataset_param1_() As String
            Get
                Return ResourceManager.GetString("TR_ThePrecipitationToleranceValueIsNotLessThanTheDifferenceOfTheIntensityValuesForClimateDataset{param1}", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ThePrecipitationToleranceValueIsNotLessThanTheIntensityDurationAtTime_param1_ForClimateDataset_param2_() As String
            Get
                Return ResourceManager.GetString("TR_ThePrecipitationToleranceValueIsNotLessThanTheIntensityDurationAtTime{param1}ForClimateDataset{param2}", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ThePrecipitationToleranceValueIsNotLessThanTheStartingIntensityValueAtTime_param1_ForClimateDataset_param2_TheCalculationCannotCrossOverIntoAdjacentDays() As String
            Get
                Return ResourceManager.GetString("TR_ThePrecipitationToleranceValueIsNotLessThanTheStartingIntensityValueAtTime{param1}ForClimateDataset{param2}TheCalculationCannotCrossOverIntoAdjacentDays", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ThePrecipitationToleranceValueIsNotLessThanTheStartingIntensityValueForClimateDataset_param1_TheCalculationCannotCrossOverIntoAdjacentDays() As String
            Get
                Return ResourceManager.GetString("TR_ThePrecipitationToleranceValueIsNotLessThanTheStartingIntensityValueForClimateDataset{param1}TheCalculationCannotCrossOverIntoAdjacentDays", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_TheProjectionSurfaceSurface_param1_DoesNotMatchTheRestrictToLayerLayer_param2_TheSurfaceMustEitherBeTheTopOrBottomSurfaceThatDefinesTheLayerResult_param3_IsNotValid() As String
            Get
                Return ResourceManager.GetString("TR_TheProjectionSurfaceSurface{param1}DoesNotMatchTheRestrictToLayerLayer{param2}TheSurfaceMustEitherBeTheTopOrBottomSurfaceThatDefinesTheLayerResult{param3}IsNotValid", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_TheProjectYouSelectedIsTheSame() As String
            Get
                Return ResourceManager.GetString("TR_TheProjectYouSelectedIsTheSame", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_TheReactantandtheProductcannotbethesameComponent() As String
            Get
                Return ResourceManager.GetString("TR_TheReactantandtheProductcannotbethesameComponent", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Thereactionnameisalreadyinuseorhasnotbeenentered() As String
            Get
                Return ResourceManager.GetString("TR_Thereactionnameisalreadyinuseorhasnotbeenentered", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ThereAre_param1_ValidModelsInYourProjectsList() As String
            Get
                Return ResourceManager.GetString("TR_ThereAre{param1}ValidModelsInYourProjectsList", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ThereAreGraphsCurrentlySavedForThisClimateBoundary() As String
            Get
                Return ResourceManager.GetString("TR_ThereAreGraphsCurrentlySavedForThisClimateBoundary", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ThereareinitialstressesappliedonInitialStressdialog() As String
            Get
                Return ResourceManager.GetString("TR_ThereareinitialstressesappliedonInitialStressdialog", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ThereAreResultsSpecifiedForThisBoundaryABoundaryNameIsRequiredContinueAndDeleteTheseResults() As String
            Get
                Return ResourceManager.GetString("TR_ThereAreResultsSpecifiedForThisBoundaryABoundaryNameIsRequiredContinueAndDeleteTheseResults", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_TherecommendedsettingfortheMaximumIterationvalueisbetween16and100forShearStrengthReductionmodels() As String
            Get
                Return ResourceManager.GetString("TR_TherecommendedsettingfortheMaximumIterationvalueisbetween16and100forShearStrengthReductionmodels", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_TheRegionNameIsAlreadyInUseOrIsInvalidEnterAnotherName() As String
            Get
                Return ResourceManager.GetString("TR_TheRegionNameIsAlreadyInUseOrIsInvalidEnterAnotherName", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_theRegionPropertiesdialog() As String
            Get
                Return ResourceManager.GetString("TR_theRegionPropertiesdialog", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ThereisConstructiononthefirst() As String
            Get
                Return ResourceManager.GetString("TR_ThereisConstructiononthefirst", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ThereMustBeAtLeastOneSupportLevel() As String
            Get
                Return ResourceManager.GetString("TR_ThereMustBeAtLeastOneSupportLevel", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_TheResultEndTime_param1_IsGreaterThanTheModelEndTime_param2_PressOKToSaveAndContinue() As String
            Get
                Return ResourceManager.GetString("TR_TheResultEndTime{param1}IsGreaterThanTheModelEndTime{param2}PressOKToSaveAndContinue", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_TheResultStartTime_param1_IsGreaterThanTheModelEndTime_param2_PressOKToSaveAndContinue() As String
            Get
                Return ResourceManager.GetString("TR_TheResultStartTime{param1}IsGreaterThanTheModelEndTime{param2}PressOKToSaveAndContinue", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_TheResultTypeOfTheSelectedGroupDoesNotMatchTheResultTypeOfTheCurrentResult() As String
            Get
                Return ResourceManager.GetString("TR_TheResultTypeOfTheSelectedGroupDoesNotMatchTheResultTypeOfTheCurrentResult", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Thermal() As String
            Get
                Return ResourceManager.GetString("TR_Thermal", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ThermalConductivity() As String
            Get
                Return ResourceManager.GetString("TR_ThermalConductivity", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ThermalConductivityOption() As String
            Get
                Return ResourceManager.GetString("TR_ThermalConductivityOption", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ThermalConductivityOptions() As String
            Get
                Return ResourceManager.GetString("TR_ThermalConductivityOptions", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ThermalData() As String
            Get
                Return ResourceManager.GetString("TR_ThermalData", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Thermosyphon() As String
            Get
                Return ResourceManager.GetString("TR_Thermosyphon", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ThermosyphonDepth() As String
            Get
                Return ResourceManager.GetString("TR_ThermosyphonDepth", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ThermosyphonMissingFor_param1_() As String
            Get
                Return ResourceManager.GetString("TR_ThermosyphonMissingFor{param1}", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ThermosyphonMissingForWell_param1_() As String
            Get
                Return ResourceManager.GetString("TR_ThermosyphonMissingForWell{param1}", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ThermosyphonValue() As String
            Get
                Return ResourceManager.GetString("TR_ThermosyphonValue", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_TheSamePDEScriptNameHasBeenDefined_param1_() As String
            Get
                Return ResourceManager.GetString("TR_TheSamePDEScriptNameHasBeenDefined{param1}", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_TheScreenLengthMustBeGreaterThanZeroCheckTheWell_param1_() As String
            Get
                Return ResourceManager.GetString("TR_TheScreenLengthMustBeGreaterThanZeroCheckTheWell{param1}", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_TheseDisplacementVariablesAreRequiredintheAcuMeshDATFile() As String
            Get
                Return ResourceManager.GetString("TR_TheseDisplacementVariablesAreRequiredintheAcuMeshDATFile", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_TheseLayersAreCompletelyVOID() As String
            Get
                Return ResourceManager.GetString("TR_TheseLayersAreCompletelyVOID", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_TheSelectedResultTypeCannotBeGraphed() As String
            Get
                Return ResourceManager.GetString("TR_TheSelectedResultTypeCannotBeGraphed", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_TheSelectedResultTypeCannotBeReported() As String
            Get
                Return ResourceManager.GetString("TR_TheSelectedResultTypeCannotBeReported", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_TheSelectedSolverIsNotAuthorizedForUseWith() As String
            Get
                Return ResourceManager.GetString("TR_TheSelectedSolverIsNotAuthorizedForUseWith", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_TheseSettingsAreConfiguredInTheSOLROTORDialog() As String
            Get
                Return ResourceManager.GetString("TR_TheseSettingsAreConfiguredInTheSOLROTORDialog", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_TheSidewallBoundaryConditionsDoNotApplyToTheTopSurface() As String
            Get
                Return ResourceManager.GetString("TR_TheSidewallBoundaryConditionsDoNotApplyToTheTopSurface", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_TheSpecifiedPathIsOutsideTheModelFilesRootDirectory() As String
            Get
                Return ResourceManager.GetString("TR_TheSpecifiedPathIsOutsideTheModelFilesRootDirectory", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_TheStageNameIsAlreadyInUseEnterAnotherName() As String
            Get
                Return ResourceManager.GetString("TR_TheStageNameIsAlreadyInUseEnterAnotherName", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_TheStartPoint_SurfacePoint_CoordinateOfTheSupportLine() As String
            Get
                Return ResourceManager.GetString("TR_TheStartPoint(SurfacePoint)CoordinateOfTheSupportLine", resourceCulture)
            End Get
        End Property
    End Class
End Namespace
