Namespace My.Resources

    Partial Friend Class SVCStrings

        Friend Shared ReadOnly Property TR_Max() As String
            Get
                Return ResourceManager.GetString("TR_Max", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_MaxCohesioncu() As String
            Get
                Return ResourceManager.GetString("TR_MaxCohesioncu", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_MaxFrequency() As String
            Get
                Return ResourceManager.GetString("TR_MaxFrequency", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Maximum() As String
            Get
                Return ResourceManager.GetString("TR_Maximum", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_MaximumAirTemperature() As String
            Get
                Return ResourceManager.GetString("TR_MaximumAirTemperature", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_MaximumBaseAngle() As String
            Get
                Return ResourceManager.GetString("TR_MaximumBaseAngle", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_MaximumConcentration() As String
            Get
                Return ResourceManager.GetString("TR_MaximumConcentration", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_MaximumConcentrationOfSolute() As String
            Get
                Return ResourceManager.GetString("TR_MaximumConcentrationOfSolute", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_MaximumDensityOfFluid() As String
            Get
                Return ResourceManager.GetString("TR_MaximumDensityOfFluid", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_MaximumEdgelength() As String
            Get
                Return ResourceManager.GetString("TR_MaximumEdgelength", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_MaximumFieldLength() As String
            Get
                Return ResourceManager.GetString("TR_MaximumFieldLength", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_MaximumGradientAtEvaporationBoundaries() As String
            Get
                Return ResourceManager.GetString("TR_MaximumGradientAtEvaporationBoundaries", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_MaximumIncrement() As String
            Get
                Return ResourceManager.GetString("TR_MaximumIncrement", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_MaximumIncrementValueLessThanOrEqualTo_param1__OfADayRecommended() As String
            Get
                Return ResourceManager.GetString("TR_MaximumIncrementValueLessThanOrEqualTo{param1}%OfADayRecommended", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_MaximumIteration() As String
            Get
                Return ResourceManager.GetString("TR_MaximumIteration", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_MaximumLength() As String
            Get
                Return ResourceManager.GetString("TR_MaximumLength", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_MaximumLiquidSaturation() As String
            Get
                Return ResourceManager.GetString("TR_MaximumLiquidSaturation", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_MaximumLiquidSaturationFracture() As String
            Get
                Return ResourceManager.GetString("TR_MaximumLiquidSaturationFracture", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_MaximumLiquidSaturationMatrixRock() As String
            Get
                Return ResourceManager.GetString("TR_MaximumLiquidSaturationMatrixRock", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_MaximumMergeDistance() As String
            Get
                Return ResourceManager.GetString("TR_MaximumMergeDistance", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_MaximumNumberOfActiveColumns() As String
            Get
                Return ResourceManager.GetString("TR_MaximumNumberOfActiveColumns", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_MaximumNumberOfIterations() As String
            Get
                Return ResourceManager.GetString("TR_MaximumNumberOfIterations", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_MaximumNumberOfIterationsToMultiplyTimeStepSize() As String
            Get
                Return ResourceManager.GetString("TR_MaximumNumberOfIterationsToMultiplyTimeStepSize", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_MaximumNumberOfSupportLevels() As String
            Get
                Return ResourceManager.GetString("TR_MaximumNumberOfSupportLevels", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_MaximumPolylineshouldalwaysbeaboveMeanpolyline() As String
            Get
                Return ResourceManager.GetString("TR_MaximumPolylineshouldalwaysbeaboveMeanpolyline", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_MaximumPolylineshouldalwaysbeaboveMinimumpolyline() As String
            Get
                Return ResourceManager.GetString("TR_MaximumPolylineshouldalwaysbeaboveMinimumpolyline", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_MaximumPolylineshouldalwaysbebelowMaximumpolyline() As String
            Get
                Return ResourceManager.GetString("TR_MaximumPolylineshouldalwaysbebelowMaximumpolyline", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_MaximumRunningTime() As String
            Get
                Return ResourceManager.GetString("TR_MaximumRunningTime", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_MaximumSideLength() As String
            Get
                Return ResourceManager.GetString("TR_MaximumSideLength", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_MaximumSlips() As String
            Get
                Return ResourceManager.GetString("TR_MaximumSlips", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_MaximumSolverIterationsPerNewtonIteration() As String
            Get
                Return ResourceManager.GetString("TR_MaximumSolverIterationsPerNewtonIteration", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_MaximumStepSize() As String
            Get
                Return ResourceManager.GetString("TR_MaximumStepSize", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_MaximumTetrahedronVolume() As String
            Get
                Return ResourceManager.GetString("TR_MaximumTetrahedronVolume", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_MaximumTimeStepSizeDays() As String
            Get
                Return ResourceManager.GetString("TR_MaximumTimeStepSizeDays", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_MaximumTotalCohesion() As String
            Get
                Return ResourceManager.GetString("TR_MaximumTotalCohesion", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_MaximumTotalCohesionultimate() As String
            Get
                Return ResourceManager.GetString("TR_MaximumTotalCohesionultimate", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_MaximumTotalDisplacement() As String
            Get
                Return ResourceManager.GetString("TR_MaximumTotalDisplacement", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_MaximumTriangleArea() As String
            Get
                Return ResourceManager.GetString("TR_MaximumTriangleArea", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_MaximumTriangleEdgeLength() As String
            Get
                Return ResourceManager.GetString("TR_MaximumTriangleEdgeLength", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_MaximumValue() As String
            Get
                Return ResourceManager.GetString("TR_MaximumValue", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_MaximumVaporSaturation() As String
            Get
                Return ResourceManager.GetString("TR_MaximumVaporSaturation", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_MaximumVerticalDepth() As String
            Get
                Return ResourceManager.GetString("TR_MaximumVerticalDepth", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_MaximumXValue() As String
            Get
                Return ResourceManager.GetString("TR_MaximumXValue", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_MaximumYValue() As String
            Get
                Return ResourceManager.GetString("TR_MaximumYValue", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_MaximumZValue() As String
            Get
                Return ResourceManager.GetString("TR_MaximumZValue", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_MaxIteration() As String
            Get
                Return ResourceManager.GetString("TR_MaxIteration", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_MaxLevelValue() As String
            Get
                Return ResourceManager.GetString("TR_MaxLevelValue", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_MaxResidual() As String
            Get
                Return ResourceManager.GetString("TR_MaxResidual", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_MaxSettlement() As String
            Get
                Return ResourceManager.GetString("TR_MaxSettlement", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_MaxSlipOutlines() As String
            Get
                Return ResourceManager.GetString("TR_MaxSlipOutlines", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_MaxSnowTemperature() As String
            Get
                Return ResourceManager.GetString("TR_MaxSnowTemperature", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_MaxTimeIncrement() As String
            Get
                Return ResourceManager.GetString("TR_MaxTimeIncrement", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_MaxTimeSteps() As String
            Get
                Return ResourceManager.GetString("TR_MaxTimeSteps", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_MaxValue() As String
            Get
                Return ResourceManager.GetString("TR_MaxValue", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_MaxValueFOS() As String
            Get
                Return ResourceManager.GetString("TR_MaxValueFOS", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_MaxValueXPlus() As String
            Get
                Return ResourceManager.GetString("TR_MaxValueXPlus", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_MaxX() As String
            Get
                Return ResourceManager.GetString("TR_MaxX", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_MaxY() As String
            Get
                Return ResourceManager.GetString("TR_MaxY", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_MaxZ() As String
            Get
                Return ResourceManager.GetString("TR_MaxZ", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Measure() As String
            Get
                Return ResourceManager.GetString("TR_Measure", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Measured() As String
            Get
                Return ResourceManager.GetString("TR_Measured", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Measurement() As String
            Get
                Return ResourceManager.GetString("TR_Measurement", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_MeasurementDateReference() As String
            Get
                Return ResourceManager.GetString("TR_MeasurementDateReference", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_MeasurementParameters() As String
            Get
                Return ResourceManager.GetString("TR_MeasurementParameters", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_MeasurementProperties() As String
            Get
                Return ResourceManager.GetString("TR_MeasurementProperties", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Medium() As String
            Get
                Return ResourceManager.GetString("TR_Medium", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_MediumAndFineSands() As String
            Get
                Return ResourceManager.GetString("TR_MediumAndFineSands", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_MeltingFactor() As String
            Get
                Return ResourceManager.GetString("TR_MeltingFactor", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_MeltingRate() As String
            Get
                Return ResourceManager.GetString("TR_MeltingRate", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_MeltTemperature() As String
            Get
                Return ResourceManager.GetString("TR_MeltTemperature", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_MemberThickness() As String
            Get
                Return ResourceManager.GetString("TR_MemberThickness", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Merge() As String
            Get
                Return ResourceManager.GetString("TR_Merge", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Mesh() As String
            Get
                Return ResourceManager.GetString("TR_Mesh", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_meshesintosurfaces() As String
            Get
                Return ResourceManager.GetString("TR_meshesintosurfaces", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_MeshesIntoSurfacesOrTheNonMeshDataIntoRegions() As String
            Get
                Return ResourceManager.GetString("TR_MeshesIntoSurfacesOrTheNonMeshDataIntoRegions", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_MeshesmustbeimportedasgridsforthismodelusingtheSurfacePropertiesdialog() As String
            Get
                Return ResourceManager.GetString("TR_MeshesmustbeimportedasgridsforthismodelusingtheSurfacePropertiesdialog", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_MeshGenerate() As String
            Get
                Return ResourceManager.GetString("TR_MeshGenerate", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_MeshGenerateRequired() As String
            Get
                Return ResourceManager.GetString("TR_MeshGenerateRequired", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_MeshGenerationTimerThresholdExceeded() As String
            Get
                Return ResourceManager.GetString("TR_MeshGenerationTimerThresholdExceeded", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_MeshGrowthCoefficient() As String
            Get
                Return ResourceManager.GetString("TR_MeshGrowthCoefficient", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_MeshingSettings() As String
            Get
                Return ResourceManager.GetString("TR_MeshingSettings", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_MeshLayout() As String
            Get
                Return ResourceManager.GetString("TR_MeshLayout", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_MeshLine() As String
            Get
                Return ResourceManager.GetString("TR_MeshLine", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_MeshLineManager() As String
            Get
                Return ResourceManager.GetString("TR_MeshLineManager", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_MeshLineProperties() As String
            Get
                Return ResourceManager.GetString("TR_MeshLineProperties", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_MeshLines() As String
            Get
                Return ResourceManager.GetString("TR_MeshLines", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_MeshLinesHaveBeenRemoved() As String
            Get
                Return ResourceManager.GetString("TR_MeshLinesHaveBeenRemoved", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_MeshQualityProperties() As String
            Get
                Return ResourceManager.GetString("TR_MeshQualityProperties", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_MeshRefinementSettings() As String
            Get
                Return ResourceManager.GetString("TR_MeshRefinementSettings", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_MeshSettings() As String
            Get
                Return ResourceManager.GetString("TR_MeshSettings", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_MeshSpacingvaluemustbegreaterthanzero() As String
            Get
                Return ResourceManager.GetString("TR_MeshSpacingvaluemustbegreaterthanzero", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_MeshSurfaceTypeNotSupportedInTheGESuite() As String
            Get
                Return ResourceManager.GetString("TR_MeshSurfaceTypeNotSupportedInTheGESuite", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_MessageLog() As String
            Get
                Return ResourceManager.GetString("TR_MessageLog", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Messages() As String
            Get
                Return ResourceManager.GetString("TR_Messages", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Method() As String
            Get
                Return ResourceManager.GetString("TR_Method", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_MFactorOptions() As String
            Get
                Return ResourceManager.GetString("TR_MFactorOptions", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Min() As String
            Get
                Return ResourceManager.GetString("TR_Min", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_MinFrequency() As String
            Get
                Return ResourceManager.GetString("TR_MinFrequency", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_MinHeadConstraint() As String
            Get
                Return ResourceManager.GetString("TR_MinHeadConstraint", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Minimum() As String
            Get
                Return ResourceManager.GetString("TR_Minimum", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_MinimumAuthorizationLevelRequiredToSolveTheCurrentModel() As String
            Get
                Return ResourceManager.GetString("TR_MinimumAuthorizationLevelRequiredToSolveTheCurrentModel", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_MinimumInteriorAngle() As String
            Get
                Return ResourceManager.GetString("TR_MinimumInteriorAngle", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_MinimumLicenseLevel() As String
            Get
                Return ResourceManager.GetString("TR_MinimumLicenseLevel", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_MinimumLiquidPermeability() As String
            Get
                Return ResourceManager.GetString("TR_MinimumLiquidPermeability", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_MinimumNewSnowDensity() As String
            Get
                Return ResourceManager.GetString("TR_MinimumNewSnowDensity", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_MinimumNumberOfActiveColumns() As String
            Get
                Return ResourceManager.GetString("TR_MinimumNumberOfActiveColumns", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_MinimumPWP() As String
            Get
                Return ResourceManager.GetString("TR_MinimumPWP", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_MinimumSliceWeight() As String
            Get
                Return ResourceManager.GetString("TR_MinimumSliceWeight", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_MinimumSliceWidth() As String
            Get
                Return ResourceManager.GetString("TR_MinimumSliceWidth", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_MinimumSlideSurfaceDepth() As String
            Get
                Return ResourceManager.GetString("TR_MinimumSlideSurfaceDepth", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_MinimumSlipSurface() As String
            Get
                Return ResourceManager.GetString("TR_MinimumSlipSurface", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_MinimumSnowDepth() As String
            Get
                Return ResourceManager.GetString("TR_MinimumSnowDepth", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_MinimumStepSize() As String
            Get
                Return ResourceManager.GetString("TR_MinimumStepSize", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_MinimumStepSizeForSteadyStateModelShouldNotBeLargerThan1() As String
            Get
                Return ResourceManager.GetString("TR_MinimumStepSizeForSteadyStateModelShouldNotBeLargerThan1", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_MinimumStressLimit() As String
            Get
                Return ResourceManager.GetString("TR_MinimumStressLimit", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_MinimumStressLimitNotProvided_param1_() As String
            Get
                Return ResourceManager.GetString("TR_MinimumStressLimitNotProvided{param1}", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_MinimumSuction() As String
            Get
                Return ResourceManager.GetString("TR_MinimumSuction", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_MinimumTairTeDiff() As String
            Get
                Return ResourceManager.GetString("TR_MinimumTairTeDiff", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_MinimumTimeStepSizeDays() As String
            Get
                Return ResourceManager.GetString("TR_MinimumTimeStepSizeDays", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_MinimumValue() As String
            Get
                Return ResourceManager.GetString("TR_MinimumValue", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_MinimumVaporPermeability() As String
            Get
                Return ResourceManager.GetString("TR_MinimumVaporPermeability", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_MinimumXMustBeLessThanMaximumX() As String
            Get
                Return ResourceManager.GetString("TR_MinimumXMustBeLessThanMaximumX", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_MinimumXValue() As String
            Get
                Return ResourceManager.GetString("TR_MinimumXValue", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_MinimumYMustBeLessThanMaximumY() As String
            Get
                Return ResourceManager.GetString("TR_MinimumYMustBeLessThanMaximumY", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_MinimumYValue() As String
            Get
                Return ResourceManager.GetString("TR_MinimumYValue", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_MinimumZMustBeLessThanMaximumZ() As String
            Get
                Return ResourceManager.GetString("TR_MinimumZMustBeLessThanMaximumZ", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_MinimumZValue() As String
            Get
                Return ResourceManager.GetString("TR_MinimumZValue", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_MinLevelValue() As String
            Get
                Return ResourceManager.GetString("TR_MinLevelValue", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_MinMax() As String
            Get
                Return ResourceManager.GetString("TR_MinMax", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_MinMaxTooClose() As String
            Get
                Return ResourceManager.GetString("TR_MinMaxTooClose", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_MinorTickMarkType() As String
            Get
                Return ResourceManager.GetString("TR_MinorTickMarkType", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_MinPrecipitationEvent() As String
            Get
                Return ResourceManager.GetString("TR_MinPrecipitationEvent", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_MinRainTemperature() As String
            Get
                Return ResourceManager.GetString("TR_MinRainTemperature", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_MinRate() As String
            Get
                Return ResourceManager.GetString("TR_MinRate", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_MinResidual() As String
            Get
                Return ResourceManager.GetString("TR_MinResidual", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_MinStressLimitTooLarge_param1_() As String
            Get
                Return ResourceManager.GetString("TR_MinStressLimitTooLarge{param1}", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_MinTimeIncrement() As String
            Get
                Return ResourceManager.GetString("TR_MinTimeIncrement", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_MinValue() As String
            Get
                Return ResourceManager.GetString("TR_MinValue", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_MinValueFOS() As String
            Get
                Return ResourceManager.GetString("TR_MinValueFOS", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_MinValueXMinus() As String
            Get
                Return ResourceManager.GetString("TR_MinValueXMinus", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_MinX() As String
            Get
                Return ResourceManager.GetString("TR_MinX", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_MinY() As String
            Get
                Return ResourceManager.GetString("TR_MinY", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_MinZ() As String
            Get
                Return ResourceManager.GetString("TR_MinZ", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Missing_param2_ValueForMaterial__param1__() As String
            Get
                Return ResourceManager.GetString("TR_Missing{param2}ValueForMaterial'{param1}'", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_MissingBoundaryPressOKToSaveAndContinue() As String
            Get
                Return ResourceManager.GetString("TR_MissingBoundaryPressOKToSaveAndContinue", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_MissingCycleSpecificationForAResult_param1_() As String
            Get
                Return ResourceManager.GetString("TR_MissingCycleSpecificationForAResult{param1}", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_MissingData() As String
            Get
                Return ResourceManager.GetString("TR_MissingData", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_MissingDataSummaryRecord() As String
            Get
                Return ResourceManager.GetString("TR_MissingDataSummaryRecord", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_MissingDATFile() As String
            Get
                Return ResourceManager.GetString("TR_MissingDATFile", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_MissingFluxSectionPressOKToSaveAndContinue() As String
            Get
                Return ResourceManager.GetString("TR_MissingFluxSectionPressOKToSaveAndContinue", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_MissingPeltatraAEVValue__param1__() As String
            Get
                Return ResourceManager.GetString("TR_MissingPeltatraAEVValue'{param1}'", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_MissingGeomembraneDispersion() As String
            Get
                Return ResourceManager.GetString("TR_MissingGeomembraneDispersion", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_MissingGeomembranek() As String
            Get
                Return ResourceManager.GetString("TR_MissingGeomembranek", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_MissingGeomembraneThickness() As String
            Get
                Return ResourceManager.GetString("TR_MissingGeomembraneThickness", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_MissingInformation() As String
            Get
                Return ResourceManager.GetString("TR_MissingInformation", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_MissingInitialConditionsConstantValue() As String
            Get
                Return ResourceManager.GetString("TR_MissingInitialConditionsConstantValue", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_MissingInitialStressExpression() As String
            Get
                Return ResourceManager.GetString("TR_MissingInitialStressExpression", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_MissingKSatAbsolutePathForMaterial_param1_() As String
            Get
                Return ResourceManager.GetString("TR_MissingKSatAbsolutePathForMaterial{param1}", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_MissingLoadTransitionForBC() As String
            Get
                Return ResourceManager.GetString("TR_MissingLoadTransitionForBC", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_MissingMaterialForInitialConditionsCalculation() As String
            Get
                Return ResourceManager.GetString("TR_MissingMaterialForInitialConditionsCalculation", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_MissingOutputStartTimeContinueDefiningEntry() As String
            Get
                Return ResourceManager.GetString("TR_MissingOutputStartTimeContinueDefiningEntry", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_MissingParameters() As String
            Get
                Return ResourceManager.GetString("TR_MissingParameters", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_MissingParametersFor() As String
            Get
                Return ResourceManager.GetString("TR_MissingParametersFor", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_MissingRangePressOKToSaveAndContinue() As String
            Get
                Return ResourceManager.GetString("TR_MissingRangePressOKToSaveAndContinue", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_MissingResidualVWCValueForMaterial_param1_() As String
            Get
                Return ResourceManager.GetString("TR_MissingResidualVWCValueForMaterial{param1}", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_MissingRODepth() As String
            Get
                Return ResourceManager.GetString("TR_MissingRODepth", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_MissingSa_param1_() As String
            Get
                Return ResourceManager.GetString("TR_MissingSa{param1}", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_MissingSettlingRate_param1_() As String
            Get
                Return ResourceManager.GetString("TR_MissingSettlingRate{param1}", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_MissingStartTime() As String
            Get
                Return ResourceManager.GetString("TR_MissingStartTime", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_MissingStartTimeContinueUpdate() As String
            Get
                Return ResourceManager.GetString("TR_MissingStartTimeContinueUpdate", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_MissingStartTimePressOKToSaveAndContinue() As String
            Get
                Return ResourceManager.GetString("TR_MissingStartTimePressOKToSaveAndContinue", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_MissingSurface() As String
            Get
                Return ResourceManager.GetString("TR_MissingSurface", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_MissingSurfaceContinueDefining() As String
            Get
                Return ResourceManager.GetString("TR_MissingSurfaceContinueDefining", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_MissingSurfaceCoordinate() As String
            Get
                Return ResourceManager.GetString("TR_MissingSurfaceCoordinate", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_MissingSurfaceCoordinateContinueDefining() As String
            Get
                Return ResourceManager.GetString("TR_MissingSurfaceCoordinateContinueDefining", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_MissingSurfaceEquation() As String
            Get
                Return ResourceManager.GetString("TR_MissingSurfaceEquation", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_MissingSurfaceEquationContinueDefining() As String
            Get
                Return ResourceManager.GetString("TR_MissingSurfaceEquationContinueDefining", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_MissingSurfacePressOKToSaveAndContinue() As String
            Get
                Return ResourceManager.GetString("TR_MissingSurfacePressOKToSaveAndContinue", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_MissingSurfaceValue() As String
            Get
                Return ResourceManager.GetString("TR_MissingSurfaceValue", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_MissingSurfaceValueContinueDefining() As String
            Get
                Return ResourceManager.GetString("TR_MissingSurfaceValueContinueDefining", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_MissingTimeSpecificationForAResult_param1_() As String
            Get
                Return ResourceManager.GetString("TR_MissingTimeSpecificationForAResult{param1}", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_MissingTimeSpecificationForOutputFile_param1_() As String
            Get
                Return ResourceManager.GetString("TR_MissingTimeSpecificationForOutputFile{param1}", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_MissingTransitionWidthForAEOffDuringPrecipitation() As String
            Get
                Return ResourceManager.GetString("TR_MissingTransitionWidthForAEOffDuringPrecipitation", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_MissingVariablePressOKToSaveAndContinue() As String
            Get
                Return ResourceManager.GetString("TR_MissingVariablePressOKToSaveAndContinue", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_MissingVWCSatAbsolutePathForMaterial_param1_() As String
            Get
                Return ResourceManager.GetString("TR_MissingVWCSatAbsolutePathForMaterial{param1}", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_MixedGridAndExpression() As String
            Get
                Return ResourceManager.GetString("TR_MixedGridAndExpression", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_MixedNotRecommendedWithSaturatedOnly() As String
            Get
                Return ResourceManager.GetString("TR_MixedNotRecommendedWithSaturatedOnly", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Mode() As String
            Get
                Return ResourceManager.GetString("TR_Mode", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ModelDate() As String
            Get
                Return ResourceManager.GetString("TR_ModelDate", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ModelDownloadCenter() As String
            Get
                Return ResourceManager.GetString("TR_ModelDownloadCenter", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ModelEndTimeisDeterminedBySummationofStageTimes() As String
            Get
                Return ResourceManager.GetString("TR_ModelEndTimeisDeterminedBySummationofStageTimes", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ModelGroundSurfaceElevation() As String
            Get
                Return ResourceManager.GetString("TR_ModelGroundSurfaceElevation", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ModelGUID_param1_HasBeenAlteredSinceLastScan() As String
            Get
                Return ResourceManager.GetString("TR_ModelGUID{param1}HasBeenAlteredSinceLastScan", resourceCulture)
            End Get
        End Property
    End Class
End Namespace
