Namespace My.Resources

    Partial Friend Class SVCStrings

        Friend Shared ReadOnly Property TR_SameProjectID() As String
            Get
                Return ResourceManager.GetString("TR_SameProjectID", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_SameProjectName() As String
            Get
                Return ResourceManager.GetString("TR_SameProjectName", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_SameValueForUnfrozenOrFrozenMaterial() As String
            Get
                Return ResourceManager.GetString("TR_SameValueForUnfrozenOrFrozenMaterial", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_SampleDate() As String
            Get
                Return ResourceManager.GetString("TR_SampleDate", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_SampleDateReference() As String
            Get
                Return ResourceManager.GetString("TR_SampleDateReference", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_SamplingDepth() As String
            Get
                Return ResourceManager.GetString("TR_SamplingDepth", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Sandcontentsd() As String
            Get
                Return ResourceManager.GetString("TR_Sandcontentsd", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_SandfineratioSFR() As String
            Get
                Return ResourceManager.GetString("TR_SandfineratioSFR", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Saturated() As String
            Get
                Return ResourceManager.GetString("TR_Saturated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_SaturatedConditions() As String
            Get
                Return ResourceManager.GetString("TR_SaturatedConditions", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_SaturatedConsolidation() As String
            Get
                Return ResourceManager.GetString("TR_SaturatedConsolidation", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_SaturatedGWC() As String
            Get
                Return ResourceManager.GetString("TR_SaturatedGWC", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_SaturatedHydraulicConductivityGridIncompleteForMaterial_param1_() As String
            Get
                Return ResourceManager.GetString("TR_SaturatedHydraulicConductivityGridIncompleteForMaterial{param1}", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_SaturatedHydroConductivity() As String
            Get
                Return ResourceManager.GetString("TR_SaturatedHydroConductivity", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_SaturatedPermeabilityMatrixRock() As String
            Get
                Return ResourceManager.GetString("TR_SaturatedPermeabilityMatrixRock", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_SaturatedUnitWeight() As String
            Get
                Return ResourceManager.GetString("TR_SaturatedUnitWeight", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_SaturatedVolumetricWaterContentMustBeGreaterThan0ForMaterial_param1_() As String
            Get
                Return ResourceManager.GetString("TR_SaturatedVolumetricWaterContentMustBeGreaterThan0ForMaterial{param1}", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_SaturatedVWC() As String
            Get
                Return ResourceManager.GetString("TR_SaturatedVWC", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_SaturatedVWCGridIncompleteForMaterial_param1_() As String
            Get
                Return ResourceManager.GetString("TR_SaturatedVWCGridIncompleteForMaterial{param1}", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_SaturatedVWCOptions() As String
            Get
                Return ResourceManager.GetString("TR_SaturatedVWCOptions", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_SaturationAdjustmentAfterVariableSwitch() As String
            Get
                Return ResourceManager.GetString("TR_SaturationAdjustmentAfterVariableSwitch", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_SaturationAtWhichCapillaryPressureGoesToZero() As String
            Get
                Return ResourceManager.GetString("TR_SaturationAtWhichCapillaryPressureGoesToZero", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_SaturationByRegion() As String
            Get
                Return ResourceManager.GetString("TR_SaturationByRegion", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_SaturationConditions() As String
            Get
                Return ResourceManager.GetString("TR_SaturationConditions", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_SaturationSuction() As String
            Get
                Return ResourceManager.GetString("TR_SaturationSuction", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_SaturationSuctionOption() As String
            Get
                Return ResourceManager.GetString("TR_SaturationSuctionOption", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_SatVWC_Porosity_() As String
            Get
                Return ResourceManager.GetString("TR_SatVWC(Porosity)", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Save() As String
            Get
                Return ResourceManager.GetString("TR_Save", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_SaveAcuMeshSVAFile() As String
            Get
                Return ResourceManager.GetString("TR_SaveAcuMeshSVAFile", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_SaveAcuMeshSVAFileAs() As String
            Get
                Return ResourceManager.GetString("TR_SaveAcuMeshSVAFileAs", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_SaveandClose() As String
            Get
                Return ResourceManager.GetString("TR_SaveandClose", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_SaveAs() As String
            Get
                Return ResourceManager.GetString("TR_SaveAs", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_SaveProfile() As String
            Get
                Return ResourceManager.GetString("TR_SaveProfile", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_SaveProjectAs() As String
            Get
                Return ResourceManager.GetString("TR_SaveProjectAs", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_SaveRequiredPriorToAnalysis() As String
            Get
                Return ResourceManager.GetString("TR_SaveRequiredPriorToAnalysis", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Scale() As String
            Get
                Return ResourceManager.GetString("TR_Scale", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ScaleFactor() As String
            Get
                Return ResourceManager.GetString("TR_ScaleFactor", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ScaleKCurve() As String
            Get
                Return ResourceManager.GetString("TR_ScaleKCurve", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ScaleofFluctuationX() As String
            Get
                Return ResourceManager.GetString("TR_ScaleofFluctuationX", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ScaleofFluctuationY() As String
            Get
                Return ResourceManager.GetString("TR_ScaleofFluctuationY", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_scaler() As String
            Get
                Return ResourceManager.GetString("TR_scaler", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_scalex() As String
            Get
                Return ResourceManager.GetString("TR_scalex", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_scaley() As String
            Get
                Return ResourceManager.GetString("TR_scaley", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_scalez() As String
            Get
                Return ResourceManager.GetString("TR_scalez", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Scaling() As String
            Get
                Return ResourceManager.GetString("TR_Scaling", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ScanAllModelsInFolder() As String
            Get
                Return ResourceManager.GetString("TR_ScanAllModelsInFolder", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ScanAllProjects() As String
            Get
                Return ResourceManager.GetString("TR_ScanAllProjects", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ScanAllProjects_Refresh() As String
            Get
                Return ResourceManager.GetString("TR_ScanAllProjects_Refresh", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ScanAllProjects_Update() As String
            Get
                Return ResourceManager.GetString("TR_ScanAllProjects_Update", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ScanningModels() As String
            Get
                Return ResourceManager.GetString("TR_ScanningModels", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ScanSelectedModels() As String
            Get
                Return ResourceManager.GetString("TR_ScanSelectedModels", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ScanSelectedProject() As String
            Get
                Return ResourceManager.GetString("TR_ScanSelectedProject", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ScanSelectedProjects_Refresh() As String
            Get
                Return ResourceManager.GetString("TR_ScanSelectedProjects_Refresh", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ScanSelectedProjects_Update() As String
            Get
                Return ResourceManager.GetString("TR_ScanSelectedProjects_Update", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Scatter_Data() As String
            Get
                Return ResourceManager.GetString("TR_Scatter_Data", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ScatterData() As String
            Get
                Return ResourceManager.GetString("TR_ScatterData", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Scope() As String
            Get
                Return ResourceManager.GetString("TR_Scope", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ScreenLength() As String
            Get
                Return ResourceManager.GetString("TR_ScreenLength", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Screenshot() As String
            Get
                Return ResourceManager.GetString("TR_Screenshot", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_SearchDataset() As String
            Get
                Return ResourceManager.GetString("TR_SearchDataset", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_SearchMaterial() As String
            Get
                Return ResourceManager.GetString("TR_SearchMaterial", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_SearchMethod() As String
            Get
                Return ResourceManager.GetString("TR_SearchMethod", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_SearchMethodCombination() As String
            Get
                Return ResourceManager.GetString("TR_SearchMethodCombination", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_SearchOptions() As String
            Get
                Return ResourceManager.GetString("TR_SearchOptions", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_SearchProject() As String
            Get
                Return ResourceManager.GetString("TR_SearchProject", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_SearchResults() As String
            Get
                Return ResourceManager.GetString("TR_SearchResults", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_SeeTheFEMOptionsDialog() As String
            Get
                Return ResourceManager.GetString("TR_SeeTheFEMOptionsDialog", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_SegmentBoundaryConditionsDoNotApplyToTheTopSurface() As String
            Get
                Return ResourceManager.GetString("TR_SegmentBoundaryConditionsDoNotApplyToTheTopSurface", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_SegmentMapping() As String
            Get
                Return ResourceManager.GetString("TR_SegmentMapping", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Segments() As String
            Get
                Return ResourceManager.GetString("TR_Segments", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_SeismicAnalysis() As String
            Get
                Return ResourceManager.GetString("TR_SeismicAnalysis", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_SeismicCoeffAtTheBedrock() As String
            Get
                Return ResourceManager.GetString("TR_SeismicCoeffAtTheBedrock", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_SeismicForceProperties() As String
            Get
                Return ResourceManager.GetString("TR_SeismicForceProperties", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_SeismicLoading() As String
            Get
                Return ResourceManager.GetString("TR_SeismicLoading", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_SeismicLoadProbabilisticParameters() As String
            Get
                Return ResourceManager.GetString("TR_SeismicLoadProbabilisticParameters", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_SeismicPlotSummary() As String
            Get
                Return ResourceManager.GetString("TR_SeismicPlotSummary", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_SeismicRecord() As String
            Get
                Return ResourceManager.GetString("TR_SeismicRecord", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_SeismicResponse() As String
            Get
                Return ResourceManager.GetString("TR_SeismicResponse", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Select() As String
            Get
                Return ResourceManager.GetString("TR_Select", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_SelectacomponentfortheProduct() As String
            Get
                Return ResourceManager.GetString("TR_SelectacomponentfortheProduct", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_SelectacomponentfortheReactant() As String
            Get
                Return ResourceManager.GetString("TR_SelectacomponentfortheReactant", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_SelectAll() As String
            Get
                Return ResourceManager.GetString("TR_SelectAll", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_SelectAllProjects() As String
            Get
                Return ResourceManager.GetString("TR_SelectAllProjects", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_SelectAllVariablesInTheVariableList() As String
            Get
                Return ResourceManager.GetString("TR_SelectAllVariablesInTheVariableList", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_SelectAModelFileFirst() As String
            Get
                Return ResourceManager.GetString("TR_SelectAModelFileFirst", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Selectaplot() As String
            Get
                Return ResourceManager.GetString("TR_Selectaplot", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_SelectAProjectName() As String
            Get
                Return ResourceManager.GetString("TR_SelectAProjectName", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_SelectARegion() As String
            Get
                Return ResourceManager.GetString("TR_SelectARegion", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Selectaregionfirst() As String
            Get
                Return ResourceManager.GetString("TR_Selectaregionfirst", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_SelectaregionfirstEmptyregionlist() As String
            Get
                Return ResourceManager.GetString("TR_SelectaregionfirstEmptyregionlist", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_SelectARegionLayer() As String
            Get
                Return ResourceManager.GetString("TR_SelectARegionLayer", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_SelectAtLeast1CalculationMethod() As String
            Get
                Return ResourceManager.GetString("TR_SelectAtLeast1CalculationMethod", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_SelectChecked() As String
            Get
                Return ResourceManager.GetString("TR_SelectChecked", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Selected() As String
            Get
                Return ResourceManager.GetString("TR_Selected", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_SelectedFileDoesNotContainTheVariable_param1_() As String
            Get
                Return ResourceManager.GetString("TR_SelectedFileDoesNotContainTheVariable{param1}", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_SelectedFileMissingVariables() As String
            Get
                Return ResourceManager.GetString("TR_SelectedFileMissingVariables", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_SelectedItemsDoNotHaveTheSameUnits() As String
            Get
                Return ResourceManager.GetString("TR_SelectedItemsDoNotHaveTheSameUnits", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_SelectedLayers() As String
            Get
                Return ResourceManager.GetString("TR_SelectedLayers", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_SelectedNodeSymbol() As String
            Get
                Return ResourceManager.GetString("TR_SelectedNodeSymbol", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_SelectedProjectsMaterialProperties() As String
            Get
                Return ResourceManager.GetString("TR_SelectedProjectsMaterialProperties", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_SelectedProjectsResults() As String
            Get
                Return ResourceManager.GetString("TR_SelectedProjectsResults", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_SelectedRegionAreaIs_param1_() As String
            Get
                Return ResourceManager.GetString("TR_SelectedRegionAreaIs{param1}", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_SelectedSolver() As String
            Get
                Return ResourceManager.GetString("TR_SelectedSolver", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_SelectFileTypesToDelete() As String
            Get
                Return ResourceManager.GetString("TR_SelectFileTypesToDelete", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_SelectFolderOfProjectToImport() As String
            Get
                Return ResourceManager.GetString("TR_SelectFolderOfProjectToImport", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_SelectFromList() As String
            Get
                Return ResourceManager.GetString("TR_SelectFromList", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_SelectFullySpecifiedSurfaceTypes() As String
            Get
                Return ResourceManager.GetString("TR_SelectFullySpecifiedSurfaceTypes", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_SelectGeometry() As String
            Get
                Return ResourceManager.GetString("TR_SelectGeometry", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_SelectInterval() As String
            Get
                Return ResourceManager.GetString("TR_SelectInterval", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Selection() As String
            Get
                Return ResourceManager.GetString("TR_Selection", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Selectionsfromdifferentregionscannotshareacommonboundaryname() As String
            Get
                Return ResourceManager.GetString("TR_Selectionsfromdifferentregionscannotshareacommonboundaryname", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Selectionsfromnonadjacentverticesinregionscannotshareacommonboundaryname() As String
            Get
                Return ResourceManager.GetString("TR_Selectionsfromnonadjacentverticesinregionscannotshareacommonboundaryname", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_SelectLocationToSaveDiagnosticFiles() As String
            Get
                Return ResourceManager.GetString("TR_SelectLocationToSaveDiagnosticFiles", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_SelectObjectToImport() As String
            Get
                Return ResourceManager.GetString("TR_SelectObjectToImport", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_SelectOneDatFileForAcuMesh() As String
            Get
                Return ResourceManager.GetString("TR_SelectOneDatFileForAcuMesh", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_SelectoneormorecomponentsfortheProductsideofthereaction() As String
            Get
                Return ResourceManager.GetString("TR_SelectoneormorecomponentsfortheProductsideofthereaction", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_SelectoneormorecomponentsfortheReactantsideofthereaction() As String
            Get
                Return ResourceManager.GetString("TR_SelectoneormorecomponentsfortheReactantsideofthereaction", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_SelectOnlyOneProject() As String
            Get
                Return ResourceManager.GetString("TR_SelectOnlyOneProject", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_SelectPoint_s_OnCanvas() As String
            Get
                Return ResourceManager.GetString("TR_SelectPoint(s)OnCanvas", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_SelectPointOnCanvas() As String
            Get
                Return ResourceManager.GetString("TR_SelectPointOnCanvas", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_SelectPoints() As String
            Get
                Return ResourceManager.GetString("TR_SelectPoints", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_SelectPWPTimes() As String
            Get
                Return ResourceManager.GetString("TR_SelectPWPTimes", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_SelectRange() As String
            Get
                Return ResourceManager.GetString("TR_SelectRange", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_SelectSaturationArea() As String
            Get
                Return ResourceManager.GetString("TR_SelectSaturationArea", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_SelectStage() As String
            Get
                Return ResourceManager.GetString("TR_SelectStage", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_SelectStages() As String
            Get
                Return ResourceManager.GetString("TR_SelectStages", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_SelectSurfaces() As String
            Get
                Return ResourceManager.GetString("TR_SelectSurfaces", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_SelectSurfacestoCopySidewallandSurfaceBoundaryConditionsto() As String
            Get
                Return ResourceManager.GetString("TR_SelectSurfacestoCopySidewallandSurfaceBoundaryConditionsto", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_SelectSurfacestoCopySurfaceBoundaryConditionsto() As String
            Get
                Return ResourceManager.GetString("TR_SelectSurfacestoCopySurfaceBoundaryConditionsto", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_SelectTheCoordinatesToExport() As String
            Get
                Return ResourceManager.GetString("TR_SelectTheCoordinatesToExport", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_SelectTheFolderToCreateTheProjectFolderIn() As String
            Get
                Return ResourceManager.GetString("TR_SelectTheFolderToCreateTheProjectFolderIn", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_SelecttheInternalBoundarySegment() As String
            Get
                Return ResourceManager.GetString("TR_SelecttheInternalBoundarySegment", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_SelecttheRegionBoundaryLineSegment() As String
            Get
                Return ResourceManager.GetString("TR_SelecttheRegionBoundaryLineSegment", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_SelecttheRegionBoundaryPoint() As String
            Get
                Return ResourceManager.GetString("TR_SelecttheRegionBoundaryPoint", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_SelecttheRegionLineSegment() As String
            Get
                Return ResourceManager.GetString("TR_SelecttheRegionLineSegment", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_SelecttheRegionPoint() As String
            Get
                Return ResourceManager.GetString("TR_SelecttheRegionPoint", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_SelecttheRegionPointtoAddLineLoadOn() As String
            Get
                Return ResourceManager.GetString("TR_SelecttheRegionPointtoAddLineLoadOn", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_SelectTheRegionsYouWishToImport() As String
            Get
                Return ResourceManager.GetString("TR_SelectTheRegionsYouWishToImport", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_SelectTheWatchFolder() As String
            Get
                Return ResourceManager.GetString("TR_SelectTheWatchFolder", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_SelectTimes() As String
            Get
                Return ResourceManager.GetString("TR_SelectTimes", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_SelectTwoDifferentProperties() As String
            Get
                Return ResourceManager.GetString("TR_SelectTwoDifferentProperties", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_SelectVariablesAndThenPressTheAddButtonToAddThemToTheOutputFileDefinition() As String
            Get
                Return ResourceManager.GetString("TR_SelectVariablesAndThenPressTheAddButtonToAddThemToTheOutputFileDefinition", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_SelectWholeRow_s_ToDelete() As String
            Get
                Return ResourceManager.GetString("TR_SelectWholeRow(s)ToDelete", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_SelectZoom() As String
            Get
                Return ResourceManager.GetString("TR_SelectZoom", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_SendByInternet() As String
            Get
                Return ResourceManager.GetString("TR_SendByInternet", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_SendEmailTo() As String
            Get
                Return ResourceManager.GetString("TR_SendEmailTo", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ServerName() As String
            Get
                Return ResourceManager.GetString("TR_ServerName", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_SetAllComponentsOfTheSelectedLoadToZero() As String
            Get
                Return ResourceManager.GetString("TR_SetAllComponentsOfTheSelectedLoadToZero", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_SetAllMeshSpacing() As String
            Get
                Return ResourceManager.GetString("TR_SetAllMeshSpacing", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_SetAllPerLayer() As String
            Get
                Return ResourceManager.GetString("TR_SetAllPerLayer", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_SetAllPerRegion() As String
            Get
                Return ResourceManager.GetString("TR_SetAllPerRegion", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_SetAllPerSurface() As String
            Get
                Return ResourceManager.GetString("TR_SetAllPerSurface", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_SetDefaultIncrements() As String
            Get
                Return ResourceManager.GetString("TR_SetDefaultIncrements", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_SetDefaultTimeIncrements() As String
            Get
                Return ResourceManager.GetString("TR_SetDefaultTimeIncrements", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_SetDominant() As String
            Get
                Return ResourceManager.GetString("TR_SetDominant", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_SetInitialConditionFor() As String
            Get
                Return ResourceManager.GetString("TR_SetInitialConditionFor", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_SetInitialConditionsForSoluteType() As String
            Get
                Return ResourceManager.GetString("TR_SetInitialConditionsForSoluteType", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_SetLocationForStrikeDipDisplay() As String
            Get
                Return ResourceManager.GetString("TR_SetLocationForStrikeDipDisplay", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_SetMaximumPiezometricLine() As String
            Get
                Return ResourceManager.GetString("TR_SetMaximumPiezometricLine", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_SetMaximumTensionCrackLine() As String
            Get
                Return ResourceManager.GetString("TR_SetMaximumTensionCrackLine", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_SetMaximumWaterTableLine() As String
            Get
                Return ResourceManager.GetString("TR_SetMaximumWaterTableLine", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_SetMinimumPiezometricLine() As String
            Get
                Return ResourceManager.GetString("TR_SetMinimumPiezometricLine", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_SetMinimumTensionCrackLine() As String
            Get
                Return ResourceManager.GetString("TR_SetMinimumTensionCrackLine", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_SetMinimumTimeStepForEachStage() As String
            Get
                Return ResourceManager.GetString("TR_SetMinimumTimeStepForEachStage", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_SetMinimumWaterTableLine() As String
            Get
                Return ResourceManager.GetString("TR_SetMinimumWaterTableLine", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_SetOpacity() As String
            Get
                Return ResourceManager.GetString("TR_SetOpacity", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_SetOperation() As String
            Get
                Return ResourceManager.GetString("TR_SetOperation", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_SetsAllComponentsOfAllLoadsToZero() As String
            Get
                Return ResourceManager.GetString("TR_SetsAllComponentsOfAllLoadsToZero", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_SetTheMeshSpacingToAllPointsInOneClick() As String
            Get
                Return ResourceManager.GetString("TR_SetTheMeshSpacingToAllPointsInOneClick", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_SetTheseParametersForAllGraphs() As String
            Get
                Return ResourceManager.GetString("TR_SetTheseParametersForAllGraphs", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_SetTheseParametersForAllReports() As String
            Get
                Return ResourceManager.GetString("TR_SetTheseParametersForAllReports", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_SetTheseParametersForAllResults() As String
            Get
                Return ResourceManager.GetString("TR_SetTheseParametersForAllResults", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_SettingAContinueBCWillRemoveResultsAssociatedWithTheRemovedBoundaryName() As String
            Get
                Return ResourceManager.GetString("TR_SettingAContinueBCWillRemoveResultsAssociatedWithTheRemovedBoundaryName", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Settings() As String
            Get
                Return ResourceManager.GetString("TR_Settings", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_SettingsUpdate() As String
            Get
                Return ResourceManager.GetString("TR_SettingsUpdate", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_SettlementAnalysis() As String
            Get
                Return ResourceManager.GetString("TR_SettlementAnalysis", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_SettlingRate10() As String
            Get
                Return ResourceManager.GetString("TR_SettlingRate10", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_SetToOutput() As String
            Get
                Return ResourceManager.GetString("TR_SetToOutput", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ShaftProtectionFactor() As String
            Get
                Return ResourceManager.GetString("TR_ShaftProtectionFactor", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ShareSelectedModels() As String
            Get
                Return ResourceManager.GetString("TR_ShareSelectedModels", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ShareSelectedProjects() As String
            Get
                Return ResourceManager.GetString("TR_ShareSelectedProjects", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ShearStrength() As String
            Get
                Return ResourceManager.GetString("TR_ShearStrength", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ShearStrengthLaboratoryData() As String
            Get
                Return ResourceManager.GetString("TR_ShearStrengthLaboratoryData", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ShearStrengthReduction() As String
            Get
                Return ResourceManager.GetString("TR_ShearStrengthReduction", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ShearStrengthReductionSSR() As String
            Get
                Return ResourceManager.GetString("TR_ShearStrengthReductionSSR", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ShearStress() As String
            Get
                Return ResourceManager.GetString("TR_ShearStress", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ShearTriaxial() As String
            Get
                Return ResourceManager.GetString("TR_ShearTriaxial", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_shortestbars() As String
            Get
                Return ResourceManager.GetString("TR_shortestbars", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Show() As String
            Get
                Return ResourceManager.GetString("TR_Show", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Show_HideTheRegionOnTheCanvas() As String
            Get
                Return ResourceManager.GetString("TR_Show/HideTheRegionOnTheCanvas", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Show1DModelLocations() As String
            Get
                Return ResourceManager.GetString("TR_Show1DModelLocations", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ShowAll() As String
            Get
                Return ResourceManager.GetString("TR_ShowAll", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ShowAllAxes() As String
            Get
                Return ResourceManager.GetString("TR_ShowAllAxes", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ShowAllBoundaryName() As String
            Get
                Return ResourceManager.GetString("TR_ShowAllBoundaryName", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ShowAllElementIDs() As String
            Get
                Return ResourceManager.GetString("TR_ShowAllElementIDs", resourceCulture)
            End Get
        End Property

    End Class
End Namespace
