Namespace My.Resources

    Partial Friend Class SVCStrings

        Friend Shared ReadOnly Property ThawedSatK() As String
            Get
                Return ResourceManager.GetString("ThawedSatK", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ThawingFronts() As String
            Get
                Return ResourceManager.GetString("ThawingFronts", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ThawStrain() As String
            Get
                Return ResourceManager.GetString("ThawStrain", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ThawStrainTab() As String
            Get
                Return ResourceManager.GetString("ThawStrainTab", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ThawTransDay() As String
            Get
                Return ResourceManager.GetString("ThawTransDay", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property The_param1___param2__DoesNotExistInTheSpecifiedDatabaseOrSaturatedPermeabilityNotDefined() As String
            Get
                Return ResourceManager.GetString("The{param1}'{param2}'DoesNotExistInTheSpecifiedDatabaseOrSaturatedPermeabilityNotDefined", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property The_param1_FileDoesNotExistItMayHaveBeenDeleted() As String
            Get
                Return ResourceManager.GetString("The{param1}FileDoesNotExistItMayHaveBeenDeleted", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property The_param1_InputFileDoesNotExist_param2__param3_() As String
            Get
                Return ResourceManager.GetString("The{param1}InputFileDoesNotExist{param2}{param3}", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property The1_param1___param2__DoesNotExistInTheSpecifiedDatabase() As String
            Get
                Return ResourceManager.GetString("The1{param1}'{param2}'DoesNotExistInTheSpecifiedDatabase", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property The1_param1_SearchMethodIsNotAvailableWhenEvneRaIsCombinedWithSVFlux() As String
            Get
                Return ResourceManager.GetString("The1{param1}SearchMethodIsNotAvailableWhenEvneRaIsCombinedWithSVFlux", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TheAcuMeshProjectFileCannotBeLoadedSuccessfullyTheDatInputFileDoesNotExist() As String
            Get
                Return ResourceManager.GetString("TheAcuMeshProjectFileCannotBeLoadedSuccessfullyTheDatInputFileDoesNotExist", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TheBatchLogFile___param1_DoesNotExist() As String
            Get
                Return ResourceManager.GetString("TheBatchLogFile--{param1}DoesNotExist", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TheBoundaryConditionsWereAddedTo_param1_Surface_s_For_param2_() As String
            Get
                Return ResourceManager.GetString("TheBoundaryConditionsWereAddedTo{param1}Surface(s)For{param2}", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TheBoundaryNameProvidedAlreadyExistsEnterADifferentBoundaryName() As String
            Get
                Return ResourceManager.GetString("TheBoundaryNameProvidedAlreadyExistsEnterADifferentBoundaryName", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TheBracketsDoNotMatch() As String
            Get
                Return ResourceManager.GetString("TheBracketsDoNotMatch", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TheChangeInStorage_m2w_IsNotCalculatedAndItsValueIsSetTo_999() As String
            Get
                Return ResourceManager.GetString("TheChangeInStorage(m2w)IsNotCalculatedAndItsValueIsSetTo-999", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TheCircularReferenceIsFoundAreYouSureYouWantToContinue() As String
            Get
                Return ResourceManager.GetString("TheCircularReferenceIsFoundAreYouSureYouWantToContinue", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TheCoefficientOfPermeabilityOfAirConstant_expressionOptionHasBeenSelectedForMaterial_param1_ButAnExpressionHasNotBeenProvided() As String
            Get
                Return ResourceManager.GetString("TheCoefficientOfPermeabilityOfAirConstant/expressionOptionHasBeenSelectedForMaterial{par" & _
                        "am1}ButAnExpressionHasNotBeenProvided", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TheCoefficientOfPermeabilityOfAirDataOptionHasBeenSelectedForMaterial_param1_ButDataHasNotBeenProvided() As String
            Get
                Return ResourceManager.GetString("TheCoefficientOfPermeabilityOfAirDataOptionHasBeenSelectedForMaterial{param1}ButDataHasNo" & _
                        "tBeenProvided", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TheCoefficientOfPermeabilityOfAirIntrinsicPermeabilityEquationOptionHasBeenSelected_param1_ForMaterial_param2_ButAnIntrinsicPermeabilityHasNotBeenProvided() As String
            Get
                Return ResourceManager.GetString("TheCoefficientOfPermeabilityOfAirIntrinsicPermeabilityEquationOptionHasBeenSelected{param1" & _
                        "}ForMaterial{param2}ButAnIntrinsicPermeabilityHasNotBeenProvided", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TheCommonSettingsOnThisDialogWillTakeOnTheCommonSettingsOfTheGroupContinue() As String
            Get
                Return ResourceManager.GetString("TheCommonSettingsOnThisDialogWillTakeOnTheCommonSettingsOfTheGroupContinue", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TheConstant_ExpressionOptionForTheDeadLeafAreaIndexHasBeenSelectedFor_param1_() As String
            Get
                Return ResourceManager.GetString("TheConstant/ExpressionOptionForTheDeadLeafAreaIndexHasBeenSelectedFor{param1}", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TheConstant_ExpressionOptionForTheLeafAreaIndexHasBeenSelectedFor_param1_() As String
            Get
                Return ResourceManager.GetString("TheConstant/ExpressionOptionForTheLeafAreaIndexHasBeenSelectedFor{param1}", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TheConstant_ExpressionOptionForThePlantLimitingFactorHasBeenSelectedFor_param1_() As String
            Get
                Return ResourceManager.GetString("TheConstant/ExpressionOptionForThePlantLimitingFactorHasBeenSelectedFor{param1}", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TheConstant_ExpressionOptionForTheRootDepthHasBeenSelectedFor_param1_() As String
            Get
                Return ResourceManager.GetString("TheConstant/ExpressionOptionForTheRootDepthHasBeenSelectedFor{param1}", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TheConstant_ExpressionOptionForTheRootTopHasBeenSelectedFor_param1_() As String
            Get
                Return ResourceManager.GetString("TheConstant/ExpressionOptionForTheRootTopHasBeenSelectedFor{param1}", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TheCoordinateMustBeBetweenTheSlopeBoundaries() As String
            Get
                Return ResourceManager.GetString("TheCoordinateMustBeBetweenTheSlopeBoundaries", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TheCurrentProjectHasNotHadABatchAnalysisRun() As String
            Get
                Return ResourceManager.GetString("TheCurrentProjectHasNotHadABatchAnalysisRun", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TheCurveMustBeGivenAnInitialPositiveSlopeChangeOneOfTheFirstTwoPoints() As String
            Get
                Return ResourceManager.GetString("TheCurveMustBeGivenAnInitialPositiveSlopeChangeOneOfTheFirstTwoPoints", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TheDataIsNotPresentForTheEvaporationDataset() As String
            Get
                Return ResourceManager.GetString("TheDataIsNotPresentForTheEvaporationDataset", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TheDefaultPercentageIsBetween0And200() As String
            Get
                Return ResourceManager.GetString("TheDefaultPercentageIsBetween0And200", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TheDipAngleIsOutOfRange() As String
            Get
                Return ResourceManager.GetString("TheDipAngleIsOutOfRange", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TheDipDirectionAngleIsOutOfRange() As String
            Get
                Return ResourceManager.GetString("TheDipDirectionAngleIsOutOfRange", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TheDistanceBetweenSupportsShouldBeDefined() As String
            Get
                Return ResourceManager.GetString("TheDistanceBetweenSupportsShouldBeDefined", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TheDistanceCanNotBeZero() As String
            Get
                Return ResourceManager.GetString("TheDistanceCanNotBeZero", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TheDivisionValueHasNotBeenSpecified() As String
            Get
                Return ResourceManager.GetString("TheDivisionValueHasNotBeenSpecified", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TheDrawWaterTableOptionHasBeenSelectedButAWaterTableHasNotBeenDefined() As String
            Get
                Return ResourceManager.GetString("TheDrawWaterTableOptionHasBeenSelectedButAWaterTableHasNotBeenDefined", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TheDrawWaterTableOptionOnTheInitialConditionsDialogMustBeSelectedToDefineAWaterTable() As String
            Get
                Return ResourceManager.GetString("TheDrawWaterTableOptionOnTheInitialConditionsDialogMustBeSelectedToDefineAWaterTable", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TheDXF___param1_DoesNotExist() As String
            Get
                Return ResourceManager.GetString("TheDXF--{param1}DoesNotExist", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TheEdgeCouldNotBeFound() As String
            Get
                Return ResourceManager.GetString("TheEdgeCouldNotBeFound", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TheEmailHasBeenSentSuccessfully() As String
            Get
                Return ResourceManager.GetString("TheEmailHasBeenSentSuccessfully", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TheEndTimeMustBeGreaterThanTheStartTime() As String
            Get
                Return ResourceManager.GetString("TheEndTimeMustBeGreaterThanTheStartTime", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TheExistingRegionGeometryWillBeReplacedContinue() As String
            Get
                Return ResourceManager.GetString("TheExistingRegionGeometryWillBeReplacedContinue", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TheFactorOfSafetyIsOver100() As String
            Get
                Return ResourceManager.GetString("TheFactorOfSafetyIsOver100", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TheFeatureOnlyWorksIn2DModels() As String
            Get
                Return ResourceManager.GetString("TheFeatureOnlyWorksIn2DModels", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TheFile___param1__param2_AlreadyExistsDoYouWantToReplaceIt() As String
            Get
                Return ResourceManager.GetString("TheFile--{param1}{param2}AlreadyExistsDoYouWantToReplaceIt", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TheFileHasBeenCopiedToTheLocalDirectoryButThePathToTheOriginalFileWillNotBeStored() As String
            Get
                Return ResourceManager.GetString("TheFileHasBeenCopiedToTheLocalDirectoryButThePathToTheOriginalFileWillNotBeStored", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TheFileNamed___param1_AlreadyExists_param2_DoYouWantToReplaceIt() As String
            Get
                Return ResourceManager.GetString("TheFileNamed--{param1}AlreadyExists{param2}DoYouWantToReplaceIt", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TheFileNamed___param1_AlreadyExistsUnderTheProject___param2__param3_DoYouWantToReplaceIt() As String
            Get
                Return ResourceManager.GetString("TheFileNamed--{param1}AlreadyExistsUnderTheProject--{param2}{param3}DoYouWantToReplaceIt" & _
                        "", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TheFileNamed___param1_DoesNotExist() As String
            Get
                Return ResourceManager.GetString("TheFileNamed--{param1}DoesNotExist", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TheFileSelectedDoesNotContainTheVariable() As String
            Get
                Return ResourceManager.GetString("TheFileSelectedDoesNotContainTheVariable", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TheFileWasNotDownloadedSuccessfullyPleaseTryAgain() As String
            Get
                Return ResourceManager.GetString("TheFileWasNotDownloadedSuccessfullyPleaseTryAgain", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TheFirstPointShouldBeOutsideTheRegionGeometries() As String
            Get
                Return ResourceManager.GetString("TheFirstPointShouldBeOutsideTheRegionGeometries", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TheFirstRightXCoordinateMustBeLessThanTheSecondLeftXCoordinate() As String
            Get
                Return ResourceManager.GetString("TheFirstRightXCoordinateMustBeLessThanTheSecondLeftXCoordinate", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TheFluxSection__param1__ContainsZero_lengthSegments() As String
            Get
                Return ResourceManager.GetString("TheFluxSection'{param1}'ContainsZero-lengthSegments", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TheFluxSectionPoint__param1__param2__DoesNotFallWithinTheModelGeometry() As String
            Get
                Return ResourceManager.GetString("TheFluxSectionPoint({param1}{param2})DoesNotFallWithinTheModelGeometry", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TheFollowingVolumetricWaterContentTableFileIsMissingOrInvalid___param1__param2__param3__param4_OpenTheModel_Settings_VWCDialogToFixIt() As String
            Get
                Return ResourceManager.GetString("TheFollowingVolumetricWaterContentTableFileIsMissingOrInvalid--{param1}{param2}{param3}{p" & _
                        "aram4}OpenTheModel>Settings>VWCDialogToFixIt", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TheFollowingVolumetricWaterContentTransferFileIsMissingOrInvalid___param1__param2__param3__param4_OpenTheModel_Settings_VWCDialogToFixIt() As String
            Get
                Return ResourceManager.GetString("TheFollowingVolumetricWaterContentTransferFileIsMissingOrInvalid--{param1}{param2}{param3}" & _
                        "{param4}OpenTheModel>Settings>VWCDialogToFixIt", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TheGradientValueIsUsuallyLessThanOrEqualTo1() As String
            Get
                Return ResourceManager.GetString("TheGradientValueIsUsuallyLessThanOrEqualTo1", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TheGrowingSeasonEndTimeCannotBeGreaterThanTheModelEndTime() As String
            Get
                Return ResourceManager.GetString("TheGrowingSeasonEndTimeCannotBeGreaterThanTheModelEndTime", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TheGrowingSeasonEndTimeIsRequired() As String
            Get
                Return ResourceManager.GetString("TheGrowingSeasonEndTimeIsRequired", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TheGrowingSeasonStartTimeCannotBeLessThanTheModelStartTime() As String
            Get
                Return ResourceManager.GetString("TheGrowingSeasonStartTimeCannotBeLessThanTheModelStartTime", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TheGrowingSeasonStartTimeIsRequired() As String
            Get
                Return ResourceManager.GetString("TheGrowingSeasonStartTimeIsRequired", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TheImportedMaterialUnitsDoNotMatchTheCurrentModelUnits() As String
            Get
                Return ResourceManager.GetString("TheImportedMaterialUnitsDoNotMatchTheCurrentModelUnits", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TheIndexFileHasAnInvalidShapeCodeInTheMainHeader() As String
            Get
                Return ResourceManager.GetString("TheIndexFileHasAnInvalidShapeCodeInTheMainHeader", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TheInputValueCanNotBeLargerThan0F_ADefaultValueIsSet() As String
            Get
                Return ResourceManager.GetString("TheInputValueCanNotBeLargerThan0F,ADefaultValueIsSet", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TheInputValueCanNotBeLargerThan32F_ADefaultValueIsSet() As String
            Get
                Return ResourceManager.GetString("TheInputValueCanNotBeLargerThan32F,ADefaultValueIsSet", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TheInputValueCanNotBeSmallerThan0C_ADefaultValueIsSet() As String
            Get
                Return ResourceManager.GetString("TheInputValueCanNotBeSmallerThan0C,ADefaultValueIsSet", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TheInputValueCanNotBeSmallerThan32F_ADefaultValueIsSet() As String
            Get
                Return ResourceManager.GetString("TheInputValueCanNotBeSmallerThan32F,ADefaultValueIsSet", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TheInputValueMustBeSmallerThan() As String
            Get
                Return ResourceManager.GetString("TheInputValueMustBeSmallerThan", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TheIntensityEndTimeIsNotGreaterThanTheIntensityStartTimeForClimateDataset_param1_() As String
            Get
                Return ResourceManager.GetString("TheIntensityEndTimeIsNotGreaterThanTheIntensityStartTimeForClimateDataset{param1}", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TheIntensityStartAndEndTimesAreNotGreaterThan0AndLessThan100_ForClimateDataset_param1_() As String
            Get
                Return ResourceManager.GetString("TheIntensityStartAndEndTimesAreNotGreaterThan0AndLessThan100%ForClimateDataset{param1}", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TheIntervalTimeMustBeGreaterThanTheEndTime() As String
            Get
                Return ResourceManager.GetString("TheIntervalTimeMustBeGreaterThanTheEndTime", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TheIntervalTimeThatTheEvapotranspirationEventWillBeCycledOverIsRequired() As String
            Get
                Return ResourceManager.GetString("TheIntervalTimeThatTheEvapotranspirationEventWillBeCycledOverIsRequired", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TheInverseOfTheMeanValueMustBeGreaterThan0() As String
            Get
                Return ResourceManager.GetString("TheInverseOfTheMeanValueMustBeGreaterThan0", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TheKminValueMustBeLessThanTheKsatValueForMaterial__param1__() As String
            Get
                Return ResourceManager.GetString("TheKminValueMustBeLessThanTheKsatValueForMaterial'{param1}'", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TheLineCanNotBeDrawnCorrectly() As String
            Get
                Return ResourceManager.GetString("TheLineCanNotBeDrawnCorrectly", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TheLineMeshSpacingMustBe_0PleaseCheckTheTunnel_param1_() As String
            Get
                Return ResourceManager.GetString("TheLineMeshSpacingMustBe>0PleaseCheckTheTunnel{param1}", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TheLineMeshSpacingMustBe_0PleaseCheckTheWell_param1_() As String
            Get
                Return ResourceManager.GetString("TheLineMeshSpacingMustBe>0PleaseCheckTheWell{param1}", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TheLocal_param1_File___param2__param3_HasBeenRemoved_param4_YouCanRe_addItByGoingTo_param5_Dialog() As String
            Get
                Return ResourceManager.GetString("TheLocal{param1}File--{param2}{param3}HasBeenRemoved{param4}YouCanRe-addItByGoingTo{param5" & _
                        "}Dialog", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TheMaterialName__param1__IsSetForMultipleMaterials() As String
            Get
                Return ResourceManager.GetString("TheMaterialName'{param1}'IsSetForMultipleMaterials", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TheMaterialNameCannotBeTheSameAsOtherMaterialsInTheModel() As String
            Get
                Return ResourceManager.GetString("TheMaterialNameCannotBeTheSameAsOtherMaterialsInTheModel", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TheMaterialNameCannotHaveMoreThan20Characters_param1__param2_() As String
            Get
                Return ResourceManager.GetString("TheMaterialNameCannotHaveMoreThan20Characters{param1}{param2}", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TheMaterialNameEnteredHasBeenReducedFrom_param1_To20Characters() As String
            Get
                Return ResourceManager.GetString("TheMaterialNameEnteredHasBeenReducedFrom{param1}To20Characters", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TheMaterialPropertyVerificationFeatureRequiresThatTheDatFileHaveUniqueRegionSpecifications() As String
            Get
                Return ResourceManager.GetString("TheMaterialPropertyVerificationFeatureRequiresThatTheDatFileHaveUniqueRegionSpecification" & _
                        "s", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TheMaterialPropertyVerificationFeatureRequiresThatTheDatFileHaveUniqueRegionSpecifications_param1__param2_() As String
            Get
                Return ResourceManager.GetString("TheMaterialPropertyVerificationFeatureRequiresThatTheDatFileHaveUniqueRegionSpecification" & _
                        "s{param1}{param2}", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TheMaximumLengthOfMaterialNameIsLimitedTo20Characters() As String
            Get
                Return ResourceManager.GetString("TheMaximumLengthOfMaterialNameIsLimitedTo20Characters", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TheMaximumStageValueIsSetTo500() As String
            Get
                Return ResourceManager.GetString("TheMaximumStageValueIsSetTo500", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TheMaximumTotalCohesionShouldBeLargerThanMaterial_sCohesion() As String
            Get
                Return ResourceManager.GetString("TheMaximumTotalCohesionShouldBeLargerThanMaterial'sCohesion", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TheMinimumXMustBeLessThanTheMaximumX() As String
            Get
                Return ResourceManager.GetString("TheMinimumXMustBeLessThanTheMaximumX", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TheMinimumYMustBeLessThanTheMaximumY() As String
            Get
                Return ResourceManager.GetString("TheMinimumYMustBeLessThanTheMaximumY", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TheMinimumZMustBeLessThanTheMaximumZ() As String
            Get
                Return ResourceManager.GetString("TheMinimumZMustBeLessThanTheMaximumZ", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TheMixed_MassConservative_FormulationHasBeenChosenAndAMaterialSWCCOptionIsSetToData_param1_IfThereAreNotEnoughDataPointsTheSolverMayHaveErrors_param2_EitherGenerateADenserSWCCOrUseAFitMethod() As String
            Get
                Return ResourceManager.GetString("TheMixed(MassConservative)FormulationHasBeenChosenAndAMaterialSWCCOptionIsSetToData{param1}" & _
                        "IfThereAreNotEnoughDataPointsTheSolverMayHaveErrors{param2}EitherGenerateADenserSWCCOrUseAFitMethod", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TheMixed_MassConservative_FormulationMustBeSelectedIfABrooksAndCoreySWCCFitIsUsed() As String
            Get
                Return ResourceManager.GetString("TheMixed(MassConservative)FormulationMustBeSelectedIfABrooksAndCoreySWCCFitIsUsed", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TheMixed_MassConservative_FormulationMustBeSelectedIfAConstant_ExpressionSWCCIsUsed() As String
            Get
                Return ResourceManager.GetString("TheMixed(MassConservative)FormulationMustBeSelectedIfAConstant/ExpressionSWCCIsUsed", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TheMixed_MassConservative_FormulationMustBeSelectedIfAPeltatra2_PointSWCCFitIsUsed() As String
            Get
                Return ResourceManager.GetString("TheMixed(MassConservative)FormulationMustBeSelectedIfAPeltatra2-PointSWCCFitIsUsed", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TheModel_param1_AlreadyExistsInProject_param2_() As String
            Get
                Return ResourceManager.GetString("TheModel{param1}AlreadyExistsInProject{param2}", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TheModelFilePathOrNameHasChangedSinceLastLoadedForTheFollowing_param1_ModelsInTheSelectedProject_param2__param3_() As String
            Get
                Return ResourceManager.GetString("TheModelFilePathOrNameHasChangedSinceLastLoadedForTheFollowing{param1}ModelsInTheSelectedP" & _
                        "roject{param2}{param3}", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TheModelFilePathOrNameHasChangedSinceLastLoadingForTheFollowing_param1_ModelsInTheSelectedProject_param2__param3_() As String
            Get
                Return ResourceManager.GetString("TheModelFilePathOrNameHasChangedSinceLastLoadingForTheFollowing{param1}ModelsInTheSelected" & _
                        "Project{param2}{param3}", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TheModelNameCannotContainSingleQuoteCharacters() As String
            Get
                Return ResourceManager.GetString("TheModelNameCannotContainSingleQuoteCharacters", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TheModelNameCannotContainSpace() As String
            Get
                Return ResourceManager.GetString("TheModelNameCannotContainSpace", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TheModelNameCannotIncludeSomeSpecialCharactersRemoveThe_param1_() As String
            Get
                Return ResourceManager.GetString("TheModelNameCannotIncludeSomeSpecialCharactersRemoveThe{param1}", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TheModelNameCannotIncludeSomeSpecialCharactersRemoveThe_param1_Character() As String
            Get
                Return ResourceManager.GetString("TheModelNameCannotIncludeSomeSpecialCharactersRemoveThe{param1}Character", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TheModelNameIsTooLong() As String
            Get
                Return ResourceManager.GetString("TheModelNameIsTooLong", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TheModelYouSelectedIsTheSameAsTheCurrentOneCanNotImportGeometriesFromTheTheSameModel() As String
            Get
                Return ResourceManager.GetString("TheModelYouSelectedIsTheSameAsTheCurrentOneCanNotImportGeometriesFromTheTheSameModel", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TheModeValueMustBeBetweenTheMinimumAndTheMaximumValue() As String
            Get
                Return ResourceManager.GetString("TheModeValueMustBeBetweenTheMinimumAndTheMaximumValue", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TheNameProvidedAlreadyExistsEnterADifferentFluxSectionName() As String
            Get
                Return ResourceManager.GetString("TheNameProvidedAlreadyExistsEnterADifferentFluxSectionName", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TheNameProvidedAlreadyExistsEnterADifferentNetPercolationName() As String
            Get
                Return ResourceManager.GetString("TheNameProvidedAlreadyExistsEnterADifferentNetPercolationName", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TheObjectName__param1__IsDuplicatedEnterAnotherName() As String
            Get
                Return ResourceManager.GetString("TheObjectName'{param1}'IsDuplicatedEnterAnotherName", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TheOldWaterTableWillBeDeletedBeforeANewOneCanBeDrawnConfirmThisAction() As String
            Get
                Return ResourceManager.GetString("TheOldWaterTableWillBeDeletedBeforeANewOneCanBeDrawnConfirmThisAction", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TheOriginal_param1__param2_FileHasBeenModified_param3_Re_linkItNow() As String
            Get
                Return ResourceManager.GetString("TheOriginal{param1}{param2}FileHasBeenModified{param3}Re-linkItNow", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TheOriginal_param1_FileDoesNotExistAnymoreButTheLocal_param2_FileStillExists_param3_DoYouWantToRe_linkToTheLocalFile() As String
            Get
                Return ResourceManager.GetString("TheOriginal{param1}FileDoesNotExistAnymoreButTheLocal{param2}FileStillExists{param3}DoYouWa" & _
                        "ntToRe-linkToTheLocalFile", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Theory() As String
            Get
                Return ResourceManager.GetString("Theory", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TheParticleIsOutOfModelArea() As String
            Get
                Return ResourceManager.GetString("TheParticleIsOutOfModelArea", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TheParticleTrackingDialogWindowHasBeenOpened() As String
            Get
                Return ResourceManager.GetString("TheParticleTrackingDialogWindowHasBeenOpened", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ThePESTResultFileDoesNotExist() As String
            Get
                Return ResourceManager.GetString("ThePESTResultFileDoesNotExist", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ThePESTResultFileDoesNotExistOpenStandardAcuMESHProjectFile() As String
            Get
                Return ResourceManager.GetString("ThePESTResultFileDoesNotExistOpenStandardAcuMESHProjectFile", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ThePointBoundaryConditionsDoNotApplyToTheTopSurface() As String
            Get
                Return ResourceManager.GetString("ThePointBoundaryConditionsDoNotApplyToTheTopSurface", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ThePointCanNotBeDividedAsThereIsNotASegmentFollowingIt() As String
            Get
                Return ResourceManager.GetString("ThePointCanNotBeDividedAsThereIsNotASegmentFollowingIt", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ThePointIsOutOfModelArea() As String
            Get
                Return ResourceManager.GetString("ThePointIsOutOfModelArea", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ThePointIsSnappedSuccessfully() As String
            Get
                Return ResourceManager.GetString("ThePointIsSnappedSuccessfully", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ThePreconsolidationPressureHasNotBeenProvidedForMaterial_param1_() As String
            Get
                Return ResourceManager.GetString("ThePreconsolidationPressureHasNotBeenProvidedForMaterial{param1}", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TheProjectNameCannotContainSingleQuoteCharacters() As String
            Get
                Return ResourceManager.GetString("TheProjectNameCannotContainSingleQuoteCharacters", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TheProjectNameCannotIncludeSomeSpecialCharactersRemoveThe_param1_Character() As String
            Get
                Return ResourceManager.GetString("TheProjectNameCannotIncludeSomeSpecialCharactersRemoveThe{param1}Character", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TheRapidDrawdownOptionHasBeenSelectedButAFinalWaterTableHasNotBeenDefined() As String
            Get
                Return ResourceManager.GetString("TheRapidDrawdownOptionHasBeenSelectedButAFinalWaterTableHasNotBeenDefined", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TheRapidDrawdownOptionHasBeenSelectedButAnInitialWaterTableHasNotBeenDefined() As String
            Get
                Return ResourceManager.GetString("TheRapidDrawdownOptionHasBeenSelectedButAnInitialWaterTableHasNotBeenDefined", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TheRateFactorMustBe_0PleaseCheckTheTunnel_param1_() As String
            Get
                Return ResourceManager.GetString("TheRateFactorMustBe>0PleaseCheckTheTunnel{param1}", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TheRateFactorMustBe_0PleaseCheckTheWell_param1_() As String
            Get
                Return ResourceManager.GetString("TheRateFactorMustBe>0PleaseCheckTheWell{param1}", resourceCulture)
            End Get
        End Property
    End Class
End Namespace
