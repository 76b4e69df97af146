Namespace My.Resources
    
    '''<summary>
    '''  A strongly-typed resource class, for looking up localized strings, etc.
    '''</summary>
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "16.0.0.0"),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
    Partial Friend Class SVCStrings
        
        Private Shared resourceMan As Global.System.Resources.ResourceManager
        
        <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")>  _
        Friend Sub New()
            MyBase.New
        End Sub
        
        '''<summary>
        '''  Returns the cached ResourceManager instance used by this class.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Friend Shared ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("SYMENIA.SVCStrings", GetType(SVCStrings).Assembly)
                    resourceMan = temp
                End If
                Return resourceMan
            End Get
        End Property
        
        '''<summary>
        '''  Overrides the current thread's CurrentUICulture property for all
        '''  resource lookups using this strongly typed resource class.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Friend Shared Property Culture() As Global.System.Globalization.CultureInfo
            Get
                Return resourceCulture
            End Get
            Set
                resourceCulture = value
            End Set
        End Property
        
        Friend Shared ReadOnly Property _1DHorizontal() As String
            Get
                Return ResourceManager.GetString("1DHorizontal", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property _1DModel() As String
            Get
                Return ResourceManager.GetString("1DModel", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property _1DVertical() As String
            Get
                Return ResourceManager.GetString("1DVertical", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property _1RegionHasBeenImported() As String
            Get
                Return ResourceManager.GetString("1RegionHasBeenImported", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property _1SpecifiedValue() As String
            Get
                Return ResourceManager.GetString("1SpecifiedValue", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property _1stIntermediateXAndMustBeBetweenTheLeftXAndVariableXCoordinates() As String
            Get
                Return ResourceManager.GetString("1stIntermediateXAndMustBeBetweenTheLeftXAndVariableXCoordinates", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property _1stTypeBCs() As String
            Get
                Return ResourceManager.GetString("1stTypeBCs", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property _2DContourAndLines() As String
            Get
                Return ResourceManager.GetString("2DContourAndLines", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property _2DFOSContourFlood() As String
            Get
                Return ResourceManager.GetString("2DFOSContourFlood", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property _2ndIntermediateXCoordinateMustBeBetweenTheVariableXAndRightXCoordinates() As String
            Get
                Return ResourceManager.GetString("2ndIntermediateXCoordinateMustBeBetweenTheVariableXAndRightXCoordinates", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property _2ndTypeBCOptions() As String
            Get
                Return ResourceManager.GetString("2ndTypeBCOptions", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property _2ndTypeBCs() As String
            Get
                Return ResourceManager.GetString("2ndTypeBCs", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property _2SpecifiedValues() As String
            Get
                Return ResourceManager.GetString("2SpecifiedValues", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property _2SurfacesMustBePresent() As String
            Get
                Return ResourceManager.GetString("2SurfacesMustBePresent", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property _3DContourGraph() As String
            Get
                Return ResourceManager.GetString("3DContourGraph", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property _3DExplosionSettings() As String
            Get
                Return ResourceManager.GetString("3DExplosionSettings", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property _3DIsoSurfaces() As String
            Get
                Return ResourceManager.GetString("3DIsoSurfaces", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property _3DModelingHasNotBeenAuthorizedOnTheCurrentLicense3DModelsWillNotBeSavedOrAnalyzed() As String
            Get
                Return ResourceManager.GetString("3DModelingHasNotBeenAuthorizedOnTheCurrentLicense3DModelsWillNotBeSavedOrAnalyzed", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property _3DOrientationAxis() As String
            Get
                Return ResourceManager.GetString("3DOrientationAxis", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property _3DScatterData() As String
            Get
                Return ResourceManager.GetString("3DScatterData", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property _3DSlipSurface() As String
            Get
                Return ResourceManager.GetString("3DSlipSurface", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property _3DSurface() As String
            Get
                Return ResourceManager.GetString("3DSurface", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property _3DViewSettings() As String
            Get
                Return ResourceManager.GetString("3DViewSettings", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property _3SpecifiedValues() As String
            Get
                Return ResourceManager.GetString("3SpecifiedValues", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property _3StageNormal() As String
            Get
                Return ResourceManager.GetString("3StageNormal", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property _5StageNormal() As String
            Get
                Return ResourceManager.GetString("5StageNormal", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property _Function() As String
            Get
                Return ResourceManager.GetString("Function", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property _Object() As String
            Get
                Return ResourceManager.GetString("Object", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property _On() As String
            Get
                Return ResourceManager.GetString("On", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property _param1_ColumnsOfDataAreRequired() As String
            Get
                Return ResourceManager.GetString("{param1}ColumnsOfDataAreRequired", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property _param1_Dataset_s_LoadedSuccessfully() As String
            Get
                Return ResourceManager.GetString("{param1}Dataset(s)LoadedSuccessfully", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property _param1_GridPointsWereFoundWithoutElevationsOnSurface_param2_() As String
            Get
                Return ResourceManager.GetString("{param1}GridPointsWereFoundWithoutElevationsOnSurface{param2}", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property _param1_HasBeenSelected() As String
            Get
                Return ResourceManager.GetString("{param1}HasBeenSelected", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property _param1_IsCurrentlyInUseRemoveAssociationsBeforeDeleting() As String
            Get
                Return ResourceManager.GetString("{param1}IsCurrentlyInUseRemoveAssociationsBeforeDeleting", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property _param1_IsNotIncludedForAnyRegionsSeeTheLimitedRegionsDialog() As String
            Get
                Return ResourceManager.GetString("{param1}IsNotIncludedForAnyRegionsSeeTheLimitedRegionsDialog", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property _param1_Model_s_Found() As String
            Get
                Return ResourceManager.GetString("{param1}Model(s)Found", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property _param1_ModelingHasNotBeenAuthorizedOnTheCurrentLicense_param2_ModelsWillNotBeSavedOrAnalyzed() As String
            Get
                Return ResourceManager.GetString("{param1}ModelingHasNotBeenAuthorizedOnTheCurrentLicense{param2}ModelsWillNotBeSavedOrAnaly" & _
                        "zed", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property _param1_ModelsSelected() As String
            Get
                Return ResourceManager.GetString("{param1}ModelsSelected", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property _param1_ModelsSelected_param2_Hidden() As String
            Get
                Return ResourceManager.GetString("{param1}ModelsSelected{param2}Hidden", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property _param1_Of_param2_ItemsArePasted() As String
            Get
                Return ResourceManager.GetString("{param1}Of{param2}ItemsArePasted", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property _param1_ProjectsSelected() As String
            Get
                Return ResourceManager.GetString("{param1}ProjectsSelected", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property _param1_ProjectsSelected_param2_Hidden() As String
            Get
                Return ResourceManager.GetString("{param1}ProjectsSelected{param2}Hidden", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property _param1_ReferencingASpecificRegionWillBeDeletedDoYouWishToContinue() As String
            Get
                Return ResourceManager.GetString("{param1}ReferencingASpecificRegionWillBeDeletedDoYouWishToContinue", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property _param1_ReferencingThese_param2_RegionsWillBeDeleted() As String
            Get
                Return ResourceManager.GetString("{param1}ReferencingThese{param2}RegionsWillBeDeleted", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property _param1_ReferencingThisRegionWillBeDeleted() As String
            Get
                Return ResourceManager.GetString("{param1}ReferencingThisRegionWillBeDeleted", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property _param1_RegionsHaveBeenImported() As String
            Get
                Return ResourceManager.GetString("{param1}RegionsHaveBeenImported", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property _param1_SWCCMethodNotFoundUsing0OutputDataPoints() As String
            Get
                Return ResourceManager.GetString("{param1}SWCCMethodNotFoundUsing0OutputDataPoints", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property _param1_VariableGridPointsAreMissingData() As String
            Get
                Return ResourceManager.GetString("{param1}VariableGridPointsAreMissingData", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property _Property() As String
            Get
                Return ResourceManager.GetString("Property", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property _Stop() As String
            Get
                Return ResourceManager.GetString("Stop", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property _x_By_y_Image() As String
            Get
                Return ResourceManager.GetString("{x}By{y}Image", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property A1DModelPolygonRequiresAtLeastTwoPointsTheWholePolygonWillBeDeletedConfirmDeletion() As String
            Get
                Return ResourceManager.GetString("A1DModelPolygonRequiresAtLeastTwoPointsTheWholePolygonWillBeDeletedConfirmDeletion", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property A3DModelMustContainAtLeastTwoSurfaces() As String
            Get
                Return ResourceManager.GetString("A3DModelMustContainAtLeastTwoSurfaces", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property ABatchAnalysisHasNotBeenRun() As String
            Get
                Return ResourceManager.GetString("ABatchAnalysisHasNotBeenRun", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property AbortParticleTracking() As String
            Get
                Return ResourceManager.GetString("AbortParticleTracking", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property ABoundaryNameMustBeProvidedIfAClimateBoundaryIsApplied() As String
            Get
                Return ResourceManager.GetString("ABoundaryNameMustBeProvidedIfAClimateBoundaryIsApplied", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property ABoundaryNameMustBeProvidedIfAReviewBoundaryIsApplied() As String
            Get
                Return ResourceManager.GetString("ABoundaryNameMustBeProvidedIfAReviewBoundaryIsApplied", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property AbsolutePoreGasPressure() As String
            Get
                Return ResourceManager.GetString("AbsolutePoreGasPressure", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property AClimateDatasetHasNotBeenAppliedToABoundaryClimateGraphsCannotBeCreated() As String
            Get
                Return ResourceManager.GetString("AClimateDatasetHasNotBeenAppliedToABoundaryClimateGraphsCannotBeCreated", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property AClimateDatasetMustBeProvidedIfAClimateBoundaryConditionIsChosen() As String
            Get
                Return ResourceManager.GetString("AClimateDatasetMustBeProvidedIfAClimateBoundaryConditionIsChosen", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property ACoefficient() As String
            Get
                Return ResourceManager.GetString("ACoefficient", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property ACohesionHasNotBeenProvidedForMaterial_param1_() As String
            Get
                Return ResourceManager.GetString("ACohesionHasNotBeenProvidedForMaterial{param1}", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property ACohesionOfZeroIsCommonlyLinkedToInstabilitiesInASlopeStabilityModels() As String
            Get
                Return ResourceManager.GetString("ACohesionOfZeroIsCommonlyLinkedToInstabilitiesInASlopeStabilityModels", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property ActingPoints() As String
            Get
                Return ResourceManager.GetString("ActingPoints", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property ActingShearForce() As String
            Get
                Return ResourceManager.GetString("ActingShearForce", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Activate_DeactivateConstraint() As String
            Get
                Return ResourceManager.GetString("Activate/DeactivateConstraint", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Active() As String
            Get
                Return ResourceManager.GetString("Active", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property ActualEvaporationMethod() As String
            Get
                Return ResourceManager.GetString("ActualEvaporationMethod", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property AcuMeshInputFile() As String
            Get
                Return ResourceManager.GetString("AcuMeshInputFile", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property AcuMeshLayers() As String
            Get
                Return ResourceManager.GetString("AcuMeshLayers", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property AcuMeshPlots() As String
            Get
                Return ResourceManager.GetString("AcuMeshPlots", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property AddFluxSection() As String
            Get
                Return ResourceManager.GetString("AddFluxSection", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property AddingOneModel() As String
            Get
                Return ResourceManager.GetString("AddingOneModel", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property AddIrregularGridlines() As String
            Get
                Return ResourceManager.GetString("AddIrregularGridlines", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property AddIrregularXGridlines() As String
            Get
                Return ResourceManager.GetString("AddIrregularXGridlines", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property AddIrregularYGridlines() As String
            Get
                Return ResourceManager.GetString("AddIrregularYGridlines", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property AddIrregularZGridlines() As String
            Get
                Return ResourceManager.GetString("AddIrregularZGridlines", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property AddLocalSlipSurface() As String
            Get
                Return ResourceManager.GetString("AddLocalSlipSurface", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property AddMaterialReference() As String
            Get
                Return ResourceManager.GetString("AddMaterialReference", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property AddNewElevationGraph() As String
            Get
                Return ResourceManager.GetString("AddNewElevationGraph", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property AddNewGraph() As String
            Get
                Return ResourceManager.GetString("AddNewGraph", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property AddNewHistoryGraph() As String
            Get
                Return ResourceManager.GetString("AddNewHistoryGraph", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property AddNewReport() As String
            Get
                Return ResourceManager.GetString("AddNewReport", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property AddReference() As String
            Get
                Return ResourceManager.GetString("AddReference", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property AddRegularXGridlines() As String
            Get
                Return ResourceManager.GetString("AddRegularXGridlines", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property AddRemoveProbabilisticParameters() As String
            Get
                Return ResourceManager.GetString("AddRemoveProbabilisticParameters", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property AddRemoveRandomFieldParameters() As String
            Get
                Return ResourceManager.GetString("AddRemoveRandomFieldParameters", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property AddRowNumber() As String
            Get
                Return ResourceManager.GetString("AddRowNumber", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property AddToProject() As String
            Get
                Return ResourceManager.GetString("AddToProject", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Adhesion() As String
            Get
                Return ResourceManager.GetString("Adhesion", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Adjust() As String
            Get
                Return ResourceManager.GetString("Adjust", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property AdjustIntersectedPointOrder() As String
            Get
                Return ResourceManager.GetString("AdjustIntersectedPointOrder", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property AdjustOverlap() As String
            Get
                Return ResourceManager.GetString("AdjustOverlap", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property AdjustSurfaceOverlap() As String
            Get
                Return ResourceManager.GetString("AdjustSurfaceOverlap", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property AdsorptionCurveForTheMaterialMustHaveAtLeastTwoPoints() As String
            Get
                Return ResourceManager.GetString("AdsorptionCurveForTheMaterialMustHaveAtLeastTwoPoints", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property AdsorptionData() As String
            Get
                Return ResourceManager.GetString("AdsorptionData", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property AdsorptionDataMustHaveAtLeast2PointsForMaterial_param1_() As String
            Get
                Return ResourceManager.GetString("AdsorptionDataMustHaveAtLeast2PointsForMaterial{param1}", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property AdsorptionMethod() As String
            Get
                Return ResourceManager.GetString("AdsorptionMethod", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property AdsorptionMustBeSelectedAsAProcessInTheModelToOutputTheAdsorptionVariableSorb_param1_() As String
            Get
                Return ResourceManager.GetString("AdsorptionMustBeSelectedAsAProcessInTheModelToOutputTheAdsorptionVariableSorb{param1}", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property AdvancedAdvection() As String
            Get
                Return ResourceManager.GetString("AdvancedAdvection", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property AdvancedInitialStressStrain() As String
            Get
                Return ResourceManager.GetString("AdvancedInitialStressStrain", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property AdvectionConstantsMustBeProvidedInTheSettingsDialog() As String
            Get
                Return ResourceManager.GetString("AdvectionConstantsMustBeProvidedInTheSettingsDialog", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property AdvectionMustBeSelectedAsAProcessInTheModelToOutputTheAdvectionParameters_param1_() As String
            Get
                Return ResourceManager.GetString("AdvectionMustBeSelectedAsAProcessInTheModelToOutputTheAdvectionParameters{param1}", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property AFailureRatioHasNotBeenProvidedForMaterial_param1_() As String
            Get
                Return ResourceManager.GetString("AFailureRatioHasNotBeenProvidedForMaterial{param1}", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property AFittingSoilParameterKMustBeSpecified() As String
            Get
                Return ResourceManager.GetString("AFittingSoilParameterKMustBeSpecified", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property AFrictionAngleHasNotBeenProvidedForMaterial_param1_() As String
            Get
                Return ResourceManager.GetString("AFrictionAngleHasNotBeenProvidedForMaterial{param1}", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property AfterAdjustmentOfTheSWCCPointsToMaintainAMinimumSlopeEquivalentToTheMvValueOf_param1_ThereIsNoPortionOfTheStorageCurveM2wThatHasInAPositiveSlopeForSoil__param2__() As String
            Get
                Return ResourceManager.GetString("AfterAdjustmentOfTheSWCCPointsToMaintainAMinimumSlopeEquivalentToTheMvValueOf{param1}Ther" & _
                        "eIsNoPortionOfTheStorageCurveM2wThatHasInAPositiveSlopeForSoil'{param2}'", _
                        resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property AGraphHasNotBeenSelected() As String
            Get
                Return ResourceManager.GetString("AGraphHasNotBeenSelected", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Air_Pressure_B_C____Tunnels() As String
            Get
                Return ResourceManager.GetString("Air Pressure B/C -- Tunnels", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property AirConductivityOption() As String
            Get
                Return ResourceManager.GetString("AirConductivityOption", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property AirDensity() As String
            Get
                Return ResourceManager.GetString("AirDensity", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property AirDensity20C() As String
            Get
                Return ResourceManager.GetString("AirDensity20C", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property AirEntrySaturation() As String
            Get
                Return ResourceManager.GetString("AirEntrySaturation", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property AirEntrySuction() As String
            Get
                Return ResourceManager.GetString("AirEntrySuction", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property AirFlux() As String
            Get
                Return ResourceManager.GetString("AirFlux", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property AirPressureBC() As String
            Get
                Return ResourceManager.GetString("AirPressureBC", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property AirPressureWells() As String
            Get
                Return ResourceManager.GetString("AirPressureWells", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property AirRelativeHumidity() As String
            Get
                Return ResourceManager.GetString("AirRelativeHumidity", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property AirSaturation() As String
            Get
                Return ResourceManager.GetString("AirSaturation", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property AirTemperature() As String
            Get
                Return ResourceManager.GetString("AirTemperature", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property AirTemperatureMustBeSpecifiedIn_AirTemperature_Tab() As String
            Get
                Return ResourceManager.GetString("AirTemperatureMustBeSpecifiedIn'AirTemperature'Tab", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property AirTemperatureOption() As String
            Get
                Return ResourceManager.GetString("AirTemperatureOption", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property AirThermalConductivity() As String
            Get
                Return ResourceManager.GetString("AirThermalConductivity", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property AirVelocity() As String
            Get
                Return ResourceManager.GetString("AirVelocity", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property AirViscosity20C() As String
            Get
                Return ResourceManager.GetString("AirViscosity20C", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property ALengthValueThatIsLessThanTheSegmentLengthMustBeSpecified() As String
            Get
                Return ResourceManager.GetString("ALengthValueThatIsLessThanTheSegmentLengthMustBeSpecified", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property AllAxes() As String
            Get
                Return ResourceManager.GetString("AllAxes", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property AllCornersAreBlanked() As String
            Get
                Return ResourceManager.GetString("AllCornersAreBlanked", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property AllMaterialsMustHaveSWCCDataOrSWCCFitParametersInATransientAnalysis() As String
            Get
                Return ResourceManager.GetString("AllMaterialsMustHaveSWCCDataOrSWCCFitParametersInATransientAnalysis", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property AllowApplicationOfBbar() As String
            Get
                Return ResourceManager.GetString("AllowApplicationOfBbar", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property AllowApplicationOfRu() As String
            Get
                Return ResourceManager.GetString("AllowApplicationOfRu", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property AllPointAndDistributedLoadsWillBeDeleted() As String
            Get
                Return ResourceManager.GetString("AllPointAndDistributedLoadsWillBeDeleted", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property AllRegionsMustBeAssignedAMaterial() As String
            Get
                Return ResourceManager.GetString("AllRegionsMustBeAssignedAMaterial", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property AllRelativeHumidityValuesAreLessThan100() As String
            Get
                Return ResourceManager.GetString("AllRelativeHumidityValuesAreLessThan100", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property AllSelectedOutputFilesInALLProjectDirectoriesWillBeRemovedPermanently() As String
            Get
                Return ResourceManager.GetString("AllSelectedOutputFilesInALLProjectDirectoriesWillBeRemovedPermanently", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property AllSWCCCurvesMustHaveAtLeastTwoPointsInATransientAnalysis() As String
            Get
                Return ResourceManager.GetString("AllSWCCCurvesMustHaveAtLeastTwoPointsInATransientAnalysis", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property AllUnfrozenSaturationCurvesMustHaveAtLeastTwoPointsInATransientAnalysis() As String
            Get
                Return ResourceManager.GetString("AllUnfrozenSaturationCurvesMustHaveAtLeastTwoPointsInATransientAnalysis", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property AllValidSlipSurfaces() As String
            Get
                Return ResourceManager.GetString("AllValidSlipSurfaces", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property ALoadingModulusHasNotBeenProvidedForMaterial_param1_() As String
            Get
                Return ResourceManager.GetString("ALoadingModulusHasNotBeenProvidedForMaterial{param1}", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property AlongBoundary() As String
            Get
                Return ResourceManager.GetString("AlongBoundary", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property AlternativelyUseTheSaveAsOptionToCreateACopyOfAModelInTheCurrentModelingDirectory() As String
            Get
                Return ResourceManager.GetString("AlternativelyUseTheSaveAsOptionToCreateACopyOfAModelInTheCurrentModelingDirectory", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property AMaterialHasNotBeenSpecifiedForTheRegion_param1_() As String
            Get
                Return ResourceManager.GetString("AMaterialHasNotBeenSpecifiedForTheRegion{param1}", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property AMaterialNameHasNotBeenProvidedForAMaterial() As String
            Get
                Return ResourceManager.GetString("AMaterialNameHasNotBeenProvidedForAMaterial", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property AMinimumRadiationDataPointIsNotLessThanTheMaximumRadiationForTheClimateDataset_param1_() As String
            Get
                Return ResourceManager.GetString("AMinimumRadiationDataPointIsNotLessThanTheMaximumRadiationForTheClimateDataset{param1}", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property AMinimumRelativeHumidityDataPointIsNotLessThanTheMaximumRelativeHumidityForTheClimateDataset_param1_() As String
            Get
                Return ResourceManager.GetString("AMinimumRelativeHumidityDataPointIsNotLessThanTheMaximumRelativeHumidityForTheClimateData" & _
                        "set{param1}", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property AMinimumTemperatureDataPointIsNotLessThanTheMaximumTemperatureForTheClimateDataset_param1_() As String
            Get
                Return ResourceManager.GetString("AMinimumTemperatureDataPointIsNotLessThanTheMaximumTemperatureForTheClimateDataset{param1}", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property AMinimumWindDataPointIsNotLessThanTheMaximumWindForTheClimateDataset_param1_() As String
            Get
                Return ResourceManager.GetString("AMinimumWindDataPointIsNotLessThanTheMaximumWindForTheClimateDataset{param1}", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property AModelMustContainAtLeastOneRegion() As String
            Get
                Return ResourceManager.GetString("AModelMustContainAtLeastOneRegion", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property AnAcuMeshDataFileShouldBeGeneratedInTheSolver() As String
            Get
                Return ResourceManager.GetString("AnAcuMeshDataFileShouldBeGeneratedInTheSolver", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property ANameHasNotBeenProvided() As String
            Get
                Return ResourceManager.GetString("ANameHasNotBeenProvided", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property AnBoundaryConditionWithTranspirationMustBeSpecifiedInOrderToOutputVariable__param1___param2_() As String
            Get
                Return ResourceManager.GetString("AnBoundaryConditionWithTranspirationMustBeSpecifiedInOrderToOutputVariable'{param1}'{param2}", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Anchorage() As String
            Get
                Return ResourceManager.GetString("Anchorage", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property andThatYouHaveReadPermissionsForTheDesiredDirectory() As String
            Get
                Return ResourceManager.GetString("andThatYouHaveReadPermissionsForTheDesiredDirectory", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property AnEndTimeMustBeProvidedForTheModel() As String
            Get
                Return ResourceManager.GetString("AnEndTimeMustBeProvidedForTheModel", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property AnEvaporativeBoundaryConditionMustBeSpecifiedInOrderToOutputVariable__param1___param2_() As String
            Get
                Return ResourceManager.GetString("AnEvaporativeBoundaryConditionMustBeSpecifiedInOrderToOutputVariable'{param1}'{param2}", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property ANewFunctionNameWasNotSpecified() As String
            Get
                Return ResourceManager.GetString("ANewFunctionNameWasNotSpecified", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property ANewNameWasNotSpecified() As String
            Get
                Return ResourceManager.GetString("ANewNameWasNotSpecified", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property AnExpressionBoundaryConditionTypeHasBeenSelectedButAnExpressionHasNotBeenProvided() As String
            Get
                Return ResourceManager.GetString("AnExpressionBoundaryConditionTypeHasBeenSelectedButAnExpressionHasNotBeenProvided", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property AngleDeg() As String
            Get
                Return ResourceManager.GetString("AngleDeg", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property AngleFrom() As String
            Get
                Return ResourceManager.GetString("AngleFrom", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property AngleTo() As String
            Get
                Return ResourceManager.GetString("AngleTo", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property AnIntensityStartTimeIsNotGreaterThan0AtTime_param1_ForClimateDataset_param2_() As String
            Get
                Return ResourceManager.GetString("AnIntensityStartTimeIsNotGreaterThan0AtTime{param1}ForClimateDataset{param2}", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property AnIntensityStartTimeIsNotLessThan24HoursAtTime_param1_ForClimateDataset_param2_() As String
            Get
                Return ResourceManager.GetString("AnIntensityStartTimeIsNotLessThan24HoursAtTime{param1}ForClimateDataset{param2}", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Anisotropy() As String
            Get
                Return ResourceManager.GetString("Anisotropy", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property AnisotropyAngle() As String
            Get
                Return ResourceManager.GetString("AnisotropyAngle", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property AnisotropyParameter() As String
            Get
                Return ResourceManager.GetString("AnisotropyParameter", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property AnyCornerIsBlanked() As String
            Get
                Return ResourceManager.GetString("AnyCornerIsBlanked", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property AnyEstimationParametersHaveBeenResetForMaterial__param1__() As String
            Get
                Return ResourceManager.GetString("AnyEstimationParametersHaveBeenResetForMaterial'{param1}'", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property APEMDiagram() As String
            Get
                Return ResourceManager.GetString("APEMDiagram", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property APEMProbability() As String
            Get
                Return ResourceManager.GetString("APEMProbability", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property APoisson_sRatioHasNotBeenProvidedForMaterial_param1_() As String
            Get
                Return ResourceManager.GetString("APoisson'sRatioHasNotBeenProvidedForMaterial{param1}", resourceCulture)
            End Get
        End Property
    End Class
End Namespace
