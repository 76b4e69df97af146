Namespace My.Resources

    Partial Friend Class SVCStrings

        Friend Shared ReadOnly Property TR_ProvideVoidRatioGridtodetermineVerticalEffectiveStressHorizontalStressesCalculatedbyKoLoadingPerMaterial() As String
            Get
                Return ResourceManager.GetString("TR_ProvideVoidRatioGridtodetermineVerticalEffectiveStressHorizontalStressesCalculat" &
                        "edbyKoLoadingPerMaterial", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Province() As String
            Get
                Return ResourceManager.GetString("TR_Province", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_prvlgname() As String
            Get
                Return ResourceManager.GetString("TR_prvlgname", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Pseudo3D() As String
            Get
                Return ResourceManager.GetString("TR_Pseudo3D", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Pseudo3DAnalysis() As String
            Get
                Return ResourceManager.GetString("TR_Pseudo3DAnalysis", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Pseudo3DFormat() As String
            Get
                Return ResourceManager.GetString("TR_Pseudo3DFormat", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_PseudoAnalyzeModel() As String
            Get
                Return ResourceManager.GetString("TR_PseudoAnalyzeModel", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Public() As String
            Get
                Return ResourceManager.GetString("TR_Public", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Publisher() As String
            Get
                Return ResourceManager.GetString("TR_Publisher", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_PublisherInfo() As String
            Get
                Return ResourceManager.GetString("TR_PublisherInfo", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Pull() As String
            Get
                Return ResourceManager.GetString("TR_Pull", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_PullOutForce() As String
            Get
                Return ResourceManager.GetString("TR_PullOutForce", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_PullOutForceAtTheEndPoint() As String
            Get
                Return ResourceManager.GetString("TR_PullOutForceAtTheEndPoint", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_PullOutForceAtTheStartPoint() As String
            Get
                Return ResourceManager.GetString("TR_PullOutForceAtTheStartPoint", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Pw_Aachib04() As String
            Get
                Return ResourceManager.GetString("TR_Pw_Aachib04", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_PWP() As String
            Get
                Return ResourceManager.GetString("TR_PWP", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_QuadraticParam_QUAD_() As String
            Get
                Return ResourceManager.GetString("TR_QuadraticParam(QUAD)", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_QuardrExpression() As String
            Get
                Return ResourceManager.GetString("TR_QuardrExpression", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_QuartzContent() As String
            Get
                Return ResourceManager.GetString("TR_QuartzContent", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_QuickCalcInGeometryDialog() As String
            Get
                Return ResourceManager.GetString("TR_QuickCalcInGeometryDialog", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_QuickSearch() As String
            Get
                Return ResourceManager.GetString("TR_QuickSearch", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_QuickStart() As String
            Get
                Return ResourceManager.GetString("TR_QuickStart", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_R() As String
            Get
                Return ResourceManager.GetString("TR_R", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Radial() As String
            Get
                Return ResourceManager.GetString("TR_Radial", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Radius() As String
            Get
                Return ResourceManager.GetString("TR_Radius", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_RAirPressureGradient() As String
            Get
                Return ResourceManager.GetString("TR_RAirPressureGradient", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Range() As String
            Get
                Return ResourceManager.GetString("TR_Range", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_RangeAxis() As String
            Get
                Return ResourceManager.GetString("TR_RangeAxis", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_RangeOption() As String
            Get
                Return ResourceManager.GetString("TR_RangeOption", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Rate() As String
            Get
                Return ResourceManager.GetString("TR_Rate", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Rates() As String
            Get
                Return ResourceManager.GetString("TR_Rates", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_RateValue() As String
            Get
                Return ResourceManager.GetString("TR_RateValue", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_RAxis() As String
            Get
                Return ResourceManager.GetString("TR_RAxis", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_RAxisCrossesAtMaximumZValue() As String
            Get
                Return ResourceManager.GetString("TR_RAxisCrossesAtMaximumZValue", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_RAxisLine() As String
            Get
                Return ResourceManager.GetString("TR_RAxisLine", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Reactant() As String
            Get
                Return ResourceManager.GetString("TR_Reactant", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Reaction() As String
            Get
                Return ResourceManager.GetString("TR_Reaction", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ReactionDirection() As String
            Get
                Return ResourceManager.GetString("TR_ReactionDirection", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ReactionManager() As String
            Get
                Return ResourceManager.GetString("TR_ReactionManager", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ReactionProperties() As String
            Get
                Return ResourceManager.GetString("TR_ReactionProperties", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ReactionRate() As String
            Get
                Return ResourceManager.GetString("TR_ReactionRate", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ReadNetworkTypeUSBKey() As String
            Get
                Return ResourceManager.GetString("TR_ReadNetworkTypeUSBKey", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ReadPEData() As String
            Get
                Return ResourceManager.GetString("TR_ReadPEData", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ReadWorkstationTypeUSBKey() As String
            Get
                Return ResourceManager.GetString("TR_ReadWorkstationTypeUSBKey", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Ready() As String
            Get
                Return ResourceManager.GetString("TR_Ready", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Rebound() As String
            Get
                Return ResourceManager.GetString("TR_Rebound", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ReboundData() As String
            Get
                Return ResourceManager.GetString("TR_ReboundData", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Reboundduetosaturation() As String
            Get
                Return ResourceManager.GetString("TR_Reboundduetosaturation", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Reboundduetounloading() As String
            Get
                Return ResourceManager.GetString("TR_Reboundduetounloading", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ReboundStaging() As String
            Get
                Return ResourceManager.GetString("TR_ReboundStaging", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_RecentModelFiles() As String
            Get
                Return ResourceManager.GetString("TR_RecentModelFiles", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Redraw() As String
            Get
                Return ResourceManager.GetString("TR_Redraw", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_RedrawGeometry() As String
            Get
                Return ResourceManager.GetString("TR_RedrawGeometry", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_RedrawSlicingPlane() As String
            Get
                Return ResourceManager.GetString("TR_RedrawSlicingPlane", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ReducedDegreeOfFreedomParameter() As String
            Get
                Return ResourceManager.GetString("TR_ReducedDegreeOfFreedomParameter", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ReferenceLevel() As String
            Get
                Return ResourceManager.GetString("TR_ReferenceLevel", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ReferenceSurface0() As String
            Get
                Return ResourceManager.GetString("TR_ReferenceSurface0", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ReferenceTemperatureB() As String
            Get
                Return ResourceManager.GetString("TR_ReferenceTemperatureB", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ReferenceTemperatureTe0() As String
            Get
                Return ResourceManager.GetString("TR_ReferenceTemperatureTe0", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ReferenceViscosityA() As String
            Get
                Return ResourceManager.GetString("TR_ReferenceViscosityA", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_RefreshTimeOutDoYouWantToCancel() As String
            Get
                Return ResourceManager.GetString("TR_RefreshTimeOutDoYouWantToCancel", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Region() As String
            Get
                Return ResourceManager.GetString("TR_Region", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Region_param1_IsNoLongerLimitedOnLayer_param2_ThereforeTheRestrictToRegionOptionHasBeenResetForResult_param3_() As String
            Get
                Return ResourceManager.GetString("TR_Region{param1}IsNoLongerLimitedOnLayer{param2}ThereforeTheRestrictToRegionOptionH" &
                        "asBeenResetForResult{param3}", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Region1CannotBeVoid() As String
            Get
                Return ResourceManager.GetString("TR_Region1CannotBeVoid", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_RegionBoundary() As String
            Get
                Return ResourceManager.GetString("TR_RegionBoundary", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_RegionFill() As String
            Get
                Return ResourceManager.GetString("TR_RegionFill", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_RegionGap() As String
            Get
                Return ResourceManager.GetString("TR_RegionGap", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_RegionImport() As String
            Get
                Return ResourceManager.GetString("TR_RegionImport", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_RegionImportNotes() As String
            Get
                Return ResourceManager.GetString("TR_RegionImportNotes", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_RegionIntersection() As String
            Get
                Return ResourceManager.GetString("TR_RegionIntersection", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_RegionIsNewlyAdded() As String
            Get
                Return ResourceManager.GetString("TR_RegionIsNewlyAdded", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_RegionLayerSettingsat() As String
            Get
                Return ResourceManager.GetString("TR_RegionLayerSettingsat", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_RegionLayerStageSettings() As String
            Get
                Return ResourceManager.GetString("TR_RegionLayerStageSettings", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_RegionLineStroke() As String
            Get
                Return ResourceManager.GetString("TR_RegionLineStroke", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_RegionMeshSpacingWillOverrideWellAndTunnelMeshSpacingIfTheyExistInTheRegion() As String
            Get
                Return ResourceManager.GetString("TR_RegionMeshSpacingWillOverrideWellAndTunnelMeshSpacingIfTheyExistInTheRegion", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_RegionName() As String
            Get
                Return ResourceManager.GetString("TR_RegionName", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_RegionOverlapping() As String
            Get
                Return ResourceManager.GetString("TR_RegionOverlapping", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Regionpolygondatafileobtainedfromsurfaceintersection() As String
            Get
                Return ResourceManager.GetString("TR_Regionpolygondatafileobtainedfromsurfaceintersection", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_RegionRange() As String
            Get
                Return ResourceManager.GetString("TR_RegionRange", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_RegionRangeoptionnotavailableforMultipleUpdate() As String
            Get
                Return ResourceManager.GetString("TR_RegionRangeoptionnotavailableforMultipleUpdate", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Regions() As String
            Get
                Return ResourceManager.GetString("TR_Regions", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_RegionsCannotBeExcavatedInStage1() As String
            Get
                Return ResourceManager.GetString("TR_RegionsCannotBeExcavatedInStage1", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_RegionsCanNotDisplay_param1_() As String
            Get
                Return ResourceManager.GetString("TR_RegionsCanNotDisplay{param1}", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_RegionSegments() As String
            Get
                Return ResourceManager.GetString("TR_RegionSegments", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_RegionSettingsat() As String
            Get
                Return ResourceManager.GetString("TR_RegionSettingsat", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_RegionsSurfaces() As String
            Get
                Return ResourceManager.GetString("TR_RegionsSurfaces", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_RegionStageSettings() As String
            Get
                Return ResourceManager.GetString("TR_RegionStageSettings", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_RegionToReplace() As String
            Get
                Return ResourceManager.GetString("TR_RegionToReplace", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_RegionZeroSize() As String
            Get
                Return ResourceManager.GetString("TR_RegionZeroSize", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_RegistrationActivation() As String
            Get
                Return ResourceManager.GetString("TR_RegistrationActivation", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_RegularModels() As String
            Get
                Return ResourceManager.GetString("TR_RegularModels", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_RelativeMotion() As String
            Get
                Return ResourceManager.GetString("TR_RelativeMotion", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_RelativePermParameters() As String
            Get
                Return ResourceManager.GetString("TR_RelativePermParameters", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_RelativeVolumeError() As String
            Get
                Return ResourceManager.GetString("TR_RelativeVolumeError", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ReLink() As String
            Get
                Return ResourceManager.GetString("TR_ReLink", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ReloadData() As String
            Get
                Return ResourceManager.GetString("TR_ReloadData", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_RemeshOnModelOpen() As String
            Get
                Return ResourceManager.GetString("TR_RemeshOnModelOpen", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_RemoteUpdate() As String
            Get
                Return ResourceManager.GetString("TR_RemoteUpdate", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Remoulded() As String
            Get
                Return ResourceManager.GetString("TR_Remoulded", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Removealldataloadedinverificationplotsandsetplotsasnonverification() As String
            Get
                Return ResourceManager.GetString("TR_Removealldataloadedinverificationplotsandsetplotsasnonverification", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_RemoveCritMassFromModel() As String
            Get
                Return ResourceManager.GetString("TR_RemoveCritMassFromModel", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_RemoveDegenerateLines() As String
            Get
                Return ResourceManager.GetString("TR_RemoveDegenerateLines", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Removedregion() As String
            Get
                Return ResourceManager.GetString("TR_Removedregion", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_RemoveDuplicatePoints() As String
            Get
                Return ResourceManager.GetString("TR_RemoveDuplicatePoints", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_RemoveFromList() As String
            Get
                Return ResourceManager.GetString("TR_RemoveFromList", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_RemoveInvalidPoints() As String
            Get
                Return ResourceManager.GetString("TR_RemoveInvalidPoints", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_RemoveResultsVerificationData() As String
            Get
                Return ResourceManager.GetString("TR_RemoveResultsVerificationData", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_RemoveSelectedModel() As String
            Get
                Return ResourceManager.GetString("TR_RemoveSelectedModel", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_RemoveSelectedProject() As String
            Get
                Return ResourceManager.GetString("TR_RemoveSelectedProject", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Rename() As String
            Get
                Return ResourceManager.GetString("TR_Rename", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_RenameClimateName() As String
            Get
                Return ResourceManager.GetString("TR_RenameClimateName", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_RenameProject() As String
            Get
                Return ResourceManager.GetString("TR_RenameProject", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_RenameProjectOfSelectedModels() As String
            Get
                Return ResourceManager.GetString("TR_RenameProjectOfSelectedModels", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_RenameSelectedModel() As String
            Get
                Return ResourceManager.GetString("TR_RenameSelectedModel", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_RenderDataSummary() As String
            Get
                Return ResourceManager.GetString("TR_RenderDataSummary", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ReorderingParameter() As String
            Get
                Return ResourceManager.GetString("TR_ReorderingParameter", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ReorderModelsWithinGroup() As String
            Get
                Return ResourceManager.GetString("TR_ReorderModelsWithinGroup", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ReorderModelsWithinProject() As String
            Get
                Return ResourceManager.GetString("TR_ReorderModelsWithinProject", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_RepeatAllData() As String
            Get
                Return ResourceManager.GetString("TR_RepeatAllData", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_RepeatData() As String
            Get
                Return ResourceManager.GetString("TR_RepeatData", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Replace() As String
            Get
                Return ResourceManager.GetString("TR_Replace", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ReplaceCameraViews() As String
            Get
                Return ResourceManager.GetString("TR_ReplaceCameraViews", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ReplaceExistingRegion() As String
            Get
                Return ResourceManager.GetString("TR_ReplaceExistingRegion", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ReplaceExistingSurface() As String
            Get
                Return ResourceManager.GetString("TR_ReplaceExistingSurface", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Report() As String
            Get
                Return ResourceManager.GetString("TR_Report", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ReportManager() As String
            Get
                Return ResourceManager.GetString("TR_ReportManager", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Reportscannotbegraphed() As String
            Get
                Return ResourceManager.GetString("TR_Reportscannotbegraphed", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_RequestedTimesteps() As String
            Get
                Return ResourceManager.GetString("TR_RequestedTimesteps", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_RequiredAuthLevel() As String
            Get
                Return ResourceManager.GetString("TR_RequiredAuthLevel", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Rerun() As String
            Get
                Return ResourceManager.GetString("TR_Rerun", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_RescanAllModels() As String
            Get
                Return ResourceManager.GetString("TR_RescanAllModels", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Reset() As String
            Get
                Return ResourceManager.GetString("TR_Reset", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ResetAllContourSettings() As String
            Get
                Return ResourceManager.GetString("TR_ResetAllContourSettings", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Resetallfiniteelementoptionstobedefaults() As String
            Get
                Return ResourceManager.GetString("TR_Resetallfiniteelementoptionstobedefaults", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ResetAllSequencesToDefault() As String
            Get
                Return ResourceManager.GetString("TR_ResetAllSequencesToDefault", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ResetAmbiguities() As String
            Get
                Return ResourceManager.GetString("TR_ResetAmbiguities", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ResetConstants() As String
            Get
                Return ResourceManager.GetString("TR_ResetConstants", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ResetCustomSlice() As String
            Get
                Return ResourceManager.GetString("TR_ResetCustomSlice", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ResetFormattingToDefaultSettings() As String
            Get
                Return ResourceManager.GetString("TR_ResetFormattingToDefaultSettings", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ResetSettingsNow() As String
            Get
                Return ResourceManager.GetString("TR_ResetSettingsNow", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ResetsTheTranslationToTheOriginalValues() As String
            Get
                Return ResourceManager.GetString("TR_ResetsTheTranslationToTheOriginalValues", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ResetTranslation() As String
            Get
                Return ResourceManager.GetString("TR_ResetTranslation", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ResetView() As String
            Get
                Return ResourceManager.GetString("TR_ResetView", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Residuala() As String
            Get
                Return ResourceManager.GetString("TR_Residuala", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ResidualLiquidSaturation() As String
            Get
                Return ResourceManager.GetString("TR_ResidualLiquidSaturation", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ResidualLiquidSaturationFracture() As String
            Get
                Return ResourceManager.GetString("TR_ResidualLiquidSaturationFracture", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ResidualLiquidSaturationMatrixRock() As String
            Get
                Return ResourceManager.GetString("TR_ResidualLiquidSaturationMatrixRock", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Residualmb() As String
            Get
                Return ResourceManager.GetString("TR_Residualmb", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Residuals1() As String
            Get
                Return ResourceManager.GetString("TR_Residuals1", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ResidualTensileCapacity() As String
            Get
                Return ResourceManager.GetString("TR_ResidualTensileCapacity", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ResidualVaporSaturation() As String
            Get
                Return ResourceManager.GetString("TR_ResidualVaporSaturation", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ResidualVWC() As String
            Get
                Return ResourceManager.GetString("TR_ResidualVWC", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ResolveAmbiguities() As String
            Get
                Return ResourceManager.GetString("TR_ResolveAmbiguities", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_RestoreDefaultSettings() As String
            Get
                Return ResourceManager.GetString("TR_RestoreDefaultSettings", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_RestrictByPolygon() As String
            Get
                Return ResourceManager.GetString("TR_RestrictByPolygon", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_RestrictToMaterial() As String
            Get
                Return ResourceManager.GetString("TR_RestrictToMaterial", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ResultFile() As String
            Get
                Return ResourceManager.GetString("TR_ResultFile", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ResultFileLinking() As String
            Get
                Return ResourceManager.GetString("TR_ResultFileLinking", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ResultingTrials() As String
            Get
                Return ResourceManager.GetString("TR_ResultingTrials", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ResultsACUMESH() As String
            Get
                Return ResourceManager.GetString("TR_ResultsACUMESH", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Resultsdatahasbeenupdated() As String
            Get
                Return ResourceManager.GetString("TR_Resultsdatahasbeenupdated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ResultSetRestrictToRegionButNoRegionGeometry() As String
            Get
                Return ResourceManager.GetString("TR_ResultSetRestrictToRegionButNoRegionGeometry", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ResultSpecificationsWereNotProvided() As String
            Get
                Return ResourceManager.GetString("TR_ResultSpecificationsWereNotProvided", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ResultsTime() As String
            Get
                Return ResourceManager.GetString("TR_ResultsTime", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ResultsToTextFile() As String
            Get
                Return ResourceManager.GetString("TR_ResultsToTextFile", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ResultsType() As String
            Get
                Return ResourceManager.GetString("TR_ResultsType", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ResultsVerification() As String
            Get
                Return ResourceManager.GetString("TR_ResultsVerification", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ResultTimesOutsideModelTimeRange_param1_() As String
            Get
                Return ResourceManager.GetString("TR_ResultTimesOutsideModelTimeRange{param1}", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Reticle() As String
            Get
                Return ResourceManager.GetString("TR_Reticle", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ReverseReactionRate() As String
            Get
                Return ResourceManager.GetString("TR_ReverseReactionRate", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ReviewBoundaryConditionsMayPresentConvergenceProblemsInSomeModels() As String
            Get
                Return ResourceManager.GetString("TR_ReviewBoundaryConditionsMayPresentConvergenceProblemsInSomeModels", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ReviewByPressure() As String
            Get
                Return ResourceManager.GetString("TR_ReviewByPressure", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ReviewByPressureExternalBoundaryFactor() As String
            Get
                Return ResourceManager.GetString("TR_ReviewByPressureExternalBoundaryFactor", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ReviewTunnelFactor() As String
            Get
                Return ResourceManager.GetString("TR_ReviewTunnelFactor", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ReviewWellFactor() As String
            Get
                Return ResourceManager.GetString("TR_ReviewWellFactor", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_RichardsEquation() As String
            Get
                Return ResourceManager.GetString("TR_RichardsEquation", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Right() As String
            Get
                Return ResourceManager.GetString("TR_Right", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_RightFilled() As String
            Get
                Return ResourceManager.GetString("TR_RightFilled", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_RightOutline() As String
            Get
                Return ResourceManager.GetString("TR_RightOutline", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_RightSideShearForce() As String
            Get
                Return ResourceManager.GetString("TR_RightSideShearForce", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_RightToLeft() As String
            Get
                Return ResourceManager.GetString("TR_RightToLeft", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_RightTriangleFilled() As String
            Get
                Return ResourceManager.GetString("TR_RightTriangleFilled", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_RightTriangleOutline() As String
            Get
                Return ResourceManager.GetString("TR_RightTriangleOutline", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_RightX() As String
            Get
                Return ResourceManager.GetString("TR_RightX", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Rivers() As String
            Get
                Return ResourceManager.GetString("TR_Rivers", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_RoadBuilder() As String
            Get
                Return ResourceManager.GetString("TR_RoadBuilder", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_RoadMap() As String
            Get
                Return ResourceManager.GetString("TR_RoadMap", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Rock() As String
            Get
                Return ResourceManager.GetString("TR_Rock", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_RockDensity() As String
            Get
                Return ResourceManager.GetString("TR_RockDensity", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_RootFolder() As String
            Get
                Return ResourceManager.GetString("TR_RootFolder", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_RootTop() As String
            Get
                Return ResourceManager.GetString("TR_RootTop", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_RootTopOption() As String
            Get
                Return ResourceManager.GetString("TR_RootTopOption", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Rotate() As String
            Get
                Return ResourceManager.GetString("TR_Rotate", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_RotateGeometry() As String
            Get
                Return ResourceManager.GetString("TR_RotateGeometry", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_RotationAngle() As String
            Get
                Return ResourceManager.GetString("TR_RotationAngle", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_RotationPointandAngle() As String
            Get
                Return ResourceManager.GetString("TR_RotationPointandAngle", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_RotationWillBe_AppliedToEachBlockAroundItsCentroidAndCentroidsWillNotBeMoved() As String
            Get
                Return ResourceManager.GetString("TR_RotationWillBe AppliedToEachBlockAroundItsCentroidAndCentroidsWillNotBeMoved", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_RSquared() As String
            Get
                Return ResourceManager.GetString("TR_RSquared", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_RunExistingBatchFile() As String
            Get
                Return ResourceManager.GetString("TR_RunExistingBatchFile", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_RunExistingBatchFileGT() As String
            Get
                Return ResourceManager.GetString("TR_RunExistingBatchFileGT", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_RunExistingBatchFileWR() As String
            Get
                Return ResourceManager.GetString("TR_RunExistingBatchFileWR", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_RunTheSolverBeforeViewingResults() As String
            Get
                Return ResourceManager.GetString("TR_RunTheSolverBeforeViewingResults", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_RunTimeSort() As String
            Get
                Return ResourceManager.GetString("TR_RunTimeSort", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_RValueZAxisCrossesAt() As String
            Get
                Return ResourceManager.GetString("TR_RValueZAxisCrossesAt", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_RWaterFlux() As String
            Get
                Return ResourceManager.GetString("TR_RWaterFlux", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Salutation() As String
            Get
                Return ResourceManager.GetString("TR_Salutation", resourceCulture)
            End Get
        End Property
    End Class
End Namespace
