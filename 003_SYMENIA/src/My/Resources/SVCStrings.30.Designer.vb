Namespace My.Resources

    Partial Friend Class SVCStrings

        '''<summary>
        '''  Looks up a localized string similar to The stress contour ranges and settings may be invalid..
        '''</summary>
        Friend Shared ReadOnly Property TR_TheStressContourRangesAndSettingsMayBeInvalid() As String
            Get
                Return ResourceManager.GetString("TR_TheStressContourRangesAndSettingsMayBeInvalid", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to The stress input file has been modified..
        '''</summary>
        Friend Shared ReadOnly Property TR_TheStressInputFileHasBeenModified() As String
            Get
                Return ResourceManager.GetString("TR_TheStressInputFileHasBeenModified", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to The Surface and Index naming convention is reserved for internal naming of surfaces. Enter another name..
        '''</summary>
        Friend Shared ReadOnly Property TR_TheSurfaceAndIndexNamingConventionIsReservedForInternalNamingOfSurfacesEnterAnotherName() As String
            Get
                Return ResourceManager.GetString("TR_TheSurfaceAndIndexNamingConventionIsReservedForInternalNamingOfSurfacesEnterAnoth" &
                        "erName", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to The surface name is already in use, enter another name..
        '''</summary>
        Friend Shared ReadOnly Property TR_TheSurfaceNameIsAlreadyInUseEnterAnotherName() As String
            Get
                Return ResourceManager.GetString("TR_TheSurfaceNameIsAlreadyInUseEnterAnotherName", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to The txt files do not exist or are incomplete for {param1} Graphs.
        '''</summary>
        Friend Shared ReadOnly Property TR_TheTxtFilesDoNotExistOrAreIncompleteFor_param1_Graphs() As String
            Get
                Return ResourceManager.GetString("TR_TheTxtFilesDoNotExistOrAreIncompleteFor{param1}Graphs", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to The Type of the entered group does not match the current Type..
        '''</summary>
        Friend Shared ReadOnly Property TR_TheTypeOfTheEnteredGroupDoesNotMatchTheCurrentType() As String
            Get
                Return ResourceManager.GetString("TR_TheTypeOfTheEnteredGroupDoesNotMatchTheCurrentType", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to The units of the selected group do not match the units of the current variable..
        '''</summary>
        Friend Shared ReadOnly Property TR_TheUnitsOfTheSelectedGroupDoNotMatchTheUnitsOfTheCurrentVariable() As String
            Get
                Return ResourceManager.GetString("TR_TheUnitsOfTheSelectedGroupDoNotMatchTheUnitsOfTheCurrentVariable", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to The units of the selected results are not all the same. .
        '''</summary>
        Friend Shared ReadOnly Property TR_TheUnitsOfTheSelectedResultsAreNotAllTheSame() As String
            Get
                Return ResourceManager.GetString("TR_TheUnitsOfTheSelectedResultsAreNotAllTheSame", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to The variable {param1} cannot be set for RESOLVE.
        '''</summary>
        Friend Shared ReadOnly Property TR_TheVariable_param1_CannotBeSetForRESOLVE() As String
            Get
                Return ResourceManager.GetString("TR_TheVariable{param1}CannotBeSetForRESOLVE", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to The variable {param1} cannot be set for RESOLVE unless {param2} is included.
        '''</summary>
        Friend Shared ReadOnly Property TR_TheVariable_param1_CannotBeSetForRESOLVEUnless_param2_IsIncluded() As String
            Get
                Return ResourceManager.GetString("TR_TheVariable{param1}CannotBeSetForRESOLVEUnless{param2}IsIncluded", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to The variable {param1} is not found in the {param2} file.
        '''</summary>
        Friend Shared ReadOnly Property TR_TheVariable_param1_IsNotFoundInThe_param2_File() As String
            Get
                Return ResourceManager.GetString("TR_TheVariable{param1}IsNotFoundInThe{param2}File", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to The variable {param1} is not valid for a multisegment flux section history. {param2} is not valid..
        '''</summary>
        Friend Shared ReadOnly Property TR_TheVariable_param1_IsNotValidForAMultisegmentFluxSectionHistory_param2_IsNotValid() As String
            Get
                Return ResourceManager.GetString("TR_TheVariable{param1}IsNotValidForAMultisegmentFluxSectionHistory{param2}IsNotValid", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to The variable(s) {param1} were not removed as they are required for displaying the deformed mesh..
        '''</summary>
        Friend Shared ReadOnly Property TR_TheVariable_s__param1_WereNotRemovedAsTheyAreRequiredForDisplayingTheDeformedMesh() As String
            Get
                Return ResourceManager.GetString("TR_TheVariable(s){param1}WereNotRemovedAsTheyAreRequiredForDisplayingTheDeformedMesh", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to The variable HP is required in the AcuMesh DAT file..
        '''</summary>
        Friend Shared ReadOnly Property TR_TheVariableHPisRequiredintheAcuMeshDATFile() As String
            Get
                Return ResourceManager.GetString("TR_TheVariableHPisRequiredintheAcuMeshDATFile", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to The variable UE is required in the AcuMesh DAT file..
        '''</summary>
        Friend Shared ReadOnly Property TR_TheVariableUEisRequiredintheAcuMeshDATFile() As String
            Get
                Return ResourceManager.GetString("TR_TheVariableUEisRequiredintheAcuMeshDATFile", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to The volume fraction must be ≥ 0 and ≤ 1..
        '''</summary>
        Friend Shared ReadOnly Property TR_TheVolumeFractionMustBeGTE0AndLTE1() As String
            Get
                Return ResourceManager.GetString("TR_TheVolumeFractionMustBeGTE0AndLTE1", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to The water surface option has been selected but a water table or piezometric surface has not been defined..
        '''</summary>
        Friend Shared ReadOnly Property TR_TheWaterSurfaceOptionHasBeenSelectedButAWaterTableOrPiezometricSurfaceHasNotBeenDefined() As String
            Get
                Return ResourceManager.GetString("TR_TheWaterSurfaceOptionHasBeenSelectedButAWaterTableOrPiezometricSurfaceHasNotBeenD" &
                        "efined", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to The water surfaces option has been selected but a water table or piezometric surface has not been applied to any regions..
        '''</summary>
        Friend Shared ReadOnly Property TR_TheWaterSurfacesOptionHasBeenSelectedButAWaterTableOrPiezometricSurfaceHasNotBeenAppliedToAnyRegions() As String
            Get
                Return ResourceManager.GetString("TR_TheWaterSurfacesOptionHasBeenSelectedButAWaterTableOrPiezometricSurfaceHasNotBeenA" &
                        "pplied" &
                        "ToAnyRegions", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to The water surfaces option is required when rapid drawdown analysis is performed. This option has automatically been set..
        '''</summary>
        Friend Shared ReadOnly Property TR_TheWaterSurfacesOptionIsRequiredWhenRapidDrawdownAnalysisIsPerformedThisOptionHasAutomaticallyBeenSet() As String
            Get
                Return ResourceManager.GetString("TR_TheWaterSurfacesOptionIsRequiredWhenRapidDrawdownAnalysisIsPerformedThisOptionHasAu" &
                        "tomaticallyBeenSet", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to The x value must be between [{param1}, {param2}].
        '''</summary>
        Friend Shared ReadOnly Property TR_TheXValueMustBeBetween__param1__param2__() As String
            Get
                Return ResourceManager.GetString("TR_TheXValueMustBeBetween[{param1}{param2}]", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to The y value must be between [{param1}, {param2}].
        '''</summary>
        Friend Shared ReadOnly Property TR_TheYValueMustBeBetween__param1__param2__() As String
            Get
                Return ResourceManager.GetString("TR_TheYValueMustBeBetween[{param1}{param2}]", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Thickness.
        '''</summary>
        Friend Shared ReadOnly Property TR_Thickness() As String
            Get
                Return ResourceManager.GetString("TR_Thickness", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to This {param1} is used in reaction {param2}. Remove the {param1} from the reaction before proceeding..
        '''</summary>
        Friend Shared ReadOnly Property TR_This_param1_IsUsedInReaction_param2_RemoveThe_param1_FromTheReactionBeforeProceeding() As String
            Get
                Return ResourceManager.GetString("TR_This{param1}IsUsedInReaction{param2}RemoveThe{param1}FromTheReactionBeforeProceedin" &
                        "g", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to This Boundary has been assigned a Boundary Condition and cannot be deleted. Use the .
        '''</summary>
        Friend Shared ReadOnly Property TR_ThisBoundaryhasbeenassignedaBoundaryConditionandcannotbedeletedUsethe() As String
            Get
                Return ResourceManager.GetString("TR_ThisBoundaryhasbeenassignedaBoundaryConditionandcannotbedeletedUsethe", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to This DXF contains meshes, which will be ignored, as this is not a 3D model..
        '''</summary>
        Friend Shared ReadOnly Property TR_ThisDXFcontainsmesheswhichwillbeignoredasthisisnota3Dmodel() As String
            Get
                Return ResourceManager.GetString("TR_ThisDXFcontainsmesheswhichwillbeignoredasthisisnota3Dmodel", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to This DXF contains only meshes..
        '''</summary>
        Friend Shared ReadOnly Property TR_ThisDXFcontainsonlymeshes() As String
            Get
                Return ResourceManager.GetString("TR_ThisDXFcontainsonlymeshes", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to This DXF has both mesh and non-mesh data..
        '''</summary>
        Friend Shared ReadOnly Property TR_ThisDXFhasbothmeshandnonmeshdata() As String
            Get
                Return ResourceManager.GetString("TR_ThisDXFhasbothmeshandnonmeshdata", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to This geometry results in a region that is too large in the {Param1}-Direction. Please check your values!.
        '''</summary>
        Friend Shared ReadOnly Property TR_ThisGeometryResultsInARegionThatIsTooLargeInThe_Param1__DirectionPleaseCheckYourValues() As String
            Get
                Return ResourceManager.GetString("TR_ThisGeometryResultsInARegionThatIsTooLargeInThe{Param1}-DirectionPleaseCheckYourVa" &
                        "lues", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to This is the current module and cannot be removed..
        '''</summary>
        Friend Shared ReadOnly Property TR_Thisisthecurrentmoduleandcannotberemoved() As String
            Get
                Return ResourceManager.GetString("TR_Thisisthecurrentmoduleandcannotberemoved", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to This model cannot be run without a license..
        '''</summary>
        Friend Shared ReadOnly Property TR_ThisModelCannotBeRunWithoutALicense() As String
            Get
                Return ResourceManager.GetString("TR_ThisModelCannotBeRunWithoutALicense", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to This model contains a setting that is not available in the current version..
        '''</summary>
        Friend Shared ReadOnly Property TR_ThisModelContainsASettingThatIsNotAvailableInTheCurrentVersion() As String
            Get
                Return ResourceManager.GetString("TR_ThisModelContainsASettingThatIsNotAvailableInTheCurrentVersion", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to This model is currently open..
        '''</summary>
        Friend Shared ReadOnly Property TR_ThisModelIsCurrentlyOpen() As String
            Get
                Return ResourceManager.GetString("TR_ThisModelIsCurrentlyOpen", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to This model is not in a project..
        '''</summary>
        Friend Shared ReadOnly Property TR_ThisModelIsNotInAProject() As String
            Get
                Return ResourceManager.GetString("TR_ThisModelIsNotInAProject", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to This model may not produce the same results or behave in the same manner with &quot;LITE&quot; licensing of the solver due to mesh generation restrictions..
        '''</summary>
        Friend Shared ReadOnly Property TR_ThisModelMayNotProduceTheSameResultsOrBehaveInTheSameMannerWithLITELicensingOfTheSolverDueToMeshGenerationRestrictions() As String
            Get
                Return ResourceManager.GetString("TR_ThisModelMayNotProduceTheSameResultsOrBehaveInTheSameMannerWithLITELicensingOfTheS" &
                        "olverDue" &
                        "ToMeshGenerationRestrictions", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to This name is currently used by a region. Please provide a unique name..
        '''</summary>
        Friend Shared ReadOnly Property TR_ThisNameIsCurrentlyUsedByARegionPleaseProvideAUniqueName() As String
            Get
                Return ResourceManager.GetString("TR_ThisNameIsCurrentlyUsedByARegionPleaseProvideAUniqueName", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to This name is current used by another boundary. Please provide a unique name..
        '''</summary>
        Friend Shared ReadOnly Property TR_ThisNameIsCurrentUsedByAnotherBoundaryPleaseProvideAUniqueName() As String
            Get
                Return ResourceManager.GetString("TR_ThisNameIsCurrentUsedByAnotherBoundaryPleaseProvideAUniqueName", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to This parameter will be set to the entered value for ALL results in the group. Continue?.
        '''</summary>
        Friend Shared ReadOnly Property TR_ThisParameterWillBeSetToTheEnteredValueForAllResultsInTheGroupContinue() As String
            Get
                Return ResourceManager.GetString("TR_ThisParameterWillBeSetToTheEnteredValueForAllResultsInTheGroupContinue", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to This Region contains more than 250 points. A large number of Region points can .
        '''</summary>
        Friend Shared ReadOnly Property TR_ThisRegioncontainsmorethan250pointsAlargenumberofRegionpointscan() As String
            Get
                Return ResourceManager.GetString("TR_ThisRegioncontainsmorethan250pointsAlargenumberofRegionpointscan", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to This setting is accessed through the Mesh Settings Menu..
        '''</summary>
        Friend Shared ReadOnly Property TR_ThisSettingIsAccessedThroughTheMeshSettingsMenu() As String
            Get
                Return ResourceManager.GetString("TR_ThisSettingIsAccessedThroughTheMeshSettingsMenu", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to This type of reaction requires {param1} components. Use the Component Manager To define components.
        '''</summary>
        Friend Shared ReadOnly Property TR_ThisTypeOfReactionRequires_param1_ComponentsUseTheComponentManagerToDefineComponents() As String
            Get
                Return ResourceManager.GetString("TR_ThisTypeOfReactionRequires{param1}ComponentsUseTheComponentManagerToDefineComponent" &
                        "s", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to This type of reaction requires a minimum of 2 components. Use the Component Manager to create new components..
        '''</summary>
        Friend Shared ReadOnly Property TR_ThisTypeOfReactionRequiresAMinimumOf2ComponentsUseTheComponentManagerToCreateNewComponents() As String
            Get
                Return ResourceManager.GetString("TR_ThisTypeOfReactionRequiresAMinimumOf2ComponentsUseTheComponentManagerToCreateNewCom" &
                        "ponents", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to This variable is not available for an SSR analysis..
        '''</summary>
        Friend Shared ReadOnly Property TR_ThisVariableIsNotAvailableForAnSSRAnalysis() As String
            Get
                Return ResourceManager.GetString("TR_ThisVariableIsNotAvailableForAnSSRAnalysis", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to This will delete all current {param1} data and replace it with standard defaults. Continue?.
        '''</summary>
        Friend Shared ReadOnly Property TR_ThisWilDeleteAllCurrent_param1_DataAndReplaceItWithStandardDefaultsContinue() As String
            Get
                Return ResourceManager.GetString("TR_ThisWilDeleteAllCurrent{param1}DataAndReplaceItWithStandardDefaultsContinue", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to This will copy all boundary conditions to the feature on the selected.
        '''</summary>
        Friend Shared ReadOnly Property TR_Thiswillcopyallboundaryconditionstothefeatureontheselected() As String
            Get
                Return ResourceManager.GetString("TR_Thiswillcopyallboundaryconditionstothefeatureontheselected", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to This will copy all boundary conditions to the region on the selected.
        '''</summary>
        Friend Shared ReadOnly Property TR_Thiswillcopyallboundaryconditionstotheregionontheselected() As String
            Get
                Return ResourceManager.GetString("TR_Thiswillcopyallboundaryconditionstotheregionontheselected", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Three Point.
        '''</summary>
        Friend Shared ReadOnly Property TR_ThreePoint() As String
            Get
                Return ResourceManager.GetString("TR_ThreePoint", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Three Points.
        '''</summary>
        Friend Shared ReadOnly Property TR_ThreePoints() As String
            Get
                Return ResourceManager.GetString("TR_ThreePoints", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Thumbnail Flag Setting.
        '''</summary>
        Friend Shared ReadOnly Property TR_ThumbnailFlagSetting() As String
            Get
                Return ResourceManager.GetString("TR_ThumbnailFlagSetting", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Thumbnails Update.
        '''</summary>
        Friend Shared ReadOnly Property TR_ThumbnailsUpdate() As String
            Get
                Return ResourceManager.GetString("TR_ThumbnailsUpdate", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Ticks.
        '''</summary>
        Friend Shared ReadOnly Property TR_Ticks() As String
            Get
                Return ResourceManager.GetString("TR_Ticks", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Time.
        '''</summary>
        Friend Shared ReadOnly Property TR_Time() As String
            Get
                Return ResourceManager.GetString("TR_Time", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Time/Stage.
        '''</summary>
        Friend Shared ReadOnly Property TR_Time_Stage() As String
            Get
                Return ResourceManager.GetString("TR_Time_Stage", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Time_AcuMesh1D.
        '''</summary>
        Friend Shared ReadOnly Property TR_TimeAcumesh1D() As String
            Get
                Return ResourceManager.GetString("TR_TimeAcumesh1D", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Time Convergence Criterion.
        '''</summary>
        Friend Shared ReadOnly Property TR_TimeConvergenceCriterion() As String
            Get
                Return ResourceManager.GetString("TR_TimeConvergenceCriterion", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Time Function.
        '''</summary>
        Friend Shared ReadOnly Property TR_TimeFunction() As String
            Get
                Return ResourceManager.GetString("TR_TimeFunction", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Time Increment.
        '''</summary>
        Friend Shared ReadOnly Property TR_TimeIncrement() As String
            Get
                Return ResourceManager.GetString("TR_TimeIncrement", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Time must be non-negative.
        '''</summary>
        Friend Shared ReadOnly Property TR_TimeMustBeNonNegative() As String
            Get
                Return ResourceManager.GetString("TR_TimeMustBeNonNegative", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Timeout Length.
        '''</summary>
        Friend Shared ReadOnly Property TR_TimeoutLength() As String
            Get
                Return ResourceManager.GetString("TR_TimeoutLength", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Time period less than 1000 days will result in and error. Do you want to set it to 1000?.
        '''</summary>
        Friend Shared ReadOnly Property TR_TimePeriodWarningMessage() As String
            Get
                Return ResourceManager.GetString("TR_TimePeriodWarningMessage", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Times.
        '''</summary>
        Friend Shared ReadOnly Property TR_Times() As String
            Get
                Return ResourceManager.GetString("TR_Times", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Time Series.
        '''</summary>
        Friend Shared ReadOnly Property TR_TimeSeries() As String
            Get
                Return ResourceManager.GetString("TR_TimeSeries", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Time settings may cause HISTORY_LIMIT Exceeded. History graph data is compressed..
        '''</summary>
        Friend Shared ReadOnly Property TR_TimeSettingsMayCauseHISTORY_LIMITExceededHistoryGraphDataCompressed() As String
            Get
                Return ResourceManager.GetString("TR_TimeSettingsMayCauseHISTORY_LIMITExceededHistoryGraphDataCompressed", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to The time series is not consistent with the $TIME-STAGE and $TOTAL_STAGES directives. Use Time/Stage 3D History for staged analyses and
        '''reset the $TIME-STAGE and $TOTAL_STAGES directives to ensure proper 
        '''multiple staged transient analysis..
        '''</summary>
        Friend Shared ReadOnly Property TR_TimeStageWarning() As String
            Get
                Return ResourceManager.GetString("TR_TimeStageWarning", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Time Step Change.
        '''</summary>
        Friend Shared ReadOnly Property TR_TimeStepChange() As String
            Get
                Return ResourceManager.GetString("TR_TimeStepChange", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Time Step Multiplier.
        '''</summary>
        Friend Shared ReadOnly Property TR_TimeStepMultiplier() As String
            Get
                Return ResourceManager.GetString("TR_TimeStepMultiplier", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Time Steps.
        '''</summary>
        Friend Shared ReadOnly Property TR_TimeSteps() As String
            Get
                Return ResourceManager.GetString("TR_TimeSteps", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to time steps selected.
        '''</summary>
        Friend Shared ReadOnly Property TR_timestepsselected() As String
            Get
                Return ResourceManager.GetString("TR_timestepsselected", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Time Units.
        '''</summary>
        Friend Shared ReadOnly Property TR_TimeUnits() As String
            Get
                Return ResourceManager.GetString("TR_TimeUnits", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Time Update.
        '''</summary>
        Friend Shared ReadOnly Property TR_TimeUpdate() As String
            Get
                Return ResourceManager.GetString("TR_TimeUpdate", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Title.
        '''</summary>
        Friend Shared ReadOnly Property TR_Title() As String
            Get
                Return ResourceManager.GetString("TR_Title", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Titles.
        '''</summary>
        Friend Shared ReadOnly Property TR_Titles() As String
            Get
                Return ResourceManager.GetString("TR_Titles", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Title Text.
        '''</summary>
        Friend Shared ReadOnly Property TR_TitleTextBox() As String
            Get
                Return ResourceManager.GetString("TR_TitleTextBox", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to To.
        '''</summary>
        Friend Shared ReadOnly Property TR_To() As String
            Get
                Return ResourceManager.GetString("TR_To", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Toggle Selection.
        '''</summary>
        Friend Shared ReadOnly Property TR_ToggleSelection() As String
            Get
                Return ResourceManager.GetString("TR_ToggleSelection", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to To keep the existing files &amp; create a new model, using Save As..
        '''</summary>
        Friend Shared ReadOnly Property TR_ToKeepTheExistingFilesCreateANewModelUsingSaveAs() As String
            Get
                Return ResourceManager.GetString("TR_ToKeepTheExistingFilesCreateANewModelUsingSaveAs", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Tolerance.
        '''</summary>
        Friend Shared ReadOnly Property TR_Tolerance() As String
            Get
                Return ResourceManager.GetString("TR_Tolerance", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Tolerance of Full Saturation.
        '''</summary>
        Friend Shared ReadOnly Property TR_ToleranceForFullSaturation() As String
            Get
                Return ResourceManager.GetString("TR_ToleranceForFullSaturation", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Tolerance for Newton Cycle.
        '''</summary>
        Friend Shared ReadOnly Property TR_ToleranceForNewtonCycle() As String
            Get
                Return ResourceManager.GetString("TR_ToleranceForNewtonCycle", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Tolerance of Coordinate.
        '''</summary>
        Friend Shared ReadOnly Property TR_ToleranceofCoordinate() As String
            Get
                Return ResourceManager.GetString("TR_ToleranceofCoordinate", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Tolerance (%).
        '''</summary>
        Friend Shared ReadOnly Property TR_TolerancePercent() As String
            Get
                Return ResourceManager.GetString("TR_TolerancePercent", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Toolbar Size.
        '''</summary>
        Friend Shared ReadOnly Property TR_ToolbarSize() As String
            Get
                Return ResourceManager.GetString("TR_ToolbarSize", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Tools.
        '''</summary>
        Friend Shared ReadOnly Property TR_Tools() As String
            Get
                Return ResourceManager.GetString("TR_Tools", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Too many copies of CSV Control are open. Unable to update CSV Control..
        '''</summary>
        Friend Shared ReadOnly Property TR_TooManyCopiesofCSVOpen() As String
            Get
                Return ResourceManager.GetString("TR_TooManyCopiesofCSVOpen", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Too many intervals for a color range or number of color lines..
        '''</summary>
        Friend Shared ReadOnly Property TR_TooManyIntervals() As String
            Get
                Return ResourceManager.GetString("TR_TooManyIntervals", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Top.
        '''</summary>
        Friend Shared ReadOnly Property TR_Top() As String
            Get
                Return ResourceManager.GetString("TR_Top", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to TopCoord_AcuMesh1D.
        '''</summary>
        Friend Shared ReadOnly Property TR_TopCoordinateReferenceAcumesh1D() As String
            Get
                Return ResourceManager.GetString("TR_TopCoordinateReferenceAcumesh1D", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Top Elevation.
        '''</summary>
        Friend Shared ReadOnly Property TR_TopElevation() As String
            Get
                Return ResourceManager.GetString("TR_TopElevation", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Top Left.
        '''</summary>
        Friend Shared ReadOnly Property TR_TopLeft() As String
            Get
                Return ResourceManager.GetString("TR_TopLeft", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Top Node Interpretation.
        '''</summary>
        Friend Shared ReadOnly Property TR_TopNodeInterpretation() As String
            Get
                Return ResourceManager.GetString("TR_TopNodeInterpretation", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Top Right.
        '''</summary>
        Friend Shared ReadOnly Property TR_TopRight() As String
            Get
                Return ResourceManager.GetString("TR_TopRight", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Tornado Type.
        '''</summary>
        Friend Shared ReadOnly Property TR_TornadoType() As String
            Get
                Return ResourceManager.GetString("TR_TornadoType", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Torres Estimation.
        '''</summary>
        Friend Shared ReadOnly Property TR_TorresEstimation() As String
            Get
                Return ResourceManager.GetString("TR_TorresEstimation", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Total.
        '''</summary>
        Friend Shared ReadOnly Property TR_Total() As String
            Get
                Return ResourceManager.GetString("TR_Total", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Total Density.
        '''</summary>
        Friend Shared ReadOnly Property TR_TotalDensitypt() As String
            Get
                Return ResourceManager.GetString("TR_TotalDensitypt", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Total Duration.
        '''</summary>
        Friend Shared ReadOnly Property TR_TotalDuration() As String
            Get
                Return ResourceManager.GetString("TR_TotalDuration", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Total Elements.
        '''</summary>
        Friend Shared ReadOnly Property TR_TotalElements() As String
            Get
                Return ResourceManager.GetString("TR_TotalElements", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Total Head.
        '''</summary>
        Friend Shared ReadOnly Property TR_TotalHead() As String
            Get
                Return ResourceManager.GetString("TR_TotalHead", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Total Levels.
        '''</summary>
        Friend Shared ReadOnly Property TR_TotalLevels() As String
            Get
                Return ResourceManager.GetString("TR_TotalLevels", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Total massofsample(M).
        '''</summary>
        Friend Shared ReadOnly Property TR_TotalmassofsampleM() As String
            Get
                Return ResourceManager.GetString("TR_TotalmassofsampleM", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Total models.
        '''</summary>
        Friend Shared ReadOnly Property TR_totalmodels() As String
            Get
                Return ResourceManager.GetString("TR_totalmodels", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Total Nodes.
        '''</summary>
        Friend Shared ReadOnly Property TR_TotalNodes() As String
            Get
                Return ResourceManager.GetString("TR_TotalNodes", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Total nodes is too large. Some nodes may get merged together..
        '''</summary>
        Friend Shared ReadOnly Property TR_TotalNodesistoolargeSomenodesmaygetmergedtogether() As String
            Get
                Return ResourceManager.GetString("TR_TotalNodesistoolargeSomenodesmaygetmergedtogether", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Total nodes must be greater than 1.
        '''</summary>
        Friend Shared ReadOnly Property TR_Totalnodesmustbegreaterthan1() As String
            Get
                Return ResourceManager.GetString("TR_Totalnodesmustbegreaterthan1", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Total Points.
        '''</summary>
        Friend Shared ReadOnly Property TR_TotalPoints() As String
            Get
                Return ResourceManager.GetString("TR_TotalPoints", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Total Run Time.
        '''</summary>
        Friend Shared ReadOnly Property TR_TotalRunTime() As String
            Get
                Return ResourceManager.GetString("TR_TotalRunTime", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Total Snow Precipitation.
        '''</summary>
        Friend Shared ReadOnly Property TR_TotalSnowPrecipitation() As String
            Get
                Return ResourceManager.GetString("TR_TotalSnowPrecipitation", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Total Stages.
        '''</summary>
        Friend Shared ReadOnly Property TR_TotalStages() As String
            Get
                Return ResourceManager.GetString("TR_TotalStages", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to total stages selected.
        '''</summary>
        Friend Shared ReadOnly Property TR_TotalStagesselected() As String
            Get
                Return ResourceManager.GetString("TR_TotalStagesselected", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Total Strength Parameters.
        '''</summary>
        Friend Shared ReadOnly Property TR_TotalStrengthParameters() As String
            Get
                Return ResourceManager.GetString("TR_TotalStrengthParameters", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Total Stress.
        '''</summary>
        Friend Shared ReadOnly Property TR_TotalStress() As String
            Get
                Return ResourceManager.GetString("TR_TotalStress", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Total stress and effective stress variables found. Select which variables to use (in analysis)?.
        '''</summary>
        Friend Shared ReadOnly Property TR_TotalStressAndEffectiveStressVariablesFoundSelectWhichVariablesToUseInAnalysis() As String
            Get
                Return ResourceManager.GetString("TR_TotalStressAndEffectiveStressVariablesFoundSelectWhichVariablesToUseInAnalysis", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Total stress, effective stress, and porewater pressure variables found. Select which variables to use (in analysis)?.
        '''</summary>
        Friend Shared ReadOnly Property TR_TotalStressEffectiveStressAndPorewaterPressureVariablesFoundSelectWhichVariablesToUseInAnalysis() As String
            Get
                Return ResourceManager.GetString("TR_TotalStressEffectiveStressAndPorewaterPressureVariablesFoundSelectWhichVariablesToU" &
                        "seInAnalysis", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Total stresses are new for SVSOLVER..
        '''</summary>
        Friend Shared ReadOnly Property TR_TotalStressesNote() As String
            Get
                Return ResourceManager.GetString("TR_TotalStressesNote", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Total stress variables were not found. Use effective stress variables (s&apos;) in this case?.
        '''</summary>
        Friend Shared ReadOnly Property TR_TotalStressVariablesWereNotFoundUseEffectiveStressVariables() As String
            Get
                Return ResourceManager.GetString("TR_TotalStressVariablesWereNotFoundUseEffectiveStressVariables", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Total Unit Weight.
        '''</summary>
        Friend Shared ReadOnly Property TR_TotalUnitWeight() As String
            Get
                Return ResourceManager.GetString("TR_TotalUnitWeight", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Total Weight.
        '''</summary>
        Friend Shared ReadOnly Property TR_TotalWeight() As String
            Get
                Return ResourceManager.GetString("TR_TotalWeight", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to To Time 0 in the model.
        '''</summary>
        Friend Shared ReadOnly Property TR_ToTime0InTheModel() As String
            Get
                Return ResourceManager.GetString("TR_ToTime0InTheModel", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Towards Negative X.
        '''</summary>
        Friend Shared ReadOnly Property TR_TowardsNegativeX() As String
            Get
                Return ResourceManager.GetString("TR_TowardsNegativeX", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Towards Positive X.
        '''</summary>
        Friend Shared ReadOnly Property TR_TowardsPositiveX() As String
            Get
                Return ResourceManager.GetString("TR_TowardsPositiveX", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Maximum Slips.
        '''</summary>
        Friend Shared ReadOnly Property TR_TR_LABEL_Maximum_Slips() As String
            Get
                Return ResourceManager.GetString("TR_TR_LABEL_Maximum_Slips", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Training Videos.
        '''</summary>
        Friend Shared ReadOnly Property TR_TrainingVideos() As String
            Get
                Return ResourceManager.GetString("TR_TrainingVideos", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Tran &amp; Montieth (2013).
        '''</summary>
        Friend Shared ReadOnly Property TR_TranMontieth2013() As String
            Get
                Return ResourceManager.GetString("TR_TranMontieth2013", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Transfer File Properties.
        '''</summary>
        Friend Shared ReadOnly Property TR_TransferFileProperties() As String
            Get
                Return ResourceManager.GetString("TR_TransferFileProperties", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Transfer File (.TRN).
        '''</summary>
        Friend Shared ReadOnly Property TR_TransferFileTRN() As String
            Get
                Return ResourceManager.GetString("TR_TransferFileTRN", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Transfer File (.TRN) Absolute Path.
        '''</summary>
        Friend Shared ReadOnly Property TR_TransferFileTRNAbsolutePath() As String
            Get
                Return ResourceManager.GetString("TR_TransferFileTRNAbsolutePath", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Transfer Manager.
        '''</summary>
        Friend Shared ReadOnly Property TR_TransferManager() As String
            Get
                Return ResourceManager.GetString("TR_TransferManager", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Transfer Options.
        '''</summary>
        Friend Shared ReadOnly Property TR_TransferOptions() As String
            Get
                Return ResourceManager.GetString("TR_TransferOptions", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Transfer Settings.
        '''</summary>
        Friend Shared ReadOnly Property TR_TransferSettings() As String
            Get
                Return ResourceManager.GetString("TR_TransferSettings", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Transient Analysis.
        '''</summary>
        Friend Shared ReadOnly Property TR_TransientAnalysis() As String
            Get
                Return ResourceManager.GetString("TR_TransientAnalysis", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Transient Models.
        '''</summary>
        Friend Shared ReadOnly Property TR_TransientModels() As String
            Get
                Return ResourceManager.GetString("TR_TransientModels", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Transition Void Ratio.
        '''</summary>
        Friend Shared ReadOnly Property TR_TransitionVoidRatio() As String
            Get
                Return ResourceManager.GetString("TR_TransitionVoidRatio", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Transition Width.
        '''</summary>
        Friend Shared ReadOnly Property TR_TransitionWidth() As String
            Get
                Return ResourceManager.GetString("TR_TransitionWidth", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Transition Width (w).
        '''</summary>
        Friend Shared ReadOnly Property TR_TransitionWidthW() As String
            Get
                Return ResourceManager.GetString("TR_TransitionWidthW", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Translate.
        '''</summary>
        Friend Shared ReadOnly Property TR_translate() As String
            Get
                Return ResourceManager.GetString("TR_translate", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Translate Geometry Points.
        '''</summary>
        Friend Shared ReadOnly Property TR_TranslateGeometryPoints() As String
            Get
                Return ResourceManager.GetString("TR_TranslateGeometryPoints", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Translate Point.
        '''</summary>
        Friend Shared ReadOnly Property TR_TranslatePoint() As String
            Get
                Return ResourceManager.GetString("TR_TranslatePoint", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Translate Points.
        '''</summary>
        Friend Shared ReadOnly Property TR_TranslatePoints() As String
            Get
                Return ResourceManager.GetString("TR_TranslatePoints", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Translate Region Points.
        '''</summary>
        Friend Shared ReadOnly Property TR_TranslateRegionPoints() As String
            Get
                Return ResourceManager.GetString("TR_TranslateRegionPoints", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Translates the block model around the center of the model..
        '''</summary>
        Friend Shared ReadOnly Property TR_TranslatesTheBlockModelAroundTheCenterOfTheModel() As String
            Get
                Return ResourceManager.GetString("TR_TranslatesTheBlockModelAroundTheCenterOfTheModel", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Translates the block model relative to a user selected point..
        '''</summary>
        Friend Shared ReadOnly Property TR_TranslatesTheBlockModelRelativeToAUserSelectedPoint() As String
            Get
                Return ResourceManager.GetString("TR_TranslatesTheBlockModelRelativeToAUserSelectedPoint", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Translate Surface.
        '''</summary>
        Friend Shared ReadOnly Property TR_TranslateSurface() As String
            Get
                Return ResourceManager.GetString("TR_TranslateSurface", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Translate X.
        '''</summary>
        Friend Shared ReadOnly Property TR_translatex() As String
            Get
                Return ResourceManager.GetString("TR_translatex", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Translate Y.
        '''</summary>
        Friend Shared ReadOnly Property TR_translatey() As String
            Get
                Return ResourceManager.GetString("TR_translatey", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Translate Z.
        '''</summary>
        Friend Shared ReadOnly Property TR_translatez() As String
            Get
                Return ResourceManager.GetString("TR_translatez", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Translation.
        '''</summary>
        Friend Shared ReadOnly Property TR_Translation() As String
            Get
                Return ResourceManager.GetString("TR_Translation", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Translucency.
        '''</summary>
        Friend Shared ReadOnly Property TR_Translucency() As String
            Get
                Return ResourceManager.GetString("TR_Translucency", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Translucency Value.
        '''</summary>
        Friend Shared ReadOnly Property TR_TranslucencyValue() As String
            Get
                Return ResourceManager.GetString("TR_TranslucencyValue", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Transparent.
        '''</summary>
        Friend Shared ReadOnly Property TR_Transparent() As String
            Get
                Return ResourceManager.GetString("TR_Transparent", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Transpiration.
        '''</summary>
        Friend Shared ReadOnly Property TR_Transpiration() As String
            Get
                Return ResourceManager.GetString("TR_Transpiration", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Transpiration is not available unless evaporation is included..
        '''</summary>
        Friend Shared ReadOnly Property TR_TranspirationIsNotAvailableUnlessEvaporationIsIncluded() As String
            Get
                Return ResourceManager.GetString("TR_TranspirationIsNotAvailableUnlessEvaporationIsIncluded", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Transpiration with Scaling is not allowed. You must choose one or the other..
        '''</summary>
        Friend Shared ReadOnly Property TR_TranspirationWithScalingNotAllowed() As String
            Get
                Return ResourceManager.GetString("TR_TranspirationWithScalingNotAllowed", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Transverse.
        '''</summary>
        Friend Shared ReadOnly Property TR_Transverse() As String
            Get
                Return ResourceManager.GetString("TR_Transverse", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Trapezoid.
        '''</summary>
        Friend Shared ReadOnly Property TR_Trapezoid() As String
            Get
                Return ResourceManager.GetString("TR_Trapezoid", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Tree.
        '''</summary>
        Friend Shared ReadOnly Property TR_Tree() As String
            Get
                Return ResourceManager.GetString("TR_Tree", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Trial.
        '''</summary>
        Friend Shared ReadOnly Property TR_Trial() As String
            Get
                Return ResourceManager.GetString("TR_Trial", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Triangle Shape Constraint.
        '''</summary>
        Friend Shared ReadOnly Property TR_TriangleShapeConstraint() As String
            Get
                Return ResourceManager.GetString("TR_TriangleShapeConstraint", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Triangle Shape Optimization.
        '''</summary>
        Friend Shared ReadOnly Property TR_TriangleShapeOptimization() As String
            Get
                Return ResourceManager.GetString("TR_TriangleShapeOptimization", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Triangular.
        '''</summary>
        Friend Shared ReadOnly Property TR_Triangular() As String
            Get
                Return ResourceManager.GetString("TR_Triangular", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Triaxial Compression.
        '''</summary>
        Friend Shared ReadOnly Property TR_TriaxialCompression() As String
            Get
                Return ResourceManager.GetString("TR_TriaxialCompression", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Triaxial Data.
        '''</summary>
        Friend Shared ReadOnly Property TR_TriaxialData() As String
            Get
                Return ResourceManager.GetString("TR_TriaxialData", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Tributary Area.
        '''</summary>
        Friend Shared ReadOnly Property TR_TributaryArea() As String
            Get
                Return ResourceManager.GetString("TR_TributaryArea", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Try to improve element quality.
        '''</summary>
        Friend Shared ReadOnly Property TR_TrytoImproveElementQuality() As String
            Get
                Return ResourceManager.GetString("TR_TrytoImproveElementQuality", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Tunnel.
        '''</summary>
        Friend Shared ReadOnly Property TR_Tunnel() As String
            Get
                Return ResourceManager.GetString("TR_Tunnel", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Turning off staging will result in conflicts with other Boundary Condition Assignments. To remove staging from this Boundary Condition, you must first delete any assigned points..
        '''</summary>
        Friend Shared ReadOnly Property TR_TurningoffstagingwillresultinconflictswithotherBoundaryConditionAssignmentsToremovestagingfromthisBoundaryConditionyoumustfirstdeleteanyassignedpoints() As String
            Get
                Return ResourceManager.GetString("TR_TurningoffstagingwillresultinconflictswithotherBoundaryConditionAssignmentsToremo" &
                        "vestag" &
                        "ingfromthisBoundaryConditionyoumustfirstdeleteanyassignedpoints", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Turning off staging will result in conflicts with other Boundary Condition Assignments. To remove staging from this Boundary Condition, you must first delete any assignments..
        '''</summary>
        Friend Shared ReadOnly Property TR_TurningoffstagingwillresultinconflictswithotherBoundaryConditionAssignmentsToremovestagingfromthisBoundaryConditionyoumustfirstdeleteanyassignments() As String
            Get
                Return ResourceManager.GetString("TR_TurningoffstagingwillresultinconflictswithotherBoundaryConditionAssignmentsToremo" &
                        "vestag" &
                        "ingfromthisBoundaryConditionyoumustfirstdeleteanyassignments", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Tutorial Manual.
        '''</summary>
        Friend Shared ReadOnly Property TR_TutorialManual() As String
            Get
                Return ResourceManager.GetString("TR_TutorialManual", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Two-Way Sensitivity Analysis.
        '''</summary>
        Friend Shared ReadOnly Property TR_TwoWaySensitivityAnalysis() As String
            Get
                Return ResourceManager.GetString("TR_TwoWaySensitivityAnalysis", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Two-Way Sensitivity Graph.
        '''</summary>
        Friend Shared ReadOnly Property TR_TwoWaySensitivityGraph() As String
            Get
                Return ResourceManager.GetString("TR_TwoWaySensitivityGraph", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Type.
        '''</summary>
        Friend Shared ReadOnly Property TR_Type() As String
            Get
                Return ResourceManager.GetString("TR_Type", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Type of New Surface.
        '''</summary>
        Friend Shared ReadOnly Property TR_TypeOfNewSurface() As String
            Get
                Return ResourceManager.GetString("TR_TypeOfNewSurface", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to UI Font.
        '''</summary>
        Friend Shared ReadOnly Property TR_UIFont() As String
            Get
                Return ResourceManager.GetString("TR_UIFont", resourceCulture)
            End Get
        End Property
    End Class
End Namespace
