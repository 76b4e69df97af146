Option Strict On
Option Explicit On

Imports System

Namespace My.Resources

    Partial Friend Class SVCStrings

        Friend Shared ReadOnly Property CrossSections() As String
            Get
                Return ResourceManager.GetString("CrossSections", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property CrossSettings() As String
            Get
                Return ResourceManager.GetString("CrossSettings", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property CrossShownInterval() As String
            Get
                Return ResourceManager.GetString("CrossShownInterval", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Crushed() As String
            Get
                Return ResourceManager.GetString("Crushed", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Crust() As String
            Get
                Return ResourceManager.GetString("Crust", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property CrustFormationAfterLastRainfallEvent() As String
            Get
                Return ResourceManager.GetString("CrustFormationAfterLastRainfallEvent", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property CrustFormationOptionWillBeTurnedOffWhileThereIsNoRainfallInputOrConstant_ExpressionRainfallInputIsSelected() As String
            Get
                Return ResourceManager.GetString("CrustFormationOptionWillBeTurnedOffWhileThereIsNoRainfallInputOrConstant/Expre" & _
                        "ssionRainfallInputIsSelected", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property CrustOption() As String
            Get
                Return ResourceManager.GetString("CrustOption", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property CubicTrangleElementIsNotSupported() As String
            Get
                Return ResourceManager.GetString("CubicTrangleElementIsNotSupported", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Cumulative() As String
            Get
                Return ResourceManager.GetString("Cumulative", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property CumulativeSummary() As String
            Get
                Return ResourceManager.GetString("CumulativeSummary", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property CumulativeTotal() As String
            Get
                Return ResourceManager.GetString("CumulativeTotal", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property CurrentDataType() As String
            Get
                Return ResourceManager.GetString("CurrentDataType", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property currentdefaultmaximum() As String
            Get
                Return ResourceManager.GetString("currentdefaultmaximum", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property CurrentFileName() As String
            Get
                Return ResourceManager.GetString("CurrentFileName", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property CurrentFilePath() As String
            Get
                Return ResourceManager.GetString("CurrentFilePath", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property CurrentGridline() As String
            Get
                Return ResourceManager.GetString("CurrentGridline", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property CurrentLeafAreaIndexDataWillBeReplacedWithTheDataGeneratedBasedOnTheEstimateInformation() As String
            Get
                Return ResourceManager.GetString("CurrentLeafAreaIndexDataWillBeReplacedWithTheDataGeneratedBasedOnTheEstimateInf" & _
                        "ormation", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property CurrentModels() As String
            Get
                Return ResourceManager.GetString("CurrentModels", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property CurrentName() As String
            Get
                Return ResourceManager.GetString("CurrentName", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property CurrentPlantLimitingFactorDataWillBeReplacedWithTheDataGeneratedBasedOnTheEstimateInformation() As String
            Get
                Return ResourceManager.GetString("CurrentPlantLimitingFactorDataWillBeReplacedWithTheDataGeneratedBasedOnTheEstim" & _
                        "ateInformation", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property CurrentProject() As String
            Get
                Return ResourceManager.GetString("CurrentProject", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property CurrentRootFolder() As String
            Get
                Return ResourceManager.GetString("CurrentRootFolder", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property CurveFitNotSuccessful() As String
            Get
                Return ResourceManager.GetString("CurveFitNotSuccessful", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property CustomColorMap() As String
            Get
                Return ResourceManager.GetString("CustomColorMap", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property CutASurface() As String
            Get
                Return ResourceManager.GetString("CutASurface", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property CutoffForTheMinimumOrMaximumIsVerySmallRelMinOrRelMaxShouldBeIncreased() As String
            Get
                Return ResourceManager.GetString("CutoffForTheMinimumOrMaximumIsVerySmallRelMinOrRelMaxShouldBeIncreased", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property CutSurface() As String
            Get
                Return ResourceManager.GetString("CutSurface", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property CuttingPlane() As String
            Get
                Return ResourceManager.GetString("CuttingPlane", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Daily() As String
            Get
                Return ResourceManager.GetString("Daily", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Dash_dot() As String
            Get
                Return ResourceManager.GetString("Dash-dot", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Dash_dot_dot() As String
            Get
                Return ResourceManager.GetString("Dash-dot-dot", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Dashed() As String
            Get
                Return ResourceManager.GetString("Dashed", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Data_Delete() As String
            Get
                Return ResourceManager.GetString("Data_Delete", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Data_DeleteAll() As String
            Get
                Return ResourceManager.GetString("Data_DeleteAll", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Data_InsertPoint() As String
            Get
                Return ResourceManager.GetString("Data_InsertPoint", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Data_PastePoints() As String
            Get
                Return ResourceManager.GetString("Data_PastePoints", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property DataAFunctionOf() As String
            Get
                Return ResourceManager.GetString("DataAFunctionOf", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property DataAverageStepFunction() As String
            Get
                Return ResourceManager.GetString("DataAverageStepFunction", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property DatabasePath() As String
            Get
                Return ResourceManager.GetString("DatabasePath", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property DataChangesWithTemperature() As String
            Get
                Return ResourceManager.GetString("DataChangesWithTemperature", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property DataChangesWithVolumetricWaterContent() As String
            Get
                Return ResourceManager.GetString("DataChangesWithVolumetricWaterContent", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property DataChangesWithVWC() As String
            Get
                Return ResourceManager.GetString("DataChangesWithVWC", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property DataDaily() As String
            Get
                Return ResourceManager.GetString("DataDaily", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property DataFileContainsInvalidData() As String
            Get
                Return ResourceManager.GetString("DataFileContainsInvalidData", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property DataGlobal() As String
            Get
                Return ResourceManager.GetString("DataGlobal", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property DataHasNotBeenProvidedForADataBoundaryCondition() As String
            Get
                Return ResourceManager.GetString("DataHasNotBeenProvidedForADataBoundaryCondition", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property DataIsNotGeneratedSuccessfullyPleaseMakeSureValidValuesAreProvidedForAllParameters() As String
            Get
                Return ResourceManager.GetString("DataIsNotGeneratedSuccessfullyPleaseMakeSureValidValuesAreProvidedForAllParamet" & _
                        "ers", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property DataLinear() As String
            Get
                Return ResourceManager.GetString("DataLinear", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property DataLoadingOptions() As String
            Get
                Return ResourceManager.GetString("DataLoadingOptions", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property DataNotPresent() As String
            Get
                Return ResourceManager.GetString("DataNotPresent", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property DataOffset() As String
            Get
                Return ResourceManager.GetString("DataOffset", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property dataset_param1_ButAnExpressionHasNotBeenProvided() As String
            Get
                Return ResourceManager.GetString("dataset{param1}ButAnExpressionHasNotBeenProvided", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property DataSinFunction() As String
            Get
                Return ResourceManager.GetString("DataSinFunction", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property DataSmoothCosFunction() As String
            Get
                Return ResourceManager.GetString("DataSmoothCosFunction", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property DataSmoothFunction() As String
            Get
                Return ResourceManager.GetString("DataSmoothFunction", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property DataSplineFunction() As String
            Get
                Return ResourceManager.GetString("DataSplineFunction", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property DataStepFunction() As String
            Get
                Return ResourceManager.GetString("DataStepFunction", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property DataTable() As String
            Get
                Return ResourceManager.GetString("DataTable", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property DateCreated() As String
            Get
                Return ResourceManager.GetString("DateCreated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property DateModified() As String
            Get
                Return ResourceManager.GetString("DateModified", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property DatFileError() As String
            Get
                Return ResourceManager.GetString("DatFileError", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property DeadLeafAreaIndexDataMustHaveAtLeast2PointsForClimateDataset_param1_() As String
            Get
                Return ResourceManager.GetString("DeadLeafAreaIndexDataMustHaveAtLeast2PointsForClimateDataset{param1}", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property DecayMustBeSelectedAsAProcessInTheModelToOutputTheAdsorptionVariableDecay_param1_() As String
            Get
                Return ResourceManager.GetString("DecayMustBeSelectedAsAProcessInTheModelToOutputTheAdsorptionVariableDecay{param1" & _
                        "}", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property DecimalDigits() As String
            Get
                Return ResourceManager.GetString("DecimalDigits", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property DefaultFile() As String
            Get
                Return ResourceManager.GetString("DefaultFile", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property DefaultGraph() As String
            Get
                Return ResourceManager.GetString("DefaultGraph", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property DefaultSettingsAreRestored() As String
            Get
                Return ResourceManager.GetString("DefaultSettingsAreRestored", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property DefineCuttingPlane() As String
            Get
                Return ResourceManager.GetString("DefineCuttingPlane", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property DefineGrid() As String
            Get
                Return ResourceManager.GetString("DefineGrid", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property DefineGridlines() As String
            Get
                Return ResourceManager.GetString("DefineGridlines", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property DefineSlicingPlanes() As String
            Get
                Return ResourceManager.GetString("DefineSlicingPlanes", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Definition() As String
            Get
                Return ResourceManager.GetString("Definition", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property DefinitionOption() As String
            Get
                Return ResourceManager.GetString("DefinitionOption", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property DefinitionOptions() As String
            Get
                Return ResourceManager.GetString("DefinitionOptions", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property DeformedMeshScaling() As String
            Get
                Return ResourceManager.GetString("DeformedMeshScaling", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property DegreeAirSaturation() As String
            Get
                Return ResourceManager.GetString("DegreeAirSaturation", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property DegreeDayFactor() As String
            Get
                Return ResourceManager.GetString("DegreeDayFactor", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property DegreeDayMeltingMethod() As String
            Get
                Return ResourceManager.GetString("DegreeDayMeltingMethod", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property DegreeOfSaturation() As String
            Get
                Return ResourceManager.GetString("DegreeOfSaturation", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property DegreeWaterSaturation() As String
            Get
                Return ResourceManager.GetString("DegreeWaterSaturation", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property DemoModelFilesOrModelsIncludedInTheManualsCannotBeOverwrittenUseSolve_AnalyzeToRunTheModel() As String
            Get
                Return ResourceManager.GetString("DemoModelFilesOrModelsIncludedInTheManualsCannotBeOverwrittenUseSolve>AnalyzeToRu" & _
                        "nTheModel", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property DensificationJordan1991() As String
            Get
                Return ResourceManager.GetString("DensificationJordan1991", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property DensityExpression() As String
            Get
                Return ResourceManager.GetString("DensityExpression", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property DensityFlow() As String
            Get
                Return ResourceManager.GetString("DensityFlow", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property DensityOfIce() As String
            Get
                Return ResourceManager.GetString("DensityOfIce", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Dependency() As String
            Get
                Return ResourceManager.GetString("Dependency", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property DepositionDate() As String
            Get
                Return ResourceManager.GetString("DepositionDate", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Descending() As String
            Get
                Return ResourceManager.GetString("Descending", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property DestinationLayer() As String
            Get
                Return ResourceManager.GetString("DestinationLayer", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property DetailedData() As String
            Get
                Return ResourceManager.GetString("DetailedData", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property DetailedDataOffset() As String
            Get
                Return ResourceManager.GetString("DetailedDataOffset", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property DetailedModelList() As String
            Get
                Return ResourceManager.GetString("DetailedModelList", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property DetailFrequentRefreshOfSolverDisplay() As String
            Get
                Return ResourceManager.GetString("DetailFrequentRefreshOfSolverDisplay", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Deterministic() As String
            Get
                Return ResourceManager.GetString("Deterministic", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property DeterministicEvent() As String
            Get
                Return ResourceManager.GetString("DeterministicEvent", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property DeviatorStress() As String
            Get
                Return ResourceManager.GetString("DeviatorStress", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property DiameterMustBeGreaterThan0() As String
            Get
                Return ResourceManager.GetString("DiameterMustBeGreaterThan0", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property DifferentRandomFieldsForEachTrial() As String
            Get
                Return ResourceManager.GetString("DifferentRandomFieldsForEachTrial", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Diffusion() As String
            Get
                Return ResourceManager.GetString("Diffusion", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property DiffusionDataMustHaveAtLeast2PointsForMaterial_param1_() As String
            Get
                Return ResourceManager.GetString("DiffusionDataMustHaveAtLeast2PointsForMaterial{param1}", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property DiffusionMethod() As String
            Get
                Return ResourceManager.GetString("DiffusionMethod", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Dimensions() As String
            Get
                Return ResourceManager.GetString("Dimensions", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property DirectionSelect() As String
            Get
                Return ResourceManager.GetString("DirectionSelect", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property DiscretePointsInterpolationMethod() As String
            Get
                Return ResourceManager.GetString("DiscretePointsInterpolationMethod", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property DiscretePointsPressureHead() As String
            Get
                Return ResourceManager.GetString("DiscretePointsPressureHead", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property DiscretePointsSettings() As String
            Get
                Return ResourceManager.GetString("DiscretePointsSettings", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property DiscretePointsSuction() As String
            Get
                Return ResourceManager.GetString("DiscretePointsSuction", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property DiscretePointsTotalHead() As String
            Get
                Return ResourceManager.GetString("DiscretePointsTotalHead", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Dispersivity() As String
            Get
                Return ResourceManager.GetString("Dispersivity", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property DispersivityConstantMissingForMaterial_param1_() As String
            Get
                Return ResourceManager.GetString("DispersivityConstantMissingForMaterial{param1}", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property DispersivityConstantsMissingForMaterial_param1_() As String
            Get
                Return ResourceManager.GetString("DispersivityConstantsMissingForMaterial{param1}", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property DisplayApplicableMaterialOnly() As String
            Get
                Return ResourceManager.GetString("DisplayApplicableMaterialOnly", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property DisplayedLineLength() As String
            Get
                Return ResourceManager.GetString("DisplayedLineLength", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property DisplayGraphics() As String
            Get
                Return ResourceManager.GetString("DisplayGraphics", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property DisplayGroup() As String
            Get
                Return ResourceManager.GetString("DisplayGroup", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property DisplayKsat() As String
            Get
                Return ResourceManager.GetString("DisplayKsat", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property DisplayLimits() As String
            Get
                Return ResourceManager.GetString("DisplayLimits", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property DisplayOptions() As String
            Get
                Return ResourceManager.GetString("DisplayOptions", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property DisplayTheWelcomeDialogOnStartup() As String
            Get
                Return ResourceManager.GetString("DisplayTheWelcomeDialogOnStartup", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Dissolved() As String
            Get
                Return ResourceManager.GetString("Dissolved", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property DissolvedDecayConstantMissingForMaterial_param1_() As String
            Get
                Return ResourceManager.GetString("DissolvedDecayConstantMissingForMaterial{param1}", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Distance() As String
            Get
                Return ResourceManager.GetString("Distance", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Distance1() As String
            Get
                Return ResourceManager.GetString("Distance1", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property DistanceBetweenSupports() As String
            Get
                Return ResourceManager.GetString("DistanceBetweenSupports", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property DistributedLoadStroke() As String
            Get
                Return ResourceManager.GetString("DistributedLoadStroke", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Distribution() As String
            Get
                Return ResourceManager.GetString("Distribution", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property DistributionMethod() As String
            Get
                Return ResourceManager.GetString("DistributionMethod", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property DistributionType() As String
            Get
                Return ResourceManager.GetString("DistributionType", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property DisturbanceFactorD() As String
            Get
                Return ResourceManager.GetString("DisturbanceFactorD", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property DivideInto() As String
            Get
                Return ResourceManager.GetString("DivideInto", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property DivideRegionSegment() As String
            Get
                Return ResourceManager.GetString("DivideRegionSegment", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property DivideSegment() As String
            Get
                Return ResourceManager.GetString("DivideSegment", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property DivisionsAlongSlope() As String
            Get
                Return ResourceManager.GetString("DivisionsAlongSlope", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property DivisionsToUseInNextIteration() As String
            Get
                Return ResourceManager.GetString("DivisionsToUseInNextIteration", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Dot2() As String
            Get
                Return ResourceManager.GetString("Dot2", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property DotSize() As String
            Get
                Return ResourceManager.GetString("DotSize", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Dotted() As String
            Get
                Return ResourceManager.GetString("Dotted", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property DownLoadModels() As String
            Get
                Return ResourceManager.GetString("DownLoadModels", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Downloads() As String
            Get
                Return ResourceManager.GetString("Downloads", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property DowntoBottom() As String
            Get
                Return ResourceManager.GetString("DowntoBottom", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property DoYouAlsoWantToExportSurfaceData() As String
            Get
                Return ResourceManager.GetString("DoYouAlsoWantToExportSurfaceData", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property DoYouWantToKeepExistingGridPoints() As String
            Get
                Return ResourceManager.GetString("DoYouWantToKeepExistingGridPoints", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property DoYouWantToSaveTheModelBeforeClosingIt() As String
            Get
                Return ResourceManager.GetString("DoYouWantToSaveTheModelBeforeClosingIt", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property DoYouWantToSaveTheModelBeforeClosingIt_param1_IfYouSelectNoBothTheFrontEndModelAndBackEndModelWillBeClosedWithoutSaving() As String
            Get
                Return ResourceManager.GetString("DoYouWantToSaveTheModelBeforeClosingIt{param1}IfYouSelectNoBothTheFrontEndModel" & _
                        "AndBackEndModelWillBeClosedWithoutSaving", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property DoYouWishToRetainThem() As String
            Get
                Return ResourceManager.GetString("DoYouWishToRetainThem", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property DrainedDelta() As String
            Get
                Return ResourceManager.GetString("DrainedDelta", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property DrawACircle() As String
            Get
                Return ResourceManager.GetString("DrawACircle", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property DrawAFluxSection() As String
            Get
                Return ResourceManager.GetString("DrawAFluxSection", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property DrawAPolygon() As String
            Get
                Return ResourceManager.GetString("DrawAPolygon", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property DrawAWaterTable() As String
            Get
                Return ResourceManager.GetString("DrawAWaterTable", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property DrawBlockSearchLeft() As String
            Get
                Return ResourceManager.GetString("DrawBlockSearchLeft", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property DrawBlockSearchRight() As String
            Get
                Return ResourceManager.GetString("DrawBlockSearchRight", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property DrawCircle() As String
            Get
                Return ResourceManager.GetString("DrawCircle", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property DrawCircleDragandLeftclicktofinishthecircle() As String
            Get
                Return ResourceManager.GetString("DrawCircleDragandLeftclicktofinishthecircle", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property DrawCircleLeftclickoncetosetthecenterpointofthecircle() As String
            Get
                Return ResourceManager.GetString("DrawCircleLeftclickoncetosetthecenterpointofthecircle", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property DrawContour() As String
            Get
                Return ResourceManager.GetString("DrawContour", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property DrawContourLegend() As String
            Get
                Return ResourceManager.GetString("DrawContourLegend", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property DrawDeformedMesh() As String
            Get
                Return ResourceManager.GetString("DrawDeformedMesh", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property DrawDiscretePointContour() As String
            Get
                Return ResourceManager.GetString("DrawDiscretePointContour", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property DrawFinalWaterTable() As String
            Get
                Return ResourceManager.GetString("DrawFinalWaterTable", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property DrawFluxSectionClickonceforeachpointintheFluxSectionanddoubleclicktoclosetheFluxSection() As String
            Get
                Return ResourceManager.GetString("DrawFluxSectionClickonceforeachpointintheFluxSectionanddoubleclicktoclosetheFlu" & _
                        "xSection", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property DrawFOSContour() As String
            Get
                Return ResourceManager.GetString("DrawFOSContour", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property DrawFullySpecifiedSurface() As String
            Get
                Return ResourceManager.GetString("DrawFullySpecifiedSurface", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property DrawGridLines() As String
            Get
                Return ResourceManager.GetString("DrawGridLines", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Drawing() As String
            Get
                Return ResourceManager.GetString("Drawing", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property DrawingArtwork() As String
            Get
                Return ResourceManager.GetString("DrawingArtwork", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property DrawingGeometry() As String
            Get
                Return ResourceManager.GetString("DrawingGeometry", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property DrawingShapeFile() As String
            Get
                Return ResourceManager.GetString("DrawingShapeFile", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property DrawInitialWaterTable() As String
            Get
                Return ResourceManager.GetString("DrawInitialWaterTable", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property DrawIsoSurfaceAt() As String
            Get
                Return ResourceManager.GetString("DrawIsoSurfaceAt", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property DrawOriginalMesh() As String
            Get
                Return ResourceManager.GetString("DrawOriginalMesh", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property DrawParticle() As String
            Get
                Return ResourceManager.GetString("DrawParticle", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property DrawPiezometricLine() As String
            Get
                Return ResourceManager.GetString("DrawPiezometricLine", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property DrawPolygon() As String
            Get
                Return ResourceManager.GetString("DrawPolygon", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property DrawRegionCircle() As String
            Get
                Return ResourceManager.GetString("DrawRegionCircle", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property DrawRegionPolygon() As String
            Get
                Return ResourceManager.GetString("DrawRegionPolygon", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property DrawRiver() As String
            Get
                Return ResourceManager.GetString("DrawRiver", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property DrawRiverClickonceforeachpointintheriveranddoubleclicktoclosetheriver() As String
            Get
                Return ResourceManager.GetString("DrawRiverClickonceforeachpointintheriveranddoubleclicktoclosetheriver", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property DrawSearchGrid() As String
            Get
                Return ResourceManager.GetString("DrawSearchGrid", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property DrawSearchRadius() As String
            Get
                Return ResourceManager.GetString("DrawSearchRadius", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property DrawStreamtrace() As String
            Get
                Return ResourceManager.GetString("DrawStreamtrace", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property DrawStreamtrace1() As String
            Get
                Return ResourceManager.GetString("DrawStreamtrace1", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property DrawTensionCrack() As String
            Get
                Return ResourceManager.GetString("DrawTensionCrack", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property DrawTensionCrackClickonceforeachpointintheTensionCrackanddoubleclicktoclosetheTensionCrack() As String
            Get
                Return ResourceManager.GetString("DrawTensionCrackClickonceforeachpointintheTensionCrackanddoubleclicktoclosethe" & _
                        "TensionCrack", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property DrawTextLeftclickoncetoinputthetext() As String
            Get
                Return ResourceManager.GetString("DrawTextLeftclickoncetoinputthetext", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property DrawTunnelClickonceforeachpointinthetunnelanddoubleclicktoclosethetunnel() As String
            Get
                Return ResourceManager.GetString("DrawTunnelClickonceforeachpointinthetunnelanddoubleclicktoclosethetunnel", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property DrawWaterLineClickonceforeachpointintheWaterLineanddoubleclicktoclosetheWaterLine() As String
            Get
                Return ResourceManager.GetString("DrawWaterLineClickonceforeachpointintheWaterLineanddoubleclicktoclosetheWaterLi" & _
                        "ne", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property DrawWaterTable() As String
            Get
                Return ResourceManager.GetString("DrawWaterTable", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Drift() As String
            Get
                Return ResourceManager.GetString("Drift", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Drift1() As String
            Get
                Return ResourceManager.GetString("Drift1", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property DryAndSaturatedThermalConductivityOfPeats() As String
            Get
                Return ResourceManager.GetString("DryAndSaturatedThermalConductivityOfPeats", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property DryConductivity() As String
            Get
                Return ResourceManager.GetString("DryConductivity", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property DryDensity() As String
            Get
                Return ResourceManager.GetString("DryDensity", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property DryDensity1() As String
            Get
                Return ResourceManager.GetString("DryDensity1", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property DryOrSatConductivity() As String
            Get
                Return ResourceManager.GetString("DryOrSatConductivity", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property DryOrSaturatedConductivityLabData() As String
            Get
                Return ResourceManager.GetString("DryOrSaturatedConductivityLabData", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property DryThermalConductivityIsRequired() As String
            Get
                Return ResourceManager.GetString("DryThermalConductivityIsRequired", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property DryThermalConductivityLabDataMustBeAPositiveNumber() As String
            Get
                Return ResourceManager.GetString("DryThermalConductivityLabDataMustBeAPositiveNumber", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property DualPowerFunction() As String
            Get
                Return ResourceManager.GetString("DualPowerFunction", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property DuncanThreeStageRapidDrawdown() As String
            Get
                Return ResourceManager.GetString("DuncanThreeStageRapidDrawdown", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property DuplicateConcentrationValuesFoundCanNotGraphdC_dS() As String
            Get
                Return ResourceManager.GetString("DuplicateConcentrationValuesFoundCanNotGraphdC/dS", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property DuplicatedConsecutivePointWasFoundAndWasNotSaved__Point__param1__param2__() As String
            Get
                Return ResourceManager.GetString("DuplicatedConsecutivePointWasFoundAndWasNotSaved--Point({param1}{param2})", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property DuplicatedPiezometerNameIsProvided() As String
            Get
                Return ResourceManager.GetString("DuplicatedPiezometerNameIsProvided", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property DuplicatedPointTitleIsProvided() As String
            Get
                Return ResourceManager.GetString("DuplicatedPointTitleIsProvided", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property DuplicatedThermalConductivityData() As String
            Get
                Return ResourceManager.GetString("DuplicatedThermalConductivityData", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property DuplicatedTimeData() As String
            Get
                Return ResourceManager.GetString("DuplicatedTimeData", resourceCulture)
            End Get
        End Property
    End Class
End Namespace
