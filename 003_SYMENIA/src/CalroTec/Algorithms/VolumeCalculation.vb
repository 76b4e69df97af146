' Computes the volume of each layer between stacked elevation surfaces inside region polygons with
' holes, and builds each layer's cropped top and bottom meshes and side-wall data.
' CalculateVolumeData creates one data block per layer and clipped region and runs
' CalculateLayerMesh for each block on its own task, holding read locks on the surfaces. It then
' derives each volume and merges blocks that share a layer and an unclipped region.
' CalculateLayerMesh rasterizes the region into a coarse cell cache with BuildBoundaryCache.
' CropSurfaceWithBoundary then keeps, drops or clips each surface triangle by that cache and sums
' prism volumes down to a base elevation. Triangles that straddle the boundary are cut with
' Clipper set operations; a second routine splits a single triangle along the boundary by
' constrained triangulation.
Imports System.Threading
Imports SYMENIA.CalroTec
Imports SYMENIA.CalroTec.Geometry
Imports SYMENIA.CalroTec.Utilities
Imports SYMENIA.SYMENIAEntities
Imports SYMENIA.SYMENIAUtilities.Geometry
Imports SYMENIA.CalroTec.Extensions
Imports Triangulation
Imports SYMENIA.SYMENIAUtilities.Miscelllaneous
Imports SYMENIA.CalroTec.Algorithms.Triangulation
Imports SYMENIA.CalroTec.Algorithms.Clipper

