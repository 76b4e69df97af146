' Computes a volume between a bottom and a top surface inside a 2D region with optional holes,
' building a cropped mesh of each surface and sidewall profiles along the region edges. A 25 by 25
' cell table over the padded region box marks each cell as crossed by a region edge, inside or
' outside. AddSegmentHelper uses it to skip exact tests where all of a segment's cells agree.
' Calculate samples both surfaces along the boundary and each hole into _sidewalls.
' CropSurfaceWithBoundary then uses those samples as constraining edges, adds the surface grid
' lines or triangle edges lying inside, triangulates and puts each vertex back on the surface.
Imports CytaDex
Imports SYMENIA.CalroTec.Algorithms.Miscellaneous
Imports SYMENIA.CalroTec.Algorithms.Triangulation
Imports SYMENIA.CalroTec.Geometry
Imports SYMENIA.SYMENIAEntities
Imports SYMENIA.SYMENIAUtilities.Miscelllaneous

Namespace CalroTec.Algorithms
''' <summary>
''' Volume calculation class, mimics the GPU algorithm.  Uses boundary cache to replace Minkowski summing of geometry on GPU
''' </summary>
Public Class VolumeCalculationV2
    ''' <summary>
    ''' Side length of the square cell table. PopulateBoundaryCache and AddSegmentHelper also use
    ''' the literals 25 and 24 for the same grid, so all of these must change together.
    ''' </summary>
    Private Const BoundaryCacheSize As Integer = 25
    Private Const Tolerance As Double = 0.001
    ''' <summary>
    ''' Outer region polygon. When Calculate builds one from the surface extents, it clears it again
    ''' at the end so the next call rebuilds it.
    ''' </summary>
    Private _boundary As Polygon2d
    Private _holes As New List(Of Polygon2d)
    ''' <summary>
    ''' Bounding box of the region. PopulateBoundaryCache enlarges it in place by one cell on every
    ''' side, and AddSegmentHelper maps coordinates to cache cells against this padded box.
    ''' </summary>
    Private _boundaryBB As BoundingBox2d
    ''' <summary>
    ''' Spatial index of the edges of the boundary and the holes, used for the edge-crossing tests
    ''' on both cells and segments.
    ''' </summary>
    Private _boundaryQT As LooseQuadtree(Of Vector2d())
    ''' <summary>
    ''' Indexed (x cell, y cell). A cell is 0 when one of its edges crosses the boundary or a hole,
    ''' 1 when its midpoint lies inside the boundary and outside every hole, and -1 otherwise.
    ''' </summary>
    Private _boundaryCache(BoundaryCacheSize - 1, BoundaryCacheSize - 1) As Integer
    ''' <summary>
    ''' One elevation profile per region loop, the outer boundary first and then each hole in order.
    ''' Calculate fills it and CropSurfaceWithBoundary reads it as boundary segments.
    ''' </summary>
    Private _sidewalls As New List(Of List(Of Elevationd))
    ''' <summary>
    ''' Passed through to AddSidewallsFromElevationList; it stays -1 when the caller gives none.
    ''' </summary>
    Private _clippedRegionId As Integer
    Private _progressCallback As CalculationProgressCallback

    Public Sub New(boundary As Polygon2d, holes As List(Of Polygon2d), Optional cpc As CalculationProgressCallback = Nothing,
                   Optional clippedRegionId As Integer = -1)
        _boundary = boundary
        ' The holes are copied into the instance's own list, so later changes to the caller's list
        ' do not affect this calculator.
        If holes IsNot Nothing Then _holes.AddRange(holes)
        _progressCallback = cpc
        _clippedRegionId = clippedRegionId

        ' Without a region, the box and cache are built later in Calculate from the surface
        ' extents.
        If _boundary IsNot Nothing Then
            _boundaryBB = New BoundingBox2d(boundary)
            Call PopulateBoundaryCache()
        End If
    End Sub

    ''' <summary>
    ''' Segment struct
    ''' </summary>
    Private Structure Segment

        ''' <summary>
        ''' Indices into the vertex list built by AddSegmentHelper. i0 is the start and i1 the end,
        ''' and this order matters for the dictionary key.
        ''' </summary>
        Public i0 As Integer
        Public i1 As Integer

    End Structure

    ''' <summary>
    ''' Calculates the volume of a region between two surfaces
    ''' </summary>
    ''' <param name="bottomSurface">bottom surface</param>
    ''' <param name="topSurface">top surface</param>
    ''' <returns>triangle mesh and volume as double</returns>
    Public Function Calculate(bottomSurface As GeometryNodeKeyData, topSurface As GeometryNodeKeyData) As ModelVolumeDataBlock
        Dim returnModel As New ModelVolumeDataBlock
        Dim volumeBottom As Double
        Dim volumeTop As Double
        Dim internallyCreatedBoundary As Boolean = False

        ' With no region and two constant surfaces there is nothing to bound, so an empty block is
        ' returned without any progress update.
        If _boundary Is Nothing AndAlso bottomSurface.GeometryNode Is Nothing AndAlso topSurface.GeometryNode Is Nothing Then
            Return returnModel
        End If

        ' When a region is given but both surfaces are constants, this box comes only from the
        ' surface constants; otherwise it spans the surface geometry.
        Dim bb As BoundingBox3d = GetSurfaceBoundingBox(bottomSurface, topSurface)

        If _boundary Is Nothing Then
            With bb
                internallyCreatedBoundary = True
                ' The 2 by 4 array holds X values in its first row and Y values in its second.
                ' This gives the corners (MinX,MinY), (MinX,MaxY), (MaxX,MaxY) and (MaxX,MinY).
                _boundary = New Polygon2d(New Double(,) {{.MinX, .MinX, .MaxX, .MaxX}, {.MinY, .MaxY, .MaxY, .MinY}})
                _boundaryBB = New BoundingBox2d(_boundary)
                Call PopulateBoundaryCache()
            End With
        End If

        ' The callback may be Nothing, so each stage update at 10, 30, 60 and 90 is guarded.
        If _progressCallback IsNot Nothing Then _progressCallback.SetProgress(10)

        'Calculate sidewalls
        _sidewalls.Clear()
        ' The boundary profile is added first, so _sidewalls(0) is the outer loop. Both surfaces
        ' are sampled in one pass, so each profile point carries the bottom elevation at index 0
        ' and the top elevation at index 1.
        _sidewalls.Add(CalculateRegionSurfaceIntersection(_boundary, {bottomSurface, topSurface}))

        For Each hole In _holes
            _sidewalls.Add(CalculateRegionSurfaceIntersection(hole, {bottomSurface, topSurface}))
        Next

        If _progressCallback IsNot Nothing Then _progressCallback.SetProgress(30)

        'Calculate bottom triangulation
        volumeBottom = CropSurfaceWithBoundary(bottomSurface, bb.MinZ, returnModel.BottomFillPoints, returnModel.BottomFillIndices)

        If _progressCallback IsNot Nothing Then _progressCallback.SetProgress(60)

        'Calculate top triangulation
        volumeTop = CropSurfaceWithBoundary(topSurface, bb.MinZ, returnModel.TopFillPoints, returnModel.TopFillIndices)

        returnModel.FixSurfaceNormalDirections(True)
        returnModel.FixSurfaceNormalDirections(False)

        If _progressCallback IsNot Nothing Then _progressCallback.SetProgress(90)

        'Calculate volume
        returnModel.Volume = volumeTop - volumeBottom

        'Add Sidewalls
        returnModel.AddSidewallsFromElevationList(_sidewalls, _clippedRegionId)

        'Reset boundaries
        If internallyCreatedBoundary Then
            ' Only _boundary is cleared. _boundaryBB and the cache are rebuilt on the next call
            ' because this field is Nothing again.
            _boundary = Nothing
        End If

        returnModel.CacheMeshes(True)

        Return returnModel
    End Function

    ''' <summary>
    ''' Return the bounding box for a surface combination.  Infinite bounds for a surface
    ''' </summary>
    Friend Shared Function GetSurfaceBoundingBox(bottomSurface As GeometryNodeKeyData,
                                                 topSurface As GeometryNodeKeyData) As BoundingBox3d
        Dim bb As BoundingBox3d = Nothing

        If bottomSurface.GeometryNode IsNot Nothing Then
            bb = bottomSurface.GeometryNode.BoundingBox
        End If

        If topSurface.GeometryNode IsNot Nothing Then
            If bb Is Nothing Then
                bb = topSurface.GeometryNode.BoundingBox
            Else
                ' Combine is applied to a new box built from bb, rather than to the box the bottom
                ' node exposes.
                bb = New BoundingBox3d(bb)
                bb.Combine(topSurface.GeometryNode.BoundingBox)
            End If
        End If

        ' With two constant surfaces, the plan extents come from a default-constructed
        ' BoundingBox2d. The Z range runs from the bottom constant to the top constant.
        If bottomSurface.GeometryNode Is Nothing AndAlso topSurface.GeometryNode Is Nothing Then
            Dim bb2d As New BoundingBox2d
            Return New BoundingBox3d(bb2d.MinX, bb2d.MaxX, bb2d.MinY, bb2d.MaxY, bottomSurface.Constant,
                                     topSurface.Constant)
        End If

        Return bb
    End Function

    ''' <summary>
    ''' Find the index of the gridline closest but below the target coordinate
    ''' </summary>
    Friend Shared Function GetFloorIndex(target As Double, gridlines As List(Of Double)) As Integer
        ' Binary search over gridlines sorted in ascending order, returning the largest index
        ' whose value is not above target. Example: gridlines {0,10,20,30} and target 15 give
        ' middle 2 (high becomes 1), then middle 1 (low becomes 1), so the result is 1. A target
        ' below the first gridline still returns 0, and an empty list also returns 0.
        Dim low As Integer = 0
        Dim high As Integer = gridlines.Count - 1
        Dim middle As Integer

        'Find index of gridline closest but below target
        While (low < high)
            ' Rounding the middle up makes low = middle always shrink the range when low and high
            ' are adjacent; rounding down would loop forever.
            middle = (low + high + 1) \ 2

            If target < gridlines(middle) Then
                high = middle - 1
            Else
                low = middle
            End If
        End While

        Return low
    End Function

    ''' <summary>
    ''' Find the index of the gridline closest but above the target coordinate
    ''' </summary>
    Friend Shared Function GetCeilingIndex(target As Double, gridlines As List(Of Double)) As Integer
        ' Binary search returning the smallest index whose gridline is not below target. It rounds
        ' the middle down so that high = middle always shrinks the range. Example: {0,10,20,30}
        ' and target 15 give middle 1 (low becomes 2), then middle 2 (high becomes 2), so the
        ' result is 2. A target above the last gridline returns the last index, and an empty list
        ' returns -1.
        Dim low As Integer = 0
        Dim high As Integer = gridlines.Count - 1
        Dim middle As Integer
        'Find index of gridline closest but above target
        While (low < high)
            middle = (low + high) \ 2

            If target > gridlines(middle) Then
                low = middle + 1
            Else
                high = middle
            End If
        End While

        Return high
    End Function

    ''' <summary>
    ''' This function tabulates surface elevations at the intersections of a region boundary with a surface
    ''' </summary>
    Public Shared Function CalculateRegionSurfaceIntersection(poly As Polygon2d, surfaces As GeometryNodeKeyData(),
                                                              Optional closed As Boolean = True) As List(Of Elevationd)
        ' For each segment in order, holds its start vertex as a region point followed by the
        ' crossing points found on that segment.
        Dim rangedPoly As New List(Of Elevationd)

        'Find all surface/polygon intersections
        For index As Integer = 0 To poly.Count - If(closed, 1, 2)
            Dim segStart As Vector2d = poly(index)
            Dim segEnd As Vector2d = poly((index + 1) Mod poly.Count)
            Dim segElev As New Elevationd(segStart, surfaces.Length)

            segElev.IsRegionPoint = True
            segElev.RegionPointID = index

            rangedPoly.Add(segElev)

            ' One result collects crossings for all surfaces on this segment, so each crossing
            ' becomes a single point with an elevation slot for every surface.
            Dim intersectionResult As New GeometryTree.SegmentIntersections

            For surfaceNum As Integer = 0 To surfaces.Length - 1
                If surfaces(surfaceNum).GeometryNode Is Nothing Then
                    ' Constant surfaces need no crossings; their value is written directly.
                    segElev.E(surfaceNum) = surfaces(surfaceNum).Constant
                    Continue For
                End If

                Dim node As GeometryNode = surfaces(surfaceNum).GeometryNode

                Select Case node.DataType
                    Case GeometryNode.GEOMETRY_DATA_TYPE.GRID

                        Dim gridX As List(Of Double) = node.GridXCurrent
                        Dim gridY As List(Of Double) = node.GridYCurrent

                        ' These checks skip segments lying entirely beyond one side of the grid.
                        ' Without them, the clamped floor and ceiling indices below would place
                        ' crossings on a gridline the segment never reaches.
                        If segStart.X < gridX(0) AndAlso segEnd.X < gridX(0) Then Continue For 'Grid doesn't reach segment
                        If segStart.X > gridX(gridX.Count - 1) AndAlso segEnd.X > gridX(gridX.Count - 1) Then Continue _
                            For 'Grid doesn't reach segment
                        If segStart.Y < gridY(0) AndAlso segEnd.Y < gridY(0) Then Continue For 'Grid doesn't reach segment
                        If segStart.Y > gridY(gridY.Count - 1) AndAlso segEnd.Y > gridY(gridY.Count - 1) Then Continue _
                            For 'Grid doesn't reach segment

                        Dim clipMinX As Integer = GetCeilingIndex(Math.Min(segStart.X, segEnd.X), gridX)
                        Dim clipMaxX As Integer = GetFloorIndex(Math.Max(segStart.X, segEnd.X), gridX)
                        Dim clipMinY As Integer = GetCeilingIndex(Math.Min(segStart.Y, segEnd.Y), gridY)
                        Dim clipMaxY As Integer = GetFloorIndex(Math.Max(segStart.Y, segEnd.Y), gridY)

                        'Iterate through and store values
                        If segStart.X <> segEnd.X Then
                            ' Vertical segments skip this block, which avoids dividing by zero.
                            ' Each crossing's Y comes from the line through the segment, evaluated
                            ' at that gridline X.
                            Dim slopeY As Double = (segEnd.Y - segStart.Y) / (segEnd.X - segStart.X)
                            For xIndex As Integer = clipMinX To clipMaxX
                                Call intersectionResult.AddPointToResult(segStart.ToVec2(), segEnd.ToVec2(),
                                                                         New Vec2(gridX(xIndex),
                                                                                  slopeY * (gridX(xIndex) - segStart.X) _
                                                                                  + segStart.Y))
                            Next
                        End If

                        ' Likewise, horizontal segments have no Y gridline crossings to compute.
                        If segStart.Y <> segEnd.Y Then
                            Dim slopeX As Double = (segEnd.X - segStart.X) / (segEnd.Y - segStart.Y)
                            For yIndex As Integer = clipMinY To clipMaxY
                                Call intersectionResult.AddPointToResult(segStart.ToVec2(), segEnd.ToVec2(),
                                                                         New Vec2(
                                                                             slopeX * (gridY(yIndex) - segStart.Y) _
                                                                             + segStart.X,
                                                                             gridY(yIndex)))
                            Next
                        End If

                    Case GeometryNode.GEOMETRY_DATA_TYPE.MESH


                        ' A mesh without a cell tree contributes no crossings; its elevations are
                        ' filled in by interpolation below.
                        If node.cellTree IsNot Nothing Then
                            Call node.cellTree.GetSegmentTriangleIntersections(segStart.ToVec2(), segEnd.ToVec2(),
                                                                               intersectionResult)
                        End If

                    Case GeometryNode.GEOMETRY_DATA_TYPE.POLYGON
                        ' A polygon surface is treated as flat at the height of its first point
                        ' and adds no crossings.
                        segElev.E(surfaceNum) = node.PointsCurrent(0).Z

                End Select
            Next

            'Convert segment intersection result to elevation objects
            For Each interPoint In intersectionResult.GetManagedResult()
                ' Crossing points are appended after the segment's start vertex, in the order the
                ' intersection result returns them.
                rangedPoly.Add(New Elevationd(New Vector2d(interPoint), surfaces.Length))
            Next
        Next

        'Remaining Null points are interpolated
        For cnt As Integer = 0 To rangedPoly.Count - 1
            For surfIndex As Integer = 0 To rangedPoly(cnt).NE - 1
                ' Only entries still NaN are filled, which covers region vertices on grid or mesh
                ' surfaces and every crossing point. Values set above are kept.
                If Not Double.IsNaN(rangedPoly(cnt).E(surfIndex)) Then Continue For

                If surfaces(surfIndex).GeometryNode Is Nothing Then
                    rangedPoly(cnt).E(surfIndex) = surfaces(surfIndex).Constant
                Else
                    rangedPoly(cnt).E(surfIndex) = surfaces(surfIndex).GeometryNode.GetInterpolatedElevation(
                        rangedPoly(cnt).X, rangedPoly(cnt).Y, False)
                End If
            Next
        Next

        Return rangedPoly
    End Function

    ''' <summary>
    ''' Tabulates the boundary sample points as lookup values for later use in surface cropping
    ''' </summary>
    Public Sub PopulateBoundaryCache()
        ' Requires _boundary and a freshly built _boundaryBB; the quadtree is rebuilt from the
        ' current boundary and holes.
        _boundaryQT = BuildBoundaryQuadtree(_boundary, _holes)
        ' The padding widens the box by one original cell on each side, then the spacing is
        ' recomputed so the 25 cells span the padded box. Example: X from 0 to 100 gives spacing
        ' 4, a padded range of -4 to 104 and a final spacing of 108 / 25 = 4.32. The box is
        ' changed in place, so each further call widens it again.
        Dim xspacing As Double = _boundaryBB.DeltaX / 25
        Dim yspacing As Double = _boundaryBB.DeltaY / 25

        'Pad Boundary slightly so points at corners are included
        _boundaryBB.MinX -= xspacing
        _boundaryBB.MinY -= yspacing
        _boundaryBB.MaxX += xspacing
        _boundaryBB.MaxY += yspacing

        'Recalculate spacing
        xspacing = _boundaryBB.DeltaX / 25
        yspacing = _boundaryBB.DeltaY / 25

        ' i walks X cells and j walks Y cells, matching the (i, j) order AddSegmentHelper uses
        ' when reading the cache.
        For j As Integer = 0 To BoundaryCacheSize - 1
            For i As Integer = 0 To BoundaryCacheSize - 1
                Dim cellBounds As New BoundingBox2d(_boundaryBB.MinX + i * xspacing, _boundaryBB.MinX +
                                                    (i + 1) * xspacing, _boundaryBB.MinY + j * yspacing,
                                                    _boundaryBB.MinY + (j + 1) * yspacing)

                'Check for boundary intersection
                If SegmentIntersectBoundary(_boundaryQT, cellBounds.MinX, cellBounds.MinY, cellBounds.MaxX,
                                            cellBounds.MinY) OrElse
                   SegmentIntersectBoundary(_boundaryQT, cellBounds.MaxX, cellBounds.MinY, cellBounds.MaxX,
                                            cellBounds.MaxY) OrElse
                   SegmentIntersectBoundary(_boundaryQT, cellBounds.MaxX, cellBounds.MaxY, cellBounds.MinX,
                                            cellBounds.MaxY) OrElse
                   SegmentIntersectBoundary(_boundaryQT, cellBounds.MinX, cellBounds.MaxY, cellBounds.MinX,
                                            cellBounds.MinY) Then
                    ' A cell with any edge meeting the boundary or a hole edge is marked 0,
                    ' meaning segments over it need exact tests.
                    _boundaryCache(i, j) = 0
                    Continue For
                End If

                'Check for completely inside or outside boundary
                If PointInsidePolyWithHoles(_boundary, _holes, cellBounds.Midpoint) Then
                    _boundaryCache(i, j) = 1
                Else
                    _boundaryCache(i, j) = -1
                End If
            Next
        Next
    End Sub

    ''' <summary>
    ''' Convenience function to record a segment if either points is inside the boundary
    ''' </summary>
    ''' <param name="v0x">X coordinate of segment start point</param>
    ''' <param name="v0y">Y coordinate of segment start point</param>
    ''' <param name="v1x">X coordinate of segment end point</param>
    ''' <param name="v1y">Y coordinate of segment end point</param>
    ''' <param name="maxVertices">Maximum vertices, set at polygon count of the surface</param>
    ''' <param name="vertexList">List of vertices</param>
    ''' <param name="vertexQT">KDTree of vertices</param>
    ''' <param name="boundaryList">List of boundary splits</param>
    ''' <param name="segmentList">List of crop boundary segments</param>
    Private Sub AddSegmentHelper(v0x As Double, v0y As Double, v1x As Double, v1y As Double, maxVertices As Integer,
                                 vertexList As Polygon2d, vertexQT As IntegerKDTree2D,
                                 boundaryList As Dictionary(Of Decimal, Segment),
                                 segmentList As Dictionary(Of Decimal, Segment))
        'Do not add segment unless it lies inside the boundary
        If segmentList IsNot Nothing Then
            ' A Nothing segmentList marks a sidewall segment. Such segments skip this filter and
            ' are always recorded in boundaryList.
            Dim segminx As Double = Math.Min(v0x, v1x)
            Dim segmaxx As Double = Math.Max(v0x, v1x)
            Dim segminy As Double = Math.Min(v0y, v1y)
            Dim segmaxy As Double = Math.Max(v0y, v1y)
            ' Cell indices are computed against the padded box. With a padded X range of -4 to
            ' 104, a segment spanning x 10 to 30 gives floor(25*14/108) = 3 and floor(25*34/108) =
            ' 7, so cells 3 to 7 are checked.
            Dim bbMinIndexX As Integer = Math.Floor(25 * (segminx - _boundaryBB.MinX) / _boundaryBB.DeltaX)
            Dim bbMaxIndexX As Integer = Math.Floor(25 * (segmaxx - _boundaryBB.MinX) / _boundaryBB.DeltaX)
            Dim bbMinIndexY As Integer = Math.Floor(25 * (segminy - _boundaryBB.MinY) / _boundaryBB.DeltaY)
            Dim bbMaxIndexY As Integer = Math.Floor(25 * (segmaxy - _boundaryBB.MinY) / _boundaryBB.DeltaY)

            Dim partiallyInBoundary As Boolean = True
            Dim completelyInBoundary As Boolean = True

            ' Indices are clamped to the table. A segment lying wholly past the padded box yields
            ' an empty range, so both flags stay True and the segment is dropped as outside.
            For j As Integer = Math.Max(0, bbMinIndexY) To Math.Min(24, bbMaxIndexY)
                For i As Integer = Math.Max(0, bbMinIndexX) To Math.Min(24, bbMaxIndexX)
                    If _boundaryCache(i, j) >= 0 Then completelyInBoundary = False
                    If _boundaryCache(i, j) <= 0 Then partiallyInBoundary = False
                Next
            Next

            ' completelyInBoundary stays True only when every overlapped cell is -1 (outside), and
            ' the segment is dropped. partiallyInBoundary stays True only when every cell is 1
            ' (inside), and the segment is kept without further tests. For mixed cells, the
            ' segment is dropped if it crosses the boundary or its midpoint is outside the
            ' boundary polygon or inside a hole; a midpoint on an edge counts as outside.
            If completelyInBoundary OrElse
               (Not partiallyInBoundary AndAlso
                (Miscellaneous.SegmentIntersectBoundary(_boundaryQT, v0x, v0y, v1x, v1y) OrElse
                 Not _boundary.PointInsidePolygon((v0x + v1x) / 2.0, (v0y + v1y) / 2.0) OrElse
                 _holes.Any(Function(hole) hole.PointInsidePolygonIncludeBoundary((v0x + v1x) / 2.0, (v0y + v1y) / 2.0)))) Then Exit Sub
        End If

        Dim newSegment As Segment = Nothing
        Dim i0x As Double
        Dim i0y As Double
        Dim i1x As Double
        Dim i1y As Double

        ' A vertex is reused when the nearest stored vertex is closer than 0.001 (squared distance
        ' below 0.000001). Otherwise it gets the next index and goes into both the tree and the
        ' list, keeping list position and tree payload equal. FindNearest writes newSegment.i0
        ' directly, so a rejected match is overwritten here.
        If vertexQT.FindNearest(v0x, v0y, i0x, i0y, newSegment.i0) = False OrElse
                (v0x - i0x) * (v0x - i0x) + (v0y - i0y) * (v0y - i0y) >= 0.000001 Then
            newSegment.i0 = vertexList.Count
            Call vertexQT.InsertNode(v0x, v0y, newSegment.i0)
            Call vertexList.Add(New Vector2d(v0x, v0y))
        End If

        If vertexQT.FindNearest(v1x, v1y, i1x, i1y, newSegment.i1) = False OrElse
                (v1x - i1x) * (v1x - i1x) + (v1y - i1y) * (v1y - i1y) >= 0.000001 Then
            newSegment.i1 = vertexList.Count
            Call vertexQT.InsertNode(v1x, v1y, newSegment.i1)
            Call vertexList.Add(New Vector2d(v1x, v1y))
        End If

        ' Decimal avoids Integer overflow in the product. The key is unique while i1 stays below
        ' maxVertices, and it is directional: with maxVertices 1000, (3, 7) gives 3007 but (7, 3)
        ' gives 7003.
        Dim key As Decimal = CDec(maxVertices) * newSegment.i0 + newSegment.i1

        ' A surface segment is not added if it is already recorded as a boundary segment or was
        ' seen before. Boundary segments are checked only against boundaryList.
        If segmentList IsNot Nothing Then
            If boundaryList.ContainsKey(key) = False AndAlso segmentList.ContainsKey(key) = False Then _
                Call segmentList.Add(key, newSegment)
        ElseIf boundaryList.ContainsKey(key) = False Then
            Call boundaryList.Add(key, newSegment)
        End If
    End Sub

    ''' <summary>
    ''' Crops a surface with the boundary of the calculator.  Vertices
    ''' and indices are populated with the resulting surface mesh
    ''' </summary>
    Public Function CropSurfaceWithBoundary(surface As GeometryNodeKeyData, bbMin As Double,
                                            ByRef vertices As Polygon3d,
                                            ByRef indices As List(Of Integer)) As Double
        ' Both segment kinds add their vertices to boundaryVertices, so indices in boundaryList
        ' and segmentList refer to the same list.
        Dim boundaryVertices As New Polygon2d
        Dim boundaryList As New Dictionary(Of Decimal, Segment)
        Dim segmentList As New Dictionary(Of Decimal, Segment)

        'Count up number of vertices
        Dim maxVertices As Integer = 0

        ' maxVertices bounds the number of distinct vertices, since every vertex comes from a
        ' sidewall point or a surface point or grid node and close duplicates are merged.
        For Each profile In _sidewalls
            maxVertices += profile.Count
        Next

        ' Nodes other than meshes are sized, and later walked, as grids of GridXCurrent by
        ' GridYCurrent nodes.
        If surface.GeometryNode IsNot Nothing Then
            If surface.GeometryNode.DataType = GeometryNode.GEOMETRY_DATA_TYPE.MESH Then
                maxVertices += surface.GeometryNode.PointsCurrent.Count
            Else
                maxVertices += surface.GeometryNode.GridXCurrent.Count * surface.GeometryNode.GridYCurrent.Count
            End If
        End If

        ' The tree only merges nearby vertices while segments are collected, and it is released
        ' before triangulation.
        Using vertexQT As New IntegerKDTree2D
            'Iterate through boundary profiles and add them to lists
            For Each profile In _sidewalls
                For i As Integer = 0 To profile.Count - 1
                    Call AddSegmentHelper(profile(i).X, profile(i).Y, profile((i + 1) Mod profile.Count).X,
                                          profile((i + 1) Mod profile.Count).Y, maxVertices, boundaryVertices,
                                          vertexQT, boundaryList, Nothing)
                Next
            Next

            'Add surface geometry as boundary
            If surface.GeometryNode IsNot Nothing Then
                Dim node As GeometryNode = surface.GeometryNode

                If node.DataType = GeometryNode.GEOMETRY_DATA_TYPE.MESH Then
                    If node.IsIndexedMesh Then
                        ' Indexed meshes read corner indices three at a time from MeshCurrent; the
                        ' loop bound ignores a trailing incomplete triple.
                        For j As Integer = 0 To node.MeshCurrent.Count - 3 Step 3
                            Dim p1 As Vector3d = node.PointsCurrent(node.MeshCurrent(j))
                            Dim p2 As Vector3d = node.PointsCurrent(node.MeshCurrent(j + 1))
                            Dim p3 As Vector3d = node.PointsCurrent(node.MeshCurrent(j + 2))
                            Call AddSegmentHelper(p1.X, p1.Y, p2.X, p2.Y, maxVertices, boundaryVertices, vertexQT,
                                                  boundaryList, segmentList)
                            Call AddSegmentHelper(p2.X, p2.Y, p3.X, p3.Y, maxVertices, boundaryVertices, vertexQT,
                                                  boundaryList, segmentList)
                            Call AddSegmentHelper(p3.X, p3.Y, p1.X, p1.Y, maxVertices, boundaryVertices, vertexQT,
                                                  boundaryList, segmentList)
                        Next
                    Else
                        ' Unindexed meshes store each triangle as three consecutive points.
                        For j As Integer = 0 To node.PointsCurrent.Count - 3 Step 3
                            Dim p1 As Vector3d = node.PointsCurrent(j)
                            Dim p2 As Vector3d = node.PointsCurrent(j + 1)
                            Dim p3 As Vector3d = node.PointsCurrent(j + 2)
                            Call AddSegmentHelper(p1.X, p1.Y, p2.X, p2.Y, maxVertices, boundaryVertices, vertexQT,
                                                  boundaryList, segmentList)
                            Call AddSegmentHelper(p2.X, p2.Y, p3.X, p3.Y, maxVertices, boundaryVertices, vertexQT,
                                                  boundaryList, segmentList)
                            Call AddSegmentHelper(p3.X, p3.Y, p1.X, p1.Y, maxVertices, boundaryVertices, vertexQT,
                                                  boundaryList, segmentList)
                        Next
                    End If
                Else
                    ' Each grid node adds the segment to its right neighbour and the one to its
                    ' upper neighbour, so each edge between adjacent nodes is visited once. The
                    ' last column and the last row have no neighbour on that side.
                    For i As Integer = 0 To node.GridXCurrent.Count - 1
                        For j As Integer = 0 To node.GridYCurrent.Count - 1
                            Dim tx As Double = node.GridXCurrent(i)
                            Dim ty As Double = node.GridYCurrent(j)
                            If i < node.GridXCurrent.Count - 1 Then
                                Dim nx As Double = node.GridXCurrent(i + 1)
                                Call AddSegmentHelper(tx, ty, nx, ty, maxVertices, boundaryVertices, vertexQT,
                                                      boundaryList, segmentList)
                            End If

                            If j < node.GridYCurrent.Count - 1 Then
                                Dim ny As Double = node.GridYCurrent(j + 1)
                                Call AddSegmentHelper(tx, ty, tx, ny, maxVertices, boundaryVertices, vertexQT,
                                                      boundaryList, segmentList)
                            End If
                        Next
                    Next
                End If
            End If
        End Using

        'Set up triangulator and perform triangulation
        Dim triangulator As New TriangleInterfacer(boundaryVertices.ToPolygon3d(), TriangulationMode.Polygon,
                                                   TriangulationType.Road_Layer_Builder)

        ' Boundary segments and inner segments are passed as flat lists of index pairs, start then
        ' end.
        triangulator.BoundaryListIn = New List(Of Integer)(2 * boundaryList.Count)

        For Each bItem In boundaryList.Values
            triangulator.BoundaryListIn.AddRange({bItem.i0, bItem.i1})
        Next

        triangulator.SegmentsListIn = New List(Of Integer)(2 * segmentList.Count)

        For Each bItem In segmentList.Values
            triangulator.SegmentsListIn.AddRange({bItem.i0, bItem.i1})
        Next

        triangulator.Triangulate()

        ' The triangulator returns vertices with its own Z values; the loop below replaces each
        ' one so the mesh lies on the cropped surface.
        vertices = triangulator.GetMeshVertices3D()

        indices = triangulator.GetMeshIndexes()

        ' Replace points to original surface
        For Each pnt In vertices
            ' Every triangulated vertex, including boundary and crossing points, takes the surface
            ' height interpolated at its plan position, or the constant for a flat surface.
            If surface.GeometryNode IsNot Nothing Then
                pnt.Z = surface.GeometryNode.GetInterpolatedElevation(pnt.X, pnt.Y, False)
            Else
                pnt.Z = surface.Constant
            End If
        Next

        Return 0
    End Function

End Class
End Namespace
