Option Strict On
Option Explicit On


Namespace My.Resources

    Partial Friend Class SVCStrings

        Friend Shared ReadOnly Property TR_ClearSelectedLoad() As String
            Get
                Return ResourceManager.GetString("TR_ClearSelectedLoad", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ClickNearRegionPoint() As String
            Get
                Return ResourceManager.GetString("TR_ClickNearRegionPoint", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ClickNearRegionSegment() As String
            Get
                Return ResourceManager.GetString("TR_ClickNearRegionSegment", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ClickOptionsSyncGSEDatabase() As String
            Get
                Return ResourceManager.GetString("TR_ClickOptionsSyncGSEDatabase", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ClickToViewError() As String
            Get
                Return ResourceManager.GetString("TR_ClickToViewError", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ClimateAnalysis() As String
            Get
                Return ResourceManager.GetString("TR_ClimateAnalysis", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ClimateBCNotValidNotGeneral() As String
            Get
                Return ResourceManager.GetString("TR_ClimateBCNotValidNotGeneral", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ClimateBoundaryConditionCannotBeUsedInSteadyStateModel() As String
            Get
                Return ResourceManager.GetString("TR_ClimateBoundaryConditionCannotBeUsedInSteadyStateModel", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ClimateDataSummary() As String
            Get
                Return ResourceManager.GetString("TR_ClimateDataSummary", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ClimateManager() As String
            Get
                Return ResourceManager.GetString("TR_ClimateManager", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ClimateName() As String
            Get
                Return ResourceManager.GetString("TR_ClimateName", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ClipboardDataDoesNotSeemToBeCopiedFromExcel() As String
            Get
                Return ResourceManager.GetString("TR_ClipboardDataDoesNotSeemToBeCopiedFromExcel", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ClipboardDataDoesNotSeemToHaveBeenCopiedFromDesigner() As String
            Get
                Return ResourceManager.GetString("TR_ClipboardDataDoesNotSeemToHaveBeenCopiedFromDesigner", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Close() As String
            Get
                Return ResourceManager.GetString("TR_Close", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_CloseProject() As String
            Get
                Return ResourceManager.GetString("TR_CloseProject", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_CloseTheModelFirst() As String
            Get
                Return ResourceManager.GetString("TR_CloseTheModelFirst", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_CO2AngleOfEvaporator0() As String
            Get
                Return ResourceManager.GetString("TR_CO2AngleOfEvaporator0", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_CO2AngleOfEvaporator12() As String
            Get
                Return ResourceManager.GetString("TR_CO2AngleOfEvaporator12", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_CO2AngleOfEvaporator3() As String
            Get
                Return ResourceManager.GetString("TR_CO2AngleOfEvaporator3", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_CO2AngleOfEvaporator6() As String
            Get
                Return ResourceManager.GetString("TR_CO2AngleOfEvaporator6", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_CO2AngleOfEvaporator9() As String
            Get
                Return ResourceManager.GetString("TR_CO2AngleOfEvaporator9", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Coarse() As String
            Get
                Return ResourceManager.GetString("TR_Coarse", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Code() As String
            Get
                Return ResourceManager.GetString("TR_Code", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_CoeffBaseReduction() As String
            Get
                Return ResourceManager.GetString("TR_CoeffBaseReduction", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Coefficienta() As String
            Get
                Return ResourceManager.GetString("TR_Coefficienta", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Coefficientb() As String
            Get
                Return ResourceManager.GetString("TR_Coefficientb", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_CoefficientBearingCapacity() As String
            Get
                Return ResourceManager.GetString("TR_CoefficientBearingCapacity", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Coefficiente() As String
            Get
                Return ResourceManager.GetString("TR_Coefficiente", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Coefficientf() As String
            Get
                Return ResourceManager.GetString("TR_Coefficientf", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_CoefficientLateralStress() As String
            Get
                Return ResourceManager.GetString("TR_CoefficientLateralStress", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_CoefficientOfEarthPressureAtRestK0() As String
            Get
                Return ResourceManager.GetString("TR_CoefficientOfEarthPressureAtRestK0", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Cohension() As String
            Get
                Return ResourceManager.GetString("TR_Cohension", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_CohensionlessSoilStrengthParameters() As String
            Get
                Return ResourceManager.GetString("TR_CohensionlessSoilStrengthParameters", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_CohensiveSoilStrengthParameters() As String
            Get
                Return ResourceManager.GetString("TR_CohensiveSoilStrengthParameters", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Cohesion() As String
            Get
                Return ResourceManager.GetString("TR_Cohesion", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Cohesionch() As String
            Get
                Return ResourceManager.GetString("TR_Cohesionch", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_CohesioncT() As String
            Get
                Return ResourceManager.GetString("TR_CohesioncT", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Cohesioncv() As String
            Get
                Return ResourceManager.GetString("TR_Cohesioncv", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_CohesionTopc() As String
            Get
                Return ResourceManager.GetString("TR_CohesionTopc", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Collapse() As String
            Get
                Return ResourceManager.GetString("TR_Collapse", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_CollapseAll() As String
            Get
                Return ResourceManager.GetString("TR_CollapseAll", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_CollapseTreeview() As String
            Get
                Return ResourceManager.GetString("TR_CollapseTreeview", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Collection() As String
            Get
                Return ResourceManager.GetString("TR_Collection", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Color() As String
            Get
                Return ResourceManager.GetString("TR_Color", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ColorMode() As String
            Get
                Return ResourceManager.GetString("TR_ColorMode", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ColorPalette() As String
            Get
                Return ResourceManager.GetString("TR_ColorPalette", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ColorPalette16UniqueColors() As String
            Get
                Return ResourceManager.GetString("TR_ColorPalette16UniqueColors", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ColorScheme() As String
            Get
                Return ResourceManager.GetString("TR_ColorScheme", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ColumnBaseInformation() As String
            Get
                Return ResourceManager.GetString("TR_ColumnBaseInformation", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ColumnBottomBoundary() As String
            Get
                Return ResourceManager.GetString("TR_ColumnBottomBoundary", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ColumnGrid() As String
            Get
                Return ResourceManager.GetString("TR_ColumnGrid", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ColumnGridLines() As String
            Get
                Return ResourceManager.GetString("TR_ColumnGridLines", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ColumnInformationLegendTitle() As String
            Get
                Return ResourceManager.GetString("TR_ColumnInformationLegendTitle", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ColumnMapping() As String
            Get
                Return ResourceManager.GetString("TR_ColumnMapping", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ColumnTopBoundary() As String
            Get
                Return ResourceManager.GetString("TR_ColumnTopBoundary", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_CombinedModels() As String
            Get
                Return ResourceManager.GetString("TR_CombinedModels", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_CombineOrReplaceCurrent_param1_Boundary() As String
            Get
                Return ResourceManager.GetString("TR_CombineOrReplaceCurrent{param1}Boundary", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_CombineWithFullySpecifiedSurfaceTypes() As String
            Get
                Return ResourceManager.GetString("TR_CombineWithFullySpecifiedSurfaceTypes", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Compacted() As String
            Get
                Return ResourceManager.GetString("TR_Compacted", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Compaction() As String
            Get
                Return ResourceManager.GetString("TR_Compaction", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_company() As String
            Get
                Return ResourceManager.GetString("TR_company", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_CompanySize() As String
            Get
                Return ResourceManager.GetString("TR_CompanySize", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ComparisonDecimalPrecision() As String
            Get
                Return ResourceManager.GetString("TR_ComparisonDecimalPrecision", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ComponentManager() As String
            Get
                Return ResourceManager.GetString("TR_ComponentManager", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ComponentName() As String
            Get
                Return ResourceManager.GetString("TR_ComponentName", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ComponentPhase() As String
            Get
                Return ResourceManager.GetString("TR_ComponentPhase", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ComponentProperties() As String
            Get
                Return ResourceManager.GetString("TR_ComponentProperties", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_CompressibilityOptions() As String
            Get
                Return ResourceManager.GetString("TR_CompressibilityOptions", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Compression() As String
            Get
                Return ResourceManager.GetString("TR_Compression", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_CompressionData() As String
            Get
                Return ResourceManager.GetString("TR_CompressionData", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_CompressionError() As String
            Get
                Return ResourceManager.GetString("TR_CompressionError", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_CompressiveLayerThickness() As String
            Get
                Return ResourceManager.GetString("TR_CompressiveLayerThickness", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ComputeCriticalSlipDirection() As String
            Get
                Return ResourceManager.GetString("TR_ComputeCriticalSlipDirection", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ComputeParametersfromGSI() As String
            Get
                Return ResourceManager.GetString("TR_ComputeParametersfromGSI", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ComputeParametersfromGSI1() As String
            Get
                Return ResourceManager.GetString("TR_ComputeParametersfromGSI1", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Concentration() As String
            Get
                Return ResourceManager.GetString("TR_Concentration", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ConcentrationDependentDensity() As String
            Get
                Return ResourceManager.GetString("TR_ConcentrationDependentDensity", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ConcentrationEquationBuilder() As String
            Get
                Return ResourceManager.GetString("TR_ConcentrationEquationBuilder", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ConcentrationTunnelFactor() As String
            Get
                Return ResourceManager.GetString("TR_ConcentrationTunnelFactor", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ConcentrationValue() As String
            Get
                Return ResourceManager.GetString("TR_ConcentrationValue", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ConcentrationWellFactor() As String
            Get
                Return ResourceManager.GetString("TR_ConcentrationWellFactor", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ConePenetrometers() As String
            Get
                Return ResourceManager.GetString("TR_ConePenetrometers", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ConfirmDeletionOfTheSelected_param1_() As String
            Get
                Return ResourceManager.GetString("TR_ConfirmDeletionOfTheSelected{param1}", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Connect() As String
            Get
                Return ResourceManager.GetString("TR_Connect", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ConnectionStatus() As String
            Get
                Return ResourceManager.GetString("TR_ConnectionStatus", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ConnectWebToGetModelList() As String
            Get
                Return ResourceManager.GetString("TR_ConnectWebToGetModelList", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ConsiderRebound() As String
            Get
                Return ResourceManager.GetString("TR_ConsiderRebound", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ConsiderreducingthenumberofpointsintheRegionpolygonusing() As String
            Get
                Return ResourceManager.GetString("TR_ConsiderreducingthenumberofpointsintheRegionpolygonusing", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Consolidation() As String
            Get
                Return ResourceManager.GetString("TR_Consolidation", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ConsolidationFormulation() As String
            Get
                Return ResourceManager.GetString("TR_ConsolidationFormulation", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ConsolidationTheoryManual() As String
            Get
                Return ResourceManager.GetString("TR_ConsolidationTheoryManual", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ConsolidationVerificationManual() As String
            Get
                Return ResourceManager.GetString("TR_ConsolidationVerificationManual", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Constant() As String
            Get
                Return ResourceManager.GetString("TR_Constant", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Constanta() As String
            Get
                Return ResourceManager.GetString("TR_Constanta", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ConstantAboveMaximum() As String
            Get
                Return ResourceManager.GetString("TR_ConstantAboveMaximum", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ConstantConductivity() As String
            Get
                Return ResourceManager.GetString("TR_ConstantConductivity", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ConstantDensityAndViscosity_BoussinesqApproximation_() As String
            Get
                Return ResourceManager.GetString("TR_ConstantDensityAndViscosity(BoussinesqApproximation)", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ConstantExpression() As String
            Get
                Return ResourceManager.GetString("TR_ConstantExpression", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ConstantPseudoStaticLoad() As String
            Get
                Return ResourceManager.GetString("TR_ConstantPseudoStaticLoad", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Constants1() As String
            Get
                Return ResourceManager.GetString("TR_Constants1", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ConstantSaturatedVWCRequiredForPEST_param1_() As String
            Get
                Return ResourceManager.GetString("TR_ConstantSaturatedVWCRequiredForPEST{param1}", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ConstantStressField() As String
            Get
                Return ResourceManager.GetString("TR_ConstantStressField", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ConstantsVerification() As String
            Get
                Return ResourceManager.GetString("TR_ConstantsVerification", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Constitutive() As String
            Get
                Return ResourceManager.GetString("TR_Constitutive", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ConstrainProportions() As String
            Get
                Return ResourceManager.GetString("TR_ConstrainProportions", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Constructed() As String
            Get
                Return ResourceManager.GetString("TR_Constructed", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ConstructedatStage() As String
            Get
                Return ResourceManager.GetString("TR_ConstructedatStage", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ContactRenleLorSystemsLtd() As String
            Get
                Return ResourceManager.GetString("TR_ContactRenleLorSystemsLtd", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ContactUs() As String
            Get
                Return ResourceManager.GetString("TR_ContactUs", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ContaminantFront() As String
            Get
                Return ResourceManager.GetString("TR_ContaminantFront", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ContaminantFrontLine() As String
            Get
                Return ResourceManager.GetString("TR_ContaminantFrontLine", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Continue() As String
            Get
                Return ResourceManager.GetString("TR_Continue", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ContinueWithoutSaving() As String
            Get
                Return ResourceManager.GetString("TR_ContinueWithoutSaving", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ContourColorSetting() As String
            Get
                Return ResourceManager.GetString("TR_ContourColorSetting", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Contouring() As String
            Get
                Return ResourceManager.GetString("TR_Contouring", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ContourLegend() As String
            Get
                Return ResourceManager.GetString("TR_ContourLegend", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ContourLevel() As String
            Get
                Return ResourceManager.GetString("TR_ContourLevel", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ContourLevels() As String
            Get
                Return ResourceManager.GetString("TR_ContourLevels", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ContourPlotType() As String
            Get
                Return ResourceManager.GetString("TR_ContourPlotType", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Contours() As String
            Get
                Return ResourceManager.GetString("TR_Contours", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ContourSettings() As String
            Get
                Return ResourceManager.GetString("TR_ContourSettings", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ContourSettingsCanBeResetOnTheStressFieldDialog() As String
            Get
                Return ResourceManager.GetString("TR_ContourSettingsCanBeResetOnTheStressFieldDialog", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ContourStyle() As String
            Get
                Return ResourceManager.GetString("TR_ContourStyle", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ContourType() As String
            Get
                Return ResourceManager.GetString("TR_ContourType", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ContourValue() As String
            Get
                Return ResourceManager.GetString("TR_ContourValue", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ControlParameters() As String
            Get
                Return ResourceManager.GetString("TR_ControlParameters", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ControlParameterSetting() As String
            Get
                Return ResourceManager.GetString("TR_ControlParameterSetting", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ContstantHorizOrSpectralPseudoStaticLoadEnabledHorizontalLoadsWillNotBeAppliedDoYouWantToContinue() As String
            Get
                Return ResourceManager.GetString("TR_ContstantHorizOrSpectralPseudoStaticLoadEnabledHorizontalLoadsWillNotBeAppliedDo" &
                        "YouWantToContinue", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ConvergenceCriterion() As String
            Get
                Return ResourceManager.GetString("TR_ConvergenceCriterion", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ConvergenceTolerance() As String
            Get
                Return ResourceManager.GetString("TR_ConvergenceTolerance", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ConvertTimeValuesOnThisDialogFrom_param1_UnitsTo_param2_Units() As String
            Get
                Return ResourceManager.GetString("TR_ConvertTimeValuesOnThisDialogFrom{param1}UnitsTo{param2}Units", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ConvertToUnit() As String
            Get
                Return ResourceManager.GetString("TR_ConvertToUnit", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Coordinate() As String
            Get
                Return ResourceManager.GetString("TR_Coordinate", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_CoordinateDirection() As String
            Get
                Return ResourceManager.GetString("TR_CoordinateDirection", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_CoordinateMode() As String
            Get
                Return ResourceManager.GetString("TR_CoordinateMode", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Coordinates() As String
            Get
                Return ResourceManager.GetString("TR_Coordinates", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_coordinatesmustbeinincreasingorder() As String
            Get
                Return ResourceManager.GetString("TR_coordinatesmustbeinincreasingorder", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_CoordinateValue() As String
            Get
                Return ResourceManager.GetString("TR_CoordinateValue", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Copy() As String
            Get
                Return ResourceManager.GetString("TR_Copy", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_CopyAndInsertTheSelectedPoint() As String
            Get
                Return ResourceManager.GetString("TR_CopyAndInsertTheSelectedPoint", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_CopyBoundaryConditions() As String
            Get
                Return ResourceManager.GetString("TR_CopyBoundaryConditions", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_CopyFrom() As String
            Get
                Return ResourceManager.GetString("TR_CopyFrom", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_CopyGridFromAnExistingSurface() As String
            Get
                Return ResourceManager.GetString("TR_CopyGridFromAnExistingSurface", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_CopyisosurfacedatatoclipboardtopasteintoPrinotecDesigner() As String
            Get
                Return ResourceManager.GetString("TR_CopyisosurfacedatatoclipboardtopasteintoPrinotecDesigner", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_CopyMesh() As String
            Get
                Return ResourceManager.GetString("TR_CopyMesh", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_CopyMeshWithExtensions() As String
            Get
                Return ResourceManager.GetString("TR_CopyMeshWithExtensions", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_CopyselectedtrialslidingmassapproximateshapetoclipboardcanbepastedintoPrinotecDesigner() As String
            Get
                Return ResourceManager.GetString("TR_CopyselectedtrialslidingmassapproximateshapetoclipboardcanbepastedintoPrinotecDesi" &
                        "gner", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_CopySurfaceGrid() As String
            Get
                Return ResourceManager.GetString("TR_CopySurfaceGrid", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_CopyTheSlidingMassMeshToClipboardDataMayBePastedIntoPrinotecDesignerOrAPrinotecLESurface() As String
            Get
                Return ResourceManager.GetString("TR_CopyTheSlidingMassMeshToClipboardDataMayBePastedIntoPrinotecDesignerOrAPrinotecLESurf" &
                        "ace", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_CopyTo() As String
            Get
                Return ResourceManager.GetString("TR_CopyTo", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_CopyToClipboard() As String
            Get
                Return ResourceManager.GetString("TR_CopyToClipboard", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_CopyToCurrentView() As String
            Get
                Return ResourceManager.GetString("TR_CopyToCurrentView", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_CorpsOfEngineersOne() As String
            Get
                Return ResourceManager.GetString("TR_CorpsOfEngineersOne", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_CorpsOfEngineersTwo() As String
            Get
                Return ResourceManager.GetString("TR_CorpsOfEngineersTwo", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_CorrectionOption() As String
            Get
                Return ResourceManager.GetString("TR_CorrectionOption", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_CorrelationCoefficient() As String
            Get
                Return ResourceManager.GetString("TR_CorrelationCoefficient", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_CoteKonrad() As String
            Get
                Return ResourceManager.GetString("TR_CoteKonrad", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_CoteKonradThermalConductivity() As String
            Get
                Return ResourceManager.GetString("TR_CoteKonradThermalConductivity", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_country() As String
            Get
                Return ResourceManager.GetString("TR_country", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_CouplingWithSVFluxRequiredInOrderToOutputVariable__param1___param2_() As String
            Get
                Return ResourceManager.GetString("TR_CouplingWithSVFluxRequiredInOrderToOutputVariable'{param1}'{param2}", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_CreaseLine() As String
            Get
                Return ResourceManager.GetString("TR_CreaseLine", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_CreaseLineManager() As String
            Get
                Return ResourceManager.GetString("TR_CreaseLineManager", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_CreaseLineProperties() As String
            Get
                Return ResourceManager.GetString("TR_CreaseLineProperties", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_CreaseLines() As String
            Get
                Return ResourceManager.GetString("TR_CreaseLines", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_CreaseLinesHaveBeenRemoved() As String
            Get
                Return ResourceManager.GetString("TR_CreaseLinesHaveBeenRemoved", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_CreateNewRegion() As String
            Get
                Return ResourceManager.GetString("TR_CreateNewRegion", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_CreateNewUser() As String
            Get
                Return ResourceManager.GetString("TR_CreateNewUser", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_CreatesABeddingGuideFromAMeshCopiedToTheClipboardFromPrinotecDesignerButtonIsActivatedWhenAValidMesh_es_IsLoadedToTheWindowsClipboard() As String
            Get
                Return ResourceManager.GetString("TR_CreatesABeddingGuideFromAMeshCopiedToTheClipboardFromPrinotecDesignerButtonIsActivat" &
                        "edWhenAValidMesh(es)IsLoadedToTheWindowsClipboard", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_CreatesAMVMFromAMeshCopiedToTheClipboardFromPrinotecDesignerButtonIsActivatedWhenAValidMesh_es_IsLoadedToTheWindowsClipboard() As String
            Get
                Return ResourceManager.GetString("TR_CreatesAMVMFromAMeshCopiedToTheClipboardFromPrinotecDesignerButtonIsActivatedWhenAVa" &
                        "lidMesh(es)IsLoadedToTheWindowsClipboard", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_CreatesaMVMfromameshcopiedtotheclipboardfromSVDESIGNER_Buttonisacti() As String
            Get
                Return ResourceManager.GetString("TR_CreatesaMVMfromameshcopiedtotheclipboardfromSVDESIGNER.Buttonisacti", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_CreateSeparateGraphsWithShorterTimeRanges() As String
            Get
                Return ResourceManager.GetString("TR_CreateSeparateGraphsWithShorterTimeRanges", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_CreateThermosyphonClimate() As String
            Get
                Return ResourceManager.GetString("TR_CreateThermosyphonClimate", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_CreateUser() As String
            Get
                Return ResourceManager.GetString("TR_CreateUser", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_CreationDate() As String
            Get
                Return ResourceManager.GetString("TR_CreationDate", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Criterion() As String
            Get
                Return ResourceManager.GetString("TR_Criterion", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_CriticalSlidingMassToFile() As String
            Get
                Return ResourceManager.GetString("TR_CriticalSlidingMassToFile", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_CriticalSlipDirection() As String
            Get
                Return ResourceManager.GetString("TR_CriticalSlipDirection", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_CriticalSlipSurface() As String
            Get
                Return ResourceManager.GetString("TR_CriticalSlipSurface", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_CriticalTimeData() As String
            Get
                Return ResourceManager.GetString("TR_CriticalTimeData", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_CriticalTimeInRange() As String
            Get
                Return ResourceManager.GetString("TR_CriticalTimeInRange", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_CriticalTimesteps() As String
            Get
                Return ResourceManager.GetString("TR_CriticalTimesteps", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_CriticalTimeTolerance() As String
            Get
                Return ResourceManager.GetString("TR_CriticalTimeTolerance", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_CropAgainstGroundSurface() As String
            Get
                Return ResourceManager.GetString("TR_CropAgainstGroundSurface", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_CropSurface() As String
            Get
                Return ResourceManager.GetString("TR_CropSurface", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Crosses() As String
            Get
                Return ResourceManager.GetString("TR_Crosses", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_CrossHairs() As String
            Get
                Return ResourceManager.GetString("TR_CrossHairs", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Crosssection() As String
            Get
                Return ResourceManager.GetString("TR_Crosssection", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_CrossSectionPile() As String
            Get
                Return ResourceManager.GetString("TR_CrossSectionPile", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_CrossX() As String
            Get
                Return ResourceManager.GetString("TR_CrossX", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_CubeFilled() As String
            Get
                Return ResourceManager.GetString("TR_CubeFilled", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_CubeOutline() As String
            Get
                Return ResourceManager.GetString("TR_CubeOutline", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Cumulative() As String
            Get
                Return ResourceManager.GetString("TR_Cumulative", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_CumulativeAirSink() As String
            Get
                Return ResourceManager.GetString("TR_CumulativeAirSink", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_CumulativeValue() As String
            Get
                Return ResourceManager.GetString("TR_CumulativeValue", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_CumulativeVariable() As String
            Get
                Return ResourceManager.GetString("TR_CumulativeVariable", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_CurrentColorPaletteIs() As String
            Get
                Return ResourceManager.GetString("TR_CurrentColorPaletteIs", resourceCulture)
            End Get
        End Property

    End Class
End Namespace
