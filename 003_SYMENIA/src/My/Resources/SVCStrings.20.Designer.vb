Namespace My.Resources

    Partial Friend Class SVCStrings

        '''<summary>
        '''  Looks up a localized string similar to The file specification is invalid, reference must be an existing GEO file.
        '''</summary>
        Friend Shared ReadOnly Property TR_InvalidTBLFileSpecification() As String
            Get
                Return ResourceManager.GetString("TR_InvalidTBLFileSpecification", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Invalid time increment for plot.
        '''</summary>
        Friend Shared ReadOnly Property TR_InvalidTimeIncrementForPlot_param1_() As String
            Get
                Return ResourceManager.GetString("TR_InvalidTimeIncrementForPlot{param1}", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to The file specification is invalid, reference must be an existing GEO file.
        '''</summary>
        Friend Shared ReadOnly Property TR_InvalidTRNFileSpecification() As String
            Get
                Return ResourceManager.GetString("TR_InvalidTRNFileSpecification", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Inverse of Air Entry Head (avg) - α.
        '''</summary>
        Friend Shared ReadOnly Property TR_InverseOfAirEntryHeadAvgAlpha() As String
            Get
                Return ResourceManager.GetString("TR_InverseOfAirEntryHeadAvgAlpha", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Inverse of Air Entry Head - α - Fracture.
        '''</summary>
        Friend Shared ReadOnly Property TR_InverseOfAirEntryHeadAvgAlphaFracture() As String
            Get
                Return ResourceManager.GetString("TR_InverseOfAirEntryHeadAvgAlphaFracture", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Inverse of Air Entry Head (avg) - α - Matrix Rock.
        '''</summary>
        Friend Shared ReadOnly Property TR_InverseOfAirEntryHeadAvgAlphaMatrixRock() As String
            Get
                Return ResourceManager.GetString("TR_InverseOfAirEntryHeadAvgAlphaMatrixRock", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Invert Display.
        '''</summary>
        Friend Shared ReadOnly Property TR_InvertDisplay() As String
            Get
                Return ResourceManager.GetString("TR_InvertDisplay", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Invert Points.
        '''</summary>
        Friend Shared ReadOnly Property TR_InvertPoints() As String
            Get
                Return ResourceManager.GetString("TR_InvertPoints", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to IP Address.
        '''</summary>
        Friend Shared ReadOnly Property TR_IPAddress() As String
            Get
                Return ResourceManager.GetString("TR_IPAddress", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to is not a fully enclosed volume boundary mesh This is likely to result in an incorrect analysis result .
        '''</summary>
        Friend Shared ReadOnly Property TR_isnotafullyenclosedvolumeboundarymeshThisislikelytoresultinanincorrectanalysisresult() As String
            Get
                Return ResourceManager.GetString("TR_isnotafullyenclosedvolumeboundarymeshThisislikelytoresultinanincorrectanalysisresult", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to is not valid to be assigned to Internal Boundaries.
        '''</summary>
        Friend Shared ReadOnly Property TR_isnotvalidtobeassignedtoInternalBoundaries() As String
            Get
                Return ResourceManager.GetString("TR_isnotvalidtobeassignedtoInternalBoundaries", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Item not selected.
        '''</summary>
        Friend Shared ReadOnly Property TR_ItemNotSelected() As String
            Get
                Return ResourceManager.GetString("TR_ItemNotSelected", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Iterations Multiplier.
        '''</summary>
        Friend Shared ReadOnly Property TR_IterationsMultiplier() As String
            Get
                Return ResourceManager.GetString("TR_IterationsMultiplier", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to It is a Stage model It also updated this regions stage material .
        '''</summary>
        Friend Shared ReadOnly Property TR_ItisaStagemodelitalsoupdatedthisregionsstagematerial() As String
            Get
                Return ResourceManager.GetString("TR_ItisaStagemodelitalsoupdatedthisregionsstagematerial", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to It is recommended that a name use only letters or digits AZ az 09 has one dot and no spaces between words Characters like _ $ and # should be avoided Microsoft naming rules when using the SQL Server ODBC driver do not support them Some can no be indexed in the database.
        '''</summary>
        Friend Shared ReadOnly Property TR_ItIsRecommendedThatANameUseOnlyLettersOrDigits() As String
            Get
                Return ResourceManager.GetString("TR_ItIsRecommendedThatANameUseOnlyLettersOrDigits", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to It is suggested that the value for the residual VWC be less than 15 of the saturated VWC.
        '''</summary>
        Friend Shared ReadOnly Property TR_ItIsSuggestedThatTheValueForTheResidualVWCBeLessThan15OfTheSaturatedVWC() As String
            Get
                Return ResourceManager.GetString("TR_ItIsSuggestedThatTheValueForTheResidualVWCBeLessThan15OfTheSaturatedVWC", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to It must be completely inside a region below it.
        '''</summary>
        Friend Shared ReadOnly Property TR_ItMustBeCompletelyInsideARegionBelowIt() As String
            Get
                Return ResourceManager.GetString("TR_ItMustBeCompletelyInsideARegionBelowIt", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_JameNewman() As String
            Get
                Return ResourceManager.GetString("TR_JameNewman", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Job #.
        '''</summary>
        Friend Shared ReadOnly Property TR_JobNum() As String
            Get
                Return ResourceManager.GetString("TR_JobNum", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Job Title.
        '''</summary>
        Friend Shared ReadOnly Property TR_JobTitle() As String
            Get
                Return ResourceManager.GetString("TR_JobTitle", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Journal Name.
        '''</summary>
        Friend Shared ReadOnly Property TR_JournalName() As String
            Get
                Return ResourceManager.GetString("TR_JournalName", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to K0 Loading.
        '''</summary>
        Friend Shared ReadOnly Property TR_K0Loading() As String
            Get
                Return ResourceManager.GetString("TR_K0Loading", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to k0 Loading based on vr0.
        '''</summary>
        Friend Shared ReadOnly Property TR_k0LoadingBasedonvr0() As String
            Get
                Return ResourceManager.GetString("TR_k0LoadingBasedonvr0", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to K0 Loading at Ground Surface Constant No valid strength found .
        '''</summary>
        Friend Shared ReadOnly Property TR_K0LoadingGroundSurfaceConstantNoValid() As String
            Get
                Return ResourceManager.GetString("TR_K0LoadingGroundSurfaceConstantNoValid", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to K0 Loading is selected on Initial Stress dialog body load is already applied.
        '''</summary>
        Friend Shared ReadOnly Property TR_K0LoadingisselectedonInitialStressdialogbodyloadisalreadyapplied() As String
            Get
                Return ResourceManager.GetString("TR_K0LoadingisselectedonInitialStressdialogbodyloadisalreadyapplied", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to kaMethod.
        '''</summary>
        Friend Shared ReadOnly Property TR_kaMethod() As String
            Get
                Return ResourceManager.GetString("TR_kaMethod", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Kappa k.
        '''</summary>
        Friend Shared ReadOnly Property TR_KappaK() As String
            Get
                Return ResourceManager.GetString("TR_KappaK", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Keep.
        '''</summary>
        Friend Shared ReadOnly Property TR_Keep() As String
            Get
                Return ResourceManager.GetString("TR_Keep", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Keep existing surface name.
        '''</summary>
        Friend Shared ReadOnly Property TR_KeepExistingSurfaceName() As String
            Get
                Return ResourceManager.GetString("TR_KeepExistingSurfaceName", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Keep Inner Elements.
        '''</summary>
        Friend Shared ReadOnly Property TR_KeepInnerElements() As String
            Get
                Return ResourceManager.GetString("TR_KeepInnerElements", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Keep outer elements.
        '''</summary>
        Friend Shared ReadOnly Property TR_KeepOuterElements() As String
            Get
                Return ResourceManager.GetString("TR_KeepOuterElements", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Keywords.
        '''</summary>
        Friend Shared ReadOnly Property TR_Keywords() As String
            Get
                Return ResourceManager.GetString("TR_Keywords", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to k minimum.
        '''</summary>
        Friend Shared ReadOnly Property TR_kminimum() As String
            Get
                Return ResourceManager.GetString("TR_kminimum", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to KN.
        '''</summary>
        Friend Shared ReadOnly Property TR_kN() As String
            Get
                Return ResourceManager.GetString("TR_kN", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Ko AND NOT APPLICABLE IF CONSTANT INITIAL STRESS.
        '''</summary>
        Friend Shared ReadOnly Property TR_KoNotApplicableIfConstantInitialStress() As String
            Get
                Return ResourceManager.GetString("TR_KoNotApplicableIfConstantInitialStress", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Kriging.
        '''</summary>
        Friend Shared ReadOnly Property TR_Kriging() As String
            Get
                Return ResourceManager.GetString("TR_Kriging", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Ksat Data.
        '''</summary>
        Friend Shared ReadOnly Property TR_KsatData() As String
            Get
                Return ResourceManager.GetString("TR_KsatData", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Ksat must be constant when spatial variability is selected.
        '''</summary>
        Friend Shared ReadOnly Property TR_KSATMustBeConstantWhenSpatialVariabilitySelected() As String
            Get
                Return ResourceManager.GetString("TR_KSATMustBeConstantWhenSpatialVariabilitySelected", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to KSAT Options.
        '''</summary>
        Friend Shared ReadOnly Property TR_ksatoptions() As String
            Get
                Return ResourceManager.GetString("TR_ksatoptions", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Ksat vs. Void Ratio .
        '''</summary>
        Friend Shared ReadOnly Property TR_KsatVsVoidRatio() As String
            Get
                Return ResourceManager.GetString("TR_KsatVsVoidRatio", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Ksat vs. Void Ratio Data.
        '''</summary>
        Friend Shared ReadOnly Property TR_KsatVsVoidRatioData() As String
            Get
                Return ResourceManager.GetString("TR_KsatVsVoidRatioData", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Ksat vs. Void Ratio Laboratory Data.
        '''</summary>
        Friend Shared ReadOnly Property TR_KsatVsVoidRatioLaboratoryData() As String
            Get
                Return ResourceManager.GetString("TR_KsatVsVoidRatioLaboratoryData", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to kunsat.
        '''</summary>
        Friend Shared ReadOnly Property TR_kunsat() As String
            Get
                Return ResourceManager.GetString("TR_kunsat", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to kunsat Method.
        '''</summary>
        Friend Shared ReadOnly Property TR_kunsatMethod() As String
            Get
                Return ResourceManager.GetString("TR_kunsatMethod", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to kunsat Points.
        '''</summary>
        Friend Shared ReadOnly Property TR_kunsatPoints() As String
            Get
                Return ResourceManager.GetString("TR_kunsatPoints", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to kvoid.
        '''</summary>
        Friend Shared ReadOnly Property TR_kvoid() As String
            Get
                Return ResourceManager.GetString("TR_kvoid", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Ky Coefficient.
        '''</summary>
        Friend Shared ReadOnly Property TR_KyCoefficient() As String
            Get
                Return ResourceManager.GetString("TR_KyCoefficient", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Ky Coefficient Along Critical Slip Surface.
        '''</summary>
        Friend Shared ReadOnly Property TR_KyCoefficientAlongCriticalSlipSurface() As String
            Get
                Return ResourceManager.GetString("TR_KyCoefficientAlongCriticalSlipSurface", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to KY Coefficient Contours.
        '''</summary>
        Friend Shared ReadOnly Property TR_KyCoefficientContours() As String
            Get
                Return ResourceManager.GetString("TR_KyCoefficientContours", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Ky Coefficient T_1.
        '''</summary>
        Friend Shared ReadOnly Property TR_KyCoefficientLabel() As String
            Get
                Return ResourceManager.GetString("TR_KyCoefficientLabel", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Ky Coefficient vs. λ.
        '''</summary>
        Friend Shared ReadOnly Property TR_KyCoefficientVsLambda() As String
            Get
                Return ResourceManager.GetString("TR_KyCoefficientVsLambda", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to kyratio.
        '''</summary>
        Friend Shared ReadOnly Property TR_kyratio() As String
            Get
                Return ResourceManager.GetString("TR_kyratio", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to kzratio.
        '''</summary>
        Friend Shared ReadOnly Property TR_kzratio() As String
            Get
                Return ResourceManager.GetString("TR_kzratio", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Label.
        '''</summary>
        Friend Shared ReadOnly Property TR_Label() As String
            Get
                Return ResourceManager.GetString("TR_Label", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Label Format.
        '''</summary>
        Friend Shared ReadOnly Property TR_LabelFormat() As String
            Get
                Return ResourceManager.GetString("TR_LabelFormat", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Label Range.
        '''</summary>
        Friend Shared ReadOnly Property TR_LabelRange() As String
            Get
                Return ResourceManager.GetString("TR_LabelRange", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Lab Location.
        '''</summary>
        Friend Shared ReadOnly Property TR_LabLocation() As String
            Get
                Return ResourceManager.GetString("TR_LabLocation", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Lab Name.
        '''</summary>
        Friend Shared ReadOnly Property TR_LabName() As String
            Get
                Return ResourceManager.GetString("TR_LabName", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Lab Notes.
        '''</summary>
        Friend Shared ReadOnly Property TR_LabNotes() As String
            Get
                Return ResourceManager.GetString("TR_LabNotes", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Laboratory Data.
        '''</summary>
        Friend Shared ReadOnly Property TR_LaboratoryData() As String
            Get
                Return ResourceManager.GetString("TR_LaboratoryData", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to One of the following criteria must be met in order for the layer to auto update:
        '''Volumetric Moisture Content VWC must be selected
        '''The specific storage must be a non zero value
        '''The Van Genuchten model must be selected.
        '''</summary>
        Friend Shared ReadOnly Property TR_LaboratoryDataWarming() As String
            Get
                Return ResourceManager.GetString("TR_LaboratoryDataWarming", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Lamba L.
        '''</summary>
        Friend Shared ReadOnly Property TR_LambaL() As String
            Get
                Return ResourceManager.GetString("TR_LambaL", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Landscape.
        '''</summary>
        Friend Shared ReadOnly Property TR_Landscape() As String
            Get
                Return ResourceManager.GetString("TR_Landscape", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Language has changed to {param1}.
        '''</summary>
        Friend Shared ReadOnly Property TR_LanguageChange_param1_() As String
            Get
                Return ResourceManager.GetString("TR_LanguageChange{param1}", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Large.
        '''</summary>
        Friend Shared ReadOnly Property TR_Large() As String
            Get
                Return ResourceManager.GetString("TR_Large", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Large Strain Analysis.
        '''</summary>
        Friend Shared ReadOnly Property TR_LargeStrainAnalysis() As String
            Get
                Return ResourceManager.GetString("TR_LargeStrainAnalysis", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Large Strain Consolidation.
        '''</summary>
        Friend Shared ReadOnly Property TR_LargeStrainConsolidation() As String
            Get
                Return ResourceManager.GetString("TR_LargeStrainConsolidation", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Large Volume Change.
        '''</summary>
        Friend Shared ReadOnly Property TR_largeVolumeChange() As String
            Get
                Return ResourceManager.GetString("TR_largeVolumeChange", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Last Executed.
        '''</summary>
        Friend Shared ReadOnly Property TR_LastExecuted() As String
            Get
                Return ResourceManager.GetString("TR_LastExecuted", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Lastname.
        '''</summary>
        Friend Shared ReadOnly Property TR_lastname() As String
            Get
                Return ResourceManager.GetString("TR_lastname", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Last Opened.
        '''</summary>
        Friend Shared ReadOnly Property TR_LastOpened() As String
            Get
                Return ResourceManager.GetString("TR_LastOpened", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Lateral Initial Stress Determination.
        '''</summary>
        Friend Shared ReadOnly Property TR_LateralInitialStressDetermination() As String
            Get
                Return ResourceManager.GetString("TR_LateralInitialStressDetermination", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Latin Hypercube.
        '''</summary>
        Friend Shared ReadOnly Property TR_LatinHypercube() As String
            Get
                Return ResourceManager.GetString("TR_LatinHypercube", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Layer.
        '''</summary>
        Friend Shared ReadOnly Property TR_Layer() As String
            Get
                Return ResourceManager.GetString("TR_Layer", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Layer Builder.
        '''</summary>
        Friend Shared ReadOnly Property TR_LayerBuilder() As String
            Get
                Return ResourceManager.GetString("TR_LayerBuilder", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Layer equals between two surfaces from bottom up .
        '''</summary>
        Friend Shared ReadOnly Property TR_LayerEqualsBetweenTwoSurfacesFromBottomUp() As String
            Get
                Return ResourceManager.GetString("TR_LayerEqualsBetweenTwoSurfacesFromBottomUp", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Layer limited sidewall not available.
        '''</summary>
        Friend Shared ReadOnly Property TR_LayerLimitedSidewallNotAvailable() As String
            Get
                Return ResourceManager.GetString("TR_LayerLimitedSidewallNotAvailable", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Layers.
        '''</summary>
        Friend Shared ReadOnly Property TR_Layers() As String
            Get
                Return ResourceManager.GetString("TR_Layers", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Layer Settings.
        '''</summary>
        Friend Shared ReadOnly Property TR_LayerSettings() As String
            Get
                Return ResourceManager.GetString("TR_LayerSettings", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Learning Mode.
        '''</summary>
        Friend Shared ReadOnly Property TR_LearningMode() As String
            Get
                Return ResourceManager.GetString("TR_LearningMode", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Left.
        '''</summary>
        Friend Shared ReadOnly Property TR_Left() As String
            Get
                Return ResourceManager.GetString("TR_Left", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Left Filled.
        '''</summary>
        Friend Shared ReadOnly Property TR_LeftFilled() As String
            Get
                Return ResourceManager.GetString("TR_LeftFilled", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Left Outline.
        '''</summary>
        Friend Shared ReadOnly Property TR_LeftOutline() As String
            Get
                Return ResourceManager.GetString("TR_LeftOutline", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Left Side Normal Force.
        '''</summary>
        Friend Shared ReadOnly Property TR_LeftSideNormalForce() As String
            Get
                Return ResourceManager.GetString("TR_LeftSideNormalForce", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Left to Right.
        '''</summary>
        Friend Shared ReadOnly Property TR_LeftToRight() As String
            Get
                Return ResourceManager.GetString("TR_LeftToRight", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Left (x).
        '''</summary>
        Friend Shared ReadOnly Property TR_LeftX() As String
            Get
                Return ResourceManager.GetString("TR_LeftX", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Length.
        '''</summary>
        Friend Shared ReadOnly Property TR_Length() As String
            Get
                Return ResourceManager.GetString("TR_Length", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Length Units.
        '''</summary>
        Friend Shared ReadOnly Property TR_LengthUnits() As String
            Get
                Return ResourceManager.GetString("TR_LengthUnits", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to A value for Leong Rahardjo paramateres like validity range has not been provided in database .
        '''</summary>
        Friend Shared ReadOnly Property TR_LeongRahardjoPValueHasNotBeenProvided() As String
            Get
                Return ResourceManager.GetString("TR_LeongRahardjoPValueHasNotBeenProvided", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Less than.
        '''</summary>
        Friend Shared ReadOnly Property TR_LessThan() As String
            Get
                Return ResourceManager.GetString("TR_LessThan", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Level.
        '''</summary>
        Friend Shared ReadOnly Property TR_Level() As String
            Get
                Return ResourceManager.GetString("TR_Level", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to LF Transition Width.
        '''</summary>
        Friend Shared ReadOnly Property TR_LfTransitionWidth() As String
            Get
                Return ResourceManager.GetString("TR_LfTransitionWidth", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to License is required for.
        '''</summary>
        Friend Shared ReadOnly Property TR_LicenseIsRequiredFor() As String
            Get
                Return ResourceManager.GetString("TR_LicenseIsRequiredFor", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Licence Settings (Admin).
        '''</summary>
        Friend Shared ReadOnly Property TR_LicenseSettingsAdmin() As String
            Get
                Return ResourceManager.GetString("TR_LicenseSettingsAdmin", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to License Settings (User).
        '''</summary>
        Friend Shared ReadOnly Property TR_LicenseSettingsUser() As String
            Get
                Return ResourceManager.GetString("TR_LicenseSettingsUser", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Licensing Criteria.
        '''</summary>
        Friend Shared ReadOnly Property TR_LicensingCriteria() As String
            Get
                Return ResourceManager.GetString("TR_LicensingCriteria", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Lighting.
        '''</summary>
        Friend Shared ReadOnly Property TR_Lighting() As String
            Get
                Return ResourceManager.GetString("TR_Lighting", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Limited Creaseline.
        '''</summary>
        Friend Shared ReadOnly Property TR_LimitedCreaseLine() As String
            Get
                Return ResourceManager.GetString("TR_LimitedCreaseLine", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Limited Internal Boundary.
        '''</summary>
        Friend Shared ReadOnly Property TR_LimitedInternalBoundary() As String
            Get
                Return ResourceManager.GetString("TR_LimitedInternalBoundary", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Limited Mesh Line.
        '''</summary>
        Friend Shared ReadOnly Property TR_LimitedMeshLine() As String
            Get
                Return ResourceManager.GetString("TR_LimitedMeshLine", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Limited Polyline.
        '''</summary>
        Friend Shared ReadOnly Property TR_LimitedPolyline() As String
            Get
                Return ResourceManager.GetString("TR_LimitedPolyline", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Limited Region/Cutout.
        '''</summary>
        Friend Shared ReadOnly Property TR_LimitedRegion() As String
            Get
                Return ResourceManager.GetString("TR_LimitedRegion", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Limited Surface boundary conditions are not available..
        '''</summary>
        Friend Shared ReadOnly Property TR_LimitedThesurfaceboundaryconditionsarenotavailable() As String
            Get
                Return ResourceManager.GetString("TR_LimitedThesurfaceboundaryconditionsarenotavailable", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Limited to Layers surfaces.
        '''</summary>
        Friend Shared ReadOnly Property TR_LimitedToLayersSurfaces() As String
            Get
                Return ResourceManager.GetString("TR_LimitedToLayersSurfaces", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Lim PTF.
        '''</summary>
        Friend Shared ReadOnly Property TR_LimPTF() As String
            Get
                Return ResourceManager.GetString("TR_LimPTF", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Line.
        '''</summary>
        Friend Shared ReadOnly Property TR_Line() As String
            Get
                Return ResourceManager.GetString("TR_Line", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Linear.
        '''</summary>
        Friend Shared ReadOnly Property TR_Linear() As String
            Get
                Return ResourceManager.GetString("TR_Linear", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Linear Expression.
        '''</summary>
        Friend Shared ReadOnly Property TR_LinearExpression() As String
            Get
                Return ResourceManager.GetString("TR_LinearExpression", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Linear Temperature Dependent.
        '''</summary>
        Friend Shared ReadOnly Property TR_LinearTemperatureDependent() As String
            Get
                Return ResourceManager.GetString("TR_LinearTemperatureDependent", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to line is incomplete.
        '''</summary>
        Friend Shared ReadOnly Property TR_lineisincomplete() As String
            Get
                Return ResourceManager.GetString("TR_lineisincomplete", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Line Load.
        '''</summary>
        Friend Shared ReadOnly Property TR_LineLoad() As String
            Get
                Return ResourceManager.GetString("TR_LineLoad", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Line Load 1.
        '''</summary>
        Friend Shared ReadOnly Property TR_LineLoad1() As String
            Get
                Return ResourceManager.GetString("TR_LineLoad1", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Line Load No.
        '''</summary>
        Friend Shared ReadOnly Property TR_LineLoadNo() As String
            Get
                Return ResourceManager.GetString("TR_LineLoadNo", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Line mesh spacing.
        '''</summary>
        Friend Shared ReadOnly Property TR_LineMeshSpacing() As String
            Get
                Return ResourceManager.GetString("TR_LineMeshSpacing", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Line Name.
        '''</summary>
        Friend Shared ReadOnly Property TR_LineName() As String
            Get
                Return ResourceManager.GetString("TR_LineName", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Line Segments.
        '''</summary>
        Friend Shared ReadOnly Property TR_LineSegments() As String
            Get
                Return ResourceManager.GetString("TR_LineSegments", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Line Simplification.
        '''</summary>
        Friend Shared ReadOnly Property TR_LineSimplification() As String
            Get
                Return ResourceManager.GetString("TR_LineSimplification", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Line Stroke.
        '''</summary>
        Friend Shared ReadOnly Property TR_LineStroke() As String
            Get
                Return ResourceManager.GetString("TR_LineStroke", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Line Stroke Negative.
        '''</summary>
        Friend Shared ReadOnly Property TR_LineStrokeNegative() As String
            Get
                Return ResourceManager.GetString("TR_LineStrokeNegative", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Line Stroke Positive.
        '''</summary>
        Friend Shared ReadOnly Property TR_LineStrokePositive() As String
            Get
                Return ResourceManager.GetString("TR_LineStrokePositive", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Line Stroke Positive Negative.
        '''</summary>
        Friend Shared ReadOnly Property TR_LineStrokePositiveNegative() As String
            Get
                Return ResourceManager.GetString("TR_LineStrokePositiveNegative", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Line Style.
        '''</summary>
        Friend Shared ReadOnly Property TR_LineStyle() As String
            Get
                Return ResourceManager.GetString("TR_LineStyle", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Line Weight.
        '''</summary>
        Friend Shared ReadOnly Property TR_LineWeight() As String
            Get
                Return ResourceManager.GetString("TR_LineWeight", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Linked.
        '''</summary>
        Friend Shared ReadOnly Property TR_Linked() As String
            Get
                Return ResourceManager.GetString("TR_Linked", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Link Material.
        '''</summary>
        Friend Shared ReadOnly Property TR_LinkMaterial() As String
            Get
                Return ResourceManager.GetString("TR_LinkMaterial", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Link to managed {param1} Models.
        '''</summary>
        Friend Shared ReadOnly Property TR_LinkToManaged_param1_Models() As String
            Get
                Return ResourceManager.GetString("TR_LinkToManaged{param1}Models", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Liquid Density.
        '''</summary>
        Friend Shared ReadOnly Property TR_LiquidDensity() As String
            Get
                Return ResourceManager.GetString("TR_LiquidDensity", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Liquid Relative Permeability .
        '''</summary>
        Friend Shared ReadOnly Property TR_LiquidRelativePermeability() As String
            Get
                Return ResourceManager.GetString("TR_LiquidRelativePermeability", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to List Direction.
        '''</summary>
        Friend Shared ReadOnly Property TR_ListDirection() As String
            Get
                Return ResourceManager.GetString("TR_ListDirection", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to List of %2 Surfaces from one bottom elimination.
        '''</summary>
        Friend Shared ReadOnly Property TR_ListFilteredOutSurfaces() As String
            Get
                Return ResourceManager.GetString("TR_ListFilteredOutSurfaces", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Lithology Mapping.
        '''</summary>
        Friend Shared ReadOnly Property TR_LithologyMapping() As String
            Get
                Return ResourceManager.GetString("TR_LithologyMapping", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Live.
        '''</summary>
        Friend Shared ReadOnly Property TR_Live() As String
            Get
                Return ResourceManager.GetString("TR_Live", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Load.
        '''</summary>
        Friend Shared ReadOnly Property TR_Load() As String
            Get
                Return ResourceManager.GetString("TR_Load", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Load Action.
        '''</summary>
        Friend Shared ReadOnly Property TR_LoadAction() As String
            Get
                Return ResourceManager.GetString("TR_LoadAction", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Load Data Summary.
        '''</summary>
        Friend Shared ReadOnly Property TR_LoadDataSummary() As String
            Get
                Return ResourceManager.GetString("TR_LoadDataSummary", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Load ID.
        '''</summary>
        Friend Shared ReadOnly Property TR_LoadID() As String
            Get
                Return ResourceManager.GetString("TR_LoadID", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Loading.
        '''</summary>
        Friend Shared ReadOnly Property TR_Loading() As String
            Get
                Return ResourceManager.GetString("TR_Loading", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Loading (Manual).
        '''</summary>
        Friend Shared ReadOnly Property TR_LoadingManual() As String
            Get
                Return ResourceManager.GetString("TR_LoadingManual", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Loading Network Settings Dialog.
        '''</summary>
        Friend Shared ReadOnly Property TR_LoadingNetworkSettingsDialog() As String
            Get
                Return ResourceManager.GetString("TR_LoadingNetworkSettingsDialog", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Loading PWP DAT file has failed Please check the input data .
        '''</summary>
        Friend Shared ReadOnly Property TR_LoadingPWPDATFileHasFailedPleaseCheckTheInputData() As String
            Get
                Return ResourceManager.GetString("TR_LoadingPWPDATFileHasFailedPleaseCheckTheInputData", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Loading Stress DAT file has failed Please check the input data .
        '''</summary>
        Friend Shared ReadOnly Property TR_LoadingStressDATFileHasFailedPleaseCheckTheInputData() As String
            Get
                Return ResourceManager.GetString("TR_LoadingStressDATFileHasFailedPleaseCheckTheInputData", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Loading u_w has failed in selected file .
        '''</summary>
        Friend Shared ReadOnly Property TR_Loadinguwhasfailedinselectedfile() As String
            Get
                Return ResourceManager.GetString("TR_Loadinguwhasfailedinselectedfile", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Load Magnitude.
        '''</summary>
        Friend Shared ReadOnly Property TR_LoadMagnitude() As String
            Get
                Return ResourceManager.GetString("TR_LoadMagnitude", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Load PRINOTEC LE Model.
        '''</summary>
        Friend Shared ReadOnly Property TR_LoadPLAXISLEModel() As String
            Get
                Return ResourceManager.GetString("TR_LoadPLAXISLEModel", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Load Settlement Curve.
        '''</summary>
        Friend Shared ReadOnly Property TR_LoadSettlementCurve() As String
            Get
                Return ResourceManager.GetString("TR_LoadSettlementCurve", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Load Time greater than {param1} percent BEP.
        '''</summary>
        Friend Shared ReadOnly Property TR_LoadTimeGreaterThan_param1_PercentTime() As String
            Get
                Return ResourceManager.GetString("TR_LoadTimeGreaterThan{param1}PercentTime", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Load Time not provided .
        '''</summary>
        Friend Shared ReadOnly Property TR_LoadTimeNotProvided() As String
            Get
                Return ResourceManager.GetString("TR_LoadTimeNotProvided", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Load Type.
        '''</summary>
        Friend Shared ReadOnly Property TR_LoadType() As String
            Get
                Return ResourceManager.GetString("TR_LoadType", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Local input file has been removed.
        '''</summary>
        Friend Shared ReadOnly Property TR_LocalInputFileHasBeenRemoved() As String
            Get
                Return ResourceManager.GetString("TR_LocalInputFileHasBeenRemoved", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Local TRN is missing expected {param1} results, run {param2}{param3} plus the quick check before running {param4}.
        '''</summary>
        Friend Shared ReadOnly Property TR_LocalTRNMissing_param1__param2__param3__param4_() As String
            Get
                Return ResourceManager.GetString("TR_LocalTRNMissing{param1}{param2}{param3}{param4}", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Locate FEHM Solver File.
        '''</summary>
        Friend Shared ReadOnly Property TR_LocateFehmSolverFile() As String
            Get
                Return ResourceManager.GetString("TR_LocateFehmSolverFile", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Locate Solver File.
        '''</summary>
        Friend Shared ReadOnly Property TR_LocateSolverFile() As String
            Get
                Return ResourceManager.GetString("TR_LocateSolverFile", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Location (X_Coordinate).
        '''</summary>
        Friend Shared ReadOnly Property TR_Location_XCoordinate_() As String
            Get
                Return ResourceManager.GetString("TR_Location(XCoordinate)", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Login.
        '''</summary>
        Friend Shared ReadOnly Property TR_Login() As String
            Get
                Return ResourceManager.GetString("TR_Login", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to lognormal.
        '''</summary>
        Friend Shared ReadOnly Property TR_LogNormal() As String
            Get
                Return ResourceManager.GetString("TR_LogNormal", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Logo.
        '''</summary>
        Friend Shared ReadOnly Property TR_Logo() As String
            Get
                Return ResourceManager.GetString("TR_Logo", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Longest bars.
        '''</summary>
        Friend Shared ReadOnly Property TR_Longestbars() As String
            Get
                Return ResourceManager.GetString("TR_Longestbars", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Longitudinal.
        '''</summary>
        Friend Shared ReadOnly Property TR_Longitudinal() As String
            Get
                Return ResourceManager.GetString("TR_Longitudinal", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Lower.
        '''</summary>
        Friend Shared ReadOnly Property TR_Lower() As String
            Get
                Return ResourceManager.GetString("TR_Lower", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Low Saturation Fitting Parameter.
        '''</summary>
        Friend Shared ReadOnly Property TR_LowSaturationFittingParameter() As String
            Get
                Return ResourceManager.GetString("TR_LowSaturationFittingParameter", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Low Saturation Fitting Parameter - Fracture.
        '''</summary>
        Friend Shared ReadOnly Property TR_LowSaturationFittingParameterFracture() As String
            Get
                Return ResourceManager.GetString("TR_LowSaturationFittingParameterFracture", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Low Saturation Fitting Parameter - Matrix Rock.
        '''</summary>
        Friend Shared ReadOnly Property TR_LowSaturationFittingParameterMatrixRock() As String
            Get
                Return ResourceManager.GetString("TR_LowSaturationFittingParameterMatrixRock", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Low To High.
        '''</summary>
        Friend Shared ReadOnly Property TR_LowToHigh() As String
            Get
                Return ResourceManager.GetString("TR_LowToHigh", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to LV Transition Width.
        '''</summary>
        Friend Shared ReadOnly Property TR_LvTransitionWidth() As String
            Get
                Return ResourceManager.GetString("TR_LvTransitionWidth", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Machine ID.
        '''</summary>
        Friend Shared ReadOnly Property TR_MachineID() As String
            Get
                Return ResourceManager.GetString("TR_MachineID", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Magnitude.
        '''</summary>
        Friend Shared ReadOnly Property TR_Magnitude() As String
            Get
                Return ResourceManager.GetString("TR_Magnitude", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Major Tick Mark.
        '''</summary>
        Friend Shared ReadOnly Property TR_MajorTickMark() As String
            Get
                Return ResourceManager.GetString("TR_MajorTickMark", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Make Editable.
        '''</summary>
        Friend Shared ReadOnly Property TR_MakeEditable() As String
            Get
                Return ResourceManager.GetString("TR_MakeEditable", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to make sure the body load and field stress applied .
        '''</summary>
        Friend Shared ReadOnly Property TR_makesurethebodyloadandfieldstressapplied() As String
            Get
                Return ResourceManager.GetString("TR_makesurethebodyloadandfieldstressapplied", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Manage All Projects.
        '''</summary>
        Friend Shared ReadOnly Property TR_ManageAllProjects() As String
            Get
                Return ResourceManager.GetString("TR_ManageAllProjects", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Manage Model Groups.
        '''</summary>
        Friend Shared ReadOnly Property TR_ManageModelGroups() As String
            Get
                Return ResourceManager.GetString("TR_ManageModelGroups", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Manager.
        '''</summary>
        Friend Shared ReadOnly Property TR_Manager() As String
            Get
                Return ResourceManager.GetString("TR_Manager", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Manual.
        '''</summary>
        Friend Shared ReadOnly Property TR_Manual() As String
            Get
                Return ResourceManager.GetString("TR_Manual", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Margin.
        '''</summary>
        Friend Shared ReadOnly Property TR_Margin() As String
            Get
                Return ResourceManager.GetString("TR_Margin", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Master Species.
        '''</summary>
        Friend Shared ReadOnly Property TR_MasterSpecies() As String
            Get
                Return ResourceManager.GetString("TR_MasterSpecies", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Material.
        '''</summary>
        Friend Shared ReadOnly Property TR_Material() As String
            Get
                Return ResourceManager.GetString("TR_Material", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to material anisotropy parameters converted .
        '''</summary>
        Friend Shared ReadOnly Property TR_materialanisotropyparametersconverted() As String
            Get
                Return ResourceManager.GetString("TR_materialanisotropyparametersconverted", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Material Change.
        '''</summary>
        Friend Shared ReadOnly Property TR_MaterialChange() As String
            Get
                Return ResourceManager.GetString("TR_MaterialChange", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Material Conductivity Curve.
        '''</summary>
        Friend Shared ReadOnly Property TR_MaterialConductivityCurve() As String
            Get
                Return ResourceManager.GetString("TR_MaterialConductivityCurve", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Material Name.
        '''</summary>
        Friend Shared ReadOnly Property TR_MaterialName() As String
            Get
                Return ResourceManager.GetString("TR_MaterialName", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Material Name 1.
        '''</summary>
        Friend Shared ReadOnly Property TR_MaterialName1() As String
            Get
                Return ResourceManager.GetString("TR_MaterialName1", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Material names and assignments can be retained.
        '''</summary>
        Friend Shared ReadOnly Property TR_MaterialNamesAndAssignmentsCanBeRetained() As String
            Get
                Return ResourceManager.GetString("TR_MaterialNamesAndAssignmentsCanBeRetained", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Material Parameter.
        '''</summary>
        Friend Shared ReadOnly Property TR_MaterialParameter() As String
            Get
                Return ResourceManager.GetString("TR_MaterialParameter", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Material Properties.
        '''</summary>
        Friend Shared ReadOnly Property TR_MaterialProperties() As String
            Get
                Return ResourceManager.GetString("TR_MaterialProperties", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Material Properties (Consolidation).
        '''</summary>
        Friend Shared ReadOnly Property TR_MaterialPropertiesConsolidation() As String
            Get
                Return ResourceManager.GetString("TR_MaterialPropertiesConsolidation", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Material Properties (Groundwater){1}.
        '''</summary>
        Friend Shared ReadOnly Property TR_MaterialPropertiesGroundwater() As String
            Get
                Return ResourceManager.GetString("TR_MaterialPropertiesGroundwater", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Material Properties (Saturated){1}.
        '''</summary>
        Friend Shared ReadOnly Property TR_MaterialPropertiesSaturated() As String
            Get
                Return ResourceManager.GetString("TR_MaterialPropertiesSaturated", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Material Properties (Unsaturated Consolidation).
        '''</summary>
        Friend Shared ReadOnly Property TR_MaterialPropertiesUnSatConsolidation() As String
            Get
                Return ResourceManager.GetString("TR_MaterialPropertiesUnSatConsolidation", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Material Properties (Unsaturated){1}.
        '''</summary>
        Friend Shared ReadOnly Property TR_MaterialPropertiesUnsaturated() As String
            Get
                Return ResourceManager.GetString("TR_MaterialPropertiesUnsaturated", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Material Properties (Verification).
        '''</summary>
        Friend Shared ReadOnly Property TR_MaterialPropertiesVerification() As String
            Get
                Return ResourceManager.GetString("TR_MaterialPropertiesVerification", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Material Property Verification.
        '''</summary>
        Friend Shared ReadOnly Property TR_MaterialPropertyVerification() As String
            Get
                Return ResourceManager.GetString("TR_MaterialPropertyVerification", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Materials.
        '''</summary>
        Friend Shared ReadOnly Property TR_Materials() As String
            Get
                Return ResourceManager.GetString("TR_Materials", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to {0} of {1}
        '''Material {2} added.
        '''</summary>
        Friend Shared ReadOnly Property TR_MaterialsAdded() As String
            Get
                Return ResourceManager.GetString("TR_MaterialsAdded", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Materials Manager.
        '''</summary>
        Friend Shared ReadOnly Property TR_MaterialsManager() As String
            Get
                Return ResourceManager.GetString("TR_MaterialsManager", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Material Solver Run (2D Visualization of 3D results).
        '''</summary>
        Friend Shared ReadOnly Property TR_MaterialSolverRun() As String
            Get
                Return ResourceManager.GetString("TR_MaterialSolverRun", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to materials Other Than Linear Elastic.
        '''</summary>
        Friend Shared ReadOnly Property TR_MaterialsOtherThanLinearElastic() As String
            Get
                Return ResourceManager.GetString("TR_MaterialsOtherThanLinearElastic", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Material State.
        '''</summary>
        Friend Shared ReadOnly Property TR_MaterialState() As String
            Get
                Return ResourceManager.GetString("TR_MaterialState", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Material Type.
        '''</summary>
        Friend Shared ReadOnly Property TR_MaterialType() As String
            Get
                Return ResourceManager.GetString("TR_MaterialType", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Material Volume Mesh.
        '''</summary>
        Friend Shared ReadOnly Property TR_MaterialVolumeMesh() As String
            Get
                Return ResourceManager.GetString("TR_MaterialVolumeMesh", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Material Volume Meshes.
        '''</summary>
        Friend Shared ReadOnly Property TR_MaterialVolumeMeshes() As String
            Get
                Return ResourceManager.GetString("TR_MaterialVolumeMeshes", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Material Volume Meshes require a &apos;3D Geotechnical SELECT&apos; Entitlements license..
        '''</summary>
        Friend Shared ReadOnly Property TR_MaterialVolumeMeshesrequirea3DGeotechnicalSELECTEntitlementslicense() As String
            Get
                Return ResourceManager.GetString("TR_MaterialVolumeMeshesrequirea3DGeotechnicalSELECTEntitlementslicense", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Material weight generates excess pore pressure .
        '''</summary>
        Friend Shared ReadOnly Property TR_Materialweightgeneratesexcessporepressure() As String
            Get
                Return ResourceManager.GetString("TR_Materialweightgeneratesexcessporepressure", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Matric Suction.
        '''</summary>
        Friend Shared ReadOnly Property TR_MatricSuction() As String
            Get
                Return ResourceManager.GetString("TR_MatricSuction", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Matrix Rock Material.
        '''</summary>
        Friend Shared ReadOnly Property TR_MatrixRockMaterial() As String
            Get
                Return ResourceManager.GetString("TR_MatrixRockMaterial", resourceCulture)
            End Get
        End Property
    End Class
End Namespace
