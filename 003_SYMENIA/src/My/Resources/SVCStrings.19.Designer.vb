Namespace My.Resources

    Partial Friend Class SVCStrings

        Friend Shared ReadOnly Property TR_HcGroundwater() As String
            Get
                Return ResourceManager.GetString("TR_HcGroundwater", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_HCProperties() As String
            Get
                Return ResourceManager.GetString("TR_HCProperties", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Head() As String
            Get
                Return ResourceManager.GetString("TR_Head", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_HeadEquationBuilder() As String
            Get
                Return ResourceManager.GetString("TR_HeadEquationBuilder", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_HeadInput() As String
            Get
                Return ResourceManager.GetString("TR_HeadInput", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_HeadValue() As String
            Get
                Return ResourceManager.GetString("TR_HeadValue", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_HeatCapacityMustBeGreaterThanZero() As String
            Get
                Return ResourceManager.GetString("TR_HeatCapacityMustBeGreaterThanZero", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Height() As String
            Get
                Return ResourceManager.GetString("TR_Height", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Help() As String
            Get
                Return ResourceManager.GetString("TR_Help", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_HelpTopicDiagnostics() As String
            Get
                Return ResourceManager.GetString("TR_HelpTopicDiagnostics", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_HenryConstant() As String
            Get
                Return ResourceManager.GetString("TR_HenryConstant", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_HexagonFilled() As String
            Get
                Return ResourceManager.GetString("TR_HexagonFilled", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_HexagonOutline() As String
            Get
                Return ResourceManager.GetString("TR_HexagonOutline", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_HHTAlpha() As String
            Get
                Return ResourceManager.GetString("TR_HHTAlpha", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Hide() As String
            Get
                Return ResourceManager.GetString("TR_Hide", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_HideAll() As String
            Get
                Return ResourceManager.GetString("TR_HideAll", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_HideAllAxes() As String
            Get
                Return ResourceManager.GetString("TR_HideAllAxes", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_HideArtText() As String
            Get
                Return ResourceManager.GetString("TR_HideArtText", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_HideArtwork() As String
            Get
                Return ResourceManager.GetString("TR_HideArtwork", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_HideDots() As String
            Get
                Return ResourceManager.GetString("TR_HideDots", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_HideGrid() As String
            Get
                Return ResourceManager.GetString("TR_HideGrid", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_HideNetPercolationLine() As String
            Get
                Return ResourceManager.GetString("TR_HideNetPercolationLine", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_HidePublicModels() As String
            Get
                Return ResourceManager.GetString("TR_HidePublicModels", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_HideRAxis() As String
            Get
                Return ResourceManager.GetString("TR_HideRAxis", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_HideSaveBeforeAnalyzeMessageAlwaysSave() As String
            Get
                Return ResourceManager.GetString("TR_HideSaveBeforeAnalyzeMessageAlwaysSave", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_HideSelection() As String
            Get
                Return ResourceManager.GetString("TR_HideSelection", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_HideXAxis() As String
            Get
                Return ResourceManager.GetString("TR_HideXAxis", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_HideYAxis() As String
            Get
                Return ResourceManager.GetString("TR_HideYAxis", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_HideZAxis() As String
            Get
                Return ResourceManager.GetString("TR_HideZAxis", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Highlight() As String
            Get
                Return ResourceManager.GetString("TR_Highlight", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_HighToLow() As String
            Get
                Return ResourceManager.GetString("TR_HighToLow", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_History() As String
            Get
                Return ResourceManager.GetString("TR_History", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_HistoryLimitWarning() As String
            Get
                Return ResourceManager.GetString("TR_HistoryLimitWarning", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Horizontal() As String
            Get
                Return ResourceManager.GetString("TR_Horizontal", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_HorizontalAnchor() As String
            Get
                Return ResourceManager.GetString("TR_HorizontalAnchor", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_HorizontalAxis() As String
            Get
                Return ResourceManager.GetString("TR_HorizontalAxis", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_HorizontalBearingMethod() As String
            Get
                Return ResourceManager.GetString("TR_HorizontalBearingMethod", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_HorizontalForce() As String
            Get
                Return ResourceManager.GetString("TR_HorizontalForce", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_HorizontalLoading() As String
            Get
                Return ResourceManager.GetString("TR_HorizontalLoading", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_HorizontalSeismicCoefficient() As String
            Get
                Return ResourceManager.GetString("TR_HorizontalSeismicCoefficient", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_HorizontalXComponent() As String
            Get
                Return ResourceManager.GetString("TR_HorizontalXComponent", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_HorizontalYComponent() As String
            Get
                Return ResourceManager.GetString("TR_HorizontalYComponent", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_HoverSlipSurface() As String
            Get
                Return ResourceManager.GetString("TR_HoverSlipSurface", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Howdidyoufindoutaboutoursoftware() As String
            Get
                Return ResourceManager.GetString("TR_Howdidyoufindoutaboutoursoftware", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_HybridEllipsoid() As String
            Get
                Return ResourceManager.GetString("TR_HybridEllipsoid", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_HydraulicConductivity() As String
            Get
                Return ResourceManager.GetString("TR_HydraulicConductivity", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_HydraulicConductivityAnisotropy() As String
            Get
                Return ResourceManager.GetString("TR_HydraulicConductivityAnisotropy", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_HydraulicConductivityConstitutiveSurface() As String
            Get
                Return ResourceManager.GetString("TR_HydraulicConductivityConstitutiveSurface", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_HydraulicConductivityEstimation() As String
            Get
                Return ResourceManager.GetString("TR_HydraulicConductivityEstimation", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_HydraulicConductivityFit() As String
            Get
                Return ResourceManager.GetString("TR_HydraulicConductivityFit", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Iammostinterestedinmodeling() As String
            Get
                Return ResourceManager.GetString("TR_Iammostinterestedinmodeling", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_IceFront() As String
            Get
                Return ResourceManager.GetString("TR_IceFront", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_IceFrontLine() As String
            Get
                Return ResourceManager.GetString("TR_IceFrontLine", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_IceThermalConductivity() As String
            Get
                Return ResourceManager.GetString("TR_IceThermalConductivity", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_IconsenttoallowRenleLorSystemstocontactmebyemailattheaddressIhaveprovided() As String
            Get
                Return ResourceManager.GetString("TR_IconsenttoallowRenleLorSystemstocontactmebyemailattheaddressIhaveprovided", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_IcosahedronFilled() As String
            Get
                Return ResourceManager.GetString("TR_IcosahedronFilled", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_IcosahedronOutline() As String
            Get
                Return ResourceManager.GetString("TR_IcosahedronOutline", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ICReferenceLinking() As String
            Get
                Return ResourceManager.GetString("TR_ICReferenceLinking", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ICTypeInvalidDueToCurrentModelSettings() As String
            Get
                Return ResourceManager.GetString("TR_ICTypeInvalidDueToCurrentModelSettings", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ifTextOut() As String
            Get
                Return ResourceManager.GetString("TR_ifTextOut", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_IfThisModelWasAnalyzedAsPartOfABatchRunTheRequiredFileWillNotHaveBeenCreatedSolveTheModelManuallyToViewThisData() As String
            Get
                Return ResourceManager.GetString("TR_IfThisModelWasAnalyzedAsPartOfABatchRunTheRequiredFileWillNotHaveBeenCreatedSolveTheModelManuallyToViewThisData", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_IfYouWishToDeleteThisModelPleaseInsureAllRelatedFilesAreClosed() As String
            Get
                Return ResourceManager.GetString("TR_IfYouWishToDeleteThisModelPleaseInsureAllRelatedFilesAreClosed", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_IfYouWishToDeleteThisProjectPleaseInsureAllRelatedFilesAreClosed() As String
            Get
                Return ResourceManager.GetString("TR_IfYouWishToDeleteThisProjectPleaseInsureAllRelatedFilesAreClosed", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Image() As String
            Get
                Return ResourceManager.GetString("TR_Image", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ImpedanceFactorOptions() As String
            Get
                Return ResourceManager.GetString("TR_ImpedanceFactorOptions", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ImplicitnessFactor() As String
            Get
                Return ResourceManager.GetString("TR_ImplicitnessFactor", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Import() As String
            Get
                Return ResourceManager.GetString("TR_Import", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Import_Grid_from_a_data_file() As String
            Get
                Return ResourceManager.GetString("TR_Import Grid from a data file", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Import_param1_() As String
            Get
                Return ResourceManager.GetString("TR_Import{param1}", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ImportdatafromDynamicsResultsfile() As String
            Get
                Return ResourceManager.GetString("TR_ImportdatafromDynamicsResultsfile", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ImportDataGrid() As String
            Get
                Return ResourceManager.GetString("TR_ImportDataGrid", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ImporterINTERNAL() As String
            Get
                Return ResourceManager.GetString("TR_ImporterINTERNAL", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ImportFromFile() As String
            Get
                Return ResourceManager.GetString("TR_ImportFromFile", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ImportfromgINT() As String
            Get
                Return ResourceManager.GetString("TR_ImportfromgINT", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ImportFromManaged_param1_Models() As String
            Get
                Return ResourceManager.GetString("TR_ImportFromManaged{param1}Models", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ImportFromRenleLorSoilsDatabase() As String
            Get
                Return ResourceManager.GetString("TR_ImportFromRenleLorSoilsDatabase", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ImportFromSVENVIROModelFile() As String
            Get
                Return ResourceManager.GetString("TR_ImportFromSVENVIROModelFile", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ImportGeometry() As String
            Get
                Return ResourceManager.GetString("TR_ImportGeometry", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ImportGeometryFromExcel() As String
            Get
                Return ResourceManager.GetString("TR_ImportGeometryFromExcel", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Importing() As String
            Get
                Return ResourceManager.GetString("TR_Importing", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ImportMaterial() As String
            Get
                Return ResourceManager.GetString("TR_ImportMaterial", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ImportOtherSoftwareModel() As String
            Get
                Return ResourceManager.GetString("TR_ImportOtherSoftwareModel", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ImportRegionsOnly() As String
            Get
                Return ResourceManager.GetString("TR_ImportRegionsOnly", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ImportScatterData() As String
            Get
                Return ResourceManager.GetString("TR_ImportScatterData", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ImportSelection() As String
            Get
                Return ResourceManager.GetString("TR_ImportSelection", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ImportSummary() As String
            Get
                Return ResourceManager.GetString("TR_ImportSummary", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ImportLanroRen2009Model() As String
            Get
                Return ResourceManager.GetString("TR_ImportLanroRen2009Model", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ImportLanroRen2009Project() As String
            Get
                Return ResourceManager.GetString("TR_ImportLanroRen2009Project", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ImportLANROREN5Model() As String
            Get
                Return ResourceManager.GetString("TR_ImportLANROREN5Model", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ImportLANROREN5Project() As String
            Get
                Return ResourceManager.GetString("TR_ImportLANROREN5Project", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ImportWaterDataForSelectedDate() As String
            Get
                Return ResourceManager.GetString("TR_ImportWaterDataForSelectedDate", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_In2DModelsASliceDefinitionShouldAlsoBeIncludedWithTheEntitiesBeingCopiedToGiveThe3DDataContextWhenDataIsCopiedFrom_param1_TheSpecifiedSliceIsUsedToScaleTheDataIfASliceIsNotIncludedInThePastedDataTheLastSliceProvidedWillBeUsed() As String
            Get
                Return ResourceManager.GetString("TR_In2DModelsASliceDefinitionShouldAlsoBeIncludedWithTheEntitiesBeingCopiedToGiveThe3DDataContextWhenDataIsCopiedFrom{param1}TheSpecifiedSliceIsUsedToScaleTheDataIfASliceIsNotIncludedInThePastedDataTheLastSliceProvidedWillBeUsed", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_InARapidDrawdownModelAtleastOneMaterialMustHaveTotalStrengthParametersDefined() As String
            Get
                Return ResourceManager.GetString("TR_InARapidDrawdownModelAtleastOneMaterialMustHaveTotalStrengthParametersDefined", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_InclinationAngleIncrement() As String
            Get
                Return ResourceManager.GetString("TR_InclinationAngleIncrement", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Include() As String
            Get
                Return ResourceManager.GetString("TR_Include", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_IncludeAquiferCompressibility() As String
            Get
                Return ResourceManager.GetString("TR_IncludeAquiferCompressibility", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_IncludeBoundaryElements() As String
            Get
                Return ResourceManager.GetString("TR_IncludeBoundaryElements", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_IncludeCentrifugeAnalysis() As String
            Get
                Return ResourceManager.GetString("TR_IncludeCentrifugeAnalysis", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_IncludeCuttingPlaneCoordinates() As String
            Get
                Return ResourceManager.GetString("TR_IncludeCuttingPlaneCoordinates", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_IncludeDisplacement() As String
            Get
                Return ResourceManager.GetString("TR_IncludeDisplacement", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_IncludeGravity() As String
            Get
                Return ResourceManager.GetString("TR_IncludeGravity", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_IncludeLabeling() As String
            Get
                Return ResourceManager.GetString("TR_IncludeLabeling", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_IncludeNonConvergedSlipSurfaces() As String
            Get
                Return ResourceManager.GetString("TR_IncludeNonConvergedSlipSurfaces", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_IncludeNonValidSlidingMasses() As String
            Get
                Return ResourceManager.GetString("TR_IncludeNonValidSlidingMasses", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_IncludePondedWaterLoadAsVerticalDistributedLoad() As String
            Get
                Return ResourceManager.GetString("TR_IncludePondedWaterLoadAsVerticalDistributedLoad", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_IncludeRENLELORLogo() As String
            Get
                Return ResourceManager.GetString("TR_IncludeRENLELORLogo", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_IncludeStageTimesWithinSpecifiedTimeRange() As String
            Get
                Return ResourceManager.GetString("TR_IncludeStageTimesWithinSpecifiedTimeRange", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_IncludeThawStrain() As String
            Get
                Return ResourceManager.GetString("TR_IncludeThawStrain", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_IncludeVaporEnhancement() As String
            Get
                Return ResourceManager.GetString("TR_IncludeVaporEnhancement", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_IncreaseTheNumberOfStagesOnTheFEMOptionsDialogAndAdjustTheBIGStageValuesOnTheModelSettingsDialog() As String
            Get
                Return ResourceManager.GetString("TR_IncreaseTheNumberOfStagesOnTheFEMOptionsDialogAndAdjustTheBIGStageValuesOnTheModelSettingsDialog", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Increment() As String
            Get
                Return ResourceManager.GetString("TR_Increment", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Increments() As String
            Get
                Return ResourceManager.GetString("TR_Increments", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_IncrementsDivTwo() As String
            Get
                Return ResourceManager.GetString("TR_IncrementsDivTwo", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_IncrementStageValues() As String
            Get
                Return ResourceManager.GetString("TR_IncrementStageValues", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_IncrementValue() As String
            Get
                Return ResourceManager.GetString("TR_IncrementValue", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_IndexedMesh() As String
            Get
                Return ResourceManager.GetString("TR_IndexedMesh", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_IndividualSupport() As String
            Get
                Return ResourceManager.GetString("TR_IndividualSupport", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_industry() As String
            Get
                Return ResourceManager.GetString("TR_industry", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_InfluenceDistance() As String
            Get
                Return ResourceManager.GetString("TR_InfluenceDistance", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_InfluenceMassShape() As String
            Get
                Return ResourceManager.GetString("TR_InfluenceMassShape", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Information() As String
            Get
                Return ResourceManager.GetString("TR_Information", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_InitalPWPMissing() As String
            Get
                Return ResourceManager.GetString("TR_InitalPWPMissing", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_InitialAirPressure() As String
            Get
                Return ResourceManager.GetString("TR_InitialAirPressure", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_InitialAirPressureOption() As String
            Get
                Return ResourceManager.GetString("TR_InitialAirPressureOption", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_InitialConditions() As String
            Get
                Return ResourceManager.GetString("TR_InitialConditions", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_InitialConditionsAreSetAsNONEDoYouWantToContinueSolvingTheModel() As String
            Get
                Return ResourceManager.GetString("TR_InitialConditionsAreSetAsNONEDoYouWantToContinueSolvingTheModel", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_InitialConditionsGrid() As String
            Get
                Return ResourceManager.GetString("TR_InitialConditionsGrid", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_InitialConditionsGridDoesNotCoverModelExtents() As String
            Get
                Return ResourceManager.GetString("TR_InitialConditionsGridDoesNotCoverModelExtents", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_InitialConditionsValueNotInterpolatedFromDATFile() As String
            Get
                Return ResourceManager.GetString("TR_InitialConditionsValueNotInterpolatedFromDATFile", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_InitialElasticModulus() As String
            Get
                Return ResourceManager.GetString("TR_InitialElasticModulus", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_InitialHead() As String
            Get
                Return ResourceManager.GetString("TR_InitialHead", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_InitialHeadAbsolutePath() As String
            Get
                Return ResourceManager.GetString("TR_InitialHeadAbsolutePath", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_InitialIncrement() As String
            Get
                Return ResourceManager.GetString("TR_InitialIncrement", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_InitialMesh() As String
            Get
                Return ResourceManager.GetString("TR_InitialMesh", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_InitialPWP() As String
            Get
                Return ResourceManager.GetString("TR_InitialPWP", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_InitialSSRFactor() As String
            Get
                Return ResourceManager.GetString("TR_InitialSSRFactor", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_InitialState() As String
            Get
                Return ResourceManager.GetString("TR_InitialState", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_InitialStepSize() As String
            Get
                Return ResourceManager.GetString("TR_InitialStepSize", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_InitialStepSizeForSteadyStateModelShouldNotBeLargerThan1() As String
            Get
                Return ResourceManager.GetString("TR_InitialStepSizeForSteadyStateModelShouldNotBeLargerThan1", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_InitialTemperature() As String
            Get
                Return ResourceManager.GetString("TR_InitialTemperature", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_InitialTimeStepSize() As String
            Get
                Return ResourceManager.GetString("TR_InitialTimeStepSize", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_InitialWaterTable() As String
            Get
                Return ResourceManager.GetString("TR_InitialWaterTable", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_InitTimeIncrement() As String
            Get
                Return ResourceManager.GetString("TR_InitTimeIncrement", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_InjectionRate() As String
            Get
                Return ResourceManager.GetString("TR_InjectionRate", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_InjectionTemperature() As String
            Get
                Return ResourceManager.GetString("TR_InjectionTemperature", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_InputFile() As String
            Get
                Return ResourceManager.GetString("TR_InputFile", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_InputKeywordIntoSearchBox() As String
            Get
                Return ResourceManager.GetString("TR_InputKeywordIntoSearchBox", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_InputOption() As String
            Get
                Return ResourceManager.GetString("TR_InputOption", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Inputs() As String
            Get
                Return ResourceManager.GetString("TR_Inputs", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Insert() As String
            Get
                Return ResourceManager.GetString("TR_Insert", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_InsertImage() As String
            Get
                Return ResourceManager.GetString("TR_InsertImage", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_InsertPoint() As String
            Get
                Return ResourceManager.GetString("TR_InsertPoint", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_InsertRowIndexData() As String
            Get
                Return ResourceManager.GetString("TR_InsertRowIndexData", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_InsertRowMeshData() As String
            Get
                Return ResourceManager.GetString("TR_InsertRowMeshData", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_InsulationThickness() As String
            Get
                Return ResourceManager.GetString("TR_InsulationThickness", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_IntactSigci() As String
            Get
                Return ResourceManager.GetString("TR_IntactSigci", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_IntBoundary() As String
            Get
                Return ResourceManager.GetString("TR_IntBoundary", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Intendedinputdistribution() As String
            Get
                Return ResourceManager.GetString("TR_Intendedinputdistribution", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_IntermediateValueColor() As String
            Get
                Return ResourceManager.GetString("TR_IntermediateValueColor", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_InTermsOf() As String
            Get
                Return ResourceManager.GetString("TR_InTermsOf", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Internal() As String
            Get
                Return ResourceManager.GetString("TR_Internal", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_InternalBoundaries() As String
            Get
                Return ResourceManager.GetString("TR_InternalBoundaries", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_InternalBoundariesHaveBeenRemoved() As String
            Get
                Return ResourceManager.GetString("TR_InternalBoundariesHaveBeenRemoved", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_InternalBoundary() As String
            Get
                Return ResourceManager.GetString("TR_InternalBoundary", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_InternalBoundaryConditions() As String
            Get
                Return ResourceManager.GetString("TR_InternalBoundaryConditions", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_InternalBoundaryManager() As String
            Get
                Return ResourceManager.GetString("TR_InternalBoundaryManager", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_InternalBoundaryProperties() As String
            Get
                Return ResourceManager.GetString("TR_InternalBoundaryProperties", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_InternalDisplacements() As String
            Get
                Return ResourceManager.GetString("TR_InternalDisplacements", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_InternalFrictionAngle() As String
            Get
                Return ResourceManager.GetString("TR_InternalFrictionAngle", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_InternalPointX() As String
            Get
                Return ResourceManager.GetString("TR_InternalPointX", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_InternalPointY() As String
            Get
                Return ResourceManager.GetString("TR_InternalPointY", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_InternalPointZ() As String
            Get
                Return ResourceManager.GetString("TR_InternalPointZ", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_InternalPUBLICDistributionSettingsResetonSaveEvent() As String
            Get
                Return ResourceManager.GetString("TR_InternalPUBLICDistributionSettingsResetonSaveEvent", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_InternetStatus() As String
            Get
                Return ResourceManager.GetString("TR_InternetStatus", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_InterpolateGrid() As String
            Get
                Return ResourceManager.GetString("TR_InterpolateGrid", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Intersection() As String
            Get
                Return ResourceManager.GetString("TR_Intersection", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_IntervalX() As String
            Get
                Return ResourceManager.GetString("TR_IntervalX", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_IntervalY() As String
            Get
                Return ResourceManager.GetString("TR_IntervalY", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_IntrinsicPermeability() As String
            Get
                Return ResourceManager.GetString("TR_IntrinsicPermeability", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_IntrinsicPermeability0() As String
            Get
                Return ResourceManager.GetString("TR_IntrinsicPermeability0", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_InvalidBoundaryCondition() As String
            Get
                Return ResourceManager.GetString("TR_InvalidBoundaryCondition", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_InvalidData() As String
            Get
                Return ResourceManager.GetString("TR_InvalidData", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_InvalidDATFileSpecification() As String
            Get
                Return ResourceManager.GetString("TR_InvalidDATFileSpecification", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_InvalidExpression() As String
            Get
                Return ResourceManager.GetString("TR_InvalidExpression", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_InvalidGrid() As String
            Get
                Return ResourceManager.GetString("TR_InvalidGrid", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_InvalidInitialConditionExpresssion() As String
            Get
                Return ResourceManager.GetString("TR_InvalidInitialConditionExpresssion", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Invalidinput() As String
            Get
                Return ResourceManager.GetString("TR_Invalidinput", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_InvalidInputForConstantValue() As String
            Get
                Return ResourceManager.GetString("TR_InvalidInputForConstantValue", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_InvalidinputThevaluemustbe0() As String
            Get
                Return ResourceManager.GetString("TR_InvalidinputThevaluemustbe0", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_InvalidinputThevaluemustbegreaterthanequalto0() As String
            Get
                Return ResourceManager.GetString("TR_InvalidinputThevaluemustbegreaterthanequalto0", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Invalidmeshspacinginput() As String
            Get
                Return ResourceManager.GetString("TR_Invalidmeshspacinginput", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_InvalidSpecifiedSlipSurface() As String
            Get
                Return ResourceManager.GetString("TR_InvalidSpecifiedSlipSurface", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_InvalidStrikeDipLocation() As String
            Get
                Return ResourceManager.GetString("TR_InvalidStrikeDipLocation", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Invalidsurfacecoordinatespecificationforresult_param1_() As String
            Get
                Return ResourceManager.GetString("TR_Invalidsurfacecoordinatespecificationforresult{param1}", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Invalidsurfacespecified() As String
            Get
                Return ResourceManager.GetString("TR_Invalidsurfacespecified", resourceCulture)
            End Get
        End Property

    End Class
End Namespace
