Namespace My.Resources

    Partial Friend Class SVCStrings

        Friend Shared ReadOnly Property TR_BasedOnYenEquation() As String
            Get
                Return ResourceManager.GetString("TR_BasedOnYenEquation", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_BaseFrictionAngle() As String
            Get
                Return ResourceManager.GetString("TR_BaseFrictionAngle", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Basic() As String
            Get
                Return ResourceManager.GetString("TR_Basic", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_BatchAnalysis() As String
            Get
                Return ResourceManager.GetString("TR_BatchAnalysis", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_BatchAnalysisGE() As String
            Get
                Return ResourceManager.GetString("TR_BatchAnalysisGE", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_BatchAnalysisGT() As String
            Get
                Return ResourceManager.GetString("TR_BatchAnalysisGT", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_BatchAnalysisPEST() As String
            Get
                Return ResourceManager.GetString("TR_BatchAnalysisPEST", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_BatchAnalysisWR() As String
            Get
                Return ResourceManager.GetString("TR_BatchAnalysisWR", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_BatchAnalyzeAllProjects() As String
            Get
                Return ResourceManager.GetString("TR_BatchAnalyzeAllProjects", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_BatchAnalyzeAllProjectsGE() As String
            Get
                Return ResourceManager.GetString("TR_BatchAnalyzeAllProjectsGE", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_BatchAnalyzeAllProjectsGT() As String
            Get
                Return ResourceManager.GetString("TR_BatchAnalyzeAllProjectsGT", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_BatchAnalyzeAllProjectsGTWR() As String
            Get
                Return ResourceManager.GetString("TR_BatchAnalyzeAllProjectsGTWR", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_BatchAnalyzeAllProjectsWR() As String
            Get
                Return ResourceManager.GetString("TR_BatchAnalyzeAllProjectsWR", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_BatchAnalyzeAllSlopeStabilityModels() As String
            Get
                Return ResourceManager.GetString("TR_BatchAnalyzeAllSlopeStabilityModels", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_BatchFit() As String
            Get
                Return ResourceManager.GetString("TR_BatchFit", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_BatchFitSoils() As String
            Get
                Return ResourceManager.GetString("TR_BatchFitSoils", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_BatchLogLocation() As String
            Get
                Return ResourceManager.GetString("TR_BatchLogLocation", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_BatchModelGroupModels() As String
            Get
                Return ResourceManager.GetString("TR_BatchModelGroupModels", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_BatchModelGroupProjects() As String
            Get
                Return ResourceManager.GetString("TR_BatchModelGroupProjects", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_BatchRunResultPleaseOpenModel() As String
            Get
                Return ResourceManager.GetString("TR_BatchRunResultPleaseOpenModel", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_BatchSlopeStability() As String
            Get
                Return ResourceManager.GetString("TR_BatchSlopeStability", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_BC_Type() As String
            Get
                Return ResourceManager.GetString("TR_BC_Type", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_BCFittingParameter() As String
            Get
                Return ResourceManager.GetString("TR_BCFittingParameter", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Bearing() As String
            Get
                Return ResourceManager.GetString("TR_Bearing", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_BeddingGuides() As String
            Get
                Return ResourceManager.GetString("TR_BeddingGuides", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_BeddingGuidesMustBeSequentiallyOrderedWithTheHighestOneOnTopOfTheList() As String
            Get
                Return ResourceManager.GetString("TR_BeddingGuidesMustBeSequentiallyOrderedWithTheHighestOneOnTopOfTheList", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_BeddingGuidesrequirea3DGeotechnicalSELECTEntitlementslicense() As String
            Get
                Return ResourceManager.GetString("TR_BeddingGuidesrequirea3DGeotechnicalSELECTEntitlementslicense", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_BelowPiezometricSurface() As String
            Get
                Return ResourceManager.GetString("TR_BelowPiezometricSurface", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_BelowRegion() As String
            Get
                Return ResourceManager.GetString("TR_BelowRegion", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_BendingMoment() As String
            Get
                Return ResourceManager.GetString("TR_BendingMoment", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_BetweenBeddingGuides() As String
            Get
                Return ResourceManager.GetString("TR_BetweenBeddingGuides", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_BIGFactor() As String
            Get
                Return ResourceManager.GetString("TR_BIGFactor", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_BIGFactorEqualsStaged() As String
            Get
                Return ResourceManager.GetString("TR_BIGFactorEqualsStaged", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Bimodal() As String
            Get
                Return ResourceManager.GetString("TR_Bimodal", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_BimodalFit() As String
            Get
                Return ResourceManager.GetString("TR_BimodalFit", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_BitumenContentb() As String
            Get
                Return ResourceManager.GetString("TR_BitumenContentb", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_BlankInputIsNOTAllowed() As String
            Get
                Return ResourceManager.GetString("TR_BlankInputIsNOTAllowed", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_BlockCentroidsAreAlreadyInRotatedPositions() As String
            Get
                Return ResourceManager.GetString("TR_BlockCentroidsAreAlreadyInRotatedPositions", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_BlockData() As String
            Get
                Return ResourceManager.GetString("TR_BlockData", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_BlocklineStroke() As String
            Get
                Return ResourceManager.GetString("TR_BlocklineStroke", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_BlockModel() As String
            Get
                Return ResourceManager.GetString("TR_BlockModel", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_BlockSearch() As String
            Get
                Return ResourceManager.GetString("TR_BlockSearch", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_BlockVisibility() As String
            Get
                Return ResourceManager.GetString("TR_BlockVisibility", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_BodyLoad() As String
            Get
                Return ResourceManager.GetString("TR_BodyLoad", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_BodyLoadApplied() As String
            Get
                Return ResourceManager.GetString("TR_BodyLoadApplied", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_BodyLoadCoefficient() As String
            Get
                Return ResourceManager.GetString("TR_BodyLoadCoefficient", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_bodyloadisalreadyapplied() As String
            Get
                Return ResourceManager.GetString("TR_bodyloadisalreadyapplied", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_BoldLines() As String
            Get
                Return ResourceManager.GetString("TR_BoldLines", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_BoltDiameter() As String
            Get
                Return ResourceManager.GetString("TR_BoltDiameter", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_BoltModel() As String
            Get
                Return ResourceManager.GetString("TR_BoltModel", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_BoltModulusE() As String
            Get
                Return ResourceManager.GetString("TR_BoltModulusE", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_BondShearStiffness() As String
            Get
                Return ResourceManager.GetString("TR_BondShearStiffness", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_BorderColor() As String
            Get
                Return ResourceManager.GetString("TR_BorderColor", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_BoreholePointMapping() As String
            Get
                Return ResourceManager.GetString("TR_BoreholePointMapping", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_BottomLeft() As String
            Get
                Return ResourceManager.GetString("TR_BottomLeft", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_BottomRight() As String
            Get
                Return ResourceManager.GetString("TR_BottomRight", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Boundaries() As String
            Get
                Return ResourceManager.GetString("TR_Boundaries", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Boundary() As String
            Get
                Return ResourceManager.GetString("TR_Boundary", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_BoundaryCondition() As String
            Get
                Return ResourceManager.GetString("TR_BoundaryCondition", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_boundaryconditionisnotvalidforPointorLineSegmentassignments() As String
            Get
                Return ResourceManager.GetString("TR_boundaryconditionisnotvalidforPointorLineSegmentassignments", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_boundaryconditionisnotvalidontheinneredgesofthemodel() As String
            Get
                Return ResourceManager.GetString("TR_boundaryconditionisnotvalidontheinneredgesofthemodel", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_boundaryconditionisnotvalidontheouteredgesofthemodel() As String
            Get
                Return ResourceManager.GetString("TR_boundaryconditionisnotvalidontheouteredgesofthemodel", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_BoundaryConditionManager() As String
            Get
                Return ResourceManager.GetString("TR_BoundaryConditionManager", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_BoundaryConditions() As String
            Get
                Return ResourceManager.GetString("TR_BoundaryConditions", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_BoundaryConditionsAllAxesLineSegment() As String
            Get
                Return ResourceManager.GetString("TR_BoundaryConditionsAllAxesLineSegment", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_BoundaryConditionsAllAxesSinglePoint() As String
            Get
                Return ResourceManager.GetString("TR_BoundaryConditionsAllAxesSinglePoint", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_BoundaryConditionsXAxisLineSegment() As String
            Get
                Return ResourceManager.GetString("TR_BoundaryConditionsXAxisLineSegment", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_BoundaryConditionsXAxisSinglePoint() As String
            Get
                Return ResourceManager.GetString("TR_BoundaryConditionsXAxisSinglePoint", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_BoundaryConditionsYAxisLineSegment() As String
            Get
                Return ResourceManager.GetString("TR_BoundaryConditionsYAxisLineSegment", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_BoundaryConditionsYAxisSinglePoint() As String
            Get
                Return ResourceManager.GetString("TR_BoundaryConditionsYAxisSinglePoint", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_BoundaryConditionsZAxisLineSegment() As String
            Get
                Return ResourceManager.GetString("TR_BoundaryConditionsZAxisLineSegment", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_BoundaryConditionsZAxisSinglePoint() As String
            Get
                Return ResourceManager.GetString("TR_BoundaryConditionsZAxisSinglePoint", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_BoundaryData() As String
            Get
                Return ResourceManager.GetString("TR_BoundaryData", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_BoundaryfluxwasfoundtobebothinternalandexternalPleasesplitintoseparateboundaryfluxes() As String
            Get
                Return ResourceManager.GetString("TR_BoundaryfluxwasfoundtobebothinternalandexternalPleasesplitintoseparateboundaryfluxe" &
                        "s", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_BoundaryManager() As String
            Get
                Return ResourceManager.GetString("TR_BoundaryManager", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_BoundaryMeshEdgeInformation() As String
            Get
                Return ResourceManager.GetString("TR_BoundaryMeshEdgeInformation", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_BoundaryMeshFaceInformation() As String
            Get
                Return ResourceManager.GetString("TR_BoundaryMeshFaceInformation", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_BoundaryName() As String
            Get
                Return ResourceManager.GetString("TR_BoundaryName", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_BrooksAndCoreyResidualVWC() As String
            Get
                Return ResourceManager.GetString("TR_BrooksAndCoreyResidualVWC", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Browse() As String
            Get
                Return ResourceManager.GetString("TR_Browse", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_BuildModel() As String
            Get
                Return ResourceManager.GetString("TR_BuildModel", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_BulkDensityMustBeGreaterThanZero() As String
            Get
                Return ResourceManager.GetString("TR_BulkDensityMustBeGreaterThanZero", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_BuoyantUnitWeightEqu() As String
            Get
                Return ResourceManager.GetString("TR_BuoyantUnitWeightEqu", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Busy() As String
            Get
                Return ResourceManager.GetString("TR_Busy", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_By_param1_() As String
            Get
                Return ResourceManager.GetString("TR_By{param1}", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ByCoordinate() As String
            Get
                Return ResourceManager.GetString("TR_ByCoordinate", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ByDepth() As String
            Get
                Return ResourceManager.GetString("TR_ByDepth", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ByElevation() As String
            Get
                Return ResourceManager.GetString("TR_ByElevation", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ByRegion() As String
            Get
                Return ResourceManager.GetString("TR_ByRegion", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_BySystem() As String
            Get
                Return ResourceManager.GetString("TR_BySystem", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_CableDiameter() As String
            Get
                Return ResourceManager.GetString("TR_CableDiameter", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_CableModulusE() As String
            Get
                Return ResourceManager.GetString("TR_CableModulusE", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_CablePeak() As String
            Get
                Return ResourceManager.GetString("TR_CablePeak", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_CADWindow() As String
            Get
                Return ResourceManager.GetString("TR_CADWindow", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_CalcFromPoissonRatio() As String
            Get
                Return ResourceManager.GetString("TR_CalcFromPoissonRatio", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Calculate() As String
            Get
                Return ResourceManager.GetString("TR_Calculate", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_CalculateBaseOnSaturatedCondition() As String
            Get
                Return ResourceManager.GetString("TR_CalculateBaseOnSaturatedCondition", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_CalculateByLayer() As String
            Get
                Return ResourceManager.GetString("TR_CalculateByLayer", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Calculated() As String
            Get
                Return ResourceManager.GetString("TR_Calculated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_CalculatedValues() As String
            Get
                Return ResourceManager.GetString("TR_CalculatedValues", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_CalculateNewmarkPermanentDisplacement() As String
            Get
                Return ResourceManager.GetString("TR_CalculateNewmarkPermanentDisplacement", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_CalculateRegionArea() As String
            Get
                Return ResourceManager.GetString("TR_CalculateRegionArea", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_CalculateRegionVolume() As String
            Get
                Return ResourceManager.GetString("TR_CalculateRegionVolume", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_CalculateShearStrengthReductionSSRFactor() As String
            Get
                Return ResourceManager.GetString("TR_CalculateShearStrengthReductionSSRFactor", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_CalculateVolume() As String
            Get
                Return ResourceManager.GetString("TR_CalculateVolume", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_CalculateYieldCoefficient_Ky_ForAllSlipSurfaces() As String
            Get
                Return ResourceManager.GetString("TR_CalculateYieldCoefficient(Ky)ForAllSlipSurfaces", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Calculation() As String
            Get
                Return ResourceManager.GetString("TR_Calculation", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_CalculationMethod() As String
            Get
                Return ResourceManager.GetString("TR_CalculationMethod", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_CalculationMethods() As String
            Get
                Return ResourceManager.GetString("TR_CalculationMethods", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_CalculationModeUplift() As String
            Get
                Return ResourceManager.GetString("TR_CalculationModeUplift", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Calibration() As String
            Get
                Return ResourceManager.GetString("TR_Calibration", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_CalloutDirection() As String
            Get
                Return ResourceManager.GetString("TR_CalloutDirection", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_CalloutLength() As String
            Get
                Return ResourceManager.GetString("TR_CalloutLength", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Cancel() As String
            Get
                Return ResourceManager.GetString("TR_Cancel", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_CancelDrawing() As String
            Get
                Return ResourceManager.GetString("TR_CancelDrawing", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_CannotAccessWebServerPleaseCheckTheInternetConnectionAndLogInAgain() As String
            Get
                Return ResourceManager.GetString("TR_CannotAccessWebServerPleaseCheckTheInternetConnectionAndLogInAgain", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_cannotbeconstructedmorethanoncecontinuously() As String
            Get
                Return ResourceManager.GetString("TR_cannotbeconstructedmorethanoncecontinuously", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_cannotbeexcavatedmorethanoncecontinuously() As String
            Get
                Return ResourceManager.GetString("TR_cannotbeexcavatedmorethanoncecontinuously", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_CannotBeIgnoredDespiteTheGlobalSetting() As String
            Get
                Return ResourceManager.GetString("TR_CannotBeIgnoredDespiteTheGlobalSetting", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_CannotCopyMultipleComponents() As String
            Get
                Return ResourceManager.GetString("TR_CannotCopyMultipleComponents", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_CannotCopyMultipleMaterials() As String
            Get
                Return ResourceManager.GetString("TR_CannotCopyMultipleMaterials", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_CannotExportMultiSoils() As String
            Get
                Return ResourceManager.GetString("TR_CannotExportMultiSoils", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_CannotimportamixofPiezometertimesystemsPleaseensurethatallofthePiezometersbeingimportedareeitherallAbsolutedatetimeandRelativewithreferencedateorallRelativetime() As String
            Get
                Return ResourceManager.GetString("TR_CannotimportamixofPiezometertimesystemsPleaseensurethatallofthePiezometersbeingimpo" &
                        "rtedareeitherallAbsolutedatetimeandRelativewithreferencedateorallRelativetime", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_CanNotInsertAPointOnACircle() As String
            Get
                Return ResourceManager.GetString("TR_CanNotInsertAPointOnACircle", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_CannotLeaveFileNameEmpty() As String
            Get
                Return ResourceManager.GetString("TR_CannotLeaveFileNameEmpty", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_CanNotSaveUserModelInDistributionProject() As String
            Get
                Return ResourceManager.GetString("TR_CanNotSaveUserModelInDistributionProject", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_CapillaryPressureAtZeroSaturation() As String
            Get
                Return ResourceManager.GetString("TR_CapillaryPressureAtZeroSaturation", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_CaptureCurrentView() As String
            Get
                Return ResourceManager.GetString("TR_CaptureCurrentView", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Category() As String
            Get
                Return ResourceManager.GetString("TR_Category", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_CauchyBCFormat() As String
            Get
                Return ResourceManager.GetString("TR_CauchyBCFormat", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_CBCIsInUse() As String
            Get
                Return ResourceManager.GetString("TR_CBCIsInUse", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Center() As String
            Get
                Return ResourceManager.GetString("TR_Center", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_CenterAndRadius() As String
            Get
                Return ResourceManager.GetString("TR_CenterAndRadius", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_CenterPercent() As String
            Get
                Return ResourceManager.GetString("TR_CenterPercent", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ChangeCategory() As String
            Get
                Return ResourceManager.GetString("TR_ChangeCategory", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ChangeClimateBCIntoOtherTypeInTheFollowingBoundaries() As String
            Get
                Return ResourceManager.GetString("TR_ChangeClimateBCIntoOtherTypeInTheFollowingBoundaries", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ChangeMethod() As String
            Get
                Return ResourceManager.GetString("TR_ChangeMethod", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ChangePwd() As String
            Get
                Return ResourceManager.GetString("TR_ChangePwd", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ChangesCannotBeMadeToRENLELORDistributionModelsWouldYouLikeToMakeACopyOfTheModel() As String
            Get
                Return ResourceManager.GetString("TR_ChangesCannotBeMadeToRENLELORDistributionModelsWouldYouLikeToMakeACopyOfTheModel", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ChangeType() As String
            Get
                Return ResourceManager.GetString("TR_ChangeType", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ChangeTypeToHistory() As String
            Get
                Return ResourceManager.GetString("TR_ChangeTypeToHistory", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ChangeTypeToReport() As String
            Get
                Return ResourceManager.GetString("TR_ChangeTypeToReport", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_CharacteristicLength() As String
            Get
                Return ResourceManager.GetString("TR_CharacteristicLength", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Check() As String
            Get
                Return ResourceManager.GetString("TR_Check", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Check_param1_Parameters() As String
            Get
                Return ResourceManager.GetString("TR_Check{param1}Parameters", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_CheckAnalysisSettings() As String
            Get
                Return ResourceManager.GetString("TR_CheckAnalysisSettings", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_CheckDefaultClimateGraphs() As String
            Get
                Return ResourceManager.GetString("TR_CheckDefaultClimateGraphs", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Checked() As String
            Get
                Return ResourceManager.GetString("TR_Checked", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_CheckErrorFile() As String
            Get
                Return ResourceManager.GetString("TR_CheckErrorFile", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_CheckFlexPDE() As String
            Get
                Return ResourceManager.GetString("TR_CheckFlexPDE", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_CheckFlexPDEInstall() As String
            Get
                Return ResourceManager.GetString("TR_CheckFlexPDEInstall", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_CheckForInvalidResultsAfterLimitedRegionChange() As String
            Get
                Return ResourceManager.GetString("TR_CheckForInvalidResultsAfterLimitedRegionChange", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_CheckForUpdates() As String
            Get
                Return ResourceManager.GetString("TR_CheckForUpdates", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_CheckingForNewVersion() As String
            Get
                Return ResourceManager.GetString("TR_CheckingForNewVersion", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_CheckMaxIncrement() As String
            Get
                Return ResourceManager.GetString("TR_CheckMaxIncrement", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_CheckModel() As String
            Get
                Return ResourceManager.GetString("TR_CheckModel", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_CheckProbability() As String
            Get
                Return ResourceManager.GetString("TR_CheckProbability", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_CheckSensitivity() As String
            Get
                Return ResourceManager.GetString("TR_CheckSensitivity", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_CheckSurfaceElevations() As String
            Get
                Return ResourceManager.GetString("TR_CheckSurfaceElevations", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_CheckSurfaceName() As String
            Get
                Return ResourceManager.GetString("TR_CheckSurfaceName", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_CheckTheRegionSeparationOptionOnTheAcuMeshPlotManagerThenReanalyzeTheModel() As String
            Get
                Return ResourceManager.GetString("TR_CheckTheRegionSeparationOptionOnTheAcuMeshPlotManagerThenReanalyzeTheModel", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_CheckUSBSecurityKey() As String
            Get
                Return ResourceManager.GetString("TR_CheckUSBSecurityKey", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_CheckVariables() As String
            Get
                Return ResourceManager.GetString("TR_CheckVariables", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_CheckVoidRatioParameters() As String
            Get
                Return ResourceManager.GetString("TR_CheckVoidRatioParameters", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Choose() As String
            Get
                Return ResourceManager.GetString("TR_Choose", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ChooseaRenleLorSoilsMaterialfile() As String
            Get
                Return ResourceManager.GetString("TR_ChooseaRenleLorSoilsMaterialfile", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ChooseExistingProjectPath() As String
            Get
                Return ResourceManager.GetString("TR_ChooseExistingProjectPath", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ChooseMaterial() As String
            Get
                Return ResourceManager.GetString("TR_ChooseMaterial", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ChoosepathtoblockmodelCSVfile() As String
            Get
                Return ResourceManager.GetString("TR_ChoosepathtoblockmodelCSVfile", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ChooseSegment() As String
            Get
                Return ResourceManager.GetString("TR_ChooseSegment", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ChooseSupportType() As String
            Get
                Return ResourceManager.GetString("TR_ChooseSupportType", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ChooseTheRulerToFormat() As String
            Get
                Return ResourceManager.GetString("TR_ChooseTheRulerToFormat", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ChooseWaterTable() As String
            Get
                Return ResourceManager.GetString("TR_ChooseWaterTable", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Circle() As String
            Get
                Return ResourceManager.GetString("TR_Circle", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_CircleFilled() As String
            Get
                Return ResourceManager.GetString("TR_CircleFilled", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_CircleOutline() As String
            Get
                Return ResourceManager.GetString("TR_CircleOutline", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_CircleRadius() As String
            Get
                Return ResourceManager.GetString("TR_CircleRadius", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_CircleRadiusPercent() As String
            Get
                Return ResourceManager.GetString("TR_CircleRadiusPercent", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_city() As String
            Get
                Return ResourceManager.GetString("TR_city", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ClassicProjectView() As String
            Get
                Return ResourceManager.GetString("TR_ClassicProjectView", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Classification() As String
            Get
                Return ResourceManager.GetString("TR_Classification", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ClassificationStandard() As String
            Get
                Return ResourceManager.GetString("TR_ClassificationStandard", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Classify() As String
            Get
                Return ResourceManager.GetString("TR_Classify", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ClayFraction() As String
            Get
                Return ResourceManager.GetString("TR_ClayFraction", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_CleanUp() As String
            Get
                Return ResourceManager.GetString("TR_CleanUp", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_CleanUpAllProjects() As String
            Get
                Return ResourceManager.GetString("TR_CleanUpAllProjects", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_CleanUpProjects() As String
            Get
                Return ResourceManager.GetString("TR_CleanUpProjects", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_CleanUpSelectedProject() As String
            Get
                Return ResourceManager.GetString("TR_CleanUpSelectedProject", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Clear() As String
            Get
                Return ResourceManager.GetString("TR_Clear", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ClearAll() As String
            Get
                Return ResourceManager.GetString("TR_ClearAll", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ClearAllFilters() As String
            Get
                Return ResourceManager.GetString("TR_ClearAllFilters", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ClearLocalSlipSurfaces() As String
            Get
                Return ResourceManager.GetString("TR_ClearLocalSlipSurfaces", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ClearPublicModels() As String
            Get
                Return ResourceManager.GetString("TR_ClearPublicModels", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ClearPublicResourceCache() As String
            Get
                Return ResourceManager.GetString("TR_ClearPublicResourceCache", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ClearSearchFilter() As String
            Get
                Return ResourceManager.GetString("TR_ClearSearchFilter", resourceCulture)
            End Get
        End Property
    End Class
End Namespace
