Namespace My.Resources

    Partial Friend Class SVCStrings

        Friend Shared ReadOnly Property TR_DisplayConsolidationOption() As String
            Get
                Return ResourceManager.GetString("TR_DisplayConsolidationOption", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_DisplayFluxSectionLabel() As String
            Get
                Return ResourceManager.GetString("TR_DisplayFluxSectionLabel", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_DisplayGroup() As String
            Get
                Return ResourceManager.GetString("TR_DisplayGroup", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_DisplayNagScreen() As String
            Get
                Return ResourceManager.GetString("TR_DisplayNagScreen", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_DisplayOptions() As String
            Get
                Return ResourceManager.GetString("TR_DisplayOptions", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_DisplayRange() As String
            Get
                Return ResourceManager.GetString("TR_DisplayRange", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_DisplayTheTutorSiderbar() As String
            Get
                Return ResourceManager.GetString("TR_DisplayTheTutorSiderbar", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_DisplayThisMessageAgain() As String
            Get
                Return ResourceManager.GetString("TR_DisplayThisMessageAgain", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_DisplayThisMessageEverytimeaDatFileIsNotTurnedOn() As String
            Get
                Return ResourceManager.GetString("TR_DisplayThisMessageEverytimeaDatFileIsNotTurnedOn", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_DisplayWarningsDuringBatchRun() As String
            Get
                Return ResourceManager.GetString("TR_DisplayWarningsDuringBatchRun", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_DisplayWaterTableLine() As String
            Get
                Return ResourceManager.GetString("TR_DisplayWaterTableLine", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_DispX() As String
            Get
                Return ResourceManager.GetString("TR_DispX", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_DispY() As String
            Get
                Return ResourceManager.GetString("TR_DispY", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_DispZ() As String
            Get
                Return ResourceManager.GetString("TR_DispZ", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_DissolvedSoluteType() As String
            Get
                Return ResourceManager.GetString("TR_DissolvedSoluteType", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_DistanceBetweenBolts() As String
            Get
                Return ResourceManager.GetString("TR_DistanceBetweenBolts", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_DistanceGraph() As String
            Get
                Return ResourceManager.GetString("TR_DistanceGraph", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_DistributedLoad() As String
            Get
                Return ResourceManager.GetString("TR_DistributedLoad", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_DistributedLoadOnRegion_param1_() As String
            Get
                Return ResourceManager.GetString("TR_DistributedLoadOnRegion{param1}", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_DistributionCoefficient() As String
            Get
                Return ResourceManager.GetString("TR_DistributionCoefficient", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_DistributionLoadProbabilisticParameters() As String
            Get
                Return ResourceManager.GetString("TR_DistributionLoadProbabilisticParameters", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_DockModelPreview() As String
            Get
                Return ResourceManager.GetString("TR_DockModelPreview", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_DodecahedronFilled() As String
            Get
                Return ResourceManager.GetString("TR_DodecahedronFilled", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_DodecahedronOutline() As String
            Get
                Return ResourceManager.GetString("TR_DodecahedronOutline", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_doesnotfallwithinthemodelgeometry() As String
            Get
                Return ResourceManager.GetString("TR_doesnotfallwithinthemodelgeometry", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Dominant() As String
            Get
                Return ResourceManager.GetString("TR_Dominant", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Done() As String
            Get
                Return ResourceManager.GetString("TR_Done", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_DoNotAlterExistingRegionsIfPossible() As String
            Get
                Return ResourceManager.GetString("TR_DoNotAlterExistingRegionsIfPossible", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_DoNotDisplayThisDialogOnStartup() As String
            Get
                Return ResourceManager.GetString("TR_DoNotDisplayThisDialogOnStartup", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_DonotDownload() As String
            Get
                Return ResourceManager.GetString("TR_DonotDownload", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_DoNotRerunIfAlreadySolved() As String
            Get
                Return ResourceManager.GetString("TR_DoNotRerunIfAlreadySolved", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_DoNotShowMeshNodeIDsIfTotalNumberofNodesGreaterThan() As String
            Get
                Return ResourceManager.GetString("TR_DoNotShowMeshNodeIDsIfTotalNumberofNodesGreaterThan", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_DoNotShowThisWarningMessageAgainForThisSession() As String
            Get
                Return ResourceManager.GetString("TR_DoNotShowThisWarningMessageAgainForThisSession", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_doublecheckthebodyloadcoefficient() As String
            Get
                Return ResourceManager.GetString("TR_doublecheckthebodyloadcoefficient", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_DoublePorosityDoublePermeabilityGroundwater() As String
            Get
                Return ResourceManager.GetString("TR_DoublePorosityDoublePermeabilityGroundwater", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Down() As String
            Get
                Return ResourceManager.GetString("TR_Down", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_DownloadAll() As String
            Get
                Return ResourceManager.GetString("TR_DownloadAll", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_DownloadAllProjects() As String
            Get
                Return ResourceManager.GetString("TR_DownloadAllProjects", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_DownloadCompleted() As String
            Get
                Return ResourceManager.GetString("TR_DownloadCompleted", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_DownloadExamples() As String
            Get
                Return ResourceManager.GetString("TR_DownloadExamples", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_DownloadFEHM() As String
            Get
                Return ResourceManager.GetString("TR_DownloadFEHM", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_DownloadFromWebsite() As String
            Get
                Return ResourceManager.GetString("TR_DownloadFromWebsite", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_downloadmodels() As String
            Get
                Return ResourceManager.GetString("TR_downloadmodels", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_DownloadSelectedModels() As String
            Get
                Return ResourceManager.GetString("TR_DownloadSelectedModels", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_DownloadSelectedProject() As String
            Get
                Return ResourceManager.GetString("TR_DownloadSelectedProject", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_DoYouWantToEditTheMeshSpacing() As String
            Get
                Return ResourceManager.GetString("TR_DoYouWantToEditTheMeshSpacing", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_DoyouwanttohaveGraphscreatedfortheimportedPiezoconePenetrometersPiezometers() As String
            Get
                Return ResourceManager.GetString("TR_DoyouwanttohaveGraphscreatedfortheimportedPiezoconePenetrometersPiezometers", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_DoYouWantToKeepExistingDataPoints() As String
            Get
                Return ResourceManager.GetString("TR_DoYouWantToKeepExistingDataPoints", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Doyouwanttooverwritetheexistingdata() As String
            Get
                Return ResourceManager.GetString("TR_Doyouwanttooverwritetheexistingdata", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_DoYouWishToDeleteSurface_param1_AtThisTime() As String
            Get
                Return ResourceManager.GetString("TR_DoYouWishToDeleteSurface{param1}AtThisTime", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Doyouwishtoimportthenonmeshdataintoregionsnow() As String
            Get
                Return ResourceManager.GetString("TR_Doyouwishtoimportthenonmeshdataintoregionsnow", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Doyouwishtoimportthese() As String
            Get
                Return ResourceManager.GetString("TR_Doyouwishtoimportthese", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Draping() As String
            Get
                Return ResourceManager.GetString("TR_Draping", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Draw() As String
            Get
                Return ResourceManager.GetString("TR_Draw", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_DrawArcStepOne() As String
            Get
                Return ResourceManager.GetString("TR_DrawArcStepOne", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_DrawArcStepThree() As String
            Get
                Return ResourceManager.GetString("TR_DrawArcStepThree", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_DrawArcStepTwo() As String
            Get
                Return ResourceManager.GetString("TR_DrawArcStepTwo", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_DrawAxisPoint() As String
            Get
                Return ResourceManager.GetString("TR_DrawAxisPoint", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_DrawBlock() As String
            Get
                Return ResourceManager.GetString("TR_DrawBlock", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_DrawBlockPoints() As String
            Get
                Return ResourceManager.GetString("TR_DrawBlockPoints", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_DrawBoundaryOn() As String
            Get
                Return ResourceManager.GetString("TR_DrawBoundaryOn", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_DrawCenterAndRadius() As String
            Get
                Return ResourceManager.GetString("TR_DrawCenterAndRadius", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_DrawCircleStepOne() As String
            Get
                Return ResourceManager.GetString("TR_DrawCircleStepOne", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_DrawCircleStepTwo() As String
            Get
                Return ResourceManager.GetString("TR_DrawCircleStepTwo", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_DrawCreaseLine() As String
            Get
                Return ResourceManager.GetString("TR_DrawCreaseLine", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_DrawCreaseLineClickonceforeachpointinthecreaselineanddoubleclicktoclosethecreaseline() As String
            Get
                Return ResourceManager.GetString("TR_DrawCreaseLineClickonceforeachpointinthecreaselineanddoubleclicktoclosethecreaseli" &
                        "ne", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_DrawCustomSlice() As String
            Get
                Return ResourceManager.GetString("TR_DrawCustomSlice", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_DrawDiscretePoints() As String
            Get
                Return ResourceManager.GetString("TR_DrawDiscretePoints", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_DrawDistributedLoad() As String
            Get
                Return ResourceManager.GetString("TR_DrawDistributedLoad", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_DrawEntry() As String
            Get
                Return ResourceManager.GetString("TR_DrawEntry", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_DrawEntryAndExit() As String
            Get
                Return ResourceManager.GetString("TR_DrawEntryAndExit", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_DrawExit() As String
            Get
                Return ResourceManager.GetString("TR_DrawExit", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_DrawFluxSectionLine() As String
            Get
                Return ResourceManager.GetString("TR_DrawFluxSectionLine", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_DrawGrid() As String
            Get
                Return ResourceManager.GetString("TR_DrawGrid", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_DrawIn2D() As String
            Get
                Return ResourceManager.GetString("TR_DrawIn2D", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_DrawIn3D() As String
            Get
                Return ResourceManager.GetString("TR_DrawIn3D", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_DrawInitialWaterTable() As String
            Get
                Return ResourceManager.GetString("TR_DrawInitialWaterTable", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_DrawInternalBoundary() As String
            Get
                Return ResourceManager.GetString("TR_DrawInternalBoundary", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_DrawInternalBoundaryClickonceforeachpointintheinternalboundaryanddoubleclicktoclosetheinternalboundary() As String
            Get
                Return ResourceManager.GetString("TR_DrawInternalBoundaryClickonceforeachpointintheinternalboundaryanddoubleclicktoclose" &
                        "theinternalboundary", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_DrawLeftBlock() As String
            Get
                Return ResourceManager.GetString("TR_DrawLeftBlock", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_DrawLine() As String
            Get
                Return ResourceManager.GetString("TR_DrawLine", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_DrawLinearSegments() As String
            Get
                Return ResourceManager.GetString("TR_DrawLinearSegments", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_DrawLineEndPoint() As String
            Get
                Return ResourceManager.GetString("TR_DrawLineEndPoint", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_DrawLineLoad() As String
            Get
                Return ResourceManager.GetString("TR_DrawLineLoad", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_DrawLineStartPoint() As String
            Get
                Return ResourceManager.GetString("TR_DrawLineStartPoint", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_DrawMeasurementStepOne() As String
            Get
                Return ResourceManager.GetString("TR_DrawMeasurementStepOne", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_DrawMeasurementStepThree() As String
            Get
                Return ResourceManager.GetString("TR_DrawMeasurementStepThree", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_DrawMeasurementStepTwo() As String
            Get
                Return ResourceManager.GetString("TR_DrawMeasurementStepTwo", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_DrawMeshLine() As String
            Get
                Return ResourceManager.GetString("TR_DrawMeshLine", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_DrawMeshLineClickonceforeachpointinthemeshlineanddoubleclicktoclosethemeshline() As String
            Get
                Return ResourceManager.GetString("TR_DrawMeshLineClickonceforeachpointinthemeshlineanddoubleclicktoclosethemeshline", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_DrawMeshLines() As String
            Get
                Return ResourceManager.GetString("TR_DrawMeshLines", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_DrawMeshTriangles() As String
            Get
                Return ResourceManager.GetString("TR_DrawMeshTriangles", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Drawn() As String
            Get
                Return ResourceManager.GetString("TR_Drawn", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_DrawOnePoint() As String
            Get
                Return ResourceManager.GetString("TR_DrawOnePoint", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_DrawPlane() As String
            Get
                Return ResourceManager.GetString("TR_DrawPlane", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_DrawPlane1() As String
            Get
                Return ResourceManager.GetString("TR_DrawPlane1", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_DrawPlane2() As String
            Get
                Return ResourceManager.GetString("TR_DrawPlane2", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_DrawPlane3() As String
            Get
                Return ResourceManager.GetString("TR_DrawPlane3", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_DrawPlaneDip1() As String
            Get
                Return ResourceManager.GetString("TR_DrawPlaneDip1", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_DrawPlaneDip2() As String
            Get
                Return ResourceManager.GetString("TR_DrawPlaneDip2", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_DrawPlaneDip3() As String
            Get
                Return ResourceManager.GetString("TR_DrawPlaneDip3", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_DrawPlanes() As String
            Get
                Return ResourceManager.GetString("TR_DrawPlanes", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_DrawPlotsOn() As String
            Get
                Return ResourceManager.GetString("TR_DrawPlotsOn", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_DrawPoint() As String
            Get
                Return ResourceManager.GetString("TR_DrawPoint", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_DrawPointMOfN() As String
            Get
                Return ResourceManager.GetString("TR_DrawPointMOfN", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_DrawPoints() As String
            Get
                Return ResourceManager.GetString("TR_DrawPoints", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_DrawPolyline() As String
            Get
                Return ResourceManager.GetString("TR_DrawPolyline", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_DrawPosition() As String
            Get
                Return ResourceManager.GetString("TR_DrawPosition", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_DrawRectangle1() As String
            Get
                Return ResourceManager.GetString("TR_DrawRectangle1", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_DrawRectangle2() As String
            Get
                Return ResourceManager.GetString("TR_DrawRectangle2", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_DrawRightBlock() As String
            Get
                Return ResourceManager.GetString("TR_DrawRightBlock", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_DrawRiver() As String
            Get
                Return ResourceManager.GetString("TR_DrawRiver", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_DrawSearchGridStepOne() As String
            Get
                Return ResourceManager.GetString("TR_DrawSearchGridStepOne", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_DrawSearchGridStepTwo() As String
            Get
                Return ResourceManager.GetString("TR_DrawSearchGridStepTwo", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_DrawSegment() As String
            Get
                Return ResourceManager.GetString("TR_DrawSegment", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_DrawSupportGeometry() As String
            Get
                Return ResourceManager.GetString("TR_DrawSupportGeometry", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_DrawTangent() As String
            Get
                Return ResourceManager.GetString("TR_DrawTangent", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_DrawTangentStepOne() As String
            Get
                Return ResourceManager.GetString("TR_DrawTangentStepOne", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_DrawTangentStepTwo() As String
            Get
                Return ResourceManager.GetString("TR_DrawTangentStepTwo", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_DrawTheRegionBoundariesOnTheCanvas() As String
            Get
                Return ResourceManager.GetString("TR_DrawTheRegionBoundariesOnTheCanvas", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_DrawTheRegionFillOnTheCanvas() As String
            Get
                Return ResourceManager.GetString("TR_DrawTheRegionFillOnTheCanvas", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_DrawThreePoint() As String
            Get
                Return ResourceManager.GetString("TR_DrawThreePoint", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_DrawThreePoint1() As String
            Get
                Return ResourceManager.GetString("TR_DrawThreePoint1", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_DrawThreePoint2() As String
            Get
                Return ResourceManager.GetString("TR_DrawThreePoint2", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_DrawThreePoint3() As String
            Get
                Return ResourceManager.GetString("TR_DrawThreePoint3", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_DrawTranslationStepOne() As String
            Get
                Return ResourceManager.GetString("TR_DrawTranslationStepOne", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_DrawTranslationStepTwo() As String
            Get
                Return ResourceManager.GetString("TR_DrawTranslationStepTwo", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_DrawTunnel() As String
            Get
                Return ResourceManager.GetString("TR_DrawTunnel", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_DrawWaterTable() As String
            Get
                Return ResourceManager.GetString("TR_DrawWaterTable", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_DrawWedge() As String
            Get
                Return ResourceManager.GetString("TR_DrawWedge", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_DrawWell() As String
            Get
                Return ResourceManager.GetString("TR_DrawWell", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Drawwellclickapointtoselectthewelllocation() As String
            Get
                Return ResourceManager.GetString("TR_Drawwellclickapointtoselectthewelllocation", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_DryDensitypd() As String
            Get
                Return ResourceManager.GetString("TR_DryDensitypd", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_DualPowerFunction() As String
            Get
                Return ResourceManager.GetString("TR_DualPowerFunction", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Duplicate() As String
            Get
                Return ResourceManager.GetString("TR_Duplicate", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_DuplicateDataIn_param1_TableValues() As String
            Get
                Return ResourceManager.GetString("TR_DuplicateDataIn{param1}TableValues", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_DuplicateDataPointsSaved() As String
            Get
                Return ResourceManager.GetString("TR_DuplicateDataPointsSaved", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_DuplicateDataPointsWillNotBeSaved() As String
            Get
                Return ResourceManager.GetString("TR_DuplicateDataPointsWillNotBeSaved", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_DuplicatedMaterialName_param1_() As String
            Get
                Return ResourceManager.GetString("TR_DuplicatedMaterialName{param1}", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_DuplicateEntryFound() As String
            Get
                Return ResourceManager.GetString("TR_DuplicateEntryFound", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_DuplicateTimeEntries() As String
            Get
                Return ResourceManager.GetString("TR_DuplicateTimeEntries", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_DuplicateTimeEntriesAreNotAllowedPleaseCheckTheTime() As String
            Get
                Return ResourceManager.GetString("TR_DuplicateTimeEntriesAreNotAllowedPleaseCheckTheTime", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_DuplicateTitle() As String
            Get
                Return ResourceManager.GetString("TR_DuplicateTitle", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Duration() As String
            Get
                Return ResourceManager.GetString("TR_Duration", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_DXFGeometry() As String
            Get
                Return ResourceManager.GetString("TR_DXFGeometry", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_DXFGeometryPreview() As String
            Get
                Return ResourceManager.GetString("TR_DXFGeometryPreview", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_DXFImport() As String
            Get
                Return ResourceManager.GetString("TR_DXFImport", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_DynamicProgramming() As String
            Get
                Return ResourceManager.GetString("TR_DynamicProgramming", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Dynamics() As String
            Get
                Return ResourceManager.GetString("TR_Dynamics", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_DynamicsInput() As String
            Get
                Return ResourceManager.GetString("TR_DynamicsInput", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_DynamicsOutput() As String
            Get
                Return ResourceManager.GetString("TR_DynamicsOutput", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_DynamicsResultsFile() As String
            Get
                Return ResourceManager.GetString("TR_DynamicsResultsFile", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_DynamicViscosity() As String
            Get
                Return ResourceManager.GetString("TR_DynamicViscosity", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Edit() As String
            Get
                Return ResourceManager.GetString("TR_Edit", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_EditAllTranslucencyValues() As String
            Get
                Return ResourceManager.GetString("TR_EditAllTranslucencyValues", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_EditClimateTemperature() As String
            Get
                Return ResourceManager.GetString("TR_EditClimateTemperature", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_EditDistributedLoad() As String
            Get
                Return ResourceManager.GetString("TR_EditDistributedLoad", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_EditEvaporationProperties() As String
            Get
                Return ResourceManager.GetString("TR_EditEvaporationProperties", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_EditGeneralSlidingSurfaceProperties() As String
            Get
                Return ResourceManager.GetString("TR_EditGeneralSlidingSurfaceProperties", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_EditMesh() As String
            Get
                Return ResourceManager.GetString("TR_EditMesh", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_EditPiezometricSurfaceProperties() As String
            Get
                Return ResourceManager.GetString("TR_EditPiezometricSurfaceProperties", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_EditPoints() As String
            Get
                Return ResourceManager.GetString("TR_EditPoints", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_EditPrecipitationProperties() As String
            Get
                Return ResourceManager.GetString("TR_EditPrecipitationProperties", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_EditProperties() As String
            Get
                Return ResourceManager.GetString("TR_EditProperties", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_EditPWPInitialConditions() As String
            Get
                Return ResourceManager.GetString("TR_EditPWPInitialConditions", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_EditRiverLine() As String
            Get
                Return ResourceManager.GetString("TR_EditRiverLine", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_EditSlice() As String
            Get
                Return ResourceManager.GetString("TR_EditSlice", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_EditSlipSurface() As String
            Get
                Return ResourceManager.GetString("TR_EditSlipSurface", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_EditSnowCoverProperties() As String
            Get
                Return ResourceManager.GetString("TR_EditSnowCoverProperties", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_EditSupportGeometry() As String
            Get
                Return ResourceManager.GetString("TR_EditSupportGeometry", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_EditSurfaceProperties() As String
            Get
                Return ResourceManager.GetString("TR_EditSurfaceProperties", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_EditTranspirationProperties() As String
            Get
                Return ResourceManager.GetString("TR_EditTranspirationProperties", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_EditTriangles() As String
            Get
                Return ResourceManager.GetString("TR_EditTriangles", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_EditTunnelLine() As String
            Get
                Return ResourceManager.GetString("TR_EditTunnelLine", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_EditWaterTable() As String
            Get
                Return ResourceManager.GetString("TR_EditWaterTable", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_EditWaterTableProperties() As String
            Get
                Return ResourceManager.GetString("TR_EditWaterTableProperties", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_EditWellLine() As String
            Get
                Return ResourceManager.GetString("TR_EditWellLine", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_EffectiveStress() As String
            Get
                Return ResourceManager.GetString("TR_EffectiveStress", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_EffectiveStressAndPorewaterPressureVariablesFoundSelectWhichVariablesToUseInAnalysis() As String
            Get
                Return ResourceManager.GetString("TR_EffectiveStressAndPorewaterPressureVariablesFoundSelectWhichVariablesToUseInAnalysi" &
                        "s", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_EffectiveStressValue() As String
            Get
                Return ResourceManager.GetString("TR_EffectiveStressValue", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Elastic() As String
            Get
                Return ResourceManager.GetString("TR_Elastic", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ElasticModulus() As String
            Get
                Return ResourceManager.GetString("TR_ElasticModulus", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ElasticParameters() As String
            Get
                Return ResourceManager.GetString("TR_ElasticParameters", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ElementQualityWarning() As String
            Get
                Return ResourceManager.GetString("TR_ElementQualityWarning", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Elements() As String
            Get
                Return ResourceManager.GetString("TR_Elements", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ElementShapeQualityWarningMessages() As String
            Get
                Return ResourceManager.GetString("TR_ElementShapeQualityWarningMessages", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ElementType() As String
            Get
                Return ResourceManager.GetString("TR_ElementType", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Elevation() As String
            Get
                Return ResourceManager.GetString("TR_Elevation", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ElevationData() As String
            Get
                Return ResourceManager.GetString("TR_ElevationData", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ElevationRangeOption() As String
            Get
                Return ResourceManager.GetString("TR_ElevationRangeOption", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ElevationValue() As String
            Get
                Return ResourceManager.GetString("TR_ElevationValue", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Ellipsoid() As String
            Get
                Return ResourceManager.GetString("TR_Ellipsoid", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_email() As String
            Get
                Return ResourceManager.GetString("TR_email", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_EmailAddress() As String
            Get
                Return ResourceManager.GetString("TR_EmailAddress", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_EmailCannotBeEmpty() As String
            Get
                Return ResourceManager.GetString("TR_EmailCannotBeEmpty", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_EmailIsInvalid() As String
            Get
                Return ResourceManager.GetString("TR_EmailIsInvalid", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Emptyregionlist() As String
            Get
                Return ResourceManager.GetString("TR_Emptyregionlist", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Enable() As String
            Get
                Return ResourceManager.GetString("TR_Enable", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_EnableAdvancedSeismicAnalysis() As String
            Get
                Return ResourceManager.GetString("TR_EnableAdvancedSeismicAnalysis", resourceCulture)
            End Get
        End Property
    End Class
End Namespace
