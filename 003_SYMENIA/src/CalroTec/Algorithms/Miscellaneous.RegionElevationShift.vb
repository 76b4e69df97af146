' Adjusts elevations across a finite-element model after a horizontal band of regions changes
' height. In stretch mode, each Y inside [regionMinY, regionMaxY] drops by its distance above
' regionMinY times lengthFactor; in shift mode, each Y at or above regionMinY drops by
' shiftLength. ShiftAllRegionElevations applies this to region polygon columns through
' updateColumnYCoordinates, then checks point boundary conditions, and then updates initial
' conditions, history points, line loads, rebound and frost/thaw elevations. The other helpers
' read a region's Y range, derive an initial void ratio from SVSolid stress conditions, and
' rewrite those conditions from dewatered soils. All members are shared and work only on the model
' data passed in.
Option Strict On
Option Explicit On
Imports SYMENIA.SVSFEModels
Imports SYMENIA.CalroTec.Geometry


Namespace CalroTec.Algorithms
    Partial Public Class Miscellaneous

        'shift all elevations based on given region change
        Public Shared Sub ShiftAllRegionElevations(ByVal theObjModel As Model.LanroRenModel, ByVal regionMinY As Double,
                                                   ByVal regionMaxY As Double, ByVal lengthFactor As Double,
                                                   ByVal shiftLength As Double, ByVal shiftValues As Boolean)


            ' Rounding the bounds and shift to three decimals keeps the range tests and the
            ' subtracted amounts at the same precision as the rounded stretch deltas below. For
            ' example, a regionMaxY of 20.00049 becomes 20.0, so a point stored at 20.0 still
            ' counts as inside the band.
            regionMinY = Math.Round(regionMinY, 3)
            regionMaxY = Math.Round(regionMaxY, 3)
            shiftLength = Math.Round(shiftLength, 3)

            ' The same stretch/shift rule is repeated for every kind of elevation below. As an
            ' example, with regionMinY=10, regionMaxY=20 and lengthFactor=0.2, a Y of 15 drops by
            ' 1 to 14 and a Y of 20 drops by 2 to 18. With shiftValues and shiftLength=2, every Y
            ' of 10 or more drops by 2.
            Dim oneReg As OneRegion, defShape As OneRegionPolygon
            Dim delLength As Double

            ' First pass: the geometry of each polygon in each region is moved column by column,
            ' before any other model data is touched.
            For i As Integer = 0 To theObjModel.svFEModelDataSource.RegionInfoList.Count - 1
                oneReg = CType(theObjModel.svFEModelDataSource.RegionInfoList(i), OneRegion)
                For j As Integer = 0 To oneReg.PolygonList.Count - 1
                    defShape = CType(oneReg.PolygonList(j), OneRegionPolygon)

                    'pVertex 0 and pVertex 1 should always be the bottom edge of the quadrilateral
                    'pVertex 0 and pVertex 3 should always be the left edge of the quadrilateral
                    Dim pVertexOrder As Integer = 0
                    ' Vertex order is inferred from the first edge. If vertices 0 and 1 share X,
                    ' that edge is vertical and runs bottom-left to top-left (order 1). If they
                    ' share Y, it is the bottom edge (order 0). A polygon matching neither keeps
                    ' order 0. A degenerate polygon where both match takes order 1, because the X
                    ' test comes first.
                    If defShape.pVertex(0).X = defShape.pVertex(1).X Then
                        pVertexOrder = 1
                    ElseIf defShape.pVertex(0).Y = defShape.pVertex(1).Y Then
                        pVertexOrder = 0
                    End If
                    'get the element shift amount if shifting
                    updateColumnYCoordinates(pVertexOrder, defShape, regionMinY, regionMaxY, shiftValues, shiftLength, lengthFactor)
                Next
            Next

            'update the BC points
            Dim defPoint As OneRegionPoint = Nothing
            ' Second pass runs after the geometry has already moved. It scans each corner's SVFLUX
            ' point boundary conditions, using the vertex key and a zero index.
            For k As Integer = 0 To theObjModel.svFEModelDataSource.RegionInfoList.Count - 1
                oneReg = CType(theObjModel.svFEModelDataSource.RegionInfoList(k), OneRegion)
                For l As Integer = 0 To oneReg.PolygonList.Count - 1
                    defShape = CType(oneReg.PolygonList(l), OneRegionPolygon)
                    'go through the corner points here, one at a time
                    For m As Integer = 0 To defShape.pVertex.Length - 1
                        defPoint = defShape.pVertex(m)
                        For Each oneBC In theObjModel.svFEModelDataSource.GetPointBC(GlobalSettings.SYMENIA_SOFTWARE.SVFLUX, defPoint.Key, 0)
                            ' A nonzero constant head or pressure head, or any head or
                            ' pressure-head data, returns from the whole method at once. The
                            ' initial conditions, history points, line loads, rebound and frost
                            ' settings below are then left unchanged, while the region coordinates
                            ' already shifted above stay shifted. A constant of zero lets the scan
                            ' go on.
                            Select Case oneBC.BCUserType(GlobalSettings.SYMENIA_SOFTWARE.SVFLUX)
                                Case SVSBCSettings.USER_BC_TYPE.Head_Constant
                                    If oneBC.BCConstant <> 0 Then
                                        Return 'any elevation change requires the model to be re-created
                                    End If
                                Case SVSBCSettings.USER_BC_TYPE.Head_Data
                                    Return
                                Case SVSBCSettings.USER_BC_TYPE.Pressure_Head_Constant
                                    If oneBC.BCConstant <> 0 Then
                                        Return
                                    End If
                                Case SVSBCSettings.USER_BC_TYPE.Pressure_Head_Data
                                    Return
                            End Select
                        Next
                    Next
                Next
            Next


            'get the initial condition effects and update them accordingly
            Dim theIC As SYMENIAInitialConditions = theObjModel.svFEModelDataSource.InitialConditionSettings
            ' Only active initial conditions of the SVFlux head or static water processes qualify.
            ' Their type must be constant or calculated and their variable must be head. The head
            ' constant is treated as an elevation and moved by the same rule as the coordinates.
            For i As Integer = 0 To theIC.InitialConditionList.Count - 1
                Dim aIC As SYMENIAInitialConditions.INITIAL_CONDITIONS = theIC.InitialConditionList(i)
                If aIC.Active = False Then
                    Continue For
                End If
                If (aIC.ICProcess <> SYMENIAInitialConditions.IC_VARIABLE_TYPE.SVFlux_Head) AndAlso
                    (aIC.ICProcess <> SYMENIAInitialConditions.IC_VARIABLE_TYPE.Static_Water) Then
                    Continue For
                End If
                If aIC.ICType <> SYMENIAInitialConditions.INITIAL_CONDITION_TYPES.CONSTANT AndAlso
                    aIC.ICType <> SYMENIAInitialConditions.INITIAL_CONDITION_TYPES.CALCULATED Then
                    Continue For
                End If
                If aIC.ICVariable <> SYMENIAInitialConditions.IC_VARIABLE.HEAD Then
                    Continue For
                End If
                'now update the IC starting/ending elevation
                If shiftValues = False AndAlso aIC.ICConstant >= regionMinY AndAlso
                        aIC.ICConstant <= regionMaxY Then
                    ' The delta is rounded to three decimals before it is narrowed to Single. For
                    ' example, ICConstant=12.5 with regionMinY=10 and lengthFactor=0.3 gives 0.75,
                    ' so the head becomes 11.75.
                    delLength = (aIC.ICConstant - regionMinY) * lengthFactor
                    aIC.ICConstant -= CSng(Math.Round(delLength, 3))
                ElseIf shiftValues AndAlso aIC.ICConstant >= regionMinY Then
                    aIC.ICConstant -= CSng(shiftLength)
                End If

            Next

            'for history points
            'get the history points and update it
            Dim aPlotSetting As GeneralDEF.PLOT_SETTINGS = Nothing
            ' Only at-point plots of the history kind carry history points that are moved. Other
            ' plot settings are skipped.
            For i As Integer = 0 To theObjModel.svFEModelDataSource.OutputSettings.PlotSettingList.Count - 1
                aPlotSetting = CType(theObjModel.svFEModelDataSource.OutputSettings.PlotSettingList(i), GeneralDEF.PLOT_SETTINGS)
                'For elevation plot, update it only 
                If aPlotSetting.PlotType = GeneralDEF.PLOT_TYPES.AtPoint AndAlso aPlotSetting.TypeIndex = GeneralDEF.PLOT_INDEX.HISTORY Then
                    ' Each point's Y is changed and then stored back into position j of the
                    ' history list, so the list holds the moved elevation.
                    Dim aPoint As SIMPLE_3D_POINT_D
                    For j As Integer = 0 To aPlotSetting.HistoryPointsList.Count - 1
                        aPoint = aPlotSetting.HistoryPointsList(j)
                        ' Same band test as the geometry. A history point exactly on regionMaxY is
                        ' still stretched, while one just above it is left alone in stretch mode.
                        If shiftValues = False AndAlso aPoint.Y >= regionMinY AndAlso
                                aPoint.Y <= regionMaxY Then
                            delLength = (aPoint.Y - regionMinY) * lengthFactor
                            aPoint.Y -= Math.Round(delLength, 3)
                            aPlotSetting.HistoryPointsList(j) = aPoint
                        ElseIf shiftValues AndAlso aPoint.Y >= regionMinY Then
                            aPoint.Y -= shiftLength
                            aPlotSetting.HistoryPointsList(j) = aPoint
                        End If
                    Next
                End If
            Next


            'shift all the acting lateral forces points
            'shift lateral load above rebound (it exists only in SVSolid....the current module is called for SVSolid element height changes)
            Dim lnlLoad As SVSFEModels.EvneRa.Common.Slope_DEF.LineLoad = Nothing
            ' The solid-model and seismic line-load lists may be Nothing, so each is guarded
            ' before looping. Only the Y of each load's acting point is moved; X is not touched.
            If theObjModel.svFEModelDataSource.GlobalModelSettings.SolidModelSettings.LineLoadList IsNot Nothing Then
                For i As Integer = 0 To theObjModel.svFEModelDataSource.GlobalModelSettings.SolidModelSettings.LineLoadList.Count - 1
                    lnlLoad = theObjModel.svFEModelDataSource.GlobalModelSettings.SolidModelSettings.LineLoadList(i)
                    If shiftValues = False AndAlso lnlLoad.ActingPoint.Y >= regionMinY AndAlso
                            lnlLoad.ActingPoint.Y <= regionMaxY Then
                        delLength = (lnlLoad.ActingPoint.Y - regionMinY) * lengthFactor
                        lnlLoad.ActingPoint.Y -= CSng(Math.Round(delLength, 3))
                    ElseIf shiftValues AndAlso lnlLoad.ActingPoint.Y >= regionMinY Then
                        lnlLoad.ActingPoint.Y -= CSng(shiftLength)
                    End If
                Next
            End If
            ' Seismic line loads get the identical treatment to the solid-model loads above.
            If theObjModel.svFEModelDataSource.SVSeismicSettings.LineLoadList IsNot Nothing Then
                For i As Integer = 0 To theObjModel.svFEModelDataSource.SVSeismicSettings.LineLoadList.Count - 1
                    lnlLoad = theObjModel.svFEModelDataSource.SVSeismicSettings.LineLoadList(i)
                    If shiftValues = False AndAlso lnlLoad.ActingPoint.Y >= regionMinY AndAlso
                            lnlLoad.ActingPoint.Y <= regionMaxY Then
                        delLength = (lnlLoad.ActingPoint.Y - regionMinY) * lengthFactor
                        lnlLoad.ActingPoint.Y -= CSng(Math.Round(delLength, 3))
                    ElseIf shiftValues AndAlso lnlLoad.ActingPoint.Y >= regionMinY Then
                        lnlLoad.ActingPoint.Y -= CSng(shiftLength)
                    End If
                Next
            End If

            'svSolid rebound height
            With theObjModel.svFEModelDataSource.GlobalModelSettings.SolidModelSettings
                ' Rebound top and lower elevations move only when rebound is included and is not
                ' the unloading kind. Each of the two is tested against the band on its own, so
                ' one may move while the other does not.
                If .IncludeRebound Then
                    If .blnReboundDueToUnloading = False Then
                        If shiftValues = False AndAlso .sngReboundTopY >= regionMinY AndAlso
                            .sngReboundTopY <= regionMaxY Then
                            delLength = (.sngReboundTopY - regionMinY) * lengthFactor
                            .sngReboundTopY -= CSng(Math.Round(delLength, 3))
                        ElseIf shiftValues AndAlso .sngReboundTopY >= regionMinY Then
                            .sngReboundTopY -= CSng(shiftLength)
                        End If

                        If shiftValues = False AndAlso .sngReboundLowerY >= regionMinY AndAlso
                            .sngReboundLowerY <= regionMaxY Then
                            delLength = (.sngReboundLowerY - regionMinY) * lengthFactor
                            .sngReboundLowerY -= CSng(Math.Round(delLength, 3))
                        ElseIf shiftValues AndAlso .sngReboundLowerY >= regionMinY Then
                            .sngReboundLowerY -= CSng(shiftLength)
                        End If
                    End If
                End If
            End With

            'frost depth height (svsolid)
            With theObjModel.svFEModelDataSource.GlobalModelSettings.SolidModelSettings
                'freeze-thaw setting
                If .IncludeThawStrain Then
                    ' For a fixed frost depth, the nullable depth is moved only when it holds a
                    ' value.
                    If .ThawStrainProp.FrostDepthMethod = SVSFEModels.SVSolid.SimpleThawStrain.FROST_DEPTH.FIXED Then
                        'given frost depth
                        If .ThawStrainProp.FrostDepth IsNot Nothing Then
                            If shiftValues = False AndAlso .ThawStrainProp.FrostDepth >= regionMinY AndAlso
                                .ThawStrainProp.FrostDepth <= regionMaxY Then
                                delLength = (.ThawStrainProp.FrostDepth.Value - regionMinY) * lengthFactor
                                .ThawStrainProp.FrostDepth -= CSng(Math.Round(delLength, 3))
                            ElseIf shiftValues AndAlso .ThawStrainProp.FrostDepth >= regionMinY Then
                                .ThawStrainProp.FrostDepth -= CSng(shiftLength)
                            End If
                            ' Leaving here ends the method once a fixed frost depth has been
                            ' handled. The time-data branch below only applies to the other
                            ' frost-depth method anyway.
                            Exit Sub
                        End If
                    End If
                    'get the frost depth as time varying data using given elevation
                    If .ThawStrainProp.FrostDepthMethod = SVSFEModels.SVSolid.SimpleThawStrain.FROST_DEPTH.TIME_DATA Then
                        ' Time-varying frost and thaw depths are moved entry by entry.
                        ' ThawDepthData is read with the same index i, so it must hold at least
                        ' GetFrostDepthDataCount entries.
                        For i As Integer = 0 To .ThawStrainProp.GetFrostDepthDataCount - 1
                            Dim frostDepthValue As Double = .ThawStrainProp.FrostDepthData(i).VarValue
                            If shiftValues = False AndAlso frostDepthValue >= regionMinY AndAlso
                            frostDepthValue <= regionMaxY Then
                                delLength = (frostDepthValue - regionMinY) * lengthFactor
                                .ThawStrainProp.FrostDepthData(i).VarValue -= CSng(Math.Round(delLength, 3))
                            ElseIf shiftValues AndAlso frostDepthValue >= regionMinY Then
                                .ThawStrainProp.FrostDepthData(i).VarValue -= CSng(shiftLength)
                            End If
                            ' The thaw value is tested and shifted independently of the frost
                            ' value at the same index.
                            Dim thawDepthValue As Double = .ThawStrainProp.ThawDepthData(i).VarValue
                            If shiftValues = False AndAlso thawDepthValue >= regionMinY AndAlso
                            thawDepthValue <= regionMaxY Then
                                delLength = (thawDepthValue - regionMinY) * lengthFactor
                                .ThawStrainProp.ThawDepthData(i).VarValue -= CSng(Math.Round(delLength, 3))
                            ElseIf shiftValues AndAlso thawDepthValue >= regionMinY Then
                                .ThawStrainProp.ThawDepthData(i).VarValue -= CSng(shiftLength)
                            End If

                        Next
                    End If
                End If
            End With

        End Sub

        'shift the two Y coordinates, if possible
        Private Shared Sub updateColumnYCoordinates(ByVal pVertexOrder As Integer, ByVal aPolygon As OneRegionPolygon,
                                                    ByVal regionMinY As Double, ByVal regionMaxY As Double,
                                                    ByVal shiftValues As Boolean, ByVal shiftLength As Double, ByVal lengthFactor As Double)
            ' The index variables name the two vertical columns of the quadrilateral. Each column
            ' moves only as a bottom/top pair, which keeps its sides vertical.
            Dim leftBottomIndex As Integer
            Dim leftTopIndex As Integer
            Dim rightBottomIndex As Integer
            Dim rightTopIndex As Integer

            ' Order 0 is counter-clockwise from bottom-left: 0 is bottom-left, 1 bottom-right, 2
            ' top-right, 3 top-left. Order 1 lists the left column first: 0 is bottom-left, 1
            ' top-left, 2 bottom-right, 3 top-right.
            If pVertexOrder = 0 Then
                leftBottomIndex = 0
                leftTopIndex = 3
                rightBottomIndex = 1
                rightTopIndex = 2
            ElseIf pVertexOrder = 1 Then
                leftBottomIndex = 0
                leftTopIndex = 1
                rightBottomIndex = 2
                rightTopIndex = 3
            End If
            'left side 
            Dim delLength As Double
            ' In stretch mode a column moves only when both its ends lie inside the band. Each end
            ' moves by its own delta, so a column from 12 to 18 with minY=10 and factor 0.5
            ' becomes 11 to 14.
            If shiftValues = False AndAlso aPolygon.pVertex(leftBottomIndex).Y >= regionMinY AndAlso
                aPolygon.pVertex(leftBottomIndex).Y <= regionMaxY AndAlso aPolygon.pVertex(leftTopIndex).Y >= regionMinY AndAlso
                aPolygon.pVertex(leftTopIndex).Y <= regionMaxY Then
                delLength = (aPolygon.pVertex(leftBottomIndex).Y - regionMinY) * lengthFactor
                aPolygon.pVertex(leftBottomIndex).Y -= CSng(Math.Round(delLength, 3))
                delLength = (aPolygon.pVertex(leftTopIndex).Y - regionMinY) * lengthFactor
                aPolygon.pVertex(leftTopIndex).Y -= CSng(Math.Round(delLength, 3))
            ElseIf shiftValues AndAlso aPolygon.pVertex(leftBottomIndex).Y >= regionMinY Then
                ' In shift mode only the bottom vertex is tested. A column whose bottom is at or
                ' above regionMinY moves rigidly by shiftLength, and one whose bottom is below it
                ' stays put even if its top lies above.
                aPolygon.pVertex(leftBottomIndex).Y -= CSng(shiftLength)
                aPolygon.pVertex(leftTopIndex).Y -= CSng(shiftLength)
            End If

            'right side 
            If shiftValues = False AndAlso aPolygon.pVertex(rightBottomIndex).Y >= regionMinY AndAlso
                aPolygon.pVertex(rightBottomIndex).Y <= regionMaxY AndAlso
                aPolygon.pVertex(rightTopIndex).Y >= regionMinY AndAlso
                aPolygon.pVertex(rightTopIndex).Y <= regionMaxY Then
                ' Right column, stretch mode: same per-end stretch as the left column.
                delLength = (aPolygon.pVertex(rightBottomIndex).Y - regionMinY) * lengthFactor
                aPolygon.pVertex(rightBottomIndex).Y -= CSng(Math.Round(delLength, 3))
                delLength = (aPolygon.pVertex(rightTopIndex).Y - regionMinY) * lengthFactor
                aPolygon.pVertex(rightTopIndex).Y -= CSng(Math.Round(delLength, 3))
                ' Returning after the stretch means the shift-mode test below is reached only when
                ' stretch mode did not apply.
                Exit Sub
            End If
            ' Right column, shift mode: again decided by the bottom vertex alone, and both ends
            ' move by the same shiftLength.
            If shiftValues AndAlso aPolygon.pVertex(rightBottomIndex).Y >= regionMinY Then
                aPolygon.pVertex(rightBottomIndex).Y -= CSng(shiftLength)
                aPolygon.pVertex(rightTopIndex).Y -= CSng(shiftLength)
            End If
        End Sub


        'get the initial void ratio of soil
        Private Shared Function getInitialVoidRatio(ByVal theObjModel As Model.LanroRenModel, ByVal theSoil As Materials.OneSoil) As Double
            ' Searches the active SVSolid stress initial conditions for a void ratio that applies
            ' to the given soil. A constant void ratio is taken directly. A constant effective
            ' stress sigmaY is converted to a void ratio through the soil's Weibull or
            ' power-function model.
            Dim ic As SVSFEModels.SYMENIAInitialConditions.INITIAL_CONDITIONS
            Dim theFEM As SVSFEModels.SYMENIAFrontEndModelSource = theObjModel.svFEModelDataSource

            ' The result stays -1 when no qualifying condition is found, and rounding keeps it at
            ' -1. Every match overwrites theVR, so the last matching condition or region wins.
            Dim theVR As Double = -1
            Dim effStress As Double
            For i As Integer = 0 To theFEM.InitialConditionSettings.InitialConditionList.Count - 1
                ic = theFEM.InitialConditionSettings.InitialConditionList(i)
                If ic.Active = False Then
                    Continue For
                End If
                If ic.ICProcess <> SYMENIAInitialConditions.IC_VARIABLE_TYPE.SVSolid_Stress Then
                    Continue For
                End If
                ' A model-wide condition applies to any soil. A per-region condition is looked up
                ' in each region whose soil index equals this soil's index.
                If ic.ICScope = SYMENIAInitialConditions.IC_SCOPE.PER_MODEL Then
                    If ic.ICVariable = SYMENIAInitialConditions.IC_VARIABLE.VR Then
                        If ic.ICType = SYMENIAInitialConditions.INITIAL_CONDITION_TYPES.CONSTANT Then
                            theVR = ic.ICConstant
                        End If
                    ElseIf ic.ICVariable = SYMENIAInitialConditions.IC_VARIABLE.EFFECTIVESTRESS Then
                        If ic.ICType = SYMENIAInitialConditions.INITIAL_CONDITION_TYPES.CONSTANT Then
                            effStress = ic.sigmaY
                            If theSoil.SoilModelType = Materials.SVSolid.MODEL_THEORY.WEIBULLFUNCTION Then
                                theVR = theSoil.SoilSettings_SD_WB.CalculateVrfromEffStress(effStress)
                            ElseIf theSoil.SoilModelType = Materials.SVSolid.MODEL_THEORY.POWER_FUNCTION Then
                                theVR = theSoil.SoilSettings_SD_Power_Function.CalculateVrfromEffStress(effStress)
                            End If
                        End If
                    End If
                ElseIf ic.ICScope = SYMENIAInitialConditions.IC_SCOPE.PER_REGION Then
                    ' Each region's layer condition is fetched for the condition's own process,
                    ' with layer number 1 and the model's solver, transient and consolidation
                    ' flags.
                    Dim aRegion As OneRegion
                    Dim nNumber As Integer = 1
                    Dim igrid As SYMENIAInitialConditions.IC_VARIABLE_TYPE = ic.ICProcess

                    For j As Integer = 0 To theFEM.RegionInfoList.Count - 1
                        aRegion = CType(theFEM.RegionInfoList(j), OneRegion)
                        If aRegion.RegionSoilIndex = theSoil.SoilIndex Then
                            Dim aIc As SYMENIAInitialConditions.INITIAL_CONDITIONS = aRegion.LayerInitialCondition(igrid, nNumber,
                                        theObjModel.SelectedSolver, theObjModel.svFEModelDataSource.TransientProblem,
                                        theFEM.HasGeneralConsolidation, theFEM.HasSaturatedLargeStrainConsolidation)
                            If aIc.ICVariable = SYMENIAInitialConditions.IC_VARIABLE.VR Then
                                If aIc.ICType = SYMENIAInitialConditions.INITIAL_CONDITION_TYPES.CONSTANT Then
                                    theVR = aIc.ICConstant
                                End If
                            ElseIf aIc.ICVariable = SYMENIAInitialConditions.IC_VARIABLE.EFFECTIVESTRESS Then
                                If aIc.ICType = SYMENIAInitialConditions.INITIAL_CONDITION_TYPES.CONSTANT Then
                                    effStress = aIc.sigmaY
                                    If theSoil.SoilModelType = Materials.SVSolid.MODEL_THEORY.WEIBULLFUNCTION Then
                                        theVR = theSoil.SoilSettings_SD_WB.CalculateVrfromEffStress(effStress)
                                    ElseIf theSoil.SoilModelType = Materials.SVSolid.MODEL_THEORY.POWER_FUNCTION Then
                                        theVR = theSoil.SoilSettings_SD_Power_Function.CalculateVrfromEffStress(effStress)
                                    End If
                                End If
                            End If
                        End If
                    Next
                End If
            Next

            ' The result is rounded to three decimals. For example, 0.65432 becomes 0.654.
            theVR = Math.Round(theVR, 3)
            getInitialVoidRatio = theVR
        End Function


        'update the initial stresses
        Private Shared Sub updateSVSolidInitialValues(ByVal theObjModel As Model.LanroRenModel,
                                           ByVal dewateredSoils As List(Of Materials.OneSoil))
            ' Rewrites SVSolid stress initial conditions so they match the void ratios of the
            ' given dewatered soils. Entries of dewateredSoils that are Nothing are skipped.
            Dim nNumber As Integer = 1
            Dim igrid As SYMENIAInitialConditions.IC_VARIABLE_TYPE = SYMENIAInitialConditions.IC_VARIABLE_TYPE.SVSolid_Stress
            Dim aSoil As Materials.OneSoil = Nothing

            Dim theFEM As SVSFEModels.SYMENIAFrontEndModelSource = theObjModel.svFEModelDataSource

            'determine the initial stress scope
            Dim initStressScope As SYMENIAInitialConditions.IC_SCOPE
            ' The scope is taken from the first active SVSolid stress condition found. It decides
            ' whether the per-region or the model-wide path runs below.
            Dim ic As SYMENIAInitialConditions.INITIAL_CONDITIONS = Nothing
            For i As Integer = 0 To theObjModel.svFEModelDataSource.InitialConditionSettings.InitialConditionList.Count - 1
                ic = theObjModel.svFEModelDataSource.InitialConditionSettings.InitialConditionList(i)
                If ic.Active = False Then
                    Continue For
                End If
                If ic.ICProcess <> SYMENIAInitialConditions.IC_VARIABLE_TYPE.SVSolid_Stress Then
                    Continue For
                End If
                initStressScope = ic.ICScope
                Exit For
            Next
            Dim aRegion As OneRegion
            If ic IsNot Nothing Then
                ' Per-region path: each region's layer-1 stress condition is fetched. Only
                ' constant conditions are edited, and only when the region's soil index matches a
                ' dewatered soil.
                If initStressScope = SYMENIAInitialConditions.IC_SCOPE.PER_REGION Then
                    'update the initial effective stress per region
                    For i As Integer = 0 To theFEM.RegionInfoList.Count - 1
                        aRegion = CType(theFEM.RegionInfoList(i), OneRegion)
                        Dim aIc As SYMENIAInitialConditions.INITIAL_CONDITIONS = aRegion.LayerInitialCondition(igrid, nNumber,
                                    theObjModel.SelectedSolver, theObjModel.svFEModelDataSource.TransientProblem,
                                    theFEM.HasGeneralConsolidation, theFEM.HasSaturatedLargeStrainConsolidation)
                        If aIc.ICType <> SYMENIAInitialConditions.INITIAL_CONDITION_TYPES.CONSTANT Then
                            Continue For
                        End If
                        ' For a void-ratio condition, the constant is replaced by that soil's
                        ' general void ratio.
                        If aIc.ICVariable = SYMENIAInitialConditions.IC_VARIABLE.VR Then
                            For j As Integer = 0 To dewateredSoils.Count - 1
                                If dewateredSoils(j) Is Nothing Then
                                    Continue For
                                End If
                                aSoil = dewateredSoils(j)
                                If aRegion.RegionSoilIndex = aSoil.SoilIndex Then
                                    'change the void ratio
                                    aIc.ICConstant = CSng(aSoil.SoilSettings_General.VoidRatio)
                                End If
                            Next
                        ElseIf aIc.ICVariable = SYMENIAInitialConditions.IC_VARIABLE.EFFECTIVESTRESS Then
                            ' For an effective-stress condition, sigmaY is recomputed from the
                            ' soil's void ratio. A soil model that is neither Weibull nor power
                            ' function leaves modifiedEffStressY at 0.
                            For j As Integer = 0 To dewateredSoils.Count - 1
                                If dewateredSoils(j) Is Nothing Then
                                    Continue For
                                End If
                                aSoil = dewateredSoils(j)
                                If aRegion.RegionSoilIndex = aSoil.SoilIndex Then
                                    'updated void ratio
                                    Dim modifiedVR As Double = aSoil.SoilSettings_General.VoidRatio
                                    'ok, change the effective stress value
                                    'get the current effective stress from the scaled void ratio
                                    Dim modifiedEffStressY As Double
                                    If aSoil.SoilModelType = Materials.SVSolid.MODEL_THEORY.WEIBULLFUNCTION Then
                                        modifiedEffStressY = aSoil.SoilSettings_SD_WB.CalculateEffStressFromVr(modifiedVR)
                                    ElseIf aSoil.SoilModelType = Materials.SVSolid.MODEL_THEORY.POWER_FUNCTION Then
                                        modifiedEffStressY = aSoil.SoilSettings_SD_Power_Function.CalculateEffStressFromVr(modifiedVR)
                                    End If
                                    ' The other stresses are kept in the same proportion to
                                    ' sigmaY. For example, sigmaX=50 and sigmaY=100 give Kx=0.5,
                                    ' so a new sigmaY of 80 yields sigmaX=40. A sigmaY of zero
                                    ' turns these Single ratios into infinity or NaN.
                                    Dim origKx As Single = aIc.sigmaX / aIc.sigmaY
                                    Dim origKz As Single = aIc.sigmaZ / aIc.sigmaY
                                    Dim origKxy As Single = aIc.sigmaXY / aIc.sigmaY
                                    aIc.sigmaY = CSng(modifiedEffStressY)
                                    aIc.sigmaX = CSng(origKx * aIc.sigmaY)
                                    aIc.sigmaZ = CSng(origKz * aIc.sigmaY)
                                    aIc.sigmaXY = CSng(origKxy * aIc.sigmaY)
                                End If
                            Next
                        End If
                    Next
                    ' Once the per-region path has run, the method ends and the model-wide path is
                    ' not reached.
                    Exit Sub
                End If
                ' Model-wide path: one dewatered soil with initial dewatering switched on drives
                ' every active constant SVSolid stress condition.
                If initStressScope = SYMENIAInitialConditions.IC_SCOPE.PER_MODEL Then
                    'update the initial effective stress globally
                    Dim aIc As SYMENIAInitialConditions.INITIAL_CONDITIONS = Nothing
                    Dim theIC As SYMENIAInitialConditions = theObjModel.svFEModelDataSource.InitialConditionSettings
                    'check if initial dewatering is included
                    Dim blnInitialDewaterIncluded As Boolean = False
                    Dim aSoil1 As Materials.OneSoil = Nothing
                    ' The loop stops at the first non-null soil whose Weibull or power-function
                    ' settings include initial dewatering. aSoil1 then holds that soil for use
                    ' below.
                    For i As Integer = 0 To dewateredSoils.Count - 1
                        aSoil1 = dewateredSoils(i)
                        If aSoil1 Is Nothing Then
                            Continue For
                        End If
                        If aSoil1.SoilModelType = Materials.SVSolid.MODEL_THEORY.WEIBULLFUNCTION Then
                            If aSoil1.SoilSettings_SD_WB.blnIncludeInitialDewatering Then
                                blnInitialDewaterIncluded = True
                                Exit For
                            End If
                        ElseIf aSoil1.SoilModelType = Materials.SVSolid.MODEL_THEORY.POWER_FUNCTION Then
                            If aSoil1.SoilSettings_SD_Power_Function.blnIncludeInitialDewatering Then
                                blnInitialDewaterIncluded = True
                                Exit For
                            End If

                        End If
                    Next


                    ' Void-ratio conditions take the soil's general void ratio. Effective-stress
                    ' conditions get sigmaY from that ratio, with sigmaX, sigmaZ and sigmaXY
                    ' scaled as in the per-region path. Nothing changes unless initial dewatering
                    ' was found.
                    For i As Integer = 0 To theIC.InitialConditionList.Count - 1
                        aIc = theIC.InitialConditionList(i)
                        If aIc.Active = False Then
                            Continue For
                        End If
                        If aIc.ICProcess <> SYMENIAInitialConditions.IC_VARIABLE_TYPE.SVSolid_Stress Then
                            Continue For
                        End If
                        If aIc.ICVariable = SYMENIAInitialConditions.IC_VARIABLE.VR Then
                            If aIc.ICType <> SYMENIAInitialConditions.INITIAL_CONDITION_TYPES.CONSTANT Then
                                Continue For
                            End If
                            If blnInitialDewaterIncluded AndAlso IsNothing(aSoil1) = False Then
                                aIc.ICConstant = CSng(aSoil1.SoilSettings_General.VoidRatio)
                            End If
                        ElseIf aIc.ICVariable = SYMENIAInitialConditions.IC_VARIABLE.EFFECTIVESTRESS Then
                            If aIc.ICType <> SYMENIAInitialConditions.INITIAL_CONDITION_TYPES.CONSTANT Then
                                Continue For
                            End If
                            If blnInitialDewaterIncluded AndAlso IsNothing(aSoil1) = False Then
                                Dim modifiedVR As Double = aSoil1.SoilSettings_General.VoidRatio
                                Dim modifiedEffStressY As Double
                                If aSoil1.SoilModelType = Materials.SVSolid.MODEL_THEORY.WEIBULLFUNCTION Then
                                    modifiedEffStressY = aSoil1.SoilSettings_SD_WB.CalculateEffStressFromVr(modifiedVR)
                                ElseIf aSoil1.SoilModelType = Materials.SVSolid.MODEL_THEORY.POWER_FUNCTION Then
                                    modifiedEffStressY = aSoil1.SoilSettings_SD_Power_Function.CalculateEffStressFromVr(modifiedVR)
                                End If
                                ' The ratios are taken before sigmaY is overwritten. Reversing
                                ' that order would scale the stresses by the new value instead of
                                ' the original one.
                                Dim origKx As Single = aIc.sigmaX / aIc.sigmaY
                                Dim origKz As Single = aIc.sigmaZ / aIc.sigmaY
                                Dim origKxy As Single = aIc.sigmaXY / aIc.sigmaY
                                aIc.sigmaY = CSng(modifiedEffStressY)
                                aIc.sigmaX = CSng(origKx * aIc.sigmaY)
                                aIc.sigmaZ = CSng(origKz * aIc.sigmaY)
                                aIc.sigmaXY = CSng(origKxy * aIc.sigmaY)
                            End If
                        End If
                    Next
                End If
            End If
        End Sub


        'get Min and max elevations for one region
        'note: regionMinY and regionMaxY has to be passed byRef
        Private Shared Sub getRegionMinMax(ByVal svDataSource As SVSFEModels.SYMENIAFrontEndModelSource,
                                           ByVal regionID As Integer, ByRef regionMinY As Double,
                                           ByRef regionMaxY As Double)
            ' Finds the lowest and highest vertex Y over all polygons of the region with the given
            ' ID. The results come back through the ByRef parameters.
            Dim aRegion As OneRegion, defShape As OneRegionPolygon
            ' The sentinels are replaced by the first vertex seen. If no region matches, the
            ' caller gets minY = Double.MaxValue and maxY = Double.MinValue (the most negative
            ' double), so min is greater than max.
            Dim dMinY As Double = Double.MaxValue, dMaxY As Double = Double.MinValue
            For i As Integer = 0 To svDataSource.RegionInfoList.Count - 1
                aRegion = CType(svDataSource.RegionInfoList(i), OneRegion)
                ' Only the first region whose ID matches is scanned. For example, vertex Y values
                ' of 2, 5 and 9 give regionMinY=2 and regionMaxY=9.
                If aRegion.RegionID <> regionID Then
                    Continue For
                End If
                For j As Integer = 0 To aRegion.PolygonList.Count - 1
                    defShape = CType(aRegion.PolygonList(j), OneRegionPolygon)
                    For k As Integer = 0 To defShape.pVertex.Length - 1
                        If defShape.pVertex(k).Y < dMinY Then
                            dMinY = defShape.pVertex(k).Y
                        End If
                        If defShape.pVertex(k).Y > dMaxY Then
                            dMaxY = defShape.pVertex(k).Y
                        End If
                    Next
                Next
                ' The search stops after the first matching region, so any later region with the
                ' same ID is ignored.
                Exit For
            Next
            regionMinY = dMinY
            regionMaxY = dMaxY
        End Sub

    End Class
End Namespace
