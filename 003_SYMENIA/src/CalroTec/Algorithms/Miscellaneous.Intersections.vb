' Provides geometric helpers for intersections, segment splitting, mesh index clean-up and grid
' conversion. Segment–segment intersection works in XY only; `SplitSegmentWithBoundary` uses it,
' together with a Y-then-X sort comparer, to cut a segment by a polygon. The vertical-plane
' triangle and rectangle routines are built on the vertical-plane segment routine and pair its
' edge hits. `SortLineSegmentsIntoPolygons` and `removeDuplicateElements` work on flat integer
' index lists, read in pairs and triples respectively. `GridToPolygon` and `CopyOneSurfaceToGrid`
' both read Z values stored row by row, at index j * nx + i.
Imports SYMENIA.CalroTec.Geometry
Imports DotSpatial.Projections
Imports SYMENIA.SYMENIAEntities
Imports SYMENIA.SVSFEModels
Imports SYMENIA.SYMENIAUtilities
Imports System.Runtime.CompilerServices
Imports Shapefile.FileFormats
Imports System.Linq.Enumerable

Namespace CalroTec.Algorithms
Partial Public Class Miscellaneous

#Region "Line Intersection Related Methods"
    ''' <summary>
    ''' Calculates the intersection of two line segments in 2D. Returns null if there is no intersection.
    ''' </summary>
    Public Shared Function LineSegmentLineSegment2DIntersection(ByVal l00 As Vector2f, ByVal l01 As Vector2f, ByVal l10 As Vector2f, ByVal l11 As Vector2f) As Vector2f
        ' Solves l00 + t*p = l10 + s*q in XY using 2D cross products, where d is the cross product
        ' of the two directions.
        Dim p As Vector2f = l01 - l00
        Dim q As Vector2f = l11 - l10
        Dim d As Single = p.X * q.Y - p.Y * q.X

        ' A near-zero d means the segments are parallel or one has zero length, so no single
        ' crossing exists. This early return also keeps A2B and C2D nonzero for the divisions
        ' below.
        If Math.Abs(d) < 0.000000001 Then Return Nothing

        Dim xx As Single = l10.X - l00.X
        Dim yy As Single = l10.Y - l00.Y

        Dim X00 As Single = xx * q.Y - yy * q.X
        Dim X11 As Single = xx * p.Y - yy * p.X
        ' t is the position along the first segment and s along the second; 0 is the start point
        ' and 1 is the end point.
        Dim t As Single = X00 / d
        Dim s As Single = X11 / d

        Dim A2B As Double = Math.Sqrt(((l00.X - l01.X) * (l00.X - l01.X)) + ((l00.Y - l01.Y) * (l00.Y - l01.Y)))
        Dim tolerance As Double = 0.0011    ' The tolerance to avoid external intersection. XY in meters.
        ' The fixed 0.0011 distance is turned into a parameter margin by dividing by the segment
        ' length. For a 10-unit segment, t may range from -0.00011 to 1.00011, so hits just past
        ' an endpoint still count.
        If t < -tolerance / A2B OrElse t > 1 + tolerance / A2B Then Return Nothing

        Dim C2D As Double = Math.Sqrt(((l10.X - l11.X) * (l10.X - l11.X)) + ((l10.Y - l11.Y) * (l10.Y - l11.Y)))
        If s < -tolerance / C2D OrElse s > 1 + tolerance / C2D Then Return Nothing

        ' The point is built from the first segment only, so it lies exactly on that segment even
        ' when t is slightly outside [0, 1].
        Return l00 + t * p

    End Function

    ''' <summary>
    ''' Calculates the intersection of two line segments in 2D. Returns null if there is no intersection. This method discards the Z values of the points.
    ''' </summary>
    Public Shared Function LineSegmentLineSegment2DIntersection(ByVal l00 As Vector3f, ByVal l01 As Vector3f, ByVal l10 As Vector3f, ByVal l11 As Vector3f) As Vector3f
        ' Same test as the 2D overload; only X and Y take part in d, t and s.
        Dim p As Vector3f = l01 - l00
        Dim q As Vector3f = l11 - l10
        Dim d As Single = p.X * q.Y - p.Y * q.X

        ' The threshold is shared with the double overloads' logic, but here it is compared
        ' against Single arithmetic.
        If Math.Abs(d) < 0.000000001 Then Return Nothing

        Dim xx As Single = l10.X - l00.X
        Dim yy As Single = l10.Y - l00.Y

        Dim X00 As Single = xx * q.Y - yy * q.X
        Dim X11 As Single = xx * p.Y - yy * p.X
        Dim t As Single = X00 / d
        Dim s As Single = X11 / d

        Dim A2B As Double = Math.Sqrt(((l00.X - l01.X) * (l00.X - l01.X)) + ((l00.Y - l01.Y) * (l00.Y - l01.Y)))
        Dim tolerance As Double = 0.0011    ' The tolerance to avoid external intersection. XY in meters.
        If t < -tolerance / A2B OrElse t > 1 + tolerance / A2B Then Return Nothing

        Dim C2D As Double = Math.Sqrt(((l10.X - l11.X) * (l10.X - l11.X)) + ((l10.Y - l11.Y) * (l10.Y - l11.Y)))
        If s < -tolerance / C2D OrElse s > 1 + tolerance / C2D Then Return Nothing

        ' The result is formed from full 3D vectors, so its Z follows the first segment at
        ' parameter t.
        Return l00 + t * p

    End Function

    ''' <summary>
    ''' Calculates the intersection of two line segments in 2D. Returns null if there is no intersection.
    ''' </summary>
    Public Shared Function LineSegmentLineSegment2DIntersection(ByVal l00 As Vector2d, ByVal l01 As Vector2d, ByVal l10 As Vector2d, ByVal l11 As Vector2d) As Vector2d
        ' Same algorithm as the other overloads, written with explicit components instead of
        ' vector operators.
        Dim vx0 As Double = l01.X - l00.X
        Dim vy0 As Double = l01.Y - l00.Y
        Dim vx1 As Double = l11.X - l10.X
        Dim vy1 As Double = l11.Y - l10.Y
        Dim D As Double = vx0 * vy1 - vy0 * vx1

        ' Doubles allow a much smaller parallel threshold than the Single overloads.
        If Math.Abs(D) < 0.00000000000001 Then Return Nothing

        Dim DX As Double = l10.X - l00.X
        Dim DY As Double = l10.Y - l00.Y
        Dim X00 As Double = DX * vy1 - DY * vx1
        Dim X11 As Double = DX * vy0 - DY * vx0
        Dim t As Double = X00 / D
        Dim s As Double = X11 / D

        Dim A2B As Double = Math.Sqrt(((l00.X - l01.X) * (l00.X - l01.X)) + ((l00.Y - l01.Y) * (l00.Y - l01.Y)))
        Dim tolerance As Double = 0.0011    ' The tolerance to avoid external intersection. XY in meters.
        If t < -tolerance / A2B OrElse t > 1 + tolerance / A2B Then Return Nothing

        Dim C2D As Double = Math.Sqrt(((l10.X - l11.X) * (l10.X - l11.X)) + ((l10.Y - l11.Y) * (l10.Y - l11.Y)))
        If s < -tolerance / C2D OrElse s > 1 + tolerance / C2D Then Return Nothing

        ' The returned point lies on the first segment.
        Return New Vector2d(l00.X + t * vx0, l00.Y + t * vy0)

    End Function

    ''' <summary>
    ''' Calculates the intersection of two line segments in 2D. Returns null if there is no intersection. This method discards the Z values of the points.
    ''' </summary>
    Public Shared Function LineSegmentLineSegment2DIntersection(ByVal l00 As Vector3d, ByVal l01 As Vector3d, ByVal l10 As Vector3d, ByVal l11 As Vector3d) As Vector3d
        ' Double 3D variant; the crossing test reads only X and Y.
        Dim p As Vector3d = l01 - l00
        Dim q As Vector3d = l11 - l10
        Dim d As Double = p.X * q.Y - p.Y * q.X

        If Math.Abs(d) < 0.00000000000001 Then Return Nothing

        Dim xx As Double = l10.X - l00.X
        Dim yy As Double = l10.Y - l00.Y

        Dim X00 As Double = xx * q.Y - yy * q.X
        Dim X11 As Double = xx * p.Y - yy * p.X
        Dim t As Double = X00 / d
        Dim s As Double = X11 / d

        Dim A2B As Double = Math.Sqrt(((l00.X - l01.X) * (l00.X - l01.X)) + ((l00.Y - l01.Y) * (l00.Y - l01.Y)))
        Dim tolerance As Double = 0.0011    ' The tolerance to avoid external intersection. XY in meters.
        If t < -tolerance / A2B OrElse t > 1 + tolerance / A2B Then Return Nothing

        Dim C2D As Double = Math.Sqrt(((l10.X - l11.X) * (l10.X - l11.X)) + ((l10.Y - l11.Y) * (l10.Y - l11.Y)))
        If s < -tolerance / C2D OrElse s > 1 + tolerance / C2D Then Return Nothing

        ' The whole 3D difference is scaled by t, so the returned Z lies on the first segment.
        Return l00 + t * p

    End Function
    ''' <summary>
    ''' Calculates the intersection of a vertical plane and line segment. 
    ''' </summary>
    ''' <param name="v0">The first end point of the line segment</param>
    ''' <param name="v1">The second end point of the line segment</param>
    ''' <returns>The intersection point if there is one. Null otherwise.</returns>
    Public Shared Function CalculateVerticalPlaneLineSegmentIntersection(ByRef v0 As Vec3, ByRef v1 As Vec3, ByRef plane As Geometry.Plane) As Vec3?
        ' The plane is A*x + B*y + D = 0 with normal (A, B, 0), so Z never affects the test. d is
        ' the normal's component along the segment direction.
        Dim v As Vec3 = v1 - v0
        Dim n As Vec3 = New Vec3(plane.A, plane.B, 0)
        Dim d As Double = n.Dot(v)

        If Math.Abs(d) < 0.00000000000001 Then Return Nothing  ' We consider the plane and line segment parallel if d is nearly 0
        ' Example: the plane x = 5 (A = 1, B = 0, D = -5) with v0 = (0,0,0) and v1 = (10,0,4)
        ' gives d = 10 and t = 0.5, so the point is (5,0,2).
        Dim t As Double = -(plane.A * v0.X + plane.B * v0.Y + plane.D) / d

        ' No tolerance is applied here, unlike the segment–segment routines. Both endpoints are
        ' inclusive, so a plane through a vertex hits both edges that meet there.
        If t >= 0 AndAlso t <= 1 Then
            Return v0 + v * t
        Else
            Return Nothing  ' If the intersection with the infinite line is outside the line segment, we don't consider it an intersection.
        End If
    End Function
    ''' <summary>
    ''' Calculates the intersection of a vertical plane and line segment. 
    ''' </summary>
    ''' <param name="v0">The first end point of the line segment</param>
    ''' <param name="v1">The second end point of the line segment</param>
    ''' <returns>The intersection point if there is one. Null otherwise.</returns>
    Public Shared Function CalculateVerticalPlaneLineSegmentIntersection(ByVal v0 As Vector3d, ByVal v1 As Vector3d, ByVal a As Double, ByVal b As Double, ByVal c As Double) As Vector3d
        ' Same computation as the Vec3 overload, with the plane given as a*x + b*y + c = 0.
        Dim v01x As Double = v1.X - v0.X
        Dim v01y As Double = v1.Y - v0.Y
        Dim v01z As Double = v1.Z - v0.Z
        Dim n As New Vector3d(a, b, 0)
        Dim d As Double = n.Dot(v01x, v01y, v01z)

        If Math.Abs(d) < 0.00000000000001 Then Return Nothing  ' We consider the plane and line segment parallel if d is nearly 0
        Dim t As Double = -(a * v0.X + b * v0.Y + c) / d

        If t >= 0 AndAlso t <= 1 Then
            ' The normal vector n is reused as the result. Its values are replaced with the
            ' segment direction, scaled by t and then offset by v0, and these steps must stay in
            ' this order.
            n.SetValues(v01x, v01y, v01z)
            n.MultiplyBy(t)
            n.IncreaseBy(v0)
            Return n
        Else
            Return Nothing  ' If the intersection with the infinite line is outside the line segment, we don't consider it an intersection.
        End If
    End Function
    ''' <summary>
    ''' Calculates the intersection of a vertical plane and a rectangle
    ''' </summary>
    Public Shared Function CalculateVerticalPlaneRectangleIntersection(ByVal v0 As Vector3d, ByVal v1 As Vector3d, ByVal v2 As Vector3d, ByVal v3 As Vector3d, ByVal a As Double, ByVal b As Double, ByVal c As Double) As Vector3d()
        ' Each of the four edges is tested in turn, from v0 to v3 and closing back to v0.
        Dim v01Int As Vector3d = CalculateVerticalPlaneLineSegmentIntersection(v0, v1, a, b, c)
        Dim v12Int As Vector3d = CalculateVerticalPlaneLineSegmentIntersection(v1, v2, a, b, c)
        Dim v23Int As Vector3d = CalculateVerticalPlaneLineSegmentIntersection(v2, v3, a, b, c)
        Dim v30Int As Vector3d = CalculateVerticalPlaneLineSegmentIntersection(v3, v0, a, b, c)

        ' Edge pairs are tried in a fixed order, and the first pair with two distinct points wins.
        ' This skips the duplicate hit produced when the plane passes exactly through a shared
        ' corner.
        If v01Int IsNot Nothing AndAlso v12Int IsNot Nothing AndAlso Not v01Int.EquivalentTo(v12Int, 3) Then
            Return {v01Int, v12Int}
        ElseIf v01Int IsNot Nothing AndAlso v23Int IsNot Nothing AndAlso Not v01Int.EquivalentTo(v23Int, 3) Then
            Return {v01Int, v23Int}
        ElseIf v01Int IsNot Nothing AndAlso v30Int IsNot Nothing AndAlso Not v01Int.EquivalentTo(v30Int, 3) Then
            Return {v01Int, v30Int}
        ElseIf v12Int IsNot Nothing AndAlso v23Int IsNot Nothing AndAlso Not v12Int.EquivalentTo(v23Int, 3) Then
            Return {v12Int, v23Int}
        ElseIf v12Int IsNot Nothing AndAlso v30Int IsNot Nothing AndAlso Not v12Int.EquivalentTo(v30Int, 3) Then
            Return {v12Int, v30Int}
        ElseIf v23Int IsNot Nothing AndAlso v30Int IsNot Nothing AndAlso Not v23Int.EquivalentTo(v30Int, 3) Then
            Return {v23Int, v30Int}
        Else
            ' Returned when fewer than two distinct hits exist, for example when the plane misses
            ' the shape or only touches one corner. An edge lying in the plane reports no hit of
            ' its own.
            Return Nothing
        End If
    End Function
    ''' <summary>
    ''' Calculates the intersection of a vertical plane and a triangle
    ''' </summary>
    Public Shared Function CalculateVerticalPlaneTriangleIntersection(ByVal v0 As Vector3d, ByVal v1 As Vector3d, ByVal v2 As Vector3d, ByVal a As Double, ByVal b As Double, ByVal c As Double) As Vector3d()
        ' Triangle version of the rectangle routine above, using three edges.
        Dim v01Int As Vector3d = CalculateVerticalPlaneLineSegmentIntersection(v0, v1, a, b, c)
        Dim v12Int As Vector3d = CalculateVerticalPlaneLineSegmentIntersection(v1, v2, a, b, c)
        Dim v20Int As Vector3d = CalculateVerticalPlaneLineSegmentIntersection(v2, v0, a, b, c)

        ' A plane through a vertex makes two edges report the same point. The EquivalentTo check
        ' rejects that pair so the next pair can supply the real second point.
        If v01Int IsNot Nothing AndAlso v12Int IsNot Nothing AndAlso Not v01Int.EquivalentTo(v12Int, 3) Then
            Return {v01Int, v12Int}
        ElseIf v12Int IsNot Nothing AndAlso v20Int IsNot Nothing AndAlso Not v12Int.EquivalentTo(v20Int, 3) Then
            Return {v12Int, v20Int}
        ElseIf v20Int IsNot Nothing AndAlso v01Int IsNot Nothing AndAlso Not v20Int.EquivalentTo(v01Int, 3) Then
            Return {v20Int, v01Int}
        Else
            Return Nothing
        End If
    End Function
    ''' <summary>
    ''' Calculates the intersection of a vertical plane and a triangle
    ''' </summary>
    Public Shared Function CalculateVerticalPlaneTriangleIntersection(ByRef v0 As Vec3, ByRef v1 As Vec3, ByRef v2 As Vec3, ByRef plane As Geometry.Plane) As (V0 As Vec3, V1 As Vec3)?
        ' Vec3 variant. It returns a nullable tuple, and coincident hits are judged by distance
        ' instead of EquivalentTo.
        Dim v01Int As Vec3? = CalculateVerticalPlaneLineSegmentIntersection(v0, v1, plane)
        Dim v12Int As Vec3? = CalculateVerticalPlaneLineSegmentIntersection(v1, v2, plane)
        Dim v20Int As Vec3? = CalculateVerticalPlaneLineSegmentIntersection(v2, v0, plane)

        ' Two hits closer than 1e-8 count as the same point, so that pair is skipped.
        If v01Int.HasValue AndAlso v12Int.HasValue AndAlso Not v01Int.Value.DistanceTo(v12Int.Value) < 0.00000001 Then
            Return (v01Int.Value, v12Int.Value)
        ElseIf v12Int.HasValue AndAlso v20Int.HasValue AndAlso Not v12Int.Value.DistanceTo(v20Int.Value) < 0.00000001 Then
            Return (v12Int.Value, v20Int.Value)
        ElseIf v20Int.HasValue AndAlso v01Int.HasValue AndAlso Not v20Int.Value.DistanceTo(v01Int.Value) < 0.00000001 Then
            Return (v20Int.Value, v01Int.Value)
        Else
            Return Nothing
        End If
    End Function



    ''' <summary>
    ''' Orders points by descending Y, and by descending X when the Y values differ by less than
    ''' 0.001. Points within 0.001 in both X and Y compare as equal. Example: (0,5), (3,5) and (1,2)
    ''' sort to (3,5), (0,5), (1,2).
    ''' </summary>
    Private Shared Function SortVector2dCallback(ByVal p0 As Vector3d, ByVal p1 As Vector3d) As Integer
        If Math.Abs(p1.Y - p0.Y) < 0.001 Then
            If Math.Abs(p1.X - p0.X) < 0.001 Then Return 0
            If p1.X < p0.X Then Return -1
            Return 1
        ElseIf p1.Y < p0.Y Then
            Return -1
        Else
            Return 1
        End If
    End Function

    ''' <summary>
    ''' Returns the pieces of the segment whose midpoints lie inside the boundary. Points are
    ''' collected in 3D, but the inside test is done in 2D.
    ''' </summary>
    Public Shared Function SplitSegmentWithBoundary(ByVal segment As Vector3d(), ByVal boundary As Polygon3d) As List(Of Vector3d())
        ' With no boundary, the whole segment is returned unsplit as one piece.
        If boundary Is Nothing Then Return New List(Of Vector3d()) From {segment}
        Dim boundary2d As Polygon2d = boundary.ToPolygon2d()

        ' Polygon3d is used here only as a point list. It holds the two endpoints plus every
        ' boundary crossing found.
        Dim pList As New Polygon3d From {segment(0), segment(1)}
        For i As Integer = 0 To boundary.Count - 1
            Dim bp0 As Vector3d = boundary(i)
            ' The Mod wraps the last vertex back to the first, so the boundary is treated as
            ' closed.
            Dim bp1 As Vector3d = boundary((i + 1) Mod boundary.Count)
            Dim intP As Vector3d = LineSegmentLineSegment2DIntersection(segment(0), segment(1), bp0, bp1)
            If intP IsNot Nothing Then pList.Add(intP)
        Next

        ' All points lie on one straight segment, so sorting by Y and then X orders them along it.
        ' That order may be the reverse of the input direction.
        pList.Sort(AddressOf SortVector2dCallback)
        Dim segments As New List(Of Vector3d())
        ' Example: the segment (0,0)–(10,0) and a boundary crossed at x = 2 and x = 8 sort to 10,
        ' 8, 2, 0. Only the middle piece, from (8,0) to (2,0), has its midpoint inside.
        For i As Integer = 0 To pList.Count - 2
            Dim p0 As Vector3d = pList(i)
            Dim p1 As Vector3d = pList(i + 1)
            ' Consecutive points that match in XY, such as crossings at a boundary vertex shared
            ' by two edges, would give a zero-length piece.
            If p0.EquivalentXYTo(p1, 3) Then Continue For
            If boundary2d.PointInside(((p0 + p1) / 2).ToVector2d) Then segments.Add(New Vector3d() {p0, p1})
        Next
        Return segments
    End Function

    ''' <summary>
    ''' Reads the input as consecutive index pairs, one per line segment, and chains segments that
    ''' share an index into index sequences. Each sequence is extended at its tail and head until no
    ''' remaining segment connects.
    ''' </summary>
    Public Shared Function SortLineSegmentsIntoPolygons(lineSegments As List(Of Integer)) As List(Of List(Of Integer))
        Dim result As New List(Of List(Of Integer))
        ' A copy is consumed so the caller's list is left untouched.
        Dim lineSegmentsCopy As New List(Of Integer)(lineSegments)

        ' A new chain starts from the first remaining pair. A single leftover index can never
        ' start a chain and is dropped.
        While lineSegmentsCopy.Count > 1
            If lineSegmentsCopy.Count > 1 Then
                result.Add(New List(Of Integer))
                result(result.Count - 1).Add(lineSegmentsCopy(0))
                result(result.Count - 1).Add(lineSegmentsCopy(1))
                lineSegmentsCopy.RemoveAt(0)
                lineSegmentsCopy.RemoveAt(0)
            End If

            Dim continueAdd As Boolean = True
            ' Repeats while the last pass extended the chain.
            While lineSegmentsCopy.Count > 0 AndAlso continueAdd
                continueAdd = False

                ' Tail scan: a segment that touches the chain's last index extends the chain by
                ' its other index.
                For i As Integer = 0 To lineSegmentsCopy.Count - 1 Step 2
                    If i + 1 >= lineSegmentsCopy.Count Then
                        ' This line segment is invalid
                        Continue For
                    End If
                    If lineSegmentsCopy(i) = result(result.Count - 1)(result(result.Count - 1).Count - 1) Then
                        ' A segment whose other end is the second-to-last index just repeats the
                        ' last edge, so it is removed without extending the chain.
                        If lineSegmentsCopy(i + 1) = result(result.Count - 1)(result(result.Count - 1).Count - 2) Then
                            lineSegmentsCopy.RemoveAt(i)
                            lineSegmentsCopy.RemoveAt(i)
                        Else
                            result(result.Count - 1).Add(lineSegmentsCopy(i + 1))
                            lineSegmentsCopy.RemoveAt(i)
                            lineSegmentsCopy.RemoveAt(i)
                            continueAdd = True
                        End If
                        ' Only one segment is consumed per scan because removals shift the indices
                        ' of the remaining pairs.
                        Exit For
                    ElseIf lineSegmentsCopy(i + 1) = result(result.Count - 1)(result(result.Count - 1).Count - 1) Then
                        If lineSegmentsCopy(i) = result(result.Count - 1)(result(result.Count - 1).Count - 2) Then
                            lineSegmentsCopy.RemoveAt(i)
                            lineSegmentsCopy.RemoveAt(i)
                        Else
                            result(result.Count - 1).Add(lineSegmentsCopy(i))
                            lineSegmentsCopy.RemoveAt(i)
                            lineSegmentsCopy.RemoveAt(i)
                            continueAdd = True
                        End If
                        Exit For
                    End If
                Next
                ' Head scan: this mirrors the tail scan but inserts at the front, comparing
                ' against the first two indices. Example: (1,2), (2,3), (3,1) becomes [1,2,3], and
                ' then the head scan yields [3,1,2,3]. A closed loop therefore repeats its end
                ' index.
                For i As Integer = 0 To lineSegmentsCopy.Count - 1 Step 2
                    If i + 1 >= lineSegmentsCopy.Count Then Continue For
                    If lineSegmentsCopy(i) = result(result.Count - 1)(0) Then
                        If lineSegmentsCopy(i + 1) = result(result.Count - 1)(1) Then
                            lineSegmentsCopy.RemoveAt(i)
                            lineSegmentsCopy.RemoveAt(i)
                        Else
                            result(result.Count - 1).Insert(0, lineSegmentsCopy(i + 1))
                            lineSegmentsCopy.RemoveAt(i)
                            lineSegmentsCopy.RemoveAt(i)
                            continueAdd = True
                        End If
                        Exit For
                    ElseIf lineSegmentsCopy(i + 1) = result(result.Count - 1)(0) Then
                        If lineSegmentsCopy(i) = result(result.Count - 1)(1) Then
                            lineSegmentsCopy.RemoveAt(i)
                            lineSegmentsCopy.RemoveAt(i)
                        Else
                            result(result.Count - 1).Insert(0, lineSegmentsCopy(i))
                            lineSegmentsCopy.RemoveAt(i)
                            lineSegmentsCopy.RemoveAt(i)
                            continueAdd = True
                        End If
                        Exit For
                    End If
                Next
            End While
        End While

        Return result
    End Function

    ''' <summary>
    ''' Do not copy this routine unless one has a strong idea of what it is doing. It is not very efficient
    ''' </summary>
    Public Function removeDuplicateElements(ByVal elementList As List(Of Integer), ByVal duplicateElementIDList As List(Of Integer)) As List(Of Integer)
        ' Reads elementList as consecutive triples, one per element. It returns the list without
        ' repeated triples and puts the element positions of the repeats into
        ' duplicateElementIDList.
        If IsNothing(duplicateElementIDList) Then
            duplicateElementIDList = New List(Of Integer)
        Else
            duplicateElementIDList.Clear()
        End If
        Dim retList As New List(Of Integer)
        ' Triples are grouped by their smallest index, so only triples sharing that index are
        ' compared.
        Dim sortedDict As New SortedDictionary(Of Integer, List(Of List(Of Integer)))
        ' Expects a count that is a multiple of three. Otherwise the reads at i + 1 and i + 2 run
        ' past the end.
        For i = 0 To elementList.Count - 1 Step 3
            Dim id1 As Integer = elementList(i)
            Dim id2 As Integer = elementList(i + 1)
            Dim id3 As Integer = elementList(i + 2)
            Dim templet As New List(Of Integer) From {id1, id2, id3}
            ' Sorting makes the comparison independent of index order, so (3,1,2) matches (1,2,3).
            templet.Sort()
            If Not sortedDict.Keys.Contains(templet(0)) Then
                Dim llist As New List(Of List(Of Integer))
                llist.Add(templet)
                sortedDict.Add(templet(0), llist)
                ' The first occurrence is kept with its original index order.
                retList.AddRange({id1, id2, id3})
                Continue For
            Else
                Dim llist As List(Of List(Of Integer)) = sortedDict(templet(0))
                Dim isDuplicate As Boolean = False
                For Each tl As List(Of Integer) In llist
                    If tl(1) = templet(1) AndAlso tl(2) = templet(2) Then
                        isDuplicate = True
                        Exit For
                    End If
                    If tl(1) = templet(2) AndAlso tl(2) = templet(1) Then
                        isDuplicate = True
                        Exit For
                    End If
                Next
                If isDuplicate Then
                    ' This records the element position, not the list offset. Example: for [1,2,3,
                    ' 3,1,2, 4,5,6] the result is [1,2,3,4,5,6] and the recorded duplicate is 1.
                    duplicateElementIDList.Add(i \ 3)
                Else
                    llist.Add(templet)
                    sortedDict(templet(0)) = llist
                    retList.AddRange({id1, id2, id3})
                End If
            End If
        Next
        Return retList
    End Function

    ''' <summary>
    ''' Walks the outer ring of the grid: along the first Y row, up the last X column, back along
    ''' the last Y row, and down the first X column. Z is read at index j * nx + i. Each corner
    ''' appears once and the first point is not repeated, so nx = 3 and ny = 2 give 2*2 + 2*1 = 6
    ''' points.
    ''' </summary>
    Public Shared Function GridToPolygon(geometryNode As GeometryNode) As Polygon3d

        Dim retPolygone As New Polygon3d
        Dim nx As Integer = geometryNode.GridXCurrent.Count
        Dim ny As Integer = geometryNode.GridYCurrent.Count
        ' Covers the first row (j = 0), where the Z index is simply i. It stops one before the
        ' corner that the next loop starts with.
        For i = 0 To nx - 2
            retPolygone.Add(New Vector3d(geometryNode.GridXCurrent(i), geometryNode.GridYCurrent(0), geometryNode.GridZCurrent(i)))
        Next
        ' Covers the last column. i here is the Y index, so Z is at i * nx + nx - 1.
        For i = 0 To ny - 2
            retPolygone.Add(New Vector3d(geometryNode.GridXCurrent(nx - 1),
                                         geometryNode.GridYCurrent(i),
                                         geometryNode.GridZCurrent(i * nx + (nx - 1))))
        Next
        ' Runs back along the last row from the far corner.
        For i = nx - 1 To 1 Step -1
            retPolygone.Add(New Vector3d(geometryNode.GridXCurrent(i),
                                         geometryNode.GridYCurrent(ny - 1),
                                         geometryNode.GridZCurrent((ny - 1) * nx + (i))))
        Next
        ' Runs down the first column. It stops at 1 because index 0 is the starting corner.
        For i = ny - 1 To 1 Step -1
            retPolygone.Add(New Vector3d(geometryNode.GridXCurrent(0),
                                         geometryNode.GridYCurrent(i),
                                         geometryNode.GridZCurrent(i * nx)))
        Next


        Return retPolygone

    End Function

    ''' <summary>
    ''' Copy a  sourceSurface to aGrid object. This code replaces the GENERALDEF.CopySurfaceXYToGrid() method that operated on siteItem.geometryNode.Grid
    ''' </summary>
    ''' <param name="sourceSurface"></param>
    ''' <param name="aGrid"></param>
    Public Shared Sub CopyOneSurfaceToGrid(ByVal sourceSurface As OneSurface, ByVal aGrid As Gridd, ByVal offset As Double)
        aGrid.SurfaceOption = sourceSurface.SurfaceOption
        aGrid.SurfaceConstant = sourceSurface.SurfaceConstant
        ' NX must be set before the Z loop below, because that loop indexes GridZs through
        ' aGrid.NX. X values are narrowed to Single.
        aGrid.NX = sourceSurface.GridXs.Count                    ' Define a Y and Y axis that gtd.xs and gtd.ys.
        For i As Integer = 0 To sourceSurface.GridXs.Count - 1
            aGrid.X(i) = CSng(sourceSurface.GridXs(i))
        Next
        aGrid.NY = sourceSurface.GridYs.Count
        For j As Integer = 0 To sourceSurface.GridYs.Count - 1
            aGrid.Y(j) = CSng(sourceSurface.GridYs(j))
        Next

        For i As Integer = 0 To sourceSurface.GridXs.Count - 1
            For j As Integer = 0 To sourceSurface.GridYs.Count - 1
                ' Z is stored row by row: entry j * NX + i holds column i of row j.
                Dim gtdz As GeneralDEF.GRID_Z = sourceSurface.GridZs(aGrid.NX * j + i)                    'REF:: ZZZ = (YYY * nx) + XXX
                ' Only entries with isSet = 1 get a value, shifted by offset. Unset entries become
                ' NaN.
                If gtdz.isSet = 1 Then
                    aGrid.Z(i, j) = gtdz.Z + offset
                Else
                    aGrid.Z(i, j) = Double.NaN
                End If
            Next
        Next
        ' A missing source mesh clears the grid's mesh. Otherwise the nodes are copied into the
        ' grid's existing list, or into a new list if it has none.
        If (sourceSurface.MeshNodes Is Nothing) Then
            aGrid.MeshNodes = Nothing
        Else
            If (aGrid.MeshNodes Is Nothing) Then
                aGrid.MeshNodes = New Polygon3d(sourceSurface.MeshNodes)
            Else
                aGrid.MeshNodes.Clear()
                aGrid.MeshNodes.AddRange(sourceSurface.MeshNodes)
            End If
        End If

        ' Indexes are handled the same way as the nodes: Nothing is passed through, and an
        ' existing list is cleared and refilled.
        If (sourceSurface.MeshIndexes Is Nothing) Then
            aGrid.MeshIndexes = Nothing
        Else
            If (aGrid.MeshIndexes Is Nothing) Then
                aGrid.MeshIndexes = New List(Of Integer)(sourceSurface.MeshIndexes)
            Else
                aGrid.MeshIndexes.Clear()
                aGrid.MeshIndexes.AddRange(sourceSurface.MeshIndexes)
            End If
        End If
    End Sub


    Public Shared Sub GenerateLookupTablesForMesh(ByVal nodes As Polygon3d, ByVal indexes As List(Of Integer))
        ' Forwards to the overload that takes a leading integer, passing 0 for it.
        GenerateLookupTablesForMesh(0, nodes, indexes)
    End Sub

#End Region

End Class
End Namespace
