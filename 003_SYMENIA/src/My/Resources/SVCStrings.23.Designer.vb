Namespace My.Resources

    Partial Friend Class SVCStrings

        Friend Shared ReadOnly Property TR_NotUsed() As String
            Get
                Return ResourceManager.GetString("TR_NotUsed", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_NoUpdatesRequired() As String
            Get
                Return ResourceManager.GetString("TR_NoUpdatesRequired", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_nProbGT2_Groundwater_() As String
            Get
                Return ResourceManager.GetString("TR_nProbGT2(Groundwater)", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_NumberAbbreviated() As String
            Get
                Return ResourceManager.GetString("TR_NumberAbbreviated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_NumberOfBins() As String
            Get
                Return ResourceManager.GetString("TR_NumberOfBins", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_NumberOfBolts() As String
            Get
                Return ResourceManager.GetString("TR_NumberOfBolts", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_NumberOfIncrements() As String
            Get
                Return ResourceManager.GetString("TR_NumberOfIncrements", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_NumberOfInterpolations() As String
            Get
                Return ResourceManager.GetString("TR_NumberOfInterpolations", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_NumberOfNodes() As String
            Get
                Return ResourceManager.GetString("TR_NumberOfNodes", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_NumberOfOrthogonalizations() As String
            Get
                Return ResourceManager.GetString("TR_NumberOfOrthogonalizations", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_NumberOfSegments() As String
            Get
                Return ResourceManager.GetString("TR_NumberOfSegments", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_NumberOfSlices() As String
            Get
                Return ResourceManager.GetString("TR_NumberOfSlices", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_NumberOfSORIterations() As String
            Get
                Return ResourceManager.GetString("TR_NumberOfSORIterations", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_NumberOfStages() As String
            Get
                Return ResourceManager.GetString("TR_NumberOfStages", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_NumberOfSupportLevels() As String
            Get
                Return ResourceManager.GetString("TR_NumberOfSupportLevels", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_NumberOfTriangles() As String
            Get
                Return ResourceManager.GetString("TR_NumberOfTriangles", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_NumberOfVariablesM() As String
            Get
                Return ResourceManager.GetString("TR_NumberOfVariablesM", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_NumberofXColumns() As String
            Get
                Return ResourceManager.GetString("TR_NumberofXColumns", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_NumberofYColumns() As String
            Get
                Return ResourceManager.GetString("TR_NumberofYColumns", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_NumOfMaterials() As String
            Get
                Return ResourceManager.GetString("TR_NumOfMaterials", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Object() As String
            Get
                Return ResourceManager.GetString("TR_Object", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ObjectCells() As String
            Get
                Return ResourceManager.GetString("TR_ObjectCells", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ObjectSnap() As String
            Get
                Return ResourceManager.GetString("TR_ObjectSnap", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ObjectVisibility() As String
            Get
                Return ResourceManager.GetString("TR_ObjectVisibility", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ObservedAnswer() As String
            Get
                Return ResourceManager.GetString("TR_ObservedAnswer", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ObservedHead() As String
            Get
                Return ResourceManager.GetString("TR_ObservedHead", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ObservedValues() As String
            Get
                Return ResourceManager.GetString("TR_ObservedValues", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ObtainDataFromCloud() As String
            Get
                Return ResourceManager.GetString("TR_ObtainDataFromCloud", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_OctahedronFilled() As String
            Get
                Return ResourceManager.GetString("TR_OctahedronFilled", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_OctahedronOutline() As String
            Get
                Return ResourceManager.GetString("TR_OctahedronOutline", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_OedometerCompression() As String
            Get
                Return ResourceManager.GetString("TR_OedometerCompression", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_OedometricModulus() As String
            Get
                Return ResourceManager.GetString("TR_OedometricModulus", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_of() As String
            Get
                Return ResourceManager.GetString("TR_of", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_OffsetArrowIn() As String
            Get
                Return ResourceManager.GetString("TR_OffsetArrowIn", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_OffsetArrowOut() As String
            Get
                Return ResourceManager.GetString("TR_OffsetArrowOut", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_OffsetCircleWithLine() As String
            Get
                Return ResourceManager.GetString("TR_OffsetCircleWithLine", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_OffsetRDirection() As String
            Get
                Return ResourceManager.GetString("TR_OffsetRDirection", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_OffsetTriangleWithLine() As String
            Get
                Return ResourceManager.GetString("TR_OffsetTriangleWithLine", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_OffsetZDirection() As String
            Get
                Return ResourceManager.GetString("TR_OffsetZDirection", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_OK() As String
            Get
                Return ResourceManager.GetString("TR_OK", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_OneClickPerPointDoubleClickToComplete() As String
            Get
                Return ResourceManager.GetString("TR_OneClickPerPointDoubleClickToComplete", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_OneofTheseWaterVariablesMustBePresentintheDATFile() As String
            Get
                Return ResourceManager.GetString("TR_OneofTheseWaterVariablesMustBePresentintheDATFile", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_OneormorecopiedwatersensorshavedatainunitsthatdontmatchthecurrentmodelWouldyouliketoautomaticallyconvertthem() As String
            Get
                Return ResourceManager.GetString("TR_OneormorecopiedwatersensorshavedatainunitsthatdontmatchthecurrentmodelWouldyouliketoautomaticallyconvertthem", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_OneOrMoreSupportsHaveALengthThatIsLessThanTheMeshSpacingThisMayResultInTheSupport_s_BeingExcludedFromTheAnalysis() As String
            Get
                Return ResourceManager.GetString("TR_OneOrMoreSupportsHaveALengthThatIsLessThanTheMeshSpacingThisMayResultInTheSupport(s)Be" &
                        "ingExcludedFromTheAnalysis", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_OneWaySensitivityGraph() As String
            Get
                Return ResourceManager.GetString("TR_OneWaySensitivityGraph", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_OneWaySensitivityRunList() As String
            Get
                Return ResourceManager.GetString("TR_OneWaySensitivityRunList", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Only1BedrockRegionIsAllowed() As String
            Get
                Return ResourceManager.GetString("TR_Only1BedrockRegionIsAllowed", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Only1ClimateDatasetCanBeAppliedNoteThatItCanBeAppliedToMulitpleBoundaries() As String
            Get
                Return ResourceManager.GetString("TR_Only1ClimateDatasetCanBeAppliedNoteThatItCanBeAppliedToMulitpleBoundaries", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Only1StageIsUsedForAShearStrengthReductionAnalysisReduceStagesto1() As String
            Get
                Return ResourceManager.GetString("TR_Only1StageIsUsedForAShearStrengthReductionAnalysisReduceStagesto1", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_OnlyAvailableForEvaporativeModelCoupledWithHeatInOrderToOutputVariable__param1___param2_() As String
            Get
                Return ResourceManager.GetString("TR_OnlyAvailableForEvaporativeModelCoupledWithHeatInOrderToOutputVariable'{param1}'{param2}", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_OnlyDisplayFisrt100SWCC() As String
            Get
                Return ResourceManager.GetString("TR_OnlyDisplayFisrt100SWCC", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_OnlyDisplayFisrt100SWCC_param1_() As String
            Get
                Return ResourceManager.GetString("TR_OnlyDisplayFisrt100SWCC{param1}", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_OnlyExecuteEVNERA() As String
            Get
                Return ResourceManager.GetString("TR_OnlyExecuteEVNERA", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_OnlyNulls() As String
            Get
                Return ResourceManager.GetString("TR_OnlyNulls", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_OnlyRegionPolygonPointsCanBeUsedForExtrusion() As String
            Get
                Return ResourceManager.GetString("TR_OnlyRegionPolygonPointsCanBeUsedForExtrusion", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_OnlySatMaterialsValidNotGeneral() As String
            Get
                Return ResourceManager.GetString("TR_OnlySatMaterialsValidNotGeneral", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_OnlyShowBoundaryNodeIDs() As String
            Get
                Return ResourceManager.GetString("TR_OnlyShowBoundaryNodeIDs", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Onlysurfaceswillbereplaced() As String
            Get
                Return ResourceManager.GetString("TR_Onlysurfaceswillbereplaced", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_OnlyTheFirstStageOfATransientModelMayBeSetToSteadyState() As String
            Get
                Return ResourceManager.GetString("TR_OnlyTheFirstStageOfATransientModelMayBeSetToSteadyState", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_OnlyVerticalCreaseLinesCanBeConvertedTo3D() As String
            Get
                Return ResourceManager.GetString("TR_OnlyVerticalCreaseLinesCanBeConvertedTo3D", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_OnlyVerticalInternalBoundariesCanBeConvertedTo3D() As String
            Get
                Return ResourceManager.GetString("TR_OnlyVerticalInternalBoundariesCanBeConvertedTo3D", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_OnlyVerticalMeshLinesCanBeConvertedTo3D() As String
            Get
                Return ResourceManager.GetString("TR_OnlyVerticalMeshLinesCanBeConvertedTo3D", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_OnSpecifiedSlipSurface() As String
            Get
                Return ResourceManager.GetString("TR_OnSpecifiedSlipSurface", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Opacity() As String
            Get
                Return ResourceManager.GetString("TR_Opacity", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Open() As String
            Get
                Return ResourceManager.GetString("TR_Open", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_OpenAcuMesh() As String
            Get
                Return ResourceManager.GetString("TR_OpenAcuMesh", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_OpenAcuMeshSVAFile() As String
            Get
                Return ResourceManager.GetString("TR_OpenAcuMeshSVAFile", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_OpenAndRunAModelCreatedWithanAuthorizedSolver() As String
            Get
                Return ResourceManager.GetString("TR_OpenAndRunAModelCreatedWithanAuthorizedSolver", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_OpenBoundaryConditions() As String
            Get
                Return ResourceManager.GetString("TR_OpenBoundaryConditions", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_OpenExistingModel() As String
            Get
                Return ResourceManager.GetString("TR_OpenExistingModel", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_OpenHydraulic_ConductivityPropertiesDialog() As String
            Get
                Return ResourceManager.GetString("TR_OpenHydraulic ConductivityPropertiesDialog", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_OpenInitialConditionsGridDialog() As String
            Get
                Return ResourceManager.GetString("TR_OpenInitialConditionsGridDialog", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_OpenMaterialPropertiesDialog() As String
            Get
                Return ResourceManager.GetString("TR_OpenMaterialPropertiesDialog", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_OpenModel() As String
            Get
                Return ResourceManager.GetString("TR_OpenModel", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_OpenModelDirectory() As String
            Get
                Return ResourceManager.GetString("TR_OpenModelDirectory", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_OpenModelResults() As String
            Get
                Return ResourceManager.GetString("TR_OpenModelResults", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_OpenOutput() As String
            Get
                Return ResourceManager.GetString("TR_OpenOutput", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_OpenPESTDirectory() As String
            Get
                Return ResourceManager.GetString("TR_OpenPESTDirectory", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_OpenPLAXISLEModelFile() As String
            Get
                Return ResourceManager.GetString("TR_OpenPLAXISLEModelFile", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_OpenProject() As String
            Get
                Return ResourceManager.GetString("TR_OpenProject", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_OpenProjectDirectory() As String
            Get
                Return ResourceManager.GetString("TR_OpenProjectDirectory", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_OpenRecentFile() As String
            Get
                Return ResourceManager.GetString("TR_OpenRecentFile", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_OpenResults() As String
            Get
                Return ResourceManager.GetString("TR_OpenResults", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_OpenSEISMIC() As String
            Get
                Return ResourceManager.GetString("TR_OpenSEISMIC", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_OpenSelectedMaterial() As String
            Get
                Return ResourceManager.GetString("TR_OpenSelectedMaterial", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_OpenRenleLorSoils() As String
            Get
                Return ResourceManager.GetString("TR_OpenRenleLorSoils", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_OpenSVFLUX() As String
            Get
                Return ResourceManager.GetString("TR_OpenSVFLUX", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_OpenEVNERA() As String
            Get
                Return ResourceManager.GetString("TR_OpenEVNERA", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_OpenSVSOLID() As String
            Get
                Return ResourceManager.GetString("TR_OpenSVSOLID", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_OpenTheClimateDataSummaryDialogOnOpenOfAcuMesh() As String
            Get
                Return ResourceManager.GetString("TR_OpenTheClimateDataSummaryDialogOnOpenOfAcuMesh", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_OpenVolumetric_WaterContentPropertiesDialog() As String
            Get
                Return ResourceManager.GetString("TR_OpenVolumetric WaterContentPropertiesDialog", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_OpenWebpageToRetrieveYourKey() As String
            Get
                Return ResourceManager.GetString("TR_OpenWebpageToRetrieveYourKey", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_OpenWindowsExplorerException() As String
            Get
                Return ResourceManager.GetString("TR_OpenWindowsExplorerException", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Optimizationstatistics() As String
            Get
                Return ResourceManager.GetString("TR_Optimizationstatistics", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_OptimizeRotationAngleToLocateCriticalSlipSurface() As String
            Get
                Return ResourceManager.GetString("TR_OptimizeRotationAngleToLocateCriticalSlipSurface", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_OptimizeSlips() As String
            Get
                Return ResourceManager.GetString("TR_OptimizeSlips", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_OptionalSettings() As String
            Get
                Return ResourceManager.GetString("TR_OptionalSettings", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_OptionalTimeSettings() As String
            Get
                Return ResourceManager.GetString("TR_OptionalTimeSettings", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Options() As String
            Get
                Return ResourceManager.GetString("TR_Options", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_OrderOfPartialGaussElimination() As String
            Get
                Return ResourceManager.GetString("TR_OrderOfPartialGaussElimination", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_OrganicFibrousSoilsPeats() As String
            Get
                Return ResourceManager.GetString("TR_OrganicFibrousSoilsPeats", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_organization() As String
            Get
                Return ResourceManager.GetString("TR_organization", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Orientation() As String
            Get
                Return ResourceManager.GetString("TR_Orientation", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_OrientationAnalysis() As String
            Get
                Return ResourceManager.GetString("TR_OrientationAnalysis", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_OriginalInputFileHasBeenModifiedRelinkItNow() As String
            Get
                Return ResourceManager.GetString("TR_OriginalInputFileHasBeenModifiedRelinkItNow", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_originx() As String
            Get
                Return ResourceManager.GetString("TR_originx", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_originy() As String
            Get
                Return ResourceManager.GetString("TR_originy", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_originz() As String
            Get
                Return ResourceManager.GetString("TR_originz", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_OtherRegionLayersHaveAlsoBeenAssignedThisMaterialWouldYouLikeToAlsoChangeThese() As String
            Get
                Return ResourceManager.GetString("TR_OtherRegionLayersHaveAlsoBeenAssignedThisMaterialWouldYouLikeToAlsoChangeThese", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Output() As String
            Get
                Return ResourceManager.GetString("TR_Output", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_OutputAllInformationToTheTerminal() As String
            Get
                Return ResourceManager.GetString("TR_OutputAllInformationToTheTerminal", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_OutputAllSteps_Iterations() As String
            Get
                Return ResourceManager.GetString("TR_OutputAllSteps/Iterations", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_OutputBoundaryMeshFile() As String
            Get
                Return ResourceManager.GetString("TR_OutputBoundaryMeshFile", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_OutputFile() As String
            Get
                Return ResourceManager.GetString("TR_OutputFile", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_OutputFile_param1_IsMissingAVariableSeeTheTransferManager() As String
            Get
                Return ResourceManager.GetString("TR_OutputFile{param1}IsMissingAVariableSeeTheTransferManager", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_OutputFileTXT() As String
            Get
                Return ResourceManager.GetString("TR_OutputFileTXT", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_OutputOptions() As String
            Get
                Return ResourceManager.GetString("TR_OutputOptions", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_OutputTetrahedralMeshData() As String
            Get
                Return ResourceManager.GetString("TR_OutputTetrahedralMeshData", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_OverRelaxationFactor() As String
            Get
                Return ResourceManager.GetString("TR_OverRelaxationFactor", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_OverwriteExistingRegions() As String
            Get
                Return ResourceManager.GetString("TR_OverwriteExistingRegions", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Ownership() As String
            Get
                Return ResourceManager.GetString("TR_Ownership", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Pa_Aachib04() As String
            Get
                Return ResourceManager.GetString("TR_Pa_Aachib04", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_PageNumbers() As String
            Get
                Return ResourceManager.GetString("TR_PageNumbers", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_PageSetup() As String
            Get
                Return ResourceManager.GetString("TR_PageSetup", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Pan() As String
            Get
                Return ResourceManager.GetString("TR_Pan", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_PaperName() As String
            Get
                Return ResourceManager.GetString("TR_PaperName", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Parameter() As String
            Get
                Return ResourceManager.GetString("TR_Parameter", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ParameterErrors() As String
            Get
                Return ResourceManager.GetString("TR_ParameterErrors", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ParameterNOne() As String
            Get
                Return ResourceManager.GetString("TR_ParameterNOne", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ParameterNTwo() As String
            Get
                Return ResourceManager.GetString("TR_ParameterNTwo", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Parameters() As String
            Get
                Return ResourceManager.GetString("TR_Parameters", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ParametersX() As String
            Get
                Return ResourceManager.GetString("TR_ParametersX", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ParameterValues() As String
            Get
                Return ResourceManager.GetString("TR_ParameterValues", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ParameterX() As String
            Get
                Return ResourceManager.GetString("TR_ParameterX", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ParameterY() As String
            Get
                Return ResourceManager.GetString("TR_ParameterY", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ParentModelPath() As String
            Get
                Return ResourceManager.GetString("TR_ParentModelPath", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ParentObjectHash() As String
            Get
                Return ResourceManager.GetString("TR_ParentObjectHash", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ParticleTracking() As String
            Get
                Return ResourceManager.GetString("TR_ParticleTracking", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ParticularSolidDensity() As String
            Get
                Return ResourceManager.GetString("TR_ParticularSolidDensity", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Paste() As String
            Get
                Return ResourceManager.GetString("TR_Paste", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_PasteAfterSelectedNode() As String
            Get
                Return ResourceManager.GetString("TR_PasteAfterSelectedNode", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_PasteAppend() As String
            Get
                Return ResourceManager.GetString("TR_PasteAppend", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_PasteAsChildNode() As String
            Get
                Return ResourceManager.GetString("TR_PasteAsChildNode", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_PasteBCType() As String
            Get
                Return ResourceManager.GetString("TR_PasteBCType", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_PasteBeforeSelectedNode() As String
            Get
                Return ResourceManager.GetString("TR_PasteBeforeSelectedNode", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_PasteData() As String
            Get
                Return ResourceManager.GetString("TR_PasteData", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_PasteDataGrid() As String
            Get
                Return ResourceManager.GetString("TR_PasteDataGrid", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_PasteDataNotMatchDataGridViewColumn() As String
            Get
                Return ResourceManager.GetString("TR_PasteDataNotMatchDataGridViewColumn", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_PastedMeshWarning() As String
            Get
                Return ResourceManager.GetString("TR_PastedMeshWarning", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Pastefailedrevertingtooriginaldata() As String
            Get
                Return ResourceManager.GetString("TR_Pastefailedrevertingtooriginaldata", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_PasteFromPRINOTECDesigner() As String
            Get
                Return ResourceManager.GetString("TR_PasteFromPRINOTECDesigner", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_PastefromPRINOTECDesignerRegionorPolygonordelimitedtextdata() As String
            Get
                Return ResourceManager.GetString("TR_PastefromPRINOTECDesignerRegionorPolygonordelimitedtextdata", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_PasteGridFromAnotherSurfaceGrid() As String
            Get
                Return ResourceManager.GetString("TR_PasteGridFromAnotherSurfaceGrid", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_PasteGridInformationFromExcelEtc() As String
            Get
                Return ResourceManager.GetString("TR_PasteGridInformationFromExcelEtc", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_PasteGridsOrMeshesFromPRINOTECDesigner() As String
            Get
                Return ResourceManager.GetString("TR_PasteGridsOrMeshesFromPRINOTECDesigner", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_PasteHeaders() As String
            Get
                Return ResourceManager.GetString("TR_PasteHeaders", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_PasteIndexData() As String
            Get
                Return ResourceManager.GetString("TR_PasteIndexData", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_PasteIndexInformationFromExcelEtc() As String
            Get
                Return ResourceManager.GetString("TR_PasteIndexInformationFromExcelEtc", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_PasteInputType() As String
            Get
                Return ResourceManager.GetString("TR_PasteInputType", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_PasteMeshData() As String
            Get
                Return ResourceManager.GetString("TR_PasteMeshData", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_PasteMeshesFromPRINOTECDesigner() As String
            Get
                Return ResourceManager.GetString("TR_PasteMeshesFromPRINOTECDesigner", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_PastePiezometricSurfaceFromPRINOTECDesigner() As String
            Get
                Return ResourceManager.GetString("TR_PastePiezometricSurfaceFromPRINOTECDesigner", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_PastePoints() As String
            Get
                Return ResourceManager.GetString("TR_PastePoints", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_PasteRegion() As String
            Get
                Return ResourceManager.GetString("TR_PasteRegion", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_PasteSurface() As String
            Get
                Return ResourceManager.GetString("TR_PasteSurface", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_PathError() As String
            Get
                Return ResourceManager.GetString("TR_PathError", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_PDFSettings() As String
            Get
                Return ResourceManager.GetString("TR_PDFSettings", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_PendingModels__param1_Remaining_() As String
            Get
                Return ResourceManager.GetString("TR_PendingModels({param1}Remaining)", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Penman1948() As String
            Get
                Return ResourceManager.GetString("TR_Penman1948", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_PentagonFilled() As String
            Get
                Return ResourceManager.GetString("TR_PentagonFilled", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_PentagonOutline() As String
            Get
                Return ResourceManager.GetString("TR_PentagonOutline", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Percentage() As String
            Get
                Return ResourceManager.GetString("TR_Percentage", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_PercentageOfRowsThreshold() As String
            Get
                Return ResourceManager.GetString("TR_PercentageOfRowsThreshold", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_PercentageOrganic() As String
            Get
                Return ResourceManager.GetString("TR_PercentageOrganic", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_PercentageOrganicCarbon() As String
            Get
                Return ResourceManager.GetString("TR_PercentageOrganicCarbon", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Percentages() As String
            Get
                Return ResourceManager.GetString("TR_Percentages", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_PercentScale() As String
            Get
                Return ResourceManager.GetString("TR_PercentScale", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_PerformanceOptions() As String
            Get
                Return ResourceManager.GetString("TR_PerformanceOptions", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_PerLayer() As String
            Get
                Return ResourceManager.GetString("TR_PerLayer", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Permanent() As String
            Get
                Return ResourceManager.GetString("TR_Permanent", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_PerMaterialSetOnMaterialPropertiesDialog() As String
            Get
                Return ResourceManager.GetString("TR_PerMaterialSetOnMaterialPropertiesDialog", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Permeability() As String
            Get
                Return ResourceManager.GetString("TR_Permeability", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_PermeabilityReductionMethod() As String
            Get
                Return ResourceManager.GetString("TR_PermeabilityReductionMethod", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Permission() As String
            Get
                Return ResourceManager.GetString("TR_Permission", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_PerRegion() As String
            Get
                Return ResourceManager.GetString("TR_PerRegion", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_PerRegionLayerSettings() As String
            Get
                Return ResourceManager.GetString("TR_PerRegionLayerSettings", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_PerRegionSettings() As String
            Get
                Return ResourceManager.GetString("TR_PerRegionSettings", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_PEST() As String
            Get
                Return ResourceManager.GetString("TR_PEST", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Phase() As String
            Get
                Return ResourceManager.GetString("TR_Phase", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Phase1CannotBeDeleted() As String
            Get
                Return ResourceManager.GetString("TR_Phase1CannotBeDeleted", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_phone() As String
            Get
                Return ResourceManager.GetString("TR_phone", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_PhoneNumber() As String
            Get
                Return ResourceManager.GetString("TR_PhoneNumber", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_PhysicalConstants() As String
            Get
                Return ResourceManager.GetString("TR_PhysicalConstants", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_PickARegionSegmentFromList() As String
            Get
                Return ResourceManager.GetString("TR_PickARegionSegmentFromList", resourceCulture)
            End Get
        End Property

    End Class
End Namespace
