' Geometry queries and setup for the front-end model: checking whether a region layer holds
' strength-bearing soil, testing points against regions, finding the top surface and its elevation
' at a plan point, and projecting a segment onto a surface. The elevation helpers all end in a
' surface's GetInterpolatedElevation and return NaN when no surface is found.
' BuildMinimumModelGeomEntities must run on a loaded source before the surface queries, since it
' builds the grouping entities, clipped regions, model volume and composite top surface they read.
' The slice helpers add a key to, or remove it from, every slice entity that exists, each under
' its own write lock.
Imports NLog
Imports SYMENIA.SVSFEModels.GeneralDEF
Imports SYMENIA.CalroTec.Geometry
Imports SYMENIA.SYMENIAEntities

Imports SYMENIA.CalroTec.Algorithms

Namespace SYMENIAUtilities
Public Module ModelGeometry
    Public Function IsBlockSolid(dataSrc As SVSFEModels.SYMENIAFrontEndModelSource, regionInd As Integer, layer As Integer) As Boolean
        Dim oneReg As SVSFEModels.OneRegion
        ' Check if block exists in given layer
        oneReg = CType(dataSrc.RegionInfoList(regionInd), SVSFEModels.OneRegion)
        ' An explicit False in LimitedLayers returns True at once, before the stage and soil
        ' checks; layers beyond the list fall through to those checks.
        If oneReg.LimitedLayers.Count > layer Then
            If oneReg.LimitedLayers(layer) = False Then
                Return True
            End If
        End If
        If SVSFEModels.GeneralCode.RegionStageIncluded(dataSrc, regionInd, layer) = False Then Return False
        ' A layer with no soil entry uses soil index 0, which is then resolved for the current
        ' stage into a soil key.
        Dim regionSoilIndex As Integer = If(oneReg.RegionLayerSoilIndex.Count > layer, oneReg.RegionLayerSoilIndex(layer), 0)
        Dim soilKey As Integer = SVSFEModels.GeneralCode.RegionLayerStageSoilIndex(dataSrc, regionInd, layer, regionSoilIndex)
        Dim soilObj As SVSFEModels.Materials.OneSoil = dataSrc.SoilByKey(soilKey)
        ' A missing soil or a non-strength soil counts as not solid.
        If soilObj Is Nothing OrElse soilObj.IsNonStrength Then Return False
        Return True
    End Function

    ''' <summary>
    ''' Stops at the first region that contains p and returns False for an empty sequence;
    ''' checkBoundary picks the boundary-aware containment test.
    ''' </summary>
    Public Function PointInRegions(p As Vector2d, regions As IEnumerable(Of GeometryNode), Optional checkBoundary As Boolean = False) As Boolean
        For Each region In regions
            If checkBoundary Then
                If region.PointsCurrent.PointInsideCheckBoundary(p) Then Return True
            Else
                If region.PointsCurrent.PointInside(p) Then Return True
            End If
        Next
        Return False
    End Function

    Public Function SurfaceAtTopNonVoidLayer(dataSrc As SVSFEModels.SYMENIAFrontEndModelSource, x As Double, y As Double) As GeometryNodeKeyData
        ' find region geomety containg the point
        Dim regionInd As Integer = dataSrc.PointInsideRegion(x, y) - 1
        If regionInd < 0 Then Return Nothing
        Dim reg As SVSFEModels.OneRegion = CType(dataSrc.RegionInfoList(regionInd), SVSFEModels.OneRegion)
        Return SurfaceAtTopNonVoidLayer(dataSrc, reg, x, y)
    End Function
    ''' <summary>
    ''' Walks the region's layers from the top down and stops at the first layer whose soil key
    ''' resolves to a soil. For layer k it tries surfaces k+1 down to 0 and returns the first with
    ''' no geometry node or whose bounding box contains (x, y). For example, with three layers where
    ''' only layer 1 has soil, surfaces 2, 1 and 0 are tried in that order. If no surface qualifies,
    ''' the walk moves to the next lower layer. Returns Nothing if no layer has soil.
    ''' </summary>
    Public Function SurfaceAtTopNonVoidLayer(dataSrc As SVSFEModels.SYMENIAFrontEndModelSource, region As SVSFEModels.OneRegion, x As Double, y As Double) As GeometryNodeKeyData

        For k As Integer = region.RegionLayerSoilIndex.Count - 1 To 0 Step -1
            Dim oneSoil As SVSFEModels.Materials.OneSoil
            oneSoil = dataSrc.SoilByKey(region.RegionLayerSoilIndex(k))
            If oneSoil IsNot Nothing Then
                Dim modelVolume As ModelVolume = dataSrc.GetEntityNonSync(Of ModelVolume)(50000)
                For j As Integer = k + 1 To 0 Step -1
                    Dim surface As GeometryNodeKeyData = modelVolume.Surfaces(j)
                    ' Only the bounding box is tested, so a surface can be returned for a point
                    ' outside its exact footprint.
                    If surface.GeometryNode Is Nothing OrElse surface.GeometryNode.BoundingBox.IsPointInBox(x, y) Then
                        Return surface
                    End If
                Next
            End If
        Next
        Return Nothing
    End Function

    Public Function ElevationAtTopSolidLayer(dataSrc As SVSFEModels.SYMENIAFrontEndModelSource, x As Double, y As Double) As Double
        Return dataSrc.CompositeOriginalTopSurface.GetInterpolatedElevation(x, y)
    End Function

    Public Function ElevationAtTopNonVoidLayer(dataSrc As SVSFEModels.SYMENIAFrontEndModelSource, x As Double, y As Double) As Double
        ' With fluid material present the composite surface is not used; the top non-void surface
        ' is searched per point instead, giving NaN outside every region.
        If dataSrc.slpSlope3D IsNot Nothing AndAlso dataSrc.slpSlope3D.HasFluidMaterial Then
            Dim f As GeometryNodeKeyData = SurfaceAtTopNonVoidLayer(dataSrc, x, y)
            If f IsNot Nothing Then Return f.GetInterpolatedElevation(x, y)
            Return Double.NaN
        End If
        Return dataSrc.CompositeTopSurface.GetInterpolatedElevation(x, y)
    End Function

    ''' <summary>
    ''' Unlike the overload above, this always uses the per-point surface search, whatever the
    ''' material.
    ''' </summary>
    Public Function ElevationAtOriginalTopNonVoidLayer(dataSrc As SVSFEModels.SYMENIAFrontEndModelSource, x As Double, y As Double) As Double
        Dim f As GeometryNodeKeyData = SurfaceAtTopNonVoidLayer(dataSrc, x, y)
        If f IsNot Nothing Then Return f.GetInterpolatedElevation(x, y)
        Return Double.NaN
    End Function

    Public Function ElevationAtTopNonVoidLayer(dataSrc As SVSFEModels.SYMENIAFrontEndModelSource, region As SVSFEModels.OneRegion, x As Double, y As Double) As Double
        Dim f As GeometryNodeKeyData = SurfaceAtTopNonVoidLayer(dataSrc, region, x, y)
        If f IsNot Nothing Then Return f.GetInterpolatedElevation(x, y)
        Return Double.NaN
    End Function

    Public Function ElevationAtTopSurface(dataSrc As SVSFEModels.SYMENIAFrontEndModelSource, x As Double, y As Double) As Double
        Return dataSrc.OriginalTopSurfaceEntity.GetInterpolatedElevation(x, y)
    End Function

    Public Function ProjectLineOnSurface(geometryNode As GeometryNode, p1 As Vector2d, p2 As Vector2d) As Polygon3d
        Dim surface As New GeometryNodeKeyData
        ' A polygon node is treated as a flat surface at its first point's elevation, under key
        ' -1, instead of being referenced by key.
        If geometryNode.DataType = GeometryNode.GEOMETRY_DATA_TYPE.POLYGON Then
            surface.Key = -1
            surface.Constant = geometryNode.PointsCurrent(0).Z
        Else
            surface.Key = geometryNode.Key
            surface.GeometryNode = geometryNode
        End If
        ' Now find the triangle intersections with line
        Dim polys As Polygon2d = New Polygon2d From {p1, p2, p2}
        Dim elevPoints As List(Of Elevationd) = VolumeCalculationV2.CalculateRegionSurfaceIntersection(polys, New GeometryNodeKeyData() {surface}, False)

        Dim resPoly As New Polygon3d(elevPoints.Count)
        ' Points whose first elevation is NaN have no surface elevation and are dropped, so the
        ' result can have fewer points than were returned.
        resPoly.AddRange(elevPoints.Where(Function(p) Not Double.IsNaN(p.E(0))).Select(Function(e) New Vector3d(e.X, e.Y, e.E(0))))
        Return resPoly

    End Function

    Public Sub BuildMinimumModelGeomEntities(dataSource As SVSFEModels.SYMENIAFrontEndModelSource)
        With dataSource
            .InternalEntities.Add(New GroupingEntity(SVSFEModels.SYMENIAFrontEndModelSource.SURFACE_COLLECTION_KEY, "Surfaces"))
            .InternalEntities.Add(New GroupingEntity(SVSFEModels.SYMENIAFrontEndModelSource.WATER_TABLE_COLLECTION_KEY, "Water Tables"))
            .InternalEntities.Add(New GroupingEntity(SVSFEModels.SYMENIAFrontEndModelSource.PIEZOMETRIC_SURFACE_COLLECTION_KEY, "Piezometric Surfaces"))
            .InternalEntities.Add(New GroupingEntity(SVSFEModels.SYMENIAFrontEndModelSource.SLOPE_SURFACE_COLLECTION_KEY, "Slope Surfaces"))
            .InternalEntities.Add(New GroupingEntity(SVSFEModels.SYMENIAFrontEndModelSource.ORIGINAL_REGIONS_COLLECTION_KEY, "Original Regions"))

            ' Boundaries is added only when no user entity already has that name; matching is by
            ' name, not by key.
            Dim newFound As Boolean = True
            For Each old In .UserEntities
                If old.Name = "Boundaries" Then
                    newFound = False
                End If
            Next
            If newFound Then
                .UserEntities.Add(New GroupingEntity(SVSFEModels.SYMENIAFrontEndModelSource.BOUNDARIES_COLLECTION_KEY, "Boundaries"))
            End If

            ' The lookup cache is rebuilt after the grouping entities are added, so the region
            ' rebuild and later steps can find them.
            .RebuildEntityLookupCache()
            ConvertFromLegacy.RebuildRegionData(dataSource)
            ' build clipped surfaces
            dataSource.Clipped2dRegions = BuildClippedRegions(dataSource.OriginalRegionEntities, dataSource.RegionInfoList)
            If dataSource.SystemType = SVSFEModels.GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then
                ' Collects the geometry changed by the surface update so the model volume build
                ' below can use it.
                Dim updModifiedGeometry As New List(Of GeometryNode)
                ConvertFromLegacy.UpdateGeometrySurfaceEntities(dataSource, True, updModifiedGeometry)
                ConvertFromLegacy.UpdateWaterEntities(dataSource, True, False)
                ConvertFromLegacy.UpdateWeakSurfaces(dataSource, True)

                ' The model volume must exist before it is built and before its regions are
                ' clipped.
                ConvertFromLegacy.EnsureModelVolumeExists(dataSource)
                ConvertFromLegacy.BuildModelVolume(dataSource, updModifiedGeometry, False)
                ' The return value of this call is not kept.
                BuildClippedRegions(dataSource.ModelVolume, dataSource.RegionInfoList)
                ' The composite top surface is the top surface as a mesh under its own key.
                .CompositeTopSurface = .OriginalTopSurfaceEntity.ToMeshGn(SVSFEModels.SYMENIAFrontEndModelSource.COMPOSITE_TOP_SURFACE_KEY)
            End If
            ' Runs for both system types, after all geometry has been rebuilt.
            .RecalculateBoundingBox(True)
        End With
    End Sub

    ''' <summary>
    ''' Each slice entity is optional; only those present are updated, each inside its own write
    ''' lock, and the key is never added twice.
    ''' </summary>
    Public Sub AddEntityToSlices(dataSource As SVSFEModels.SYMENIAFrontEndModelSource, key As Integer)
        If dataSource.XZSliceEntity IsNot Nothing Then
            Using slice As New SVSFEModels.EntityWriteLockBase(dataSource.XZSliceEntity)
                dataSource.XZSliceEntity.LayerKeysAddWithoutDuplicates(key)
            End Using
        End If
        If dataSource.YZSliceEntity IsNot Nothing Then
            Using slice As New SVSFEModels.EntityWriteLockBase(dataSource.YZSliceEntity)
                dataSource.YZSliceEntity.LayerKeysAddWithoutDuplicates(key)
            End Using
        End If
        If dataSource.SDSliceEntity IsNot Nothing Then
            Using slice As New SVSFEModels.EntityWriteLockBase(dataSource.SDSliceEntity)
                dataSource.SDSliceEntity.LayerKeysAddWithoutDuplicates(key)
            End Using
        End If
    End Sub

    ''' <summary>
    ''' Mirrors AddEntityToSlices: the key is removed from each slice entity present, under that
    ''' entity's write lock.
    ''' </summary>
    Public Sub RemoveEntityFromSlices(dataSource As SVSFEModels.SYMENIAFrontEndModelSource, key As Integer)
        If dataSource.XZSliceEntity IsNot Nothing Then
            Using slice As New SVSFEModels.EntityWriteLockBase(dataSource.XZSliceEntity)
                dataSource.XZSliceEntity.LayerKeys.Remove(key)
            End Using
        End If
        If dataSource.YZSliceEntity IsNot Nothing Then
            Using slice As New SVSFEModels.EntityWriteLockBase(dataSource.YZSliceEntity)
                dataSource.YZSliceEntity.LayerKeys.Remove(key)
            End Using
        End If
        If dataSource.SDSliceEntity IsNot Nothing Then
            Using slice As New SVSFEModels.EntityWriteLockBase(dataSource.SDSliceEntity)
                dataSource.SDSliceEntity.LayerKeys.Remove(key)
            End Using
        End If
    End Sub

End Module
End Namespace
