Namespace My.Resources

    Partial Friend Class SVCStrings

        Friend Shared ReadOnly Property TR_ShowAllMeshNodeID() As String
            Get
                Return ResourceManager.GetString("TR_ShowAllMeshNodeID", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ShowAllNodeIDs() As String
            Get
                Return ResourceManager.GetString("TR_ShowAllNodeIDs", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ShowAngles() As String
            Get
                Return ResourceManager.GetString("TR_ShowAngles", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ShowArtwork() As String
            Get
                Return ResourceManager.GetString("TR_ShowArtwork", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ShowAxis() As String
            Get
                Return ResourceManager.GetString("TR_ShowAxis", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ShowBands() As String
            Get
                Return ResourceManager.GetString("TR_ShowBands", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ShowBeddingGuide() As String
            Get
                Return ResourceManager.GetString("TR_ShowBeddingGuide", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ShowBorder() As String
            Get
                Return ResourceManager.GetString("TR_ShowBorder", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ShowBoundaries() As String
            Get
                Return ResourceManager.GetString("TR_ShowBoundaries", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ShowBoundary() As String
            Get
                Return ResourceManager.GetString("TR_ShowBoundary", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ShowCenterLabel() As String
            Get
                Return ResourceManager.GetString("TR_ShowCenterLabel", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ShowContourLabel() As String
            Get
                Return ResourceManager.GetString("TR_ShowContourLabel", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ShowContourLabels() As String
            Get
                Return ResourceManager.GetString("TR_ShowContourLabels", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ShowCoordinateLabelWhileDrawing() As String
            Get
                Return ResourceManager.GetString("TR_ShowCoordinateLabelWhileDrawing", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ShowCriticalAngleRadius() As String
            Get
                Return ResourceManager.GetString("TR_ShowCriticalAngleRadius", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ShowCriticalSlipSurfaceDiagram() As String
            Get
                Return ResourceManager.GetString("TR_ShowCriticalSlipSurfaceDiagram", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ShowCriticalSlipSurfacesForProbabilityAnalysis() As String
            Get
                Return ResourceManager.GetString("TR_ShowCriticalSlipSurfacesForProbabilityAnalysis", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ShowCriticalSlipSurfacesForSensitivityAnalysis() As String
            Get
                Return ResourceManager.GetString("TR_ShowCriticalSlipSurfacesForSensitivityAnalysis", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ShowData() As String
            Get
                Return ResourceManager.GetString("TR_ShowData", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ShowDataLabels() As String
            Get
                Return ResourceManager.GetString("TR_ShowDataLabels", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ShowDeformedMesh() As String
            Get
                Return ResourceManager.GetString("TR_ShowDeformedMesh", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ShowDelta() As String
            Get
                Return ResourceManager.GetString("TR_ShowDelta", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ShowDepositionPoints() As String
            Get
                Return ResourceManager.GetString("TR_ShowDepositionPoints", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ShowDetails() As String
            Get
                Return ResourceManager.GetString("TR_ShowDetails", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ShowDipAngle() As String
            Get
                Return ResourceManager.GetString("TR_ShowDipAngle", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ShowDisplacementContours() As String
            Get
                Return ResourceManager.GetString("TR_ShowDisplacementContours", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ShowDisplacementLabel() As String
            Get
                Return ResourceManager.GetString("TR_ShowDisplacementLabel", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ShowDistributedLoad() As String
            Get
                Return ResourceManager.GetString("TR_ShowDistributedLoad", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ShowDots() As String
            Get
                Return ResourceManager.GetString("TR_ShowDots", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ShowEndLabels() As String
            Get
                Return ResourceManager.GetString("TR_ShowEndLabels", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ShowFill() As String
            Get
                Return ResourceManager.GetString("TR_ShowFill", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ShowFOSBand() As String
            Get
                Return ResourceManager.GetString("TR_ShowFOSBand", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ShowFOSLabel() As String
            Get
                Return ResourceManager.GetString("TR_ShowFOSLabel", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ShowFullCircle() As String
            Get
                Return ResourceManager.GetString("TR_ShowFullCircle", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ShowGeometry() As String
            Get
                Return ResourceManager.GetString("TR_ShowGeometry", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ShowGlobalOffset() As String
            Get
                Return ResourceManager.GetString("TR_ShowGlobalOffset", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ShowGrid() As String
            Get
                Return ResourceManager.GetString("TR_ShowGrid", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ShowGroundSurface() As String
            Get
                Return ResourceManager.GetString("TR_ShowGroundSurface", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ShowHideTheFeatureOnTheCanvas() As String
            Get
                Return ResourceManager.GetString("TR_ShowHideTheFeatureOnTheCanvas", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ShowHideTheFluxSectionLabelOnTheCanvas() As String
            Get
                Return ResourceManager.GetString("TR_ShowHideTheFluxSectionLabelOnTheCanvas", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ShowHideTheFluxSectionLineOnTheCanvas() As String
            Get
                Return ResourceManager.GetString("TR_ShowHideTheFluxSectionLineOnTheCanvas", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ShowHideTheSupportLine() As String
            Get
                Return ResourceManager.GetString("TR_ShowHideTheSupportLine", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ShowInitialMesh() As String
            Get
                Return ResourceManager.GetString("TR_ShowInitialMesh", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ShowInteriorMesh() As String
            Get
                Return ResourceManager.GetString("TR_ShowInteriorMesh", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ShowInterpolatedBeddings() As String
            Get
                Return ResourceManager.GetString("TR_ShowInterpolatedBeddings", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ShowKyBands() As String
            Get
                Return ResourceManager.GetString("TR_ShowKyBands", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ShowKyCoefficientContours() As String
            Get
                Return ResourceManager.GetString("TR_ShowKyCoefficientContours", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ShowKyCoefficientLabel() As String
            Get
                Return ResourceManager.GetString("TR_ShowKyCoefficientLabel", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ShowLabel() As String
            Get
                Return ResourceManager.GetString("TR_ShowLabel", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ShowLabels() As String
            Get
                Return ResourceManager.GetString("TR_ShowLabels", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ShowLevelLegend() As String
            Get
                Return ResourceManager.GetString("TR_ShowLevelLegend", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ShowLine() As String
            Get
                Return ResourceManager.GetString("TR_ShowLine", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ShowLineArrows() As String
            Get
                Return ResourceManager.GetString("TR_ShowLineArrows", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ShowLineLoad() As String
            Get
                Return ResourceManager.GetString("TR_ShowLineLoad", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ShowLoad() As String
            Get
                Return ResourceManager.GetString("TR_ShowLoad", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ShowMagnitudeLabelEvery() As String
            Get
                Return ResourceManager.GetString("TR_ShowMagnitudeLabelEvery", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ShowMesh() As String
            Get
                Return ResourceManager.GetString("TR_ShowMesh", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ShowMeshElementID() As String
            Get
                Return ResourceManager.GetString("TR_ShowMeshElementID", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ShowMinorGrid() As String
            Get
                Return ResourceManager.GetString("TR_ShowMinorGrid", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ShowModelLocations() As String
            Get
                Return ResourceManager.GetString("TR_ShowModelLocations", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ShowModelPreview() As String
            Get
                Return ResourceManager.GetString("TR_ShowModelPreview", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ShowNetPercolationLine() As String
            Get
                Return ResourceManager.GetString("TR_ShowNetPercolationLine", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ShowNotificationOfUpdates() As String
            Get
                Return ResourceManager.GetString("TR_ShowNotificationOfUpdates", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ShowOnlyBoundaryNodeID() As String
            Get
                Return ResourceManager.GetString("TR_ShowOnlyBoundaryNodeID", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ShowOnlyElementNodeID() As String
            Get
                Return ResourceManager.GetString("TR_ShowOnlyElementNodeID", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ShowOnlyMeshNodeID() As String
            Get
                Return ResourceManager.GetString("TR_ShowOnlyMeshNodeID", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ShowOnlyPoorShapeQuality() As String
            Get
                Return ResourceManager.GetString("TR_ShowOnlyPoorShapeQuality", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ShowOrHide() As String
            Get
                Return ResourceManager.GetString("TR_ShowOrHide", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ShowOutsideOfModel() As String
            Get
                Return ResourceManager.GetString("TR_ShowOutsideOfModel", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ShowPointLoad() As String
            Get
                Return ResourceManager.GetString("TR_ShowPointLoad", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ShowPreview() As String
            Get
                Return ResourceManager.GetString("TR_ShowPreview", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ShowPrimaryVariables() As String
            Get
                Return ResourceManager.GetString("TR_ShowPrimaryVariables", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ShowProbabilityOfFailureLabel() As String
            Get
                Return ResourceManager.GetString("TR_ShowProbabilityOfFailureLabel", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ShowRangeOnTheCanvas() As String
            Get
                Return ResourceManager.GetString("TR_ShowRangeOnTheCanvas", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ShowRatio() As String
            Get
                Return ResourceManager.GetString("TR_ShowRatio", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ShowRecentModels() As String
            Get
                Return ResourceManager.GetString("TR_ShowRecentModels", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ShowRegionLayer() As String
            Get
                Return ResourceManager.GetString("TR_ShowRegionLayer", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ShowRegionSegments() As String
            Get
                Return ResourceManager.GetString("TR_ShowRegionSegments", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ShowScatterData() As String
            Get
                Return ResourceManager.GetString("TR_ShowScatterData", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ShowSearchArea() As String
            Get
                Return ResourceManager.GetString("TR_ShowSearchArea", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ShowSelection() As String
            Get
                Return ResourceManager.GetString("TR_ShowSelection", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ShowSlidingSurface() As String
            Get
                Return ResourceManager.GetString("TR_ShowSlidingSurface", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ShowSlipDirectionLine() As String
            Get
                Return ResourceManager.GetString("TR_ShowSlipDirectionLine", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ShowSlipDirectionLineLabels() As String
            Get
                Return ResourceManager.GetString("TR_ShowSlipDirectionLineLabels", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ShowSlope() As String
            Get
                Return ResourceManager.GetString("TR_ShowSlope", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ShowSlopeStability() As String
            Get
                Return ResourceManager.GetString("TR_ShowSlopeStability", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Showsolver() As String
            Get
                Return ResourceManager.GetString("TR_Showsolver", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ShowStrikeDip() As String
            Get
                Return ResourceManager.GetString("TR_ShowStrikeDip", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ShowSupport() As String
            Get
                Return ResourceManager.GetString("TR_ShowSupport", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ShowSurface() As String
            Get
                Return ResourceManager.GetString("TR_ShowSurface", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ShowSurfaceMeshOnly() As String
            Get
                Return ResourceManager.GetString("TR_ShowSurfaceMeshOnly", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ShowSymbols() As String
            Get
                Return ResourceManager.GetString("TR_ShowSymbols", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ShowSyncWindow() As String
            Get
                Return ResourceManager.GetString("TR_ShowSyncWindow", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ShowTensionCrackSurface() As String
            Get
                Return ResourceManager.GetString("TR_ShowTensionCrackSurface", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ShowThisMessageAgain() As String
            Get
                Return ResourceManager.GetString("TR_ShowThisMessageAgain", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ShowTimeLegend() As String
            Get
                Return ResourceManager.GetString("TR_ShowTimeLegend", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ShowTitle() As String
            Get
                Return ResourceManager.GetString("TR_ShowTitle", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ShowUnits() As String
            Get
                Return ResourceManager.GetString("TR_ShowUnits", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ShowVariableDescription() As String
            Get
                Return ResourceManager.GetString("TR_ShowVariableDescription", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ShowWaterParameters() As String
            Get
                Return ResourceManager.GetString("TR_ShowWaterParameters", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ShowWireframe() As String
            Get
                Return ResourceManager.GetString("TR_ShowWireframe", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_SHPImport() As String
            Get
                Return ResourceManager.GetString("TR_SHPImport", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Shrinkage() As String
            Get
                Return ResourceManager.GetString("TR_Shrinkage", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ShrinkageData() As String
            Get
                Return ResourceManager.GetString("TR_ShrinkageData", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ShrinkageGraph() As String
            Get
                Return ResourceManager.GetString("TR_ShrinkageGraph", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ShrinkageLaboratoryData() As String
            Get
                Return ResourceManager.GetString("TR_ShrinkageLaboratoryData", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_SideFunction() As String
            Get
                Return ResourceManager.GetString("TR_SideFunction", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Sidewall() As String
            Get
                Return ResourceManager.GetString("TR_Sidewall", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_SidewallBoundaryConditions() As String
            Get
                Return ResourceManager.GetString("TR_SidewallBoundaryConditions", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Sidewalls() As String
            Get
                Return ResourceManager.GetString("TR_Sidewalls", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_SignUp() As String
            Get
                Return ResourceManager.GetString("TR_SignUp", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_SiltyAndClayeySoils() As String
            Get
                Return ResourceManager.GetString("TR_SiltyAndClayeySoils", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_SimpleCallout() As String
            Get
                Return ResourceManager.GetString("TR_SimpleCallout", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_SimpleCalloutProperties() As String
            Get
                Return ResourceManager.GetString("TR_SimpleCalloutProperties", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_SimpleConsolidation() As String
            Get
                Return ResourceManager.GetString("TR_SimpleConsolidation", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Simulated() As String
            Get
                Return ResourceManager.GetString("TR_Simulated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_SinePeriod() As String
            Get
                Return ResourceManager.GetString("TR_SinePeriod", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_SinglePowerFunction() As String
            Get
                Return ResourceManager.GetString("TR_SinglePowerFunction", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_SinkSource() As String
            Get
                Return ResourceManager.GetString("TR_SinkSource", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Site() As String
            Get
                Return ResourceManager.GetString("TR_Site", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_SitePhoto() As String
            Get
                Return ResourceManager.GetString("TR_SitePhoto", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_SkemptonAnalysis() As String
            Get
                Return ResourceManager.GetString("TR_SkemptonAnalysis", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_SkemptonAnalysisHasBeenSelectedButNoSkemptonMaterialParametersHaveBeenProvided() As String
            Get
                Return ResourceManager.GetString("TR_SkemptonAnalysisHasBeenSelectedButNoSkemptonMaterialParametersHaveBeenProvided", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Slice() As String
            Get
                Return ResourceManager.GetString("TR_Slice", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_SliceBoundaries() As String
            Get
                Return ResourceManager.GetString("TR_SliceBoundaries", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_SliceData() As String
            Get
                Return ResourceManager.GetString("TR_SliceData", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_SliceMethod() As String
            Get
                Return ResourceManager.GetString("TR_SliceMethod", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_SliceNumber() As String
            Get
                Return ResourceManager.GetString("TR_SliceNumber", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_SliceProbabilityGraphs() As String
            Get
                Return ResourceManager.GetString("TR_SliceProbabilityGraphs", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_SliceRegionWithPolygon() As String
            Get
                Return ResourceManager.GetString("TR_SliceRegionWithPolygon", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_SliceRegionWithPolyline() As String
            Get
                Return ResourceManager.GetString("TR_SliceRegionWithPolyline", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_SlidingMassSettings() As String
            Get
                Return ResourceManager.GetString("TR_SlidingMassSettings", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_SlipDirection() As String
            Get
                Return ResourceManager.GetString("TR_SlipDirection", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_SlipDirectionAngle() As String
            Get
                Return ResourceManager.GetString("TR_SlipDirectionAngle", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_SlipDirectionDipping() As String
            Get
                Return ResourceManager.GetString("TR_SlipDirectionDipping", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_SlipSurface() As String
            Get
                Return ResourceManager.GetString("TR_SlipSurface", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_SlipSurfacesDisplayOptions() As String
            Get
                Return ResourceManager.GetString("TR_SlipSurfacesDisplayOptions", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Slope() As String
            Get
                Return ResourceManager.GetString("TR_Slope", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_SlopeInformationLegendTitle() As String
            Get
                Return ResourceManager.GetString("TR_SlopeInformationLegendTitle", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_SlopeStability() As String
            Get
                Return ResourceManager.GetString("TR_SlopeStability", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_SlopeStabilitySolverError() As String
            Get
                Return ResourceManager.GetString("TR_SlopeStabilitySolverError", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_SlopeStabilitySolverModelName() As String
            Get
                Return ResourceManager.GetString("TR_SlopeStabilitySolverModelName", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_SlopeStabilityTheoryManual() As String
            Get
                Return ResourceManager.GetString("TR_SlopeStabilityTheoryManual", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_SlopeStabilityVerificationManual() As String
            Get
                Return ResourceManager.GetString("TR_SlopeStabilityVerificationManual", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Small() As String
            Get
                Return ResourceManager.GetString("TR_Small", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_SmoothWavelengthNotValid_param1_() As String
            Get
                Return ResourceManager.GetString("TR_SmoothWavelengthNotValid{param1}", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_SmoothWeight() As String
            Get
                Return ResourceManager.GetString("TR_SmoothWeight", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_SnapBetweenSurfacesandRegions() As String
            Get
                Return ResourceManager.GetString("TR_SnapBetweenSurfacesandRegions", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_SnapSelectedGridPointToTheCorrespondingGridPointOnTheSurfaceAbove() As String
            Get
                Return ResourceManager.GetString("TR_SnapSelectedGridPointToTheCorrespondingGridPointOnTheSurfaceAbove", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_SnapSelectedGridPointToTheCorrespondingGridPointOnTheSurfaceBelow() As String
            Get
                Return ResourceManager.GetString("TR_SnapSelectedGridPointToTheCorrespondingGridPointOnTheSurfaceBelow", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_SnapToObjectPoints() As String
            Get
                Return ResourceManager.GetString("TR_SnapToObjectPoints", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_SnowAccumulationMethod() As String
            Get
                Return ResourceManager.GetString("TR_SnowAccumulationMethod", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_SnowCompactionOptions() As String
            Get
                Return ResourceManager.GetString("TR_SnowCompactionOptions", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_SnowCover() As String
            Get
                Return ResourceManager.GetString("TR_SnowCover", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_SnowCoverCannotBeAppliedWhenTheSurfaceTemperatureOptionIs() As String
            Get
                Return ResourceManager.GetString("TR_SnowCoverCannotBeAppliedWhenTheSurfaceTemperatureOptionIs", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_SnowCoverCannotBeAppliedWithRepeatedClimateData() As String
            Get
                Return ResourceManager.GetString("TR_SnowCoverCannotBeAppliedWithRepeatedClimateData", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_SnowDensity() As String
            Get
                Return ResourceManager.GetString("TR_SnowDensity", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_SnowDepth() As String
            Get
                Return ResourceManager.GetString("TR_SnowDepth", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_SnowDepthOptions() As String
            Get
                Return ResourceManager.GetString("TR_SnowDepthOptions", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_SnowMeltOptions() As String
            Get
                Return ResourceManager.GetString("TR_SnowMeltOptions", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_SnowMeltRateTransitionWidth() As String
            Get
                Return ResourceManager.GetString("TR_SnowMeltRateTransitionWidth", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_SnowPrecipitation() As String
            Get
                Return ResourceManager.GetString("TR_SnowPrecipitation", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_SnowPrecipitationGraph() As String
            Get
                Return ResourceManager.GetString("TR_SnowPrecipitationGraph", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_SnowPrecipitationOptions() As String
            Get
                Return ResourceManager.GetString("TR_SnowPrecipitationOptions", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_SnowTimeTransition() As String
            Get
                Return ResourceManager.GetString("TR_SnowTimeTransition", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_SoftwareRegistration() As String
            Get
                Return ResourceManager.GetString("TR_SoftwareRegistration", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_SoildUnitWeight() As String
            Get
                Return ResourceManager.GetString("TR_SoildUnitWeight", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_SoilFeature() As String
            Get
                Return ResourceManager.GetString("TR_SoilFeature", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_SoilGrainSize() As String
            Get
                Return ResourceManager.GetString("TR_SoilGrainSize", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_SoilLayer() As String
            Get
                Return ResourceManager.GetString("TR_SoilLayer", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_SoilName() As String
            Get
                Return ResourceManager.GetString("TR_SoilName", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_SoilPropertiesUnsaturated() As String
            Get
                Return ResourceManager.GetString("TR_SoilPropertiesUnsaturated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_SoilSuction() As String
            Get
                Return ResourceManager.GetString("TR_SoilSuction", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_SoilSuctionValue() As String
            Get
                Return ResourceManager.GetString("TR_SoilSuctionValue", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_SoilTextureOption() As String
            Get
                Return ResourceManager.GetString("TR_SoilTextureOption", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_RENLELOR() As String
            Get
                Return ResourceManager.GetString("TR_RENLELOR", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_renlelorcomResources() As String
            Get
                Return ResourceManager.GetString("TR_renlelorcomResources", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_RenleLorDistributionModelsCannotBeAltered() As String
            Get
                Return ResourceManager.GetString("TR_RenleLorDistributionModelsCannotBeAltered", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_RenleLorHelp() As String
            Get
                Return ResourceManager.GetString("TR_RenleLorHelp", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_RenleLorHomePage() As String
            Get
                Return ResourceManager.GetString("TR_RenleLorHomePage", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_RenleLorSoils() As String
            Get
                Return ResourceManager.GetString("TR_RenleLorSoils", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_RenleLorSoilsManager() As String
            Get
                Return ResourceManager.GetString("TR_RenleLorSoilsManager", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_SolidConductivity() As String
            Get
                Return ResourceManager.GetString("TR_SolidConductivity", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_SolidPhase() As String
            Get
                Return ResourceManager.GetString("TR_SolidPhase", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_SolubilityCoefficient() As String
            Get
                Return ResourceManager.GetString("TR_SolubilityCoefficient", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Solve() As String
            Get
                Return ResourceManager.GetString("TR_Solve", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Solver() As String
            Get
                Return ResourceManager.GetString("TR_Solver", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_SolverInputAndOutputFilesWillBeDeleted() As String
            Get
                Return ResourceManager.GetString("TR_SolverInputAndOutputFilesWillBeDeleted", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_SolverOptions() As String
            Get
                Return ResourceManager.GetString("TR_SolverOptions", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_SolveSVFLUXInEVNERACombinedModelsInBatchRuns() As String
            Get
                Return ResourceManager.GetString("TR_SolveSVFLUXInEVNERACombinedModelsInBatchRuns", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_SolveTimeOptions() As String
            Get
                Return ResourceManager.GetString("TR_SolveTimeOptions", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_SomeCreaseLinePointsAreOutsideOfTheGeometryBoundary__param1_WhichWillBeCutOffAutomatically() As String
            Get
                Return ResourceManager.GetString("TR_SomeCreaseLinePointsAreOutsideOfTheGeometryBoundary,{param1}WhichWillBeCutOffAutomatic" & _
                        "ally", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_SomeIncrementsHadAZeroValueForTheFOSAndWereNotGraphed() As String
            Get
                Return ResourceManager.GetString("TR_SomeIncrementsHadAZeroValueForTheFOSAndWereNotGraphed", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_SomeInternalBoundaryPointsAreOutsideOfTheGeometryBoundary__param1_WhichWillBeCutOffAutomatically() As String
            Get
                Return ResourceManager.GetString("TR_SomeInternalBoundaryPointsAreOutsideOfTheGeometryBoundary,{param1}WhichWillBeCutOffAuto" & _
                        "matically", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_SomeMaterialAndFluxSectionLayerReferencesWillBeRedefined() As String
            Get
                Return ResourceManager.GetString("TR_SomeMaterialAndFluxSectionLayerReferencesWillBeRedefined", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_SomeMaterialLayerReferencesWillBeRedefined() As String
            Get
                Return ResourceManager.GetString("TR_SomeMaterialLayerReferencesWillBeRedefined", resourceCulture)
            End Get
        End Property
    End Class
End Namespace
