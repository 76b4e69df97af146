' Finds where segments meet region boundaries, ground-surface edges and planes, and builds the
' line and plane equations these tests use, all as shared functions that work only on their
' arguments and the model source passed in. The region clipper walks every polygon edge and circle
' of every region and keeps the nearest crossing to one end or the other, as the two inside flags
' decide. It then rewrites that end point. Plane equations come from three points, from dip and
' dip direction, or from two angles; the bounded line-plane tests and the point-elevation query
' call the three-point form. Three plane equations are solved together by row elimination, and a
' closed point list is reordered by swapping points until no two of its edges cross.
Imports System.Buffers
Imports System.Drawing.Imaging
Imports bentley.DGN.DataAccess.ServerConnection
Imports Newtonsoft.Json
Imports SVCommon.CommonConstants
Imports SYMENIA.CoordinateSystems
Imports SYMENIA.GeoUtilities
Imports SYMENIA.ResultsVisualization
Imports SYMENIA.CalroTec.Geometry
Imports SYMENIA.SVSBEMesh
Imports SYMENIA.SYMENIAEngine
Imports SYMENIA.SVSFEModels
Imports SYMENIA.SVSFEResultsModels
Imports SYMENIA.SYMENIAMaterials
Imports SYMENIA.SYMENIARockElements
Imports SYMENIA.SYMENIAUtilities
Imports NorleBex
Imports NorleBex.CommonConstants

Imports SYMENIA.CalroTec
Imports SYMENIA.Tecplot

Imports System.Text.Json
Imports System.Text.Json.Serialization
Imports SVCommon.Serialization.Converters
Imports sqlite3_basic
Imports SYMENIA.SVSFEModels.SharedFunctions
Imports Shapefile
Imports SYMENIAUtilities.SYMENIAEngineFunctions
Imports SYMENIA.JSONConverter.Constants
Imports SYMENIA.JSONConverter
Imports NorleBex.GroundWaterCommon

Imports System.Math
Imports SYMENIA.CalroTec.DEBUG


