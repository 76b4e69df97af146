' Moves slope-analysis settings from the front-end model into the slope back-end data source, then
' turns solved results into what the results view shows: arrow lines for slice forces, legend rows
' for a sliding mass or a 3D column, and comma-separated slice tables. CopyFEDataIntoBE runs first
' and builds the per-method, per-iteration FoS and convergence lists.
' Update_FOSAnalysisMethod_Iterations resizes those lists, and OnlySaveTheMethodsWithValidFOS
' reads them to choose methodIndex_To_Show. Prepare_Results then sets contour maxima and, in 3D,
' rotates stored centers in place through UpdateRotationInformation; the legend, grid and
' force-line routines afterwards read methodIndex_To_Show, iterationIndex_To_Show and
' SlopeBEListsCurrentIndex from the same back-end object. The slice line helpers come in pairs:
' one takes vertical-sided corner coordinates, the other a Sarma_NV slice with slanted sides, and
' each fills a LINE_2D passed by reference from ps to pe.
Imports SYMENIA.CalroTec.Extensions

Namespace EvneRa.BackEnd
''' <summary>
''' Holds no state of its own; every routine reads or writes the front-end model source and the
''' slope back-end data source it is given, so the order in which callers invoke these routines
''' decides what the back end holds.
''' </summary>
Public Module GeneralCode

    ''' <summary>
    ''' Must run before OnlySaveTheMethodsWithValidFOS and Update_FOSAnalysisMethod_Iterations,
    ''' which index FOSAnalysisMethod(0) and blnHaveConvergentSolution(n)(0) as built here. The 2D
    ''' and 3D branches fill different members: a 3D run does not assign the 2D water-table,
    ''' piezoline and crack members, and a 2D run does not assign the 3D crack, solver and support
    ''' members.
    ''' </summary>
    Public Sub CopyFEDataIntoBE(ByVal svFEDataSource As SVSFEModels.SYMENIAFrontEndModelSource, ByVal svBEDataSource As EvneRa.BackEnd.SYMENIASlopeBackEndDataSource)
        ' Both outer lists get one row per method index, 0 to TotalMethodNumber - 1, and each row
        ' starts with a single slot for iteration 0 holding a new MF_FoS or False. With
        ' TotalMethodNumber = 3, for example, the result is three rows of length 1. Later resizing
        ' treats row 0's length as the current iteration count for every row.
        svBEDataSource.FOSAnalysisMethod = New System.Collections.Generic.List(Of Collections.Generic.List(Of SVSFEModels.EvneRa.Common.Slope_DEF.MF_FoS))
        svBEDataSource.blnHaveConvergentSolution = New List(Of Generic.List(Of Boolean))
        For n As Integer = 0 To SVSFEModels.EvneRa.Common.Constant.TotalMethodNumber - 1
            svBEDataSource.FOSAnalysisMethod.Add(New List(Of SVSFEModels.EvneRa.Common.Slope_DEF.MF_FoS))
            svBEDataSource.FOSAnalysisMethod(n).Add(New SVSFEModels.EvneRa.Common.Slope_DEF.MF_FoS)

            svBEDataSource.blnHaveConvergentSolution.Add(New List(Of Boolean))
            svBEDataSource.blnHaveConvergentSolution(n).Add(False)
        Next


        ' Clear runs after the per-method lists were rebuilt; the random key, random value and
        ' Latin index lists are then emptied as well, so none of their earlier contents carries
        ' into this run.
        svBEDataSource.Clear()
        svBEDataSource.lstRandomKeys.Clear()
        svBEDataSource.lstRandomValues.Clear()
        svBEDataSource.lstIndexValues_Latin.Clear()

        svBEDataSource.modelID = svFEDataSource.ModelID

        ' SlopeDirection is later passed to every slice force-line helper, where it decides which
        ' side of a slice an arrow sits on and which way it points.
        svBEDataSource.SlopeDirection = svFEDataSource.GlobalModelSettings.SlopeAnalysisSettings.SlipSurfaceDirection
        svBEDataSource.SlipSurfaceType = svFEDataSource.GlobalModelSettings.SlopeAnalysisSettings.SlipSurfaceType

        ' SystemType decides the 2D or 3D path here and in later routines such as
        ' GetTheLeastFoS_SlipSurfaces and Prepare_Results.
        svBEDataSource.SystemType = svFEDataSource.SystemType
        svBEDataSource.Result_Files_Path = svFEDataSource.GlobalModelSettings.Result_Files_Path

        svBEDataSource.SoilInfoList = svFEDataSource.SoilInfoList

        ' Appends each selected method as a METHOD_INDEX in ascending index order; flags set at 1
        ' and 4 give methodIndexList {1, 4}. OnlySaveTheMethodsWithValidFOS later clears and
        ' rebuilds this list from the same flags, dropping methods whose iteration 0 did not
        ' converge.
        For n As Integer = 0 To SVSFEModels.EvneRa.Common.Constant.TotalMethodNumber - 1
            If svFEDataSource.GlobalModelSettings.SlopeAnalysisSettings.blnAnalysisMethodSelected(n) Then
                svBEDataSource.methodIndexList.Add(CType(n, SVSFEModels.EvneRa.Common.Constant.METHOD_INDEX))
            End If
        Next
        ' Iteration 0 is displayed first; GetResultSummary uses this index to pick the time value,
        ' and GetTheLeastFoS_SlipSurfaces uses it to filter slip surfaces.
        svBEDataSource.iterationIndex_To_Show = 0

        svBEDataSource.unitTime = svFEDataSource.GlobalModelSettings.UnitS.time
        ' Each unit string comes from GetUnits with the software ID, the model's unit system, its
        ' time unit and a category name passed exactly as written; only unitTime is taken straight
        ' from UnitS.time. These strings are what GetColumnVariableUnits, GetColumnSummary and
        ' GetResultSummary put into their unit columns.
        svBEDataSource.unitLength = SVSFEModels.GeneralDEF.UNITS.GetUnits(GlobalSettings.SoftwareID, svFEDataSource.GlobalModelSettings.UnitType, svFEDataSource.GlobalModelSettings.UnitS.time, "length", "")
        svBEDataSource.unitStress = SVSFEModels.GeneralDEF.UNITS.GetUnits(GlobalSettings.SoftwareID, svFEDataSource.GlobalModelSettings.UnitType, svFEDataSource.GlobalModelSettings.UnitS.time, "Stress", "")
        svBEDataSource.unitForce = SVSFEModels.GeneralDEF.UNITS.GetUnits(GlobalSettings.SoftwareID, svFEDataSource.GlobalModelSettings.UnitType, svFEDataSource.GlobalModelSettings.UnitS.time, "force", "")
        svBEDataSource.unitMoment = SVSFEModels.GeneralDEF.UNITS.GetUnits(GlobalSettings.SoftwareID, svFEDataSource.GlobalModelSettings.UnitType, svFEDataSource.GlobalModelSettings.UnitS.time, "moment", "")
        svBEDataSource.unitWeight = SVSFEModels.GeneralDEF.UNITS.GetUnits(GlobalSettings.SoftwareID, svFEDataSource.GlobalModelSettings.UnitType, svFEDataSource.GlobalModelSettings.UnitS.time, "unitweight", "")

        ' GetResultSummary reads StatisticAnalysisMethod and the probability settings from the
        ' front end rather than from these copies.
        svBEDataSource.StatisticMethod = svFEDataSource.GlobalModelSettings.SlopeAnalysisSettings.StatisticAnalysisMethod
        ' The probability, spatial-variability and random-field settings pass through CloneObject,
        ' while SoilInfoList above and the support lists further down are assigned directly.
        svBEDataSource.ProbSensiSettings = SYMENIAUtilities.Miscelllaneous.CloneObject(svFEDataSource.GlobalModelSettings.SlopeAnalysisSettings.ProbabilityAndSensitivitySettings)
        svBEDataSource.SearchMethod = svFEDataSource.GlobalModelSettings.SlopeAnalysisSettings.SearchMethod


        ' blnSAFE mirrors one fixed element of the same selection array that the loop above reads,
        ' rather than coming from a separate setting.
        svBEDataSource.blnSAFE = svFEDataSource.GlobalModelSettings.SlopeAnalysisSettings.blnAnalysisMethodSelected(12)
        svBEDataSource.SpatialVariabilityType = svFEDataSource.GlobalModelSettings.SlopeAnalysisSettings.SpatialVariabilityType
        svBEDataSource.SpatiaVariability = SYMENIAUtilities.Miscelllaneous.CloneObject(svFEDataSource.GlobalModelSettings.SlopeAnalysisSettings.SpatiaVariability)
        svBEDataSource.RandomFieldSettings = SYMENIAUtilities.Miscelllaneous.CloneObject(svFEDataSource.GlobalModelSettings.SlopeAnalysisSettings.RandomFieldSettings)

        ' Rapid drawdown flags and the RDD distance are copied unchanged for both 2D and 3D
        ' models.
        svBEDataSource.blnApplyRapidDrawDown = svFEDataSource.GlobalModelSettings.SlopeAnalysisSettings.blnApplyRapidDrawDown
        svBEDataSource.blnApplyRapidDrawDownDistance = svFEDataSource.GlobalModelSettings.SlopeAnalysisSettings.blnApplyRapidDrawDownDistance
        svBEDataSource.sngRapidDrawDownDistance = svFEDataSource.GlobalModelSettings.SlopeAnalysisSettings.RDDDistance

        ' Every system type other than THREE_DIMMENSION takes this branch, which reads slpSlope2D;
        ' the Else branch reads slpSlope3D and also copies the solver option.
        If svFEDataSource.SystemType <> SVSFEModels.GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then

            ' Water table lines are copied only when the PWP initial condition is one of the two
            ' water-surface types; for any other type WaterTableLineList and
            ' WaterTableLineList_Final keep whatever they already held. InitialCondition is called
            ' twice with identical arguments, once for each comparison.
            If svFEDataSource.InitialCondition(SVSFEModels.SYMENIAInitialConditions.IC_VARIABLE_TYPE.EvneRa_PWP, -1, -1).ICType = SVSFEModels.SYMENIAInitialConditions.INITIAL_CONDITION_TYPES.WATER_SURFACES OrElse svFEDataSource.InitialCondition(SVSFEModels.SYMENIAInitialConditions.IC_VARIABLE_TYPE.EvneRa_PWP, -1, -1).ICType = SVSFEModels.SYMENIAInitialConditions.INITIAL_CONDITION_TYPES.WATERSURFACES_DISCRETE_POINTS Then
                svBEDataSource.WaterTableLineList = SYMENIAUtilities.Miscelllaneous.CloneObject(svFEDataSource.WaterTable2DInfoList)
                svBEDataSource.WaterTableLineList_Final = SYMENIAUtilities.Miscelllaneous.CloneObject(svFEDataSource.WaterTable2DInfoList_Final)
            End If

            ' Piezolines are copied whatever the PWP initial condition type is.
            svBEDataSource.PiezolineList = SYMENIAUtilities.Miscelllaneous.CloneObject(svFEDataSource.Piezoline2DInfoList)

            ' Supports and their properties are assigned straight from the 2D slope. In 3D the
            ' supports go to SupportList3D instead, while the same supportPropertyList member is
            ' filled in both branches.
            svBEDataSource.SupportList = svFEDataSource.slpSlope2D.SupportList
            svBEDataSource.supportPropertyList = svFEDataSource.slpSlope2D.supportPropertyList

            ' Assign tension crack values to every slice, need include it before copying fedata, otherwise, the mass will be empty
            svBEDataSource.TensionCracks = SYMENIAUtilities.Miscelllaneous.CloneObject(svFEDataSource.slpSlope2D.TensionCracks)

            ' Cracks are shown only when the 2D slope exists, has a crack collection and has
            ' blnTensionCrack set; if any of the three is missing, the flag is False.
            If svFEDataSource.slpSlope2D IsNot Nothing AndAlso svFEDataSource.slpSlope2D.TensionCracks IsNot Nothing AndAlso svFEDataSource.slpSlope2D.blnTensionCrack Then
                svBEDataSource.ShowTensionCracks = True
            Else
                svBEDataSource.ShowTensionCracks = False
            End If
            ' With a PWP DAT specification, IterationValueList is rebuilt with one value per
            ' selected state: its Time when present and non-negative, otherwise its Stage when
            ' present and non-negative. A state with neither is skipped, so the list can be
            ' shorter than the number of selected states. Selected states (Time 0), (Time 5) and
            ' (no Time, Stage 2) give {0, 5, 2}.
            If svFEDataSource.HasEVNERAPWPDATSpecification Then
                svBEDataSource.IterationValueList = New System.Collections.Generic.List(Of Single)
                For n As Integer = 0 To svFEDataSource.slpSlope2D.DATFileStructure_PWP.AllStatesList.Count - 1
                    With svFEDataSource.slpSlope2D.DATFileStructure_PWP.AllStatesList(n)
                        If .Selected Then
                            If Not IsNothing(.Time) AndAlso .Time >= 0 Then
                                svBEDataSource.IterationValueList.Add(CSng(.Time))
                            ElseIf Not IsNothing(.Stage) AndAlso .Stage >= 0 Then
                                svBEDataSource.IterationValueList.Add(CSng(.Stage))
                            End If
                        End If
                    End With
                Next
            End If
        Else
            ' Clone object which can correctly clone LML3D 0 objects and boundary
            svBEDataSource.TensionCracks_3D = SYMENIAUtilities.Miscelllaneous.CloneObject(svFEDataSource.slpSlope3D.Tension_Crack)

            ' In 3D the crack display depends only on the 3D slope existing and on its
            ' blnTensionCrack flag; unlike the 2D test, the crack object itself is not checked.
            If svFEDataSource.slpSlope3D IsNot Nothing AndAlso svFEDataSource.slpSlope3D.blnTensionCrack Then
                svBEDataSource.ShowTensionCracks = True
            Else
                svBEDataSource.ShowTensionCracks = False
            End If

            ' SolverOption is copied only for 3D; OnlySaveTheMethodsWithValidFOS compares the
            ' front-end solverOption directly rather than this copy.
            svBEDataSource.SolverOption = svFEDataSource.GlobalModelSettings.SlopeAnalysisSettings.solverOption
            svBEDataSource.SupportList3D = svFEDataSource.slpSlope3D.SupportList
            svBEDataSource.supportPropertyList = svFEDataSource.slpSlope3D.SupportPropertyList
            ' In 3D every selected state adds exactly one value: its Time when present and
            ' non-negative, otherwise -1. The -1 keeps positions in step with the selected states,
            ' and GetResultSummary shows no Time row for a negative value. Selected states (Time
            ' 0) and (no Time) give {0, -1}.
            If svFEDataSource.HasEVNERAPWPDATSpecification Then
                svBEDataSource.IterationValueList = New System.Collections.Generic.List(Of Single)
                For n As Integer = 0 To svFEDataSource.slpSlope3D.DATFileStructure_PWP.AllStatesList.Count - 1
                    With svFEDataSource.slpSlope3D.DATFileStructure_PWP.AllStatesList(n)
                        If .Selected Then
                            If Not IsNothing(.Time) AndAlso .Time >= 0 Then
                                svBEDataSource.IterationValueList.Add(CSng(.Time))
                            Else
                                svBEDataSource.IterationValueList.Add(-1)
                            End If
                        End If
                    End With
                Next
            End If
        End If
        ' blnMaxValueSet is cleared here, before results exist; Prepare_Results later calls
        ' SetDataMaxFs, SetDefaults and SetMaxFs on this same contour setting.
        svBEDataSource.FoSContourSetting.blnMaxValueSet = False
        ' Only the advanced seismic switch opens this block. Displacement calculation takes
        ' precedence over Ky calculation when both are enabled, so at most one of the two flags is
        ' set here, and neither is assigned False by this method.
        If svFEDataSource.GlobalModelSettings.SlopeAnalysisSettings.EnableAdvancedSeismic Then
            ' The ?. operator turns a missing advancedSeismicAnalysisSettings into Nothing rather
            ' than dereferencing it, and HasValueAndTrue from the imported extensions decides how
            ' that Nothing is treated.
            If (svFEDataSource.GlobalModelSettings.SlopeAnalysisSettings.advancedSeismicAnalysisSettings?.EnableDisplacementCalculation).HasValueAndTrue() Then
                svBEDataSource.Seismic_DisplacementCalculationUsed = True

            ElseIf (svFEDataSource.GlobalModelSettings.SlopeAnalysisSettings.advancedSeismicAnalysisSettings?.EnableKyCalculation).HasValueAndTrue Then
                svBEDataSource.Seismic_KyCalculationUsed = True
            End If
        End If

    End Sub


    ''' <summary>
    ''' Rotates, in place, each stored 3D slip-surface center and each critical 3D mass axis point
    ''' about RotationOrigin by the negative of that item's own RotationAngle. Nothing happens when
    ''' rotation is disabled, and a list that is Nothing is skipped. Because the stored points are
    ''' overwritten, a second call rotates them again; Prepare_Results is the caller that runs it.
    ''' </summary>
    Public Sub UpdateRotationInformation(svFEDataSource As SVSFEModels.SYMENIAFrontEndModelSource, svBEDataSource As EvneRa.BackEnd.SYMENIASlopeBackEndDataSource)
        If svFEDataSource.GlobalModelSettings.SlopeAnalysisSettings.RotationEnabled Then   'May be disable perform analysis if no rotation

            Dim RotationOrigin As SVCommon.Geometry.Vector2d
            ' One origin serves every item; only the angle differs from one slip surface or mass
            ' to the next.
            RotationOrigin = svFEDataSource.GlobalModelSettings.SlopeAnalysisSettings.RotationOrigin

            If (svBEDataSource.AllSlipSurface3DList IsNot Nothing) Then
                For n As Integer = 0 To svBEDataSource.AllSlipSurface3DList.Count - 1
                    With svBEDataSource.AllSlipSurface3DList(n)
                        ' The same fields are passed as both input and output coordinates, so the
                        ' rotated values replace the stored center. GetResultSummary later rotates
                        ' AxisPoint by +RotationAngle to show the point in the other frame.
                        SYMENIAUtilities.Geometry.RotateZ(.centerPoint.X, .centerPoint.Y, RotationOrigin, -.RotationAngle, .centerPoint.X, .centerPoint.Y)
                    End With
                Next
            End If

            If (svBEDataSource.CriticalMass3DList IsNot Nothing) Then
                For n As Integer = 0 To svBEDataSource.CriticalMass3DList.Count - 1
                    With svBEDataSource.CriticalMass3DList(n)
                        ' AxisPoint gets the same treatment; its Z is untouched, since only X and
                        ' Y are passed to RotateZ.
                        SYMENIAUtilities.Geometry.RotateZ(.AxisPoint.X, .AxisPoint.Y, RotationOrigin, -.RotationAngle, .AxisPoint.X, .AxisPoint.Y)

                    End With
                Next
            End If
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds methodIndexList from the selected methods whose iteration 0 has a convergent
    ''' solution, drops matching 3D critical masses in one rotated CHENG_YIP case, then picks
    ''' methodIndex_To_Show. Requires blnHaveConvergentSolution to have at least one entry for every
    ''' method index, as CopyFEDataIntoBE builds it.
    ''' </summary>
    Public Sub OnlySaveTheMethodsWithValidFOS(ByVal svFEDataSource As SVSFEModels.SYMENIAFrontEndModelSource, ByVal svBEDataSource As EvneRa.BackEnd.SYMENIASlopeBackEndDataSource)


        svBEDataSource.methodIndexList.Clear()
        For n As Integer = 0 To SVSFEModels.EvneRa.Common.Constant.TotalMethodNumber - 1
            If svFEDataSource.GlobalModelSettings.SlopeAnalysisSettings.blnAnalysisMethodSelected(n) Then
                ' Only slot 0 of the method's convergence row is checked, so later iterations do
                ' not decide whether a method is kept.
                If svBEDataSource.blnHaveConvergentSolution(n)(0) Then
                    svBEDataSource.methodIndexList.Add(CType(n, SVSFEModels.EvneRa.Common.Constant.METHOD_INDEX))
                ElseIf svFEDataSource.SystemType = SVSFEModels.GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then

                    ' methodIndexList.Count is the number of methods kept so far, and it is used
                    ' as a position in CriticalMass3DList; the list is therefore treated as
                    ' holding one mass per selected method, in order. Removing the failed method's
                    ' mass when its FoS is invalid lets the next kept method's mass move into that
                    ' position. Example: with 2, 5 and 7 selected and only 5 failing, the count at
                    ' method 5 is 1, entry 1 is removed, and method 7's mass becomes entry 1,
                    ' matching methodIndexList(1) = 7.
                    If svFEDataSource.GlobalModelSettings.SlopeAnalysisSettings.solverOption = SVSFEModels.EvneRa.Common.Constant.SOLVER_3D_OPTION.CHENG_YIP AndAlso _
                        svFEDataSource.GlobalModelSettings.SlopeAnalysisSettings.RotationEnabled AndAlso _
                        Not Double.IsNaN(svFEDataSource.GlobalModelSettings.SlopeAnalysisSettings.slopeDirectionAngle) AndAlso _
                        svBEDataSource.CriticalMass3DList IsNot Nothing AndAlso _
                        svBEDataSource.CriticalMass3DList.Count > svBEDataSource.methodIndexList.Count AndAlso _
                        (Not svBEDataSource.CriticalMass3DList(svBEDataSource.methodIndexList.Count).MFFoS.ValidFoS) Then

                        ' The Count comparison in the condition ensures this index exists. In 2D,
                        ' with another solver, or with rotation disabled, a failed method leaves
                        ' CriticalMass3DList untouched.
                        svBEDataSource.CriticalMass3DList.RemoveAt(svBEDataSource.methodIndexList.Count)

                    End If
                End If
            End If
        Next

        ' Preference order for the displayed method: SAFE when a solid model exists, then GLE,
        ' Spencer and MP, otherwise the first kept method. Kept {Spencer, MP} shows Spencer; kept
        ' {SAFE, MP} without SVSolid shows MP. When no method is kept, methodIndex_To_Show keeps
        ' its previous value.
        If svBEDataSource.methodIndexList.Count > 0 Then
            If svFEDataSource.HasSVSolid AndAlso svBEDataSource.methodIndexList.Contains(SVSFEModels.EvneRa.Common.Constant.METHOD_INDEX.SAFE) Then
                svBEDataSource.methodIndex_To_Show = SVSFEModels.EvneRa.Common.Constant.METHOD_INDEX.SAFE
            ElseIf svBEDataSource.methodIndexList.Contains(SVSFEModels.EvneRa.Common.Constant.METHOD_INDEX.GLE) Then
                svBEDataSource.methodIndex_To_Show = SVSFEModels.EvneRa.Common.Constant.METHOD_INDEX.GLE
            ElseIf svBEDataSource.methodIndexList.Contains(SVSFEModels.EvneRa.Common.Constant.METHOD_INDEX.Spencer) Then
                svBEDataSource.methodIndex_To_Show = SVSFEModels.EvneRa.Common.Constant.METHOD_INDEX.Spencer
            ElseIf svBEDataSource.methodIndexList.Contains(SVSFEModels.EvneRa.Common.Constant.METHOD_INDEX.MP) Then
                svBEDataSource.methodIndex_To_Show = SVSFEModels.EvneRa.Common.Constant.METHOD_INDEX.MP
            Else
                ' methodIndexList(0) is the lowest kept method index, because the loop above adds
                ' methods in ascending order.
                svBEDataSource.methodIndex_To_Show = CType(svBEDataSource.methodIndexList(0), SVSFEModels.EvneRa.Common.Constant.METHOD_INDEX)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Resizes every method's FoS row and convergence row to intIterations entries, taking row 0's
    ''' length as the current size, so all rows must share that length. Growing appends blank MF_FoS
    ''' values and False at the end; shrinking removes from the end, which keeps the earliest
    ''' iterations. Current 1 with target 4 adds slots 1 to 3 per method; current 5 with target 2
    ''' removes slots 4, 3 and 2. intIterations must not be negative, or RemoveAt reaches index -1
    ''' and throws.
    ''' </summary>
    Public Sub Update_FOSAnalysisMethod_Iterations(ByVal svBEDataSource As SYMENIASlopeBackEndDataSource, ByVal intIterations As Integer)
        ' FOSAnalysisMethod(0) must already exist, so the lists from CopyFEDataIntoBE must be in
        ' place before this call.
        Dim intCurrentIterations As Integer = svBEDataSource.FOSAnalysisMethod(0).Count
        If intCurrentIterations <> intIterations Then
            Dim blankRes As SVSFEModels.EvneRa.Common.Slope_DEF.MF_FoS
            For n As Integer = 0 To SVSFEModels.EvneRa.Common.Constant.TotalMethodNumber - 1
                If intIterations > intCurrentIterations Then
                    blankRes = New SVSFEModels.EvneRa.Common.Slope_DEF.MF_FoS
                    For t As Integer = intCurrentIterations To intIterations - 1
                        svBEDataSource.FOSAnalysisMethod(n).Add(blankRes)
                        svBEDataSource.blnHaveConvergentSolution(n).Add(False)
                    Next
                ElseIf intIterations < intCurrentIterations Then
                    ' Counting down from the last slot keeps the indices of slots not yet removed
                    ' stable. The FoS and convergence rows lose the same slot together, so they
                    ' stay aligned by iteration.
                    For t As Integer = intCurrentIterations - 1 To intIterations Step -1
                        svBEDataSource.FOSAnalysisMethod(n).RemoveAt(t)
                        svBEDataSource.blnHaveConvergentSolution(n).RemoveAt(t)
                    Next
                End If
            Next
        End If

    End Sub

    ''' <summary>
    ''' Fills the back end's arrow lines (weight, external and support loads, side normals and
    ''' shears, base shear and base normal) for one slice of the critical mass at
    ''' SlopeBEListsCurrentIndex. methodIndex_To_Show selects the geometry: SAFE fills only the two
    ''' base shear lines, Sarma_NV uses the slanted-side Sarma overloads, and every other method
    ''' builds vertical-sided corners from this slice and the next. Lines a method does not fill
    ''' keep their previous values.
    ''' </summary>
    Public Sub GetSliceForceLines(ByVal svDataSource As SYMENIASlopeBackEndDataSource, ByVal sliceIndex As Integer)
        Dim mass As SVSFEModels.EvneRa.S2D.Model.SlidingMass2D
        Dim aSlice As SVSFEModels.EvneRa.S2D.Model.Slice2D
        Dim nextSlice As SVSFEModels.EvneRa.S2D.Model.Slice2D
        mass = svDataSource.CriticalMassList(svDataSource.SlopeBEListsCurrentIndex)
        ' For SAFE the slice's right edge is the next slice's left edge, while the last slice ends
        ' at the midpoint of the crack's right upper and lower X. An index past the last slice
        ' sets nothing, and the method still returns here.
        If svDataSource.methodIndex_To_Show = SVSFEModels.EvneRa.Common.Constant.METHOD_INDEX.SAFE Then
            If sliceIndex < mass.slices.Count - 1 Then
                aSlice = mass.slices(sliceIndex)
                nextSlice = mass.slices(sliceIndex + 1)
                GetSliceBottomShearLine_SAFE_s(aSlice.leftX, nextSlice.leftX, aSlice.bottomLeftY, aSlice.topLeftY, _
                                               nextSlice.bottomLeftY, nextSlice.topLeftY, svDataSource.SlopeDirection, svDataSource.sliceLine_SAFE_base_s)
                GetSliceBottomShearLine_SAFE_a(aSlice.leftX, nextSlice.leftX, aSlice.bottomLeftY, aSlice.topLeftY, _
                                               nextSlice.bottomLeftY, nextSlice.topLeftY, svDataSource.SlopeDirection, svDataSource.sliceLine_SAFE_base_a)
            ElseIf sliceIndex = mass.slices.Count - 1 Then
                aSlice = mass.slices(sliceIndex)
                ' Example for the last slice's right edge: RightUpper.X = 20.0 and RightLower.X =
                ' 20.4 give xr = 20.2, while RightLower.Y and RightUpper.Y serve as that edge's
                ' bottom and top.
                GetSliceBottomShearLine_SAFE_s(aSlice.leftX, (mass.Crack4Points.RightUpper.X + mass.Crack4Points.RightLower.X) / 2, _
                                               aSlice.bottomLeftY, aSlice.topLeftY, mass.Crack4Points.RightLower.Y, mass.Crack4Points.RightUpper.Y, svDataSource.SlopeDirection, svDataSource.sliceLine_SAFE_base_s)
                GetSliceBottomShearLine_SAFE_a(aSlice.leftX, (mass.Crack4Points.RightUpper.X + mass.Crack4Points.RightLower.X) / 2, _
                                               aSlice.bottomLeftY, aSlice.topLeftY, mass.Crack4Points.RightLower.Y, mass.Crack4Points.RightUpper.Y, svDataSource.SlopeDirection, svDataSource.sliceLine_SAFE_base_a)
            End If
            Exit Sub
        End If
        ' For the first slice to the second last slice check if the top surface is extruded by the water line
        If svDataSource.methodIndex_To_Show = SVSFEModels.EvneRa.Common.Constant.METHOD_INDEX.Sarma_NV Then
            ' Sarma_NV indexes the slice directly, without a bounds test, and needs no next slice,
            ' since each Sarma slice carries its own right-side corners in Sarma_Slice. This path
            ' has no last-slice or no-strength handling.
            aSlice = mass.slices(sliceIndex)
            GetSliceWeightLine(aSlice, svDataSource.sliceLine_Weight)

            ' forceCos decides the side of the external horizontal arrow and sForceH that of the
            ' support arrow; the helpers use only the sign of these values.
            GetSliceExternalLoad_Horizontal(aSlice, svDataSource.external_load_h, svDataSource.SlopeDirection, aSlice.forceCos)
            GetSliceExternalLoad_Vertical(aSlice, svDataSource.external_load_v)
            GetSliceSupportLoad_Horizontal(aSlice, svDataSource.support_load_h, svDataSource.SlopeDirection, aSlice.sForceH)
            GetSliceSupportLoad_Vertical(aSlice, svDataSource.support_load_v)
            GetSliceLeftNormalLine(aSlice, svDataSource.SlopeDirection, svDataSource.sliceLine_LeftNormal)
            GetSliceRightNormalLine(aSlice, svDataSource.SlopeDirection, svDataSource.sliceLine_RightNormal)

            GetSliceLeftShearLine(aSlice, svDataSource.SlopeDirection, svDataSource.sliceLine_leftShear)
            GetSliceRightShearLine(aSlice, svDataSource.SlopeDirection, svDataSource.sliceLine_RightShear)
            GetSliceBottomShearLine(aSlice, svDataSource.SlopeDirection, svDataSource.sliceLine_BaseShear)

            ' aSlice.alfa is the base angle in radians, used to tilt the base normal line.
            GetSliceBottomNormalLine(aSlice, svDataSource.SlopeDirection, aSlice.alfa, svDataSource.sliceLine_BaseNormal)
            Exit Sub
        End If

        ' For other methods, slices 0 to Count - 2 take their right edge from the next slice's
        ' left side, slice Count - 1 uses the crack points, and any larger index draws nothing.
        If sliceIndex < mass.slices.Count - 1 Then
            aSlice = mass.slices(sliceIndex)
            nextSlice = mass.slices(sliceIndex + 1)
            ' The ground top topLeftY is used when the slice has no no-strength layer (index -1)
            ' or when that layer's top lies below the ground top. When topLeftNoStrengthY is at or
            ' above topLeftY, the no-strength top replaces the ground top. Example: with topLeftY
            ' 12, a topLeftNoStrengthY of 10 keeps 12, while 14 uses 14.
            If aSlice.noStrengthLayerRegionIndex = -1 OrElse _
                (aSlice.noStrengthLayerRegionIndex <> -1 AndAlso aSlice.topLeftNoStrengthY < aSlice.topLeftY) Then
                ' If the top surface is always the ground surface
                GetSliceWeightLine(aSlice.leftX, nextSlice.leftX, aSlice.bottomLeftY, aSlice.topLeftY, _
                                  nextSlice.bottomLeftY, nextSlice.topLeftY, svDataSource.sliceLine_Weight)
                GetSliceExternalLoad_Horizontal(aSlice.leftX, nextSlice.leftX, aSlice.bottomLeftY, aSlice.topLeftY, _
                                  nextSlice.bottomLeftY, nextSlice.topLeftY, svDataSource.external_load_h, svDataSource.SlopeDirection, aSlice.forceCos)
                GetSliceExternalLoad_Vertical(aSlice.leftX, nextSlice.leftX, aSlice.bottomLeftY, aSlice.topLeftY, _
                                  nextSlice.bottomLeftY, nextSlice.topLeftY, svDataSource.external_load_v)
                GetSliceSupportLoad_Horizontal(aSlice.leftX, nextSlice.leftX, aSlice.bottomLeftY, aSlice.topLeftY, _
                                 nextSlice.bottomLeftY, nextSlice.topLeftY, svDataSource.support_load_h, svDataSource.SlopeDirection, aSlice.sForceH)

                GetSliceSupportLoad_Vertical(aSlice.leftX, nextSlice.leftX, aSlice.bottomLeftY, aSlice.topLeftY, _
                                 nextSlice.bottomLeftY, nextSlice.topLeftY, svDataSource.support_load_v)

                GetSliceLeftNormalLine(aSlice.leftX, nextSlice.leftX, aSlice.bottomLeftY, aSlice.topLeftY, _
                                       nextSlice.bottomLeftY, nextSlice.topLeftY, svDataSource.sliceLine_LeftNormal)

                GetSliceRightNormalLine(aSlice.leftX, nextSlice.leftX, aSlice.bottomLeftY, aSlice.topLeftY, _
                                        nextSlice.bottomLeftY, nextSlice.topLeftY, svDataSource.sliceLine_RightNormal)

                GetSliceLeftShearLine(aSlice.leftX, nextSlice.leftX, aSlice.bottomLeftY, aSlice.topLeftY, _
                                      nextSlice.bottomLeftY, nextSlice.topLeftY, svDataSource.SlopeDirection, svDataSource.sliceLine_leftShear)
                GetSliceRightShearLine(aSlice.leftX, nextSlice.leftX, aSlice.bottomLeftY, aSlice.topLeftY, _
                                       nextSlice.bottomLeftY, nextSlice.topLeftY, svDataSource.SlopeDirection, svDataSource.sliceLine_RightShear)
                GetSliceBottomShearLine(aSlice.leftX, nextSlice.leftX, aSlice.bottomLeftY, aSlice.topLeftY, _
                                        nextSlice.bottomLeftY, nextSlice.topLeftY, svDataSource.SlopeDirection, svDataSource.sliceLine_BaseShear)
                GetSliceBottomNormalLine(aSlice.leftX, nextSlice.leftX, aSlice.bottomLeftY, aSlice.topLeftY, nextSlice.bottomLeftY, _
                                         nextSlice.topLeftY, svDataSource.SlopeDirection, aSlice.alfa, svDataSource.sliceLine_BaseNormal)
            ElseIf (aSlice.noStrengthLayerRegionIndex <> -1) Then
                GetSliceWeightLine(aSlice.leftX, nextSlice.leftX, aSlice.bottomLeftY, aSlice.topLeftNoStrengthY, _
                         nextSlice.bottomLeftY, nextSlice.topLeftNoStrengthY, svDataSource.sliceLine_Weight)

                GetSliceExternalLoad_Horizontal(aSlice.leftX, nextSlice.leftX, aSlice.bottomLeftY, aSlice.topLeftNoStrengthY, _
                         nextSlice.bottomLeftY, nextSlice.topLeftNoStrengthY, svDataSource.external_load_h, svDataSource.SlopeDirection, aSlice.forceCos)

                GetSliceExternalLoad_Vertical(aSlice.leftX, nextSlice.leftX, aSlice.bottomLeftY, aSlice.topLeftNoStrengthY, _
                         nextSlice.bottomLeftY, nextSlice.topLeftNoStrengthY, svDataSource.external_load_v)

                GetSliceSupportLoad_Horizontal(aSlice.leftX, nextSlice.leftX, aSlice.bottomLeftY, aSlice.topLeftNoStrengthY, _
                                nextSlice.bottomLeftY, nextSlice.topLeftNoStrengthY, svDataSource.support_load_h, svDataSource.SlopeDirection, aSlice.sForceH)

                GetSliceSupportLoad_Vertical(aSlice.leftX, nextSlice.leftX, aSlice.bottomLeftY, aSlice.topLeftNoStrengthY,
                                 nextSlice.bottomLeftY, nextSlice.topLeftNoStrengthY, svDataSource.support_load_v)

                GetSliceLeftNormalLine(aSlice.leftX, nextSlice.leftX, aSlice.bottomLeftY, aSlice.topLeftNoStrengthY, _
                         nextSlice.bottomLeftY, nextSlice.topLeftNoStrengthY, svDataSource.sliceLine_LeftNormal)
                GetSliceRightNormalLine(aSlice.leftX, nextSlice.leftX, aSlice.bottomLeftY, aSlice.topLeftNoStrengthY, _
                         nextSlice.bottomLeftY, nextSlice.topLeftNoStrengthY, svDataSource.sliceLine_RightNormal)

                GetSliceLeftShearLine(aSlice.leftX, nextSlice.leftX, aSlice.bottomLeftY, aSlice.topLeftNoStrengthY, _
                             nextSlice.bottomLeftY, nextSlice.topLeftNoStrengthY, svDataSource.SlopeDirection, svDataSource.sliceLine_leftShear)
                GetSliceRightShearLine(aSlice.leftX, nextSlice.leftX, aSlice.bottomLeftY, aSlice.topLeftNoStrengthY, _
                                   nextSlice.bottomLeftY, nextSlice.topLeftNoStrengthY, svDataSource.SlopeDirection, svDataSource.sliceLine_RightShear)
                GetSliceBottomShearLine(aSlice.leftX, nextSlice.leftX, aSlice.bottomLeftY, aSlice.topLeftNoStrengthY, _
                             nextSlice.bottomLeftY, nextSlice.topLeftNoStrengthY, svDataSource.SlopeDirection, svDataSource.sliceLine_BaseShear)
                GetSliceBottomNormalLine(aSlice.leftX, nextSlice.leftX, aSlice.bottomLeftY, aSlice.topLeftNoStrengthY, _
                        nextSlice.bottomLeftY, nextSlice.topLeftNoStrengthY, svDataSource.SlopeDirection, aSlice.alfa, svDataSource.sliceLine_BaseNormal)
            End If

        ElseIf sliceIndex = mass.slices.Count - 1 Then
            aSlice = mass.slices(sliceIndex)
            ' The last slice applies the same top test, but its right edge always uses the crack's
            ' RightLower.Y and RightUpper.Y, so only the left top differs between the two
            ' branches.
            If aSlice.noStrengthLayerRegionIndex = -1 OrElse _
                    (aSlice.noStrengthLayerRegionIndex <> -1 AndAlso aSlice.topLeftNoStrengthY < aSlice.topLeftY) Then
                ' If the top surface is always the ground surface
                GetSliceWeightLine(aSlice.leftX, (mass.Crack4Points.RightUpper.X + mass.Crack4Points.RightLower.X) / 2, _
                                   aSlice.bottomLeftY, aSlice.topLeftY, mass.Crack4Points.RightLower.Y, mass.Crack4Points.RightUpper.Y, svDataSource.sliceLine_Weight)

                GetSliceExternalLoad_Horizontal(aSlice.leftX, (mass.Crack4Points.RightUpper.X + mass.Crack4Points.RightLower.X) / 2, _
                                   aSlice.bottomLeftY, aSlice.topLeftY, mass.Crack4Points.RightLower.Y, mass.Crack4Points.RightUpper.Y, svDataSource.external_load_h, svDataSource.SlopeDirection, aSlice.forceCos)

                GetSliceExternalLoad_Vertical(aSlice.leftX, (mass.Crack4Points.RightUpper.X + mass.Crack4Points.RightLower.X) / 2, _
                                   aSlice.bottomLeftY, aSlice.topLeftY, mass.Crack4Points.RightLower.Y, mass.Crack4Points.RightUpper.Y, svDataSource.external_load_v)
                GetSliceSupportLoad_Horizontal(aSlice.leftX, (mass.Crack4Points.RightUpper.X + mass.Crack4Points.RightLower.X) / 2, _
                                   aSlice.bottomLeftY, aSlice.topLeftY, mass.Crack4Points.RightLower.Y, mass.Crack4Points.RightUpper.Y, svDataSource.support_load_h, svDataSource.SlopeDirection, aSlice.sForceH)
                GetSliceSupportLoad_Vertical(aSlice.leftX, (mass.Crack4Points.RightUpper.X + mass.Crack4Points.RightLower.X) / 2, _
                                          aSlice.bottomLeftY, aSlice.topLeftY, mass.Crack4Points.RightLower.Y, mass.Crack4Points.RightUpper.Y, svDataSource.support_load_v)

                GetSliceLeftNormalLine(aSlice.leftX, (mass.Crack4Points.RightUpper.X + mass.Crack4Points.RightLower.X) / 2, _
                                       aSlice.bottomLeftY, aSlice.topLeftY, mass.Crack4Points.RightLower.Y, mass.Crack4Points.RightUpper.Y, svDataSource.sliceLine_LeftNormal)

                GetSliceRightNormalLine(aSlice.leftX, (mass.Crack4Points.RightUpper.X + mass.Crack4Points.RightLower.X) / 2, _
                                                         aSlice.bottomLeftY, aSlice.topLeftY, mass.Crack4Points.RightLower.Y, mass.Crack4Points.RightUpper.Y, svDataSource.sliceLine_RightNormal)

                GetSliceLeftShearLine(aSlice.leftX, (mass.Crack4Points.RightUpper.X + mass.Crack4Points.RightLower.X) / 2, _
                                      aSlice.bottomLeftY, aSlice.topLeftY, mass.Crack4Points.RightLower.Y, mass.Crack4Points.RightUpper.Y, svDataSource.SlopeDirection, svDataSource.sliceLine_leftShear)
                GetSliceRightShearLine(aSlice.leftX, (mass.Crack4Points.RightUpper.X + mass.Crack4Points.RightLower.X) / 2, _
                                       aSlice.bottomLeftY, aSlice.topLeftY, mass.Crack4Points.RightLower.Y, mass.Crack4Points.RightUpper.Y, svDataSource.SlopeDirection, svDataSource.sliceLine_RightShear)
                GetSliceBottomShearLine(aSlice.leftX, (mass.Crack4Points.RightUpper.X + mass.Crack4Points.RightLower.X) / 2, _
                                        aSlice.bottomLeftY, aSlice.topLeftY, mass.Crack4Points.RightLower.Y, mass.Crack4Points.RightUpper.Y, svDataSource.SlopeDirection, svDataSource.sliceLine_BaseShear)

                GetSliceBottomNormalLine(aSlice.leftX, (mass.Crack4Points.RightUpper.X + mass.Crack4Points.RightLower.X) / 2, _
                                         aSlice.bottomLeftY, aSlice.topLeftY, mass.Crack4Points.RightLower.Y, mass.Crack4Points.RightUpper.Y, svDataSource.SlopeDirection, aSlice.alfa, svDataSource.sliceLine_BaseNormal)

            ElseIf (aSlice.noStrengthLayerRegionIndex <> -1) Then
                GetSliceWeightLine(aSlice.leftX, (mass.Crack4Points.RightUpper.X + mass.Crack4Points.RightLower.X) / 2, _
                                   aSlice.bottomLeftY, aSlice.topLeftNoStrengthY, mass.Crack4Points.RightLower.Y, mass.Crack4Points.RightUpper.Y, svDataSource.sliceLine_Weight)


                GetSliceExternalLoad_Horizontal(aSlice.leftX, (mass.Crack4Points.RightUpper.X + mass.Crack4Points.RightLower.X) / 2, _
                                                   aSlice.bottomLeftY, aSlice.topLeftNoStrengthY, mass.Crack4Points.RightLower.Y, _
                                                   mass.Crack4Points.RightUpper.Y, svDataSource.external_load_h, svDataSource.SlopeDirection, aSlice.forceCos)

                GetSliceExternalLoad_Vertical(aSlice.leftX, (mass.Crack4Points.RightUpper.X + mass.Crack4Points.RightLower.X) / 2, _
                                                   aSlice.bottomLeftY, aSlice.topLeftNoStrengthY, mass.Crack4Points.RightLower.Y, _
                                                   mass.Crack4Points.RightUpper.Y, svDataSource.external_load_v)

                GetSliceSupportLoad_Horizontal(aSlice.leftX, (mass.Crack4Points.RightUpper.X + mass.Crack4Points.RightLower.X) / 2, _
                                                   aSlice.bottomLeftY, aSlice.topLeftNoStrengthY, mass.Crack4Points.RightLower.Y, _
                                                   mass.Crack4Points.RightUpper.Y, svDataSource.support_load_h, svDataSource.SlopeDirection, aSlice.sForceH)

                GetSliceSupportLoad_Vertical(aSlice.leftX, (mass.Crack4Points.RightUpper.X + mass.Crack4Points.RightLower.X) / 2, _
                                                   aSlice.bottomLeftY, aSlice.topLeftNoStrengthY, mass.Crack4Points.RightLower.Y, _
                                                   mass.Crack4Points.RightUpper.Y, svDataSource.support_load_v)

                GetSliceLeftNormalLine(aSlice.leftX, (mass.Crack4Points.RightUpper.X + mass.Crack4Points.RightLower.X) / 2, _
                                                   aSlice.bottomLeftY, aSlice.topLeftNoStrengthY, mass.Crack4Points.RightLower.Y, mass.Crack4Points.RightUpper.Y, svDataSource.sliceLine_LeftNormal)
                GetSliceRightNormalLine(aSlice.leftX, (mass.Crack4Points.RightUpper.X + mass.Crack4Points.RightLower.X) / 2, _
                                                         aSlice.bottomLeftY, aSlice.topLeftNoStrengthY, mass.Crack4Points.RightLower.Y, _
                                                         mass.Crack4Points.RightUpper.Y, svDataSource.sliceLine_RightNormal)

                GetSliceLeftShearLine(aSlice.leftX, (mass.Crack4Points.RightUpper.X + mass.Crack4Points.RightLower.X) / 2, _
                                                  aSlice.bottomLeftY, aSlice.topLeftNoStrengthY, mass.Crack4Points.RightLower.Y, _
                                                  mass.Crack4Points.RightUpper.Y, svDataSource.SlopeDirection, svDataSource.sliceLine_leftShear)
                GetSliceRightShearLine(aSlice.leftX, (mass.Crack4Points.RightUpper.X + mass.Crack4Points.RightLower.X) / 2, _
                                       aSlice.bottomLeftY, aSlice.topLeftNoStrengthY, mass.Crack4Points.RightLower.Y, _
                                       mass.Crack4Points.RightUpper.Y, svDataSource.SlopeDirection, svDataSource.sliceLine_RightShear)
                GetSliceBottomShearLine(aSlice.leftX, (mass.Crack4Points.RightUpper.X + mass.Crack4Points.RightLower.X) / 2, _
                                  aSlice.bottomLeftY, aSlice.topLeftNoStrengthY, mass.Crack4Points.RightLower.Y, _
                                  mass.Crack4Points.RightUpper.Y, svDataSource.SlopeDirection, svDataSource.sliceLine_BaseShear)
                GetSliceBottomNormalLine(aSlice.leftX, (mass.Crack4Points.RightUpper.X + mass.Crack4Points.RightLower.X) / 2, _
                                         aSlice.bottomLeftY, aSlice.topLeftNoStrengthY, mass.Crack4Points.RightLower.Y, _
                                         mass.Crack4Points.RightUpper.Y, svDataSource.SlopeDirection, aSlice.alfa, svDataSource.sliceLine_BaseNormal)
            End If
        End If
    End Sub
    'Get Slice weight sform line
    Public Sub GetSliceWeightLine(ByVal xl As Double, ByVal xr As Double, ByVal ylb As Double, ByVal ylt As Double, ByVal yrb As Double, ByVal yrt As Double, ByRef aLine2D As SVSFEModels.EvneRa.Common.Slope_DEF.LINE_2D)

        ' Builds a vertical line at the slice's mid x, running from the higher of the two tops
        ' down to the mean of the four corner heights. Example: xl 0, xr 2, ylb 0, ylt 4, yrb 1,
        ' yrt 5 give x = 1, ps.Y = 5 and pe.Y = (0 + 4 + 1 + 5) / 4 = 2.5, so the line runs
        ' downward from ps to pe.
        aLine2D.ps.X = (xl + xr) / 2
        aLine2D.pe.X = aLine2D.ps.X
        aLine2D.pe.Y = (ylb + ylt + yrb + yrt) / 4
        aLine2D.ps.Y = System.Math.Max(ylt, yrt)
    End Sub

    'Get Slice weight sform line
    Public Sub GetSliceWeightLine(ByVal aSlice As SVSFEModels.EvneRa.S2D.Model.Slice2D, ByRef aLine2D As SVSFEModels.EvneRa.Common.Slope_DEF.LINE_2D)

        ' The Sarma overload averages four corner x values (bottom-left leftX, top-left, top-right
        ' and bottom-right) because its sides are not vertical, so leftX alone gives only the
        ' bottom-left corner. Heights use topleftGroundY, never a no-strength top.
        aLine2D.ps.X = (aSlice.leftX + aSlice.Sarma_Slice.topLeftXi + aSlice.Sarma_Slice.topRightXi_1 + aSlice.Sarma_Slice.bottomRightXi_1) / 4
        aLine2D.pe.X = aLine2D.ps.X
        aLine2D.pe.Y = (aSlice.bottomLeftY + aSlice.topleftGroundY + aSlice.Sarma_Slice.topRightGroundYi_1 + aSlice.Sarma_Slice.bottomRightYi_1) / 4
        aLine2D.ps.Y = System.Math.Max(aSlice.topleftGroundY, aSlice.Sarma_Slice.topRightGroundYi_1)
    End Sub


    'Get slice external load vertical line
    Public Sub GetSliceExternalLoad_Vertical(ByVal xl As Double, ByVal xr As Double, ByVal ylb As Double, ByVal ylt As Double, ByVal yrb As Double, ByVal yrt As Double, ByRef aLine2D As SVSFEModels.EvneRa.Common.Slope_DEF.LINE_2D)

        ' Builds a vertical arrow that ends on the higher top and starts above it by a quarter of
        ' the summed left and right heights, which is half the mean height. Example: ylb 0, ylt 4,
        ' yrb 1, yrt 5 give pe.Y = 5 and ps.Y = 5 + (5 + 4 - 1 - 0) / 4 = 7, so the line points
        ' down onto the surface.
        aLine2D.ps.X = (xl + xr) / 2
        aLine2D.pe.X = aLine2D.ps.X
        aLine2D.pe.Y = System.Math.Max(ylt, yrt)
        aLine2D.ps.Y = aLine2D.pe.Y + (yrt + ylt - yrb - ylb) / 4
    End Sub

    'Get slice external load vertical line
    Public Sub GetSliceExternalLoad_Vertical(ByVal aSlice As SVSFEModels.EvneRa.S2D.Model.Slice2D, ByRef aLine2D As SVSFEModels.EvneRa.Common.Slope_DEF.LINE_2D)

        ' Same rule with Sarma corners: x is the four-corner average, and the heights are the
        ' ground tops minus the base corners.
        aLine2D.ps.X = (aSlice.leftX + aSlice.Sarma_Slice.topLeftXi + aSlice.Sarma_Slice.topRightXi_1 + aSlice.Sarma_Slice.bottomRightXi_1) / 4
        aLine2D.pe.X = aLine2D.ps.X
        aLine2D.pe.Y = System.Math.Max(aSlice.topleftGroundY, aSlice.Sarma_Slice.topRightGroundYi_1)
        aLine2D.ps.Y = aLine2D.pe.Y + (aSlice.topleftGroundY + aSlice.Sarma_Slice.topRightGroundYi_1 - aSlice.Sarma_Slice.bottomRightYi_1 - aSlice.bottomLeftY) / 4
    End Sub

    'Get load line of slice external load
    Public Sub GetSliceExternalLoad_Horizontal(ByVal xl As Double, ByVal xr As Double, ByVal ylb As Double, ByVal ylt As Double, ByVal yrb As Double, ByVal yrt As Double, ByRef aLine2D As SVSFEModels.EvneRa.Common.Slope_DEF.LINE_2D, _
                                               ByVal slopeDirection As SVSFEModels.EvneRa.Common.Constant.SLOPE_DIRECTION, _
                                               ByVal theF As Double)

        ' And binds tighter than OrElse, so each half reads as (direction And sign). A positive
        ' theF on a Right_To_Left slope, or a negative theF on Left_To_Right, places the line left
        ' of the slice. A theF of exactly 0 matches neither block and leaves aLine2D unchanged.
        If slopeDirection = SVSFEModels.EvneRa.Common.Constant.SLOPE_DIRECTION.Right_To_Left And theF > 0 OrElse _
            slopeDirection = SVSFEModels.EvneRa.Common.Constant.SLOPE_DIRECTION.Left_To_Right And theF < 0 Then
            aLine2D.pe.Y = (ylb + ylt) / 2
            aLine2D.ps.Y = aLine2D.pe.Y
            ' Example with xl 10 and xr 12 (width 2): pe.X = 10 - 2 / 6 = 9.667 and ps.X = 9.667 -
            ' 3.6 = 6.067, so the line points right toward the slice at the left side's
            ' mid-height. 1.8F is a Single literal widened to Double in this expression.
            aLine2D.pe.X = xl - (xr - xl) / 6
            aLine2D.ps.X = aLine2D.pe.X - (xr - xl) * 1.8F
            Exit Sub
        End If
        If slopeDirection = SVSFEModels.EvneRa.Common.Constant.SLOPE_DIRECTION.Right_To_Left And theF < 0 OrElse _
            slopeDirection = SVSFEModels.EvneRa.Common.Constant.SLOPE_DIRECTION.Left_To_Right And theF > 0 Then
            aLine2D.pe.Y = (ylb + ylt) / 2
            aLine2D.ps.Y = aLine2D.pe.Y
            ' Mirror case: with xl 10 and xr 12, pe.X = 12.333 and ps.X = 15.933, so the line
            ' points left toward the slice. Y still comes from the left side's mid-height, using
            ' ylb and ylt.
            aLine2D.pe.X = xr + (xr - xl) / 6
            aLine2D.ps.X = aLine2D.pe.X + (xr - xl) * 1.8F
        End If
    End Sub

    'Get load line of slice external load
    Public Sub GetSliceExternalLoad_Horizontal(ByVal aSlice As SVSFEModels.EvneRa.S2D.Model.Slice2D, ByRef aLine2D As SVSFEModels.EvneRa.Common.Slope_DEF.LINE_2D, _
                                               ByVal slopeDirection As SVSFEModels.EvneRa.Common.Constant.SLOPE_DIRECTION, _
                                               ByVal theF As Double)
        ' The edge x values are the midpoints of each slanted side: the left from leftX and
        ' topLeftXi, the right from topRightXi_1 and bottomRightXi_1. The height is the mean of
        ' the four corners rather than the left side's mid-height.
        Dim xl As Double = (aSlice.leftX + aSlice.Sarma_Slice.topLeftXi) / 2
        Dim xr As Double = (aSlice.Sarma_Slice.topRightXi_1 + aSlice.Sarma_Slice.bottomRightXi_1) / 2

        If slopeDirection = SVSFEModels.EvneRa.Common.Constant.SLOPE_DIRECTION.Right_To_Left And theF > 0 OrElse _
            slopeDirection = SVSFEModels.EvneRa.Common.Constant.SLOPE_DIRECTION.Left_To_Right And theF < 0 Then
            aLine2D.pe.Y = (aSlice.bottomLeftY + aSlice.topleftGroundY + aSlice.Sarma_Slice.topRightGroundYi_1 + aSlice.Sarma_Slice.bottomRightYi_1) / 4
            aLine2D.ps.Y = aLine2D.pe.Y
            aLine2D.pe.X = xl - (xr - xl) / 6
            aLine2D.ps.X = aLine2D.pe.X - (xr - xl) * 1.8F
            Exit Sub
        End If
        If slopeDirection = SVSFEModels.EvneRa.Common.Constant.SLOPE_DIRECTION.Right_To_Left And theF < 0 OrElse _
            slopeDirection = SVSFEModels.EvneRa.Common.Constant.SLOPE_DIRECTION.Left_To_Right And theF > 0 Then
            aLine2D.pe.Y = (aSlice.bottomLeftY + aSlice.topleftGroundY + aSlice.Sarma_Slice.topRightGroundYi_1 + aSlice.Sarma_Slice.bottomRightYi_1) / 4
            aLine2D.ps.Y = aLine2D.pe.Y
            aLine2D.pe.X = xr + (xr - xl) / 6
            aLine2D.ps.X = aLine2D.pe.X + (xr - xl) * 1.8F
        End If
    End Sub

    ' Get slice external load vertical line
    Public Sub GetSliceSupportLoad_Vertical(ByVal xl As Double, ByVal xr As Double, ByVal ylb As Double, ByVal ylt As Double, ByVal yrb As Double, ByVal yrt As Double, _
                                            ByRef aLine2D As SVSFEModels.EvneRa.Common.Slope_DEF.LINE_2D)

        ' Works like the external vertical load line but is twice as long: the start sits above
        ' the higher top by half the summed heights, which is the full mean height. With ylb 0,
        ' ylt 4, yrb 1, yrt 5 this gives pe.Y = 5 and ps.Y = 9.
        aLine2D.ps.X = (xl + xr) / 2
        aLine2D.pe.X = aLine2D.ps.X
        aLine2D.pe.Y = System.Math.Max(ylt, yrt)
        aLine2D.ps.Y = aLine2D.pe.Y + (yrt + ylt - yrb - ylb) / 2
    End Sub

    ' Get slice external load vertical line
    Public Sub GetSliceSupportLoad_Vertical(ByVal aSlice As SVSFEModels.EvneRa.S2D.Model.Slice2D, ByRef aLine2D As SVSFEModels.EvneRa.Common.Slope_DEF.LINE_2D)

        ' Same as the vertical-sided version, using the four-corner mean x and the Sarma ground
        ' tops and base corners.
        aLine2D.ps.X = (aSlice.leftX + aSlice.Sarma_Slice.topLeftXi + aSlice.Sarma_Slice.topRightXi_1 + aSlice.Sarma_Slice.bottomRightXi_1) / 4
        aLine2D.pe.X = aLine2D.ps.X
        aLine2D.pe.Y = System.Math.Max(aSlice.topleftGroundY, aSlice.Sarma_Slice.topRightGroundYi_1)
        aLine2D.ps.Y = aLine2D.pe.Y + (aSlice.topleftGroundY + aSlice.Sarma_Slice.topRightGroundYi_1 - aSlice.Sarma_Slice.bottomRightYi_1 - aSlice.bottomLeftY) / 2
    End Sub

    'Get load line of slice support load
    Public Sub GetSliceSupportLoad_Horizontal(ByVal xl As Double, ByVal xr As Double, ByVal ylb As Double, ByVal ylt As Double, ByVal yrb As Double, ByVal yrt As Double, ByRef aLine2D As SVSFEModels.EvneRa.Common.Slope_DEF.LINE_2D, _
                                              ByVal slopeDirection As SVSFEModels.EvneRa.Common.Constant.SLOPE_DIRECTION, _
                                              ByVal theF As Double)

        ' Uses the same side rule and the same offsets as the external horizontal load.
        ' GetSliceForceLines passes sForceH here and forceCos for external loads, so the two
        ' arrows share a side only when those forces have the same sign.
        If slopeDirection = SVSFEModels.EvneRa.Common.Constant.SLOPE_DIRECTION.Right_To_Left And theF > 0 OrElse _
            slopeDirection = SVSFEModels.EvneRa.Common.Constant.SLOPE_DIRECTION.Left_To_Right And theF < 0 Then
            aLine2D.pe.Y = (ylb + ylt) / 2
            aLine2D.ps.Y = aLine2D.pe.Y
            aLine2D.pe.X = xl - (xr - xl) / 6
            aLine2D.ps.X = aLine2D.pe.X - (xr - xl) * 1.8F
            Exit Sub
        End If
        If slopeDirection = SVSFEModels.EvneRa.Common.Constant.SLOPE_DIRECTION.Right_To_Left And theF < 0 OrElse _
              slopeDirection = SVSFEModels.EvneRa.Common.Constant.SLOPE_DIRECTION.Left_To_Right And theF > 0 Then
            aLine2D.pe.Y = (ylb + ylt) / 2
            aLine2D.ps.Y = aLine2D.pe.Y
            aLine2D.pe.X = xr + (xr - xl) / 6
            aLine2D.ps.X = aLine2D.pe.X + (xr - xl) * 1.8F
        End If
    End Sub

    'Get load line of slice support load
    Public Sub GetSliceSupportLoad_Horizontal(ByVal aSlice As SVSFEModels.EvneRa.S2D.Model.Slice2D, ByRef aLine2D As SVSFEModels.EvneRa.Common.Slope_DEF.LINE_2D, _
                                              ByVal slopeDirection As SVSFEModels.EvneRa.Common.Constant.SLOPE_DIRECTION, _
                                              ByVal theF As Double)
        ' Same geometry as the Sarma external horizontal load: side-midpoint edges and a
        ' four-corner mean height.
        Dim xl As Double = (aSlice.leftX + aSlice.Sarma_Slice.topLeftXi) / 2
        Dim xr As Double = (aSlice.Sarma_Slice.topRightXi_1 + aSlice.Sarma_Slice.bottomRightXi_1) / 2

        If slopeDirection = SVSFEModels.EvneRa.Common.Constant.SLOPE_DIRECTION.Right_To_Left And theF > 0 OrElse _
            slopeDirection = SVSFEModels.EvneRa.Common.Constant.SLOPE_DIRECTION.Left_To_Right And theF < 0 Then
            aLine2D.pe.Y = (aSlice.bottomLeftY + aSlice.topleftGroundY + aSlice.Sarma_Slice.topRightGroundYi_1 + aSlice.Sarma_Slice.bottomRightYi_1) / 4
            aLine2D.ps.Y = aLine2D.pe.Y
            aLine2D.pe.X = xl - (xr - xl) / 6
            aLine2D.ps.X = aLine2D.pe.X - (xr - xl) * 1.8F
            Exit Sub
        End If
        If slopeDirection = SVSFEModels.EvneRa.Common.Constant.SLOPE_DIRECTION.Right_To_Left And theF < 0 OrElse _
              slopeDirection = SVSFEModels.EvneRa.Common.Constant.SLOPE_DIRECTION.Left_To_Right And theF > 0 Then
            aLine2D.pe.Y = (aSlice.bottomLeftY + aSlice.topleftGroundY + aSlice.Sarma_Slice.topRightGroundYi_1 + aSlice.Sarma_Slice.bottomRightYi_1) / 4
            aLine2D.ps.Y = aLine2D.pe.Y
            aLine2D.pe.X = xr + (xr - xl) / 6
            aLine2D.ps.X = aLine2D.pe.X + (xr - xl) * 1.8F
        End If
    End Sub

    'Normal line of slice left (active side of slice--> negative slip direction)
    Public Sub GetSliceLeftNormalLine(ByVal xl As Double, ByVal xr As Double, ByVal ylb As Double, ByVal ylt As Double, ByVal yrb As Double, ByVal yrt As Double, ByRef aLine2D As SVSFEModels.EvneRa.Common.Slope_DEF.LINE_2D)

        ' Builds a horizontal line at the left side's mid-height that ends a twelfth of the width
        ' left of xl and starts 1.5 widths further left, so it points right into the slice.
        ' Example: xl 10, xr 12, ylb 0, ylt 4 give pe = (9.833, 2) and ps = (6.833, 2). Vertical
        ' sides need no slopeDirection.
        aLine2D.pe.Y = (ylb + ylt) / 2
        aLine2D.ps.Y = aLine2D.pe.Y
        aLine2D.pe.X = xl - (xr - xl) / 12
        aLine2D.ps.X = aLine2D.pe.X - (xr - xl) * 1.5
    End Sub

    ''' <summary>
    ''' The left edge x is the midpoint of the slanted left side, and the gap is a fifteenth of the
    ''' width. The line is tilted by sideLineAnglei: since ps.X - pe.X is -1.5 widths, ps.Y rises by
    ''' 1.5 times width times tan(angle) for Right_To_Left and falls by the same amount for
    ''' Left_To_Right. Example: width 2 and angle 0.1 rad (tan about 0.1003) give ps.Y = pe.Y +
    ''' 0.301 for Right_To_Left. An angle of 0 gives a horizontal line.
    ''' </summary>
    Public Sub GetSliceLeftNormalLine(ByVal aSlice As SVSFEModels.EvneRa.S2D.Model.Slice2D, ByVal slopeDirection As SVSFEModels.EvneRa.Common.Constant.SLOPE_DIRECTION, ByRef aLine2D As SVSFEModels.EvneRa.Common.Slope_DEF.LINE_2D)
        Dim xl As Double = (aSlice.leftX + aSlice.Sarma_Slice.topLeftXi) / 2
        Dim xr As Double = (aSlice.Sarma_Slice.topRightXi_1 + aSlice.Sarma_Slice.bottomRightXi_1) / 2
        aLine2D.pe.Y = (aSlice.bottomLeftY + aSlice.topleftGroundY) / 2
        aLine2D.pe.X = xl - (xr - xl) / 15
        aLine2D.ps.X = aLine2D.pe.X - (xr - xl) * 1.5
        If slopeDirection = SVSFEModels.EvneRa.Common.Constant.SLOPE_DIRECTION.Right_To_Left Then
            aLine2D.ps.Y = aLine2D.pe.Y - (aLine2D.ps.X - aLine2D.pe.X) * System.Math.Tan(aSlice.Sarma_Slice.sideLineAnglei)
        Else
            aLine2D.ps.Y = aLine2D.pe.Y + (aLine2D.ps.X - aLine2D.pe.X) * System.Math.Tan(aSlice.Sarma_Slice.sideLineAnglei)
        End If
    End Sub

    ' Get normal line of slice right side (passive side of slice-->positive slip direction)
    Public Sub GetSliceRightNormalLine(ByVal xl As Double, ByVal xr As Double, ByVal ylb As Double, ByVal ylt As Double, ByVal yrb As Double, ByVal yrt As Double, ByRef aLine2D As SVSFEModels.EvneRa.Common.Slope_DEF.LINE_2D)

        ' Mirror of the left normal: at the right side's mid-height, ending a twelfth of the width
        ' right of xr and starting 1.5 widths further right, so it points left into the slice.
        ' With xl 10, xr 12, yrb 1, yrt 5: pe = (12.167, 3), ps = (15.167, 3).
        aLine2D.pe.Y = (yrb + yrt) / 2
        aLine2D.ps.Y = aLine2D.pe.Y
        aLine2D.pe.X = xr + (xr - xl) / 12
        aLine2D.ps.X = aLine2D.pe.X + (xr - xl) * 1.5
    End Sub
    ''' <summary>
    ''' Uses the right side's angle sideLineAnglei_1. Here ps.X - pe.X is +1.5 widths, so
    ''' Right_To_Left lowers ps.Y by 1.5 times width times tan(angle) and Left_To_Right raises it by
    ''' the same amount.
    ''' </summary>
    Public Sub GetSliceRightNormalLine(ByVal aSlice As SVSFEModels.EvneRa.S2D.Model.Slice2D, ByVal slopeDirection As SVSFEModels.EvneRa.Common.Constant.SLOPE_DIRECTION, ByRef aLine2D As SVSFEModels.EvneRa.Common.Slope_DEF.LINE_2D)
        Dim xl As Double = (aSlice.leftX + aSlice.Sarma_Slice.topLeftXi) / 2
        Dim xr As Double = (aSlice.Sarma_Slice.topRightXi_1 + aSlice.Sarma_Slice.bottomRightXi_1) / 2
        aLine2D.pe.Y = (aSlice.Sarma_Slice.topRightGroundYi_1 + aSlice.Sarma_Slice.bottomRightYi_1) / 2
        aLine2D.pe.X = xr + (xr - xl) / 15
        aLine2D.ps.X = aLine2D.pe.X + (xr - xl) * 1.5
        If slopeDirection = SVSFEModels.EvneRa.Common.Constant.SLOPE_DIRECTION.Right_To_Left Then
            aLine2D.ps.Y = aLine2D.pe.Y - (aLine2D.ps.X - aLine2D.pe.X) * System.Math.Tan(aSlice.Sarma_Slice.sideLineAnglei_1)
        Else
            aLine2D.ps.Y = aLine2D.pe.Y + (aLine2D.ps.X - aLine2D.pe.X) * System.Math.Tan(aSlice.Sarma_Slice.sideLineAnglei_1)
        End If
    End Sub

    ' Get line of left shear force
    Public Sub GetSliceLeftShearLine(ByVal xl As Double, ByVal xr As Double, ByVal ylb As Double, ByVal ylt As Double, ByVal yrb As Double, ByVal yrt As Double, _
                                     ByVal slopeDirection As SVSFEModels.EvneRa.Common.Constant.SLOPE_DIRECTION, _
                                     ByRef aLine2D As SVSFEModels.EvneRa.Common.Slope_DEF.LINE_2D)
        ' Builds a vertical line a twelfth of the width left of xl. For Right_To_Left it runs up
        ' from 1/50 of the height above the base to 1/100 below mid-height; for Left_To_Right it
        ' runs down from 1/50 below the top to 1/100 above mid-height, so the two directions point
        ' opposite ways. Example with ylb 0, ylt 10: Right_To_Left gives ps.Y 0.2 and pe.Y 4.9;
        ' Left_To_Right gives ps.Y 9.8 and pe.Y 5.1.
        aLine2D.pe.X = xl - (xr - xl) / 12
        aLine2D.ps.X = aLine2D.pe.X
        If slopeDirection = SVSFEModels.EvneRa.Common.Constant.SLOPE_DIRECTION.Right_To_Left Then
            aLine2D.pe.Y = (ylb + ylt) / 2 - (ylt - ylb) / 100
            aLine2D.ps.Y = ylb + (ylt - ylb) / 50
        Else
            aLine2D.pe.Y = (ylb + ylt) / 2 + (ylt - ylb) / 100
            aLine2D.ps.Y = ylt - (ylt - ylb) / 50
        End If
    End Sub
    ''' <summary>
    ''' The Y values follow the vertical-side rule using the left base and the ground top. x is then
    ''' moved along the slanted side: ps.X = pe.X plus or minus (ps.Y - pe.Y) times
    ''' tan(sideLineAnglei). Example for Right_To_Left with ylb 0, ylt 10 and tan 0.1003: ps.Y -
    ''' pe.Y = 0.2 - 4.9 = -4.7, so ps.X = pe.X - 0.471.
    ''' </summary>
    Public Sub GetSliceLeftShearLine(ByVal aSlice As SVSFEModels.EvneRa.S2D.Model.Slice2D, ByVal slopeDirection As SVSFEModels.EvneRa.Common.Constant.SLOPE_DIRECTION, ByRef aLine2D As SVSFEModels.EvneRa.Common.Slope_DEF.LINE_2D)
        Dim xl As Double = (aSlice.leftX + aSlice.Sarma_Slice.topLeftXi) / 2
        Dim xr As Double = (aSlice.Sarma_Slice.topRightXi_1 + aSlice.Sarma_Slice.bottomRightXi_1) / 2
        Dim ylb As Double = aSlice.bottomLeftY
        Dim ylt As Double = aSlice.topleftGroundY
        aLine2D.pe.X = xl - (xr - xl) / 15
        If slopeDirection = SVSFEModels.EvneRa.Common.Constant.SLOPE_DIRECTION.Right_To_Left Then
            aLine2D.pe.Y = (ylb + ylt) / 2 - (ylt - ylb) / 100
            aLine2D.ps.Y = ylb + (ylt - ylb) / 50
            aLine2D.ps.X = aLine2D.pe.X + (aLine2D.ps.Y - aLine2D.pe.Y) * System.Math.Tan(aSlice.Sarma_Slice.sideLineAnglei)
        Else
            aLine2D.pe.Y = (ylb + ylt) / 2 + (ylt - ylb) / 100
            aLine2D.ps.Y = ylt - (ylt - ylb) / 50
            aLine2D.ps.X = aLine2D.pe.X - (aLine2D.ps.Y - aLine2D.pe.Y) * System.Math.Tan(aSlice.Sarma_Slice.sideLineAnglei)
        End If
    End Sub

    ' Get line of right shear force
    Public Sub GetSliceRightShearLine(ByVal xl As Double, ByVal xr As Double, ByVal ylb As Double, ByVal ylt As Double, ByVal yrb As Double, ByVal yrt As Double, _
         ByVal slopeDirection As SVSFEModels.EvneRa.Common.Constant.SLOPE_DIRECTION, _
         ByRef aLine2D As SVSFEModels.EvneRa.Common.Slope_DEF.LINE_2D)
        ' Mirror of the left shear on the right side, with the directions swapped: Right_To_Left
        ' points down from near the top, and Left_To_Right points up from near the base. Example
        ' with yrb 1, yrt 6 for Right_To_Left: ps.Y = 6 - 5 / 50 = 5.9 and pe.Y = 3.5 + 5 / 100 =
        ' 3.55.
        aLine2D.pe.X = xr + (xr - xl) / 12
        aLine2D.ps.X = aLine2D.pe.X
        If slopeDirection = SVSFEModels.EvneRa.Common.Constant.SLOPE_DIRECTION.Right_To_Left Then
            aLine2D.pe.Y = (yrb + yrt) / 2 + (yrt - yrb) / 100
            aLine2D.ps.Y = yrt - (yrt - yrb) / 50
        Else
            aLine2D.pe.Y = (yrb + yrt) / 2 - (yrt - yrb) / 100
            aLine2D.ps.Y = yrb + (yrt - yrb) / 50
        End If
    End Sub

    ''' <summary>
    ''' Right-side counterpart of the Sarma left shear, using the right base corner, the right
    ''' ground top and sideLineAnglei_1 for the slant.
    ''' </summary>
    Public Sub GetSliceRightShearLine(ByVal aSlice As SVSFEModels.EvneRa.S2D.Model.Slice2D, ByVal slopeDirection As SVSFEModels.EvneRa.Common.Constant.SLOPE_DIRECTION, ByRef aLine2D As SVSFEModels.EvneRa.Common.Slope_DEF.LINE_2D)
        Dim xl As Double = (aSlice.leftX + aSlice.Sarma_Slice.topLeftXi) / 2
        Dim xr As Double = (aSlice.Sarma_Slice.topRightXi_1 + aSlice.Sarma_Slice.bottomRightXi_1) / 2
        Dim yrb As Double = aSlice.Sarma_Slice.bottomRightYi_1
        Dim yrt As Double = aSlice.Sarma_Slice.topRightGroundYi_1
        aLine2D.pe.X = xr + (xr - xl) / 15
        If slopeDirection = SVSFEModels.EvneRa.Common.Constant.SLOPE_DIRECTION.Right_To_Left Then
            aLine2D.pe.Y = (yrb + yrt) / 2 + (yrt - yrb) / 100
            aLine2D.ps.Y = yrt - (yrt - yrb) / 50
            aLine2D.ps.X = aLine2D.pe.X + (aLine2D.ps.Y - aLine2D.pe.Y) * System.Math.Tan(aSlice.Sarma_Slice.sideLineAnglei_1)
        Else
            aLine2D.pe.Y = (yrb + yrt) / 2 - (yrt - yrb) / 100
            aLine2D.ps.Y = yrb + (yrt - yrb) / 50
            aLine2D.ps.X = aLine2D.pe.X - (aLine2D.ps.Y - aLine2D.pe.Y) * System.Math.Tan(aSlice.Sarma_Slice.sideLineAnglei_1)
        End If
    End Sub


    ' Get line of bottom shear force
    Public Sub GetSliceBottomShearLine(ByVal xl As Double, ByVal xr As Double, ByVal ylb As Double, ByVal ylt As Double, ByVal yrb As Double, ByVal yrt As Double, _
        ByVal slopeDirection As SVSFEModels.EvneRa.Common.Constant.SLOPE_DIRECTION, _
        ByRef aLine2D As SVSFEModels.EvneRa.Common.Slope_DEF.LINE_2D)
        ' Builds a line along the base, moved below each base corner by 1/50 of that side's
        ' height. Right_To_Left runs from the left corner to the right one, and Left_To_Right runs
        ' the other way. Example: xl 0, xr 2, ylb 0, ylt 10, yrb 1, yrt 6 give ps = (0, -0.2) and
        ' pe = (2, 0.9) for Right_To_Left.
        If slopeDirection = SVSFEModels.EvneRa.Common.Constant.SLOPE_DIRECTION.Right_To_Left Then
            aLine2D.ps.X = xl
            aLine2D.pe.X = xr
            aLine2D.ps.Y = ylb - (ylt - ylb) / 50
            aLine2D.pe.Y = yrb - (yrt - yrb) / 50
        Else
            aLine2D.ps.X = xr
            aLine2D.pe.X = xl
            aLine2D.ps.Y = yrb - (yrt - yrb) / 50
            aLine2D.pe.Y = ylb - (ylt - ylb) / 50
        End If
    End Sub
    ''' <summary>
    ''' Uses the base corners leftX and bottomRightXi_1 rather than side midpoints, since the base
    ''' runs between those two points; heights are measured to the ground tops.
    ''' </summary>
    Public Sub GetSliceBottomShearLine(ByVal aSlice As SVSFEModels.EvneRa.S2D.Model.Slice2D, ByVal slopeDirection As SVSFEModels.EvneRa.Common.Constant.SLOPE_DIRECTION, ByRef aLine2D As SVSFEModels.EvneRa.Common.Slope_DEF.LINE_2D)
        Dim xl As Double = aSlice.leftX
        Dim xr As Double = aSlice.Sarma_Slice.bottomRightXi_1
        Dim ylb As Double = aSlice.bottomLeftY
        Dim ylt As Double = aSlice.topleftGroundY
        Dim yrb As Double = aSlice.Sarma_Slice.bottomRightYi_1
        Dim yrt As Double = aSlice.Sarma_Slice.topRightGroundYi_1
        If slopeDirection = SVSFEModels.EvneRa.Common.Constant.SLOPE_DIRECTION.Right_To_Left Then
            aLine2D.ps.X = xl
            aLine2D.pe.X = xr
            aLine2D.ps.Y = ylb - (ylt - ylb) / 50
            aLine2D.pe.Y = yrb - (yrt - yrb) / 50
        Else
            aLine2D.ps.X = xr
            aLine2D.pe.X = xl
            aLine2D.ps.Y = yrb - (yrt - yrb) / 50
            aLine2D.pe.Y = ylb - (ylt - ylb) / 50
        End If
    End Sub

    ' Get line of bottom shear force of SAFE, start y is less than end y
    Public Sub GetSliceBottomShearLine_SAFE_s(ByVal xl As Double, ByVal xr As Double, ByVal ylb As Double, ByVal ylt As Double, ByVal yrb As Double, ByVal yrt As Double, _
        ByVal slopeDirection As SVSFEModels.EvneRa.Common.Constant.SLOPE_DIRECTION, _
        ByRef aLine2D As SVSFEModels.EvneRa.Common.Slope_DEF.LINE_2D)
        ' Same as the base shear line but offset by 1/40 of the height, slightly further below the
        ' base. With the numbers from the base shear example, Right_To_Left gives ps = (0, -0.25)
        ' and pe = (2, 0.875).
        If slopeDirection = SVSFEModels.EvneRa.Common.Constant.SLOPE_DIRECTION.Right_To_Left Then
            aLine2D.ps.X = xl
            aLine2D.pe.X = xr
            aLine2D.ps.Y = ylb - (ylt - ylb) / 40
            aLine2D.pe.Y = yrb - (yrt - yrb) / 40
        Else
            aLine2D.ps.X = xr
            aLine2D.pe.X = xl
            aLine2D.ps.Y = yrb - (yrt - yrb) / 40
            aLine2D.pe.Y = ylb - (ylt - ylb) / 40
        End If
    End Sub

    ' Get line of bottom shear force of SAFE, start y is larger than end y
    Public Sub GetSliceBottomShearLine_SAFE_a(ByVal xl As Double, ByVal xr As Double, ByVal ylb As Double, ByVal ylt As Double, ByVal yrb As Double, ByVal yrt As Double, _
        ByVal slopeDirection As SVSFEModels.EvneRa.Common.Constant.SLOPE_DIRECTION, _
        ByRef aLine2D As SVSFEModels.EvneRa.Common.Slope_DEF.LINE_2D)
        ' Counterpart drawn above the base by 1/40 of the height and pointing the opposite way, so
        ' the two SAFE arrows straddle the base. Example with xl 0, xr 2, ylb 0, ylt 10, yrb 1,
        ' yrt 6 for Right_To_Left: ps = (2, 1.125) and pe = (0, 0.25).
        If slopeDirection = SVSFEModels.EvneRa.Common.Constant.SLOPE_DIRECTION.Right_To_Left Then
            aLine2D.ps.X = xr
            aLine2D.pe.X = xl
            aLine2D.ps.Y = yrb + (yrt - yrb) / 40
            aLine2D.pe.Y = ylb + (ylt - ylb) / 40
        Else
            aLine2D.ps.X = xl
            aLine2D.pe.X = xr
            aLine2D.ps.Y = ylb + (ylt - ylb) / 40
            aLine2D.pe.Y = yrb + (yrt - yrb) / 40
        End If
    End Sub

    ' Get the base normal line
    Public Sub GetSliceBottomNormalLine(ByVal xl As Double, ByVal xr As Double, _
            ByVal ylb As Double, ByVal ylt As Double, ByVal yrb As Double, ByVal yrt As Double, _
            ByVal slopeDirection As SVSFEModels.EvneRa.Common.Constant.SLOPE_DIRECTION, _
            ByVal angle As Double, ByRef aLine2D As SVSFEModels.EvneRa.Common.Slope_DEF.LINE_2D)
        ' pe sits at the base's mid x and mean base height, lowered by 1/25 of the mean slice
        ' height. ps lies 1.5 widths away, below pe, along a direction tilted by angle from
        ' vertical, so the line always has length 1.5 widths and points up at the base. The angle
        ' is in radians. Example with width 2: angle 0 puts ps 3 straight below pe; angle 0.5236
        ' gives ps.Y = pe.Y - 2.598 and ps.X = pe.X plus 1.5 for Right_To_Left, minus 1.5
        ' otherwise.
        aLine2D.pe.X = (xl + xr) / 2
        aLine2D.pe.Y = (ylb + yrb) / 2 - ((ylt + yrt) / 2 - (ylb + yrb) / 2) / 25
        Dim Ddx As Double = (xr - xl) * 1.5
        aLine2D.ps.Y = aLine2D.pe.Y - Ddx * System.Math.Cos(angle)
        If slopeDirection = SVSFEModels.EvneRa.Common.Constant.SLOPE_DIRECTION.Right_To_Left Then
            aLine2D.ps.X = aLine2D.pe.X + Ddx * System.Math.Sin(angle)
        Else
            aLine2D.ps.X = aLine2D.pe.X - Ddx * System.Math.Sin(angle)
        End If
    End Sub

    ' Get the base normal line
    Public Sub GetSliceBottomNormalLine(ByVal aSlice As SVSFEModels.EvneRa.S2D.Model.Slice2D, _
            ByVal slopeDirection As SVSFEModels.EvneRa.Common.Constant.SLOPE_DIRECTION, _
            ByVal angle As Double, ByRef aLine2D As SVSFEModels.EvneRa.Common.Slope_DEF.LINE_2D)
        ' Same construction using the Sarma base corners leftX and bottomRightXi_1 with their
        ' ground tops.
        Dim xl As Double = aSlice.leftX
        Dim xr As Double = aSlice.Sarma_Slice.bottomRightXi_1
        Dim ylb As Double = aSlice.bottomLeftY
        Dim ylt As Double = aSlice.topleftGroundY
        Dim yrb As Double = aSlice.Sarma_Slice.bottomRightYi_1
        Dim yrt As Double = aSlice.Sarma_Slice.topRightGroundYi_1
        aLine2D.pe.X = (xl + xr) / 2
        aLine2D.pe.Y = (ylb + yrb) / 2 - ((ylt + yrt) / 2 - (ylb + yrb) / 2) / 25
        Dim Ddx As Double = (xr - xl) * 1.5
        aLine2D.ps.Y = aLine2D.pe.Y - Ddx * System.Math.Cos(angle)
        If slopeDirection = SVSFEModels.EvneRa.Common.Constant.SLOPE_DIRECTION.Right_To_Left Then
            aLine2D.ps.X = aLine2D.pe.X + Ddx * System.Math.Sin(angle)
        Else
            aLine2D.ps.X = aLine2D.pe.X - Ddx * System.Math.Sin(angle)
        End If
    End Sub


    ' Get nearest search grid point
    Public Function GetNearestSearchGridPoint(ByVal CenterGrid As SVSFEModels.EvneRa.Common.Slope_DEF.Grid, _
                                              ByVal nx As Integer, ByVal ny As Integer, _
                                              ByVal x0 As Double, ByVal y0 As Double, _
                                              ByRef ix As Integer, ByRef iy As Integer) As Boolean
        ' Finds the node nearest (x0, y0) on a grid whose node (ix, iy) lies at BottomLeft + ix
        ' times (XIncrValue, YIncrValue) + iy times (XIncrValue2, YIncrValue2). Returns False only
        ' when the grid is Nothing; otherwise it returns True with indices clamped to 0..nx-1 and
        ' 0..ny-1.
        If CenterGrid Is Nothing Then
            Return False
        End If
        Dim x As Double
        Dim y As Double
        Dim xx As Double = CenterGrid.XIncrValue2
        Dim xy As Double = CenterGrid.XIncrValue
        Dim yx As Double = CenterGrid.YIncrValue2
        Dim yy As Double = CenterGrid.YIncrValue
        x = x0 - CenterGrid.BottomLeft.X
        y = y0 - CenterGrid.BottomLeft.Y
        ' ix comes from Cramer's rule on that 2x2 system, and a zero determinant gives ix = 0. iy
        ' is then recovered from the y equation using the already rounded ix. CInt rounds halves
        ' to even. Example: XIncrValue 2, YIncrValue 0, XIncrValue2 0, YIncrValue2 3, BottomLeft
        ' (0, 0) and point (5, 7) give determinant 3 * 2 - 0 = 6 and ix = CInt(15 / 6 = 2.5) = 2.
        If (yx * xy - xx * yy) = 0 Then
            ix = 0
        Else
            ix = CInt((yx * x - xx * y) / (yx * xy - xx * yy))
        End If
        ' When XIncrValue2 is 0, iy is taken as y / YIncrValue2 without the ix term; in the
        ' example above, iy = CInt(7 / 3) = 2. A zero YIncrValue2 on this path gives iy = 0
        ' instead of a division.
        If xx = 0 Then
            If (yx <> 0) Then
                iy = CInt(y / yx)
            Else
                iy = 0
            End If
        Else
            iy = CInt((y - yy * ix) / yx)
        End If
        If ix < 0 Then
            ix = 0
        End If
        If iy < 0 Then
            iy = 0
        End If
        ' The upper clamps run after the lower ones, so nx and ny must be at least 1 for the
        ' result to be a valid index.
        If ix >= nx Then
            ix = nx - 1
        End If
        If iy >= ny Then
            iy = ny - 1
        End If

        Return True
    End Function

    ' Collects the slip surfaces with the least factors of safety
    Public Sub GetTheLeastFoS_SlipSurfaces(ByVal svDataSource As SYMENIASlopeBackEndDataSource, _
                                           Optional ByVal forRiskMap As Boolean = False)

        ' Only the NUMBERS filter option does anything; other options leave lstSlipSurfaceIndex as
        ' it is. Candidates are surfaces of the displayed method (any method when ApplyToAll is
        ' set) and of the displayed iteration, with FoS of at least 0. Their positions in the
        ' source list are gathered together with their FoS values.
        If svDataSource.ShowSlipSurfaceSettings.filterOption = FILTER_SURFACE_OPTIONS.NUMBERS Then

            Dim idList As New List(Of Double)
            Dim fsList As New List(Of Double)

            ' The 3D list is used only for a 3D model that is not building a risk map and has
            ' AllSlipSurface3DList. Every other case, including forRiskMap in 3D or a missing 3D
            ' list, falls to the 2D AllSlipSurfaceList; if that is also Nothing, the method
            ' returns with no change.
            If svDataSource.SystemType = SVSFEModels.GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION AndAlso Not forRiskMap AndAlso _
                (svDataSource.AllSlipSurface3DList IsNot Nothing) Then

                Dim oneSlipSurface As SVSFEModels.EvneRa.Common.Slope_DEF.OneSlipSurface_3D
                For n As Integer = 0 To svDataSource.AllSlipSurface3DList.Count - 1

                    oneSlipSurface = svDataSource.AllSlipSurface3DList(n)

                    If oneSlipSurface.MethodIndex = svDataSource.methodIndex_To_Show OrElse _
                        svDataSource.ShowSlipSurfaceSettings.ApplyToAll Then

                        If oneSlipSurface.IterationIndex = svDataSource.iterationIndex_To_Show AndAlso _
                            oneSlipSurface.FactorOfSafety >= 0 Then
                            fsList.Add(oneSlipSurface.FactorOfSafety)
                            idList.Add(n)
                        End If
                    End If
                Next

                ' When all candidates fit within NumberOfSlipSurfaces, they are added to
                ' lstSlipSurfaceIndex in list order, with no sort.
                If idList.Count <= svDataSource.ShowSlipSurfaceSettings.NumberOfSlipSurfaces Then
                    For Each index As Integer In idList
                        svDataSource.ShowSlipSurfaceSettings.lstSlipSurfaceIndex.Add(index)
                    Next
                    Exit Sub
                End If

            Else
                If (svDataSource.AllSlipSurfaceList IsNot Nothing) Then

                    Dim oneSlipSurface As SVSFEModels.EvneRa.Common.Slope_DEF.OneSlipSurface
                    For n As Integer = 0 To svDataSource.AllSlipSurfaceList.Count - 1

                        oneSlipSurface = svDataSource.AllSlipSurfaceList(n)

                        If oneSlipSurface.MethodIndex = svDataSource.methodIndex_To_Show OrElse _
                            svDataSource.ShowSlipSurfaceSettings.ApplyToAll Then

                            If oneSlipSurface.IterationIndex = svDataSource.iterationIndex_To_Show AndAlso _
                                oneSlipSurface.FactorOfSafety >= 0 Then
                                fsList.Add(oneSlipSurface.FactorOfSafety)
                                idList.Add(n)
                            End If
                        End If
                    Next

                    If idList.Count <= svDataSource.ShowSlipSurfaceSettings.NumberOfSlipSurfaces Then

                        For Each index As Integer In idList
                            svDataSource.ShowSlipSurfaceSettings.lstSlipSurfaceIndex.Add(index)
                        Next
                        Exit Sub
                    End If
                Else
                    Exit Sub
                End If

            End If

            ' Otherwise the FoS values are sorted ascending with idList permuted alongside, the
            ' index list is cleared, and the first NumberOfSlipSurfaces ids are kept. Example: FoS
            ' {1.4, 1.1, 1.3} for ids {0, 1, 2} with NumberOfSlipSurfaces 2 sorts the ids to {1,
            ' 2, 0} and keeps 1 and 2. idList is a List(Of Double) kept in step with fsList, and
            ' the For Each loops above read its entries as Integer.
            SYMENIAUtilities.Algorithms.QuickSortIncreasing_ForDoubleList(fsList, idList, 0, idList.Count - 1)
            svDataSource.ShowSlipSurfaceSettings.lstSlipSurfaceIndex.Clear()
            For n As Integer = 0 To svDataSource.ShowSlipSurfaceSettings.NumberOfSlipSurfaces - 1
                svDataSource.ShowSlipSurfaceSettings.lstSlipSurfaceIndex.Add(idList(n))
            Next
        End If

    End Sub
    ' Smoothing of global minimum slip surfaces on plan view
    Public Sub Update_SlopeMinimumSlipSurface(ByVal isDisp As Boolean, ByVal svBESlopeDataSource As SYMENIASlopeBackEndDataSource)
        ' Recomputes each stored minimum slip record against the FoS grid at
        ' SlopeBEListsCurrentIndex for the displayed method. With no records nothing happens; with
        ' records but no grids, the records are cleared.
        If svBESlopeDataSource.FoSMinSlipList.Count > 0 Then
            If svBESlopeDataSource.FoSGridList.Count <= 0 Then
                svBESlopeDataSource.FoSMinSlipList.Clear()
                Exit Sub
            End If
            Dim fosGrid As SVSFEModels.EvneRa.Common.Slope_DEF.FoS_Grid
            Dim fosGridMinFS As SVSFEModels.EvneRa.Common.Slope_DEF.FoS_Rmin
            Dim ix As Integer
            Dim iy As Integer
            fosGrid = svBESlopeDataSource.FoSGridList.Item(svBESlopeDataSource.SlopeBEListsCurrentIndex)
            For n As Integer = 0 To svBESlopeDataSource.FoSMinSlipList.Count - 1
                fosGridMinFS = svBESlopeDataSource.FoSMinSlipList.Item(n)
                ' ix and iy are saved first because the record's own ix and iy are passed to
                ' Get_CenterGridMinFoS together with the record itself. After a successful call
                ' they are restored, so each record keeps its original grid position while its
                ' other fields take the recomputed values.
                ix = fosGridMinFS.ix
                iy = fosGridMinFS.iy
                If svBESlopeDataSource.Get_CenterGridMinFoS(fosGrid, _
                                                           svBESlopeDataSource.methodIndex_To_Show, _
                                                           isDisp, fosGridMinFS.ix, fosGridMinFS.iy, fosGridMinFS, False) Then
                    fosGridMinFS.ix = ix
                    fosGridMinFS.iy = iy
                    ' The updated local is written back into slot n; when Get_CenterGridMinFoS
                    ' returns False, the stored record stays as it was.
                    svBESlopeDataSource.FoSMinSlipList(n) = fosGridMinFS
                End If
            Next
        End If
    End Sub


    ''' <summary>
    ''' Readies the back-end slope data for display after an analysis: contour maxima from the
    ''' front-end data and the view template, and for 3D the active-column contour and the rotated
    ''' centers.
    ''' </summary>
    Public Sub Prepare_Results(ByVal objSYMENIAModel As Global.SYMENIA.Model.LanroRenModel)
        With objSYMENIAModel.svBEModelDataSource.svBESlopeDataSource

            ' The order is data maximum, then defaults, then the template's values; the whole step
            ' is skipped when no contour setting exists.
            If Not .FoSContourSetting Is Nothing Then
                .SetDataMaxFs(objSYMENIAModel.svFEModelDataSource)
                .FoSContourSetting.SetDefaults()
                .SetMaxFs(objSYMENIAModel.viewTemplate)
            End If

            If (.SystemType = SVSFEModels.GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION) Then
                ' ActiveColumnContour is created only when missing, so an existing instance is
                ' initialized again with the current CriticalMass3DList rather than replaced.
                If .ActiveColumnContour Is Nothing Then
                    .ActiveColumnContour = New ActiveColumnContourSettings
                End If
                .ActiveColumnContour.Initialize(.CriticalMass3DList, objSYMENIAModel.svFEModelDataSource)
                ' UpdateRotationInformation rotates the stored centers in place, so
                ' Prepare_Results should run once per set of results; a repeated call would rotate
                ' them again.
                UpdateRotationInformation(objSYMENIAModel.svFEModelDataSource, objSYMENIAModel.svBEModelDataSource.svBESlopeDataSource)

                ' SlipOutlinesAreOffsets is set only for 3D, and only to True here.
                .SlipOutlinesAreOffsets = True

            End If
        End With
    End Sub

    ' For 3D
    Public Function GetColumnVariableUnits(ByVal slopeBEDataSource As EvneRa.BackEnd.SYMENIASlopeBackEndDataSource, ByRef unitList As List(Of String)) As List(Of String)

        ' Appends 17 unit strings in a fixed column order to the list given and returns that same
        ' list. Position matters, not labels: the trailing comments name each entry's column, and
        ' " " fills columns that have no unit. unitList must already exist; unlike
        ' GetColumnSummary, this function does not create it.
        Dim unitStress As String = slopeBEDataSource.unitStress
        Dim unitForce As String = slopeBEDataSource.unitForce
        Dim unitLength As String = slopeBEDataSource.unitLength

        ' We are ignoring any unused variables
        unitList.Add(" ")            ' failure surface no. 

        unitList.Add(unitStress)     ' column baseSC.c
        unitList.Add("deg.")         'column baseSC. fi ' fr. angle
        unitList.Add(unitForce)      ' column N
        unitList.Add(unitForce)      ' column S
        unitList.Add(unitForce)      ' column U

        ' Normal stress is column N divided by base area, hence a stress unit rather than a force
        ' unit.
        unitList.Add(unitStress)     ' normal stress= column N / base area
        unitList.Add(unitStress)     ' column Osv
        unitList.Add(unitStress)     ' column ou

        unitList.Add(" ")            ' empty
        unitList.Add(unitForce)      ' weight
        unitList.Add(unitLength) ' height column 
        ' Area units are built by appending "^2" to the length unit text, so "m" becomes "m^2".
        unitList.Add(unitLength & "^2")  ' base area column
        unitList.Add("deg.")         ' column alpha
        unitList.Add(" ")             ' empty
        unitList.Add(" ")             ' empty
        unitList.Add(unitLength)     ' min distance to ground layer


        Return unitList
    End Function

    ' For 3D
    Public Function GetColumnSummary(ByVal svFEDataSource As SVSFEModels.SYMENIAFrontEndModelSource, ByVal slopeBEDataSource As EvneRa.BackEnd.SYMENIASlopeBackEndDataSource, ByVal rotationAngle As Double, ByRef itemList As List(Of String), ByRef valueList As List(Of String), ByRef unitList As List(Of String), _
                                ByVal SelectedColumn As SVSFEModels.EvneRa.S3D.Model.oneColumn) As Boolean
        'Get information need be displayed in the legend of 3D rotated cross section
        ' strFields: represents a list of fields that need be displayed in the legend 
        ' strValues: the values for each field need be displayed

        If SelectedColumn Is Nothing Then
            ' Returns False only when no column is selected, before any list is touched; every
            ' other path returns True.
            Return False
        End If
        ' Missing lists are created, so callers may pass Nothing. Each row below then adds exactly
        ' one entry to each of itemList, valueList and unitList, which keeps the three lists
        ' index-aligned.
        If itemList Is Nothing Then
            itemList = New List(Of String)
        End If
        If valueList Is Nothing Then
            valueList = New List(Of String)
        End If
        If unitList Is Nothing Then
            unitList = New List(Of String)
        End If

        Dim unitLength As String = slopeBEDataSource.unitLength
        Dim unitStress As String = slopeBEDataSource.unitStress
        Dim unitForce As String = slopeBEDataSource.unitForce
        Dim unitMoment As String = slopeBEDataSource.unitMoment
        Dim unitTime As String = slopeBEDataSource.unitTime

        Dim rotatedPoint As SVCommon.Geometry.Vector2d
        rotatedPoint = svFEDataSource.GlobalModelSettings.SlopeAnalysisSettings.RotationOrigin

        ' The plan position is rotated only when rotation is enabled and the slope direction angle
        ' is a real number.
        Dim translateOrigin As Boolean = svFEDataSource.GlobalModelSettings.SlopeAnalysisSettings.RotationEnabled AndAlso Not Double.IsNaN(svFEDataSource.GlobalModelSettings.SlopeAnalysisSettings.slopeDirectionAngle)


        ' nX and nY are the search grid counts, used together with the column's ix and iy to find
        ' its plan position.
        Dim MaxColumn As Integer = svFEDataSource.GlobalModelSettings.SlopeAnalysisSettings.nX
        Dim MaxRow As Integer = svFEDataSource.GlobalModelSettings.SlopeAnalysisSettings.nY

        ' SetRotationAngle is called with rotationAngle before pX and pY are read; keep that order
        ' when moving these lines.
        svFEDataSource.slpSlope3D.SetRotationAngle(svFEDataSource, rotationAngle)
        Dim SelectedColumnX As Double
        Dim SelectedColumnY As Double
        SelectedColumnX = svFEDataSource.slpSlope3D.pX(MaxColumn, SelectedColumn.ix)
        SelectedColumnY = svFEDataSource.slpSlope3D.pY(MaxRow, SelectedColumn.iy)

        ' The column center is turned by -rotationAngle about RotationOrigin, the same sense
        ' UpdateRotationInformation uses for stored 3D centers. Without rotation, or with an
        ' undefined slope direction, the grid position is shown as is.
        If translateOrigin Then
           Call  SYMENIAUtilities.Geometry.RotateZ(SelectedColumnX, SelectedColumnY, rotatedPoint, -rotationAngle, SelectedColumnX, SelectedColumnY)
        End If

        ' Section rows appear only when a 3D-to-2D view source exists: YZ_2D labels the section
        ' value as X, XZ_2D and SD_2D label it as Y, and any other view adds no row.
        If svFEDataSource.dataSource3DTo2D IsNot Nothing Then
            Select Case svFEDataSource.CurrentView
                Case SVSFEModels.GeneralDEF.VIEW_MODE.YZ_2D
                    ' The section values are xLeft
                    itemList.Add("Section X")
                    valueList.Add(String.Format("{0:F3}", svFEDataSource.dataSource3DTo2D.ViewSectionValue))
                    unitList.Add(unitLength)
                Case SVSFEModels.GeneralDEF.VIEW_MODE.XZ_2D, SVSFEModels.GeneralDEF.VIEW_MODE.SD_2D
                    itemList.Add("Section Y")
                    valueList.Add(String.Format("{0:F3}", svFEDataSource.dataSource3DTo2D.ViewSectionValue))
                    unitList.Add(unitLength)
            End Select
        End If
        itemList.Add("Calculation Method")
        valueList.Add(SVSFEModels.EvneRa.Common.Constant.getAanalysisName(slopeBEDataSource.methodIndex_To_Show) & "'s")
        unitList.Add(" ")

        itemList.Add("Base Center")
        ' The base center combines the plan X and Y, rotated or not, with baseZ, each to three
        ' decimals, for example "x: 12.500 y: 3.250 z: 101.000". Its unit entry is empty rather
        ' than a space.
        valueList.Add("x: " & String.Format("{0:F3}", SelectedColumnX) & " y: " & String.Format("{0:F3}", SelectedColumnY) & " z: " & String.Format("{0:F3}", SelectedColumn.baseZ))
        unitList.Add("")

        itemList.Add("Material Name")
        valueList.Add(svFEDataSource.GetSoilForOneColumn(SelectedColumn).SoilName)
        unitList.Add(" ")

        itemList.Add("Base Cohesion")
        valueList.Add(String.Format("{0:G4}", SelectedColumn.ShearStength.c))
        unitList.Add(unitStress)

        itemList.Add("Base Frictional Angle")
        ' Phai is stored in radians and converted with 180/PI, so 0.5236 shows as 30 under G4
        ' formatting.
        valueList.Add(String.Format("{0:G4}", SelectedColumn.ShearStength.Phai * 180 / Math.PI))
        unitList.Add("deg.")

        itemList.Add("Normal Stress")
        ' Normal stress is the column's normal force over its base area: N 500 over BaseArea 4
        ' gives 125.
        valueList.Add(String.Format("{0:G4}", SelectedColumn.N / SelectedColumn.BaseArea))
        unitList.Add(unitStress)

        itemList.Add("Normal Force")
        valueList.Add(String.Format("{0:G4}", SelectedColumn.N))
        unitList.Add(unitForce)

        itemList.Add("Shear Resistance Force")
        valueList.Add(String.Format("{0:G4}", SelectedColumn.S))
        unitList.Add(unitForce)

        itemList.Add("Uw")
        valueList.Add(String.Format("{0:G4}", SelectedColumn.u))
        unitList.Add(unitStress)

        itemList.Add("Suction")
        valueList.Add(String.Format("{0:G4}", SelectedColumn.Suction))
        unitList.Add(unitStress)


        ' The B-bar row appears only when a PWP initial condition exists and has ApplyBbar set;
        ' GetSliceHeader and GetSliceDetails apply the same test for their excess PWP column.
        Dim aicelic As SVSFEModels.SYMENIAInitialConditions.INITIAL_CONDITIONS = svFEDataSource.InitialCondition(SVSFEModels.SYMENIAInitialConditions.IC_VARIABLE_TYPE.EvneRa_PWP, -1, -1)
        If Not aicelic Is Nothing AndAlso aicelic.ApplyBbar Then

            itemList.Add("Excess PWP (B-bar)")
            valueList.Add(String.Format("{0:G4}", SelectedColumn.WaterPressuretforBBar))
            unitList.Add(unitStress)
        End If

        itemList.Add("m-alpha")
        valueList.Add(String.Format("{0:G4}", SelectedColumn.malfa))
        unitList.Add(" ")

        itemList.Add("Weight")
        valueList.Add(String.Format("{0:G4}", SelectedColumn.Weight))
        unitList.Add(unitForce)

        itemList.Add("Column Height")
        ' Column height is GroundZ for this front-end source minus baseZ: a ground of 110.2 over a
        ' base of 101 gives 9.200.
        valueList.Add(String.Format("{0:F3}", SelectedColumn.GroundZ(svFEDataSource) - SelectedColumn.baseZ))
        unitList.Add(unitLength)

        itemList.Add("Base Area")
        valueList.Add(String.Format("{0:F3}", SelectedColumn.BaseArea))
        unitList.Add(unitLength & "^2")

        ' With no base soil, ?. passes Nothing to IsAlm, and IsAlm's answer for Nothing decides
        ' whether the anisotropy row appears.
        If SVSFEModels.EvneRa.Common.Constant.IsAlm(SelectedColumn.baseSoil?.MaterialStrengthIndex) Then

            itemList.Add("Angle of Anisotropy")
            valueList.Add(String.Format("{0:F3}", SelectedColumn.AnisotropyAngle))
            unitList.Add("deg.")

        End If

        ' The triggering row needs liquefaction enabled, contractive soil at the column base and
        ' LiquefactionInfo present on the column.
        If svFEDataSource.GlobalModelSettings.SlopeAnalysisSettings?.blnPerformLiquefaction AndAlso _
            SelectedColumn.baseSoil.aSlopeSoil.liquefactionSettings?.blnContainContractiveSoil Then
            If (SelectedColumn.LiquefactionInfo IsNot Nothing) Then
                itemList.Add("Triggering FOS")
                valueList.Add(String.Format("{0:F3}", SelectedColumn.LiquefactionInfo.FOS_Triggering))
                unitList.Add(" ")
            End If

        End If


        ' The disturbance rows need both a 3D model and blast disturbance in use.
        If svFEDataSource.SystemType = SVSFEModels.GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION AndAlso svFEDataSource.GlobalModelSettings.SlopeAnalysisSettings.IsBlastDisturbanceUsed Then

            itemList.Add("Disturbance Factor")
            valueList.Add(String.Format("{0:F3}", SelectedColumn.DisturbanceFactor))
            unitList.Add(" ")
            itemList.Add("Distance to Ground")
            valueList.Add(String.Format("{0:F3}", SelectedColumn.DistanceToGround))
            unitList.Add(unitLength)

        End If


        Dim bHasALM As Boolean
        ' Only show alm if the column of soil is listed among the soil info 
        bHasALM = False
        ' The ALM row is added when any soil in SoilInfoList uses one of the four
        ' Anisotropic_Linear strength indices, and the search stops at the first match. The test
        ' looks at the soil list as a whole, not at this column's own soil.
        If svFEDataSource.SystemType = SVSFEModels.GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then

            If svFEDataSource.SoilInfoList IsNot Nothing Then

                For Each aSoilInfo As SVSFEModels.Materials.OneSoil In svFEDataSource.SoilInfoList
                    If aSoilInfo.MaterialStrengthIndex = SVSFEModels.EvneRa.Common.Constant.MATERIAL_STRENGTH_INDEX.Anisotropic_Linear_1 OrElse
                        aSoilInfo.MaterialStrengthIndex = SVSFEModels.EvneRa.Common.Constant.MATERIAL_STRENGTH_INDEX.Anisotropic_Linear_2 OrElse
                        aSoilInfo.MaterialStrengthIndex = SVSFEModels.EvneRa.Common.Constant.MATERIAL_STRENGTH_INDEX.Anisotropic_Linear_3 OrElse
                        aSoilInfo.MaterialStrengthIndex = SVSFEModels.EvneRa.Common.Constant.MATERIAL_STRENGTH_INDEX.Anisotropic_Linear_4 Then

                        bHasALM = True
                        Exit For
                    End If
                Next
            End If
            If bHasALM Then


                itemList.Add("ALM")
                valueList.Add(SelectedColumn.ALM_Zone.ToString)

                unitList.Add(" ")

            End If
        End If
        ' The ix and iy rows are added only when the developer license check passes.
        If SYMENIAAuthorization.LicenseManager.IsDeveloperAuthorized() Then
            itemList.Add("ix")
            valueList.Add(SelectedColumn.ix.ToString)
            unitList.Add(" ")

            itemList.Add("iy")
            valueList.Add(SelectedColumn.iy.ToString)
            unitList.Add(" ")

        End If


        Return True
    End Function

    ''' <summary>
    ''' Builds the legend rows for a critical slip mass: the 2D rows when mass2D has a valid FoS,
    ''' otherwise the 3D rows when mass3D has one. Missing lists are created, and each row adds one
    ''' entry to each list. The Calculation Method row comes first for either mass, so at least one
    ''' of mass2D and mass3D should be given. When the chosen mass has no valid FoS, only the method
    ''' and search rows are added.
    ''' </summary>
    Public Sub GetResultSummary(ByVal svFEDataSource As SVSFEModels.SYMENIAFrontEndModelSource, ByVal slopeBEDataSource As EvneRa.BackEnd.SYMENIASlopeBackEndDataSource, ByVal mass2D As SVSFEModels.EvneRa.S2D.Model.SlidingMass2D, ByVal mass3D As SVSFEModels.EvneRa.S3D.Model.SlidingMass3D, ByRef itemList As List(Of String), ByRef valueList As List(Of String), ByRef unitList As List(Of String))
        'Get information need be displayed in the legend of 3D rotated cross section
        ' strFields: represents a list of fields that need be displayed in the legend 
        ' strValues: the values for each field need be displayed
        If itemList Is Nothing Then
            itemList = New List(Of String)
        End If
        If valueList Is Nothing Then
            valueList = New List(Of String)
        End If
        If unitList Is Nothing Then
            unitList = New List(Of String)
        End If
        Dim unitLength As String = slopeBEDataSource.unitLength
        Dim unitStress As String = slopeBEDataSource.unitStress
        Dim unitForce As String = slopeBEDataSource.unitForce
        Dim unitMoment As String = slopeBEDataSource.unitMoment
        Dim unitTime As String = slopeBEDataSource.unitTime

        ' unitFos stays empty except in displacement mode, where the length unit is appended to
        ' the value text rather than placed in the unit column.
        Dim unitFos As String = ""

        itemList.Add("Calculation Method")
        If mass2D IsNot Nothing Then
            ' Sarma_NV is shown as the mass's method name plus " Non-Vertical"; the test uses
            ' methodIndex_To_Show, while the name comes from mass2D.methodIndex.
            If slopeBEDataSource.methodIndex_To_Show <> SVSFEModels.EvneRa.Common.Constant.METHOD_INDEX.Sarma_NV Then
                valueList.Add(SVSFEModels.EvneRa.Common.Constant.getAanalysisName(mass2D.methodIndex))
            Else
                valueList.Add(SVSFEModels.EvneRa.Common.Constant.getAanalysisName(mass2D.methodIndex) & " Non-Vertical")
            End If
        ElseIf mass3D IsNot Nothing Then
            valueList.Add(SVSFEModels.EvneRa.Common.Constant.getAanalysisName(mass3D.methodIndex))
        End If

        unitList.Add(" ")

        ' SOLROTOR master models get no Search Method row.
        If Not svFEDataSource.IsSOLROTORMaster Then

            itemList.Add("Search Method")
            valueList.Add(SVSFEModels.EvneRa.Common.Constant.getSearchMethodName(slopeBEDataSource.SearchMethod))
            unitList.Add(" ")


        End If

        If mass2D IsNot Nothing AndAlso mass2D.MFFoS.ValidFoS Then
            ' The label follows this priority: Ky calculation, then displacement, then
            ' liquefaction, otherwise FOS. In every case the value is Get_FoS for the mass's own
            ' method.
            If svFEDataSource.GlobalModelSettings.SlopeAnalysisSettings.EnableAdvancedSeismic AndAlso
                svFEDataSource.GlobalModelSettings.SlopeAnalysisSettings.advancedSeismicAnalysisSettings IsNot Nothing AndAlso
                svFEDataSource.GlobalModelSettings.SlopeAnalysisSettings.advancedSeismicAnalysisSettings.EnableKyCalculation Then
                itemList.Add("Critical Seismic Coefficient")
            ElseIf svFEDataSource.GlobalModelSettings.SlopeAnalysisSettings.EnableAdvancedSeismic AndAlso
                svFEDataSource.GlobalModelSettings.SlopeAnalysisSettings.advancedSeismicAnalysisSettings IsNot Nothing AndAlso
                svFEDataSource.GlobalModelSettings.SlopeAnalysisSettings.advancedSeismicAnalysisSettings.EnableDisplacementCalculation Then
                unitFos = " " & unitLength
                itemList.Add("Permanent Displacement")
            ElseIf svFEDataSource.GlobalModelSettings.SlopeAnalysisSettings.blnPerformLiquefaction Then
                itemList.Add("Liquefaction FOS")
            Else
                itemList.Add("FOS")
            End If



            ' FosDecimals sets the format precision: with 3, "{0:F3}" turns 1.23456 into "1.235",
            ' and in displacement mode with length unit m the value reads "1.235 m".
            valueList.Add(String.Format("{0:F" & slopeBEDataSource.FosDecimals.ToString & "}", mass2D.MFFoS.Get_FoS(mass2D.methodIndex)) & unitFos)
            unitList.Add(" ")

            If svFEDataSource.GlobalModelSettings.SlopeAnalysisSettings.EnableAdvancedSeismic AndAlso
                svFEDataSource.GlobalModelSettings.SlopeAnalysisSettings.advancedSeismicAnalysisSettings IsNot Nothing AndAlso
                svFEDataSource.GlobalModelSettings.SlopeAnalysisSettings.advancedSeismicAnalysisSettings.EnableKyCalculation Then
                ' Target FOS appears only in Ky mode, directly after the coefficient row.
                itemList.Add("Target FOS")
                valueList.Add(svFEDataSource.GlobalModelSettings.SlopeAnalysisSettings.advancedSeismicAnalysisSettings.TargetFoS)
                unitList.Add(" ")
            End If
            ' SAFE skips the Time, Stage, probability and moment rows.
            If slopeBEDataSource.methodIndex_To_Show <> SVSFEModels.EvneRa.Common.Constant.METHOD_INDEX.SAFE Then
                ' Time is shown only for a non-negative value at iterationIndex_To_Show, so the -1
                ' placeholders from the 3D copy produce no row. The Stage search converts each
                ' state's Time to Single, the same type stored in IterationValueList, so a state
                ' matches exactly when its converted Time equals the stored value. Each matching
                ' state adds its own Stage row, using FriendlyDescription when Stage is 0.
                If Not IsNothing(slopeBEDataSource.IterationValueList) AndAlso slopeBEDataSource.IterationValueList.Count > 0 AndAlso slopeBEDataSource.IterationValueList(slopeBEDataSource.iterationIndex_To_Show) >= 0 Then
                    itemList.Add("Time")
                    valueList.Add(slopeBEDataSource.IterationValueList(slopeBEDataSource.iterationIndex_To_Show).ToString)

                    unitList.Add(unitTime)
                    Dim datfilestructure = svFEDataSource.Get_DATFileStructure_PWP
                    If datfilestructure IsNot Nothing AndAlso datfilestructure.AllStatesList IsNot Nothing AndAlso datfilestructure.AllStatesList.Count > 0 Then

                        For n As Integer = 0 To datfilestructure.AllStatesList.Count - 1
                            With datfilestructure.AllStatesList(n)
                                If CSng(.Time) = slopeBEDataSource.IterationValueList(slopeBEDataSource.iterationIndex_To_Show) Then
                                    itemList.Add("Stage")
                                    If .Stage = 0 Then
                                        valueList.Add(.FriendlyDescription)
                                    Else
                                        valueList.Add(.Stage.ToString)
                                    End If


                                    unitList.Add(" ")
                                End If
                            End With
                        Next
                    End If
                End If
                'Probabilistic Failure
                If svFEDataSource.GlobalModelSettings.SlopeAnalysisSettings.ProbabilityAndSensitivitySettings IsNot Nothing AndAlso svFEDataSource.GlobalModelSettings.SlopeAnalysisSettings.StatisticAnalysisMethod = SVSFEModels.EvneRa.Common.Constant.STATISTIC_METHOD.Probability Then
                    ' Shown when probability and sensitivity settings exist and the statistic
                    ' method is Probability. validArrayIndex maps the mass's method to its slot in
                    ' the failure-probability arrays. The fraction is multiplied by 100 and shown
                    ' with three significant digits, so 0.01234 becomes 1.23 %.
                    itemList.Add("Probability of Failure")
                    Dim AveProbFailure As Double = 0
                    Dim cfn = svFEDataSource.GlobalModelSettings.SlopeAnalysisSettings.validArrayIndex(mass2D.methodIndex)

                    If svFEDataSource.IsSOLROTORMaster Then
                        ' For an SOLROTOR master, this takes the highest failure probability over all
                        ' SolrotorResult entities. LINQ Max throws on an empty sequence, so at least
                        ' one entity is needed.
                        AveProbFailure = svFEDataSource.GetEntities(Of SYMENIAEntities.SolrotorResult).Select(Function(ent) ent.FailureProbability(cfn)).Max()
                    Else
                        AveProbFailure = slopeBEDataSource.ProbabilityResultsFoS.PF(cfn)

                    End If
                    valueList.Add(String.Format("{0:G3}", AveProbFailure * 100))
                    unitList.Add("%")

                End If
                ' Detail rows depend on ShowDetailsInLegend. Sarma_NV replaces the volume and
                ' moment rows with the Kc row, whose value is read from
                ' TotalMassInfo.SlidingSurfaceArea. E3 gives scientific notation, so 12345.6 shows
                ' as 1.235E+004.
                If slopeBEDataSource.ShowDetailsInLegend Then
                    itemList.Add("Total Weight")
                    valueList.Add(String.Format("{0:E3}", mass2D.TotalMassInfo.Mass))
                    unitList.Add(unitForce)

                    If slopeBEDataSource.methodIndex_To_Show <> SVSFEModels.EvneRa.Common.Constant.METHOD_INDEX.Sarma_NV Then
                        itemList.Add("Total Volume")
                        valueList.Add(String.Format("{0:E3}", mass2D.TotalMassInfo.Volume))
                        unitList.Add(unitLength & "^3")

                        itemList.Add("Total Activating Moment")
                        valueList.Add(String.Format("{0:E3}", mass2D.TotalMassInfo.Activating_M))
                        unitList.Add(unitMoment)

                        itemList.Add("Total Resisting Moment")
                        valueList.Add(String.Format("{0:E3}", mass2D.TotalMassInfo.Resisting_M))
                        unitList.Add(unitMoment)


                    Else
                        itemList.Add("Critical Acceleration Factor Kc")
                        valueList.Add(String.Format("{0:F3}", mass2D.TotalMassInfo.SlidingSurfaceArea))
                        unitList.Add("")
                    End If
                End If
            End If
            ' The force totals sit outside the SAFE test, so SAFE shows them too, while Sarma_NV
            ' never does.
            If slopeBEDataSource.methodIndex_To_Show <> SVSFEModels.EvneRa.Common.Constant.METHOD_INDEX.Sarma_NV AndAlso slopeBEDataSource.ShowDetailsInLegend Then
                itemList.Add("Total Activating Force")
                valueList.Add(String.Format("{0:E3}", mass2D.TotalMassInfo.Activating_F))
                unitList.Add(unitForce)

                itemList.Add("Total Resisting Force")
                valueList.Add(String.Format("{0:E3}", mass2D.TotalMassInfo.Resisting_F))
                unitList.Add(unitForce)

            End If

            ' The rotation center and entry and exit points are skipped for SAFE, and the radius
            ' row appears only for circular surfaces.
            If slopeBEDataSource.ShowDetailsInLegend AndAlso slopeBEDataSource.methodIndex_To_Show <> SVSFEModels.EvneRa.Common.Constant.METHOD_INDEX.SAFE Then
                itemList.Add("Rotation Center")
                valueList.Add(String.Format("{0:F3}", mass2D.RotationCenter.X) & ", " & String.Format("{0:F3}", mass2D.RotationCenter.Y))
                unitList.Add(unitLength)
                If mass2D.blnCircular Then
                    itemList.Add("Radius")
                    valueList.Add(String.Format("{0:F3}", mass2D.SlipRadius))
                    unitList.Add(unitLength)
                End If

                itemList.Add("Slip Surface Entry Point")
                valueList.Add(String.Format("{0:F3}", mass2D.EntryPoint.X) & ", " & String.Format("{0:F3}", mass2D.EntryPoint.Y))
                unitList.Add(unitLength)
                itemList.Add("Slip Surface Exit Point")
                valueList.Add(String.Format("{0:F3}", mass2D.ExitPoint.X) & ", " & String.Format("{0:F3}", mass2D.ExitPoint.Y))
                unitList.Add(unitLength)
            End If
            ' For an SOLROTOR master, the critical plane point and slip direction angle follow the
            ' other 2D rows. The angle passes DipDirection - 90 through normalizeAngle: a
            ' DipDirection of 120 gives 30, shown as 330.0, and a DipDirection of 45 gives -45,
            ' shown as 45.0.
            If svFEDataSource.IsSOLROTORMaster Then
                Dim solrotorResult As SYMENIAEntities.SolrotorResult
                Dim n As Integer
                solrotorResult = svFEDataSource.CriticalSolrotorResult
                n = svFEDataSource.GlobalModelSettings.SlopeAnalysisSettings.validArrayIndex(slopeBEDataSource.methodIndex_To_Show)
                If solrotorResult IsNot Nothing Then

                    itemList.Add("Slip Plane Point")
                    valueList.Add("X: " & String.Format("{0:F3}", solrotorResult.Plane.Point.X) & " Y: " & String.Format("{0:F3}", solrotorResult.Plane.Point.Y) & " Z: " & String.Format("{0:F3}", solrotorResult.Plane.Point.Z))
                    unitList.Add(unitLength)

                    itemList.Add("Slip Direction Angle")
                    valueList.Add(String.Format("{0:F1}", normalizeAngle(CDbl(solrotorResult.Plane.DipDirection) - 90)))
                    unitList.Add("degrees")

                    ' SOLROTOR rows are the last rows for 2D results.
                    Exit Sub

                End If
            End If

        ElseIf mass3D IsNot Nothing AndAlso mass3D.MFFoS.ValidFoS Then
            ' The 3D branch mirrors the 2D rows, but here all FoS-related rows sit under the SAFE
            ' test, and vertical side shear rows are added when ConsiderVSS is set.
            If slopeBEDataSource.methodIndex_To_Show <> SVSFEModels.EvneRa.Common.Constant.METHOD_INDEX.SAFE Then
                If svFEDataSource.GlobalModelSettings.SlopeAnalysisSettings.EnableAdvancedSeismic AndAlso
                svFEDataSource.GlobalModelSettings.SlopeAnalysisSettings.advancedSeismicAnalysisSettings IsNot Nothing AndAlso
                svFEDataSource.GlobalModelSettings.SlopeAnalysisSettings.advancedSeismicAnalysisSettings.EnableKyCalculation Then
                    itemList.Add("Critical Seismic Coefficient")
                ElseIf svFEDataSource.GlobalModelSettings.SlopeAnalysisSettings.EnableAdvancedSeismic AndAlso
                svFEDataSource.GlobalModelSettings.SlopeAnalysisSettings.advancedSeismicAnalysisSettings IsNot Nothing AndAlso
                svFEDataSource.GlobalModelSettings.SlopeAnalysisSettings.advancedSeismicAnalysisSettings.EnableDisplacementCalculation Then
                    unitFos = " " & unitLength
                    itemList.Add("Permanent Displacement")
                ElseIf svFEDataSource.GlobalModelSettings.SlopeAnalysisSettings.blnPerformLiquefaction Then
                    itemList.Add("Liquefaction FOS")
                Else
                    itemList.Add("FOS")
                End If
                valueList.Add(String.Format("{0:F" & slopeBEDataSource.FosDecimals.ToString & "}", mass3D.MFFoS.Get_FoS(mass3D.methodIndex)) & unitFos)
                unitList.Add(" ")


                If svFEDataSource.GlobalModelSettings.SlopeAnalysisSettings.EnableAdvancedSeismic AndAlso
                  svFEDataSource.GlobalModelSettings.SlopeAnalysisSettings.advancedSeismicAnalysisSettings IsNot Nothing AndAlso
                  svFEDataSource.GlobalModelSettings.SlopeAnalysisSettings.advancedSeismicAnalysisSettings.EnableKyCalculation Then
                    itemList.Add("Target FOS")
                    valueList.Add(svFEDataSource.GlobalModelSettings.SlopeAnalysisSettings.advancedSeismicAnalysisSettings.TargetFoS)
                    unitList.Add(" ")
                End If

                ' Same Time and Stage rule as in the 2D branch, including the hidden negative
                ' placeholders.
                If Not IsNothing(slopeBEDataSource.IterationValueList) AndAlso slopeBEDataSource.IterationValueList.Count > 0 AndAlso slopeBEDataSource.IterationValueList(slopeBEDataSource.iterationIndex_To_Show) >= 0 Then
                    itemList.Add("Time")
                    valueList.Add(slopeBEDataSource.IterationValueList(slopeBEDataSource.iterationIndex_To_Show).ToString)

                    unitList.Add(unitTime)
                    Dim datfilestructure = svFEDataSource.Get_DATFileStructure_PWP
                    If datfilestructure IsNot Nothing AndAlso datfilestructure.AllStatesList IsNot Nothing AndAlso datfilestructure.AllStatesList.Count > 0 Then

                        For n As Integer = 0 To datfilestructure.AllStatesList.Count - 1
                            With datfilestructure.AllStatesList(n)
                                If CSng(.Time) = slopeBEDataSource.IterationValueList(slopeBEDataSource.iterationIndex_To_Show) Then
                                    itemList.Add("Stage")
                                    If .Stage = 0 Then
                                        valueList.Add(.FriendlyDescription)
                                    Else
                                        valueList.Add(.Stage.ToString)
                                    End If


                                    unitList.Add(" ")
                                End If
                            End With
                        Next
                    End If
                End If
                'Probabilistic Failure
                If svFEDataSource.GlobalModelSettings.SlopeAnalysisSettings.ProbabilityAndSensitivitySettings IsNot Nothing AndAlso svFEDataSource.GlobalModelSettings.SlopeAnalysisSettings.StatisticAnalysisMethod = SVSFEModels.EvneRa.Common.Constant.STATISTIC_METHOD.Probability Then
                    itemList.Add("Probability of Failure")
                    Dim AveProbFailure As Double = 0
                    Dim cfn = svFEDataSource.GlobalModelSettings.SlopeAnalysisSettings.validArrayIndex(mass3D.methodIndex)

                    If svFEDataSource.IsSOLROTORMaster Then
                        AveProbFailure = svFEDataSource.GetEntities(Of SYMENIAEntities.SolrotorResult).Select(Function(ent) ent.FailureProbability(cfn)).Max()
                    Else
                        AveProbFailure = slopeBEDataSource.ProbabilityResultsFoS.PF(cfn)

                    End If
                    valueList.Add(String.Format("{0:G3}", AveProbFailure * 100))
                    unitList.Add("%")

                End If

                If slopeBEDataSource.ShowDetailsInLegend Then


                    itemList.Add("Total Weight")
                    valueList.Add(String.Format("{0:E3}", mass3D.TotalMassInfo.Mass))
                    unitList.Add(unitForce)

                    itemList.Add("Total Volume")
                    valueList.Add(String.Format("{0:E3}", mass3D.TotalMassInfo.Volume))
                    unitList.Add(unitLength & "^3")


                    itemList.Add("Total Activating Moment")
                    valueList.Add(String.Format("{0:E3}", mass3D.TotalMassInfo.Activating_M))
                    unitList.Add(unitMoment)

                    itemList.Add("Total Resisting Moment")
                    valueList.Add(String.Format("{0:E3}", mass3D.TotalMassInfo.Resisting_M))
                    unitList.Add(unitMoment)


                    If svFEDataSource.GlobalModelSettings.SlopeAnalysisSettings.ConsiderVSS Then
                        itemList.Add("Resisting Moment due to Vertical Side Shear")
                        valueList.Add(String.Format("{0:E3}", mass3D.TotalMassInfo.VSS_M))
                        unitList.Add(unitMoment)
                    End If
                End If
            End If


            ' Force, column and area rows are shown for every method when details are enabled.
            If slopeBEDataSource.ShowDetailsInLegend Then
                itemList.Add("Total Activating Force")
                valueList.Add(String.Format("{0:E3}", mass3D.TotalMassInfo.Activating_F))
                unitList.Add(unitForce)

                itemList.Add("Total Resisting Force")
                valueList.Add(String.Format("{0:E3}", mass3D.TotalMassInfo.Resisting_F))
                unitList.Add(unitForce)

                If svFEDataSource.GlobalModelSettings.SlopeAnalysisSettings.ConsiderVSS Then
                    itemList.Add("Resisting Force due to Vertical Side Shear")
                    valueList.Add(String.Format("{0:E3}", mass3D.TotalMassInfo.VSS_F))
                    unitList.Add(unitForce)
                End If

                itemList.Add("Total Active Columns")
                valueList.Add(mass3D.ActiveColumns.Count.ToString)
                unitList.Add(" ")

                itemList.Add("Total Sliding Surface Area")
                valueList.Add(String.Format("{0:G3}", mass3D.TotalMassInfo.SlidingSurfaceArea))
                unitList.Add(unitLength & "^2")

                itemList.Add("Projected Failure Surface Area")
                ' Projected area is the active column count times the grid cell size: 250 columns
                ' with dx = dy = 0.5 give 62.5.
                valueList.Add(String.Format("{0:G3}", mass3D.ActiveColumns.Count * svFEDataSource.slpSlope3D.dx * svFEDataSource.slpSlope3D.dy))
                unitList.Add(unitLength & "^2")

                ' The centroid row is skipped when either coordinate is NaN.
                If Not Double.IsNaN(mass3D.Centroid.X) AndAlso Not Double.IsNaN(mass3D.Centroid.Y) Then
                    itemList.Add("Projected Failure Surface Centroid")
                    valueList.Add(String.Format("{0:F3}", mass3D.Centroid.X) & ", " & String.Format("{0:F3}", mass3D.Centroid.Y))
                    unitList.Add(unitLength)
                End If




            End If


            itemList.Add("Center Point")
            valueList.Add("X: " & String.Format("{0:F3}", mass3D.AxisPoint.X) & " Y: " & String.Format("{0:F3}", mass3D.AxisPoint.Y) & " Z: " & String.Format("{0:F3}", mass3D.AxisPoint.Z))
            unitList.Add(unitLength)

            Dim p As SVCommon.Geometry.SIMPLE_3D_POINT_D 
            ' The center is shown again after rotating by +RotationAngle about RotationOrigin, the
            ' opposite sense to UpdateRotationInformation, and marked with asterisks. A NaN or
            ' zero angle skips this row.
            If Not Double.IsNaN(mass3D.RotationAngle) AndAlso mass3D.RotationAngle <> 0 Then
                p = mass3D.AxisPoint
                itemList.Add("Rotated Center Point")
                Call  SYMENIAUtilities.Geometry.RotateZ(p.X, p.Y, svFEDataSource.GlobalModelSettings.SlopeAnalysisSettings.RotationOrigin, mass3D.RotationAngle, p.X, p.Y)
                valueList.Add("X*: " & String.Format("{0:F3}", p.X) & " Y*: " & String.Format("{0:F3}", p.Y))
 
                unitList.Add(unitLength)

            End If

            ' Ellipsoid rows appear only when the ellipsoid center, rotated by -RotationAngle into
            ' the same frame as AxisPoint, lies within 0.001 of AxisPoint in each of X, Y and Z; a
            ' NaN angle skips the rotation.
            If mass3D.Ellipzoid IsNot Nothing Then
                Dim x0 As Double = mass3D.Ellipzoid.x0
                Dim y0 As Double = mass3D.Ellipzoid.y0
                Dim z0 As Double = mass3D.Ellipzoid.z0
                If Not Double.IsNaN(mass3D.RotationAngle) Then
                    Call SYMENIAUtilities.Geometry.RotateZ(x0, y0, svFEDataSource.GlobalModelSettings.SlopeAnalysisSettings.RotationOrigin, -mass3D.RotationAngle, x0, y0)
                End If

                If Math.Abs(x0 - mass3D.AxisPoint.X) <= 0.001 AndAlso Math.Abs(y0 - mass3D.AxisPoint.Y) <= 0.001 AndAlso Math.Abs(z0 - mass3D.AxisPoint.Z) <= 0.001 Then
                    itemList.Add("Ellipsoid Aspect Ratio")
                    ' The aspect ratio is ry over rx: rx 10 and ry 15 give 1.500.
                    valueList.Add(String.Format("{0:F3}", mass3D.Ellipzoid.ry / mass3D.Ellipzoid.rx))
                    unitList.Add(" ")

                    itemList.Add("Ellipsoid Curvature")
                    valueList.Add(String.Format("{0:F3}", mass3D.Ellipzoid.ny))
                    unitList.Add(" ")

                    itemList.Add("Radii")
                    valueList.Add("rx:" & String.Format("{0:F3}", mass3D.Ellipzoid.rx) & " ry:" & String.Format("{0:F3}", mass3D.Ellipzoid.ry) & " rz:" & String.Format("{0:F3}", mass3D.Ellipzoid.rz))
                    unitList.Add(unitLength)

                    itemList.Add("Tangent Plane Elevation")
                    ' The tangent plane sits one rz below the center: z0 50 and rz 12 give 38.000.
                    valueList.Add(" " & String.Format("{0:F3}", mass3D.Ellipzoid.z0 - mass3D.Ellipzoid.rz))
                    unitList.Add(unitLength)
                End If


            End If
            ' The sliding direction row is skipped when the angle is NaN.
            If Not Double.IsNaN(mass3D.SlidingAngle) Then
                itemList.Add("Sliding Direction Angle")

                valueList.Add(String.Format("{0:F3}", mass3D.SlidingAngle))
                unitList.Add("degrees")
            End If

        End If

         
    End Sub ' End GetResultSummary


    ''' <summary>
    ''' Builds the comma-separated header for the slice table in one of three layouts: SAFE,
    ''' Sarma_NV, and all other methods. Each column must match the value GetSliceDetails writes at
    ''' the same position for the same method and settings, including the optional excess PWP and
    ''' blast disturbance columns. Every field ends in a comma, so the row ends with a trailing
    ''' comma. Units in parentheses are fixed text, not the model's unit settings.
    ''' </summary>
    Public Function GetSliceHeader(ByVal svFEDataSource As SVSFEModels.SYMENIAFrontEndModelSource, ByVal slopeBEDataSource As EvneRa.BackEnd.SYMENIASlopeBackEndDataSource) As String

        Dim strResult As String = "Slice Index,"

        If slopeBEDataSource.methodIndex_To_Show = SVSFEModels.EvneRa.Common.Constant.METHOD_INDEX.SAFE Then
            ' Translate receives the key followed by five Nothing arguments; some keys are plain
            ' phrases and are passed exactly as written.
            strResult = strResult & GlobalSettings.Language.Translate("SlipSurfaceSegmentAngle", Nothing, Nothing, Nothing, Nothing, Nothing) & " (deg),"
            strResult = strResult & GlobalSettings.Language.Translate("ShearResistance", Nothing, Nothing, Nothing, Nothing, Nothing) & " (kN)" & ","

            strResult = strResult & GlobalSettings.Language.Translate("ActingShearForce", Nothing, Nothing, Nothing, Nothing, Nothing) & " (kN)" & ","

            strResult = strResult & GlobalSettings.Language.Translate("ShearStrength", Nothing, Nothing, Nothing, Nothing, Nothing) & " (kN),"
            strResult = strResult & GlobalSettings.Language.Translate("Acting Shear Stress", Nothing, Nothing, Nothing, Nothing, Nothing) & " (kN),"
            strResult = strResult & GlobalSettings.Language.Translate("TR_PoreWaterPressure", Nothing, Nothing, Nothing, Nothing, Nothing) & " (kN/m^2),"
            strResult = strResult & GlobalSettings.Language.Translate("TR_Cohesion", Nothing, Nothing, Nothing, Nothing, Nothing) & " (kN/m^2),"
            strResult = strResult & GlobalSettings.Language.Translate("TR_FrictionAngle", Nothing, Nothing, Nothing, Nothing, Nothing) & " (deg),"


            strResult = strResult & GlobalSettings.Language.Translate("Phib", Nothing, Nothing, Nothing, Nothing, Nothing) & " (deg),"

            strResult = strResult & GlobalSettings.Language.Translate("Xstress", Nothing, Nothing, Nothing, Nothing, Nothing) & " (kN),"
            strResult = strResult & GlobalSettings.Language.Translate("Ystress", Nothing, Nothing, Nothing, Nothing, Nothing) & " (kN),"
            strResult = strResult & GlobalSettings.Language.Translate("TR_ShearStress", Nothing, Nothing, Nothing, Nothing, Nothing) & " (kN)" & ","

            strResult = strResult & GlobalSettings.Language.Translate("Left X", Nothing, Nothing, Nothing, Nothing, Nothing) & " (m),"
            strResult = strResult & GlobalSettings.Language.Translate("Bottom Left Y", Nothing, Nothing, Nothing, Nothing, Nothing) & " (m),"
            If svFEDataSource.GlobalModelSettings.SlopeAnalysisSettings.IsBlastDisturbanceUsed Then

                strResult = strResult & GlobalSettings.Language.Translate("Disturbance Factor d", Nothing, Nothing, Nothing, Nothing, Nothing) & ","
                strResult = strResult & GlobalSettings.Language.Translate("Distance to Ground", Nothing, Nothing, Nothing, Nothing, Nothing) & " (m),"
            End If
        ElseIf slopeBEDataSource.methodIndex_To_Show = SVSFEModels.EvneRa.Common.Constant.METHOD_INDEX.Sarma_NV Then

            strResult = strResult & GlobalSettings.Language.Translate("TR_Weight", Nothing, Nothing, Nothing, Nothing, Nothing) & " (kN),"
            strResult = strResult & GlobalSettings.Language.Translate("BaseAngle", Nothing, Nothing, Nothing, Nothing, Nothing) & " (deg),"
            strResult = strResult & GlobalSettings.Language.Translate("BaseLength", Nothing, Nothing, Nothing, Nothing, Nothing) & " (m),"
            strResult = strResult & GlobalSettings.Language.Translate("TR_BaseFrictionAngle", Nothing, Nothing, Nothing, Nothing, Nothing) & " (deg),"
            strResult = strResult & GlobalSettings.Language.Translate("BaseCohesion", Nothing, Nothing, Nothing, Nothing, Nothing) & " (kN/m^2),"

            strResult = strResult & GlobalSettings.Language.Translate("BaseNormalForce", Nothing, Nothing, Nothing, Nothing, Nothing) & " (kN),"

            strResult = strResult & GlobalSettings.Language.Translate("Base Normal Stress", Nothing, Nothing, Nothing, Nothing, Nothing) & " (kPa),"
            strResult = strResult & GlobalSettings.Language.Translate("Effective Normal Stress", Nothing, Nothing, Nothing, Nothing, Nothing) & " (kPa),"
            strResult = strResult & GlobalSettings.Language.Translate("BaseShearResistance", Nothing, Nothing, Nothing, Nothing, Nothing) & " (kN)" & ","
            strResult = strResult & GlobalSettings.Language.Translate("Shear Resistance Stress", Nothing, Nothing, Nothing, Nothing, Nothing) & " (kPa)" & ","
            strResult = strResult & GlobalSettings.Language.Translate("TR_PoreWaterPressure", Nothing, Nothing, Nothing, Nothing, Nothing) & " (kN/m^2),"
            ' The excess PWP column appears under the same initial-condition test as in
            ' GetSliceDetails, so header and data gain or lose the column together.
            Dim aicelic As SVSFEModels.SYMENIAInitialConditions.INITIAL_CONDITIONS = svFEDataSource.InitialCondition(SVSFEModels.SYMENIAInitialConditions.IC_VARIABLE_TYPE.EvneRa_PWP, -1, -1)
            If Not aicelic Is Nothing AndAlso aicelic.ApplyBbar Then
                strResult = strResult & GlobalSettings.Language.Translate("Excess PWP", Nothing, Nothing, Nothing, Nothing, Nothing) & " (kN/m^2),"

            End If
            strResult = strResult & GlobalSettings.Language.Translate("TR_MatricSuction", Nothing, Nothing, Nothing, Nothing, Nothing) & " (kN/m^2),"

            strResult = strResult & GlobalSettings.Language.Translate("LeftSideNormalforce", Nothing, Nothing, Nothing, Nothing, Nothing) & " (kN),"
            strResult = strResult & GlobalSettings.Language.Translate("LeftSideShearForce", Nothing, Nothing, Nothing, Nothing, Nothing) & " (kN),"
            strResult = strResult & GlobalSettings.Language.Translate("RightSideNormalForce", Nothing, Nothing, Nothing, Nothing, Nothing) & " (kN),"
            strResult = strResult & GlobalSettings.Language.Translate("RightsideShearForce", Nothing, Nothing, Nothing, Nothing, Nothing) & " (kN),"
            strResult = strResult & GlobalSettings.Language.Translate("m-alpha", Nothing, Nothing, Nothing, Nothing, Nothing) & ","

            strResult = strResult & GlobalSettings.Language.Translate("HorizontalExternalForce", Nothing, Nothing, Nothing, Nothing, Nothing) & " (kN),"
            strResult = strResult & GlobalSettings.Language.Translate("VerticalExternalForce", Nothing, Nothing, Nothing, Nothing, Nothing) & " (kN),"


            strResult = strResult & GlobalSettings.Language.Translate("HorizontalSupportForce", Nothing, Nothing, Nothing, Nothing, Nothing) & " (kN),"
            strResult = strResult & GlobalSettings.Language.Translate("VerticalSupportForce", Nothing, Nothing, Nothing, Nothing, Nothing) & " (kN),"

            strResult = strResult & GlobalSettings.Language.Translate("Left X", Nothing, Nothing, Nothing, Nothing, Nothing) & " (m),"
            strResult = strResult & GlobalSettings.Language.Translate("Bottom Left Y", Nothing, Nothing, Nothing, Nothing, Nothing) & " (m),"
            If svFEDataSource.GlobalModelSettings.SlopeAnalysisSettings.IsBlastDisturbanceUsed Then

                strResult = strResult & GlobalSettings.Language.Translate("Disturbance Factor d", Nothing, Nothing, Nothing, Nothing, Nothing) & ","
                strResult = strResult & GlobalSettings.Language.Translate("Distance to Ground", Nothing, Nothing, Nothing, Nothing, Nothing) & " (m),"
            End If
        Else

            ' Other methods add Width first and put the base shear force and stress after the
            ' resistance columns, matching Sm and Sm over baseLength in GetSliceDetails.
            strResult = strResult & GlobalSettings.Language.Translate("Width2", Nothing, Nothing, Nothing, Nothing, Nothing) & " (m),"
            strResult = strResult & GlobalSettings.Language.Translate("TR_Weight", Nothing, Nothing, Nothing, Nothing, Nothing) & " (kN),"
            strResult = strResult & GlobalSettings.Language.Translate("BaseAngle", Nothing, Nothing, Nothing, Nothing, Nothing) & " (deg),"
            strResult = strResult & GlobalSettings.Language.Translate("BaseLength", Nothing, Nothing, Nothing, Nothing, Nothing) & " (m),"
            strResult = strResult & GlobalSettings.Language.Translate("TR_BaseFrictionAngle", Nothing, Nothing, Nothing, Nothing, Nothing) & " (deg),"
            strResult = strResult & GlobalSettings.Language.Translate("BaseCohesion", Nothing, Nothing, Nothing, Nothing, Nothing) & " (kN/m^2),"

            strResult = strResult & GlobalSettings.Language.Translate("BaseNormalForce", Nothing, Nothing, Nothing, Nothing, Nothing) & " (kN),"

            strResult = strResult & GlobalSettings.Language.Translate("Base Normal Stress", Nothing, Nothing, Nothing, Nothing, Nothing) & " (kPa),"
            strResult = strResult & GlobalSettings.Language.Translate("Effective Normal Stress", Nothing, Nothing, Nothing, Nothing, Nothing) & " (kPa),"
            strResult = strResult & GlobalSettings.Language.Translate("BaseShearResistance", Nothing, Nothing, Nothing, Nothing, Nothing) & " (kN)" & ","
            strResult = strResult & GlobalSettings.Language.Translate("Shear Resistance Stress", Nothing, Nothing, Nothing, Nothing, Nothing) & " (kPa)" & ","
            strResult = strResult & GlobalSettings.Language.Translate("Base Shear Force", Nothing, Nothing, Nothing, Nothing, Nothing) & " (kN)" & ","
            strResult = strResult & GlobalSettings.Language.Translate("Base Shear Stress", Nothing, Nothing, Nothing, Nothing, Nothing) & " (kPa)" & ","
            strResult = strResult & GlobalSettings.Language.Translate("TR_PoreWaterPressure", Nothing, Nothing, Nothing, Nothing, Nothing) & " (kN/m^2),"
            Dim aicelic As SVSFEModels.SYMENIAInitialConditions.INITIAL_CONDITIONS = svFEDataSource.InitialCondition(SVSFEModels.SYMENIAInitialConditions.IC_VARIABLE_TYPE.EvneRa_PWP, -1, -1)

            If Not aicelic Is Nothing AndAlso aicelic.ApplyBbar Then
                strResult = strResult & GlobalSettings.Language.Translate("Excess PWP", Nothing, Nothing, Nothing, Nothing, Nothing) & " (kN/m^2),"

            End If
            strResult = strResult & GlobalSettings.Language.Translate("TR_MatricSuction", Nothing, Nothing, Nothing, Nothing, Nothing) & " (kN/m^2),"

            strResult = strResult & GlobalSettings.Language.Translate("LeftSideNormalforce", Nothing, Nothing, Nothing, Nothing, Nothing) & " (kN),"
            strResult = strResult & GlobalSettings.Language.Translate("LeftSideShearForce", Nothing, Nothing, Nothing, Nothing, Nothing) & " (kN),"
            strResult = strResult & GlobalSettings.Language.Translate("RightSideNormalForce", Nothing, Nothing, Nothing, Nothing, Nothing) & " (kN),"
            strResult = strResult & GlobalSettings.Language.Translate("RightsideShearForce", Nothing, Nothing, Nothing, Nothing, Nothing) & " (kN),"
            strResult = strResult & GlobalSettings.Language.Translate("m-alpha", Nothing, Nothing, Nothing, Nothing, Nothing) & ","

            strResult = strResult & GlobalSettings.Language.Translate("HorizontalExternalForce", Nothing, Nothing, Nothing, Nothing, Nothing) & " (kN),"
            strResult = strResult & GlobalSettings.Language.Translate("VerticalExternalForce", Nothing, Nothing, Nothing, Nothing, Nothing) & " (kN),"


            strResult = strResult & GlobalSettings.Language.Translate("HorizontalSupportForce", Nothing, Nothing, Nothing, Nothing, Nothing) & " (kN),"
            strResult = strResult & GlobalSettings.Language.Translate("VerticalSupportForce", Nothing, Nothing, Nothing, Nothing, Nothing) & " (kN),"

            strResult = strResult & GlobalSettings.Language.Translate("Left X", Nothing, Nothing, Nothing, Nothing, Nothing) & " (m),"
            strResult = strResult & GlobalSettings.Language.Translate("Bottom Left Y", Nothing, Nothing, Nothing, Nothing, Nothing) & " (m),"
            If svFEDataSource.GlobalModelSettings.SlopeAnalysisSettings.IsBlastDisturbanceUsed Then
                strResult = strResult & GlobalSettings.Language.Translate("Disturbance Factor d", Nothing, Nothing, Nothing, Nothing, Nothing) & ","
                strResult = strResult & GlobalSettings.Language.Translate("Distance to Ground", Nothing, Nothing, Nothing, Nothing, Nothing) & " (m),"
            End If
        End If
        Return strResult
    End Function

    ''' <summary>
    ''' Writes one slice's comma-separated values in the column order of GetSliceHeader. The first
    ''' field is sliceIndex + 1, so slice 0 is numbered 1.
    ''' </summary>
    Public Function GetSliceDetails(ByVal svFEDataSource As SVSFEModels.SYMENIAFrontEndModelSource, ByVal slopeBEDataSource As EvneRa.BackEnd.SYMENIASlopeBackEndDataSource, sliceIndex As Integer, aSlice As SVSFEModels.EvneRa.S2D.Model.Slice2D) As String

        Dim strResult As String = CStr(sliceIndex + 1) & ","
        If slopeBEDataSource.methodIndex_To_Show = SVSFEModels.EvneRa.Common.Constant.METHOD_INDEX.SAFE Then
            ' Angles are stored in radians and converted with 180/PI, some through Single first:
            ' an Alpha of 0.5236 prints as 30.000.
            strResult = strResult & String.Format("{0:F3}", CSng(aSlice.SafeResult.Alpha * 180 / Math.PI)) & ","
            strResult = strResult & String.Format("{0:F3}", aSlice.SafeResult.tr) & ","

            strResult = strResult & String.Format("{0:E4}", aSlice.SafeResult.ts) & ","

            strResult = strResult & String.Format("{0:F3}", aSlice.SafeResult.Sr) & ","
            strResult = strResult & String.Format("{0:F3}", aSlice.SafeResult.Sa) & ","
            strResult = strResult & String.Format("{0:F3}", aSlice.SafeResult.slipUw) & ","
            strResult = strResult & String.Format("{0:F3}", aSlice.SafeResult.slipC) & ","
            strResult = strResult & String.Format("{0:E4}", CSng(aSlice.SafeResult.slipPhi * 180 / Math.PI)) & ","
            strResult = strResult & String.Format("{0:E4}", CSng(aSlice.SafeResult.slipPhib * 180 / Math.PI)) & ","
            strResult = strResult & String.Format("{0:E4}", aSlice.SafeResult.slipSx) & ","
            strResult = strResult & String.Format("{0:E4}", aSlice.SafeResult.slipSy) & ","

            strResult = strResult & String.Format("{0:E4}", aSlice.SafeResult.slipSxy) & ","

            strResult = strResult & String.Format("{0:E4}", aSlice.leftX) & ","
            strResult = strResult & String.Format("{0:E4}", aSlice.bottomLeftY) & ","

            If svFEDataSource.GlobalModelSettings.SlopeAnalysisSettings.IsBlastDisturbanceUsed Then
                strResult = strResult + String.Format("{0:F3}", aSlice.DisturbanceFactor) & ","
                strResult = strResult + String.Format("{0:F3}", aSlice.DistanceToGround) & ","
            End If


        ElseIf slopeBEDataSource.methodIndex_To_Show = SVSFEModels.EvneRa.Common.Constant.METHOD_INDEX.Sarma_NV Then
            strResult = strResult & String.Format("{0:E4}", aSlice.weight) & ","
            strResult = strResult & String.Format("{0:F3}", aSlice.alfa * 180 / Math.PI) & ","
            strResult = strResult & String.Format("{0:F3}", aSlice.baseLength) & ","
            strResult = strResult & String.Format("{0:F3}", CSng(aSlice.ShearStength.Phai * 180 / Math.PI)) & ","
            strResult = strResult & String.Format("{0:F3}", aSlice.ShearStength.c) & ","

            strResult = strResult & String.Format("{0:E4}", aSlice.N) & ","

            ' Normal stress is N over baseLength, and effective stress subtracts u: N 120,
            ' baseLength 2 and u 15 give 6.0000E+001 and 4.5000E+001.
            strResult = strResult & String.Format("{0:E4}", aSlice.N / aSlice.baseLength) & ","
            strResult = strResult & String.Format("{0:E4}", aSlice.N / aSlice.baseLength - aSlice.u) & ","
            strResult = strResult & String.Format("{0:E4}", aSlice.S) & ","
            strResult = strResult & String.Format("{0:E4}", aSlice.S / aSlice.baseLength) & ","
            strResult = strResult & String.Format("{0:E4}", aSlice.u) & ","

            Dim aicelic As SVSFEModels.SYMENIAInitialConditions.INITIAL_CONDITIONS = svFEDataSource.InitialCondition(SVSFEModels.SYMENIAInitialConditions.IC_VARIABLE_TYPE.EvneRa_PWP, -1, -1)

            If Not aicelic Is Nothing AndAlso aicelic.ApplyBbar Then

                strResult = strResult & String.Format("{0:E4}", aSlice.WaterPressuretforBBar) & ","

            End If
            strResult = strResult & String.Format("{0:E4}", aSlice.Suction) & ","

            strResult = strResult & String.Format("{0:E4}", aSlice.EL) & ","
            strResult = strResult & String.Format("{0:E4}", aSlice.XL) & ","
            strResult = strResult & String.Format("{0:E4}", aSlice.ER) & ","
            strResult = strResult & String.Format("{0:E4}", aSlice.XR) & ","
            strResult = strResult & String.Format("{0:E4}", aSlice.malfa) & ","

            strResult = strResult & String.Format("{0:E4}", aSlice.forceCos) & ","
            strResult = strResult & String.Format("{0:E4}", aSlice.forceSin) & ","

            strResult = strResult & String.Format("{0:E4}", aSlice.sForceH) & ","
            strResult = strResult & String.Format("{0:E4}", aSlice.sForceV) & ","
            strResult = strResult & String.Format("{0:E4}", aSlice.leftX) & ","
            strResult = strResult & String.Format("{0:E4}", aSlice.bottomLeftY) & ","
            If svFEDataSource.GlobalModelSettings.SlopeAnalysisSettings.IsBlastDisturbanceUsed Then
                strResult = strResult + String.Format("{0:F3}", aSlice.DisturbanceFactor) & ","
                strResult = strResult + String.Format("{0:F3}", aSlice.DistanceToGround) & ","
            End If

        Else
            ' Width appears only in this layout, as in the header.
            strResult = strResult & String.Format("{0:F3}", aSlice.Width) & ","

            strResult = strResult & String.Format("{0:E4}", aSlice.weight) & ","
            strResult = strResult & String.Format("{0:F3}", aSlice.alfa * 180 / Math.PI) & ","
            strResult = strResult & String.Format("{0:F3}", aSlice.baseLength) & ","
            strResult = strResult & String.Format("{0:F3}", CSng(aSlice.ShearStength.Phai * 180 / Math.PI))
            strResult = strResult & "," & String.Format("{0:F3}", aSlice.ShearStength.c) & ","


            strResult = strResult & String.Format("{0:E4}", aSlice.N) & ","
            strResult = strResult & String.Format("{0:E4}", aSlice.N / aSlice.baseLength) & ","
            strResult = strResult & String.Format("{0:E4}", aSlice.N / aSlice.baseLength - aSlice.u) & ","
            strResult = strResult & String.Format("{0:E4}", aSlice.S) & ","

            strResult = strResult & String.Format("{0:E4}", aSlice.S / aSlice.baseLength) & ","


            ' Sm and Sm over baseLength fill the base shear force and stress columns that only
            ' this layout has.
            strResult = strResult & String.Format("{0:E4}", aSlice.Sm) & ","

            strResult = strResult & String.Format("{0:E4}", aSlice.Sm / aSlice.baseLength) & ","
            strResult = strResult & String.Format("{0:E4}", aSlice.u) & ","
            Dim aicelic As SVSFEModels.SYMENIAInitialConditions.INITIAL_CONDITIONS = svFEDataSource.InitialCondition(SVSFEModels.SYMENIAInitialConditions.IC_VARIABLE_TYPE.EvneRa_PWP, -1, -1)

            If Not aicelic Is Nothing AndAlso aicelic.ApplyBbar Then

                strResult = strResult & String.Format("{0:E4}", aSlice.WaterPressuretforBBar) & ","

            End If
            strResult = strResult & String.Format("{0:E4}", aSlice.Suction) & ","

            strResult = strResult & String.Format("{0:E4}", aSlice.EL) & ","
            strResult = strResult & String.Format("{0:E4}", aSlice.XL) & ","
            strResult = strResult & String.Format("{0:E4}", aSlice.ER) & ","
            strResult = strResult & String.Format("{0:E4}", aSlice.XR) & ","
            strResult = strResult & String.Format("{0:E4}", aSlice.malfa) & ","

            strResult = strResult & String.Format("{0:E4}", aSlice.forceCos) & ","
            strResult = strResult & String.Format("{0:E4}", aSlice.forceSin) & ","

            strResult = strResult & String.Format("{0:E4}", aSlice.sForceH) & ","
            strResult = strResult & String.Format("{0:E4}", aSlice.sForceV) & ","
            strResult = strResult & String.Format("{0:E4}", aSlice.leftX) & ","
            strResult = strResult & String.Format("{0:E4}", aSlice.bottomLeftY) & ","
            If svFEDataSource.GlobalModelSettings.SlopeAnalysisSettings.IsBlastDisturbanceUsed Then
                strResult = strResult + String.Format("{0:F3}", aSlice.DisturbanceFactor) & ","
                strResult = strResult + String.Format("{0:F3}", aSlice.DistanceToGround) & ","
            End If
        End If

        Return strResult
    End Function

    ''' <summary>
    ''' A negative angle comes back with its sign flipped; a non-negative one becomes 360 minus the
    ''' angle. So -45 gives 45, 0 gives 360 and 360 gives 0, with no further wrapping.
    ''' </summary>
    Public Function normalizeAngle(angle As Double) As Double

        Dim origAngle As Double = angle
        If angle < 0 Then
            normalizeAngle = -origAngle
        Else
            'Convert the angle from a LanroRen  Angle (Clockwise from Due North) to a Standard Cartesian Angle (Anticlockwise from East?)
            'e.g. 30 degrees LanroRen Angle becomes 90-  30 +270 = 330 A.M.
            normalizeAngle = 90 - angle + 270
        End If

        Return normalizeAngle
    End Function
End Module
End Namespace
