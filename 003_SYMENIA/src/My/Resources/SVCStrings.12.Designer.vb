Namespace My.Resources

    Partial Friend Class SVCStrings

        Friend Shared ReadOnly Property TR_AMaximumOf_param1_SurfacesAreAvailableIfNotA3DAuthorization() As String
            Get
                Return ResourceManager.GetString("TR_AMaximumOf{param1}SurfacesAreAvailableIfNotA3DAuthorization", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Amplitude() As String
            Get
                Return ResourceManager.GetString("TR_Amplitude", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_AnAbsolutePathHasNotBeenSpecified() As String
            Get
                Return ResourceManager.GetString("TR_AnAbsolutePathHasNotBeenSpecified", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_AnAcuMeshDataFileShouldBeGeneratedInTheSolver() As String
            Get
                Return ResourceManager.GetString("TR_AnAcuMeshDataFileShouldBeGeneratedInTheSolver", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Analysis() As String
            Get
                Return ResourceManager.GetString("TR_Analysis", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_AnalysisGELog() As String
            Get
                Return ResourceManager.GetString("TR_AnalysisGELog", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_AnalysisLogGT() As String
            Get
                Return ResourceManager.GetString("TR_AnalysisLogGT", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_AnalysisLogWR() As String
            Get
                Return ResourceManager.GetString("TR_AnalysisLogWR", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_AnalysisMethod() As String
            Get
                Return ResourceManager.GetString("TR_AnalysisMethod", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_AnalysisOfMultipleModules() As String
            Get
                Return ResourceManager.GetString("TR_AnalysisOfMultipleModules", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_AnalysisSettings() As String
            Get
                Return ResourceManager.GetString("TR_AnalysisSettings", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Analyze() As String
            Get
                Return ResourceManager.GetString("TR_Analyze", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_AnalyzePEST() As String
            Get
                Return ResourceManager.GetString("TR_AnalyzePEST", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_AnalyzeSelectedModels() As String
            Get
                Return ResourceManager.GetString("TR_AnalyzeSelectedModels", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_AnalyzeSVFLUXFirst() As String
            Get
                Return ResourceManager.GetString("TR_AnalyzeSVFLUXFirst", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_AnalyzeSVSOLIDFirst() As String
            Get
                Return ResourceManager.GetString("TR_AnalyzeSVSOLIDFirst", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_andStage() As String
            Get
                Return ResourceManager.GetString("TR_andStage", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_andtryactionagain() As String
            Get
                Return ResourceManager.GetString("TR_andtryactionagain", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ANewRegionCircleWillBeAdded() As String
            Get
                Return ResourceManager.GetString("TR_ANewRegionCircleWillBeAdded", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ANewRegionCircleWillBeAddedConsistingOfTheDataEntered() As String
            Get
                Return ResourceManager.GetString("TR_ANewRegionCircleWillBeAddedConsistingOfTheDataEntered", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ANewRegionPolygonWillBeAdded() As String
            Get
                Return ResourceManager.GetString("TR_ANewRegionPolygonWillBeAdded", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ANewRegionPolygonWillBeAddedConsistingOfTheDataEntered() As String
            Get
                Return ResourceManager.GetString("TR_ANewRegionPolygonWillBeAddedConsistingOfTheDataEntered", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_AnExpressionHasNotBeenProvidedForASlopeHorzDisplacementCondition() As String
            Get
                Return ResourceManager.GetString("TR_AnExpressionHasNotBeenProvidedForASlopeHorzDisplacementCondition", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Angle() As String
            Get
                Return ResourceManager.GetString("TR_Angle", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_AngleConvergeTolerance() As String
            Get
                Return ResourceManager.GetString("TR_AngleConvergeTolerance", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_AngleDispersion() As String
            Get
                Return ResourceManager.GetString("TR_AngleDispersion", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_AngleFromBoundary() As String
            Get
                Return ResourceManager.GetString("TR_AngleFromBoundary", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_AngleFromHorizontal() As String
            Get
                Return ResourceManager.GetString("TR_AngleFromHorizontal", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Animation() As String
            Get
                Return ResourceManager.GetString("TR_Animation", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_AnimationMethod() As String
            Get
                Return ResourceManager.GetString("TR_AnimationMethod", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_AnimationSettings() As String
            Get
                Return ResourceManager.GetString("TR_AnimationSettings", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_AnInitialConditionValueHasNotBeenProvidedForEveryRegion() As String
            Get
                Return ResourceManager.GetString("TR_AnInitialConditionValueHasNotBeenProvidedForEveryRegion", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_AnInitialTemperatureMustBeProvidedToGenerateSurfaceFluxSections() As String
            Get
                Return ResourceManager.GetString("TR_AnInitialTemperatureMustBeProvidedToGenerateSurfaceFluxSections", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_AnisotropicMaterialWarning() As String
            Get
                Return ResourceManager.GetString("TR_AnisotropicMaterialWarning", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_AnisotropicNotValidForCoupling() As String
            Get
                Return ResourceManager.GetString("TR_AnisotropicNotValidForCoupling", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_AnotherOutputFileHasTheSameTitlePleaseEnterADifferentTitle() As String
            Get
                Return ResourceManager.GetString("TR_AnotherOutputFileHasTheSameTitlePleaseEnterADifferentTitle", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_AnotherResultHasTheSameTitlePleaseEnterADifferentTitle() As String
            Get
                Return ResourceManager.GetString("TR_AnotherResultHasTheSameTitlePleaseEnterADifferentTitle", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_AnotherTransferFileHasTheSameTitlePleaseEnterADifferentTitle() As String
            Get
                Return ResourceManager.GetString("TR_AnotherTransferFileHasTheSameTitlePleaseEnterADifferentTitle", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_AnOutputFileIsMissingATitleSeeTheTransferManager() As String
            Get
                Return ResourceManager.GetString("TR_AnOutputFileIsMissingATitleSeeTheTransferManager", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_AnyContactSurfacesOrSurfaceFluxSectionsReferencingThisSurfaceWillBeDeleted() As String
            Get
                Return ResourceManager.GetString("TR_AnyContactSurfacesOrSurfaceFluxSectionsReferencingThisSurfaceWillBeDeleted", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_AnyContactSurfacesReferencingThisSurfaceWillBeDeleted() As String
            Get
                Return ResourceManager.GetString("TR_AnyContactSurfacesReferencingThisSurfaceWillBeDeleted", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_AnyUnsavedChanges() As String
            Get
                Return ResourceManager.GetString("TR_AnyUnsavedChanges", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_APEMProbabilisticAnalysis() As String
            Get
                Return ResourceManager.GetString("TR_APEMProbabilisticAnalysis", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_APIKey() As String
            Get
                Return ResourceManager.GetString("TR_APIKey", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_APolygonRequiresAtLeast3Points() As String
            Get
                Return ResourceManager.GetString("TR_APolygonRequiresAtLeast3Points", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_AppearanceProperties() As String
            Get
                Return ResourceManager.GetString("TR_AppearanceProperties", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ApplicationType() As String
            Get
                Return ResourceManager.GetString("TR_ApplicationType", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Applied() As String
            Get
                Return ResourceManager.GetString("TR_Applied", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_AppliesifGroundwater_notStressorConsolidation__otherwiseusenProbGT() As String
            Get
                Return ResourceManager.GetString("TR_AppliesifGroundwater(notStressorConsolidation),otherwiseusenProbGT", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_AppliesifNOTGroundwater_ieStressorConsolidation_usenProbGT2forGroundwater() As String
            Get
                Return ResourceManager.GetString("TR_AppliesifNOTGroundwater(ieStressorConsolidation)usenProbGT2forGroundwater", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Apply() As String
            Get
                Return ResourceManager.GetString("TR_Apply", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ApplyChangesOnly() As String
            Get
                Return ResourceManager.GetString("TR_ApplyChangesOnly", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ApplyConstantExpressionToInputData() As String
            Get
                Return ResourceManager.GetString("TR_ApplyConstantExpressionToInputData", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ApplyConstantPseudoStaticSeismicLoad() As String
            Get
                Return ResourceManager.GetString("TR_ApplyConstantPseudoStaticSeismicLoad", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ApplyCurrentPiezometricSurfacetoRegionlayer() As String
            Get
                Return ResourceManager.GetString("TR_ApplyCurrentPiezometricSurfacetoRegionlayer", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ApplyDefaults() As String
            Get
                Return ResourceManager.GetString("TR_ApplyDefaults", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ApplyDPDP() As String
            Get
                Return ResourceManager.GetString("TR_ApplyDPDP", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ApplyDriftCorrection() As String
            Get
                Return ResourceManager.GetString("TR_ApplyDriftCorrection", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ApplyFit() As String
            Get
                Return ResourceManager.GetString("TR_ApplyFit", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ApplyKminimum() As String
            Get
                Return ResourceManager.GetString("TR_ApplyKminimum", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ApplyMassLumping() As String
            Get
                Return ResourceManager.GetString("TR_ApplyMassLumping", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ApplyMaximumIncrement() As String
            Get
                Return ResourceManager.GetString("TR_ApplyMaximumIncrement", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ApplyMaximumTotalCohesion() As String
            Get
                Return ResourceManager.GetString("TR_ApplyMaximumTotalCohesion", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ApplyMergeDistance() As String
            Get
                Return ResourceManager.GetString("TR_ApplyMergeDistance", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ApplyPlaneEquation() As String
            Get
                Return ResourceManager.GetString("TR_ApplyPlaneEquation", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ApplySeedAndIdrissPseudoStaticSeismicLoad() As String
            Get
                Return ResourceManager.GetString("TR_ApplySeedAndIdrissPseudoStaticSeismicLoad", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ApplySpectralPseudoStaticSeismicLoad() As String
            Get
                Return ResourceManager.GetString("TR_ApplySpectralPseudoStaticSeismicLoad", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ApplySVAir() As String
            Get
                Return ResourceManager.GetString("TR_ApplySVAir", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ApplySVCHEM() As String
            Get
                Return ResourceManager.GetString("TR_ApplySVCHEM", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ApplySVFlux() As String
            Get
                Return ResourceManager.GetString("TR_ApplySVFlux", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ApplySVHeat() As String
            Get
                Return ResourceManager.GetString("TR_ApplySVHeat", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ApplyTensionCutoff() As String
            Get
                Return ResourceManager.GetString("TR_ApplyTensionCutoff", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ApplyThe_param1_ToAStageToConsiderItInTheModelAndToHaveItDisplay() As String
            Get
                Return ResourceManager.GetString("TR_ApplyThe{param1]ToAStageToConsiderItInTheModelAndToHaveItDisplay", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ApplytheWaterTabletoRegionlayer() As String
            Get
                Return ResourceManager.GetString("TR_ApplytheWaterTabletoRegionlayer", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ApplyTo() As String
            Get
                Return ResourceManager.GetString("TR_ApplyTo", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ApplyVerticalBodyLoad() As String
            Get
                Return ResourceManager.GetString("TR_ApplyVerticalBodyLoad", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ApplyView() As String
            Get
                Return ResourceManager.GetString("TR_ApplyView", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Approve() As String
            Get
                Return ResourceManager.GetString("TR_Approve", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_APrecipitationIntensityStartTimeIsNotGreaterThan0AtTime_param1_ForClimateDataset_param2_() As String
            Get
                Return ResourceManager.GetString("TR_APrecipitationIntensityStartTimeIsNotGreaterThan0AtTime{param1}ForClimateDataset{param2}", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_APrecipitationIntensityStartTimeIsNotLessThan24HoursAtTime_param1_ForClimateDataset_param2_() As String
            Get
                Return ResourceManager.GetString("TR_APrecipitationIntensityStartTimeIsNotLessThan24HoursAtTime{param1}ForClimateDataset{param2}", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_AqueousConcentration() As String
            Get
                Return ResourceManager.GetString("TR_AqueousConcentration", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_AqueousFluid() As String
            Get
                Return ResourceManager.GetString("TR_AqueousFluid", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Arbitrary() As String
            Get
                Return ResourceManager.GetString("TR_Arbitrary", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Arc() As String
            Get
                Return ResourceManager.GetString("TR_Arc", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ARegionNameMustBeProvided() As String
            Get
                Return ResourceManager.GetString("TR_ARegionNameMustBeProvided", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ARegionRequiresAtLeast2PointsForA1DModel() As String
            Get
                Return ResourceManager.GetString("TR_ARegionRequiresAtLeast2PointsForA1DModel", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ARequiredFieldHasNotBeenSpecifiedOnThe_param1_Tab__param2_() As String
            Get
                Return ResourceManager.GetString("TR_ARequiredFieldHasNotBeenSpecifiedOnThe{param1}Tab:{param2}", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_AreYouSureAllElevationsWillBeDeletedForPiezometricSurface_param1_() As String
            Get
                Return ResourceManager.GetString("TR_AreYouSureAllElevationsWillBeDeletedForPiezometricSurface{param1}", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_AreYouSureThatYouWantToDeleteTheSelected_param1_() As String
            Get
                Return ResourceManager.GetString("TR_AreYouSureThatYouWantToDeleteTheSelected{param1}", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_AreYouSureThatYouWantToDeleteTheSelectedBeddingGuides() As String
            Get
                Return ResourceManager.GetString("TR_AreYouSureThatYouWantToDeleteTheSelectedBeddingGuides", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_AreYouSureThatYouWantToDeleteTheSelectedBoundary() As String
            Get
                Return ResourceManager.GetString("TR_AreYouSureThatYouWantToDeleteTheSelectedBoundary", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_AreYouSureThatYouWantToDeleteTheSelectedMaterialVolumeMeshs() As String
            Get
                Return ResourceManager.GetString("TR_AreYouSureThatYouWantToDeleteTheSelectedMaterialVolumeMeshs", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_AreYouSureThatYouWantToDeleteTheSelectedProject_s_AndSendAllOfTheFilesInTheAssociatedFolder_s_ToTheRecycleBin() As String
            Get
                Return ResourceManager.GetString("TR_AreYouSureThatYouWantToDeleteTheSelectedProject(s)AndSendAllOfTheFilesInTheAssociatedFolder(s)ToTheRecycleBin", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_AreYouSureThatYouWantToDeleteTheSelectedScatterData() As String
            Get
                Return ResourceManager.GetString("TR_AreYouSureThatYouWantToDeleteTheSelectedScatterData", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_AreYouSureThatYouWantToRemoveTheSelectedProject_s_NoFilesWillBeDeletedOnlyTheProjectReferencesWillBeRemovedFromTheProjectList() As String
            Get
                Return ResourceManager.GetString("TR_AreYouSureThatYouWantToRemoveTheSelectedProject(s)NoFilesWillBeDeletedOnlyTheProjectReferencesWillBeRemovedFromTheProjectList", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_AreYouSureYouWantToDeleteAll() As String
            Get
                Return ResourceManager.GetString("TR_AreYouSureYouWantToDeleteAll", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_AreYouSureYouWantToDeleteSelectedMaterials() As String
            Get
                Return ResourceManager.GetString("TR_AreYouSureYouWantToDeleteSelectedMaterials", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Arrow() As String
            Get
                Return ResourceManager.GetString("TR_Arrow", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ArrowDownFilled() As String
            Get
                Return ResourceManager.GetString("TR_ArrowDownFilled", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ArrowDownOutline() As String
            Get
                Return ResourceManager.GetString("TR_ArrowDownOutline", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ArrowHeadCenter() As String
            Get
                Return ResourceManager.GetString("TR_ArrowHeadCenter", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ArrowHeadLength() As String
            Get
                Return ResourceManager.GetString("TR_ArrowHeadLength", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ArrowHeadStyle() As String
            Get
                Return ResourceManager.GetString("TR_ArrowHeadStyle", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ArrowHeadWidth() As String
            Get
                Return ResourceManager.GetString("TR_ArrowHeadWidth", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ArrowUpFilled() As String
            Get
                Return ResourceManager.GetString("TR_ArrowUpFilled", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ArrowUpOutline() As String
            Get
                Return ResourceManager.GetString("TR_ArrowUpOutline", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ArtArcProperties() As String
            Get
                Return ResourceManager.GetString("TR_ArtArcProperties", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ArtArcSettings() As String
            Get
                Return ResourceManager.GetString("TR_ArtArcSettings", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ArtArrowProperties() As String
            Get
                Return ResourceManager.GetString("TR_ArtArrowProperties", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ArtCanvasManager() As String
            Get
                Return ResourceManager.GetString("TR_ArtCanvasManager", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ArtDotProperties() As String
            Get
                Return ResourceManager.GetString("TR_ArtDotProperties", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ArtLineProperties() As String
            Get
                Return ResourceManager.GetString("TR_ArtLineProperties", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ArtPolygonGeometry() As String
            Get
                Return ResourceManager.GetString("TR_ArtPolygonGeometry", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ArtPolygonLineStroke() As String
            Get
                Return ResourceManager.GetString("TR_ArtPolygonLineStroke", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ArtPolygonProperties() As String
            Get
                Return ResourceManager.GetString("TR_ArtPolygonProperties", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ArtPolylineProperties() As String
            Get
                Return ResourceManager.GetString("TR_ArtPolylineProperties", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ArtTextProperties() As String
            Get
                Return ResourceManager.GetString("TR_ArtTextProperties", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Artwork() As String
            Get
                Return ResourceManager.GetString("TR_Artwork", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Ashapemustbepresentonatleast1regiontoaddafluxsection() As String
            Get
                Return ResourceManager.GetString("TR_Ashapemustbepresentonatleast1regiontoaddafluxsection", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Asinglevalueverificationoptioncannotbegraphed() As String
            Get
                Return ResourceManager.GetString("TR_Asinglevalueverificationoptioncannotbegraphed", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_AskDownloadPath() As String
            Get
                Return ResourceManager.GetString("TR_AskDownloadPath", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_AskExecuteSVSFLUXSVSOLID() As String
            Get
                Return ResourceManager.GetString("TR_AskExecuteSVSFLUXSVSOLID", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_AspectRatio() As String
            Get
                Return ResourceManager.GetString("TR_AspectRatio", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_AssignBoundaryName() As String
            Get
                Return ResourceManager.GetString("TR_AssignBoundaryName", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_AssignedMotion() As String
            Get
                Return ResourceManager.GetString("TR_AssignedMotion", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_AssignToGroundSurface() As String
            Get
                Return ResourceManager.GetString("TR_AssignToGroundSurface", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_AtLeast1RegionMustHaveAMaterial() As String
            Get
                Return ResourceManager.GetString("TR_AtLeast1RegionMustHaveAMaterial", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_AtLeastTwoConsecutivelyUniquePointsAreRequired() As String
            Get
                Return ResourceManager.GetString("TR_AtLeastTwoConsecutivelyUniquePointsAreRequired", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Atleasttwocrosssectionsmustbedefined() As String
            Get
                Return ResourceManager.GetString("TR_Atleasttwocrosssectionsmustbedefined", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_AtModelEnd() As String
            Get
                Return ResourceManager.GetString("TR_AtModelEnd", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_AtModelStart() As String
            Get
                Return ResourceManager.GetString("TR_AtModelStart", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_AtmosphericPressure() As String
            Get
                Return ResourceManager.GetString("TR_AtmosphericPressure", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_AtStart() As String
            Get
                Return ResourceManager.GetString("TR_AtStart", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_AttachFacePlatesAtEnd() As String
            Get
                Return ResourceManager.GetString("TR_AttachFacePlatesAtEnd", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_AttachFacePlatesAtStart() As String
            Get
                Return ResourceManager.GetString("TR_AttachFacePlatesAtStart", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_AtTEquals_param1_() As String
            Get
                Return ResourceManager.GetString("TR_AtTEquals{param1}", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_AtTEqualsFrom_param1_By_param2_To_param3_() As String
            Get
                Return ResourceManager.GetString("TR_AtTEqualsFrom{param1}By{param2}To{param3}", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_AtTheTop() As String
            Get
                Return ResourceManager.GetString("TR_AtTheTop", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_AtTime() As String
            Get
                Return ResourceManager.GetString("TR_AtTime", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Author() As String
            Get
                Return ResourceManager.GetString("TR_Author", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Authorization() As String
            Get
                Return ResourceManager.GetString("TR_Authorization", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Auto() As String
            Get
                Return ResourceManager.GetString("TR_Auto", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_AutoAdjustToBase0() As String
            Get
                Return ResourceManager.GetString("TR_AutoAdjustToBase0", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Automatic() As String
            Get
                Return ResourceManager.GetString("TR_Automatic", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_AutomaticallyRemesh() As String
            Get
                Return ResourceManager.GetString("TR_AutomaticallyRemesh", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_AutomaticallyUpdateAnyResultSpecificationEndTimeToThisEndTime() As String
            Get
                Return ResourceManager.GetString("TR_AutomaticallyUpdateAnyResultSpecificationEndTimeToThisEndTime", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_AutomaticallyUpdateAnyResultSpecificationStartTimeToThisStartTime() As String
            Get
                Return ResourceManager.GetString("TR_AutomaticallyUpdateAnyResultSpecificationStartTimeToThisStartTime", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_AutomaticBounds() As String
            Get
                Return ResourceManager.GetString("TR_AutomaticBounds", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_AutomaticGaosMethod() As String
            Get
                Return ResourceManager.GetString("TR_AutomaticGaosMethod", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_AutomaticGridSpacing() As String
            Get
                Return ResourceManager.GetString("TR_AutomaticGridSpacing", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_AutomaticTimeStepping() As String
            Get
                Return ResourceManager.GetString("TR_AutomaticTimeStepping", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_AutoNumber() As String
            Get
                Return ResourceManager.GetString("TR_AutoNumber", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_AutoRegionIntersection() As String
            Get
                Return ResourceManager.GetString("TR_AutoRegionIntersection", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_AutoSave() As String
            Get
                Return ResourceManager.GetString("TR_AutoSave", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_AutoUpdateFEMSolverRuntime() As String
            Get
                Return ResourceManager.GetString("TR_AutoUpdateFEMSolverRuntime", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_AverageElement() As String
            Get
                Return ResourceManager.GetString("TR_AverageElement", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_AVoidRegionCannotIntersectOtherRegions() As String
            Get
                Return ResourceManager.GetString("TR_AVoidRegionCannotIntersectOtherRegions", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Axis() As String
            Get
                Return ResourceManager.GetString("TR_Axis", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_AxisArrow() As String
            Get
                Return ResourceManager.GetString("TR_AxisArrow", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_AxisBounds() As String
            Get
                Return ResourceManager.GetString("TR_AxisBounds", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_AxisFormat() As String
            Get
                Return ResourceManager.GetString("TR_AxisFormat", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_AxisPoint() As String
            Get
                Return ResourceManager.GetString("TR_AxisPoint", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_AxisStyle() As String
            Get
                Return ResourceManager.GetString("TR_AxisStyle", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_AxisTitle() As String
            Get
                Return ResourceManager.GetString("TR_AxisTitle", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_AxisymmetricAnalysis() As String
            Get
                Return ResourceManager.GetString("TR_AxisymmetricAnalysis", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_AxisymmetricAnalysisIsNotAvailableIfNotA2DAuthorization() As String
            Get
                Return ResourceManager.GetString("TR_AxisymmetricAnalysisIsNotAvailableIfNotA2DAuthorization", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Azimuth() As String
            Get
                Return ResourceManager.GetString("TR_Azimuth", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Back() As String
            Get
                Return ResourceManager.GetString("TR_Back", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_BackAnalysis() As String
            Get
                Return ResourceManager.GetString("TR_BackAnalysis", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_BackColor() As String
            Get
                Return ResourceManager.GetString("TR_BackColor", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_BackgroundColor() As String
            Get
                Return ResourceManager.GetString("TR_BackgroundColor", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Bands() As String
            Get
                Return ResourceManager.GetString("TR_Bands", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_BaseDialog() As String
            Get
                Return ResourceManager.GetString("TR_BaseDialog", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_BasedOnGravimetricUWC() As String
            Get
                Return ResourceManager.GetString("TR_BasedOnGravimetricUWC", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_BasedOnInitialVoidRatio() As String
            Get
                Return ResourceManager.GetString("TR_BasedOnInitialVoidRatio", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_BasedOnMaterialName() As String
            Get
                Return ResourceManager.GetString("TR_BasedOnMaterialName", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_BasedOnRegionName() As String
            Get
                Return ResourceManager.GetString("TR_BasedOnRegionName", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_BasedOnVoidRatio() As String
            Get
                Return ResourceManager.GetString("TR_BasedOnVoidRatio", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_BasedOnVolumetricUWC() As String
            Get
                Return ResourceManager.GetString("TR_BasedOnVolumetricUWC", resourceCulture)
            End Get
        End Property

    End Class
End Namespace
