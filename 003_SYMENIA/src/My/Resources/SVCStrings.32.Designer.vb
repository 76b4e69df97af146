Namespace My.Resources

    Partial Friend Class SVCStrings

        Friend Shared ReadOnly Property TR_WaterReferenceData() As String
            Get
                Return ResourceManager.GetString("TR_WaterReferenceData", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_WaterSink_SourceExpressionMissing() As String
            Get
                Return ResourceManager.GetString("TR_WaterSink/SourceExpressionMissing", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_WaterSinkSourceDataMissing() As String
            Get
                Return ResourceManager.GetString("TR_WaterSinkSourceDataMissing", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_WaterStorage() As String
            Get
                Return ResourceManager.GetString("TR_WaterStorage", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_WaterSurface() As String
            Get
                Return ResourceManager.GetString("TR_WaterSurface", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_WaterSurfaceisnotappliedtothenewlycreatedlayerUsethePoreWaterPressuredialogtoapplyasrequired() As String
            Get
                Return ResourceManager.GetString("TR_WaterSurfaceisnotappliedtothenewlycreatedlayerUsethePoreWaterPressuredialogtoapplyas" &
                        "required", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_WaterSurfaceisnotautomaticallyappliedtothenewlycreatedRegionLayerUsethePoreWaterPressuredialogtoapplyasrequired() As String
            Get
                Return ResourceManager.GetString("TR_WaterSurfaceisnotautomaticallyappliedtothenewlycreatedRegionLayerUsethePoreWaterPress" &
                        "uredialogtoapplyasrequired", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_WaterSurfaces() As String
            Get
                Return ResourceManager.GetString("TR_WaterSurfaces", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_WaterTable() As String
            Get
                Return ResourceManager.GetString("TR_WaterTable", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_WaterTableHeight() As String
            Get
                Return ResourceManager.GetString("TR_WaterTableHeight", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_WaterTableProperties() As String
            Get
                Return ResourceManager.GetString("TR_WaterTableProperties", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_WaterThermalConducivity() As String
            Get
                Return ResourceManager.GetString("TR_WaterThermalConducivity", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_WaterVaporPhaseChange() As String
            Get
                Return ResourceManager.GetString("TR_WaterVaporPhaseChange", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_WaterViscosity20C() As String
            Get
                Return ResourceManager.GetString("TR_WaterViscosity20C", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_WCType() As String
            Get
                Return ResourceManager.GetString("TR_WCType", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_WeakSurfaces() As String
            Get
                Return ResourceManager.GetString("TR_WeakSurfaces", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_WebConfiguration() As String
            Get
                Return ResourceManager.GetString("TR_WebConfiguration", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_WebFunctions() As String
            Get
                Return ResourceManager.GetString("TR_WebFunctions", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Wedges() As String
            Get
                Return ResourceManager.GetString("TR_Wedges", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Weight() As String
            Get
                Return ResourceManager.GetString("TR_Weight", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_WeightPEST() As String
            Get
                Return ResourceManager.GetString("TR_WeightPEST", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Well() As String
            Get
                Return ResourceManager.GetString("TR_Well", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Welldepthmustthescreenlength() As String
            Get
                Return ResourceManager.GetString("TR_Welldepthmustthescreenlength", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_WellName() As String
            Get
                Return ResourceManager.GetString("TR_WellName", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_WellsManager() As String
            Get
                Return ResourceManager.GetString("TR_WellsManager", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Whatwouldyouliketodo() As String
            Get
                Return ResourceManager.GetString("TR_Whatwouldyouliketodo", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_whenClimateBCApplied() As String
            Get
                Return ResourceManager.GetString("TR_whenClimateBCApplied", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_whenEvaporationApplied() As String
            Get
                Return ResourceManager.GetString("TR_whenEvaporationApplied", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_WhenMaterialsWithBBarGTZero() As String
            Get
                Return ResourceManager.GetString("TR_WhenMaterialsWithBBarGTZero", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_WhetherTheWaterTableOrPiezometricSurfaceWillApplyToTheRegionLayer() As String
            Get
                Return ResourceManager.GetString("TR_WhetherTheWaterTableOrPiezometricSurfaceWillApplyToTheRegionLayer", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_WidthScaleFactor() As String
            Get
                Return ResourceManager.GetString("TR_WidthScaleFactor", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_willbeavailableforallotherstagesafteritsconstructionstagedeleted() As String
            Get
                Return ResourceManager.GetString("TR_willbeavailableforallotherstagesafteritsconstructionstagedeleted", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_WilsonCita() As String
            Get
                Return ResourceManager.GetString("TR_WilsonCita", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_WinterStartDate() As String
            Get
                Return ResourceManager.GetString("TR_WinterStartDate", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_WinterStartDateMustBeInSameYearAsModelStartDate() As String
            Get
                Return ResourceManager.GetString("TR_WinterStartDateMustBeInSameYearAsModelStartDate", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Wireframe() As String
            Get
                Return ResourceManager.GetString("TR_Wireframe", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_WireframeColor() As String
            Get
                Return ResourceManager.GetString("TR_WireframeColor", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_WithDefaultPlane() As String
            Get
                Return ResourceManager.GetString("TR_WithDefaultPlane", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_withoutconstructionintheinterveningStages() As String
            Get
                Return ResourceManager.GetString("TR_withoutconstructionintheinterveningStages", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_withoutexcavationintheinterveningStages() As String
            Get
                Return ResourceManager.GetString("TR_withoutexcavationintheinterveningStages", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_WorkstationNetwork() As String
            Get
                Return ResourceManager.GetString("TR_WorkstationNetwork", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_WorkstationSettings() As String
            Get
                Return ResourceManager.GetString("TR_WorkstationSettings", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Write_param1_TableFile() As String
            Get
                Return ResourceManager.GetString("TR_Write{param1}TableFile", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_WritingMaterialPropertiesPreviewFile() As String
            Get
                Return ResourceManager.GetString("TR_WritingMaterialPropertiesPreviewFile", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_WrittingFileError() As String
            Get
                Return ResourceManager.GetString("TR_WrittingFileError", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Wrongtypeofdata() As String
            Get
                Return ResourceManager.GetString("TR_Wrongtypeofdata", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_WrTemperature() As String
            Get
                Return ResourceManager.GetString("TR_WrTemperature", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_X() As String
            Get
                Return ResourceManager.GetString("TR_X", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_XAirPressureGradient() As String
            Get
                Return ResourceManager.GetString("TR_XAirPressureGradient", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_XAxis() As String
            Get
                Return ResourceManager.GetString("TR_XAxis", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_XAxisCrossesAtMaximumYValue() As String
            Get
                Return ResourceManager.GetString("TR_XAxisCrossesAtMaximumYValue", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_XAxisCrossesAtMaximumZValue() As String
            Get
                Return ResourceManager.GetString("TR_XAxisCrossesAtMaximumZValue", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_XAxisLine() As String
            Get
                Return ResourceManager.GetString("TR_XAxisLine", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_XAxisTitle() As String
            Get
                Return ResourceManager.GetString("TR_XAxisTitle", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_XCenter() As String
            Get
                Return ResourceManager.GetString("TR_XCenter", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_XConstant() As String
            Get
                Return ResourceManager.GetString("TR_XConstant", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_XCoordinate() As String
            Get
                Return ResourceManager.GetString("TR_XCoordinate", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_XCoordinateOutsideGroundSurfaceEdges() As String
            Get
                Return ResourceManager.GetString("TR_XCoordinateOutsideGroundSurfaceEdges", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_XDirection() As String
            Get
                Return ResourceManager.GetString("TR_XDirection", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_XExpression() As String
            Get
                Return ResourceManager.GetString("TR_XExpression", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_XGridLines() As String
            Get
                Return ResourceManager.GetString("TR_XGridLines", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_XIncrements() As String
            Get
                Return ResourceManager.GetString("TR_XIncrements", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_XRotationAngle() As String
            Get
                Return ResourceManager.GetString("TR_XRotationAngle", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_XScale() As String
            Get
                Return ResourceManager.GetString("TR_XScale", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_XSCALING() As String
            Get
                Return ResourceManager.GetString("TR_XSCALING", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_XSpacing() As String
            Get
                Return ResourceManager.GetString("TR_XSpacing", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_XValueYAxisCrossesAt() As String
            Get
                Return ResourceManager.GetString("TR_XValueYAxisCrossesAt", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_XValueZAxisCrossesAt() As String
            Get
                Return ResourceManager.GetString("TR_XValueZAxisCrossesAt", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_XWaterFlux() As String
            Get
                Return ResourceManager.GetString("TR_XWaterFlux", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_XYPlaneSurfaceAreaAbove() As String
            Get
                Return ResourceManager.GetString("TR_XYPlaneSurfaceAreaAbove", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_XYPlaneSurfaceAreaBelow() As String
            Get
                Return ResourceManager.GetString("TR_XYPlaneSurfaceAreaBelow", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Y() As String
            Get
                Return ResourceManager.GetString("TR_Y", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Y_WaterFlux() As String
            Get
                Return ResourceManager.GetString("TR_Y-WaterFlux", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_YAirPressureGradient() As String
            Get
                Return ResourceManager.GetString("TR_YAirPressureGradient", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_YAxis() As String
            Get
                Return ResourceManager.GetString("TR_YAxis", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_YAxisCrossesAtMaximumXValue() As String
            Get
                Return ResourceManager.GetString("TR_YAxisCrossesAtMaximumXValue", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_YAxisCrossesAtMaximumZValue() As String
            Get
                Return ResourceManager.GetString("TR_YAxisCrossesAtMaximumZValue", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_YAxisLine() As String
            Get
                Return ResourceManager.GetString("TR_YAxisLine", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_YAxisTitle() As String
            Get
                Return ResourceManager.GetString("TR_YAxisTitle", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_YCenter() As String
            Get
                Return ResourceManager.GetString("TR_YCenter", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_YConstant() As String
            Get
                Return ResourceManager.GetString("TR_YConstant", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_YDirection() As String
            Get
                Return ResourceManager.GetString("TR_YDirection", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Yearly() As String
            Get
                Return ResourceManager.GetString("TR_Yearly", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_YearlyMaxMeltFactor() As String
            Get
                Return ResourceManager.GetString("TR_YearlyMaxMeltFactor", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_YearlyMinMeltFactor() As String
            Get
                Return ResourceManager.GetString("TR_YearlyMinMeltFactor", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_YearPublished() As String
            Get
                Return ResourceManager.GetString("TR_YearPublished", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Yes() As String
            Get
                Return ResourceManager.GetString("TR_Yes", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_YExpression() As String
            Get
                Return ResourceManager.GetString("TR_YExpression", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_YGridLines() As String
            Get
                Return ResourceManager.GetString("TR_YGridLines", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_YIncrements() As String
            Get
                Return ResourceManager.GetString("TR_YIncrements", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_YouHave_param1_Requests() As String
            Get
                Return ResourceManager.GetString("TR_YouHave{param1}Requests", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Youhaveselectedanewboundaryconditionforassignment() As String
            Get
                Return ResourceManager.GetString("TR_Youhaveselectedanewboundaryconditionforassignment", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_YoungsModulus() As String
            Get
                Return ResourceManager.GetString("TR_YoungsModulus", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_YRotationAngle() As String
            Get
                Return ResourceManager.GetString("TR_YRotationAngle", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_YScale() As String
            Get
                Return ResourceManager.GetString("TR_YScale", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_YSCALING() As String
            Get
                Return ResourceManager.GetString("TR_YSCALING", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_YSpacing() As String
            Get
                Return ResourceManager.GetString("TR_YSpacing", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_YValueXAxisCrossesAt() As String
            Get
                Return ResourceManager.GetString("TR_YValueXAxisCrossesAt", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_YValueZAxisCrossesAt() As String
            Get
                Return ResourceManager.GetString("TR_YValueZAxisCrossesAt", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Z() As String
            Get
                Return ResourceManager.GetString("TR_Z", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Z_WaterFlux() As String
            Get
                Return ResourceManager.GetString("TR_Z-WaterFlux", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ZAirPressureGradient() As String
            Get
                Return ResourceManager.GetString("TR_ZAirPressureGradient", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ZapataEstimation() As String
            Get
                Return ResourceManager.GetString("TR_ZapataEstimation", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ZAxis() As String
            Get
                Return ResourceManager.GetString("TR_ZAxis", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ZAxisCrossesAtMaximumRValue() As String
            Get
                Return ResourceManager.GetString("TR_ZAxisCrossesAtMaximumRValue", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ZAxisCrossesAtMaximumXValue() As String
            Get
                Return ResourceManager.GetString("TR_ZAxisCrossesAtMaximumXValue", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ZAxisCrossesAtMaximumXYValue() As String
            Get
                Return ResourceManager.GetString("TR_ZAxisCrossesAtMaximumXYValue", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ZAxisCrossesAtMaximumYValue() As String
            Get
                Return ResourceManager.GetString("TR_ZAxisCrossesAtMaximumYValue", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ZAxisLine() As String
            Get
                Return ResourceManager.GetString("TR_ZAxisLine", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ZAxisTitle() As String
            Get
                Return ResourceManager.GetString("TR_ZAxisTitle", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ZConstant() As String
            Get
                Return ResourceManager.GetString("TR_ZConstant", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ZDirection() As String
            Get
                Return ResourceManager.GetString("TR_ZDirection", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ZeroAboveMaximum() As String
            Get
                Return ResourceManager.GetString("TR_ZeroAboveMaximum", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ZeroSlopeFound() As String
            Get
                Return ResourceManager.GetString("TR_ZeroSlopeFound", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ZeroValue() As String
            Get
                Return ResourceManager.GetString("TR_ZeroValue", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ZExpression() As String
            Get
                Return ResourceManager.GetString("TR_ZExpression", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ZGridLines() As String
            Get
                Return ResourceManager.GetString("TR_ZGridLines", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_zip() As String
            Get
                Return ResourceManager.GetString("TR_zip", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ZipModelDirectory() As String
            Get
                Return ResourceManager.GetString("TR_ZipModelDirectory", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Zoom() As String
            Get
                Return ResourceManager.GetString("TR_Zoom", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ZoomExtents() As String
            Get
                Return ResourceManager.GetString("TR_ZoomExtents", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ZoomIn() As String
            Get
                Return ResourceManager.GetString("TR_ZoomIn", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ZoomOrigin() As String
            Get
                Return ResourceManager.GetString("TR_ZoomOrigin", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ZoomOut() As String
            Get
                Return ResourceManager.GetString("TR_ZoomOut", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ZoomSpecificationIsIncompleteProvideOrRemoveAllValues() As String
            Get
                Return ResourceManager.GetString("TR_ZoomSpecificationIsIncompleteProvideOrRemoveAllValues", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ZoomWindow() As String
            Get
                Return ResourceManager.GetString("TR_ZoomWindow", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ZRotationAngle() As String
            Get
                Return ResourceManager.GetString("TR_ZRotationAngle", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ZSCALING() As String
            Get
                Return ResourceManager.GetString("TR_ZSCALING", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ZTranslation() As String
            Get
                Return ResourceManager.GetString("TR_ZTranslation", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ZValueRAxisCrossesAt() As String
            Get
                Return ResourceManager.GetString("TR_ZValueRAxisCrossesAt", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ZValueXAxisCrossesAt() As String
            Get
                Return ResourceManager.GetString("TR_ZValueXAxisCrossesAt", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ZValueYAxisCrossesAt() As String
            Get
                Return ResourceManager.GetString("TR_ZValueYAxisCrossesAt", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TrackExistingIssues() As String
            Get
                Return ResourceManager.GetString("TrackExistingIssues", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TransferCoefficientOptions() As String
            Get
                Return ResourceManager.GetString("TransferCoefficientOptions", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TransferResistanceCoefficient() As String
            Get
                Return ResourceManager.GetString("TransferResistanceCoefficient", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Transient() As String
            Get
                Return ResourceManager.GetString("Transient", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TransientControls() As String
            Get
                Return ResourceManager.GetString("TransientControls", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TransientFormulation() As String
            Get
                Return ResourceManager.GetString("TransientFormulation", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TransientFormulationOption() As String
            Get
                Return ResourceManager.GetString("TransientFormulationOption", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TransientModelsRequireTimeSettings() As String
            Get
                Return ResourceManager.GetString("TransientModelsRequireTimeSettings", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TransitionWidth() As String
            Get
                Return ResourceManager.GetString("TransitionWidth", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TranspirationProperties() As String
            Get
                Return ResourceManager.GetString("TranspirationProperties", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TrenchPolyline() As String
            Get
                Return ResourceManager.GetString("TrenchPolyline", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TrenchRectangle() As String
            Get
                Return ResourceManager.GetString("TrenchRectangle", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TriangleElementTypeForRequiredFor2DModelCanNotHandle_param1_Now() As String
            Get
                Return ResourceManager.GetString("TriangleElementTypeForRequiredFor2DModelCanNotHandle{param1}Now", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TriangularDistribution() As String
            Get
                Return ResourceManager.GetString("TriangularDistribution", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TunnelHeatPerformance() As String
            Get
                Return ResourceManager.GetString("TunnelHeatPerformance", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TunnelInputType() As String
            Get
                Return ResourceManager.GetString("TunnelInputType", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TunnelLineStroke() As String
            Get
                Return ResourceManager.GetString("TunnelLineStroke", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TunnelManager() As String
            Get
                Return ResourceManager.GetString("TunnelManager", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TunnelName() As String
            Get
                Return ResourceManager.GetString("TunnelName", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TunnelName1() As String
            Get
                Return ResourceManager.GetString("TunnelName1", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TunnelProperties() As String
            Get
                Return ResourceManager.GetString("TunnelProperties", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Tunnels() As String
            Get
                Return ResourceManager.GetString("Tunnels", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Tunnels2() As String
            Get
                Return ResourceManager.GetString("Tunnels2", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TunnelsManager() As String
            Get
                Return ResourceManager.GetString("TunnelsManager", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TutorSidebar() As String
            Get
                Return ResourceManager.GetString("TutorSidebar", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TwoEdges_Are_Consistent() As String
            Get
                Return ResourceManager.GetString("TwoEdges_Are_Consistent", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TwoPeasants() As String
            Get
                Return ResourceManager.GetString("TwoPeasants", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TwoPeasantsReduction() As String
            Get
                Return ResourceManager.GetString("TwoPeasantsReduction", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TwoWayPairs() As String
            Get
                Return ResourceManager.GetString("TwoWayPairs", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TwoWaySensitivity() As String
            Get
                Return ResourceManager.GetString("TwoWaySensitivity", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TwoWaySensitivity1() As String
            Get
                Return ResourceManager.GetString("TwoWaySensitivity1", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TwoWaySensitivityContour() As String
            Get
                Return ResourceManager.GetString("TwoWaySensitivityContour", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property uaDifference() As String
            Get
                Return ResourceManager.GetString("uaDifference", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property UCSIntact() As String
            Get
                Return ResourceManager.GetString("UCSIntact", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property UnableToFactorizeCovarianceMatrixRT() As String
            Get
                Return ResourceManager.GetString("UnableToFactorizeCovarianceMatrixRT", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property UnableToFindModifiedCampbellEstimationParametersForMaterial_param1_() As String
            Get
                Return ResourceManager.GetString("UnableToFindModifiedCampbellEstimationParametersForMaterial{param1}", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property UnableToFindVanGenuchtenAndMualemFitParametersForMaterial_param1_() As String
            Get
                Return ResourceManager.GetString("UnableToFindVanGenuchtenAndMualemFitParametersForMaterial{param1}", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property UnableToSnapAboveTheSurfaceThatIsAlreadyAtTheTop() As String
            Get
                Return ResourceManager.GetString("UnableToSnapAboveTheSurfaceThatIsAlreadyAtTheTop", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property UnableToSnapToASurfaceLowerThanTheBottomSurface() As String
            Get
                Return ResourceManager.GetString("UnableToSnapToASurfaceLowerThanTheBottomSurface", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property UndefinedShapeFileTypeFound() As String
            Get
                Return ResourceManager.GetString("UndefinedShapeFileTypeFound", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property underCurrentFolder__param1_() As String
            Get
                Return ResourceManager.GetString("underCurrentFolder-{param1}", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property underTheDefaultFolder__param1_SYMENIA_Model_Files2009_ORPlaceThem() As String
            Get
                Return ResourceManager.GetString("underTheDefaultFolder-{param1}SYMENIA\Model_Files2009\ORPlaceThem", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Undo() As String
            Get
                Return ResourceManager.GetString("Undo", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Undo_param1_() As String
            Get
                Return ResourceManager.GetString("Undo{param1}", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Undo1() As String
            Get
                Return ResourceManager.GetString("Undo1", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Undrained() As String
            Get
                Return ResourceManager.GetString("Undrained", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Unfrozen() As String
            Get
                Return ResourceManager.GetString("Unfrozen", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Unfrozen_FrozenConductivity() As String
            Get
                Return ResourceManager.GetString("Unfrozen/FrozenConductivity", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property UnfrozenHCMustNotLessThanFrozenHC() As String
            Get
                Return ResourceManager.GetString("UnfrozenHCMustNotLessThanFrozenHC", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property UnfrozenSatConductivity() As String
            Get
                Return ResourceManager.GetString("UnfrozenSatConductivity", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property UnfrozenSatThermalConductivityIsRequired() As String
            Get
                Return ResourceManager.GetString("UnfrozenSatThermalConductivityIsRequired", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property UnfrozenSaturatedThermalConductivityLabDataMustBeAPositiveNumber() As String
            Get
                Return ResourceManager.GetString("UnfrozenSaturatedThermalConductivityLabDataMustBeAPositiveNumber", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property UnfrozenSaturationCurveMustHaveAtLeastThreePointsInATransientAnalysisForMaterial_param1_() As String
            Get
                Return ResourceManager.GetString("UnfrozenSaturationCurveMustHaveAtLeastThreePointsInATransientAnalysisForMaterial{param1}", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property UnfrozenSaturationMustBeGreaterThanOrEqualToZero() As String
            Get
                Return ResourceManager.GetString("UnfrozenSaturationMustBeGreaterThanOrEqualToZero", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property UnfrozenVolumetricHeatCapacity() As String
            Get
                Return ResourceManager.GetString("UnfrozenVolumetricHeatCapacity", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property UnfrozenWaterContentData() As String
            Get
                Return ResourceManager.GetString("UnfrozenWaterContentData", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property unhandledWaterInitialConditionType() As String
            Get
                Return ResourceManager.GetString("unhandledWaterInitialConditionType", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property UniformDistribution() As String
            Get
                Return ResourceManager.GetString("UniformDistribution", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property UniqueWaterContentValuesOnTheSWCCAreRequiredToCalculateTheCoefficientOfVolumeChange() As String
            Get
                Return ResourceManager.GetString("UniqueWaterContentValuesOnTheSWCCAreRequiredToCalculateTheCoefficientOfVolumeChange", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property UnknownAttribute_param1___param2___param3_NoMoreSupportedInTheNewVersion() As String
            Get
                Return ResourceManager.GetString("UnknownAttribute{param1}'{param2}'{param3}NoMoreSupportedInTheNewVersion", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property UnknownNode_param1__param2__param3__param4_NoMoreSupportedInTheNewVersion() As String
            Get
                Return ResourceManager.GetString("UnknownNode{param1}{param2}{param3}{param4}NoMoreSupportedInTheNewVersion", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property UnknownTokenInFeedbackBuffer___param1_() As String
            Get
                Return ResourceManager.GetString("UnknownTokenInFeedbackBuffer--{param1}", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property UnknownTypeOfPrimitiveToPrint() As String
            Get
                Return ResourceManager.GetString("UnknownTypeOfPrimitiveToPrint", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property UnrecognizedExtension() As String
            Get
                Return ResourceManager.GetString("UnrecognizedExtension", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property UnsatEffStress() As String
            Get
                Return ResourceManager.GetString("UnsatEffStress", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property UnsaturatedHydraulicConductivity() As String
            Get
                Return ResourceManager.GetString("UnsaturatedHydraulicConductivity", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property UnsupportedMultiPatchTypeFound() As String
            Get
                Return ResourceManager.GetString("UnsupportedMultiPatchTypeFound", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property UpcomingConferences() As String
            Get
                Return ResourceManager.GetString("UpcomingConferences", resourceCulture)
            End Get
        End Property
    End Class
End Namespace
