' Point-in-region and segment-versus-boundary tests for region models, plus intersection routines
' for lines against spheres, circles and polygons. The region tests loop over a region list and
' call PointInsideCurrentRegion for each candidate. The polygon segment tests combine
' LineLine2DIntersected with the polygon's inside and on-boundary checks. The intersection
' routines reduce each case to solving a quadratic in the line parameter t, or to edge-by-edge
' line crossings. LineWithRegionGeometryIntersection builds on the segment-circle and line-line
' routines: it moves a segment's endpoints onto the nearest region-boundary crossings.
Imports System.Data.Common
Imports System.Runtime.InteropServices
Imports SYMENIA.CalroTec.Geometry
Imports SYMENIA.Pathfinder

Imports SYMENIA.SVSFEModels
Imports SYMENIA.SVSFEModels.GeneralDEF

Imports SYMENIA.Pathfinder.Soils

Imports SYMENIA.ObsaLor

Imports System.Drawing

Imports SVCommon
Imports System.Collections.Concurrent
Imports System.Threading.Tasks
Imports BitMiracle.LibTiff.Classic


Namespace SYMENIAUtilities
Partial Public Class Geometry
#Region "Define Triangle of Mesh and TIN Surface"

    ''' <summary>
    ''' Scans the regions in list order and tests only those whose RegionSoilIndex equals soilIndex.
    ''' Returns True at the first region where PointInsideCurrentRegion accepts (x0, y0), and False
    ''' when no region matches, including for an empty list. surfaceIndex and the two False flags
    ''' are passed through unchanged.
    ''' </summary>
    Public Shared Function PointInsideRegions_SoilIndex(systemType As SYSTEM_TYPE, RegionInfoList As ArrayList, x0 As Single, y0 As Single, soilIndex As Integer, Optional surfaceIndex As Integer = -1) As Boolean
        Dim regionIndex As Integer
        Dim aRegion As OneRegion = Nothing
        For regionIndex = 0 To RegionInfoList.Count - 1
            ' The element comes from an ArrayList, so it is converted to OneRegion on assignment.
            ' Any entry of another type fails here with an InvalidCastException.
            aRegion = RegionInfoList(regionIndex)
            If soilIndex = aRegion.RegionSoilIndex Then
                If PointInsideCurrentRegion(systemType, RegionInfoList, regionIndex, surfaceIndex, x0, y0, False, False) = True Then
                    Return True
                End If
            End If
        Next
        Return False
    End Function


    ''' <summary>
    ''' Edges are taken only between consecutive entries (i, i+1). The closing edge from the last
    ''' vertex back to the first is therefore tested only when the polygon repeats its first vertex
    ''' at the end.
    ''' </summary>
    Public Shared Function lineSegmentIsOutsidePolygon(boundary As Polygon2d, p1 As Vector2d, p2 As Vector2d) As Boolean
        Dim isOutsidePolygon As Boolean = False

        Dim iSegP1X, iSegP1Y, iSegP2X, iSegP2Y As Double
        Dim intersection As New Vector2d
        Dim outOfBorder As Boolean
        Dim pMid As New Vector2d
        Dim isIntersected As Boolean

        For i = 0 To boundary.Count - 2

            iSegP1X = boundary(i).X
            iSegP1Y = boundary(i).Y

            iSegP2X = boundary(i + 1).X
            iSegP2Y = boundary(i + 1).Y
            ' The crossing point written into intersection is not used afterwards; only the
            ' Boolean result matters. The final argument 0.0044 is the same value passed by the
            ' other polygon routines here.
            isIntersected = Geometry.LineLine2DIntersected(iSegP1X, iSegP1Y, iSegP2X, iSegP2Y, p1.X, p1.Y, p2.X, p2.Y, intersection.X, intersection.Y, outOfBorder, 0.0044)
            ' The midpoint handles the case where both endpoints sit on the boundary. Such a
            ' segment can run through the interior as a chord, or lie outside between two boundary
            ' points, and only an interior point tells them apart.
            pMid.X = (p1.X + p2.X) / 2
            pMid.Y = (p1.Y + p2.Y) / 2

            ' Any crossing with an edge while either endpoint is strictly inside means the segment
            ' is at least partly inside, so it is reported as not outside.
            If isIntersected = True Then
                If boundary.PointInsidePolygon(p1) OrElse boundary.PointInsidePolygon(p2) Then
                    Return False
                End If
            End If

            If boundary.PointOnPolygonBoundary(p1) AndAlso boundary.PointOnPolygonBoundary(p2) Then
                If Geometry.PointInsidePolygonExcludeBoundary(boundary.ToPolygon3d, pMid.X, pMid.Y, False, False) Then
                    Return False
                End If
            End If

        Next
        ' When no early exit fires, the segment counts as outside unless both endpoints are
        ' inside. A segment whose two endpoints are both outside is therefore reported as outside
        ' even when it cuts across the polygon.
        If boundary.PointInsidePolygon(p1) AndAlso boundary.PointInsidePolygon(p2) Then
            isOutsidePolygon = False

        Else
            isOutsidePolygon = True

        End If
        Return isOutsidePolygon
    End Function


    ''' <summary>
    ''' Mirrors lineSegmentIsOutsidePolygon but also counts boundary points as acceptable, so an
    ''' endpoint lying on the boundary does not by itself make the segment fail.
    ''' </summary>
    Public Shared Function lineSegmentIsInsidePolygon(boundary As Polygon2d, p1 As Vector2d, p2 As Vector2d) As Boolean
        Dim isFullyInsidePolygon As Boolean = False

        Dim iSegP1X, iSegP1Y, iSegP2X, iSegP2Y As Double
        Dim intersection As New Vector2d
        Dim outOfBorder As Boolean
        Dim pMid As New Vector2d
        Dim isIntersected As Boolean

        For i = 0 To boundary.Count - 2

            iSegP1X = boundary(i).X
            iSegP1Y = boundary(i).Y

            iSegP2X = boundary(i + 1).X
            iSegP2Y = boundary(i + 1).Y
            isIntersected = Geometry.LineLine2DIntersected(iSegP1X, iSegP1Y, iSegP2X, iSegP2Y, p1.X, p1.Y, p2.X, p2.Y, intersection.X, intersection.Y, outOfBorder, 0.0044)
            pMid.X = (p1.X + p2.X) / 2
            pMid.Y = (p1.Y + p2.Y) / 2

            ' AndAlso binds tighter than OrElse. The test is therefore (crossing and p1 outside
            ' and off the boundary) or (p2 outside and off the boundary), and the second part
            ' returns False on the first edge whatever the crossing result.
            If isIntersected = True AndAlso Not boundary.PointInsidePolygon(p1) AndAlso Not boundary.PointOnPolygonBoundary(p1) OrElse Not boundary.PointInsidePolygon(p2) AndAlso Not boundary.PointOnPolygonBoundary(p2) Then
                Return False
            End If

            ' With both endpoints on the boundary, the segment is rejected unless its midpoint is
            ' strictly inside. This rejects chords that run outside a concave part and segments
            ' lying along an edge.
            If boundary.PointOnPolygonBoundary(p1) AndAlso boundary.PointOnPolygonBoundary(p2) Then
                If Not Geometry.PointInsidePolygonExcludeBoundary(boundary.ToPolygon3d, pMid.X, pMid.Y, False, False) Then
                    Return False
                End If
            End If

        Next
        ' After the loop, the segment is reported as not inside only when both endpoints are
        ' outside and off the boundary.
        If Not boundary.PointInsidePolygon(p1) AndAlso Not boundary.PointOnPolygonBoundary(p1) AndAlso Not boundary.PointInsidePolygon(p2) AndAlso Not boundary.PointOnPolygonBoundary(p2) Then
            isFullyInsidePolygon = False

        Else
            isFullyInsidePolygon = True

        End If
        Return isFullyInsidePolygon
    End Function


    ''' <summary>
    ''' We take start vertex  (P0(x0,y0)) and the end vertex (P1(x1,y1)).
    ''' 99 sampling points Pi(xi, yi), which are defined as xi = x0 + (x1 - x0)i/100, yi = y0 + (y1 - y0)i/100 for i = 1 to 99,
    ''' are checked if any one of them is inside region or not. 
    ''' If any of the 99 sampling points is in subregion, then the linear blockage is inside SVFEModels. 
    ''' Otherwise, the linear blockage is in empty space.
    ''' </summary>
    ''' <param name="svFEModelDataSource"> Uniform links from out SVFEModels </param>
    Public Shared Function LineInsideRegions(svFEModelDataSource As SYMENIAFrontEndModelSource, p0 As OneRegionPoint, p1 As OneRegionPoint, Optional surfaceIndex As Integer = -1) As Boolean
        ' Only the interior samples k = 1..99 are tested, never p0 or p1 themselves. A segment
        ' that meets a region only at an endpoint gives False. For example, p0 = (0,0) and p1 =
        ' (10,0) give dx = 0.1, so the samples run from x = 0.1 to x = 9.9.
        Dim k As Integer
        Dim regionIndex As Integer
        Dim dx, dy As Double

        dx = (p1.X - p0.X) / 100#
        dy = (p1.Y - p0.Y) / 100#
        ' Each sample is tried against every region before moving on, with up to 99 × region-count
        ' calls. The first hit returns immediately.
        For k = 1 To 99
            For regionIndex = 0 To svFEModelDataSource.RegionInfoList.Count - 1
                If PointInsideCurrentRegion(svFEModelDataSource.SystemType, svFEModelDataSource.RegionInfoList, regionIndex, surfaceIndex, p0.X + dx * k, p0.Y + dy * k, False, False) = True Then Return True
            Next
        Next
        Return False
    End Function

    ''' <summary>
    ''' Substitutes P = P0 + t(P1 − P0) into |P − C|² = r² to get a t² + b t + c = 0. The roots are
    ''' not limited to 0..1, so the points lie on the infinite line. For example, (0,0,0)→(1,0,0)
    ''' with centre (5,0,0) and r = 1 gives a = 1, b = −10, c = 24 and disc = 4. That makes t0 = 6
    ''' and t1 = 4, so the hits are at x = 6 and x = 4.
    ''' </summary>
    Public Shared Function LineSphereIntersected(x0 As Single, y0 As Single, z0 As Single, x1 As Single, y1 As Single, z1 As Single, xc As Single, yc As Single, zc As Single, r As Single, ByRef xi0 As Single, ByRef yi0 As Single, ByRef zi0 As Single, ByRef xi1 As Single, ByRef yi1 As Single, ByRef zi1 As Single) As Boolean
        'Implementation based on a the description in a link from the following page.
        'http://www.realtimerendering.com/intersections.html

        'The code snippet to compute intersection of a sphere and a straight is taken from http://www.codeguru.com/cpp/misc/misc/math/article.php/c13423/Geometric-Tools-for-Computer-Graphics.htm
        'The relervant links are:
        'http://www.geometrictools.com/Documentation/IntersectionLineSphere.pdf
        'http://www.geometrictools.com/Documentation/IntersectionCircleSphere.pdf

        Dim a, b, c, disc As Double
        Dim xd, yd, zd As Double
        Dim t0, t1 As Double

        xd = x1 - x0
        yd = y1 - y0
        zd = z1 - z0
        ' a is the squared length of the direction vector. Below 1e-7 the two input points
        ' coincide closely enough that dividing by 2a is not attempted.
        a = xd * xd + yd * yd + zd * zd
        b = 2 * (xd * (x0 - xc) + yd * (y0 - yc) + zd * (z0 - zc))
        ' These three steps expand |P0 − C|² − r² as |C|² + |P0|² − 2 C·P0 − r².
        c = xc * xc + yc * yc + zc * zc
        c = c + (x0 * x0 + y0 * y0 + z0 * z0)
        c = c - 2 * (xc * x0 + yc * y0 + zc * z0)
        c = c - r * r
        ' A negative discriminant means the line misses the sphere. A zero discriminant (tangent)
        ' yields two identical output points.
        disc = b * b - 4 * a * c
        If Math.Abs(a) < 0.0000001 OrElse disc < 0 Then
            Return False
        Else
            ' t0 uses +√disc, so t0 ≥ t1 when a > 0. The first output point is thus the one
            ' farther along the direction from P0 to P1.
            t0 = (-b + Math.Sqrt(disc)) / (2 * a)
            t1 = (-b - Math.Sqrt(disc)) / (2 * a)
            xi0 = x0 + t0 * (x1 - x0)
            yi0 = y0 + t0 * (y1 - y0)
            zi0 = z0 + t0 * (z1 - z0)
            xi1 = x0 + t1 * (x1 - x0)
            yi1 = y0 + t1 * (y1 - y0)
            zi1 = z0 + t1 * (z1 - z0)
            Return True
        End If

    End Function

    ''' <summary>
    ''' Double overload with the same algebra. The ByRef outputs are written only when the function
    ''' returns True; on False they keep whatever the caller passed in.
    ''' </summary>
    Public Shared Function LineSphereIntersected(x0 As Double, y0 As Double, z0 As Double, x1 As Double, y1 As Double, z1 As Double, xc As Double, yc As Double, zc As Double, r As Double, ByRef xi0 As Double, ByRef yi0 As Double, ByRef zi0 As Double, ByRef xi1 As Double, ByRef yi1 As Double, ByRef zi1 As Double) As Boolean
        'Implementation based on a the description in a link from the following page.
        'http://www.realtimerendering.com/intersections.html

        'The code snippet to compute intersection of a sphere and a straight is taken from http://www.codeguru.com/cpp/misc/misc/math/article.php/c13423/Geometric-Tools-for-Computer-Graphics.htm
        'The relervant links are:
        'http://www.geometrictools.com/Documentation/IntersectionLineSphere.pdf
        'http://www.geometrictools.com/Documentation/IntersectionCircleSphere.pdf

        Dim a, b, c, disc As Double
        Dim xd, yd, zd As Double
        Dim t0, t1 As Double

        xd = x1 - x0
        yd = y1 - y0
        zd = z1 - z0
        a = xd * xd + yd * yd + zd * zd
        b = 2 * (xd * (x0 - xc) + yd * (y0 - yc) + zd * (z0 - zc))
        c = xc * xc + yc * yc + zc * zc
        c = c + (x0 * x0 + y0 * y0 + z0 * z0)
        c = c - 2 * (xc * x0 + yc * y0 + zc * z0)
        c = c - r * r
        disc = b * b - 4 * a * c
        If Math.Abs(a) < 0.0000001 OrElse disc < 0 Then
            Return False
        Else
            t0 = (-b + Math.Sqrt(disc)) / (2 * a)
            t1 = (-b - Math.Sqrt(disc)) / (2 * a)
            xi0 = x0 + t0 * (x1 - x0)
            yi0 = y0 + t0 * (y1 - y0)
            zi0 = z0 + t0 * (z1 - z0)
            xi1 = x0 + t1 * (x1 - x0)
            yi1 = y0 + t1 * (y1 - y0)
            zi1 = z0 + t1 * (z1 - z0)
            Return True
        End If

    End Function

    ''' <summary>
    ''' Finds where segment P0–P1 meets the circle. m receives how many of the two roots fall inside
    ''' t ∈ [0, 1]. For example, (0,0)–(10,0) with centre (5,0) and r = 2 gives a = 100, b = −100, c
    ''' = 21 and √disc = 40. That makes t0 = 0.7 and t1 = 0.3, so the hits are x = 7 and x = 3 with
    ''' m = 2.
    ''' </summary>
    Public Shared Function LineSegmentCircleIntersected(x0 As Double, y0 As Double, x1 As Double, y1 As Double, xc As Double, yc As Double, r As Double, ByRef xi0 As Double, ByRef yi0 As Double, ByRef xi1 As Double, ByRef yi1 As Double, ByRef m As Integer) As Boolean
        Dim a, b, c, disc As Double
        Dim t0, t1 As Double
        Dim xx As Double
        Dim xd, yd As Double
        Dim vx, vy As Double
        Dim x0Inside, x1Inside As Boolean
        Dim t2 As Double

        ' Only the x coordinates are shifted so that x0 becomes 0; the centre is shifted by the
        ' same amount. xx is added back to the outputs, and since these parameters are ByVal the
        ' caller's values are unchanged.
        xx = x0
        x0 = 0
        x1 = x1 - xx
        xc = xc - xx
        m = 0

        ' Inside tests use the shifted coordinates. Point and centre moved together, so the
        ' answers equal those in the original frame.
        x0Inside = PointInsideCircle(xc, yc, r, x0, y0)
        x1Inside = PointInsideCircle(xc, yc, r, x1, y1)

        xd = x1 - x0
        yd = y1 - y0
        a = xd * xd + yd * yd
        ' (vx, vy) runs from the start point to the centre. It is used below to project the centre
        ' onto the segment direction.
        vx = xc - x0
        vy = yc - y0
        b = 2 * (xd * (x0 - xc) + yd * (y0 - yc))
        c = xc * xc + yc * yc
        c = c + (x0 * x0 + y0 * y0)
        c = c - 2 * (xc * x0 + yc * y0)
        c = c - r * r
        disc = b * b - 4 * a * c

        If Math.Abs(a) < 0.0000001 OrElse disc < 0 Then
            Return False
        Else
            ' When both ends are outside, t2 is the parameter of the perpendicular foot from the
            ' centre. If the foot lies beyond either end, the circle cannot cross the segment
            ' between them, so the segment is rejected before the roots are used.
            If x0Inside = False AndAlso x1Inside = False Then
                t2 = (vx * xd + vy * yd) / a
                If t2 < 0 OrElse t2 > 1 Then
                    'if foot of normal is outside line segment
                    Return False
                End If
            End If
            t0 = (-b + Math.Sqrt(disc)) / (2 * a)
            t1 = (-b - Math.Sqrt(disc)) / (2 * a)
            ' Each root is accepted only within [0, 1], so points on the line's extension are
            ' ignored. m counts the accepted ones.
            If t0 >= 0 AndAlso t0 <= 1 Then
                xi0 = x0 + t0 * (x1 - x0) + xx
                yi0 = y0 + t0 * (y1 - y0)
                m = m + 1
            End If
            If t1 >= 0 AndAlso t1 <= 1 Then
                xi1 = x0 + t1 * (x1 - x0) + xx
                yi1 = y0 + t1 * (y1 - y0)
                m = m + 1
            End If

            If m = 0 Then Return False

            ' When exactly one root lies on the segment, it is copied into the other output pair.
            ' Both output slots then hold a valid hit, and callers may read both without checking
            ' m.
            If t0 < 0 Or t0 > 1 Then
                xi0 = xi1
                yi0 = yi1
            End If
            If t1 < 0 Or t1 > 1 Then
                xi1 = xi0
                yi1 = yi0

            End If

        End If
        Return True
    End Function


    ''' <summary>
    ''' The circle is treated as a sphere in the z = 0 plane. A line in that plane through a sphere
    ''' centred in it meets the sphere exactly where it meets the circle. The result is empty or has
    ''' two points, possibly equal when tangent, and those points lie on the infinite line rather
    ''' than being clipped to p00–p11.
    ''' </summary>
    Public Shared Function LineWithCircleGeometryIntersection(aCircle As OneRegionCircle, p00 As OneRegionPoint, p11 As OneRegionPoint) As List(Of OneRegionPoint)
        Dim xi0, yi0, zi0, xi1, yi1, zi1 As Double
        Dim aPoint As OneRegionPoint
        LineWithCircleGeometryIntersection = New List(Of OneRegionPoint)
        Dim x0, y0, z0, x1, y1, z1 As Double
        x0 = p00.X : y0 = p00.Y : z0 = 0
        x1 = p11.X : y1 = p11.Y : z1 = 0

        Dim xc, yc, zc, r As Double
        xc = aCircle.point0.X : yc = aCircle.point0.Y : zc = 0
        r = aCircle.radius
        If LineSphereIntersected(x0, y0, z0, x1, y1, z1,
                            xc, yc, zc, r,
                            xi0, yi0, zi0,
                            xi1, yi1, zi1) = True Then
            aPoint = New OneRegionPoint
            aPoint.X = xi0 : aPoint.Y = yi0
            LineWithCircleGeometryIntersection.Add(aPoint)

            aPoint = New OneRegionPoint
            aPoint.X = xi1 : aPoint.Y = yi1
            LineWithCircleGeometryIntersection.Add(aPoint)
        End If

    End Function

    ''' <summary>
    ''' Collects every edge crossing of the line p00–p11 with the polygon in edge order, using Mod
    ''' so that the closing edge from the last vertex to the first is included.
    ''' </summary>
    Public Shared Function LineWithPolygonGeometryIntersection(aPolygon As OneRegionPolygon, p00 As OneRegionPoint, p11 As OneRegionPoint) As List(Of OneRegionPoint)
        Dim iVertexIndex As Integer
        Dim iPolygonIntersection As Integer
        Dim distance As Double
        Dim maxDist, maxPolyDist As Double, iMaxDist, iMinDist As Integer
        Dim iSegP0, iSegP1 As OneRegionPoint
        Dim aPoint As OneRegionPoint
        Dim iNow As OneRegionPoint
        Dim PolygonIntersections As List(Of OneRegionPoint) = New List(Of OneRegionPoint)
        Dim iSegP0X As Double
        Dim iSegP0Y As Double
        Dim iSegP1X As Double
        Dim iSegP1Y As Double
        Dim p0X As Double
        Dim p0Y As Double
        Dim p1X As Double
        Dim p1Y As Double

        Dim xi, yi As Double
        Dim outOfBorder As Boolean


        'Step 1 Find the Polygon Intersections

        For iVertexIndex = 0 To aPolygon.nVertex - 1 'For i = 1 to n do
            iSegP0 = aPolygon.pVertex(iVertexIndex)
            iSegP1 = aPolygon.pVertex((iVertexIndex + 1) Mod aPolygon.nVertex)
            iSegP0X = iSegP0.X
            iSegP0Y = iSegP0.Y
            iSegP1X = iSegP1.X
            iSegP1Y = iSegP1.Y
            p0X = p00.X
            p0Y = p00.Y
            p1X = p11.X
            p1Y = p11.Y
            outOfBorder = False
            If LineLine2DIntersected(p0X, p0Y, p1X, p1Y,
                                iSegP0X, iSegP0Y, iSegP1X, iSegP1Y,
                                xi, yi, outOfBorder, 0.0044) = True Then

                aPoint = New OneRegionPoint
                aPoint.X = xi
                aPoint.Y = yi
                PolygonIntersections.Add(aPoint)
            End If
        Next

        'Step 2 Extract the Farthest Point and Closest Point

        If PolygonIntersections.Count <= 2 Then
            Return PolygonIntersections
        End If

        ' Strict comparisons keep the first index on ties. For distances 3, 1 and 5, iMinDist = 1
        ' and iMaxDist = 2, so the result is the nearest and farthest hits from p00. If every
        ' distance is 0, maxPolyDist never rises above 0 and iMaxDist keeps its default 0.
        maxPolyDist = 0.0
        maxDist = Single.MaxValue

        For iPolygonIntersection = 0 To PolygonIntersections.Count - 1 'For j = 1 to m do
            iNow = PolygonIntersections(iPolygonIntersection)

            distance = Math.Sqrt((iNow.X - p00.X) * (iNow.X - p00.X) + (iNow.Y - p00.Y) * (iNow.Y - p00.Y))
            If distance > maxPolyDist Then
                maxPolyDist = distance
                iMaxDist = iPolygonIntersection
            End If
            If distance < maxDist Then
                maxDist = distance
                iMinDist = iPolygonIntersection
            End If

        Next


        'Step 3 Return qmin and qmax
        Return New List(Of OneRegionPoint) From {
            PolygonIntersections(iMinDist), PolygonIntersections(iMaxDist)
        }
    End Function


    ''' <summary>
    ''' Same nearest/farthest reduction for a mesh polygon of Vector2d points, passing 0.001 rather
    ''' than 0.0044 as the final argument. FindAllIntersections = False returns a one-element list
    ''' at the first accepted hit.
    ''' </summary>
    Public Shared Function LineWithPolygonGeometryIntersection(aPolygon As MeshDEF.MESH_POLY, p00 As Vector2d, p11 As Vector2d, Optional FindAllIntersections As Boolean = True, Optional considerEndPoints As Boolean = True) As List(Of Vector2d)
        Dim iVertexIndex As Integer
        Dim iPolygonIntersection As Integer
        Dim distance As Double
        Dim maxDist, maxPolyDist As Double, iMaxDist, iMinDist As Integer

        Dim iNow As Vector2d
        Dim PolygonIntersections As List(Of Vector2d) = New List(Of Vector2d)


        Dim intersection As Vector2d
        Dim xi, yi As Double

        Dim onLine As Boolean

        'Step 1 Find the Polygon Intersections
        For iVertexIndex = 0 To aPolygon.points.Count - 1 'For i = 1 to n do
            ' onLine is reset before each edge so that a flag reported for one edge does not carry
            ' over to the next.
            onLine = False
            If Geometry.LineLine2DIntersected(p00.X, p00.Y, p11.X, p11.Y,
                                aPolygon.points(iVertexIndex).x, aPolygon.points(iVertexIndex).y,
                                aPolygon.points((iVertexIndex + 1) Mod aPolygon.points.Count).x,
                                 aPolygon.points((iVertexIndex + 1) Mod aPolygon.points.Count).y,
                                xi, yi, onLine, 0.001) = True Then

                ' The condition reduces to considerEndPoints OrElse Not onLine. With
                ' considerEndPoints False, hits for which LineLine2DIntersected sets onLine are
                ' dropped.
                If considerEndPoints OrElse (Not considerEndPoints AndAlso Not onLine) Then
                    intersection = New Vector2d(xi, yi)
                    PolygonIntersections.Add(intersection)
                    If Not FindAllIntersections Then Return PolygonIntersections
                End If
            End If
        Next

        'Step 2 Extract the Farthest Point and Closest Point

        If PolygonIntersections.Count <= 2 Then
            Return PolygonIntersections
        End If

        maxPolyDist = 0.0
        maxDist = Single.MaxValue

        For iPolygonIntersection = 0 To PolygonIntersections.Count - 1 'For j = 1 to m do

            iNow = PolygonIntersections(iPolygonIntersection)
            distance = Math.Sqrt((iNow.X - p00.X) * (iNow.X - p00.X) + (iNow.Y - p00.Y) * (iNow.Y - p00.Y))
            If distance > maxPolyDist Then
                maxPolyDist = distance
                iMaxDist = iPolygonIntersection
            End If
            If distance < maxDist Then
                maxDist = distance
                iMinDist = iPolygonIntersection
            End If

        Next


        'Step 3 Return qmin and qmax
        Return New List(Of Vector2d) From {
            PolygonIntersections(iMinDist), PolygonIntersections(iMaxDist)
        }
    End Function

    ''' <summary>
    ''' Moves the endpoints of segment (x0,y0)–(x1,y1) onto the nearest crossings with any region's
    ''' polygon edges or circles. blnIn0 and blnIn1 tell which ends are inside. In the in-out case
    ''' only end 1 moves; in the out-in case only end 0 moves. With both ends outside, each crossing
    ''' goes to the nearer end. With both ends inside, nothing is recorded and the result is False.
    ''' </summary>
    Public Shared Function LineWithRegionGeometryIntersection(svFEModelDataSource As SYMENIAFrontEndModelSource, ByRef x0 As Double, ByRef y0 As Double, ByRef x1 As Double, ByRef y1 As Double, blnIn0 As Boolean, blnIn1 As Boolean) As Boolean
        Dim regionIndex As Integer
        Dim polyIndex As Integer
        Dim circleIndex As Integer
        Dim point1IndexOnPolygon As Integer
        Dim nCircleHits As Integer
        Dim xi0, yi0, xi1, yi1 As Double
        Dim distanceToPoint0, distanceToPoint1 As Double
        Dim minDistanceToPoint0, minDistanceToPoint1 As Double

        Dim xNew0, xNew1, yNew0, yNew1 As Double
        Dim aRegion As OneRegion
        Dim aRegionPolygon As OneRegionPolygon
        Dim aRegionCircle As OneRegionCircle
        Dim aPoint0, aPoint1 As OneRegionPoint
        Dim bIntersected0, bIntersected1, bIntersected As Boolean

        ' The minimum distances start at Double.MaxValue, so the first crossing found for an
        ' endpoint always replaces it. The xNew/yNew values start as the original coordinates, so
        ' an end with no crossing comes back unchanged.
        minDistanceToPoint0 = Double.MaxValue
        minDistanceToPoint1 = Double.MaxValue
        xNew0 = x0
        yNew0 = y0
        xNew1 = x1
        yNew1 = y1
        bIntersected0 = False
        bIntersected1 = False


        For regionIndex = 0 To svFEModelDataSource.RegionInfoList.Count - 1
            aRegion = svFEModelDataSource.RegionInfoList(regionIndex)
            For polyIndex = 0 To aRegion.PolygonList.Count - 1
                aRegionPolygon = aRegion.PolygonList(polyIndex)
                For point1IndexOnPolygon = 0 To aRegionPolygon.nVertex - 1
                    aPoint0 = aRegionPolygon.pVertex(point1IndexOnPolygon)
                    aPoint1 = aRegionPolygon.pVertex((point1IndexOnPolygon + 1) Mod aRegionPolygon.nVertex)
                    bIntersected = False
                    ' A near-zero cross product of the two direction vectors means the segment and
                    ' the edge are parallel. LineLine2DIntersected is used only for the
                    ' non-parallel case; parallel edges are handled by the vertex checks below.
                    If Math.Abs((aPoint1.Y - aPoint0.Y) * (x1 - x0) - (aPoint1.X - aPoint0.X) * (y1 - y0)) < 0.0000000001 Then
                        'Parallel lines --> Same direction    & Same point 
                        If x1 = x0 AndAlso aPoint1.X = aPoint0.X Then
                            'Vertical case
                            'For a vertical line the slope is infinit. It can not be extract a and b from "y = ax + b"
                            If aPoint0.X = x0 Then
                                ' On a shared vertical line, a vertex counts as a hit only if its
                                ' y lies strictly between the segment ends, so the segment's own
                                ' endpoints and vertices beyond them are not reported.
                                If aPoint0.Y > Math.Min(y0, y1) AndAlso aPoint0.Y < Math.Max(y0, y1) Then
                                    xi0 = aPoint0.X
                                    yi0 = aPoint0.Y
                                    bIntersected = True
                                ElseIf aPoint1.Y > Math.Min(y0, y1) AndAlso aPoint1.Y < Math.Max(y0, y1) Then
                                    xi0 = aPoint1.X
                                    yi0 = aPoint1.Y
                                    bIntersected = True
                                End If
                            End If
                        Else
                            'Non - vertical case
                            Dim alpha As Double
                            ' For non-vertical parallel lines, collinearity is decided by exact
                            ' equality of the y-intercepts y − alpha·x. Intercepts that differ by
                            ' rounding count as separate lines.
                            alpha = (aPoint1.Y - aPoint0.Y) / (aPoint1.X - aPoint0.X)

                            If y0 - (alpha * x0) = aPoint0.Y - (alpha * aPoint0.X) Then
                                'Same line
                                If aPoint0.X <> x0 AndAlso aPoint0.X <> x1 AndAlso aPoint0.X > Math.Min(x0, x1) AndAlso aPoint0.X < Math.Max(x0, x1) Then
                                    xi0 = aPoint0.X
                                    yi0 = aPoint0.Y
                                    bIntersected = True
                                ElseIf aPoint1.X <> x0 AndAlso aPoint1.X <> x1 AndAlso aPoint1.X > Math.Min(x0, x1) AndAlso aPoint1.X < Math.Max(x0, x1) Then
                                    xi0 = aPoint1.X
                                    yi0 = aPoint1.Y
                                    bIntersected = True
                                End If
                            End If

                        End If
                    Else
                        ' Only the first crossing point (xi0, yi0) is produced for an edge; the
                        ' same 0.0044 value is passed as in the other calls.
                        bIntersected = LineLine2DIntersected(x0, y0, x1, y1,
                                                  aPoint0.X, aPoint0.Y, aPoint1.X, aPoint1.Y,
                                                   xi0, yi0, False, 0.0044)
                    End If
                    ' Worked case with both ends outside: for (0,0)–(10,0) with crossings at x = 2
                    ' and x = 8, x = 2 is nearer end 0 and becomes the new start. x = 8 is nearer
                    ' end 1 and becomes the new end, giving (2,0)–(8,0) and a return of True.
                    If bIntersected = True Then
                        If blnIn0 = True AndAlso blnIn1 = False Then
                            distanceToPoint1 = Math.Sqrt((xi0 - x1) * (xi0 - x1) + (yi0 - y1) * (yi0 - y1))
                            If distanceToPoint1 < minDistanceToPoint1 Then
                                minDistanceToPoint1 = distanceToPoint1
                                xNew1 = xi0
                                yNew1 = yi0
                            End If
                            bIntersected1 = True
                        ElseIf blnIn0 = False AndAlso blnIn1 = True Then
                            distanceToPoint0 = Math.Sqrt((xi0 - x0) * (xi0 - x0) + (yi0 - y0) * (yi0 - y0))
                            If distanceToPoint0 < minDistanceToPoint0 Then
                                minDistanceToPoint0 = distanceToPoint0
                                xNew0 = xi0
                                yNew0 = yi0
                            End If
                            bIntersected0 = True
                        ElseIf blnIn0 = False AndAlso blnIn1 = False Then
                            distanceToPoint0 = Math.Sqrt((xi0 - x0) * (xi0 - x0) + (yi0 - y0) * (yi0 - y0))
                            distanceToPoint1 = Math.Sqrt((xi0 - x1) * (xi0 - x1) + (yi0 - y1) * (yi0 - y1))

                            ' A crossing equidistant from both ends is assigned to end 0.
                            If distanceToPoint0 <= distanceToPoint1 Then
                                If distanceToPoint0 < minDistanceToPoint0 Then
                                    minDistanceToPoint0 = distanceToPoint0
                                    xNew0 = xi0
                                    yNew0 = yi0
                                    bIntersected0 = True
                                End If
                            Else
                                If distanceToPoint1 < minDistanceToPoint1 Then
                                    minDistanceToPoint1 = distanceToPoint1
                                    xNew1 = xi0
                                    yNew1 = yi0
                                    bIntersected1 = True
                                End If
                            End If
                        End If
                    End If
                Next
            Next

            ' LineSegmentCircleIntersected copies a single hit into both output pairs. Testing
            ' both xi0 and xi1 below therefore works for one hit as well as two.
            For circleIndex = 0 To aRegion.CircleList.Count - 1
                aRegionCircle = aRegion.CircleList(circleIndex)
                If LineSegmentCircleIntersected(x0, y0, x1, y1,
                                  aRegionCircle.point0.X, aRegionCircle.point0.Y, aRegionCircle.radius,
                                     xi0, yi0, xi1, yi1, nCircleHits) = True Then
                    ' In the in-out case both circle hits compete for end 1, and the one closer to
                    ' (x1, y1) wins.
                    If blnIn0 = True AndAlso blnIn1 = False Then
                        distanceToPoint1 = Math.Sqrt((xi0 - x1) * (xi0 - x1) + (yi0 - y1) * (yi0 - y1))
                        If distanceToPoint1 < minDistanceToPoint1 Then
                            minDistanceToPoint1 = distanceToPoint1
                            xNew1 = xi0
                            yNew1 = yi0
                        End If

                        distanceToPoint1 = Math.Sqrt((xi1 - x1) * (xi1 - x1) + (yi1 - y1) * (yi1 - y1))
                        If distanceToPoint1 < minDistanceToPoint1 Then
                            minDistanceToPoint1 = distanceToPoint1
                            xNew1 = xi1
                            yNew1 = yi1
                        End If
                        bIntersected1 = True
                    ElseIf blnIn0 = False AndAlso blnIn1 = True Then
                        distanceToPoint0 = Math.Sqrt((xi0 - x0) * (xi0 - x0) + (yi0 - y0) * (yi0 - y0))
                        If distanceToPoint0 < minDistanceToPoint0 Then
                            minDistanceToPoint0 = distanceToPoint0
                            xNew0 = xi0
                            yNew0 = yi0
                        End If

                        distanceToPoint0 = Math.Sqrt((xi1 - x0) * (xi1 - x0) + (yi1 - y0) * (yi1 - y0))
                        If distanceToPoint0 < minDistanceToPoint0 Then
                            minDistanceToPoint0 = distanceToPoint0
                            xNew0 = xi1
                            yNew0 = yi1
                        End If

                        bIntersected0 = True
                    ElseIf blnIn0 = False AndAlso blnIn1 = False Then
                        distanceToPoint0 = Math.Sqrt((xi0 - x0) * (xi0 - x0) + (yi0 - y0) * (yi0 - y0))
                        distanceToPoint1 = Math.Sqrt((xi0 - x1) * (xi0 - x1) + (yi0 - y1) * (yi0 - y1))

                        ' Each circle hit is assigned to its nearer end. It only replaces that
                        ' end's candidate when it is closer than the best found so far across all
                        ' regions.
                        If distanceToPoint0 <= distanceToPoint1 AndAlso distanceToPoint0 < minDistanceToPoint0 Then
                            minDistanceToPoint0 = distanceToPoint0
                            xNew0 = xi0
                            yNew0 = yi0
                            bIntersected0 = True
                        ElseIf distanceToPoint0 > distanceToPoint1 AndAlso distanceToPoint1 < minDistanceToPoint1 Then
                            minDistanceToPoint1 = distanceToPoint1
                            xNew1 = xi0
                            yNew1 = yi0
                            bIntersected1 = True
                        End If

                        distanceToPoint0 = Math.Sqrt((xi1 - x0) * (xi1 - x0) + (yi1 - y0) * (yi1 - y0))
                        distanceToPoint1 = Math.Sqrt((xi1 - x1) * (xi1 - x1) + (yi1 - y1) * (yi1 - y1))

                        If distanceToPoint0 <= distanceToPoint1 AndAlso distanceToPoint0 < minDistanceToPoint0 Then
                            minDistanceToPoint0 = distanceToPoint0
                            xNew0 = xi1
                            yNew0 = yi1
                            bIntersected0 = True
                        ElseIf distanceToPoint0 > distanceToPoint1 AndAlso distanceToPoint1 < minDistanceToPoint1 Then
                            minDistanceToPoint1 = distanceToPoint1
                            xNew1 = xi1
                            yNew1 = yi1
                            bIntersected1 = True
                        End If

                    End If
                End If
            Next


        Next
        ' Results are written back only after every region has been scanned. All crossings are
        ' therefore measured against the original endpoints, not against partially moved ones.
        x0 = xNew0
        y0 = yNew0
        x1 = xNew1
        y1 = yNew1

        ' The result reports whether the end that was meant to move actually found a crossing.
        ' With both ends outside, both must have moved.
        If blnIn0 = True AndAlso blnIn1 = False Then
            Return bIntersected1

        ElseIf blnIn0 = False AndAlso blnIn1 = True Then
            Return bIntersected0

        ElseIf blnIn0 = False AndAlso blnIn1 = False Then
            If bIntersected0 = False Then
                Return False
            End If
            Return bIntersected1

        End If
        ' Reached when both ends are inside, where no endpoint is expected to move.
        Return False

    End Function

#End Region
End Class
End Namespace
