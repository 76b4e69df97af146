Imports SYMENIA.CalroTec.Geometry
Imports SYMENIA.SVSFEModels
Imports SYMENIA.SVSFEModels.GeneralDEF

Namespace SYMENIAUtilities
    ''' <summary>
    ''' The point, segment and region tests the other pieces of Geometry and their callers use by
    ''' these names (written from the call sites; LineLine2DIntersected is the public form of the
    ''' private copy in CalroTec's PolygonLineSegmentsd).
    ''' </summary>
    Partial Public Class Geometry

        ''' <summary>
        ''' True when segment (x1,y1)-(x2,y2) meets segment (x3,y3)-(x4,y4); (x, y) is the crossing.
        ''' isEndPoint is set when the crossing lies within tolerance of an end point, which then
        ''' becomes the crossing. Parallel segments never meet.
        ''' </summary>
        Public Shared Function LineLine2DIntersected(x1 As Double, y1 As Double, x2 As Double, y2 As Double, x3 As Double, y3 As Double, x4 As Double, y4 As Double, Optional ByRef x As Double = 0, Optional ByRef y As Double = 0, Optional ByRef isEndPoint As Boolean = False, Optional tolerance As Double = 0.0044) As Boolean
            Dim denum As Double = (y4 - y3) * (x2 - x1) - (x4 - x3) * (y2 - y1)
            If Math.Abs(denum) < 0.0000000001 Then Return False
            Dim Ua As Double = ((x4 - x3) * (y1 - y3) - (y4 - y3) * (x1 - x3)) / denum
            Dim Ub As Double = ((x2 - x1) * (y1 - y3) - (y2 - y1) * (x1 - x3)) / denum
            x = x1 + Ua * (x2 - x1)
            y = y1 + Ua * (y2 - y1)
            isEndPoint = False
            For Each p As Double() In {New Double() {x1, y1}, New Double() {x2, y2}, New Double() {x3, y3}, New Double() {x4, y4}}
                If Math.Abs(x - p(0)) < tolerance AndAlso Math.Abs(y - p(1)) < tolerance Then
                    x = p(0)
                    y = p(1)
                    isEndPoint = True
                End If
            Next
            Return Ua >= -0.001 AndAlso Ua <= 1.001 AndAlso Ub >= -0.001 AndAlso Ub <= 1.001
        End Function

        ''' <summary>
        ''' True when the two 3D segments come closer than tolerance; (x, y, z) is the middle of the
        ''' closest points. isParallel is set for parallel segments, which never meet.
        ''' </summary>
        Public Shared Function LineLine3DIntersected(x1 As Double, y1 As Double, z1 As Double, x2 As Double, y2 As Double, z2 As Double, x3 As Double, y3 As Double, z3 As Double, x4 As Double, y4 As Double, z4 As Double, Optional ByRef x As Double = 0, Optional ByRef y As Double = 0, Optional ByRef z As Double = 0, Optional ByRef isParallel As Boolean = False, Optional tolerance As Double = 0.0044) As Boolean
            Dim d1 As New Vector3d(x2 - x1, y2 - y1, z2 - z1)
            Dim d2 As New Vector3d(x4 - x3, y4 - y3, z4 - z3)
            Dim r As New Vector3d(x1 - x3, y1 - y3, z1 - z3)
            Dim a As Double = d1.X * d1.X + d1.Y * d1.Y + d1.Z * d1.Z
            Dim b As Double = d1.X * d2.X + d1.Y * d2.Y + d1.Z * d2.Z
            Dim c As Double = d2.X * d2.X + d2.Y * d2.Y + d2.Z * d2.Z
            Dim d As Double = d1.X * r.X + d1.Y * r.Y + d1.Z * r.Z
            Dim e As Double = d2.X * r.X + d2.Y * r.Y + d2.Z * r.Z
            Dim denom As Double = a * c - b * b
            isParallel = Math.Abs(denom) < 0.0000000001
            If isParallel Then Return False
            Dim s As Double = (b * e - c * d) / denom
            Dim t As Double = (a * e - b * d) / denom
            If s < -0.001 OrElse s > 1.001 OrElse t < -0.001 OrElse t > 1.001 Then Return False
            Dim px As Double = x1 + s * d1.X, py As Double = y1 + s * d1.Y, pz As Double = z1 + s * d1.Z
            Dim qx As Double = x3 + t * d2.X, qy As Double = y3 + t * d2.Y, qz As Double = z3 + t * d2.Z
            x = (px + qx) / 2
            y = (py + qy) / 2
            z = (pz + qz) / 2
            Return Math.Sqrt((px - qx) ^ 2 + (py - qy) ^ 2 + (pz - qz) ^ 2) < tolerance
        End Function

        Public Shared Function PointInsideCircle(xc As Double, yc As Double, r As Double, x As Double, y As Double) As Boolean
            Return (x - xc) * (x - xc) + (y - yc) * (y - yc) < r * r
        End Function

        ''' <summary>
        ''' CCW for a positive signed area of the first n vertices, CW for a negative one, NULL for
        ''' fewer than 3 vertices or no area.
        ''' </summary>
        Public Shared Function TestPolygonCCWorCW(n As Integer, pVertex As OneRegionPoint()) As POINTS_DIRECTION
            If n < 3 OrElse pVertex Is Nothing Then Return POINTS_DIRECTION.NULL
            Dim area As Double = 0
            For i As Integer = 0 To n - 1
                Dim j As Integer = (i + 1) Mod n
                area += pVertex(i).X * pVertex(j).Y - pVertex(j).X * pVertex(i).Y
            Next
            If area > 0 Then Return POINTS_DIRECTION.CCW
            If area < 0 Then Return POINTS_DIRECTION.CW
            Return POINTS_DIRECTION.NULL
        End Function

        ''' <summary>
        ''' Signed plan (X, Y) area of the closed polygon, positive when counter-clockwise.
        ''' </summary>
        Public Shared Function PolygonArea2D(pointsList As List(Of SIMPLE_3D_POINT_D)) As Double
            Dim area As Double = 0
            For i As Integer = 0 To pointsList.Count - 1
                Dim j As Integer = (i + 1) Mod pointsList.Count
                area += pointsList(i).X * pointsList(j).Y - pointsList(j).X * pointsList(i).Y
            Next
            Return area / 2
        End Function

        ''' <summary>
        ''' Even-odd test in plan. A point within 1e-9 of an edge is inside only when
        ''' includeBoundary is set.
        ''' </summary>
        Private Shared Function PointInsidePolygonXY(n As Integer, getX As Func(Of Integer, Double), getY As Func(Of Integer, Double), x As Double, y As Double, includeBoundary As Boolean) As Boolean
            Dim inside As Boolean = False
            Dim j As Integer = n - 1
            For i As Integer = 0 To n - 1
                Dim xi As Double = getX(i), yi As Double = getY(i), xj As Double = getX(j), yj As Double = getY(j)
                Dim ex As Double = xj - xi, ey As Double = yj - yi
                Dim len2 As Double = ex * ex + ey * ey
                Dim t As Double = If(len2 > 0, ((x - xi) * ex + (y - yi) * ey) / len2, 0)
                t = Math.Max(0, Math.Min(1, t))
                If (x - xi - t * ex) ^ 2 + (y - yi - t * ey) ^ 2 < 1.0E-18 Then Return includeBoundary
                If (yi > y) <> (yj > y) AndAlso x < (xj - xi) * (y - yi) / (yj - yi) + xi Then inside = Not inside
                j = i
            Next
            Return inside
        End Function

        Public Shared Function PointInsidePolygonExcludeBoundary(polygon As Polygon3d, x As Double, y As Double, Optional includeBoundary As Boolean = False, Optional reverse As Boolean = False) As Boolean
            Dim inside As Boolean = PointInsidePolygonXY(polygon.Count, Function(i) polygon(i).X, Function(i) polygon(i).Y, x, y, includeBoundary)
            Return inside <> reverse
        End Function

        Public Shared Function PointInsidePolygonExcludeBoundary(pVertex As OneRegionPoint(), n As Integer, x As Double, y As Double, Optional includeBoundary As Boolean = False, Optional reverse As Boolean = False) As Boolean
            Dim inside As Boolean = PointInsidePolygonXY(n, Function(i) pVertex(i).X, Function(i) pVertex(i).Y, x, y, includeBoundary)
            Return inside <> reverse
        End Function

        ''' <summary>
        ''' Nearest point (x, y) on segment (x1,y1)-(x2,y2) to (x0,y0) and its distance; True when
        ''' the perpendicular foot lies on the segment.
        ''' </summary>
        Public Shared Function PointLineSegmentIntersection(x0 As Double, y0 As Double, x1 As Double, y1 As Double, x2 As Double, y2 As Double, ByRef x As Double, ByRef y As Double, ByRef dist As Double) As Boolean
            Dim ex As Double = x2 - x1, ey As Double = y2 - y1
            Dim len2 As Double = ex * ex + ey * ey
            Dim t As Double = If(len2 > 0, ((x0 - x1) * ex + (y0 - y1) * ey) / len2, 0)
            Dim onSegment As Boolean = t >= 0 AndAlso t <= 1
            t = Math.Max(0, Math.Min(1, t))
            x = x1 + t * ex
            y = y1 + t * ey
            dist = Math.Sqrt((x0 - x) ^ 2 + (y0 - y) ^ 2)
            Return onSegment
        End Function

        ''' <summary>
        ''' True when (x0,y0) is within the squared distances of the segment: dxSq and dySq per axis
        ''' and distSq in all, measured to the nearest point of the segment. onPoint is set when that
        ''' point is an end point.
        ''' </summary>
        Public Shared Function IsPointNearLineSegment(x0 As Double, y0 As Double, x1 As Double, y1 As Double, x2 As Double, y2 As Double, dxSq As Double, dySq As Double, distSq As Double, Optional ByRef onPoint As Boolean = False) As Boolean
            Dim x, y, d As Double
            Dim onSegment As Boolean = PointLineSegmentIntersection(x0, y0, x1, y1, x2, y2, x, y, d)
            onPoint = Not onSegment
            Return (x0 - x) ^ 2 <= dxSq AndAlso (y0 - y) ^ 2 <= dySq AndAlso d * d <= distSq
        End Function

        ''' <summary>
        ''' A point is inside a region when it is inside an odd number of its polygons (so the
        ''' inner polygons cut holes) or inside one of its circles. With ignoreHoles only the first
        ''' polygon counts. The plan outline is the same for every surface, so surfaceIndex does
        ''' not change the answer.
        ''' </summary>
        Public Shared Function PointInsideCurrentRegion(systemType As SYSTEM_TYPE, RegionInfoList As ArrayList, regionIndex As Integer, surfaceIndex As Integer, x As Double, y As Double, Optional includeBoundary As Boolean = False, Optional ignoreHoles As Boolean = False) As Boolean
            Dim aRegion As OneRegion = DirectCast(RegionInfoList(regionIndex), OneRegion)
            Dim inside As Boolean = False
            For Each poly As OneRegionPolygon In aRegion.PolygonList
                If PointInsidePolygonExcludeBoundary(poly.pVertex, poly.nVertex, x, y, includeBoundary) Then inside = Not inside
                If ignoreHoles Then Exit For
            Next
            If inside Then Return True
            For Each aCircle As Object In aRegion.CircleList
                If PointInsideCircle(aCircle.point0.X, aCircle.point0.Y, aCircle.radius, x, y) Then Return True
            Next
            Return False
        End Function

        ''' <summary>
        ''' The first region (by index) holding the point; its index goes to regionIndex, and
        ''' faceIndex is the polygon of that region the point is in. insideHole is set when the
        ''' point is in the region's outline but in one of its holes, onBoundary when it lies on an
        ''' edge.
        ''' </summary>
        Public Shared Function PointInsideRegions(systemType As SYSTEM_TYPE, RegionInfoList As ArrayList, x As Double, y As Double, Optional ByRef regionIndex As Integer = -1, Optional ByRef faceIndex As Integer = -1, Optional ByRef insideHole As Boolean = False, Optional ByRef onBoundary As Boolean = False) As Boolean
            regionIndex = -1 : faceIndex = -1 : insideHole = False : onBoundary = False
            For r As Integer = 0 To RegionInfoList.Count - 1
                Dim aRegion As OneRegion = DirectCast(RegionInfoList(r), OneRegion)
                Dim count As Integer = 0
                For p As Integer = 0 To aRegion.PolygonList.Count - 1
                    Dim poly As OneRegionPolygon = DirectCast(aRegion.PolygonList(p), OneRegionPolygon)
                    If PointInsidePolygonExcludeBoundary(poly.pVertex, poly.nVertex, x, y, True) Then
                        If Not PointInsidePolygonExcludeBoundary(poly.pVertex, poly.nVertex, x, y, False) Then onBoundary = True
                        count += 1
                        faceIndex = p
                    End If
                Next
                If count Mod 2 = 1 OrElse PointInsideCurrentRegion(systemType, RegionInfoList, r, -1, x, y) Then
                    regionIndex = r
                    Return True
                End If
                If count > 0 Then insideHole = True
                onBoundary = False
                faceIndex = -1
            Next
            Return False
        End Function

        ''' <summary>
        ''' True when some region other than skipRegionIndex holds the point, its edges included (a
        ''' probe along a shared edge lies on them). boxList holds one plan bounding box per region
        ''' (same index) for a quick reject; a shorter list skips it.
        ''' </summary>
        Public Shared Function PointInsideRegions(systemType As SYSTEM_TYPE, RegionInfoList As ArrayList, x As Double, y As Double, boxList As List(Of BoundingBox2d), skipRegionIndex As Integer, surfaceIndex As Integer) As Boolean
            For r As Integer = 0 To RegionInfoList.Count - 1
                If r = skipRegionIndex Then Continue For
                If boxList IsNot Nothing AndAlso r < boxList.Count AndAlso
                   (x < boxList(r).MinX OrElse x > boxList(r).MaxX OrElse y < boxList(r).MinY OrElse y > boxList(r).MaxY) Then Continue For
                If PointInsideCurrentRegion(systemType, RegionInfoList, r, surfaceIndex, x, y, True) Then Return True
            Next
            Return False
        End Function

        ''' <summary>
        ''' True when the point lies inside a region other than regionIdx; otherRegionIdx gets that
        ''' region. insideLeft and insideRight are set when the points a thousandth of the box
        ''' width to the left and to the right of it are inside that region as well.
        ''' </summary>
        Public Shared Function PointInsideOtherPolygons(systemType As SYSTEM_TYPE, RegionInfoList As ArrayList, regionIdx As Integer, polyIdx As Integer, x As Double, y As Double, boxList As List(Of BoundingBox2d), ByRef otherRegionIdx As Integer, ByRef insideLeft As Boolean, ByRef insideRight As Boolean) As Boolean
            otherRegionIdx = -1 : insideLeft = False : insideRight = False
            For r As Integer = 0 To RegionInfoList.Count - 1
                If r = regionIdx Then Continue For
                If boxList IsNot Nothing AndAlso r < boxList.Count AndAlso
                   (x < boxList(r).MinX OrElse x > boxList(r).MaxX OrElse y < boxList(r).MinY OrElse y > boxList(r).MaxY) Then Continue For
                If PointInsideCurrentRegion(systemType, RegionInfoList, r, -1, x, y, True) Then
                    otherRegionIdx = r
                    Dim d As Double = If(boxList IsNot Nothing AndAlso r < boxList.Count, Math.Max(0.07, (boxList(r).MaxX - boxList(r).MinX) / 1000), 0.07)
                    insideLeft = PointInsideCurrentRegion(systemType, RegionInfoList, r, -1, x - d, y)
                    insideRight = PointInsideCurrentRegion(systemType, RegionInfoList, r, -1, x + d, y)
                    Return True
                End If
            Next
            Return False
        End Function

        Public Shared Function TriangleArea(x1 As Double, y1 As Double, x2 As Double, y2 As Double, x3 As Double, y3 As Double) As Double
            Return Math.Abs((x2 - x1) * (y3 - y1) - (x3 - x1) * (y2 - y1)) / 2
        End Function

        Public Shared Function DistanceBetween2Points(p1 As SIMPLE_2D_POINT_D, p2 As SIMPLE_2D_POINT_D) As Double
            Return Math.Sqrt((p2.X - p1.X) ^ 2 + (p2.Y - p1.Y) ^ 2)
        End Function

        Public Shared Function IsPointOnCircle(p As Vector2d, center As Vector2d, radius As Double, Optional tolerance As Double = 0.0044) As Boolean
            Return Math.Abs(p.DistanceTo(center) - radius) < tolerance
        End Function

        ''' <summary>
        ''' True when (x0,y0) lies on segment (ax,ay)-(nx,ny) within 0.0044.
        ''' </summary>
        Public Shared Function isPointInALine2D(x0 As Double, y0 As Double, ax As Double, ay As Double, nx As Double, ny As Double) As Boolean
            Dim x, y, d As Double
            PointLineSegmentIntersection(x0, y0, ax, ay, nx, ny, x, y, d)
            Return d < 0.0044
        End Function

        ''' <summary>
        ''' Angle in radians from the direction (x1,y1) to (x2,y2), in (-pi, pi].
        ''' </summary>
        Public Shared Function Angle2D(x1 As Double, y1 As Double, x2 As Double, y2 As Double) As Double
            Dim dtheta As Double = Math.Atan2(y2, x2) - Math.Atan2(y1, x1)
            While dtheta > Math.PI
                dtheta -= 2 * Math.PI
            End While
            While dtheta <= -Math.PI
                dtheta += 2 * Math.PI
            End While
            Return dtheta
        End Function

        ''' <summary>
        ''' The point at distance d from p0 toward p1.
        ''' </summary>
        Public Shared Sub GetSlopeOnePoint_distance(p0 As SIMPLE_2D_POINT_D, p1 As SIMPLE_2D_POINT_D, d As Double, ByRef xs As Double, ByRef ys As Double)
            Dim len As Double = DistanceBetween2Points(p0, p1)
            Dim t As Double = If(len > 0, d / len, 0)
            xs = p0.X + t * (p1.X - p0.X)
            ys = p0.Y + t * (p1.Y - p0.Y)
        End Sub

        ''' <summary>
        ''' CONVEX when all turns of the first n vertices go the same way, CONCAVE otherwise, NULL
        ''' for fewer than 3 vertices.
        ''' </summary>
        Public Shared Function TestPolygonConvex(n As Integer, pVertex As SIMPLE_2D_POINT_D()) As POLYGON_TYPE
            If n < 3 Then Return POLYGON_TYPE.NULL
            Dim sign As Integer = 0
            For i As Integer = 0 To n - 1
                Dim a = pVertex(i), b = pVertex((i + 1) Mod n), c = pVertex((i + 2) Mod n)
                Dim cross As Double = (b.X - a.X) * (c.Y - b.Y) - (b.Y - a.Y) * (c.X - b.X)
                If cross <> 0 Then
                    If sign = 0 Then
                        sign = Math.Sign(cross)
                    ElseIf Math.Sign(cross) <> sign Then
                        Return POLYGON_TYPE.CONCAVE
                    End If
                End If
            Next
            Return POLYGON_TYPE.CONVEX
        End Function

        ''' <summary>
        ''' True when the point is inside the polygon or on its boundary (within tolerance, 0.0044
        ''' when tolerance is negative); bInside and bOnBoundary tell which.
        ''' </summary>
        Public Shared Function PointInsidePolygonIncludeBoundary(pVertex As OneRegionPoint(), n As Integer, x As Double, y As Double, ByRef bInside As Boolean, ByRef bOnBoundary As Boolean, Optional tolerance As Double = -1) As Boolean
            Dim onVertex As Boolean, vertexIndex As Integer
            If tolerance < 0 Then tolerance = 0.0044
            Dim result As Boolean = IsPointInPolygon(pVertex, n, x, y, onVertex, bOnBoundary, vertexIndex, tolerance)
            bOnBoundary = bOnBoundary OrElse onVertex
            bInside = result AndAlso Not bOnBoundary
            Return result
        End Function

        ''' <summary>
        ''' True when the point is inside the polygon or on its boundary. onVertex (with the
        ''' vertex in vertexIndex) or onSegment (with the segment's first vertex) tell a boundary
        ''' point.
        ''' </summary>
        Public Shared Function IsPointInPolygon(pVertex As OneRegionPoint(), n As Integer, x As Double, y As Double, ByRef onVertex As Boolean, ByRef onSegment As Boolean, ByRef vertexIndex As Integer, Optional tolerance As Double = 0.0044) As Boolean
            onVertex = False : onSegment = False : vertexIndex = -1
            For i As Integer = 0 To n - 1
                If Math.Abs(pVertex(i).X - x) < tolerance AndAlso Math.Abs(pVertex(i).Y - y) < tolerance Then
                    onVertex = True
                    vertexIndex = i
                    Return True
                End If
            Next
            For i As Integer = 0 To n - 1
                Dim j As Integer = (i + 1) Mod n
                Dim px, py, d As Double
                If PointLineSegmentIntersection(x, y, pVertex(i).X, pVertex(i).Y, pVertex(j).X, pVertex(j).Y, px, py, d) AndAlso d < tolerance Then
                    onSegment = True
                    vertexIndex = i
                    Return True
                End If
            Next
            Return PointInsidePolygonExcludeBoundary(pVertex, n, x, y)
        End Function

        ''' <summary>
        ''' Bilinear value at (x, y) in the cell with corners (x0,y0), (x1,y1), (x2,y2), (x3,y3)
        ''' counterclockwise from the lower left, holding values v0..v3.
        ''' </summary>
        Public Shared Function GetZValueFromRectangle(x As Double, y As Double, x0 As Double, y0 As Double, v0 As Double, x1 As Double, y1 As Double, v1 As Double, x2 As Double, y2 As Double, v2 As Double, x3 As Double, y3 As Double, v3 As Double) As Double
            Dim tx As Double = If(x1 <> x0, (x - x0) / (x1 - x0), 0)
            Dim ty As Double = If(y3 <> y0, (y - y0) / (y3 - y0), 0)
            Return (1 - tx) * (1 - ty) * v0 + tx * (1 - ty) * v1 + tx * ty * v2 + (1 - tx) * ty * v3
        End Function

        ''' <summary>
        ''' Trilinear value at (x, y, z) in the cell whose lower four corners (counterclockwise from
        ''' the lower left) come first, then the upper four in the same order.
        ''' </summary>
        Public Shared Function GetZValueFromCubic(x As Double, y As Double, z As Double,
                                                  x0 As Double, y0 As Double, z0 As Double, v0 As Double, x1 As Double, y1 As Double, z1 As Double, v1 As Double,
                                                  x2 As Double, y2 As Double, z2 As Double, v2 As Double, x3 As Double, y3 As Double, z3 As Double, v3 As Double,
                                                  x4 As Double, y4 As Double, z4 As Double, v4 As Double, x5 As Double, y5 As Double, z5 As Double, v5 As Double,
                                                  x6 As Double, y6 As Double, z6 As Double, v6 As Double, x7 As Double, y7 As Double, z7 As Double, v7 As Double) As Double
            Dim tz As Double = If(z4 <> z0, (z - z0) / (z4 - z0), 0)
            Dim lower As Double = GetZValueFromRectangle(x, y, x0, y0, v0, x1, y1, v1, x2, y2, v2, x3, y3, v3)
            Dim upper As Double = GetZValueFromRectangle(x, y, x4, y4, v4, x5, y5, v5, x6, y6, v6, x7, y7, v7)
            Return (1 - tz) * lower + tz * upper
        End Function

        ''' <summary>
        ''' Appends the arc of the slip circle from pStart to pEnd (the shorter way round) as
        ''' segment end points: each inner arc point twice, closing the segment before it and
        ''' opening the next one.
        ''' </summary>
        Public Shared Sub MakeSlipSurfaceArcPoints(ByRef lineSegmentPoints As Polygon3d, center As SIMPLE_2D_POINT_D, radius As Double, pStart As SIMPLE_2D_POINT_D, pEnd As SIMPLE_2D_POINT_D)
            Const STEPS As Integer = 30
            Dim a0 As Double = Math.Atan2(pStart.Y - center.Y, pStart.X - center.X)
            Dim sweep As Double = Angle2D(pStart.X - center.X, pStart.Y - center.Y, pEnd.X - center.X, pEnd.Y - center.Y)
            For i As Integer = 1 To STEPS - 1
                Dim a As Double = a0 + sweep * i / STEPS
                Dim p As New Vector3d(center.X + radius * Math.Cos(a), center.Y + radius * Math.Sin(a), 0)
                lineSegmentPoints.Add(p)
                lineSegmentPoints.Add(New Vector3d(p.X, p.Y, 0))
            Next
        End Sub

        ''' <summary>
        ''' A 3D direction with the cross and dot products the plane and side tests use.
        ''' </summary>
        Public Class Vector
            Public X, Y, Z As Double

            Public Sub New(x As Double, y As Double, z As Double)
                Me.X = x
                Me.Y = y
                Me.Z = z
            End Sub

            Public Function CrossProduct(v As Vector) As Vector
                Return New Vector(Y * v.Z - Z * v.Y, Z * v.X - X * v.Z, X * v.Y - Y * v.X)
            End Function

            Public Function DotProduct(v As Vector) As Double
                Return X * v.X + Y * v.Y + Z * v.Z
            End Function
        End Class
    End Class
End Namespace
