' Builds loose quadtrees over triangle meshes and polygon edges and queries them; it also has
' barycentric helpers, piecewise-linear 1D interpolation and text dumps of vertex lists. A
' triangle quadtree from BuildIndexedQuadTree stores, for each triangle, the position of its first
' vertex (in the index list or in the flat node list) under the triangle's XY bounding box.
' GetTheElevationFromIndexedQuadTree must receive the same nodes (and index list) so those
' positions resolve, then calls GetBarycentricCoordinates to test containment and interpolate Z.
' BuildBoundaryQuadtree stores each boundary and hole edge as a point pair for
' SegmentIntersectBoundary. The dump routines stand alone and discard write errors.
Imports SYMENIA.CalroTec.Geometry
Imports SYMENIA.CalroTec.Geometry.General

Namespace CalroTec.Algorithms
Partial Public Class Miscellaneous

#Region "Quadtree to store triangle indexes"

    ''' <summary>
    ''' Works on an indexed mesh: a stored item is a position in indexes, and the triangle's three
    ''' corners are nodes(indexes(item)), nodes(indexes(item+1)) and nodes(indexes(item+2)),
    ''' matching what BuildIndexedQuadTree(nodes, indexes) inserts.
    ''' </summary>
    Private Overloads Shared Function GetTheElevationFromIndexedQuadTree(ByVal quadtree As LooseQuadtree(Of Integer), ByVal nodes As Polygon3d, ByVal indexes As List(Of Integer), ByVal aPoint As Vector2d, ByVal exact As Boolean, ByRef minDistanceSq As Double) As Double
        'returns double.Nan if result is degenerate
        'quadtree items are the positions in indexes where the 3 node indexes of a triangle start.
        'it is needed because RTrees does not store triangle index but nodes
        'It returns the elevation otherwise. the elevation is interpolated on the triangle to which aPoint belongs to. 
        'minDistanceSq returns the squared distance of (x,y) point to the nearest triangle, or 0 if (x, y) is inside a triangle or not found in any bounding box
        'it is assumed that (x,y) is not on a triangle edge or exterior to the boundary
        Dim indexesInside As New List(Of Integer)
        ' Reused on every loop pass to receive the three barycentric weights for the current
        ' candidate triangle.
        Dim indices = New Double(2) {}

        ' Fills indexesInside with every item whose stored box contains the point; a box hit does
        ' not mean the triangle contains the point, so each candidate is tested below.
        quadtree.GetPointIntersection(indexesInside, aPoint.X, aPoint.Y)

        ' Holds the three corners of the best candidate seen so far; it stays empty when no
        ' candidate is found.
        Dim triangle = New Polygon3d()
        Dim minDistance As Double = Double.MaxValue
        Dim elevation As Double = 0.0
        For Each index In indexesInside
            Dim v1 = nodes(indexes(index))
            Dim v2 = nodes(indexes(index + 1))
            Dim v3 = nodes(indexes(index + 2))

            Call GetBarycentricCoordinates(v1, v2, v3, aPoint.X, aPoint.Y, indices(0), indices(1), indices(2))

            ' Interpolates Z with the weights; e.g. corners at Z 10, 20, 30 and weights 0.5, 0.25,
            ' 0.25 give 5 + 5 + 7.5 = 17.5.
            Dim tempElevation = indices(0) * v1.Z + indices(1) * v2.Z + indices(2) * v3.Z

            ' distToTri is the largest amount by which any weight falls below 0 or rises above 1,
            ' measured in barycentric units rather than map units. For weights -1, 1, 1 it is 1.
            ' It only ranks candidates.
            Dim distToTri = 0.0
            If indices(0) < 0 Then
                distToTri = -indices(0)
            ElseIf indices(0) > 1.0 Then
                distToTri = indices(0) - 1.0
            End If

            If indices(1) < 0 Then
                distToTri = Math.Max(distToTri, -indices(1))
            ElseIf indices(1) > 1 Then
                distToTri = Math.Max(distToTri, indices(1) - 1.0)
            End If

            If indices(2) < 0 Then
                distToTri = Math.Max(distToTri, -indices(2))
            ElseIf indices(2) > 1 Then
                distToTri = Math.Max(distToTri, indices(2) - 1.0)
            End If

            ' Zero only when all three weights lie in [0, 1], i.e. the point is inside or on the
            ' triangle, so the first such candidate wins even where triangles overlap.
            If distToTri = 0 Then
                minDistanceSq = 0.0 'the approx distance of the nodes
                Return tempElevation
            End If

            ' Keeps the candidate with the smallest excursion and its interpolated elevation. A
            ' strict comparison means that, on a tie, the earlier candidate is kept.
            If minDistance > distToTri Then
                triangle.Clear()
                triangle.Add(v1)
                triangle.Add(v2)
                triangle.Add(v3)
                minDistance = distToTri
                elevation = tempElevation
            End If

        Next

        ' Triangle holds either 0 or 3 corners, so Count < 2 means no candidate boxes were hit. In
        ' exact mode, any point that is not inside a candidate yields NaN.
        If exact OrElse triangle.Count < 2 Then
            minDistanceSq = 0.0
            Return Double.NaN
        Else
            ' The squared map distance to the closest candidate's XY footprint is computed only
            ' here, once, for the selected triangle. The elevation returned is that triangle's
            ' plane extended to the point.
            Call CalculateDistanceSqToTriangle(aPoint, triangle(0).ToVector2d(), triangle(1).ToVector2d(), triangle(2).ToVector2d(), minDistanceSq)
            Return elevation
        End If


    End Function

    ''' <summary>
    ''' Exact mode over a flat node list: this returns the interpolated Z for a point inside an
    ''' indexed triangle, otherwise NaN. The quadtree must come from BuildIndexedQuadTree(nodes).
    ''' </summary>
    Public Overloads Shared Function GetTheElevationFromIndexedQuadTree(ByVal quadtree As LooseQuadtree(Of Integer), ByVal nodes As Polygon3d, ByVal aPoint As Vector2d) As Double
        'Group together the 2 overloads above to remove the distance value
        Dim minDistanceSq As Double = 0.0
        Return Miscellaneous.GetTheElevationFromIndexedQuadTree(quadtree, nodes, aPoint, True, minDistanceSq)
    End Function

    ''' <summary>
    ''' Non-exact mode over a flat node list: for a point inside no candidate triangle, this returns
    ''' the nearest candidate's extended-plane elevation and sets minDistanceSq. It returns NaN only
    ''' when no box was hit.
    ''' </summary>
    Public Overloads Shared Function GetTheElevationFromIndexedQuadTree(ByVal quadtree As LooseQuadtree(Of Integer), ByVal nodes As Polygon3d, ByVal aPoint As Vector2d, ByRef minDistanceSq As Double) As Double
        'Group together the 2 overloads above
        Return Miscellaneous.GetTheElevationFromIndexedQuadTree(quadtree, nodes, aPoint, False, minDistanceSq)
    End Function

    ''' <summary>
    ''' Same search as the indexed version, but nodes is a flat triangle list, so an item is the
    ''' position of the first corner and the corners are nodes(item), nodes(item+1) and
    ''' nodes(item+2).
    ''' </summary>
    Private Overloads Shared Function GetTheElevationFromIndexedQuadTree(ByVal quadtree As LooseQuadtree(Of Integer), ByVal nodes As Polygon3d, ByVal aPoint As Vector2d, ByVal exact As Boolean, ByRef minDistanceSq As Double) As Double
        'returns double.Nan if result is degenerate
        'quadtree items are the positions in nodes where the 3 nodes of a triangle start.
        'it is needed because RTrees does not store triangle index but nodes
        'It returns the elevation otherwise. the elevation is interpolated on the triangle to which aPoint belongs to. 
        'minDistanceSq returns the squared distance of (x,y) point to the nearest triangle, or 0 if (x, y) is inside a triangle or not found in any bounding box
        'it is assumed that (x,y) is not on a triangle edge or exterior to the boundary
        Dim indexesInside As New List(Of Integer)
        Dim indices = New Double(2) {}

        quadtree.GetPointIntersection(indexesInside, aPoint.X, aPoint.Y)

        Dim triangle As New Polygon3d()
        Dim minDistance As Double = Double.MaxValue
        Dim elevation As Double = 0.0
        For Each index In indexesInside
            ' These reads rely on each stored item being a multiple-of-three start written by
            ' BuildIndexedQuadTree(nodes).
            Dim v1 = nodes(index)
            Dim v2 = nodes(index + 1)
            Dim v3 = nodes(index + 2)

            Call GetBarycentricCoordinates(v1, v2, v3, aPoint.X, aPoint.Y, indices(0), indices(1), indices(2))

            Dim tempElevation = indices(0) * v1.Z + indices(1) * v2.Z + indices(2) * v3.Z

            Dim distToTri = 0.0
            If indices(0) < 0 Then
                distToTri = -indices(0)
            ElseIf indices(0) > 1.0 Then
                distToTri = indices(0) - 1.0
            End If

            If indices(1) < 0 Then
                distToTri = Math.Max(distToTri, -indices(1))
            ElseIf indices(1) > 1 Then
                distToTri = Math.Max(distToTri, indices(1) - 1.0)
            End If

            If indices(2) < 0 Then
                distToTri = Math.Max(distToTri, -indices(2))
            ElseIf indices(2) > 1 Then
                distToTri = Math.Max(distToTri, indices(2) - 1.0)
            End If

            ' The point is inside this triangle, so the search stops here and reports zero
            ' distance.
            If distToTri = 0 Then
                minDistanceSq = 0.0 'the approx distance of the nodes
                Return tempElevation
            End If

            If minDistance > distToTri Then
                triangle.Clear()
                triangle.Add(v1)
                triangle.Add(v2)
                triangle.Add(v3)
                minDistance = distToTri
                elevation = tempElevation
            End If

        Next

        ' No candidate was hit, or exact mode was asked for without any containing triangle; the
        ' result is NaN with a zero distance.
        If exact OrElse triangle.Count < 2 Then
            minDistanceSq = 0.0
            Return Double.NaN
        Else
            Call CalculateDistanceSqToTriangle(aPoint, triangle(0).ToVector2d(), triangle(1).ToVector2d(), triangle(2).ToVector2d(), minDistanceSq)
            Return elevation
        End If


    End Function

    ''' <summary>
    ''' The quadtree's root box is the XY extent of all nodes, including nodes not referenced by
    ''' indexes. NumLevels sets its depth. Each complete triple in indexes becomes one item whose
    ''' key is the triple's start position.
    ''' </summary>
    Public Shared Function BuildIndexedQuadTree(ByVal nodes As Polygon3d, ByVal indexes As List(Of Integer), Optional ByVal NumLevels As Integer = 10, Optional ByVal allowVerticalTriangles As Boolean = False) As LooseQuadtree(Of Integer)
        'First we generate the triangle list
        Dim result As New LooseQuadtree(Of Integer)(NumLevels, New BoundingBox3d(nodes).ToBoundingBox2d())
        ' Stepping by 3 visits triple starts; with 7 indexes, positions 0 and 3 become triangles.
        ' Position 6 fails the check below, so a trailing partial triple is skipped.
        For index As Integer = 0 To indexes.Count - 1 Step 3
            If index + 2 < indexes.Count Then
                Dim tri As New Polygon3d
                tri.Add(nodes(indexes(index)))
                tri.Add(nodes(indexes(index + 1)))
                tri.Add(nodes(indexes(index + 2)))
                BuildIndexedQuadTreeHelper(result, index, tri, allowVerticalTriangles)
            End If
        Next

        Return result
    End Function

    ''' <summary>
    ''' For a flat list where every three consecutive nodes form a triangle, the stored key is the
    ''' position of the triangle's first node within nodes.
    ''' </summary>
    Public Shared Function BuildIndexedQuadTree(ByVal nodes As Polygon3d, Optional ByVal NumLevels As Integer = 10, Optional ByVal allowVerticalTriangles As Boolean = False) As LooseQuadtree(Of Integer)
        'First we generate the triangle list
        Dim result As New LooseQuadtree(Of Integer)(NumLevels, New BoundingBox3d(nodes).ToBoundingBox2d())
        For index As Integer = 0 To nodes.Count - 1 Step 3
            If (index + 2 < nodes.Count) Then
                Dim tri As New Polygon3d
                tri.Add(nodes(index))
                tri.Add(nodes(index + 1))
                tri.Add(nodes(index + 2))
                BuildIndexedQuadTreeHelper(result, index, tri, allowVerticalTriangles)
            End If
        Next

        Return result
    End Function

    ''' <summary>
    ''' Inserts the triangle under its XY box only when its area reaches the threshold POW10M(6).
    ''' This filter keeps collinear triangles, whose barycentric denominator is zero, out of the
    ''' tree.
    ''' </summary>
    Private Shared Sub BuildIndexedQuadTreeHelper(ByVal quadtree As LooseQuadtree(Of Integer), ByVal index As Integer, ByVal triangle As Polygon3d, ByVal allowVerticalTriangles As Boolean)
        If allowVerticalTriangles Then
            ' With vertical triangles allowed, the test uses the true 3D area (half the cross
            ' product length), so a triangle standing upright over a line in XY can still be
            ' inserted.
            Dim v21 As Vector3d = triangle(1) - triangle(0)
            Dim v31 As Vector3d = triangle(2) - triangle(0)
            Dim area = v21.Cross(v31).Length / 2.0

            If area >= POW10M(6) Then
                Dim box As New BoundingBox3d(triangle)
                quadtree.Insert(index, New BoundingBox2d(box.MinX, box.MaxX, box.MinY, box.MaxY))
            End If
        Else
            ' Shoelace sum equal to twice the signed XY area; its sign depends on winding, so the
            ' absolute value is compared.
            Dim signedArea = triangle(0).X * (triangle(1).Y - triangle(2).Y) + triangle(1).X * (triangle(2).Y - triangle(0).Y) + triangle(2).X * (triangle(0).Y - triangle(1).Y)
            If Math.Abs(signedArea) >= POW10M(6) Then
                Dim box As New BoundingBox3d(triangle)
                quadtree.Insert(index, New BoundingBox2d(box.MinX, box.MaxX, box.MinY, box.MaxY))
            End If
        End If
    End Sub

#End Region

    ''' <summary>
    ''' Returns True when the segment from (x1, y1) to (x2, y2) crosses a stored boundary or hole
    ''' edge. Only edges whose boxes overlap the segment's box are tested, and a crossing counts
    ''' only when both endpoint checks below exceed the tolerance.
    ''' </summary>
    Public Shared Function SegmentIntersectBoundary(ByVal boundaryQuadtree As LooseQuadtree(Of Vector2d()), ByVal x1 As Double, ByVal y1 As Double, ByVal x2 As Double, ByVal y2 As Double) As Boolean
        Dim p1 As New Vector2d(x1, y1)
        Dim p2 As New Vector2d(x2, y2)
        ' The query box spans both endpoints, so its corners do not depend on the order of the
        ' points.
        Dim bbox As New BoundingBox2d(p1)
        bbox.Combine(p2)
        For Each item In boundaryQuadtree.GetBoundingBoxIntersection(bbox)
            ' A non-Nothing result means the two segments meet somewhere. The endpoint test that
            ' follows decides whether the contact is counted.
            If LineSegmentLineSegment2DIntersection(p1, p2, item(0), item(1)) IsNot Nothing Then
                Dim onEdge1 As Double = 0.0
                Dim onEdge2 As Double = 0.0
                ' onEdge1 and onEdge2 are filled for each segment endpoint against this edge; the
                ' first output argument is not needed here, so Nothing is passed.
                p1.PointLineSegmentIntersection(item(0), item(1), Nothing, onEdge1)
                p2.PointLineSegmentIntersection(item(0), item(1), Nothing, onEdge2)
                'check if intersection other than (x1, y1) or (x2,y2)
                If onEdge1 > 0.000001 AndAlso onEdge2 > 0.000001 Then
                    Return True
                End If
            End If
        Next

        Return False
    End Function

    ''' <summary>
    ''' Adds one item per polygon side, each a two-element array {start, end} stored under the
    ''' side's box.
    ''' </summary>
    Private Shared Sub BuildBoundaryQuadtreeHelper(ByVal qt As LooseQuadtree(Of Vector2d()), ByVal polygon As Polygon2d)
        For i As Integer = 0 To polygon.Count - 1
            Dim v1 = polygon(i)
            ' Mod wraps the last vertex back to the first, closing the ring; a 4-vertex polygon
            ' yields sides 0-1, 1-2, 2-3 and 3-0. An empty polygon adds nothing.
            Dim v2 = polygon((i + 1) Mod polygon.Count)
            Dim item As Vector2d() = {v1, v2}
            Dim bbox As New BoundingBox2d(v1)
            bbox.Combine(v2)
            qt.Insert(item, bbox)
        Next
    End Sub

    ''' <summary>
    ''' Puts the outer boundary's edges and the edges of every hole into one quadtree, so
    ''' SegmentIntersectBoundary can test all of them with a single query.
    ''' </summary>
    Public Shared Function BuildBoundaryQuadtree(ByVal boundary As Polygon2d, Optional ByVal holes As List(Of Polygon2d) = Nothing) As LooseQuadtree(Of Vector2d())
        'Classify all the boundary and hole edges in a quad tree
        Dim bounds = New BoundingBox2d(boundary)

        ' The tree has 5 levels and is sized to the outer boundary only, since holes are expected
        ' to lie inside it.
        Dim boundaryquadtree As New LooseQuadtree(Of Vector2d())(5, bounds)
        'Helper routine to generate the lines
        BuildBoundaryQuadtreeHelper(boundaryquadtree, boundary)
        ' The holes argument is optional; Nothing means only the outer boundary is indexed.
        If Not holes Is Nothing Then
            For Each polygon In holes
                BuildBoundaryQuadtreeHelper(boundaryquadtree, polygon)
            Next
        End If

        Return boundaryquadtree
    End Function

    Public Shared Function PointInsidePolyWithHoles(ByVal poly As Polygon2d, ByVal holes As List(Of Polygon2d), ByVal pnt As Vector2d) As Boolean
        Return PointInsidePolyWithHoles(poly, holes, pnt.X, pnt.Y)
    End Function

    ''' <summary>
    ''' A point counts as inside only if the outer polygon contains it and no hole does. How points
    ''' on an edge are treated depends on PointInside.
    ''' </summary>
    Public Shared Function PointInsidePolyWithHoles(ByVal poly As Polygon2d, ByVal holes As List(Of Polygon2d), ByVal x As Double, ByVal y As Double) As Boolean
        If Not poly.PointInside(x, y) Then
            Return False
        Else
            ' Holes may be Nothing, in which case the outer test alone decides.
            If Not holes Is Nothing Then
                For Each polygon In holes
                    If polygon.PointInside(x, y) Then
                        Return False
                    End If
                Next
            End If
        End If
        Return True
    End Function


    Public Shared Sub GetBarycentricCoordinates(ByVal v1 As Vector3d, ByVal v2 As Vector3d, ByVal v3 As Vector3d, ByVal w As Vector3d, ByRef res1 As Double, ByRef res2 As Double, ByRef res3 As Double)
        GetBarycentricCoordinates(v1, v2, v3, w.X, w.Y, res1, res2, res3)
    End Sub

    Public Shared Sub GetBarycentricCoordinates(ByVal v1 As Vector3d, ByVal v2 As Vector3d, ByVal v3 As Vector3d, ByVal x As Double, ByVal y As Double, ByRef res1 As Double, ByRef res2 As Double, ByRef res3 As Double)
        GetBarycentricCoordinates(v1.X, v1.Y, v2.X, v2.Y, v3.X, v3.Y, x, y, res1, res2, res3)
    End Sub

    ''' <summary>
    ''' Solves for the weights of (x, y) relative to the XY corners. For corners (0,0), (1,0), (0,1)
    ''' and point (0.25,0.25), den = 1, tempx = 0.5 and tempy = 0.25, giving weights 0.5, 0.25,
    ''' 0.25. Weights outside [0, 1] mean the point lies outside the triangle.
    ''' </summary>
    Public Shared Sub GetBarycentricCoordinates(ByVal v1x As Double, ByVal v1y As Double, ByVal v2x As Double, ByVal v2y As Double, ByVal v3x As Double, ByVal v3y As Double, ByVal x As Double, ByVal y As Double, ByRef res1 As Double, ByRef res2 As Double, ByRef res3 As Double)
        'We don't pass Vector2d so that we don't trigger a copy constructor to make a Vector2d
        Dim den = (v2y - v3y) * (v1x - v3x) + (v3x - v2x) * (v1y - v3y)
        Dim tempx = (v2y - v3y) * (x - v3x) + (v3x - v2x) * (y - v3y)
        Dim tempy = (v3y - v1y) * (x - v3x) + (v1x - v3x) * (y - v3y)

        ' Collinear corners make den zero, and the weights then come out infinite or NaN rather
        ' than raising an error.
        res1 = tempx / den
        res2 = tempy / den
        ' The third weight comes from the weights summing to one, so the three always add to 1 up
        ' to rounding.
        res3 = 1.0 - res1 - res2
    End Sub

    ''' <summary>
    ''' Piecewise-linear lookup: xList must be ascending and yList must have the same length. Any
    ''' value outside [first x, last x] returns Double.MaxValue, which the caller must treat as out
    ''' of range.
    ''' </summary>
    Public Overloads Shared Function Interpolate1DLinear(ByVal value As Double, ByVal xList As List(Of Double), ByVal yList As List(Of Double)) As Double
        Dim key = 0
        ' key ends at the first x that is at or above value. When no x qualifies, the loop leaves
        ' key equal to Count, and the range check below then returns first.
        For key = 0 To xList.Count - 1
            If xList(key) >= value Then Exit For
        Next

        If value > xList(xList.Count - 1) Then Return Double.MaxValue
        If value < xList(0) Then Return Double.MaxValue

        'Now key value is the index after the curb distance. Interpolate between 
        If xList.Count = 2 Then
            ' With exactly two points this is the straight line through them; e.g. x {0,10}, y
            ' {0,100} and value 4 give 40.
            Return (yList(1) - yList(0)) / (xList(1) - xList(0)) * (value - xList(0)) + yList(0)
        ElseIf key = 0 Or key = xList.Count - 1 Then
            'Lets handle the points outside the span (we still want to extrapolate
            If key = xList.Count - 1 Then
                ' For key at the last point, step back to the last segment. With x {0,10,20}, y
                ' {0,100,300}, value 15 gives 200/10*5 + 100 = 200, and value 20 gives 300.
                key -= 1
                If xList(key) < value Then
                    Return (yList(key + 1) - yList(key)) / (xList(key + 1) - xList(key)) * (value - xList(key)) + yList(key)
                End If
            End If
            If xList(key) > value Then
                Return (yList(key + 1) - yList(key)) / (xList(key + 1) - xList(key)) * ((value - xList(key))) + yList(key)
            Else
                ' This is reached at key 0, where value equals the first x, so the first y is
                ' returned unchanged.
                Return yList(key)
            End If
        Else
            ' Interior case: interpolates between key-1 and key. With the same data, value 5 lands
            ' in key 1 and gives 100/10*5 + 0 = 50.
            Return (yList(key) - yList(key - 1)) / (xList(key) - xList(key - 1)) * (value - xList(key - 1)) + yList(key - 1)
        End If
    End Function

    ''' <summary>
    ''' Same lookup as the list version, with each Vector2d holding an (x, y) sample; the points
    ''' must be sorted by X.
    ''' </summary>
    Public Overloads Shared Function Interpolate1DLinear(ByVal value As Double, ByVal data As List(Of Vector2d)) As Double
        Dim key = 0
        For key = 0 To data.Count - 1
            If data(key).X >= value Then Exit For
        Next

        If value > data(data.Count - 1).X Then Return Double.MaxValue
        If value < data(0).X Then Return Double.MaxValue

        'Now key value is the index after the curb distance. Interpolate between 
        If data.Count = 2 Then
            Return (data(1).Y - data(0).Y) / (data(1).X - data(0).X) * (value - data(0).X) + data(0).Y
        ElseIf key = 0 Or key = data.Count - 1 Then
            'Lets handle the points outside the span (we still want to extrapolate
            If key = data.Count - 1 Then
                key -= 1
                If data(key).X < value Then
                    Return (data(key + 1).Y - data(key).Y) / (data(key + 1).X - data(key).X) * (value - data(key).X) + data(key).Y
                End If
            End If
            If data(key).X > value Then
                Return (data(key + 1).Y - data(key).Y) / (data(key + 1).X - data(key).X) * ((value - data(key).X)) + data(key).Y
            Else
                Return data(key).Y
            End If
        Else
            Return (data(key).Y - data(key - 1).Y) / (data(key).X - data(key - 1).X) * (value - data(key - 1).X) + data(key - 1).Y
        End If
    End Function

    ''' <summary>
    ''' Writes one "x,y,z" line per vertex with 15 significant digits. An indexed mesh writes a line
    ''' for every index in order, so shared vertices repeat once per use. Otherwise each point is
    ''' written once.
    ''' </summary>
    Public Shared Sub DumpIndexedVertexListToFile(ByVal mesh As Mesh, ByVal fileName As String)
        ' Does nothing when there are no points, or when the mesh is indexed but has no index
        ' list.
        If mesh.Points Is Nothing OrElse (mesh.indexed AndAlso mesh.Inds Is Nothing) Then Exit Sub
        Dim fh As System.IO.StreamWriter = Nothing
        Try
            ' The file is deleted first so no earlier content survives; any I/O error is swallowed
            ' by the empty Catch.
            If System.IO.File.Exists(fileName) Then System.IO.File.Delete(fileName)

            fh = New System.IO.StreamWriter(fileName)
            If mesh.indexed Then
                For i As Integer = 0 To mesh.Inds.Count - 1
                    Dim vec = mesh.Points(mesh.Inds(i))
                    fh.WriteLine(vec.X.ToString("G15") & "," & vec.Y.ToString("G15") & "," & vec.Z.ToString("G15"))
                Next
            Else
                For i As Integer = 0 To mesh.Points.Count - 1
                    Dim vec = mesh.Points(i)
                    fh.WriteLine(vec.X.ToString("G15") & "," & vec.Y.ToString("G15") & "," & vec.Z.ToString("G15"))
                Next
            End If
        Catch ex As Exception

        Finally
            ' Closing in Finally flushes the buffered lines and releases the file even when a
            ' write fails.
            If fh IsNot Nothing Then fh.Close()
        End Try

    End Sub

    ''' <summary>
    ''' Writes one line per entry of indexList, formatted by Vector3d.ToString("G15"), so vertices
    ''' are repeated as often as they are indexed.
    ''' </summary>
    Public Shared Sub DumpIndexedVertexListToFile(ByVal vertexList As IList(Of Vector3d), ByVal indexList As List(Of Integer), ByVal fileName As String)
        If vertexList Is Nothing OrElse indexList Is Nothing Then Exit Sub
        Dim fh As System.IO.StreamWriter = Nothing
        Try
            If System.IO.File.Exists(fileName) Then System.IO.File.Delete(fileName)

            fh = New System.IO.StreamWriter(fileName)
            For i As Integer = 0 To indexList.Count - 1
                fh.WriteLine(vertexList(indexList(i)).ToString("G15"))
            Next
        Catch ex As Exception

        Finally
            If fh IsNot Nothing Then fh.Close()
        End Try

    End Sub
    Public Shared Sub DumpIndexedVertexListToFile(ByVal vertexList As Polygon2d, ByVal indexList As List(Of Integer), ByVal fileName As String)
        If vertexList Is Nothing OrElse indexList Is Nothing Then Exit Sub
        Dim fh As System.IO.StreamWriter = Nothing
        Try
            If System.IO.File.Exists(fileName) Then System.IO.File.Delete(fileName)

            fh = New System.IO.StreamWriter(fileName)
            For i As Integer = 0 To indexList.Count - 1
                ' The appended ", 0" adds a zero third column, so 2D dumps have the same column
                ' count as 3D ones.
                fh.WriteLine(vertexList(indexList(i)).ToString("G15") & ", 0")
            Next
        Catch ex As Exception

        Finally
            If fh IsNot Nothing Then fh.Close()
        End Try

    End Sub
    ''' <summary>
    ''' Walks the index list in triples and writes three lines per triangle. Each line is the
    ''' referenced vertex as formatted by ToString("G15").
    ''' </summary>
    Public Shared Sub DumpIndexedVertexListToFile_NonIndexedMesh(ByVal vertexList As Polygon3d, ByVal indexList As List(Of Integer), ByVal fileName As String)
        If vertexList Is Nothing OrElse indexList Is Nothing Then Exit Sub
        Dim fh As System.IO.StreamWriter = Nothing
        Try
            If System.IO.File.Exists(fileName) Then System.IO.File.Delete(fileName)

            fh = New System.IO.StreamWriter(fileName)
            For i As Integer = 0 To indexList.Count - 1 Step 3
                fh.WriteLine(vertexList(indexList(i)).ToString("G15"))
                fh.WriteLine(vertexList(indexList(i + 1)).ToString("G15"))
                fh.WriteLine(vertexList(indexList(i + 2)).ToString("G15"))
            Next
        Catch ex As Exception

        Finally
            If fh IsNot Nothing Then fh.Close()
        End Try

    End Sub

    ''' <summary>
    ''' Writes a Wavefront OBJ file: a "v x y z" line for every vertex, then an "f a b c" line for
    ''' each index triple. When fileName does not contain ".obj", no file is written or deleted.
    ''' </summary>
    Public Shared Sub DumpIndexedVertexListToFile_IndexedMeshAsOBJFile(ByVal vertexList As Points3, ByVal indexList As Indices, ByVal fileName As String)
        If vertexList Is Nothing OrElse indexList Is Nothing Then Exit Sub
        Dim fh As System.IO.StreamWriter = Nothing
        Try
            If fileName.Contains(".obj") Then
                If System.IO.File.Exists(fileName) Then System.IO.File.Delete(fileName)

                fh = New System.IO.StreamWriter(fileName)
                Dim pnt As New Vec3
                For i As Integer = 0 To vertexList.Count - 1
                    pnt = vertexList(i)
                    fh.WriteLine("v " & pnt.X.ToString("G15") & " " & pnt.Y.ToString("G15") & " " & pnt.Z.ToString("G15"))
                Next


                For i As Integer = 0 To indexList.Count - 1 Step 3
                    ' OBJ face indices are 1-based, hence the +1 on each zero-based index; index 0
                    ' becomes "1".
                    fh.WriteLine("f " & (indexList(i) + 1).ToString("G15") & " " & (indexList(i + 1) + 1).ToString("G15") & " " & (indexList(i + 2) + 1).ToString("G15"))
                Next

            End If
        Catch ex As Exception

        Finally
            If fh IsNot Nothing Then fh.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Same triple walk as the Polygon3d version, but the coordinates are written explicitly as "x,
    ''' y, z" with a space after each comma.
    ''' </summary>
    Public Shared Sub DumpIndexedVertexListToFile_NonIndexedMesh(ByVal vertexList As Points3, ByVal indexList As Indices, ByVal fileName As String)
        If vertexList Is Nothing OrElse indexList Is Nothing Then Exit Sub
        Dim fh As System.IO.StreamWriter = Nothing
        Try
            If System.IO.File.Exists(fileName) Then System.IO.File.Delete(fileName)

            fh = New System.IO.StreamWriter(fileName)
            Dim pnt As New Vec3
            For i As Integer = 0 To indexList.Count - 1 Step 3
                pnt = vertexList(indexList(i))
                fh.WriteLine(pnt.X.ToString("G15") & ", " & pnt.Y.ToString("G15") & ", " & pnt.Z.ToString("G15"))
                pnt = vertexList(indexList(i + 1))
                fh.WriteLine(pnt.X.ToString("G15") & ", " & pnt.Y.ToString("G15") & ", " & pnt.Z.ToString("G15"))
                pnt = vertexList(indexList(i + 2))
                fh.WriteLine(pnt.X.ToString("G15") & ", " & pnt.Y.ToString("G15") & ", " & pnt.Z.ToString("G15"))
            Next
        Catch ex As Exception

        Finally
            If fh IsNot Nothing Then fh.Close()
        End Try

    End Sub
    ''' <summary>
    ''' Writes every vertex in list order, one ToString("G15") line each, with no index indirection.
    ''' </summary>
    Public Overloads Shared Sub DumpVertexListToFile(ByVal vertexList As Polygon3d, ByVal fileName As String)
        If vertexList Is Nothing Then Exit Sub
        Dim fh As System.IO.StreamWriter = Nothing
        Try
            If System.IO.File.Exists(fileName) Then System.IO.File.Delete(fileName)

            fh = New System.IO.StreamWriter(fileName)

            For i As Integer = 0 To vertexList.Count - 1
                fh.WriteLine(vertexList(i).ToString("G15"))
            Next

        Catch ex As Exception

        Finally
            If fh IsNot Nothing Then fh.Close()
        End Try
    End Sub

    ''' <summary>
    ''' 2D counterpart of the Polygon3d dump; it writes only what Vector2d.ToString("G15") produces,
    ''' with no added Z column.
    ''' </summary>
    Public Overloads Shared Sub DumpVertexListToFile(ByVal vertexList As Polygon2d, ByVal fileName As String)
        If vertexList Is Nothing Then Exit Sub
        Dim fh As System.IO.StreamWriter = Nothing
        Try
            If System.IO.File.Exists(fileName) Then System.IO.File.Delete(fileName)

            fh = New System.IO.StreamWriter(fileName)

            For i As Integer = 0 To vertexList.Count - 1
                fh.WriteLine(vertexList(i).ToString("G15"))
            Next

        Catch ex As Exception

        Finally
            If fh IsNot Nothing Then fh.Close()
        End Try

    End Sub

End Class
End Namespace
