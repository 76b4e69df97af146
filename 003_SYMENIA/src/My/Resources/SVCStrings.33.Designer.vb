Namespace My.Resources

    '''<summary>
    '''  A strongly-typed resource class, for looking up localized strings, etc.
    '''</summary>
    Partial Friend Class SVCStrings

        Friend Shared ReadOnly Property UpcomingShortCourses() As String
            Get
                Return ResourceManager.GetString("UpcomingShortCourses", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property UpdateBatchLogTime() As String
            Get
                Return ResourceManager.GetString("UpdateBatchLogTime", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property UpdateCohesionToDataPoint() As String
            Get
                Return ResourceManager.GetString("UpdateCohesionToDataPoint", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property UpdateDataPointToCohesion() As String
            Get
                Return ResourceManager.GetString("UpdateDataPointToCohesion", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property UpdateMenus() As String
            Get
                Return ResourceManager.GetString("UpdateMenus", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property UpdateMethodCycle() As String
            Get
                Return ResourceManager.GetString("UpdateMethodCycle", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property UpdateMethodTimeSteps() As String
            Get
                Return ResourceManager.GetString("UpdateMethodTimeSteps", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property UpdateModelGUID() As String
            Get
                Return ResourceManager.GetString("UpdateModelGUID", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property UpdateSelectedSegment() As String
            Get
                Return ResourceManager.GetString("UpdateSelectedSegment", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property UpdateSelectedSurface() As String
            Get
                Return ResourceManager.GetString("UpdateSelectedSurface", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property UpdateSolutionRuntimeFromBatch() As String
            Get
                Return ResourceManager.GetString("UpdateSolutionRuntimeFromBatch", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property UpdateSuccessful() As String
            Get
                Return ResourceManager.GetString("UpdateSuccessful", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property UpdateTheSolutionTimeDuringBatchRun() As String
            Get
                Return ResourceManager.GetString("UpdateTheSolutionTimeDuringBatchRun", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property UpdateUserInterface() As String
            Get
                Return ResourceManager.GetString("UpdateUserInterface", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property UploadBy() As String
            Get
                Return ResourceManager.GetString("UploadBy", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property UpperAngle() As String
            Get
                Return ResourceManager.GetString("UpperAngle", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property UpperBound() As String
            Get
                Return ResourceManager.GetString("UpperBound", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property UpperBoundShouldBeLargerThanLowerBound() As String
            Get
                Return ResourceManager.GetString("UpperBoundShouldBeLargerThanLowerBound", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property UptoTop() As String
            Get
                Return ResourceManager.GetString("UptoTop", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property US_Summary() As String
            Get
                Return ResourceManager.GetString("US_Summary", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property USBatch() As String
            Get
                Return ResourceManager.GetString("USBatch", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property USBSecurityKey() As String
            Get
                Return ResourceManager.GetString("USBSecurityKey", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property USBSecurityKeyFoundAndAuthorizationSet() As String
            Get
                Return ResourceManager.GetString("USBSecurityKeyFoundAndAuthorizationSet", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Use3DArrowHeads() As String
            Get
                Return ResourceManager.GetString("Use3DArrowHeads", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property UseAxisPointAsCenter() As String
            Get
                Return ResourceManager.GetString("UseAxisPointAsCenter", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property UseBasicColor() As String
            Get
                Return ResourceManager.GetString("UseBasicColor", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property UseBoundariesToAddParticleTrackingPaths() As String
            Get
                Return ResourceManager.GetString("UseBoundariesToAddParticleTrackingPaths", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property UseBoundariesToAddStreamtraces() As String
            Get
                Return ResourceManager.GetString("UseBoundariesToAddStreamtraces", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property UseColorMap() As String
            Get
                Return ResourceManager.GetString("UseColorMap", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property UseConstantsuction() As String
            Get
                Return ResourceManager.GetString("UseConstantsuction", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property UseDeformationDataIfPresent() As String
            Get
                Return ResourceManager.GetString("UseDeformationDataIfPresent", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property UseDeformedMesh() As String
            Get
                Return ResourceManager.GetString("UseDeformedMesh", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property UseFEHM__renlelor__outputfile__internal_() As String
            Get
                Return ResourceManager.GetString("UseFEHM""""renlelor""""outputfile(*internal)", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property UseIrregularGridLines() As String
            Get
                Return ResourceManager.GetString("UseIrregularGridLines", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property UseIrregularGridXLines() As String
            Get
                Return ResourceManager.GetString("UseIrregularGridXLines", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property UseIrregularGridYLines() As String
            Get
                Return ResourceManager.GetString("UseIrregularGridYLines", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property UseIrregularGridZLines() As String
            Get
                Return ResourceManager.GetString("UseIrregularGridZLines", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property UseMaterialColor() As String
            Get
                Return ResourceManager.GetString("UseMaterialColor", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property UseMaxMaterialColor() As String
            Get
                Return ResourceManager.GetString("UseMaxMaterialColor", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property UseMeshSize() As String
            Get
                Return ResourceManager.GetString("UseMeshSize", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property UseMinMaterialColor() As String
            Get
                Return ResourceManager.GetString("UseMinMaterialColor", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property UseOfATensionCrack() As String
            Get
                Return ResourceManager.GetString("UseOfATensionCrack", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property UseOriginalMesh() As String
            Get
                Return ResourceManager.GetString("UseOriginalMesh", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property UserDefined() As String
            Get
                Return ResourceManager.GetString("UserDefined", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property UserDefinedAngle() As String
            Get
                Return ResourceManager.GetString("UserDefinedAngle", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property UserDefinedSupport() As String
            Get
                Return ResourceManager.GetString("UserDefinedSupport", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property UseRegularGridLines() As String
            Get
                Return ResourceManager.GetString("UseRegularGridLines", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property UseRegularGridXLines() As String
            Get
                Return ResourceManager.GetString("UseRegularGridXLines", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property UseRegularGridYLines() As String
            Get
                Return ResourceManager.GetString("UseRegularGridYLines", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property UseRegularGridZLines() As String
            Get
                Return ResourceManager.GetString("UseRegularGridZLines", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property UserSpecified() As String
            Get
                Return ResourceManager.GetString("UserSpecified", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property UserSpecifiedGrid() As String
            Get
                Return ResourceManager.GetString("UserSpecifiedGrid", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property UserSpecifiedParameters() As String
            Get
                Return ResourceManager.GetString("UserSpecifiedParameters", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property UseSegmentLength() As String
            Get
                Return ResourceManager.GetString("UseSegmentLength", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property UseSolve_AnalyzeToRunTheFlexPDESolverAndWaitUntilTheSolverHasFinishedRunning() As String
            Get
                Return ResourceManager.GetString("UseSolve>AnalyzeToRunTheFlexPDESolverAndWaitUntilTheSolverHasFinishedRunning", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property UseSolve_AnalyzeToRunTheModelAndGenerateThenFile() As String
            Get
                Return ResourceManager.GetString("UseSolve>AnalyzeToRunTheModelAndGenerateThenFile", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property UseTheDownloadExamplesButtonBelowAtAnyTimeToDownloadExampleModelsIntoYourCurrentRootFolder() As String
            Get
                Return ResourceManager.GetString("UseTheDownloadExamplesButtonBelowAtAnyTimeToDownloadExampleModelsIntoYourCurrentRootFolder", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property UseXScaling() As String
            Get
                Return ResourceManager.GetString("UseXScaling", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property UseYScaling() As String
            Get
                Return ResourceManager.GetString("UseYScaling", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property UVWCGraph() As String
            Get
                Return ResourceManager.GetString("UVWCGraph", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Valid_param1_NotPresent() As String
            Get
                Return ResourceManager.GetString("Valid{param1}NotPresent", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ValidAirSaturation() As String
            Get
                Return ResourceManager.GetString("ValidAirSaturation", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ValidateDailyIntensity() As String
            Get
                Return ResourceManager.GetString("ValidateDailyIntensity", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Validating() As String
            Get
                Return ResourceManager.GetString("Validating", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ValidDataNotPresent() As String
            Get
                Return ResourceManager.GetString("ValidDataNotPresent", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ValidSnowDensityRangeFrom_param1_to_param2_() As String
            Get
                Return ResourceManager.GetString("ValidSnowDensityRangeFrom{param1}to{param2}", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ValueBlanking() As String
            Get
                Return ResourceManager.GetString("ValueBlanking", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ValueBlanking1() As String
            Get
                Return ResourceManager.GetString("ValueBlanking1", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ValueBlankingConstraintSettings() As String
            Get
                Return ResourceManager.GetString("ValueBlankingConstraintSettings", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ValueBlankingSettings() As String
            Get
                Return ResourceManager.GetString("ValueBlankingSettings", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ValueMustBeBetween10And1000() As String
            Get
                Return ResourceManager.GetString("ValueMustBeBetween10And1000", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ValueMustBeGreaterThanZero() As String
            Get
                Return ResourceManager.GetString("ValueMustBeGreaterThanZero", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Values() As String
            Get
                Return ResourceManager.GetString("Values", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property vanGenuchtenAndMualemEstimation() As String
            Get
                Return ResourceManager.GetString("vanGenuchtenAndMualemEstimation", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property vanGenuchtenAndMualemFit() As String
            Get
                Return ResourceManager.GetString("vanGenuchtenAndMualemFit", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property vanGenuchtenBurdine() As String
            Get
                Return ResourceManager.GetString("vanGenuchtenBurdine", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property vanGenuchtenError() As String
            Get
                Return ResourceManager.GetString("vanGenuchtenError", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property vanGenuchtenFit() As String
            Get
                Return ResourceManager.GetString("vanGenuchtenFit", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property vanGenuchtenMualem() As String
            Get
                Return ResourceManager.GetString("vanGenuchtenMualem", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property VaporThermalConductivity() As String
            Get
                Return ResourceManager.GetString("VaporThermalConductivity", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property VapourDiffusion() As String
            Get
                Return ResourceManager.GetString("VapourDiffusion", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property VariableRequirements() As String
            Get
                Return ResourceManager.GetString("VariableRequirements", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property VariablevsTime() As String
            Get
                Return ResourceManager.GetString("VariablevsTime", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property VariableXCoordinateMustBeBetweenThe1stIntermediateAndThe2ndIntermediateXCoordinates() As String
            Get
                Return ResourceManager.GetString("VariableXCoordinateMustBeBetweenThe1stIntermediateAndThe2ndIntermediateXCoordinates", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property VariableYCoordinateMustBeAboveTheBottomAndWithinTheModelGrid() As String
            Get
                Return ResourceManager.GetString("VariableYCoordinateMustBeAboveTheBottomAndWithinTheModelGrid", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property VariableYCoordinateMustBeAboveTheBottomAndWithTheModelGrid() As String
            Get
                Return ResourceManager.GetString("VariableYCoordinateMustBeAboveTheBottomAndWithTheModelGrid", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Vector() As String
            Get
                Return ResourceManager.GetString("Vector", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property VectorLineSettings() As String
            Get
                Return ResourceManager.GetString("VectorLineSettings", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property VerificationOption() As String
            Get
                Return ResourceManager.GetString("VerificationOption", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Verified() As String
            Get
                Return ResourceManager.GetString("Verified", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property VerticalAxis() As String
            Get
                Return ResourceManager.GetString("VerticalAxis", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property VerticalExternalForce() As String
            Get
                Return ResourceManager.GetString("VerticalExternalForce", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property VerticalRuleLine() As String
            Get
                Return ResourceManager.GetString("VerticalRuleLine", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property VerticalRuler() As String
            Get
                Return ResourceManager.GetString("VerticalRuler", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property VerticalSpacing() As String
            Get
                Return ResourceManager.GetString("VerticalSpacing", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property VerticalStressRatio() As String
            Get
                Return ResourceManager.GetString("VerticalStressRatio", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property VerticalSupportForce() As String
            Get
                Return ResourceManager.GetString("VerticalSupportForce", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ViewInfo() As String
            Get
                Return ResourceManager.GetString("ViewInfo", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ViewMonthly() As String
            Get
                Return ResourceManager.GetString("ViewMonthly", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ViewSelection() As String
            Get
                Return ResourceManager.GetString("ViewSelection", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ViewSelector() As String
            Get
                Return ResourceManager.GetString("ViewSelector", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ViewSettings() As String
            Get
                Return ResourceManager.GetString("ViewSettings", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ViewYearly() As String
            Get
                Return ResourceManager.GetString("ViewYearly", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ViscosityData() As String
            Get
                Return ResourceManager.GetString("ViscosityData", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ViscousFlow() As String
            Get
                Return ResourceManager.GetString("ViscousFlow", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property VisitDownloadsPage() As String
            Get
                Return ResourceManager.GetString("VisitDownloadsPage", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property VoidRatio() As String
            Get
                Return ResourceManager.GetString("VoidRatio", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property VoidRatio_vs_Suction() As String
            Get
                Return ResourceManager.GetString("VoidRatio_vs_Suction", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property VoidRatioOption() As String
            Get
                Return ResourceManager.GetString("VoidRatioOption", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property VoidRatioVsMatricSuction() As String
            Get
                Return ResourceManager.GetString("VoidRatioVsMatricSuction", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property VoidRatioVsMeanStress() As String
            Get
                Return ResourceManager.GetString("VoidRatioVsMeanStress", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Volume_massParametersAreNotPresentFor_param1__param2_() As String
            Get
                Return ResourceManager.GetString("Volume-massParametersAreNotPresentFor{param1}{param2}", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property VolumeAir() As String
            Get
                Return ResourceManager.GetString("VolumeAir", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property VolumeChangeIndexWithRespectToMatricSuctionCm() As String
            Get
                Return ResourceManager.GetString("VolumeChangeIndexWithRespectToMatricSuctionCm", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property VolumeMassPropertiesNotPresentTheSoilCanNotBeImported() As String
            Get
                Return ResourceManager.GetString("VolumeMassPropertiesNotPresentTheSoilCanNotBeImported", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property VolumetricHeatCapacity() As String
            Get
                Return ResourceManager.GetString("VolumetricHeatCapacity", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property VolumetricHeatCapacityConstant() As String
            Get
                Return ResourceManager.GetString("VolumetricHeatCapacityConstant", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property VolumetricHeatCapacityFormulation() As String
            Get
                Return ResourceManager.GetString("VolumetricHeatCapacityFormulation", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property VolumetricWaterContentHasNotBeenProvidedInTheModel_param1_() As String
            Get
                Return ResourceManager.GetString("VolumetricWaterContentHasNotBeenProvidedInTheModel{param1}", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property VolumeWater() As String
            Get
                Return ResourceManager.GetString("VolumeWater", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property VWC_AirSaturation() As String
            Get
                Return ResourceManager.GetString("VWC AirSaturation", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property VWC_vs_Suction() As String
            Get
                Return ResourceManager.GetString("VWC_vs_Suction", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property VWCAirSaturation() As String
            Get
                Return ResourceManager.GetString("VWCAirSaturation", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property VwcAndFlux() As String
            Get
                Return ResourceManager.GetString("VwcAndFlux", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property VwcAndFluxOption() As String
            Get
                Return ResourceManager.GetString("VwcAndFluxOption", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property VWCBySoil() As String
            Get
                Return ResourceManager.GetString("VWCBySoil", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property VWCCannotBeLargerThanSatVWC() As String
            Get
                Return ResourceManager.GetString("VWCCannotBeLargerThanSatVWC", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property VWCMethod() As String
            Get
                Return ResourceManager.GetString("VWCMethod", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property VWCOptions() As String
            Get
                Return ResourceManager.GetString("VWCOptions", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property VWCPerMaterial() As String
            Get
                Return ResourceManager.GetString("VWCPerMaterial", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property VWCTransferredFromTableFile() As String
            Get
                Return ResourceManager.GetString("VWCTransferredFromTableFile", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property WarningCholeskyDecompositionOfTHIN1DCovarianceMatrixB1HasMaximumRelativeErrorOf_param1_() As String
            Get
                Return ResourceManager.GetString("WarningCholeskyDecompositionOfTHIN1DCovarianceMatrixB1HasMaximumRelativeErrorOf{param1}", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property WarningEnteredVolumetricWaterContentIsAbnormallyHigh() As String
            Get
                Return ResourceManager.GetString("WarningEnteredVolumetricWaterContentIsAbnormallyHigh", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property WarningKmin() As String
            Get
                Return ResourceManager.GetString("WarningKmin", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property WarningLayersNotSynchronized() As String
            Get
                Return ResourceManager.GetString("WarningLayersNotSynchronized", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property WarningOutputFilesWithMoreThan() As String
            Get
                Return ResourceManager.GetString("WarningOutputFilesWithMoreThan", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property WarningTheAngleShouldBeInIncresingOrder() As String
            Get
                Return ResourceManager.GetString("WarningTheAngleShouldBeInIncresingOrder", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property WarningTheAngleShouldBeWithinRange__9090_() As String
            Get
                Return ResourceManager.GetString("WarningTheAngleShouldBeWithinRange(-9090]", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property WarningTheCornerOfTheGridIsBelowTheTopOfTheSlope() As String
            Get
                Return ResourceManager.GetString("WarningTheCornerOfTheGridIsBelowTheTopOfTheSlope", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property WarningValueDoesNotEqualtoDefaultValue() As String
            Get
                Return ResourceManager.GetString("WarningValueDoesNotEqualtoDefaultValue", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property WarningValueIsOutsideAbsoluteValues_param1__Maximum_param2__() As String
            Get
                Return ResourceManager.GetString("WarningValueIsOutsideAbsoluteValues{param1}(Maximum{param2})", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property WarningValueIsOutsideAbsoluteValues_param1__Minimum_param2__() As String
            Get
                Return ResourceManager.GetString("WarningValueIsOutsideAbsoluteValues{param1}(Minimum{param2})", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property WarningValueIsOutsideAbsoluteValues_param1__Minimum_param2_Maximum_param3__() As String
            Get
                Return ResourceManager.GetString("WarningValueIsOutsideAbsoluteValues{param1}(Minimum{param2}Maximum{param3})", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property WarningValueIsOutsideRecommendedValues_param1__Maximum_param2__() As String
            Get
                Return ResourceManager.GetString("WarningValueIsOutsideRecommendedValues{param1}(Maximum{param2})", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property WarningValueIsOutsideRecommendedValues_param1__Minimum_param2__() As String
            Get
                Return ResourceManager.GetString("WarningValueIsOutsideRecommendedValues{param1}(Minimum{param2})", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property WarningValueIsOutsideRecommendedValues_param1__Minimum_param2_Maximum_param3__() As String
            Get
                Return ResourceManager.GetString("WarningValueIsOutsideRecommendedValues{param1}(Minimum{param2}Maximum{param3})", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property WaterBalance() As String
            Get
                Return ResourceManager.GetString("WaterBalance", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property WaterContent() As String
            Get
                Return ResourceManager.GetString("WaterContent", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property WaterInTensionCrack() As String
            Get
                Return ResourceManager.GetString("WaterInTensionCrack", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property WaterParameters() As String
            Get
                Return ResourceManager.GetString("WaterParameters", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property WaterSaturationDependent() As String
            Get
                Return ResourceManager.GetString("WaterSaturationDependent", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property WaterTableLine() As String
            Get
                Return ResourceManager.GetString("WaterTableLine", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property WaterTableLineStroke() As String
            Get
                Return ResourceManager.GetString("WaterTableLineStroke", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property WaterTableSuction() As String
            Get
                Return ResourceManager.GetString("WaterTableSuction", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property WaterTableSurfaceSettings() As String
            Get
                Return ResourceManager.GetString("WaterTableSurfaceSettings", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property WaterVelocity() As String
            Get
                Return ResourceManager.GetString("WaterVelocity", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property WaterViscosity20C() As String
            Get
                Return ResourceManager.GetString("WaterViscosity20C", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property WaterViscosityEquation() As String
            Get
                Return ResourceManager.GetString("WaterViscosityEquation", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property WaterViscosityFormula() As String
            Get
                Return ResourceManager.GetString("WaterViscosityFormula", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property WCSOffset() As String
            Get
                Return ResourceManager.GetString("WCSOffset", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Wedges() As String
            Get
                Return ResourceManager.GetString("Wedges", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property WellDepth() As String
            Get
                Return ResourceManager.GetString("WellDepth", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property WellHeatPerformance() As String
            Get
                Return ResourceManager.GetString("WellHeatPerformance", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property WellInputType() As String
            Get
                Return ResourceManager.GetString("WellInputType", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property WellLineStroke() As String
            Get
                Return ResourceManager.GetString("WellLineStroke", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property WellManager() As String
            Get
                Return ResourceManager.GetString("WellManager", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property WellName() As String
            Get
                Return ResourceManager.GetString("WellName", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property WellName1() As String
            Get
                Return ResourceManager.GetString("WellName1", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property WellProperties() As String
            Get
                Return ResourceManager.GetString("WellProperties", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Wells() As String
            Get
                Return ResourceManager.GetString("Wells", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Wells2() As String
            Get
                Return ResourceManager.GetString("Wells2", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property WellsManager() As String
            Get
                Return ResourceManager.GetString("WellsManager", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property WhereDoIStart() As String
            Get
                Return ResourceManager.GetString("WhereDoIStart", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Width() As String
            Get
                Return ResourceManager.GetString("Width", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Width1() As String
            Get
                Return ResourceManager.GetString("Width1", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Width2() As String
            Get
                Return ResourceManager.GetString("Width2", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property WilsonApproximation() As String
            Get
                Return ResourceManager.GetString("WilsonApproximation", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property WindDataIsNotPresentForTheClimateDataset_param1_() As String
            Get
                Return ResourceManager.GetString("WindDataIsNotPresentForTheClimateDataset{param1}", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property WinderStartDate() As String
            Get
                Return ResourceManager.GetString("WinderStartDate", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Window() As String
            Get
                Return ResourceManager.GetString("Window", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property WindowRange() As String
            Get
                Return ResourceManager.GetString("WindowRange", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property WindSpeed() As String
            Get
                Return ResourceManager.GetString("WindSpeed", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property WindSpeedDataIsNotPresent() As String
            Get
                Return ResourceManager.GetString("WindSpeedDataIsNotPresent", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property WindSpeedDataMustHaveAtLeast2PointsForClimateDataset_param1_() As String
            Get
                Return ResourceManager.GetString("WindSpeedDataMustHaveAtLeast2PointsForClimateDataset{param1}", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property WindSpeedOption() As String
            Get
                Return ResourceManager.GetString("WindSpeedOption", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property WindVariable() As String
            Get
                Return ResourceManager.GetString("WindVariable", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Winter() As String
            Get
                Return ResourceManager.GetString("Winter", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property WinterStartDate() As String
            Get
                Return ResourceManager.GetString("WinterStartDate", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property WithDefaultGrid() As String
            Get
                Return ResourceManager.GetString("WithDefaultGrid", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property WorldCoordinateSystem() As String
            Get
                Return ResourceManager.GetString("WorldCoordinateSystem", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property WorldCoordinateSystem1() As String
            Get
                Return ResourceManager.GetString("WorldCoordinateSystem1", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property WouldYouLikeToDownloadExampleModelsFromWwwRenlelorCom() As String
            Get
                Return ResourceManager.GetString("WouldYouLikeToDownloadExampleModelsFromWwwRenlelorCom", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property WriteBorehole__param1__DataTableFailed() As String
            Get
                Return ResourceManager.GetString("WriteBorehole({param1})DataTableFailed", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property WriteFile() As String
            Get
                Return ResourceManager.GetString("WriteFile", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property WriteFile1() As String
            Get
                Return ResourceManager.GetString("WriteFile1", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property WriteLayersFile() As String
            Get
                Return ResourceManager.GetString("WriteLayersFile", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property WriteMaterialPropertiesPreview() As String
            Get
                Return ResourceManager.GetString("WriteMaterialPropertiesPreview", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property WriteRegionsPreview() As String
            Get
                Return ResourceManager.GetString("WriteRegionsPreview", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property WriteSolverFile() As String
            Get
                Return ResourceManager.GetString("WriteSolverFile", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property WriteSolverFile1() As String
            Get
                Return ResourceManager.GetString("WriteSolverFile1", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property WriteToFile() As String
            Get
                Return ResourceManager.GetString("WriteToFile", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property WriteToTxtFile() As String
            Get
                Return ResourceManager.GetString("WriteToTxtFile", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property WriteTunnel__param1__DataTableFail() As String
            Get
                Return ResourceManager.GetString("WriteTunnel({param1})DataTableFail", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property WriteTunnel__param1__DataTableFailed() As String
            Get
                Return ResourceManager.GetString("WriteTunnel({param1})DataTableFailed", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property WriteTunnel__param1__DataTableFailedItNeedsTwoOrMorePoints() As String
            Get
                Return ResourceManager.GetString("WriteTunnel({param1})DataTableFailedItNeedsTwoOrMorePoints", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property WriteTunnel__param1__DataTableFailItNeedsTwoOrMorePoints() As String
            Get
                Return ResourceManager.GetString("WriteTunnel({param1})DataTableFailItNeedsTwoOrMorePoints", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property WriteTxtFile() As String
            Get
                Return ResourceManager.GetString("WriteTxtFile", resourceCulture)
            End Get
        End Property
    End Class
End Namespace
