Namespace My.Resources
    
    Partial Friend Class SVCStrings
        
        Friend Shared ReadOnly Property TR__param1_ModelsAreMarkedAsQAQCModels() As String
            Get
                Return ResourceManager.GetString("TR_{param1}ModelsAreMarkedAsQAQCModels", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property TR__param1_ModelsArePresentInTheExamplesManual() As String
            Get
                Return ResourceManager.GetString("TR_{param1}ModelsArePresentInTheExamplesManual", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property TR__param1_ModelsArePresentInTheTutorialManual() As String
            Get
                Return ResourceManager.GetString("TR_{param1}ModelsArePresentInTheTutorialManual", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property TR__param1_ModelsArePresentInTheVerificationManual() As String
            Get
                Return ResourceManager.GetString("TR_{param1}ModelsArePresentInTheVerificationManual", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property TR__param1_ModelsSelected() As String
            Get
                Return ResourceManager.GetString("TR_{param1}ModelsSelected", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property TR__param1_ModelsSelected_param2_DistributionModels() As String
            Get
                Return ResourceManager.GetString("TR_{param1}ModelsSelected{param2}DistributionModels", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property TR__param1_ModelsSelected_param2_UserModels() As String
            Get
                Return ResourceManager.GetString("TR_{param1}ModelsSelected{param2}UserModels", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property TR__param1_MustBeGreaterThan_param2_() As String
            Get
                Return ResourceManager.GetString("TR_{param1}MustBeGreaterThan{param2}", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property TR__param1_MustBeLessThan_param2_() As String
            Get
                Return ResourceManager.GetString("TR_{param1}MustBeLessThan{param2}", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property TR__param1_NonVerticalCreaseLinesHaveBeenRemoved() As String
            Get
                Return ResourceManager.GetString("TR_{param1}NonVerticalCreaseLinesHaveBeenRemoved", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property TR__param1_NonVerticalInternalBoundariesHaveBeenRemoved() As String
            Get
                Return ResourceManager.GetString("TR_{param1}NonVerticalInternalBoundariesHaveBeenRemoved", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property TR__param1_NonVerticalMeshLinesHaveBeenRemoved() As String
            Get
                Return ResourceManager.GetString("TR_{param1}NonVerticalMeshLinesHaveBeenRemoved", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property TR__param1_Of_param2_() As String
            Get
                Return ResourceManager.GetString("TR_{param1}Of{param2}", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property TR__param1_PointsAreOutsideTheModelGeometry() As String
            Get
                Return ResourceManager.GetString("TR_{param1}PointsAreOutsideTheModelGeometry", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property TR__param1_PointsWereAddedToTheRegionSuccessfully() As String
            Get
                Return ResourceManager.GetString("TR_{param1}PointsWereAddedToTheRegionSuccessfully", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property TR__param1_ProjectsSelected() As String
            Get
                Return ResourceManager.GetString("TR_{param1}ProjectsSelected", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property TR__param1_ProjectsSelected_param2_DistributionModels() As String
            Get
                Return ResourceManager.GetString("TR_{param1}ProjectsSelected{param2}DistributionModels", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property TR__param1_ProjectsSelected_param2_UserModels() As String
            Get
                Return ResourceManager.GetString("TR_{param1}ProjectsSelected{param2}UserModels", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property TR__param1_ReferencingASpecificRegionWillBeDeletedThisProcessIsNotReversible_param2_DoYouWishToContinue() As String
            Get
                Return ResourceManager.GetString("TR_{param1}ReferencingASpecificRegionWillBeDeletedThisProcessIsNotReversible{param2}DoYouWishT" & _
                        "oContinue", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property TR__param1_UserModels() As String
            Get
                Return ResourceManager.GetString("TR_{param1}UserModels", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property TR__param1_UserModels_param2_DistributionModels() As String
            Get
                Return ResourceManager.GetString("TR_{param1}UserModels{param2}DistributionModels", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property TR_1DMeshingSettings() As String
            Get
                Return ResourceManager.GetString("TR_1DMeshingSettings", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property TR_1DModelCenter() As String
            Get
                Return ResourceManager.GetString("TR_1DModelCenter", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property TR_1DModelWidth() As String
            Get
                Return ResourceManager.GetString("TR_1DModelWidth", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property TR_1DModelWidthLimit() As String
            Get
                Return ResourceManager.GetString("TR_1DModelWidthLimit", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property TR_1DSpatialVariability() As String
            Get
                Return ResourceManager.GetString("TR_1DSpatialVariability", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property TR_1DThicknesses() As String
            Get
                Return ResourceManager.GetString("TR_1DThicknesses", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property TR_2D_3DAdvanced() As String
            Get
                Return ResourceManager.GetString("TR_2D/3DAdvanced", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property TR_2DContour() As String
            Get
                Return ResourceManager.GetString("TR_2DContour", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property TR_2DPlaneStrain() As String
            Get
                Return ResourceManager.GetString("TR_2DPlaneStrain", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property TR_2DProjectionProperties() As String
            Get
                Return ResourceManager.GetString("TR_2DProjectionProperties", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property TR_2DSpatialVariability() As String
            Get
                Return ResourceManager.GetString("TR_2DSpatialVariability", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property TR_2DView() As String
            Get
                Return ResourceManager.GetString("TR_2DView", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property TR_3DDataNoImport() As String
            Get
                Return ResourceManager.GetString("TR_3DDataNoImport", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property TR_3DiscretePointsAreRequired() As String
            Get
                Return ResourceManager.GetString("TR_3DiscretePointsAreRequired", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property TR_3DModelYRange() As String
            Get
                Return ResourceManager.GetString("TR_3DModelYRange", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property TR_3DOffset() As String
            Get
                Return ResourceManager.GetString("TR_3DOffset", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property TR_3DOptimization() As String
            Get
                Return ResourceManager.GetString("TR_3DOptimization", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property TR_3DPlaneInterpolation() As String
            Get
                Return ResourceManager.GetString("TR_3DPlaneInterpolation", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property TR_3DPlaneInterpolationAccordingToThreeGridPointValues() As String
            Get
                Return ResourceManager.GetString("TR_3DPlaneInterpolationAccordingToThreeGridPointValues", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property TR_3DProbabilityAnalysis() As String
            Get
                Return ResourceManager.GetString("TR_3DProbabilityAnalysis", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property TR_3DSensitivityAnalysis() As String
            Get
                Return ResourceManager.GetString("TR_3DSensitivityAnalysis", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property TR_3DSlicing() As String
            Get
                Return ResourceManager.GetString("TR_3DSlicing", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property TR_3DSlipSurfaceOptimization() As String
            Get
                Return ResourceManager.GetString("TR_3DSlipSurfaceOptimization", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property TR_3DView() As String
            Get
                Return ResourceManager.GetString("TR_3DView", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property TR_A1DModelPolygonRequiresAtLeastTwoPoints() As String
            Get
                Return ResourceManager.GetString("TR_A1DModelPolygonRequiresAtLeastTwoPoints", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property TR_AASHTOPercentages() As String
            Get
                Return ResourceManager.GetString("TR_AASHTOPercentages", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property TR_Abbr() As String
            Get
                Return ResourceManager.GetString("TR_Abbr", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property TR_ABoundaryCannotExtendBeyondTheExtentsOfTheModelCheckBoundary_param1_() As String
            Get
                Return ResourceManager.GetString("TR_ABoundaryCannotExtendBeyondTheExtentsOfTheModelCheckBoundary{param1}", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property TR_ABoundaryConditionhasalreadybeenassignedtothe() As String
            Get
                Return ResourceManager.GetString("TR_ABoundaryConditionhasalreadybeenassignedtothe", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property TR_ABoundaryConditionWithGlobalTemperatureMustBeSpecifiedInOrderToOutputVariable__param1___param2_() As String
            Get
                Return ResourceManager.GetString("TR_ABoundaryConditionWithGlobalTemperatureMustBeSpecifiedInOrderToOutputVariable'{param1}'{pa" & _
                        "ram2}", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property TR_ABoundaryMustConsistOfMoreThan2PointsToBeValidCheckBoundary_param1_() As String
            Get
                Return ResourceManager.GetString("TR_ABoundaryMustConsistOfMoreThan2PointsToBeValidCheckBoundary{param1}", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property TR_About() As String
            Get
                Return ResourceManager.GetString("TR_About", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property TR_About_param1_() As String
            Get
                Return ResourceManager.GetString("TR_About{param1}", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property TR_AboveWaterSurfaceUseStrength() As String
            Get
                Return ResourceManager.GetString("TR_AboveWaterSurfaceUseStrength", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property TR_AbsoluteVolumeError() As String
            Get
                Return ResourceManager.GetString("TR_AbsoluteVolumeError", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property TR_AbsResidualMean() As String
            Get
                Return ResourceManager.GetString("TR_AbsResidualMean", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property TR_AccelerationDueToGravity() As String
            Get
                Return ResourceManager.GetString("TR_AccelerationDueToGravity", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property TR_AccelerationMethod() As String
            Get
                Return ResourceManager.GetString("TR_AccelerationMethod", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property TR_AcceptChangesCloseDialog() As String
            Get
                Return ResourceManager.GetString("TR_AcceptChangesCloseDialog", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property TR_AcceptChangesCloseForm() As String
            Get
                Return ResourceManager.GetString("TR_AcceptChangesCloseForm", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property TR_AccessCode() As String
            Get
                Return ResourceManager.GetString("TR_AccessCode", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property TR_AClimateDatasetThatIncludesEvaporationHasNotBeenAppliedToABoundaryNoGlobalClimateVariablesAreAvailableForGraphing() As String
            Get
                Return ResourceManager.GetString("TR_AClimateDatasetThatIncludesEvaporationHasNotBeenAppliedToABoundaryNoGlobalClimateVariable" & _
                        "sAreAvailableForGraphing", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property TR_Actions() As String
            Get
                Return ResourceManager.GetString("TR_Actions", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property TR_ActionsarecurrentlynotsupportedinmodelsusingShearStrengthReduction() As String
            Get
                Return ResourceManager.GetString("TR_ActionsarecurrentlynotsupportedinmodelsusingShearStrengthReduction", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property TR_ActionUnsuccessful() As String
            Get
                Return ResourceManager.GetString("TR_ActionUnsuccessful", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property TR_ActivateTrial() As String
            Get
                Return ResourceManager.GetString("TR_ActivateTrial", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property TR_ActivationCode() As String
            Get
                Return ResourceManager.GetString("TR_ActivationCode", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property TR_AcumeshDataFileNamesSpecified() As String
            Get
                Return ResourceManager.GetString("TR_AcumeshDataFileNamesSpecified", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property TR_AcumeshDatFileOption() As String
            Get
                Return ResourceManager.GetString("TR_AcumeshDatFileOption", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property TR_AcuMeshFileProperties() As String
            Get
                Return ResourceManager.GetString("TR_AcuMeshFileProperties", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property TR_AcuMeshLayers() As String
            Get
                Return ResourceManager.GetString("TR_AcuMeshLayers", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property TR_AcuMeshPlotManager() As String
            Get
                Return ResourceManager.GetString("TR_AcuMeshPlotManager", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property TR_AcuMeshPlots() As String
            Get
                Return ResourceManager.GetString("TR_AcuMeshPlots", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property TR_ACUMESHResultsDATFile() As String
            Get
                Return ResourceManager.GetString("TR_ACUMESHResultsDATFile", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property TR_ACUMESHResultsDATFile1D() As String
            Get
                Return ResourceManager.GetString("TR_ACUMESHResultsDATFile1D", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property TR_ACUMESHResultsDATFileAbsolutePath() As String
            Get
                Return ResourceManager.GetString("TR_ACUMESHResultsDATFileAbsolutePath", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property TR_Add() As String
            Get
                Return ResourceManager.GetString("TR_Add", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property TR_AddAll() As String
            Get
                Return ResourceManager.GetString("TR_AddAll", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property TR_AddAllModelsInFolder() As String
            Get
                Return ResourceManager.GetString("TR_AddAllModelsInFolder", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property TR_AddAllProjectsInFolder() As String
            Get
                Return ResourceManager.GetString("TR_AddAllProjectsInFolder", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property TR_Addanewrow() As String
            Get
                Return ResourceManager.GetString("TR_Addanewrow", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property TR_AddAProjectFirst() As String
            Get
                Return ResourceManager.GetString("TR_AddAProjectFirst", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property TR_AddAttachments() As String
            Get
                Return ResourceManager.GetString("TR_AddAttachments", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property TR_AddCoupling() As String
            Get
                Return ResourceManager.GetString("TR_AddCoupling", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property TR_AddCriticalTime() As String
            Get
                Return ResourceManager.GetString("TR_AddCriticalTime", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property TR_AddCustomPath() As String
            Get
                Return ResourceManager.GetString("TR_AddCustomPath", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property TR_AddDefaults() As String
            Get
                Return ResourceManager.GetString("TR_AddDefaults", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property TR_AddedRegion() As String
            Get
                Return ResourceManager.GetString("TR_AddedRegion", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property TR_AddFile() As String
            Get
                Return ResourceManager.GetString("TR_AddFile", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property TR_AddFollowingValueTo_param1_() As String
            Get
                Return ResourceManager.GetString("TR_AddFollowingValueTo{param1}", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property TR_AddIrregular() As String
            Get
                Return ResourceManager.GetString("TR_AddIrregular", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property TR_AddIrregularAngles() As String
            Get
                Return ResourceManager.GetString("TR_AddIrregularAngles", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property TR_AddModelToGroup() As String
            Get
                Return ResourceManager.GetString("TR_AddModelToGroup", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property TR_AddModule() As String
            Get
                Return ResourceManager.GetString("TR_AddModule", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property TR_AddMultiProjects() As String
            Get
                Return ResourceManager.GetString("TR_AddMultiProjects", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property TR_AddNewRangeGraph() As String
            Get
                Return ResourceManager.GetString("TR_AddNewRangeGraph", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property TR_AddOffset() As String
            Get
                Return ResourceManager.GetString("TR_AddOffset", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property TR_AddOneProject() As String
            Get
                Return ResourceManager.GetString("TR_AddOneProject", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property TR_AddPoint() As String
            Get
                Return ResourceManager.GetString("TR_AddPoint", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property TR_AddPoint_s_() As String
            Get
                Return ResourceManager.GetString("TR_AddPoint(s)", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property TR_AddPullOutForce() As String
            Get
                Return ResourceManager.GetString("TR_AddPullOutForce", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property TR_AddRegular() As String
            Get
                Return ResourceManager.GetString("TR_AddRegular", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property TR_AddRemove() As String
            Get
                Return ResourceManager.GetString("TR_AddRemove", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property TR_AddRemoveCoupling() As String
            Get
                Return ResourceManager.GetString("TR_AddRemoveCoupling", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property TR_address() As String
            Get
                Return ResourceManager.GetString("TR_address", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property TR_AddSegment_s_() As String
            Get
                Return ResourceManager.GetString("TR_AddSegment(s)", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property TR_AddSidewall_s_() As String
            Get
                Return ResourceManager.GetString("TR_AddSidewall(s)", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property TR_AddSurface_s_() As String
            Get
                Return ResourceManager.GetString("TR_AddSurface(s)", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property TR_AddZ() As String
            Get
                Return ResourceManager.GetString("TR_AddZ", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property TR_AdhensionFactor() As String
            Get
                Return ResourceManager.GetString("TR_AdhensionFactor", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property TR_AdjustLayers() As String
            Get
                Return ResourceManager.GetString("TR_AdjustLayers", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property TR_Adsorption() As String
            Get
                Return ResourceManager.GetString("TR_Adsorption", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property TR_AdsorptionType() As String
            Get
                Return ResourceManager.GetString("TR_AdsorptionType", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property TR_Advanced() As String
            Get
                Return ResourceManager.GetString("TR_Advanced", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property TR_AdvancedFEMOptions() As String
            Get
                Return ResourceManager.GetString("TR_AdvancedFEMOptions", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property TR_AdvancedIteration() As String
            Get
                Return ResourceManager.GetString("TR_AdvancedIteration", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property TR_AdvancedKrigingOptions() As String
            Get
                Return ResourceManager.GetString("TR_AdvancedKrigingOptions", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property TR_AdvancedSearch() As String
            Get
                Return ResourceManager.GetString("TR_AdvancedSearch", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property TR_AdvancedSeismicAnalysis() As String
            Get
                Return ResourceManager.GetString("TR_AdvancedSeismicAnalysis", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property TR_AdvancedSync() As String
            Get
                Return ResourceManager.GetString("TR_AdvancedSync", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property TR_Advection() As String
            Get
                Return ResourceManager.GetString("TR_Advection", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property TR_AdvectionConstantsConverted() As String
            Get
                Return ResourceManager.GetString("TR_AdvectionConstantsConverted", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property TR_AdvectionFilePath() As String
            Get
                Return ResourceManager.GetString("TR_AdvectionFilePath", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property TR_AdvectionFormat() As String
            Get
                Return ResourceManager.GetString("TR_AdvectionFormat", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property TR_affecttheperformanceofthemodelandisgenerallynotrecommended() As String
            Get
                Return ResourceManager.GetString("TR_affecttheperformanceofthemodelandisgenerallynotrecommended", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property TR_AFilenameContainsInvalidCharacter() As String
            Get
                Return ResourceManager.GetString("TR_AFilenameContainsInvalidCharacter", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property TR_AirCompressibility() As String
            Get
                Return ResourceManager.GetString("TR_AirCompressibility", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property TR_AirCompressible() As String
            Get
                Return ResourceManager.GetString("TR_AirCompressible", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property TR_AirConductivity() As String
            Get
                Return ResourceManager.GetString("TR_AirConductivity", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property TR_AirConductivityAnisotropy() As String
            Get
                Return ResourceManager.GetString("TR_AirConductivityAnisotropy", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property TR_AirConductivityCutoff() As String
            Get
                Return ResourceManager.GetString("TR_AirConductivityCutoff", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property TR_AirConductivityDataNotEntered() As String
            Get
                Return ResourceManager.GetString("TR_AirConductivityDataNotEntered", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property TR_AirConductivityError() As String
            Get
                Return ResourceManager.GetString("TR_AirConductivityError", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property TR_AirDensity20C() As String
            Get
                Return ResourceManager.GetString("TR_AirDensity20C", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property TR_AirDensityTransitionWidth() As String
            Get
                Return ResourceManager.GetString("TR_AirDensityTransitionWidth", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property TR_AirMolecularWeight() As String
            Get
                Return ResourceManager.GetString("TR_AirMolecularWeight", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property TR_AirPhaseDry() As String
            Get
                Return ResourceManager.GetString("TR_AirPhaseDry", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property TR_AirPhaseWaterVapour() As String
            Get
                Return ResourceManager.GetString("TR_AirPhaseWaterVapour", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property TR_AirPressure() As String
            Get
                Return ResourceManager.GetString("TR_AirPressure", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property TR_AirPressureBoundaries() As String
            Get
                Return ResourceManager.GetString("TR_AirPressureBoundaries", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property TR_AirPressureEquationBuilder() As String
            Get
                Return ResourceManager.GetString("TR_AirPressureEquationBuilder", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property TR_AirPressureFront() As String
            Get
                Return ResourceManager.GetString("TR_AirPressureFront", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property TR_AirPressureFrontLine() As String
            Get
                Return ResourceManager.GetString("TR_AirPressureFrontLine", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property TR_AirPressureGradient() As String
            Get
                Return ResourceManager.GetString("TR_AirPressureGradient", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property TR_AirPressureTunnelFactor() As String
            Get
                Return ResourceManager.GetString("TR_AirPressureTunnelFactor", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property TR_AirPressureTunnels() As String
            Get
                Return ResourceManager.GetString("TR_AirPressureTunnels", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property TR_AirPressureWellFactor() As String
            Get
                Return ResourceManager.GetString("TR_AirPressureWellFactor", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property TR_AirPressureWells() As String
            Get
                Return ResourceManager.GetString("TR_AirPressureWells", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property TR_AirSink() As String
            Get
                Return ResourceManager.GetString("TR_AirSink", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property TR_AirSinkSourceDataMissing() As String
            Get
                Return ResourceManager.GetString("TR_AirSinkSourceDataMissing", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property TR_AirSinkSourceExpressionMissing() As String
            Get
                Return ResourceManager.GetString("TR_AirSinkSourceExpressionMissing", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property TR_AirTemperatureProperties() As String
            Get
                Return ResourceManager.GetString("TR_AirTemperatureProperties", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property TR_AirViscosity20C() As String
            Get
                Return ResourceManager.GetString("TR_AirViscosity20C", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property TR_AK0ValueHasNotBeenProvidedForMaterial_param1_() As String
            Get
                Return ResourceManager.GetString("TR_AK0ValueHasNotBeenProvidedForMaterial{param1}", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property TR_Algorithm() As String
            Get
                Return ResourceManager.GetString("TR_Algorithm", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property TR_All() As String
            Get
                Return ResourceManager.GetString("TR_All", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property TR_AllActiveAndNonActiveSettingsWillBeRemoved() As String
            Get
                Return ResourceManager.GetString("TR_AllActiveAndNonActiveSettingsWillBeRemoved", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property TR_AllEmptyLayersForCurrentRegion() As String
            Get
                Return ResourceManager.GetString("TR_AllEmptyLayersForCurrentRegion", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property TR_AllEmptyRegionLayers() As String
            Get
                Return ResourceManager.GetString("TR_AllEmptyRegionLayers", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property TR_AllEmptyRegions() As String
            Get
                Return ResourceManager.GetString("TR_AllEmptyRegions", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property TR_AllEmptyRegionsForCurrentLayer() As String
            Get
                Return ResourceManager.GetString("TR_AllEmptyRegionsForCurrentLayer", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property TR_AllFieldsMarkedWithARedAsteriskAreRequiredToCompleteRegistration() As String
            Get
                Return ResourceManager.GetString("TR_AllFieldsMarkedWithARedAsteriskAreRequiredToCompleteRegistration", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property TR_AllFilesList() As String
            Get
                Return ResourceManager.GetString("TR_AllFilesList", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property TR_AllFluxSectionsWillBeDeleted() As String
            Get
                Return ResourceManager.GetString("TR_AllFluxSectionsWillBeDeleted", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property TR_AllLayers() As String
            Get
                Return ResourceManager.GetString("TR_AllLayers", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property TR_AllLayersForCurrentRegion() As String
            Get
                Return ResourceManager.GetString("TR_AllLayersForCurrentRegion", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property TR_AllMaterialsInTheModelThatAreAssignedToARegionMustHave_param1_InOrderToOutput_param2__param3_() As String
            Get
                Return ResourceManager.GetString("TR_AllMaterialsInTheModelThatAreAssignedToARegionMustHave{param1}InOrderToOutput{param2}{para" & _
                        "m3}", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property TR_AllowCustomPathForThisModel() As String
            Get
                Return ResourceManager.GetString("TR_AllowCustomPathForThisModel", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property TR_AllPoints() As String
            Get
                Return ResourceManager.GetString("TR_AllPoints", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property TR_AllPointsMustExistWithinARegionForResults() As String
            Get
                Return ResourceManager.GetString("TR_AllPointsMustExistWithinARegionForResults", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property TR_AllProjectsMaterialProperties() As String
            Get
                Return ResourceManager.GetString("TR_AllProjectsMaterialProperties", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property TR_AllProjectsResultsVerification() As String
            Get
                Return ResourceManager.GetString("TR_AllProjectsResultsVerification", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property TR_AllProjectsRuntimeVerification() As String
            Get
                Return ResourceManager.GetString("TR_AllProjectsRuntimeVerification", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property TR_Allregionsandsurfaceswillbereplaced() As String
            Get
                Return ResourceManager.GetString("TR_Allregionsandsurfaceswillbereplaced", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property TR_AllRegionsForCurrentLayer() As String
            Get
                Return ResourceManager.GetString("TR_AllRegionsForCurrentLayer", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property TR_AllSelectedOutputFilesInSelectedProjectDirectoriesWillBeRemovedPermanently() As String
            Get
                Return ResourceManager.GetString("TR_AllSelectedOutputFilesInSelectedProjectDirectoriesWillBeRemovedPermanently", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property TR_AllSlipSurfacesIncludingNonConverged() As String
            Get
                Return ResourceManager.GetString("TR_AllSlipSurfacesIncludingNonConverged", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property TR_AllTimesteps() As String
            Get
                Return ResourceManager.GetString("TR_AllTimesteps", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property TR_Alpha() As String
            Get
                Return ResourceManager.GetString("TR_Alpha", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property TR_AlsoAdjustLargeValues() As String
            Get
                Return ResourceManager.GetString("TR_AlsoAdjustLargeValues", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property TR_AlsoAdjustTheWorldCoordinateSystem() As String
            Get
                Return ResourceManager.GetString("TR_AlsoAdjustTheWorldCoordinateSystem", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property TR_AlwaysExecuteSVFLUXSVSOLID() As String
            Get
                Return ResourceManager.GetString("TR_AlwaysExecuteSVFLUXSVSOLID", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property TR_AlwaysPerformFullCalculations() As String
            Get
                Return ResourceManager.GetString("TR_AlwaysPerformFullCalculations", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property TR_AlwaysPerformQuickCalc() As String
            Get
                Return ResourceManager.GetString("TR_AlwaysPerformQuickCalc", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property TR_AMaximumOf_param1_RegionsAreAvailableIfNotA2DAuthorization() As String
            Get
                Return ResourceManager.GetString("TR_AMaximumOf{param1}RegionsAreAvailableIfNotA2DAuthorization", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property TR_AMaximumOf_param1_RegionsAreAvailableIfNotA3DAuthorization() As String
            Get
                Return ResourceManager.GetString("TR_AMaximumOf{param1}RegionsAreAvailableIfNotA3DAuthorization", resourceCulture)
            End Get
        End Property
    End Class
End Namespace
