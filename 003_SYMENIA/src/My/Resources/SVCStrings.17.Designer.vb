Option Strict On
Option Explicit On


Namespace My.Resources
    
    '''<summary>
    '''  A strongly-typed resource class, for looking up localized strings, etc.
    '''</summary>
    Partial Friend Class SVCStrings

        Friend Shared ReadOnly Property TR_EnableArtwork() As String
            Get
                Return ResourceManager.GetString("TR_EnableArtwork", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_EnableBlockModel() As String
            Get
                Return ResourceManager.GetString("TR_EnableBlockModel", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Enabled() As String
            Get
                Return ResourceManager.GetString("TR_Enabled", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_EnableIterationControls() As String
            Get
                Return ResourceManager.GetString("TR_EnableIterationControls", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_EnableLegends() As String
            Get
                Return ResourceManager.GetString("TR_EnableLegends", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_EnableMeshRefinement() As String
            Get
                Return ResourceManager.GetString("TR_EnableMeshRefinement", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_EnableReducedDegreeOfFreedom() As String
            Get
                Return ResourceManager.GetString("TR_EnableReducedDegreeOfFreedom", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_enablerotate() As String
            Get
                Return ResourceManager.GetString("TR_enablerotate", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_EnableSeismicAnalysis() As String
            Get
                Return ResourceManager.GetString("TR_EnableSeismicAnalysis", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_EnableSlipSurfaceShapeOptimizationNonellipsoidalShapes() As String
            Get
                Return ResourceManager.GetString("TR_EnableSlipSurfaceShapeOptimizationNonellipsoidalShapes", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_EnableSync() As String
            Get
                Return ResourceManager.GetString("TR_EnableSync", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_EnableSyncBeta() As String
            Get
                Return ResourceManager.GetString("TR_EnableSyncBeta", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_enabletranslate() As String
            Get
                Return ResourceManager.GetString("TR_enabletranslate", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_EnableUpwinding() As String
            Get
                Return ResourceManager.GetString("TR_EnableUpwinding", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_EncryptDecrypt() As String
            Get
                Return ResourceManager.GetString("TR_EncryptDecrypt", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_End() As String
            Get
                Return ResourceManager.GetString("TR_End", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_EndAngle() As String
            Get
                Return ResourceManager.GetString("TR_EndAngle", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_EndPoint() As String
            Get
                Return ResourceManager.GetString("TR_EndPoint", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_EndPointOfLine() As String
            Get
                Return ResourceManager.GetString("TR_EndPointOfLine", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_EndPointOfPattern() As String
            Get
                Return ResourceManager.GetString("TR_EndPointOfPattern", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_EndPointOfSlopeDirectionLine() As String
            Get
                Return ResourceManager.GetString("TR_EndPointOfSlopeDirectionLine", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_EndPointX() As String
            Get
                Return ResourceManager.GetString("TR_EndPointX", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_EndPointY() As String
            Get
                Return ResourceManager.GetString("TR_EndPointY", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_EndStage() As String
            Get
                Return ResourceManager.GetString("TR_EndStage", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_EndTime() As String
            Get
                Return ResourceManager.GetString("TR_EndTime", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_EndValue() As String
            Get
                Return ResourceManager.GetString("TR_EndValue", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_EndX() As String
            Get
                Return ResourceManager.GetString("TR_EndX", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_EndY() As String
            Get
                Return ResourceManager.GetString("TR_EndY", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_EnteraBoundaryName() As String
            Get
                Return ResourceManager.GetString("TR_EnteraBoundaryName", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_EnterAConstantOrAnEquationForTheInitialHead() As String
            Get
                Return ResourceManager.GetString("TR_EnterAConstantOrAnEquationForTheInitialHead", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_EnterAMaximumSuctionValue() As String
            Get
                Return ResourceManager.GetString("TR_EnterAMaximumSuctionValue", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_EnterAProjectName() As String
            Get
                Return ResourceManager.GetString("TR_EnterAProjectName", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_EnterAValueForTheNewAspectRatio() As String
            Get
                Return ResourceManager.GetString("TR_EnterAValueForTheNewAspectRatio", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_EnterAValueForTheNewNormalStress() As String
            Get
                Return ResourceManager.GetString("TR_EnterAValueForTheNewNormalStress", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_EnterExtrusionPointCoordinates() As String
            Get
                Return ResourceManager.GetString("TR_EnterExtrusionPointCoordinates", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_EnterthedatethatcorrespondstoTime0forthemodel() As String
            Get
                Return ResourceManager.GetString("TR_EnterthedatethatcorrespondstoTime0forthemodel", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_EnterValueFor() As String
            Get
                Return ResourceManager.GetString("TR_EnterValueFor", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_EntireObject() As String
            Get
                Return ResourceManager.GetString("TR_EntireObject", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_EntireRange() As String
            Get
                Return ResourceManager.GetString("TR_EntireRange", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Entitlements_Required() As String
            Get
                Return ResourceManager.GetString("TR_Entitlements Required", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_EntitlementsRequired() As String
            Get
                Return ResourceManager.GetString("TR_EntitlementsRequired", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_EPSGCode() As String
            Get
                Return ResourceManager.GetString("TR_EPSGCode", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_EqualsPotentialEvaporation() As String
            Get
                Return ResourceManager.GetString("TR_EqualsPotentialEvaporation", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Equation() As String
            Get
                Return ResourceManager.GetString("TR_Equation", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_EquationPlotSurface() As String
            Get
                Return ResourceManager.GetString("TR_EquationPlotSurface", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_EquationType() As String
            Get
                Return ResourceManager.GetString("TR_EquationType", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_EquilateralDownTriangleFilled() As String
            Get
                Return ResourceManager.GetString("TR_EquilateralDownTriangleFilled", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_EquilateralDownTriangleOutline() As String
            Get
                Return ResourceManager.GetString("TR_EquilateralDownTriangleOutline", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_EquilateralLeftTriangleFilled() As String
            Get
                Return ResourceManager.GetString("TR_EquilateralLeftTriangleFilled", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_EquilateralLeftTriangleOutline() As String
            Get
                Return ResourceManager.GetString("TR_EquilateralLeftTriangleOutline", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_EquilateralRightTriangleFilled() As String
            Get
                Return ResourceManager.GetString("TR_EquilateralRightTriangleFilled", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_EquilateralRightTriangleOutline() As String
            Get
                Return ResourceManager.GetString("TR_EquilateralRightTriangleOutline", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_EquilateralUpTriangleFilled() As String
            Get
                Return ResourceManager.GetString("TR_EquilateralUpTriangleFilled", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_EquilateralUpTriangleOutline() As String
            Get
                Return ResourceManager.GetString("TR_EquilateralUpTriangleOutline", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Error() As String
            Get
                Return ResourceManager.GetString("TR_Error", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Error_param1_SelectionRequired() As String
            Get
                Return ResourceManager.GetString("TR_Error{param1}SelectionRequired", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Error_param1_ValueMustBeNonNegative() As String
            Get
                Return ResourceManager.GetString("TR_Error{param1}ValueMustBeNonNegative", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Error_param1_ValueMustBePositive() As String
            Get
                Return ResourceManager.GetString("TR_Error{param1}ValueMustBePositive", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ErrorComputingChangeInSlope() As String
            Get
                Return ResourceManager.GetString("TR_ErrorComputingChangeInSlope", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ErrorComputingLine2Slope() As String
            Get
                Return ResourceManager.GetString("TR_ErrorComputingLine2Slope", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ErrorComputingSlope() As String
            Get
                Return ResourceManager.GetString("TR_ErrorComputingSlope", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ErrorCopyingComponent() As String
            Get
                Return ResourceManager.GetString("TR_ErrorCopyingComponent", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ErrorCopyingMaterial() As String
            Get
                Return ResourceManager.GetString("TR_ErrorCopyingMaterial", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ErrorEnterANumericValue() As String
            Get
                Return ResourceManager.GetString("TR_ErrorEnterANumericValue", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ErrorEnterANumericValueFor_param1_() As String
            Get
                Return ResourceManager.GetString("TR_ErrorEnterANumericValueFor{param1}", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ErrorEnterThreeValidValues() As String
            Get
                Return ResourceManager.GetString("TR_ErrorEnterThreeValidValues", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ErrorEntryFormatInvalid() As String
            Get
                Return ResourceManager.GetString("TR_ErrorEntryFormatInvalid", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ErrorEntryFormatInvalid_param1_() As String
            Get
                Return ResourceManager.GetString("TR_ErrorEntryFormatInvalid{param1}", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ErrorEntryRequired() As String
            Get
                Return ResourceManager.GetString("TR_ErrorEntryRequired", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ErrorEntryRequiredFor_param1_() As String
            Get
                Return ResourceManager.GetString("TR_ErrorEntryRequiredFor{param1}", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ErrorEntryRequiredFor_param1_ForMaterial_param2_() As String
            Get
                Return ResourceManager.GetString("TR_ErrorEntryRequiredFor{param1}ForMaterial{param2}", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ErrorFileNotExist() As String
            Get
                Return ResourceManager.GetString("TR_ErrorFileNotExist", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ErrorInCopyingReselectInTheListAndRetryTheCopy() As String
            Get
                Return ResourceManager.GetString("TR_ErrorInCopyingReselectInTheListAndRetryTheCopy", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ErrorInDeletingReselectInTheListAndRetryTheDelete() As String
            Get
                Return ResourceManager.GetString("TR_ErrorInDeletingReselectInTheListAndRetryTheDelete", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ErrorInInput() As String
            Get
                Return ResourceManager.GetString("TR_ErrorInInput", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ErrorInRenderingDXFgeometry() As String
            Get
                Return ResourceManager.GetString("TR_ErrorInRenderingDXFgeometry", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ErrorInSelectingIntbaseValuesFromDatabase() As String
            Get
                Return ResourceManager.GetString("TR_ErrorInSelectingIntbaseValuesFromDatabase", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ErrorInSelectingValuesFromTableInFunction_param1_() As String
            Get
                Return ResourceManager.GetString("TR_ErrorInSelectingValuesFromTableInFunction{param1}", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ErrorInWritingHeadVsXTableFile() As String
            Get
                Return ResourceManager.GetString("TR_ErrorInWritingHeadVsXTableFile", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ErrorMissingProbabilisticParameterForMaterial_param1_() As String
            Get
                Return ResourceManager.GetString("TR_ErrorMissingProbabilisticParameterForMaterial{param1}", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ErrorMultipleSelectionRequired() As String
            Get
                Return ResourceManager.GetString("TR_ErrorMultipleSelectionRequired", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ErrorOpeningClimateDataSummaryDialog() As String
            Get
                Return ResourceManager.GetString("TR_ErrorOpeningClimateDataSummaryDialog", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Errors() As String
            Get
                Return ResourceManager.GetString("TR_Errors", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ErrorSelectionRequired() As String
            Get
                Return ResourceManager.GetString("TR_ErrorSelectionRequired", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ErrorSelectOneItem() As String
            Get
                Return ResourceManager.GetString("TR_ErrorSelectOneItem", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ErrorTheValueIsTooLarge() As String
            Get
                Return ResourceManager.GetString("TR_ErrorTheValueIsTooLarge", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ErrorTheValueMustBeInTheRange_param1_To_param2_() As String
            Get
                Return ResourceManager.GetString("TR_ErrorTheValueMustBeInTheRange{param1}To{param2}", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ErrorValueMustBeAnInteger() As String
            Get
                Return ResourceManager.GetString("TR_ErrorValueMustBeAnInteger", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ErrorValueMustBeGreaterThan_param1_() As String
            Get
                Return ResourceManager.GetString("TR_ErrorValueMustBeGreaterThan{param1}", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ErrorValueMustBeGreaterThanOrEqualTo_param1_() As String
            Get
                Return ResourceManager.GetString("TR_ErrorValueMustBeGreaterThanOrEqualTo{param1}", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ErrorValueMustBeGreaterThanZero() As String
            Get
                Return ResourceManager.GetString("TR_ErrorValueMustBeGreaterThanZero", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ErrorValueMustBeLessThan_param1_() As String
            Get
                Return ResourceManager.GetString("TR_ErrorValueMustBeLessThan{param1}", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ErrorValueMustBeLessThanOrEqualTo_param1_() As String
            Get
                Return ResourceManager.GetString("TR_ErrorValueMustBeLessThanOrEqualTo{param1}", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ErrorValueMustBeNegative() As String
            Get
                Return ResourceManager.GetString("TR_ErrorValueMustBeNegative", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ErrorValueMustBeNonNegative() As String
            Get
                Return ResourceManager.GetString("TR_ErrorValueMustBeNonNegative", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ErrorValueMustBePositive() As String
            Get
                Return ResourceManager.GetString("TR_ErrorValueMustBePositive", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ErrorWithInitialStress() As String
            Get
                Return ResourceManager.GetString("TR_ErrorWithInitialStress", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ErrorWithTheinitialConditionsData() As String
            Get
                Return ResourceManager.GetString("TR_ErrorWithTheinitialConditionsData", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_EstimateAndCompare() As String
            Get
                Return ResourceManager.GetString("TR_EstimateAndCompare", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Estimated() As String
            Get
                Return ResourceManager.GetString("TR_Estimated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_EstimatedByHydraulicConduct() As String
            Get
                Return ResourceManager.GetString("TR_EstimatedByHydraulicConduct", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_EstimationMethod() As String
            Get
                Return ResourceManager.GetString("TR_EstimationMethod", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Evaporation() As String
            Get
                Return ResourceManager.GetString("TR_Evaporation", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_EvaporatorLength() As String
            Get
                Return ResourceManager.GetString("TR_EvaporatorLength", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_EvapotranspirationCannotBeAppliedToA3DSegmentBoundary() As String
            Get
                Return ResourceManager.GetString("TR_EvapotranspirationCannotBeAppliedToA3DSegmentBoundary", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ExampleModel() As String
            Get
                Return ResourceManager.GetString("TR_ExampleModel", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ExamplesManual() As String
            Get
                Return ResourceManager.GetString("TR_ExamplesManual", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Excavated() As String
            Get
                Return ResourceManager.GetString("TR_Excavated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ExcavatedatStage() As String
            Get
                Return ResourceManager.GetString("TR_ExcavatedatStage", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ExcavatedatStage1isnotpossible() As String
            Get
                Return ResourceManager.GetString("TR_ExcavatedatStage1isnotpossible", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ExcelNeedsQuickRepair() As String
            Get
                Return ResourceManager.GetString("TR_ExcelNeedsQuickRepair", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Exception() As String
            Get
                Return ResourceManager.GetString("TR_Exception", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ExceptionInOpeningTheDirectoryOfTheCurrentModel() As String
            Get
                Return ResourceManager.GetString("TR_ExceptionInOpeningTheDirectoryOfTheCurrentModel", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Execute() As String
            Get
                Return ResourceManager.GetString("TR_Execute", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ExecuteSVFLUXSVSOLIDOnEVNERA() As String
            Get
                Return ResourceManager.GetString("TR_ExecuteSVFLUXSVSOLIDOnEVNERA", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Existing() As String
            Get
                Return ResourceManager.GetString("TR_Existing", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ExistingRegion() As String
            Get
                Return ResourceManager.GetString("TR_ExistingRegion", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Existingregionandsurfacesettingswillbepreserved() As String
            Get
                Return ResourceManager.GetString("TR_Existingregionandsurfacesettingswillbepreserved", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Existingregionandsurfacesettingswillbereentered() As String
            Get
                Return ResourceManager.GetString("TR_Existingregionandsurfacesettingswillbereentered", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Exit() As String
            Get
                Return ResourceManager.GetString("TR_Exit", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Expand() As String
            Get
                Return ResourceManager.GetString("TR_Expand", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ExpandAll() As String
            Get
                Return ResourceManager.GetString("TR_ExpandAll", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ExpandGraph() As String
            Get
                Return ResourceManager.GetString("TR_ExpandGraph", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ExpandTreeview() As String
            Get
                Return ResourceManager.GetString("TR_ExpandTreeview", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ExpertMode() As String
            Get
                Return ResourceManager.GetString("TR_ExpertMode", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Export() As String
            Get
                Return ResourceManager.GetString("TR_Export", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ExportAllSliceData() As String
            Get
                Return ResourceManager.GetString("TR_ExportAllSliceData", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ExportCriticalSlidingMass() As String
            Get
                Return ResourceManager.GetString("TR_ExportCriticalSlidingMass", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ExportCriticalSlipToNew() As String
            Get
                Return ResourceManager.GetString("TR_ExportCriticalSlipToNew", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ExportCurrectSliceData() As String
            Get
                Return ResourceManager.GetString("TR_ExportCurrectSliceData", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ExportData() As String
            Get
                Return ResourceManager.GetString("TR_ExportData", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ExportDiagram() As String
            Get
                Return ResourceManager.GetString("TR_ExportDiagram", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ExportFormat() As String
            Get
                Return ResourceManager.GetString("TR_ExportFormat", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ExportGeometry() As String
            Get
                Return ResourceManager.GetString("TR_ExportGeometry", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Exporting() As String
            Get
                Return ResourceManager.GetString("TR_Exporting", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ExportMaterial() As String
            Get
                Return ResourceManager.GetString("TR_ExportMaterial", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ExportOptions() As String
            Get
                Return ResourceManager.GetString("TR_ExportOptions", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ExportPolygonData() As String
            Get
                Return ResourceManager.GetString("TR_ExportPolygonData", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ExportRawData() As String
            Get
                Return ResourceManager.GetString("TR_ExportRawData", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ExportSelectedSlipToNew() As String
            Get
                Return ResourceManager.GetString("TR_ExportSelectedSlipToNew", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ExportSSRContour() As String
            Get
                Return ResourceManager.GetString("TR_ExportSSRContour", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ExportSSRIsoSurface() As String
            Get
                Return ResourceManager.GetString("TR_ExportSSRIsoSurface", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ExportToDATWithCustomVariables() As String
            Get
                Return ResourceManager.GetString("TR_ExportToDATWithCustomVariables", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ExportToDxf() As String
            Get
                Return ResourceManager.GetString("TR_ExportToDxf", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Expression() As String
            Get
                Return ResourceManager.GetString("TR_Expression", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ExpressionBuilder() As String
            Get
                Return ResourceManager.GetString("TR_ExpressionBuilder", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ExtendVerticallyToTopAndBottomSurfaces() As String
            Get
                Return ResourceManager.GetString("TR_ExtendVerticallyToTopAndBottomSurfaces", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ExternalDistributedLoads_AppliedOnTheTopGroundSurface_() As String
            Get
                Return ResourceManager.GetString("TR_ExternalDistributedLoads(AppliedOnTheTopGroundSurface)", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ExternalReferences() As String
            Get
                Return ResourceManager.GetString("TR_ExternalReferences", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ExternalStorage() As String
            Get
                Return ResourceManager.GetString("TR_ExternalStorage", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ExtraDataReport() As String
            Get
                Return ResourceManager.GetString("TR_ExtraDataReport", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Extrude() As String
            Get
                Return ResourceManager.GetString("TR_Extrude", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ExtrusionRequiresSelectionOfAtLeastTwoRegionPolygonPoints() As String
            Get
                Return ResourceManager.GetString("TR_ExtrusionRequiresSelectionOfAtLeastTwoRegionPolygonPoints", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Factor() As String
            Get
                Return ResourceManager.GetString("TR_Factor", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_FactorDetermingCriticalDepth() As String
            Get
                Return ResourceManager.GetString("TR_FactorDetermingCriticalDepth", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_FactorofSafety() As String
            Get
                Return ResourceManager.GetString("TR_FactorofSafety", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Failed() As String
            Get
                Return ResourceManager.GetString("TR_Failed", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_FailToSaveDataSummaryDueTo_param1_() As String
            Get
                Return ResourceManager.GetString("TR_FailToSaveDataSummaryDueTo{param1}", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_fax() As String
            Get
                Return ResourceManager.GetString("TR_fax", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Features() As String
            Get
                Return ResourceManager.GetString("TR_Features", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_FEHMControlFile() As String
            Get
                Return ResourceManager.GetString("TR_FEHMControlFile", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_FEHMICWarning() As String
            Get
                Return ResourceManager.GetString("TR_FEHMICWarning", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_FEHMIOFileOptions() As String
            Get
                Return ResourceManager.GetString("TR_FEHMIOFileOptions", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_FEHMIterationControls() As String
            Get
                Return ResourceManager.GetString("TR_FEHMIterationControls", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_FehmIterations() As String
            Get
                Return ResourceManager.GetString("TR_FehmIterations", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_FEHMOptions() As String
            Get
                Return ResourceManager.GetString("TR_FEHMOptions", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_FEHMProgramControls() As String
            Get
                Return ResourceManager.GetString("TR_FEHMProgramControls", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_FEHMRequiresTimeSettings() As String
            Get
                Return ResourceManager.GetString("TR_FEHMRequiresTimeSettings", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_FEHMSolverPathnotset() As String
            Get
                Return ResourceManager.GetString("TR_FEHMSolverPathnotset", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_FEMOptions() As String
            Get
                Return ResourceManager.GetString("TR_FEMOptions", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_FEMVerificationReference() As String
            Get
                Return ResourceManager.GetString("TR_FEMVerificationReference", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_FigureTitle() As String
            Get
                Return ResourceManager.GetString("TR_FigureTitle", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_File() As String
            Get
                Return ResourceManager.GetString("TR_File", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_File1_param1_Verification_ModelListTxtDoesNotExist() As String
            Get
                Return ResourceManager.GetString("TR_File1{param1}Verification_ModelListTxtDoesNotExist", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_filectrl() As String
            Get
                Return ResourceManager.GetString("TR_filectrl", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Filedoesnotexist() As String
            Get
                Return ResourceManager.GetString("TR_Filedoesnotexist", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_FiledoesnotexistFileIOError() As String
            Get
                Return ResourceManager.GetString("TR_FiledoesnotexistFileIOError", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_FileDoesNotHaveExtension() As String
            Get
                Return ResourceManager.GetString("TR_FileDoesNotHaveExtension", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_FileExecutionMessage() As String
            Get
                Return ResourceManager.GetString("TR_FileExecutionMessage", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_FileFormat() As String
            Get
                Return ResourceManager.GetString("TR_FileFormat", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_FileIOError() As String
            Get
                Return ResourceManager.GetString("TR_FileIOError", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_FileName() As String
            Get
                Return ResourceManager.GetString("TR_FileName", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_FilePathOfTheCurrentModel() As String
            Get
                Return ResourceManager.GetString("TR_FilePathOfTheCurrentModel", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Fill() As String
            Get
                Return ResourceManager.GetString("TR_Fill", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_FillandWireframe() As String
            Get
                Return ResourceManager.GetString("TR_FillandWireframe", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_FillColor() As String
            Get
                Return ResourceManager.GetString("TR_FillColor", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_FillingCurve() As String
            Get
                Return ResourceManager.GetString("TR_FillingCurve", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_FillOpacity() As String
            Get
                Return ResourceManager.GetString("TR_FillOpacity", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_FillStyle() As String
            Get
                Return ResourceManager.GetString("TR_FillStyle", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_FilterData() As String
            Get
                Return ResourceManager.GetString("TR_FilterData", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_FinalConditions() As String
            Get
                Return ResourceManager.GetString("TR_FinalConditions", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_FinalObservedHead() As String
            Get
                Return ResourceManager.GetString("TR_FinalObservedHead", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_FinalWaterTable() As String
            Get
                Return ResourceManager.GetString("TR_FinalWaterTable", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Find() As String
            Get
                Return ResourceManager.GetString("TR_Find", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_FindModel() As String
            Get
                Return ResourceManager.GetString("TR_FindModel", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Finebitumencontentfb() As String
            Get
                Return ResourceManager.GetString("TR_Finebitumencontentfb", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_FineContentf() As String
            Get
                Return ResourceManager.GetString("TR_FineContentf", resourceCulture)
            End Get
        End Property

    End Class
End Namespace
