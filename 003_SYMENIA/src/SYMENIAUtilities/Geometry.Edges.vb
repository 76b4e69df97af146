' Builds and classifies the 2D edges of a model's region polygons, and adds helpers for well lines
' and coordinate extremes. FindAllTheEdges turns each polygon side into an Edge, merges sides
' shared by two polygons, and uses point-in-region probes to decide which edges are inner.
' Extract_Boundary_Edges takes the remaining outer edges by 1-based index, OrderGroundSurfaceEdges
' chains them end to end, and Determine_GroundSurfaceEdges_Position labels each one against the
' surface height from TopY_From_GroundSurfaceX_Original. Edge values are read out of their lists,
' changed, and stored back at the same index. AddWellSegments drapes a straight line over the top
' surface, GenerateLinesBasedOnLineSegments joins loose segments into one polyline, and the
' GetEdge overloads find the lowest or highest X or Y over regions, polygons and circles.
Imports System.Collections.Generic
Imports System.Windows.Forms
Imports SYMENIA.CalroTec.Geometry
Imports SYMENIA.SVSFEModels

Namespace SYMENIAUtilities
Partial Public Class Geometry

#Region "SYMENIA Geometry"

    ''' <summary>
    ''' Replaces segments with an 11-point polyline from line(0) to line(1): the two ends plus 9
    ''' evenly spaced points whose Z is taken from the composite top surface. Only the first two
    ''' points of line are read, so it must hold at least two.
    ''' </summary>
    Public Shared Sub AddWellSegments(ByRef segments As Polygon3d, line As Polygon3d, svdatasource As SVSFEModels.SYMENIAFrontEndModelSource)
        Dim num_segments As Integer = 10
        ' The XY midpoint of the line supplies mid.Z, the surface elevation there. That value is
        ' the lowest Z allowed for the end points and for interior points that were found on the
        ' composite surface.
        Dim mid As Vector3d = line(0) + 0.5 * (line(1) - line(0))
        mid.Z = svdatasource.CompositeTopSurface.GetInterpolatedElevation(mid.X, mid.Y, False)

        If line(0).Z < mid.Z Then line(0).Z = mid.Z 'This code dealt with the rare case where one of the vertical tube line end points was above the surface which can happen if the User adjusts the rp/lmp of
        If line(1).Z < mid.Z Then line(1).Z = mid.Z 'a well after defining it.

        Dim newSegments As New Polygon3d From {line(0)}
        ' For i = 1..9 the point lies i/10 of the way along, so i = 1 is 10% from line(0) and i =
        ' 9 is 90%. Only X and Y come from the interpolation; Z is replaced below.
        For i As Integer = 1 To num_segments - 1
            Dim v As Vector3d = line(0) + i / num_segments * (line(1) - line(0))
            v.Z = svdatasource.CompositeTopSurface.GetInterpolatedElevation(v.X, v.Y, False)
            ' NaN means the composite surface gave no value here, so the elevation is read from
            ' the last entry of SurfaceInfoList instead, which the inline comment calls the
            ' external ground surface.
            If Double.IsNaN(v.Z) Then
                v.Z = svdatasource.GetElevationForOnePointAtOneSurface(svdatasource.SurfaceInfoList.Count - 1, v.X, v.Y, 0, Nothing).Z 'use the external Ground surface elevation
                ' A zero from the fallback surface is treated as "no value", and the midpoint
                ' elevation is used instead.
                If v.Z = 0 Then v.Z = mid.Z
            ElseIf v.Z < mid.Z Then
                ' Interior points found on the composite surface are never left below the midpoint
                ' elevation, matching the clamp applied to the end points above.
                v.Z = mid.Z
            End If
            newSegments.Add(v)
        Next
        newSegments.Add(line(1))
        ' Coordinates are rounded to 3 decimals before the new polyline replaces the caller's one
        ' through the ByRef argument.
        newSegments.Round(3)
        segments = newSegments
    End Sub

    ''' <summary>
    ''' Joins 2D segments, stored flat as x1,y1,x2,y2 per segment, into one chain of X and Y values
    ''' returned in pxList and pyList. Both output lists are always new; they stay empty when
    ''' lineSegments is Nothing or holds 4 values or fewer.
    ''' </summary>
    Public Shared Sub GenerateLinesBasedOnLineSegments(ByVal lineSegments As ArrayList, ByRef pxList As ArrayList, ByRef pyList As ArrayList)
        Dim start_x, start_y, end_x, end_y As Single
        Dim xi, yi, xj, yj As Single
        Dim tmpIndexList As New List(Of Integer)
        Dim idxi, idxj As Integer
        Const delta_check As Double = 0.001

        pxList = New ArrayList
        pyList = New ArrayList

        If Not lineSegments Is Nothing Then
            If lineSegments.Count > 4 Then
                ' The first segment seeds the chain. start_x/start_y and end_x/end_y track the two
                ' open ends as segments are attached.
                start_x = CSng(lineSegments.Item(0))
                start_y = CSng(lineSegments.Item(1))
                end_x = CSng(lineSegments.Item(2))
                end_y = CSng(lineSegments.Item(3))

                pxList.Add(start_x)
                pyList.Add(start_y)
                pxList.Add(end_x)
                pyList.Add(end_y)

                ' Each outer pass attaches at most one segment, because of Exit For. Count/4
                ' passes allow all the other segments to join even if each one only touches a
                ' segment added in an earlier pass. Segments that never touch either end within
                ' 0.001 are left out of the output.
                For idxi = 1 To lineSegments.Count / 4
                    For idxj = 4 To lineSegments.Count - 1 Step 4
                        ' tmpIndexList holds the offsets of segments already attached, so none is
                        ' used twice. Scanning starts at offset 4 because the seed segment is
                        ' already in the chain.
                        If Not tmpIndexList.Contains(idxj) Then
                            xi = CSng(lineSegments.Item(idxj))
                            yi = CSng(lineSegments.Item(idxj + 1))
                            xj = CSng(lineSegments.Item(idxj + 2))
                            yj = CSng(lineSegments.Item(idxj + 3))

                            ' Four cases are checked in order: either endpoint of the candidate
                            ' touching the chain's start or its end. Its other endpoint is
                            ' prepended or appended and becomes the new open end. For example,
                            ' with chain (0,0)-(1,0) and candidate (2,0)-(1,0), only the fourth
                            ' case matches, and (2,0) is appended.
                            If System.Math.Abs(xi - start_x) <= delta_check AndAlso System.Math.Abs(yi - start_y) <= delta_check Then
                                pxList.Insert(0, xj)
                                pyList.Insert(0, yj)

                                start_x = xj
                                start_y = yj

                                tmpIndexList.Add(idxj)
                                Exit For
                            ElseIf System.Math.Abs(xi - end_x) <= delta_check AndAlso System.Math.Abs(yi - end_y) <= delta_check Then
                                pxList.Add(xj)
                                pyList.Add(yj)

                                end_x = xj
                                end_y = yj

                                tmpIndexList.Add(idxj)
                                Exit For
                            ElseIf System.Math.Abs(xj - start_x) <= delta_check AndAlso System.Math.Abs(yj - start_y) <= delta_check Then
                                pxList.Insert(0, xi)
                                pyList.Insert(0, yi)

                                start_x = xi
                                start_y = yi

                                tmpIndexList.Add(idxj)
                                Exit For
                            ElseIf System.Math.Abs(xj - end_x) <= delta_check AndAlso System.Math.Abs(yj - end_y) <= delta_check Then
                                pxList.Add(xi)
                                pyList.Add(yi)

                                end_x = xi
                                end_y = yi

                                tmpIndexList.Add(idxj)
                                Exit For
                            End If
                        End If
                    Next

                Next

                ' The final chain is flipped when needed so that its first point has the smaller
                ' X. Both lists are reversed together so the X/Y pairs stay aligned.
                If CSng(pxList.Item(0)) > CSng(pxList.Item(pxList.Count - 1)) Then
                    pxList.Reverse()
                    pyList.Reverse()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Returns one Edge per distinct, non-degenerate polygon side across all regions. A side shared
    ''' by two polygons is kept once, and blnInner is True only when probes on both sides of it land
    ''' inside some region. Each polygon's pointsDirection is set as a side effect. The returned
    ''' indices regionIndex, polygonIndex and pointIndex are 0-based.
    ''' </summary>
    Public Shared Function FindAllTheEdges(ByVal systemType As SVSFEModels.GeneralDEF.SYSTEM_TYPE, ByVal RegionInfoList As ArrayList) As List(Of SVSFEModels.GeneralDEF.Edge)
        Dim regionIdx, polyIdx, pointIdx, k, otherRegionIdx As Integer
        Dim pOneRegion As SVSFEModels.OneRegion
        Dim pOnePolygon As SVSFEModels.OneRegionPolygon
        Dim measured_edge As SVSFEModels.GeneralDEF.Edge
        Dim duplicate_edge As SVSFEModels.GeneralDEF.Edge
        Dim EdgeList As New List(Of SVSFEModels.GeneralDEF.Edge)
        Dim blnDuplicated, blnRightInner, blnLeftInner As Boolean
        Dim px1, py1, px2, py2, dx As Double
        Dim blnTmpRightInner, blnTmpLeftInner As Boolean
        Dim SelectedEdgeList As New List(Of SVSFEModels.GeneralDEF.Edge)
        Dim boxList As New List(Of BoundingBox2d)

        ' boxList gets exactly one box per region, in RegionInfoList order, so its index matches
        ' the region index expected by the point-in-region helpers. Only the first polygon, or
        ' else the first circle, of a region sizes its box.
        For Each region As SVSFEModels.OneRegion In RegionInfoList
            If region.PolygonList IsNot Nothing AndAlso region.PolygonList.Count > 0 Then
                Dim box As New BoundingBox2d
                For Each pt In CType(region.PolygonList(0), SVSFEModels.OneRegionPolygon).pVertex
                    box.Combine(pt)
                Next
                boxList.Add(box)
            ElseIf region.CircleList IsNot Nothing AndAlso region.CircleList.Count > 0 Then
                Dim box As New BoundingBox2d
                With CType(region.CircleList(0), SVSFEModels.OneRegionCircle)
                    box.Combine(.point0.X - .radius, .point0.Y - .radius)
                    box.Combine(.point0.X + .radius, .point0.Y + .radius)
                End With
                boxList.Add(box)
            Else
                boxList.Add(New BoundingBox2d)
            End If

            ' Each box is widened by a tenth of its size on every side. For example, X from 0 to
            ' 50 becomes -5 to 55, so points on or just outside a region boundary still pass the
            ' box test.
            With boxList(boxList.Count - 1)
                .Combine(.MinX - .DeltaX / 10, .MinY - .DeltaY / 10)
                .Combine(.MaxX + .DeltaX / 10, .MaxY + .DeltaY / 10)
            End With
        Next

        For regionIdx = 0 To RegionInfoList.Count - 1
            pOneRegion = CType(RegionInfoList(regionIdx), SVSFEModels.OneRegion)

            For polyIdx = 0 To pOneRegion.PolygonList.Count - 1
                pOnePolygon = CType(pOneRegion.PolygonList(polyIdx), SVSFEModels.OneRegionPolygon)
                ' The winding direction is stored on the polygon and copied into every edge it
                ' produces. OrderGroundSurfaceEdges later uses it to decide which endpoint an edge
                ' starts from.
                pOnePolygon.pointsDirection = TestPolygonCCWorCW(pOnePolygon.nVertex, pOnePolygon.pVertex)
                ' This polygon's new edges are held here and only join EdgeList after all of its
                ' sides are processed, so the duplicate search below compares only against edges
                ' from earlier polygons.
                SelectedEdgeList.Clear()

                For pointIdx = 0 To pOnePolygon.nVertex - 1

                    px1 = pOnePolygon.pVertex(pointIdx).X
                    py1 = pOnePolygon.pVertex(pointIdx).Y
                    ' The last vertex pairs with vertex 0, closing the polygon.
                    If pointIdx = pOnePolygon.nVertex - 1 Then
                        px2 = pOnePolygon.pVertex(0).X
                        py2 = pOnePolygon.pVertex(0).Y
                    Else
                        px2 = pOnePolygon.pVertex(pointIdx + 1).X
                        py2 = pOnePolygon.pVertex(pointIdx + 1).Y
                    End If

                    ' Sides shorter than 0.001 in both X and Y are skipped and produce no edge.
                    If System.Math.Abs(px2 - px1) < 0.001 AndAlso System.Math.Abs(py2 - py1) < 0.001 Then
                        Continue For
                    Else

                        measured_edge.Point1.X = px1
                        measured_edge.Point1.Y = py1
                        measured_edge.Point2.X = px2
                        measured_edge.Point2.Y = py2
                        measured_edge.regionIndex = regionIdx    'RegionID value 0 based region index
                        measured_edge.polygonIndex = polyIdx    'Polygon index in one region 0 based index
                        measured_edge.pointIndex = pointIdx    'Point index in one polygon 0 based index
                        measured_edge.blnInner = False   'Initial as outer/surface edge, no inner edges
                        measured_edge.PointsDirection = pOnePolygon.pointsDirection

                        blnDuplicated = False

                        ' A side matching an earlier edge, in either direction, is not added
                        ' again. Instead, the earlier edge's inner flag is decided here.
                        For k = 0 To EdgeList.Count - 1
                            duplicate_edge = EdgeList(k)

                            If (TheSameEdge(measured_edge, duplicate_edge, 0.001, 0.001)) Then
                                ' The edge is provisionally inner, and stays so only if all four
                                ' probe points around its midpoint fall inside some region.
                                duplicate_edge.blnInner = True 'Set the existing edge as inner edge

                                Dim y_min_dy As Double
                                ' The vertical probe offset is 1/1000 of the edge's Y extent, or
                                ' of its X extent when the edge is nearly horizontal, but never
                                ' below 0.07. For edge (0,0)-(10,5), 5/1000 = 0.005 is raised to
                                ' 0.07, giving probes at (5, 2.57) and (5, 2.43).
                                If System.Math.Abs(py2 - py1) > SVSFEModels.EvneRa.Common.Constant.calculate_error Then
                                    y_min_dy = Math.Abs(py2 - py1) / 1000
                                Else
                                    y_min_dy = Math.Abs(px2 - px1) / 1000
                                End If

                                y_min_dy = Math.Max(0.07F, y_min_dy)

                                blnTmpRightInner = PointInsideRegions(systemType, RegionInfoList, (px1 + px2) / 2, (py1 + py2) / 2 + y_min_dy, boxList, -1, -1)
                                blnTmpLeftInner = PointInsideRegions(systemType, RegionInfoList, (px1 + px2) / 2, (py1 + py2) / 2 - y_min_dy, boxList, -1, -1)

                                If blnTmpRightInner = False OrElse blnTmpLeftInner = False Then
                                    duplicate_edge.blnInner = False 'Set the judgement result

                                Else
                                    ' If both vertical probes are inside, the same sizing rule
                                    ' gives a horizontal offset. For the example edge this is
                                    ' again 0.07, giving probes at (5.07, 2.5) and (4.93, 2.5);
                                    ' either one falling outside makes the edge outer.
                                    If System.Math.Abs(px2 - px1) > SVSFEModels.EvneRa.Common.Constant.calculate_error Then
                                        dx = CSng(Math.Abs(px2 - px1) / 1000)
                                    Else
                                        dx = CSng(Math.Abs(py2 - py1) / 1000)
                                    End If

                                    dx = Math.Max(0.07F, dx)

                                    blnTmpRightInner = PointInsideRegions(systemType, RegionInfoList, (px1 + px2) / 2 + dx, (py1 + py2) / 2, boxList, -1, -1)
                                    blnTmpLeftInner = PointInsideRegions(systemType, RegionInfoList, (px1 + px2) / 2 - dx, (py1 + py2) / 2, boxList, -1, -1)

                                    If blnTmpLeftInner = False OrElse blnTmpRightInner = False Then
                                        duplicate_edge.blnInner = False

                                    End If

                                End If

                                ' duplicate_edge is a copy taken from the list, so the decided
                                ' flag only takes effect once it is stored back at index k.
                                EdgeList(k) = duplicate_edge
                                blnDuplicated = True
                                Exit For 'Find the duplicate edge and combine them into the new edge

                            End If

                        Next

                        If blnDuplicated = False Then 'New edge.
                            ' For a side seen for the first time, it is marked inner when the
                            ' midpoint test against the other polygons succeeds.
                            If PointInsideOtherPolygons(systemType, RegionInfoList, regionIdx, polyIdx, (px1 + px2) / 2, (py1 + py2) / 2, boxList, otherRegionIdx, blnLeftInner, blnRightInner) Then
                                measured_edge.blnInner = True

                                ' When the other region reported through otherRegionIdx has a
                                ' higher index, the side is dropped here, unless EdgeList is still
                                ' empty. Continue For moves on to the next vertex without adding
                                ' it.
                                If regionIdx < otherRegionIdx AndAlso EdgeList.Count > 0 Then
                                    Continue For
                                End If
                            End If

                            SelectedEdgeList.Add(measured_edge) 'New one edge

                        End If

                    End If

                Next

                ' Edges are appended polygon by polygon, so EdgeList order follows region, then
                ' polygon, then vertex order.
                EdgeList.AddRange(SelectedEdgeList)  'Output all the current polygon edges to the total EdgeList
                ' The polygon is stored back so that the list holds the version carrying the
                ' pointsDirection computed above.
                pOneRegion.PolygonList(polyIdx) = pOnePolygon   'RCW one polygon after completing all the edges in the output direction

            Next

        Next

        Return EdgeList

    End Function

    ''' <summary>
    ''' Appends the 1-based EdgeList index of every outer edge to GroundSurfaceEdgeList, without
    ''' clearing it first. It then replaces that list with an ordered chain and sets each listed
    ''' edge's Position. minX and maxX are the X values that count as the left and right model
    ''' boundaries.
    ''' </summary>
    Public Shared Sub Extract_Boundary_Edges(minX As Double, maxX As Double, EdgeList As List(Of SVSFEModels.GeneralDEF.Edge), ByRef GroundSurfaceEdgeList As List(Of Integer))
        Dim i As Integer

        For i = 0 To EdgeList.Count - 1
            If EdgeList(i).blnInner = False Then
                GroundSurfaceEdgeList.Add(i + 1)
            End If
        Next
        'Check (Revision 3269 for logic change)
        'Re-order function to take care of collinear unmerged edges where tie points may not be exactly equal for ostensibly the same point (due to a kink)
        Dim tmpcnt = GroundSurfaceEdgeList.Count
        ' From here on, the ordered list replaces the caller's list through ByRef. Edges that
        ' could not be chained are no longer in it.
        GroundSurfaceEdgeList = OrderGroundSurfaceEdges(EdgeList, GroundSurfaceEdgeList)

        ' Determine upper ground surface or lower ground surface for edges on left and right boundary  
        Determine_GroundSurfaceEdges_Position(minX, maxX, EdgeList, GroundSurfaceEdgeList)
    End Sub

    ''' <summary>
    ''' True when the two edges have the same endpoints in the same or reversed order. Each
    ''' coordinate must differ by strictly less than dx or dy.
    ''' </summary>
    Private Shared Function TheSameEdge(ByVal Edge0 As SVSFEModels.GeneralDEF.Edge, ByVal Edge1 As SVSFEModels.GeneralDEF.Edge, ByVal dx As Single, ByVal dy As Single) As Boolean
        Try
            If System.Math.Abs(Edge0.Point1.X - Edge1.Point1.X) < dx AndAlso
                System.Math.Abs(Edge0.Point1.Y - Edge1.Point1.Y) < dy AndAlso
                System.Math.Abs(Edge0.Point2.X - Edge1.Point2.X) < dx AndAlso
                System.Math.Abs(Edge0.Point2.Y - Edge1.Point2.Y) < dy Then

                Return True

            ElseIf System.Math.Abs(Edge0.Point1.X - Edge1.Point2.X) < dx AndAlso
                System.Math.Abs(Edge0.Point1.Y - Edge1.Point2.Y) < dy AndAlso
                System.Math.Abs(Edge0.Point2.X - Edge1.Point1.X) < dx AndAlso
                System.Math.Abs(Edge0.Point2.Y - Edge1.Point1.Y) < dy Then

                Return True

            Else
                Return False

            End If
        Catch ex As Exception
            ' After the message, the function ends without a Return, so it yields False.
            MessageBox.Show(ex.ToString, GlobalSettings.Language.Translate("TwoEdges_Are_Consistent", Nothing, Nothing, Nothing, Nothing, Nothing), MessageBoxButtons.OK, MessageBoxIcon.Error)

        End Try

    End Function

    ''' <summary>
    ''' Reorders 1-based ground-edge indices into a connected chain. The first listed edge is grown
    ''' forward from its end point and then backward from its start point, matching endpoints within
    ''' calculate_error. Lists of two edges or fewer are returned unchanged, and edges that never
    ''' connect are left out.
    ''' </summary>
    Private Shared Function OrderGroundSurfaceEdges(edgeList As List(Of SVSFEModels.GeneralDEF.Edge), groundSurfaceEdgeList As List(Of Integer)) As List(Of Integer)
        Dim i, j, edgeCount As Integer
        Dim pnt, lastPnt As SIMPLE_2D_POINT_D
        Dim orderedList As New List(Of Integer)

        If groundSurfaceEdgeList.Count > 2 Then
            edgeCount = groundSurfaceEdgeList.Count
            orderedList.Add(groundSurfaceEdgeList(0))

            Dim pEdge As SVSFEModels.GeneralDEF.Edge = edgeList(orderedList(0) - 1)
            ' An edge is walked from Point1 to Point2 when its direction is CW or 0, and from
            ' Point2 to Point1 otherwise. The same rule picks start and end points throughout this
            ' function.
            If pEdge.PointsDirection = POINTS_DIRECTION.CW OrElse pEdge.PointsDirection = 0 Then
                lastPnt = pEdge.Point2
            Else
                lastPnt = pEdge.Point1
            End If

            Dim curEdge As SVSFEModels.GeneralDEF.Edge

            'Follow the chain forward from the first edge
            For i = 1 To edgeCount - 1
                ' Each outer pass scans the unused edges for one whose start meets the current
                ' chain end, appends it, and moves the chain end to its far point.
                For j = 1 To edgeCount - 1
                    If Not orderedList.Contains(groundSurfaceEdgeList(j)) Then
                        curEdge = edgeList(groundSurfaceEdgeList(j) - 1)
                        If curEdge.PointsDirection = POINTS_DIRECTION.CW OrElse curEdge.PointsDirection = 0 Then
                            pnt = curEdge.Point1
                        Else
                            pnt = curEdge.Point2
                        End If

                        If System.Math.Abs(pnt.X - lastPnt.X) < SVSFEModels.EvneRa.Common.Constant.calculate_error AndAlso
                            System.Math.Abs(pnt.Y - lastPnt.Y) < SVSFEModels.EvneRa.Common.Constant.calculate_error Then

                            orderedList.Add(groundSurfaceEdgeList(j))
                            If curEdge.PointsDirection = POINTS_DIRECTION.CW OrElse curEdge.PointsDirection = 0 Then
                                lastPnt = curEdge.Point2
                            Else
                                lastPnt = curEdge.Point1
                            End If
                            Exit For
                        End If
                    End If
                Next
            Next

            'Follow the chain backward from the first edge
            If orderedList.Count <> groundSurfaceEdgeList.Count Then
                ' Only needed when the forward walk left edges over. Walking back from the first
                ' edge's start point, edges whose end meets it are put in front one at a time.
                pEdge = edgeList(orderedList(0) - 1)
                If pEdge.PointsDirection = POINTS_DIRECTION.CW OrElse pEdge.PointsDirection = 0 Then
                    lastPnt = pEdge.Point1
                Else
                    lastPnt = pEdge.Point2
                End If

                For i = 1 To edgeCount - 1
                    For j = 1 To edgeCount - 1
                        If Not orderedList.Contains(groundSurfaceEdgeList(j)) Then
                            curEdge = edgeList(groundSurfaceEdgeList(j) - 1)
                            If curEdge.PointsDirection = POINTS_DIRECTION.CW OrElse curEdge.PointsDirection = 0 Then
                                pnt = curEdge.Point2
                            Else
                                pnt = curEdge.Point1
                            End If

                            If System.Math.Abs(pnt.X - lastPnt.X) < SVSFEModels.EvneRa.Common.Constant.calculate_error AndAlso
                                System.Math.Abs(pnt.Y - lastPnt.Y) < SVSFEModels.EvneRa.Common.Constant.calculate_error Then

                                orderedList.Insert(0, groundSurfaceEdgeList(j))
                                If curEdge.PointsDirection = POINTS_DIRECTION.CW OrElse curEdge.PointsDirection = 0 Then
                                    lastPnt = curEdge.Point1
                                Else
                                    lastPnt = curEdge.Point2
                                End If
                                Exit For
                            End If
                        End If
                    Next
                Next
            End If

            'Close the gap between the two ends with an outer edge if one exists
            pEdge = edgeList(orderedList(0) - 1)
            If pEdge.PointsDirection = POINTS_DIRECTION.CW OrElse pEdge.PointsDirection = 0 Then
                lastPnt = pEdge.Point1
            Else
                lastPnt = pEdge.Point2
            End If

            ' pnt is the end of the chain's last edge, and lastPnt is the start of its first edge.
            ' If they differ, the chain is open.
            curEdge = edgeList(orderedList(orderedList.Count - 1) - 1)
            If curEdge.PointsDirection = POINTS_DIRECTION.CW OrElse curEdge.PointsDirection = 0 Then
                pnt = curEdge.Point2
            Else
                pnt = curEdge.Point1
            End If

            ' For an open chain, every outer edge in the full EdgeList is searched for one joining
            ' those two points, in either order. The first match has its 1-based index put at the
            ' front of the chain.
            If Not (System.Math.Abs(pnt.X - lastPnt.X) < SVSFEModels.EvneRa.Common.Constant.calculate_error AndAlso
                System.Math.Abs(pnt.Y - lastPnt.Y) < SVSFEModels.EvneRa.Common.Constant.calculate_error) Then

                For j = 0 To edgeList.Count - 1
                    pEdge = edgeList(j)
                    If Not pEdge.blnInner Then
                        If (System.Math.Abs(pnt.X - pEdge.Point1.X) < SVSFEModels.EvneRa.Common.Constant.calculate_error AndAlso
                            System.Math.Abs(pnt.Y - pEdge.Point1.Y) < SVSFEModels.EvneRa.Common.Constant.calculate_error AndAlso
                            System.Math.Abs(lastPnt.X - pEdge.Point2.X) < SVSFEModels.EvneRa.Common.Constant.calculate_error AndAlso
                            System.Math.Abs(lastPnt.Y - pEdge.Point2.Y) < SVSFEModels.EvneRa.Common.Constant.calculate_error) OrElse
                            (System.Math.Abs(lastPnt.X - pEdge.Point1.X) < SVSFEModels.EvneRa.Common.Constant.calculate_error AndAlso
                            System.Math.Abs(lastPnt.Y - pEdge.Point1.Y) < SVSFEModels.EvneRa.Common.Constant.calculate_error AndAlso
                            System.Math.Abs(pnt.X - pEdge.Point2.X) < SVSFEModels.EvneRa.Common.Constant.calculate_error AndAlso
                            System.Math.Abs(pnt.Y - pEdge.Point2.Y) < SVSFEModels.EvneRa.Common.Constant.calculate_error) Then

                            pEdge.blnInner = False
                            edgeList(j) = pEdge
                            orderedList.Insert(0, j + 1)
                            Exit For
                        End If
                    End If
                Next
            End If

            Return orderedList
        Else
            Return groundSurfaceEdgeList
        End If

    End Function

    ''' <summary>
    ''' Sets Position on every listed ground edge and writes the changed copy back into EdgeList.
    ''' The list holds 1-based indices, hence the -1 when indexing.
    ''' </summary>
    Private Shared Sub Determine_GroundSurfaceEdges_Position(minX As Double, maxX As Double, EdgeList As List(Of SVSFEModels.GeneralDEF.Edge), GroundSurfaceEdgeList As List(Of Integer))
        If GroundSurfaceEdgeList Is Nothing OrElse GroundSurfaceEdgeList.Count = 0 Then Exit Sub

        Dim idx, edge_idx As Integer
        Dim pEdge As SVSFEModels.GeneralDEF.Edge
        Dim cur_x, tmp_y_surface As Double

        For idx = 0 To GroundSurfaceEdgeList.Count - 1 Step 1
            edge_idx = GroundSurfaceEdgeList(idx)
            pEdge = EdgeList(edge_idx - 1)

            'Special case: vertical line
            If System.Math.Abs(pEdge.Point1.X - pEdge.Point2.X) < SVSFEModels.EvneRa.Common.Constant.calculate_error Then
                ' A vertical edge lying on minX or maxX is a LeftSide or RightSide boundary. The
                ' check against minX comes first.
                If System.Math.Abs(pEdge.Point1.X - minX) < SVSFEModels.EvneRa.Common.Constant.calculate_error OrElse
                    System.Math.Abs(pEdge.Point2.X - minX) < SVSFEModels.EvneRa.Common.Constant.calculate_error Then

                    pEdge.Position = SVSFEModels.GeneralDEF.EDGE_POSITION.LeftSide

                ElseIf System.Math.Abs(pEdge.Point1.X - maxX) < SVSFEModels.EvneRa.Common.Constant.calculate_error OrElse
                    System.Math.Abs(pEdge.Point2.X - maxX) < SVSFEModels.EvneRa.Common.Constant.calculate_error Then

                    pEdge.Position = SVSFEModels.GeneralDEF.EDGE_POSITION.RightSide

                Else
                    ' An interior vertical edge is Upper when its higher end lies within
                    ' ValidSlideElevation of the top ground-surface height at its X, and Lower
                    ' otherwise.
                    tmp_y_surface = TopY_From_GroundSurfaceX_Original(pEdge.Point1.X, GroundSurfaceEdgeList, EdgeList)

                    If System.Math.Abs(System.Math.Max(pEdge.Point1.Y, pEdge.Point2.Y) - tmp_y_surface) < SVSFEModels.EvneRa.Common.Constant.ValidSlideElevation Then
                        pEdge.Position = SVSFEModels.GeneralDEF.EDGE_POSITION.Upper
                    Else
                        pEdge.Position = SVSFEModels.GeneralDEF.EDGE_POSITION.Lower
                    End If

                End If

            Else
                ' Other edges compare their midpoint with the top ground-surface height at the
                ' midpoint's X, using the same ValidSlideElevation tolerance.
                cur_x = (pEdge.Point1.X + pEdge.Point2.X) * 0.5
                Dim cur_y As Double = (pEdge.Point1.Y + pEdge.Point2.Y) * 0.5

                tmp_y_surface = TopY_From_GroundSurfaceX_Original(cur_x, GroundSurfaceEdgeList, EdgeList)

                If System.Math.Abs(cur_y - tmp_y_surface) < SVSFEModels.EvneRa.Common.Constant.ValidSlideElevation Then
                    pEdge.Position = SVSFEModels.GeneralDEF.EDGE_POSITION.Upper
                Else
                    pEdge.Position = SVSFEModels.GeneralDEF.EDGE_POSITION.Lower
                End If

            End If

            EdgeList(edge_idx - 1) = pEdge

        Next idx

    End Sub

    ''' <summary>
    ''' Returns the highest Y among the ground edges whose X range contains x. Every edge is
    ''' checked, so overlapping edges yield the topmost one.
    ''' </summary>
    Private Shared Function TopY_From_GroundSurfaceX_Original(x As Double, GroundSurfaceEdgeList As List(Of Integer), EdgeList As List(Of SVSFEModels.GeneralDEF.Edge)) As Double
        Dim edgeListCount As Integer = GroundSurfaceEdgeList.Count
        Dim pEdge As SVSFEModels.GeneralDEF.Edge
        Dim i As Integer
        Dim pnt0, pnt1 As SIMPLE_2D_POINT_D
        Dim haveOutput As Boolean = False
        Dim maxY As Double = Double.MinValue
        Dim y As Double = Double.MinValue

        For i = 0 To edgeListCount - 1 Step 1
            pEdge = EdgeList(GroundSurfaceEdgeList(i) - 1)
            pnt0 = pEdge.Point1
            pnt1 = pEdge.Point2

            'Make sure that p0 is before p1
            If pnt0.X > pnt1.X Then
                Dim tmpP As SIMPLE_2D_POINT_D
                tmpP = pnt0
                pnt0 = pnt1
                pnt1 = tmpP
            End If

            ' The range test includes both endpoints, so an x shared by two adjoining edges is
            ' evaluated on both.
            If x >= pnt0.X AndAlso x <= pnt1.X Then

                ' Edges narrower than EqualLimit would make the slope division unstable, so their
                ' higher endpoint is used.
                If System.Math.Abs(pnt1.X - pnt0.X) < SVSFEModels.EvneRa.Common.Constant.EqualLimit Then
                    y = Math.Max(pnt0.Y, pnt1.Y)   'Assuming near vertical edge on the ground surface, get the maximum Z
                Else
                    ' Linear interpolation along the edge. For example, edge (0,10)-(20,0) at x =
                    ' 5 gives 10 + 5 × (-10)/20 = 7.5.
                    y = pnt0.Y + (x - pnt0.X) * (pnt1.Y - pnt0.Y) / (pnt1.X - pnt0.X)
                End If

                If y > maxY Then
                    maxY = y
                    haveOutput = True
                End If

            End If

        Next

        ' When no edge spans x, a warning is shown and Exit Function returns 0, the default for
        ' Double.
        If haveOutput = False Then
            MessageBox.Show(GlobalSettings.Language.Translate("TR_XCoordinateOutsideGroundSurfaceEdges", Nothing, Nothing, Nothing, Nothing, Nothing), GlobalSettings.Language.Translate("TR_GroundSurfaceEdges", Nothing, Nothing, Nothing, Nothing, Nothing), MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Function
        End If

        Return maxY

    End Function


#End Region

#Region "GetEdge"
    ''' <summary>
    ''' Returns extreme X or Y coordinate value of a region
    ''' </summary>
    ''' <param name="edge">X or Y coordinate value</param>
    Public Shared Function GetEdge(svDataSource As SVSFEModels.SYMENIAFrontEndModelSource, circle_flag As Boolean, max_flag As Boolean, y_flag As Boolean, ByRef edge As Double) As Boolean

        ' Combines the per-region results for the model's region list. It returns False with edge
        ' = 0 when the source or its region list is missing or empty, or when no region yields a
        ' value.
        Dim regionList As ArrayList
        Dim edge_temp As Double
        Dim regionIndex As Integer
        Dim first_flag As Boolean = False
        edge = 0

        If svDataSource Is Nothing OrElse svDataSource.RegionInfoList Is Nothing OrElse svDataSource.RegionInfoList.Count <= 0 Then
            Return first_flag

        Else
            regionList = svDataSource.RegionInfoList

        End If

        ' The first region that yields a value seeds edge. Later ones replace it only if they are
        ' larger when max_flag is set, or smaller otherwise. For example, regions whose maximum X
        ' is 12 and 30 give 30.
        For regionIndex = 0 To regionList.Count - 1
            If GetEdge(CType(regionList(regionIndex), SVSFEModels.OneRegion), circle_flag, max_flag, y_flag, edge_temp) Then

                If Not first_flag Then    'First time only
                    edge = edge_temp
                    first_flag = True

                Else

                    If max_flag Then  'Normal the same with Right Boundary
                        If edge_temp > edge Then  'Revision # 711 & # 712 & # 713 
                            edge = edge_temp

                        End If

                    Else
                        If edge_temp < edge Then
                            edge = edge_temp

                        End If

                    End If

                End If

            End If

        Next regionIndex

        Return first_flag

    End Function
    ''' <summary>
    ''' Returns extreme X or Y coordinate value of a region object
    ''' </summary>
    ''' <param name="edge">X or Y coordinate value</param>
    Public Shared Function GetEdge(aRegion As SVSFEModels.OneRegion, circle_flag As Boolean, max_flag As Boolean, y_flag As Boolean, ByRef edge As Double) As Boolean
        ' Combines every polygon's extreme with, when circle_flag is set, every circle's extreme
        ' on the chosen axis. It returns False with edge = 0 when aRegion is Nothing or when
        ' nothing contributes a value.
        Dim edge_temp As Double
        Dim idx As Integer
        Dim first_flag As Boolean = False
        edge = 0

        If aRegion Is Nothing Then Return first_flag

        For idx = 0 To aRegion.PolygonList.Count - 1
            ' The polygon overload returns Single, so polygon extremes reach this Double result
            ' with only Single precision.
            If GetEdge(CType(aRegion.PolygonList(idx), SVSFEModels.OneRegionPolygon), max_flag, y_flag, edge_temp) Then
                If Not first_flag Then    'First time only
                    edge = edge_temp
                    first_flag = True

                ElseIf max_flag Then  'Normal the same with Right Boundary
                    If edge_temp > edge Then  'Revision # 711 & # 712 & # 713 
                        edge = edge_temp

                    End If

                ElseIf edge_temp < edge Then
                    edge = edge_temp

                End If
            End If
        Next

        ' CircleList is read only when circle_flag is True.
        If circle_flag Then
            Dim cir As SVSFEModels.OneRegionCircle
            For idx = 0 To aRegion.CircleList.Count - 1
                cir = CType(aRegion.CircleList(idx), SVSFEModels.OneRegionCircle)
                Dim x As Double = cir.point0.X
                Dim y As Double = cir.point0.Y
                Dim r As Double = cir.radius
                ' A circle's extreme is its centre plus or minus its radius on the chosen axis.
                ' For example, centre (4, 9) with radius 2 gives 11 for max Y and 2 for min X.
                If y_flag Then
                    If max_flag Then
                        edge_temp = y + r
                    Else
                        edge_temp = y - r
                    End If
                Else
                    If max_flag Then
                        edge_temp = x + r
                    Else
                        edge_temp = x - r
                    End If
                End If
                If Not first_flag Then    'First time only
                    edge = edge_temp
                    first_flag = True
                ElseIf max_flag Then  'Normal the same with Right Boundary
                    If edge_temp > edge Then  'Revision # 711 & # 712 & # 713 
                        edge = edge_temp
                    End If
                Else
                    If edge_temp < edge Then
                        edge = edge_temp
                    End If
                End If
            Next
        End If

        Return first_flag
    End Function


    ''' <summary>
    ''' Scans the polygon's first nVertex vertices for the largest (max_flag) or smallest X, or Y
    ''' when y_flag is set. It returns False with edge = 0 when the polygon is Nothing or has no
    ''' vertices.
    ''' </summary>
    <Obsolete()>
    Public Shared Function GetEdge(ByVal aPolygon As SVSFEModels.OneRegionPolygon, ByVal max_flag As Boolean, ByVal y_flag As Boolean, ByRef edge As Single) As Boolean
        Dim edge_temp, px, py As Single
        Dim i As Integer
        Dim first_flag As Boolean = False
        edge = 0

        If aPolygon Is Nothing OrElse aPolygon.nVertex <= 0 Then Return first_flag

        For i = 0 To aPolygon.nVertex - 1
            px = aPolygon.pVertex(i).X
            py = aPolygon.pVertex(i).Y
            If y_flag Then
                edge_temp = py
            Else
                edge_temp = px
            End If
            ' The first vertex seeds the result, so negative coordinates are handled without a
            ' sentinel value.
            If Not first_flag Then    'First time only
                edge = edge_temp
                first_flag = True
            ElseIf max_flag Then  'Normal the same with Right Boundary
                If edge_temp > edge Then  'Revision # 711 & # 712 & # 713 
                    edge = edge_temp
                End If
            ElseIf edge_temp < edge Then
                edge = edge_temp
            End If
        Next

        Return first_flag
    End Function
#End Region

End Class

End Namespace
