Namespace My.Resources

    Partial Friend Class SVCStrings

        Friend Shared ReadOnly Property PiezometricLineNum() As String
            Get
                Return ResourceManager.GetString("PiezometricLineNum", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property PiezometricLineStroke() As String
            Get
                Return ResourceManager.GetString("PiezometricLineStroke", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property PileShearStrength() As String
            Get
                Return ResourceManager.GetString("PileShearStrength", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property pixels() As String
            Get
                Return ResourceManager.GetString("pixels", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property PlaceNewSurfaces() As String
            Get
                Return ResourceManager.GetString("PlaceNewSurfaces", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Plan() As String
            Get
                Return ResourceManager.GetString("Plan", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property PlaneColor() As String
            Get
                Return ResourceManager.GetString("PlaneColor", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property PlaneCoordinates() As String
            Get
                Return ResourceManager.GetString("PlaneCoordinates", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property PlaneType() As String
            Get
                Return ResourceManager.GetString("PlaneType", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property PlantLimitingFactor() As String
            Get
                Return ResourceManager.GetString("PlantLimitingFactor", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property PlantLimitingFactorDataMustHaveAtLeast2PointsForClimateDataset_param1_() As String
            Get
                Return ResourceManager.GetString("PlantLimitingFactorDataMustHaveAtLeast2PointsForClimateDataset{param1}", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property PlateCapacity() As String
            Get
                Return ResourceManager.GetString("PlateCapacity", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property PleaseCopyAndPasteTheSystemInformationIntoYourEmail() As String
            Get
                Return ResourceManager.GetString("PleaseCopyAndPasteTheSystemInformationIntoYourEmail", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property PleaseCorrectlySetTheIrregularGridLinesValuesFirst() As String
            Get
                Return ResourceManager.GetString("PleaseCorrectlySetTheIrregularGridLinesValuesFirst", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property PleaseCorrectlySetTheRegularGridLinesStartAndEndValuesFirst() As String
            Get
                Return ResourceManager.GetString("PleaseCorrectlySetTheRegularGridLinesStartAndEndValuesFirst", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property PleaseCreateTheSlipSurfaceEntryAnd_orExitRangeFirst() As String
            Get
                Return ResourceManager.GetString("PleaseCreateTheSlipSurfaceEntryAnd/orExitRangeFirst", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property PleaseCreateTheSlipSurfaceEntryRangeFirst() As String
            Get
                Return ResourceManager.GetString("PleaseCreateTheSlipSurfaceEntryRangeFirst", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property PleaseCreateTheSlipSurfaceExitRangeFirst() As String
            Get
                Return ResourceManager.GetString("PleaseCreateTheSlipSurfaceExitRangeFirst", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property PleaseDefineASearchBoundaryFirst() As String
            Get
                Return ResourceManager.GetString("PleaseDefineASearchBoundaryFirst", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property PleaseDefineModelGeometryFirst() As String
            Get
                Return ResourceManager.GetString("PleaseDefineModelGeometryFirst", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property PleaseLoadStressFieldFirst() As String
            Get
                Return ResourceManager.GetString("PleaseLoadStressFieldFirst", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property PleaseMakeSureItIsAValidSYMENIAModelFile() As String
            Get
                Return ResourceManager.GetString("PleaseMakeSureItIsAValidSYMENIAModelFile", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property PleaseMakeSureThePolygonDataIsCorrectAndTheLinesAreNotIntersected() As String
            Get
                Return ResourceManager.GetString("PleaseMakeSureThePolygonDataIsCorrectAndTheLinesAreNotIntersected", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property PleaseMakeSureYouInputTheSenderNameInTheFirstLineAndTheEmailAddressInTheSecondLine() As String
            Get
                Return ResourceManager.GetString("PleaseMakeSureYouInputTheSenderNameInTheFirstLineAndTheEmailAddressInTheSecondLine", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property PleaseSelectAPointOutsideTheCurrentRegion() As String
            Get
                Return ResourceManager.GetString("PleaseSelectAPointOutsideTheCurrentRegion", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property PleaseSpecifyACorrectDatabaseFileFirst() As String
            Get
                Return ResourceManager.GetString("PleaseSpecifyACorrectDatabaseFileFirst", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property PleaseSpecifyADatabaseFileFirst() As String
            Get
                Return ResourceManager.GetString("PleaseSpecifyADatabaseFileFirst", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property PleaseSpecifyTheParameterInSFCCTab() As String
            Get
                Return ResourceManager.GetString("PleaseSpecifyTheParameterInSFCCTab", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property PleaseTryToDownloadAgain() As String
            Get
                Return ResourceManager.GetString("PleaseTryToDownloadAgain", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property PleaseTryToUse_param1_Or_param2_ForTheNumberOfGrid_XAnd_param3_Or_param4_ForTheNumberOfGrid_Y() As String
            Get
                Return ResourceManager.GetString("PleaseTryToUse{param1}Or{param2}ForTheNumberOfGrid-XAnd{param3}Or{param4}ForTheNumberOfGrid-Y", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property PleaseVerifyThatTheFileExistsAndFilenameIsCorrectAndThatYouHaveReadPermissionsForTheDesiredDirectory() As String
            Get
                Return ResourceManager.GetString("PleaseVerifyThatTheFileExistsAndFilenameIsCorrectAndThatYouHaveReadPermissionsForTheDesiredDirectory", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property PleaseVerifyThatTheFilenameIsCorrect() As String
            Get
                Return ResourceManager.GetString("PleaseVerifyThatTheFilenameIsCorrect", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property PleaseWait() As String
            Get
                Return ResourceManager.GetString("PleaseWait", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property PleaseWaitCalculatingStep_param1_of_param2_() As String
            Get
                Return ResourceManager.GetString("PleaseWaitCalculatingStep{param1}of{param2}", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property PleaseWaitCanceling() As String
            Get
                Return ResourceManager.GetString("PleaseWaitCanceling", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property PleaseWaitCreatingExtrusion() As String
            Get
                Return ResourceManager.GetString("PleaseWaitCreatingExtrusion", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property PleaseWaitCreatingNewRegion() As String
            Get
                Return ResourceManager.GetString("PleaseWaitCreatingNewRegion", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property PleaseWaitDeployingModels() As String
            Get
                Return ResourceManager.GetString("PleaseWaitDeployingModels", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property PleaseWaitDownloadExtraction() As String
            Get
                Return ResourceManager.GetString("PleaseWaitDownloadExtraction", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property PleaseWaitFinishing() As String
            Get
                Return ResourceManager.GetString("PleaseWaitFinishing", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property PleaseWaitPreviewStep_param1_of_param2_() As String
            Get
                Return ResourceManager.GetString("PleaseWaitPreviewStep{param1}of{param2}", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property PleaseWaitReadingFile() As String
            Get
                Return ResourceManager.GetString("PleaseWaitReadingFile", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property PleaseWaitRotatingModel() As String
            Get
                Return ResourceManager.GetString("PleaseWaitRotatingModel", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property PleaseWaitScanning() As String
            Get
                Return ResourceManager.GetString("PleaseWaitScanning", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property PleaseWaitShiftingModel() As String
            Get
                Return ResourceManager.GetString("PleaseWaitShiftingModel", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property PleaseWaitSnappingPoints() As String
            Get
                Return ResourceManager.GetString("PleaseWaitSnappingPoints", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property PleaseWaitUpdating() As String
            Get
                Return ResourceManager.GetString("PleaseWaitUpdating", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property PleaseWaitWritingFile() As String
            Get
                Return ResourceManager.GetString("PleaseWaitWritingFile", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Plot() As String
            Get
                Return ResourceManager.GetString("Plot", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property PlotOption() As String
            Get
                Return ResourceManager.GetString("PlotOption", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property PlotTitle() As String
            Get
                Return ResourceManager.GetString("PlotTitle", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property PlotType() As String
            Get
                Return ResourceManager.GetString("PlotType", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property PneumaticHead() As String
            Get
                Return ResourceManager.GetString("PneumaticHead", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property PneumaticHeadDifference() As String
            Get
                Return ResourceManager.GetString("PneumaticHeadDifference", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Point() As String
            Get
                Return ResourceManager.GetString("Point", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Point__param1___param2___param3__inSurface_param4_IsOverlappingOrOutOfOrder_() As String
            Get
                Return ResourceManager.GetString("Point({param1},{param2},{param3})inSurface{param4}IsOverlappingOrOutOfOrder!", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Point1() As String
            Get
                Return ResourceManager.GetString("Point1", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Point2() As String
            Get
                Return ResourceManager.GetString("Point2", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Point31() As String
            Get
                Return ResourceManager.GetString("Point31", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Point32() As String
            Get
                Return ResourceManager.GetString("Point32", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Point33() As String
            Get
                Return ResourceManager.GetString("Point33", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property PointBoundaryConditions() As String
            Get
                Return ResourceManager.GetString("PointBoundaryConditions", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property PointEstimate() As String
            Get
                Return ResourceManager.GetString("PointEstimate", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property PointsBoundaryCondition() As String
            Get
                Return ResourceManager.GetString("PointsBoundaryCondition", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property PointSelection() As String
            Get
                Return ResourceManager.GetString("PointSelection", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property PointSelection1() As String
            Get
                Return ResourceManager.GetString("PointSelection1", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property PointsFormat() As String
            Get
                Return ResourceManager.GetString("PointsFormat", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property PointX() As String
            Get
                Return ResourceManager.GetString("PointX", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property PointY() As String
            Get
                Return ResourceManager.GetString("PointY", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property PoissonsRatio() As String
            Get
                Return ResourceManager.GetString("PoissonsRatio", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property PolygonizationMethod() As String
            Get
                Return ResourceManager.GetString("PolygonizationMethod", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property PolygonsOverlap() As String
            Get
                Return ResourceManager.GetString("PolygonsOverlap", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property PondHeight() As String
            Get
                Return ResourceManager.GetString("PondHeight", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property PoreAirPressure() As String
            Get
                Return ResourceManager.GetString("PoreAirPressure", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property PoreAirPressureMethod() As String
            Get
                Return ResourceManager.GetString("PoreAirPressureMethod", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property PorePressureCoefficient() As String
            Get
                Return ResourceManager.GetString("PorePressureCoefficient", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property PoreWaterPressureCalculationMethod() As String
            Get
                Return ResourceManager.GetString("PoreWaterPressureCalculationMethod", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Porosity() As String
            Get
                Return ResourceManager.GetString("Porosity", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Position() As String
            Get
                Return ResourceManager.GetString("Position", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property PositionTopLeftCorner() As String
            Get
                Return ResourceManager.GetString("PositionTopLeftCorner", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property PotentialEvaporation() As String
            Get
                Return ResourceManager.GetString("PotentialEvaporation", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property PotentialEvaporationDataMustHaveAtLeast2PointsForClimateDataset_param1_() As String
            Get
                Return ResourceManager.GetString("PotentialEvaporationDataMustHaveAtLeast2PointsForClimateDataset{param1}", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property PotentialEvaporationMethod1() As String
            Get
                Return ResourceManager.GetString("PotentialEvaporationMethod1", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property PotentialRootUptake() As String
            Get
                Return ResourceManager.GetString("PotentialRootUptake", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property PowerFunction() As String
            Get
                Return ResourceManager.GetString("PowerFunction", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property PowerFunctionForThawedMaterial() As String
            Get
                Return ResourceManager.GetString("PowerFunctionForThawedMaterial", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property PrecipitationAndAirTemperature() As String
            Get
                Return ResourceManager.GetString("PrecipitationAndAirTemperature", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property PrecipitationData() As String
            Get
                Return ResourceManager.GetString("PrecipitationData", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property PrecipitationOption_param1_IsNotSupported_() As String
            Get
                Return ResourceManager.GetString("PrecipitationOption{param1}IsNotSupported!", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property PrecipitationProperties() As String
            Get
                Return ResourceManager.GetString("PrecipitationProperties", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property PreconsolidationPressure() As String
            Get
                Return ResourceManager.GetString("PreconsolidationPressure", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property PreserveAspectRatio() As String
            Get
                Return ResourceManager.GetString("PreserveAspectRatio", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Press_No_to_continue_() As String
            Get
                Return ResourceManager.GetString("Press No to continue.", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Pressure() As String
            Get
                Return ResourceManager.GetString("Pressure", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Preview1() As String
            Get
                Return ResourceManager.GetString("Preview1", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property PreviewInterpolatedGridLines() As String
            Get
                Return ResourceManager.GetString("PreviewInterpolatedGridLines", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property PreviewRange() As String
            Get
                Return ResourceManager.GetString("PreviewRange", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property PreviewSurfaceGrids() As String
            Get
                Return ResourceManager.GetString("PreviewSurfaceGrids", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Primary() As String
            Get
                Return ResourceManager.GetString("Primary", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property PrimaryCornerIsBlanked() As String
            Get
                Return ResourceManager.GetString("PrimaryCornerIsBlanked", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property PrintInitialStrainInputFile() As String
            Get
                Return ResourceManager.GetString("PrintInitialStrainInputFile", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ProbabilisticAndRandomFieldParameters() As String
            Get
                Return ResourceManager.GetString("ProbabilisticAndRandomFieldParameters", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ProbabilisticAndSpatialVariability() As String
            Get
                Return ResourceManager.GetString("ProbabilisticAndSpatialVariability", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ProbabilisticAndSpatialVariabilityParameters() As String
            Get
                Return ResourceManager.GetString("ProbabilisticAndSpatialVariabilityParameters", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ProbabilisticEvent() As String
            Get
                Return ResourceManager.GetString("ProbabilisticEvent", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Probability() As String
            Get
                Return ResourceManager.GetString("Probability", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ProbabilityOfFailure() As String
            Get
                Return ResourceManager.GetString("ProbabilityOfFailure", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ProblemsWithCurveIndex() As String
            Get
                Return ResourceManager.GetString("ProblemsWithCurveIndex", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ProblemWithCrossSectionGeometry() As String
            Get
                Return ResourceManager.GetString("ProblemWithCrossSectionGeometry", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Project_param1_IsADistributionProject() As String
            Get
                Return ResourceManager.GetString("Project{param1}IsADistributionProject", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ProjectCreatedSuccessfully() As String
            Get
                Return ResourceManager.GetString("ProjectCreatedSuccessfully", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Projection() As String
            Get
                Return ResourceManager.GetString("Projection", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ProjectionOfSurface() As String
            Get
                Return ResourceManager.GetString("ProjectionOfSurface", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ProjectionOption() As String
            Get
                Return ResourceManager.GetString("ProjectionOption", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ProjectNo() As String
            Get
                Return ResourceManager.GetString("ProjectNo", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ProjectNotes() As String
            Get
                Return ResourceManager.GetString("ProjectNotes", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ProjectProgress() As String
            Get
                Return ResourceManager.GetString("ProjectProgress", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ProjectsModels() As String
            Get
                Return ResourceManager.GetString("ProjectsModels", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ProjectWebSync() As String
            Get
                Return ResourceManager.GetString("ProjectWebSync", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property PropertyName() As String
            Get
                Return ResourceManager.GetString("PropertyName", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ProvideElevationsForAllSurfaceGridPointsBeforeAdjustingForOverlap() As String
            Get
                Return ResourceManager.GetString("ProvideElevationsForAllSurfaceGridPointsBeforeAdjustingForOverlap", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ProvideInformationOnTheNetRadiationTab() As String
            Get
                Return ResourceManager.GetString("ProvideInformationOnTheNetRadiationTab", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ProvideMessageIfAcuMeshDatFileNotTurnedOnForModel() As String
            Get
                Return ResourceManager.GetString("ProvideMessageIfAcuMeshDatFileNotTurnedOnForModel", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ProvideMessageToOpenAcuMeshWhenSolverFinished() As String
            Get
                Return ResourceManager.GetString("ProvideMessageToOpenAcuMeshWhenSolverFinished", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property pt_PT() As String
            Get
                Return ResourceManager.GetString("pt-PT", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property PulloutStrength() As String
            Get
                Return ResourceManager.GetString("PulloutStrength", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property PWP() As String
            Get
                Return ResourceManager.GetString("PWP", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property PWPMethod() As String
            Get
                Return ResourceManager.GetString("PWPMethod", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property PWPTimes() As String
            Get
                Return ResourceManager.GetString("PWPTimes", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property QueryLicenseFailed_param1_() As String
            Get
                Return ResourceManager.GetString("QueryLicenseFailed{param1}", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property R_Air_Velocity() As String
            Get
                Return ResourceManager.GetString("R Air Velocity", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property RadarSweep() As String
            Get
                Return ResourceManager.GetString("RadarSweep", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property RadialSpacing() As String
            Get
                Return ResourceManager.GetString("RadialSpacing", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Radiation() As String
            Get
                Return ResourceManager.GetString("Radiation", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property RadiationDataMustHaveAtLeast2PointsForClimateDataset_param1_() As String
            Get
                Return ResourceManager.GetString("RadiationDataMustHaveAtLeast2PointsForClimateDataset{param1}", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property RadiationOption() As String
            Get
                Return ResourceManager.GetString("RadiationOption", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property RadiatorSizeArad() As String
            Get
                Return ResourceManager.GetString("RadiatorSizeArad", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property RadiusIncrements() As String
            Get
                Return ResourceManager.GetString("RadiusIncrements", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property RadiusPerDivision() As String
            Get
                Return ResourceManager.GetString("RadiusPerDivision", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property RAirFlux() As String
            Get
                Return ResourceManager.GetString("RAirFlux", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property RAirPermeability() As String
            Get
                Return ResourceManager.GetString("RAirPermeability", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property RandomFieldParameterContouring() As String
            Get
                Return ResourceManager.GetString("RandomFieldParameterContouring", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property RandomFieldParameters() As String
            Get
                Return ResourceManager.GetString("RandomFieldParameters", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property RandomNumberGeneration() As String
            Get
                Return ResourceManager.GetString("RandomNumberGeneration", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property RangeCoordinates() As String
            Get
                Return ResourceManager.GetString("RangeCoordinates", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property RangeSelection() As String
            Get
                Return ResourceManager.GetString("RangeSelection", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property RapidDrawDownDistance() As String
            Get
                Return ResourceManager.GetString("RapidDrawDownDistance", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Rates() As String
            Get
                Return ResourceManager.GetString("Rates", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Ratio() As String
            Get
                Return ResourceManager.GetString("Ratio", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Read_BCData() As String
            Get
                Return ResourceManager.GetString("Read_BCData", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ReadAirTemperatureData() As String
            Get
                Return ResourceManager.GetString("ReadAirTemperatureData", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ReadingDXFFile() As String
            Get
                Return ResourceManager.GetString("ReadingDXFFile", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ReadingImageFile() As String
            Get
                Return ResourceManager.GetString("ReadingImageFile", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ReadingShapeFile() As String
            Get
                Return ResourceManager.GetString("ReadingShapeFile", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ReadingShpFile() As String
            Get
                Return ResourceManager.GetString("ReadingShpFile", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ReadingStressFile() As String
            Get
                Return ResourceManager.GetString("ReadingStressFile", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ReadingTRNFile() As String
            Get
                Return ResourceManager.GetString("ReadingTRNFile", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ReadingWebNews() As String
            Get
                Return ResourceManager.GetString("ReadingWebNews", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ReadMultiplePWPFiles() As String
            Get
                Return ResourceManager.GetString("ReadMultiplePWPFiles", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ReadNetRadiationData() As String
            Get
                Return ResourceManager.GetString("ReadNetRadiationData", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ReadPrecipitationData() As String
            Get
                Return ResourceManager.GetString("ReadPrecipitationData", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ReadRelativeHumidityData() As String
            Get
                Return ResourceManager.GetString("ReadRelativeHumidityData", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ReadWindData() As String
            Get
                Return ResourceManager.GetString("ReadWindData", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ReboundData() As String
            Get
                Return ResourceManager.GetString("ReboundData", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ReboundData1() As String
            Get
                Return ResourceManager.GetString("ReboundData1", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ReboundSwellingIndexCr() As String
            Get
                Return ResourceManager.GetString("ReboundSwellingIndexCr", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ReCalculateThePolygon() As String
            Get
                Return ResourceManager.GetString("ReCalculateThePolygon", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property RecentFile() As String
            Get
                Return ResourceManager.GetString("RecentFile", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property RecentFiles() As String
            Get
                Return ResourceManager.GetString("RecentFiles", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property RecentFiles1() As String
            Get
                Return ResourceManager.GetString("RecentFiles1", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property RecentRepositories() As String
            Get
                Return ResourceManager.GetString("RecentRepositories", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Recovering() As String
            Get
                Return ResourceManager.GetString("Recovering", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property RectangleFill() As String
            Get
                Return ResourceManager.GetString("RectangleFill", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property RectangleGeometry() As String
            Get
                Return ResourceManager.GetString("RectangleGeometry", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property RectangleLineStroke() As String
            Get
                Return ResourceManager.GetString("RectangleLineStroke", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Rectangular() As String
            Get
                Return ResourceManager.GetString("Rectangular", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Redo() As String
            Get
                Return ResourceManager.GetString("Redo", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Redo_param1_() As String
            Get
                Return ResourceManager.GetString("Redo{param1}", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Redo1() As String
            Get
                Return ResourceManager.GetString("Redo1", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ReducedValuemb() As String
            Get
                Return ResourceManager.GetString("ReducedValuemb", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ReferenceAirPressure() As String
            Get
                Return ResourceManager.GetString("ReferenceAirPressure", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ReferenceConcentration() As String
            Get
                Return ResourceManager.GetString("ReferenceConcentration", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ReferenceConductivity() As String
            Get
                Return ResourceManager.GetString("ReferenceConductivity", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ReferenceExcessPorePressure() As String
            Get
                Return ResourceManager.GetString("ReferenceExcessPorePressure", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ReferenceTemperature() As String
            Get
                Return ResourceManager.GetString("ReferenceTemperature", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ReferenceWaterHead() As String
            Get
                Return ResourceManager.GetString("ReferenceWaterHead", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ReflectionCoefficient() As String
            Get
                Return ResourceManager.GetString("ReflectionCoefficient", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property RefreshDisplay() As String
            Get
                Return ResourceManager.GetString("RefreshDisplay", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property RefreshDisplay1() As String
            Get
                Return ResourceManager.GetString("RefreshDisplay1", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property RegenerateContourLevels() As String
            Get
                Return ResourceManager.GetString("RegenerateContourLevels", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Region1VectorLineStroke() As String
            Get
                Return ResourceManager.GetString("Region1VectorLineStroke", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property RegionCircle() As String
            Get
                Return ResourceManager.GetString("RegionCircle", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property RegionFill() As String
            Get
                Return ResourceManager.GetString("RegionFill", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property RegionFromContourLine() As String
            Get
                Return ResourceManager.GetString("RegionFromContourLine", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property RegionIntersectionExplanation() As String
            Get
                Return ResourceManager.GetString("RegionIntersectionExplanation", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property RegionName() As String
            Get
                Return ResourceManager.GetString("RegionName", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property RegionName1() As String
            Get
                Return ResourceManager.GetString("RegionName1", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property RegionNamesAreOverlappedPleaseCheckTheRegionNames() As String
            Get
                Return ResourceManager.GetString("RegionNamesAreOverlappedPleaseCheckTheRegionNames", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property RegionPlotType() As String
            Get
                Return ResourceManager.GetString("RegionPlotType", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property RegionPolygon() As String
            Get
                Return ResourceManager.GetString("RegionPolygon", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property RegionPolygonLine() As String
            Get
                Return ResourceManager.GetString("RegionPolygonLine", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property RegionPolygonPoint() As String
            Get
                Return ResourceManager.GetString("RegionPolygonPoint", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property RegionProperties() As String
            Get
                Return ResourceManager.GetString("RegionProperties", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property RegionSeparation() As String
            Get
                Return ResourceManager.GetString("RegionSeparation", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property RegionSettings() As String
            Get
                Return ResourceManager.GetString("RegionSettings", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property RegionsWithGeometryDefined() As String
            Get
                Return ResourceManager.GetString("RegionsWithGeometryDefined", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property RegionsWithGeometryDefined1() As String
            Get
                Return ResourceManager.GetString("RegionsWithGeometryDefined1", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property RegularGrid() As String
            Get
                Return ResourceManager.GetString("RegularGrid", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Regulate_FullySpecifiedSurfacePoints() As String
            Get
                Return ResourceManager.GetString("Regulate_FullySpecifiedSurfacePoints", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Reinforcement() As String
            Get
                Return ResourceManager.GetString("Reinforcement", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ReinforcementProperty_param1_HasNotBeDefined() As String
            Get
                Return ResourceManager.GetString("ReinforcementProperty{param1}HasNotBeDefined", resourceCulture)
            End Get
        End Property
    End Class
End Namespace
