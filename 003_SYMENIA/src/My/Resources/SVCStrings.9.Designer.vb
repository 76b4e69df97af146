Namespace My.Resources

    Partial Friend Class SVCStrings

        Friend Shared ReadOnly Property SoilSuctionMustBeGreaterThanZeroAndLessThanOrEqualTo20000000() As String
            Get
                Return ResourceManager.GetString("SoilSuctionMustBeGreaterThanZeroAndLessThanOrEqualTo20000000", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SoilUSCSGrainSize() As String
            Get
                Return ResourceManager.GetString("SoilUSCSGrainSize", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SoilUSDAGrainSize() As String
            Get
                Return ResourceManager.GetString("SoilUSDAGrainSize", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property RENLELORManager() As String
            Get
                Return ResourceManager.GetString("RENLELORManager", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SolarRadiation() As String
            Get
                Return ResourceManager.GetString("SolarRadiation", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Solid() As String
            Get
                Return ResourceManager.GetString("Solid", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SolidComponent() As String
            Get
                Return ResourceManager.GetString("SolidComponent", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SolidsContent() As String
            Get
                Return ResourceManager.GetString("SolidsContent", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SolutionControls1() As String
            Get
                Return ResourceManager.GetString("SolutionControls1", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SolutionControls2() As String
            Get
                Return ResourceManager.GetString("SolutionControls2", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SolutionControls3() As String
            Get
                Return ResourceManager.GetString("SolutionControls3", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SolutionFailedToConverge_YouCanViewTheErrorDetailsBySelectingCheckErrorFileInTheSolveMenu() As String
            Get
                Return ResourceManager.GetString("SolutionFailedToConverge.YouCanViewTheErrorDetailsBySelectingCheckErrorFileInTheSolveM" &
                        "enu", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SolutionFilePath() As String
            Get
                Return ResourceManager.GetString("SolutionFilePath", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SolutionTimeNotice() As String
            Get
                Return ResourceManager.GetString("SolutionTimeNotice", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Solve1() As String
            Get
                Return ResourceManager.GetString("Solve1", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Solver_COVERIF() As String
            Get
                Return ResourceManager.GetString("Solver/COVERIF", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SolverOption() As String
            Get
                Return ResourceManager.GetString("SolverOption", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SomeFluxSectionLinePointsAreOutsideOfTheGeometryBoundary_param1_whichWillBeCutOffAutomatically() As String
            Get
                Return ResourceManager.GetString("SomeFluxSectionLinePointsAreOutsideOfTheGeometryBoundary{param1}whichWillBeCutOffAutom" &
                        "atically", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SomeFluxSectionPointsAreOutsideOfTheGeometryBoundary_param1_ThesePointsWillBeCutOffAutomatically() As String
            Get
                Return ResourceManager.GetString("SomeFluxSectionPointsAreOutsideOfTheGeometryBoundary{param1}ThesePointsWillBeCutOffAut" &
                        "omatically", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SomethingWrongWhenTryToCaculateTheTotalLayersPleaseMakeSureTheDATFileIsValidOrAnalysisHasBeenDone() As String
            Get
                Return ResourceManager.GetString("SomethingWrongWhenTryToCaculateTheTotalLayersPleaseMakeSureTheDATFileIsValidOrAnalysisH" &
                        "asBeenDone", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Sorbed() As String
            Get
                Return ResourceManager.GetString("Sorbed", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SorbedDecayConstantMissingForMaterial_param1_() As String
            Get
                Return ResourceManager.GetString("SorbedDecayConstantMissingForMaterial{param1}", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SortFeedbackBuffer() As String
            Get
                Return ResourceManager.GetString("SortFeedbackBuffer", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SortingData() As String
            Get
                Return ResourceManager.GetString("SortingData", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SortPrimitives() As String
            Get
                Return ResourceManager.GetString("SortPrimitives", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SourceLayer() As String
            Get
                Return ResourceManager.GetString("SourceLayer", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SourceRegionIsTheSameAsTheDestinationRegion() As String
            Get
                Return ResourceManager.GetString("SourceRegionIsTheSameAsTheDestinationRegion", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SpaceMeasured() As String
            Get
                Return ResourceManager.GetString("SpaceMeasured", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SpacingFactor() As String
            Get
                Return ResourceManager.GetString("SpacingFactor", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Spatial() As String
            Get
                Return ResourceManager.GetString("Spatial", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SpatialCoefficient() As String
            Get
                Return ResourceManager.GetString("SpatialCoefficient", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SpatialFunction() As String
            Get
                Return ResourceManager.GetString("SpatialFunction", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SpatialVariability() As String
            Get
                Return ResourceManager.GetString("SpatialVariability", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SpatialVariabilityOption() As String
            Get
                Return ResourceManager.GetString("SpatialVariabilityOption", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SpatialVariabilityParameters() As String
            Get
                Return ResourceManager.GetString("SpatialVariabilityParameters", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SpecificGravities() As String
            Get
                Return ResourceManager.GetString("SpecificGravities", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SpecificGravity() As String
            Get
                Return ResourceManager.GetString("SpecificGravity", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SpecificGravityForBitumen() As String
            Get
                Return ResourceManager.GetString("SpecificGravityForBitumen", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SpecificGravityForFines() As String
            Get
                Return ResourceManager.GetString("SpecificGravityForFines", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SpecificGravityForSand() As String
            Get
                Return ResourceManager.GetString("SpecificGravityForSand", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SpecificGravityGs() As String
            Get
                Return ResourceManager.GetString("SpecificGravityGs", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SpecificHeatCapacityOfSolidComponent() As String
            Get
                Return ResourceManager.GetString("SpecificHeatCapacityOfSolidComponent", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SpecificRange() As String
            Get
                Return ResourceManager.GetString("SpecificRange", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SpecifiedNormalStressSigmaN() As String
            Get
                Return ResourceManager.GetString("SpecifiedNormalStressSigmaN", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SpecifyingAPositiveNonzeroValueIsRecommended() As String
            Get
                Return ResourceManager.GetString("SpecifyingAPositiveNonzeroValueIsRecommended", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SpecifyVWCMaterialDialog() As String
            Get
                Return ResourceManager.GetString("SpecifyVWCMaterialDialog", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SpeedMinimalRefreshDisplay() As String
            Get
                Return ResourceManager.GetString("SpeedMinimalRefreshDisplay", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SplineMethod() As String
            Get
                Return ResourceManager.GetString("SplineMethod", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SpringStartDate() As String
            Get
                Return ResourceManager.GetString("SpringStartDate", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SquareFill() As String
            Get
                Return ResourceManager.GetString("SquareFill", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SquareGeometry() As String
            Get
                Return ResourceManager.GetString("SquareGeometry", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SquareLineStroke() As String
            Get
                Return ResourceManager.GetString("SquareLineStroke", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Sr_vs_Suction() As String
            Get
                Return ResourceManager.GetString("Sr_vs_Suction", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property StackTrace() As String
            Get
                Return ResourceManager.GetString("StackTrace", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property StageControls() As String
            Get
                Return ResourceManager.GetString("StageControls", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Staged() As String
            Get
                Return ResourceManager.GetString("Staged", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property StagesMustBeSetTo3ToUseThe3StageMethod() As String
            Get
                Return ResourceManager.GetString("StagesMustBeSetTo3ToUseThe3StageMethod", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property StandardDeviation() As String
            Get
                Return ResourceManager.GetString("StandardDeviation", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property StartAnimation() As String
            Get
                Return ResourceManager.GetString("StartAnimation", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Starthr() As String
            Get
                Return ResourceManager.GetString("Starthr", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property StartingMeshSpacing() As String
            Get
                Return ResourceManager.GetString("StartingMeshSpacing", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property StartMustBeLessThanEnd() As String
            Get
                Return ResourceManager.GetString("StartMustBeLessThanEnd", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property StartPoint() As String
            Get
                Return ResourceManager.GetString("StartPoint", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property StartPointX() As String
            Get
                Return ResourceManager.GetString("StartPointX", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property StartPointY() As String
            Get
                Return ResourceManager.GetString("StartPointY", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property StartStage() As String
            Get
                Return ResourceManager.GetString("StartStage", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property startXCoordinateMustBeLessThanTheEndXCoordinate() As String
            Get
                Return ResourceManager.GetString("startXCoordinateMustBeLessThanTheEndXCoordinate", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property StartYCoordinateMustBeLessThanTheEndYCoordinate() As String
            Get
                Return ResourceManager.GetString("StartYCoordinateMustBeLessThanTheEndYCoordinate", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property States() As String
            Get
                Return ResourceManager.GetString("States", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property StatisticParameters() As String
            Get
                Return ResourceManager.GetString("StatisticParameters", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Statistics() As String
            Get
                Return ResourceManager.GetString("Statistics", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SteadyState() As String
            Get
                Return ResourceManager.GetString("SteadyState", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SteadyStatePreConditioning() As String
            Get
                Return ResourceManager.GetString("SteadyStatePreConditioning", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Steps() As String
            Get
                Return ResourceManager.GetString("Steps", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property StepTime() As String
            Get
                Return ResourceManager.GetString("StepTime", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property StickyOff() As String
            Get
                Return ResourceManager.GetString("StickyOff", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property StickyPoint() As String
            Get
                Return ResourceManager.GetString("StickyPoint", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Storage() As String
            Get
                Return ResourceManager.GetString("Storage", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property StorageCurve() As String
            Get
                Return ResourceManager.GetString("StorageCurve", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property StorageGraph() As String
            Get
                Return ResourceManager.GetString("StorageGraph", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Strain() As String
            Get
                Return ResourceManager.GetString("Strain", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Streamtrace() As String
            Get
                Return ResourceManager.GetString("Streamtrace", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property StreamtraceGeneratingPleaseWait() As String
            Get
                Return ResourceManager.GetString("StreamtraceGeneratingPleaseWait", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property StressBasedLimitEquilibrium() As String
            Get
                Return ResourceManager.GetString("StressBasedLimitEquilibrium", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property StressContour() As String
            Get
                Return ResourceManager.GetString("StressContour", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property StressData() As String
            Get
                Return ResourceManager.GetString("StressData", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property StressField() As String
            Get
                Return ResourceManager.GetString("StressField", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property StressFieldCheck() As String
            Get
                Return ResourceManager.GetString("StressFieldCheck", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property StressFieldIsMissing() As String
            Get
                Return ResourceManager.GetString("StressFieldIsMissing", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property StressStrain() As String
            Get
                Return ResourceManager.GetString("StressStrain", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property StringToArray() As String
            Get
                Return ResourceManager.GetString("StringToArray", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Subject() As String
            Get
                Return ResourceManager.GetString("Subject", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SubjectRegion() As String
            Get
                Return ResourceManager.GetString("SubjectRegion", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Subscribe() As String
            Get
                Return ResourceManager.GetString("Subscribe", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SuccessfullyGeneratedAndInsertedANewRegion() As String
            Get
                Return ResourceManager.GetString("SuccessfullyGeneratedAndInsertedANewRegion", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Suction() As String
            Get
                Return ResourceManager.GetString("Suction", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SuctionMustBeGreaterThanZeroSuggestedValueIs001InsteadOf0() As String
            Get
                Return ResourceManager.GetString("SuctionMustBeGreaterThanZeroSuggestedValueIs001InsteadOf0", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SuctionOption() As String
            Get
                Return ResourceManager.GetString("SuctionOption", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SuctionParameters() As String
            Get
                Return ResourceManager.GetString("SuctionParameters", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SuctionRange() As String
            Get
                Return ResourceManager.GetString("SuctionRange", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SuctionValues() As String
            Get
                Return ResourceManager.GetString("SuctionValues", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SuctionValuesMustBeDecreasingAndUnique() As String
            Get
                Return ResourceManager.GetString("SuctionValuesMustBeDecreasingAndUnique", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Summary() As String
            Get
                Return ResourceManager.GetString("Summary", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SummaryOfFactorOfSafety() As String
            Get
                Return ResourceManager.GetString("SummaryOfFactorOfSafety", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SummaryOfValues() As String
            Get
                Return ResourceManager.GetString("SummaryOfValues", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SunshineRatio() As String
            Get
                Return ResourceManager.GetString("SunshineRatio", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SupportColor() As String
            Get
                Return ResourceManager.GetString("SupportColor", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SupportGeometry() As String
            Get
                Return ResourceManager.GetString("SupportGeometry", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SupportLineNum() As String
            Get
                Return ResourceManager.GetString("SupportLineNum", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SupportLineSegment() As String
            Get
                Return ResourceManager.GetString("SupportLineSegment", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SupportProperties() As String
            Get
                Return ResourceManager.GetString("SupportProperties", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Supports() As String
            Get
                Return ResourceManager.GetString("Supports", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Supportswillbegeneratedalongapolyline_drawnorpastedfromSVDESIGNER_at() As String
            Get
                Return ResourceManager.GetString("Supportswillbegeneratedalongapolyline(drawnorpastedfromSVDESIGNER)at", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SupportType() As String
            Get
                Return ResourceManager.GetString("SupportType", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SupportTypeManager() As String
            Get
                Return ResourceManager.GetString("SupportTypeManager", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SupportTypeName() As String
            Get
                Return ResourceManager.GetString("SupportTypeName", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SupportWebpage() As String
            Get
                Return ResourceManager.GetString("SupportWebpage", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Surface_param1_FixedSurface_param2_Adjusted() As String
            Get
                Return ResourceManager.GetString("Surface{param1}FixedSurface{param2}Adjusted", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Surface_param1_IsLimited_ThePointBoundaryConditionsAreNotAvailable() As String
            Get
                Return ResourceManager.GetString("Surface{param1}IsLimited-ThePointBoundaryConditionsAreNotAvailable", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Surface_param1_IsOverlappingOrOutOfOrder_() As String
            Get
                Return ResourceManager.GetString("Surface{param1}IsOverlappingOrOutOfOrder!", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SurfaceBegin() As String
            Get
                Return ResourceManager.GetString("SurfaceBegin", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SurfaceBoundaryConditions() As String
            Get
                Return ResourceManager.GetString("SurfaceBoundaryConditions", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SurfaceCalculator() As String
            Get
                Return ResourceManager.GetString("SurfaceCalculator", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SurfaceContour() As String
            Get
                Return ResourceManager.GetString("SurfaceContour", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SurfaceContourSettings() As String
            Get
                Return ResourceManager.GetString("SurfaceContourSettings", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SurfaceContourSettings1() As String
            Get
                Return ResourceManager.GetString("SurfaceContourSettings1", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SurfaceCoverage() As String
            Get
                Return ResourceManager.GetString("SurfaceCoverage", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SurfaceEnd() As String
            Get
                Return ResourceManager.GetString("SurfaceEnd", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SurfaceFlux() As String
            Get
                Return ResourceManager.GetString("SurfaceFlux", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SurfaceGridLineColor() As String
            Get
                Return ResourceManager.GetString("SurfaceGridLineColor", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SurfaceIntersection() As String
            Get
                Return ResourceManager.GetString("SurfaceIntersection", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SurfaceLoadEndX() As String
            Get
                Return ResourceManager.GetString("SurfaceLoadEndX", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SurfaceLoadEndY() As String
            Get
                Return ResourceManager.GetString("SurfaceLoadEndY", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SurfaceLoadEndZ() As String
            Get
                Return ResourceManager.GetString("SurfaceLoadEndZ", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SurfaceLoadStartX() As String
            Get
                Return ResourceManager.GetString("SurfaceLoadStartX", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SurfaceLoadStartY() As String
            Get
                Return ResourceManager.GetString("SurfaceLoadStartY", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SurfaceLoadStartZ() As String
            Get
                Return ResourceManager.GetString("SurfaceLoadStartZ", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SurfaceLoadTrnX() As String
            Get
                Return ResourceManager.GetString("SurfaceLoadTrnX", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SurfaceLoadTrnY() As String
            Get
                Return ResourceManager.GetString("SurfaceLoadTrnY", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SurfaceLoadTrnZ() As String
            Get
                Return ResourceManager.GetString("SurfaceLoadTrnZ", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SurfacePlot() As String
            Get
                Return ResourceManager.GetString("SurfacePlot", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SurfacePlotVIEWPOINTCannotBeWrittenMissingXOrYArgumentsSeeThePlotSettingsDialog() As String
            Get
                Return ResourceManager.GetString("SurfacePlotVIEWPOINTCannotBeWrittenMissingXOrYArgumentsSeeThePlotSettingsDialog", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SurfaceProperties() As String
            Get
                Return ResourceManager.GetString("SurfaceProperties", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SurfaceProperties1() As String
            Get
                Return ResourceManager.GetString("SurfaceProperties1", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Surfaces() As String
            Get
                Return ResourceManager.GetString("Surfaces", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Surfaces1() As String
            Get
                Return ResourceManager.GetString("Surfaces1", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Surfaces2() As String
            Get
                Return ResourceManager.GetString("Surfaces2", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SurfacesWithAFactorOfSafetyBelow() As String
            Get
                Return ResourceManager.GetString("SurfacesWithAFactorOfSafetyBelow", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SurfacesWithGrids() As String
            Get
                Return ResourceManager.GetString("SurfacesWithGrids", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SurfacesWithGrids1() As String
            Get
                Return ResourceManager.GetString("SurfacesWithGrids1", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SurfacesWithTheLowestFactorsOfSafety() As String
            Get
                Return ResourceManager.GetString("SurfacesWithTheLowestFactorsOfSafety", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SurfaceTemperatureOption() As String
            Get
                Return ResourceManager.GetString("SurfaceTemperatureOption", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SurfSuctionCorrectFactor() As String
            Get
                Return ResourceManager.GetString("SurfSuctionCorrectFactor", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SVFluxFile() As String
            Get
                Return ResourceManager.GetString("SVFluxFile", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SVFluxPWPFilePath() As String
            Get
                Return ResourceManager.GetString("SVFluxPWPFilePath", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property EvneRaBackEnd() As String
            Get
                Return ResourceManager.GetString("EvneRaBackEnd", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property EvneRaBatchRun() As String
            Get
                Return ResourceManager.GetString("EvneRaBatchRun", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property EvneRaError() As String
            Get
                Return ResourceManager.GetString("EvneRaError", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SVSolidGraph() As String
            Get
                Return ResourceManager.GetString("SVSolidGraph", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SVSolidStressFieldDataHasNotBeenLoaded() As String
            Get
                Return ResourceManager.GetString("SVSolidStressFieldDataHasNotBeenLoaded", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SVSolidStressFile() As String
            Get
                Return ResourceManager.GetString("SVSolidStressFile", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SVSolidStressFilePath() As String
            Get
                Return ResourceManager.GetString("SVSolidStressFilePath", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SWCCCurveMustHaveAtLeast3PointsInATransientAnalysisForMaterial_param1_() As String
            Get
                Return ResourceManager.GetString("SWCCCurveMustHaveAtLeast3PointsInATransientAnalysisForMaterial{param1}", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SWCCData() As String
            Get
                Return ResourceManager.GetString("SWCCData", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SWCCDryingDataIsNotPresentFor_param1__param2_() As String
            Get
                Return ResourceManager.GetString("SWCCDryingDataIsNotPresentFor{param1}{param2}", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SWCCExpression() As String
            Get
                Return ResourceManager.GetString("SWCCExpression", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SWCCFitNotSet() As String
            Get
                Return ResourceManager.GetString("SWCCFitNotSet", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SWCCMethodChange() As String
            Get
                Return ResourceManager.GetString("SWCCMethodChange", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SWCCMethodStorage() As String
            Get
                Return ResourceManager.GetString("SWCCMethodStorage", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SWCCMustHaveAtLeast2PointsForMaterial_param1_() As String
            Get
                Return ResourceManager.GetString("SWCCMustHaveAtLeast2PointsForMaterial{param1}", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SWCCMustHaveAtLeast3PointsForMaterial_param1_() As String
            Get
                Return ResourceManager.GetString("SWCCMustHaveAtLeast3PointsForMaterial{param1}", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SWCCNegative() As String
            Get
                Return ResourceManager.GetString("SWCCNegative", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SWCCOutputPoints() As String
            Get
                Return ResourceManager.GetString("SWCCOutputPoints", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SWCCPoints() As String
            Get
                Return ResourceManager.GetString("SWCCPoints", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SWCCProperties() As String
            Get
                Return ResourceManager.GetString("SWCCProperties", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SwellingIndexMustBeProvided() As String
            Get
                Return ResourceManager.GetString("SwellingIndexMustBeProvided", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SwellingPressureMustBeProvided() As String
            Get
                Return ResourceManager.GetString("SwellingPressureMustBeProvided", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Switching() As String
            Get
                Return ResourceManager.GetString("Switching", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SymbolSize() As String
            Get
                Return ResourceManager.GetString("SymbolSize", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SystemInformation() As String
            Get
                Return ResourceManager.GetString("SystemInformation", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TableFileDataMustHaveAtLeast2Points() As String
            Get
                Return ResourceManager.GetString("TableFileDataMustHaveAtLeast2Points", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Tangent() As String
            Get
                Return ResourceManager.GetString("Tangent", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Tangent1() As String
            Get
                Return ResourceManager.GetString("Tangent1", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TangentPlanes() As String
            Get
                Return ResourceManager.GetString("TangentPlanes", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TangentToSlipSurface() As String
            Get
                Return ResourceManager.GetString("TangentToSlipSurface", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TargetSurface() As String
            Get
                Return ResourceManager.GetString("TargetSurface", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TBLTRIFilesInSelectedSVMDirectory() As String
            Get
                Return ResourceManager.GetString("TBLTRIFilesInSelectedSVMDirectory", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TechnicalSupport() As String
            Get
                Return ResourceManager.GetString("TechnicalSupport", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TechnicalSupportReportIssue() As String
            Get
                Return ResourceManager.GetString("TechnicalSupportReportIssue", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TemperatureDataMustHaveAtLeast2PointsForClimateDataset_param1_() As String
            Get
                Return ResourceManager.GetString("TemperatureDataMustHaveAtLeast2PointsForClimateDataset{param1}", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TemperatureOption() As String
            Get
                Return ResourceManager.GetString("TemperatureOption", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TemperatureRange() As String
            Get
                Return ResourceManager.GetString("TemperatureRange", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TemperatureTefMustBeLessThan0CAndGreaterThanTep() As String
            Get
                Return ResourceManager.GetString("TemperatureTefMustBeLessThan0CAndGreaterThanTep", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TemperatureTepMustBeLessThanTef() As String
            Get
                Return ResourceManager.GetString("TemperatureTepMustBeLessThanTef", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TemperatureThreshold() As String
            Get
                Return ResourceManager.GetString("TemperatureThreshold", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TemporalCoefficient() As String
            Get
                Return ResourceManager.GetString("TemporalCoefficient", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TensionCrack() As String
            Get
                Return ResourceManager.GetString("TensionCrack", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TensionCrack1() As String
            Get
                Return ResourceManager.GetString("TensionCrack1", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TensionCrackAngle() As String
            Get
                Return ResourceManager.GetString("TensionCrackAngle", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TensionCrackLine() As String
            Get
                Return ResourceManager.GetString("TensionCrackLine", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TensionCrackLineStroke() As String
            Get
                Return ResourceManager.GetString("TensionCrackLineStroke", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TensionCrackOption() As String
            Get
                Return ResourceManager.GetString("TensionCrackOption", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TetrahedronElementTypeRequiredFor3DModelCanNotHandle_param1_Now() As String
            Get
                Return ResourceManager.GetString("TetrahedronElementTypeRequiredFor3DModelCanNotHandle{param1}Now", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Text() As String
            Get
                Return ResourceManager.GetString("Text", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Text1() As String
            Get
                Return ResourceManager.GetString("Text1", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Text2() As String
            Get
                Return ResourceManager.GetString("Text2", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TextBox() As String
            Get
                Return ResourceManager.GetString("TextBox", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TextContainsInvaildCharactor() As String
            Get
                Return ResourceManager.GetString("TextContainsInvaildCharactor", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TextureAASTHO() As String
            Get
                Return ResourceManager.GetString("TextureAASTHO", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TextureLike() As String
            Get
                Return ResourceManager.GetString("TextureLike", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TextureUSCS() As String
            Get
                Return ResourceManager.GetString("TextureUSCS", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TextureUSDA() As String
            Get
                Return ResourceManager.GetString("TextureUSDA", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ThawDepth() As String
            Get
                Return ResourceManager.GetString("ThawDepth", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Thawedksat() As String
            Get
                Return ResourceManager.GetString("Thawedksat", resourceCulture)
            End Get
        End Property

    End Class
End Namespace
