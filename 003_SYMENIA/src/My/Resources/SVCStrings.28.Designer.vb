Namespace My.Resources

    Friend Partial Class SVCStrings

        Friend Shared ReadOnly Property TR_SomeMeshLinePointsAreOutsideOfTheGeometryBoundary__param1_WhichWillBeCutOffAutomatically() As String
            Get
                Return ResourceManager.GetString("TR_SomeMeshLinePointsAreOutsideOfTheGeometryBoundary,{param1}WhichWillBeCutOffAutomatically", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_SomeOfTheVWCDataAreLargerThan1() As String
            Get
                Return ResourceManager.GetString("TR_SomeOfTheVWCDataAreLargerThan1", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_SomeoralloftheGroundSurfacesegmentsalreadycontainavalidboundaryconditionSelectYEStoREPLACEALLassignmentsasshownhereSelectNOtoKEEPEXISTINGassignmentsandADDNEWassignmentswhereneeded() As String
            Get
                Return ResourceManager.GetString("TR_SomeoralloftheGroundSurfacesegmentsalreadycontainavalidboundaryconditionSelectYEStoREPLACEALLassignmentsasshownhereSelectNOtoKEEPEXISTINGassignmentsandADDNEWassignmentswhereneeded", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_SomePolylinePointsAreOutsideOfTheGeometryBoundary_param1_whichWillBeCutOffAutomatically() As String
            Get
                Return ResourceManager.GetString("TR_SomePolylinePointsAreOutsideOfTheGeometryBoundary{param1}whichWillBeCutOffAutomatically", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_SomeStandardFluxVariablesDisabled() As String
            Get
                Return ResourceManager.GetString("TR_SomeStandardFluxVariablesDisabled", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_SomeStandardTemperatureVariablesDisabled() As String
            Get
                Return ResourceManager.GetString("TR_SomeStandardTemperatureVariablesDisabled", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_SomethingIsWrongInLoadInitialization() As String
            Get
                Return ResourceManager.GetString("TR_SomethingIsWrongInLoadInitialization", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Source() As String
            Get
                Return ResourceManager.GetString("TR_Source", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_SpatialVariabilityAnalysis() As String
            Get
                Return ResourceManager.GetString("TR_SpatialVariabilityAnalysis", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_SpatialVariabilityContouring() As String
            Get
                Return ResourceManager.GetString("TR_SpatialVariabilityContouring", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_SpecificationofLayerRequired() As String
            Get
                Return ResourceManager.GetString("TR_SpecificationofLayerRequired", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_SpecificationofRegionRequired() As String
            Get
                Return ResourceManager.GetString("TR_SpecificationofRegionRequired", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_SpecificGravity() As String
            Get
                Return ResourceManager.GetString("TR_SpecificGravity", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_SpecificGravityGs() As String
            Get
                Return ResourceManager.GetString("TR_SpecificGravityGs", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_SpecificGravityofBitumenGb() As String
            Get
                Return ResourceManager.GetString("TR_SpecificGravityofBitumenGb", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_SpecificGravityofFineGf() As String
            Get
                Return ResourceManager.GetString("TR_SpecificGravityofFineGf", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_SpecificGravityofSandGsd() As String
            Get
                Return ResourceManager.GetString("TR_SpecificGravityofSandGsd", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_SpecificHeatCapacityOfRock() As String
            Get
                Return ResourceManager.GetString("TR_SpecificHeatCapacityOfRock", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_SpecificHeatOfSoil() As String
            Get
                Return ResourceManager.GetString("TR_SpecificHeatOfSoil", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_SpecifyDate() As String
            Get
                Return ResourceManager.GetString("TR_SpecifyDate", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_SpecifyFlexPDEResultsInputFile() As String
            Get
                Return ResourceManager.GetString("TR_SpecifyFlexPDEResultsInputFile", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_SpecifyInitial() As String
            Get
                Return ResourceManager.GetString("TR_SpecifyInitial", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_SpecifyPiezometerTime() As String
            Get
                Return ResourceManager.GetString("TR_SpecifyPiezometerTime", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_SpecifyTheRelativeTimeForTheHeadData() As String
            Get
                Return ResourceManager.GetString("TR_SpecifyTheRelativeTimeForTheHeadData", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_SpecifyTheRelativeTimeThatCorresponds() As String
            Get
                Return ResourceManager.GetString("TR_SpecifyTheRelativeTimeThatCorresponds", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_SpecifyTheSolutionFilesPath() As String
            Get
                Return ResourceManager.GetString("TR_SpecifyTheSolutionFilesPath", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_SpectralPseudoStaticLoad() As String
            Get
                Return ResourceManager.GetString("TR_SpectralPseudoStaticLoad", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Spencer() As String
            Get
                Return ResourceManager.GetString("TR_Spencer", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_SphereFilled() As String
            Get
                Return ResourceManager.GetString("TR_SphereFilled", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_SphereOutline() As String
            Get
                Return ResourceManager.GetString("TR_SphereOutline", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_SpringStartDateMustBeInSameYearAsModelStartDate() As String
            Get
                Return ResourceManager.GetString("TR_SpringStartDateMustBeInSameYearAsModelStartDate", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_SQLite() As String
            Get
                Return ResourceManager.GetString("TR_SQLite", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Squared() As String
            Get
                Return ResourceManager.GetString("TR_Squared", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_SquareFilled() As String
            Get
                Return ResourceManager.GetString("TR_SquareFilled", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_SquareOutline() As String
            Get
                Return ResourceManager.GetString("TR_SquareOutline", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_SRFMaxDisplacement() As String
            Get
                Return ResourceManager.GetString("TR_SRFMaxDisplacement", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_SSRFactorTolerance() As String
            Get
                Return ResourceManager.GetString("TR_SSRFactorTolerance", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_SSRNotAvailableForALargeStrainAnalysis() As String
            Get
                Return ResourceManager.GetString("TR_SSRNotAvailableForALargeStrainAnalysis", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_SSRNotAvailableForASkemptonAnalysis() As String
            Get
                Return ResourceManager.GetString("TR_SSRNotAvailableForASkemptonAnalysis", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_SSRSearchingArea() As String
            Get
                Return ResourceManager.GetString("TR_SSRSearchingArea", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Stage() As String
            Get
                Return ResourceManager.GetString("TR_Stage", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Stage1CannotBeDeleted() As String
            Get
                Return ResourceManager.GetString("TR_Stage1CannotBeDeleted", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_StageBC() As String
            Get
                Return ResourceManager.GetString("TR_StageBC", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_StageBoundaryConditions() As String
            Get
                Return ResourceManager.GetString("TR_StageBoundaryConditions", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_StagedBIGParameterError() As String
            Get
                Return ResourceManager.GetString("TR_StagedBIGParameterError", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_StagedBIGparameterIsNotIncreasing() As String
            Get
                Return ResourceManager.GetString("TR_StagedBIGparameterIsNotIncreasing", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_StageDistribution() As String
            Get
                Return ResourceManager.GetString("TR_StageDistribution", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_StageDurationTimeIterationshouldbegreaterthan0() As String
            Get
                Return ResourceManager.GetString("TR_StageDurationTimeIterationshouldbegreaterthan0", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_StageFactors() As String
            Get
                Return ResourceManager.GetString("TR_StageFactors", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_StageLoad() As String
            Get
                Return ResourceManager.GetString("TR_StageLoad", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_StageName() As String
            Get
                Return ResourceManager.GetString("TR_StageName", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_StageNameInput() As String
            Get
                Return ResourceManager.GetString("TR_StageNameInput", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Stagenamemustbeset() As String
            Get
                Return ResourceManager.GetString("TR_Stagenamemustbeset", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_StageParameters() As String
            Get
                Return ResourceManager.GetString("TR_StageParameters", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Stages() As String
            Get
                Return ResourceManager.GetString("TR_Stages", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_StageSeries() As String
            Get
                Return ResourceManager.GetString("TR_StageSeries", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_StageSettings() As String
            Get
                Return ResourceManager.GetString("TR_StageSettings", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_StagesWarning() As String
            Get
                Return ResourceManager.GetString("TR_StagesWarning", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_StageValues() As String
            Get
                Return ResourceManager.GetString("TR_StageValues", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Standard() As String
            Get
                Return ResourceManager.GetString("TR_Standard", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_StandardErrorOfTheEstimate() As String
            Get
                Return ResourceManager.GetString("TR_StandardErrorOfTheEstimate", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Start() As String
            Get
                Return ResourceManager.GetString("TR_Start", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_StartAnalysis() As String
            Get
                Return ResourceManager.GetString("TR_StartAnalysis", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_StartAngle() As String
            Get
                Return ResourceManager.GetString("TR_StartAngle", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_StartDrawing() As String
            Get
                Return ResourceManager.GetString("TR_StartDrawing", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_StartPointOfLine() As String
            Get
                Return ResourceManager.GetString("TR_StartPointOfLine", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_StartPointOfPattern() As String
            Get
                Return ResourceManager.GetString("TR_StartPointOfPattern", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_StartPointOfSlopeDirectionLine() As String
            Get
                Return ResourceManager.GetString("TR_StartPointOfSlopeDirectionLine", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_StartTime() As String
            Get
                Return ResourceManager.GetString("TR_StartTime", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_StartValue() As String
            Get
                Return ResourceManager.GetString("TR_StartValue", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_StartX() As String
            Get
                Return ResourceManager.GetString("TR_StartX", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_StartY() As String
            Get
                Return ResourceManager.GetString("TR_StartY", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_State() As String
            Get
                Return ResourceManager.GetString("TR_State", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_StaticPiezometricLevel() As String
            Get
                Return ResourceManager.GetString("TR_StaticPiezometricLevel", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_StaticWaterLevel() As String
            Get
                Return ResourceManager.GetString("TR_StaticWaterLevel", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_StaticWaterLevelTypeNotSpecified() As String
            Get
                Return ResourceManager.GetString("TR_StaticWaterLevelTypeNotSpecified", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Station() As String
            Get
                Return ResourceManager.GetString("TR_Station", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Status() As String
            Get
                Return ResourceManager.GetString("TR_Status", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Steady() As String
            Get
                Return ResourceManager.GetString("TR_Steady", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Steady_stateModels() As String
            Get
                Return ResourceManager.GetString("TR_Steady-stateModels", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Step() As String
            Get
                Return ResourceManager.GetString("TR_Step", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Steps() As String
            Get
                Return ResourceManager.GetString("TR_Steps", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_StepSeries() As String
            Get
                Return ResourceManager.GetString("TR_StepSeries", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_StepSize() As String
            Get
                Return ResourceManager.GetString("TR_StepSize", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_StillAddTheExcessPorePressureIfInitalPorePressureIsLessThanZero() As String
            Get
                Return ResourceManager.GetString("TR_StillAddTheExcessPorePressureIfInitalPorePressureIsLessThanZero", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_StopDrawing() As String
            Get
                Return ResourceManager.GetString("TR_StopDrawing", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Stopifconvergencecantbereachedaftermaximumiteration() As String
            Get
                Return ResourceManager.GetString("TR_Stopifconvergencecantbereachedaftermaximumiteration", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Streamtraces() As String
            Get
                Return ResourceManager.GetString("TR_Streamtraces", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_StreamtraceTime() As String
            Get
                Return ResourceManager.GetString("TR_StreamtraceTime", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_StrengthParameters() As String
            Get
                Return ResourceManager.GetString("TR_StrengthParameters", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_StrengthReductionFactor() As String
            Get
                Return ResourceManager.GetString("TR_StrengthReductionFactor", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Stress() As String
            Get
                Return ResourceManager.GetString("TR_Stress", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_StressAnalysisType() As String
            Get
                Return ResourceManager.GetString("TR_StressAnalysisType", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_StressAnalysisTypeINTERNAL() As String
            Get
                Return ResourceManager.GetString("TR_StressAnalysisTypeINTERNAL", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_StressField() As String
            Get
                Return ResourceManager.GetString("TR_StressField", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_StressFileLoadFailed() As String
            Get
                Return ResourceManager.GetString("TR_StressFileLoadFailed", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_StressOption() As String
            Get
                Return ResourceManager.GetString("TR_StressOption", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_StresssolvercalculationsarebasedonTotalStressesSpecifyingHeadorPore_WaterPressureherewillallowthecalculationofEffectiveStressesonlyasasecondarycalculationforoutputThewaterwillnotinfluencethesolutionresults() As String
            Get
                Return ResourceManager.GetString("TR_StresssolvercalculationsarebasedonTotalStressesSpecifyingHeadorPore-WaterPressureherewillallowthecalculationofEffectiveStressesonlyasasecondarycalculationforoutputThewaterwillnotinfluencethesolutionresults", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_StripCoverage() As String
            Get
                Return ResourceManager.GetString("TR_StripCoverage", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_StripInactiveIC() As String
            Get
                Return ResourceManager.GetString("TR_StripInactiveIC", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Style() As String
            Get
                Return ResourceManager.GetString("TR_Style", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_SubmitByPhone() As String
            Get
                Return ResourceManager.GetString("TR_SubmitByPhone", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_SuctionOptions() As String
            Get
                Return ResourceManager.GetString("TR_SuctionOptions", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Suctionshouldbeinputaspostivevaluehere() As String
            Get
                Return ResourceManager.GetString("TR_Suctionshouldbeinputaspostivevaluehere", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_SuggestedMajorDivision() As String
            Get
                Return ResourceManager.GetString("TR_SuggestedMajorDivision", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_SuggestedMinorDivision() As String
            Get
                Return ResourceManager.GetString("TR_SuggestedMinorDivision", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_SuggestedValue() As String
            Get
                Return ResourceManager.GetString("TR_SuggestedValue", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Sum() As String
            Get
                Return ResourceManager.GetString("TR_Sum", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Support() As String
            Get
                Return ResourceManager.GetString("TR_Support", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_SupportFirstLevelVerticalDistanceToCrestMustBeLargerThanOrEqualTo0() As String
            Get
                Return ResourceManager.GetString("TR_SupportFirstLevelVerticalDistanceToCrestMustBeLargerThanOrEqualTo0", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_SupportHorizontalSpacingMustBeLargerThan0() As String
            Get
                Return ResourceManager.GetString("TR_SupportHorizontalSpacingMustBeLargerThan0", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_SupportInclinationToHorizontalMustBeBetweenMinus90PlusDegrees() As String
            Get
                Return ResourceManager.GetString("TR_SupportInclinationToHorizontalMustBeBetweenMinus90PlusDegrees", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_SupportLength() As String
            Get
                Return ResourceManager.GetString("TR_SupportLength", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_SupportLengthMustBeLongerThan0() As String
            Get
                Return ResourceManager.GetString("TR_SupportLengthMustBeLongerThan0", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_SupportLineSegment() As String
            Get
                Return ResourceManager.GetString("TR_SupportLineSegment", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_SupportModel() As String
            Get
                Return ResourceManager.GetString("TR_SupportModel", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_SupportPatternParameters() As String
            Get
                Return ResourceManager.GetString("TR_SupportPatternParameters", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_SupportPatternStartAndEndPoints() As String
            Get
                Return ResourceManager.GetString("TR_SupportPatternStartAndEndPoints", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_SupportPropertyType() As String
            Get
                Return ResourceManager.GetString("TR_SupportPropertyType", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_SupportStaging() As String
            Get
                Return ResourceManager.GetString("TR_SupportStaging", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_SupportsWillBeGeneratedAlongAPolyline_DrawnOrPastedFromPrinotecDesigner_AtASpecifiedDistanceInterval() As String
            Get
                Return ResourceManager.GetString("TR_SupportsWillBeGeneratedAlongAPolyline(DrawnOrPastedFromPrinotecDesigner)AtASpecifiedDistanceInterval", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_SupportType() As String
            Get
                Return ResourceManager.GetString("TR_SupportType", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Surface() As String
            Get
                Return ResourceManager.GetString("TR_Surface", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Surface_param1_MustBeBelowSurface_param2__() As String
            Get
                Return ResourceManager.GetString("TR_Surface{param1}MustBeBelowSurface{param2}.", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Surface0isfixedSurface1willbeadjusted() As String
            Get
                Return ResourceManager.GetString("TR_Surface0isfixedSurface1willbeadjusted", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_SurfaceElevation_param1_() As String
            Get
                Return ResourceManager.GetString("TR_SurfaceElevation{param1}", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_SurfaceElevationContourSettings() As String
            Get
                Return ResourceManager.GetString("TR_SurfaceElevationContourSettings", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_SurfaceImport() As String
            Get
                Return ResourceManager.GetString("TR_SurfaceImport", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Surfaceindexoutofrange() As String
            Get
                Return ResourceManager.GetString("TR_Surfaceindexoutofrange", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_SurfaceIntersection() As String
            Get
                Return ResourceManager.GetString("TR_SurfaceIntersection", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_SurfaceLimitedSidewallNotAvailable() As String
            Get
                Return ResourceManager.GetString("TR_SurfaceLimitedSidewallNotAvailable", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_SurfaceName() As String
            Get
                Return ResourceManager.GetString("TR_SurfaceName", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_SurfaceOrder() As String
            Get
                Return ResourceManager.GetString("TR_SurfaceOrder", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_SurfacePointX() As String
            Get
                Return ResourceManager.GetString("TR_SurfacePointX", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_SurfacePointY() As String
            Get
                Return ResourceManager.GetString("TR_SurfacePointY", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_SurfacePointZ() As String
            Get
                Return ResourceManager.GetString("TR_SurfacePointZ", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_SurfacePropertiesSurface_param1_() As String
            Get
                Return ResourceManager.GetString("TR_SurfacePropertiesSurface{param1}", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Surfaces() As String
            Get
                Return ResourceManager.GetString("TR_Surfaces", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_SurfacesWithADisplacementFrom() As String
            Get
                Return ResourceManager.GetString("TR_SurfacesWithADisplacementFrom", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_SurfacesWithAKyCoefficientBelow() As String
            Get
                Return ResourceManager.GetString("TR_SurfacesWithAKyCoefficientBelow", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_SurfacesWithAKyCoefficientFrom() As String
            Get
                Return ResourceManager.GetString("TR_SurfacesWithAKyCoefficientFrom", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_SurfacesWithDisplacementsAbove() As String
            Get
                Return ResourceManager.GetString("TR_SurfacesWithDisplacementsAbove", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_SurfacesWithTheHighestDisplacement() As String
            Get
                Return ResourceManager.GetString("TR_SurfacesWithTheHighestDisplacement", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_SurfacesWithTheLowestKyCoefficient() As String
            Get
                Return ResourceManager.GetString("TR_SurfacesWithTheLowestKyCoefficient", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_SutherlandC() As String
            Get
                Return ResourceManager.GetString("TR_SutherlandC", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_SV4DataConvertor() As String
            Get
                Return ResourceManager.GetString("TR_SV4DataConvertor", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_SV5Help() As String
            Get
                Return ResourceManager.GetString("TR_SV5Help", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_SVAIR() As String
            Get
                Return ResourceManager.GetString("TR_SVAIR", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_SVCHEM() As String
            Get
                Return ResourceManager.GetString("TR_SVCHEM", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_SVDesignerHelp() As String
            Get
                Return ResourceManager.GetString("TR_SVDesignerHelp", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_SVFlux() As String
            Get
                Return ResourceManager.GetString("TR_SVFlux", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_SVHeat() As String
            Get
                Return ResourceManager.GetString("TR_SVHeat", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_EvneRa() As String
            Get
                Return ResourceManager.GetString("TR_EvneRa", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_EVNERALambdaVerification() As String
            Get
                Return ResourceManager.GetString("TR_EVNERALambdaVerification", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_SVSoils() As String
            Get
                Return ResourceManager.GetString("TR_SVSoils", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_SVSOILSDistributionImport() As String
            Get
                Return ResourceManager.GetString("TR_SVSOILSDistributionImport", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_SVSOILSHelp() As String
            Get
                Return ResourceManager.GetString("TR_SVSOILSHelp", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_SVSOILSImport() As String
            Get
                Return ResourceManager.GetString("TR_SVSOILSImport", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_SVSOILSUNIT() As String
            Get
                Return ResourceManager.GetString("TR_SVSOILSUNIT", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_SVSolid() As String
            Get
                Return ResourceManager.GetString("TR_SVSolid", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_SWCC() As String
            Get
                Return ResourceManager.GetString("TR_SWCC", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_SWCC0SuctionData() As String
            Get
                Return ResourceManager.GetString("TR_SWCC0SuctionData", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_SWCCCurveNeedBeFitted() As String
            Get
                Return ResourceManager.GetString("TR_SWCCCurveNeedBeFitted", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_SWCCExpressionsAndLaboratoryDataDoNotWorkWithSpatialVariability() As String
            Get
                Return ResourceManager.GetString("TR_SWCCExpressionsAndLaboratoryDataDoNotWorkWithSpatialVariability", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_SWCCFit() As String
            Get
                Return ResourceManager.GetString("TR_SWCCFit", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_SWCCMethod() As String
            Get
                Return ResourceManager.GetString("TR_SWCCMethod", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_SWCCPositive() As String
            Get
                Return ResourceManager.GetString("TR_SWCCPositive", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_SWCCSource() As String
            Get
                Return ResourceManager.GetString("TR_SWCCSource", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_SWEThreshold() As String
            Get
                Return ResourceManager.GetString("TR_SWEThreshold", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Symbol() As String
            Get
                Return ResourceManager.GetString("TR_Symbol", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_SymbolForEachSegment() As String
            Get
                Return ResourceManager.GetString("TR_SymbolForEachSegment", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_SymbolsAtEndpoints() As String
            Get
                Return ResourceManager.GetString("TR_SymbolsAtEndpoints", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_SymbolSeparation() As String
            Get
                Return ResourceManager.GetString("TR_SymbolSeparation", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_SyncAll() As String
            Get
                Return ResourceManager.GetString("TR_SyncAll", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Synchronize() As String
            Get
                Return ResourceManager.GetString("TR_Synchronize", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_SyncInfo() As String
            Get
                Return ResourceManager.GetString("TR_SyncInfo", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_SyncSelectedModels() As String
            Get
                Return ResourceManager.GetString("TR_SyncSelectedModels", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_SyncSelectedProject() As String
            Get
                Return ResourceManager.GetString("TR_SyncSelectedProject", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_System() As String
            Get
                Return ResourceManager.GetString("TR_System", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Tablecontains() As String
            Get
                Return ResourceManager.GetString("TR_Tablecontains", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_TableFileTBL() As String
            Get
                Return ResourceManager.GetString("TR_TableFileTBL", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_TableInputNotValidForSVHEATVWCAndRelatedVariables() As String
            Get
                Return ResourceManager.GetString("TR_TableInputNotValidForSVHEATVWCAndRelatedVariables", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_TairLimit() As String
            Get
                Return ResourceManager.GetString("TR_TairLimit", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_TargetElementArea() As String
            Get
                Return ResourceManager.GetString("TR_TargetElementArea", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_TargetFOS() As String
            Get
                Return ResourceManager.GetString("TR_TargetFOS", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Technician() As String
            Get
                Return ResourceManager.GetString("TR_Technician", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Temperature() As String
            Get
                Return ResourceManager.GetString("TR_Temperature", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Temperature_Te0_() As String
            Get
                Return ResourceManager.GetString("TR_Temperature(Te0)", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_TemperatureDataIsNotPresent() As String
            Get
                Return ResourceManager.GetString("TR_TemperatureDataIsNotPresent", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_TemperatureEquationBuilder() As String
            Get
                Return ResourceManager.GetString("TR_TemperatureEquationBuilder", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_TemperatureGradientEquation() As String
            Get
                Return ResourceManager.GetString("TR_TemperatureGradientEquation", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_TemperatureInitialConditionsMustBeProvidedToCalculateTheVariableRequiredForResultSpecification() As String
            Get
                Return ResourceManager.GetString("TR_TemperatureInitialConditionsMustBeProvidedToCalculateTheVariableRequiredForResultSpecification", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_TemperatureTunnelFactor() As String
            Get
                Return ResourceManager.GetString("TR_TemperatureTunnelFactor", resourceCulture)
            End Get
        End Property

    End Class
End Namespace
