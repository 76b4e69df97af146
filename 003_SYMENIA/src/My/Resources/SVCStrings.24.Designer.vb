Namespace My.Resources

    Partial Friend Class SVCStrings

        Friend Shared ReadOnly Property TR_PickSurfacePoint() As String
            Get
                Return ResourceManager.GetString("TR_PickSurfacePoint", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_PiezoconePenetrometermeasurementdateswillbeadjustedtothesupplieddateandconvertedtomodelunits() As String
            Get
                Return ResourceManager.GetString("TR_PiezoconePenetrometermeasurementdateswillbeadjustedtothesupplieddateandconvertedt" & _
                        "omodelunits", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_PiezoconePenetrometers() As String
            Get
                Return ResourceManager.GetString("TR_PiezoconePenetrometers", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_PiezoconePenetrometersCanBeAddedTo_param1_ByImportingFrom__param2_CreateConePenetrometersIn_param2_CopyThemToTheWindowsClipboardAndThenUseThePasteFrom_param2_ButtonToAddThemToTheModel_() As String
            Get
                Return ResourceManager.GetString("TR_PiezoconePenetrometersCanBeAddedTo{param1}ByImportingFrom {param2}CreateConePenetro" & _
                        "metersIn{param2}CopyThemToTheWindowsClipboardAndThenUseThePasteFrom{param2}Button" & _
                        "ToAddThemToTheModel.", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_PiezometericLines() As String
            Get
                Return ResourceManager.GetString("TR_PiezometericLines", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Piezometers() As String
            Get
                Return ResourceManager.GetString("TR_Piezometers", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_PiezometerSampleDate() As String
            Get
                Return ResourceManager.GetString("TR_PiezometerSampleDate", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_PiezometersCanBeAddedTo_param1_ByImportingFrom_param2_CreatePiezometersIn_param2_CopyThemToTheWindowsClipboardAndThenUseThePasteFrom_param2_ButtonToAddThemToTheModel() As String
            Get
                Return ResourceManager.GetString("TR_PiezometersCanBeAddedTo{param1}ByImportingFrom{param2}CreatePiezometersIn{param2}Cop" & _
                        "yThemToTheWindowsClipboardAndThenUseThePasteFrom{param2}ButtonToAddThemToTheMode" & _
                        "l", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_PiezometerssampledataandPiezoconePenetrometermeasurementdateswillbeadjustedtothesupplieddateandconvertedtomodelunits() As String
            Get
                Return ResourceManager.GetString("TR_PiezometerssampledataandPiezoconePenetrometermeasurementdateswillbeadjustedtothesu" & _
                        "pplieddateandconvertedtomodelunits", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_PiezometricLine() As String
            Get
                Return ResourceManager.GetString("TR_PiezometricLine", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_PiezometricLine1isUsedToDefineTheStaticWaterLevel() As String
            Get
                Return ResourceManager.GetString("TR_PiezometricLine1isUsedToDefineTheStaticWaterLevel", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_PiezometricLine1RequiredFor() As String
            Get
                Return ResourceManager.GetString("TR_PiezometricLine1RequiredFor", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_PiezometricSurface() As String
            Get
                Return ResourceManager.GetString("TR_PiezometricSurface", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_PiezometricSurfaceProperties() As String
            Get
                Return ResourceManager.GetString("TR_PiezometricSurfaceProperties", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_PiezometricSurfaces() As String
            Get
                Return ResourceManager.GetString("TR_PiezometricSurfaces", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_PileDiameter() As String
            Get
                Return ResourceManager.GetString("TR_PileDiameter", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_PileGeometry() As String
            Get
                Return ResourceManager.GetString("TR_PileGeometry", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_PileHeadConstraint() As String
            Get
                Return ResourceManager.GetString("TR_PileHeadConstraint", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_PileHeadOffset() As String
            Get
                Return ResourceManager.GetString("TR_PileHeadOffset", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_PileLength() As String
            Get
                Return ResourceManager.GetString("TR_PileLength", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_PileLoad() As String
            Get
                Return ResourceManager.GetString("TR_PileLoad", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_PileLoadType() As String
            Get
                Return ResourceManager.GetString("TR_PileLoadType", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_PileMaterial() As String
            Get
                Return ResourceManager.GetString("TR_PileMaterial", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_PileMaterialType() As String
            Get
                Return ResourceManager.GetString("TR_PileMaterialType", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_PileSkinFriction() As String
            Get
                Return ResourceManager.GetString("TR_PileSkinFriction", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_PileSolverRun() As String
            Get
                Return ResourceManager.GetString("TR_PileSolverRun", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_PileTechnology() As String
            Get
                Return ResourceManager.GetString("TR_PileTechnology", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_PlaceNewRegion() As String
            Get
                Return ResourceManager.GetString("TR_PlaceNewRegion", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_PlanAnalysis() As String
            Get
                Return ResourceManager.GetString("TR_PlanAnalysis", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_PlanAnalysisIsNotAvailableIfNotA2DAuthorization() As String
            Get
                Return ResourceManager.GetString("TR_PlanAnalysisIsNotAvailableIfNotA2DAuthorization", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_PlanarEquation() As String
            Get
                Return ResourceManager.GetString("TR_PlanarEquation", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Plane() As String
            Get
                Return ResourceManager.GetString("TR_Plane", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Plastic() As String
            Get
                Return ResourceManager.GetString("TR_Plastic", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_PlasticityIndex() As String
            Get
                Return ResourceManager.GetString("TR_PlasticityIndex", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_PlasticityIndexToPhiNotes() As String
            Get
                Return ResourceManager.GetString("TR_PlasticityIndexToPhiNotes", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_PRINOTECDesignerTM() As String
            Get
                Return ResourceManager.GetString("TR_PRINOTECDesignerTM", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_PLAXISLESolverController() As String
            Get
                Return ResourceManager.GetString("TR_PLAXISLESolverController", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_PleaseAttachTheModelFilesYouWantUsToExamineIncludingAllTheFilesListed() As String
            Get
                Return ResourceManager.GetString("TR_PleaseAttachTheModelFilesYouWantUsToExamineIncludingAllTheFilesListed", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_PleaseChooseAColorPaletteSoilsNotSetToACustomColorWillUseThisPaletteAsAColorSource() As String
            Get
                Return ResourceManager.GetString("TR_PleaseChooseAColorPaletteSoilsNotSetToACustomColorWillUseThisPaletteAsAColorSource", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_PleaseChooseADifferentPathToSaveModelFile() As String
            Get
                Return ResourceManager.GetString("TR_PleaseChooseADifferentPathToSaveModelFile", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_PleaseConfirmTheNewProjectName() As String
            Get
                Return ResourceManager.GetString("TR_PleaseConfirmTheNewProjectName", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_PleaseConfirmThePathForYourModel() As String
            Get
                Return ResourceManager.GetString("TR_PleaseConfirmThePathForYourModel", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Pleaseenteranametoapplytoallselectedrows() As String
            Get
                Return ResourceManager.GetString("TR_Pleaseenteranametoapplytoallselectedrows", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Pleaseenteravaluelessthan() As String
            Get
                Return ResourceManager.GetString("TR_Pleaseenteravaluelessthan", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_PleaseenteravaluetoapplytoallStagesinthemodel() As String
            Get
                Return ResourceManager.GetString("TR_PleaseenteravaluetoapplytoallStagesinthemodel", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_PleaseSelectA_param1_ToApplyTo_param2_() As String
            Get
                Return ResourceManager.GetString("TR_PleaseSelectA{param1}ToApplyTo{param2}", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Pleaseselectanopacityvaluefor() As String
            Get
                Return ResourceManager.GetString("TR_Pleaseselectanopacityvaluefor", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_PleaseSelectASupportTypeForAllSupports() As String
            Get
                Return ResourceManager.GetString("TR_PleaseSelectASupportTypeForAllSupports", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_PleasesendittotheemailaddressthatIprovidedabove() As String
            Get
                Return ResourceManager.GetString("TR_PleasesendittotheemailaddressthatIprovidedabove", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_PleasesetupthedeterministicWaterlinefirst() As String
            Get
                Return ResourceManager.GetString("TR_PleasesetupthedeterministicWaterlinefirst", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_PleaseSpecifyAirTemperatureData() As String
            Get
                Return ResourceManager.GetString("TR_PleaseSpecifyAirTemperatureData", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_PleaseWaitLoading() As String
            Get
                Return ResourceManager.GetString("TR_PleaseWaitLoading", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_PleaseWaitProcessing() As String
            Get
                Return ResourceManager.GetString("TR_PleaseWaitProcessing", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Plot() As String
            Get
                Return ResourceManager.GetString("TR_Plot", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_PlotAlreadyExistsForThisVariable() As String
            Get
                Return ResourceManager.GetString("TR_PlotAlreadyExistsForThisVariable", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_PlotOnDeformedMesh() As String
            Get
                Return ResourceManager.GetString("TR_PlotOnDeformedMesh", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_PlotOnInitialMesh() As String
            Get
                Return ResourceManager.GetString("TR_PlotOnInitialMesh", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_PlotOutputSettings() As String
            Get
                Return ResourceManager.GetString("TR_PlotOutputSettings", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Plotpointislocatedabovethetopsurface() As String
            Get
                Return ResourceManager.GetString("TR_Plotpointislocatedabovethetopsurface", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Plotpointislocatedbelowthebottomsurface() As String
            Get
                Return ResourceManager.GetString("TR_Plotpointislocatedbelowthebottomsurface", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_PlotpointisoutsideofthegeometryofthemodelPressOKtoSaveandContinue() As String
            Get
                Return ResourceManager.GetString("TR_PlotpointisoutsideofthegeometryofthemodelPressOKtoSaveandContinue", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Plots() As String
            Get
                Return ResourceManager.GetString("TR_Plots", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_plotscontainverificationdata() As String
            Get
                Return ResourceManager.GetString("TR_plotscontainverificationdata", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_PlotTime() As String
            Get
                Return ResourceManager.GetString("TR_PlotTime", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Plunge() As String
            Get
                Return ResourceManager.GetString("TR_Plunge", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_PointDipDirection() As String
            Get
                Return ResourceManager.GetString("TR_PointDipDirection", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_PointEditor() As String
            Get
                Return ResourceManager.GetString("TR_PointEditor", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_PointGraphs() As String
            Get
                Return ResourceManager.GetString("TR_PointGraphs", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_PointLoad() As String
            Get
                Return ResourceManager.GetString("TR_PointLoad", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_PointLoadNo() As String
            Get
                Return ResourceManager.GetString("TR_PointLoadNo", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_PointLoadProbabilisticParameters() As String
            Get
                Return ResourceManager.GetString("TR_PointLoadProbabilisticParameters", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_PointLocation() As String
            Get
                Return ResourceManager.GetString("TR_PointLocation", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_PointOnCircle() As String
            Get
                Return ResourceManager.GetString("TR_PointOnCircle", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Points() As String
            Get
                Return ResourceManager.GetString("TR_Points", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_PointsOutOfBound() As String
            Get
                Return ResourceManager.GetString("TR_PointsOutOfBound", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_pointsselected() As String
            Get
                Return ResourceManager.GetString("TR_pointsselected", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_PointStyle() As String
            Get
                Return ResourceManager.GetString("TR_PointStyle", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_pointtranslate() As String
            Get
                Return ResourceManager.GetString("TR_pointtranslate", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_PoissonsRatio() As String
            Get
                Return ResourceManager.GetString("TR_PoissonsRatio", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Polygon() As String
            Get
                Return ResourceManager.GetString("TR_Polygon", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_PolygonFill() As String
            Get
                Return ResourceManager.GetString("TR_PolygonFill", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_PolygonTransparency() As String
            Get
                Return ResourceManager.GetString("TR_PolygonTransparency", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Polyline() As String
            Get
                Return ResourceManager.GetString("TR_Polyline", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_PolylineOptions() As String
            Get
                Return ResourceManager.GetString("TR_PolylineOptions", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_PolylineProperties() As String
            Get
                Return ResourceManager.GetString("TR_PolylineProperties", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Polylines() As String
            Get
                Return ResourceManager.GetString("TR_Polylines", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_PolylineStroke() As String
            Get
                Return ResourceManager.GetString("TR_PolylineStroke", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_PondedLoad() As String
            Get
                Return ResourceManager.GetString("TR_PondedLoad", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_PoorFitOfSWCCDataMayOccurBecauseTheDifferenceBetweenThefirstSWCCDataPointAndTheEnteredSaturatedVWCValueIsgreaterThan_param1_Percent() As String
            Get
                Return ResourceManager.GetString("TR_PoorFitOfSWCCDataMayOccurBecauseTheDifferenceBetweenThefirstSWCCDataPointAndTheEnte" & _
                        "redSaturatedVWCValueIsgreaterThan{param1}Percent", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Pore_Water() As String
            Get
                Return ResourceManager.GetString("TR_Pore-Water", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_PorePressureApplication() As String
            Get
                Return ResourceManager.GetString("TR_PorePressureApplication", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_PoreWaterPressure() As String
            Get
                Return ResourceManager.GetString("TR_PoreWaterPressure", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_PoreWaterPressureMethod() As String
            Get
                Return ResourceManager.GetString("TR_PoreWaterPressureMethod", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Porosityn() As String
            Get
                Return ResourceManager.GetString("TR_Porosityn", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Portrait() As String
            Get
                Return ResourceManager.GetString("TR_Portrait", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_position() As String
            Get
                Return ResourceManager.GetString("TR_position", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_PositiveXAxis() As String
            Get
                Return ResourceManager.GetString("TR_PositiveXAxis", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_PositiveYAxis() As String
            Get
                Return ResourceManager.GetString("TR_PositiveYAxis", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_PositiveZAxis() As String
            Get
                Return ResourceManager.GetString("TR_PositiveZAxis", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_PotentialEvaporationValuesMustBeGreaterThanOrEqualToZero_param1_() As String
            Get
                Return ResourceManager.GetString("TR_PotentialEvaporationValuesMustBeGreaterThanOrEqualToZero{param1}", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_PotentialSnowMeltRateTransitionWidth() As String
            Get
                Return ResourceManager.GetString("TR_PotentialSnowMeltRateTransitionWidth", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_PowerFunction() As String
            Get
                Return ResourceManager.GetString("TR_PowerFunction", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_PowerNInVanGenuchtenFormulaNvg() As String
            Get
                Return ResourceManager.GetString("TR_PowerNInVanGenuchtenFormulaNvg", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_PowerNInVanGenuchtenFormulaNvgFracture() As String
            Get
                Return ResourceManager.GetString("TR_PowerNInVanGenuchtenFormulaNvgFracture", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_PowerNInVanGenuchtenFormulaNvgMatrixRock() As String
            Get
                Return ResourceManager.GetString("TR_PowerNInVanGenuchtenFormulaNvgMatrixRock", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Precipitation() As String
            Get
                Return ResourceManager.GetString("TR_Precipitation", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_PrecipitationProperties() As String
            Get
                Return ResourceManager.GetString("TR_PrecipitationProperties", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_PrecipitationTolWarning() As String
            Get
                Return ResourceManager.GetString("TR_PrecipitationTolWarning", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_PreferredContactLanguage() As String
            Get
                Return ResourceManager.GetString("TR_PreferredContactLanguage", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_PreserveLargerValues() As String
            Get
                Return ResourceManager.GetString("TR_PreserveLargerValues", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_PressCancelToReturnToTheWorkspace() As String
            Get
                Return ResourceManager.GetString("TR_PressCancelToReturnToTheWorkspace", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_PressESCToAbort() As String
            Get
                Return ResourceManager.GetString("TR_PressESCToAbort", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_PressMInLineSelectModeToMoveContourLabels() As String
            Get
                Return ResourceManager.GetString("TR_PressMInLineSelectModeToMoveContourLabels", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_PressNoToContinue() As String
            Get
                Return ResourceManager.GetString("TR_PressNoToContinue", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_PressOKtoContinueAnalysisOrPressCancelToStop() As String
            Get
                Return ResourceManager.GetString("TR_PressOKtoContinueAnalysisOrPressCancelToStop", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_PressOKtoSaveandContinue() As String
            Get
                Return ResourceManager.GetString("TR_PressOKtoSaveandContinue", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_PressResetOrSelectaValidEntry() As String
            Get
                Return ResourceManager.GetString("TR_PressResetOrSelectaValidEntry", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_PressureAdjustmentAfterVariableSwitch() As String
            Get
                Return ResourceManager.GetString("TR_PressureAdjustmentAfterVariableSwitch", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_PressureValue() As String
            Get
                Return ResourceManager.GetString("TR_PressureValue", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_pressurewhenmaterialswithBbar() As String
            Get
                Return ResourceManager.GetString("TR_pressurewhenmaterialswithBbar", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_PressYesToTurnOnTheDatFileAndContinue() As String
            Get
                Return ResourceManager.GetString("TR_PressYesToTurnOnTheDatFileAndContinue", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_PreTension() As String
            Get
                Return ResourceManager.GetString("TR_PreTension", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_PreTensionForce() As String
            Get
                Return ResourceManager.GetString("TR_PreTensionForce", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_PreventLowerSurfaceOverlap() As String
            Get
                Return ResourceManager.GetString("TR_PreventLowerSurfaceOverlap", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_PreventUpperSurfaceOverlap() As String
            Get
                Return ResourceManager.GetString("TR_PreventUpperSurfaceOverlap", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Preview() As String
            Get
                Return ResourceManager.GetString("TR_Preview", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_PreviewAirConductivity() As String
            Get
                Return ResourceManager.GetString("TR_PreviewAirConductivity", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_PreviewINTERNAL() As String
            Get
                Return ResourceManager.GetString("TR_PreviewINTERNAL", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_PreviewSelectedGeometry() As String
            Get
                Return ResourceManager.GetString("TR_PreviewSelectedGeometry", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Previous() As String
            Get
                Return ResourceManager.GetString("TR_Previous", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_PreviousFeature() As String
            Get
                Return ResourceManager.GetString("TR_PreviousFeature", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_PreviousFluxSection() As String
            Get
                Return ResourceManager.GetString("TR_PreviousFluxSection", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_PreviousSurface() As String
            Get
                Return ResourceManager.GetString("TR_PreviousSurface", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Primary() As String
            Get
                Return ResourceManager.GetString("TR_Primary", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_PrimaryVariables() As String
            Get
                Return ResourceManager.GetString("TR_PrimaryVariables", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Print() As String
            Get
                Return ResourceManager.GetString("TR_Print", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_PrintForm() As String
            Get
                Return ResourceManager.GetString("TR_PrintForm", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_PrintPreview() As String
            Get
                Return ResourceManager.GetString("TR_PrintPreview", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_PrinttoPDF() As String
            Get
                Return ResourceManager.GetString("TR_PrinttoPDF", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Probabilistic() As String
            Get
                Return ResourceManager.GetString("TR_Probabilistic", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ProbabilisticAnalysis() As String
            Get
                Return ResourceManager.GetString("TR_ProbabilisticAnalysis", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ProbabilisticAnalysisAndSensitivityAnalysis() As String
            Get
                Return ResourceManager.GetString("TR_ProbabilisticAnalysisAndSensitivityAnalysis", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ProbabilisticParameters() As String
            Get
                Return ResourceManager.GetString("TR_ProbabilisticParameters", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ProbabilisticParametersWereNotSet() As String
            Get
                Return ResourceManager.GetString("TR_ProbabilisticParametersWereNotSet", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ProbabilityOfPiezometric() As String
            Get
                Return ResourceManager.GetString("TR_ProbabilityOfPiezometric", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ProbabilityOfWaterTable() As String
            Get
                Return ResourceManager.GetString("TR_ProbabilityOfWaterTable", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Product() As String
            Get
                Return ResourceManager.GetString("TR_Product", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ProductUpdates() As String
            Get
                Return ResourceManager.GetString("TR_ProductUpdates", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_profession() As String
            Get
                Return ResourceManager.GetString("TR_profession", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Profile() As String
            Get
                Return ResourceManager.GetString("TR_Profile", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Profiles() As String
            Get
                Return ResourceManager.GetString("TR_Profiles", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ProgramControl() As String
            Get
                Return ResourceManager.GetString("TR_ProgramControl", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Project() As String
            Get
                Return ResourceManager.GetString("TR_Project", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Project_s_ToBeRemoved() As String
            Get
                Return ResourceManager.GetString("TR_Project(s)ToBeRemoved", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ProjectAndStation() As String
            Get
                Return ResourceManager.GetString("TR_ProjectAndStation", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ProjectDefaultMappingPathSwitch() As String
            Get
                Return ResourceManager.GetString("TR_ProjectDefaultMappingPathSwitch", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ProjectDefaultPath() As String
            Get
                Return ResourceManager.GetString("TR_ProjectDefaultPath", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ProjectFolder() As String
            Get
                Return ResourceManager.GetString("TR_ProjectFolder", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ProjectFolderExeFile() As String
            Get
                Return ResourceManager.GetString("TR_ProjectFolderExeFile", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ProjectFolderNoExist() As String
            Get
                Return ResourceManager.GetString("TR_ProjectFolderNoExist", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ProjectFolderNoSvmFile() As String
            Get
                Return ResourceManager.GetString("TR_ProjectFolderNoSvmFile", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ProjectFolderSystemFolder() As String
            Get
                Return ResourceManager.GetString("TR_ProjectFolderSystemFolder", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ProjectID() As String
            Get
                Return ResourceManager.GetString("TR_ProjectID", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ProjectInfo() As String
            Get
                Return ResourceManager.GetString("TR_ProjectInfo", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ProjectionOption() As String
            Get
                Return ResourceManager.GetString("TR_ProjectionOption", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ProjectLike() As String
            Get
                Return ResourceManager.GetString("TR_ProjectLike", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ProjectName() As String
            Get
                Return ResourceManager.GetString("TR_ProjectName", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ProjectNameAlreadyExists() As String
            Get
                Return ResourceManager.GetString("TR_ProjectNameAlreadyExists", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ProjectOrder() As String
            Get
                Return ResourceManager.GetString("TR_ProjectOrder", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ProjectPermission() As String
            Get
                Return ResourceManager.GetString("TR_ProjectPermission", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ProjectProperties() As String
            Get
                Return ResourceManager.GetString("TR_ProjectProperties", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ProjectReadOwner() As String
            Get
                Return ResourceManager.GetString("TR_ProjectReadOwner", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ProjectReadUser() As String
            Get
                Return ResourceManager.GetString("TR_ProjectReadUser", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Projects() As String
            Get
                Return ResourceManager.GetString("TR_Projects", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ProjectsScan() As String
            Get
                Return ResourceManager.GetString("TR_ProjectsScan", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ProjectStatus() As String
            Get
                Return ResourceManager.GetString("TR_ProjectStatus", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ProjectWriteOwner() As String
            Get
                Return ResourceManager.GetString("TR_ProjectWriteOwner", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ProjectWriteUser() As String
            Get
                Return ResourceManager.GetString("TR_ProjectWriteUser", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Properties() As String
            Get
                Return ResourceManager.GetString("TR_Properties", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_prov() As String
            Get
                Return ResourceManager.GetString("TR_prov", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ProvideMessageIfAcuMeshDatFileNotTurnedOnForModel() As String
            Get
                Return ResourceManager.GetString("TR_ProvideMessageIfAcuMeshDatFileNotTurnedOnForModel", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ProvideMessageToOpenAcuMeshWhenSolverFinished() As String
            Get
                Return ResourceManager.GetString("TR_ProvideMessageToOpenAcuMeshWhenSolverFinished", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ProvideVerticalEffectiveStressGridHorizontalStressesCalculatedbyKoLoad() As String
            Get
                Return ResourceManager.GetString("TR_ProvideVerticalEffectiveStressGridHorizontalStressesCalculatedbyKoLoad", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ProvideVerticalEffectiveStressGridHorizontalStressesCalculatedbyKoLoadingPerMaterial() As String
            Get
                Return ResourceManager.GetString("TR_ProvideVerticalEffectiveStressGridHorizontalStressesCalculatedbyKoLoadingPerMateria" & _
                        "l", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ProvideVerticalTotalStressGridHorizontalStressesCalculatedbyKoLoadingPerMaterial() As String
            Get
                Return ResourceManager.GetString("TR_ProvideVerticalTotalStressGridHorizontalStressesCalculatedbyKoLoadingPerMaterial", resourceCulture)
            End Get
        End Property
    End Class
End Namespace
