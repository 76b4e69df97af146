Namespace My.Resources

    Partial Friend Class SVCStrings

        '''<summary>
        '''  Looks up a localized string similar to Model GUID {param1} has been altered since last scan update... this model GUID will not be updated..
        '''</summary>
        Friend Shared ReadOnly Property TR_ModelGUID_param1_HasBeenAlteredSinceLastScanUpdate() As String
            Get
                Return ResourceManager.GetString("TR_ModelGUID{param1}HasBeenAlteredSinceLastScanUpdate", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Model GUID Precheck has been completed..
        '''</summary>
        Friend Shared ReadOnly Property TR_ModelGUIDPrecheck() As String
            Get
                Return ResourceManager.GetString("TR_ModelGUIDPrecheck", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Model Link Info.
        '''</summary>
        Friend Shared ReadOnly Property TR_ModelLinkInfo() As String
            Get
                Return ResourceManager.GetString("TR_ModelLinkInfo", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Model Locations.
        '''</summary>
        Friend Shared ReadOnly Property TR_ModelLocations() As String
            Get
                Return ResourceManager.GetString("TR_ModelLocations", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Model Name.
        '''</summary>
        Friend Shared ReadOnly Property TR_ModelName() As String
            Get
                Return ResourceManager.GetString("TR_ModelName", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Model Properties.
        '''</summary>
        Friend Shared ReadOnly Property TR_ModelProperties() As String
            Get
                Return ResourceManager.GetString("TR_ModelProperties", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Model Run Summary Report.
        '''</summary>
        Friend Shared ReadOnly Property TR_ModelRunSummaryReport() As String
            Get
                Return ResourceManager.GetString("TR_ModelRunSummaryReport", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Model Search Keywords.
        '''</summary>
        Friend Shared ReadOnly Property TR_ModelSearchKeywords() As String
            Get
                Return ResourceManager.GetString("TR_ModelSearchKeywords", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Model Selector.
        '''</summary>
        Friend Shared ReadOnly Property TR_ModelSelector() As String
            Get
                Return ResourceManager.GetString("TR_ModelSelector", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Model running specific options.
        '''</summary>
        Friend Shared ReadOnly Property TR_ModelSettingsOption() As String
            Get
                Return ResourceManager.GetString("TR_ModelSettingsOption", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Models Found.
        '''</summary>
        Friend Shared ReadOnly Property TR_ModelsFound() As String
            Get
                Return ResourceManager.GetString("TR_ModelsFound", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Model Share Management.
        '''</summary>
        Friend Shared ReadOnly Property TR_ModelShareManagement() As String
            Get
                Return ResourceManager.GetString("TR_ModelShareManagement", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Model Stage Settings.
        '''</summary>
        Friend Shared ReadOnly Property TR_ModelStageSettings() As String
            Get
                Return ResourceManager.GetString("TR_ModelStageSettings", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Model Start and End.
        '''</summary>
        Friend Shared ReadOnly Property TR_ModelStartandEnd() As String
            Get
                Return ResourceManager.GetString("TR_ModelStartandEnd", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Cannot add more than {param1} Regions to this model file.
        '''</summary>
        Friend Shared ReadOnly Property TR_ModelsWithMoreThan_param1_Regions() As String
            Get
                Return ResourceManager.GetString("TR_ModelsWithMoreThan{param1}Regions", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Cannot add more than {param1} Surfaces to this model.
        '''</summary>
        Friend Shared ReadOnly Property TR_ModelsWithMoreThan_param1_Surfaces() As String
            Get
                Return ResourceManager.GetString("TR_ModelsWithMoreThan{param1}Surfaces", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Model Time.
        '''</summary>
        Friend Shared ReadOnly Property TR_ModelTime() As String
            Get
                Return ResourceManager.GetString("TR_ModelTime", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Model Type Error.  Unable to cast selected model to this type.
        '''</summary>
        Friend Shared ReadOnly Property TR_ModelTypeError() As String
            Get
                Return ResourceManager.GetString("TR_ModelTypeError", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Project Variables.
        '''</summary>
        Friend Shared ReadOnly Property TR_ModelVariablesSet() As String
            Get
                Return ResourceManager.GetString("TR_ModelVariablesSet", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to This variable is calculated from Brooks &amp; Corey&apos;s Equation 7 in the User&apos;s Manual (2004b).  This variable does not support recalculation due to the potential alteration of volumes summing on multiple components. The correct way to change this variable is to edit the beginning or ending curve. Try adjusting the percent volume at either the beginning or ending curve under the soil water retention curve section properties..
        '''</summary>
        Friend Shared ReadOnly Property TR_ModelVolumeRecalcExplanation() As String
            Get
                Return ResourceManager.GetString("TR_ModelVolumeRecalcExplanation", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Model width must be between 2% and 98% of the total length..
        '''</summary>
        Friend Shared ReadOnly Property TR_ModelwidthMustBeBetween2And98PercentOfTheTotalLength() As String
            Get
                Return ResourceManager.GetString("TR_ModelwidthMustBeBetween2And98PercentOfTheTotalLength", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Modified Campbell Preset.
        '''</summary>
        Friend Shared ReadOnly Property TR_ModifiedCampbellPreset() As String
            Get
                Return ResourceManager.GetString("TR_ModifiedCampbellPreset", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Modified Region.
        '''</summary>
        Friend Shared ReadOnly Property TR_ModifiedRegion() As String
            Get
                Return ResourceManager.GetString("TR_ModifiedRegion", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Modified Wilson Empirical Equation 1997.
        '''</summary>
        Friend Shared ReadOnly Property TR_ModifiedWilsonEmpiricalEquation1997() As String
            Get
                Return ResourceManager.GetString("TR_ModifiedWilsonEmpiricalEquation1997", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Modified Wilson Limiting Equation 1997.
        '''</summary>
        Friend Shared ReadOnly Property TR_ModifiedWilsonLimitingEquation1997() As String
            Get
                Return ResourceManager.GetString("TR_ModifiedWilsonLimitingEquation1997", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Modified Wilson Penman 1994.
        '''</summary>
        Friend Shared ReadOnly Property TR_ModifiedWilsonPenman1994() As String
            Get
                Return ResourceManager.GetString("TR_ModifiedWilsonPenman1994", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Modify.
        '''</summary>
        Friend Shared ReadOnly Property TR_Modify() As String
            Get
                Return ResourceManager.GetString("TR_Modify", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Module.
        '''</summary>
        Friend Shared ReadOnly Property TR_Module() As String
            Get
                Return ResourceManager.GetString("TR_Module", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Modules.
        '''</summary>
        Friend Shared ReadOnly Property TR_Modules() As String
            Get
                Return ResourceManager.GetString("TR_Modules", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Module Selector.
        '''</summary>
        Friend Shared ReadOnly Property TR_ModuleSelector() As String
            Get
                Return ResourceManager.GetString("TR_ModuleSelector", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Modulus of Soil Base.
        '''</summary>
        Friend Shared ReadOnly Property TR_ModulusofSoilBase() As String
            Get
                Return ResourceManager.GetString("TR_ModulusofSoilBase", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Modulus of Subsoil Reaction (k).
        '''</summary>
        Friend Shared ReadOnly Property TR_ModulusSubsoilReaction() As String
            Get
                Return ResourceManager.GetString("TR_ModulusSubsoilReaction", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Mohr Coulomb Diagram.
        '''</summary>
        Friend Shared ReadOnly Property TR_MohrCoulombDiagram() As String
            Get
                Return ResourceManager.GetString("TR_MohrCoulombDiagram", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Mole Weight of Solute.
        '''</summary>
        Friend Shared ReadOnly Property TR_MoleWeightOfSolute() As String
            Get
                Return ResourceManager.GetString("TR_MoleWeightOfSolute", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Monte Carlo.
        '''</summary>
        Friend Shared ReadOnly Property TR_MonteCarlo() As String
            Get
                Return ResourceManager.GetString("TR_MonteCarlo", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Monte Carlo Trials (N).
        '''</summary>
        Friend Shared ReadOnly Property TR_MonteCarloTrialsN() As String
            Get
                Return ResourceManager.GetString("TR_MonteCarloTrialsN", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Monte Carlo Values.
        '''</summary>
        Friend Shared ReadOnly Property TR_MonteCarloValues() As String
            Get
                Return ResourceManager.GetString("TR_MonteCarloValues", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Monthly.
        '''</summary>
        Friend Shared ReadOnly Property TR_Monthly() As String
            Get
                Return ResourceManager.GetString("TR_Monthly", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to More than {param1} Materials.
        '''</summary>
        Friend Shared ReadOnly Property TR_MoreThan_param1_Materials() As String
            Get
                Return ResourceManager.GetString("TR_MoreThan{param1}Materials", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to More than {param1} Piezometric Line.
        '''</summary>
        Friend Shared ReadOnly Property TR_MoreThan_param1_PiezometricLine() As String
            Get
                Return ResourceManager.GetString("TR_MoreThan{param1}PiezometricLine", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to More than {param1} Regions.
        '''</summary>
        Friend Shared ReadOnly Property TR_MoreThan_param1_Regions() As String
            Get
                Return ResourceManager.GetString("TR_MoreThan{param1}Regions", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to More than {param1} Surfaces.
        '''</summary>
        Friend Shared ReadOnly Property TR_MoreThan_param1_Surfaces() As String
            Get
                Return ResourceManager.GetString("TR_MoreThan{param1}Surfaces", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to More than 1 variable.
        '''</summary>
        Friend Shared ReadOnly Property TR_MoreThan1Variable() As String
            Get
                Return ResourceManager.GetString("TR_MoreThan1Variable", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to More than 3 grain-size data are not allowed.
        '''</summary>
        Friend Shared ReadOnly Property TR_MoreThan3GrainsizeData() As String
            Get
                Return ResourceManager.GetString("TR_MoreThan3GrainsizeData", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to To ensure stability, the motion boundary condition must be assigned to a base layer of the model..
        '''</summary>
        Friend Shared ReadOnly Property TR_MotionBoundaryConditionError() As String
            Get
                Return ResourceManager.GetString("TR_MotionBoundaryConditionError", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Motion File.
        '''</summary>
        Friend Shared ReadOnly Property TR_MotionFile() As String
            Get
                Return ResourceManager.GetString("TR_MotionFile", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to The project could not be moved because access was denied..
        '''</summary>
        Friend Shared ReadOnly Property TR_MoveAccessDenied() As String
            Get
                Return ResourceManager.GetString("TR_MoveAccessDenied", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Move by Delta.
        '''</summary>
        Friend Shared ReadOnly Property TR_MoveByDelta() As String
            Get
                Return ResourceManager.GetString("TR_MoveByDelta", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Move Center.
        '''</summary>
        Friend Shared ReadOnly Property TR_MoveCenter() As String
            Get
                Return ResourceManager.GetString("TR_MoveCenter", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Move Models to New Path.
        '''</summary>
        Friend Shared ReadOnly Property TR_MoveModelsToNewPath() As String
            Get
                Return ResourceManager.GetString("TR_MoveModelsToNewPath", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Move Project&apos;s Location.
        '''</summary>
        Friend Shared ReadOnly Property TR_MoveProjectToDifferentLocation() As String
            Get
                Return ResourceManager.GetString("TR_MoveProjectToDifferentLocation", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Move selected model(s) to...
        '''</summary>
        Friend Shared ReadOnly Property TR_MoveSelectedModelsTo() As String
            Get
                Return ResourceManager.GetString("TR_MoveSelectedModelsTo", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Moving.
        '''</summary>
        Friend Shared ReadOnly Property TR_Moving() As String
            Get
                Return ResourceManager.GetString("TR_Moving", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Moving Wedge Sliding Surfaces.
        '''</summary>
        Friend Shared ReadOnly Property TR_MovingWedgeSlidingSurfaces() As String
            Get
                Return ResourceManager.GetString("TR_MovingWedgeSlidingSurfaces", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to SolroTor.
        '''</summary>
        Friend Shared ReadOnly Property TR_SOLROTOR() As String
            Get
                Return ResourceManager.GetString("TR_SOLROTOR", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Mualem Residual VWC.
        '''</summary>
        Friend Shared ReadOnly Property TR_MualemResidualVWC() As String
            Get
                Return ResourceManager.GetString("TR_MualemResidualVWC", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Multi-Model Creater.
        '''</summary>
        Friend Shared ReadOnly Property TR_MultiModelCreater() As String
            Get
                Return ResourceManager.GetString("TR_MultiModelCreater", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Multiple Orientations.
        '''</summary>
        Friend Shared ReadOnly Property TR_MultipleOrientations() As String
            Get
                Return ResourceManager.GetString("TR_MultipleOrientations", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Multiple polygons generated&apos;cannot modify region.
        '''</summary>
        Friend Shared ReadOnly Property TR_Multiplepolygonsgeneratedcannotmodifyregion() As String
            Get
                Return ResourceManager.GetString("TR_Multiplepolygonsgeneratedcannotmodifyregion", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Multiple Selection.
        '''</summary>
        Friend Shared ReadOnly Property TR_MultipleSelection() As String
            Get
                Return ResourceManager.GetString("TR_MultipleSelection", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Multiple Supports.
        '''</summary>
        Friend Shared ReadOnly Property TR_MultipleSupports() As String
            Get
                Return ResourceManager.GetString("TR_MultipleSupports", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Multiple Update.
        '''</summary>
        Friend Shared ReadOnly Property TR_MultipleUpdate() As String
            Get
                Return ResourceManager.GetString("TR_MultipleUpdate", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Multiplier for Linear Convergence Region of Newton-Raphson Iteration.
        '''</summary>
        Friend Shared ReadOnly Property TR_MultiplierForLinearConvergenceRegionOfNewtonRaphsonIteration() As String
            Get
                Return ResourceManager.GetString("TR_MultiplierForLinearConvergenceRegionOfNewtonRaphsonIteration", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Multiplier for Quadratic Convergence Region of Newton-Raphson Iteration.
        '''</summary>
        Friend Shared ReadOnly Property TR_MultiplierForQuadraticConvergenceRegionOfNewtonRaphsonIteration() As String
            Get
                Return ResourceManager.GetString("TR_MultiplierForQuadraticConvergenceRegionOfNewtonRaphsonIteration", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Multiplier relating Newton-Raphson residuals to stopping criteria.
        '''</summary>
        Friend Shared ReadOnly Property TR_MultiplierRelatingNewtonRaphsonResidualsToStoppingCriteria() As String
            Get
                Return ResourceManager.GetString("TR_MultiplierRelatingNewtonRaphsonResidualsToStoppingCriteria", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Multi-segment Flux Sections are obsolete, check model to ensure you are using the correct number of coordinates for each Flux Section. This error should not occur on newer models..
        '''</summary>
        Friend Shared ReadOnly Property TR_MultiSegmentFluxSectionsareObsolete() As String
            Get
                Return ResourceManager.GetString("TR_MultiSegmentFluxSectionsareObsolete", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to ....must be below surface.
        '''</summary>
        Friend Shared ReadOnly Property TR_mustbebelowsurface() As String
            Get
                Return ResourceManager.GetString("TR_mustbebelowsurface", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to ....must extend to the lower.
        '''</summary>
        Friend Shared ReadOnly Property TR_mustextendtothelower() As String
            Get
                Return ResourceManager.GetString("TR_mustextendtothelower", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to ....must extend to the upper.
        '''</summary>
        Friend Shared ReadOnly Property TR_mustextendtotheupper() As String
            Get
                Return ResourceManager.GetString("TR_mustextendtotheupper", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to My Models.
        '''</summary>
        Friend Shared ReadOnly Property TR_MyModels() As String
            Get
                Return ResourceManager.GetString("TR_MyModels", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Name.
        '''</summary>
        Friend Shared ReadOnly Property TR_Name() As String
            Get
                Return ResourceManager.GetString("TR_Name", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Name is already taken, please choose another name.
        '''</summary>
        Friend Shared ReadOnly Property TR_NameIsTaken() As String
            Get
                Return ResourceManager.GetString("TR_NameIsTaken", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Need NON-SAT materials based on vr0={param1}.
        '''</summary>
        Friend Shared ReadOnly Property TR_NeedNONSatMaterialsBasedonvr0_param1_() As String
            Get
                Return ResourceManager.GetString("TR_NeedNONSatMaterialsBasedonvr0{param1}", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Negative X Axis.
        '''</summary>
        Friend Shared ReadOnly Property TR_NegativeXAxis() As String
            Get
                Return ResourceManager.GetString("TR_NegativeXAxis", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Negative Y Axis.
        '''</summary>
        Friend Shared ReadOnly Property TR_NegativeYAxis() As String
            Get
                Return ResourceManager.GetString("TR_NegativeYAxis", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Negative Z Axis.
        '''</summary>
        Friend Shared ReadOnly Property TR_NegativeZAxis() As String
            Get
                Return ResourceManager.GetString("TR_NegativeZAxis", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Nethaspinifilenotfound_param1_() As String
            Get
                Return ResourceManager.GetString("TR_Nethaspinifilenotfound{param1}", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Net Percolation (m/yr).
        '''</summary>
        Friend Shared ReadOnly Property TR_NetPercolation() As String
            Get
                Return ResourceManager.GetString("TR_NetPercolation", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Net Percolation Settings.
        '''</summary>
        Friend Shared ReadOnly Property TR_NetPercolationSettings() As String
            Get
                Return ResourceManager.GetString("TR_NetPercolationSettings", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Net Radiation Data.
        '''</summary>
        Friend Shared ReadOnly Property TR_NetRadiationData() As String
            Get
                Return ResourceManager.GetString("TR_NetRadiationData", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Network Settings.
        '''</summary>
        Friend Shared ReadOnly Property TR_NetworkSettings() As String
            Get
                Return ResourceManager.GetString("TR_NetworkSettings", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to New.
        '''</summary>
        Friend Shared ReadOnly Property TR_New() As String
            Get
                Return ResourceManager.GetString("TR_New", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to New Angles Detected.
        '''</summary>
        Friend Shared ReadOnly Property TR_NewAnglesDetected() As String
            Get
                Return ResourceManager.GetString("TR_NewAnglesDetected", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to New Circle.
        '''</summary>
        Friend Shared ReadOnly Property TR_NewCircle() As String
            Get
                Return ResourceManager.GetString("TR_NewCircle", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to New component(s) have been added. Continuing will result in the loss of these edits. Do you wish to proceed?.
        '''</summary>
        Friend Shared ReadOnly Property TR_NewcomponentshavebeenaddedContinuingwillresultinthelossoftheseeditsDoyouwishtoproceed() As String
            Get
                Return ResourceManager.GetString("TR_NewcomponentshavebeenaddedContinuingwillresultinthelossoftheseeditsDoyouwishtoproce" & _
                        "ed", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to New Data Type.
        '''</summary>
        Friend Shared ReadOnly Property TR_NewDataType() As String
            Get
                Return ResourceManager.GetString("TR_NewDataType", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to New Fehm Model Files.
        '''</summary>
        Friend Shared ReadOnly Property TR_newdownloadmodels() As String
            Get
                Return ResourceManager.GetString("TR_newdownloadmodels", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to New File Name.
        '''</summary>
        Friend Shared ReadOnly Property TR_NewFileName() As String
            Get
                Return ResourceManager.GetString("TR_NewFileName", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to New from Surfaces.
        '''</summary>
        Friend Shared ReadOnly Property TR_NewFromSurfaces() As String
            Get
                Return ResourceManager.GetString("TR_NewFromSurfaces", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to New Gridlines Detected.
        '''</summary>
        Friend Shared ReadOnly Property TR_NewGridlinesDetected() As String
            Get
                Return ResourceManager.GetString("TR_NewGridlinesDetected", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Newmark Alpha.
        '''</summary>
        Friend Shared ReadOnly Property TR_NewmarkAlpha() As String
            Get
                Return ResourceManager.GetString("TR_NewmarkAlpha", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Newmark Delta.
        '''</summary>
        Friend Shared ReadOnly Property TR_NewmarkDelta() As String
            Get
                Return ResourceManager.GetString("TR_NewmarkDelta", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to New Material.
        '''</summary>
        Friend Shared ReadOnly Property TR_NewMaterial() As String
            Get
                Return ResourceManager.GetString("TR_NewMaterial", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to New Material for This Project.
        '''</summary>
        Friend Shared ReadOnly Property TR_NewMaterialForThisProject() As String
            Get
                Return ResourceManager.GetString("TR_NewMaterialForThisProject", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to New Material Name.
        '''</summary>
        Friend Shared ReadOnly Property TR_NewMaterialName() As String
            Get
                Return ResourceManager.GetString("TR_NewMaterialName", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to New Material Name Can Not Be The Same As The Old Material Name.
        '''</summary>
        Friend Shared ReadOnly Property TR_NewMaterialNameCanNotBeTheSameAsTheOldMaterialName() As String
            Get
                Return ResourceManager.GetString("TR_NewMaterialNameCanNotBeTheSameAsTheOldMaterialName", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to New material(s) have been added. Continuing will result in the loss of these edits. Do you wish to proceed?.
        '''</summary>
        Friend Shared ReadOnly Property TR_NewmaterialshavebeenaddedContinuingwillresultinthelossoftheseeditsDoyouwishtoproceed() As String
            Get
                Return ResourceManager.GetString("TR_NewmaterialshavebeenaddedContinuingwillresultinthelossoftheseeditsDoyouwishtoproceed" & _
                        "", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to New Method.
        '''</summary>
        Friend Shared ReadOnly Property TR_NewMethod() As String
            Get
                Return ResourceManager.GetString("TR_NewMethod", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to New Model.
        '''</summary>
        Friend Shared ReadOnly Property TR_NewModel() As String
            Get
                Return ResourceManager.GetString("TR_NewModel", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to New Model Parent Folder.
        '''</summary>
        Friend Shared ReadOnly Property TR_NewModelParentFolder() As String
            Get
                Return ResourceManager.GetString("TR_NewModelParentFolder", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to New model parent folder does not exist. Please check this folder location and try again..
        '''</summary>
        Friend Shared ReadOnly Property TR_NewModelParentFolderDoesNotExist() As String
            Get
                Return ResourceManager.GetString("TR_NewModelParentFolderDoesNotExist", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to New Model Parent Folder Not Specified.
        '''</summary>
        Friend Shared ReadOnly Property TR_NewModelParentFolderNotSpecified() As String
            Get
                Return ResourceManager.GetString("TR_NewModelParentFolderNotSpecified", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to New Project.
        '''</summary>
        Friend Shared ReadOnly Property TR_NewProject() As String
            Get
                Return ResourceManager.GetString("TR_NewProject", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to New Project Name.
        '''</summary>
        Friend Shared ReadOnly Property TR_NewProjectName() As String
            Get
                Return ResourceManager.GetString("TR_NewProjectName", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to New Project Path.
        '''</summary>
        Friend Shared ReadOnly Property TR_NewProjectPath() As String
            Get
                Return ResourceManager.GetString("TR_NewProjectPath", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to New Region Circle.
        '''</summary>
        Friend Shared ReadOnly Property TR_NewRegionCircle() As String
            Get
                Return ResourceManager.GetString("TR_NewRegionCircle", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to New Region Polygon.
        '''</summary>
        Friend Shared ReadOnly Property TR_NewRegionPolygon() As String
            Get
                Return ResourceManager.GetString("TR_NewRegionPolygon", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to New Snow Density Options.
        '''</summary>
        Friend Shared ReadOnly Property TR_NewSnowDensityOptions() As String
            Get
                Return ResourceManager.GetString("TR_NewSnowDensityOptions", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to New Station.
        '''</summary>
        Friend Shared ReadOnly Property TR_NewStation() As String
            Get
                Return ResourceManager.GetString("TR_NewStation", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to New Title.
        '''</summary>
        Friend Shared ReadOnly Property TR_NewTitle() As String
            Get
                Return ResourceManager.GetString("TR_NewTitle", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Newton-Raphson Relaxation Factor.
        '''</summary>
        Friend Shared ReadOnly Property TR_NewtonRaphsonRelaxationFactor() As String
            Get
                Return ResourceManager.GetString("TR_NewtonRaphsonRelaxationFactor", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to New Fehm Model Files.
        '''</summary>
        Friend Shared ReadOnly Property TR_newuploadmodels() As String
            Get
                Return ResourceManager.GetString("TR_newuploadmodels", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Next.
        '''</summary>
        Friend Shared ReadOnly Property TR_Next() As String
            Get
                Return ResourceManager.GetString("TR_Next", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Next Feature.
        '''</summary>
        Friend Shared ReadOnly Property TR_NextFeature() As String
            Get
                Return ResourceManager.GetString("TR_NextFeature", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Next Flux Section.
        '''</summary>
        Friend Shared ReadOnly Property TR_NextFluxSection() As String
            Get
                Return ResourceManager.GetString("TR_NextFluxSection", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Next Surface.
        '''</summary>
        Friend Shared ReadOnly Property TR_NextSurface() As String
            Get
                Return ResourceManager.GetString("TR_NextSurface", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to N-factor Limit.
        '''</summary>
        Friend Shared ReadOnly Property TR_NFactorLimit() As String
            Get
                Return ResourceManager.GetString("TR_NFactorLimit", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to N-factor Limit Larger Than.
        '''</summary>
        Friend Shared ReadOnly Property TR_NFactorLimitLargerThan() As String
            Get
                Return ResourceManager.GetString("TR_NFactorLimitLargerThan", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to N-factor Limit Smaller Than.
        '''</summary>
        Friend Shared ReadOnly Property TR_NFactorLimitSmallerThan() As String
            Get
                Return ResourceManager.GetString("TR_NFactorLimitSmallerThan", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to NH3 Angle of Evaporator 0% BL.
        '''</summary>
        Friend Shared ReadOnly Property TR_NH3AngleOfEvaporator0() As String
            Get
                Return ResourceManager.GetString("TR_NH3AngleOfEvaporator0", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to NH3 Angle of Evaporator 1.5% (97.5% BL).
        '''</summary>
        Friend Shared ReadOnly Property TR_NH3AngleOfEvaporator1_5() As String
            Get
                Return ResourceManager.GetString("TR_NH3AngleOfEvaporator1.5", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to NH3 Angle of Evaporator 3% (95% BL).
        '''</summary>
        Friend Shared ReadOnly Property TR_NH3AngleOfEvaporator3() As String
            Get
                Return ResourceManager.GetString("TR_NH3AngleOfEvaporator3", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to NH3 Angle of Evaporator 4.5% (91.5% BL).
        '''</summary>
        Friend Shared ReadOnly Property TR_NH3AngleOfEvaporator4_5() As String
            Get
                Return ResourceManager.GetString("TR_NH3AngleOfEvaporator4.5", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to NH3 Angle of Evaporator 6% (88% BL).
        '''</summary>
        Friend Shared ReadOnly Property TR_NH3AngleOfEvaporator6() As String
            Get
                Return ResourceManager.GetString("TR_NH3AngleOfEvaporator6", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to NH3 Angle of Evaporator 9% (83.5 BL).
        '''</summary>
        Friend Shared ReadOnly Property TR_NH3AngleOfEvaporator9() As String
            Get
                Return ResourceManager.GetString("TR_NH3AngleOfEvaporator9", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to No.
        '''</summary>
        Friend Shared ReadOnly Property TR_No() As String
            Get
                Return ResourceManager.GetString("TR_No", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to No {param1} Components Have Been Assigned.
        '''</summary>
        Friend Shared ReadOnly Property TR_No_param1_ComponentsHaveBeenAssigned() As String
            Get
                Return ResourceManager.GetString("TR_No{param1}ComponentsHaveBeenAssigned", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to No Acumesh Data File Is Loaded.
        '''</summary>
        Friend Shared ReadOnly Property TR_NoAcuMeshDataFileIsLoaded() As String
            Get
                Return ResourceManager.GetString("TR_NoAcuMeshDataFileIsLoaded", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to No Changes.
        '''</summary>
        Friend Shared ReadOnly Property TR_NoChanges() As String
            Get
                Return ResourceManager.GetString("TR_NoChanges", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to No Column Selected.
        '''</summary>
        Friend Shared ReadOnly Property TR_NoColumnSelectedTitle() As String
            Get
                Return ResourceManager.GetString("TR_NoColumnSelectedTitle", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to No Crease Lines Present.
        '''</summary>
        Friend Shared ReadOnly Property TR_NoCreaseLinesPresent() As String
            Get
                Return ResourceManager.GetString("TR_NoCreaseLinesPresent", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to No Data Defined Yet.
        '''</summary>
        Friend Shared ReadOnly Property TR_Nodatadefinedyet() As String
            Get
                Return ResourceManager.GetString("TR_Nodatadefinedyet", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to No data to graph for the selection.
        '''</summary>
        Friend Shared ReadOnly Property TR_NoDataToGraphForTheSelection() As String
            Get
                Return ResourceManager.GetString("TR_NoDataToGraphForTheSelection", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to No data to report for the selection.
        '''</summary>
        Friend Shared ReadOnly Property TR_NoDataToReportForTheSelection() As String
            Get
                Return ResourceManager.GetString("TR_NoDataToReportForTheSelection", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Node Display.
        '''</summary>
        Friend Shared ReadOnly Property TR_NodeDisplay() As String
            Get
                Return ResourceManager.GetString("TR_NodeDisplay", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Node History.
        '''</summary>
        Friend Shared ReadOnly Property TR_NodeHistory() As String
            Get
                Return ResourceManager.GetString("TR_NodeHistory", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Node ID.
        '''</summary>
        Friend Shared ReadOnly Property TR_NodeID() As String
            Get
                Return ResourceManager.GetString("TR_NodeID", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Node ID 1.
        '''</summary>
        Friend Shared ReadOnly Property TR_NodeID1() As String
            Get
                Return ResourceManager.GetString("TR_NodeID1", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Node ID 2.
        '''</summary>
        Friend Shared ReadOnly Property TR_NodeID2() As String
            Get
                Return ResourceManager.GetString("TR_NodeID2", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Node ID 3.
        '''</summary>
        Friend Shared ReadOnly Property TR_NodeID3() As String
            Get
                Return ResourceManager.GetString("TR_NodeID3", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Node Information.
        '''</summary>
        Friend Shared ReadOnly Property TR_NodeInformation() As String
            Get
                Return ResourceManager.GetString("TR_NodeInformation", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Nodes.
        '''</summary>
        Friend Shared ReadOnly Property TR_Nodes() As String
            Get
                Return ResourceManager.GetString("TR_Nodes", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Node Spacing.
        '''</summary>
        Friend Shared ReadOnly Property TR_NodeSpacing() As String
            Get
                Return ResourceManager.GetString("TR_NodeSpacing", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Node Symbol.
        '''</summary>
        Friend Shared ReadOnly Property TR_NodeSymbol() As String
            Get
                Return ResourceManager.GetString("TR_NodeSymbol", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Node Variable Information.
        '''</summary>
        Friend Shared ReadOnly Property TR_NodeVariableInformation() As String
            Get
                Return ResourceManager.GetString("TR_NodeVariableInformation", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to No Discrete Points Have Been Entered In The Pore Water Settings For {param1}.
        '''</summary>
        Friend Shared ReadOnly Property TR_NoDiscretePointsHaveBeenEnteredInThePoreWaterSettingsFor_param1_() As String
            Get
                Return ResourceManager.GetString("TR_NoDiscretePointsHaveBeenEnteredInThePoreWaterSettingsFor{param1}", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to No Geometry Has Been Defined.
        '''</summary>
        Friend Shared ReadOnly Property TR_NoGeometryHasBeenDefined() As String
            Get
                Return ResourceManager.GetString("TR_NoGeometryHasBeenDefined", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to No head boundary conditions have been applied to the model; Steady State models require at least one head boundary condition in order to produce a solution..
        '''</summary>
        Friend Shared ReadOnly Property TR_NoHeadBoundaryConditionsHaveBeenAppliedToTheModelSteadyStateModelsRequireAtLeastOneHeadBoundaryConditionInOrderToProduceASolution() As String
            Get
                Return ResourceManager.GetString("TR_NoHeadBoundaryConditionsHaveBeenAppliedToTheModelSteadyStateModelsRequireAtLeastOneHe" & _
                        "adBoundaryConditionInOrderToProduceASolution", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to No Internal Boundaries Present.
        '''</summary>
        Friend Shared ReadOnly Property TR_NoInternalBoundariesPresent() As String
            Get
                Return ResourceManager.GetString("TR_NoInternalBoundariesPresent", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to No Lump Applied {param1}  {param2}.
        '''</summary>
        Friend Shared ReadOnly Property TR_NoLumpApplied_param1__param2_() As String
            Get
                Return ResourceManager.GetString("TR_NoLumpApplied{param1}{param2}", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to No Mesh Lines Present.
        '''</summary>
        Friend Shared ReadOnly Property TR_NoMeshLinesPresent() As String
            Get
                Return ResourceManager.GetString("TR_NoMeshLinesPresent", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to No mesh was generated..
        '''</summary>
        Friend Shared ReadOnly Property TR_Nomeshwasgenerated() As String
            Get
                Return ResourceManager.GetString("TR_Nomeshwasgenerated", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Nominal Inclination Angle.
        '''</summary>
        Friend Shared ReadOnly Property TR_NominalInclinationAngle() As String
            Get
                Return ResourceManager.GetString("TR_NominalInclinationAngle", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to No motion found; Defining a motion boundary condition requires at least one defined motion..
        '''</summary>
        Friend Shared ReadOnly Property TR_NomotionfoundDefiningamotionboundaryconditionrequiresatleastonedefinedmotion() As String
            Get
                Return ResourceManager.GetString("TR_NomotionfoundDefiningamotionboundaryconditionrequiresatleastonedefinedmotion", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to None.
        '''</summary>
        Friend Shared ReadOnly Property TR_None() As String
            Get
                Return ResourceManager.GetString("TR_None", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Non-Uniform Supports.
        '''</summary>
        Friend Shared ReadOnly Property TR_NonUniformSupports() As String
            Get
                Return ResourceManager.GetString("TR_NonUniformSupports", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to No parameter probability data to graph.
        '''</summary>
        Friend Shared ReadOnly Property TR_NoParameterProbabilityDataToGraph() As String
            Get
                Return ResourceManager.GetString("TR_NoParameterProbabilityDataToGraph", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to No parameter sensitivity data to graph.
        '''</summary>
        Friend Shared ReadOnly Property TR_NoParameterSensitivityDataToGraph() As String
            Get
                Return ResourceManager.GetString("TR_NoParameterSensitivityDataToGraph", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to No Piezometer Graphs Have Been Marked For Calibration; See The Graph Manager Dialog.
        '''</summary>
        Friend Shared ReadOnly Property TR_NoPiezometerGraphsHaveBeenMarkedForCalibrationSeeTheGraphManagerDialog() As String
            Get
                Return ResourceManager.GetString("TR_NoPiezometerGraphsHaveBeenMarkedForCalibrationSeeTheGraphManagerDialog", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to No Polylines Present.
        '''</summary>
        Friend Shared ReadOnly Property TR_NoPolylinesPresent() As String
            Get
                Return ResourceManager.GetString("TR_NoPolylinesPresent", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to No reinforcement properties are defined; please create one first.
        '''</summary>
        Friend Shared ReadOnly Property TR_NoReinforcementPropertiesAreDefinedPleaseCreateOneFirst() As String
            Get
                Return ResourceManager.GetString("TR_NoReinforcementPropertiesAreDefinedPleaseCreateOneFirst", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Normal and deformed coordinates were found; Select which coordinates to use in analysis..
        '''</summary>
        Friend Shared ReadOnly Property TR_NormalAndDeformedCoordinatesWereFoundSelectWhichCoordinatesToUseInAnalysis() As String
            Get
                Return ResourceManager.GetString("TR_NormalAndDeformedCoordinatesWereFoundSelectWhichCoordinatesToUseInAnalysis", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Normal Flux Rate.
        '''</summary>
        Friend Shared ReadOnly Property TR_NormalFluxRate() As String
            Get
                Return ResourceManager.GetString("TR_NormalFluxRate", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Normalized SDD.
        '''</summary>
        Friend Shared ReadOnly Property TR_NormalizedSDD() As String
            Get
                Return ResourceManager.GetString("TR_NormalizedSDD", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Normal Stress.
        '''</summary>
        Friend Shared ReadOnly Property TR_NormalStress() As String
            Get
                Return ResourceManager.GetString("TR_NormalStress", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to No Sink Source Applied {param1}  {param2}.
        '''</summary>
        Friend Shared ReadOnly Property TR_NoSinkSourceApplied_param1__param2_() As String
            Get
                Return ResourceManager.GetString("TR_NoSinkSourceApplied{param1}{param2}", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to No slice context provided..
        '''</summary>
        Friend Shared ReadOnly Property TR_Noslicecontextprovided() As String
            Get
                Return ResourceManager.GetString("TR_Noslicecontextprovided", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to No Symbol.
        '''</summary>
        Friend Shared ReadOnly Property TR_NoSymbol() As String
            Get
                Return ResourceManager.GetString("TR_NoSymbol", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Not 3D.
        '''</summary>
        Friend Shared ReadOnly Property TR_Not3D() As String
            Get
                Return ResourceManager.GetString("TR_Not3D", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Not a 3D model; Z coordinate set to 0..
        '''</summary>
        Friend Shared ReadOnly Property TR_Nota3DmodelZcoordinatesetto0() As String
            Get
                Return ResourceManager.GetString("TR_Nota3DmodelZcoordinatesetto0", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Not all CPTu entities have a valid sample date. Add missing dates in.
        '''</summary>
        Friend Shared ReadOnly Property TR_NotallCPTuentitieshaveavalidsampledateAddmissingdatesin() As String
            Get
                Return ResourceManager.GetString("TR_NotallCPTuentitieshaveavalidsampledateAddmissingdatesin", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Not Applied.
        '''</summary>
        Friend Shared ReadOnly Property TR_NotApplied() As String
            Get
                Return ResourceManager.GetString("TR_NotApplied", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Not Available - Coupled Models.
        '''</summary>
        Friend Shared ReadOnly Property TR_NotAvailableCoupledModels() As String
            Get
                Return ResourceManager.GetString("TR_NotAvailableCoupledModels", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Not available for 1D models.
        '''</summary>
        Friend Shared ReadOnly Property TR_Notavailablefor1Dmodels() As String
            Get
                Return ResourceManager.GetString("TR_Notavailablefor1Dmodels", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Not Available Without A License.
        '''</summary>
        Friend Shared ReadOnly Property TR_NotAvailableWithoutALicense() As String
            Get
                Return ResourceManager.GetString("TR_NotAvailableWithoutALicense", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Not Correct Fehm Solver File Path.
        '''</summary>
        Friend Shared ReadOnly Property TR_NotCorrectFehmSolverFilePath() As String
            Get
                Return ResourceManager.GetString("TR_NotCorrectFehmSolverFilePath", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Note.
        '''</summary>
        Friend Shared ReadOnly Property TR_Note() As String
            Get
                Return ResourceManager.GetString("TR_Note", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Note: A default set of variables will automatically be output at each stage time and each time increment..
        '''</summary>
        Friend Shared ReadOnly Property TR_NoteAdefaultsetofvariableswillautomaticallybeoutputateachstagetimeandeachtimeincrement() As String
            Get
                Return ResourceManager.GetString("TR_NoteAdefaultsetofvariableswillautomaticallybeoutputateachstagetimeandeachtimeincreme" & _
                        "nt", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Note: A void ratio at 1kPa, Lambda and Kappa must be provided to graph a straight line fit or a gitirana fit..
        '''</summary>
        Friend Shared ReadOnly Property TR_NoteAVoidRatioAt1KPaLambdaAndKappaMustBeProvidedToGraphAStraightLineFitOrAGitiranaFit() As String
            Get
                Return ResourceManager.GetString("TR_NoteAVoidRatioAt1KPaLambdaAndKappaMustBeProvidedToGraphAStraightLineFitOrAGitiranaFit", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Note: Can not save user model in distribution project..
        '''</summary>
        Friend Shared ReadOnly Property TR_NoteCanNotSaveUserModelInDistributionProject() As String
            Get
                Return ResourceManager.GetString("TR_NoteCanNotSaveUserModelInDistributionProject", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Note: For coupled SLOPE/STABILITY/Groundwater models stage duration settings are performed from the Groundwater Module.
        '''</summary>
        Friend Shared ReadOnly Property TR_NoteForCoupledSlopeStabilityGroundwaterModelsStageDurationSettingsArePerformedFromTheGroundwaterModule() As String
            Get
                Return ResourceManager.GetString("TR_NoteForCoupledSlopeStabilityGroundwaterModelsStageDurationSettingsArePerformedFromTheG" & _
                        "roundwaterModule", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Note: For staged models the application of {param1} to regions is performed in the Geometry&gt;Stage Settings dialog..
        '''</summary>
        Friend Shared ReadOnly Property TR_NoteForStagedModelsTheApplicationOf_param1_ToRegionsIsPerformedInTheGeometry_StageSettingsDialog() As String
            Get
                Return ResourceManager.GetString("TR_NoteForStagedModelsTheApplicationOf{param1}ToRegionsIsPerformedInTheGeometry>StageSetting" & _
                        "sDialog", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Note: For staged models the application of WT/Piezo surfaces to region layers is set in the Stage Settings Dialog..
        '''</summary>
        Friend Shared ReadOnly Property TR_NoteForStagedModelsTheApplicationOfWTPiezoSurfacesToRegionLayersIsSetInTheStageSettingsDialog() As String
            Get
                Return ResourceManager.GetString("TR_NoteForStagedModelsTheApplicationOfWTPiezoSurfacesToRegionLayersIsSetInTheStageSetting" & _
                        "sDialog", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Note: On water pressure. In GeoStudio, positive water pressure has the convention positive below the piezometric line with hydrostatically increasing pressure with vertical depth below the phreatic level/piezometric line; Water pressures positive above the piezometric line or negatively increasing above the piezometric line due to capillary conditions are calculated from the soil water retention curve. Positive boundary head conditions on nodes are relative to the coordinate system with increasing vertical height above the datum.
        '''</summary>
        Friend Shared ReadOnly Property TR_NoteOnWaterPressure() As String
            Get
                Return ResourceManager.GetString("TR_NoteOnWaterPressure", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Note: Save the model as *.PG6 format..
        '''</summary>
        Friend Shared ReadOnly Property TR_NoteSavePG6() As String
            Get
                Return ResourceManager.GetString("TR_NoteSavePG6", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Not Specified.
        '''</summary>
        Friend Shared ReadOnly Property TR_NotSpecified() As String
            Get
                Return ResourceManager.GetString("TR_NotSpecified", resourceCulture)
            End Get
        End Property
    End Class
End Namespace
