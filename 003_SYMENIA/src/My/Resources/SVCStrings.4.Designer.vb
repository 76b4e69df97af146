Namespace My.Resources

    Partial Friend Class SVCStrings

        Friend Shared ReadOnly Property DuplicateTemperatureValuesForTheSFCCForMaterial__param1__() As String
            Get
                Return ResourceManager.GetString("DuplicateTemperatureValuesForTheSFCCForMaterial'{param1}'", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Durationhr() As String
            Get
                Return ResourceManager.GetString("Durationhr", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property DurationModelStartToSpring() As String
            Get
                Return ResourceManager.GetString("DurationModelStartToSpring", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property DurationModelStartToWinter() As String
            Get
                Return ResourceManager.GetString("DurationModelStartToWinter", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property DXFLayer() As String
            Get
                Return ResourceManager.GetString("DXFLayer", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property DynamicProgrammingGridPoints() As String
            Get
                Return ResourceManager.GetString("DynamicProgrammingGridPoints", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property EachContourLevel() As String
            Get
                Return ResourceManager.GetString("EachContourLevel", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property EachRegion() As String
            Get
                Return ResourceManager.GetString("EachRegion", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property EachSlice() As String
            Get
                Return ResourceManager.GetString("EachSlice", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property EdgeAngle() As String
            Get
                Return ResourceManager.GetString("EdgeAngle", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property EditHeatCapacityInSVHeatMaterialProperties() As String
            Get
                Return ResourceManager.GetString("EditHeatCapacityInSVHeatMaterialProperties", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property EditName() As String
            Get
                Return ResourceManager.GetString("EditName", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property EditName1() As String
            Get
                Return ResourceManager.GetString("EditName1", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property EditPermReductionInSVHeatMaterialProperties() As String
            Get
                Return ResourceManager.GetString("EditPermReductionInSVHeatMaterialProperties", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property EditSFCCInMaterialPropertiesForSVHeat() As String
            Get
                Return ResourceManager.GetString("EditSFCCInMaterialPropertiesForSVHeat", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property EditSFCCInSVHeatMaterialProperties() As String
            Get
                Return ResourceManager.GetString("EditSFCCInSVHeatMaterialProperties", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property EditSupportPropertyName() As String
            Get
                Return ResourceManager.GetString("EditSupportPropertyName", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property EditThermalConductivityInMaterialPropertiesSVHeat() As String
            Get
                Return ResourceManager.GetString("EditThermalConductivityInMaterialPropertiesSVHeat", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property EditThermosyphonClimate() As String
            Get
                Return ResourceManager.GetString("EditThermosyphonClimate", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property EditTimeStamp() As String
            Get
                Return ResourceManager.GetString("EditTimeStamp", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property EditXGridline() As String
            Get
                Return ResourceManager.GetString("EditXGridline", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property EditYGridline() As String
            Get
                Return ResourceManager.GetString("EditYGridline", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property EditZGridline() As String
            Get
                Return ResourceManager.GetString("EditZGridline", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property EigenValueControls() As String
            Get
                Return ResourceManager.GetString("EigenValueControls", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ElasticParameters() As String
            Get
                Return ResourceManager.GetString("ElasticParameters", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ElevationContour() As String
            Get
                Return ResourceManager.GetString("ElevationContour", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ElevationContours() As String
            Get
                Return ResourceManager.GetString("ElevationContours", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Elevations() As String
            Get
                Return ResourceManager.GetString("Elevations", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property EllipseFill() As String
            Get
                Return ResourceManager.GetString("EllipseFill", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property EllipseGeometry() As String
            Get
                Return ResourceManager.GetString("EllipseGeometry", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property EllipseLineStroke() As String
            Get
                Return ResourceManager.GetString("EllipseLineStroke", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Ellipsoid() As String
            Get
                Return ResourceManager.GetString("Ellipsoid", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Ellipsoid_sAspectRatioCanNotBeZero() As String
            Get
                Return ResourceManager.GetString("Ellipsoid'sAspectRatioCanNotBeZero", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Ellipsoid_sZValueMustBeHigherThanTheTangentPlane() As String
            Get
                Return ResourceManager.GetString("Ellipsoid'sZValueMustBeHigherThanTheTangentPlane", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Ellipsoid1() As String
            Get
                Return ResourceManager.GetString("Ellipsoid1", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property EllipsoidalSlidingSurface() As String
            Get
                Return ResourceManager.GetString("EllipsoidalSlidingSurface", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property EmailDetails() As String
            Get
                Return ResourceManager.GetString("EmailDetails", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property emailOurSupportStaff() As String
            Get
                Return ResourceManager.GetString("emailOurSupportStaff", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property EmbeddedEnd() As String
            Get
                Return ResourceManager.GetString("EmbeddedEnd", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Emissivities() As String
            Get
                Return ResourceManager.GetString("Emissivities", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property EmpiricalN_Factor() As String
            Get
                Return ResourceManager.GetString("EmpiricalN-Factor", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property EmptyModelNothingToBeSaved() As String
            Get
                Return ResourceManager.GetString("EmptyModelNothingToBeSaved", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property EmptyProjectNothingToBeSaved() As String
            Get
                Return ResourceManager.GetString("EmptyProjectNothingToBeSaved", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property en_US() As String
            Get
                Return ResourceManager.GetString("en-US", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Enabled() As String
            Get
                Return ResourceManager.GetString("Enabled", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property EndAnchored() As String
            Get
                Return ResourceManager.GetString("EndAnchored", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property EndTime() As String
            Get
                Return ResourceManager.GetString("EndTime", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property EndValueMustBeGreaterThanTheStartValue() As String
            Get
                Return ResourceManager.GetString("EndValueMustBeGreaterThanTheStartValue", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property EnergyBalance() As String
            Get
                Return ResourceManager.GetString("EnergyBalance", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ENGLISH() As String
            Get
                Return ResourceManager.GetString("ENGLISH", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Enter() As String
            Get
                Return ResourceManager.GetString("Enter", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property EntireModel() As String
            Get
                Return ResourceManager.GetString("EntireModel", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property EntryAndExit() As String
            Get
                Return ResourceManager.GetString("EntryAndExit", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property EntryAndExit1() As String
            Get
                Return ResourceManager.GetString("EntryAndExit1", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property EntryAndExitRange() As String
            Get
                Return ResourceManager.GetString("EntryAndExitRange", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property EntryRange() As String
            Get
                Return ResourceManager.GetString("EntryRange", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property EntryRangeLeftSide() As String
            Get
                Return ResourceManager.GetString("EntryRangeLeftSide", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property EntryRangeLineStroke_LeftSide_() As String
            Get
                Return ResourceManager.GetString("EntryRangeLineStroke(LeftSide)", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Equal() As String
            Get
                Return ResourceManager.GetString("Equal", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ErrorEndValueMustBeGreaterThanTheStartValue() As String
            Get
                Return ResourceManager.GetString("ErrorEndValueMustBeGreaterThanTheStartValue", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ErrorInCopyingOutputFileRe_selectTheOutputFileInTheListAndRetryTheCopy() As String
            Get
                Return ResourceManager.GetString("ErrorInCopyingOutputFileRe-selectTheOutputFileInTheListAndRetryTheCopy", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ErrorInCopyingTransferFileRe_selectTheTransferFileInTheListAndRetryTheCopy() As String
            Get
                Return ResourceManager.GetString("ErrorInCopyingTransferFileRe-selectTheTransferFileInTheListAndRetryTheCopy", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ErrorIncrementValueCannotBeGreaterThanTheMaximumIncrementValue() As String
            Get
                Return ResourceManager.GetString("ErrorIncrementValueCannotBeGreaterThanTheMaximumIncrementValue", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ErrorIncrementValueMustBeLessThanTheEndValueMinusTheStartValue() As String
            Get
                Return ResourceManager.GetString("ErrorIncrementValueMustBeLessThanTheEndValueMinusTheStartValue", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ErrorIncrementValueMustBeLessThanTheModelEndTimeMinusTheModelStartTime() As String
            Get
                Return ResourceManager.GetString("ErrorIncrementValueMustBeLessThanTheModelEndTimeMinusTheModelStartTime", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ErrorInDeletingGraphRe_selectTheGraphInTheListAndRetryTheDelete() As String
            Get
                Return ResourceManager.GetString("ErrorInDeletingGraphRe-selectTheGraphInTheListAndRetryTheDelete", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ErrorInDeletingOutputFile() As String
            Get
                Return ResourceManager.GetString("ErrorInDeletingOutputFile", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ErrorInDeletingTheItem() As String
            Get
                Return ResourceManager.GetString("ErrorInDeletingTheItem", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ErrorInDeletingTransferFile() As String
            Get
                Return ResourceManager.GetString("ErrorInDeletingTransferFile", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ErrorInExportingProject() As String
            Get
                Return ResourceManager.GetString("ErrorInExportingProject", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ErrorInExportingResult() As String
            Get
                Return ResourceManager.GetString("ErrorInExportingResult", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ErrorInInsertImage() As String
            Get
                Return ResourceManager.GetString("ErrorInInsertImage", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ErrorInLoadingTheDXFFile___param1_() As String
            Get
                Return ResourceManager.GetString("ErrorInLoadingTheDXFFile--{param1}", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ErrorInLoadingTheFile() As String
            Get
                Return ResourceManager.GetString("ErrorInLoadingTheFile", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ErrorInReadingCellData___param1__param2__param3_() As String
            Get
                Return ResourceManager.GetString("ErrorInReadingCellData--{param1}{param2}{param3}", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ErrorInReadingDataFile() As String
            Get
                Return ResourceManager.GetString("ErrorInReadingDataFile", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ErrorInReadingNodeData___param1__param2__param3_() As String
            Get
                Return ResourceManager.GetString("ErrorInReadingNodeData--{param1}{param2}{param3}", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ErrorInReadingRecordNumber() As String
            Get
                Return ResourceManager.GetString("ErrorInReadingRecordNumber", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ErrorInReadingTheFile___param1_() As String
            Get
                Return ResourceManager.GetString("ErrorInReadingTheFile--{param1}", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ErrorInReadingZoneHeader___param1__param2__param3_() As String
            Get
                Return ResourceManager.GetString("ErrorInReadingZoneHeader--{param1}{param2}{param3}", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ErrorInReinforcement() As String
            Get
                Return ResourceManager.GetString("ErrorInReinforcement", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ErrorInSavingTheFile() As String
            Get
                Return ResourceManager.GetString("ErrorInSavingTheFile", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ErrorInSavingTheSYMENIAModelFile() As String
            Get
                Return ResourceManager.GetString("ErrorInSavingTheSYMENIAModelFile", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ErrorInShowingThePolygon() As String
            Get
                Return ResourceManager.GetString("ErrorInShowingThePolygon", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ErrorInSumOfPrimitivesCalculation() As String
            Get
                Return ResourceManager.GetString("ErrorInSumOfPrimitivesCalculation", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ErrorInUpdatingValuesInTable__() As String
            Get
                Return ResourceManager.GetString("ErrorInUpdatingValuesInTable--", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ErrorInWritingTheSYMENIAModelFile___param1__param2__param3__param4_() As String
            Get
                Return ResourceManager.GetString("ErrorInWritingTheSYMENIAModelFile--{param1}{param2}{param3}{param4}", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ErrorLimitControls() As String
            Get
                Return ResourceManager.GetString("ErrorLimitControls", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ErrorLLXIsOutOfRegions() As String
            Get
                Return ResourceManager.GetString("ErrorLLXIsOutOfRegions", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ErrorLRXIsOutOfRegions() As String
            Get
                Return ResourceManager.GetString("ErrorLRXIsOutOfRegions", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ErrorMaximumIncrementValueMustBeLessThanTheEndValueMinusTheStartValue() As String
            Get
                Return ResourceManager.GetString("ErrorMaximumIncrementValueMustBeLessThanTheEndValueMinusTheStartValue", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ErrorMaximumTotalCohesionShouldBeGreaterThanCohesionValue() As String
            Get
                Return ResourceManager.GetString("ErrorMaximumTotalCohesionShouldBeGreaterThanCohesionValue", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ERRORNoPossibleSlipSurfaceThatSatisfiesTheKineticalAndGeometricalRestrictionsVerifyTheInputData() As String
            Get
                Return ResourceManager.GetString("ERRORNoPossibleSlipSurfaceThatSatisfiesTheKineticalAndGeometricalRestrictionsVerifyTheInpu" &
                        "tData", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ERRORNoSurfaceHasBeenFoundCheckInput() As String
            Get
                Return ResourceManager.GetString("ERRORNoSurfaceHasBeenFoundCheckInput", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ErrorOccursDuringCheckingDatFile() As String
            Get
                Return ResourceManager.GetString("ErrorOccursDuringCheckingDatFile", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ErrorPleaseEnterAPositiveValue() As String
            Get
                Return ResourceManager.GetString("ErrorPleaseEnterAPositiveValue", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ErrorPleaseEnterAValidExpression() As String
            Get
                Return ResourceManager.GetString("ErrorPleaseEnterAValidExpression", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ErrorPleaseEnterAValidStartX_value() As String
            Get
                Return ResourceManager.GetString("ErrorPleaseEnterAValidStartX-value", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ErrorPleaseEnterAValidValue() As String
            Get
                Return ResourceManager.GetString("ErrorPleaseEnterAValidValue", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ErrorPleaseEnterValidDurationValues() As String
            Get
                Return ResourceManager.GetString("ErrorPleaseEnterValidDurationValues", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ErrorPleaseEnterValidStartAndDurationValues() As String
            Get
                Return ResourceManager.GetString("ErrorPleaseEnterValidStartAndDurationValues", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ErrorPleaseEnterValidStartValues() As String
            Get
                Return ResourceManager.GetString("ErrorPleaseEnterValidStartValues", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ErrorReadingTheDXFPolyline() As String
            Get
                Return ResourceManager.GetString("ErrorReadingTheDXFPolyline", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ErrorRightBlockMustBeToTheRightOfLeftBlock() As String
            Get
                Return ResourceManager.GetString("ErrorRightBlockMustBeToTheRightOfLeftBlock", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ERRORSearchBoundarySegment_Int1XTopY_To_VarXVarY_MustIntersectTheGroundSurface() As String
            Get
                Return ResourceManager.GetString("ERRORSearchBoundarySegment(Int1XTopY)To(VarXVarY)MustIntersectTheGroundSurface", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ERRORSearchBoundarySegment_VarXVarY_To_Int2XIntY_MustIntersectTheGroundSurface() As String
            Get
                Return ResourceManager.GetString("ERRORSearchBoundarySegment(VarXVarY)To(Int2XIntY)MustIntersectTheGroundSurface", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ErrorSelectedParametersApplyDifferentScales() As String
            Get
                Return ResourceManager.GetString("ErrorSelectedParametersApplyDifferentScales", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ErrorsEncounteredPleaseCheckThe_param1_cleanupLogFileForDetails() As String
            Get
                Return ResourceManager.GetString("ErrorsEncounteredPleaseCheckThe{param1}cleanupLogFileForDetails", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ErrorTheLeftBlockHasExceededTheRegions() As String
            Get
                Return ResourceManager.GetString("ErrorTheLeftBlockHasExceededTheRegions", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ErrorTheRightBlockHasExceededTheRegions() As String
            Get
                Return ResourceManager.GetString("ErrorTheRightBlockHasExceededTheRegions", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ErrorTheStartAngleCouldNotBeLargerThanEndAngle() As String
            Get
                Return ResourceManager.GetString("ErrorTheStartAngleCouldNotBeLargerThanEndAngle", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ERRORTheUpperLimitOfTheSearchBoundaryIsNotSufficientlyAboveTheGroundSurfaceAtX_param1_() As String
            Get
                Return ResourceManager.GetString("ERRORTheUpperLimitOfTheSearchBoundaryIsNotSufficientlyAboveTheGroundSurfaceAtX{param1}", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ErrorUnableToFactorizeCornerCovarianceMatrixInCORN2D() As String
            Get
                Return ResourceManager.GetString("ErrorUnableToFactorizeCornerCovarianceMatrixInCORN2D", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ErrorUnableToFactorizeInteriorCovarianceMatrixInINTR2D() As String
            Get
                Return ResourceManager.GetString("ErrorUnableToFactorizeInteriorCovarianceMatrixInINTR2D", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ErrorUnableToFactorizeSideCovarianceMatrixInSIDE2D() As String
            Get
                Return ResourceManager.GetString("ErrorUnableToFactorizeSideCovarianceMatrixInSIDE2D", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ErrorWritingFileFor_param1_() As String
            Get
                Return ResourceManager.GetString("ErrorWritingFileFor{param1}", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ErrorWritingFileFor_param1_GridNotPresent() As String
            Get
                Return ResourceManager.GetString("ErrorWritingFileFor{param1}GridNotPresent", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property es_ES() As String
            Get
                Return ResourceManager.GetString("es-ES", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ESRIShapeFileLoader() As String
            Get
                Return ResourceManager.GetString("ESRIShapeFileLoader", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Estimate() As String
            Get
                Return ResourceManager.GetString("Estimate", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Estimated_ByHydroConduct() As String
            Get
                Return ResourceManager.GetString("Estimated ByHydroConduct", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property EstimatedByHydroCond() As String
            Get
                Return ResourceManager.GetString("EstimatedByHydroCond", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property EstimatedByNeverFrozen() As String
            Get
                Return ResourceManager.GetString("EstimatedByNeverFrozen", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property EstimatedByNFSatK() As String
            Get
                Return ResourceManager.GetString("EstimatedByNFSatK", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property EstimatedByReduction() As String
            Get
                Return ResourceManager.GetString("EstimatedByReduction", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property EstimatedBySWCC() As String
            Get
                Return ResourceManager.GetString("EstimatedBySWCC", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property EstimatedByThawStrainConstitutive() As String
            Get
                Return ResourceManager.GetString("EstimatedByThawStrainConstitutive", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property EstimatedWith_Tef___Tep__2() As String
            Get
                Return ResourceManager.GetString("EstimatedWith(Tef - Tep)/2", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Estimation() As String
            Get
                Return ResourceManager.GetString("Estimation", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property EvaporationApproach() As String
            Get
                Return ResourceManager.GetString("EvaporationApproach", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property EvaporationCanOnlyBeAppliedTo1BoundaryInA1DModel() As String
            Get
                Return ResourceManager.GetString("EvaporationCanOnlyBeAppliedTo1BoundaryInA1DModel", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property EvaporationOffDuringPrecipitation() As String
            Get
                Return ResourceManager.GetString("EvaporationOffDuringPrecipitation", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property EvaporationProperties() As String
            Get
                Return ResourceManager.GetString("EvaporationProperties", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property EvaporatorSize() As String
            Get
                Return ResourceManager.GetString("EvaporatorSize", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Example() As String
            Get
                Return ResourceManager.GetString("Example", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Examples() As String
            Get
                Return ResourceManager.GetString("Examples", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ExceptionOccursInTranslation() As String
            Get
                Return ResourceManager.GetString("ExceptionOccursInTranslation", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ExcessPorePressureParameter() As String
            Get
                Return ResourceManager.GetString("ExcessPorePressureParameter", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Exclude() As String
            Get
                Return ResourceManager.GetString("Exclude", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ExitRange() As String
            Get
                Return ResourceManager.GetString("ExitRange", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ExitRange_RightSide_() As String
            Get
                Return ResourceManager.GetString("ExitRange(RightSide)", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ExitRangeLineStroke_RightSide_() As String
            Get
                Return ResourceManager.GetString("ExitRangeLineStroke(RightSide)", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ExpansionCoefficient() As String
            Get
                Return ResourceManager.GetString("ExpansionCoefficient", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ExplicitSnowDepth() As String
            Get
                Return ResourceManager.GetString("ExplicitSnowDepth", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ExplosionDistance() As String
            Get
                Return ResourceManager.GetString("ExplosionDistance", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ExplosionDistanceInRelationToTheCenter() As String
            Get
                Return ResourceManager.GetString("ExplosionDistanceInRelationToTheCenter", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Exponent() As String
            Get
                Return ResourceManager.GetString("Exponent", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ExponentialExpression() As String
            Get
                Return ResourceManager.GetString("ExponentialExpression", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ExponentialFunction() As String
            Get
                Return ResourceManager.GetString("ExponentialFunction", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ExportAs() As String
            Get
                Return ResourceManager.GetString("ExportAs", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ExportAsTextFile() As String
            Get
                Return ResourceManager.GetString("ExportAsTextFile", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ExportCompleteToSolutionFilesDirectory() As String
            Get
                Return ResourceManager.GetString("ExportCompleteToSolutionFilesDirectory", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ExportFailed() As String
            Get
                Return ResourceManager.GetString("ExportFailed", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ExportingGeometryData() As String
            Get
                Return ResourceManager.GetString("ExportingGeometryData", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ExportList() As String
            Get
                Return ResourceManager.GetString("ExportList", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ExportSlicingData() As String
            Get
                Return ResourceManager.GetString("ExportSlicingData", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ExportSurfaceData() As String
            Get
                Return ResourceManager.GetString("ExportSurfaceData", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ExpressionBuilder() As String
            Get
                Return ResourceManager.GetString("ExpressionBuilder", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ExpressionOrData() As String
            Get
                Return ResourceManager.GetString("ExpressionOrData", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ExternalLoads() As String
            Get
                Return ResourceManager.GetString("ExternalLoads", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Extract_Boundary_Edges() As String
            Get
                Return ResourceManager.GetString("Extract_Boundary_Edges", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Extract2DSlice() As String
            Get
                Return ResourceManager.GetString("Extract2DSlice", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ExtractBoundaryEdges() As String
            Get
                Return ResourceManager.GetString("ExtractBoundaryEdges", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ExtrusionPoint() As String
            Get
                Return ResourceManager.GetString("ExtrusionPoint", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ExtrusionSection() As String
            Get
                Return ResourceManager.GetString("ExtrusionSection", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ExtrusionSurfaceArea() As String
            Get
                Return ResourceManager.GetString("ExtrusionSurfaceArea", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ExtrusionSurfaceAreaAbove() As String
            Get
                Return ResourceManager.GetString("ExtrusionSurfaceAreaAbove", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property FailedToLoadDataFromSelectedDATFile() As String
            Get
                Return ResourceManager.GetString("FailedToLoadDataFromSelectedDATFile", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property FailedToReadDataFromFile() As String
            Get
                Return ResourceManager.GetString("FailedToReadDataFromFile", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property FailedToWriteDataToFile() As String
            Get
                Return ResourceManager.GetString("FailedToWriteDataToFile", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property FailToOpen_param1_() As String
            Get
                Return ResourceManager.GetString("FailToOpen{param1}", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property FailToOpenFile_param1_DueTo_param2_() As String
            Get
                Return ResourceManager.GetString("FailToOpenFile{param1}DueTo{param2}", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property FailureRatio() As String
            Get
                Return ResourceManager.GetString("FailureRatio", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property FailureToDownloadExamplesPleaseEnsureThatCorrectLANSettingsAreSpecifiedInInternetExplorer() As String
            Get
                Return ResourceManager.GetString("FailureToDownloadExamplesPleaseEnsureThatCorrectLANSettingsAreSpecifiedInInternetExplorer", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property FEHMSolverPath() As String
            Get
                Return ResourceManager.GetString("FEHMSolverPath", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property FigureNo() As String
            Get
                Return ResourceManager.GetString("FigureNo", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property FiixedFrostDepth() As String
            Get
                Return ResourceManager.GetString("FiixedFrostDepth", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property File1_param1__param2_DoesNotExist() As String
            Get
                Return ResourceManager.GetString("File1{param1}{param2}DoesNotExist", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property File1_param1_All_File_ListTxtDoesNotExist() As String
            Get
                Return ResourceManager.GetString("File1{param1}All_File_ListTxtDoesNotExist", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property File1_param1_Detailed_ModelListTxtDoesNotExist() As String
            Get
                Return ResourceManager.GetString("File1{param1}Detailed_ModelListTxtDoesNotExist", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property File1_param1_ModelListTxtDoesNotExist() As String
            Get
                Return ResourceManager.GetString("File1{param1}ModelListTxtDoesNotExist", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property FileCouldNotBeOpenedOrRead() As String
            Get
                Return ResourceManager.GetString("FileCouldNotBeOpenedOrRead", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property FileDoesNotExist() As String
            Get
                Return ResourceManager.GetString("FileDoesNotExist", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property FileLocation() As String
            Get
                Return ResourceManager.GetString("FileLocation", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property FilenameContainsInvaildCharactor() As String
            Get
                Return ResourceManager.GetString("FilenameContainsInvaildCharactor", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property FileNo() As String
            Get
                Return ResourceManager.GetString("FileNo", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property FilePath() As String
            Get
                Return ResourceManager.GetString("FilePath", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property FilesCannotBeChangedFor_param1_Models() As String
            Get
                Return ResourceManager.GetString("FilesCannotBeChangedFor{param1}Models", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property FilesInTheProject_param1_AreOpened() As String
            Get
                Return ResourceManager.GetString("FilesInTheProject{param1}AreOpened", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property FillGap() As String
            Get
                Return ResourceManager.GetString("FillGap", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property FillSurface() As String
            Get
                Return ResourceManager.GetString("FillSurface", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property FilterSlipSurface() As String
            Get
                Return ResourceManager.GetString("FilterSlipSurface", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property FilterSlipSurface1() As String
            Get
                Return ResourceManager.GetString("FilterSlipSurface1", resourceCulture)
            End Get
        End Property
    End Class
End Namespace