Namespace CalroTec.Algorithms
''' <summary>
''' Has only Shared members and no fields, so nothing is kept between calls; each method works only
''' on the data passed to it.
''' </summary>
Public Class VolumeCalculation

    ''' <summary>
    ''' Builds a list for each region edge: the start vertex, then the points where that edge
    ''' crosses the grid lines or mesh triangles of every variable surface. Each entry holds one
    ''' elevation per surface, in the order of the surfaces array.
    ''' </summary>
    Private Shared Function CalculateRegionSurfaceIntersection(region As Polygon2d, surfaces() As GeometryNodeKeyData) As List(Of Elevationd)

        Dim _r As New List(Of Elevationd)

        ' Walks the ring as closed: the Mod makes the last vertex pair with vertex 0, so an
        ' n-vertex region yields n edges.
        For p1 = 0 To region.Count - 1

            Dim pt1 = region(p1)
            Dim pt2 = region(CInt((p1 + 1) Mod region.Count))
            Dim elevation As New Elevationd(pt1, surfaces.Length)

            ' Region vertices are flagged and numbered with their ring position, so they can be
            ' told apart from the crossing points appended after them.
            elevation.IsRegionPoint = True
            elevation.RegionPointID = p1
            _r.Add(elevation)

            ' One collector per edge, shared by all surfaces, so crossings from every variable
            ' surface on this edge end up in one result set.
            Dim pointResults As New CytaDex.GeometryTree.SegmentIntersections

            For s = 0 To surfaces.Length - 1

                ' A surface without a geometry node is flat, so its constant is written directly
                ' as the vertex elevation.
                If surfaces(s).GeometryNode Is Nothing Then
                    elevation.E(s) = surfaces(s).Constant
                Else

                    '*** If the surface is variable elevation ***
                    Dim geomNode = surfaces(s).GeometryNode

                    Select Case geomNode.DataType
                        Case GeometryNode.GEOMETRY_DATA_TYPE.GRID

                            ' These indices bound the grid-line loops below, taken from the
                            ' segment's X and Y spans so that only grid lines near this edge are
                            ' tested.
                            Dim minXIndex As Integer = VolumeCalculationV2.GetCeilingIndex(Math.Min(pt1.X, pt2.X), geomNode.GridXCurrent)
                            Dim maxXIndex As Integer = VolumeCalculationV2.GetFloorIndex(Math.Max(pt1.X, pt2.X), geomNode.GridXCurrent)
                            Dim minYIndex As Integer = VolumeCalculationV2.GetCeilingIndex(Math.Min(pt1.Y, pt2.Y), geomNode.GridYCurrent)
                            Dim maxYIndex As Integer = VolumeCalculationV2.GetFloorIndex(Math.Max(pt1.Y, pt2.Y), geomNode.GridYCurrent)

                            If pt1.X <> pt2.X Then

                                Dim mDivCoord As Double = (pt2.Y - pt1.Y) / (pt2.X - pt1.X)

                                For iX = minXIndex To maxXIndex

                                    Dim ptX = geomNode.GridXCurrent(iX)
                                    Dim projPT = mDivCoord * (ptX - pt1.X) + pt1.Y
                                    Dim pointResult As New Vec2(geomNode.GridXCurrent(iX), projPT)

                                    pointResults.AddPointToResult(pt1.ToVec2, pt2.ToVec2, pointResult)

                                Next

                            End If

                            ' The same projection with X and Y swapped: finds where the edge meets
                            ' each horizontal grid line, and skips horizontal edges.
                            If pt1.Y <> pt2.Y Then

                                Dim mDivCoord As Double = (pt2.X - pt1.X) / (pt2.Y - pt1.Y)

                                For iY = minYIndex To maxYIndex

                                    Dim ptY = geomNode.GridYCurrent(iY)
                                    Dim projPT = mDivCoord * (ptY - pt1.Y) + pt1.X
                                    Dim pointResult As New Vec2(projPT, geomNode.GridYCurrent(iY))

                                    pointResults.AddPointToResult(pt1.ToVec2, pt2.ToVec2, pointResult)

                                Next

                            End If


                        Case GeometryNode.GEOMETRY_DATA_TYPE.MESH

                            ' For triangulated surfaces, the cell tree adds the points where the
                            ' edge crosses triangle edges into the same collector.
                            geomNode.cellTree.GetSegmentTriangleIntersections(pt1.ToVec2, pt2.ToVec2, pointResults)

                    End Select

                End If

            Next

            Dim srfCnt As Integer = surfaces.Length

            ' The crossings follow their edge's start vertex, so the list stays grouped edge by
            ' edge around the ring.
            For Each pr In pointResults.GetManagedResult
                _r.Add(New Elevationd(New Vector2d(pr), srfCnt))
            Next

        Next

        ' Any elevation still NaN after the edge loop, for example on an added crossing point, is
        ' filled from the surface constant or by interpolating the surface at that XY.
        For i = 0 To _r.Count - 1
            For j = 0 To _r(i).NE - 1
                If Double.IsNaN(_r(i).E(j)) Then
                    If surfaces(j).GeometryNode Is Nothing Then
                        _r(i).E(j) = surfaces(j).Constant
                    Else
                        _r(i).E(j) = surfaces(j).GeometryNode.GetInterpolatedElevation(_r(i).X, _r(i).Y, False)
                    End If
                End If
            Next
        Next

        Return _r

    End Function


    ''' <summary>
    ''' Adds one constraint segment from c0 to c1 to the triangulation input. An endpoint that lies
    ''' within the merge distance of an existing point reuses that point's index; otherwise it is
    ''' appended to triangulatedPoints and inserted into the KD tree under its new index. When an
    ''' origin and a dictionary are given, the endpoint's index is also stored, keyed by its
    ''' distance from that triangle vertex, so each triangle edge's split points can later be read
    ''' in order along the edge.
    ''' </summary>
    Private Shared Sub AddNewConstraint(c0 As Vector2d, c1 As Vector2d, triangulatedPoints As Polygon2d, constraints As List(Of Integer), kdPoints As CytaDex.IntegerKDTree2D, mergeDistanceSq As Double,
                                        Optional c0Origin As Vector2d = Nothing, Optional c1Origin As Vector2d = Nothing, Optional c0Constraints As SortedDictionary(Of Double, Integer) = Nothing, Optional c1Constraints As SortedDictionary(Of Double, Integer) = Nothing)

        Dim nearestX0 As Double
        Dim nearestY0 As Double
        Dim nearestInd0 As Integer
        kdPoints.FindNearest(c0.X, c0.Y, nearestX0, nearestY0, nearestInd0)
        Dim d As Double = c0.DistanceTo(nearestX0, nearestY0)


        ' Squared distances are compared so no square root of the threshold is needed; a point
        ' exactly at the threshold counts as new.
        If d * d >= mergeDistanceSq Then
            kdPoints.InsertNode(c0.X, c0.Y, triangulatedPoints.Count)
            nearestInd0 = triangulatedPoints.Count
            triangulatedPoints.Add(c0)
        End If

        ' A second point at exactly the same distance along the edge is not recorded again, so
        ' each edge position maps to one index.
        If c0Origin IsNot Nothing AndAlso c0Constraints IsNot Nothing Then
            If Not c0Constraints.ContainsKey(c0Origin.DistanceTo(c0)) Then
                c0Constraints.Add(c0Origin.DistanceTo(c0), nearestInd0)
            End If
        End If

        Dim nearestX1 As Double
        Dim nearestY1 As Double
        Dim nearestInd1 As Integer
        kdPoints.FindNearest(c1.X, c1.Y, nearestX1, nearestY1, nearestInd1)

        Dim d1 As Double = c1.DistanceTo(nearestX1, nearestY1)
        If d1 * d1 >= mergeDistanceSq Then
            kdPoints.InsertNode(c1.X, c1.Y, triangulatedPoints.Count)
            nearestInd1 = triangulatedPoints.Count
            triangulatedPoints.Add(c1)
        End If

        If c1Origin IsNot Nothing AndAlso c1Constraints IsNot Nothing Then
            If Not c1Constraints.ContainsKey(c1Origin.DistanceTo(c1)) Then
                c1Constraints.Add(c1Origin.DistanceTo(c1), nearestInd1)
            End If
        End If
        ' Constraints are stored as flat index pairs, two entries per segment.
        constraints.AddRange({nearestInd0, nearestInd1})

    End Sub

    ''' <summary>
    ''' Cuts the triangle p0-p1-p2 with every edge of polygon and records the part of each edge that
    ''' lies inside the triangle as a constraint segment. Endpoints that land on triangle edges are
    ''' also registered in that edge's dictionary (01, 12, 20) for the boundary walk in
    ''' GetTriangleIntersectionV2.
    ''' </summary>
    Private Shared Sub IntersectPolygon2D(p0 As Vector2d, p1 As Vector2d, p2 As Vector2d, polygon As Polygon2d,
                                          triangulatedPoints As Polygon2d, constraints01 As SortedDictionary(Of Double, Integer), constraints12 As SortedDictionary(Of Double, Integer),
                                          constraints20 As SortedDictionary(Of Double, Integer), constraints As List(Of Integer), kdPoints As CytaDex.IntegerKDTree2D, mergeDistance As Double)


        ' Twice the squared distance, that is, the squared diagonal of a mergeDistance square.
        ' With mergeDistance 0.01 this is 0.0002, so points closer than about 0.0141 merge.
        Dim mergeDistanceSq As Double = mergeDistance * mergeDistance + mergeDistance * mergeDistance

        For i = 0 To polygon.Count - 1

            Dim ip1 As Vector2d = polygon(i)
            Dim ip2 As Vector2d = polygon((i + 1) Mod polygon.Count)

            Dim ipc01 As Vector2d = Miscellaneous.LineSegmentLineSegment2DIntersection(ip1, ip2, p0, p1)
            Dim ipc12 As Vector2d = Miscellaneous.LineSegmentLineSegment2DIntersection(ip1, ip2, p1, p2)
            Dim ipc20 As Vector2d = Miscellaneous.LineSegmentLineSegment2DIntersection(ip1, ip2, p2, p0)

            ' The polygon edge crosses two triangle edges at distinct points, so it passes right
            ' through the triangle and the chord between the crossings is the constraint. When it
            ' meets all three (through a vertex), the first matching pair in this order wins.
            If ipc01 IsNot Nothing AndAlso ipc12 IsNot Nothing AndAlso Not ipc01.EquivalentTo(ipc12, 3) Then

                AddNewConstraint(ipc01, ipc12, triangulatedPoints, constraints, kdPoints, mergeDistanceSq, p0, p1, constraints01, constraints12)

            ElseIf ipc12 IsNot Nothing AndAlso ipc20 IsNot Nothing AndAlso Not ipc12.EquivalentTo(ipc20, 3) Then

                AddNewConstraint(ipc12, ipc20, triangulatedPoints, constraints, kdPoints, mergeDistanceSq, p1, p2, constraints12, constraints20)

            ElseIf ipc20 IsNot Nothing AndAlso ipc01 IsNot Nothing AndAlso Not ipc20.EquivalentTo(ipc01, 3) Then

                AddNewConstraint(ipc20, ipc01, triangulatedPoints, constraints, kdPoints, mergeDistanceSq, p2, p0, constraints20, constraints01)

            ElseIf ipc01 IsNot Nothing Then

                ' Only one triangle edge is crossed, so one polygon endpoint lies inside the
                ' triangle. The constraint runs from that endpoint to the crossing, and only the
                ' crossing is recorded on the edge dictionary, keyed from that edge's start
                ' vertex.
                If ip1.IsInsideTriangleIncludeBoundary(p0, p1, p2) AndAlso Not ipc01.EquivalentTo(ip1, 3) Then
                    AddNewConstraint(ip1, ipc01, triangulatedPoints, constraints, kdPoints, mergeDistanceSq, Nothing, p0, Nothing, constraints01)
                ElseIf ip2.IsInsideTriangleIncludeBoundary(p0, p1, p2) AndAlso Not ipc01.EquivalentTo(ip2, 3) Then
                    AddNewConstraint(ip2, ipc01, triangulatedPoints, constraints, kdPoints, mergeDistanceSq, Nothing, p0, Nothing, constraints01)
                End If

            ElseIf ipc12 IsNot Nothing Then

                If ip1.IsInsideTriangleIncludeBoundary(p0, p1, p2) AndAlso Not ipc12.EquivalentTo(ip1, 3) Then
                    AddNewConstraint(ip1, ipc12, triangulatedPoints, constraints, kdPoints, mergeDistanceSq, Nothing, p1, Nothing, constraints12)
                ElseIf ip2.IsInsideTriangleIncludeBoundary(p0, p1, p2) AndAlso Not ipc12.EquivalentTo(ip2, 3) Then
                    AddNewConstraint(ip2, ipc12, triangulatedPoints, constraints, kdPoints, mergeDistanceSq, Nothing, p1, Nothing, constraints12)
                End If

            ElseIf ipc20 IsNot Nothing Then

                If ip1.IsInsideTriangleIncludeBoundary(p0, p1, p2) AndAlso Not ipc20.EquivalentTo(ip1, 3) Then
                    AddNewConstraint(ip1, ipc20, triangulatedPoints, constraints, kdPoints, mergeDistanceSq, Nothing, p2, Nothing, constraints20)
                ElseIf ip2.IsInsideTriangleIncludeBoundary(p0, p1, p2) AndAlso Not ipc20.EquivalentTo(ip2, 3) Then
                    AddNewConstraint(ip2, ipc20, triangulatedPoints, constraints, kdPoints, mergeDistanceSq, Nothing, p2, Nothing, constraints20)
                End If

            Else

                ' No crossing: the edge is either wholly inside the triangle, and added as is, or
                ' wholly outside, and ignored.
                If ip1.IsInsideTriangleIncludeBoundary(p0, p1, p2) AndAlso ip2.IsInsideTriangleIncludeBoundary(p0, p1, p2) Then

                    AddNewConstraint(ip1, ip2, triangulatedPoints, constraints, kdPoints, mergeDistanceSq)

                End If

            End If

        Next

    End Sub

    ''' <summary>
    ''' Judges a sub-triangle by its centroid alone: kept when the centroid is inside the boundary
    ''' and outside every hole. For a convex piece the centroid is interior, so it is not confused
    ''' by shared edges.
    ''' </summary>
    Private Shared Function IsValidIntersectionTriangle(p0 As Vector2d, p1 As Vector2d, p2 As Vector2d, boundary As Polygon2d, holes As List(Of Polygon2d)) As Boolean

        Dim ptIn = (p0 + p1 + p2) / 3.0

        If holes IsNot Nothing Then
            For Each hole In holes
                If hole.PointInside(ptIn) Then Return False
            Next
        End If

        If Not boundary.PointInside(ptIn) Then Return False

        Return True

    End Function

    ''' <summary>
    ''' Splits one triangle along the boundary and holes by constrained triangulation and returns
    ''' the pieces inside the region as a flat vertex list, three per triangle. The triangle's own
    ''' vertices sit at indices 0, 1 and 2 of the point list, and every added point takes the next
    ''' index. Returns Nothing when two triangle vertices nearly coincide.
    ''' </summary>
    Private Shared Function GetTriangleIntersectionV2(p0 As Vector2d, p1 As Vector2d, p2 As Vector2d,
                                                                     boundary As Polygon2d, holes As List(Of Polygon2d), mergeDistance As Double) As PartitionedArray(Of Vector2d)

        Dim polygon As New Polygon2d() From {p0, p1, p2}

        Dim constraints01 As New SortedDictionary(Of Double, Integer)
        Dim constraints12 As New SortedDictionary(Of Double, Integer)
        Dim constraints20 As New SortedDictionary(Of Double, Integer)

        Dim triBb As New BoundingBox2d({p0, p1, p2})
        triBb.IncreaseByPercent(5.0)

        Using kdPoints As New CytaDex.IntegerKDTree2D

            For i = 0 To polygon.Count - 1
                Dim px As Double
                Dim py As Double
                Dim pi As Integer = 0
                If kdPoints.FindNearest(polygon(i).X, polygon(i).Y, px, py, pi) Then
                    ' A vertex within 0.0009 of an earlier one means the triangle is degenerate,
                    ' so no result is built.
                    If polygon(i).DistanceTo(px, py) < 0.0009 Then
                        Return Nothing
                    End If
                End If
                kdPoints.InsertNode(polygon(i).X, polygon(i).Y, i)
            Next

            ' Boundary and hole vertices lying in the triangle become triangulation points. The 5%
            ' enlarged box is a cheap filter applied before the exact in-triangle test.
            AddBoundaryPointsToKDTree(p0, p1, p2, boundary, kdPoints, polygon, triBb)

            If holes IsNot Nothing Then
                For Each _p In holes
                    AddBoundaryPointsToKDTree(p0, p1, p2, _p, kdPoints, polygon, triBb)
                Next
            End If

            Dim constraints As New List(Of Integer)

            ' Boundary edges go in first, then each hole, all sharing the same point list, KD tree
            ' and edge dictionaries, so a point shared by two polygons gets one index.
            IntersectPolygon2D(p0, p1, p2, boundary, polygon, constraints01, constraints12, constraints20, constraints, kdPoints, mergeDistance)
            If holes IsNot Nothing Then
                For Each hole In holes
                    IntersectPolygon2D(p0, p1, p2, hole, polygon, constraints01, constraints12, constraints20, constraints, kdPoints, mergeDistance)
                Next
            End If

            Dim pii As Integer = -1
            Dim constraintBoundary As New List(Of Integer)

            pii = -1
            ' Builds the triangle's outline as an index ring: split points of edge 0-1 in distance
            ' order from p0, then vertex 1, edge 1-2, vertex 2, then edge 2-0. A first entry equal
            ' to the edge's start vertex and a last entry equal to its end vertex are dropped,
            ' because those vertices are already in the ring. For example, {0→0, 2.5→5, 4.0→1} on
            ' edge 0-1 contributes only 5.
            For Each ci In constraints01.Values
                pii += 1
                If pii = 0 Then
                    If ci <> 0 AndAlso (constraints01.Count > 1 OrElse ci <> 1) Then constraintBoundary.Add(ci)
                Else
                    If pii = constraints01.Count - 1 Then
                        If ci <> 1 Then constraintBoundary.Add(ci)
                    Else
                        constraintBoundary.Add(ci)
                    End If
                End If
            Next
            constraintBoundary.Add(1)
            pii = -1
            For Each ci In constraints12.Values
                pii += 1
                If pii = 0 Then
                    If ci <> 1 AndAlso (constraints12.Count > 1 OrElse ci <> 2) Then constraintBoundary.Add(ci)
                Else
                    If pii = constraints12.Count - 1 Then
                        If ci <> 2 Then constraintBoundary.Add(ci)
                    Else
                        constraintBoundary.Add(ci)
                    End If
                End If
            Next
            constraintBoundary.Add(2)
            pii = -1
            For Each ci In constraints20.Values
                pii += 1
                If pii = 0 Then
                    If ci <> 2 AndAlso (constraints20.Count > 1 OrElse ci <> 0) Then constraintBoundary.Add(ci)
                Else
                    If pii = constraints20.Count - 1 Then
                        If ci <> 0 Then constraintBoundary.Add(ci)
                    Else
                        constraintBoundary.Add(ci)
                    End If
                End If
            Next

            ' Turns the ring into closed segment pairs by doubling each entry between a leading
            ' and a trailing 0. A ring of [5,1,2] becomes 0,5,5,1,1,2,2,0, that is, segments
            ' (0,5), (5,1), (1,2) and (2,0).
            Dim constraintsNew As New List(Of Integer)
            constraintsNew.Add(0)
            For Each c In constraintBoundary
                constraintsNew.Add(c)
                constraintsNew.Add(c)
            Next
            constraintsNew.Add(0)

            Dim r As New PartitionedArray(Of Vector2d)

            ' No point was added and no constraint was found, so the ring is just 0,1,1,2,2,0 and
            ' the triangle is either wholly in or wholly out; the centroid test decides without
            ' triangulating.
            If polygon.Count = 3 AndAlso constraintsNew.Count = 6 AndAlso constraints.Count = 0 Then

                If IsValidIntersectionTriangle(polygon(0), polygon(1), polygon(2), boundary, holes) Then
                    r.AddRange({polygon(0), polygon(1), polygon(2)})
                End If

                Return r

            Else

                Dim pl As Polygon3d = polygon.ToPolygon3d

                ' The outline is passed as the boundary and the interior cuts as extra segments,
                ' so the triangulation follows the region edges and every piece lies entirely on
                ' one side.
                Dim tri As New TriangleInterfacer(pl, TriangulationMode.Polygon, TriangulationType.Road_Layer_Builder) With {.BoundaryListIn = constraintsNew, .SegmentsListIn = constraints}
                tri.Triangulate()

                Dim uxmesh = tri.GetMeshIndexes
                ' Subtracting 2 keeps i+2 in range, so a trailing partial triple is never read.
                Dim uxCnt As Integer = uxmesh.Count - 2

                ' Build and add result using just the indexes
                For i = 0 To uxCnt Step 3
                    Dim pt0 = polygon(uxmesh(i))
                    Dim pt1 = polygon(uxmesh(i + 1))
                    Dim pt2 = polygon(uxmesh(i + 2))

                    If IsValidIntersectionTriangle(pt0, pt1, pt2, boundary, holes) Then
                        r.AddRange({pt0, pt1, pt2})
                    End If

                Next
                uxmesh = Nothing

                Return r
            End If

        End Using

    End Function

    ''' <summary>
    ''' Inserts the polygon's vertices that lie inside or on the triangle into the KD tree and the
    ''' point list, under the index each takes in that list.
    ''' </summary>
    Private Shared Sub AddBoundaryPointsToKDTree(p0 As Vector2d, p1 As Vector2d, p2 As Vector2d, boundary As Polygon2d, kdPoints As CytaDex.IntegerKDTree2D, triangulatedPoints As Polygon2d, triBb As BoundingBox2d)

        For i = 0 To boundary.Count - 1
            Dim pt As Vector2d = boundary(i)
            If triBb.IsPointInBox(pt) Then
                Dim nearestX As Double
                Dim nearestY As Double
                Dim nearestInd As Integer
                kdPoints.FindNearest(pt.X, pt.Y, nearestX, nearestY, nearestInd)
                ' A vertex within 0.0011 of a point already present is skipped, so near-duplicates
                ' do not create tiny triangles.
                If pt.DistanceTo(nearestX, nearestY) < 0.0011 Then Continue For
                If pt.IsInsideTriangleIncludeBoundary(p0, p1, p2) Then
                    kdPoints.InsertNode(pt.X, pt.Y, triangulatedPoints.Count)
                    triangulatedPoints.Add(pt)
                End If
            End If
        Next

    End Sub

    ''' <summary>
    ''' Returns the parts of the triangle that lie outside the region, as triangulated vertex
    ''' triples.
    ''' </summary>
    Private Shared Function GetTriangleIntersectionInverted(triangle As Polygon2d, boundary As Polygon2d, holes As List(Of Polygon2d)) As List(Of Vector2d)
        Dim boundaryPoly As New Polygons.SimplePolygon2D()
        boundaryPoly.polygon = boundary
        boundaryPoly.holes = holes

        ' With even-odd filling, the boundary together with its holes covers only the ring area.
        ' The difference therefore keeps the triangle parts outside the boundary and those inside
        ' holes.
        Dim clip As New Clipper2D(False, PolyFillType.pftEvenOdd, PolyFillType.pftEvenOdd)
        clip.Subjects.Add(triangle)
        clip.Clips.Add(boundary)
        If Not holes Is Nothing Then clip.Clips.AddRange(holes)

        Dim result = clip.TreeSetOperation(ClipType.ctDifference)
        Dim r As New List(Of Vector2d)

        For Each poly In result

            ' Pieces whose outer vertices all test inside the boundary are skipped; only pieces
            ' that reach outside it are meshed.
            Dim inside = isPolyInsideBoundary(boundary, poly)
            If Not inside Then
                Dim vl As New Polygon2d

                Polygons.PolygonToMesh(poly, vl, True)

                r.AddRange(vl)
            End If

        Next

        Return r
    End Function

    ''' <summary>
    ''' Returns the part of the triangle inside the boundary and outside the holes, triangulated
    ''' into a flat list of vertex triples.
    ''' </summary>
    Private Shared Function GetTriangleIntersectionClipper(triangle As Polygon2d, boundary As Polygon2d, holes As List(Of Polygon2d)) As List(Of Vector2d)
        Dim boundaryPoly As New Polygons.SimplePolygon2D()
        boundaryPoly.polygon = boundary
        boundaryPoly.holes = holes

        Dim clip As New Clipper2D(False, PolyFillType.pftEvenOdd, PolyFillType.pftEvenOdd)
        clip.Subjects.Add(triangle)
        clip.Clips.Add(boundary)
        If Not holes Is Nothing Then clip.Clips.AddRange(holes)

        Dim result = clip.TreeSetOperation(ClipType.ctIntersection)
        Dim r As New List(Of Vector2d)

        For Each poly In result

            Dim vl As New Polygon2d

            Polygons.PolygonToMesh(poly, vl, False)

            r.AddRange(vl)

        Next

        Return r
    End Function

    ''' <summary>
    ''' True only when every outer vertex of poly passes the inside test against the given polygon;
    ''' hole rings of poly are not checked.
    ''' </summary>
    Private Shared Function isPolyInsideBoundary(triangle As Polygon2d, poly As Polygons.SimplePolygon2D) As Boolean

        For Each pt In poly.polygon
            If Not triangle.PointInsidePolygon(pt) Then Return False
        Next

        Return True

    End Function

    ''' <summary>
    ''' Classifies one triangle against the cell cache. It returns clipped vertex triples when any
    ''' covered cell is crossed by the boundary. Otherwise it returns Nothing and sets inside when a
    ''' covered cell is on the kept side (inside the region, or outside it when invert is set).
    ''' Inside false with Nothing means the triangle is dropped.
    ''' </summary>
    Private Shared Function GetTriangleIntersection(boundaryCache As List(Of Byte), boundaryCacheSize As Integer, boundaryBB As BoundingBox2d, boundary As Polygon2d, holes As List(Of Polygon2d),
                                                          p0x As Double, p0y As Double, p1x As Double, p1y As Double, p2x As Double, p2y As Double, invert As Boolean, ByRef inside As Boolean) As List(Of Vector2d)

        Dim minX As Double = Math.Min(p0x, Math.Min(p1x, p2x))
        Dim maxX As Double = Math.Max(p0x, Math.Max(p1x, p2x))
        Dim minY As Double = Math.Min(p0y, Math.Min(p1y, p2y))
        Dim maxY As Double = Math.Max(p0y, Math.Max(p1y, p2y))

        ' A flat cache box would divide by zero in the index mapping below.
        If boundaryBB.DeltaX = 0.0 OrElse boundaryBB.DeltaY = 0.0 Then
            Return Nothing
        End If

        ' Maps the triangle's bounding box to cache columns and rows. With size 100, MinX 0,
        ' DeltaX 50 and X from 10 to 12.3, the columns are floor(20) to floor(24.6), that is 20 to
        ' 24.
        Dim minXInd As Integer = Math.Floor(boundaryCacheSize * (minX - boundaryBB.MinX) / boundaryBB.DeltaX)
        Dim maxXInd As Integer = Math.Floor(boundaryCacheSize * (maxX - boundaryBB.MinX) / boundaryBB.DeltaX)
        Dim minYInd As Integer = Math.Floor(boundaryCacheSize * (minY - boundaryBB.MinY) / boundaryBB.DeltaY)
        Dim maxYInd As Integer = Math.Floor(boundaryCacheSize * (maxY - boundaryBB.MinY) / boundaryBB.DeltaY)

        ' Clamping keeps indices inside the grid; a triangle wholly beyond the box gets an empty
        ' range and visits no cell.
        minXInd = Math.Max(0, minXInd)
        maxXInd = Math.Min(boundaryCacheSize - 1, maxXInd)
        minYInd = Math.Max(0, minYInd)
        maxYInd = Math.Min(boundaryCacheSize - 1, maxYInd)

        inside = False
        Dim anyUnclassified As Boolean = False

        For i = minYInd To maxYInd

            Dim ind0 As Integer = i * boundaryCacheSize

            For j = minXInd To maxXInd

                anyUnclassified = True

                Dim bc = boundaryCache(ind0 + j)
                ' One crossed cell is enough to need an exact clip, so the scan stops and Clipper
                ' does the rest.
                If bc = CellClassification.Intersected Then ' Cell is intersected

                    Dim t As New Polygon2d(New Double(,) {{p0x, p1x, p2x}, {p0y, p1y, p2y}})
                    inside = False
                    If invert Then
                        Return GetTriangleIntersectionInverted(t, boundary, holes)
                    Else
                        Return GetTriangleIntersectionClipper(t, boundary, holes)
                    End If

                Else
                    ' Classification codes ranked above Intersected count as inside for normal
                    ' cropping, and those below it count as inside when inverted. Cells are taken
                    ' over the triangle's bounding box, so one kept cell marks the whole triangle
                    ' as kept.
                    If Not invert AndAlso bc > CellClassification.Intersected OrElse invert AndAlso bc < CellClassification.Intersected Then
                        inside = True
                    End If
                End If

            Next

        Next

        ' No cell was visited, so the triangle lies off the cache entirely; only inverted cropping
        ' keeps it.
        If Not anyUnclassified Then
            If invert Then
                inside = True
            End If
        End If

        Return Nothing

    End Function

    ''' <summary>
    ''' Lifts clipped 2D vertices to 3D. A vertex within 0.001 of a point in the tree takes that
    ''' point's stored elevation; any other vertex is interpolated from the surface.
    ''' </summary>
    Private Shared Sub AddVerticesToMesh(gn As GeometryNode, mesh2d As List(Of Vector2d), mesh3d As Polygon3d, KDTree As CytaDex.DoubleKDTree2D)

        For Each vt In mesh2d

            Dim nearestX As Double
            Dim nearestY As Double
            Dim nearestZ As Double

            If KDTree.FindNearest(vt.X, vt.Y, nearestX, nearestY, nearestZ) Then

                If vt.DistanceTo(nearestX, nearestY) < 0.001 Then
                    mesh3d.Add(New Vector3d(vt.X, vt.Y, nearestZ))
                Else
                    mesh3d.Add(New Vector3d(vt.X, vt.Y, gn.GetInterpolatedElevation(vt.X, vt.Y, False)))
                End If

            Else
                mesh3d.Add(New Vector3d(vt.X, vt.Y, gn.GetInterpolatedElevation(vt.X, vt.Y, False)))
            End If

        Next

    End Sub

    ''' <summary>
    ''' Rasterizes the region into a size-by-size byte grid over boundaryBB, stored row by row with
    ''' cell (row i, column j) at i*size+j. Each cell is first classified by whether its centre lies
    ''' inside the region, then cells touched by boundary or hole edges are passed to
    ''' LineGridCrossings to be marked.
    ''' </summary>
    Public Shared Function BuildBoundaryCache(boundaryCacheSize As Integer, boundaryBB As BoundingBox2d, boundary As Polygon2d, holes As List(Of Polygon2d)) As List(Of Byte)

        Dim boundaryCache As New List(Of Byte)(boundaryCacheSize * boundaryCacheSize)
        Dim cellSizeX As Double = boundaryBB.DeltaX / boundaryCacheSize
        Dim cellSizeY As Double = boundaryBB.DeltaY / boundaryCacheSize

        'Initialize the boundary cache and fill the center cells 
        'Center cell is defined as cell whose center point lies within 
        'the boundary polygon
        'Implicitely the surrounding cells are classified as "OUTSIDE"
        boundaryCache.Capacity = boundaryCacheSize * boundaryCacheSize
        For i = 0 To boundaryCacheSize - 1
            For j = 0 To boundaryCacheSize - 1
                ' Row i runs along Y and column j along X; the +0.5 samples the cell centre.
                If Miscellaneous.PointInsidePolyWithHoles(boundary, holes, boundaryBB.MinX + (j + 0.5) * cellSizeX, boundaryBB.MinY + (i + 0.5) * cellSizeY) Then
                    boundaryCache.Add(CellClassification.Inside)
                Else
                    boundaryCache.Add(CellClassification.OutSide)
                End If
            Next
        Next


        'Mark cell crossing Boundary segment as intersecting
        Dim p0 As Integer = boundary.Count - 1

        Dim boundaryCacheSpacing = boundaryBB.Delta / boundaryCacheSize
        Dim boundaryCacheOrigin = boundaryBB.MinimumPoint

        ' p0 starts at the last vertex, so the closing edge from the last vertex to vertex 0 is
        ' marked first and each later pass handles edge (i-1, i).
        For i = 0 To boundary.Count - 1
            If cellSizeX <> 0.0 AndAlso cellSizeY <> 0.0 Then
                Miscellaneous.LineGridCrossings(New LineSegment2d With {.StartPoint = boundary(p0), .EndPoint = boundary(i)},
                                      boundaryCacheOrigin, boundaryCacheSize, boundaryCacheSize, boundaryCacheSpacing, boundaryCache, True)
                p0 = i
            End If
        Next

        If holes IsNot Nothing Then
            For Each hole In holes

                p0 = hole.Count - 1

                For i = 0 To hole.Count - 1
                    If cellSizeX <> 0.0 AndAlso cellSizeY <> 0.0 Then
                        Miscellaneous.LineGridCrossings(New LineSegment2d With {.StartPoint = hole(p0), .EndPoint = hole(i)},
                                          boundaryCacheOrigin, boundaryCacheSize, boundaryCacheSize, boundaryCacheSpacing, boundaryCache, True)
                        p0 = i
                    End If
                Next

            Next
        End If
        Return boundaryCache
    End Function


    ''' <summary>
    ''' Crops a surface to the region, or to its outside when invert is set, and returns the volume
    ''' under the result measured down to bbMin. The cropped mesh comes back through vertices and
    ''' indices, with indices as triangle triples. The cache must come from BuildBoundaryCache with
    ''' the same size, box, boundary and holes.
    ''' </summary>
    Public Shared Function CropSurfaceWithBoundary(boundaryCache As List(Of Byte), boundaryCacheSize As Integer, boundaryBB As BoundingBox2d,
                                                      surface As GeometryNodeKeyData, boundary As Polygon2d, holes As List(Of Polygon2d), bbMin As Double,
                                                      BoundaryAndHoleElevations As List(Of Vector3d), invert As Boolean, ByRef vertices As Polygon3d, ByRef indices As List(Of Integer), Optional fullIndexing As Boolean = False) As Double


        Dim tcn As GeometryNode = surface.GeometryNode
        ' A flat surface needs no cropping: the region polygon with its holes is triangulated,
        ' every vertex is set to the constant elevation, and equal vertices are merged before the
        ' volume is taken.
        If tcn Is Nothing Then

            Dim simplePoly As Polygons.SimplePolygon2D
            simplePoly.polygon = boundary
            simplePoly.holes = holes

            Dim pl As New Polygon2d

            Polygons.PolygonToMesh(simplePoly, pl, True)

            Dim pl3 As New Polygon3d(pl.Count)

            For Each pt2d In pl
                pl3.Add(New Vector3d(pt2d.X, pt2d.Y, surface.Constant))
            Next

            Miscellaneous.GetMeshNodesAndIndexes(pl3, vertices, indices, 1.0E-09)

            Return VolumeUnderMesh(vertices, indices, bbMin)

        End If

        ' Known boundary elevations are indexed by XY so clipped vertices on the boundary can
        ' reuse them instead of being interpolated.
        Dim SurfaceToVolKDTree As New CytaDex.DoubleKDTree2D
        If BoundaryAndHoleElevations IsNot Nothing Then
            For Each vt In BoundaryAndHoleElevations
                SurfaceToVolKDTree.InsertNode(vt.X, vt.Y, vt.Z)
            Next
        End If

        Dim bigIndices As New List(Of Integer)

        Dim isMeshDone As Boolean = True

        ' vertices and indices are filled with the full surface mesh; triangles that stay are kept
        ' in place and clipped pieces are appended later.
        tcn.AsMeshData(vertices, indices, False)

        Dim bigMeshVertices As Polygon3d = vertices
        Dim bigMeshEdges As List(Of Integer) = indices

        ' An empty mesh has no volume, and the arrays are returned as AsMeshData left them.
        If indices.IsNullOrEmpty() Then Return 0.0

        ' Each block covers 1500 index entries, that is 500 triangles. Because 1500 is a multiple
        ' of 3, no triangle is split across blocks. For 4500 indices nb is 3, and block 1 covers
        ' entries 1500 to 2999.
        Dim nb As Integer = Math.Ceiling(bigMeshEdges.Count / 1500)
        Dim blockVerticies(nb - 1) As Polygon3d
        Dim blockIndices(nb - 1) As List(Of Integer)

        Parallel.For(0, nb, New ParallelOptions() With {.MaxDegreeOfParallelism = System.Environment.ProcessorCount},
            Sub(block)

                Dim tStart As Integer = block * 1500
                Dim tFinnish As Integer = Math.Min((block + 1) * 1500, bigMeshEdges.Count) - 1

                blockVerticies(block) = New Polygon3d(Math.Min(1000, (tFinnish - tStart) \ 50))
                blockIndices(block) = New List(Of Integer)(Math.Min(1000, (tFinnish - tStart) \ 30))

                Dim blockIsMeshDone As Boolean = True

                ' Each block writes only its own slot in blockVerticies and blockIndices, so the
                ' blocks need no locking while triangles are processed.
                For g = tStart To tFinnish Step 3

                    If g + 2 < bigMeshEdges.Count Then

                        Dim p0 As Integer = bigMeshEdges(g)
                        Dim p1 As Integer = bigMeshEdges(g + 1)
                        Dim p2 As Integer = bigMeshEdges(g + 2)

                        If bigMeshVertices.Count > p0 AndAlso bigMeshVertices.Count > p1 AndAlso bigMeshVertices.Count > p2 Then
                            Dim p0c3 As Vector3d = bigMeshVertices(p0)
                            Dim p1c3 As Vector3d = bigMeshVertices(p1)
                            Dim p2c3 As Vector3d = bigMeshVertices(p2)

                            Dim inside As Boolean
                            Dim intersection As List(Of Vector2d) = GetTriangleIntersection(boundaryCache, boundaryCacheSize, boundaryBB, boundary, holes, p0c3.X, p0c3.Y, p1c3.X, p1c3.Y, p2c3.X, p2c3.Y, invert, inside)

                            ' Partly covered triangles contribute their clipped pieces as new
                            ' vertices. Wholly kept triangles are recorded by triangle number
                            ' (g\3), and dropped triangles add nothing.
                            If Not inside AndAlso intersection IsNot Nothing Then
                                AddVerticesToMesh(surface.GeometryNode, intersection, blockVerticies(block), SurfaceToVolKDTree)
                            ElseIf inside Then
                                blockIndices(block).Add(g \ 3)
                            End If
                            ' Stays true only if every triangle in the block was wholly kept.
                            blockIsMeshDone = blockIsMeshDone AndAlso inside
                        End If

                    End If

                Next

                ' The shared flag is combined under a lock because blocks finish on different
                ' threads.
                SyncLock blockVerticies
                    isMeshDone = isMeshDone AndAlso blockIsMeshDone
                End SyncLock


            End Sub)

        Dim totalVerts As New Polygon3d

        For i = 0 To nb - 1
            totalVerts.AddRange(blockVerticies(i))
            bigIndices.AddRange(blockIndices(i))
        Next

        ' When every triangle was kept whole, the mesh from AsMeshData is already the result and
        ' all the rebuilding below is skipped.
        If Not isMeshDone Then

            ' The mesh is reduced to the triangles listed in bigIndices, the whole triangles in
            ' block order.
            SYMENIAUtilities.Geometry.FilterMeshTriangles(vertices, indices, bigIndices)

            Dim newVerts As Polygon3d = Nothing
            Dim newIdxs As List(Of Integer) = Nothing
            ' The clipped pieces are welded at 1e-8, and their indices are shifted by the current
            ' vertex count so they point into the appended range.
            Miscellaneous.GetMeshNodesAndIndexes(totalVerts, newVerts, newIdxs, 0.00000001)

            Dim vcnt As Integer = vertices.Count
            vertices.AddRange(newVerts)
            For Each oid In newIdxs
                indices.Add(oid + vcnt)
            Next

            If fullIndexing Then ' We need to do full indexing to get all matching edges. Used for tin build.
                Dim vsm As New Polygon3d
                For j = 0 To indices.Count - 1
                    vsm.Add(vertices(indices(j)))
                Next
                Miscellaneous.GetMeshNodesAndIndexes(vsm, vertices, indices, 0.00000001)

                ' After rewelding, a triangle may have two corners on the same vertex; such
                ' collapsed triangles are dropped so each kept triple has three distinct indices.
                Dim idxList As New List(Of Integer)(indices.Count)
                For j = 0 To indices.Count - 1 Step 3
                    If j + 2 < indices.Count AndAlso indices(j) <> indices(j + 1) AndAlso indices(j) <> indices(j + 2) AndAlso indices(j + 1) <> indices(j + 2) Then
                        idxList.AddRange({indices(j), indices(j + 1), indices(j + 2)})
                    End If
                Next
                indices.Clear()
                indices.AddRange(idxList)
            End If

        End If

        Return VolumeUnderMesh(vertices, indices, bbMin)

    End Function

    ''' <summary>
    ''' Sums a vertical prism under each triangle: projected XY area times the mean height above
    ''' min. For (0,0,3), (2,0,3) and (0,2,6) with min 0, the area is 2 and the sum of heights is
    ''' 12, so the prism volume is 12×2/3 = 8.
    ''' </summary>
    Private Shared Function VolumeUnderMesh(vertices As Polygon3d, indices As List(Of Integer), min As Double) As Double

        Dim vol As Double = 0.0


        For i = 0 To indices.Count - 1 Step 3

            Dim p0 = vertices(indices(i))
            Dim p1 = vertices(indices(i + 1))
            Dim p2 = vertices(indices(i + 2))

            Dim A As Double = Math.Abs(p0.X * (p1.Y - p2.Y) + p1.X * (p2.Y - p0.Y) + p2.X * (p0.Y - p1.Y)) / 2
            Dim zM As Double = (p0.Z + p1.Z + p2.Z - 3 * min)
            Dim t As Double = zM * A / 3

            ' A triangle giving NaN or infinity is left out rather than spoiling the total.
            If Not Double.IsNaN(t) AndAlso Not Double.IsInfinity(t) Then
                vol += t
            End If

        Next

        Return vol

    End Function


    ''' <summary>
    ''' Fills one layer block: crops the top surface and, when no block below supplies it, the
    ''' bottom surface to the region. It records both volumes measured from elevation 0 and adds
    ''' side walls from elevations sampled along the boundary and holes. Returns the same block it
    ''' was given.
    ''' </summary>
    Public Shared Function CalculateLayerMesh(vdb As ModelVolumeDataBlock, topSurface As GeometryNodeKeyData, bottomSurface As GeometryNodeKeyData, boundary As Polygon2d, holes As List(Of Polygon2d),
                                              ByVal clippedRegionId As Integer, vdbBelow As ModelVolumeDataBlock, Optional cpc As CalculationProgressCallback = Nothing) As ModelVolumeDataBlock

        Dim st As Task

        Dim pMaxElevations As New List(Of List(Of Elevationd))

        ' Without a boundary and with both surfaces flat, there is no extent to crop, so the block
        ' is returned unchanged.
        If boundary Is Nothing AndAlso bottomSurface.GeometryNode Is Nothing AndAlso topSurface.GeometryNode Is Nothing Then
            Return vdb
        End If

        ' Without a boundary, the rectangle around both surfaces' combined extent is used as the
        ' region.
        If boundary Is Nothing Then
            Dim _bkb As BoundingBox3d = VolumeCalculationV2.GetSurfaceBoundingBox(bottomSurface, topSurface)
            boundary = New Polygon2d(New Double(,) {
                {_bkb.MinX, _bkb.MinX, _bkb.MaxX, _bkb.MaxX},
                {_bkb.MinY, _bkb.MaxY, _bkb.MaxY, _bkb.MinY}
                }
            )
        End If

        If cpc IsNot Nothing Then cpc.SetProgress(10)

        ' Side-wall elevations are listed boundary first, then each hole in order, with the bottom
        ' surface before the top in every entry.
        pMaxElevations.Add(VolumeCalculationV2.CalculateRegionSurfaceIntersection(boundary, {bottomSurface, topSurface}, True))
        If holes IsNot Nothing Then
            For Each hole In holes
                pMaxElevations.Add(VolumeCalculationV2.CalculateRegionSurfaceIntersection(hole, {bottomSurface, topSurface}, True))
            Next
        End If

        Dim boundaryBB As New BoundingBox2d(boundary)
        Dim boundaryCacheSize As Integer = 100
        ' The 100-by-100 cache covers the box enlarged by 1%, so boundary vertices on the box edge
        ' still fall inside the grid.
        boundaryBB.IncreaseByPercent(1)
        Dim boundaryCache As List(Of Byte) = BuildBoundaryCache(boundaryCacheSize, boundaryBB, boundary, holes)

        If cpc IsNot Nothing Then cpc.SetProgress(15)

        ' The bottom is cropped on a second task alongside the top. When a block below exists, its
        ' top mesh becomes this layer's bottom afterwards, so the crop is skipped.
        If vdbBelow Is Nothing Then
            st = Task.Factory.StartNew(
            Sub()
                vdb.BotVolume = CropSurfaceWithBoundary(boundaryCache, boundaryCacheSize, boundaryBB, bottomSurface, boundary, holes, 0.0, Nothing, False, vdb.BottomFillPoints, vdb.BottomFillIndices)
                vdb.FixSurfaceNormalDirections(False)
            End Sub)
        Else
            st = Nothing
        End If

        vdb.TopVolume = CropSurfaceWithBoundary(boundaryCache, boundaryCacheSize, boundaryBB, topSurface, boundary, holes, 0.0, Nothing, False, vdb.TopFillPoints, vdb.TopFillIndices)

        vdb.FixSurfaceNormalDirections(True)

        If cpc IsNot Nothing Then cpc.SetProgress(80)

        ' Waiting here makes sure BotVolume and the bottom mesh are final before side walls are
        ' added and before the caller reads them.
        If st IsNot Nothing Then
            st.Wait()
        End If

        If cpc IsNot Nothing Then cpc.SetProgress(94)
        vdb.AddSidewallsFromElevationList(pMaxElevations, clippedRegionId)

        Return vdb

    End Function

    ''' <summary>
    ''' Computes the volume blocks for every layer between consecutive surfaces, where layer s runs
    ''' from surfaces(s) up to surfaces(s+1). It returns one block per layer and clipped region when
    ''' no merging is needed; otherwise it returns one block per layer and unclipped region.
    ''' clippedRegions and limitedLayersPresent are indexed by layer, and cpc is called without a
    ''' null check.
    ''' </summary>
    Public Shared Function CalculateVolumeData(surfaces As List(Of GeometryNodeKeyData), clippedRegions As List(Of List(Of ModelVolumeClippedRegion)), nonClippedRegions As List(Of GeometryNodeKeyData), limitedLayersPresent As List(Of Boolean), cpc As CalculationProgressCallback) As List(Of ModelVolumeDataBlock)

        Dim imBls As New List(Of ModelVolumeDataBlock)

        ' Blocks are laid out layer by layer, each layer's clipped regions in order; later indices
        ' into imBls rely on this order.
        For s = 0 To surfaces.Count - 2

            For ib = 0 To clippedRegions(s).Count - 1
                imBls.Add(New ModelVolumeDataBlock)
            Next

        Next

        ' One merge list per layer and unclipped region, at index layer × region count +
        ' VolumeRegionIndex.
        Dim mergedData((surfaces.Count - 1) * nonClippedRegions.Count - 1) As List(Of ModelVolumeDataBlock)

        For i = 0 To mergedData.Length - 1
            mergedData(i) = New List(Of ModelVolumeDataBlock)
        Next

        Dim GetMergedData As Func(Of Integer, Integer, ModelVolumeDataBlock) =
        Function(blockInd, surfInd)
            If surfInd > 0 AndAlso (limitedLayersPresent.Count <= surfInd OrElse (Not limitedLayersPresent(surfInd) AndAlso Not limitedLayersPresent(surfInd - 1))) Then
                ' The block below is found by stepping back the lower layer's region count, and
                ' only when both layers have the same number of clipped regions. That lands on the
                ' same region when the regions are in the same order.
                Dim mergedBlockInd = blockInd - clippedRegions(surfInd - 1).Count
                If clippedRegions(surfInd - 1).Count = clippedRegions(surfInd).Count AndAlso mergedBlockInd >= 0 AndAlso mergedBlockInd < imBls.Count Then
                    Return imBls(mergedBlockInd)
                Else
                    Return Nothing
                End If
            End If

            Return Nothing

        End Function

        ' Read locks are held on every variable surface for the whole calculation and released in
        ' Finally, even when a task throws out of WaitAll.
        For si = 0 To surfaces.Count - 1
            If surfaces(si).GeometryNode IsNot Nothing Then
                surfaces(si).GeometryNode.RWLock.EnterReadLock()
            End If
        Next

        Try

            Dim tCnt As New List(Of Task)
            Dim completedTasks As Integer = 0
            Dim blockcount As Integer = imBls.Count

            ' Tasks are started from the top layer down. cib counts down from the last block, so
            ' it matches the layer-major layout.
            For s = surfaces.Count - 2 To 0 Step -1

                For ib = clippedRegions(s).Count - 1 To 0 Step -1

                    Dim cib As Integer = blockcount - 1
                    blockcount -= 1
                    ' The task runs after the loop has moved on: it takes this pass's layer and region.
                    Dim sl As Integer = s, ibl As Integer = ib

                    tCnt.Add(Task.Factory.StartNew(
                            Sub()

                                Dim r As ModelVolumeClippedRegion = clippedRegions(sl)(ibl)
                                Dim vdb As ModelVolumeDataBlock = imBls(cib)
                                ' The block below is only read in the second pass, after all tasks
                                ' end, so it does not matter whether it is finished yet.
                                Dim vdbBelow As ModelVolumeDataBlock = GetMergedData(cib, sl)

                                ' Several tasks may add to the same merge list, so the adds are
                                ' locked; the order inside a list follows task timing.
                                SyncLock mergedData
                                    mergedData(sl * nonClippedRegions.Count + r.VolumeRegionIndex).Add(vdb)
                                End SyncLock

                                ' The top surface is sl+1 and the bottom is sl, matching the layer
                                ' definition.
                                CalculateLayerMesh(vdb, surfaces(sl + 1), surfaces(sl), r.Data, r.Holes, ibl, vdbBelow)
                                ' Interlocked.Increment gives each task a distinct count; the 3rd
                                ' of 8 blocks reports 300\8 = 37.
                                cpc.SetProgress((Interlocked.Increment(completedTasks) * 100) \ imBls.Count)

                            End Sub))
                Next


            Next

            Task.WaitAll(tCnt.ToArray)

            Dim blind As Integer = -1
            For s = 0 To surfaces.Count - 2

                For ib = 0 To clippedRegions(s).Count - 1
                    blind += 1
                    Dim imageBlock As ModelVolumeDataBlock = imBls(blind)

                    ' A layer stacked on a block below uses that block's top as its bottom. Its
                    ' volume is the difference of the two top volumes, and the bottom mesh is
                    ' copied from the lower top mesh.
                    Dim existingData As ModelVolumeDataBlock = GetMergedData(blind, s)

                    If existingData IsNot Nothing Then
                        imageBlock.Volume = imageBlock.TopVolume - existingData.TopVolume
                        imageBlock.BottomFillPoints = New Polygon3d(existingData.TopFillPoints.Count)
                        imageBlock.BottomFillPoints.AddRange(existingData.TopFillPoints)
                        imageBlock.BottomFillIndices = New List(Of Integer)(existingData.TopFillIndices)
                    Else
                        imageBlock.Volume = imageBlock.TopVolume - imageBlock.BotVolume
                    End If

                Next

            Next

        Finally

            For si = 0 To surfaces.Count - 1
                If surfaces(si).GeometryNode IsNot Nothing Then
                    surfaces(si).GeometryNode.RWLock.ExitReadLock()
                End If
            Next

        End Try

        ' Every merge list holding exactly one block means nothing needs combining, so the
        ' per-region blocks are returned as they are.
        If mergedData.All(Function(blocks) blocks.Count = 1) Then
            Return imBls
        End If

        Dim mergedImBlocks As New List(Of ModelVolumeDataBlock)
        Dim MergedInd As Integer = -1
        For s = 0 To surfaces.Count - 2
            ' Walks the merge lists in the same layer-major order they were indexed in, so the
            ' output has one block per layer and unclipped region.
            For ir = 0 To nonClippedRegions.Count - 1
                MergedInd += 1
                Dim mergeBlocks As List(Of ModelVolumeDataBlock) = mergedData(MergedInd)
                If mergeBlocks.Count >= 2 Then

                    Dim imageBlock = mergeBlocks(0)
                    For Each block As ModelVolumeDataBlock In mergeBlocks.Skip(1)

                        ' Indices are shifted by the point count before the points are appended.
                        ' With 10 existing points, an index 3 becomes 13, so indices must be added
                        ' first.
                        imageBlock.BottomFillIndices.AddRange(block.BottomFillIndices.Select(Function(ind) ind + imageBlock.BottomFillPoints.Count))
                        imageBlock.BottomFillPoints.AddRange(block.BottomFillPoints)

                        imageBlock.TopFillIndices.AddRange(block.TopFillIndices.Select(Function(ind) ind + imageBlock.TopFillPoints.Count))
                        imageBlock.TopFillPoints.AddRange(block.TopFillPoints)

                        imageBlock.Volume += block.Volume

                        imageBlock.SidewallSections.AddRange(block.SidewallSections)

                    Next
                    mergedImBlocks.Add(imageBlock)
                ElseIf mergeBlocks.Count = 1 Then
                    mergedImBlocks.Add(mergeBlocks(0))
                Else
                    ' An empty slot still gets a block so that positions in the output stay
                    ' aligned with layer and region.
                    mergedImBlocks.Add(New ModelVolumeDataBlock)
                End If

            Next

        Next

        Return mergedImBlocks

    End Function

    ''' <summary>
    ''' Builds each block's cached meshes in parallel, one block per work item, using up to one
    ''' thread per processor.
    ''' </summary>
    Public Shared Sub CacheBlockMeshes(blocks As IEnumerable(Of ModelVolumeDataBlock), DisableGfx As Boolean)

        Parallel.ForEach(blocks, New ParallelOptions() With {.MaxDegreeOfParallelism = System.Environment.ProcessorCount},
                         Sub(vdb As ModelVolumeDataBlock)
                             vdb.CacheMeshes(DisableGfx)
                         End Sub)

    End Sub

End Class

End Namespace
