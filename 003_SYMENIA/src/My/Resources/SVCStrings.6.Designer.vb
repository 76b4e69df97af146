Option Strict On
Option Explicit On


Namespace My.Resources
    
    '''<summary>
    '''  A strongly-typed resource class, for looking up localized strings, etc.
    '''</summary>
    Partial Friend Class SVCStrings

        Friend Shared ReadOnly Property NoDiscretePointsValuesAvailable() As String
            Get
                Return ResourceManager.GetString("NoDiscretePointsValuesAvailable", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property NoDrift() As String
            Get
                Return ResourceManager.GetString("NoDrift", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property NoEnoughPointsToCreateARegionPolygon() As String
            Get
                Return ResourceManager.GetString("NoEnoughPointsToCreateARegionPolygon", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property NoErrorsWereEncountered() As String
            Get
                Return ResourceManager.GetString("NoErrorsWereEncountered", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property NoExistingRegionGeometriesCanBeCopiedFrom() As String
            Get
                Return ResourceManager.GetString("NoExistingRegionGeometriesCanBeCopiedFrom", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property NoFilesWereFoundContainingUwAnalyzeTheSVFluxComponentOfTheModelToGenerateTheUwFiles() As String
            Get
                Return ResourceManager.GetString("NoFilesWereFoundContainingUwAnalyzeTheSVFluxComponentOfTheModelToGenerateTheUwFiles", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property NoFileToDisplay() As String
            Get
                Return ResourceManager.GetString("NoFileToDisplay", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property NoGeometryHasBeenDefined() As String
            Get
                Return ResourceManager.GetString("NoGeometryHasBeenDefined", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property NoGraphData() As String
            Get
                Return ResourceManager.GetString("NoGraphData", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property NoGridPointsOnTheBottomSurfaceRequiredAdjusting() As String
            Get
                Return ResourceManager.GetString("NoGridPointsOnTheBottomSurfaceRequiredAdjusting", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property NoGridPointsOnTheTopSurfaceRequiredAdjusting() As String
            Get
                Return ResourceManager.GetString("NoGridPointsOnTheTopSurfaceRequiredAdjusting", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property NoImportablegINTDatabaseFile() As String
            Get
                Return ResourceManager.GetString("NoImportablegINTDatabaseFile", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property NoKDataToGraphForMaterial_param1_() As String
            Get
                Return ResourceManager.GetString("NoKDataToGraphForMaterial{param1}", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property NoKDataToGraphForTheSelectedMaterials() As String
            Get
                Return ResourceManager.GetString("NoKDataToGraphForTheSelectedMaterials", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property NoLicenseChangesWillBeLost() As String
            Get
                Return ResourceManager.GetString("NoLicenseChangesWillBeLost", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property NoMassToShow() As String
            Get
                Return ResourceManager.GetString("NoMassToShow", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property NoMaterialsArePresentWithTheGivenGrainsizeCriteria() As String
            Get
                Return ResourceManager.GetString("NoMaterialsArePresentWithTheGivenGrainsizeCriteria", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property NoMaterialToImport() As String
            Get
                Return ResourceManager.GetString("NoMaterialToImport", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property NoMaximum() As String
            Get
                Return ResourceManager.GetString("NoMaximum", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property NoMaximum1() As String
            Get
                Return ResourceManager.GetString("NoMaximum1", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property NoMaximum2() As String
            Get
                Return ResourceManager.GetString("NoMaximum2", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property NoMethodSpecified() As String
            Get
                Return ResourceManager.GetString("NoMethodSpecified", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property NoModelSelectedToReport() As String
            Get
                Return ResourceManager.GetString("NoModelSelectedToReport", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property NonCircular() As String
            Get
                Return ResourceManager.GetString("NonCircular", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property None1() As String
            Get
                Return ResourceManager.GetString("None1", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property None2() As String
            Get
                Return ResourceManager.GetString("None2", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property NoParametersToDoContouringPleaseSelectOneFromTheMaterialsManager() As String
            Get
                Return ResourceManager.GetString("NoParametersToDoContouringPleaseSelectOneFromTheMaterialsManager", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property NoPolygonPointsToExport() As String
            Get
                Return ResourceManager.GetString("NoPolygonPointsToExport", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property NoResultsToShow() As String
            Get
                Return ResourceManager.GetString("NoResultsToShow", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property NoReviewBoundaryConditions() As String
            Get
                Return ResourceManager.GetString("NoReviewBoundaryConditions", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Normal() As String
            Get
                Return ResourceManager.GetString("Normal", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property NormalDistribution() As String
            Get
                Return ResourceManager.GetString("NormalDistribution", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property NormalizedAbsoluteAirPressure() As String
            Get
                Return ResourceManager.GetString("NormalizedAbsoluteAirPressure", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property NormalizedAirPressure() As String
            Get
                Return ResourceManager.GetString("NormalizedAirPressure", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property NormalizedRMS() As String
            Get
                Return ResourceManager.GetString("NormalizedRMS", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property NormalkPa() As String
            Get
                Return ResourceManager.GetString("NormalkPa", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property NormalStressAt0() As String
            Get
                Return ResourceManager.GetString("NormalStressAt0", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property NormalToBoundary() As String
            Get
                Return ResourceManager.GetString("NormalToBoundary", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property NormalToBoundary1() As String
            Get
                Return ResourceManager.GetString("NormalToBoundary1", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property NormalToBoundary2() As String
            Get
                Return ResourceManager.GetString("NormalToBoundary2", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property NoSelection() As String
            Get
                Return ResourceManager.GetString("NoSelection", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property NoSliceToShow() As String
            Get
                Return ResourceManager.GetString("NoSliceToShow", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property NoSurfaceAvailableWithGridsDefinedToCutARegion() As String
            Get
                Return ResourceManager.GetString("NoSurfaceAvailableWithGridsDefinedToCutARegion", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property NoSurfaceIsAvailableToCopyTheGridsFrom() As String
            Get
                Return ResourceManager.GetString("NoSurfaceIsAvailableToCopyTheGridsFrom", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property NoSWCCDataToGraphForMaterial_param1_() As String
            Get
                Return ResourceManager.GetString("NoSWCCDataToGraphForMaterial{param1}", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property NoSWCCDataToGraphForTheSelectedMaterials() As String
            Get
                Return ResourceManager.GetString("NoSWCCDataToGraphForTheSelectedMaterials", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property NotAllTheRegionLayersAreDefinedWithAMaterial() As String
            Get
                Return ResourceManager.GetString("NotAllTheRegionLayersAreDefinedWithAMaterial", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property NotAvailableForSAFEMethod() As String
            Get
                Return ResourceManager.GetString("NotAvailableForSAFEMethod", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property NotBetween() As String
            Get
                Return ResourceManager.GetString("NotBetween", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property NotBlank() As String
            Get
                Return ResourceManager.GetString("NotBlank", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property NotCorrectFlexPDESolverFilePath() As String
            Get
                Return ResourceManager.GetString("NotCorrectFlexPDESolverFilePath", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property NotCurrentlyAvailablein3D() As String
            Get
                Return ResourceManager.GetString("NotCurrentlyAvailablein3D", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Note_ThecurrentversionofSVSOILSonlyallowstheusethePeltatraandXingfi() As String
            Get
                Return ResourceManager.GetString("Note:ThecurrentversionofSVSOILSonlyallowstheusethePeltatraandXingfi", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property NoteAVoidRatioAt1KPaLambdaAndKappaMustBeProvidedToPlotAStraight_LineFitOrAGitiranaFit() As String
            Get
                Return ResourceManager.GetString("NoteAVoidRatioAt1KPaLambdaAndKappaMustBeProvidedToPlotAStraight-LineFitOrAGitiranaFit", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property NoteClickTheNodeToViewTheInformation() As String
            Get
                Return ResourceManager.GetString("NoteClickTheNodeToViewTheInformation", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property NoteForStageModelsTheApplicationOfPiezoLinesToRegionsIsSetOnTheRegionStageSettingsDialog() As String
            Get
                Return ResourceManager.GetString("NoteForStageModelsTheApplicationOfPiezoLinesToRegionsIsSetOnTheRegionStageSettingsDia" &
                        "log", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property NotEqual() As String
            Get
                Return ResourceManager.GetString("NotEqual", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property NotesEntireModelMayBeSlow() As String
            Get
                Return ResourceManager.GetString("NotesEntireModelMayBeSlow", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property NotesSinceThePolygonizationAlgorithms() As String
            Get
                Return ResourceManager.GetString("NotesSinceThePolygonizationAlgorithms", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property NoteThisModelIsExpectedToTakeApproximately_param1_ToSolveDependingOnTheComputerBeingUsed() As String
            Get
                Return ResourceManager.GetString("NoteThisModelIsExpectedToTakeApproximately{param1}ToSolveDependingOnTheComputerBeingUs" &
                        "ed", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property NotGreaterThan() As String
            Get
                Return ResourceManager.GetString("NotGreaterThan", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property NoThicknessesHaveBeenEntered() As String
            Get
                Return ResourceManager.GetString("NoThicknessesHaveBeenEntered", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property NotInList() As String
            Get
                Return ResourceManager.GetString("NotInList", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property NotLessThan() As String
            Get
                Return ResourceManager.GetString("NotLessThan", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property NotLike() As String
            Get
                Return ResourceManager.GetString("NotLike", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property NoToAll() As String
            Get
                Return ResourceManager.GetString("NoToAll", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property NotSolved() As String
            Get
                Return ResourceManager.GetString("NotSolved", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property NoTunnelLineIsSelected() As String
            Get
                Return ResourceManager.GetString("NoTunnelLineIsSelected", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property NoValidEllipsoidSlipSurfaceAreSpecified() As String
            Get
                Return ResourceManager.GetString("NoValidEllipsoidSlipSurfaceAreSpecified", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property NoValidIntersectionWithTheSlopeSurface() As String
            Get
                Return ResourceManager.GetString("NoValidIntersectionWithTheSlopeSurface", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Number() As String
            Get
                Return ResourceManager.GetString("Number", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Number1() As String
            Get
                Return ResourceManager.GetString("Number1", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property NumberGenerator() As String
            Get
                Return ResourceManager.GetString("NumberGenerator", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property NumberOfColumnsXDirection() As String
            Get
                Return ResourceManager.GetString("NumberOfColumnsXDirection", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property NumberOfGridlines() As String
            Get
                Return ResourceManager.GetString("NumberOfGridlines", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property NumberOfGridX() As String
            Get
                Return ResourceManager.GetString("NumberOfGridX", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property NumberOfGridY() As String
            Get
                Return ResourceManager.GetString("NumberOfGridY", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property NumberOfNewSurfaces() As String
            Get
                Return ResourceManager.GetString("NumberOfNewSurfaces", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property NumberOfPoints() As String
            Get
                Return ResourceManager.GetString("NumberOfPoints", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property NumberOfPointsToAdd() As String
            Get
                Return ResourceManager.GetString("NumberOfPointsToAdd", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property NumberOfPointsToEdit() As String
            Get
                Return ResourceManager.GetString("NumberOfPointsToEdit", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property NumberOfRows_Ydirection_() As String
            Get
                Return ResourceManager.GetString("NumberOfRows(Ydirection)", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property NumberOfSamples() As String
            Get
                Return ResourceManager.GetString("NumberOfSamples", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property NumberOfSegments() As String
            Get
                Return ResourceManager.GetString("NumberOfSegments", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property NumberOfSlices() As String
            Get
                Return ResourceManager.GetString("NumberOfSlices", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property NumberOfSlices1() As String
            Get
                Return ResourceManager.GetString("NumberOfSlices1", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property NumberOfSupport() As String
            Get
                Return ResourceManager.GetString("NumberOfSupport", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property NumberOfSurfaces() As String
            Get
                Return ResourceManager.GetString("NumberOfSurfaces", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Numbers() As String
            Get
                Return ResourceManager.GetString("Numbers", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property NumOfDataPoints() As String
            Get
                Return ResourceManager.GetString("NumOfDataPoints", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ObjectDisplayFormat() As String
            Get
                Return ResourceManager.GetString("ObjectDisplayFormat", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ObjectName() As String
            Get
                Return ResourceManager.GetString("ObjectName", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Objects() As String
            Get
                Return ResourceManager.GetString("Objects", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ObsAnswer() As String
            Get
                Return ResourceManager.GetString("ObsAnswer", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Observations() As String
            Get
                Return ResourceManager.GetString("Observations", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ObservedData() As String
            Get
                Return ResourceManager.GetString("ObservedData", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ObservedDataOptionForVerificationHasBeenSelectedDataMustBeProvided() As String
            Get
                Return ResourceManager.GetString("ObservedDataOptionForVerificationHasBeenSelectedDataMustBeProvided", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ObservedDataOptionForVerificationHasBeenSelectedToleranceMustBeProvided() As String
            Get
                Return ResourceManager.GetString("ObservedDataOptionForVerificationHasBeenSelectedToleranceMustBeProvided", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ObservedHead() As String
            Get
                Return ResourceManager.GetString("ObservedHead", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ObservedHead1() As String
            Get
                Return ResourceManager.GetString("ObservedHead1", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ObservedHeadData() As String
            Get
                Return ResourceManager.GetString("ObservedHeadData", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ObservedHeadData1() As String
            Get
                Return ResourceManager.GetString("ObservedHeadData1", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ObservedHeadm() As String
            Get
                Return ResourceManager.GetString("ObservedHeadm", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ObservedValue() As String
            Get
                Return ResourceManager.GetString("ObservedValue", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Octant() As String
            Get
                Return ResourceManager.GetString("Octant", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Off() As String
            Get
                Return ResourceManager.GetString("Off", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Off1() As String
            Get
                Return ResourceManager.GetString("Off1", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Offset() As String
            Get
                Return ResourceManager.GetString("Offset", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property OffsetElevationsBy() As String
            Get
                Return ResourceManager.GetString("OffsetElevationsBy", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property OffsetElevationsBy1() As String
            Get
                Return ResourceManager.GetString("OffsetElevationsBy1", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property OffsetXDirection() As String
            Get
                Return ResourceManager.GetString("OffsetXDirection", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property OffsetYDirection() As String
            Get
                Return ResourceManager.GetString("OffsetYDirection", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property OilViscosityEquation() As String
            Get
                Return ResourceManager.GetString("OilViscosityEquation", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property OK() As String
            Get
                Return ResourceManager.GetString("OK", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property OKToDeleteLastSurface() As String
            Get
                Return ResourceManager.GetString("OKToDeleteLastSurface", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property On1() As String
            Get
                Return ResourceManager.GetString("On1", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property OneWaySensitivity() As String
            Get
                Return ResourceManager.GetString("OneWaySensitivity", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property OnlineManual() As String
            Get
                Return ResourceManager.GetString("OnlineManual", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Only2ContourPlotsCanBeGrouped() As String
            Get
                Return ResourceManager.GetString("Only2ContourPlotsCanBeGrouped", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Only2DTRNFilesCanBeImported() As String
            Get
                Return ResourceManager.GetString("Only2DTRNFilesCanBeImported", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property OnlyFor1DModels() As String
            Get
                Return ResourceManager.GetString("OnlyFor1DModels", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property OnlyMoveSVM() As String
            Get
                Return ResourceManager.GetString("OnlyMoveSVM", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property OnlyShowErr() As String
            Get
                Return ResourceManager.GetString("OnlyShowErr", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property OnScreen() As String
            Get
                Return ResourceManager.GetString("OnScreen", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property OnsnapOff() As String
            Get
                Return ResourceManager.GetString("OnsnapOff", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property OnTheBottomSurface_param1_GridPointsWereAdjusted() As String
            Get
                Return ResourceManager.GetString("OnTheBottomSurface{param1}GridPointsWereAdjusted", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property OnTheTopSurface_param1_GridPointsWereAdjusted() As String
            Get
                Return ResourceManager.GetString("OnTheTopSurface{param1}GridPointsWereAdjusted", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property OpenAcuMesh() As String
            Get
                Return ResourceManager.GetString("OpenAcuMesh", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property OpenAirVWCDialog() As String
            Get
                Return ResourceManager.GetString("OpenAirVWCDialog", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property OpenBCForm() As String
            Get
                Return ResourceManager.GetString("OpenBCForm", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property OpenContainingFolder() As String
            Get
                Return ResourceManager.GetString("OpenContainingFolder", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property OpenExcel() As String
            Get
                Return ResourceManager.GetString("OpenExcel", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property OpenFileFail() As String
            Get
                Return ResourceManager.GetString("OpenFileFail", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property OpenSelectedModel() As String
            Get
                Return ResourceManager.GetString("OpenSelectedModel", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property OpenTheClimateDataSummaryDialogOnOpenOfAcuMesh1() As String
            Get
                Return ResourceManager.GetString("OpenTheClimateDataSummaryDialogOnOpenOfAcuMesh1", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Optimize() As String
            Get
                Return ResourceManager.GetString("Optimize", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property OptimizeOption() As String
            Get
                Return ResourceManager.GetString("OptimizeOption", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property OptimizeUpdateMethod() As String
            Get
                Return ResourceManager.GetString("OptimizeUpdateMethod", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Order() As String
            Get
                Return ResourceManager.GetString("Order", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Orders() As String
            Get
                Return ResourceManager.GetString("Orders", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Ordinary_Fellenius() As String
            Get
                Return ResourceManager.GetString("Ordinary/Fellenius", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Orientation() As String
            Get
                Return ResourceManager.GetString("Orientation", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property OrientationAngle() As String
            Get
                Return ResourceManager.GetString("OrientationAngle", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Ortho() As String
            Get
                Return ResourceManager.GetString("Ortho", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Orthographic() As String
            Get
                Return ResourceManager.GetString("Orthographic", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property OrthoOff() As String
            Get
                Return ResourceManager.GetString("OrthoOff", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property OsmoticCrust() As String
            Get
                Return ResourceManager.GetString("OsmoticCrust", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property OsmoticData() As String
            Get
                Return ResourceManager.GetString("OsmoticData", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property OsmoticExpression() As String
            Get
                Return ResourceManager.GetString("OsmoticExpression", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property OsmoticOptions() As String
            Get
                Return ResourceManager.GetString("OsmoticOptions", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property OsmoticSuction() As String
            Get
                Return ResourceManager.GetString("OsmoticSuction", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Other() As String
            Get
                Return ResourceManager.GetString("Other", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property OtherControls() As String
            Get
                Return ResourceManager.GetString("OtherControls", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Outlline() As String
            Get
                Return ResourceManager.GetString("Outlline", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property OutOfPlaneSpacing() As String
            Get
                Return ResourceManager.GetString("OutOfPlaneSpacing", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property OutputFile__param1__CannotBeDeletedAsUwOutputIsRequiredForTheEvneRaAnalysis() As String
            Get
                Return ResourceManager.GetString("OutputFile'{param1}'CannotBeDeletedAsUwOutputIsRequiredForTheEvneRaAnalysis", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property OutputFile__param1__CannotBeTurnedOffAsUwOutputIsRequiredForTheEvneRaAnalysis() As String
            Get
                Return ResourceManager.GetString("OutputFile'{param1}'CannotBeTurnedOffAsUwOutputIsRequiredForTheEvneRaAnalysis", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property OutputFile_TXT_() As String
            Get
                Return ResourceManager.GetString("OutputFile(TXT)", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property OutputMultiplicationFactor() As String
            Get
                Return ResourceManager.GetString("OutputMultiplicationFactor", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property OutputOptions() As String
            Get
                Return ResourceManager.GetString("OutputOptions", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property OutputPrimitves() As String
            Get
                Return ResourceManager.GetString("OutputPrimitves", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property OutputTimes() As String
            Get
                Return ResourceManager.GetString("OutputTimes", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Outside() As String
            Get
                Return ResourceManager.GetString("Outside", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property OverallPerformance() As String
            Get
                Return ResourceManager.GetString("OverallPerformance", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property OverwriteExistingGeometryForTheCurrentlyModel_param1__param2_() As String
            Get
                Return ResourceManager.GetString("OverwriteExistingGeometryForTheCurrentlyModel{param1}{param2}", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property PageSetup() As String
            Get
                Return ResourceManager.GetString("PageSetup", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Pan() As String
            Get
                Return ResourceManager.GetString("Pan", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property PAP() As String
            Get
                Return ResourceManager.GetString("PAP", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property PaperFrameWidth() As String
            Get
                Return ResourceManager.GetString("PaperFrameWidth", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property PaperSize() As String
            Get
                Return ResourceManager.GetString("PaperSize", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Parabolic() As String
            Get
                Return ResourceManager.GetString("Parabolic", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ParallelProjectionForVerticalSlicingPlane() As String
            Get
                Return ResourceManager.GetString("ParallelProjectionForVerticalSlicingPlane", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ParallelToSupport() As String
            Get
                Return ResourceManager.GetString("ParallelToSupport", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ParametersOne() As String
            Get
                Return ResourceManager.GetString("ParametersOne", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ParametersTwo() As String
            Get
                Return ResourceManager.GetString("ParametersTwo", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Particle() As String
            Get
                Return ResourceManager.GetString("Particle", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ParticlePathGeneratingPleaseWait() As String
            Get
                Return ResourceManager.GetString("ParticlePathGeneratingPleaseWait", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ParticlePaths() As String
            Get
                Return ResourceManager.GetString("ParticlePaths", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ParticleProperties() As String
            Get
                Return ResourceManager.GetString("ParticleProperties", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Passive() As String
            Get
                Return ResourceManager.GetString("Passive", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property PasteSurfaceScatterData() As String
            Get
                Return ResourceManager.GetString("PasteSurfaceScatterData", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property PasteValues() As String
            Get
                Return ResourceManager.GetString("PasteValues", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property PathSearchOption() As String
            Get
                Return ResourceManager.GetString("PathSearchOption", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Patterns() As String
            Get
                Return ResourceManager.GetString("Patterns", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property PDFFileIsOpenedByAnotherApplication() As String
            Get
                Return ResourceManager.GetString("PDFFileIsOpenedByAnotherApplication", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property PecletNumber() As String
            Get
                Return ResourceManager.GetString("PecletNumber", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property PenmanApproximation() As String
            Get
                Return ResourceManager.GetString("PenmanApproximation", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Percent() As String
            Get
                Return ResourceManager.GetString("Percent", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property PercentClay() As String
            Get
                Return ResourceManager.GetString("PercentClay", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property PercentCoarse() As String
            Get
                Return ResourceManager.GetString("PercentCoarse", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property PercentFilled() As String
            Get
                Return ResourceManager.GetString("PercentFilled", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property PercentileMax() As String
            Get
                Return ResourceManager.GetString("PercentileMax", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property PercentileMaximum() As String
            Get
                Return ResourceManager.GetString("PercentileMaximum", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property PercentileMid() As String
            Get
                Return ResourceManager.GetString("PercentileMid", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property PercentileMiddle() As String
            Get
                Return ResourceManager.GetString("PercentileMiddle", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property PercentileMin() As String
            Get
                Return ResourceManager.GetString("PercentileMin", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property PercentileMinimum() As String
            Get
                Return ResourceManager.GetString("PercentileMinimum", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property PercentOfCoverage() As String
            Get
                Return ResourceManager.GetString("PercentOfCoverage", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property PercentOfLength() As String
            Get
                Return ResourceManager.GetString("PercentOfLength", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property PercentSand() As String
            Get
                Return ResourceManager.GetString("PercentSand", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property PercentSilt() As String
            Get
                Return ResourceManager.GetString("PercentSilt", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property PerformanceExpression() As String
            Get
                Return ResourceManager.GetString("PerformanceExpression", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property PerMaterial() As String
            Get
                Return ResourceManager.GetString("PerMaterial", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property PermProperties() As String
            Get
                Return ResourceManager.GetString("PermProperties", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Perpendiculartopile() As String
            Get
                Return ResourceManager.GetString("Perpendiculartopile", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Perspective() As String
            Get
                Return ResourceManager.GetString("Perspective", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property PESmoothing() As String
            Get
                Return ResourceManager.GetString("PESmoothing", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property PhaseChange() As String
            Get
                Return ResourceManager.GetString("PhaseChange", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property PhaseChangeParameters() As String
            Get
                Return ResourceManager.GetString("PhaseChangeParameters", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property PhaseChangeTemperature() As String
            Get
                Return ResourceManager.GetString("PhaseChangeTemperature", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Phi1() As String
            Get
                Return ResourceManager.GetString("Phi1", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property PhibDeg() As String
            Get
                Return ResourceManager.GetString("PhibDeg", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property PhotoCoordinatesMustBeUnique() As String
            Get
                Return ResourceManager.GetString("PhotoCoordinatesMustBeUnique", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property PhysicalCrust() As String
            Get
                Return ResourceManager.GetString("PhysicalCrust", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Piezometer() As String
            Get
                Return ResourceManager.GetString("Piezometer", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Piezometers() As String
            Get
                Return ResourceManager.GetString("Piezometers", resourceCulture)
            End Get
        End Property

    End Class
End Namespace