Namespace SYMENIAUtilities
    Partial Public Class Geometry

        ''' <summary>
        ''' Calculate the intersection point between a line and a region boundary
        ''' </summary>
        ''' <param name="p00">First end point of the line to the outside region</param>
        ''' <param name="p11">Second end point of the line to the inside region</param>
        ''' <returns>The intersection point between the line and the boundary of the region to the outside region. P00 if no intersection was found</returns>
        Public Shared Function LineWithRegionGeometryIntersection(ByVal svFEModelDataSource As SYMENIAFrontEndModelSource,
                                 ByVal p00 As OneRegionPoint, ByVal p11 As OneRegionPoint,
                                 ByVal blnIn0 As Boolean, ByVal blnIn1 As Boolean, ByVal ignoreEndPoints As Boolean) As OneRegionPoint

            ' (p0x, p0y) and (p1x, p1y) start at the two segment ends and are the candidates that
            ' replace p00 and p11. mindistance and mindistance11 hold the best distance found so
            ' far for each end, so across all regions and circles only the nearest qualifying
            ' crossing to that end survives.
            Dim nRegion As Integer, nSubRegion As Integer, i As Integer
            Dim px As Double, py As Double, ptr As Double, pts As Double
            Dim mindistance As Double = Double.MaxValue
            Dim mindistance11 As Double = Double.MaxValue
            Dim p0x As Double, p0y As Double, p1x As Double, p1y As Double
            Dim thedistance As Double, thedistance0 As Double, thedistance1 As Double
            Dim aRegion As OneRegion, oneRegionPolygon As OneRegionPolygon, oneRegionCircle As OneRegionCircle
            Dim lintersected As Boolean
            Dim theresultpoint As OneRegionPoint

            p0x = p00.X
            p0y = p00.Y
            p1x = p11.X
            p1y = p11.Y

            ' Set when an accepted hit moves the p00 end; the return step needs it only when both
            ' ends are inside.
            Dim aaIntersectP0 = False

            ' Every region is visited, its polygons first and then its circles, and all of them
            ' update the same running bests.
            For nRegion = 0 To svFEModelDataSource.RegionInfoList.Count - 1
                aRegion = svFEModelDataSource.RegionInfoList.Item(nRegion)
                For nSubRegion = 0 To aRegion.PolygonList.Count - 1
                    oneRegionPolygon = aRegion.PolygonList.Item(nSubRegion)
                    For i = 0 To oneRegionPolygon.nVertex - 1
                        Dim ptr0 = oneRegionPolygon.pVertex(i)
                        ' The Mod wraps the last vertex back to vertex 0, so the closing edge of
                        ' each polygon is tested too; with 4 vertices, i = 3 pairs vertex 3 with
                        ' vertex 0.
                        Dim ptr1 = oneRegionPolygon.pVertex((i + 1) Mod oneRegionPolygon.nVertex)
                        lintersected = False
                        ' This is the 2D cross product of the edge and segment directions; below
                        ' 1e-6 the two count as parallel, and only a collinear overlap can give a
                        ' hit. Example: edge (0,0)-(0,5) and segment (0,1)-(0,4) give 5*0 - 0*3 =
                        ' 0.
                        If Math.Abs((ptr1.Y - ptr0.Y) * (p11.X - p00.X) - (ptr1.X - ptr0.X) * (p11.Y - p00.Y)) < 0.000001 Then


                            ' Both vertical: they can share points only if they also lie on the
                            ' same X, which is checked below after the Y ranges are compared.
                            ' Exact equality is used here, not the tolerance of the parallel test.
                            If p11.X = p00.X AndAlso ptr1.X = ptr0.X Then
                                Dim lyIsOverlapped = False

                                ' Overlap rule: whichever range starts lower must end strictly
                                ' above the other's start. Example: edge Y 0..5 against segment Y
                                ' 1..4 gives 5 - 1 = 4 > 0, so they overlap; edge Y 0..1 against
                                ' 1..4 gives 1 - 1 = 0, so touching at one point does not count.
                                If Min(ptr0.Y, ptr1.Y) < Min(p00.Y, p11.Y) Then
                                    lyIsOverlapped = Max(ptr0.Y, ptr1.Y) - Min(p00.Y, p11.Y) > 0
                                Else
                                    lyIsOverlapped = Max(p00.Y, p11.Y) - Min(ptr0.Y, ptr1.Y) > 0
                                End If

                                If ptr0.X = p00.X Then
                                    If lyIsOverlapped Then
                                        ' For a collinear overlap the reported hit is an edge
                                        ' vertex strictly between the segment ends, where its
                                        ' offsets to the two ends differ in sign; ptr0 is tried
                                        ' before ptr1. Example: ptr0.Y = 2 with segment Y 1..4
                                        ' gives signs +1 and -1, so it is taken. If both edge
                                        ' vertices lie outside the segment, no hit is recorded
                                        ' even when the segment lies within the edge.
                                        If ptr0.Y <> p00.Y AndAlso ptr0.Y <> p11.Y AndAlso Math.Sign(ptr0.Y - p00.Y) <> Math.Sign(ptr0.Y - p11.Y) Then
                                            px = ptr0.X
                                            py = ptr0.Y
                                            lintersected = True
                                        ElseIf ptr1.Y <> p00.Y AndAlso ptr1.Y <> p11.Y AndAlso Math.Sign(ptr1.Y - p00.Y) <> Math.Sign(ptr1.Y - p11.Y) Then
                                            px = ptr1.X
                                            py = ptr1.Y
                                            lintersected = True
                                        End If
                                    End If
                                End If

                            Else

                                ' Slope of the edge, used below to compare the Y-intercepts of the
                                ' edge line and the segment line.
                                Dim k2 = (ptr1.Y - ptr0.Y) / (ptr1.X - ptr0.X)


                                Dim lxIsOverlapped2 = False

                                ' Same overlap rule as the vertical case, applied to the X ranges.
                                If Min(ptr0.X, ptr1.X) < Min(p00.X, p11.X) Then
                                    lxIsOverlapped2 = Max(ptr0.X, ptr1.X) - Min(p00.X, p11.X) > 0
                                Else
                                    lxIsOverlapped2 = Max(p00.X, p11.X) - Min(ptr0.X, ptr1.X) > 0
                                End If

                                ' Lines y = k2*x + b are the same line when their intercepts b
                                ' match within 1e-6; the segment's intercept is taken at p00 and
                                ' the edge's at ptr0. Example: k2 = 1, edge through (0,0) and
                                ' segment start (2,2): 2 - 2 = 0 against 0 - 0 = 0, so they are
                                ' collinear.
                                If Abs(p00.Y - k2 * p00.X - (ptr0.Y - k2 * ptr0.X)) < 0.000001 Then

                                    If lxIsOverlapped2 Then
                                        ' Same vertex-between-ends rule as the vertical case,
                                        ' measured along X.
                                        If ptr0.X <> p00.X AndAlso ptr0.X <> p11.X AndAlso Math.Sign(ptr0.X - p00.X) <> Math.Sign(ptr0.X - p11.X) Then
                                            px = ptr0.X
                                            py = ptr0.Y
                                            lintersected = True
                                        ElseIf ptr1.X <> p00.X AndAlso ptr1.X <> p11.X AndAlso Math.Sign(ptr1.X - p00.X) <> Math.Sign(ptr1.X - p11.X) Then
                                            px = ptr1.X
                                            py = ptr1.Y
                                            lintersected = True
                                        End If
                                    End If
                                End If
                            End If
                        Else
                            Dim lyIsParallelToBoundary = False
                            ' Segments that are not parallel: LineLine2DIntersected reports
                            ' whether they cross and writes the crossing into px and py, with
                            ' 0.0044 passed as its tolerance argument.
                            lintersected = LineLine2DIntersected(p0x, p0y, p1x, p1y, ptr0.X, ptr0.Y, ptr1.X, ptr1.Y, px, py, lyIsParallelToBoundary, 0.0044)
                        End If


                        If lintersected Then
                            theresultpoint = New OneRegionPoint
                            theresultpoint.X = px
                            theresultpoint.Y = py

                            ' With ignoreEndPoints set, a hit that EquivalentTo matches (argument
                            ' 3) to either segment end is skipped and the next edge is tested, so
                            ' a segment that starts on a boundary is not clipped to its own start.
                            If ignoreEndPoints AndAlso (p00.EquivalentTo(theresultpoint, 3) OrElse p11.EquivalentTo(theresultpoint, 3)) Then
                                Continue For

                            End If

                            ' p00 inside and p11 outside: hits can move only the p11 end, and the
                            ' one nearest p11 wins.
                            If blnIn0 AndAlso Not blnIn1 Then
                                ' Find the intersection closest to p11
                                thedistance = Math.Sqrt(((px - p11.X) * (px - p11.X)) + ((py - p11.Y) * (py - p11.Y)))
                                If (thedistance < mindistance11) Then
                                    mindistance11 = thedistance
                                    p1x = px
                                    p1y = py
                                End If
                            ElseIf Not blnIn0 AndAlso blnIn1 Then
                                ' Find the intersection closest to p00
                                thedistance = Math.Sqrt(((px - p00.X) * (px - p00.X)) + ((py - p00.Y) * (py - p00.Y)))
                                If (thedistance < mindistance) Then
                                    mindistance = thedistance
                                    p0x = px
                                    p0y = py
                                End If
                                aaIntersectP0 = True
                            ElseIf (Not blnIn0 AndAlso Not blnIn1) OrElse (blnIn0 AndAlso blnIn1) Then
                                thedistance0 = Math.Sqrt(((px - p00.X) * (px - p00.X)) + ((py - p00.Y) * (py - p00.Y)))
                                thedistance1 = Math.Sqrt(((px - p11.X) * (px - p11.X)) + ((py - p11.Y) * (py - p11.Y)))
                                If (thedistance0 <= thedistance1 AndAlso thedistance0 < mindistance) Then
                                    mindistance = thedistance0
                                    p0x = px
                                    p0y = py

                                    aaIntersectP0 = True
                                ElseIf (thedistance0 > thedistance1 AndAlso thedistance1 < mindistance11) Then
                                    mindistance11 = thedistance1
                                    p1x = px
                                    p1y = py
                                End If
                            End If
                        End If
                    Next
                Next

                ' Only circle crossings on the segment count; with a single crossing both candidate
                ' points are that crossing. The code reads two candidate points, (px, py) and
                ' (pts, ptr), taking pts as X and ptr as Y, and considers both.
                For i = 0 To aRegion.CircleList.Count - 1
                    oneRegionCircle = aRegion.CircleList.Item(i)
                    Dim x02 = p00.X
                    Dim y02 = p00.Y
                    Dim z02 = 0.0

                    Dim x12 = p11.X
                    Dim y12 = p11.Y
                    Dim z12 = 0.0

                    Dim pcx = oneRegionCircle.point0.X
                    Dim pcy = oneRegionCircle.point0.Y
                    Dim pcz = 0.0

                    Dim radius2 = oneRegionCircle.radius

                    Dim nCircleHits As Integer

                    ' The circle routine receives the segment ends, centre and radius and fills
                    ' (px, py) and (pts, ptr) with candidates; each branch below repeats the
                    ' polygon rules for both candidates in turn. There is no branch for both ends
                    ' inside, so in that case circle crossings move neither end.
                    If LineSegmentCircleIntersected(x02, y02, x12, y12, pcx, pcy, radius2, px, py, pts, ptr, nCircleHits) Then
                        If blnIn0 AndAlso Not blnIn1 Then
                            ' Find the intersection closest to p11
                            thedistance = Math.Sqrt(((px - p11.X) * (px - p11.X)) + ((py - p11.Y) * (py - p11.Y)))
                            If (thedistance < mindistance11) Then
                                mindistance11 = thedistance
                                p1x = px
                                p1y = py
                            End If
                            ' The second candidate is judged against the same running best, so the
                            ' nearer of the two circle crossings wins.
                            thedistance = Math.Sqrt(((pts - p11.X) * (pts - p11.X)) + ((ptr - p11.Y) * (ptr - p11.Y)))
                            If (thedistance < mindistance11) Then
                                mindistance11 = thedistance
                                p1x = pts
                                p1y = ptr
                            End If
                        ElseIf Not blnIn0 AndAlso blnIn1 Then
                            ' Find the intersection closest to p00
                            thedistance = Math.Sqrt(((px - p00.X) * (px - p00.X)) + ((py - p00.Y) * (py - p00.Y)))
                            If (thedistance < mindistance) Then
                                mindistance = thedistance
                                p0x = px
                                p0y = py
                            End If
                            ' Same as for p11: of the two circle candidates, the one nearer p00 is
                            ' kept if it beats the running best.
                            thedistance = Math.Sqrt(((pts - p00.X) * (pts - p00.X)) + ((ptr - p00.Y) * (ptr - p00.Y)))
                            If (thedistance < mindistance) Then
                                mindistance = thedistance
                                p0x = pts
                                p0y = ptr
                            End If
                            aaIntersectP0 = True
                        ElseIf Not blnIn0 AndAlso Not blnIn1 Then
                            thedistance0 = Math.Sqrt(((px - p00.X) * (px - p00.X)) + ((py - p00.Y) * (py - p00.Y)))
                            thedistance1 = Math.Sqrt(((px - p11.X) * (px - p11.X)) + ((py - p11.Y) * (py - p11.Y)))
                            If (thedistance0 <= thedistance1 AndAlso thedistance0 < mindistance) Then
                                mindistance = thedistance0
                                p0x = px
                                p0y = py

                                aaIntersectP0 = True
                            ElseIf (thedistance0 > thedistance1 AndAlso thedistance1 < mindistance11) Then
                                mindistance11 = thedistance1
                                p1x = px
                                p1y = py
                            End If

                            ' The second candidate gets its own nearer-end decision, so the two
                            ' crossings of one circle can move different ends, one each.
                            thedistance0 = Math.Sqrt(((pts - p00.X) * (pts - p00.X)) + ((ptr - p00.Y) * (ptr - p00.Y)))
                            thedistance1 = Math.Sqrt(((pts - p11.X) * (pts - p11.X)) + ((ptr - p11.Y) * (ptr - p11.Y)))
                            If (thedistance0 <= thedistance1 AndAlso thedistance0 < mindistance) Then
                                mindistance = thedistance0
                                p0x = pts
                                p0y = ptr

                                aaIntersectP0 = True
                            ElseIf (thedistance0 > thedistance1 AndAlso thedistance1 < mindistance11) Then
                                mindistance11 = thedistance1
                                p1x = pts
                                p1y = ptr
                            End If
                        End If
                    End If
                Next
            Next

            ' Return choice: when p00 is outside, the result is always the p00 side; when both
            ' ends are inside, it is the p00 side only if a hit moved it; otherwise it is the p11
            ' side. If nothing qualified, the chosen point keeps its own coordinates, rounded to 9
            ' decimals. Example: blnIn0 False, blnIn1 True, hits 2 and 6 away from p00: the result
            ' is the hit 2 away.
            If Not blnIn0 OrElse (blnIn0 AndAlso blnIn1 AndAlso aaIntersectP0) Then
                p0x = Math.Round(p0x, 9)
                p0y = Math.Round(p0y, 9)
                p00.X = p0x
                p00.Y = p0y
                Return p00
            Else
                p1x = Math.Round(p1x, 9)
                p1y = Math.Round(p1y, 9)
                p11.X = p1x
                p11.Y = p1y
                Return p11
            End If
        End Function

        ''' <summary>
        ''' Scans the ground-surface edges in list order and returns the first crossing with p0-p1
        ''' that is not at an inside end. With blnIn0 set, the crossing must lie more than about
        ''' 0.0316 (squared distance 0.001) from p0, and likewise from p1 with blnIn1. The first
        ''' qualifying edge wins, not the nearest. If none qualifies, End Function is reached
        ''' without a Return and the default SIMPLE_2D_POINT_D value comes back.
        ''' </summary>
        Public Shared Function LinePolygonIntersection_EvneRa(ByVal svFEModelDataSource As SYMENIAFrontEndModelSource, ByVal p0 As SIMPLE_2D_POINT_D, ByVal p1 As SIMPLE_2D_POINT_D, ByVal blnIn0 As Boolean, ByVal blnIn1 As Boolean) As SIMPLE_2D_POINT_D
            Dim i As Integer
            Dim pointX As Double, pointY As Double, minDist As Double = Double.MaxValue
            Dim theResultPoint As SIMPLE_2D_POINT_D

            For i = 0 To svFEModelDataSource.GroundSurfaceEdgeList.Count - 1
                ' GroundSurfaceEdgeList holds 1-based positions into EdgeList, hence the -1; a
                ' stored 1 selects EdgeList item 0.
                Dim oneEdge As GeneralDEF.Edge = svFEModelDataSource.EdgeList.Item(svFEModelDataSource.GroundSurfaceEdgeList.Item(i) - 1)
                If (LineLine2DIntersected(p0.X, p0.Y, p1.X, p1.Y, oneEdge.Point1.X, oneEdge.Point1.Y, oneEdge.Point2.X, oneEdge.Point2.Y, pointX, pointY, False, 0.0044)) Then
                    ' Example: p0 (0,0) and crossing (0.02, 0.02) give 0.0008, which is not above
                    ' 0.001, so the crossing is treated as p0 itself and skipped.
                    If blnIn0 AndAlso ((p0.X - pointX) * (p0.X - pointX) + (p0.Y - pointY) * (p0.Y - pointY) > 0.001) Then
                        theResultPoint.X = pointX
                        theResultPoint.Y = pointY
                        Return theResultPoint
                    End If
                    If blnIn1 AndAlso ((p1.X - pointX) * (p1.X - pointX) + (p1.Y - pointY) * (p1.Y - pointY) > 0.001) Then
                        theResultPoint.X = pointX
                        theResultPoint.Y = pointY
                        Return theResultPoint
                    End If
                End If
            Next

        End Function

        ''' <summary>
        ''' Coefficients of the line through (x1, y1) and (x2, y2): A is the Y change, B the negated
        ''' X change, and C makes both points satisfy the equation. Example: (0,0) and (2,2) give A
        ''' = 2, B = -2, C = 0, that is 2x - 2y = 0. The coefficients are not normalised, and two
        ''' equal points give all zeros.
        ''' </summary>
        Public Shared Sub CalculateLineEquation(ByVal x1 As Single, ByVal y1 As Single, ByVal x2 As Single, ByVal y2 As Single, ByRef A As Single, ByRef B As Single, ByRef C As Single)
            'Quation: A*x+B*y+C=0
            A = y2 - y1
            B = x1 - x2
            C = x2 * y1 - x1 * y2
        End Sub

        ''' <summary>
        ''' Double version of the same formula.
        ''' </summary>
        Public Shared Sub CalculateLineEquation(ByVal x1 As Double, ByVal y1 As Double, ByVal x2 As Double, ByVal y2 As Double, ByRef A As Double, ByRef B As Double, ByRef C As Double)
            'Quation: A*x+B*y+C=0
            A = y2 - y1
            B = x1 - x2
            C = x2 * y1 - x1 * y2
        End Sub

        ''' <summary>
        ''' Angles are in degrees. The plane passes through (x0, y0, z0) with a normal of length 1,
        ''' since sin²(dip)·(sin² + cos²) + cos²(dip) = 1.
        ''' </summary>
        Public Shared Sub CalculateWedgePlaneEquation(ByVal x0 As Double, ByVal y0 As Double, ByVal z0 As Double, ByVal dip As Double, ByVal dipDirection As Double, ByRef A As Double, ByRef B As Double, ByRef C As Double, ByRef D As Double)
            ' 1. Convert dip and dip direction into radians
            dip = dip / 180.0 * Math.PI
            ' The 90-degree shift is the angle fed to Sin and Cos below. Example: dip direction 90
            ' becomes 0, so A = 0 and B = sin(dip).
            dipDirection = (dipDirection - 90) / 180.0 * Math.PI

            ' 2. Calculate the X, Y, Z components of the unit vector normal to the plane? 
            A = Math.Sin(dip) * Math.Sin(dipDirection)
            B = Math.Sin(dip) * Math.Cos(dipDirection)
            ' Dip 0 gives A = B = 0 and C = 1, which is a horizontal plane.
            C = Math.Cos(dip)

            ' D puts (x0, y0, z0) on the plane; with dip 0 this gives z = z0.
            D = -(A * x0 + B * y0 + C * z0)

        End Sub

        ''' <summary>
        ''' Same plane as the Sub overload, returned as a Plane3d built from A, B, C and D.
        ''' </summary>
        Public Shared Function CalculateWedgePlaneEquation(ByVal x0 As Double, ByVal y0 As Double, ByVal z0 As Double, ByVal dip As Double, ByVal dipDirection As Double) As Plane3d

            Dim A, B, C, D As Double

            CalculateWedgePlaneEquation(x0, y0, z0, dip, dipDirection, A, B, C, D)
            Return New Plane3d(A, B, C, D)

        End Function


        ''' <summary>
        ''' A, B and C are the expanded cross product of (p2 - p1) and (p3 - p1), so the normal
        ''' follows the winding of the three points. Dividing by the largest magnitude makes that
        ''' component ±1. Example: (0,0,0), (1,0,0), (0,1,0) give A = 0, B = 0, C = 1, D = 0, the
        ''' plane z = 0.
        ''' </summary>
        Public Shared Sub CalculatePlaneEquation(ByVal x1 As Single, ByVal y1 As Single, ByVal z1 As Single,
                                                 ByVal x2 As Single, ByVal y2 As Single, ByVal z2 As Single,
                                                 ByVal x3 As Single, ByVal y3 As Single, ByVal z3 As Single,
                                                 ByRef A As Single, ByRef B As Single, ByRef C As Single, ByRef D As Single)
            'Quation: A*x+B*y+C*z+D=0
            A = y1 * (z2 - z3) + y2 * (z3 - z1) + y3 * (z1 - z2)
            B = z1 * (x2 - x3) + z2 * (x3 - x1) + z3 * (x1 - x2)
            C = x1 * (y2 - y3) + x2 * (y3 - y1) + x3 * (y1 - y2)
            ' Collinear or repeated points make A, B and C all zero; the division is then 0/0, and
            ' all four outputs become NaN.
            Dim ALLMAXABS As Single = Max(Abs(A), Max(Abs(B), Abs(C)))
            A /= ALLMAXABS
            B /= ALLMAXABS
            C /= ALLMAXABS
            D = -(A * x1 + B * y1 + C * z1)
        End Sub
        ''' <summary>
        ''' Double version, with the same normalisation and the same NaN outcome for collinear
        ''' points.
        ''' </summary>
        Public Shared Sub CalculatePlaneEquation(ByVal x1 As Double, ByVal y1 As Double, ByVal z1 As Double, ByVal x2 As Double, ByVal y2 As Double, ByVal z2 As Double, ByVal x3 As Double, ByVal y3 As Double, ByVal z3 As Double, ByRef A As Double, ByRef B As Double, ByRef C As Double, ByRef D As Double)
            'Quation: A*x+B*y+C*z+D=0
            A = y1 * (z2 - z3) + y2 * (z3 - z1) + y3 * (z1 - z2)
            B = z1 * (x2 - x3) + z2 * (x3 - x1) + z3 * (x1 - x2)
            C = x1 * (y2 - y3) + x2 * (y3 - y1) + x3 * (y1 - y2)
            Dim ALLMAXABS As Double = Max(Abs(A), Max(Abs(B), Abs(C)))
            A /= ALLMAXABS
            B /= ALLMAXABS
            C /= ALLMAXABS
            D = -(A * x1 + B * y1 + C * z1)
        End Sub
        ''' <summary>
        ''' Builds the plane through (x1, y1, z1) from two angles, which are passed straight to Tan
        ''' and so are taken as radians. Point 2 is where the slope along X reaches z = 0,
        ''' |z1|/tan(alfaX) back along X; point 3 does the same along Y.
        ''' </summary>
        Public Shared Sub CalculatePlaneEquation(ByVal alfaX As Single, ByVal alfaY As Single, ByVal x1 As Single, ByVal y1 As Single, ByVal z1 As Single, ByRef A As Single, ByRef B As Single, ByRef C As Single, ByRef D As Single)
            Dim x2, y2, z2 As Single

            If (alfaX <> 0) Then
                ' Example: z1 = 10 and alfaX = π/4 give x2 = x1 - 10 at z = 0.
                x2 = x1 - CSng(Abs(z1 - 0) / Tan(alfaX))
                y2 = y1
                z2 = 0.0
            Else
                ' A zero angle means no slope along X, so point 2 is taken 10 units back at the
                ' same height.
                x2 = x1 - 10.0
                y2 = y1
                z2 = z1
            End If

            Dim x3, y3, z3 As Single
            If (alfaY <> 0) Then
                y3 = y1 - CSng(Abs(z1 - 0) / Tan(alfaY))
                x3 = x1
                z3 = 0.0
            Else
                y3 = y1 - 10.0
                x3 = x1
                z3 = z1
            End If

            ' If z1 is 0 and both angles are non-zero, points 2 and 3 both coincide with point 1,
            ' and the coefficients come out NaN.
            CalculatePlaneEquation(x1, y1, z1, x2, y2, z2, x3, y3, z3, A, B, C, D)
        End Sub
        ''' <summary>
        ''' Fits the plane through the three points and solves A·x + B·y + C·z + D = 0 for z at (x,
        ''' y). Example: (0,0,0), (1,0,1), (0,1,0) give A = -1, B = 0, C = 1, D = 0, so z = x, and
        ''' (2, 5) returns 2.
        ''' </summary>
        Public Shared Function CalculatePointElevationOnPlane(ByVal x1 As Single, ByVal y1 As Single, ByVal z1 As Single, ByVal x2 As Single, ByVal y2 As Single, ByVal z2 As Single, ByVal x3 As Single, ByVal y3 As Single, ByVal z3 As Single, ByVal x As Single, ByVal y As Single) As Single
            Dim z As Single, A As Single, B As Single, C As Single, D As Single

            CalculatePlaneEquation(x1, y1, z1, x2, y2, z2, x3, y3, z3, A, B, C, D)

            ' A vertical plane has C = 0 and no single height at (x, y), so 0 is returned.
            If (C <> 0) Then
                z = -(D + A * x + B * y) / C
            Else
                z = 0
            End If

            Return z
        End Function

        ''' <summary>
        ''' Bounded test of a segment against a four-cornered face. It first rejects the segment
        ''' quickly if it lies wholly beyond the corners on any axis, then checks for parallel, then
        ''' finds the crossing with the plane through the first three corners. The crossing is kept
        ''' if it lies within the axis-aligned box of the four corners. This box test does not check
        ''' that the point is inside the quadrilateral itself.
        ''' </summary>
        Public Shared Function LinePlaneIntersected(ByVal xp1 As Single, ByVal yp1 As Single, ByVal zp1 As Single,
                                                    ByVal xp2 As Single, ByVal yp2 As Single, ByVal zp2 As Single,
                                                    ByVal xp3 As Single, ByVal yp3 As Single, ByVal zp3 As Single,
                                                    ByVal xp4 As Single, ByVal yp4 As Single, ByVal zp4 As Single,
                                                    ByVal xl1 As Single, ByVal yl1 As Single, ByVal zl1 As Single,
                                                    ByVal xl2 As Single, ByVal yl2 As Single, ByVal zl2 As Single,
                                                    ByRef x0 As Single, ByRef y0 As Single, ByRef z0 As Single) As Boolean
            Dim zmin, xmin, ymin, zmax, xmax, ymax As Single
            zmin = Min(zl1, zl2)
            ' Each of these six tests rejects the segment when its whole extent on one axis lies
            ' beyond all four corners.
            If (zmin > zp1 AndAlso zmin > zp2 AndAlso zmin > zp3 AndAlso zmin > zp4) Then
                Return False
            End If
            zmax = Max(zl1, zl2)
            If (zmax < zp1 AndAlso zmax < zp2 AndAlso zmax < zp3 AndAlso zmax < zp4) Then
                Return False
            End If
            xmin = Min(xl1, xl2)
            If (xmin > xp1 AndAlso xmin > xp2 AndAlso xmin > xp3 AndAlso xmin > xp4) Then
                Return False
            End If
            xmax = Max(xl1, xl2)
            If (xmax < xp1 AndAlso xmax < xp2 AndAlso xmax < xp3 AndAlso xmax < xp4) Then
                Return False
            End If
            ymin = Min(yl1, yl2)
            If (ymin > yp1 AndAlso ymin > yp2 AndAlso ymin > yp3 AndAlso ymin > yp4) Then
                Return False
            End If
            ymax = Max(yl1, yl2)
            If (ymax < yp1 AndAlso ymax < yp2 AndAlso ymax < yp3 AndAlso ymax < yp4) Then
                Return False
            End If

            Dim lineVector As New Vector(xl2 - xl1, yl2 - yl1, zl2 - zl1)
            Dim vector0 As New Vector(xp2 - xp1, yp2 - yp1, zp2 - zp1)
            Dim vector1 As New Vector(xp4 - xp1, yp4 - yp1, zp4 - zp1)

            ' Triple product of the face's two edge directions from corner 1 with the segment
            ' direction. Near zero (1e-7, not scaled by the lengths) means the segment is parallel
            ' to the face.
            If (Math.Abs(vector1.CrossProduct(vector0).DotProduct(lineVector)) < 0.0000001) Then
                ' Parallel or line lies within the plane
                Return False
            Else
                Dim A, B, C, D As Single

                ' The plane uses corners 1 to 3 only; corner 4 is used only in the parallel test
                ' and the box checks.
                CalculatePlaneEquation(xp1, yp1, zp1, xp2, yp2, zp2, xp3, yp3, zp3, A, B, C, D)

                ' Signed values of the plane function at the two ends; a crossing needs opposite
                ' signs or a zero.
                Dim k1 As Single = A * xl1 + B * yl1 + C * zl1 + D
                Dim k2 As Single = A * xl2 + B * yl2 + C * zl2 + D

                If ((k1 <= 0 And k2 >= 0) Or (k1 >= 0 And k2 <= 0)) Then
                    ' k equals k1 - k2 because D cancels, so kk = k1/(k1 - k2) is the fraction
                    ' along the segment from end 1. Example: k1 = 2 and k2 = -6 give kk = 0.25, a
                    ' quarter of the way to end 2.
                    Dim k As Single = A * (xl1 - xl2) + B * (yl1 - yl2) + C * (zl1 - zl2)
                    If (k <> 0) Then
                        Dim kk As Single = k1 / k
                        ' The outputs are written here, before the box checks, so after a False
                        ' result below they still hold the rejected point.
                        x0 = xl1 + kk * (xl2 - xl1)
                        y0 = yl1 + kk * (yl2 - yl1)
                        z0 = zl1 + kk * (zl2 - zl1)
                        ' Box check: a point beyond all four corners on any axis is rejected.
                        If z0 > zp1 AndAlso z0 > zp2 AndAlso z0 > zp3 AndAlso z0 > zp4 Then
                            Return False
                            'the intersect point is above the plane 
                        End If
                        If (z0 < zp1 AndAlso z0 < zp2 AndAlso z0 < zp3 AndAlso z0 < zp4) Then
                            'the intersect point is below the plane
                            Return False
                        End If
                        If (x0 > xp1 AndAlso x0 > xp2 AndAlso x0 > xp3 AndAlso x0 > xp4) Then
                            Return False
                            'the intersect point is on the right side of the plane
                        End If
                        If (x0 < xp1 AndAlso x0 < xp2 AndAlso x0 < xp3 AndAlso x0 < xp4) Then
                            'the intersect point is on the left side of the plane
                            Return False
                        End If
                        If (y0 > yp1 AndAlso y0 > yp2 AndAlso y0 > yp3 AndAlso y0 > yp4) Then
                            Return False
                            'the intersect point is behind the plane
                        End If
                        If (y0 < yp1 AndAlso y0 < yp2 AndAlso y0 < yp3 AndAlso y0 < yp4) Then
                            Return False
                            'the intersect point is in fron of the plane
                        End If
                        Return True
                    End If
                End If
            End If
            Return False
        End Function

        ''' <summary>
        ''' Double version of the same bounded test, using Vector3d for the parallel check.
        ''' </summary>
        Public Shared Function LinePlaneIntersected(ByVal xp1 As Double, ByVal yp1 As Double, ByVal zp1 As Double, ByVal xp2 As Double, ByVal yp2 As Double, ByVal zp2 As Double, ByVal xp3 As Double, ByVal yp3 As Double, ByVal zp3 As Double, ByVal xp4 As Double, ByVal yp4 As Double, ByVal zp4 As Double, ByVal xl1 As Double, ByVal yl1 As Double, ByVal zl1 As Double, ByVal xl2 As Double, ByVal yl2 As Double, ByVal zl2 As Double, ByRef x0 As Double, ByRef y0 As Double, ByRef z0 As Double) As Boolean
            Dim zmin, xmin, ymin, zmax, xmax, ymax As Double
            zmin = Min(zl1, zl2)
            If (zmin > zp1 AndAlso zmin > zp2 AndAlso zmin > zp3 AndAlso zmin > zp4) Then
                Return False
            End If
            zmax = Max(zl1, zl2)
            If (zmax < zp1 AndAlso zmax < zp2 AndAlso zmax < zp3 AndAlso zmax < zp4) Then
                Return False
            End If
            xmin = Min(xl1, xl2)
            If (xmin > xp1 AndAlso xmin > xp2 AndAlso xmin > xp3 AndAlso xmin > xp4) Then
                Return False
            End If
            xmax = Max(xl1, xl2)
            If (xmax < xp1 AndAlso xmax < xp2 AndAlso xmax < xp3 AndAlso xmax < xp4) Then
                Return False
            End If
            ymin = Min(yl1, yl2)
            If (ymin > yp1 AndAlso ymin > yp2 AndAlso ymin > yp3 AndAlso ymin > yp4) Then
                Return False
            End If
            ymax = Max(yl1, yl2)
            If (ymax < yp1 AndAlso ymax < yp2 AndAlso ymax < yp3 AndAlso ymax < yp4) Then
                Return False
            End If

            Dim lineVector As New Vector3d(xl2 - xl1, yl2 - yl1, zl2 - zl1)
            Dim vector0 As New Vector3d(xp2 - xp1, yp2 - yp1, zp2 - zp1)
            Dim vector1 As New Vector3d(xp4 - xp1, yp4 - yp1, zp4 - zp1)

            If (Math.Abs(vector1.Cross(vector0).Dot(lineVector)) < 0.0000001) Then
                ' Parallel or line lies within the plane
                Return False
            Else
                Dim A, B, C, D As Double

                CalculatePlaneEquation(xp1, yp1, zp1, xp2, yp2, zp2, xp3, yp3, zp3, A, B, C, D)

                Dim k1 As Double = A * xl1 + B * yl1 + C * zl1 + D
                Dim k2 As Double = A * xl2 + B * yl2 + C * zl2 + D

                If ((k1 <= 0 And k2 >= 0) Or (k1 >= 0 And k2 <= 0)) Then
                    ' Same fraction k1/(k1 - k2) as in the Single overload.
                    Dim k As Double = A * (xl1 - xl2) + B * (yl1 - yl2) + C * (zl1 - zl2)
                    If (k <> 0) Then
                        Dim kk As Double = k1 / k
                        ' As in the Single overload, the outputs are set before the box checks, so
                        ' a False result can leave them holding the rejected point.
                        x0 = xl1 + kk * (xl2 - xl1)
                        y0 = yl1 + kk * (yl2 - yl1)
                        z0 = zl1 + kk * (zl2 - zl1)
                        If z0 > zp1 AndAlso z0 > zp2 AndAlso z0 > zp3 AndAlso z0 > zp4 Then
                            Return False
                            'the intersect point is above the plane 
                        End If
                        If (z0 < zp1 AndAlso z0 < zp2 AndAlso z0 < zp3 AndAlso z0 < zp4) Then
                            'the intersect point is below the plane
                            Return False
                        End If
                        If (x0 > xp1 AndAlso x0 > xp2 AndAlso x0 > xp3 AndAlso x0 > xp4) Then
                            Return False
                            'the intersect point is on the right side of the plane
                        End If
                        If (x0 < xp1 AndAlso x0 < xp2 AndAlso x0 < xp3 AndAlso x0 < xp4) Then
                            'the intersect point is on the left side of the plane
                            Return False
                        End If
                        If (y0 > yp1 AndAlso y0 > yp2 AndAlso y0 > yp3 AndAlso y0 > yp4) Then
                            Return False
                            'the intersect point is behind the plane
                        End If
                        If (y0 < yp1 AndAlso y0 < yp2 AndAlso y0 < yp3 AndAlso y0 < yp4) Then
                            Return False
                            'the intersect point is in fron of the plane
                        End If
                        Return True
                    End If
                End If
            End If
            Return False
        End Function

        ''' <summary>
        ''' Crosses a segment with an unbounded slicing plane given by its coefficients; lineSegment
        ''' holds x1, y1, z1, x2, y2, z2 at indices 0 to 5. No extent checks are made, so any
        ''' crossing between the ends counts.
        ''' </summary>
        Public Shared Function LinePlaneIntersected(ByVal lineSegment As Double(), ByVal thePlane As LayerSettingStructures.SLICING_PLANE, ByRef x0 As Double, ByRef y0 As Double, ByRef z0 As Double) As Boolean
            Dim A, B, C, D As Double
            Dim xl1, yl1, zl1, xl2, yl2, zl2 As Double

            A = thePlane.A : B = thePlane.B : C = thePlane.C : D = thePlane.D
            xl1 = lineSegment(0) : yl1 = lineSegment(1) : zl1 = lineSegment(2)
            xl2 = lineSegment(3) : yl2 = lineSegment(4) : zl2 = lineSegment(5)

            Dim k1 As Double = A * xl1 + B * yl1 + C * zl1 + D
            Dim k2 As Double = A * xl2 + B * yl2 + C * zl2 + D

            ' An end exactly on the plane counts: k1 = 0 gives kk = 0, and the result is end 1. A
            ' segment lying in the plane has k = 0 and returns False.
            If ((k1 <= 0 And k2 >= 0) Or (k1 >= 0 And k2 <= 0)) Then
                Dim k As Double = A * (xl1 - xl2) + B * (yl1 - yl2) + C * (zl1 - zl2)
                If (k <> 0) Then
                    Dim kk As Double = k1 / k
                    x0 = xl1 + kk * (xl2 - xl1)
                    y0 = yl1 + kk * (yl2 - yl1)
                    z0 = zl1 + kk * (zl2 - zl1)
                    Return True
                End If
            End If

            Return False
        End Function

        ''' <summary>
        ''' Single version that takes the ends as separate coordinates, with the same sign test and
        ''' interpolation.
        ''' </summary>
        Public Shared Function LinePlaneIntersected(ByVal x1 As Single, ByVal y1 As Single, ByVal z1 As Single,
                                                      ByVal x2 As Single, ByVal y2 As Single, ByVal z2 As Single,
                                                      ByVal thePlane As LayerSettingStructures.SLICING_PLANE,
                                                      ByRef x0 As Single, ByRef y0 As Single, ByRef z0 As Single) As Boolean
            Dim A, B, C, D As Single

            A = thePlane.A : B = thePlane.B : C = thePlane.C : D = thePlane.D

            Dim k1 As Single = A * x1 + B * y1 + C * z1 + D
            Dim k2 As Single = A * x2 + B * y2 + C * z2 + D

            If ((k1 <= 0 And k2 >= 0) Or (k1 >= 0 And k2 <= 0)) Then
                Dim k As Single = A * (x1 - x2) + B * (y1 - y2) + C * (z1 - z2)
                If (k <> 0) Then
                    Dim kk As Single = k1 / k
                    x0 = x1 + kk * (x2 - x1)
                    y0 = y1 + kk * (y2 - y1)
                    z0 = z1 + kk * (z2 - z1)
                    Return True
                End If
            End If

            Return False
        End Function

        ''' <summary>
        ''' Double version with separate coordinates, with the same sign test and interpolation.
        ''' </summary>
        Public Shared Function LinePlaneIntersected(ByVal x1 As Double, ByVal y1 As Double, ByVal z1 As Double,
                                                     ByVal x2 As Double, ByVal y2 As Double, ByVal z2 As Double,
                                                     ByVal thePlane As LayerSettingStructures.SLICING_PLANE,
                                                     ByRef x0 As Double, ByRef y0 As Double, ByRef z0 As Double) As Boolean

            Dim A, B, C, D As Double

            A = thePlane.A : B = thePlane.B : C = thePlane.C : D = thePlane.D
            Dim k1 As Double = A * x1 + B * y1 + C * z1 + D
            Dim k2 As Double = A * x2 + B * y2 + C * z2 + D

            If ((k1 <= 0 And k2 >= 0) Or (k1 >= 0 And k2 <= 0)) Then
                Dim k As Double = A * (x1 - x2) + B * (y1 - y2) + C * (z1 - z2)
                If (k <> 0) Then
                    Dim kk As Double = k1 / k
                    x0 = x1 + kk * (x2 - x1)
                    y0 = y1 + kk * (y2 - y1)
                    z0 = z1 + kk * (z2 - z1)
                    Return True
                End If
            End If

            Return False
        End Function

        ''' <summary>
        ''' Solves a·x + b·y + c·z + d = 0 for three planes together by Gauss-Jordan elimination and
        ''' returns their common point. The outputs start as NaN, so a False return leaves them NaN.
        ''' Pivots are tested against exact zero only.
        ''' </summary>
        Public Shared Function ThreePlanesIntersection(ByVal a1 As Single, ByVal b1 As Single, ByVal c1 As Single, ByVal d1 As Single,
                                                       ByVal a2 As Single, ByVal b2 As Single, ByVal c2 As Single, ByVal d2 As Single,
                                                       ByVal a3 As Single, ByVal b3 As Single, ByVal c3 As Single, ByVal d3 As Single,
                                                       ByRef x0 As Single, ByRef y0 As Single, ByRef z0 As Single) As Boolean

            x0 = Single.NaN
            y0 = Single.NaN
            z0 = Single.NaN

            ' Negating d moves the constants to the right-hand side, giving a·x + b·y + c·z = -d.
            d1 = -d1
            d2 = -d2
            d3 = -d3

            ' If row 1 has no x term, it swaps with row 2, and if it still has none, with row 3;
            ' if all three rows lack x, the solution is not fixed and False is returned.
            If (a1 = 0 AndAlso a2 <> 0) Then
                Dim tmpf0 As Single = a2 : a2 = a1 : a1 = tmpf0
                Dim tmpf1 As Single = b2 : b2 = b1 : b1 = tmpf1
                Dim tmpf2 As Single = c2 : c2 = c1 : c1 = tmpf2
                Dim tmpf3 As Single = d2 : d2 = d1 : d1 = tmpf3
            End If
            If (a1 = 0) Then
                Dim tmpf0 As Single = a3 : a3 = a1 : a1 = tmpf0
                Dim tmpf1 As Single = b3 : b3 = b1 : b1 = tmpf1
                Dim tmpf2 As Single = c3 : c3 = c1 : c1 = tmpf2
                Dim tmpf3 As Single = d3 : d3 = d1 : d1 = tmpf3
            End If

            If (a1 = 0) Then
                Return False
            End If

            ' Row 1 is scaled so that its x coefficient is 1; x is then removed from rows 2 and 3.
            d1 = d1 / a1 : c1 = c1 / a1 : b1 = b1 / a1 : a1 = 1

            d2 = d2 + (-a2) * d1 : c2 = c2 + (-a2) * c1 : b2 = b2 + (-a2) * b1 : a2 = a2 + (-a2) * a1
            d3 = d3 + (-a3) * d1 : c3 = c3 + (-a3) * c1 : b3 = b3 + (-a3) * b1 : a3 = a3 + (-a3) * a1

            ' y pivot: rows 2 and 3 swap if row 2 has no y term. Their x coefficients are already
            ' zero, so a2 and a3 need no swap.
            If (b2 = 0) Then
                Dim tmpf1 As Single = b2 : b2 = b3 : b3 = tmpf1
                Dim tmpf2 As Single = c2 : c2 = c3 : c3 = tmpf2
                Dim tmpf3 As Single = d2 : d2 = d3 : d3 = tmpf3
            End If

            If (b2 = 0) Then
                Return False
            End If

            d2 = d2 / b2 : c2 = c2 / b2 : b2 = 1

            d3 = d3 + (-b3) * d2 : c3 = c3 + (-b3) * c2 : b3 = b3 + (-b3) * b2
            ' y is removed from row 3 and from row 1, so only the diagonal remains after the z
            ' step.
            d1 = d1 + (-b1) * d2 : c1 = c1 + (-b1) * c2 : b1 = b1 + (-b1) * b2

            ' A zero z pivot means the planes share no single point, for example when two are
            ' parallel or all three meet along one line.
            If (c3 = 0) Then
                Return False
            End If

            d3 = d3 / c3 : c3 = 1

            ' Once z is removed from rows 1 and 2, each right-hand side is the solution. Example:
            ' (1,0,0,-1), (0,1,0,-2), (0,0,1,-3) need no swaps and give (1, 2, 3).
            d2 = d2 + (-c2) * d3 : c2 = c2 + (-c2) * c3
            d1 = d1 + (-c1) * d3 : c1 = c1 + (-c1) * c3

            x0 = d1 : y0 = d2 : z0 = d3

            Return True
        End Function

        ''' <summary>
        ''' Double version of the same elimination, with the same exact-zero pivot checks and NaN
        ''' outputs on False.
        ''' </summary>
        Public Shared Function ThreePlanesIntersection(ByVal a1 As Double, ByVal b1 As Double, ByVal c1 As Double, ByVal d1 As Double,
                                                      ByVal a2 As Double, ByVal b2 As Double, ByVal c2 As Double, ByVal d2 As Double,
                                                      ByVal a3 As Double, ByVal b3 As Double, ByVal c3 As Double, ByVal d3 As Double,
                                                      ByRef x0 As Double, ByRef y0 As Double, ByRef z0 As Double) As Boolean

            x0 = Double.NaN
            y0 = Double.NaN
            z0 = Double.NaN

            d1 = -d1
            d2 = -d2
            d3 = -d3

            If (a1 = 0 AndAlso a2 <> 0) Then
                Dim tmpf0 As Double = a2 : a2 = a1 : a1 = tmpf0
                Dim tmpf1 As Double = b2 : b2 = b1 : b1 = tmpf1
                Dim tmpf2 As Double = c2 : c2 = c1 : c1 = tmpf2
                Dim tmpf3 As Double = d2 : d2 = d1 : d1 = tmpf3
            End If
            If (a1 = 0) Then
                Dim tmpf0 As Double = a3 : a3 = a1 : a1 = tmpf0
                Dim tmpf1 As Double = b3 : b3 = b1 : b1 = tmpf1
                Dim tmpf2 As Double = c3 : c3 = c1 : c1 = tmpf2
                Dim tmpf3 As Double = d3 : d3 = d1 : d1 = tmpf3
            End If

            If (a1 = 0) Then
                Return False
            End If

            d1 = d1 / a1 : c1 = c1 / a1 : b1 = b1 / a1 : a1 = 1

            d2 = d2 + (-a2) * d1 : c2 = c2 + (-a2) * c1 : b2 = b2 + (-a2) * b1 : a2 = a2 + (-a2) * a1
            d3 = d3 + (-a3) * d1 : c3 = c3 + (-a3) * c1 : b3 = b3 + (-a3) * b1 : a3 = a3 + (-a3) * a1

            If (b2 = 0) Then
                Dim tmpf1 As Double = b2 : b2 = b3 : b3 = tmpf1
                Dim tmpf2 As Double = c2 : c2 = c3 : c3 = tmpf2
                Dim tmpf3 As Double = d2 : d2 = d3 : d3 = tmpf3
            End If

            If (b2 = 0) Then
                Return False
            End If

            d2 = d2 / b2 : c2 = c2 / b2 : b2 = 1

            d3 = d3 + (-b3) * d2 : c3 = c3 + (-b3) * c2 : b3 = b3 + (-b3) * b2
            d1 = d1 + (-b1) * d2 : c1 = c1 + (-b1) * c2 : b1 = b1 + (-b1) * b2

            If (c3 = 0) Then
                Return False
            End If

            d3 = d3 / c3 : c3 = 1

            d2 = d2 + (-c2) * d3 : c2 = c2 + (-c2) * c3
            d1 = d1 + (-c1) * d3 : c1 = c1 + (-c1) * c3

            x0 = d1 : y0 = d2 : z0 = d3

            Return True
        End Function

        ''' <summary>
        ''' Treats the n points as a closed polygon, with edge n-1 wrapping to point 0, and swaps
        ''' points until no edges cross. The arrays are changed in place and need at least n
        ''' entries.
        ''' </summary>
        Public Shared Sub OrderPointsWithoutIntersection(ByVal n As Integer, ByRef x As Double(), ByRef y As Double(), ByRef z As Double())
            Dim i As Integer, j As Integer
            Dim oldx As Double, oldy As Double, oldz As Double
            Dim outPoint(2) As Double
            Dim lintersected As Boolean
            Dim blnAgain As Boolean = True

            While (blnAgain)
                blnAgain = False
                For i = 0 To n - 1 - 1
                    ' j starts at i + 2, so edges that share a vertex are never compared.
                    For j = i + 2 To n - 1
                        ' Edge 0 and the closing edge n-1 share point 0, so that pair is skipped.
                        ' Example: n = 4 tests only edge 0-1 against 2-3 and edge 1-2 against 3-0.
                        If i <> 0 OrElse j <> n - 1 Then
                            ' When the helper reports edges i and j crossing, points i+1 and j
                            ' trade places. Example: (0,0), (1,1), (1,0), (0,1) has crossing
                            ' diagonals 0-1 and 2-3; swapping points 1 and 2 gives (0,0), (1,0),
                            ' (1,1), (0,1), a square.
                            If (LineLine3DIntersected(x(i), y(i), z(i), x(i + 1), y(i + 1), z(i + 1), x(j), y(j), z(j), x((j + 1) Mod n), y((j + 1) Mod n), z((j + 1) Mod n), outPoint(0), outPoint(1), outPoint(2), lintersected)) Then
                                oldx = x(i + 1)
                                oldy = y(i + 1)
                                oldz = z(i + 1)
                                x(i + 1) = x(j)
                                y(i + 1) = y(j)
                                z(i + 1) = z(j)
                                x(j) = oldx
                                y(j) = oldy
                                z(j) = oldz
                                ' After any swap the scan restarts from i = 0, since the swap
                                ' changes up to four edges. The While loop ends only when a full
                                ' scan finds no crossing.
                                blnAgain = True
                                Exit For
                            End If
                        End If
                    Next
                    If blnAgain Then
                        Exit For
                    End If
                Next
            End While
        End Sub

    End Class
End Namespace
