' Brings a front-end model's boundary conditions into a consistent state before use. When the
' model still holds only per-point legacy BC collections, it does several things in turn. It fills
' in default and per-surface entries, resolves Continue chains along region polygons, and turns Y
' distributed loads into solid-model loads. It then sets pond reference surfaces, drops point BCs
' whose keys no longer belong to any geometry, converts the legacy data into the modern BC lists
' and empties the legacy ones. Then, for every model, it adds missing BC references and rebuilds
' the SVFLUX stage time and factor lists from the model's stage settings. The steps share the key
' dictionary Dict and the region, surface and feature lists of this partial class, so their order
' matters.
Option Strict Off
Imports SYMENIA.SVSFEModels.EvneRa.Common

Namespace SVSFEModels
    Partial Public Class SYMENIAFrontEndModelSource
        Inherits SYMENIADataSource

        ''' <summary>
        ''' Validates boundary conditions by changing the BC collections in place; nothing is
        ''' returned. The legacy branch comes before AddMissingBCReferences and the stage list
        ''' rebuild, which read the modern lists that ConvertBCData_LegacyToModern may have just
        ''' filled.
        ''' </summary>
        Private Sub SYMENIAValidate_BoundaryConditions()
            ' Mesh settings are validated first and on their own; a missing GlobalModelSettings or
            ' FlexPDEMeshSettings simply skips this step.
            If Not Me.GlobalModelSettings Is Nothing Then
                If Not Me.GlobalModelSettings.FlexPDEMeshSettings Is Nothing Then
                    Me.GlobalModelSettings.FlexPDEMeshSettings.Validate()
                End If
            End If

            ' The null-conditional counts make this a nullable Boolean: a missing legacy
            ' collection yields Nothing instead of an exception, and the If below treats Nothing
            ' as not True. So a model whose legacy collections are all Nothing or empty skips the
            ' conversion.
            Dim blnExistsLegacyBC As Boolean? = Me.SVFlux_PointBCs?.Count > 0 OrElse Me.ChemFlux_PointBCs?.Count > 0 OrElse
                                                Me.SVGasDiffusion_PointBCs?.Count > 0 OrElse
                                                Me.SVHeat_PointBCs?.Count > 0 OrElse
                                                Me.SVAirFlow_PointBCs?.Count > 0 OrElse
                                                Me.SVSolid_PointBCs?.Count > 0 OrElse
                                                Me.SVSeismic_PointBCs?.Count > 0
            ' Unlike the legacy check, these counts have no null guard, so every modern BC list is
            ' expected to exist, possibly empty, when this method runs.
            Dim blnExistsBC As Boolean = Me.SVFLUX_BCs.Count > 0 OrElse Me.SVCHEM_BCs.Count > 0 OrElse
                                         Me.SVGasDiffusion_BCs.Count > 0 OrElse
                                         Me.SVHEAT_BCs.Count > 0 OrElse
                                         Me.SVAIR_BCs.Count > 0 OrElse
                                         Me.SVSOLID_BCs.Count > 0 OrElse
                                         Me.SVSEISMIC_BCs.Count > 0
            ' Conversion happens only for a model that still has legacy point BCs and no modern
            ' BCs at all. Because the legacy collections are cleared at the end of this branch, a
            ' second call finds nothing to convert.
            If blnExistsLegacyBC AndAlso Not blnExistsBC Then
                ' Each legacy point BC collection validates itself before the geometry-driven
                ' passes below read and modify its entries.
                Me.SVFlux_PointBCs.Validate()
                Me.ChemFlux_PointBCs.Validate()
                Me.SVGasDiffusion_PointBCs.Validate()
                Me.SVHeat_PointBCs.Validate()
                Me.SVAirFlow_PointBCs.Validate()
                Me.SVSolid_PointBCs.Validate()
                Me.SVSeismic_PointBCs.Validate()

                ' Walks every region's circle centres and polygons, then every internal boundary
                ' line polyline, and has Legacy_AddMissingDefaultBCs add whatever default BCs are
                ' missing at surfaceIndex. Circles without a centre point are skipped; polygons
                ' and polylines are passed whole.
                Dim Legacy_AddSurfaceBC As Action(Of Integer) = Sub(surfaceIndex As Integer)
                    'Add initial Boundary Conditions at each point
                    For i As Integer = 0 To Me.RegionInfoList.Count - 1
                        Dim RegionX As OneRegion = Me.RegionInfoList.Item(i)
                        For p As Integer = 0 To RegionX.CircleList.Count - 1
                            Dim oneCircle As OneRegionCircle = RegionX.CircleList(p)
                            If Not oneCircle.point0 Is Nothing Then
                                Me.Legacy_AddMissingDefaultBCs(oneCircle.point0, 0, surfaceIndex)
                            End If
                        Next
                        For p As Integer = 0 To RegionX.PolygonList.Count - 1
                            Dim onePolygon As OneRegionPolygon = RegionX.PolygonList(p)
                            Me.Legacy_AddMissingDefaultBCs(onePolygon, surfaceIndex)
                        Next
                    Next
                    ' Internal boundary lines are not part of any region, so their polylines need
                    ' their own pass to receive defaults.
                    Dim boundaryFeatureList As ArrayList = Me.GetSpecificFeatureList(GeneralDEF.FEATURE_TYPE.InternalBoundaryLine)
                    For p As Integer = 0 To boundaryFeatureList.Count - 1
                        ' Every item of the feature list must be a OneFeature; DirectCast throws
                        ' on anything else.
                        Dim oneFeature As OneFeature = DirectCast(boundaryFeatureList.Item(p), OneFeature)
                        Me.Legacy_AddMissingDefaultBCs(oneFeature.Polyline, surfaceIndex)
                    Next
                End Sub

                ' In 3D each surface keeps one BC per region, indexed by region position. For
                ' SVFLUX, CHEMFLUX, SVHEAT and SVAIRFLOW, and separately for the solid model, a
                ' surface list shorter than the region count is padded with Free entries. Example:
                ' 3 regions and a list of 1 give new Free BCs at indices 1 and 2; a list of 3 or
                ' more, or Nothing, is left as is.
                Dim Legacy_AddSurfaceBCData As Action = Sub()
                    'Add initial Boundary Conditions at each surface
                    For j As Integer = 0 To Me.SurfaceInfoList.Count - 1
                        Dim surfaceX As OneSurface = Me.SurfaceInfoList(j)

                        ' Gas diffusion and seismic are not in this set, so their surface lists
                        ' get no padding here.
                        Dim softwares() As GlobalSettings.SYMENIA_SOFTWARE = {GlobalSettings.SYMENIA_SOFTWARE.SVFLUX, GlobalSettings.SYMENIA_SOFTWARE.CHEMFLUX, GlobalSettings.SYMENIA_SOFTWARE.SVHEAT, GlobalSettings.SYMENIA_SOFTWARE.SVAIRFLOW}
                        For n As Integer = 0 To softwares.Length - 1
                            Dim software As GlobalSettings.SYMENIA_SOFTWARE = softwares(n)
                            Dim listBCs As List(Of GeneralDEF.BC_FLUX_HEAT_CHEM) = Me.Legacy_FindAllSurfaceBCs(software, surfaceX.SurfaceID, True)
                            If Not listBCs Is Nothing AndAlso listBCs.Count < Me.RegionInfoList.Count Then
                                For k As Integer = listBCs.Count To Me.RegionInfoList.Count - 1
                                    Dim onebc As New GeneralDEF.BC_FLUX_HEAT_CHEM()
                                    onebc.BCType = SVSBCSettings.USER_BC_TYPE.Free
                                    Me.Legacy_SetSurfaceBC(software, surfaceX.SurfaceID, k, onebc)
                                Next
                            End If
                        Next

                        Dim listBCs_solid As List(Of GeneralDEF.BC_SOLID) = Me.Legacy_FindAllSolidSurfaceBCs(surfaceX.SurfaceID, True)
                        If Not listBCs_solid Is Nothing AndAlso listBCs_solid.Count < Me.RegionInfoList.Count Then
                            For k As Integer = listBCs_solid.Count To Me.RegionInfoList.Count - 1
                                ' Padding for the solid model sets all three directional types to
                                ' Free.
                                Dim onebc As New GeneralDEF.BC_SOLID()
                                onebc.BC_X_S = SVSBCSettings.USER_BC_TYPE.Free
                                onebc.BC_Y_S = SVSBCSettings.USER_BC_TYPE.Free
                                onebc.BC_Z_S = SVSBCSettings.USER_BC_TYPE.Free

                                Me.Legacy_SetSolidSurfaceBC(surfaceX.SurfaceID, k, onebc)
                            Next
                        End If
                    Next
                End Sub

                ' Collects the key of every point still referenced by region polygons and circles,
                ' temporary features, internal boundary lines and rivers; the values are unused.
                ' Point BCs whose key is absent are deleted before conversion, so any new point
                ' source must also add its key here or its BCs will be dropped.
                Dim Dict As New Dictionary(Of Integer, Object)

                ' Non-3D models get defaults with surface index -1. 3D models get them for the
                ' last surface index, and the per-surface padding runs after those defaults have
                ' been added.
                If Not Me.SystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then
                    Legacy_AddSurfaceBC.Invoke(-1)
                Else
                    Legacy_AddSurfaceBC.Invoke(Me.SurfaceInfoList.Count - 1)
                    Legacy_AddSurfaceBCData.Invoke()
                End If

                ' Shared cursor for the point being processed across the region, feature and river
                ' passes.
                Dim onePoint As OneRegionPoint = Nothing
                'Validate region polygon Boundary Conditions
                For i As Integer = 0 To Me.RegionInfoList.Count - 1
                    Dim RegionX As OneRegion = Me.RegionInfoList.Item(i)
                    For jj As Integer = 0 To RegionX.PolygonList.Count - 1
                        Dim polygonX As OneRegionPolygon = RegionX.PolygonList.Item(jj)
                        ' Only the first vertex goes through the single-point validation; the
                        ' other vertices are handled by the passes that follow. The length check
                        ' keeps an empty vertex array from throwing here.
                        If polygonX.pVertex.Length > 0 Then
                            Me.SYMENIAValidate_OnePointBoundaryCondition(polygonX.pVertex(0))
                        End If

                        ' Vertex loops run to nVertex, so only the first nVertex entries of
                        ' pVertex are treated as the polygon.
                        For kk As Integer = 0 To polygonX.nVertex - 1
                            onePoint = polygonX.pVertex(kk)
                            ' A vertex shared by neighbouring polygons is recorded once;
                            ' Dictionary.Add would throw on a repeated key.
                            If Not Dict.ContainsKey(onePoint.Key) Then
                                Dict.Add(onePoint.Key, Nothing)
                            End If
                        Next
                        'Set surface pond reference surface number as 1
                        If Me.SystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION AndAlso Me.HasSVFlux() Then
                            ' Only in 3D with SVFLUX: a GroundSurfacePond or
                            ' GroundSurfacePond_Constant BC whose reference surface is still -1
                            ' takes its own surface as reference, stored 1-based. Example: the BC
                            ' at surface index 0 gets SurfacePond_RefSurface = 1, and index 2 gets
                            ' 3. Values other than -1 are kept.
                            For kk As Integer = 0 To polygonX.nVertex - 1
                                onePoint = polygonX.pVertex(kk)
                                For k As Integer = 0 To Me.SurfaceInfoList.Count - 1
                                    ' ItemByKey's result is used without a null check, so every
                                    ' polygon vertex needs an SVFLUX legacy entry at this point.
                                    ' The Count check skips surface indices beyond the point's own
                                    ' list.
                                    Dim listBCs As List(Of GeneralDEF.BC_FLUX_HEAT_CHEM) = Me.BCs_Legacy(GlobalSettings.SYMENIA_SOFTWARE.SVFLUX).ItemByKey(onePoint.Key).BoundaryConditions
                                    If listBCs.Count > k Then
                                        Dim fluxBC As GeneralDEF.BC_FLUX_HEAT_CHEM = listBCs(k)
                                        If fluxBC(GlobalSettings.SYMENIA_SOFTWARE.SVFLUX) = SVSBCSettings.USER_BC_TYPE.GroundSurfacePond OrElse fluxBC(GlobalSettings.SYMENIA_SOFTWARE.SVFLUX) = SVSBCSettings.USER_BC_TYPE.GroundSurfacePond_Constant Then
                                            If fluxBC.SurfacePond_RefSurface = -1 Then
                                                fluxBC.SurfacePond_RefSurface = k + 1
                                            End If
                                        End If
                                    End If
                                Next
                            Next
                        End If

                        ' At least one layer is processed, so 1D and 2D models with no surface
                        ' list still handle index 0. In 3D there is one pass per surface.
                        Dim nSurface As Integer = 1
                        If Not Me.SurfaceInfoList Is Nothing AndAlso Me.SurfaceInfoList.Count > 0 Then
                            nSurface = Me.SurfaceInfoList.Count
                        End If

                        ' For each surface index k the polygon is walked in vertex order.
                        ' BC_X_S/BC_Y_S and their constants hold the last explicit solid BC seen.
                        ' A vertex whose X or Y BC is Continue inherits that carried value; any
                        ' other vertex becomes the new carried value. The carry restarts at Free
                        ' with an empty constant for every k. Example: vertices A Fixed with
                        ' constant c, B Continue, C Free and D Continue give B Fixed with c and D
                        ' Free.
                        For k As Integer = 0 To nSurface - 1
                            'Add BC data for solid model
                            Dim BC_X_S = SVSBCSettings.USER_BC_TYPE.Free
                            Dim BCConst_X_S As String = ""
                            Dim BC_Y_S = SVSBCSettings.USER_BC_TYPE.Free
                            Dim BCConst_Y_S As String = ""

                            For m As Integer = 0 To polygonX.nVertex - 1
                                ' Null vertex slots are skipped and neither break nor reset the
                                ' Continue carry.
                                If Not polygonX.pVertex(m) Is Nothing Then
                                    onePoint = polygonX.pVertex(m)

                                    'Add boundary condition for solid model
                                    If Me.HasSVSolid() Then
                                        Dim listBCs As List(Of GeneralDEF.BC_SOLID) = Me.SVSolid_PointBCs.ItemByKey(onePoint.Key).SolidBoundaryConditions
                                        If listBCs.Count > k Then

                                            Dim solidBC As GeneralDEF.BC_SOLID = listBCs.Item(k)
                                            If solidBC(False, 0, False) = SVSBCSettings.USER_BC_TYPE.Continue Then
                                                solidBC(False, 0, False) = BC_X_S
                                                solidBC.BCConstant(Me.SystemType, False, 0, False) = BCConst_X_S
                                            Else
                                                BC_X_S = solidBC(False, 0, False)
                                                BCConst_X_S = solidBC.BCConstant(Me.SystemType, False, 0, False)
                                            End If

                                            If solidBC(False, 1, False) = SVSBCSettings.USER_BC_TYPE.Continue Then
                                                solidBC(False, 1, False) = BC_Y_S
                                                solidBC.BCConstant(Me.SystemType, False, 1, False) = BCConst_Y_S
                                            Else
                                                BC_Y_S = solidBC(False, 1, False)
                                                BCConst_Y_S = solidBC.BCConstant(Me.SystemType, False, 1, False)
                                            End If
                                            ' For non-3D models the third component (index 2) is
                                            ' normalised whenever it needs an expression or is
                                            ' Fixed: the first vertex becomes Free and every later
                                            ' vertex Continue.
                                            If Me.SystemType <> GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then
                                                If solidBC.ExpressionRequired(Me.SystemType, True, 2, False) OrElse solidBC(True, 2, False) = SVSBCSettings.USER_BC_TYPE.Fixed Then
                                                    If m = 0 Then
                                                        solidBC(True, 2, False) = SVSBCSettings.USER_BC_TYPE.Free
                                                    Else
                                                        solidBC(True, 2, False) = SVSBCSettings.USER_BC_TYPE.Continue
                                                    End If
                                                End If
                                            End If

                                            ' A Y distributed load on a point becomes a
                                            ' DistributedLoad entry in the solid model settings.
                                            ' It runs from this vertex to the next (the first
                                            ' after the last), with the
                                            ' absolute constant at both ends, so the load is
                                            ' uniform and vertical. The point's own BC at (True,
                                            ' 1) is then set to Free, so the load is not also
                                            ' applied through the point BC.
                                            If solidBC.BC_Y_S = SVSBCSettings.USER_BC_TYPE.DistributedLoad Then
                                                Dim boundaryLoad As SYMENIA.SVSFEModels.EvneRa.Common.Slope_DEF.DistributedLoad = New SYMENIA.SVSFEModels.EvneRa.Common.Slope_DEF.DistributedLoad()
                                                boundaryLoad.ActingPoint_S = New SVCommon.Geometry.SIMPLE_2D_POINT_D(polygonX.pVertex(m).X, polygonX.pVertex(m).Y)
                                                boundaryLoad.ActingPoint_E = New SVCommon.Geometry.SIMPLE_2D_POINT_D(polygonX.pVertex((m + 1) Mod polygonX.nVertex).X, polygonX.pVertex((m + 1) Mod polygonX.nVertex).Y)
                                                boundaryLoad.MagnitudeOfSP = Math.Abs(solidBC.BCConstant_Y_S)
                                                boundaryLoad.MagnitudeOfEP = Math.Abs(solidBC.BCConstant_Y_S)
                                                boundaryLoad.RegionID = RegionX.RegionID
                                                boundaryLoad.blnSet = True
                                                boundaryLoad.loadID = Me.GetUniqueIndexID()
                                                boundaryLoad.blnConstantChecked = True
                                                boundaryLoad.Orientation = EvneRa.Common.Constant.LOAD_ORIENTATION.Vertical
                                                boundaryLoad.Show = True
                                                ' The list is used without a null check, so a vertex
                                                ' with a Y DistributedLoad needs
                                                ' GlobalModelSettings.SolidModelSettings to be set.
                                                Me.GlobalModelSettings.SolidModelSettings.DistributedLoadList.Add(boundaryLoad)

                                                solidBC(True, 1, False) = SVSBCSettings.USER_BC_TYPE.Free
                                            End If
                                        End If
                                    End If

                                    ' In 1D horizontal and 2D models, each vertex in the second
                                    ' half of the polygon (m >= nVertex \ 2) replaces its BC at
                                    ' surface index k with a clone of the BC at the mirrored
                                    ' vertex nVertex - 1 - m. This is done for each flux-type
                                    ' software and then for the solid model. Example: with 6
                                    ' vertices, vertices 3, 4 and 5 copy from 2, 1 and 0; with 5
                                    ' vertices, vertex 2 copies itself.
                                    If (Me.SystemType = GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_H OrElse Me.SystemType = GeneralDEF.SYSTEM_TYPE.TWO_DIMMENSION) Then
                                        Dim softwares() As GlobalSettings.SYMENIA_SOFTWARE = {GlobalSettings.SYMENIA_SOFTWARE.SVFLUX, GlobalSettings.SYMENIA_SOFTWARE.CHEMFLUX, GlobalSettings.SYMENIA_SOFTWARE.SVHEAT, GlobalSettings.SYMENIA_SOFTWARE.SVAIRFLOW}
                                        For n As Integer = 0 To softwares.Length - 1
                                            Dim software As GlobalSettings.SYMENIA_SOFTWARE = softwares(n)
                                            ' A software without a legacy collection is skipped.
                                            ' Where the collection exists, both the current and
                                            ' the mirrored vertex need an entry, since ItemByKey
                                            ' results are used directly.
                                            If Not Me.BCs_Legacy(software) Is Nothing Then
                                                Dim listBCs As List(Of GeneralDEF.BC_FLUX_HEAT_CHEM) = Me.BCs_Legacy(software).ItemByKey(onePoint.Key).BoundaryConditions
                                                If listBCs.Count > k AndAlso m >= polygonX.nVertex \ 2 Then
                                                    Dim listBCs1 As List(Of GeneralDEF.BC_FLUX_HEAT_CHEM) = Me.BCs_Legacy(software).ItemByKey(polygonX.pVertex(polygonX.nVertex - 1 - m).Key).BoundaryConditions
                                                    If listBCs1.Count > k Then
                                                        Dim onebc1 As GeneralDEF.BC_FLUX_HEAT_CHEM = listBCs1(k).Clone()
                                                        listBCs(k) = onebc1
                                                    End If
                                                End If
                                            End If
                                        Next

                                        ' The mirrored index is never greater than m, so solid
                                        ' mirroring copies BCs whose Continue and distributed-load
                                        ' handling for surface k has already run.
                                        If Me.HasSVSolid() Then
                                            Dim listBCs As List(Of GeneralDEF.BC_SOLID) = Me.SVSolid_PointBCs.ItemByKey(onePoint.Key).SolidBoundaryConditions
                                            If listBCs.Count > k AndAlso m >= polygonX.nVertex \ 2 Then
                                                Dim listBCs1 As List(Of GeneralDEF.BC_SOLID) = Me.SVSolid_PointBCs.ItemByKey(polygonX.pVertex(polygonX.nVertex - 1 - m).Key).SolidBoundaryConditions
                                                If listBCs1.Count > k Then
                                                    Dim onebc1 As GeneralDEF.BC_SOLID = listBCs1(k).Clone()
                                                    listBCs(k) = onebc1
                                                End If
                                            End If
                                        End If
                                    End If

                                    onePoint = Nothing
                                End If
                            Next
                        Next

                    Next
                    ' Circle regions have only a centre point. It is validated and its key
                    ' recorded, and in 3D with SVFLUX its pond BCs get the same 1-based
                    ' reference-surface default as polygon vertices.
                    For jj As Integer = 0 To RegionX.CircleList.Count - 1
                        Dim oneCircle As OneRegionCircle = RegionX.CircleList.Item(jj)
                        Me.SYMENIAValidate_OnePointBoundaryCondition(oneCircle.point0)
                        If Not Dict.ContainsKey(oneCircle.point0.Key) Then
                            Dict.Add(oneCircle.point0.Key, Nothing)
                        End If
                        If Me.SystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION AndAlso Me.HasSVFlux() Then
                            onePoint = oneCircle.point0
                            For kk As Integer = 0 To Me.SurfaceInfoList.Count - 1
                                Dim listBCs As List(Of GeneralDEF.BC_FLUX_HEAT_CHEM) = Me.BCs_Legacy(GlobalSettings.SYMENIA_SOFTWARE.SVFLUX).ItemByKey(onePoint.Key).BoundaryConditions
                                If listBCs.Count > kk Then
                                    Dim fluxBC As GeneralDEF.BC_FLUX_HEAT_CHEM = listBCs(kk)
                                    If fluxBC(GlobalSettings.SYMENIA_SOFTWARE.SVFLUX) = SVSBCSettings.USER_BC_TYPE.GroundSurfacePond OrElse fluxBC(GlobalSettings.SYMENIA_SOFTWARE.SVFLUX) = SVSBCSettings.USER_BC_TYPE.GroundSurfacePond_Constant Then
                                        If fluxBC.SurfacePond_RefSurface = -1 Then
                                            fluxBC.SurfacePond_RefSurface = kk + 1
                                        End If
                                    End If
                                End If
                            Next
                        End If
                    Next
                    'end validate region polygon Boundary Conditions

                    If Not Me.SystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then
                        ' Outside 3D the per-surface BC collections are emptied. This sits inside
                        ' the region loop and runs once per region; clearing an emptied collection
                        ' again changes nothing.
                        Me.SVFlux_SurfaceBCs.Clear()
                        Me.ChemFlux_SurfaceBCs.Clear()
                        Me.SVGasDiffusion_SurfaceBCs.Clear()
                        Me.SVHeat_SurfaceBCs.Clear()
                        Me.SVAirFlow_SurfaceBCs.Clear()
                        Me.SVSolid_SurfaceBCs.Clear()
                        Me.SVSeismic_SurfaceBCs.Clear()
                    End If

                    'Validate surface Boundary Conditions
                    If Me.SystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then
                        'set surface bc to None if they are no_bc

                        Me.SVFlux_SurfaceBCs.Validate()
                        Me.ChemFlux_SurfaceBCs.Validate()
                        Me.SVGasDiffusion_SurfaceBCs.Validate()
                        Me.SVHeat_SurfaceBCs.Validate()
                        Me.SVAirFlow_SurfaceBCs.Validate()
                        Me.SVSolid_SurfaceBCs.Validate()
                        Me.SVSeismic_SurfaceBCs.Validate()

                        ' For each surface, the region index i from the enclosing loop picks the
                        ' current region's solid and SVFLUX surface BC. So the whole surface pass
                        ' repeats for every region, touching one region's entries each time.
                        Dim nSurface As Integer = 0
                        If Not Me.SurfaceInfoList Is Nothing AndAlso Me.SurfaceInfoList.Count > 0 Then
                            nSurface = Me.SurfaceInfoList.Count
                        End If
                        For j As Integer = 0 To nSurface - 1
                            Dim surfaceX As OneSurface = Me.SurfaceInfoList(j)
                            If Me.HasSVSolid() Then
                                Dim solidSurfaceBC As GeneralDEF.BC_SOLID = Me.Legacy_GetSolidSurfaceBC(surfaceX.SurfaceID, i)
                                If Not solidSurfaceBC Is Nothing Then
                                    ' Except under the GP solver, each solid component (0, 1 and
                                    ' 2) marked No_BC or None is turned into Free; under GP those
                                    ' markers are kept.
                                    If Not Me.CurrentSolver() = GlobalSettings.SOLVER.GP Then
                                        If solidSurfaceBC(True, 0, False) = SVSBCSettings.USER_BC_TYPE.No_BC OrElse solidSurfaceBC(True, 0, False) = SVSBCSettings.USER_BC_TYPE.None Then
                                            solidSurfaceBC(True, 0, False) = SVSBCSettings.USER_BC_TYPE.Free
                                        End If
                                        If solidSurfaceBC(True, 1, False) = SVSBCSettings.USER_BC_TYPE.No_BC OrElse solidSurfaceBC(True, 1, False) = SVSBCSettings.USER_BC_TYPE.None Then
                                            solidSurfaceBC(True, 1, False) = SVSBCSettings.USER_BC_TYPE.Free
                                        End If
                                        If solidSurfaceBC(True, 2, False) = SVSBCSettings.USER_BC_TYPE.No_BC OrElse solidSurfaceBC(True, 2, False) = SVSBCSettings.USER_BC_TYPE.None Then
                                            solidSurfaceBC(True, 2, False) = SVSBCSettings.USER_BC_TYPE.Free
                                        End If
                                    End If

                                End If
                            End If
                            ' A pond surface BC whose reference is still -1 is pointed at its own
                            ' surface, 1-based: surface j = 0 gets 1.
                            Dim fluxSurfaceBC As GeneralDEF.BC_FLUX_HEAT_CHEM = Me.Legacy_GetSurfaceBC(GlobalSettings.SYMENIA_SOFTWARE.SVFLUX, surfaceX.SurfaceID, i)
                            If Not fluxSurfaceBC Is Nothing AndAlso Me.SystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION AndAlso Me.HasSVFlux() Then
                                If fluxSurfaceBC(GlobalSettings.SYMENIA_SOFTWARE.SVFLUX) = SVSBCSettings.USER_BC_TYPE.GroundSurfacePond OrElse fluxSurfaceBC(GlobalSettings.SYMENIA_SOFTWARE.SVFLUX) = SVSBCSettings.USER_BC_TYPE.GroundSurfacePond_Constant Then
                                    If fluxSurfaceBC.SurfacePond_RefSurface = -1 Then
                                        fluxSurfaceBC.SurfacePond_RefSurface = j + 1
                                    End If
                                End If
                            End If
                        Next  'end for j
                    End If
                Next

                ' Keys of temporary feature polylines are recorded so their point BCs survive the
                ' removal pass.
                If (Not Me.TempFeatureInfoList Is Nothing) AndAlso (Me.TempFeatureInfoList.Count > 0) Then
                    For jj As Integer = 0 To Me.TempFeatureInfoList.Count - 1
                        Dim polygonX As OneRegionPolygon = DirectCast(Me.TempFeatureInfoList.Item(jj), OneFeature).Polyline
                        For kk As Integer = 0 To polygonX.nVertex - 1
                            onePoint = polygonX.pVertex(kk)
                            Dict.Add(onePoint.Key, Nothing)
                        Next
                    Next
                End If

                ' On internal boundary lines, every vertex except the last of each polyline (the
                ' loop stops at nVertex - 2) has its flux-type BCs of type Unit_Gradient,
                ' Zero_Flux, Gradient or Review_Boundary set to No_BC on every surface index, and
                ' its key is recorded. The last vertex's key enters Dict only if another pass adds
                ' it.
                Dim featureList As ArrayList = Me.GetSpecificFeatureList(GeneralDEF.FEATURE_TYPE.InternalBoundaryLine)
                'SWMSF-367 Change validation for internal boundary Vertices with BCs
                If (Not featureList Is Nothing) AndAlso (featureList.Count > 0) Then
                    For jj As Integer = 0 To featureList.Count - 1
                        Dim polygonX As OneRegionPolygon = DirectCast(featureList.Item(jj), OneFeature).Polyline
                        For kk As Integer = 0 To polygonX.nVertex - 2
                            onePoint = polygonX.pVertex(kk)
                            Dim Softwares() As GlobalSettings.SYMENIA_SOFTWARE = {GlobalSettings.SYMENIA_SOFTWARE.SVFLUX, GlobalSettings.SYMENIA_SOFTWARE.CHEMFLUX, GlobalSettings.SYMENIA_SOFTWARE.SVHEAT, GlobalSettings.SYMENIA_SOFTWARE.SVAIRFLOW}
                            For Each software As GlobalSettings.SYMENIA_SOFTWARE In Softwares
                                ' A software is skipped when it has no legacy collection or no
                                ' entry for this point. With an empty SurfaceInfoList the inner
                                ' loop does not run and no type changes.
                                If Not Me.BCs_Legacy(software) Is Nothing AndAlso Me.BCs_Legacy(software).ExistsByKey(onePoint.Key) Then
                                    Dim listBCs As List(Of GeneralDEF.BC_FLUX_HEAT_CHEM) = Me.BCs_Legacy(software).ItemByKey(onePoint.Key).BoundaryConditions
                                    For li As Integer = 0 To Me.SurfaceInfoList.Count - 1
                                        If listBCs.Count > li Then
                                            ' The BC object's default indexer, keyed by software,
                                            ' reads and writes the type for that software.
                                            Dim bcType As SVSBCSettings.USER_BC_TYPE = listBCs.Item(li)(software)
                                            Select Case bcType
                                                Case SVSBCSettings.USER_BC_TYPE.Unit_Gradient, SVSBCSettings.USER_BC_TYPE.Zero_Flux, SVSBCSettings.USER_BC_TYPE.Gradient, SVSBCSettings.USER_BC_TYPE.Review_Boundary
                                                    listBCs.Item(li)(software) = SVSBCSettings.USER_BC_TYPE.No_BC
                                            End Select
                                        End If
                                    Next
                                End If
                            Next

                            ' ContainsKey avoids a duplicate-key exception for vertices already
                            ' recorded from region polygons.
                            If Not Dict.ContainsKey(onePoint.Key) Then
                                Dict.Add(onePoint.Key, Nothing)
                            End If
                        Next
                    Next
                End If
                'SWMSF-367 Solution 2 change for 3D SV Flux simulation. SurfacePond refSurface update.
                'For Internal Boundary line vertices.
                If Me.SystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION AndAlso Me.HasSVFlux() Then
                    ' In 3D with SVFLUX, pond BCs on every internal boundary line vertex,
                    ' including the last, get the 1-based reference-surface default. Each vertex
                    ' needs an SVFLUX legacy entry, because ItemByKey is used without a check.
                    If (Not featureList Is Nothing) AndAlso (featureList.Count > 0) Then
                        For jj As Integer = 0 To featureList.Count - 1
                            Dim polygonX As OneRegionPolygon = DirectCast(featureList.Item(jj), OneFeature).Polyline
                            For kk As Integer = 0 To polygonX.nVertex - 1
                                onePoint = polygonX.pVertex(kk)
                                For li As Integer = 0 To Me.SurfaceInfoList.Count - 1
                                    Dim listBCs As List(Of GeneralDEF.BC_FLUX_HEAT_CHEM) = Me.BCs_Legacy(GlobalSettings.SYMENIA_SOFTWARE.SVFLUX).ItemByKey(onePoint.Key).BoundaryConditions
                                    If listBCs.Count > li Then
                                        Dim bc As GeneralDEF.BC_FLUX_HEAT_CHEM = listBCs(li)
                                        If bc(GlobalSettings.SYMENIA_SOFTWARE.SVFLUX) = SVSBCSettings.USER_BC_TYPE.GroundSurfacePond OrElse bc(GlobalSettings.SYMENIA_SOFTWARE.SVFLUX) = SVSBCSettings.USER_BC_TYPE.GroundSurfacePond_Constant Then
                                            If bc.SurfacePond_RefSurface = -1 Then
                                                bc.SurfacePond_RefSurface = li + 1
                                            End If
                                        End If
                                    End If
                                Next
                            Next
                        Next
                    End If
                End If

                ' River positions keep their point BCs by having their keys recorded.
                If Not Me.RiverInfoList Is Nothing AndAlso Me.RiverInfoList.Count > 0 Then
                    Dim oneRiver As OneRiver = Nothing
                    For i As Integer = 0 To Me.RiverInfoList.Count - 1
                        oneRiver = Me.RiverInfoList.Item(i)
                        For j As Integer = 0 To oneRiver.Positions.Count - 1
                            Dict.Add(oneRiver.Positions.Item(j).Key, Nothing)
                        Next
                    Next
                End If

                'Remove Pointbc if it's not included in RegionInfolist
                For i As Integer = Me.SVFlux_PointBCs.Count - 1 To 0 Step -1
                    ' Each removal loop walks backwards so RemoveAt does not shift entries still
                    ' to be visited. With 4 entries, removing index 2 leaves indices 0 and 1 in
                    ' place for the next steps, whereas a forward loop would skip the entry after
                    ' each removal.
                    If Not Dict.ContainsKey(Me.SVFlux_PointBCs.Item(i).Key) Then
                        Me.SVFlux_PointBCs.RemoveAt(i)
                    End If
                Next
                For i As Integer = Me.ChemFlux_PointBCs.Count - 1 To 0 Step -1
                    If Not Dict.ContainsKey(Me.ChemFlux_PointBCs.Item(i).Key) Then
                        Me.ChemFlux_PointBCs.RemoveAt(i)
                    End If
                Next
                For i As Integer = Me.SVGasDiffusion_PointBCs.Count - 1 To 0 Step -1
                    If Not Dict.ContainsKey(Me.SVGasDiffusion_PointBCs.Item(i).Key) Then
                        Me.SVGasDiffusion_PointBCs.RemoveAt(i)
                    End If
                Next
                For i As Integer = Me.SVHeat_PointBCs.Count - 1 To 0 Step -1
                    If Not Dict.ContainsKey(Me.SVHeat_PointBCs.Item(i).Key) Then
                        Me.SVHeat_PointBCs.RemoveAt(i)
                    End If
                Next
                For i As Integer = Me.SVAirFlow_PointBCs.Count - 1 To 0 Step -1
                    If Not Dict.ContainsKey(Me.SVAirFlow_PointBCs.Item(i).Key) Then
                        Me.SVAirFlow_PointBCs.RemoveAt(i)
                    End If
                Next
                For i As Integer = Me.SVSolid_PointBCs.Count - 1 To 0 Step -1
                    If Not Dict.ContainsKey(Me.SVSolid_PointBCs.Item(i).Key) Then
                        Me.SVSolid_PointBCs.RemoveAt(i)
                    End If
                Next
                For i As Integer = Me.SVSeismic_PointBCs.Count - 1 To 0 Step -1
                    If Not Dict.ContainsKey(Me.SVSeismic_PointBCs.Item(i).Key) Then
                        Me.SVSeismic_PointBCs.RemoveAt(i)
                    End If
                Next

                ' Converts the cleaned legacy point BCs into the modern lists. The legacy
                ' collections are then cleared, which keeps the legacy check at the top of this
                ' method false on later calls.
                Me.ConvertBCData_LegacyToModern()
                Me.SVFlux_PointBCs.Clear()
                Me.ChemFlux_PointBCs.Clear()
                Me.SVGasDiffusion_PointBCs.Clear()
                Me.SVHeat_PointBCs.Clear()
                Me.SVAirFlow_PointBCs.Clear()
                Me.SVSolid_PointBCs.Clear()
                Me.SVSeismic_PointBCs.Clear()
            End If
            ' Runs for every model, converted or not, before the stage lists are rebuilt from
            ' SVFLUX_BCs.
            Me.AddMissingBCReferences()

            'Calculate bc time steps
            If Me.TransientProblem AndAlso Me.HasSVFlux() AndAlso Not Me.GlobalModelSettings.StageInfoList Is Nothing Then
                ' For transient SVFLUX models, each modern SVFLUX BC gets one entry per stage in
                ' StageTypeList_CBC (the stage's bSteady flag). It also gets one in
                ' StageTimeStepsList_CBC: the stage's cumulative end time, converted from the
                ' model time unit to seconds. Both lists are cleared first, so repeated validation
                ' rebuilds them instead of appending.
                For Each oneBC As GeneralDEF.BC_FLUX_HEAT_CHEM In Me.SVFLUX_BCs
                    Dim TotalModelTime As Double = 0
                    Dim TotalModelTime_s As Double = 0
                    If oneBC.StageTypeList_CBC Is Nothing Then
                        oneBC.StageTypeList_CBC = New List(Of Boolean)
                    End If
                    If oneBC.StageTimeStepsList_CBC Is Nothing Then
                        oneBC.StageTimeStepsList_CBC = New List(Of Double)
                    End If

                    oneBC.StageTypeList_CBC.Clear()
                    oneBC.StageTimeStepsList_CBC.Clear()
                    For i As Integer = 0 To Me.GlobalModelSettings.StageInfoList.Count - 1
                        Dim stageInfo As GeneralDEF.MODEL_STAGE_SETTINGs = Me.GlobalModelSettings.StageInfoList(i)
                        ' The running total is rounded to 4 decimals in the model time unit before
                        ' conversion, keeping floating-point drift out of the sums. Example:
                        ' durations 1.5 and 2.25 give totals 1.5 and 3.75, each then converted to
                        ' seconds.
                        TotalModelTime = Math.Round(TotalModelTime + stageInfo.Duration, 4)
                        TotalModelTime_s = GeneralDEF.UNITS.ConvertTime(Me.GlobalModelSettings.UnitS.time, "s", TotalModelTime)
                        oneBC.StageTypeList_CBC.Add(stageInfo.bSteady)
                        oneBC.StageTimeStepsList_CBC.Add(TotalModelTime_s)
                    Next
                Next
            End If

            ' Every SVFLUX BC ends up with a non-null StageFactorList_CBC. A staged BC
            ' (blnStage_CBC) with no factors gets a factor of 1 for each stage, so a model with 3
            ' stages gets [1, 1, 1]. A non-empty list is kept even if its length differs from the
            ' stage count. StageInfoList must exist whenever such a BC needs filling.
            For Each oneBC As GeneralDEF.BC_FLUX_HEAT_CHEM In Me.SVFLUX_BCs
                If oneBC.StageFactorList_CBC Is Nothing Then
                    oneBC.StageFactorList_CBC = New List(Of Double)
                End If
                If oneBC.blnStage_CBC AndAlso oneBC.StageFactorList_CBC.Count = 0 Then
                    For Each modelStageSetting As GeneralDEF.MODEL_STAGE_SETTINGs In Me.GlobalModelSettings.StageInfoList
                        oneBC.StageFactorList_CBC.Add(1)
                    Next
                End If
            Next

            ' Gathers the keys of every polygon vertex and every circle centre across the regions.
            ' It reads all of pVertex, not only the first nVertex entries, and duplicates collapse
            ' in the HashSet.
            Dim regionPointKeys As New HashSet(Of Integer)

            If Not Me.RegionInfoList Is Nothing Then
                For Each RegionX As OneRegion In Me.RegionInfoList
                    If Not RegionX.PolygonList Is Nothing AndAlso RegionX.PolygonList.Count > 0 Then
                        For Each polygonX As OneRegionPolygon In RegionX.PolygonList
                            If Not polygonX.pVertex Is Nothing Then
                                For k As Integer = 0 To polygonX.pVertex.Length - 1
                                    regionPointKeys.Add(polygonX.pVertex(k).Key)
                                Next
                            End If
                        Next
                    End If
                    If Not RegionX.CircleList Is Nothing AndAlso RegionX.CircleList.Count > 0 Then
                        For Each oneCircle As OneRegionCircle In RegionX.CircleList
                            regionPointKeys.Add(oneCircle.point0.Key)
                        Next
                    End If
                Next
            End If

            Dim Legacy_ValidateVars As Action(Of List(Of GeneralDEF.BC_FLUX_HEAT_CHEM)) = Sub(list As List(Of GeneralDEF.BC_FLUX_HEAT_CHEM))
                                                                                              Return
                                                                                          End Sub
            Dim Legacy_ValidateVars_Solid As Action(Of List(Of GeneralDEF.BC_SOLID)) = Sub(list As List(Of GeneralDEF.BC_SOLID))
                                                                                           Return
                                                                                       End Sub
            Dim Legacy_ValidateVars_Seismic As Action(Of List(Of GeneralDEF.BC_SEISMIC)) = Sub(list As List(Of GeneralDEF.BC_SEISMIC))
                                                                                               Return
                                                                                           End Sub
            Legacy_ValidateVars.Invoke(Me.SVFLUX_BCs)
            Legacy_ValidateVars.Invoke(Me.SVCHEM_BCs)
            Legacy_ValidateVars.Invoke(Me.SVGasDiffusion_BCs)
            Legacy_ValidateVars.Invoke(Me.SVHEAT_BCs)
            Legacy_ValidateVars.Invoke(Me.SVAIR_BCs)
            Legacy_ValidateVars_Solid.Invoke(Me.SVSOLID_BCs)
            Legacy_ValidateVars_Seismic.Invoke(Me.SVSEISMIC_BCs)
        End Sub
    End Class

End Namespace
