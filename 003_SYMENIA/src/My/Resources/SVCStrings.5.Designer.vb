Namespace My.Resources

    Partial Friend Class SVCStrings

        Friend Shared ReadOnly Property HideBoundingBox() As String
            Get
                Return ResourceManager.GetString("HideBoundingBox", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property HideHorizontalRuler() As String
            Get
                Return ResourceManager.GetString("HideHorizontalRuler", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property HideMaterialsLegend1() As String
            Get
                Return ResourceManager.GetString("HideMaterialsLegend1", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property HideModelInformationLegend() As String
            Get
                Return ResourceManager.GetString("HideModelInformationLegend", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property HideNodeLegend() As String
            Get
                Return ResourceManager.GetString("HideNodeLegend", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property HideNoSyncProject() As String
            Get
                Return ResourceManager.GetString("HideNoSyncProject", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property HideredSettlingVelocity() As String
            Get
                Return ResourceManager.GetString("HideredSettlingVelocity", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property HideVerticalRuler() As String
            Get
                Return ResourceManager.GetString("HideVerticalRuler", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property HideVolumeLegend() As String
            Get
                Return ResourceManager.GetString("HideVolumeLegend", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property High() As String
            Get
                Return ResourceManager.GetString("High", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property HighValueColor() As String
            Get
                Return ResourceManager.GetString("HighValueColor", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property HighValueColor1() As String
            Get
                Return ResourceManager.GetString("HighValueColor1", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Histogram() As String
            Get
                Return ResourceManager.GetString("Histogram", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property HistoryGraphsAreNotValidInSteady_StateModelsUnless2OrMoreStagesArePresent() As String
            Get
                Return ResourceManager.GetString("HistoryGraphsAreNotValidInSteady-StateModelsUnless2OrMoreStagesArePresent", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property HISTORYWINDOW() As String
            Get
                Return ResourceManager.GetString("HISTORYWINDOW", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property HistoryWindowRange() As String
            Get
                Return ResourceManager.GetString("HistoryWindowRange", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property HomePage() As String
            Get
                Return ResourceManager.GetString("HomePage", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property HorizontalAxis() As String
            Get
                Return ResourceManager.GetString("HorizontalAxis", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property HorizontalExternalForce() As String
            Get
                Return ResourceManager.GetString("HorizontalExternalForce", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property HorizontalRuleLine() As String
            Get
                Return ResourceManager.GetString("HorizontalRuleLine", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property HorizontalRuler() As String
            Get
                Return ResourceManager.GetString("HorizontalRuler", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property HorizontalSpacing() As String
            Get
                Return ResourceManager.GetString("HorizontalSpacing", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property HorizontalSupportForce() As String
            Get
                Return ResourceManager.GetString("HorizontalSupportForce", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property HotNews() As String
            Get
                Return ResourceManager.GetString("HotNews", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property HydraulicConductivity() As String
            Get
                Return ResourceManager.GetString("HydraulicConductivity", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property HydraulicConductivityCurveKValuesMustBeGreaterThan0ForMaterial__param1__() As String
            Get
                Return ResourceManager.GetString("HydraulicConductivityCurveKValuesMustBeGreaterThan0ForMaterial'{param1}'", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property HydraulicConductivityCurveMustHaveAtLeast2PointsForMaterial__param1__() As String
            Get
                Return ResourceManager.GetString("HydraulicConductivityCurveMustHaveAtLeast2PointsForMaterial'{param1}'", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property HydraulicConductivityCurveSuctionValuesMustBeGreaterThan0ForMaterial_param1_() As String
            Get
                Return ResourceManager.GetString("HydraulicConductivityCurveSuctionValuesMustBeGreaterThan0ForMaterial{param1}", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property HydraulicConductivityData() As String
            Get
                Return ResourceManager.GetString("HydraulicConductivityData", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property HydraulicConductivityMethod() As String
            Get
                Return ResourceManager.GetString("HydraulicConductivityMethod", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property HydraulicConductivityMethodChange() As String
            Get
                Return ResourceManager.GetString("HydraulicConductivityMethodChange", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property HydraulicConductivityValuesMissingForMaterial_param1_() As String
            Get
                Return ResourceManager.GetString("HydraulicConductivityValuesMissingForMaterial{param1}", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property HydroPermReduction() As String
            Get
                Return ResourceManager.GetString("HydroPermReduction", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Hyperbolic() As String
            Get
                Return ResourceManager.GetString("Hyperbolic", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property HyperbolicEquationParameters() As String
            Get
                Return ResourceManager.GetString("HyperbolicEquationParameters", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Ice() As String
            Get
                Return ResourceManager.GetString("Ice", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property IceImpedanceFactor() As String
            Get
                Return ResourceManager.GetString("IceImpedanceFactor", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Image() As String
            Get
                Return ResourceManager.GetString("Image", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ImageIsTooHighForTexture() As String
            Get
                Return ResourceManager.GetString("ImageIsTooHighForTexture", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ImageIsTooWideForTexture() As String
            Get
                Return ResourceManager.GetString("ImageIsTooWideForTexture", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ImpedanceFactor() As String
            Get
                Return ResourceManager.GetString("ImpedanceFactor", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Imperial() As String
            Get
                Return ResourceManager.GetString("Imperial", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ImportFromTextFile() As String
            Get
                Return ResourceManager.GetString("ImportFromTextFile", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ImportingDXFFile() As String
            Get
                Return ResourceManager.GetString("ImportingDXFFile", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ImportingShapefile() As String
            Get
                Return ResourceManager.GetString("ImportingShapefile", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ImportMaterial() As String
            Get
                Return ResourceManager.GetString("ImportMaterial", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ImportMaterialData() As String
            Get
                Return ResourceManager.GetString("ImportMaterialData", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ImportModelFile() As String
            Get
                Return ResourceManager.GetString("ImportModelFile", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ImportModelIntoThisProject() As String
            Get
                Return ResourceManager.GetString("ImportModelIntoThisProject", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ImportSelectedObjects() As String
            Get
                Return ResourceManager.GetString("ImportSelectedObjects", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ImportSelectedRegion() As String
            Get
                Return ResourceManager.GetString("ImportSelectedRegion", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ImportSetup() As String
            Get
                Return ResourceManager.GetString("ImportSetup", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ImportXYData() As String
            Get
                Return ResourceManager.GetString("ImportXYData", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ImportXYZData() As String
            Get
                Return ResourceManager.GetString("ImportXYZData", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property IncludeAirGravity() As String
            Get
                Return ResourceManager.GetString("IncludeAirGravity", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property IncludeConvection() As String
            Get
                Return ResourceManager.GetString("IncludeConvection", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property IncludeDiffusionCoefficients() As String
            Get
                Return ResourceManager.GetString("IncludeDiffusionCoefficients", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property IncludeKunsatData() As String
            Get
                Return ResourceManager.GetString("IncludeKunsatData", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property IncludeRadiation() As String
            Get
                Return ResourceManager.GetString("IncludeRadiation", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property IncludeTension() As String
            Get
                Return ResourceManager.GetString("IncludeTension", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property IncrementValueMustBeLessThanTheEndValueMinusTheStartValue() As String
            Get
                Return ResourceManager.GetString("IncrementValueMustBeLessThanTheEndValueMinusTheStartValue", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Independent() As String
            Get
                Return ResourceManager.GetString("Independent", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property IndexColumnBitumen() As String
            Get
                Return ResourceManager.GetString("IndexColumnBitumen", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property IndexColumnFines() As String
            Get
                Return ResourceManager.GetString("IndexColumnFines", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property IndexColumnMineral() As String
            Get
                Return ResourceManager.GetString("IndexColumnMineral", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property IndexColumnWater() As String
            Get
                Return ResourceManager.GetString("IndexColumnWater", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property IndexColumnX() As String
            Get
                Return ResourceManager.GetString("IndexColumnX", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property IndexColumnY() As String
            Get
                Return ResourceManager.GetString("IndexColumnY", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property IndexColumnZ() As String
            Get
                Return ResourceManager.GetString("IndexColumnZ", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Individual() As String
            Get
                Return ResourceManager.GetString("Individual", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Infinity() As String
            Get
                Return ResourceManager.GetString("Infinity", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property InitialAngleAtToe() As String
            Get
                Return ResourceManager.GetString("InitialAngleAtToe", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property InitialConditionNotSpecifiedForRegion_param1_() As String
            Get
                Return ResourceManager.GetString("InitialConditionNotSpecifiedForRegion{param1}", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property InitialConditions() As String
            Get
                Return ResourceManager.GetString("InitialConditions", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property InitialConditionsGrid() As String
            Get
                Return ResourceManager.GetString("InitialConditionsGrid", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property InitialConditionValueHasNotBeenProvidedForThisRegion() As String
            Get
                Return ResourceManager.GetString("InitialConditionValueHasNotBeenProvidedForThisRegion", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property InitialDiscretePoints() As String
            Get
                Return ResourceManager.GetString("InitialDiscretePoints", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property InitialFactorOfSafetyEstimate() As String
            Get
                Return ResourceManager.GetString("InitialFactorOfSafetyEstimate", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property InitializeCSVFile() As String
            Get
                Return ResourceManager.GetString("InitializeCSVFile", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property InitializeRendering() As String
            Get
                Return ResourceManager.GetString("InitializeRendering", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property InitialMatricSuction() As String
            Get
                Return ResourceManager.GetString("InitialMatricSuction", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property InitialNormalizedAirPressure() As String
            Get
                Return ResourceManager.GetString("InitialNormalizedAirPressure", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property InitialPiezometricLevel() As String
            Get
                Return ResourceManager.GetString("InitialPiezometricLevel", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property InitialPneumaticHead() As String
            Get
                Return ResourceManager.GetString("InitialPneumaticHead", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property InitialPoreAirPressure() As String
            Get
                Return ResourceManager.GetString("InitialPoreAirPressure", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property InitialPWPOption() As String
            Get
                Return ResourceManager.GetString("InitialPWPOption", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property InitialPWPTableFilePath() As String
            Get
                Return ResourceManager.GetString("InitialPWPTableFilePath", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property InitialPWPTransferFilePath() As String
            Get
                Return ResourceManager.GetString("InitialPWPTransferFilePath", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property InitialPWPValueHasNotBeenProvidedForThisRegion() As String
            Get
                Return ResourceManager.GetString("InitialPWPValueHasNotBeenProvidedForThisRegion", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property InitialStrain() As String
            Get
                Return ResourceManager.GetString("InitialStrain", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property InitialStress() As String
            Get
                Return ResourceManager.GetString("InitialStress", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property InitialStressFilePath() As String
            Get
                Return ResourceManager.GetString("InitialStressFilePath", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property InitialStressOption() As String
            Get
                Return ResourceManager.GetString("InitialStressOption", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property InitialSWCCExpression() As String
            Get
                Return ResourceManager.GetString("InitialSWCCExpression", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property InitialTableFilePath() As String
            Get
                Return ResourceManager.GetString("InitialTableFilePath", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property InitialTemperatureOption() As String
            Get
                Return ResourceManager.GetString("InitialTemperatureOption", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property InitialTemperatureTableFilePath() As String
            Get
                Return ResourceManager.GetString("InitialTemperatureTableFilePath", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property InitialTemperatureTransferFilePath() As String
            Get
                Return ResourceManager.GetString("InitialTemperatureTransferFilePath", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property InitialTransferFilePath() As String
            Get
                Return ResourceManager.GetString("InitialTransferFilePath", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property InitialWaterTableLine() As String
            Get
                Return ResourceManager.GetString("InitialWaterTableLine", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property InitialWaterTableLineStroke() As String
            Get
                Return ResourceManager.GetString("InitialWaterTableLineStroke", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property InList() As String
            Get
                Return ResourceManager.GetString("InList", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property InputDataMustCoverTheWholeRangeOfSimulationTime() As String
            Get
                Return ResourceManager.GetString("InputDataMustCoverTheWholeRangeOfSimulationTime", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property InputWaterFlux() As String
            Get
                Return ResourceManager.GetString("InputWaterFlux", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Insert() As String
            Get
                Return ResourceManager.GetString("Insert", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property InsertOnePoint() As String
            Get
                Return ResourceManager.GetString("InsertOnePoint", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property InsertOneRegionPolygonPoint() As String
            Get
                Return ResourceManager.GetString("InsertOneRegionPolygonPoint", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property InsertSurfaces() As String
            Get
                Return ResourceManager.GetString("InsertSurfaces", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Inside() As String
            Get
                Return ResourceManager.GetString("Inside", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property InsulationBC() As String
            Get
                Return ResourceManager.GetString("InsulationBC", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property IntactRockConstantmi() As String
            Get
                Return ResourceManager.GetString("IntactRockConstantmi", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property IntactUCS() As String
            Get
                Return ResourceManager.GetString("IntactUCS", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property IntegratonDirection() As String
            Get
                Return ResourceManager.GetString("IntegratonDirection", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property IntensityEnd() As String
            Get
                Return ResourceManager.GetString("IntensityEnd", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property IntensityStart() As String
            Get
                Return ResourceManager.GetString("IntensityStart", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property IntensityType() As String
            Get
                Return ResourceManager.GetString("IntensityType", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property InteriorAngle() As String
            Get
                Return ResourceManager.GetString("InteriorAngle", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property IntermediateYCoordinateMustBeGreaterThanTheBottomYAndLessThanTheTopYCoordinate() As String
            Get
                Return ResourceManager.GetString("IntermediateYCoordinateMustBeGreaterThanTheBottomYAndLessThanTheTopYCoordinate", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property InTermsOf() As String
            Get
                Return ResourceManager.GetString("InTermsOf", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property InterpolateLinear() As String
            Get
                Return ResourceManager.GetString("InterpolateLinear", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property InterpolationMethod() As String
            Get
                Return ResourceManager.GetString("InterpolationMethod", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property InterpolationSettings() As String
            Get
                Return ResourceManager.GetString("InterpolationSettings", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property IntersectionLineSegmentStroke() As String
            Get
                Return ResourceManager.GetString("IntersectionLineSegmentStroke", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Interval() As String
            Get
                Return ResourceManager.GetString("Interval", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property intr2d() As String
            Get
                Return ResourceManager.GetString("intr2d", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Intr2dCholeskyDecompositionOfInteriorCovarianceMatrixBBHasMaximumRelativeErrorOf_param1_() As String
            Get
                Return ResourceManager.GetString("Intr2dCholeskyDecompositionOfInteriorCovarianceMatrixBBHasMaximumRelativeErrorOf{param" & _
                        "1}", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Intrinsic() As String
            Get
                Return ResourceManager.GetString("Intrinsic", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property InvalidDataInFile() As String
            Get
                Return ResourceManager.GetString("InvalidDataInFile", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property InvalidFile() As String
            Get
                Return ResourceManager.GetString("InvalidFile", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property InvalidInput() As String
            Get
                Return ResourceManager.GetString("InvalidInput", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property InvalidInsulatorThermalConductivityForOuterOrInnerInsulationBoundaryCondition() As String
            Get
                Return ResourceManager.GetString("InvalidInsulatorThermalConductivityForOuterOrInnerInsulationBoundaryCondition", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property InvalidInsulatorThicknessForOuterOrInnerInsulationBoundaryCondition() As String
            Get
                Return ResourceManager.GetString("InvalidInsulatorThicknessForOuterOrInnerInsulationBoundaryCondition", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property InvalidMeltFactorMethod() As String
            Get
                Return ResourceManager.GetString("InvalidMeltFactorMethod", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property InvalidParameterValue() As String
            Get
                Return ResourceManager.GetString("InvalidParameterValue", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property InvalidSnowDepthMethod() As String
            Get
                Return ResourceManager.GetString("InvalidSnowDepthMethod", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property InvalidSoilSurfaceTempMethodForClimateDataset_param1_() As String
            Get
                Return ResourceManager.GetString("InvalidSoilSurfaceTempMethodForClimateDataset{param1}", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property InvalidSurfaceTemperatureForOuterInsulationBoundaryCondition() As String
            Get
                Return ResourceManager.GetString("InvalidSurfaceTemperatureForOuterInsulationBoundaryCondition", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property InvalidSWCCMethodPassedForMaterial__param1__() As String
            Get
                Return ResourceManager.GetString("InvalidSWCCMethodPassedForMaterial'{param1}'", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property InvalidSWCCMethodStorageLetter__param1__() As String
            Get
                Return ResourceManager.GetString("InvalidSWCCMethodStorageLetter'{param1}'", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property InverseMatrix() As String
            Get
                Return ResourceManager.GetString("InverseMatrix", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property IrregularGrid() As String
            Get
                Return ResourceManager.GetString("IrregularGrid", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property IsGreaterThanOrEqualTo() As String
            Get
                Return ResourceManager.GetString("IsGreaterThanOrEqualTo", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property IsLessThanOrEqualTo() As String
            Get
                Return ResourceManager.GetString("IsLessThanOrEqualTo", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property IsoSurfaces() As String
            Get
                Return ResourceManager.GetString("IsoSurfaces", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property IsoSurfaceSettings() As String
            Get
                Return ResourceManager.GetString("IsoSurfaceSettings", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property IsoValue1() As String
            Get
                Return ResourceManager.GetString("IsoValue1", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property IsoValue2() As String
            Get
                Return ResourceManager.GetString("IsoValue2", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property IsoValue3() As String
            Get
                Return ResourceManager.GetString("IsoValue3", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property IsTransient() As String
            Get
                Return ResourceManager.GetString("IsTransient", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Iterations() As String
            Get
                Return ResourceManager.GetString("Iterations", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ItIsAlsoRequiredToChangeMethodOfHydraulicConductivityCorrespondingToTheNewSWCCMethodForSVFlux() As String
            Get
                Return ResourceManager.GetString("ItIsAlsoRequiredToChangeMethodOfHydraulicConductivityCorrespondingToTheNewSWCCMethodFo" & _
                        "rSVFlux", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ItIsOnlyForTransientModels() As String
            Get
                Return ResourceManager.GetString("ItIsOnlyForTransientModels", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ja_JP() As String
            Get
                Return ResourceManager.GetString("ja-JP", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property JameMethod() As String
            Get
                Return ResourceManager.GetString("JameMethod", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property JanbuGeneralized() As String
            Get
                Return ResourceManager.GetString("JanbuGeneralized", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property JanbuSimplified() As String
            Get
                Return ResourceManager.GetString("JanbuSimplified", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property JohansenLuThermalConductivity() As String
            Get
                Return ResourceManager.GetString("JohansenLuThermalConductivity", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property JohansenThermalConductivity() As String
            Get
                Return ResourceManager.GetString("JohansenThermalConductivity", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property JudgeXOutOfSlope() As String
            Get
                Return ResourceManager.GetString("JudgeXOutOfSlope", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property KCurveDataRequiredToCalculateThePercentDifference() As String
            Get
                Return ResourceManager.GetString("KCurveDataRequiredToCalculateThePercentDifference", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property kNegative() As String
            Get
                Return ResourceManager.GetString("kNegative", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property KnowledgeBase() As String
            Get
                Return ResourceManager.GetString("KnowledgeBase", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property kPositive() As String
            Get
                Return ResourceManager.GetString("kPositive", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Kr_vs_Suction() As String
            Get
                Return ResourceManager.GetString("Kr_vs_Suction", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property KrigingCanNotContinuePleaseTryToSetDifferentKrigingParameters() As String
            Get
                Return ResourceManager.GetString("KrigingCanNotContinuePleaseTryToSetDifferentKrigingParameters", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property KrigingSettings() As String
            Get
                Return ResourceManager.GetString("KrigingSettings", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property KRSquaredValue() As String
            Get
                Return ResourceManager.GetString("KRSquaredValue", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ksatBasedOnIntrinsicPermeability() As String
            Get
                Return ResourceManager.GetString("ksatBasedOnIntrinsicPermeability", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ksatConstant() As String
            Get
                Return ResourceManager.GetString("ksatConstant", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property KunsatDataIsNotPresentFor_param1__param2_() As String
            Get
                Return ResourceManager.GetString("KunsatDataIsNotPresentFor{param1}{param2}", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property kunsatExpression() As String
            Get
                Return ResourceManager.GetString("kunsatExpression", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property LabelBox() As String
            Get
                Return ResourceManager.GetString("LabelBox", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property LabelFormat() As String
            Get
                Return ResourceManager.GetString("LabelFormat", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property LabelOffsetWithAxis() As String
            Get
                Return ResourceManager.GetString("LabelOffsetWithAxis", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property LabelOverlapNote() As String
            Get
                Return ResourceManager.GetString("LabelOverlapNote", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property LabelSetting() As String
            Get
                Return ResourceManager.GetString("LabelSetting", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property LambdaValues() As String
            Get
                Return ResourceManager.GetString("LambdaValues", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property LangmuirMethod() As String
            Get
                Return ResourceManager.GetString("LangmuirMethod", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property LanguageOption() As String
            Get
                Return ResourceManager.GetString("LanguageOption", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property LastModifiedDate() As String
            Get
                Return ResourceManager.GetString("LastModifiedDate", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property LastModifyDate() As String
            Get
                Return ResourceManager.GetString("LastModifyDate", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property LastSolutionRuntimeRestriction() As String
            Get
                Return ResourceManager.GetString("LastSolutionRuntimeRestriction", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property LatentHeatOfFusionOfWaterLf() As String
            Get
                Return ResourceManager.GetString("LatentHeatOfFusionOfWaterLf", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property LatentHeatOfVapourizationOfWaterLv() As String
            Get
                Return ResourceManager.GetString("LatentHeatOfVapourizationOfWaterLv", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Layer_param1_IsLimited_ThePointBoundaryConditionsAreNotAvailable() As String
            Get
                Return ResourceManager.GetString("Layer{param1}IsLimited-ThePointBoundaryConditionsAreNotAvailable", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property LayerExplosion() As String
            Get
                Return ResourceManager.GetString("LayerExplosion", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property LayerExplosions() As String
            Get
                Return ResourceManager.GetString("LayerExplosions", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property LayerType() As String
            Get
                Return ResourceManager.GetString("LayerType", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Layout() As String
            Get
                Return ResourceManager.GetString("Layout", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property LeafAreaIndexDataMustHaveAtLeast2PointsForClimateDataset_param1_() As String
            Get
                Return ResourceManager.GetString("LeafAreaIndexDataMustHaveAtLeast2PointsForClimateDataset{param1}", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property LeafAreaIndexOption() As String
            Get
                Return ResourceManager.GetString("LeafAreaIndexOption", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property LEConvergenceOptions() As String
            Get
                Return ResourceManager.GetString("LEConvergenceOptions", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property LeftBlock() As String
            Get
                Return ResourceManager.GetString("LeftBlock", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property LeftCoordinate() As String
            Get
                Return ResourceManager.GetString("LeftCoordinate", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property LeftIncrements() As String
            Get
                Return ResourceManager.GetString("LeftIncrements", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property LeftPoint() As String
            Get
                Return ResourceManager.GetString("LeftPoint", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property LeftSideNormalforce() As String
            Get
                Return ResourceManager.GetString("LeftSideNormalforce", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property LeftSideShearForce() As String
            Get
                Return ResourceManager.GetString("LeftSideShearForce", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property LeftXCoordinateMustBeLessThan1stIntermediateXAndMustBeWithinTheModelGrid() As String
            Get
                Return ResourceManager.GetString("LeftXCoordinateMustBeLessThan1stIntermediateXAndMustBeWithinTheModelGrid", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property LegendSettings() As String
            Get
                Return ResourceManager.GetString("LegendSettings", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Lengths() As String
            Get
                Return ResourceManager.GetString("Lengths", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property LeongAndRahardjoEstimation() As String
            Get
                Return ResourceManager.GetString("LeongAndRahardjoEstimation", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property LeongP() As String
            Get
                Return ResourceManager.GetString("LeongP", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property LevelAuthorized() As String
            Get
                Return ResourceManager.GetString("LevelAuthorized", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property LevelSetting() As String
            Get
                Return ResourceManager.GetString("LevelSetting", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property LevelSettings() As String
            Get
                Return ResourceManager.GetString("LevelSettings", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property LevelValue() As String
            Get
                Return ResourceManager.GetString("LevelValue", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property LevelValues() As String
            Get
                Return ResourceManager.GetString("LevelValues", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property LimitedRegionsArePresentTheALIGN_MESHOptionCannotBeUsedWithLimitedRegions() As String
            Get
                Return ResourceManager.GetString("LimitedRegionsArePresentTheALIGN_MESHOptionCannotBeUsedWithLimitedRegions", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property LimitedToLayers() As String
            Get
                Return ResourceManager.GetString("LimitedToLayers", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property LimitEquilibriumMethodOfSlices() As String
            Get
                Return ResourceManager.GetString("LimitEquilibriumMethodOfSlices", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Limits() As String
            Get
                Return ResourceManager.GetString("Limits", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property LinearCoefficient() As String
            Get
                Return ResourceManager.GetString("LinearCoefficient", resourceCulture)
            End Get
        End Property
    End Class
End Namespace
