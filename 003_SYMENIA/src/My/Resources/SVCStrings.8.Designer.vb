Namespace My.Resources
    
    Partial Friend Class SVCStrings
        
        Friend Shared ReadOnly Property SetTheTemperatureOptionOnTheModel_InitialConditions_SettingsDialog() As String
            Get
                Return ResourceManager.GetString("SetTheTemperatureOptionOnTheModel>InitialConditions>SettingsDialog", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property SetTitle() As String
            Get
                Return ResourceManager.GetString("SetTitle", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property SettlingRate() As String
            Get
                Return ResourceManager.GetString("SettlingRate", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property SetValuesToNull() As String
            Get
                Return ResourceManager.GetString("SetValuesToNull", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property SetXMidPoint() As String
            Get
                Return ResourceManager.GetString("SetXMidPoint", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property SetYMidPoint() As String
            Get
                Return ResourceManager.GetString("SetYMidPoint", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property SetZMidPoint() As String
            Get
                Return ResourceManager.GetString("SetZMidPoint", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property SFCCExpression() As String
            Get
                Return ResourceManager.GetString("SFCCExpression", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property SFCCGraph() As String
            Get
                Return ResourceManager.GetString("SFCCGraph", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property SFCCMethod() As String
            Get
                Return ResourceManager.GetString("SFCCMethod", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Shaded() As String
            Get
                Return ResourceManager.GetString("Shaded", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property SHANSEPOptions() As String
            Get
                Return ResourceManager.GetString("SHANSEPOptions", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property ShapeFile() As String
            Get
                Return ResourceManager.GetString("ShapeFile", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property ShapeFileLayer() As String
            Get
                Return ResourceManager.GetString("ShapeFileLayer", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property ShapeTypeIsNotAPointOccuredInTheShapeFile() As String
            Get
                Return ResourceManager.GetString("ShapeTypeIsNotAPointOccuredInTheShapeFile", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Sharp() As String
            Get
                Return ResourceManager.GetString("Sharp", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property ShearkPa() As String
            Get
                Return ResourceManager.GetString("ShearkPa", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property ShearResistance() As String
            Get
                Return ResourceManager.GetString("ShearResistance", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property ShearStrength() As String
            Get
                Return ResourceManager.GetString("ShearStrength", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property ShearStrengthkPa() As String
            Get
                Return ResourceManager.GetString("ShearStrengthkPa", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property ShearStrengthModel() As String
            Get
                Return ResourceManager.GetString("ShearStrengthModel", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property ShearStrengthType() As String
            Get
                Return ResourceManager.GetString("ShearStrengthType", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property ShearStrengthType1() As String
            Get
                Return ResourceManager.GetString("ShearStrengthType1", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property ShortCourse() As String
            Get
                Return ResourceManager.GetString("ShortCourse", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Show3DExplosion() As String
            Get
                Return ResourceManager.GetString("Show3DExplosion", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Show3DOrientationAxis() As String
            Get
                Return ResourceManager.GetString("Show3DOrientationAxis", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property ShowAllBoundaryConditionLegendItems() As String
            Get
                Return ResourceManager.GetString("ShowAllBoundaryConditionLegendItems", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property ShowAllLabels() As String
            Get
                Return ResourceManager.GetString("ShowAllLabels", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property ShowAllLegends() As String
            Get
                Return ResourceManager.GetString("ShowAllLegends", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property ShowAllLines() As String
            Get
                Return ResourceManager.GetString("ShowAllLines", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property ShowAnnotation() As String
            Get
                Return ResourceManager.GetString("ShowAnnotation", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property ShowAxisPoint() As String
            Get
                Return ResourceManager.GetString("ShowAxisPoint", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property ShowAxisX() As String
            Get
                Return ResourceManager.GetString("ShowAxisX", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property ShowAxisY() As String
            Get
                Return ResourceManager.GetString("ShowAxisY", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property ShowBackground() As String
            Get
                Return ResourceManager.GetString("ShowBackground", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property ShowBorder() As String
            Get
                Return ResourceManager.GetString("ShowBorder", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property ShowBoundaryConditionLegend() As String
            Get
                Return ResourceManager.GetString("ShowBoundaryConditionLegend", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property ShowBoundaryConditionLegend1() As String
            Get
                Return ResourceManager.GetString("ShowBoundaryConditionLegend1", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property ShowBoundaryConditionsLegend() As String
            Get
                Return ResourceManager.GetString("ShowBoundaryConditionsLegend", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property ShowBoundingBox() As String
            Get
                Return ResourceManager.GetString("ShowBoundingBox", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property ShowColumnGridLines() As String
            Get
                Return ResourceManager.GetString("ShowColumnGridLines", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property ShowColumnInformation() As String
            Get
                Return ResourceManager.GetString("ShowColumnInformation", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property ShowContour() As String
            Get
                Return ResourceManager.GetString("ShowContour", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property ShowContourFlood1() As String
            Get
                Return ResourceManager.GetString("ShowContourFlood1", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property ShowContourLegend1() As String
            Get
                Return ResourceManager.GetString("ShowContourLegend1", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property ShowContours() As String
            Get
                Return ResourceManager.GetString("ShowContours", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property ShowCoordinates() As String
            Get
                Return ResourceManager.GetString("ShowCoordinates", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property ShowCrackLine() As String
            Get
                Return ResourceManager.GetString("ShowCrackLine", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property ShowCrackTexture() As String
            Get
                Return ResourceManager.GetString("ShowCrackTexture", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property ShowCross() As String
            Get
                Return ResourceManager.GetString("ShowCross", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property ShowCuttingPlane() As String
            Get
                Return ResourceManager.GetString("ShowCuttingPlane", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property ShowDiscretePoints() As String
            Get
                Return ResourceManager.GetString("ShowDiscretePoints", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property ShowDistributedLoad() As String
            Get
                Return ResourceManager.GetString("ShowDistributedLoad", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property ShowEntryRangeLine_LeftSide_() As String
            Get
                Return ResourceManager.GetString("ShowEntryRangeLine(LeftSide)", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property ShowExitRangeLine_RightSide_() As String
            Get
                Return ResourceManager.GetString("ShowExitRangeLine(RightSide)", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property ShowFill() As String
            Get
                Return ResourceManager.GetString("ShowFill", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property ShowFinalWaterTable() As String
            Get
                Return ResourceManager.GetString("ShowFinalWaterTable", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property ShowFOSContour() As String
            Get
                Return ResourceManager.GetString("ShowFOSContour", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property ShowGrid() As String
            Get
                Return ResourceManager.GetString("ShowGrid", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property ShowGridLines() As String
            Get
                Return ResourceManager.GetString("ShowGridLines", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property ShowGridPoints() As String
            Get
                Return ResourceManager.GetString("ShowGridPoints", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property ShowInformationHere() As String
            Get
                Return ResourceManager.GetString("ShowInformationHere", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property ShowInitialWaterTableLine() As String
            Get
                Return ResourceManager.GetString("ShowInitialWaterTableLine", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property ShowIntersectionLine() As String
            Get
                Return ResourceManager.GetString("ShowIntersectionLine", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property ShowIsoSurface() As String
            Get
                Return ResourceManager.GetString("ShowIsoSurface", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property ShowLeftBlockLines() As String
            Get
                Return ResourceManager.GetString("ShowLeftBlockLines", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property ShowLine() As String
            Get
                Return ResourceManager.GetString("ShowLine", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property ShowLineArrows() As String
            Get
                Return ResourceManager.GetString("ShowLineArrows", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property ShowLineLoad() As String
            Get
                Return ResourceManager.GetString("ShowLineLoad", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property ShowLocalSlipSurfaces() As String
            Get
                Return ResourceManager.GetString("ShowLocalSlipSurfaces", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property ShowMajorGrid() As String
            Get
                Return ResourceManager.GetString("ShowMajorGrid", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property ShowMajorGridLine() As String
            Get
                Return ResourceManager.GetString("ShowMajorGridLine", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property ShowMaterialsLegend() As String
            Get
                Return ResourceManager.GetString("ShowMaterialsLegend", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property ShowMeshes() As String
            Get
                Return ResourceManager.GetString("ShowMeshes", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property ShowMinimumSlipSurface() As String
            Get
                Return ResourceManager.GetString("ShowMinimumSlipSurface", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property ShowMinorGridLine() As String
            Get
                Return ResourceManager.GetString("ShowMinorGridLine", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property ShowModelInformationLegend() As String
            Get
                Return ResourceManager.GetString("ShowModelInformationLegend", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property ShowNodeLegend() As String
            Get
                Return ResourceManager.GetString("ShowNodeLegend", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property ShowNodeNumber() As String
            Get
                Return ResourceManager.GetString("ShowNodeNumber", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property ShowNonconvergedSlipSurfaces() As String
            Get
                Return ResourceManager.GetString("ShowNonconvergedSlipSurfaces", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property ShowOnlyNullValues() As String
            Get
                Return ResourceManager.GetString("ShowOnlyNullValues", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property ShowOnlyOverlappedValues() As String
            Get
                Return ResourceManager.GetString("ShowOnlyOverlappedValues", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property ShowPiezometricLine() As String
            Get
                Return ResourceManager.GetString("ShowPiezometricLine", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property ShowPoint() As String
            Get
                Return ResourceManager.GetString("ShowPoint", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property ShowPointOnTheCanvas() As String
            Get
                Return ResourceManager.GetString("ShowPointOnTheCanvas", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property ShowPointValueContour() As String
            Get
                Return ResourceManager.GetString("ShowPointValueContour", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property ShowRegion() As String
            Get
                Return ResourceManager.GetString("ShowRegion", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property ShowRegionBoundaries() As String
            Get
                Return ResourceManager.GetString("ShowRegionBoundaries", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property ShowRegionContours() As String
            Get
                Return ResourceManager.GetString("ShowRegionContours", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property ShowRegionCrosses() As String
            Get
                Return ResourceManager.GetString("ShowRegionCrosses", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property ShowRegionNodes() As String
            Get
                Return ResourceManager.GetString("ShowRegionNodes", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property ShowResultsLegend() As String
            Get
                Return ResourceManager.GetString("ShowResultsLegend", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property ShowRFEMContour() As String
            Get
                Return ResourceManager.GetString("ShowRFEMContour", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property ShowRightBlockLines() As String
            Get
                Return ResourceManager.GetString("ShowRightBlockLines", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property ShowSearchBoundary() As String
            Get
                Return ResourceManager.GetString("ShowSearchBoundary", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property ShowSearchGridLines() As String
            Get
                Return ResourceManager.GetString("ShowSearchGridLines", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property ShowSearchRadiusLines() As String
            Get
                Return ResourceManager.GetString("ShowSearchRadiusLines", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property ShowSliceLayer() As String
            Get
                Return ResourceManager.GetString("ShowSliceLayer", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property ShowSlices() As String
            Get
                Return ResourceManager.GetString("ShowSlices", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property ShowSlices1() As String
            Get
                Return ResourceManager.GetString("ShowSlices1", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property ShowSlicingControlBox() As String
            Get
                Return ResourceManager.GetString("ShowSlicingControlBox", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property ShowSlipSurfaceLine() As String
            Get
                Return ResourceManager.GetString("ShowSlipSurfaceLine", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property ShowSlopeLimitSymbols() As String
            Get
                Return ResourceManager.GetString("ShowSlopeLimitSymbols", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property ShowSquare() As String
            Get
                Return ResourceManager.GetString("ShowSquare", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property ShowStreamtraceTime() As String
            Get
                Return ResourceManager.GetString("ShowStreamtraceTime", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property ShowSupportForceDistribution() As String
            Get
                Return ResourceManager.GetString("ShowSupportForceDistribution", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property ShowSupportLine() As String
            Get
                Return ResourceManager.GetString("ShowSupportLine", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property ShowSurfaceTranslucency() As String
            Get
                Return ResourceManager.GetString("ShowSurfaceTranslucency", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property ShowSurfaceTranslucency1() As String
            Get
                Return ResourceManager.GetString("ShowSurfaceTranslucency1", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property ShowTensionCrackLine() As String
            Get
                Return ResourceManager.GetString("ShowTensionCrackLine", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property ShowTensionCrackTexture() As String
            Get
                Return ResourceManager.GetString("ShowTensionCrackTexture", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property ShowTextBox() As String
            Get
                Return ResourceManager.GetString("ShowTextBox", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property ShowTransientModelTimeStamp() As String
            Get
                Return ResourceManager.GetString("ShowTransientModelTimeStamp", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property ShowTranslucency() As String
            Get
                Return ResourceManager.GetString("ShowTranslucency", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property ShowTranslucency1() As String
            Get
                Return ResourceManager.GetString("ShowTranslucency1", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property ShowTranslucency2() As String
            Get
                Return ResourceManager.GetString("ShowTranslucency2", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property ShowTrialSlipSurfaces() As String
            Get
                Return ResourceManager.GetString("ShowTrialSlipSurfaces", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property ShowVectorLayer() As String
            Get
                Return ResourceManager.GetString("ShowVectorLayer", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property ShowVolumeLegend() As String
            Get
                Return ResourceManager.GetString("ShowVolumeLegend", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property ShowWaterTable() As String
            Get
                Return ResourceManager.GetString("ShowWaterTable", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property ShowWaterTableCalculated() As String
            Get
                Return ResourceManager.GetString("ShowWaterTableCalculated", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property ShowWaterTableSurface() As String
            Get
                Return ResourceManager.GetString("ShowWaterTableSurface", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property ShowWellLine() As String
            Get
                Return ResourceManager.GetString("ShowWellLine", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Side2dCholeskyDecompositionOfSideCovarianceMatrixBBHasMaximumRelativeErrorOf_param1_() As String
            Get
                Return ResourceManager.GetString("Side2dCholeskyDecompositionOfSideCovarianceMatrixBBHasMaximumRelativeErrorOf{param1}", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property SideFunctionSettings() As String
            Get
                Return ResourceManager.GetString("SideFunctionSettings", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property SidewallSurfaceArea() As String
            Get
                Return ResourceManager.GetString("SidewallSurfaceArea", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property SinceLastEdit() As String
            Get
                Return ResourceManager.GetString("SinceLastEdit", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property SingleColor() As String
            Get
                Return ResourceManager.GetString("SingleColor", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property SingleColor1() As String
            Get
                Return ResourceManager.GetString("SingleColor1", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property SinglePoint() As String
            Get
                Return ResourceManager.GetString("SinglePoint", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Sink_SourceData() As String
            Get
                Return ResourceManager.GetString("Sink/SourceData", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property SinkSourceOption() As String
            Get
                Return ResourceManager.GetString("SinkSourceOption", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property SinkUnit() As String
            Get
                Return ResourceManager.GetString("SinkUnit", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Size() As String
            Get
                Return ResourceManager.GetString("Size", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property SizeFactors() As String
            Get
                Return ResourceManager.GetString("SizeFactors", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property SkemptonFunctionDatabase() As String
            Get
                Return ResourceManager.GetString("SkemptonFunctionDatabase", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property SkemptonFunctionDataMustHaveAtLeast2Points() As String
            Get
                Return ResourceManager.GetString("SkemptonFunctionDataMustHaveAtLeast2Points", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property SkemptonFunctionHasBeenLoaded() As String
            Get
                Return ResourceManager.GetString("SkemptonFunctionHasBeenLoaded", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property SkemptonFunctionManager() As String
            Get
                Return ResourceManager.GetString("SkemptonFunctionManager", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property SkemptonFunctionManager1() As String
            Get
                Return ResourceManager.GetString("SkemptonFunctionManager1", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property SliceCoordinate() As String
            Get
                Return ResourceManager.GetString("SliceCoordinate", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property SliceCoordinateX() As String
            Get
                Return ResourceManager.GetString("SliceCoordinateX", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property SliceCoordinateY() As String
            Get
                Return ResourceManager.GetString("SliceCoordinateY", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property SliceDirection() As String
            Get
                Return ResourceManager.GetString("SliceDirection", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property SliceInformation() As String
            Get
                Return ResourceManager.GetString("SliceInformation", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property SliceInformation1() As String
            Get
                Return ResourceManager.GetString("SliceInformation1", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property SliceMassInformation() As String
            Get
                Return ResourceManager.GetString("SliceMassInformation", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property SliceNumberFromLeftToRight() As String
            Get
                Return ResourceManager.GetString("SliceNumberFromLeftToRight", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property SlicingSettings() As String
            Get
                Return ResourceManager.GetString("SlicingSettings", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property SlidingMassExplosionSettings() As String
            Get
                Return ResourceManager.GetString("SlidingMassExplosionSettings", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property SlidingMassGridLineColor() As String
            Get
                Return ResourceManager.GetString("SlidingMassGridLineColor", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property SlipLength() As String
            Get
                Return ResourceManager.GetString("SlipLength", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Slips() As String
            Get
                Return ResourceManager.GetString("Slips", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property SlipShape() As String
            Get
                Return ResourceManager.GetString("SlipShape", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property SlipSurface() As String
            Get
                Return ResourceManager.GetString("SlipSurface", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property SlipSurface_() As String
            Get
                Return ResourceManager.GetString("SlipSurface#", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property SlipSurface1() As String
            Get
                Return ResourceManager.GetString("SlipSurface1", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property SlipSurfaceEntryAndExit() As String
            Get
                Return ResourceManager.GetString("SlipSurfaceEntryAndExit", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property SlipSurfaceLineStroke() As String
            Get
                Return ResourceManager.GetString("SlipSurfaceLineStroke", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property SlipSurfacePoints() As String
            Get
                Return ResourceManager.GetString("SlipSurfacePoints", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property SlipSurfaces() As String
            Get
                Return ResourceManager.GetString("SlipSurfaces", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property SlipSurfaces1() As String
            Get
                Return ResourceManager.GetString("SlipSurfaces1", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property SlipSurfaces2() As String
            Get
                Return ResourceManager.GetString("SlipSurfaces2", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property SlipSurfaceSegmentAngle() As String
            Get
                Return ResourceManager.GetString("SlipSurfaceSegmentAngle", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property SlipSurfaceSegmentAngleDeg() As String
            Get
                Return ResourceManager.GetString("SlipSurfaceSegmentAngleDeg", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property SlipSurfaceSettings() As String
            Get
                Return ResourceManager.GetString("SlipSurfaceSettings", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property SlopeAngle() As String
            Get
                Return ResourceManager.GetString("SlopeAngle", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property SlopeAngle1() As String
            Get
                Return ResourceManager.GetString("SlopeAngle1", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property SlopeFace() As String
            Get
                Return ResourceManager.GetString("SlopeFace", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property SlopeGrid() As String
            Get
                Return ResourceManager.GetString("SlopeGrid", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property SlopeLimits() As String
            Get
                Return ResourceManager.GetString("SlopeLimits", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property SlopeLimits1() As String
            Get
                Return ResourceManager.GetString("SlopeLimits1", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property SlopeRadius() As String
            Get
                Return ResourceManager.GetString("SlopeRadius", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property SlopeSearch() As String
            Get
                Return ResourceManager.GetString("SlopeSearch", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property SlopeSearchOption() As String
            Get
                Return ResourceManager.GetString("SlopeSearchOption", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property SlopeTriangle1() As String
            Get
                Return ResourceManager.GetString("SlopeTriangle1", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property slpUtilitiesGenerateRandomField() As String
            Get
                Return ResourceManager.GetString("slpUtilitiesGenerateRandomField", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property slpUtilitiesGenerateRandomSVFluxField() As String
            Get
                Return ResourceManager.GetString("slpUtilitiesGenerateRandomSVFluxField", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Smooth() As String
            Get
                Return ResourceManager.GetString("Smooth", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property SnapAbove() As String
            Get
                Return ResourceManager.GetString("SnapAbove", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property SnapAbove1() As String
            Get
                Return ResourceManager.GetString("SnapAbove1", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property SnapAll() As String
            Get
                Return ResourceManager.GetString("SnapAll", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property SnapBelow() As String
            Get
                Return ResourceManager.GetString("SnapBelow", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property SnapBelow1() As String
            Get
                Return ResourceManager.GetString("SnapBelow1", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property SnapOff() As String
            Get
                Return ResourceManager.GetString("SnapOff", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Snapping() As String
            Get
                Return ResourceManager.GetString("Snapping", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Snapping1() As String
            Get
                Return ResourceManager.GetString("Snapping1", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Snow() As String
            Get
                Return ResourceManager.GetString("Snow", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property SnowCompaction() As String
            Get
                Return ResourceManager.GetString("SnowCompaction", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property SnowCoverProperties() As String
            Get
                Return ResourceManager.GetString("SnowCoverProperties", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property SnowDensity() As String
            Get
                Return ResourceManager.GetString("SnowDensity", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property SnowDensityData() As String
            Get
                Return ResourceManager.GetString("SnowDensityData", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property SnowDensityExpression() As String
            Get
                Return ResourceManager.GetString("SnowDensityExpression", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property SnowDensityVariable() As String
            Get
                Return ResourceManager.GetString("SnowDensityVariable", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property SnowDepth() As String
            Get
                Return ResourceManager.GetString("SnowDepth", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property SnowDepthData() As String
            Get
                Return ResourceManager.GetString("SnowDepthData", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property SnowDepthExpression() As String
            Get
                Return ResourceManager.GetString("SnowDepthExpression", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property SnowDepthWithLocationXY() As String
            Get
                Return ResourceManager.GetString("SnowDepthWithLocationXY", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property SnowDepthWithLocationXYZ() As String
            Get
                Return ResourceManager.GetString("SnowDepthWithLocationXYZ", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property SnowDepthWithTimeLocationXY() As String
            Get
                Return ResourceManager.GetString("SnowDepthWithTimeLocationXY", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property SnowDepthWithTimeLocationXYZ() As String
            Get
                Return ResourceManager.GetString("SnowDepthWithTimeLocationXYZ", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property SnowDesityRangeFrom_param1_to_param2_() As String
            Get
                Return ResourceManager.GetString("SnowDesityRangeFrom{param1}to{param2}", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property SnowMelt() As String
            Get
                Return ResourceManager.GetString("SnowMelt", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property SnowMeltFactorMustBeRangesFrom_param1_to_param2_() As String
            Get
                Return ResourceManager.GetString("SnowMeltFactorMustBeRangesFrom{param1}to{param2}", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property SnowMeltingTemperatureMustBeRangesFrom_param1_to_param2_() As String
            Get
                Return ResourceManager.GetString("SnowMeltingTemperatureMustBeRangesFrom{param1}to{param2}", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property SnowPrecipitation() As String
            Get
                Return ResourceManager.GetString("SnowPrecipitation", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property SnowPrecipitationConstant() As String
            Get
                Return ResourceManager.GetString("SnowPrecipitationConstant", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property SnowPrecipitationData() As String
            Get
                Return ResourceManager.GetString("SnowPrecipitationData", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property SnowPrecipitationExpression() As String
            Get
                Return ResourceManager.GetString("SnowPrecipitationExpression", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property SnowThermalConductivity() As String
            Get
                Return ResourceManager.GetString("SnowThermalConductivity", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property SoftwareLicenseActivationSuccessful() As String
            Get
                Return ResourceManager.GetString("SoftwareLicenseActivationSuccessful", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Soil() As String
            Get
                Return ResourceManager.GetString("Soil", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Soil1() As String
            Get
                Return ResourceManager.GetString("Soil1", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property SoilCounter() As String
            Get
                Return ResourceManager.GetString("SoilCounter", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property SoilCounter1() As String
            Get
                Return ResourceManager.GetString("SoilCounter1", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property SoilDryDensity() As String
            Get
                Return ResourceManager.GetString("SoilDryDensity", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property SoilDryDensityIsRequiredToCalculateThermalConductivityOfNaturalSoil() As String
            Get
                Return ResourceManager.GetString("SoilDryDensityIsRequiredToCalculateThermalConductivityOfNaturalSoil", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property SoilNail() As String
            Get
                Return ResourceManager.GetString("SoilNail", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property SoilQuartzContentIsRequiredToCalculateSolidPhaseThermalConductivity() As String
            Get
                Return ResourceManager.GetString("SoilQuartzContentIsRequiredToCalculateSolidPhaseThermalConductivity", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property SoilsFound() As String
            Get
                Return ResourceManager.GetString("SoilsFound", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property SoilSuction() As String
            Get
                Return ResourceManager.GetString("SoilSuction", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property SoilSuction1() As String
            Get
                Return ResourceManager.GetString("SoilSuction1", resourceCulture)
            End Get
        End Property
    End Class
End Namespace
