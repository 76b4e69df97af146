Namespace My.Resources

    Partial Friend Class SVCStrings

        Friend Shared ReadOnly Property TR_CurrentCreaseLine() As String
            Get
                Return ResourceManager.GetString("TR_CurrentCreaseLine", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_CurrentDataType() As String
            Get
                Return ResourceManager.GetString("TR_CurrentDataType", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_CurrentFeature() As String
            Get
                Return ResourceManager.GetString("TR_CurrentFeature", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_CurrentFeatures() As String
            Get
                Return ResourceManager.GetString("TR_CurrentFeatures", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_CurrentInternalBoundary() As String
            Get
                Return ResourceManager.GetString("TR_CurrentInternalBoundary", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_CurrentLayer() As String
            Get
                Return ResourceManager.GetString("TR_CurrentLayer", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_CurrentMaterialName() As String
            Get
                Return ResourceManager.GetString("TR_CurrentMaterialName", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_CurrentMeshLine() As String
            Get
                Return ResourceManager.GetString("TR_CurrentMeshLine", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_CurrentMethod() As String
            Get
                Return ResourceManager.GetString("TR_CurrentMethod", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_CurrentPolyline() As String
            Get
                Return ResourceManager.GetString("TR_CurrentPolyline", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_CurrentRange() As String
            Get
                Return ResourceManager.GetString("TR_CurrentRange", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_CurrentRegion() As String
            Get
                Return ResourceManager.GetString("TR_CurrentRegion", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_CurrentResultsUpdate() As String
            Get
                Return ResourceManager.GetString("TR_CurrentResultsUpdate", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_CurrentSurface() As String
            Get
                Return ResourceManager.GetString("TR_CurrentSurface", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_CurveType() As String
            Get
                Return ResourceManager.GetString("TR_CurveType", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Custom() As String
            Get
                Return ResourceManager.GetString("TR_Custom", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_CustomDefinitions() As String
            Get
                Return ResourceManager.GetString("TR_CustomDefinitions", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_CustomGraphs() As String
            Get
                Return ResourceManager.GetString("TR_CustomGraphs", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_CustomizeLabels() As String
            Get
                Return ResourceManager.GetString("TR_CustomizeLabels", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_CustomizeList() As String
            Get
                Return ResourceManager.GetString("TR_CustomizeList", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_CustomMonitors() As String
            Get
                Return ResourceManager.GetString("TR_CustomMonitors", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_CustomOutputFiles() As String
            Get
                Return ResourceManager.GetString("TR_CustomOutputFiles", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_CustomPlots() As String
            Get
                Return ResourceManager.GetString("TR_CustomPlots", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_CustomReports() As String
            Get
                Return ResourceManager.GetString("TR_CustomReports", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_CustomSelect() As String
            Get
                Return ResourceManager.GetString("TR_CustomSelect", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_CustomSlice() As String
            Get
                Return ResourceManager.GetString("TR_CustomSlice", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_CustomTransferFiles() As String
            Get
                Return ResourceManager.GetString("TR_CustomTransferFiles", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_CustomVariables() As String
            Get
                Return ResourceManager.GetString("TR_CustomVariables", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Cut() As String
            Get
                Return ResourceManager.GetString("TR_Cut", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_CutoffSaturationFracture() As String
            Get
                Return ResourceManager.GetString("TR_CutoffSaturationFracture", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_CutoffSaturationMatrixRock() As String
            Get
                Return ResourceManager.GetString("TR_CutoffSaturationMatrixRock", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Cycle() As String
            Get
                Return ResourceManager.GetString("TR_Cycle", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_CycleEquals_param1_() As String
            Get
                Return ResourceManager.GetString("TR_CycleEquals{param1}", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_CycleIncrement() As String
            Get
                Return ResourceManager.GetString("TR_CycleIncrement", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_DampingRatio() As String
            Get
                Return ResourceManager.GetString("TR_DampingRatio", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Data() As String
            Get
                Return ResourceManager.GetString("TR_Data", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Data__param1_Points_() As String
            Get
                Return ResourceManager.GetString("TR_Data({param1}Points)", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_DataDisplay() As String
            Get
                Return ResourceManager.GetString("TR_DataDisplay", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_DataError() As String
            Get
                Return ResourceManager.GetString("TR_DataError", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_DatanotreadCheckifanalysiswasexecuted() As String
            Get
                Return ResourceManager.GetString("TR_DatanotreadCheckifanalysiswasexecuted", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_DatanotreadCheckifanalysiswasexecutedandResultswereopenedtoinitializedatasources() As String
            Get
                Return ResourceManager.GetString("TR_DatanotreadCheckifanalysiswasexecutedandResultswereopenedtoinitializedatasources", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_DataOptions() As String
            Get
                Return ResourceManager.GetString("TR_DataOptions", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_DataPoints() As String
            Get
                Return ResourceManager.GetString("TR_DataPoints", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_DataRange() As String
            Get
                Return ResourceManager.GetString("TR_DataRange", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Dataset() As String
            Get
                Return ResourceManager.GetString("TR_Dataset", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_DatasetLike0() As String
            Get
                Return ResourceManager.GetString("TR_DatasetLike0", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_DataSummary() As String
            Get
                Return ResourceManager.GetString("TR_DataSummary", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_DataSummarySetNotInclude() As String
            Get
                Return ResourceManager.GetString("TR_DataSummarySetNotInclude", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_DataSummaryTitleMissing() As String
            Get
                Return ResourceManager.GetString("TR_DataSummaryTitleMissing", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_DataSummaryTXTMissing() As String
            Get
                Return ResourceManager.GetString("TR_DataSummaryTXTMissing", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_DataType() As String
            Get
                Return ResourceManager.GetString("TR_DataType", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_DataVsTime() As String
            Get
                Return ResourceManager.GetString("TR_DataVsTime", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Date() As String
            Get
                Return ResourceManager.GetString("TR_Date", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_DateAtYearlyMinMeltFactor() As String
            Get
                Return ResourceManager.GetString("TR_DateAtYearlyMinMeltFactor", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_DateCompleted() As String
            Get
                Return ResourceManager.GetString("TR_DateCompleted", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_DateModelWasEntered() As String
            Get
                Return ResourceManager.GetString("TR_DateModelWasEntered", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_DatFileMissingVariable_param1_() As String
            Get
                Return ResourceManager.GetString("TR_DatFileMissingVariable{param1}", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Datum() As String
            Get
                Return ResourceManager.GetString("TR_Datum", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_days() As String
            Get
                Return ResourceManager.GetString("TR_days", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_DBBackupRestore() As String
            Get
                Return ResourceManager.GetString("TR_DBBackupRestore", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_DBFileManager() As String
            Get
                Return ResourceManager.GetString("TR_DBFileManager", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Dead() As String
            Get
                Return ResourceManager.GetString("TR_Dead", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Decay() As String
            Get
                Return ResourceManager.GetString("TR_Decay", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Default() As String
            Get
                Return ResourceManager.GetString("TR_Default", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_DefaultClimateGraphs() As String
            Get
                Return ResourceManager.GetString("TR_DefaultClimateGraphs", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_DefaultPeatsValues() As String
            Get
                Return ResourceManager.GetString("TR_DefaultPeatsValues", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_DefaultResultsHaveBeenGeneratedForThisNewFluxSection() As String
            Get
                Return ResourceManager.GetString("TR_DefaultResultsHaveBeenGeneratedForThisNewFluxSection", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Defaults() As String
            Get
                Return ResourceManager.GetString("TR_Defaults", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_defaultSurfaceX() As String
            Get
                Return ResourceManager.GetString("TR_defaultSurfaceX", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_DefaultValues() As String
            Get
                Return ResourceManager.GetString("TR_DefaultValues", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Define() As String
            Get
                Return ResourceManager.GetString("TR_Define", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_DefineBands() As String
            Get
                Return ResourceManager.GetString("TR_DefineBands", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Defined() As String
            Get
                Return ResourceManager.GetString("TR_Defined", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_DefineFOSBands() As String
            Get
                Return ResourceManager.GetString("TR_DefineFOSBands", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_DefineGridUsingImportedScatterData() As String
            Get
                Return ResourceManager.GetString("TR_DefineGridUsingImportedScatterData", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_DefineGridXAndGridYLines() As String
            Get
                Return ResourceManager.GetString("TR_DefineGridXAndGridYLines", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_DefinePolyline() As String
            Get
                Return ResourceManager.GetString("TR_DefinePolyline", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Deformation() As String
            Get
                Return ResourceManager.GetString("TR_Deformation", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_DeformationModulus() As String
            Get
                Return ResourceManager.GetString("TR_DeformationModulus", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_DeformedGroundSurfaceStaticPiezometricLevel() As String
            Get
                Return ResourceManager.GetString("TR_DeformedGroundSurfaceStaticPiezometricLevel", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_DeformedMesh() As String
            Get
                Return ResourceManager.GetString("TR_DeformedMesh", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_DeformedStaticPiezometricLevel() As String
            Get
                Return ResourceManager.GetString("TR_DeformedStaticPiezometricLevel", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_DegreeOfSaturationOfAir() As String
            Get
                Return ResourceManager.GetString("TR_DegreeOfSaturationOfAir", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_degrees() As String
            Get
                Return ResourceManager.GetString("TR_degrees", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_DegreeSaturationAirSa() As String
            Get
                Return ResourceManager.GetString("TR_DegreeSaturationAirSa", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_DegreeSaturationConstitutiveSurface() As String
            Get
                Return ResourceManager.GetString("TR_DegreeSaturationConstitutiveSurface", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_DegreeSaturationsat() As String
            Get
                Return ResourceManager.GetString("TR_DegreeSaturationsat", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Delete() As String
            Get
                Return ResourceManager.GetString("TR_Delete", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_DeleteAll() As String
            Get
                Return ResourceManager.GetString("TR_DeleteAll", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_DeleteAllDataInIndicesGrid() As String
            Get
                Return ResourceManager.GetString("TR_DeleteAllDataInIndicesGrid", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_DeleteAllDataInMeshGrid() As String
            Get
                Return ResourceManager.GetString("TR_DeleteAllDataInMeshGrid", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_DeleteAllGridPointElevations() As String
            Get
                Return ResourceManager.GetString("TR_DeleteAllGridPointElevations", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_DeleteAllIndexData() As String
            Get
                Return ResourceManager.GetString("TR_DeleteAllIndexData", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_DeleteAllMeshData() As String
            Get
                Return ResourceManager.GetString("TR_DeleteAllMeshData", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_DeleteAllQAQCFiles() As String
            Get
                Return ResourceManager.GetString("TR_DeleteAllQAQCFiles", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_DeleteAlQAQCFiles() As String
            Get
                Return ResourceManager.GetString("TR_DeleteAlQAQCFiles", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_DeleteAnalyzeIOFile() As String
            Get
                Return ResourceManager.GetString("TR_DeleteAnalyzeIOFile", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_DeleteArtArc() As String
            Get
                Return ResourceManager.GetString("TR_DeleteArtArc", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_DeleteArtArrow() As String
            Get
                Return ResourceManager.GetString("TR_DeleteArtArrow", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_DeleteArtDot() As String
            Get
                Return ResourceManager.GetString("TR_DeleteArtDot", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_DeleteArtLine() As String
            Get
                Return ResourceManager.GetString("TR_DeleteArtLine", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_DeleteArtPolygon() As String
            Get
                Return ResourceManager.GetString("TR_DeleteArtPolygon", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_DeleteArtText() As String
            Get
                Return ResourceManager.GetString("TR_DeleteArtText", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_DeleteCircle() As String
            Get
                Return ResourceManager.GetString("TR_DeleteCircle", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_DeleteCreaseLine() As String
            Get
                Return ResourceManager.GetString("TR_DeleteCreaseLine", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_DeleteDistributedLoad() As String
            Get
                Return ResourceManager.GetString("TR_DeleteDistributedLoad", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_DeleteElevations() As String
            Get
                Return ResourceManager.GetString("TR_DeleteElevations", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_DeleteFluxSectionLine() As String
            Get
                Return ResourceManager.GetString("TR_DeleteFluxSectionLine", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_DeleteInternalBoundary() As String
            Get
                Return ResourceManager.GetString("TR_DeleteInternalBoundary", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_DeleteLastStreamtrace() As String
            Get
                Return ResourceManager.GetString("TR_DeleteLastStreamtrace", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_DeleteLine() As String
            Get
                Return ResourceManager.GetString("TR_DeleteLine", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_DeleteLineLoad() As String
            Get
                Return ResourceManager.GetString("TR_DeleteLineLoad", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_DeleteMeasurement() As String
            Get
                Return ResourceManager.GetString("TR_DeleteMeasurement", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_DeleteMeshLine() As String
            Get
                Return ResourceManager.GetString("TR_DeleteMeshLine", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_DeleteOneModelSetting() As String
            Get
                Return ResourceManager.GetString("TR_DeleteOneModelSetting", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_DeleteOutputFiles() As String
            Get
                Return ResourceManager.GetString("TR_DeleteOutputFiles", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_DeletePiezometricLine() As String
            Get
                Return ResourceManager.GetString("TR_DeletePiezometricLine", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_DeletePoint() As String
            Get
                Return ResourceManager.GetString("TR_DeletePoint", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_DeletePoint_s_() As String
            Get
                Return ResourceManager.GetString("TR_DeletePoint(s)", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_DeletePointLoad() As String
            Get
                Return ResourceManager.GetString("TR_DeletePointLoad", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_DeletePoints() As String
            Get
                Return ResourceManager.GetString("TR_DeletePoints", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_DeletePolygon() As String
            Get
                Return ResourceManager.GetString("TR_DeletePolygon", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_DeletePolyline() As String
            Get
                Return ResourceManager.GetString("TR_DeletePolyline", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_DeletePondedLoad() As String
            Get
                Return ResourceManager.GetString("TR_DeletePondedLoad", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_DeleteProject() As String
            Get
                Return ResourceManager.GetString("TR_DeleteProject", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_DeleteRegion() As String
            Get
                Return ResourceManager.GetString("TR_DeleteRegion", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_DeleteRiverLine() As String
            Get
                Return ResourceManager.GetString("TR_DeleteRiverLine", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_DeleteRowIndexData() As String
            Get
                Return ResourceManager.GetString("TR_DeleteRowIndexData", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_DeleteRowMeshData() As String
            Get
                Return ResourceManager.GetString("TR_DeleteRowMeshData", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_DeleteSegment_s_() As String
            Get
                Return ResourceManager.GetString("TR_DeleteSegment(s)", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_DeleteSelectedMaterials() As String
            Get
                Return ResourceManager.GetString("TR_DeleteSelectedMaterials", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_DeleteSelectedModels() As String
            Get
                Return ResourceManager.GetString("TR_DeleteSelectedModels", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_DeleteSelectedProject() As String
            Get
                Return ResourceManager.GetString("TR_DeleteSelectedProject", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_DeleteSelectedRows() As String
            Get
                Return ResourceManager.GetString("TR_DeleteSelectedRows", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_DeleteSelectedView() As String
            Get
                Return ResourceManager.GetString("TR_DeleteSelectedView", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_DeleteSelectionQAQC() As String
            Get
                Return ResourceManager.GetString("TR_DeleteSelectionQAQC", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_DeleteSelectionQAQCFiles() As String
            Get
                Return ResourceManager.GetString("TR_DeleteSelectionQAQCFiles", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_DeleteSidewall_s_() As String
            Get
                Return ResourceManager.GetString("TR_DeleteSidewall(s)", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_DeleteSimpleCallout() As String
            Get
                Return ResourceManager.GetString("TR_DeleteSimpleCallout", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_DeleteSlipSurface() As String
            Get
                Return ResourceManager.GetString("TR_DeleteSlipSurface", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_DeleteSurface_s_() As String
            Get
                Return ResourceManager.GetString("TR_DeleteSurface(s)", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_DeleteTensionCrack() As String
            Get
                Return ResourceManager.GetString("TR_DeleteTensionCrack", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_DeleteTheSelectedPoint() As String
            Get
                Return ResourceManager.GetString("TR_DeleteTheSelectedPoint", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_DeleteTunnelLine() As String
            Get
                Return ResourceManager.GetString("TR_DeleteTunnelLine", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_DeleteWaterTable() As String
            Get
                Return ResourceManager.GetString("TR_DeleteWaterTable", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_DeleteWellLine() As String
            Get
                Return ResourceManager.GetString("TR_DeleteWellLine", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_DeletingFiles() As String
            Get
                Return ResourceManager.GetString("TR_DeletingFiles", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Delta() As String
            Get
                Return ResourceManager.GetString("TR_Delta", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Demo() As String
            Get
                Return ResourceManager.GetString("TR_Demo", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Denseratthebottom() As String
            Get
                Return ResourceManager.GetString("TR_Denseratthebottom", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Denseratthetop() As String
            Get
                Return ResourceManager.GetString("TR_Denseratthetop", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Denseratthetopandbottom() As String
            Get
                Return ResourceManager.GetString("TR_Denseratthetopandbottom", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Density() As String
            Get
                Return ResourceManager.GetString("TR_Density", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_DensityDependantFlow() As String
            Get
                Return ResourceManager.GetString("TR_DensityDependantFlow", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_DensityDependantFlowAnalysis() As String
            Get
                Return ResourceManager.GetString("TR_DensityDependantFlowAnalysis", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_DensityDependantNotAvailablePlan() As String
            Get
                Return ResourceManager.GetString("TR_DensityDependantNotAvailablePlan", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_DensityOfFluid() As String
            Get
                Return ResourceManager.GetString("TR_DensityOfFluid", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_DensityOfWater() As String
            Get
                Return ResourceManager.GetString("TR_DensityOfWater", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Deny() As String
            Get
                Return ResourceManager.GetString("TR_Deny", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_DePaPwOptions() As String
            Get
                Return ResourceManager.GetString("TR_DePaPwOptions", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_DepositionalSurfaces() As String
            Get
                Return ResourceManager.GetString("TR_DepositionalSurfaces", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_DepositionBoundaries() As String
            Get
                Return ResourceManager.GetString("TR_DepositionBoundaries", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_DepositionPoints() As String
            Get
                Return ResourceManager.GetString("TR_DepositionPoints", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Depth() As String
            Get
                Return ResourceManager.GetString("TR_Depth", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_DepthTransition() As String
            Get
                Return ResourceManager.GetString("TR_DepthTransition", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_DepthValue() As String
            Get
                Return ResourceManager.GetString("TR_DepthValue", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_DerivedFromSurfaces() As String
            Get
                Return ResourceManager.GetString("TR_DerivedFromSurfaces", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Description() As String
            Get
                Return ResourceManager.GetString("TR_Description", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_DescriptionOfTheCurrentModel() As String
            Get
                Return ResourceManager.GetString("TR_DescriptionOfTheCurrentModel", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_DeselectAll() As String
            Get
                Return ResourceManager.GetString("TR_DeselectAll", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_DesiredLevelOfConfidenceE() As String
            Get
                Return ResourceManager.GetString("TR_DesiredLevelOfConfidenceE", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_DetachOneLicense() As String
            Get
                Return ResourceManager.GetString("TR_DetachOneLicense", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_DetailedModelListWithDescription() As String
            Get
                Return ResourceManager.GetString("TR_DetailedModelListWithDescription", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Details() As String
            Get
                Return ResourceManager.GetString("TR_Details", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_DeterministicLine() As String
            Get
                Return ResourceManager.GetString("TR_DeterministicLine", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_DeviatedBoreholes() As String
            Get
                Return ResourceManager.GetString("TR_DeviatedBoreholes", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_DeVries() As String
            Get
                Return ResourceManager.GetString("TR_DeVries", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_DeVriesThermalConductivity() As String
            Get
                Return ResourceManager.GetString("TR_DeVriesThermalConductivity", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Diameter() As String
            Get
                Return ResourceManager.GetString("TR_Diameter", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Diameters() As String
            Get
                Return ResourceManager.GetString("TR_Diameters", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_DiamondFilled() As String
            Get
                Return ResourceManager.GetString("TR_DiamondFilled", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_DiamondOutline() As String
            Get
                Return ResourceManager.GetString("TR_DiamondOutline", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Difference() As String
            Get
                Return ResourceManager.GetString("TR_Difference", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Diffusion() As String
            Get
                Return ResourceManager.GetString("TR_Diffusion", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_DiffusionData() As String
            Get
                Return ResourceManager.GetString("TR_DiffusionData", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Dip() As String
            Get
                Return ResourceManager.GetString("TR_Dip", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_DipAngle() As String
            Get
                Return ResourceManager.GetString("TR_DipAngle", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_DipDirection() As String
            Get
                Return ResourceManager.GetString("TR_DipDirection", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_DirectData() As String
            Get
                Return ResourceManager.GetString("TR_DirectData", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_DirectionOfGravity() As String
            Get
                Return ResourceManager.GetString("TR_DirectionOfGravity", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_DirectShear() As String
            Get
                Return ResourceManager.GetString("TR_DirectShear", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_DirectShearEstimation() As String
            Get
                Return ResourceManager.GetString("TR_DirectShearEstimation", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_DirectShearLaboratoryData() As String
            Get
                Return ResourceManager.GetString("TR_DirectShearLaboratoryData", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_DisableUndoRedoForAcuMeshmodels() As String
            Get
                Return ResourceManager.GetString("TR_DisableUndoRedoForAcuMeshmodels", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_DisableUndoRedoForEvneRaAcuMeshModels() As String
            Get
                Return ResourceManager.GetString("TR_DisableUndoRedoForEvneRaAcuMeshModels", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_DisableUsageData() As String
            Get
                Return ResourceManager.GetString("TR_DisableUsageData", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_DiscardChangesCloseDialog() As String
            Get
                Return ResourceManager.GetString("TR_DiscardChangesCloseDialog", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_DiscardChangesCloseForm() As String
            Get
                Return ResourceManager.GetString("TR_DiscardChangesCloseForm", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_DiscontinuityMaterial() As String
            Get
                Return ResourceManager.GetString("TR_DiscontinuityMaterial", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_DiscretePoints() As String
            Get
                Return ResourceManager.GetString("TR_DiscretePoints", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_DiscretePointsInputVariable() As String
            Get
                Return ResourceManager.GetString("TR_DiscretePointsInputVariable", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_DiscretePointsPorePressure() As String
            Get
                Return ResourceManager.GetString("TR_DiscretePointsPorePressure", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Dispersion() As String
            Get
                Return ResourceManager.GetString("TR_Dispersion", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Displacement() As String
            Get
                Return ResourceManager.GetString("TR_Displacement", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_DisplacementAlongCriticalSlipSurface() As String
            Get
                Return ResourceManager.GetString("TR_DisplacementAlongCriticalSlipSurface", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_DisplacementContours() As String
            Get
                Return ResourceManager.GetString("TR_DisplacementContours", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_DisplacementLabel() As String
            Get
                Return ResourceManager.GetString("TR_DisplacementLabel", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Displacements() As String
            Get
                Return ResourceManager.GetString("TR_Displacements", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_DisplacementVsLambda() As String
            Get
                Return ResourceManager.GetString("TR_DisplacementVsLambda", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Display() As String
            Get
                Return ResourceManager.GetString("TR_Display", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_DisplayAndSavePG6() As String
            Get
                Return ResourceManager.GetString("TR_DisplayAndSavePG6", resourceCulture)
            End Get
        End Property
    End Class
End Namespace
