Namespace My.Resources

    '''<summary>
    '''  A strongly-typed resource class, for looking up localized strings, etc.
    '''</summary>
    Partial Friend Class SVCStrings

        Friend Shared ReadOnly Property BC_XFluxExpression() As String
            Get
                Return ResourceManager.GetString("BC_XFluxExpression", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property BC_YFluxConstant() As String
            Get
                Return ResourceManager.GetString("BC_YFluxConstant", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property BC_YFluxConstantReview() As String
            Get
                Return ResourceManager.GetString("BC_YFluxConstantReview", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property BC_YFluxData() As String
            Get
                Return ResourceManager.GetString("BC_YFluxData", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property BC_YFluxDataReview() As String
            Get
                Return ResourceManager.GetString("BC_YFluxDataReview", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property BC_YFluxExpression() As String
            Get
                Return ResourceManager.GetString("BC_YFluxExpression", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property BC_ZeroFlux() As String
            Get
                Return ResourceManager.GetString("BC_ZeroFlux", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property BC_ZFluxConstant() As String
            Get
                Return ResourceManager.GetString("BC_ZFluxConstant", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property BC_ZFluxConstantReview() As String
            Get
                Return ResourceManager.GetString("BC_ZFluxConstantReview", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property BC_ZFluxData() As String
            Get
                Return ResourceManager.GetString("BC_ZFluxData", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property BC_ZFluxDataReview() As String
            Get
                Return ResourceManager.GetString("BC_ZFluxDataReview", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property BC_ZFluxExpression() As String
            Get
                Return ResourceManager.GetString("BC_ZFluxExpression", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property BCoefficient() As String
            Get
                Return ResourceManager.GetString("BCoefficient", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property BCSymbolSize() As String
            Get
                Return ResourceManager.GetString("BCSymbolSize", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property BelowSurface() As String
            Get
                Return ResourceManager.GetString("BelowSurface", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Between() As String
            Get
                Return ResourceManager.GetString("Between", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property BisectorOfParallelAndTangent() As String
            Get
                Return ResourceManager.GetString("BisectorOfParallelAndTangent", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property BishopSimplified() As String
            Get
                Return ResourceManager.GetString("BishopSimplified", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Blank() As String
            Get
                Return ResourceManager.GetString("Blank", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property BlankEntireCellWhen() As String
            Get
                Return ResourceManager.GetString("BlankEntireCellWhen", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property BlankWhen() As String
            Get
                Return ResourceManager.GetString("BlankWhen", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Block() As String
            Get
                Return ResourceManager.GetString("Block", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property BlockSearchLeft() As String
            Get
                Return ResourceManager.GetString("BlockSearchLeft", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property BlockSearchOptionsLeftProjectionAngle() As String
            Get
                Return ResourceManager.GetString("BlockSearchOptionsLeftProjectionAngle", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property BlockSearchOptionsRightProjectionAngle() As String
            Get
                Return ResourceManager.GetString("BlockSearchOptionsRightProjectionAngle", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property BlockSearchRight() As String
            Get
                Return ResourceManager.GetString("BlockSearchRight", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property BodyLoad() As String
            Get
                Return ResourceManager.GetString("BodyLoad", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property BodyLoadTime() As String
            Get
                Return ResourceManager.GetString("BodyLoadTime", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property BondDiameter() As String
            Get
                Return ResourceManager.GetString("BondDiameter", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property BondFOS() As String
            Get
                Return ResourceManager.GetString("BondFOS", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property BondLength() As String
            Get
                Return ResourceManager.GetString("BondLength", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property BondStrength() As String
            Get
                Return ResourceManager.GetString("BondStrength", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Borehole() As String
            Get
                Return ResourceManager.GetString("Borehole", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Both() As String
            Get
                Return ResourceManager.GetString("Both", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property BothEnds() As String
            Get
                Return ResourceManager.GetString("BothEnds", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property BothStartAndEndValueAreRequiredToBuildAnEquation() As String
            Get
                Return ResourceManager.GetString("BothStartAndEndValueAreRequiredToBuildAnEquation", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Bottom() As String
            Get
                Return ResourceManager.GetString("Bottom", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property BottomSurface() As String
            Get
                Return ResourceManager.GetString("BottomSurface", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property BottomY() As String
            Get
                Return ResourceManager.GetString("BottomY", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property BoundaryConditionGraphics() As String
            Get
                Return ResourceManager.GetString("BoundaryConditionGraphics", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property BoundaryConditionName() As String
            Get
                Return ResourceManager.GetString("BoundaryConditionName", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property BoundaryConditionsNotAvailable() As String
            Get
                Return ResourceManager.GetString("BoundaryConditionsNotAvailable", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property BoundaryFlux() As String
            Get
                Return ResourceManager.GetString("BoundaryFlux", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property BoundaryNameChange() As String
            Get
                Return ResourceManager.GetString("BoundaryNameChange", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Bounded() As String
            Get
                Return ResourceManager.GetString("Bounded", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property BoundingSurfaceArea() As String
            Get
                Return ResourceManager.GetString("BoundingSurfaceArea", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property BringToFront() As String
            Get
                Return ResourceManager.GetString("BringToFront", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property BrooksAndCoreyAEV() As String
            Get
                Return ResourceManager.GetString("BrooksAndCoreyAEV", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property BrooksAndCoreyError() As String
            Get
                Return ResourceManager.GetString("BrooksAndCoreyError", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property BrooksAndCoreyEstimation() As String
            Get
                Return ResourceManager.GetString("BrooksAndCoreyEstimation", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property BrooksAndCoreyFit() As String
            Get
                Return ResourceManager.GetString("BrooksAndCoreyFit", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property BrooksAndCoreySWCCFit() As String
            Get
                Return ResourceManager.GetString("BrooksAndCoreySWCCFit", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property BrooksCoreBurdine() As String
            Get
                Return ResourceManager.GetString("BrooksCoreBurdine", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property BrooksCoreyMualem() As String
            Get
                Return ResourceManager.GetString("BrooksCoreyMualem", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property BuildEquation() As String
            Get
                Return ResourceManager.GetString("BuildEquation", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property BuildExpression() As String
            Get
                Return ResourceManager.GetString("BuildExpression", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property BulkDensity() As String
            Get
                Return ResourceManager.GetString("BulkDensity", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property BulkDensityMissingForMaterial_param1_() As String
            Get
                Return ResourceManager.GetString("BulkDensityMissingForMaterial{param1}", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property BuoyantUnitWeight() As String
            Get
                Return ResourceManager.GetString("BuoyantUnitWeight", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property CADAxisSettings() As String
            Get
                Return ResourceManager.GetString("CADAxisSettings", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property CalcAnswer() As String
            Get
                Return ResourceManager.GetString("CalcAnswer", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property CalcDiff() As String
            Get
                Return ResourceManager.GetString("CalcDiff", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Calculate3DRegionSurfaceIntersection() As String
            Get
                Return ResourceManager.GetString("Calculate3DRegionSurfaceIntersection", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property CalculateNumberOfMonteCarloSamples() As String
            Get
                Return ResourceManager.GetString("CalculateNumberOfMonteCarloSamples", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property CalculateRegionArea() As String
            Get
                Return ResourceManager.GetString("CalculateRegionArea", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property CalculateWedgeEquation() As String
            Get
                Return ResourceManager.GetString("CalculateWedgeEquation", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property CalibrationOption() As String
            Get
                Return ResourceManager.GetString("CalibrationOption", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property CalibrationPiezometer() As String
            Get
                Return ResourceManager.GetString("CalibrationPiezometer", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Cancel() As String
            Get
                Return ResourceManager.GetString("Cancel", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property CannotBuildAnEquationAsR1AndR2AreEqual() As String
            Get
                Return ResourceManager.GetString("CannotBuildAnEquationAsR1AndR2AreEqual", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property CannotBuildAnEquationAsX1AndX2AreEqual() As String
            Get
                Return ResourceManager.GetString("CannotBuildAnEquationAsX1AndX2AreEqual", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property CannotBuildAnEquationAsY1AndY2AreEqual() As String
            Get
                Return ResourceManager.GetString("CannotBuildAnEquationAsY1AndY2AreEqual", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property CannotCreatePolygonFrom_param1_() As String
            Get
                Return ResourceManager.GetString("CannotCreatePolygonFrom{param1}", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property CanNotDeleteAPointOnACircle() As String
            Get
                Return ResourceManager.GetString("CanNotDeleteAPointOnACircle", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property CannotDeleteTheFinalWaterTableLineSinceItIsDependentOnTheInitialWaterTableLine() As String
            Get
                Return ResourceManager.GetString("CannotDeleteTheFinalWaterTableLineSinceItIsDependentOnTheInitialWaterTableLine", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property CanNotDoExplosionsWhenThereAreSlicingPlanes() As String
            Get
                Return ResourceManager.GetString("CanNotDoExplosionsWhenThereAreSlicingPlanes", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property CanNotDoExplosionsWhenThereAreStreamtraces() As String
            Get
                Return ResourceManager.GetString("CanNotDoExplosionsWhenThereAreStreamtraces", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property CanNotGenerateParticleTrackingLinesWhenTheExplosionIsOn() As String
            Get
                Return ResourceManager.GetString("CanNotGenerateParticleTrackingLinesWhenTheExplosionIsOn", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property CanNotGenerateSlicingPlanesWhenTheExplosionIsOn() As String
            Get
                Return ResourceManager.GetString("CanNotGenerateSlicingPlanesWhenTheExplosionIsOn", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property CanNotGenerateStreamtracesWhenTheExplosionIsOn() As String
            Get
                Return ResourceManager.GetString("CanNotGenerateStreamtracesWhenTheExplosionIsOn", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property CannotSendEmailCheckInternetConnection() As String
            Get
                Return ResourceManager.GetString("CannotSendEmailCheckInternetConnection", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property CapacityAndSpacing() As String
            Get
                Return ResourceManager.GetString("CapacityAndSpacing", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property CauchyBCFormat() As String
            Get
                Return ResourceManager.GetString("CauchyBCFormat", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property CauchyBoundary() As String
            Get
                Return ResourceManager.GetString("CauchyBoundary", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ChangeInPWPCalculation() As String
            Get
                Return ResourceManager.GetString("ChangeInPWPCalculation", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ChangeMaterialType() As String
            Get
                Return ResourceManager.GetString("ChangeMaterialType", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ChangePwd() As String
            Get
                Return ResourceManager.GetString("ChangePwd", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ChangeRatio() As String
            Get
                Return ResourceManager.GetString("ChangeRatio", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ChangingTheNumberOfStagesWillAffectTheStageVariableSettings_param1_StagesWillBeAddedContinue() As String
            Get
                Return ResourceManager.GetString("ChangingTheNumberOfStagesWillAffectTheStageVariableSettings{param1}StagesWillBeAddedCo" &
                        "ntinue", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ChangingTheNumberOfStagesWillAffectTheStageVariableSettings_param1_StagesWillBeRemovedContinue() As String
            Get
                Return ResourceManager.GetString("ChangingTheNumberOfStagesWillAffectTheStageVariableSettings{param1}StagesWillBeRemovedCo" &
                        "ntinue", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property CheckForUpdates() As String
            Get
                Return ResourceManager.GetString("CheckForUpdates", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property CheckingModelFile() As String
            Get
                Return ResourceManager.GetString("CheckingModelFile", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property CheckKulhawy() As String
            Get
                Return ResourceManager.GetString("CheckKulhawy", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property CheckMissingData() As String
            Get
                Return ResourceManager.GetString("CheckMissingData", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property CheckModelCanBeEdited() As String
            Get
                Return ResourceManager.GetString("CheckModelCanBeEdited", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property CheckRegionName() As String
            Get
                Return ResourceManager.GetString("CheckRegionName", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property CheckRegionsHaveMaterials() As String
            Get
                Return ResourceManager.GetString("CheckRegionsHaveMaterials", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property CheckReviewBoundaryPresent() As String
            Get
                Return ResourceManager.GetString("CheckReviewBoundaryPresent", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property CHINESE() As String
            Get
                Return ResourceManager.GetString("CHINESE", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property CholeskyDecompositionOfStage0CovarianceMatrixHasMaximumRelativeErrorOf_param1_() As String
            Get
                Return ResourceManager.GetString("CholeskyDecompositionOfStage0CovarianceMatrixHasMaximumRelativeErrorOf{param1}", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ChooseFlow() As String
            Get
                Return ResourceManager.GetString("ChooseFlow", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ChooseTheAxisToFormat() As String
            Get
                Return ResourceManager.GetString("ChooseTheAxisToFormat", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ChooseTheFormulationOnTheSettingsDialogOrChooseTheSWCCFitMethodOnTheMaterialPropertiesDialog() As String
            Get
                Return ResourceManager.GetString("ChooseTheFormulationOnTheSettingsDialogOrChooseTheSWCCFitMethodOnTheMaterialPropertiesDi" &
                        "alog", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ChooseVariables() As String
            Get
                Return ResourceManager.GetString("ChooseVariables", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Circle() As String
            Get
                Return ResourceManager.GetString("Circle", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property CircleCenter() As String
            Get
                Return ResourceManager.GetString("CircleCenter", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property CircleFill() As String
            Get
                Return ResourceManager.GetString("CircleFill", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property CircleGeometry() As String
            Get
                Return ResourceManager.GetString("CircleGeometry", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property CircleLineStroke() As String
            Get
                Return ResourceManager.GetString("CircleLineStroke", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Circular() As String
            Get
                Return ResourceManager.GetString("Circular", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property CircularReference() As String
            Get
                Return ResourceManager.GetString("CircularReference", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ClearAll() As String
            Get
                Return ResourceManager.GetString("ClearAll", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ClearValues() As String
            Get
                Return ResourceManager.GetString("ClearValues", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ClickHere() As String
            Get
                Return ResourceManager.GetString("ClickHere", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ClickNoToAddNewRegionsWithTheSpecifiedData() As String
            Get
                Return ResourceManager.GetString("ClickNoToAddNewRegionsWithTheSpecifiedData", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ClickYesToDeleteProject_param1_ClickNoToDeleteRecord_param2_() As String
            Get
                Return ResourceManager.GetString("ClickYesToDeleteProject{param1}ClickNoToDeleteRecord{param2}", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ClickYesToReplaceRegionsWithTheSpecifiedData_param1_() As String
            Get
                Return ResourceManager.GetString("ClickYesToReplaceRegionsWithTheSpecifiedData{param1}", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Climate() As String
            Get
                Return ResourceManager.GetString("Climate", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ClimateImport() As String
            Get
                Return ResourceManager.GetString("ClimateImport", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ClimateProperties() As String
            Get
                Return ResourceManager.GetString("ClimateProperties", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ClipboardDataDoesNotSeemToBeCopiedFromExcelOrAnotherDataGrid() As String
            Get
                Return ResourceManager.GetString("ClipboardDataDoesNotSeemToBeCopiedFromExcelOrAnotherDataGrid", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ClipboardIsEmpty() As String
            Get
                Return ResourceManager.GetString("ClipboardIsEmpty", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ClipRegion() As String
            Get
                Return ResourceManager.GetString("ClipRegion", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ClosePolygonDirection() As String
            Get
                Return ResourceManager.GetString("ClosePolygonDirection", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property closeTheModelFirstInOrderToDeleteTheEntireProject() As String
            Get
                Return ResourceManager.GetString("closeTheModelFirstInOrderToDeleteTheEntireProject", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Cohesion_param1_NotEqualShearStress_param2_AtZeroSuction() As String
            Get
                Return ResourceManager.GetString("Cohesion{param1}NotEqualShearStress{param2}AtZeroSuction", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ColorGradient() As String
            Get
                Return ResourceManager.GetString("ColorGradient", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ColorMagnitude() As String
            Get
                Return ResourceManager.GetString("ColorMagnitude", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ColorMap() As String
            Get
                Return ResourceManager.GetString("ColorMap", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ColorRegion() As String
            Get
                Return ResourceManager.GetString("ColorRegion", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Colors() As String
            Get
                Return ResourceManager.GetString("Colors", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ColorScheme() As String
            Get
                Return ResourceManager.GetString("ColorScheme", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ColorSettings() As String
            Get
                Return ResourceManager.GetString("ColorSettings", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ColumnWeight() As String
            Get
                Return ResourceManager.GetString("ColumnWeight", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property CombineOrReplaceCurrent_param1_ScatterData() As String
            Get
                Return ResourceManager.GetString("CombineOrReplaceCurrent{param1}ScatterData", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property CompareToSurface() As String
            Get
                Return ResourceManager.GetString("CompareToSurface", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ComparisonToSlide() As String
            Get
                Return ResourceManager.GetString("ComparisonToSlide", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property CompositeCircular() As String
            Get
                Return ResourceManager.GetString("CompositeCircular", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property CompressionIndexCc() As String
            Get
                Return ResourceManager.GetString("CompressionIndexCc", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property CompressionTest() As String
            Get
                Return ResourceManager.GetString("CompressionTest", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ConcentrationOption() As String
            Get
                Return ResourceManager.GetString("ConcentrationOption", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Conductivity() As String
            Get
                Return ResourceManager.GetString("Conductivity", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ConductivityCurveMustHaveAtLeast2PointsForMaterial_param1_() As String
            Get
                Return ResourceManager.GetString("ConductivityCurveMustHaveAtLeast2PointsForMaterial{param1}", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ConductivityData() As String
            Get
                Return ResourceManager.GetString("ConductivityData", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ConductivityMethod() As String
            Get
                Return ResourceManager.GetString("ConductivityMethod", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ConfiningStress() As String
            Get
                Return ResourceManager.GetString("ConfiningStress", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ConfirmDeletion() As String
            Get
                Return ResourceManager.GetString("ConfirmDeletion", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ConfirmDeletionOfThisModelFromTheBatchRunList() As String
            Get
                Return ResourceManager.GetString("ConfirmDeletionOfThisModelFromTheBatchRunList", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ConfirmMoveOfTheModelFile_s_() As String
            Get
                Return ResourceManager.GetString("ConfirmMoveOfTheModelFile(s)", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ConfirmTheSnapAllOperation() As String
            Get
                Return ResourceManager.GetString("ConfirmTheSnapAllOperation", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ConjugateGradientControls() As String
            Get
                Return ResourceManager.GetString("ConjugateGradientControls", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ConnectingToTheServerPleaseWait() As String
            Get
                Return ResourceManager.GetString("ConnectingToTheServerPleaseWait", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ConstantAirSaturation() As String
            Get
                Return ResourceManager.GetString("ConstantAirSaturation", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ConstantDensity() As String
            Get
                Return ResourceManager.GetString("ConstantDensity", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ConstantGasViscosity() As String
            Get
                Return ResourceManager.GetString("ConstantGasViscosity", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ConstantMeltingRate() As String
            Get
                Return ResourceManager.GetString("ConstantMeltingRate", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ConstantOsmotic() As String
            Get
                Return ResourceManager.GetString("ConstantOsmotic", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ConstantPerformance() As String
            Get
                Return ResourceManager.GetString("ConstantPerformance", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Constants() As String
            Get
                Return ResourceManager.GetString("Constants", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ConstantSnowDensity() As String
            Get
                Return ResourceManager.GetString("ConstantSnowDensity", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ConstantSnowDepth() As String
            Get
                Return ResourceManager.GetString("ConstantSnowDepth", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ConstantThermalConductivity() As String
            Get
                Return ResourceManager.GetString("ConstantThermalConductivity", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ConstantViscosity() As String
            Get
                Return ResourceManager.GetString("ConstantViscosity", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ConstantVWC() As String
            Get
                Return ResourceManager.GetString("ConstantVWC", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Contour() As String
            Get
                Return ResourceManager.GetString("Contour", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ContourColorMap() As String
            Get
                Return ResourceManager.GetString("ContourColorMap", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ContourDisplay() As String
            Get
                Return ResourceManager.GetString("ContourDisplay", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ContourIntervel() As String
            Get
                Return ResourceManager.GetString("ContourIntervel", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ContourLabel() As String
            Get
                Return ResourceManager.GetString("ContourLabel", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ContourLabels() As String
            Get
                Return ResourceManager.GetString("ContourLabels", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ContourLineStroke() As String
            Get
                Return ResourceManager.GetString("ContourLineStroke", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ContourVariable() As String
            Get
                Return ResourceManager.GetString("ContourVariable", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ContourVariableElevation() As String
            Get
                Return ResourceManager.GetString("ContourVariableElevation", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ContourVariableThickness() As String
            Get
                Return ResourceManager.GetString("ContourVariableThickness", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Convection() As String
            Get
                Return ResourceManager.GetString("Convection", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ConvectionCoefficientExpression() As String
            Get
                Return ResourceManager.GetString("ConvectionCoefficientExpression", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ConvectionRadiation() As String
            Get
                Return ResourceManager.GetString("ConvectionRadiation", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ConvectiveFlux() As String
            Get
                Return ResourceManager.GetString("ConvectiveFlux", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Convergence() As String
            Get
                Return ResourceManager.GetString("Convergence", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ConvergenceFactor() As String
            Get
                Return ResourceManager.GetString("ConvergenceFactor", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ConvexBottom() As String
            Get
                Return ResourceManager.GetString("ConvexBottom", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ConvexReduction() As String
            Get
                Return ResourceManager.GetString("ConvexReduction", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property CoordinateAlreadyExists() As String
            Get
                Return ResourceManager.GetString("CoordinateAlreadyExists", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property CoordinateOffset() As String
            Get
                Return ResourceManager.GetString("CoordinateOffset", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property CopyFromSurface() As String
            Get
                Return ResourceManager.GetString("CopyFromSurface", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property CopyMaterialsAndMaterialAssignments() As String
            Get
                Return ResourceManager.GetString("CopyMaterialsAndMaterialAssignments", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property CopyRegionPoints() As String
            Get
                Return ResourceManager.GetString("CopyRegionPoints", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Corn2dCholeskyDecompositionOfCornerCovarianceMatrixBBHasMaximumRelativeErrorOf_param1_() As String
            Get
                Return ResourceManager.GetString("Corn2dCholeskyDecompositionOfCornerCovarianceMatrixBBHasMaximumRelativeErrorOf{param1}",
                                                 resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property CorrectedSaturatedHydraulicConductivity() As String
            Get
                Return ResourceManager.GetString("CorrectedSaturatedHydraulicConductivity", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property CorrectionOfRelativeHumidityAtSoilSurface() As String
            Get
                Return ResourceManager.GetString("CorrectionOfRelativeHumidityAtSoilSurface", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Correlation() As String
            Get
                Return ResourceManager.GetString("Correlation", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Correlations() As String
            Get
                Return ResourceManager.GetString("Correlations", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property CoupledModel() As String
            Get
                Return ResourceManager.GetString("CoupledModel", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Coupling() As String
            Get
                Return ResourceManager.GetString("Coupling", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property CovarianceFunction() As String
            Get
                Return ResourceManager.GetString("CovarianceFunction", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Cracks() As String
            Get
                Return ResourceManager.GetString("Cracks", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property CreateAVIFile() As String
            Get
                Return ResourceManager.GetString("CreateAVIFile", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property CreateAVIMovie() As String
            Get
                Return ResourceManager.GetString("CreateAVIMovie", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property CreateExtrusion() As String
            Get
                Return ResourceManager.GetString("CreateExtrusion", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property CreateFileDirectory() As String
            Get
                Return ResourceManager.GetString("CreateFileDirectory", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property CreateNewModel() As String
            Get
                Return ResourceManager.GetString("CreateNewModel", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property CreateNewProject() As String
            Get
                Return ResourceManager.GetString("CreateNewProject", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property CreateNewRegions() As String
            Get
                Return ResourceManager.GetString("CreateNewRegions", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property CreateOnlyOneRegion() As String
            Get
                Return ResourceManager.GetString("CreateOnlyOneRegion", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property CreatePolygonsByClosingPolylines() As String
            Get
                Return ResourceManager.GetString("CreatePolygonsByClosingPolylines", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property CreatePolygonsByTreatingPolylinesAsDiscreteLineSegments() As String
            Get
                Return ResourceManager.GetString("CreatePolygonsByTreatingPolylinesAsDiscreteLineSegments", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property CreateRegionFromContourLineNotes() As String
            Get
                Return ResourceManager.GetString("CreateRegionFromContourLineNotes", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property CreateTensionCrackForReverseCurvature() As String
            Get
                Return ResourceManager.GetString("CreateTensionCrackForReverseCurvature", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property CriticalSlipSurfaceLocation() As String
            Get
                Return ResourceManager.GetString("CriticalSlipSurfaceLocation", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Cross() As String
            Get
                Return ResourceManager.GetString("Cross", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property CrossOption() As String
            Get
                Return ResourceManager.GetString("CrossOption", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property CrossSectionEdit() As String
            Get
                Return ResourceManager.GetString("CrossSectionEdit", resourceCulture)
            End Get
        End Property
    End Class
End Namespace
