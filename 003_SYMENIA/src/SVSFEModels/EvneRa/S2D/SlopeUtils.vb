Imports System.IO
Imports CytaDex
Imports SYMENIA.Model.BlockModel
Imports SYMENIA.CalroTec.Geometry
Imports SYMENIA.CalroTec.Utilities
Imports SYMENIA.CalroTec.Utilities.Algorithms.MeshUtils
Imports SYMENIA.CalroTec.Importers
Imports SYMENIA.CalroTec
Imports SYMENIA.CalroTec.Extensions
Imports SYMENIA.SYMENIAEntities
Imports SYMENIA.SYMENIAUtilities
Imports SYMENIA.SYMENIAUtilities.Geometry
Imports SYMENIA.CalroTec.Utilities.Algorithms
Imports SYMENIA.CalroTec.Algorithms
Imports SYMENIA.SVSFEModels.Materials
Imports SYMENIA.SVSFEModels.EvneRa.Common
Imports SYMENIA.SVSFEModels.EvneRa.S3D.Model
Imports SYMENIA.SVSFEModels.EvneRa.S2D.Model
Imports SYMENIA.SVSBEMesh
Imports SYMENIA.SVSFEModels.EvneRa.Common.KulhawyContourSettings
Namespace SVSFEModels.EvneRa.S2D
Public Module SlopeUtils
    ''' <summary>
    ''' Optional host hook. When it is assigned, ErrorMessage passes the message, title, buttons and
    ''' icon to it and shows no MessageBox itself. Check_KulhawyContourSettingsForNewDATFile calls
    ''' MessageBox.Show directly, so its Yes/No prompt does not go through this hook.
    ''' </summary>
    Public ShowErrorMessage As Action(Of String, String, MessageBoxButtons, MessageBoxIcon) = Nothing
    ''' <summary>
    ''' Contour case table with upper bound 2 in each dimension, so 27 entries. It is indexed by the
    ''' sign of each triangle vertex value relative to the contour level, shifted from -1..1 to
    ''' 0..2. This is shared module state filled by initializeCaseForContourLines, and both
    ''' water-table tracers refill it before calling GetContourLine_OneLevel. Left unfilled, it
    ''' holds Byte zeros, which select the branch that emits no segment.
    ''' </summary>
    Private caseTabLine(2, 2, 2) As Byte
    ''' <summary>
    ''' A null or empty title becomes the translated EvneRaError title.
    ''' </summary>
    Public Sub ErrorMessage(msg As String, Optional title As String = Nothing, Optional buttons As MessageBoxButtons = MessageBoxButtons.OK, Optional icon As MessageBoxIcon = MessageBoxIcon.Error)
        If String.IsNullOrEmpty(title) Then
            title = GlobalSettings.Language.Translate("EvneRaError")
        End If
        If ShowErrorMessage IsNot Nothing Then
            ShowErrorMessage(msg, title, buttons, icon)
        Else
            MessageBox.Show(msg, title, buttons, icon)
        End If
    End Sub
    ''' <summary>
    ''' Refreshes derived geometry after model edits. A 3D model updates the cached bounding box and
    ''' slope limit before RecalculateGeometry. A 2D model recalculates first, and only when
    ''' HasEvneRa is True does it refresh the slope-limit extents, validate the limit and recompute
    ''' its coordinates from GroundSurfaceEdgeList and EdgeList. It then re-cuts user-specified
    ''' circular slip surfaces against the ground.
    ''' </summary>
    Public Sub UpdateGeometries(ByVal svDataSource As SYMENIAFrontEndModelSource)
        If svDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then
            Update3DGeometries(svDataSource)
            svDataSource.RecalculateGeometry()
        Else
            svDataSource.RecalculateGeometry()
            If svDataSource.HasEvneRa = True Then
                svDataSource.slpSlope2D.FindLimitXYofSlope(svDataSource)
                SlopeLimit.ValidateSlopeLimitData(svDataSource) 'SlopeLimit need to be updated?
                'circular Arc GeoData need to be reCalculated?
                SlopeLimit.CalculateSlopeLimitCoord(svDataSource.slpSlope2D.SlopeLimit, svDataSource.GroundSurfaceEdgeList, svDataSource.EdgeList)
                'center Slip Slip Surface need to be updated?
                If svDataSource.slpSlope2D IsNot Nothing AndAlso svDataSource.GlobalModelSettings.SlopeAnalysisSettings.SearchMethod = Constant.SEARCH_METHOD.FullySpecified AndAlso svDataSource.GlobalModelSettings.SlopeAnalysisSettings.SlipSurfaceType = Constant.SLIP_TYPE.Circular Then
                    ' Runs only for fully specified circular slip surfaces. SlopeCircleCutOff
                    ' receives each circle's center, radius, LeftPoint, RightPoint, midPoint1,
                    ' midPoint2 and blnCut. When it returns True, the circle's left and right
                    ' angles are recomputed from those values.
                    Dim circle As Slope_DEF.Circular_Surface
                    If svDataSource.slpSlope2D.CenterAndRadiusSlipSurfaceList IsNot Nothing Then
                        For i As Integer = 0 To svDataSource.slpSlope2D.CenterAndRadiusSlipSurfaceList.Count() - 1
                            circle = svDataSource.slpSlope2D.CenterAndRadiusSlipSurfaceList.Item(i)
                            If Geometry.SlopeCircleCutOff(svDataSource.GlobalModelSettings.SlopeAnalysisSettings.SlipSurfaceDirection, svDataSource.GroundSurfaceEdgeList, svDataSource.EdgeList, circle.CenterPoint.X, circle.CenterPoint.Y, circle.Radius, circle.LeftPoint, circle.RightPoint, circle.midPoint1, circle.midPoint2, circle.blnCut) Then
                                circle.CalculateLeftAndRightAngles()
                            End If
                        Next
                    End If
                    ' Same re-cut for the three-point circles. A Nothing list is skipped, and an
                    ' empty list does nothing.
                    If svDataSource.slpSlope2D.ThreePointsSlipSurfaceList IsNot Nothing Then
                        For i As Integer = 0 To svDataSource.slpSlope2D.ThreePointsSlipSurfaceList.Count() - 1
                            circle = svDataSource.slpSlope2D.ThreePointsSlipSurfaceList.Item(i)
                            If Geometry.SlopeCircleCutOff(svDataSource.GlobalModelSettings.SlopeAnalysisSettings.SlipSurfaceDirection, svDataSource.GroundSurfaceEdgeList, svDataSource.EdgeList, circle.CenterPoint.X, circle.CenterPoint.Y, circle.Radius, circle.LeftPoint, circle.RightPoint, circle.midPoint1, circle.midPoint2, circle.blnCut) Then
                                circle.CalculateLeftAndRightAngles()
                            End If
                        Next
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Stores the physical bounding box on the data source as its cached value. When there is no 3D
    ''' slope, or its slope limit auto-updates, the whole initial slope limit is rebuilt. Otherwise
    ''' only zMin and zMax of the existing limit are set to the box, and its other values are left
    ''' unchanged. Example: a box with MinZ -10 and MaxZ 45 sets zMin -10 and zMax 45.
    ''' </summary>
    Private Sub Update3DGeometries(svDataSource As SYMENIAFrontEndModelSource)
        Dim boundingBox As BoundingBox3d = svDataSource.PhysicalBoundingBox()
        svDataSource.CachedPhysicalBoundingBox = boundingBox
        If svDataSource.slpSlope3D Is Nothing OrElse svDataSource.slpSlope3D.SlopeLimit.blnAutoUpdate Then
            SlopeLimit.Set_Initial_SlopeLimit_3D(svDataSource)
        Else
            If svDataSource.slpSlope3D Is Nothing Then
                svDataSource.slpSlope3D = New SYMENIA.SVSFEModels.EvneRa.S3D.Model.Slope3D()
            End If
            svDataSource.slpSlope3D.SlopeLimit.zMin = boundingBox.MinZ
            svDataSource.slpSlope3D.SlopeLimit.zMax = boundingBox.MaxZ
        End If
    End Sub

    ''' <summary>
    ''' Runs the pre-solve checks in a fixed order. Each later step runs only while blnChecked is
    ''' still True: region and material checks, data-file loading through Load_TRNs, rapid drawdown,
    ''' sensitivity and probability, GP load angles, then the 3D checks. Returns True only when
    ''' every applicable check passed. The 3D material-mesh enclosure test only warns and does not
    ''' change the result.
    ''' </summary>
    Public Function Checks_Before_Running(ByVal objSYMENIAModel As SYMENIA.Model.LanroRenModel, Optional ByVal blnEvneRaBatchRun As Boolean = False) As Boolean
        Dim blnChecked As Boolean = True
        With objSYMENIAModel.svFEModelDataSource
            blnChecked = Check_RegionSoils_Boundary(objSYMENIAModel.svFEModelDataSource, blnEvneRaBatchRun)
            If blnChecked = True Then
                ' Passes True for blnMultiplePWPMsg, so a PWP load failure is reported to the user
                ' during this check.
                blnChecked = Load_TRNs(objSYMENIAModel.svFEModelDataSource, objSYMENIAModel.viewTemplate, True, blnEvneRaBatchRun)
            End If
            If blnChecked = True Then
                blnChecked = Check_RapidDrawDown(objSYMENIAModel)
            End If
            If blnChecked = True Then
                blnChecked = Check_SensitivityAndProbability(objSYMENIAModel.svFEModelDataSource)
            End If

            ' Make a copy of the original Angle of load into Omega
            ' ONLY for GP Solver 
            If blnChecked = True AndAlso objSYMENIAModel.SelectedSolver = GlobalSettings.SOLVER.GP Then
                Finalize_ExternalLoad_Angle(objSYMENIAModel.svFEModelDataSource)
            End If
            With objSYMENIAModel.svFEModelDataSource.GlobalModelSettings.SlopeAnalysisSettings
                ' Everything below applies only to 3D models that passed the earlier checks;
                ' inside the With block, a leading dot reads SlopeAnalysisSettings.
                If blnChecked = True AndAlso objSYMENIAModel.svFEModelDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then
                    ' Skipped for distribution models and SOLROTOR children.
                    If Not objSYMENIAModel.svFEModelDataSource.DistributionModel AndAlso objSYMENIAModel.svFEModelDataSource.SolrotorMode <> SOLROTORModes.Child Then
                        '3D material volume mesh well-enclosed check (warn only).
                        objSYMENIAModel.svFEModelDataSource.RebuildEntityLookupCache()
                        ' ambiguity resolution
                        ' use fully qualified class name to prevent amiguity with SYMENIA.SVSFEModels.EvneRa.S2D.Model.Slice2D
                        Dim mvms As List(Of SYMENIA.SYMENIAEntities.MaterialMesh) = objSYMENIAModel.svFEModelDataSource.GetEntities(Of SYMENIA.SYMENIAEntities.MaterialMesh)(objSYMENIAModel.svFEModelDataSource.EntityKeys(Of SYMENIA.SYMENIAEntities.MaterialMesh)())
                        ' Collects the names of material meshes whose IsClosedInXY test returns
                        ' False. Only distribution-free, non-child models reach this loop.
                        Dim notEnclosed As New List(Of String)
                        For Each mvm As SYMENIA.SYMENIAEntities.MaterialMesh In mvms
                            Dim holeIndices As SYMENIA.CalroTec.Geometry.Indices = Nothing
                            If Not (mvm.IsClosedInXY(holeIndices)) Then
                                notEnclosed.Add(mvm.Name)
                            End If
                        Next
                        ' The warning lists at most 20 names: with 25 open meshes it shows 20
                        ' names and then "... and 5 more.". It uses the exclamation icon and
                        ' leaves blnChecked unchanged, so the run continues.
                        If notEnclosed.Count > 0 Then
                            Dim sb As New Text.StringBuilder()
                            sb.AppendLine("The following Material Volume Meshes (MVMs) are not fully enclosed volume boundaries. Please ensure that the holes fit the allowable conditions described in the MVM documentation.")
                            For Each name As String In notEnclosed.Take(20) '20 at max
                                sb.AppendLine(" - " & name)
                            Next
                            If notEnclosed.Count > 20 Then
                                sb.AppendLine("... and " & (notEnclosed.Count - 20).ToString() & " more.")
                            End If
                            ErrorMessage(sb.ToString(), "Material Volume Meshes warning", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                        End If
                    End If
                    ' Entry and exit lines are required only outside SOLROTOR. For slope search,
                    ' missing parameters fail unless this is the SOLROTOR master, and start and end
                    ' point validity is checked only outside SOLROTOR.
                    If .SearchMethod = Constant.SEARCH_METHOD.EntryAndExit3D Then
                        '3D Entry & Exit Line Check
                        If objSYMENIAModel.svFEModelDataSource.slpSlope3D.EntryAndExit Is Nothing AndAlso objSYMENIAModel.svFEModelDataSource.SolrotorMode = SOLROTORModes.None Then
                            ErrorMessage("Please set the Entry and Exit lines first!", GlobalSettings.Language.Translate("TR_Solver"), MessageBoxButtons.OK, MessageBoxIcon.Error)
                            blnChecked = False
                        End If
                    ElseIf Not objSYMENIAModel.svFEModelDataSource.IsSOLROTORMaster AndAlso .SearchMethod = Constant.SEARCH_METHOD.SlopeSearch3D AndAlso objSYMENIAModel.svFEModelDataSource.slpSlope3D.SlopeSearch Is Nothing Then
                        '3D Slope Search Check
                        ErrorMessage("Please set the Slope Search parameters first!", GlobalSettings.Language.Translate("TR_Solver"), MessageBoxButtons.OK, MessageBoxIcon.Error)
                        blnChecked = False
                    ' Reached for slope search only when the previous branch did not fire, that
                    ' is, for a SOLROTOR master or when SlopeSearch exists. Here, models outside
                    ' SOLROTOR also need valid left and right points; a Nothing SlopeSearch fails
                    ' this test as well.
                    ElseIf .SearchMethod = Constant.SEARCH_METHOD.SlopeSearch3D AndAlso objSYMENIAModel.svFEModelDataSource.SolrotorMode = SOLROTORModes.None Then
                        If objSYMENIAModel.svFEModelDataSource.slpSlope3D.SlopeSearch Is Nothing OrElse Not objSYMENIAModel.svFEModelDataSource.slpSlope3D.SlopeSearch.leftPoint.IsValid OrElse Not objSYMENIAModel.svFEModelDataSource.slpSlope3D.SlopeSearch.rightPoint.IsValid Then
                            ErrorMessage("Please check the Slope Search parameters for Start and End point values!", GlobalSettings.Language.Translate("TR_Solver"), MessageBoxButtons.OK, MessageBoxIcon.Error)
                            blnChecked = False
                        End If
                    End If
                End If
            End With
        End With
        Return blnChecked
    End Function
    ''' <summary>
    ''' Loads and checks the data file inputs in order: pore-water, SAFE stress, Kulhawy stress,
    ''' contour settings, then Check_DP. Returns True at once while the SOLROTOR controller runs, so
    ''' nothing is loaded then.
    ''' </summary>
    Public Function Load_TRNs(ByVal svDataSource As SYMENIAFrontEndModelSource, ByVal viewTemplate As SYMENIA.View.LanroRenTemplate, Optional ByVal blnMultiplePWPMsg As Boolean = True, Optional ByVal blnEvneRaBatchRun As Boolean = False) As Boolean
        If svDataSource.SolrotorControllerIsRunning Then
            Return True
        End If
        Dim blnChecked As Boolean = True
        ' blnChecked starts True, so the PWP check always runs. Each later step runs only while
        ' every earlier one succeeded.
        If blnChecked = True Then
            blnChecked = Check_PWP(svDataSource, viewTemplate, blnMultiplePWPMsg, blnEvneRaBatchRun)
        End If
        If blnChecked = True Then
            blnChecked = Check_SAFE(svDataSource, viewTemplate, blnEvneRaBatchRun)
        End If
        If blnChecked = True Then
            blnChecked = Check_Kulhawy(svDataSource, viewTemplate, blnEvneRaBatchRun)
        End If
        If blnChecked = True Then
            ' Kulhawy contour settings are built from the stress structure that Check_SAFE or
            ' Check_Kulhawy has just stored, so this step must follow them. It changes nothing
            ' when settings already exist on an uncoupled model.
            Set_KulhawyContourSettings(svDataSource)
        End If
        If blnChecked = True Then
            blnChecked = Check_DP(svDataSource, blnEvneRaBatchRun)
        End If

        Return blnChecked
    End Function
    ''' <summary>
    ''' Region and material prerequisites; returns False at the first failed check. The three
    ''' data-source checks come first, and no message is shown here when they fail. A search
    ''' boundary is required in 2D for the Dynamic search or the SAFE method, while 3D skips that
    ''' test. Interactive 2D SAFE runs also need a stress field with at least one state. A water
    ''' table combined with a water-weight fluid region only warns.
    ''' </summary>
    Private Function Check_RegionSoils_Boundary(ByVal svFEDataSource As SYMENIAFrontEndModelSource, ByVal blnEvneRaBatchRun As Boolean) As Boolean
        If svFEDataSource.Check_1RegionLayerCombinationMustHaveAMaterial = False Then
            Return False
        End If
        If svFEDataSource.Check_ALLRegionsHaveMaterials = False Then
            Return False
        End If
        If GeneralCode.Check_UnsatSoilsWithCompleteData(svFEDataSource) = False Then
            Return False
        End If
        ' Either the Dynamic search or a selected SAFE method needs SAFEModelSettings with a
        ' SearchBoundary. In 3D a missing boundary is accepted and the check continues.
        If svFEDataSource.GlobalModelSettings.SlopeAnalysisSettings.SearchMethod = Constant.SEARCH_METHOD.Dynamic OrElse svFEDataSource.GlobalModelSettings.SlopeAnalysisSettings.blnAnalysisMethodSelected(Constant.METHOD_INDEX.SAFE) = True Then
            If svFEDataSource.GlobalModelSettings.SlopeAnalysisSettings.SAFEModelSettings Is Nothing OrElse svFEDataSource.GlobalModelSettings.SlopeAnalysisSettings.SAFEModelSettings.SearchBoundary Is Nothing Then
                If svFEDataSource.SystemType <> GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then
                    ErrorMessage(GlobalSettings.Language.Translate("PleaseDefineASearchBoundaryFirst"), GlobalSettings.Language.Translate("SearchBoundaryCheck"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Return False
                End If
            End If
        End If
        If blnEvneRaBatchRun = False Then
            If svFEDataSource.SystemType <> GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then
                If svFEDataSource.GlobalModelSettings.SlopeAnalysisSettings.blnAnalysisMethodSelected(Constant.METHOD_INDEX.SAFE) = True Then
                    ' Interactive 2D SAFE runs need stress data already loaded on slpSlope2D. A
                    ' missing structure, a missing state list and zero states all fail with the
                    ' same warning.
                    If svFEDataSource.slpSlope2D.DATFileStructure_Stress Is Nothing OrElse svFEDataSource.slpSlope2D.DATFileStructure_Stress.AllStatesList Is Nothing OrElse svFEDataSource.slpSlope2D.DATFileStructure_Stress.AllStatesList.Count < 1 Then
                        ErrorMessage(GlobalSettings.Language.Translate("StressFieldIsMissing"), GlobalSettings.Language.Translate("StressFieldCheck"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
                        Return False
                    End If
                End If
            End If
        End If
        If blnEvneRaBatchRun = False Then
            If svFEDataSource.SystemType <> GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then
                ' Warning only: the function still returns True after this message is shown.
                If svFEDataSource.Has_WaterTableLine = True Then
                    Dim blnFluidUsed As Boolean = False
                    For i As Integer = 0 To svFEDataSource.RegionInfoList.Count - 1
                        Dim theRegion As OneRegion = svFEDataSource.RegionInfoList(i)
                        If theRegion.RegionSoilIndex <> -1 Then
                            Dim theSoil As OneSoil = svFEDataSource.SoilByKey(theRegion.RegionSoilIndex)
                            If IsNothing(theSoil) = False AndAlso theSoil.MaterialStrengthIndex = Constant.MATERIAL_STRENGTH_INDEX.Fluid Then
                                ' A fluid region counts only when its soil's unit weight is within
                                ' 0.001 of the default water unit weight for the model's unit
                                ' system. For example, a default of 10.0 accepts 10.0005 but not
                                ' 10.002.
                                If Math.Abs(theSoil.SoilSettings_General.UnitWeight - GeneralDEF.UNITS.GetDEFWaterUnitWeight(svFEDataSource.GlobalModelSettings.UnitType)) <= 0.001 Then
                                    blnFluidUsed = True
                                End If
                            End If
                        End If
                    Next
                    If blnFluidUsed = True Then
                        ErrorMessage(GlobalSettings.Language.Translate("Water Table Line and Region(s) with Fluid as the material type cannot be used at the same time! Please verify."), "Fluid as Material", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    End If
                End If
            End If
        End If
        Return True
    End Function
    ''' <summary>
    ''' Dynamic search only: every applied material must be Mohr_Coulomb, Unsaturated_Soil_Phib or
    ''' Bedrock. The first other material shows one error naming the three allowed types, and the
    ''' function returns False. Other search methods, or a model with no applied materials, pass.
    ''' </summary>
    Private Function Check_DP(ByVal svDataSource As SYMENIAFrontEndModelSource, Optional ByVal blnEvneRaBatchRun As Boolean = False) As Boolean
        Dim blnChecked As Boolean = True
        If svDataSource.GlobalModelSettings.SlopeAnalysisSettings.SearchMethod = Constant.SEARCH_METHOD.Dynamic Then
            Dim strCaption As String = "Project: " & svDataSource.ProjectID & " Model: " & svDataSource.ModelID & " : Checking DP"
            Dim theSoil As OneSoil
            Dim Soils As IList(Of OneSoil) = svDataSource.GetModelAppliedMaterials
            If Soils.Count > 0 Then
                For Each theSoil In Soils
                    If theSoil.MaterialStrengthIndex <> Constant.MATERIAL_STRENGTH_INDEX.Mohr_Coulomb AndAlso theSoil.MaterialStrengthIndex <> Constant.MATERIAL_STRENGTH_INDEX.Unsaturated_Soil_Phib AndAlso theSoil.MaterialStrengthIndex <> Constant.MATERIAL_STRENGTH_INDEX.Bedrock Then
                        If blnChecked = True Then
                            ErrorMessage("When using the " & Constant.getSearchMethodName(svDataSource.GlobalModelSettings.SlopeAnalysisSettings.SearchMethod) & " Search Method, only the " & MaterialStrength.GetShearStrengthName(Constant.MATERIAL_STRENGTH_INDEX.Mohr_Coulomb) & " or " & MaterialStrength.GetShearStrengthName(Constant.MATERIAL_STRENGTH_INDEX.Unsaturated_Soil_Phib) & " or " & MaterialStrength.GetShearStrengthName(Constant.MATERIAL_STRENGTH_INDEX.Bedrock) & " " & GlobalSettings.Language.Translate("TR_MaterialType") & " is valid!", strCaption, MessageBoxButtons.OK, MessageBoxIcon.Error)
                        End If
                        Return False
                    End If
                Next theSoil
            End If
        End If
        Return True
    End Function
    ''' <summary>
    ''' SAFE method only. Loads the stress IC's DAT file through LoadStressFile_DAT_ForEVNERA with
    ''' blnMsg False. On failure it shows a load error, adds the TR_AnalyzeSVSOLIDFirst text when
    ''' HasSVFlux is True, and returns False. When SAFE is not selected it returns True without
    ''' loading anything.
    ''' </summary>
    Private Function Check_SAFE(ByVal svDataSource As SYMENIAFrontEndModelSource, ByVal viewTemplate As SYMENIA.View.LanroRenTemplate, Optional ByVal blnEvneRaBatchRun As Boolean = False) As Boolean
        'SYMENIA uses DAT file
        Dim blnChecked As Boolean = True
        Dim strCaption As String = "Project: " & svDataSource.ProjectID & " Model: " & svDataSource.ModelID & " : Checking SAFE"
        If svDataSource.GlobalModelSettings.SlopeAnalysisSettings.blnAnalysisMethodSelected(Constant.METHOD_INDEX.SAFE) = True Then
            Dim theIC As INITIAL_CONDITIONS = svDataSource.InitialCondition(IC_VARIABLE_TYPE.EvneRa_Stress, -1, -1)
            If SlopeUtils.LoadStressFile_DAT_ForEVNERA(svDataSource, viewTemplate, theIC, False, blnEvneRaBatchRun) = False Then
                If blnChecked = True Then
                    If svDataSource.HasSVFlux() Then
                        ErrorMessage(GlobalSettings.Language.Translate("TR_LoadingStressDATFileHasFailedPleaseCheckTheInputData") & Environment.NewLine & Environment.NewLine & GlobalSettings.Language.Translate("TR_AnalyzeSVSOLIDFirst"), strCaption, MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Else
                        ErrorMessage(GlobalSettings.Language.Translate("TR_LoadingStressDATFileHasFailedPleaseCheckTheInputData"), strCaption, MessageBoxButtons.OK, MessageBoxIcon.Error)
                    End If
                End If
                Return False
            End If
        End If
        Return True
    End Function
    ''' <summary>
    ''' Same flow as Check_SAFE for the Kulhawy method, but it passes blnChecked (True) as blnMsg to
    ''' the loader. When both methods are selected, the stress file is requested twice. The second
    ''' request can reuse the structure stored on the slope by the first, if that structure is still
    ''' no older than the file.
    ''' </summary>
    Private Function Check_Kulhawy(ByVal svDataSource As SYMENIAFrontEndModelSource, ByVal viewTemplate As SYMENIA.View.LanroRenTemplate, Optional ByVal blnEvneRaBatchRun As Boolean = False) As Boolean
        'SYMENIA uses DAT file
        Dim blnChecked As Boolean = True
        Dim strCaption As String = "Project: " & svDataSource.ProjectID & " Model: " & svDataSource.ModelID & " : Checking Kulhawy"
        If svDataSource.GlobalModelSettings.SlopeAnalysisSettings.blnAnalysisMethodSelected(Constant.METHOD_INDEX.Kulhawy) = True Then
            Dim theIC As INITIAL_CONDITIONS = svDataSource.InitialCondition(IC_VARIABLE_TYPE.EvneRa_Stress, -1, -1)
            If SlopeUtils.LoadStressFile_DAT_ForEVNERA(svDataSource, viewTemplate, theIC, blnChecked, blnEvneRaBatchRun) = False Then
                If blnChecked = True Then
                    If svDataSource.HasSVFlux() Then
                        ErrorMessage(GlobalSettings.Language.Translate("TR_LoadingStressDATFileHasFailedPleaseCheckTheInputData") & Environment.NewLine & Environment.NewLine & GlobalSettings.Language.Translate("TR_AnalyzeSVSOLIDFirst"), strCaption, MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Else
                        ErrorMessage(GlobalSettings.Language.Translate("TR_LoadingStressDATFileHasFailedPleaseCheckTheInputData"), strCaption, MessageBoxButtons.OK, MessageBoxIcon.Error)
                    End If
                End If
                Return False
            End If
        End If
        Return True
    End Function
    ''' <summary>
    ''' Builds fresh Kulhawy contour settings when none exist, and on every call for coupled models,
    ''' from the stress structure of the 2D or 3D slope. The settings are initialised with the
    ''' variable names, all states, and the write time of the stress file. That time is read under
    ''' Result_Files_Path or, for coupled models, under the output folder.
    ''' Check_KulhawyContourSettingsForNewDATFile later compares the file against this stored time.
    ''' </summary>
    Private Sub Set_KulhawyContourSettings(ByVal svFEDataSource As SYMENIAFrontEndModelSource)
        If svFEDataSource.GlobalModelSettings.SlopeAnalysisSettings.KulhawyContourSetting Is Nothing OrElse svFEDataSource.IsCoupledModel() Then
            Dim theDATFileStructure As Slope_DEF.DATFILESTRUCTURE = Nothing
            ' A non-3D model without slpSlope2D falls through to the 3D slope test.
            If svFEDataSource.SystemType <> GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION AndAlso svFEDataSource.slpSlope2D IsNot Nothing Then
                theDATFileStructure = svFEDataSource.slpSlope2D.DATFileStructure_Stress
            ElseIf svFEDataSource.slpSlope3D IsNot Nothing Then
                theDATFileStructure = svFEDataSource.slpSlope3D.DATFileStructure_Stress
            End If
            ' A structure with no states leaves KulhawyContourSetting untouched, so it can remain
            ' Nothing.
            If theDATFileStructure IsNot Nothing AndAlso theDATFileStructure.AllStatesList IsNot Nothing AndAlso theDATFileStructure.AllStatesList.Count > 0 Then
                svFEDataSource.GlobalModelSettings.SlopeAnalysisSettings.KulhawyContourSetting = New Common.KulhawyContourSettings()
                Dim theIC As INITIAL_CONDITIONS = svFEDataSource.InitialCondition(IC_VARIABLE_TYPE.EvneRa_Stress, -1, -1)
                Dim trnFilePath = svFEDataSource.GlobalModelSettings.Result_Files_Path
                If svFEDataSource.IsCoupledModel() Then
                    trnFilePath = svFEDataSource.GlobalModelSettings.Get_OutputFolderPath()
                End If
                svFEDataSource.GlobalModelSettings.SlopeAnalysisSettings.KulhawyContourSetting.Initialize(svFEDataSource.SystemType, theDATFileStructure.arrVariableNames, theDATFileStructure.AllStatesList, File.GetLastWriteTime(trnFilePath & theIC.ICFile_New))
            End If
        End If
    End Sub
    ''' <summary>
    ''' 2D rapid drawdown only. With the distance option, the final water table is first generated
    ''' from the initial one, and a failure there returns False at once. Then both the initial and
    ''' the final table must have a vertex at or above the ground surface.
    ''' </summary>
    Private Function Check_RapidDrawDown(ByVal objSYMENIAModel As SYMENIA.Model.LanroRenModel) As Boolean
        Dim blnChecked As Boolean = True
        With objSYMENIAModel.svFEModelDataSource
            If .GlobalModelSettings.SlopeAnalysisSettings.blnApplyRapidDrawDown = True AndAlso .SystemType <> GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then
                If .GlobalModelSettings.SlopeAnalysisSettings.blnApplyRapidDrawDownDistance = True Then
                    If Calculate_FinalWT_From_RDDDistance(objSYMENIAModel) = False Then
                        Return False
                    End If
                End If
                If WaterTable_IS_Above_Groundsurface(objSYMENIAModel.svFEModelDataSource) = False Then
                    blnChecked = False
                End If
            End If
        End With
        Return blnChecked
    End Function
    ''' <summary>
    ''' Without probability and sensitivity settings, nothing is checked. Sensitivity needs at least
    ''' one parameter, and two-way sensitivity also needs at least one pair. Probability needs at
    ''' least one probabilistic input, from any of these sources: an in-use soil property, a seismic
    ''' coefficient, 2D supports, line and distributed loads, the tension crack, the water tables,
    ''' piezometric lines, or 3D point loads, distributed loads and supports. Other statistic
    ''' methods pass.
    ''' </summary>
    Private Function Check_SensitivityAndProbability(ByVal svFEDataSource As SYMENIAFrontEndModelSource) As Boolean
        If svFEDataSource.GlobalModelSettings.SlopeAnalysisSettings.ProbabilityAndSensitivitySettings Is Nothing Then
            Return True
        End If
        With svFEDataSource.GlobalModelSettings.SlopeAnalysisSettings
            If .StatisticAnalysisMethod = Constant.STATISTIC_METHOD.Sensitivity Then
                If .ProbabilityAndSensitivitySettings.SensitivityParametersList Is Nothing OrElse .ProbabilityAndSensitivitySettings.SensitivityParametersList.Count = 0 Then
                    ErrorMessage(GlobalSettings.Language.Translate("Sensitivity has been selected, but no material sensitivity parameters are given."), GlobalSettings.Language.Translate("TR_CheckSensitivity"), MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Return False
                End If
                If .ProbabilityAndSensitivitySettings.blnSensitivityTwoway = True Then
                    If .ProbabilityAndSensitivitySettings.TwoWayPairList Is Nothing OrElse .ProbabilityAndSensitivitySettings.TwoWayPairList.Count = 0 Then
                        ErrorMessage(GlobalSettings.Language.Translate("Two way Sensitivity has been selected, but no two way material sensitivity parameters are given."), GlobalSettings.Language.Translate("TR_CheckSensitivity"), MessageBoxButtons.OK, MessageBoxIcon.Error)
                        Return False
                    End If
                End If
            ElseIf .StatisticAnalysisMethod = Constant.STATISTIC_METHOD.Probability Then
                Dim theSoil As OneSoil
                Dim blnProbabilityGiven As Boolean = False
                For i As Integer = 0 To svFEDataSource.SoilInfoList.Count - 1
                    theSoil = svFEDataSource.SoilInfoList(i)
                    ' Only soils applied to at least one region count; unused soils that carry
                    ' probability data are ignored.
                    If theSoil.Get_MaterialAppliedCount(svFEDataSource) > 0 Then
                        If theSoil.ProbStatData IsNot Nothing Then
                            For n As Integer = 0 To theSoil.ProbStatData.TotalNumberProbability() - 1
                                ' A property counts when its probability, random-field or
                                ' user-specified flag is set and the matching parameter object
                                ' exists. The UBound test guards a user-specified flag array
                                ' shorter than TotalNumberProbability. For example, with 8
                                ' properties and a flag array up to index 5, indices 6 and 7 test
                                ' only the first two alternatives.
                                If (theSoil.ProbStatData.blnProbabilityPropertyChecked(n) = True AndAlso theSoil.ProbStatData.ProbabilityParameters(n) IsNot Nothing) OrElse (theSoil.ProbStatData.blnRandomFieldPropertyChecked(n) = True AndAlso theSoil.ProbStatData.RandomFieldParameters(n) IsNot Nothing) OrElse (UBound(theSoil.ProbStatData.blnUserSpecifiedFieldPropertyChecked) >= n AndAlso theSoil.ProbStatData.blnUserSpecifiedFieldPropertyChecked(n) = True AndAlso theSoil.ProbStatData.UserSpecifiedFieldParameters(n) IsNot Nothing) Then
                                    blnProbabilityGiven = True
                                    Exit For
                                End If
                            Next n
                        End If
                    End If
                Next i
                'Advanced Seismic
                If (.EnableAdvancedSeismic AndAlso .SeismicLoad.blnUseConstantPseudoStatic AndAlso
                (.SeismicLoad.Prob_H IsNot Nothing AndAlso .SeismicLoad.Prob_H.include AndAlso .SeismicLoad.SeismicCoefficient_H <> 0.0)) OrElse
                    (.SeismicLoad.Prob_V IsNot Nothing AndAlso .SeismicLoad.Prob_V.include AndAlso .SeismicLoad.SeismicCoefficient_V <> 0.0) OrElse
                        (.EnableAdvancedSeismic AndAlso .SeismicLoad.blnUseSpectralPseudoStatic AndAlso
                        (.SeismicLoad.Prob_Kh0 IsNot Nothing AndAlso .SeismicLoad.Prob_Kh0.include)) Then

                    ' Seismic inputs count in three cases. The first is constant pseudo-static
                    ' under advanced seismic, with Prob_H included and a nonzero horizontal
                    ' coefficient. The second is Prob_V included with a nonzero vertical
                    ' coefficient, which is tested even without advanced seismic. The third is
                    ' spectral pseudo-static under advanced seismic, with Prob_Kh0 included.
                    blnProbabilityGiven = True
                End If
                If svFEDataSource.slpSlope2D IsNot Nothing AndAlso svFEDataSource.slpSlope2D.supportPropertyList IsNot Nothing Then
                    For i As Integer = 0 To svFEDataSource.slpSlope2D.supportPropertyList.Count - 1
                        ' Have_Prob_Parameters is given False for 2D supports here and True for 3D
                        ' supports further down.
                        If svFEDataSource.slpSlope2D.supportPropertyList(i).Have_Prob_Parameters(False) = True Then
                            blnProbabilityGiven = True
                            Exit For
                        End If
                    Next i
                End If
                If svFEDataSource.slpSlope2D IsNot Nothing AndAlso svFEDataSource.slpSlope2D.LineLoadList IsNot Nothing Then
                    For i As Integer = 0 To svFEDataSource.slpSlope2D.LineLoadList.Count - 1
                        If svFEDataSource.slpSlope2D.LineLoadList(i).Have_Prob_Parameters = True Then
                            blnProbabilityGiven = True
                            Exit For
                        End If
                    Next i
                End If
                If svFEDataSource.slpSlope2D IsNot Nothing AndAlso svFEDataSource.slpSlope2D.DistributedLoadList IsNot Nothing Then
                    For i As Integer = 0 To svFEDataSource.slpSlope2D.DistributedLoadList.Count - 1
                        If svFEDataSource.slpSlope2D.DistributedLoadList(i).Have_Prob_Parameters = True Then
                            blnProbabilityGiven = True
                            Exit For
                        End If
                    Next i
                End If
                If svFEDataSource.slpSlope2D IsNot Nothing AndAlso svFEDataSource.slpSlope2D.TensionCracks IsNot Nothing AndAlso svFEDataSource.slpSlope2D.blnTensionCrack = True AndAlso svFEDataSource.slpSlope2D.TensionCracks.Have_Prob_Parameters = True Then
                    blnProbabilityGiven = True
                End If
                If svFEDataSource.WaterTable2DInfoList IsNot Nothing AndAlso svFEDataSource.WaterTable2DInfoList.Count > 0 Then
                    ' Only the first initial and the first final water table are examined, whereas
                    ' every piezometric line is.
                    If DirectCast(svFEDataSource.WaterTable2DInfoList.Item(0), OneFeature).Polyline.Have_Prob_Parameters = True Then
                        blnProbabilityGiven = True
                    End If
                End If
                If svFEDataSource.WaterTable2DInfoList_Final IsNot Nothing AndAlso svFEDataSource.WaterTable2DInfoList_Final.Count > 0 Then
                    If DirectCast(svFEDataSource.WaterTable2DInfoList_Final.Item(0), OneFeature).Polyline.Have_Prob_Parameters = True Then
                        blnProbabilityGiven = True
                    End If
                End If
                If svFEDataSource.Piezoline2DInfoList IsNot Nothing AndAlso svFEDataSource.Piezoline2DInfoList.Count > 0 Then
                    For i As Integer = 0 To svFEDataSource.Piezoline2DInfoList.Count - 1
                        If DirectCast(svFEDataSource.Piezoline2DInfoList.Item(i), OneFeature).Polyline.Have_Prob_Parameters = True Then
                            blnProbabilityGiven = True
                        End If
                    Next i
                End If
                ' Add Selection of 3D 
                If svFEDataSource.slpSlope3D IsNot Nothing AndAlso svFEDataSource.slpSlope3D.PointLoadList IsNot Nothing Then
                    ' 3D point and distributed loads count when probability parameters exist for
                    ' either horizontal direction or for the vertical one.
                    For i As Integer = 0 To svFEDataSource.slpSlope3D.PointLoadList.Count - 1
                        Dim thePointLoad As Slope_DEF.Point_Load_3D = svFEDataSource.slpSlope3D.PointLoadList.Item(i)
                        If thePointLoad.Have_Prob_Parameters_Horizontal = True OrElse thePointLoad.Have_Prob_Parameters_Vertical = True OrElse thePointLoad.Have_Prob_Parameters_Horizontal_y = True Then
                            blnProbabilityGiven = True
                            Exit For
                        End If
                    Next i
                End If
                If svFEDataSource.slpSlope3D IsNot Nothing AndAlso svFEDataSource.slpSlope3D.DistributedLoadList IsNot Nothing Then
                    For i As Integer = 0 To svFEDataSource.slpSlope3D.DistributedLoadList.Count - 1
                        Dim theDistLoad As Slope_DEF.Distributed_Load_3D = svFEDataSource.slpSlope3D.DistributedLoadList.Item(i)
                        If theDistLoad.Have_Prob_Parameters_Horizontal() = True OrElse theDistLoad.Have_Prob_Parameters_Vertical = True OrElse theDistLoad.Have_Prob_Parameters_Horizontal_Y() = True Then
                            blnProbabilityGiven = True
                            Exit For
                        End If
                    Next i
                End If
                If svFEDataSource.slpSlope3D IsNot Nothing AndAlso svFEDataSource.slpSlope3D.SupportPropertyList IsNot Nothing Then
                    For i As Integer = 0 To svFEDataSource.slpSlope3D.SupportPropertyList.Count - 1
                        If svFEDataSource.slpSlope3D.SupportPropertyList(i).Have_Prob_Parameters(True) = True Then
                            blnProbabilityGiven = True
                            Exit For
                        End If
                    Next i
                End If
                If blnProbabilityGiven = False Then
                    If svFEDataSource.slpSlope2D IsNot Nothing AndAlso svFEDataSource.slpSlope2D.TensionCracks IsNot Nothing AndAlso svFEDataSource.slpSlope2D.blnTensionCrack = True AndAlso svFEDataSource.slpSlope2D.TensionCracks.Have_Prob_Parameters = True Then
                        blnProbabilityGiven = True
                    End If
                End If
                ' No probabilistic input was found, so the probability analysis is refused with an
                ' error.
                If blnProbabilityGiven = False Then
                    ErrorMessage(GlobalSettings.Language.Translate("Probability has been selected, but no probability parameters are specified!"), GlobalSettings.Language.Translate("TR_CheckProbability"), MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Return False
                End If
            End If
        End With
        Return True
    End Function
    ''' <summary>
    ''' Validates the pore-water initial condition. File-backed conditions are loaded through
    ''' LoadPWPFile_DAT_ForEVNERA. A load failure returns False, with a generic message only when no
    ''' earlier message was given and blnMultiplePWPMsg is True. Then, by dimension, discrete-point
    ''' conditions need at least three points. Water-surface conditions need the initial or final
    ''' water table that the rapid-drawdown settings require.
    ''' </summary>
    Public Function Check_PWP(ByVal svDataSource As SYMENIAFrontEndModelSource, ByVal viewTemplate As SYMENIA.View.LanroRenTemplate, Optional ByVal blnMultiplePWPMsg As Boolean = True, Optional ByVal blnEvneRaBatchRun As Boolean = False) As Boolean
        'SYMENIA uses DAT file
        With svDataSource
            Dim strCaption As String = "Project: " & .ProjectID & " Model: " & .ModelID & " : Checking PWP"
            Dim theIC As INITIAL_CONDITIONS = .InitialCondition(IC_VARIABLE_TYPE.EvneRa_PWP, -1, -1)
            ' Only file-backed conditions (DAT file, absolute-path DAT or reference link) are
            ' loaded here. Discrete-point and water-surface conditions are checked below without
            ' any file.
            If theIC.ICType = INITIAL_CONDITION_TYPES.DAT_FILE OrElse theIC.ICType = INITIAL_CONDITION_TYPES.ABSOLUTEPATH_DAT_FILE OrElse theIC.ICType = INITIAL_CONDITION_TYPES.REFERENCE_LINK Then
                ' Passed to the loader by reference. It becomes True when the file lookup or the
                ' loader has already shown a message, and that suppresses the generic message
                ' below.
                Dim bln1MsgGiven As Boolean = False 'Flag for User specified file
                If SlopeUtils.LoadPWPFile_DAT_ForEVNERA(svDataSource, viewTemplate, theIC, blnMultiplePWPMsg, bln1MsgGiven, blnEvneRaBatchRun) = False Then
                    If bln1MsgGiven = False Then 'If there is no message given, in previous step then prompt out this message.
                        If blnMultiplePWPMsg = True Then
                            If svDataSource.HasSVFlux() Then
                                ErrorMessage(GlobalSettings.Language.Translate("TR_LoadingPWPDATFileHasFailedPleaseCheckTheInputData") & Environment.NewLine & Environment.NewLine & GlobalSettings.Language.Translate("TR_AnalyzeSVFLUXFirst"), strCaption, MessageBoxButtons.OK, MessageBoxIcon.Error)
                            Else
                                ErrorMessage(GlobalSettings.Language.Translate("TR_LoadingPWPDATFileHasFailedPleaseCheckTheInputData"), strCaption, MessageBoxButtons.OK, MessageBoxIcon.Error)
                            End If
                        End If
                    End If
                    Return False
                End If
            End If

            If svDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.TWO_DIMMENSION Then
                If theIC.ICType = INITIAL_CONDITION_TYPES.DISCRETE_POINTS OrElse theIC.ICType = INITIAL_CONDITION_TYPES.WATERSURFACES_DISCRETE_POINTS Then
                    If theIC.ICVariable = IC_VARIABLE.HEAD OrElse theIC.ICVariable = IC_VARIABLE.PRESSUREHEAD OrElse theIC.ICVariable = IC_VARIABLE.PWP Then
                        ' An nVertex of 2 or fewer fails, because three points are the minimum.
                        If svDataSource.slpSlope2D.DiscretePoints Is Nothing OrElse svDataSource.slpSlope2D.DiscretePoints.nVertex <= 2 Then
                            ErrorMessage(GlobalSettings.Language.Translate("TR_3DiscretePointsAreRequired"), strCaption, MessageBoxButtons.OK, MessageBoxIcon.Error)
                            Return False
                        End If
                        ' Replaces InterWTLineSegments with the zero contour of the discrete-point
                        ' values, extended toward the model sides. It becomes an empty list when
                        ' no contour segment is found.
                        svDataSource.slpSlope2D.InterWTLineSegments = CalculateWTLineBasedOnDiscretePoints(svDataSource)
                    End If
                ElseIf theIC.ICType = INITIAL_CONDITION_TYPES.WATER_SURFACES Then
                    ' No water table and no piezometric line: a warning is shown when
                    ' blnMultiplePWPMsg is True, but the check does not fail.
                    If .Has_WaterTableLine = False AndAlso .Has_PiezometricLine = False Then
                        If blnMultiplePWPMsg = True Then
                            ErrorMessage(GlobalSettings.Language.Translate("TR_TheWaterSurfacesOptionHasBeenSelectedButAWaterTableOrPiezometricSurfaceHasNotBeenAppliedToAnyRegions"), strCaption, MessageBoxButtons.OK, MessageBoxIcon.Error)
                        End If
                    End If
                    ' Rapid drawdown by distance derives the final table from the initial one, so
                    ' the initial table must exist. Drawdown without the distance option instead
                    ' needs an explicitly defined final table.
                    If .GlobalModelSettings.SlopeAnalysisSettings.blnApplyRapidDrawDown = True AndAlso .GlobalModelSettings.SlopeAnalysisSettings.blnApplyRapidDrawDownDistance = True Then
                        If IsNothing(.WaterTable2DInfoList) OrElse .WaterTable2DInfoList.Count = 0 Then
                            ErrorMessage(GlobalSettings.Language.Translate("TheRapidDrawdownOptionHasBeenSelectedButAnInitialWaterTableHasNotBeenDefined"), strCaption, MessageBoxButtons.OK, MessageBoxIcon.Error)
                            Return False
                        End If
                    End If
                    If .GlobalModelSettings.SlopeAnalysisSettings.blnApplyRapidDrawDown = True AndAlso .GlobalModelSettings.SlopeAnalysisSettings.blnApplyRapidDrawDownDistance = False Then
                        If IsNothing(.WaterTable2DInfoList_Final) OrElse .WaterTable2DInfoList_Final.Count = 0 Then
                            ErrorMessage(GlobalSettings.Language.Translate("TheRapidDrawdownOptionHasBeenSelectedButAFinalWaterTableHasNotBeenDefined"), strCaption, MessageBoxButtons.OK, MessageBoxIcon.Error)
                            Return False
                        End If
                    End If
                End If
            Else
                ' 3D discrete points also need three or more points, but no water-table segments
                ' are derived from them here.
                If theIC.ICType = INITIAL_CONDITION_TYPES.DISCRETE_POINTS OrElse theIC.ICType = INITIAL_CONDITION_TYPES.WATERSURFACES_DISCRETE_POINTS Then
                    If svDataSource.slpSlope3D.DiscretePoints Is Nothing OrElse svDataSource.slpSlope3D.DiscretePoints.nVertex <= 2 Then
                        ErrorMessage(GlobalSettings.Language.Translate("TR_3DiscretePointsAreRequired"), strCaption, MessageBoxButtons.OK, MessageBoxIcon.Error)
                        Return False
                    End If
                ElseIf theIC.ICType = INITIAL_CONDITION_TYPES.WATER_SURFACES Then
                    ' In 3D this warning is shown regardless of blnMultiplePWPMsg, and it does not
                    ' fail the check.
                    If .Has_WaterTableLine = False AndAlso .Has_PiezometricLine = False Then
                        ErrorMessage(GlobalSettings.Language.Translate("TR_TheWaterSurfacesOptionHasBeenSelectedButAWaterTableOrPiezometricSurfaceHasNotBeenAppliedToAnyRegions"), strCaption, MessageBoxButtons.OK, MessageBoxIcon.Error)
                    End If
                    If .GlobalModelSettings.SlopeAnalysisSettings.blnApplyRapidDrawDown = True AndAlso .GlobalModelSettings.SlopeAnalysisSettings.blnApplyRapidDrawDownDistance = True Then
                        If IsNothing(.WaterTable3DInfoList) OrElse .WaterTable3DInfoList.Count = 0 Then
                            ErrorMessage(GlobalSettings.Language.Translate("TheRapidDrawdownOptionHasBeenSelectedButAnInitialWaterTableHasNotBeenDefined"), strCaption, MessageBoxButtons.OK, MessageBoxIcon.Error)
                            Return False
                        End If
                    End If
                    If .GlobalModelSettings.SlopeAnalysisSettings.blnApplyRapidDrawDown = True AndAlso .GlobalModelSettings.SlopeAnalysisSettings.blnApplyRapidDrawDownDistance = False Then
                        If IsNothing(.WaterTable3DInfoList_Final) OrElse .WaterTable3DInfoList_Final.Count = 0 Then
                            ErrorMessage(GlobalSettings.Language.Translate("TheRapidDrawdownOptionHasBeenSelectedButAFinalWaterTableHasNotBeenDefined"), strCaption, MessageBoxButtons.OK, MessageBoxIcon.Error)
                            Return False
                        End If
                    End If
                End If
            End If
        End With
        Return True
    End Function
    ''' <summary>
    ''' Computes Omega for each 2D line load and distributed load whose blnSet is True, from its
    ''' orientation, boundary angle, angle-from value and the slip direction, through
    ''' Set_Angle_to_Omega. Loads with blnSet False keep their current Omega.
    ''' </summary>
    Public Sub Finalize_ExternalLoad_Angle(ByVal svDataSource As SYMENIAFrontEndModelSource)
        ' Calculate Angle Omega

        '2d line loads
        If svDataSource.slpSlope2D IsNot Nothing AndAlso svDataSource.slpSlope2D.LineLoadList IsNot Nothing Then
            Dim i As Integer
            Dim theLL As Slope_DEF.LineLoad
            For i = 0 To svDataSource.slpSlope2D.LineLoadList.Count - 1
                theLL = svDataSource.slpSlope2D.LineLoadList.Item(i)
                If theLL.blnSet = True Then
                    theLL.Omega = Set_Angle_to_Omega(theLL.Orientation, theLL.AngleBoundary, theLL.Anglefrom, svDataSource.GlobalModelSettings.SlopeAnalysisSettings.SlipSurfaceDirection)
                End If
                ' Every index is written back, whether set or not, so any change made to theLL
                ' reaches the list slot.
                svDataSource.slpSlope2D.LineLoadList.Item(i) = theLL
            Next i
        End If

        '2D Distributed Line Loads
        If svDataSource.slpSlope2D IsNot Nothing AndAlso svDataSource.slpSlope2D.DistributedLoadList IsNot Nothing Then
            Dim i As Integer
            Dim theDL As Slope_DEF.DistributedLoad
            For i = 0 To svDataSource.slpSlope2D.DistributedLoadList.Count - 1
                theDL = svDataSource.slpSlope2D.DistributedLoadList.Item(i)
                If theDL.blnSet = True Then
                    ' A distributed load whose AngleBoundary is exactly 0.0 uses the first
                    ' BoundaryAngleList entry instead, when the list has one. For example,
                    ' AngleBoundary 0 with a list of 25 and 30 uses 25.
                    If theDL.AngleBoundary = 0.0 AndAlso theDL.BoundaryAngleList IsNot Nothing AndAlso theDL.BoundaryAngleList.Count > 0 Then
                        theDL.Omega = Set_Angle_to_Omega(theDL.Orientation, CSng(theDL.BoundaryAngleList(0)), theDL.Anglefrom, svDataSource.GlobalModelSettings.SlopeAnalysisSettings.SlipSurfaceDirection)
                    Else
                        theDL.Omega = Set_Angle_to_Omega(theDL.Orientation, theDL.AngleBoundary, theDL.Anglefrom, svDataSource.GlobalModelSettings.SlopeAnalysisSettings.SlipSurfaceDirection)
                    End If
                End If
                svDataSource.slpSlope2D.DistributedLoadList.Item(i) = theDL
            Next i
        End If
    End Sub
    ''' <summary>
    ''' Converts a load orientation to the Omega angle in degrees; Left_To_Right takes the first
    ''' value and any other direction the second. With boundary 30 and angle-from 15: normal to
    ''' boundary gives 120 or 60, horizontal gives 180 or 0, vertical gives 90, angle from
    ''' horizontal gives 195 or -15, and angle from boundary gives 225 or -45. An orientation not
    ''' listed falls out of the If chain, and the function returns 0.0.
    ''' </summary>
    Private Function Set_Angle_to_Omega(ByVal loadOrientation As Constant.LOAD_ORIENTATION, ByVal angleBoundary As Double, ByVal angleFrom As Double, ByVal slipDirection As Constant.SLOPE_DIRECTION) As Double
        Try
            With loadOrientation
                If loadOrientation = Constant.LOAD_ORIENTATION.Normal_to_Boundary Then
                    If slipDirection = Constant.SLOPE_DIRECTION.Left_To_Right Then
                        Return 90.0 + angleBoundary
                    Else
                        Return 90.0 - angleBoundary
                    End If
                ElseIf loadOrientation = Constant.LOAD_ORIENTATION.Horizontal Then
                    If slipDirection = Constant.SLOPE_DIRECTION.Left_To_Right Then
                        Return 180.0
                    Else
                        Return 0.0
                    End If
                ElseIf loadOrientation = Constant.LOAD_ORIENTATION.Vertical Then
                    Return 90.0
                ElseIf loadOrientation = Constant.LOAD_ORIENTATION.Angle_from_Horizontal Then
                    If slipDirection = Constant.SLOPE_DIRECTION.Left_To_Right Then
                        Return 180.0 + angleFrom
                    Else
                        Return -angleFrom
                    End If
                ElseIf loadOrientation = Constant.LOAD_ORIENTATION.Angle_from_Boundary Then
                    If slipDirection = Constant.SLOPE_DIRECTION.Left_To_Right Then
                        Return 180.0 + angleFrom + angleBoundary
                    Else
                        Return -(angleFrom + angleBoundary)
                    End If
                End If
            End With
        Catch ex As Exception
            ErrorMessage(ex.ToString(), GlobalSettings.Language.Translate("LineLoadSet_Anlge_to_Omega"), MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Function

    'Remove repeated coord, resort the coord from low to high value
    Public Sub RemoveRedundant(ByVal projX As ArrayList)

        ' Sorts ascending, then keeps a value only when it differs from the last kept value by
        ' more than Constant.EqualLimit. The list is then refilled in place, so the caller reads
        ' the result from projX.
        Dim dtemp As Double

        Dim preX As Double
        Dim projX_sorted As New ArrayList


        'sort in increment order without redundence
        projX.Sort()

        ' Item(0) throws ArgumentOutOfRangeException on an empty list, so callers must pass at
        ' least one value.
        dtemp = projX.Item(0)
        preX = dtemp
        projX_sorted.Add(dtemp)

        ' The first element compares with itself at zero difference and is not added twice.
        ' Example with tolerance t: 0, 0.6t, 1.2t, 1.5t keeps 0 and 1.2t. 0.6t is within t of 0,
        ' and 1.5t is within t of 1.2t, the last kept value.
        For Each dtemp In projX
            If Math.Abs(dtemp - preX) > Constant.EqualLimit Then
                preX = dtemp
                projX_sorted.Add(preX)
            End If
        Next dtemp

        projX.Clear()

        For Each preX In projX_sorted
            projX.Add(preX)
        Next
        projX_sorted.Clear()
    End Sub
    ''' <summary>
    ''' Same algorithm for a typed list. The kept values pass through an untyped ArrayList and are
    ''' unboxed back to Double during the refill. An empty list throws on Item(0).
    ''' </summary>
    Public Sub RemoveRedundant(ByVal projX As List(Of Double))

        Dim dtemp As Double

        Dim preX As Double
        Dim projX_sorted As New ArrayList


        'sort in increment order without redundence
        projX.Sort()

        dtemp = projX.Item(0)
        preX = dtemp
        projX_sorted.Add(dtemp)

        For Each dtemp In projX
            If Math.Abs(dtemp - preX) > Constant.EqualLimit Then
                preX = dtemp
                projX_sorted.Add(preX)
            End If
        Next dtemp

        projX.Clear()

        For Each preX In projX_sorted
            projX.Add(preX)
        Next
        projX_sorted.Clear()
    End Sub
    ''' <summary>
    ''' Keeps the input order and drops a value only when it lies within EqualLimit of the last kept
    ''' value, so only consecutive near-duplicates are removed. Example: 1, 1, 2, 1 becomes 1, 2, 1.
    ''' An empty list throws on Item(0).
    ''' </summary>
    Public Sub RemoveRedundant_not_sorted(ByVal projX As List(Of Double))

        Dim dtemp As Double

        Dim preX As Double
        Dim projX_sorted As New List(Of Double)


        dtemp = projX.Item(0)
        preX = dtemp
        projX_sorted.Add(dtemp)

        For Each dtemp In projX
            If Math.Abs(dtemp - preX) > Constant.EqualLimit Then
                preX = dtemp
                projX_sorted.Add(preX)
            End If
        Next dtemp

        projX.Clear()

        For Each preX In projX_sorted
            projX.Add(preX)
        Next
        projX_sorted.Clear()
    End Sub
    ''' <summary>
    ''' Sorts the points with QuickSortIncr_for_Point2DList, then drops a point when both X and Y
    ''' lie within a fixed 0.001 of the last kept point. Example: (1, 2), (1.0005, 2.0004), (1.0005,
    ''' 2.01) keeps the first and third. An empty list throws on Item(0).
    ''' </summary>
    Public Sub removeRedundant_Point2D(ByRef projX As List(Of SIMPLE_2D_POINT_D))

        Dim pt As SIMPLE_2D_POINT_D
        Dim preX As SIMPLE_2D_POINT_D
        Dim projX_sorted As New List(Of SIMPLE_2D_POINT_D)

        'sort in increment order without redundence
        SYMENIAUtilities.Algorithms.QuickSortIncr_for_Point2DList(projX, 0, projX.Count - 1)

        pt = projX.Item(0)
        preX = pt
        projX_sorted.Add(pt)

        For Each pt In projX
            If Math.Abs(pt.X - preX.X) < 0.001 AndAlso Math.Abs(pt.Y - preX.Y) < 0.001 Then

            Else
                preX = pt
                projX_sorted.Add(preX)
            End If
        Next pt

        projX.Clear()
        For Each preX In projX_sorted
            projX.Add(preX)
        Next
        projX_sorted.Clear()
    End Sub
    ''' <summary>
    ''' Same as removeRedundant_Point2D for region points, but the tolerance is Constant.EqualLimit,
    ''' and a point is kept when either coordinate differs by more than it.
    ''' Calculate_FinalWT_From_RDDDistance relies on it to order and thin the final water-table
    ''' vertices.
    ''' </summary>
    Public Sub removeRedundant_RegionPoint(ByRef projX As List(Of OneRegionPoint))

        Dim pt As OneRegionPoint
        Dim preX As OneRegionPoint
        Dim projX_sorted As New List(Of OneRegionPoint)

        'sort in increment order without redundence
        SYMENIAUtilities.Algorithms.QuickSortIncr_for_RegionPointList(projX, 0, projX.Count - 1)

        pt = projX.Item(0)
        preX = pt
        projX_sorted.Add(pt)

        For Each pt In projX
            If Math.Abs(pt.X - preX.X) > Constant.EqualLimit OrElse Math.Abs(pt.Y - preX.Y) > Constant.EqualLimit Then
                preX = pt
                projX_sorted.Add(preX)
            End If
        Next pt

        projX.Clear()
        For Each preX In projX_sorted
            projX.Add(preX)
        Next
        projX_sorted.Clear()
    End Sub

    'both measured in degree
    Public Function Peltatra_Wilson_c(ByVal SlopeAngle As Double) As Double
        ' Piecewise-linear interpolation through (20, 0.8), (46, 1.7) and (60, 3.0). Angles above
        ' 46 use the upper segment and all others the lower one, and angles outside 20 to 60 are
        ' extrapolated. Example: 30 gives 0.9 / 26 * 10 + 0.8 = 1.146, 50 gives 1.3 / 14 * 4 + 1.7
        ' = 2.071, and 10 gives 0.454.
        Dim x1 As Double
        Dim y1 As Double
        Dim x2 As Double
        Dim y2 As Double

        If SlopeAngle > 46.0 Then
            x1 = 46.0
            y1 = 1.7
            x2 = 60.0
            y2 = 3.0
        Else
            x1 = 20.0
            y1 = 0.8
            x2 = 46.0
            y2 = 1.7
        End If

        Peltatra_Wilson_c = (y2 - y1) / (x2 - x1) * (SlopeAngle - x1) + y1
        Exit Function
    End Function

    ''' <summary>
    ''' Converts the angle to radians and takes its tangent; a tangent of 1 or more gives 2. Below
    ''' that, the log-log line through the constants simplifies to y = ln 2 - ln(tan), so the result
    ''' is 2 / tan. For example, 30 degrees gives 2 / 0.5774 = 3.464. An angle of 0 has tangent 0,
    ''' whose log is negative infinity, so the result is positive infinity.
    ''' </summary>
    Public Function Peltatra_Wilson_n(ByVal SlopeAngle As Double) As Double
        Dim x As Double, y As Double
        Dim x1 As Double, y1 As Double
        Dim x2 As Double, y2 As Double
        Dim theta As Double

        SlopeAngle = (SlopeAngle / 180.0) * Math.PI
        theta = Math.Tan(SlopeAngle)
        If theta >= 1.0 Then
            Peltatra_Wilson_n = 2.0
        Else
            x1 = Math.Log(0.5)
            y1 = Math.Log(1.0)
            x2 = Math.Log(2.0)
            y2 = Math.Log(4.0)
            x = Math.Log(theta)
            y = (x2 - y2) / (y1 - x1) * (x - x1) + y2
            Peltatra_Wilson_n = Math.Exp(y)
        End If
        Exit Function
    End Function

    ''' <summary>
    ''' Attaches the DAT data for theIC to the matching field: water, stress, temperature or
    ''' concentration. When running as EVNERA, a preset PWP or stress structure is reused if it is
    ''' no older than the file and has states; otherwise the file is parsed again.
    ''' </summary>
    Public Function LoadICFile_DAT(ByVal svDataSource As SYMENIAFrontEndModelSource, ByVal viewTemplate As SYMENIA.View.LanroRenTemplate, ByVal theIC As INITIAL_CONDITIONS, ByRef bln1MsgGiven As Boolean, Optional ByVal blnEvneRaBatchRun As Boolean = False) As Boolean
        'DAT format with mesh data
        '2D-DAT file
        Dim strDatFileName As String = ""
        ' The file-name step can show messages and set bln1MsgGiven. A file that does not exist
        ' returns False here without a message.
        If LoadICFile_GetDATFileName(svDataSource, theIC, bln1MsgGiven, strDatFileName, blnEvneRaBatchRun) = False Then Return False
        Dim lastModified As DateTime = File.GetLastWriteTime(strDatFileName)

        Dim theDATFileStructure As New Slope_DEF.DATFILESTRUCTURE()
        Dim presetDATFileStructure_PAP As Slope_DEF.DATFILESTRUCTURE = Nothing
        If GlobalSettings.SoftwareID = GlobalSettings.SYMENIA_SOFTWARE.EVNERA Then
            If svDataSource.SystemType <> GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then
                presetDATFileStructure_PAP = svDataSource.slpSlope2D.DATFileStructure_PAP
            Else
                presetDATFileStructure_PAP = svDataSource.slpSlope3D.DATFileStructure_PAP
            End If
        End If
        ' Outside EVNERA both presets are Nothing, so the file is always parsed again.
        Dim presetDATFileStructure_PWP As Slope_DEF.DATFILESTRUCTURE = If(GlobalSettings.SoftwareID = GlobalSettings.SYMENIA_SOFTWARE.EVNERA, If(svDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION, svDataSource.slpSlope3D.DATFileStructure_PWP, svDataSource.slpSlope2D.DATFileStructure_PWP), Nothing)
        Dim presetDATFileStructure_Stress As Slope_DEF.DATFILESTRUCTURE = If(GlobalSettings.SoftwareID = GlobalSettings.SYMENIA_SOFTWARE.EVNERA, If(svDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION, svDataSource.slpSlope3D.DATFileStructure_Stress, svDataSource.slpSlope2D.DATFileStructure_Stress), Nothing)
        ' A stored structure is reused when it is stamped at or after the file's last write time
        ' and has states. For example, a structure stamped at T is reused for a file written at T
        ' - 5 s. A file rewritten at T + 1 s forces a reparse.
        If theIC.ICProcess = IC_VARIABLE_TYPE.EvneRa_PWP AndAlso presetDATFileStructure_PWP IsNot Nothing AndAlso presetDATFileStructure_PWP.LastModified >= lastModified AndAlso presetDATFileStructure_PWP.AllStatesList IsNot Nothing AndAlso presetDATFileStructure_PWP.AllStatesList.Count > 0 Then
            ''pick up preset DATFileStructure_PWP.
            theDATFileStructure = presetDATFileStructure_PWP
        ElseIf theIC.ICProcess = IC_VARIABLE_TYPE.EvneRa_Stress AndAlso presetDATFileStructure_Stress IsNot Nothing AndAlso presetDATFileStructure_Stress.LastModified >= lastModified AndAlso presetDATFileStructure_Stress.AllStatesList IsNot Nothing AndAlso presetDATFileStructure_Stress.AllStatesList.Count > 0 Then
            ''pick up preset DATFileStructure_Stress.
            theDATFileStructure = presetDATFileStructure_Stress
        Else
            ' The parser fills indices, states and the LastModified stamp on success.
            If SlopeUtils.PopulateDATstructureFromBEMeshDataSource(theIC, strDatFileName, svDataSource, viewTemplate, theDATFileStructure) = False Then
                Return False
            End If
        End If
        ' Guards the state index. With an empty state list, any nonnegative indexState fails this
        ' test, so a file with no states returns False.
        If theDATFileStructure Is Nothing OrElse theDATFileStructure.AllStatesList Is Nothing OrElse theDATFileStructure.indexState > theDATFileStructure.AllStatesList.Count - 1 Then
            Return False
        End If
        ' Selects the last state as the default whatever indexState held before, and this also
        ' applies to a reused stored structure.
        theDATFileStructure.indexState = theDATFileStructure.AllStatesList.Count - 1 'set the default state to be the last state
        ' The structure is attached to the IC slot for its process. A process matching none of the
        ' four families leaves the IC unchanged, but the function still returns True.
        If SYMENIAInitialConditions.Get_ICProcessIsWATERVariable(theIC.ICProcess, theIC.ICVariable) = True Then
            theIC.DATFileStructure_WATER = theDATFileStructure
        ElseIf theIC.ICProcess = IC_VARIABLE_TYPE.SVSolid_Stress OrElse theIC.ICProcess = IC_VARIABLE_TYPE.EvneRa_Stress Then
            theIC.DATFileStructure_Stress = theDATFileStructure
        ElseIf theIC.ICProcess = IC_VARIABLE_TYPE.SVHeat_Temperature Then
            theIC.DATFileStructure_Temperature = theDATFileStructure
        ElseIf theIC.ICProcess = IC_VARIABLE_TYPE.ChemFlux_Concentration Then
            theIC.DATFileStructure_Concentration = theDATFileStructure
        End If
        Return True
    End Function
    ''' <summary>
    ''' Resolves the DAT path for an IC and returns whether that file exists. PWP ICs with SVFlux
    ''' and stress ICs with SVSolid use the plot-titled DAT in the output folder. Absolute-path and
    ''' reference-link ICs use ICAbsolutePath. Other stress ICs look under Result_Files_Path, then
    ''' Source_Files_Path, and the remaining ICs first pass NeedToReLink. bln1MsgGiven suppresses
    ''' repeated extension messages and is set whenever a message was shown.
    ''' </summary>
    Public Function LoadICFile_GetDATFileName(ByVal svDataSource As SYMENIAFrontEndModelSource, ByVal theIC As INITIAL_CONDITIONS, ByRef bln1MsgGiven As Boolean, ByRef strDatFileName As String, Optional ByVal blnEvneRaBatchRun As Boolean = False) As Boolean
        Try
            ' Results produced inside the model replace the IC's own file: PWP when SVFlux is
            ' present, stress when SVSolid is present.
            If (theIC.ICProcess = IC_VARIABLE_TYPE.EvneRa_PWP AndAlso svDataSource.HasSVFlux) OrElse (theIC.ICProcess = IC_VARIABLE_TYPE.EvneRa_Stress AndAlso svDataSource.HasSVSolid) Then
                ' Get_AcuMeshRecord supplies the plot title used as the file name. When it is
                ' Nothing, a title is generated from ModelProcessDetailsList instead.
                Dim thePlotSettings As PLOT_SETTINGS = svDataSource.OutputSettings.Get_AcuMeshRecord
                'correspondent svSolid/svFlux DAT file
                Dim outputFolder As String = svDataSource.GlobalModelSettings.Get_OutputFolderPath()
                ' A 3D SOLROTOR child reads from its parent's output area. The children directory
                ' segment and everything after it are removed, and the last folder name is kept.
                ' Example: root\<children dir>\m1\ becomes root\m1\. A match at position 0 is
                ' ignored.
                If svDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION AndAlso svDataSource.SolrotorMode = SOLROTORModes.Child Then
                    Dim indexChildrenFolder As Integer = outputFolder.IndexOf("\" & SYMENIA.SOLROTOR.SliceExporter.SolrotorChildrenDir)
                    If indexChildrenFolder > 0 Then
                        ' The trailing backslash is stripped first, so LastIndexOf finds the
                        ' separator before the last folder name rather than the final character;
                        ' it is restored afterwards. Without this, root\children\m1\ would keep
                        ' only "\" as its tail.
                        Dim trailSlash As Boolean = outputFolder.EndsWith("\")
                        If trailSlash = True Then
                            outputFolder = outputFolder.TrimEnd("\"c)
                        End If
                        outputFolder = outputFolder.Substring(0, indexChildrenFolder) & outputFolder.Substring(outputFolder.LastIndexOf("\"))

                        If trailSlash = True Then
                            outputFolder = outputFolder & "\"
                        End If
                    End If
                End If
                If Not IsNothing(thePlotSettings) Then
                    strDatFileName = outputFolder & thePlotSettings.Title & ".dat"
                Else ' NOTE: To avoid unseen issues just keep this code, in case thePlotSettings is nothing
                    strDatFileName = outputFolder & SYMENIAOutputSettings.GenerateOutputPlotTitle(svDataSource.ModelProcessDetailsList) & ".dat"
                End If
            Else
                ' For absolute paths, a missing file falls through to the final File.Exists and
                ' returns False without a message. An existing file without .dat anywhere in its
                ' lowercased path is refused with a message.
                If theIC.ICType = INITIAL_CONDITION_TYPES.ABSOLUTEPATH_DAT_FILE OrElse theIC.ICType = INITIAL_CONDITION_TYPES.REFERENCE_LINK Then
                    strDatFileName = theIC.ICAbsolutePath
                    If File.Exists(strDatFileName) Then
                        If strDatFileName.ToLower.Contains(".dat") = False Then
                            If bln1MsgGiven = False Then
                                ErrorMessage(SYMENIAInitialConditions.Get_ICProcessName(theIC.ICProcess, svDataSource.HasGeneralConsolidation, svDataSource.HasSaturatedLargeStrainConsolidation()) & " " & GlobalSettings.Language.Translate("TR_FileDoesNotHaveExtension") & " .dat" & Environment.NewLine & Environment.NewLine & strDatFileName, GlobalSettings.Language.Translate("LoadingFile"), MessageBoxButtons.OK, MessageBoxIcon.Error)
                            End If
                            bln1MsgGiven = True 'incase of ICType.DAT_FILE and ICType.ABSOLUTEPATH_DAT_FILE then the next time through the loop should still not prompt out a message.
                            Return False
                        End If
                    End If
                Else
                    ' Stress files without SVSolid are looked up by the IC's file name, first
                    ' under Result_Files_Path and then under Source_Files_Path. No relink prompt
                    ' is offered for them.
                    If theIC.ICProcess = IC_VARIABLE_TYPE.EvneRa_Stress Then
                        strDatFileName = svDataSource.GlobalModelSettings.Result_Files_Path & theIC.ICFile_New
                        If File.Exists(strDatFileName) = False Then
                            strDatFileName = svDataSource.GlobalModelSettings.Source_Files_Path & theIC.ICFile_New
                        End If
                    Else
                        ' When NeedToReLink returns True, lookup stops with bln1MsgGiven set, so
                        ' the callers add no generic message on top.
                        If GeneralCode.NeedToReLink(svDataSource, theIC.ICOriginalFile_New, theIC.ICFile_New, SYMENIAInitialConditions.Get_ICProcessName(theIC.ICProcess, svDataSource.HasGeneralConsolidation, svDataSource.HasSaturatedLargeStrainConsolidation()) & " File", "Pore-Water > Settings", blnEvneRaBatchRun, True) = True Then
                            bln1MsgGiven = True
                            Return False
                        End If
                        strDatFileName = svDataSource.GlobalModelSettings.Result_Files_Path & theIC.ICFile_New
                        If File.Exists(strDatFileName) = False Then
                            strDatFileName = svDataSource.GlobalModelSettings.Source_Files_Path & theIC.ICFile_New
                        End If
                        If File.Exists(strDatFileName) = True Then
                            If strDatFileName.ToLower.Contains(".dat") = False Then
                                If bln1MsgGiven = False Then
                                    ErrorMessage(SYMENIAInitialConditions.Get_ICProcessName(theIC.ICProcess, svDataSource.HasGeneralConsolidation, svDataSource.HasSaturatedLargeStrainConsolidation()) & " " & GlobalSettings.Language.Translate("TR_FileDoesNotHaveExtension") & " .dat" & Environment.NewLine & Environment.NewLine & strDatFileName, GlobalSettings.Language.Translate("LoadingFile"), MessageBoxButtons.OK, MessageBoxIcon.Error)
                                End If
                                bln1MsgGiven = True
                                Return False
                            End If
                        End If
                    End If
                End If
            End If
            ' Every branch that gets this far returns whether the resolved file exists. An
            ' exception shows its text and returns False.
            Return File.Exists(strDatFileName)
        Catch ex As Exception
            ErrorMessage(ex.ToString, GlobalSettings.Language.Translate("LoadingFile"), MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Loads a DAT file into a temporary model and fills theDATFileStructure. It produces one
    ''' OneState per FEA state of svDataSource, plus the variable names and column indices. A
    ''' structure already stamped at or after the file's write time, and holding states, is returned
    ''' untouched. LastModified is stamped last, so a failed load leaves the structure unstamped,
    ''' and a later call tries again.
    ''' </summary>
    Private Function PopulateDATstructureFromBEMeshDataSource(ByVal theIC As INITIAL_CONDITIONS, ByVal strDatFileName As String, ByVal svDataSource As SYMENIAFrontEndModelSource, ByVal viewTemplate As SYMENIA.View.LanroRenTemplate, ByRef theDATFileStructure As Slope_DEF.DATFILESTRUCTURE) As Boolean
        Dim lstRequiredVariables As New List(Of String)
        ' Both processes request uw. The list is passed to the loader and also decides whether
        ' custom variables are computed below.
        If theIC.ICProcess = IC_VARIABLE_TYPE.EvneRa_PWP Then lstRequiredVariables.Add("uw")
        If theIC.ICProcess = IC_VARIABLE_TYPE.EvneRa_Stress Then lstRequiredVariables.Add("uw")

        Dim DATFileLastModified As DateTime = File.GetLastWriteTime(strDatFileName)
        ' Early exit for a structure that is already current and populated.
        If theDATFileStructure.LastModified >= DATFileLastModified AndAlso theDATFileStructure.AllStatesList IsNot Nothing AndAlso theDATFileStructure.AllStatesList.Count > 0 Then
            Return True
        End If
        Dim tempDatFileModel As New SYMENIA.Model.LanroRenModel()
        If LoadTempFEMBackend(strDatFileName, svDataSource, lstRequiredVariables, tempDatFileModel) = False Then Return False

        Dim bool_var_hp_Required As Boolean = False
        ' When the loaded file has a required variable among its custom variables, the temporary
        ' mesh source is prepared in order. It gets the file name and initialised layers, then
        ' custom variables computed with the model's unit, strain, total-stress and centrifuge
        ' settings, then default contour ranges.
        If lstRequiredVariables.Count > 0 Then
            For i As Integer = 0 To lstRequiredVariables.Count - 1
                If tempDatFileModel.svBEModelDataSource.svBEMeshDataSource.CustomVariableNames.Contains(lstRequiredVariables(i)) Then
                    bool_var_hp_Required = True
                    Exit For
                End If
            Next
        End If

        Dim AcuMeshFEAStateIterationIndex As Integer = -1 'use default acumesh
        If bool_var_hp_Required = True Then
            tempDatFileModel.svBEModelDataSource.svBEMeshDataSource.FileFullName = strDatFileName
            tempDatFileModel.svBEModelDataSource.svBEMeshDataSource.InitializeEachLayer(svDataSource, viewTemplate)
            tempDatFileModel.svBEModelDataSource.svBEMeshDataSource.UpdateAndCalculateCustomVariables(svDataSource.GlobalModelSettings.UnitType, svDataSource.HasLargeStrain, svDataSource.GlobalModelSettings.ModelSettings(svDataSource.GlobalModelSettings.UnitType), svDataSource.HasTotalStressAnalysis, svDataSource.HasCentrifugeAnalysis(), svDataSource.FEAStates, AcuMeshFEAStateIterationIndex, False)
            tempDatFileModel.svBEModelDataSource.svBEMeshDataSource.SetDefaultContourRanges(svDataSource, True)
        End If
        ' Prepares zones in parallel: states run concurrently, and within each state its zones
        ' compute system type, external faces and vertex data. Parallel.ForEach returns only after
        ' all of a state's zones are done, so RecalculateMaxMin sees finished vertex data.
        Parallel.ForEach(Of EntityBase)(svDataSource.FEAStates,
            Sub(states)
                Dim meshFeaState As SYMENIAEntities.AcuMeshFEAState = DirectCast(states, SYMENIAEntities.AcuMeshFEAState)
                Parallel.ForEach(Of EntityBase)(meshFeaState.Collection, Sub(col)
                                                                             Dim meshZoneNode As SYMENIAEntities.ZoneNode = DirectCast(col, SYMENIAEntities.ZoneNode)
                                                                             meshZoneNode.Zone.FindSystemType()
                                                                             meshZoneNode.Zone.FindExternalFaces()
                                                                             meshZoneNode.Zone.CalculateVertexData()
                                                                         End Sub)
                meshFeaState.RecalculateMaxMin()
            End Sub)

        ' States are rebuilt from svDataSource.FEAStates, not from the temporary model, and any
        ' previous state list is replaced.
        theDATFileStructure.AllStatesList = New List(Of OneState)()
        ' Each FEA state is cast to AcuMeshFEAState and its entries to ZoneNode. Timing, stage and
        ' description fields are copied, and each zone's Zone object is added.
        For Each feaState As SYMENIAEntities.AcuMeshFEAState In svDataSource.FEAStates
            Dim dataSourceOneState As New SVSBEMesh.OneState()
            dataSourceOneState.Transient = feaState.Transient
            dataSourceOneState.Time = feaState.Time
            dataSourceOneState.TimeTotal = feaState.TimeTotal
            dataSourceOneState.Stage = feaState.Stage
            dataSourceOneState.StageTotal = feaState.StageTotal
            dataSourceOneState.FriendlyDescription = feaState.FriendlyDescription
            dataSourceOneState.TimeUnit = feaState.TimeUnit
            For Each orgZone As SYMENIAEntities.ZoneNode In feaState.Collection
                ' Zones with no contour variable, on a model with SVFlux, are tried with h and
                ' then with uw as contour variables, using the pastel and blue-brown schemes.
                If orgZone.ContourVariableIndex < 0 AndAlso svDataSource.HasSVFlux() Then
                    tempDatFileModel.svBEModelDataSource.svBEMeshDataSource.TrySetVariableAndColorScheme(orgZone, "h", GeneralDEF.COLOR_SCHEME.PASTELS, False, viewTemplate)
                    tempDatFileModel.svBEModelDataSource.svBEMeshDataSource.TrySetVariableAndColorScheme(orgZone, "uw", GeneralDEF.COLOR_SCHEME.BLUE_BROWN, False, viewTemplate)
                End If
                dataSourceOneState.Add(orgZone.Zone)
            Next
            theDATFileStructure.AllStatesList.Add(dataSourceOneState)
        Next

        ' Indices come from GetVariableIndex. LoadICDATCache2D and LoadICDATCache3D build caches
        ' only for indices other than -1.
        theDATFileStructure.arrVariableNames = tempDatFileModel.svBEModelDataSource.svBEMeshDataSource.VariableNames.ToArray
        theDATFileStructure.indexHp = tempDatFileModel.svBEModelDataSource.svBEMeshDataSource.GetVariableIndex("hp")
        theDATFileStructure.indexH = tempDatFileModel.svBEModelDataSource.svBEMeshDataSource.GetVariableIndex("h")
        theDATFileStructure.indexUw = tempDatFileModel.svBEModelDataSource.svBEMeshDataSource.GetVariableIndex("uw")
        theDATFileStructure.indexSx = tempDatFileModel.svBEModelDataSource.svBEMeshDataSource.GetVariableIndex("sx")
        theDATFileStructure.indexSy = tempDatFileModel.svBEModelDataSource.svBEMeshDataSource.GetVariableIndex("sy")
        theDATFileStructure.indexSxy = tempDatFileModel.svBEModelDataSource.svBEMeshDataSource.GetVariableIndex("sxy")
        theDATFileStructure.indexSz = tempDatFileModel.svBEModelDataSource.svBEMeshDataSource.GetVariableIndex("sz")
        theDATFileStructure.indexSyz = tempDatFileModel.svBEModelDataSource.svBEMeshDataSource.GetVariableIndex("syz")
        theDATFileStructure.indexSxz = tempDatFileModel.svBEModelDataSource.svBEMeshDataSource.GetVariableIndex("sxz")
        theDATFileStructure.indexTe = tempDatFileModel.svBEModelDataSource.svBEMeshDataSource.GetVariableIndex("Te")
        theDATFileStructure.indexC = tempDatFileModel.svBEModelDataSource.svBEMeshDataSource.GetVariableIndex("C")
        theDATFileStructure.LastModified = DATFileLastModified
        Return True
    End Function
    ''' <summary>
    ''' Loads the PWP DAT file into the slope's DATFileStructure_PWP and prepares it for the solver.
    ''' A stored structure for the IC's process that is no older than the file is reused; otherwise
    ''' the file is parsed. The method syncs the per-state selection list and derives a water-table
    ''' trace per state. It then stores the structure and copies in the caches built through
    ''' LoadICDATCache. With no states, it returns False, and a message is shown when blnMsg is
    ''' True.
    ''' </summary>
    Public Function LoadPWPFile_DAT_ForEVNERA(ByVal svDataSource As SYMENIAFrontEndModelSource, ByVal viewTemplate As SYMENIA.View.LanroRenTemplate, ByVal theIC As INITIAL_CONDITIONS, ByVal blnMsg As Boolean, ByRef bln1MsgGiven As Boolean, Optional ByVal blnEvneRaBatchRun As Boolean = False) As Boolean
        Try
            Dim strDatFileName As String = ""
            If SlopeUtils.LoadICFile_GetDATFileName(svDataSource, theIC, bln1MsgGiven, strDatFileName, blnEvneRaBatchRun) = False Then Return False
            Dim lastModified As DateTime = File.GetLastWriteTime(strDatFileName)

            Dim theDATFileStructure As New Slope_DEF.DATFILESTRUCTURE()
            Dim presetDATFileStructure_PAP As Slope_DEF.DATFILESTRUCTURE
            If svDataSource.SystemType <> GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then
                presetDATFileStructure_PAP = svDataSource.slpSlope2D.DATFileStructure_PAP
            Else
                presetDATFileStructure_PAP = svDataSource.slpSlope3D.DATFileStructure_PAP
            End If
            Dim presetDATFileStructure_PWP As Slope_DEF.DATFILESTRUCTURE = If(svDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION, svDataSource.slpSlope3D.DATFileStructure_PWP, svDataSource.slpSlope2D.DATFileStructure_PWP)
            Dim presetDATFileStructure_Stress As Slope_DEF.DATFILESTRUCTURE = If(svDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION, svDataSource.slpSlope3D.DATFileStructure_Stress, svDataSource.slpSlope2D.DATFileStructure_Stress)
            If theIC.ICProcess = IC_VARIABLE_TYPE.EvneRa_PWP AndAlso presetDATFileStructure_PWP IsNot Nothing AndAlso presetDATFileStructure_PWP.LastModified >= lastModified AndAlso presetDATFileStructure_PWP.AllStatesList IsNot Nothing AndAlso presetDATFileStructure_PWP.AllStatesList.Count > 0 Then
                ''pick up preset DATFileStructure_PWP.
                theDATFileStructure = presetDATFileStructure_PWP
            ElseIf theIC.ICProcess = IC_VARIABLE_TYPE.EvneRa_Stress AndAlso presetDATFileStructure_Stress IsNot Nothing AndAlso presetDATFileStructure_Stress.LastModified >= lastModified AndAlso presetDATFileStructure_Stress.AllStatesList IsNot Nothing AndAlso presetDATFileStructure_Stress.AllStatesList.Count > 0 Then
                ''pick up preset DATFileStructure_Stress.
                theDATFileStructure = presetDATFileStructure_Stress
            Else
                If SlopeUtils.PopulateDATstructureFromBEMeshDataSource(theIC, strDatFileName, svDataSource, viewTemplate, theDATFileStructure) = False Then Return False
            End If
            ' The trace lists are created or emptied before refilling, so repeated loads do not
            ' append to earlier traces.
            If svDataSource.SystemType <> GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then
                If theDATFileStructure.WTLineSegmentList Is Nothing Then
                    theDATFileStructure.WTLineSegmentList = New List(Of List(Of Double))
                Else
                    theDATFileStructure.WTLineSegmentList.Clear()
                End If
            Else
                If theDATFileStructure.WTIsosurfacePoints Is Nothing Then
                    theDATFileStructure.WTIsosurfacePoints = New List(Of List(Of SVCommon.Geometry.Vec3))
                Else
                    theDATFileStructure.WTIsosurfacePoints.Clear()
                End If
            End If
            If theDATFileStructure.AllStatesList.Count > 0 Then

                Dim blnIterationSelected As List(Of Boolean)
                If svDataSource.SystemType <> GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then
                    blnIterationSelected = svDataSource.slpSlope2D.IterationsSelected_PWP
                Else
                    blnIterationSelected = svDataSource.slpSlope3D.IterationsSelected_PWP
                End If
                ' The selection list follows the state count. When the counts differ it is
                ' rebuilt: transient problems select every state, steady ones only the last. For
                ' example, four steady states give False, False, False, True. Matching counts keep
                ' the user's choice.
                If blnIterationSelected.Count <> theDATFileStructure.AllStatesList.Count Then
                    If svDataSource.TransientProblem = True Then
                        blnIterationSelected.Clear()
                        For i As Integer = 0 To theDATFileStructure.AllStatesList.Count - 1
                            blnIterationSelected.Add(True)
                        Next i
                    Else
                        blnIterationSelected.Clear()
                        For i As Integer = 0 To theDATFileStructure.AllStatesList.Count - 1
                            blnIterationSelected.Add(i = theDATFileStructure.AllStatesList.Count - 1)
                        Next i
                    End If
                End If

                ' Ends as the index of the last selected state, or 0 when none is selected. It
                ' decides which state's trace becomes InterWTLineSegments.
                Dim selectedStatesIndex As Integer = 0

                Dim theState As OneState = Nothing
                ' Each state's Selected flag is taken from the list, which now has one entry per
                ' state.
                For i As Integer = 0 To theDATFileStructure.AllStatesList.Count - 1
                    theState = theDATFileStructure.AllStatesList.Item(i)
                    theState.Selected = blnIterationSelected(i)
                    theDATFileStructure.AllStatesList.Item(i) = theState
                    If theState.Selected = True Then
                        selectedStatesIndex = i
                    End If
                Next i
                If svDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.TWO_DIMMENSION Then
                    Dim minX As Double
                    Dim maxX As Double
                    Dim minY As Double
                    Dim maxY As Double
                    ' The true model bounds give the minX and maxX that
                    ' CalculateWTLineBasedOnDATFile uses when it extends a trace to a model side.
                    svDataSource.GetTrueModelBoundary(minX, maxX, minY, maxY, True)
                    ' One trace per state, in state order, so WTLineSegmentList(i) matches
                    ' AllStatesList(i). Assign_Internal_WT_LineSegments relies on that to index
                    ' the list by state.
                    For i = 0 To theDATFileStructure.AllStatesList.Count - 1
                        theDATFileStructure.WTLineSegmentList.Add(CalculateWTLineBasedOnDATFile(svDataSource, minX, maxX, minY, maxY, theDATFileStructure.AllStatesList(i), theDATFileStructure.indexUw))
                    Next i

                    'Assign the internal water table segments to the currently selected states
                    ' We can't hold an internal list of water table lines, because not all
                    ' of the states exist simlutaneously. Also, lists can get very big and redundant.
                    Assign_Internal_WT_LineSegments(theDATFileStructure, selectedStatesIndex, svDataSource.slpSlope2D.InterWTLineSegments)
                Else

                    ' 3D: for every state, the uw = 0 isosurface of each zone is computed through
                    ' a temporary ZoneNode and Isosurfaces pair. The three corners of each
                    ' resulting triangle are appended, and one point list is stored per state.
                    For i = 0 To theDATFileStructure.AllStatesList.Count - 1

                        Dim wtPointsList As New List(Of SVCommon.Geometry.Vec3)
                        Dim onestate3d As OneState = theDATFileStructure.AllStatesList(i)

                        ' run isosurface from nodes
                        For j As Integer = 0 To onestate3d.Count - 1
                            Dim oneZone As Zoned = onestate3d.Item(j)
                            ' Populate 
                            If oneZone IsNot Nothing Then
                                ' A one-element array holds the single contour level. Its default
                                ' value 0.0 places the isosurface at uw = 0.
                                Dim contourLimitArray = New Double(0) {}
                                Dim isoSurface = New SYMENIA.SYMENIAEntities.ZoneNode(-1, "tempZone", oneZone)
                                Dim isoSurfaceNode = New SYMENIAEntities.Isosurfaces(-1, "tempIsosurface")
                                isoSurfaceNode.TargetZoneEntity = isoSurface
                                ' The isosurface is computed on the zone's uw column.
                                isoSurfaceNode.ContourVariableIndex = theDATFileStructure.indexUw
                                isoSurfaceNode.UseLocalContourSettings = True
                                isoSurfaceNode.PerVariableLocalContourData = New List(Of SYMENIAEntities.ZoneNode.ContourVariableInformation) ' Fix #398
                                ' One contour entry per zone variable, so the list can be indexed
                                ' by indexUw.
                                For idxVar = 0 To oneZone.Variables.Count - 1
                                    isoSurfaceNode.PerVariableLocalContourData.Add(New SYMENIAEntities.ZoneNode.ContourVariableInformation())
                                Next
                                isoSurfaceNode.PerVariableLocalContourData(theDATFileStructure.indexUw).Populate(contourLimitArray)
                                isoSurfaceNode.RecalculateIsosurfaces()
                                For k As Integer = 0 To isoSurfaceNode.ContourFill.Count - 1
                                    Dim tmp = isoSurfaceNode.ContourFill.Item(k)
                                    wtPointsList.Add(New SYMENIA.CalroTec.Geometry.Vec3(tmp.X0, tmp.Y0, tmp.Z0))
                                    wtPointsList.Add(New SYMENIA.CalroTec.Geometry.Vec3(tmp.X1, tmp.Y1, tmp.Z1))
                                    wtPointsList.Add(New SYMENIA.CalroTec.Geometry.Vec3(tmp.X2, tmp.Y2, tmp.Z2))
                                Next
                            End If
                        Next

                        ' An empty list is still added for a state without isosurface triangles,
                        ' which keeps the lists aligned with the states.
                        theDATFileStructure.WTIsosurfacePoints.Add(wtPointsList)

                    Next
                End If

                ' The structure is stored on the slope before LoadICDATCache runs. Under the
                ' EVNERA software ID, LoadICFile_DAT inside it can reuse this stored structure
                ' when its stamp is current. The water caches built there are then copied state by
                ' state. This relies on the IC's water structure having at least as many states as
                ' this one.
                If svDataSource.SystemType <> GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then
                    svDataSource.slpSlope2D.DATFileStructure_PWP = theDATFileStructure
                    If SlopeUtils.LoadICDATCache(svDataSource, viewTemplate, theIC) = False Then Return False
                    For i = 0 To theDATFileStructure.AllStatesList.Count - 1
                        theDATFileStructure.AllStatesList(i).VariableLookupCache2D = theIC.DATFileStructure_WATER.AllStatesList(i).VariableLookupCache2D
                    Next i
                Else
                    svDataSource.slpSlope3D.DATFileStructure_PWP = theDATFileStructure
                    If SlopeUtils.LoadICDATCache(svDataSource, viewTemplate, theIC) = False Then Return False
                    For i = 0 To theDATFileStructure.AllStatesList.Count - 1
                        theDATFileStructure.AllStatesList(i).VariableLookupCache3D = theIC.DATFileStructure_WATER.AllStatesList(i).VariableLookupCache3D
                    Next i
                End If
                Return True
            Else
                ' No states: the selection list is cleared, and control falls through to the no-uw
                ' message.
                If svDataSource.SystemType <> GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then
                    svDataSource.slpSlope2D.IterationsSelected_PWP.Clear()
                Else
                    svDataSource.slpSlope3D.IterationsSelected_PWP.Clear()
                End If
            End If
            If blnMsg = True Then
                ErrorMessage(GlobalSettings.Language.Translate("NoFilesWereFoundContainingUwAnalyzeTheSVFluxComponentOfTheModelToGenerateTheUwFiles"), GlobalSettings.Language.Translate("ReadMultiplePWPFiles"), MessageBoxButtons.OK, MessageBoxIcon.Error)
                bln1MsgGiven = True
            End If
            Return False
        Catch ex As Exception
            ErrorMessage(ex.ToString(), GlobalSettings.Language.Translate("ReadMultiplePWPFiles"), MessageBoxButtons.OK, MessageBoxIcon.Error)
            bln1MsgGiven = True
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Reads the data file into objTempDATFile through BEMeshDataFileLoader with the required
    ''' variable names. Any exception becomes a generic read-error message and a False result.
    ''' </summary>
    Private Function LoadTempFEMBackend(strDataFileName As String, svDataSource As SYMENIAFrontEndModelSource, lstRequiredVariables As List(Of String), ByRef objTempDATFile As SYMENIA.Model.LanroRenModel) As Boolean
        Try
            Dim loader As New SVSBEMesh.BEMeshDataFileLoader(objTempDATFile)
            Return loader.ReadDataFile(svDataSource, strDataFileName, lstRequiredVariables, False)
        Catch ex As Exception
            ErrorMessage(GlobalSettings.Language.Translate("ErrorInReadingDataFile"), GlobalSettings.SoftwareName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Builds per-state interpolation caches for file-backed ICs. It loads the file through
    ''' LoadICFile_DAT, picks the IC structure for its process and hands it to the 2D or 3D builder.
    ''' Water ICs must expose one of hp, uw or h; otherwise an error is shown and False is returned.
    ''' Other IC types return True without doing anything.
    ''' </summary>
    Public Function LoadICDATCache(ByVal svDataSource As SYMENIAFrontEndModelSource, ByVal viewTemplate As SYMENIA.View.LanroRenTemplate, ByRef theIC As INITIAL_CONDITIONS) As Boolean
        If theIC.ICType = INITIAL_CONDITION_TYPES.DAT_FILE OrElse theIC.ICType = INITIAL_CONDITION_TYPES.ABSOLUTEPATH_DAT_FILE OrElse theIC.ICType = INITIAL_CONDITION_TYPES.REFERENCE_LINK Then
            ' A literal False is passed for bln1MsgGiven, so earlier messages do not suppress the
            ' ones shown during this load.
            If SlopeUtils.LoadICFile_DAT(svDataSource, viewTemplate, theIC, False) = False Then Return False
            Dim theDATFileStructure As Slope_DEF.DATFILESTRUCTURE = New Slope_DEF.DATFILESTRUCTURE
            If SYMENIAInitialConditions.Get_ICProcessIsWATERVariable(theIC.ICProcess, theIC.ICVariable) = True Then
                ' -1 means none of the water variables was found in the structure.
                If theIC.GetDatFileStructure_WATERIndex() = -1 Then
                    ErrorMessage(GlobalSettings.Language.Translate("TR_InvalidDATFileSpecification") & ": Initial " & SYMENIAInitialConditions.Get_ICInTermsOfVariableName(theIC.ICVariable) & Environment.NewLine & Environment.NewLine & GlobalSettings.Language.Translate("TR_OneofTheseWaterVariablesMustBePresentintheDATFile") & " - hp,uw,h", GlobalSettings.Language.Translate("LoadingFile"), MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Return False
                Else
                    theDATFileStructure = theIC.DATFileStructure_WATER
                End If
            ElseIf theIC.ICProcess = IC_VARIABLE_TYPE.SVSolid_Stress OrElse theIC.ICProcess = IC_VARIABLE_TYPE.EvneRa_Stress Then
                theDATFileStructure = theIC.DATFileStructure_Stress
            ElseIf theIC.ICProcess = IC_VARIABLE_TYPE.SVHeat_Temperature Then
                theDATFileStructure = theIC.DATFileStructure_Temperature
            ElseIf theIC.ICProcess = IC_VARIABLE_TYPE.ChemFlux_Concentration Then
                theDATFileStructure = theIC.DATFileStructure_Concentration
            End If
            ' One-dimensional and other system types get no cache from this method.
            If svDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.TWO_DIMMENSION Then
                LoadICDATCache2D(theIC, theDATFileStructure)
            ElseIf svDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then
                LoadICDATCache3D(theIC, theDATFileStructure)
            End If
        End If
        Return True
    End Function
    ''' <summary>
    ''' Builds one ElevationCache per state and needed variable over the state's x-y bounding box,
    ''' feeds every element into it, and stores it in VariableLookupCache2D at its variable column.
    ''' Water ICs cache the water variable. Stress ICs cache the water variable if present, plus sx,
    ''' sy, sz and sxy when found. Temperature and concentration ICs cache Te or C. Bounds and array
    ''' size come from zone 0, so every state needs at least one zone.
    ''' </summary>
    Public Sub LoadICDATCache2D(ByRef theIC As INITIAL_CONDITIONS, ByVal theDATFileStructure As Slope_DEF.DATFILESTRUCTURE)
        Dim allStatesBoundaries() As BoundingBox2d = New BoundingBox2d(theDATFileStructure.AllStatesList.Count - 1) {}

        ' Set up bounding boxes for each of the states to initialize the cache.

        For i = 0 To theDATFileStructure.AllStatesList.Count - 1
            Dim theOneState As OneState = theDATFileStructure.AllStatesList.Item(i)
            theOneState.RecalculateMaxMin()

            allStatesBoundaries(i) = New BoundingBox2d()
            ' The coordinate columns are the first zone's IndexX and IndexY, and the min and max
            ' over the state span the box. For example, x from 0 to 120 and y from -5 to 40 give
            ' that rectangle.
            allStatesBoundaries(i).Combine(theOneState.VariableMin(theOneState(0).IndexX), theOneState.VariableMin(theOneState(0).IndexY))
            allStatesBoundaries(i).Combine(theOneState.VariableMax(theOneState(0).IndexX), theOneState.VariableMax(theOneState(0).IndexY))
            ' One slot per variable of the first zone; slots for variables without a cache stay
            ' Nothing.
            ReDim theOneState.VariableLookupCache2D(theOneState(0).Variables.Count - 1)
        Next i

        ' Set up a cache for each state, each variable will be cacheed in a separate step.

        Dim pwpCache(theDATFileStructure.AllStatesList.Count - 1) As ElevationCache
        Dim hpCache(theDATFileStructure.AllStatesList.Count - 1) As ElevationCache
        Dim sxCache(theDATFileStructure.AllStatesList.Count - 1) As ElevationCache
        Dim syCache(theDATFileStructure.AllStatesList.Count - 1) As ElevationCache
        Dim szCache(theDATFileStructure.AllStatesList.Count - 1) As ElevationCache
        Dim sxyCache(theDATFileStructure.AllStatesList.Count - 1) As ElevationCache
        Dim teCache(theDATFileStructure.AllStatesList.Count - 1) As ElevationCache
        Dim ccacheCache(theDATFileStructure.AllStatesList.Count - 1) As ElevationCache
        ' Caches exist only for variables that the process needs and the file contains. The rest
        ' stay Nothing and are skipped by the fill and store loops.
        For i = 0 To theDATFileStructure.AllStatesList.Count - 1
            If SYMENIAInitialConditions.Get_ICProcessIsWATERVariable(theIC.ICProcess, theIC.ICVariable) = True Then
                ' Water variables all in the water DAT file ...
                pwpCache(i) = New ElevationCache(allStatesBoundaries(i).MinX, allStatesBoundaries(i).MaxX, allStatesBoundaries(i).MinY, allStatesBoundaries(i).MaxY)
            ElseIf theIC.ICProcess = IC_VARIABLE_TYPE.SVSolid_Stress OrElse theIC.ICProcess = IC_VARIABLE_TYPE.EvneRa_Stress Then
                ' The water column index comes from the IC, not from theDATFileStructure, and the
                ' same IC index is used again when the cache is stored.
                If theIC.GetDatFileStructure_WATERIndex() <> -1 Then
                    pwpCache(i) = New ElevationCache(allStatesBoundaries(i).MinX, allStatesBoundaries(i).MaxX, allStatesBoundaries(i).MinY, allStatesBoundaries(i).MaxY)
                End If
                If theDATFileStructure.indexSx <> -1 Then
                    sxCache(i) = New ElevationCache(allStatesBoundaries(i).MinX, allStatesBoundaries(i).MaxX, allStatesBoundaries(i).MinY, allStatesBoundaries(i).MaxY)
                End If
                If theDATFileStructure.indexSy <> -1 Then
                    syCache(i) = New ElevationCache(allStatesBoundaries(i).MinX, allStatesBoundaries(i).MaxX, allStatesBoundaries(i).MinY, allStatesBoundaries(i).MaxY)
                End If
                If theDATFileStructure.indexSz <> -1 Then
                    szCache(i) = New ElevationCache(allStatesBoundaries(i).MinX, allStatesBoundaries(i).MaxX, allStatesBoundaries(i).MinY, allStatesBoundaries(i).MaxY)
                End If
                If theDATFileStructure.indexSxy <> -1 Then
                    sxyCache(i) = New ElevationCache(allStatesBoundaries(i).MinX, allStatesBoundaries(i).MaxX, allStatesBoundaries(i).MinY, allStatesBoundaries(i).MaxY)
                End If
            ElseIf theIC.ICProcess = IC_VARIABLE_TYPE.SVHeat_Temperature Then
                If theDATFileStructure.indexTe <> -1 Then
                    teCache(i) = New ElevationCache(allStatesBoundaries(i).MinX, allStatesBoundaries(i).MaxX, allStatesBoundaries(i).MinY, allStatesBoundaries(i).MaxY)
                End If
            ElseIf theIC.ICProcess = IC_VARIABLE_TYPE.ChemFlux_Concentration Then
                If theDATFileStructure.indexC <> -1 Then
                    ccacheCache(i) = New ElevationCache(allStatesBoundaries(i).MinX, allStatesBoundaries(i).MaxX, allStatesBoundaries(i).MinY, allStatesBoundaries(i).MaxY)
                End If
            End If
        Next i
        ' Loop over all the elements, all states, and load the cache for each of the variables
        Dim theZone As Zoned
        ' w is the state, i the zone and j the element. LoadOneValueCache takes the zone and then
        ' the element, in that order.
        For w = 0 To theDATFileStructure.AllStatesList.Count - 1
            Dim theOneState As OneState = theDATFileStructure.AllStatesList.Item(w)
            For i = 0 To theOneState.Count - 1
                theZone = theOneState.Item(i)
                For j = 0 To theZone.ElementCount - 1
                    If pwpCache(w) IsNot Nothing Then
                        LoadOneValueCache(theOneState, i, j, theIC.GetDatFileStructure_WATERIndex(), pwpCache(w))
                    End If
                    If sxCache(w) IsNot Nothing Then
                        LoadOneValueCache(theOneState, i, j, theDATFileStructure.indexSx, sxCache(w))
                    End If
                    If syCache(w) IsNot Nothing Then
                        LoadOneValueCache(theOneState, i, j, theDATFileStructure.indexSy, syCache(w))
                    End If
                    If szCache(w) IsNot Nothing Then
                        LoadOneValueCache(theOneState, i, j, theDATFileStructure.indexSz, szCache(w))
                    End If
                    If sxyCache(w) IsNot Nothing Then
                        LoadOneValueCache(theOneState, i, j, theDATFileStructure.indexSxy, sxyCache(w))
                    End If
                    If teCache(w) IsNot Nothing Then
                        LoadOneValueCache(theOneState, i, j, theDATFileStructure.indexTe, teCache(w))
                    End If
                    If ccacheCache(w) IsNot Nothing Then
                        LoadOneValueCache(theOneState, i, j, theDATFileStructure.indexC, ccacheCache(w))
                    End If
                Next j
            Next i
        Next w
        ' Assign the caches into the datasource structure and clean up memory
        For w = 0 To theDATFileStructure.AllStatesList.Count - 1
            Dim theOneState As OneState = theDATFileStructure.AllStatesList.Item(w)
            ' Each cache is stored at the column it was built from, so a later lookup by variable
            ' index finds it, as RenderOneNodeDAT does.
            If pwpCache(w) IsNot Nothing Then
                theOneState.VariableLookupCache2D(theIC.GetDatFileStructure_WATERIndex()) = pwpCache(w)
            End If
            If sxCache(w) IsNot Nothing Then
                theOneState.VariableLookupCache2D(theDATFileStructure.indexSx) = sxCache(w)
            End If
            If syCache(w) IsNot Nothing Then
                theOneState.VariableLookupCache2D(theDATFileStructure.indexSy) = syCache(w)
            End If
            If szCache(w) IsNot Nothing Then
                theOneState.VariableLookupCache2D(theDATFileStructure.indexSz) = szCache(w)
            End If
            If sxyCache(w) IsNot Nothing Then
                theOneState.VariableLookupCache2D(theDATFileStructure.indexSxy) = sxyCache(w)
            End If
            If teCache(w) IsNot Nothing Then
                theOneState.VariableLookupCache2D(theDATFileStructure.indexTe) = teCache(w)
            End If
            If ccacheCache(w) IsNot Nothing Then
                theOneState.VariableLookupCache2D(theDATFileStructure.indexC) = ccacheCache(w)
            End If
        Next w
    End Sub
    ''' <summary>
    ''' 3D counterpart of LoadICDATCache2D, using a TetrahedronLerpCache over each state's x-y-z
    ''' box. Stress ICs here also cache syz and sxz. As in 2D, bounds and slot counts come from each
    ''' state's first zone.
    ''' </summary>
    Public Sub LoadICDATCache3D(ByRef theIC As INITIAL_CONDITIONS, ByVal theDATFileStructure As Slope_DEF.DATFILESTRUCTURE)
        Dim allStatesBoundaries(theDATFileStructure.AllStatesList.Count - 1) As BoundingBox3d
        ' Set up bounding boxes for each of the states to initialize the cache.
        For i = 0 To theDATFileStructure.AllStatesList.Count - 1
            Dim theOneState As OneState = theDATFileStructure.AllStatesList.Item(i)
            ' Ranges are recalculated before VariableMin and VariableMax are read, so the box
            ' reflects the zones' current data.
            theOneState.RecalculateMaxMin()
            allStatesBoundaries(i) = New BoundingBox3d()
            allStatesBoundaries(i).Combine(theOneState.VariableMin(theOneState(0).IndexX), theOneState.VariableMin(theOneState(0).IndexY), theOneState.VariableMin(theOneState(0).IndexZ))
            allStatesBoundaries(i).Combine(theOneState.VariableMax(theOneState(0).IndexX), theOneState.VariableMax(theOneState(0).IndexY), theOneState.VariableMax(theOneState(0).IndexZ))
            ReDim theOneState.VariableLookupCache3D(theOneState(0).Variables.Count - 1)
        Next i
        ' Set up a cache for each state, each variable will be cached in a separate step.
        Dim pwpCache(theDATFileStructure.AllStatesList.Count - 1) As TetrahedronLerpCache
        Dim sxCache(theDATFileStructure.AllStatesList.Count - 1) As TetrahedronLerpCache
        Dim syCache(theDATFileStructure.AllStatesList.Count - 1) As TetrahedronLerpCache
        Dim szCache(theDATFileStructure.AllStatesList.Count - 1) As TetrahedronLerpCache
        Dim sxyCache(theDATFileStructure.AllStatesList.Count - 1) As TetrahedronLerpCache
        Dim syzCache(theDATFileStructure.AllStatesList.Count - 1) As TetrahedronLerpCache
        Dim sxzCache(theDATFileStructure.AllStatesList.Count - 1) As TetrahedronLerpCache

        Dim teCache(theDATFileStructure.AllStatesList.Count - 1) As TetrahedronLerpCache
        Dim cCache(theDATFileStructure.AllStatesList.Count - 1) As TetrahedronLerpCache
        For i = 0 To theDATFileStructure.AllStatesList.Count - 1
            If SYMENIAInitialConditions.Get_ICProcessIsWATERVariable(theIC.ICProcess, theIC.ICVariable) = True Then
                ' Water variables all in the water DAT file ...
                pwpCache(i) = New TetrahedronLerpCache(allStatesBoundaries(i).MinX, allStatesBoundaries(i).MaxX, allStatesBoundaries(i).MinY, allStatesBoundaries(i).MaxY, allStatesBoundaries(i).MinZ, allStatesBoundaries(i).MaxZ)
            ElseIf theIC.ICProcess = IC_VARIABLE_TYPE.SVSolid_Stress OrElse theIC.ICProcess = IC_VARIABLE_TYPE.EvneRa_Stress Then
                If theIC.GetDatFileStructure_WATERIndex() <> -1 Then
                    pwpCache(i) = New TetrahedronLerpCache(allStatesBoundaries(i).MinX, allStatesBoundaries(i).MaxX, allStatesBoundaries(i).MinY, allStatesBoundaries(i).MaxY, allStatesBoundaries(i).MinZ, allStatesBoundaries(i).MaxZ)
                End If
                If theDATFileStructure.indexSx <> -1 Then
                    sxCache(i) = New TetrahedronLerpCache(allStatesBoundaries(i).MinX, allStatesBoundaries(i).MaxX, allStatesBoundaries(i).MinY, allStatesBoundaries(i).MaxY, allStatesBoundaries(i).MinZ, allStatesBoundaries(i).MaxZ)
                End If
                If theDATFileStructure.indexSy <> -1 Then
                    syCache(i) = New TetrahedronLerpCache(allStatesBoundaries(i).MinX, allStatesBoundaries(i).MaxX, allStatesBoundaries(i).MinY, allStatesBoundaries(i).MaxY, allStatesBoundaries(i).MinZ, allStatesBoundaries(i).MaxZ)
                End If
                If theDATFileStructure.indexSz <> -1 Then
                    szCache(i) = New TetrahedronLerpCache(allStatesBoundaries(i).MinX, allStatesBoundaries(i).MaxX, allStatesBoundaries(i).MinY, allStatesBoundaries(i).MaxY, allStatesBoundaries(i).MinZ, allStatesBoundaries(i).MaxZ)
                End If
                If theDATFileStructure.indexSxy <> -1 Then
                    sxyCache(i) = New TetrahedronLerpCache(allStatesBoundaries(i).MinX, allStatesBoundaries(i).MaxX, allStatesBoundaries(i).MinY, allStatesBoundaries(i).MaxY, allStatesBoundaries(i).MinZ, allStatesBoundaries(i).MaxZ)
                End If
                If theDATFileStructure.indexSyz <> -1 Then
                    syzCache(i) = New TetrahedronLerpCache(allStatesBoundaries(i).MinX, allStatesBoundaries(i).MaxX, allStatesBoundaries(i).MinY, allStatesBoundaries(i).MaxY, allStatesBoundaries(i).MinZ, allStatesBoundaries(i).MaxZ)
                End If
                If theDATFileStructure.indexSxz <> -1 Then
                    sxzCache(i) = New TetrahedronLerpCache(allStatesBoundaries(i).MinX, allStatesBoundaries(i).MaxX, allStatesBoundaries(i).MinY, allStatesBoundaries(i).MaxY, allStatesBoundaries(i).MinZ, allStatesBoundaries(i).MaxZ)
                End If
            ElseIf theIC.ICProcess = IC_VARIABLE_TYPE.SVHeat_Temperature Then
                If theDATFileStructure.indexTe <> -1 Then
                    teCache(i) = New TetrahedronLerpCache(allStatesBoundaries(i).MinX, allStatesBoundaries(i).MaxX, allStatesBoundaries(i).MinY, allStatesBoundaries(i).MaxY, allStatesBoundaries(i).MinZ, allStatesBoundaries(i).MaxZ)
                End If
            ElseIf theIC.ICProcess = IC_VARIABLE_TYPE.ChemFlux_Concentration Then
                If theDATFileStructure.indexC <> -1 Then
                    cCache(i) = New TetrahedronLerpCache(allStatesBoundaries(i).MinX, allStatesBoundaries(i).MaxX, allStatesBoundaries(i).MinY, allStatesBoundaries(i).MaxY, allStatesBoundaries(i).MinZ, allStatesBoundaries(i).MaxZ)
                End If
            End If
        Next i
        ' Loop over all the elements, all states, and load the cache for each of the variables
        Dim theZone As Zoned
        For w = 0 To theDATFileStructure.AllStatesList.Count - 1
            Dim theOneState As OneState = theDATFileStructure.AllStatesList.Item(w)
            For i = 0 To theOneState.Count - 1
                theZone = theOneState.Item(i)
                For j = 0 To theZone.ElementCount - 1
                    If pwpCache(w) IsNot Nothing Then
                        LoadOneValueCache(theOneState, i, j, theIC.GetDatFileStructure_WATERIndex(), pwpCache(w))
                    End If
                    If sxCache(w) IsNot Nothing Then
                        LoadOneValueCache(theOneState, i, j, theDATFileStructure.indexSx, sxCache(w))
                    End If
                    If syCache(w) IsNot Nothing Then
                        LoadOneValueCache(theOneState, i, j, theDATFileStructure.indexSy, syCache(w))
                    End If
                    If szCache(w) IsNot Nothing Then
                        LoadOneValueCache(theOneState, i, j, theDATFileStructure.indexSz, szCache(w))
                    End If
                    If sxyCache(w) IsNot Nothing Then
                        LoadOneValueCache(theOneState, i, j, theDATFileStructure.indexSxy, sxyCache(w))
                    End If
                    If syzCache(w) IsNot Nothing Then
                        LoadOneValueCache(theOneState, i, j, theDATFileStructure.indexSyz, syzCache(w))
                    End If
                    If sxzCache(w) IsNot Nothing Then
                        LoadOneValueCache(theOneState, i, j, theDATFileStructure.indexSxz, sxzCache(w))
                    End If
                    If teCache(w) IsNot Nothing Then
                        LoadOneValueCache(theOneState, i, j, theDATFileStructure.indexTe, teCache(w))
                    End If
                    If cCache(w) IsNot Nothing Then
                        LoadOneValueCache(theOneState, i, j, theDATFileStructure.indexC, cCache(w))
                    End If
                Next j
            Next i
        Next w
        ' Assign the caches into the datasource structure and clean up memory
        For w = 0 To theDATFileStructure.AllStatesList.Count - 1
            Dim theOneState As OneState = theDATFileStructure.AllStatesList.Item(w)
            If pwpCache(w) IsNot Nothing Then
                theOneState.VariableLookupCache3D(theIC.GetDatFileStructure_WATERIndex()) = pwpCache(w)
            End If
            If sxCache(w) IsNot Nothing Then
                theOneState.VariableLookupCache3D(theDATFileStructure.indexSx) = sxCache(w)
            End If
            If syCache(w) IsNot Nothing Then
                theOneState.VariableLookupCache3D(theDATFileStructure.indexSy) = syCache(w)
            End If
            If szCache(w) IsNot Nothing Then
                theOneState.VariableLookupCache3D(theDATFileStructure.indexSz) = szCache(w)
            End If
            If sxyCache(w) IsNot Nothing Then
                theOneState.VariableLookupCache3D(theDATFileStructure.indexSxy) = sxyCache(w)
            End If
            If syzCache(w) IsNot Nothing Then
                theOneState.VariableLookupCache3D(theDATFileStructure.indexSyz) = syzCache(w)
            End If
            If sxzCache(w) IsNot Nothing Then
                theOneState.VariableLookupCache3D(theDATFileStructure.indexSxz) = sxzCache(w)
            End If
            If teCache(w) IsNot Nothing Then
                theOneState.VariableLookupCache3D(theDATFileStructure.indexTe) = teCache(w)
            End If
            If cCache(w) IsNot Nothing Then
                theOneState.VariableLookupCache3D(theDATFileStructure.indexC) = cCache(w)
            End If
        Next w
    End Sub
    ''' <summary>
    ''' Adds element i of zone j to a 2D cache. Quadrilaterals are split along the node 0 to node 2
    ''' diagonal into triangles (0, 1, 2) and (0, 2, 3); other elements use their first three nodes.
    ''' Each vertex passes columns 0 and 1 as x and y and indexVar as the value, and the element
    ''' index tags the triangles. Example: quad nodes a, b, c, d give triangles a-b-c and a-c-d.
    ''' </summary>
    Public Sub LoadOneValueCache(ByVal state As SVSBEMesh.OneState, ByVal j As Integer, ByVal i As Integer, ByVal indexVar As Integer, ByRef cache As ElevationCache)
        Dim tempElement As Zoned = state(j)
        Dim nodes As Integer() = tempElement.Nodes(i, 0, If(tempElement.ElementType = Zoned.ELEMENT_TYPE.QUADRILATERAL, 4, 3))

        cache.AddTriangle(tempElement.Datum(nodes(0), 0), tempElement.Datum(nodes(0), 1), tempElement.Datum(nodes(0), indexVar),
                            tempElement.Datum(nodes(1), 0), tempElement.Datum(nodes(1), 1), tempElement.Datum(nodes(1), indexVar),
                            tempElement.Datum(nodes(2), 0), tempElement.Datum(nodes(2), 1), tempElement.Datum(nodes(2), indexVar), i)
        If tempElement.ElementType = Zoned.ELEMENT_TYPE.QUADRILATERAL AndAlso nodes.Count > 3 Then
            cache.AddTriangle(tempElement.Datum(nodes(0), 0), tempElement.Datum(nodes(0), 1), tempElement.Datum(nodes(0), indexVar),
            tempElement.Datum(nodes(2), 0), tempElement.Datum(nodes(2), 1), tempElement.Datum(nodes(2), indexVar),
            tempElement.Datum(nodes(3), 0), tempElement.Datum(nodes(3), 1), tempElement.Datum(nodes(3), indexVar), i)
        End If
    End Sub
    ''' <summary>
    ''' 3D version: element i of zone j becomes one tetrahedron built from its first four nodes.
    ''' Columns 0, 1 and 2 are x, y and z, and the element index tags it.
    ''' </summary>
    Public Sub LoadOneValueCache(ByVal state As SVSBEMesh.OneState, ByVal j As Integer, ByVal i As Integer, ByVal indexVar As Integer, ByRef cache As TetrahedronLerpCache)
        Dim tempElement As Zoned = state(j)
        Dim nodes As Integer() = tempElement.Nodes(i, 0, 4)

        cache.AddTetrahedron(tempElement.Datum(nodes(0), 0), tempElement.Datum(nodes(0), 1), tempElement.Datum(nodes(0), 2), tempElement.Datum(nodes(0), indexVar),
            tempElement.Datum(nodes(1), 0), tempElement.Datum(nodes(1), 1), tempElement.Datum(nodes(1), 2), tempElement.Datum(nodes(1), indexVar),
            tempElement.Datum(nodes(2), 0), tempElement.Datum(nodes(2), 1), tempElement.Datum(nodes(2), 2), tempElement.Datum(nodes(2), indexVar),
            tempElement.Datum(nodes(3), 0), tempElement.Datum(nodes(3), 1), tempElement.Datum(nodes(3), 2), tempElement.Datum(nodes(3), indexVar), i)
    End Sub
    ''' <summary>
    ''' Reads a whitespace-separated FLAC3D text export directly. Node rows give a number, x, y, z,
    ''' six stress values, uw, then the tempSigmaM and tempC values. Zone rows hold 33 numbers, and
    ''' each becomes a hexahedral ConvexPolyhedronElement carrying the values of one node. All zones
    ''' form a single OneState whose block lookup cache is also given to
    ''' theIC.DATFileStructure_Stress.
    ''' </summary>
    Public Sub LoadICDATCache3D_FromFLACDAT(ByVal strDatFileName As String, ByRef theIC As INITIAL_CONDITIONS, ByVal theDATFileStructure As Slope_DEF.DATFILESTRUCTURE)
        Dim tempNodeOrder As New List(Of Integer)
        Dim numNodes As Integer = 0

        Dim tempNodes As New List(Of Vec3)
        Dim tempSigmaXX As New List(Of Double)
        Dim tempSigmaYY As New List(Of Double)
        Dim tempSigmaZZ As New List(Of Double)
        Dim tempSigmaXY As New List(Of Double)
        Dim tempSigmaYZ As New List(Of Double)
        Dim tempSigmaZX As New List(Of Double)
        Dim tempUw As New List(Of Double)
        Dim tempSigmaM As New List(Of Double)
        Dim tempC As New List(Of Double)

        Dim tempZones As New List(Of SYMENIA.Model.BlockModel.PolyhedralModel(Of Double()).ConvexPolyhedronElement)


        ' Create a poor man's parser to read the new FLAC3D data files.
        Using datFileStream = New IO.FileStream(strDatFileName, IO.FileMode.Open, IO.FileAccess.Read, IO.FileShare.Read)
            Using datReader = New IO.StreamReader(datFileStream)
                ' The first line is read and discarded.
                Dim line As String = datReader.ReadLine
                ' Read mesh data
                line = datReader.ReadLine ' Mesh data header (cheating) and store off each of the data ranges.
                ' Node rows end at the first line that does not start with a digit; that line is
                ' treated as the zone header.
                While Char.IsDigit(line(0))
                    Dim columns = line.Split({" "}, StringSplitOptions.RemoveEmptyEntries)
                    Dim nodeNumber As Integer = Integer.Parse(columns(0))
                    Dim x_coord As Double = Double.Parse(columns(1))
                    Dim y_coord As Double = Double.Parse(columns(2))
                    Dim z_coord As Double = Double.Parse(columns(3))
                    ' numNodes keeps the highest node number seen, which sizes the number-to-row
                    ' map. Node numbers are 1-based.
                    numNodes = Math.Max(numNodes, nodeNumber)
                    tempNodes.Add(New Vec3(x_coord, y_coord, z_coord))
                    tempNodeOrder.Add(nodeNumber)
                    tempSigmaXX.Add(Double.Parse(columns(4)))
                    tempSigmaYY.Add(Double.Parse(columns(5)))
                    tempSigmaZZ.Add(Double.Parse(columns(6)))
                    tempSigmaXY.Add(Double.Parse(columns(7)))
                    tempSigmaYZ.Add(Double.Parse(columns(8)))
                    tempSigmaZX.Add(Double.Parse(columns(9)))
                    tempUw.Add(Double.Parse(columns(10)))
                    tempSigmaM.Add(Double.Parse(columns(11)))
                    tempC.Add(Double.Parse(columns(12)))

                    line = datReader.ReadLine
                End While
                ' Read zone data, note they've written the node numberings in zone orders, which doesn't 
                ' make too much sense, so we'll pick that off explictly.
                Dim tempNodeIndex = New Integer(numNodes - 1) {} ' array with the tempNode array position of each of the node indices.
                ' Maps node number n to its row through tempNodeIndex(n - 1). Example: rows
                ' numbered 3, 1, 2 give tempNodeIndex = {1, 2, 0}.
                For i = 0 To tempNodeOrder.Count - 1
                    tempNodeIndex(tempNodeOrder(i) - 1) = i
                Next
                ' next look for zones 
                Dim tempZone(0 To 32) As Double ' Temp array to hold this one line of data
                ' The header line is skipped; this reads the first zone row.
                line = datReader.ReadLine ' zone data header ... in this test data we know each zone is a single line.
                While Not (datReader.EndOfStream) AndAlso Char.IsDigit(line(0))
                    Dim columns = line.Split({" "c}, StringSplitOptions.RemoveEmptyEntries)
                    For i = 0 To tempZone.Length - 1
                        tempZone(i) = Double.Parse(columns(i))
                    Next
                    ' convert from FLAC to SYMENIA ordering

                    ' Element NP1   X1   Y1   Z1   NP2   X2   Y2   Z2   NP3   X3   Y3     
                    '         Z3   NP4   X4   Y4   Z4   NP5   X5   Y5   Z5

                    '         NP6   X6   Y6   Z6   NP7   X7   Y7   Z7   NP8   X8   Y8   Z8

                    ' NP1, NP2, NP3, NP4, NP5, NP6, NP7 NP8 counter clockwise from bottom left
                    ' front face (1, 5, 8, 4), right face (2, 3, 7, 6), top face / face 4 (3, 4, 8, 7), back face (2, 6, 5, 1), left face (1, 4, 3, 2), bottom (5, 6, 7, 8)

                    ' NM1 NM5 NM8 NM4   NM2 NM6 NM7 NM3
                    ' F_FRONT F_RIGHT F_TOP F_BACK F_LEFT F_BOTTOM

                    Dim loVert As New Vec3(tempZone(2), tempZone(3), tempZone(4))
                    Dim hiU As New Vec3(tempZone(6), tempZone(7), tempZone(8))
                    Dim hiV As New Vec3(tempZone(18), tempZone(19), tempZone(20))
                    Dim o1 As New Vec3(tempZone(10), tempZone(11), tempZone(12))
                    Dim o2 As New Vec3(tempZone(14), tempZone(15), tempZone(16))
                    Dim hiW As New Vec3(tempZone(26), tempZone(27), tempZone(28))
                    Dim o3 As New Vec3(tempZone(30), tempZone(31), tempZone(32))
                    Dim o4 As New Vec3(tempZone(22), tempZone(23), tempZone(24))
                    ' Corners are taken from groups 1, 2, 5, 3, 4, 7, 8 and 6 of the row and
                    ' passed to MakeHexahedron in that order.
                    Dim tempHex = SYMENIA.Model.BlockModel.PolyhedralModel(Of Double()).ConvexPolyhedronElement.MakeHexahedron(loVert, hiU, hiV, o1, o2, hiW, o3, o4)
                    ' The zone's values come from a single node: the one whose number equals the
                    ' row's first column, found through tempNodeIndex.
                    Dim nodeIdx As Integer = tempNodeIndex(CInt(tempZone(0)) - 1)
                    ' Data order is uw, the three normal stresses, then tempSigmaXY, tempSigmaYZ,
                    ' tempSigmaZX, tempSigmaM and tempC.
                    tempHex.Data = {tempUw(nodeIdx), tempSigmaXX(nodeIdx), tempSigmaYY(nodeIdx), tempSigmaZZ(nodeIdx), tempSigmaXY(nodeIdx),
                                         tempSigmaYZ(nodeIdx), tempSigmaZX(nodeIdx), tempSigmaM(nodeIdx), tempC(nodeIdx)}
                    tempZones.Add(tempHex)
                    If Not (datReader.EndOfStream) Then
                        line = datReader.ReadLine
                    End If
                End While
            End Using
        End Using


        ' NP1, NP2, NP3, NP4, NP5, NP6, NP7 NP8 counter clockwise, 
        ' front face (1, 5, 8, 4), right face (2, 3, 7, 6), top face / face 4 (3, 4, 8, 7), back face (2, 6, 5, 1), left 
        ' NM1 NM5 NM8 NM4   NM2 NM6 NM7 NM3
        ' F_FRONT F_RIGHT F_TOP F_BACK F_LEFT F_BOTTOM

        ' Now add the zones into there corresponding structures
        theDATFileStructure.arrVariableNames = New String() {
                    "PWP", "Sx", "Sy", "Sz", "Sxy", "Sxz", "Syz"}
        ' The FLAC3D path produces exactly one state.
        Dim tempState As New OneState()

        ' All zones go into one PolyhedralModel used as the block lookup cache.
        ' LoadStressFile_DAT_ForEVNERA copies VariableBlockLookupCache3D onto the slope's states
        ' when no tetrahedron cache exists.
        tempState.VariableBlockLookupCache3D = New SYMENIA.Model.BlockModel.PolyhedralModel(Of Double())(tempZones)
        theDATFileStructure.AllStatesList = New List(Of OneState) From {tempState}
        ' theIC.DATFileStructure_Stress must already be set. LoadStressFile_DAT_ForEVNERA assigns
        ' it before calling here.
        theIC.DATFileStructure_Stress.AllStatesList = theDATFileStructure.AllStatesList
        ' Fixed positions within each zone's Data array: uw at 0 and the normal stresses at 1 to
        ' 3, matching the order written above.
        theDATFileStructure.indexUw = 0
        theDATFileStructure.indexSx = 1
        theDATFileStructure.indexSy = 2
        theDATFileStructure.indexSz = 3
        theDATFileStructure.indexSxy = 4
        theDATFileStructure.indexSxz = 5
        theDATFileStructure.indexSyz = 6
        theDATFileStructure.indexC = 7
        theDATFileStructure.indexTe = 8
    End Sub
    ''' <summary>
    ''' Drops all four DAT structures of a file-backed IC, so the next load parses again. Other IC
    ''' types are left alone.
    ''' </summary>
    Public Sub ClearICDAT(ByRef theIC As INITIAL_CONDITIONS)
        If theIC.ICType = INITIAL_CONDITION_TYPES.DAT_FILE OrElse theIC.ICType = INITIAL_CONDITION_TYPES.ABSOLUTEPATH_DAT_FILE OrElse theIC.ICType = INITIAL_CONDITION_TYPES.REFERENCE_LINK Then
            theIC.DATFileStructure_WATER = Nothing
            theIC.DATFileStructure_Stress = Nothing
            theIC.DATFileStructure_Temperature = Nothing
            theIC.DATFileStructure_Concentration = Nothing
        End If
    End Sub
    ''' <summary>
    ''' Interpolates an IC value at a point from the selected state's cache. 3D uses the tetrahedron
    ''' cache, vertical 1D the state-stress helper on y, and other types the 2D elevation cache. A
    ''' failed lookup either returns False or throws, depending on the helper and its message flag.
    ''' </summary>
    Public Function RenderOneNodeDAT(ByVal objSYMENIAModel As SYMENIA.Model.LanroRenModel, ByVal theIC As INITIAL_CONDITIONS, ByVal x As Double, ByVal y As Double, ByVal z As Double, ByRef value As Double) As Boolean
        value = 0.0
        Dim theDATFileStructure As Slope_DEF.DATFILESTRUCTURE = Nothing
        Dim indexVar As Integer = -1
        ' HEAD and PWP share the water structure and its water column, and TEMPERATURE uses the
        ' temperature column. Other variables leave indexVar at -1 and reach the throw below.
        If theIC.ICVariable = IC_VARIABLE.HEAD OrElse theIC.ICVariable = IC_VARIABLE.PWP Then
            theDATFileStructure = theIC.DATFileStructure_WATER
            indexVar = theIC.GetDatFileStructure_WATERIndex
        ElseIf theIC.ICVariable = IC_VARIABLE.TEMPERATURE Then
            theDATFileStructure = theIC.DATFileStructure_Temperature
            indexVar = theIC.GetDatFileStructure_TemperatureIndex
        End If
        If theDATFileStructure IsNot Nothing AndAlso theDATFileStructure.AllStatesList IsNot Nothing AndAlso theDATFileStructure.indexState < theDATFileStructure.AllStatesList.Count AndAlso indexVar <> -1 Then
            If objSYMENIAModel.svFEModelDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then
                ' The cache used is the one stored at indexVar on the selected state.
                If SlopeUtils.Get_NodeValueFromDAT_3D(objSYMENIAModel.svFEModelDataSource, theIC, theDATFileStructure.AllStatesList(theDATFileStructure.indexState).VariableLookupCache3D(indexVar), x, y, z, value) = False Then
                    Return False
                End If
            ElseIf objSYMENIAModel.svFEModelDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_V Then
                Dim tmpY = y
                ' Vertical 1D reads the selected state through StateStress.GetStresses_aState_1D_V
                ' at height y. It throws on failure instead of returning False.
                If SVSBEMesh.StateStress.GetStresses_aState_1D_V(tmpY, 0, value, theDATFileStructure.AllStatesList(theDATFileStructure.indexState), theDATFileStructure.indexSy, indexVar) = False Then
                    Throw New InvalidExpressionException(GlobalSettings.Language.Translate("TR_InitialConditionsValueNotInterpolatedFromDATFile") & ": Initial " & SYMENIAInitialConditions.Get_ICInTermsOfVariableName(theIC.ICVariable))
                End If
            Else
                If SlopeUtils.Get_NodeValueFromDAT_2D(
                    theIC,
                    theDATFileStructure.AllStatesList(theDATFileStructure.indexState).VariableLookupCache2D(indexVar),
                    x,
                    y,
                    value
                                ) = False Then
                    Return False
                End If
            End If
        Else
            Throw New InvalidExpressionException(GlobalSettings.Language.Translate("TR_InvalidDATFileSpecification") & ": Initial " & SYMENIAInitialConditions.Get_ICInTermsOfVariableName(theIC.ICVariable))
        End If

        Return True
    End Function

    ''' <summary>
    ''' Tries the cache at a 0.001 tolerance, then at 0.005. NaN after both tries, including when no
    ''' cache exists, throws when blnMsg is True and returns False otherwise; value is then left as
    ''' NaN.
    ''' </summary>
    Public Function Get_NodeValueFromDAT_2D(theIC As INITIAL_CONDITIONS, cache As ElevationCache, x As Double, y As Double, ByRef value As Double, Optional blnMsg As Boolean = True) As Boolean
        value = Double.NaN
        ' Read the cache at up to two different resolutions ...
        If cache IsNot Nothing Then value = cache.GetElevationAtPoint(x, y, 0.001) ' This tolerance scale mmay need to be revised in V8u3
        ' NaN, whether it is the initial value or a miss from the cache, triggers the wider retry.
        If Double.IsNaN(value) Then
            If cache IsNot Nothing Then value = cache.GetElevationAtPoint(x, y, 0.005) ' This tolerance scale mmay need to be revised in V8u3
            If Double.IsNaN(value) Then
                If blnMsg = True Then
                    Throw New InvalidExpressionException(GlobalSettings.Language.Translate("TR_InitialConditionsValueNotInterpolatedFromDATFile") & ": Initial " & SYMENIAInitialConditions.Get_ICInTermsOfVariableName(theIC.ICVariable))
                Else
                    Return False
                End If
            End If
        End If
        Return True
    End Function
    ''' <summary>
    ''' Same two-pass lookup in 3D, but the second tolerance scales with the model: 1% of the
    ''' smallest bounding-box extent. Example: a 200 x 50 x 80 box gives 0.5.
    ''' </summary>
    Public Function Get_NodeValueFromDAT_3D(datasource As SYMENIAFrontEndModelSource, theIC As INITIAL_CONDITIONS, cache As TetrahedronLerpCache, x As Double, y As Double, z As Double, ByRef value As Double, Optional blnMsg As Boolean = True) As Boolean
        value = Double.NaN
        Dim closestDistance As Double = 0.0
        Dim minModelDelta As Double = 1.0
        ' Without a model bounding box, minModelDelta stays 1.0, which makes the wide tolerance
        ' 0.01.
        If datasource.BoundingBox IsNot Nothing Then
            minModelDelta = Math.Min(Math.Min(datasource.BoundingBox.DeltaX, datasource.BoundingBox.DeltaY), datasource.BoundingBox.DeltaZ)
        End If
        ' Read the cache at up to two different resolutions ...
        Dim wideTolerance As Double

        If cache IsNot Nothing Then value = cache.GetValueAtPoint(x, y, z, 0.001, closestDistance)

        wideTolerance = minModelDelta * 0.01
        ' Retries at the wide tolerance when 0.001 finds nothing. Throws when blnMsg is True;
        ' otherwise returns False.
        If Double.IsNaN(value) Then
            If cache IsNot Nothing Then value = cache.GetValueAtPoint(x, y, z, wideTolerance, closestDistance)
            If Double.IsNaN(value) Then
                If blnMsg = True Then
                    Throw New InvalidExpressionException(GlobalSettings.Language.Translate("TR_InitialConditionsValueNotInterpolatedFromDATFile") & ": Initial " & SYMENIAInitialConditions.Get_ICInTermsOfVariableName(theIC.ICVariable))
                Else
                    Return False
                End If
            End If
        End If
        Return True
    End Function
    ''' <summary>
    ''' Counts the True entries of IterationsSelected_PWP on the 2D slope, or on the 3D slope for
    ''' other system types.
    ''' </summary>
    Public Function GetIterationsSelectedCount_PWP(ByVal objSYMENIAModel As SYMENIA.Model.LanroRenModel) As Integer
        Dim counterIterSelected As Integer = 0
        If objSYMENIAModel.svFEModelDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.TWO_DIMMENSION Then
            ' The count is 0 when the PWP structure or its state list is missing, even if the
            ' selection list has True entries.
            If objSYMENIAModel.svFEModelDataSource.slpSlope2D.DATFileStructure_PWP IsNot Nothing AndAlso objSYMENIAModel.svFEModelDataSource.slpSlope2D.DATFileStructure_PWP.AllStatesList IsNot Nothing Then
                For i As Integer = 0 To objSYMENIAModel.svFEModelDataSource.slpSlope2D.IterationsSelected_PWP.Count - 1
                    If objSYMENIAModel.svFEModelDataSource.slpSlope2D.IterationsSelected_PWP(i) = True Then
                        counterIterSelected += 1
                    End If
                Next i
            End If
        Else
            If objSYMENIAModel.svFEModelDataSource.slpSlope3D.DATFileStructure_PWP IsNot Nothing AndAlso objSYMENIAModel.svFEModelDataSource.slpSlope3D.DATFileStructure_PWP.AllStatesList IsNot Nothing Then
                For i As Integer = 0 To objSYMENIAModel.svFEModelDataSource.slpSlope3D.IterationsSelected_PWP.Count - 1
                    If objSYMENIAModel.svFEModelDataSource.slpSlope3D.IterationsSelected_PWP(i) = True Then
                        counterIterSelected += 1
                    End If
                Next i
            End If
        End If
        Return counterIterSelected
    End Function
    ''' <summary>
    ''' Stress counterpart of GetIterationsSelectedCount_PWP, with the same guard on the stored
    ''' stress structure.
    ''' </summary>
    Public Function GetIterationsSelectedCount_Stress(ByVal objSYMENIAModel As SYMENIA.Model.LanroRenModel) As Integer
        Dim counterIterSelected As Integer = 0
        If objSYMENIAModel.svFEModelDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.TWO_DIMMENSION Then
            If objSYMENIAModel.svFEModelDataSource.slpSlope2D.DATFileStructure_Stress IsNot Nothing AndAlso objSYMENIAModel.svFEModelDataSource.slpSlope2D.DATFileStructure_Stress.AllStatesList IsNot Nothing Then
                For i As Integer = 0 To objSYMENIAModel.svFEModelDataSource.slpSlope2D.IterationsSelected_Stress.Count - 1
                    If objSYMENIAModel.svFEModelDataSource.slpSlope2D.IterationsSelected_Stress(i) = True Then
                        counterIterSelected += 1
                    End If
                Next i
            End If
        Else
            If objSYMENIAModel.svFEModelDataSource.slpSlope3D.DATFileStructure_Stress IsNot Nothing AndAlso objSYMENIAModel.svFEModelDataSource.slpSlope3D.DATFileStructure_Stress.AllStatesList IsNot Nothing Then
                For i As Integer = 0 To objSYMENIAModel.svFEModelDataSource.slpSlope3D.IterationsSelected_Stress.Count - 1
                    If objSYMENIAModel.svFEModelDataSource.slpSlope3D.IterationsSelected_Stress(i) = True Then
                        counterIterSelected += 1
                    End If
                Next i
            End If
        End If
        Return counterIterSelected
    End Function
    ''' <summary>
    ''' Returns a selected state index: in 2D the highest selected index, scanning from the end,
    ''' otherwise the lowest. With no selection, or an empty list, it returns 0, the same value as
    ''' selecting the first state. Example: False, True, False, True gives 3 in 2D and 1 otherwise.
    ''' </summary>
    Public Function GetIterationSelected_PWP(ByVal objSYMENIAModel As SYMENIA.Model.LanroRenModel) As Integer
        If objSYMENIAModel.svFEModelDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.TWO_DIMMENSION Then
            For i As Integer = objSYMENIAModel.svFEModelDataSource.slpSlope2D.IterationsSelected_PWP.Count - 1 To 0 Step -1
                If objSYMENIAModel.svFEModelDataSource.slpSlope2D.IterationsSelected_PWP(i) = True Then
                    Return i
                End If
            Next i
        Else
            For i As Integer = 0 To objSYMENIAModel.svFEModelDataSource.slpSlope3D.IterationsSelected_PWP.Count - 1
                If objSYMENIAModel.svFEModelDataSource.slpSlope3D.IterationsSelected_PWP(i) = True Then
                    Return i
                End If
            Next i
        End If
        Return 0
    End Function
    ''' <summary>
    ''' Stress counterpart, with the same scan directions and the same fallback to 0.
    ''' </summary>
    Public Function GetIterationSelected_Stress(ByVal objSYMENIAModel As SYMENIA.Model.LanroRenModel) As Integer
        If objSYMENIAModel.svFEModelDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.TWO_DIMMENSION Then
            For i As Integer = objSYMENIAModel.svFEModelDataSource.slpSlope2D.IterationsSelected_Stress.Count - 1 To 0 Step -1
                If objSYMENIAModel.svFEModelDataSource.slpSlope2D.IterationsSelected_Stress(i) = True Then
                    Return i
                End If
            Next i
        Else
            For i As Integer = 0 To objSYMENIAModel.svFEModelDataSource.slpSlope3D.IterationsSelected_Stress.Count - 1
                If objSYMENIAModel.svFEModelDataSource.slpSlope3D.IterationsSelected_Stress(i) = True Then
                    Return i
                End If
            Next i
        End If
        Return 0
    End Function

    ''' <summary>
    ''' Points InterWTLineSegments at the trace stored for stateIndex; the list object is shared,
    ''' not copied. Missing data or an index past the end returns False and leaves the argument
    ''' unchanged.
    ''' </summary>
    Public Function Assign_Internal_WT_LineSegments(ByVal theDATFileStructure As Slope_DEF.DATFILESTRUCTURE, ByVal stateIndex As Integer, ByRef InterWTLineSegments As List(Of Double)) As Boolean
        If theDATFileStructure IsNot Nothing AndAlso theDATFileStructure.WTLineSegmentList IsNot Nothing AndAlso stateIndex < theDATFileStructure.WTLineSegmentList.Count Then
            InterWTLineSegments = theDATFileStructure.WTLineSegmentList(stateIndex)
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Builds one state's 2D water-table polyline as a flat list of x1, y1, x2, y2 segments: the
    ''' sorted uw = 0 contour, optionally extended by a horizontal segment at each end. An end is
    ''' extended only when it lies inside the slope limit's x range and near an upper ground-surface
    ''' edge, and only toward the side that probes outside the model. No contour gives an empty
    ''' list.
    ''' </summary>
    Private Function CalculateWTLineBasedOnDATFile(ByVal svDataSource As SYMENIAFrontEndModelSource, ByVal minX As Double, ByVal maxX As Double, ByVal minY As Double, ByVal maxY As Double, ByVal aState As SVSBEMesh.OneState, ByVal indexUw As Integer) As List(Of Double)

        Dim contourData As List(Of Double) = Nothing

        ' aState.Count is passed as the region count, so every zone of the state is traced.
        If aState IsNot Nothing AndAlso CalculateWaterTableLine_BasedOnDATFile(aState, indexUw, aState.Count, contourData) Then

            Dim xs, ys, xe, ye As Double

            ' Chooses the free end of the first segment. If its second x matches the next
            ' segment's first x within 0.0001, the chain continues there, so the start is the
            ' first point; otherwise the start is the second point.
            If IsWithinTolerance(contourData(2), contourData(4), 0.0001) Then
                xs = contourData(0)
                ys = contourData(1)
            Else
                xs = contourData(2)
                ys = contourData(3)
            End If

            Dim cdCnt = contourData.Count
            ' cdCnt - 4 and cdCnt - 6 are the last segment's first x and the previous segment's
            ' second x. A match means the chain continues into the last segment, so its second
            ' point is the end.
            If IsWithinTolerance(contourData(cdCnt - 4), contourData(cdCnt - 6), 0.0001) Then
                xe = contourData(cdCnt - 2)
                ye = contourData(cdCnt - 1)
            Else
                xe = contourData(cdCnt - 4)
                ye = contourData(cdCnt - 3)
            End If

            Dim slopeXstart As Double
            Dim slopeXend As Double

            ' The x range runs from firstPtL to SecondPtR when the second limit is used, else to
            ' firstPtR. Math.Min and Math.Max below make its direction irrelevant.
            If svDataSource.slpSlope2D.SlopeLimit.blnUseSecondLimit = True Then
                slopeXstart = svDataSource.slpSlope2D.SlopeLimit.firstPtL.X
                slopeXend = svDataSource.slpSlope2D.SlopeLimit.SecondPtR.X
            Else
                slopeXstart = svDataSource.slpSlope2D.SlopeLimit.firstPtL.X
                slopeXend = svDataSource.slpSlope2D.SlopeLimit.firstPtR.X
            End If


            Dim theBB As BoundingBox3d = svDataSource.PhysicalBoundingBox()
            ' The tolerances are a thousandth of the model's width and height, and the near-edge
            ' test gets their squares and the sum of the squares. Example: a 500 x 100 box gives
            ' 0.5 and 0.1, squares 0.25 and 0.01, and a sum of 0.26.
            Dim deltaX = theBB.DeltaX / 1000.0
            Dim deltaY = theBB.DeltaY / 1000.0
            Dim deltaX2 = deltaX * deltaX, deltaY2 = deltaY * deltaY
            Dim boundsTol = deltaX2 + deltaY2
            'Now, for nice cases, add points on the end ..., make this a 2D only case ...

            Dim startDone As Boolean = False
            Dim endDone As Boolean = False
            ' GroundSurfaceEdgeList holds 1-based edge numbers, hence the -1, and only upper edges
            ' are tested.
            For Each edgeIndex As Integer In svDataSource.GroundSurfaceEdgeList
                Dim tempEdge As Edge = svDataSource.EdgeList(edgeIndex - 1)
                If tempEdge.Position = GeneralDEF.EDGE_POSITION.Upper Then
                    ' Only a start strictly inside the slope limit's x range is considered, so a
                    ' start exactly at a limit is not extended.
                    If startDone = False AndAlso xs > Math.Min(slopeXstart, slopeXend) AndAlso xs < Math.Max(slopeXstart, slopeXend) Then
                        ' IsPointNearLineSegment decides, with the squared tolerances, whether the
                        ' start touches this ground edge.
                        If SYMENIAUtilities.Geometry.IsPointNearLineSegment(xs, ys, tempEdge.Point1.X, tempEdge.Point1.Y, tempEdge.Point2.X, tempEdge.Point2.Y, deltaX2, deltaY2, boundsTol) Then
                            'ok, xs is not in cut off part, 
                            'extend the line to the model boundary on the side that lies outside the model region
                            Dim startLeftOutside As Boolean = (svDataSource.PointInsideRegion_DoNotExplicitlyCheckBoundary(xs - deltaX * 2, ys) = -1)
                            Dim startRightOutside As Boolean = (svDataSource.PointInsideRegion_DoNotExplicitlyCheckBoundary(xs + deltaX * 2, ys) = -1)
                            ' Probes 2 deltaX to each side; -1 from
                            ' PointInsideRegion_DoNotExplicitlyCheckBoundary means outside. Left
                            ' outside with right inside prepends (minX, ys) to (xs, ys), and the
                            ' reverse prepends (maxX, ys) to (xs, ys). Both or neither adds
                            ' nothing but still marks the start handled. The four Insert(0, ...)
                            ' calls run in reverse, so the list begins minX, ys, xs, ys.
                            If startLeftOutside AndAlso Not startRightOutside Then
                                contourData.Insert(0, ys)
                                contourData.Insert(0, xs)
                                contourData.Insert(0, ys)
                                contourData.Insert(0, minX)
                            ElseIf Not startLeftOutside Then
                                If startRightOutside Then
                                    contourData.Insert(0, ys)
                                    contourData.Insert(0, xs)
                                    contourData.Insert(0, ys)
                                    contourData.Insert(0, maxX)
                                End If
                            End If

                            startDone = True

                        End If
                    End If

                    If endDone = False AndAlso xe > Math.Min(slopeXstart, slopeXend) AndAlso xe < Math.Max(slopeXstart, slopeXend) Then
                        If SYMENIAUtilities.Geometry.IsPointNearLineSegment(xe, ye, tempEdge.Point1.X, tempEdge.Point1.Y, tempEdge.Point2.X, tempEdge.Point2.Y, deltaX2, deltaY2, boundsTol) Then
                            'extend the line to the model boundary on the side that lies outside the model region
                            Dim endLeftOutside As Boolean = (svDataSource.PointInsideRegion_DoNotExplicitlyCheckBoundary(xe - deltaX * 2, ye) = -1)
                            Dim endRightOutside As Boolean = (svDataSource.PointInsideRegion_DoNotExplicitlyCheckBoundary(xe + deltaX * 2, ye) = -1)
                            ' The end mirrors the start: the appended segment runs from (xe, ye)
                            ' to minX or maxX at height ye.
                            If endLeftOutside AndAlso Not endRightOutside Then
                                contourData.Add(xe)
                                contourData.Add(ye)
                                contourData.Add(minX)
                                contourData.Add(ye)
                            ElseIf Not endLeftOutside Then
                                If endRightOutside Then
                                    contourData.Add(xe)
                                    contourData.Add(ye)
                                    contourData.Add(maxX)
                                    contourData.Add(ye)
                                End If
                            End If

                            endDone = True

                        End If
                    End If
                End If
                ' Stops scanning edges once both ends have been handled.
                If startDone = True Then
                    If endDone = True Then
                        Exit For
                    End If
                End If
            Next edgeIndex

            ' The returned list may have gained one segment at each end.
            Return contourData

        Else

            Return New List(Of Double)

        End If

    End Function

    ''' <summary>
    ''' Discrete-point version. It traces the zero contour of the discrete-point values, finds its
    ''' ends with GetWTLineEndPoints, and extends the start to modelMinX and the end to modelMaxX.
    ''' Each end is extended only when its height lies between the lower slope-limit y and the model
    ''' top.
    ''' </summary>
    Private Function CalculateWTLineBasedOnDiscretePoints(ByVal svDataSource As SYMENIAFrontEndModelSource) As List(Of Double)
        Dim contourData As List(Of Double) = Nothing

        ' DiscretePoints supplies both the triangulated coordinates and the values contoured at
        ' zero.
        If CalculateWaterTableLine_BasedOnDiscretePoints(svDataSource, svDataSource.slpSlope2D.DiscretePoints, contourData) Then
            Dim xs, ys, xe, ye As Double
            Dim FoundS As Boolean, foundE As Boolean
            Call GetWTLineEndPoints(svDataSource, contourData, xs, ys, xe, ye, FoundS, foundE)

            Dim modelMinX As Double, modelMaxX As Double, modelMinY As Double, modelMaxY As Double
            ' The true model boundary gives the x values that the extensions reach and the top y
            ' that limits them.
            svDataSource.GetTrueModelBoundary(modelMinX, modelMaxX, modelMinY, modelMaxY, True)

            Dim slopeXstart As Double
            Dim slopeXend As Double

            ' Despite their names, these hold the slope-limit points' Y values, used only as the
            ' lower height bound.
            If svDataSource.slpSlope2D.SlopeLimit.blnUseSecondLimit = True Then
                slopeXstart = svDataSource.slpSlope2D.SlopeLimit.firstPtL.Y
                slopeXend = svDataSource.slpSlope2D.SlopeLimit.SecondPtR.Y
            Else
                slopeXstart = svDataSource.slpSlope2D.SlopeLimit.firstPtL.Y
                slopeXend = svDataSource.slpSlope2D.SlopeLimit.firstPtR.Y
            End If

            'Now, for nice cases, add points on the end ..., make this a 2D only case ...
            If FoundS AndAlso ys <= modelMaxY AndAlso ys >= Math.Min(slopeXstart, slopeXend) Then
                contourData.Insert(0, ys)
                contourData.Insert(0, xs)
                contourData.Insert(0, ys)
                contourData.Insert(0, modelMinX)
            End If
            ' End extension appends (xe, ye) to (modelMaxX, ye) under the same height test.
            If foundE AndAlso ye <= modelMaxY AndAlso ye >= Math.Min(slopeXstart, slopeXend) Then
                contourData.Add(xe)
                contourData.Add(ye)
                contourData.Add(modelMaxX)
                contourData.Add(ye)
            End If

            Return contourData
        Else
            Return New List(Of Double)
        End If

    End Function


    ''' <summary>
    ''' Traces the uw = 0 contour over every zone of a state, one triangle per element from its
    ''' first three nodes, with columns 0 and 1 as x and y. Segments are collected as x1, y1, x2, y2
    ''' quadruples and chained by SortContourLine. At least one segment, four values, is required
    ''' for True.
    ''' </summary>
    Private Function CalculateWaterTableLine_BasedOnDATFile(ByVal aState As SVSBEMesh.OneState, ByVal indexUw As Integer, ByVal totalRegions As Integer, ByRef segmentList As List(Of Double)) As Boolean

        Dim tempPXY(2, 1) As Double
        Dim tempPValues(2) As Double

        ' A new list replaces whatever the caller passed in.
        segmentList = New List(Of Double)

        Dim iU As Integer = 0 'x coordinate in function GetContourLines
        Dim iV As Integer = 1 'y coordinate in function GetContourLines

        ' Refills the shared caseTabLine before tracing.
        initializeCaseForContourLines()

        For iRegion As Integer = 0 To totalRegions - 1
            Dim z As Zoned = aState.Item(iRegion)
            If z IsNot Nothing Then
                For iElement As Integer = 0 To z.ElementCount - 1
                    Dim k As Integer = 0
                    Do
                        ' Node k of the element, for k = 0, 1 and 2, gives the uw value and the x,
                        ' y columns of one triangle corner.
                        Dim l As Integer = z.Node(iElement, k)
                        tempPValues(k) = z.Datum(l, indexUw)
                        tempPXY(k, 0) = z.Datum(l, iU)
                        tempPXY(k, 1) = z.Datum(l, iV)

                        k += 1
                    Loop While k <= 2
                    ' Level 0.0: segments mark where uw changes sign across the triangle.
                    GetContourLine_OneLevel(segmentList, 0.0, tempPXY, tempPValues)
                Next
            End If
        Next
        ' Sorting can drop duplicate segments, so the count test comes after it.
        segmentList = SortContourLine(segmentList)
        If segmentList.Count >= 4 Then
            Return True
        Else
            Return False
        End If

    End Function

    ''' <summary>
    ''' Removes duplicate segments and chains the rest into polylines running toward increasing x.
    ''' Two k-d trees index segment starts and ends by each kept segment's offset in results.
    ''' Chaining grows each unused segment at its front and back, preferring exact point matches and
    ''' then any segment within eps. Fewer than five values, that is at most one segment, come back
    ''' unchanged.
    ''' </summary>
    Public Function SortContourLine(ByVal unsortedLine As List(Of Double)) As List(Of Double)
        If unsortedLine.Count < 5 Then Return unsortedLine

        ' eps is both the k-d tree point tolerance and the half-size of the search boxes.
        Dim eps = 0.00001

        ' Both trees are seeded with the first segment at offset 0; that segment is always kept.
        Dim startTree = New KDNode(Of List(Of Integer))(New Double() {unsortedLine(0), unsortedLine(1)}, New List(Of Integer) From {0}, eps)
        Dim endTree = New KDNode(Of List(Of Integer))(New Double() {unsortedLine(2), unsortedLine(3)}, New List(Of Integer) From {0}, eps)

        Dim results = New List(Of Double)(unsortedLine.Count)

        ' The first segment is copied unconditionally.
        results.AddRange(unsortedLine.GetRange(0, 4))

        Dim nofCopy = 0

        ' Example: (0, 0)-(1, 0) followed by (1, 0)-(0, 0) is a duplicate by the reversed test and
        ' is dropped. A third segment (2, 0)-(1, 0) is kept and stored at offset 4.
        For i = 4 To unsortedLine.Count - 1  Step 4
            Dim sn1 = startTree.GetNodeAtPoint(New Double() {unsortedLine(i), unsortedLine(i + 1)}, Nothing)
            Dim en1 = endTree.GetNodeAtPoint(New Double() {unsortedLine(i + 2), unsortedLine(i + 3)}, Nothing)
            Dim add As Boolean = False
            ' Duplicate test: the same stored offset appears both among the segments starting at
            ' this start and among those ending at this end.
            If sn1 IsNot Nothing AndAlso en1 IsNot Nothing Then
                For Each e1 In sn1
                    If en1.Contains(e1) Then
                        add = True
                        Exit For
                    End If
                Next
            End If

            ' Reversed test: this segment's end at a stored start and its start at a stored end,
            ' with one shared offset.
            If add = False Then
                sn1 = startTree.GetNodeAtPoint(New Double() {unsortedLine(i + 2), unsortedLine(i + 3)}, Nothing)
                en1 = endTree.GetNodeAtPoint(New Double() {unsortedLine(i), unsortedLine(i + 1)}, Nothing)
                If sn1 IsNot Nothing AndAlso en1 IsNot Nothing Then
                    For Each e2 In sn1
                        If en1.Contains(e2) Then
                            add = True
                            Exit For
                        End If
                    Next
                End If
            End If

            If add = False Then
                results.AddRange(unsortedLine.GetRange(i, 4))
                ' Offsets refer to results, not unsortedLine: each dropped duplicate moves later
                ' segments 4 values earlier. Example: with one duplicate dropped before it, the
                ' segment at unsortedLine position 12 is stored as 8.
                Dim t = startTree.InsertNode(New Double() {unsortedLine(i), unsortedLine(i + 1)}, New List(Of Integer) From {i - nofCopy * 4})
                If t IsNot Nothing Then
                    t.Data.value.Add(i - nofCopy * 4)
                End If
                t = endTree.InsertNode(New Double() {unsortedLine(i + 2), unsortedLine(i + 3)}, New List(Of Integer) From {i - nofCopy * 4})
                If t IsNot Nothing Then
                    t.Data.value.Add(i - nofCopy * 4)
                End If
            Else
                nofCopy = nofCopy + 1
            End If
        Next i

        ' One bit per kept segment marks it as already used in a chain.
        Dim matched As New BitArray(results.Count \ 4)
        Dim sortedResult = New List(Of Double)()

        ' Walks the kept segments in storage order and starts a new chain at each unused one.
        For i = 0 To results.Count - 1  Step 4
            If matched(i \ 4) = False Then
                Dim points = New LinkedList(Of SIMPLE_4D_POINT_D)()
                points.AddLast(New SIMPLE_4D_POINT_D(results(i), results(i + 1), results(i + 2), results(i + 3)))
                matched(i \ 4) = True

                ' Each pass attaches at most one segment and restarts at ContinueSearch; the loop
                ' ends when neither end finds an unused neighbour. A front match whose start
                ' touches the front is stored reversed, so the chain stays head to tail.
                While (True)
                    Dim currentP = points.First.Value
                    ' Search box of plus or minus eps around the chain's front point; exact
                    ' equality is checked first.
                    Dim nodes = startTree.FindPointsInBoundingBox(New Double() {currentP.X - eps, currentP.X + eps, currentP.Y - eps, currentP.Y + eps})
                    For j = 0 To nodes.Count - 1
                        For Each pid In nodes(j).value
                            If pid <> i AndAlso matched(pid \ 4) = False AndAlso currentP.X = results(pid) AndAlso currentP.Y = results(pid + 1) Then
                                points.AddFirst(New SIMPLE_4D_POINT_D(results(pid + 2), results(pid + 3), results(pid), results(pid + 1)))
                                matched(pid \ 4) = True
                                GoTo ContinueSearch
                            End If
                        Next
                    Next

                    Dim nodesEnd = endTree.FindPointsInBoundingBox(New Double() {currentP.X - eps, currentP.X + eps, currentP.Y - eps, currentP.Y + eps})
                    For j = 0 To nodesEnd.Count - 1
                        For Each pid In nodesEnd(j).value
                            If pid <> i AndAlso matched(pid \ 4) = False AndAlso currentP.X = results(pid + 2) AndAlso currentP.Y = results(pid + 3) Then
                                points.AddFirst(New SIMPLE_4D_POINT_D(results(pid), results(pid + 1), results(pid + 2), results(pid + 3)))
                                matched(pid \ 4) = True
                                GoTo ContinueSearch
                            End If
                        Next
                    Next

                    ' Fallback: any unused segment inside the box is attached even when its point
                    ' is not exactly equal, oriented by which tree found it.
                    For j = 0 To nodes.Count - 1
                        For Each pid In nodes(j).value
                            If pid <> i AndAlso matched(pid \ 4) = False Then
                                points.AddFirst(New SIMPLE_4D_POINT_D(results(pid + 2), results(pid + 3), results(pid), results(pid + 1)))
                                matched(pid \ 4) = True
                                GoTo ContinueSearch
                            End If
                        Next
                    Next
                    For j = 0 To nodesEnd.Count - 1
                        For Each pid In nodesEnd(j).value
                            If pid <> i AndAlso matched(pid \ 4) = False Then
                                points.AddFirst(New SIMPLE_4D_POINT_D(results(pid), results(pid + 1), results(pid + 2), results(pid + 3)))
                                matched(pid \ 4) = True
                                GoTo ContinueSearch
                            End If
                        Next
                    Next

                    ' Back end: the chain's last point, the Z, W end of its last segment, searched
                    ' the same way.
                    currentP = points.Last.Value
                    Dim nodes1 = startTree.FindPointsInBoundingBox(New Double() {currentP.Z - eps, currentP.Z + eps, currentP.W - eps, currentP.W + eps})
                    For j = 0 To nodes1.Count - 1
                        For Each pid In nodes1(j).value
                            If pid <> i AndAlso matched(pid \ 4) = False AndAlso currentP.Z = results(pid) AndAlso currentP.W = results(pid + 1) Then
                                points.AddLast(New SIMPLE_4D_POINT_D(results(pid), results(pid + 1), results(pid + 2), results(pid + 3)))
                                matched(pid \ 4) = True
                                GoTo ContinueSearch
                            End If
                        Next
                    Next
                    Dim nodes11 = endTree.FindPointsInBoundingBox(New Double() {currentP.Z - eps, currentP.Z + eps, currentP.W - eps, currentP.W + eps})
                    For j = 0 To nodes11.Count - 1
                        For Each pid In nodes11(j).value
                            If pid <> i AndAlso matched(pid \ 4) = False AndAlso currentP.Z = results(pid + 2) AndAlso currentP.W = results(pid + 3) Then
                                points.AddLast(New SIMPLE_4D_POINT_D(results(pid + 2), results(pid + 3), results(pid), results(pid + 1)))
                                matched(pid \ 4) = True
                                GoTo ContinueSearch
                            End If
                        Next
                    Next

                    For j = 0 To nodes1.Count - 1
                        For Each pid In nodes1(j).value
                            If pid <> i AndAlso matched(pid \ 4) = False Then
                                points.AddLast(New SIMPLE_4D_POINT_D(results(pid), results(pid + 1), results(pid + 2), results(pid + 3)))
                                matched(pid \ 4) = True
                                GoTo ContinueSearch
                            End If
                        Next
                    Next
                    For j = 0 To nodes11.Count - 1
                        For Each pid In nodes11(j).value
                            If pid <> i AndAlso matched(pid \ 4) = False Then
                                points.AddLast(New SIMPLE_4D_POINT_D(results(pid + 2), results(pid + 3), results(pid), results(pid + 1)))
                                matched(pid \ 4) = True
                                GoTo ContinueSearch
                            End If
                        Next
                    Next
                    Exit While
ContinueSearch:
                End While

                Dim newsegment = New List(Of Double)()
                ' A chain whose first x is greater than its last x is reversed, both in segment
                ' order and within each segment. Example: (5, 0)-(3, 0), (3, 0)-(1, 0) becomes (1,
                ' 0)-(3, 0), (3, 0)-(5, 0).
                If points.First.Value.X > points.Last.Value.Z Then
                    For Each p In points.Reverse
                        newsegment.AddRange({p.Z, p.W, p.X, p.Y})
                    Next p
                Else
                    For Each p In points
                        newsegment.AddRange({p.X, p.Y, p.Z, p.W})
                    Next p
                End If
                If newsegment.Count > 0 Then
                    ' A chain whose last x is below the first x already collected is placed in
                    ' front; otherwise it is appended. Only the current head value is compared.
                    If sortedResult.Count > 0 AndAlso sortedResult(0) > newsegment(newsegment.Count - 2) Then
                        sortedResult.InsertRange(0, newsegment)
                    Else
                        sortedResult.AddRange(newsegment)
                    End If
                End If
            End If
        Next i

        Return sortedResult
    End Function


    ''' <summary>
    ''' Traces the zero contour of the discrete-point values over their triangulated mesh, three
    ''' coordinates and three values per triangle, with MeshCoordinates cast to a list of Vector2d.
    ''' True needs at least one segment. An exception shows a message, and the function then returns
    ''' False by default.
    ''' </summary>
    Private Function CalculateWaterTableLine_BasedOnDiscretePoints(ByVal svDataSource As SYMENIAFrontEndModelSource, ByVal DiscretePoints As Slope_DEF.DiscretePoints, ByRef segmentList As List(Of Double)) As Boolean
        Dim tempPXY(2, 1) As Double
        Dim tempPValues(2) As Double
        Dim minPValues(2) As Double
        segmentList = New List(Of Double)

        Try
            'First calculate min and max values 

            DiscretePoints.InitializeMinMaxValues(svDataSource.SystemType)
            initializeCaseForContourLines()

            ' Step 3 walks the triangles, so MeshPointValues and MeshCoordinates must hold
            ' matching multiples of three entries.
            For i As Integer = 0 To DiscretePoints.MeshPointValues.Count - 1 Step 3
                tempPXY(0, 0) = DirectCast(DiscretePoints.MeshCoordinates, List(Of Vector2d)).Item(i).X
                tempPXY(1, 0) = DirectCast(DiscretePoints.MeshCoordinates, List(Of Vector2d)).Item(i + 1).X
                tempPXY(2, 0) = DirectCast(DiscretePoints.MeshCoordinates, List(Of Vector2d)).Item(i + 2).X
                tempPXY(0, 1) = DirectCast(DiscretePoints.MeshCoordinates, List(Of Vector2d)).Item(i).Y
                tempPXY(1, 1) = DirectCast(DiscretePoints.MeshCoordinates, List(Of Vector2d)).Item(i + 1).Y
                tempPXY(2, 1) = DirectCast(DiscretePoints.MeshCoordinates, List(Of Vector2d)).Item(i + 2).Y
                tempPValues(0) = DiscretePoints.MeshPointValues(i)
                tempPValues(1) = DiscretePoints.MeshPointValues(i + 1)
                tempPValues(2) = DiscretePoints.MeshPointValues(i + 2)
                GetContourLine_OneLevel(segmentList, 0.0, tempPXY, tempPValues)
            Next
            If segmentList.Count >= 4 Then
                Return True
            Else
                Return False
            End If

        Catch ex As Exception
            ErrorMessage(ex.ToString, GlobalSettings.Language.Translate("2DFOSContourFlood"), MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Function

    ''' <summary>
    ''' Fills caseTabLine. Entries are indexed by the signs of vertex values 0, 1 and 2, each
    ''' shifted from -1, 0, +1 to 0, 1, 2. Each stored number selects a branch of
    ''' GetContourLine_OneLevel.
    ''' </summary>
    Private Sub initializeCaseForContourLines()
        caseTabLine(0, 0, 0) = 0
        caseTabLine(0, 0, 1) = 0
        caseTabLine(0, 0, 2) = 8
        caseTabLine(0, 1, 0) = 0
        caseTabLine(0, 1, 1) = 2
        caseTabLine(0, 1, 2) = 5
        caseTabLine(0, 2, 0) = 7
        caseTabLine(0, 2, 1) = 6
        caseTabLine(0, 2, 2) = 9
        caseTabLine(1, 0, 0) = 0
        caseTabLine(1, 0, 1) = 3
        caseTabLine(1, 0, 2) = 4
        caseTabLine(1, 1, 0) = 1
        caseTabLine(1, 1, 1) = 2
        caseTabLine(1, 1, 2) = 1
        caseTabLine(1, 2, 0) = 4
        caseTabLine(1, 2, 1) = 3
        caseTabLine(1, 2, 2) = 0
        caseTabLine(2, 0, 0) = 9
        caseTabLine(2, 0, 1) = 6
        caseTabLine(2, 0, 2) = 7
        caseTabLine(2, 1, 0) = 5
        caseTabLine(2, 1, 1) = 2
        caseTabLine(2, 1, 2) = 0
        caseTabLine(2, 2, 0) = 8
        caseTabLine(2, 2, 1) = 0
        caseTabLine(2, 2, 2) = 0
    End Sub

    ''' <summary>
    ''' Appends the part of one triangle's contour at levelValue to pointList as x1, y1, x2, y2;
    ''' triangles whose values do not span the level add nothing. Cases 1 to 3 take two vertices
    ''' directly as the segment. Cases 4 to 6 join a vertex to the crossing on the opposite side,
    ''' and cases 7 to 9 join crossings on two sides.
    ''' </summary>
    Private Sub GetContourLine_OneLevel(ByVal pointList As List(Of Double), ByVal levelValue As Double, ByVal pointXY As Double(,), ByVal pointValues As Double())
        Dim x1, y1, x2, y2 As Double
        Dim tempValues(2) As Double
        Dim zTemp As Double
        Dim i, I1, I2, I3, scenario As Integer

        ' zTemp holds the largest vertex value for the span test.
        zTemp = System.Math.Max(pointValues(0), pointValues(1))
        zTemp = System.Math.Max(zTemp, pointValues(2))

        ' A vertex exactly at the level passes this test, so touching triangles are also
        ' classified.
        If System.Math.Min(System.Math.Min(pointValues(0), pointValues(1)), pointValues(2)) <= levelValue And levelValue <= zTemp Then
            For i = 0 To 2
                tempValues(i) = pointValues(i) - levelValue
            Next i

            I1 = 0
            I2 = 0
            I3 = 0

            If (tempValues(0) > 0) Then
                I1 = 1
            ElseIf (tempValues(0) < 0) Then
                I1 = -1
            End If

            If (tempValues(1) > 0) Then
                I2 = 1
            ElseIf (tempValues(1) < 0) Then
                I2 = -1
            End If

            If (tempValues(2) > 0) Then
                I3 = 1
            ElseIf (tempValues(2) < 0) Then
                I3 = -1
            End If

            ' Example: values -1, 0 and 2 at level 0 give signs -1, 0 and 1, so the table index is
            ' (0, 1, 2).
            scenario = caseTabLine(I1 + 1, I2 + 1, I3 + 1)

            Select Case scenario
                Case 0
                    Exit Sub
                Case 1
                    x1 = pointXY(0, 0)
                    y1 = pointXY(0, 1)
                    x2 = pointXY(1, 0)
                    y2 = pointXY(1, 1)
                Case 2
                    x1 = pointXY(1, 0)
                    y1 = pointXY(1, 1)
                    x2 = pointXY(2, 0)
                    y2 = pointXY(2, 1)
                Case 3
                    x1 = pointXY(2, 0)
                    y1 = pointXY(2, 1)
                    x2 = pointXY(0, 0)
                    y2 = pointXY(0, 1)
                Case 4
                    x1 = pointXY(0, 0)
                    y1 = pointXY(0, 1)
                    ' Crossing on the side between vertices p and q: (tq * p - tp * q) / (tq -
                    ' tp), the linear point where the shifted value reaches zero. Example: -1 at
                    ' (0, 0) and 3 at (4, 0) give (3 * 0 + 1 * 4) / 4, that is (1, 0).
                    x2 = (tempValues(2) * pointXY(1, 0) - tempValues(1) * pointXY(2, 0)) / (tempValues(2) - tempValues(1))
                    y2 = (tempValues(2) * pointXY(1, 1) - tempValues(1) * pointXY(2, 1)) / (tempValues(2) - tempValues(1))
                Case 5
                    x1 = pointXY(1, 0)
                    y1 = pointXY(1, 1)
                    x2 = (tempValues(0) * pointXY(2, 0) - tempValues(2) * pointXY(0, 0)) / (tempValues(0) - tempValues(2))
                    y2 = (tempValues(0) * pointXY(2, 1) - tempValues(2) * pointXY(0, 1)) / (tempValues(0) - tempValues(2))
                Case 6
                    x1 = pointXY(2, 0)
                    y1 = pointXY(2, 1)
                    x2 = (tempValues(1) * pointXY(0, 0) - tempValues(0) * pointXY(1, 0)) / (tempValues(1) - tempValues(0))
                    y2 = (tempValues(1) * pointXY(0, 1) - tempValues(0) * pointXY(1, 1)) / (tempValues(1) - tempValues(0))
                Case 7
                    x1 = (tempValues(1) * pointXY(0, 0) - tempValues(0) * pointXY(1, 0)) / (tempValues(1) - tempValues(0))
                    y1 = (tempValues(1) * pointXY(0, 1) - tempValues(0) * pointXY(1, 1)) / (tempValues(1) - tempValues(0))
                    x2 = (tempValues(2) * pointXY(1, 0) - tempValues(1) * pointXY(2, 0)) / (tempValues(2) - tempValues(1))
                    y2 = (tempValues(2) * pointXY(1, 1) - tempValues(1) * pointXY(2, 1)) / (tempValues(2) - tempValues(1))
                Case 8
                    x1 = (tempValues(2) * pointXY(1, 0) - tempValues(1) * pointXY(2, 0)) / (tempValues(2) - tempValues(1))
                    y1 = (tempValues(2) * pointXY(1, 1) - tempValues(1) * pointXY(2, 1)) / (tempValues(2) - tempValues(1))
                    x2 = (tempValues(0) * pointXY(2, 0) - tempValues(2) * pointXY(0, 0)) / (tempValues(0) - tempValues(2))
                    y2 = (tempValues(0) * pointXY(2, 1) - tempValues(2) * pointXY(0, 1)) / (tempValues(0) - tempValues(2))
                Case 9
                    x1 = (tempValues(0) * pointXY(2, 0) - tempValues(2) * pointXY(0, 0)) / (tempValues(0) - tempValues(2))
                    y1 = (tempValues(0) * pointXY(2, 1) - tempValues(2) * pointXY(0, 1)) / (tempValues(0) - tempValues(2))
                    x2 = (tempValues(1) * pointXY(0, 0) - tempValues(0) * pointXY(1, 0)) / (tempValues(1) - tempValues(0))
                    y2 = (tempValues(1) * pointXY(0, 1) - tempValues(0) * pointXY(1, 1)) / (tempValues(1) - tempValues(0))
                Case Else
                    ErrorMessage(GlobalSettings.Language.Translate("WrongCaseValue--{param1}", scenario.ToString), GlobalSettings.Language.Translate("Contour"), MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Select

            ' Cases 1 to 9 each append one segment, four values, to the caller's list.
            pointList.Add(x1)
            pointList.Add(y1)
            pointList.Add(x2)
            pointList.Add(y2)
        End If
    End Sub
    'find start/end point of WT line 
    Private Sub GetWTLineEndPoints(ByVal svDataSource As SYMENIAFrontEndModelSource, ByVal lineSegments As List(Of Double), ByRef xs As Double, ByRef ys As Double, ByRef xe As Double, ByRef ye As Double, ByRef FoundS As Boolean, ByRef foundE As Boolean)

        ' Finds the start and end of a water-table trace given as flat x, y values. It first takes
        ' the leftmost, rightmost, lowest and highest points. The leftmost point is the start when
        ' it lies within 0.005 of the lowest or highest point, and the rightmost point is the end
        ' under the same test. Otherwise, candidates are scored by their triangle area with nearby
        ' ground-surface edges and chosen by slip direction.
        Dim x As Double
        Dim y As Double
        Dim xMin As Double = Double.MaxValue
        Dim yMin As Double
        Dim xMax As Double = Double.MinValue
        Dim yMax As Double
        Dim xMaxP As Double
        Dim yMaxP As Double = Double.MinValue
        Dim xMinP As Double
        Dim yMinP As Double = Double.MaxValue

        Dim i As Integer
        Dim theEdgeIndex As Integer
        Dim theEdge As Edge
        Dim area As Double
        Dim deltaData As Double = 0.005

        'search for the point locates at start/end edge
        For i = 0 To lineSegments.Count - 1 Step 2
            x = lineSegments(i)
            y = lineSegments(i + 1)
            ' <= and >= let the last of several equal extremes win; for example, x values 1, 3, 1
            ' take xMin from the third point.
            If x <= xMin Then
                xMin = x
                yMin = y
            End If
            If x >= xMax Then
                xMax = x
                yMax = y
            End If
            If y <= yMinP Then
                xMinP = x 'find smallest y
                yMinP = y
            End If
            If y >= yMaxP Then
                xMaxP = x 'find largest y
                yMaxP = y
            End If

        Next i

        ' 0.005 is a fixed absolute tolerance for treating two extremes as one point.
        If Math.Abs(xMin - xMinP) < deltaData AndAlso Math.Abs(yMin - yMinP) < deltaData Then

            xs = xMin
            ys = yMin
            FoundS = True

        ElseIf Math.Abs(xMin - xMaxP) < deltaData AndAlso Math.Abs(yMin - yMaxP) < deltaData Then
            xs = xMin
            ys = yMin
            FoundS = True
        End If

        ' Same coincidence test for the rightmost point. Start and end are decided independently,
        ' so one may need the fallback below while the other does not.
        If Math.Abs(xMax - xMinP) < deltaData AndAlso Math.Abs(yMax - yMinP) < deltaData Then
            xe = xMax
            ye = yMax
            foundE = True
        ElseIf Math.Abs(xMax - xMaxP) < deltaData AndAlso Math.Abs(yMax - yMaxP) < deltaData Then
            xe = xMax
            ye = yMax
            foundE = True
        End If


        'if supressed water surface line is applied, need to check distance
        If FoundS = False OrElse foundE = False Then
            ' An area stays at Double.MaxValue when no edge box contains that candidate, so it
            ' loses to any measured area.
            Dim parea = Double.MaxValue
            Dim p1iArea = Double.MaxValue
            Dim p1i2Area = Double.MaxValue
            Dim p1i11Area = Double.MaxValue
            Dim lastArea = Double.MaxValue
            Dim lastArea1 = Double.MaxValue
            Dim xit As Double, yit As Double, xit1 As Double, yit1 As Double
            ' Edge numbers in GroundSurfaceEdgeList are 1-based. The area with an edge is zero
            ' when the point is collinear with it, so a smaller area means the point lies closer
            ' to that edge's line.
            For Each theEdgeIndex In svDataSource.GroundSurfaceEdgeList
                theEdge = svDataSource.EdgeList(theEdgeIndex - 1)
                With theEdge
                    'This is ok, for non-overlap edge
                    If Math.Max(.Point1.X, .Point2.X) >= xMin AndAlso Math.Min(.Point1.X, .Point2.X) <= xMin AndAlso Math.Max(.Point1.Y, .Point2.Y) >= yMin AndAlso Math.Min(.Point1.Y, .Point2.Y) <= yMin Then
                        'p1.Y1 inside
                        area = SYMENIAUtilities.Geometry.TriangleArea(xMin, yMin, .Point1.X, .Point1.Y, .Point2.X, .Point2.Y)
                        If parea > area Then parea = area
                    End If
                    If Math.Max(.Point1.X, .Point2.X) >= xMaxP AndAlso Math.Min(.Point1.X, .Point2.X) <= xMaxP AndAlso Math.Max(.Point1.Y, .Point2.Y) >= yMaxP AndAlso Math.Min(.Point1.Y, .Point2.Y) <= yMaxP Then
                        'p1.Y1 inside
                        area = SYMENIAUtilities.Geometry.TriangleArea(xMaxP, yMaxP, .Point1.X, .Point1.Y, .Point2.X, .Point2.Y)
                        If p1i11Area > area Then p1i11Area = area
                    End If
                    If Math.Max(.Point1.X, .Point2.X) >= xMinP AndAlso Math.Min(.Point1.X, .Point2.X) <= xMinP AndAlso Math.Max(.Point1.Y, .Point2.Y) >= yMinP AndAlso Math.Min(.Point1.Y, .Point2.Y) <= yMinP Then
                        'p1.Y1 inside
                        area = SYMENIAUtilities.Geometry.TriangleArea(xMinP, yMinP, .Point1.X, .Point1.Y, .Point2.X, .Point2.Y)
                        If p1i2Area > area Then p1i2Area = area
                    End If
                    If Math.Max(.Point1.X, .Point2.X) >= xMax AndAlso Math.Min(.Point1.X, .Point2.X) <= xMax AndAlso Math.Max(.Point1.Y, .Point2.Y) >= yMax AndAlso Math.Min(.Point1.Y, .Point2.Y) <= yMax Then
                        'p1.Y1 inside
                        area = SYMENIAUtilities.Geometry.TriangleArea(xMax, yMax, .Point1.X, .Point1.Y, .Point2.X, .Point2.Y)
                        If p1iArea > area Then p1iArea = area
                    End If
                    ' The first and last listed points are also scored, as further candidates for
                    ' the right-to-left start and the left-to-right end.
                    If lineSegments.Count > 1 Then
                        xit = lineSegments(0)
                        yit = lineSegments(1)
                        xit1 = lineSegments(lineSegments.Count - 2)
                        yit1 = lineSegments(lineSegments.Count - 1)

                        'This is ok, for non-overlap edge
                        If Math.Max(.Point1.X, .Point2.X) >= xit AndAlso Math.Min(.Point1.X, .Point2.X) <= xit AndAlso Math.Max(.Point1.Y, .Point2.Y) >= yit AndAlso Math.Min(.Point1.Y, .Point2.Y) <= yit Then
                            'p1.Y1 inside
                            area = SYMENIAUtilities.Geometry.TriangleArea(xit, yit, .Point1.X, .Point1.Y, .Point2.X, .Point2.Y)
                            If lastArea > area Then lastArea = area
                        End If
                        If Math.Max(.Point1.X, .Point2.X) >= xit1 AndAlso Math.Min(.Point1.X, .Point2.X) <= xit1 AndAlso Math.Max(.Point1.Y, .Point2.Y) >= yit1 AndAlso Math.Min(.Point1.Y, .Point2.Y) <= yit1 Then
                            'p1.Y1 inside
                            area = SYMENIAUtilities.Geometry.TriangleArea(xit1, yit1, .Point1.X, .Point1.Y, .Point2.X, .Point2.Y)
                            If lastArea1 > area Then lastArea1 = area
                        End If
                    End If
                End With
            Next theEdgeIndex

            ' Left to right: the start is the leftmost point if it is at least as close as the
            ' lowest point, else the lowest. The end is the last listed point if it is closest,
            ' else whichever of the rightmost and highest points is closer.
            If svDataSource.GlobalModelSettings.SlopeAnalysisSettings.SlipSurfaceDirection = Constant.SLOPE_DIRECTION.Left_To_Right Then

                If FoundS = False Then
                    If parea <= p1i2Area Then
                        xs = xMin
                        ys = yMin
                        FoundS = True
                    Else
                        xs = xMinP
                        ys = yMinP
                        FoundS = True
                    End If
                End If

                If foundE = False Then
                    If lastArea1 <= p1iArea AndAlso lastArea1 <= p1i11Area Then
                        xe = xit1
                        ye = yit1
                        foundE = True
                    Else
                        If p1iArea <= p1i11Area Then
                            xe = xMax
                            ye = yMax
                            foundE = True
                        Else
                            xe = xMaxP
                            ye = yMaxP
                            foundE = True
                        End If
                    End If
                End If

            Else
                'right to left

                If FoundS = False Then
                    ' Right to left: the start prefers the first listed point, then the leftmost,
                    ' then the lowest. The end is the highest point when the start is elsewhere,
                    ' the rightmost point has nonzero area and the highest point has zero area.
                    ' Otherwise it is the rightmost point, when at least as close as the lowest or
                    ' when leftmost and lowest coincide, else the lowest.
                    If lastArea <= parea AndAlso lastArea <= p1i2Area Then
                        xs = xit
                        ys = yit
                        FoundS = True
                    ElseIf parea <= p1i2Area Then
                        xs = xMin
                        ys = yMin
                        FoundS = True
                    Else
                        xs = xMinP
                        ys = yMinP
                        FoundS = True
                    End If
                End If

                If foundE = False Then
                    If xs <> xMaxP AndAlso p1iArea > 0 AndAlso p1i11Area = 0 Then
                        xe = xMaxP
                        ye = yMaxP
                        foundE = True
                    Else
                        If p1iArea <= p1i2Area OrElse (xMin = xMinP AndAlso yMin = yMinP) Then
                            xe = xMax
                            ye = yMax
                            foundE = True
                        Else
                            xe = xMinP
                            ye = yMinP
                            foundE = True
                        End If
                    End If
                End If

            End If
        End If
    End Sub
    ''' <summary>
    ''' Builds the final rapid-drawdown table from a clone of the first initial table. Along the
    ''' slip direction it finds where the table first meets a sloped upper ground edge beyond its
    ''' start. A horizontal line RDDDistance below the table's right end (left end for
    ''' right-to-left) is then intersected with the ground. Vertices outside the span from the start
    ''' to the first crossing are lowered by RDDDistance, and with both crossings they are sorted
    ''' and thinned into a new final feature.
    ''' </summary>
    Public Function Calculate_FinalWT_From_RDDDistance(ByVal objSYMENIAModel As SYMENIA.Model.LanroRenModel) As Boolean
        Dim blnChecked As Boolean = True
        Dim blnFinalWTFound As Boolean = False
        With objSYMENIAModel.svFEModelDataSource
            ' Both rapid drawdown and its distance option must be on, and an initial water table
            ' must exist.
            If .GlobalModelSettings.SlopeAnalysisSettings.blnApplyRapidDrawDown = False OrElse .GlobalModelSettings.SlopeAnalysisSettings.blnApplyRapidDrawDownDistance = False Then
                Return False
            End If
            If .WaterTable2DInfoList Is Nothing OrElse .WaterTable2DInfoList.Count <= 0 Then
                Return False
            End If
            ' Previous final tables are discarded, so on success the list holds only the table
            ' built here.
            If .WaterTable2DInfoList_Final IsNot Nothing Then
                .WaterTable2DInfoList_Final.Clear()
            Else
                .WaterTable2DInfoList_Final = New ArrayList()
            End If
            '==================
            'lookg at the left side of initail WT and search the first point on the left ground surface from left to right, 
            'offset the WT above the point by WT distance, the last point should be the intersection between the final WT line and the the groundsurface
            '=============================
            ' set values 
            Dim i As Integer, m As Integer, iedge As Integer
            Dim region1 As New OneRegionPolygon(objSYMENIAModel.svFEModelDataSource)
            Dim p1 As New OneRegionPoint(objSYMENIAModel.svFEModelDataSource)
            Dim p2 As New OneRegionPoint(objSYMENIAModel.svFEModelDataSource)
            Dim wPt As OneRegionPoint, wPt1 As OneRegionPoint
            Dim startPoint As OneRegionPoint = Nothing, lastPoint As OneRegionPoint = Nothing
            Dim PointList As New List(Of OneRegionPoint)
            Dim f As OneFeature = CType(Miscelllaneous.CloneObject(.WaterTable2DInfoList.Item(0)), OneFeature)
            Dim e1 As Edge
            ' A table with fewer than two vertices skips all work and returns False at the end.
            If f.Polyline.nVertex > 1 Then

                startPoint = Nothing
                lastPoint = Nothing
                ' The drawdown starts from the table's first vertex for left-to-right slips and
                ' from its last vertex otherwise; that point opens PointList.
                If .GlobalModelSettings.SlopeAnalysisSettings.SlipSurfaceDirection = Constant.SLOPE_DIRECTION.Left_To_Right Then
                    startPoint = f.Polyline.pVertex(0)
                    PointList.Add(startPoint)
                Else
                    lastPoint = f.Polyline.pVertex(f.Polyline.nVertex - 1)
                    PointList.Add(lastPoint)
                End If

                For i = 0 To f.Polyline.nVertex - 2
                    wPt = f.Polyline.pVertex(i)
                    wPt1 = f.Polyline.pVertex(i + 1)
                    For m = 0 To .GroundSurfaceEdgeList.Count - 1
                        iedge = .GroundSurfaceEdgeList.Item(m)
                        e1 = .EdgeList.Item(iedge - 1)
                        If e1.Position = GeneralDEF.EDGE_POSITION.Upper Then
                            ' Horizontal ground edges are skipped, so a crossing must lie on a
                            ' sloped upper edge.
                            If Not (e1.Point1.Y = e1.Point2.Y) Then
                                ' twoLineSegmentsIntersect_oneREgionPiont_RP writes the crossing
                                ' into p2 when the table segment and the ground edge intersect.
                                If Geometry.twoLineSegmentsIntersect_oneREgionPiont_RP(e1.Point1, e1.Point2, wPt, wPt1, p2) Then
                                    If .GlobalModelSettings.SlopeAnalysisSettings.SlipSurfaceDirection = Constant.SLOPE_DIRECTION.Left_To_Right Then
                                        'found 1st on left
                                        If p2.X > (startPoint.X + 0.001) Then
                                            ' A crossing counts only if it lies more than 0.001
                                            ' right of the start, or for right-to-left more than
                                            ' 0.001 left of the last point, which excludes the
                                            ' start itself.
                                            lastPoint = p2
                                            PointList.Add(lastPoint)
                                            blnFinalWTFound = True
                                            Exit For
                                        End If

                                    Else
                                        If p2.X < lastPoint.X - 0.001 Then
                                            startPoint = p2
                                            PointList.Add(startPoint)
                                            blnFinalWTFound = True
                                            Exit For
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    Next m
                    ' The first qualifying crossing, walking the table from its first segment,
                    ' ends both loops.
                    If blnFinalWTFound Then
                        Exit For
                    End If
                Next i

                If blnFinalWTFound = False Then
                    Return False
                End If
                wPt = New OneRegionPoint()
                wPt1 = New OneRegionPoint()
                ' The horizontal search line spans from the slope limit's lower-left x to its
                ' lower-right x. Example: an end vertex at y 20 with RDDDistance 3 puts the line
                ' at y 17.
                wPt.X = .slpSlope2D.SlopeLimit.PtLeftLower.X
                wPt1.X = .slpSlope2D.SlopeLimit.PtRightLower.X
                If .GlobalModelSettings.SlopeAnalysisSettings.SlipSurfaceDirection = Constant.SLOPE_DIRECTION.Left_To_Right Then
                    If f.Polyline.pVertex(0).X < f.Polyline.pVertex(f.Polyline.nVertex - 1).X Then
                        wPt.Y = f.Polyline.pVertex(f.Polyline.nVertex - 1).Y - .GlobalModelSettings.SlopeAnalysisSettings.RDDDistance
                        wPt1.Y = wPt.Y
                    Else
                        wPt.Y = f.Polyline.pVertex(0).Y - .GlobalModelSettings.SlopeAnalysisSettings.RDDDistance
                        wPt1.Y = wPt.Y
                    End If
                Else
                    If f.Polyline.pVertex(0).X < f.Polyline.pVertex(f.Polyline.nVertex - 1).X Then
                        wPt.Y = f.Polyline.pVertex(0).Y - .GlobalModelSettings.SlopeAnalysisSettings.RDDDistance
                        wPt1.Y = wPt.Y
                    Else
                        wPt.Y = f.Polyline.pVertex(f.Polyline.nVertex - 1).Y - .GlobalModelSettings.SlopeAnalysisSettings.RDDDistance
                        wPt1.Y = wPt.Y
                    End If
                End If

                'find out the intersection between final WT line and the ground surface
                blnFinalWTFound = False
                p2 = New OneRegionPoint(objSYMENIAModel.svFEModelDataSource)
                For m = 0 To .GroundSurfaceEdgeList.Count - 1
                    iedge = .GroundSurfaceEdgeList.Item(m)
                    e1 = .EdgeList.Item(iedge - 1)
                    If e1.Position = GeneralDEF.EDGE_POSITION.Upper Then
                        If Not (e1.Point1.Y = e1.Point2.Y) Then
                            If Geometry.twoLineSegmentsIntersect_oneREgionPiont_RP(e1.Point1, e1.Point2, wPt, wPt1, p2) Then
                                If .GlobalModelSettings.SlopeAnalysisSettings.SlipSurfaceDirection = Constant.SLOPE_DIRECTION.Left_To_Right Then
                                    'found 1st on left
                                    If p2.X > (startPoint.X + 0.001) Then
                                        p1 = p2
                                        PointList.Add(p1)
                                        blnFinalWTFound = True
                                        Exit For
                                    End If

                                Else
                                    If p2.X < lastPoint.X - 0.001 Then
                                        p1 = p2
                                        PointList.Add(p1)
                                        blnFinalWTFound = True
                                        Exit For
                                    End If
                                End If
                            End If
                        End If
                    End If
                Next m
                ' The lowered line does not reach the ground, so the user is told to check the
                ' distance, and no final table is added.
                If blnFinalWTFound = False Then
                    'There is final wt line right on the ground surface line 
                    ErrorMessage("There is no intersection between final water table and ground surface, please check the Rapid Draw Down distance value!", "Rapid Drawdown Distance Calculation", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    Return False
                End If

                ' Example with a left-to-right start at x 0 and a ground crossing at x 30, with
                ' distance 3: a vertex at x 40, y 20 drops to y 17. A vertex at x 15 keeps its
                ' height.
                For i = 0 To f.Polyline.nVertex - 1
                    wPt = f.Polyline.pVertex(i)
                    If wPt.X < startPoint.X OrElse wPt.X > lastPoint.X Then
                        wPt.Y = wPt.Y - .GlobalModelSettings.SlopeAnalysisSettings.RDDDistance
                    End If
                    PointList.Add(wPt)
                Next i

                ' Sorting and thinning merge the opening point, which is also an end vertex, and
                ' place the two crossings among the vertices.
                removeRedundant_RegionPoint(PointList)

                f = New OneFeature(objSYMENIAModel, 199)
                region1.nVertex = PointList.Count
                ReDim region1.pVertex(PointList.Count)
                For i = 0 To PointList.Count - 1
                    region1.pVertex(i) = PointList(i)
                Next i
                f.Polyline = region1


                .WaterTable2DInfoList_Final.Add(f)
                Return blnChecked
            End If

        End With
        Return False
    End Function
    ''' <summary>
    ''' Requires the initial and the final table each to have at least one vertex at or above the
    ''' ground elevation at its x, read through SlopeLimit.TopY_From_GroundSurfaceX. Both lists must
    ''' already hold at least one feature. A failed initial test returns False at once; a failed
    ''' final test reports and then returns False.
    ''' </summary>
    Private Function WaterTable_IS_Above_Groundsurface(ByVal svFEDatasource As SYMENIAFrontEndModelSource) As Boolean
        Dim i As Integer, blnChecked As Boolean = True
        Dim blnFirstIsOK As Boolean = False
        With svFEDatasource
            Dim blnResult1 As Boolean, blnResult2 As Boolean
            Dim groundY As Double
            Dim fp As OneFeature
            ' Only the first initial and the first final water table are examined.
            fp = .WaterTable2DInfoList.Item(0)
            For i = 0 To fp.Polyline.nVertex - 1
                groundY = SlopeLimit.TopY_From_GroundSurfaceX(fp.Polyline.pVertex(i).X, .GroundSurfaceEdgeList, .EdgeList, blnResult1, blnResult2)
                If fp.Polyline.pVertex(i).Y >= groundY Then
                    blnFirstIsOK = True
                    Exit For
                End If
            Next i
            If blnFirstIsOK = False Then
                ErrorMessage("Initial water table cannot be completely below the ground surface for Rapid Drawdown analysis, please check the input data.", "Rapid Drawdown Analysis", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Return False
            End If

            Dim blnLastIsOK = False
            fp = .WaterTable2DInfoList_Final.Item(0)
            For i = 0 To fp.Polyline.nVertex - 1
                groundY = SlopeLimit.TopY_From_GroundSurfaceX(fp.Polyline.pVertex(i).X, .GroundSurfaceEdgeList, .EdgeList, blnResult1, blnResult2)
                If fp.Polyline.pVertex(i).Y >= groundY Then
                    blnLastIsOK = True
                    Exit For
                End If
            Next i

            If blnLastIsOK = False Then
                Call ErrorMessage("Final water table cannot be completely below the ground surface for Rapid Drawdown analysis, please check the input data.", "Rapid Drawdown Analysis", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                blnChecked = False
            End If
            Return blnChecked
        End With
    End Function
    ''' <summary>
    ''' Loads the stress DAT file into the slope's DATFileStructure_Stress and attaches lookup
    ''' caches to its selected states. A stored stress structure no older than the file is reused,
    ''' and the FLAC3D format goes to LoadICDATCache3D_FromFLACDAT. Anything else is parsed through
    ''' PopulateDATstructureFromBEMeshDataSource. Returns False on a load failure, a selected state
    ''' without a cache, or a file with no states; exceptions also set bln1MsgGiven.
    ''' </summary>
    Public Function LoadStressFile_DAT_ForEVNERA(ByVal svDataSource As SYMENIAFrontEndModelSource, ByVal viewTemplate As SYMENIA.View.LanroRenTemplate, ByVal theIC As INITIAL_CONDITIONS, ByVal blnMsg As Boolean, ByRef bln1MsgGiven As Boolean, Optional ByVal blnEvneRaBatchRun As Boolean = False, Optional ByRef intTotalStates As Integer = 0) As Boolean
        '.dat format with mesh data
        Try
            Dim strDatFileName As String = ""
            If LoadICFile_GetDATFileName(svDataSource, theIC, bln1MsgGiven, strDatFileName, blnEvneRaBatchRun) = False Then Return False
            Dim lastModified As DateTime = File.GetLastWriteTime(strDatFileName)

            Dim theDATFileStructure As New Slope_DEF.DATFILESTRUCTURE()
            ' Only a stored stress structure is considered for reuse, and only for the stress
            ' process.
            Dim presetDATFileStructure_Stress As Slope_DEF.DATFILESTRUCTURE = If(svDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION, svDataSource.slpSlope3D.DATFileStructure_Stress, svDataSource.slpSlope2D.DATFileStructure_Stress)
            If theIC.ICProcess = IC_VARIABLE_TYPE.EvneRa_Stress AndAlso presetDATFileStructure_Stress IsNot Nothing AndAlso presetDATFileStructure_Stress.LastModified >= lastModified AndAlso presetDATFileStructure_Stress.AllStatesList IsNot Nothing AndAlso presetDATFileStructure_Stress.AllStatesList.Count > 0 Then
                ''pick up preset DATFileStructure_Stress.
                theDATFileStructure = presetDATFileStructure_Stress
            ElseIf Importers.ImportFLAC3dDATFile.IsSupportedFormat(strDatFileName) = Constant.STRESS_FILE_SOURCE.FLAC3D_Elena_UA Then
                ' The FLAC3D branch writes to slpSlope3D, so it expects a 3D model. It assigns
                ' theIC.DATFileStructure_Stress before parsing because the parser writes the
                ' states into it.
                theDATFileStructure.stressDataFileSource = Constant.STRESS_FILE_SOURCE.FLAC3D_Elena_UA
                svDataSource.slpSlope3D.DATFileStructure_Stress = theDATFileStructure
                theIC.DATFileStructure_Stress = theDATFileStructure
                SlopeUtils.LoadICDATCache3D_FromFLACDAT(strDatFileName, theIC, theDATFileStructure)
            Else
                If SlopeUtils.PopulateDATstructureFromBEMeshDataSource(theIC, strDatFileName, svDataSource, viewTemplate, theDATFileStructure) = False Then Return False
            End If

            Dim blnIterationSelected As List(Of Boolean)
            If svDataSource.SystemType <> GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then
                blnIterationSelected = svDataSource.slpSlope2D.IterationsSelected_Stress
            Else
                blnIterationSelected = svDataSource.slpSlope3D.IterationsSelected_Stress
            End If
            ' Matching counts copy the saved selection onto the states. Otherwise the list is
            ' rebuilt, selecting every state for transient problems and only the last for steady
            ' ones, and the loops below apply it.
            If blnIterationSelected.Count = theDATFileStructure.AllStatesList.Count Then
                Dim theState As OneState = Nothing
                For i As Integer = 0 To theDATFileStructure.AllStatesList.Count - 1
                    theState = theDATFileStructure.AllStatesList.Item(i)
                    theState.Selected = blnIterationSelected.Item(i)
                    theDATFileStructure.AllStatesList.Item(i) = theState
                Next i
            Else
                If svDataSource.TransientProblem = True Then
                    blnIterationSelected.Clear()
                    For i As Integer = 0 To theDATFileStructure.AllStatesList.Count - 1
                        blnIterationSelected.Add(True)
                    Next i
                Else
                    blnIterationSelected.Clear()
                    For i As Integer = 0 To theDATFileStructure.AllStatesList.Count - 1
                        blnIterationSelected.Add(i = theDATFileStructure.AllStatesList.Count - 1)
                    Next i
                End If
            End If
            ' With no states, nothing is stored on the slope, and False is returned without a
            ' message.
            If theDATFileStructure.AllStatesList.Count > 0 Then
                If svDataSource.SystemType <> GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then
                    svDataSource.slpSlope2D.DATFileStructure_Stress = theDATFileStructure
                    If SlopeUtils.LoadICDATCache(svDataSource, viewTemplate, theIC) = False Then Return False
                    For i = 0 To theDATFileStructure.AllStatesList.Count - 1
                        Dim theOneState As OneState = Nothing
                        theOneState = theDATFileStructure.AllStatesList.Item(i)
                        theOneState.Selected = blnIterationSelected.Item(i)
                        theDATFileStructure.AllStatesList.Item(i) = theOneState
                        If theOneState.Selected = True Then
                            ' A selected state needs a 2D cache from the IC; unselected states get
                            ' none copied.
                            If theIC.DATFileStructure_Stress.AllStatesList(i).VariableLookupCache2D Is Nothing Then
                                Return False
                            End If
                            theDATFileStructure.AllStatesList.Item(i).VariableLookupCache2D = theIC.DATFileStructure_Stress.AllStatesList(i).VariableLookupCache2D ' changes
                        End If
                    Next i
                Else
                    svDataSource.slpSlope3D.DATFileStructure_Stress = theDATFileStructure
                    ' FLAC3D data already carries its block cache, so LoadICDATCache is skipped
                    ' for it.
                    If theDATFileStructure.stressDataFileSource <> Constant.STRESS_FILE_SOURCE.FLAC3D_Elena_UA AndAlso SlopeUtils.LoadICDATCache(svDataSource, viewTemplate, theIC) = False Then Return False
                    For i = 0 To theDATFileStructure.AllStatesList.Count - 1
                        Dim theOneState As OneState = Nothing
                        theOneState = theDATFileStructure.AllStatesList.Item(i)
                        theOneState.Selected = blnIterationSelected.Item(i)
                        theDATFileStructure.AllStatesList.Item(i) = theOneState
                        If theOneState.Selected = True Then
                            ' A tetrahedron cache takes precedence over a block cache; a selected
                            ' state with neither returns False.
                            If theIC.DATFileStructure_Stress.AllStatesList(i).VariableLookupCache3D IsNot Nothing Then
                                theDATFileStructure.AllStatesList.Item(i).VariableLookupCache3D = theIC.DATFileStructure_Stress.AllStatesList(i).VariableLookupCache3D ' changes
                            ElseIf theIC.DATFileStructure_Stress.AllStatesList(i).VariableBlockLookupCache3D IsNot Nothing Then
                                theDATFileStructure.AllStatesList.Item(i).VariableBlockLookupCache3D = theIC.DATFileStructure_Stress.AllStatesList(i).VariableBlockLookupCache3D ' changes
                            Else
                                Return False
                            End If
                        End If
                    Next i
                End If
                ' When Kulhawy settings exist, they are checked against the new file and marked
                ' for recalculation.
                If svDataSource.GlobalModelSettings.SlopeAnalysisSettings IsNot Nothing AndAlso svDataSource.GlobalModelSettings.SlopeAnalysisSettings.KulhawyContourSetting IsNot Nothing Then
                    Check_KulhawyContourSettingsForNewDATFile(svDataSource, theDATFileStructure.arrVariableNames, theDATFileStructure.AllStatesList, blnEvneRaBatchRun)
                    svDataSource.GlobalModelSettings.SlopeAnalysisSettings.KulhawyContourSetting.NeedToRecalculate = True
                End If
                Return True
            End If
            Return False
        Catch ex As Exception
            ErrorMessage(ex.ToString, GlobalSettings.Language.Translate("LoadingFile"), MessageBoxButtons.OK, MessageBoxIcon.Error)
            bln1MsgGiven = True
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Interactive runs only. When the stress file was written more than 5 seconds after the time
    ''' stored with the Kulhawy settings, and no warning was given yet, the user is asked whether to
    ''' reset them. Yes rebuilds the settings from the new file and its time. No keeps them, resizes
    ''' LayerInfoList to the number of distinct zone titles and sets TRNFileWriteDateWarningGiven.
    ''' Example: a file 3 seconds newer passes silently, while 10 seconds newer asks.
    ''' </summary>
    Public Sub Check_KulhawyContourSettingsForNewDATFile(ByVal svDataSource As SYMENIAFrontEndModelSource, ByVal VariableNames() As String, ByVal AllStates As List(Of OneState), ByVal blnEvneRaBatchRun As Boolean)
        If blnEvneRaBatchRun = False Then
            Dim theIC As INITIAL_CONDITIONS = svDataSource.InitialCondition(IC_VARIABLE_TYPE.EvneRa_Stress, -1, -1)
            ' TRNFileWriteDate is the file time recorded when the settings were initialised.
            If theIC.ICFile_New <> "" AndAlso IsNothing(svDataSource.GlobalModelSettings.SlopeAnalysisSettings.KulhawyContourSetting.TRNFileWriteDate) = False AndAlso File.GetLastWriteTime(svDataSource.GlobalModelSettings.Result_Files_Path & theIC.ICFile_New) > svDataSource.GlobalModelSettings.SlopeAnalysisSettings.KulhawyContourSetting.TRNFileWriteDate Then
                'stress DAT file has been modified
                If (File.GetLastWriteTime(svDataSource.GlobalModelSettings.Result_Files_Path & theIC.ICFile_New) - svDataSource.GlobalModelSettings.SlopeAnalysisSettings.KulhawyContourSetting.TRNFileWriteDate).TotalSeconds > 5 AndAlso svDataSource.GlobalModelSettings.SlopeAnalysisSettings.KulhawyContourSetting.TRNFileWriteDateWarningGiven = False Then
                    Dim strCaption As String = "Project: " & svDataSource.ProjectID & " Model: " & svDataSource.ModelID & " Check Input File"
                    ' AndAlso short-circuits, so while the slope solver or model importer runs no
                    ' prompt appears, and the Else branch keeps the settings.
                    If svDataSource.SlopeSolverIsRunning = False AndAlso svDataSource.ModelImporterIsRunning = False AndAlso MessageBox.Show(GlobalSettings.Language.Translate("TR_TheStressInputFileHasBeenModified") & Environment.NewLine & Environment.NewLine & svDataSource.GlobalModelSettings.Result_Files_Path & theIC.ICFile_New & Environment.NewLine & Environment.NewLine & GlobalSettings.Language.Translate("TR_TheStressContourRangesAndSettingsMayBeInvalid") & Environment.NewLine & Environment.NewLine & GlobalSettings.Language.Translate("TR_ContourSettingsCanBeResetOnTheStressFieldDialog") & Environment.NewLine & Environment.NewLine & GlobalSettings.Language.Translate("TR_ResetSettingsNow"), strCaption, MessageBoxButtons.YesNo, MessageBoxIcon.Question) = System.Windows.Forms.DialogResult.Yes Then
                        'ResetKulhawyNow
                        svDataSource.GlobalModelSettings.SlopeAnalysisSettings.KulhawyContourSetting = New Common.KulhawyContourSettings()
                        svDataSource.GlobalModelSettings.SlopeAnalysisSettings.KulhawyContourSetting.Initialize(svDataSource.SystemType, VariableNames, AllStates, File.GetLastWriteTime(svDataSource.GlobalModelSettings.Result_Files_Path & theIC.ICFile_New))
                    Else
                        'warning was given for 1 calculation run, do not prompt again
                        Dim FEAStatelist As New List(Of String)
                        For Each theState As OneState In AllStates
                            For Each z As Zoned In theState
                                If FEAStatelist.Contains(z.FullTitle) = False Then
                                    FEAStatelist.Add(z.FullTitle)
                                End If
                            Next
                        Next

                        'Checking state info and update layerInfolist
                        If svDataSource.GlobalModelSettings.SlopeAnalysisSettings.KulhawyContourSetting.LayerInfoList.Count <> FEAStatelist.Count Then
                            svDataSource.GlobalModelSettings.SlopeAnalysisSettings.KulhawyContourSetting.Update_LayerInfoList(FEAStatelist.Count)
                        End If
                        svDataSource.GlobalModelSettings.SlopeAnalysisSettings.KulhawyContourSetting.TRNFileWriteDateWarningGiven = True
                    End If
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Quadrilateral at z 0: slice1's top-left, then (xt, yt), then (xb, yb), then slice1's
    ''' bottom-left.
    ''' </summary>
    Public Function GetSliceToSlicePolygon(ByVal slice1 As Model.Slice2D, ByVal xt As Double, ByVal yt As Double, ByVal xb As Double, ByVal yb As Double) As SYMENIA.CalroTec.Geometry.Polygon3d
        Dim polygon As New SYMENIA.CalroTec.Geometry.Polygon3d
        With slice1
            polygon.Add(New SYMENIA.CalroTec.Geometry.Vector3d(.leftX, .topLeftY, 0.0))
            polygon.Add(New SYMENIA.CalroTec.Geometry.Vector3d(xt, yt, 0.0))
            polygon.Add(New SYMENIA.CalroTec.Geometry.Vector3d(xb, yb, 0.0))
            polygon.Add(New SYMENIA.CalroTec.Geometry.Vector3d(.leftX, .bottomLeftY, 0.0))
        End With
        Return polygon
    End Function
    ''' <summary>
    ''' Emits each side of the Sarma slice polygon as a pair of points, closing back to the first
    ''' point. Example: triangle A, B, C gives A, B, B, C, C, A. An empty polygon yields an empty
    ''' result.
    ''' </summary>
    Public Function GetSliceLineSegmentsFromSlice(ByVal slice1 As Model.Slice2D) As SYMENIA.CalroTec.Geometry.Polygon3d
        Dim polygon As New SYMENIA.CalroTec.Geometry.Polygon3d
        With slice1
            With .Sarma_Slice
                Dim polyPoints As SYMENIA.CalroTec.Geometry.Polygon2d = .polyPoints
                ' build lines in list in x and Y
                For j = 0 To polyPoints.Count - 1
                    With polyPoints(j)
                        polygon.Add(New SYMENIA.CalroTec.Geometry.Vector3d(.X, .Y, 0.0))
                    End With
                    ' Mod wraps j + 1 back to 0 on the last point, which closes the outline.
                    With polyPoints((j + 1) Mod polyPoints.Count)
                        polygon.Add(New SYMENIA.CalroTec.Geometry.Vector3d(.X, .Y, 0.0))
                    End With
                Next j
            End With
        End With
        Return polygon
    End Function

    ''' <summary>
    ''' Adds vertical point pairs at slice1's Sarma topLeftXi when slice1 or slice2 shows a gap of
    ''' 0.001 or more. One pair runs from topLeftY to the ground level, another from
    ''' topLeftNoStrengthY to the ground level. The coordinates come from slice1 only; slice2 only
    ''' helps trigger them.
    ''' </summary>
    Public Sub AddWater(ByVal slice1 As Model.Slice2D, ByVal slice2 As Model.Slice2D, ByVal p As SYMENIA.CalroTec.Geometry.Polygon3d)
        If Math.Abs(slice1.topLeftY - slice1.topleftGroundY) >= 0.001 OrElse Math.Abs(slice2.topLeftY - slice2.topleftGroundY) >= 0.001 Then
            'must be wt, if adding water piezo line
            With slice1.Sarma_Slice
                p.Add(New SYMENIA.CalroTec.Geometry.Vector3d(.topLeftXi, slice1.topLeftY, 0.0))
                p.Add(New SYMENIA.CalroTec.Geometry.Vector3d(.topLeftXi, slice1.topleftGroundY, 0.0))
            End With
        End If
        ' The no-strength pair is tested independently of the first, so both pairs can be added.
        If Math.Abs(slice1.topLeftNoStrengthY - slice1.topleftGroundY) >= 0.001 OrElse Math.Abs(slice2.topLeftNoStrengthY - slice2.topleftGroundY) >= 0.001 Then
            With slice1.Sarma_Slice
                p.Add(New SYMENIA.CalroTec.Geometry.Vector3d(.topLeftXi, slice1.topLeftNoStrengthY, 0.0))
                p.Add(New SYMENIA.CalroTec.Geometry.Vector3d(.topLeftXi, slice1.topleftGroundY, 0.0))
            End With
        End If
    End Sub

    ''' <summary>
    ''' End-slice version: the same vertical pairs at slice1's left edge, plus matching pairs at the
    ''' Sarma slice's right edge topRightXi_1.
    ''' </summary>
    Public Sub AddWaterEnd(ByVal slice1 As Model.Slice2D, ByVal p As SYMENIA.CalroTec.Geometry.Polygon3d)
        ' A gap at either the left edge or the Sarma right edge adds all four points of that kind.
        If Math.Abs(slice1.topLeftY - slice1.topleftGroundY) >= 0.001 OrElse Math.Abs(slice1.Sarma_Slice.topRightYi_1 - slice1.Sarma_Slice.topRightGroundYi_1) >= 0.001 Then
            With slice1.Sarma_Slice
                p.Add(New SYMENIA.CalroTec.Geometry.Vector3d(.topLeftXi, slice1.topLeftY, 0.0))
                p.Add(New SYMENIA.CalroTec.Geometry.Vector3d(.topLeftXi, slice1.topleftGroundY, 0.0))
                p.Add(New SYMENIA.CalroTec.Geometry.Vector3d(.topRightXi_1, .topRightYi_1, 0.0))
                p.Add(New SYMENIA.CalroTec.Geometry.Vector3d(.topRightXi_1, .topRightGroundYi_1, 0.0))
            End With
        End If
        If Math.Abs(slice1.topLeftNoStrengthY - slice1.topleftGroundY) >= 0.001 OrElse Math.Abs(slice1.Sarma_Slice.topRightNoStrengthYi_1 - slice1.Sarma_Slice.topRightGroundYi_1) >= 0.001 Then
            With slice1.Sarma_Slice
                p.Add(New SYMENIA.CalroTec.Geometry.Vector3d(.topLeftXi, slice1.topLeftNoStrengthY, 0.0))
                p.Add(New SYMENIA.CalroTec.Geometry.Vector3d(.topLeftXi, slice1.topleftGroundY, 0.0))
                p.Add(New SYMENIA.CalroTec.Geometry.Vector3d(.topRightXi_1, .topRightNoStrengthYi_1, 0.0))
                p.Add(New SYMENIA.CalroTec.Geometry.Vector3d(.topRightXi_1, .topRightGroundYi_1, 0.0))
            End With
        End If
    End Sub


    ''' <summary>
    ''' Outlines a quadrilateral as four point pairs in the order top, right side, bottom, left
    ''' side, eight points in all.
    ''' </summary>
    Public Function GetSliceLineSegmentsFrom(ByVal xlt As Double, ByVal ylt As Double, ByVal xlb As Double, ByVal ylb As Double, ByVal xrt As Double, ByVal yrt As Double, ByVal xrb As Double, ByVal yrb As Double) As SYMENIA.CalroTec.Geometry.Polygon3d
        Dim p As New SYMENIA.CalroTec.Geometry.Polygon3d

        p.Add(New SYMENIA.CalroTec.Geometry.Vector3d(xlt, ylt, 0.0))
        p.Add(New SYMENIA.CalroTec.Geometry.Vector3d(xrt, yrt, 0.0))

        p.Add(New SYMENIA.CalroTec.Geometry.Vector3d(xrt, yrt, 0.0))
        p.Add(New SYMENIA.CalroTec.Geometry.Vector3d(xrb, yrb, 0.0))

        p.Add(New SYMENIA.CalroTec.Geometry.Vector3d(xrb, yrb, 0.0))
        p.Add(New SYMENIA.CalroTec.Geometry.Vector3d(xlb, ylb, 0.0))

        p.Add(New SYMENIA.CalroTec.Geometry.Vector3d(xlb, ylb, 0.0))
        p.Add(New SYMENIA.CalroTec.Geometry.Vector3d(xlt, ylt, 0.0))
        Return p
    End Function
    ''' <summary>
    ''' Inclusive and order-free: True unless obj lies strictly above both values or strictly below
    ''' both. Example: 5 between 7 and 3 is True, 3 at a bound is True, and 8 is False.
    ''' </summary>
    Public Function Avalue_is_Between_Two_Values(ByVal obj As Double, ByVal value1 As Double, ByVal value2 As Double) As Boolean
        Dim blnIsOk As Boolean = True
        If (obj > value1) AndAlso (obj > value2) Then
            blnIsOk = False
        ElseIf (obj < value1) AndAlso (obj < value2) Then
            blnIsOk = False
        Else
            'ok here
        End If
        Return blnIsOk
    End Function
    ''' <summary>
    ''' Rebuilds the slope's bedrock and fluid region lists as 0-based positions in RegionInfoList.
    ''' Regions whose soil lookup returns Nothing are skipped. An exception is reported and leaves
    ''' the lists as far as they were filled.
    ''' </summary>
    Public Sub BedRockAndFluidLayerRegionIndex(ByVal svDataSource As SYMENIAFrontEndModelSource)
        Try
            ' Missing lists are created and existing ones emptied, so the lists reflect only the
            ' current regions.
            If svDataSource.slpSlope2D.bedRockLayerRegionIndexes Is Nothing Then svDataSource.slpSlope2D.bedRockLayerRegionIndexes = New List(Of Integer)
            If svDataSource.slpSlope2D.FluidLayerRegionIndexes Is Nothing Then svDataSource.slpSlope2D.FluidLayerRegionIndexes = New List(Of Integer)
            svDataSource.slpSlope2D.bedRockLayerRegionIndexes.Clear()
            svDataSource.slpSlope2D.FluidLayerRegionIndexes.Clear()
            For i As Integer = 0 To svDataSource.RegionInfoList.Count - 1
                Dim theRegion As OneRegion = svDataSource.RegionInfoList(i)
                Dim theSoil As OneSoil = svDataSource.SoilByKey(theRegion.RegionSoilIndex)
                If theSoil IsNot Nothing Then
                    If theSoil.MaterialStrengthIndex = Constant.MATERIAL_STRENGTH_INDEX.Bedrock Then
                        svDataSource.slpSlope2D.bedRockLayerRegionIndexes.Add(i)
                    End If
                    If theSoil.MaterialStrengthIndex = Constant.MATERIAL_STRENGTH_INDEX.Fluid Then
                        svDataSource.slpSlope2D.FluidLayerRegionIndexes.Add(i)
                    End If
                End If
            Next i
        Catch ex As Exception
            ErrorMessage(ex.ToString, "BedRockLayerRegionIndex", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Copies the list into a new zero-based array sized to match it. An empty list shows a warning
    ''' and leaves pVertex as it was.
    ''' </summary>
    Public Sub Transfer_FromList_to_Point2D_pVertex(ByVal ptList As List(Of SYMENIA.CalroTec.Geometry.SIMPLE_2D_POINT_F), ByRef pVertex() As SYMENIA.CalroTec.Geometry.SIMPLE_2D_POINT_F)
        Dim i As Integer
        Dim NVertex As Integer = ptList.Count
        If NVertex = 0 Then
            ErrorMessage("ThereIsNoDataInTheArrayList", "Transfer_FromArrayList_to_Point2D_pVertex", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return
        End If
        ReDim pVertex(NVertex - 1)
        For i = 0 To NVertex - 1
            pVertex(i) = ptList.Item(i)
        Next i
    End Sub
End Module
End Namespace
