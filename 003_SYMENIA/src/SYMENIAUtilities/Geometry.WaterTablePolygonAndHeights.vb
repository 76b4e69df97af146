' Geometry helpers for 2D slope analysis and 3D feature display.
' GetOnePolygonAboveGroundSurfaceAndBelowWaterTable lowers a water-table polyline by a drawdown
' distance and intersects it with the ground-surface edges. It then appends to the caller's
' ArrayList a point ring: the lowered water-table points, followed by the ground points beneath
' them. GetHighAt scans every region polygon edge and circle for the highest Y at an X, and
' IsPointAt2DTop compares a point against that height. CalculateCircleBasedOnThreePoints uses
' IsPerpendicular to pick a point order that CalcCircle can solve without a zero or infinite
' slope. Set_River_High and Set_Well_High rebuild the 3D position lists of rivers and wells from
' top-surface elevations.
Option Strict Off
Option Explicit On

Imports SYMENIA.SVSFEModels.EvneRa.Common
Imports SYMENIA.SVSFEModels
Imports SYMENIA.SVSFEModels.GeneralDEF
Imports SYMENIA.CalroTec.Geometry
Imports SYMENIA.CalroTec.Algebra
Imports System.Math
Imports System.Runtime.InteropServices
Imports SYMENIA.CalroTec
Imports SYMENIA.CytaDexRedux

Namespace SYMENIAUtilities
Partial Public Class Geometry

#Region "Slope - 2D"

    ''' <summary>
    ''' Results are only appended to pList; nothing in it is cleared, so resetting it is up to the
    ''' caller. The intersection tests read water-table vertex I1 - 1 or I0 + 1, so I1 must be at
    ''' least 1 and I0 + 1 must be a valid vertex for the below-then-above case. When both blnAbove0
    ''' and blnAbove1 are False, no branch runs and pList is left unchanged.
    ''' </summary>
    Public Shared Sub GetOnePolygonAboveGroundSurfaceAndBelowWaterTable(SlopeLimit As SVSFEModels.EvneRa.Common.Slope_DEF.SlopeLimit, EdgeList As List(Of Edge), GroundSurfaceEdgeList As List(Of Integer), aWaterTable As OneFeature, pList As ArrayList, blnAbove0 As Boolean, blnAbove1 As Boolean, I0 As Integer, I1 As Integer, sngRapidDrawDownDistance As Single)
        'VB6
        'also apply to RDD case
        'Purpose
        'This subroutine generate a polygon feature representing the Rapid draw down condition
        'Input:
        'EdgeList ---slope distretized edges
        'GroundSurfaceEdgeList ----List of edges that represent gound surface
        'pList as ArrayList---Points in a collected polygon in order that includes:
        '(1) Water table points that are above the to-be-returned feature  and below ground Surface
        '(2) Intersected points with selected edges
        '(3) If current sample point is above the to-be-returned feature at theintersected point , then
        'additional points that are ground or failure surface points that are above the to-be-returned feature
        'and below feasible slip region
        'blnAbove0 as Boolean---True if First of segment is above polylines, false if it below
        'blnAbove1 as Boolean---True if second end of segment is above polylines, false if it below
        'I0 as Integer---   First point on current segment
        'I1 as Integer---   Last point on current segment
        'Output: pList in order from the origin of the line (I0) to the far point
        'VB6 name was GetaPolyAboveGndsAndBlwWaterTable
        Dim XSeg As SIMPLE_2D_POINT_D
        Dim XTop As SIMPLE_2D_POINT_D
        Dim XIntersect As SIMPLE_2D_POINT_D
        Dim theGSEdge As Edge
        Dim k As Integer
        Dim sngCurElev As Double
        Dim intersectX, intersectY As Double
        Dim Imin As Integer
        Dim J, gsSurfaceEdge As Integer
        ' theList1 collects the lowered water-table side of the polygon and is sorted increasing
        ' at the end. theList2 collects the ground side and is sorted decreasing, so appending
        ' theList1 then theList2 runs out along the water table and back along the ground.
        Dim theList1 As List(Of SIMPLE_2D_POINT_D)
        Dim theList2 As List(Of SIMPLE_2D_POINT_D)
        theList1 = New List(Of SIMPLE_2D_POINT_D)
        theList2 = New List(Of SIMPLE_2D_POINT_D)
        Dim blnIntersectInside As Boolean

        If blnAbove0 Then
            ' Start above, end below: the ring starts at the segment's first vertex and ends where
            ' the last water-table segment crosses the ground.
            If blnAbove1 = False Then
                'All above first and second are not above
                For k = I0 To I1 - 1
                    ' Every vertex from I0 up to, but not including, I1 is shifted down by
                    ' sngRapidDrawDownDistance. The value left in XSeg afterwards (vertex I1 - 1)
                    ' is compared against the ground elevation further down.
                    XSeg.X = aWaterTable.Polyline.pVertex(k).X
                    XSeg.Y = aWaterTable.Polyline.pVertex(k).Y - sngRapidDrawDownDistance
                    theList1.Add(XSeg)
                Next

                ' Reset so that only a crossing found in this scan adds the closing point to
                ' theList1.
                blnIntersectInside = False
                'intersection with other lower polyline.
                For J = 0 To GroundSurfaceEdgeList.Count - 1
                    ' GroundSurfaceEdgeList holds 1-based positions into EdgeList, hence the '- 1'
                    ' on every lookup.
                    theGSEdge = EdgeList.Item(GroundSurfaceEdgeList(J) - 1)
                    ' Edges marked Lower are never candidates for the water-table crossing.
                    If theGSEdge.Position <> EDGE_POSITION.Lower Then
                        Dim segPoint1 = theGSEdge.Point1
                        Dim segPoint2 = theGSEdge.Point2
                        Dim pmt_x = segPoint1.X
                        Dim pmt_y = segPoint1.Y
                        Dim pmt_xx = segPoint2.X
                        Dim pmt_yy = segPoint2.Y

                        ' Only the final water-table segment, from vertex I1 - 1 to I1, is tested,
                        ' lowered by the same drawdown distance as the collected points.
                        Dim seg_x0 As Double = aWaterTable.Polyline.pVertex(I1 - 1).X
                        Dim seg_y0 As Double = aWaterTable.Polyline.pVertex(I1 - 1).Y - sngRapidDrawDownDistance
                        Dim seg_x1 As Double = aWaterTable.Polyline.pVertex(I1).X
                        Dim seg_y1 As Double = aWaterTable.Polyline.pVertex(I1).Y - sngRapidDrawDownDistance

                        'If intersection exists
                        If LineLine2DIntersected(pmt_x, pmt_y, pmt_xx, pmt_yy, seg_x0, seg_y0, seg_x1, seg_y1, intersectX, intersectY, False, 0.0044) = True Then
                            ' Later hits overwrite earlier ones, so without an Upper edge the last
                            ' crossing edge in list order wins. The first Upper edge that crosses
                            ' stops the scan. gsSurfaceEdge keeps the list position J, not the
                            ' EdgeList index.
                            XIntersect.X = intersectX
                            XIntersect.Y = intersectY
                            gsSurfaceEdge = J
                            blnIntersectInside = True
                            If theGSEdge.Position = EDGE_POSITION.Upper Then Exit For
                        End If
                    End If
                Next J

                ' If nothing crossed, XIntersect and gsSurfaceEdge keep their zero defaults, and
                ' the ground walk below still reads them.
                If blnIntersectInside = True Then
                    theList1.Add(XIntersect)
                End If
                'Add original for the top
                If theList1.Count > 0 Then
                    ' XTop is the first vertex lowered by the drawdown. Only its X is clamped into
                    ' the slope limits; its Y stays the lowered water-table value.
                    XTop.X = aWaterTable.Polyline.pVertex(I0).X
                    XTop.Y = aWaterTable.Polyline.pVertex(I0).Y - sngRapidDrawDownDistance
                    ' The left limit is firstPtL. The right limit is SecondPtR when
                    ' blnUseSecondLimit is set, otherwise firstPtR. Example: with firstPtL.X = 5
                    ' and a start vertex at X = 2, XTop.X becomes 5.
                    If SlopeLimit.firstPtL.X > XTop.X Then
                        XTop.X = SlopeLimit.firstPtL.X
                    ElseIf (SlopeLimit.blnUseSecondLimit = False AndAlso SlopeLimit.firstPtR.X < XTop.X) OrElse
                                (SlopeLimit.blnUseSecondLimit AndAlso SlopeLimit.SecondPtR.X < XTop.X) Then
                        XTop.X = If(SlopeLimit.blnUseSecondLimit, SlopeLimit.SecondPtR.X, SlopeLimit.firstPtR.X)
                    End If
                    ' Find the ground elevation straight below XTop by scanning for an edge whose
                    ' X span contains XTop.X, inclusive at both ends.
                    For J = 0 To GroundSurfaceEdgeList.Count - 1
                        theGSEdge = EdgeList.Item(GroundSurfaceEdgeList(J) - 1)
                        Dim tmp1 = theGSEdge.Point1
                        Dim tmp2 = theGSEdge.Point2

                        If (tmp1.X <= XTop.X AndAlso tmp2.X >= XTop.X) OrElse (tmp1.X >= XTop.X AndAlso tmp2.X <= XTop.X) Then
                            ' A near-vertical edge (X span under Constant.EqualLimit) has no
                            ' single height, so its higher end is taken, rounded through Single.
                            If Abs(tmp2.X - tmp1.X) < Constant.EqualLimit Then
                                sngCurElev = CSng(Max(tmp1.Y, tmp2.Y))
                            Else
                                ' Linear interpolation along the edge. For example, edge
                                ' (0,10)-(10,20) at X = 4 gives 10 + 4 * 10 / 10 = 14.
                                sngCurElev = tmp1.Y + (XTop.X - tmp1.X) * (tmp2.Y - tmp1.Y) / (tmp2.X - tmp1.X)
                            End If
                            ' A matching Lower edge still sets sngCurElev and Imin, but the scan
                            ' continues, so a later matching non-Lower edge overrides it. The
                            ' first matching non-Lower edge ends the scan.
                            Imin = J
                            If theGSEdge.Position <> EDGE_POSITION.Lower Then
                                Exit For
                            End If
                        End If
                    Next J

                    ' Collect ground vertices along the edge list from Imin (the edge under XTop)
                    ' to gsSurfaceEdge (the edge crossing the water table). When the two are
                    ' equal, no edges are walked.
                    If gsSurfaceEdge < Imin Then
                        ' The crossing edge comes before Imin in list order, so the walk wraps
                        ' past the end. With 8 edges, Imin = 6 and gsSurfaceEdge = 2, J runs from
                        ' 6 to 10 and J Mod 8 visits edges 6, 7, 0, 1, 2.
                        For J = Imin To gsSurfaceEdge + GroundSurfaceEdgeList.Count
                            theGSEdge = EdgeList(GroundSurfaceEdgeList(J Mod GroundSurfaceEdgeList.Count) - 1)
                            If theGSEdge.Position <> EDGE_POSITION.Lower Then
                                Dim tmp1 = theGSEdge.Point1
                                Dim tmp2 = theGSEdge.Point2
                                ' An edge lying strictly between XTop.X and XIntersect.X
                                ' contributes both ends, larger X first, with no elevation check.
                                If tmp1.X < XIntersect.X AndAlso tmp1.X > XTop.X AndAlso tmp2.X < XIntersect.X AndAlso tmp2.X > XTop.X Then
                                    If tmp1.X > tmp2.X Then
                                        theList2.Add(tmp1)
                                        theList2.Add(tmp2)
                                    Else
                                        theList2.Add(tmp2)
                                        theList2.Add(tmp1)
                                    End If
                                Else
                                    ' Otherwise, an end within the closed X range is kept only if
                                    ' it is no higher than the crossing point or the lowered start
                                    ' point. Once Point2 is kept, Point1 of the same edge is
                                    ' skipped.
                                    If tmp2.X <= XIntersect.X AndAlso tmp2.X >= XTop.X Then
                                        If tmp2.Y <= XIntersect.Y OrElse tmp2.Y <= XTop.Y Then
                                            theList2.Add(tmp2)
                                            Continue For
                                        End If
                                    End If
                                    If tmp1.X <= XIntersect.X AndAlso tmp1.X >= XTop.X Then
                                        If tmp1.Y <= XIntersect.Y OrElse tmp1.Y <= XTop.Y Then
                                            theList2.Add(tmp1)
                                        End If
                                    End If
                                End If
                            End If
                        Next J
                    ElseIf gsSurfaceEdge > Imin Then
                        ' Forward walk without wrapping, from Imin up to and including
                        ' gsSurfaceEdge; the per-edge rules match the wrapping walk above.
                        For J = Imin To gsSurfaceEdge
                            theGSEdge = EdgeList.Item(GroundSurfaceEdgeList(J) - 1)
                            If theGSEdge.Position <> EDGE_POSITION.Lower Then
                                Dim tmp1 = theGSEdge.Point1
                                Dim tmp2 = theGSEdge.Point2
                                If tmp1.X < XIntersect.X AndAlso tmp1.X > XTop.X AndAlso tmp2.X < XIntersect.X AndAlso tmp2.X > XTop.X Then
                                    If tmp1.X > tmp2.X Then
                                        theList2.Add(tmp1)
                                        theList2.Add(tmp2)
                                    Else
                                        theList2.Add(tmp2)
                                        theList2.Add(tmp1)
                                    End If
                                Else
                                    If tmp2.X <= XIntersect.X AndAlso tmp2.X >= XTop.X Then
                                        If tmp2.Y <= XIntersect.Y OrElse tmp2.Y <= XTop.Y Then
                                            theList2.Add(tmp2)
                                            Continue For
                                        End If
                                    End If
                                    If tmp1.X <= XIntersect.X AndAlso tmp1.X >= XTop.X Then
                                        If tmp1.Y <= XIntersect.Y OrElse tmp1.Y <= XTop.Y Then
                                            theList2.Add(tmp1)
                                        End If
                                    End If
                                End If
                            End If
                        Next J
                    End If

                    'Add original for the point
                    If sngCurElev <= XSeg.Y Then
                        ' The ground point at XTop.X is added only when the ground there is no
                        ' higher than XSeg, which still holds the last lowered water-table vertex
                        ' from the first loop.
                        XSeg.X = XTop.X
                        XSeg.Y = sngCurElev
                        theList2.Add(XSeg)
                    End If
                End If
            Else
                'Both first and second are above
                For k = I0 To I1 - 1
                    ' Both ends above: this branch builds the ring step for step as the
                    ' start-above, end-below case does.
                    XSeg.X = aWaterTable.Polyline.pVertex(k).X
                    XSeg.Y = aWaterTable.Polyline.pVertex(k).Y - sngRapidDrawDownDistance
                    theList1.Add(XSeg)
                Next

                ' Same last-segment crossing scan as in the branch above, with the same last-wins
                ' and Upper-stops rules.
                blnIntersectInside = False
                'intersection with other lower polyline.
                For J = 0 To GroundSurfaceEdgeList.Count - 1
                    theGSEdge = EdgeList.Item(GroundSurfaceEdgeList(J) - 1)
                    If theGSEdge.Position <> EDGE_POSITION.Lower Then
                        Dim segPoint1 = theGSEdge.Point1
                        Dim segPoint2 = theGSEdge.Point2
                        Dim pmt_x = segPoint1.X
                        Dim pmt_y = segPoint1.Y
                        Dim pmt_xx = segPoint2.X
                        Dim pmt_yy = segPoint2.Y

                        Dim seg_x0 As Double = aWaterTable.Polyline.pVertex(I1 - 1).X
                        Dim seg_y0 As Double = aWaterTable.Polyline.pVertex(I1 - 1).Y - sngRapidDrawDownDistance
                        Dim seg_x1 As Double = aWaterTable.Polyline.pVertex(I1).X
                        Dim seg_y1 As Double = aWaterTable.Polyline.pVertex(I1).Y - sngRapidDrawDownDistance

                        'If intersection exists
                        If LineLine2DIntersected(pmt_x, pmt_y, pmt_xx, pmt_yy, seg_x0, seg_y0, seg_x1, seg_y1, intersectX, intersectY, False, 0.0044) = True Then
                            XIntersect.X = intersectX
                            XIntersect.Y = intersectY
                            gsSurfaceEdge = J
                            blnIntersectInside = True
                            If theGSEdge.Position = EDGE_POSITION.Upper Then Exit For
                        End If
                    End If
                Next J

                If blnIntersectInside = True Then
                    theList1.Add(XIntersect)
                End If
                'Add original for the top
                If theList1.Count > 0 Then
                    XTop.X = aWaterTable.Polyline.pVertex(I0).X
                    XTop.Y = aWaterTable.Polyline.pVertex(I0).Y - sngRapidDrawDownDistance
                    If SlopeLimit.firstPtL.X > XTop.X Then
                        XTop.X = SlopeLimit.firstPtL.X
                    ElseIf (SlopeLimit.blnUseSecondLimit = False AndAlso SlopeLimit.firstPtR.X < XTop.X) OrElse
                                (SlopeLimit.blnUseSecondLimit AndAlso SlopeLimit.SecondPtR.X < XTop.X) Then
                        XTop.X = If(SlopeLimit.blnUseSecondLimit, SlopeLimit.SecondPtR.X, SlopeLimit.firstPtR.X)
                    End If
                    For J = 0 To GroundSurfaceEdgeList.Count - 1
                        theGSEdge = EdgeList.Item(GroundSurfaceEdgeList(J) - 1)
                        Dim tmp1 = theGSEdge.Point1
                        Dim tmp2 = theGSEdge.Point2

                        If (tmp1.X <= XTop.X AndAlso tmp2.X >= XTop.X) OrElse (tmp1.X >= XTop.X AndAlso tmp2.X <= XTop.X) Then
                            If Abs(tmp2.X - tmp1.X) < Constant.EqualLimit Then
                                sngCurElev = CSng(Max(tmp1.Y, tmp2.Y))
                            Else
                                sngCurElev = tmp1.Y + (XTop.X - tmp1.X) * (tmp2.Y - tmp1.Y) / (tmp2.X - tmp1.X)
                            End If
                            Imin = J
                            If theGSEdge.Position <> EDGE_POSITION.Lower Then
                                Exit For
                            End If
                        End If
                    Next J

                    If gsSurfaceEdge < Imin Then
                        For J = Imin To gsSurfaceEdge + GroundSurfaceEdgeList.Count
                            theGSEdge = EdgeList(GroundSurfaceEdgeList(J Mod GroundSurfaceEdgeList.Count) - 1)
                            If theGSEdge.Position <> EDGE_POSITION.Lower Then
                                Dim tmp1 = theGSEdge.Point1
                                Dim tmp2 = theGSEdge.Point2
                                If tmp1.X < XIntersect.X AndAlso tmp1.X > XTop.X AndAlso tmp2.X < XIntersect.X AndAlso tmp2.X > XTop.X Then
                                    If tmp1.X > tmp2.X Then
                                        theList2.Add(tmp1)
                                        theList2.Add(tmp2)
                                    Else
                                        theList2.Add(tmp2)
                                        theList2.Add(tmp1)
                                    End If
                                Else
                                    If tmp2.X <= XIntersect.X AndAlso tmp2.X >= XTop.X Then
                                        If tmp2.Y <= XIntersect.Y OrElse tmp2.Y <= XTop.Y Then
                                            theList2.Add(tmp2)
                                            Continue For
                                        End If
                                    End If
                                    If tmp1.X <= XIntersect.X AndAlso tmp1.X >= XTop.X Then
                                        If tmp1.Y <= XIntersect.Y OrElse tmp1.Y <= XTop.Y Then
                                            theList2.Add(tmp1)
                                        End If
                                    End If
                                End If
                            End If
                        Next J
                    ElseIf gsSurfaceEdge > Imin Then
                        For J = Imin To gsSurfaceEdge
                            theGSEdge = EdgeList.Item(GroundSurfaceEdgeList(J) - 1)
                            If theGSEdge.Position <> EDGE_POSITION.Lower Then
                                Dim tmp1 = theGSEdge.Point1
                                Dim tmp2 = theGSEdge.Point2
                                If tmp1.X < XIntersect.X AndAlso tmp1.X > XTop.X AndAlso tmp2.X < XIntersect.X AndAlso tmp2.X > XTop.X Then
                                    If tmp1.X > tmp2.X Then
                                        theList2.Add(tmp1)
                                        theList2.Add(tmp2)
                                    Else
                                        theList2.Add(tmp2)
                                        theList2.Add(tmp1)
                                    End If
                                Else
                                    If tmp2.X <= XIntersect.X AndAlso tmp2.X >= XTop.X Then
                                        If tmp2.Y <= XIntersect.Y OrElse tmp2.Y <= XTop.Y Then
                                            theList2.Add(tmp2)
                                            Continue For
                                        End If
                                    End If
                                    If tmp1.X <= XIntersect.X AndAlso tmp1.X >= XTop.X Then
                                        If tmp1.Y <= XIntersect.Y OrElse tmp1.Y <= XTop.Y Then
                                            theList2.Add(tmp1)
                                        End If
                                    End If
                                End If
                            End If
                        Next J
                    End If

                    'Add original for the point
                    If sngCurElev <= XSeg.Y Then
                        XSeg.X = XTop.X
                        XSeg.Y = sngCurElev
                        theList2.Add(XSeg)
                    End If
                End If
            End If
        ElseIf blnAbove0 = False Then
            '******CHECKED
            If blnAbove1 Then
                'All below first and above for second
                blnIntersectInside = False
                'intersection with other lower polyline.
                For J = 0 To GroundSurfaceEdgeList.Count - 1
                    ' Start below, end above: the crossing is searched on the first water-table
                    ' segment, from I0 to I0 + 1, and the crossing point becomes XTop, the ring's
                    ' starting point.
                    theGSEdge = EdgeList.Item(GroundSurfaceEdgeList(J) - 1)
                    Dim startPoint = theGSEdge.Point1
                    Dim endPoint = theGSEdge.Point2
                    If theGSEdge.Position <> EDGE_POSITION.Lower Then
                        Dim pmt_x = startPoint.X, pmt_y = startPoint.Y
                        Dim pmt_xx = endPoint.X, pmt_yy = endPoint.Y

                        ' seg_* is the first water-table segment, lowered by the same drawdown
                        ' distance as the collected points.
                        Dim seg_x0 As Double = aWaterTable.Polyline.pVertex(I0).X
                        Dim seg_y0 As Double = aWaterTable.Polyline.pVertex(I0).Y - sngRapidDrawDownDistance
                        Dim seg_x1 As Double = aWaterTable.Polyline.pVertex(I0 + 1).X
                        Dim seg_y1 As Double = aWaterTable.Polyline.pVertex(I0 + 1).Y - sngRapidDrawDownDistance

                        'If intersection exists
                        If LineLine2DIntersected(pmt_x, pmt_y, pmt_xx, pmt_yy, seg_x0, seg_y0, seg_x1, seg_y1, intersectX, intersectY, False, 0.0044) = True Then
                            ' As above, the last crossing in list order wins unless an Upper edge
                            ' crosses. Imin records the list position of the crossing edge.
                            XTop.X = intersectX
                            XTop.Y = intersectY
                            Imin = J
                            blnIntersectInside = True
                            If theGSEdge.Position = EDGE_POSITION.Upper Then Exit For
                        End If
                    End If
                Next J

                If blnIntersectInside = True Then
                    theList1.Add(XTop)
                End If
                ' Without a crossing, theList1 stays empty and nothing at all is added to pList
                ' for this segment.
                If theList1.Count > 0 Then
                    'Add original for the top
                    For k = I0 + 1 To I1
                        ' Vertices I0 + 1 through I1 follow the crossing point, so XSeg ends on
                        ' the lowered last vertex I1.
                        XSeg.X = aWaterTable.Polyline.pVertex(k).X
                        XSeg.Y = aWaterTable.Polyline.pVertex(k).Y - sngRapidDrawDownDistance
                        theList1.Add(XSeg)
                    Next

                    'Calculate the elevation of surface at the last point
                    XIntersect.X = aWaterTable.Polyline.pVertex(I1).X
                    ' XIntersect is reused here for the segment's end: the lowered vertex I1, with
                    ' its X clamped to the same slope limits. The ground below it closes the ring.
                    XIntersect.Y = aWaterTable.Polyline.pVertex(I1).Y - sngRapidDrawDownDistance
                    If SlopeLimit.firstPtL.X > XIntersect.X Then
                        XIntersect.X = SlopeLimit.firstPtL.X
                    ElseIf (SlopeLimit.blnUseSecondLimit = False AndAlso SlopeLimit.firstPtR.X < XIntersect.X) OrElse
                            (SlopeLimit.blnUseSecondLimit AndAlso SlopeLimit.SecondPtR.X < XIntersect.X) Then
                        XIntersect.X = If(SlopeLimit.blnUseSecondLimit, SlopeLimit.SecondPtR.X, SlopeLimit.firstPtR.X)
                    End If
                    ' Same ground-height scan as the one for XTop, but gsSurfaceEdge now records
                    ' the edge under the end point.
                    For J = 0 To GroundSurfaceEdgeList.Count - 1
                        theGSEdge = EdgeList.Item(GroundSurfaceEdgeList(J) - 1)
                        Dim tmp1 = theGSEdge.Point1
                        Dim tmp2 = theGSEdge.Point2
                        If (tmp1.X <= XIntersect.X AndAlso tmp2.X >= XIntersect.X) OrElse (tmp1.X >= XIntersect.X AndAlso tmp2.X <= XIntersect.X) Then
                            If Abs(tmp2.X - tmp1.X) < Constant.EqualLimit Then
                                sngCurElev = CSng(Max(tmp1.Y, tmp2.Y))
                            Else
                                sngCurElev = tmp1.Y + (XIntersect.X - tmp1.X) * (tmp2.Y - tmp1.Y) / (tmp2.X - tmp1.X)
                            End If
                            gsSurfaceEdge = J
                            If theGSEdge.Position <> EDGE_POSITION.Lower Then
                                Exit For
                            End If
                        End If
                    Next J

                    'Add original for the point
                    If sngCurElev <= XSeg.Y Then
                        ' The ground point below the end is added before the walk. Its position in
                        ' theList2 does not matter, because the list is re-sorted at the end.
                        XSeg.X = XIntersect.X
                        XSeg.Y = sngCurElev
                        theList2.Add(XSeg)
                    End If

                    ' Walk from the crossing edge (Imin) to the edge under the end
                    ' (gsSurfaceEdge), wrapping with Mod when the end edge comes first in the
                    ' list.
                    If gsSurfaceEdge < Imin Then

                        For J = Imin To gsSurfaceEdge + GroundSurfaceEdgeList.Count
                            theGSEdge = EdgeList(GroundSurfaceEdgeList(J Mod GroundSurfaceEdgeList.Count) - 1)
                            If theGSEdge.Position <> EDGE_POSITION.Lower Then
                                Dim tmp1 = theGSEdge.Point1
                                Dim tmp2 = theGSEdge.Point2
                                If tmp1.X < XIntersect.X AndAlso tmp1.X > XTop.X AndAlso tmp2.X < XIntersect.X AndAlso tmp2.X > XTop.X Then
                                    If tmp1.X > tmp2.X Then
                                        theList2.Add(tmp1)
                                        theList2.Add(tmp2)
                                    Else
                                        theList2.Add(tmp2)
                                        theList2.Add(tmp1)
                                    End If
                                Else
                                    If tmp2.X <= XIntersect.X AndAlso tmp2.X >= XTop.X Then
                                        If tmp2.Y <= XIntersect.Y OrElse tmp2.Y <= XTop.Y Then
                                            theList2.Add(tmp2)
                                            Continue For
                                        End If
                                    End If
                                    If tmp1.X <= XIntersect.X AndAlso tmp1.X >= XTop.X Then
                                        If tmp1.Y <= XIntersect.Y OrElse tmp1.Y <= XTop.Y Then
                                            theList2.Add(tmp1)
                                        End If
                                    End If
                                End If
                            End If
                        Next J
                    ElseIf gsSurfaceEdge > Imin Then
                        For J = Imin To gsSurfaceEdge
                            theGSEdge = EdgeList.Item(GroundSurfaceEdgeList(J) - 1)
                            If theGSEdge.Position <> EDGE_POSITION.Lower Then
                                Dim tmp1 = theGSEdge.Point1
                                Dim tmp2 = theGSEdge.Point2
                                If tmp1.X < XIntersect.X AndAlso tmp1.X > XTop.X AndAlso tmp2.X < XIntersect.X AndAlso tmp2.X > XTop.X Then
                                    If tmp1.X > tmp2.X Then
                                        theList2.Add(tmp1)
                                        theList2.Add(tmp2)
                                    Else
                                        theList2.Add(tmp2)
                                        theList2.Add(tmp1)
                                    End If
                                Else
                                    If tmp2.X <= XIntersect.X AndAlso tmp2.X >= XTop.X Then
                                        If tmp2.Y <= XIntersect.Y OrElse tmp2.Y <= XTop.Y Then
                                            theList2.Add(tmp2)
                                            Continue For
                                        End If
                                    End If
                                    If tmp1.X <= XIntersect.X AndAlso tmp1.X >= XTop.X Then
                                        If tmp1.Y <= XIntersect.Y OrElse tmp1.Y <= XTop.Y Then
                                            theList2.Add(tmp1)
                                        End If
                                    End If
                                End If
                            End If
                        Next J
                    End If
                End If

            End If
        End If

        ' The quicksort is skipped when the Algorithms helper reports the list is already in
        ' increasing order.
        If theList1 IsNot Nothing AndAlso theList1.Count > 0 Then
            If Not Algorithms.IsAlreadyIncreasingSorted_Point2D(theList1, 0, theList1.Count - 1) Then
                Algorithms.QuickSortIncreasing_Point2D(theList1, 0, theList1.Count - 1)
            End If
        End If

        ' The ground side is put into decreasing order so it runs back toward the start of the
        ' water-table side.
        If theList2 IsNot Nothing AndAlso theList2.Count > 0 Then
            If Not Algorithms.IsAlreadyDecreasingSorted_Point2D(theList2, 0, theList2.Count - 1) Then
                Algorithms.QuickSortDecreasing_Point2D(theList2, 0, theList2.Count - 1)
            End If
        End If

        ' pList is an untyped ArrayList, so each SIMPLE_2D_POINT_D structure is stored boxed and
        ' must be cast back by callers.
        pList.AddRange(theList1)
        pList.AddRange(theList2)
    End Sub

#End Region

    ''' <summary>
    ''' Uses exact floating-point equality: the point counts only if its Y equals GetHighAt's result
    ''' exactly, with no tolerance. When no region spans aPoint.X, GetHighAt yields 0, so only Y = 0
    ''' then matches.
    ''' </summary>
    Public Shared Function IsPointAt2DTop(ByVal svDataSource As SVSFEModels.SYMENIAFrontEndModelSource, ByVal aPoint As OneRegionPoint) As Boolean
        'return true if Point is at 2D Top
        If GetHighAt(svDataSource, aPoint.X) = aPoint.Y Then
            IsPointAt2DTop = True
        Else
            IsPointAt2DTop = False
        End If
    End Function

    ''' <summary>
    ''' Returns True when the point order would give CalcCircle a zero or infinite slope, that is,
    ''' when either segment is horizontal or vertical. The exception is a vertical first segment
    ''' with a horizontal second one, which returns False because CalcCircle solves that right-angle
    ''' case directly. Vertical tests use 1e-9, horizontal tests 1e-7.
    ''' </summary>
    Private Shared Function IsPerpendicular(ByVal x1 As Double, ByVal y1 As Double, _
                                    ByVal x2 As Double, ByVal y2 As Double, _
                                    ByVal x3 As Double, ByVal y3 As Double) As Boolean
        'VB6
        'returns true if the line from (x1,y1) to (x2,y2) is perpendicular
        'to the line from (x2,y2) to (x3,y3). 
        Dim dy1 As Double = y2 - y1
        Dim dx1 As Double = x2 - x1
        Dim dy2 As Double = y3 - y2
        Dim dx2 As Double = x3 - x2

        If Abs(dx1) <= 0.000000001 AndAlso Abs(dy2) <= 0.000000001 Then
            'Not perpendicular
            IsPerpendicular = False
        ElseIf Abs(dy1) <= 0.0000001 Then
            'The first segment is horizontal.
            ' so the circle to test has a vertical bisector. 
            IsPerpendicular = True
        ElseIf Abs(dy2) <= 0.0000001 Then
            'The second segment is horizontal.
            ' so the circle to test has a vertical bisector. 
            IsPerpendicular = True
        ElseIf Abs(dx1) <= 0.000000001 Then
            'The first segment is vertical.
            ' so the circle to test has a horizontal bisector. 
            IsPerpendicular = True
        ElseIf Abs(dx2) <= 0.000000001 Then
            'The second segment is vertical.
            ' so the circle to test has a horizontal bisector. 
            IsPerpendicular = True
        Else
            'Everything clear and can performe the calculation.
            IsPerpendicular = False
        End If
    End Function

    ''' <summary>
    ''' Fits a circle through the points using the slopes of chords p1-p2 and p2-p3. Results come
    ''' back through cx, cy and r. r stays -1 when the points are collinear, and the return value
    ''' equals r; the caller reads r rather than the return value.
    ''' </summary>
    Private Shared Function CalcCircle(ByVal x1 As Double, ByVal y1 As Double, _
                                ByVal x2 As Double, ByVal y2 As Double, _
                                ByVal x3 As Double, ByVal y3 As Double, _
                                ByRef cx As Double, ByRef cy As Double, ByRef r As Double) As Double
        'VB6
        'calculate the circle defined by the three points, 
        'return -1 if collinear
        Dim dy1 As Double = y2 - y1
        Dim dx1 As Double = x2 - x1
        Dim dy2 As Double = y3 - y2
        Dim dx2 As Double = x3 - x2

        ' r is reset first, so a caller can test r = -1 even after an earlier successful call left
        ' a value in it.
        r = -1

        If (Abs(dx1) <= 0.000000001 AndAlso Abs(dy2) <= 0.000000001) Then
            'There are no unique circle exist through the three points
            'Just use the midpoint as the center
            cx = 0.5 * (x2 + x3)
            ' A vertical p1-p2 and a horizontal p2-p3 make a right angle at p2, so the center is
            ' the midpoint of p1-p3. Example: (0,0), (0,4), (3,4) gives center (1.5, 2) and r =
            ' 2.5.
            cy = 0.5 * (y1 + y2)
            ' The radius is rounded through Single before being stored in the Double.
            r = CType(Math.Sqrt((cx - x1) * (cx - x1) + (cy - y1) * (cy - y1)), Single)
            CalcCircle = r
            Exit Function
        End If

        'other wise can calculate the real circle
        Dim slope1 As Double = dy1 / dx1
        ' The ordering chosen by the caller keeps dx1, dx2 and dy1 away from zero, so both slopes
        ' and the later division by slope1 are finite.
        Dim slope2 As Double = dy2 / dx2
        ' Equal chord slopes mean the three points are collinear, and no circle passes through
        ' them.
        If Abs(slope1 - slope2) <= 0.000000001 Then
            ' Calculation cant be done because these three points are collinear
            CalcCircle = -1
            Exit Function
        End If

        ' Calculate center
        cx = (slope1 * slope2 * (y1 - y3) + slope2 * (x1 + x2) - slope1 * (x2 + x3)) / (2 * (slope2 - slope1))
        ' The center is where the perpendicular bisectors of both chords meet, and cy follows from
        ' the bisector of p1-p2. Example: (0,0), (1,1), (2,0) gives slope1 = 1 and slope2 = -1.
        ' Then cx = (0 - 1 - 3) / -4 = 1, cy = -(1 - 0.5) / 1 + 0.5 = 0, and r = 1.
        cy = -1 * (cx - (x1 + x2) / 2) / slope1 + (y1 + y2) / 2
        r = CType(Math.Sqrt((cx - x1) * (cx - x1) + (cy - y1) * (cy - y1)), Single)
        CalcCircle = r
    End Function

    ''' <summary>
    ''' Tries the six orderings of the points in turn and fits the circle with the first one
    ''' IsPerpendicular accepts, since reordering changes which chords CalcCircle divides by.
    ''' Returns False, leaving cx, cy and r untouched, when every ordering is rejected. Also returns
    ''' False when the chosen ordering proves collinear (r = -1).
    ''' </summary>
    Public Shared Function CalculateCircleBasedOnThreePoints(ByVal x1 As Double, ByVal y1 As Double, _
                                    ByVal x2 As Double, ByVal y2 As Double, _
                                    ByVal x3 As Double, ByVal y3 As Double, _
                                    ByRef cx As Double, ByRef cy As Double, ByRef r As Double) As Boolean
        'VB6
        'This function use the three provided point to define a circle that passes through them
        'The center and radius of the circle is calculated and return by cx,cy, and r.
        ' given three points return true if a circle can be defined

        ' if points are not perpendicular then we can calculate
        If Not IsPerpendicular(x1, y1, x2, y2, x3, y3) Then
            ' Only the first acceptable ordering is used; later orderings are not tried, even if
            ' CalcCircle then reports collinear points.
            CalcCircle(x1, y1, x2, y2, x3, y3, cx, cy, r)
        ElseIf Not IsPerpendicular(x1, y1, x3, y3, x2, y2) Then
            CalcCircle(x1, y1, x3, y3, x2, y2, cx, cy, r)
        ElseIf Not IsPerpendicular(x2, y2, x1, y1, x3, y3) Then
            CalcCircle(x2, y2, x1, y1, x3, y3, cx, cy, r)
        ElseIf Not IsPerpendicular(x2, y2, x3, y3, x1, y1) Then
            CalcCircle(x2, y2, x3, y3, x1, y1, cx, cy, r)
        ElseIf Not IsPerpendicular(x3, y3, x2, y2, x1, y1) Then
            CalcCircle(x3, y3, x2, y2, x1, y1, cx, cy, r)
        ElseIf Not IsPerpendicular(x3, y3, x1, y1, x2, y2) Then
            CalcCircle(x3, y3, x1, y1, x2, y2, cx, cy, r)
        Else
            CalculateCircleBasedOnThreePoints = False
            Exit Function
        End If

        'For getting here mean that circle radius is found
        If r = -1 Then
            CalculateCircleBasedOnThreePoints = False
        Else
            CalculateCircleBasedOnThreePoints = True
        End If
    End Function

    ''' <summary>
    ''' <para lang="en-US">
    ''' Get highest elevation of the top 2D region for a specified X value.
    ''' It check region polygon and circle
    ''' </para>
    ''' </summary>
    ''' <param name="svDataSource"></param>
    ''' <param name="x">X coordinate</param>
    ''' <returns></returns>
    ''' <remarks>Does it faster then getting 3D coordinate. It tests region polygons and circles only</remarks>
    Public Shared Function GetHighAt(svDataSource As SYMENIAFrontEndModelSource, x As Double) As Double
        'VB6
        Dim y As Double = 0
        ' With no source or no regions, the function returns 0. The result is the maximum over
        ' every polygon edge and every circle of every region that spans x. If none spans x, the
        ' function is never assigned and also returns 0.
        If svDataSource Is Nothing OrElse svDataSource.RegionInfoList Is Nothing OrElse
            svDataSource.RegionInfoList.Count <= 0 Then Return y
        ' yExist separates "no height yet" from a real height, so the first hit is taken even when
        ' it is zero or negative.
        Dim yExist As Boolean = False
        Dim theList As ArrayList = svDataSource.RegionInfoList
        For k As Integer = 0 To theList.Count - 1
            ' RegionInfoList is an untyped ArrayList, so each item is cast to OneRegion before its
            ' polygons and circles are read.
            Dim aRegion As OneRegion = CType(theList.Item(k), OneRegion)
            For I = 0 To aRegion.PolygonList.Count - 1
                Dim onePolygon As OneRegionPolygon = CType(aRegion.PolygonList(I), OneRegionPolygon)
                For J = 0 To onePolygon.nVertex - 1
                    'Test each segment of the polygon
                    Dim pmt_x As Double = onePolygon.pVertex(J).X
                    Dim pmt_y As Double = onePolygon.pVertex(J).Y
                    Dim pmt_xx As Double
                    Dim pmt_yy As Double
                    ' The last vertex pairs with vertex 0, closing the polygon ring.
                    If J < onePolygon.nVertex - 1 Then
                        pmt_xx = onePolygon.pVertex(J + 1).X
                        pmt_yy = onePolygon.pVertex(J + 1).Y
                    Else
                        pmt_xx = onePolygon.pVertex(0).X
                        pmt_yy = onePolygon.pVertex(0).Y
                    End If

                    Dim h As Double
                    ' The span test is inclusive, so a vertex lying exactly at x counts for both
                    ' edges that meet there.
                    If (pmt_x <= x AndAlso x <= pmt_xx) OrElse (pmt_x >= x AndAlso x >= pmt_xx) Then
                        ' A vertical edge at x contributes the average of its end heights, not the
                        ' higher end.
                        If pmt_x = pmt_xx Then
                            h = 0.5 * (pmt_y + pmt_yy)
                        Else
                            ' Example: edge (0,2)-(10,12) at x = 3 gives 2 + 10 * 3 / 10 = 5.
                            h = pmt_y + (pmt_yy - pmt_y) * (x - pmt_x) / (pmt_xx - pmt_x)
                        End If
                        If yExist Then
                            If y < h Then y = h
                        Else
                            y = h
                            yExist = True
                        End If
                    End If
                Next J
            Next I

            'For highest elevation.
            For I = 0 To aRegion.CircleList.Count - 1
                Dim aCircle As OneRegionCircle = CType(aRegion.CircleList.Item(I), OneRegionCircle)
                'do the extent test first
                Dim cx As Double = aCircle.point0.X
                Dim cy As Double = aCircle.point0.Y
                Dim radius As Double = aCircle.radius
                ' Circles whose horizontal extent excludes x are skipped, so the square root below
                ' only sees x within cx - radius to cx + radius.
                If cx - radius > x OrElse cx + radius < x Then Continue For

                'and more detail check
                Dim h As Double
                ' Upper crossing height is cy + sqrt(radius^2 - (x - cx)^2), with the root rounded
                ' through Single. Example: center (5,2), radius 5, x = 8 gives h1 = 16, root 4, h
                ' = 6. The h2/h3 comparison picks h2, the upper intersection.
                Dim h1 As Double = radius * radius - (x - cx) * (x - cx)
                Dim angle As Double
                If h1 = 0 Then
                    angle = 0
                Else
                    angle = Math.Sqrt(h1)
                End If

                Dim h2 As Double = cy + CType(angle, Single)
                Dim h3 As Double = cy - CType(angle, Single)
                If h2 < h3 Then
                    h = h3
                Else
                    h = h2
                End If
                If yExist Then
                    If y < h Then y = h
                Else
                    y = h
                    yExist = True
                End If

            Next I
        Next k
        ' Assigned only when a height was found; otherwise the function returns the Double default
        ' of 0.
        If yExist Then GetHighAt = y
    End Function

#Region "Get Feature High and Gen Circle"

    ''' <summary>
    ''' Drapes every river onto the model. Each plan vertex gets its Z from
    ''' ModelGeometry.ElevationAtOriginalTopNonVoidLayer, and Positions3D is rebuilt from those
    ''' vertices. Every 3D point is then raised by one hundredth of the model's Z extent, for
    ''' example 2.5 for a 250-unit span. Exits without changes unless rivers exist and
    ''' SurfaceInfoList has at least one surface.
    ''' </summary>
    Public Shared Sub Set_River_High(svDataSource As SYMENIAFrontEndModelSource)
        'VB6
        If svDataSource Is Nothing Then Exit Sub
        If svDataSource.RiverInfoList Is Nothing Then Exit Sub
        If svDataSource.SurfaceInfoList Is Nothing Then Exit Sub
        If svDataSource.SurfaceInfoList.Count < 1 Then Exit Sub
        Dim theSurface As OneSurface = svDataSource.SurfaceInfoList.Item(svDataSource.SurfaceInfoList.Count - 1)
        Dim aRiver As OneRiver
        Dim h As Double = 0.0011
        ' The 0.0011 start value is replaced by this extent-based offset.
        h = svDataSource.GetModelExtents.Delta.Z / 100

        For I = 0 To svDataSource.RiverInfoList.Count - 1
            aRiver = CType(svDataSource.RiverInfoList.Item(I), OneRiver)
            ' Clearing first keeps Positions3D in step with nVertex when the routine runs again.
            aRiver.Positions3D.Clear()
            For k = 0 To aRiver.nVertex - 1
                ' Z is written into the plan positions themselves, taken from the original top
                ' non-void layer at the vertex's X and Y.
                aRiver.Positions(k).Z = ModelGeometry.ElevationAtOriginalTopNonVoidLayer(svDataSource, aRiver.Positions(k).X, aRiver.Positions(k).Y)
                aRiver.Positions3D.Add(New Vector3d(aRiver.Positions(k)))
            Next

            ' The lift is applied to the Positions3D entries in a separate pass, after all of them
            ' are built.
            For k = 0 To aRiver.Positions3D.Count - 1
                aRiver.Positions3D(k).Z += h
            Next
        Next
    End Sub
    ''' <summary>
    ''' Builds an X-shaped marker for each well. Two diagonals cross a square of half-width
    ''' XSymbolFactor centered on the well, each end draped on the top surface, and each diagonal is
    ''' passed to AddWellSegments to fill Positions3D1 and Positions3D2. Exits unless wells exist
    ''' and SurfaceInfoList has at least one surface.
    ''' </summary>
    Public Shared Sub Set_Well_High(svDataSource As SYMENIAFrontEndModelSource)
        'VB6
        If svDataSource Is Nothing Then Exit Sub
        If svDataSource.WellPumpInfoList Is Nothing Then Exit Sub
        If svDataSource.SurfaceInfoList Is Nothing Then Exit Sub
        If svDataSource.SurfaceInfoList.Count < 1 Then Exit Sub
        Dim theSurface As OneSurface = svDataSource.SurfaceInfoList.Item(svDataSource.SurfaceInfoList.Count - 1)
        Dim sim As New OneWellPump(svDataSource)
        Dim x1, y1, x2, y2 As Double
        'help variable 
        Dim aWell As OneWellPump

        Dim SymbolFactor As Single
        For I = 0 To svDataSource.WellPumpInfoList.Count - 1
            aWell = CType(svDataSource.WellPumpInfoList.Item(I), OneWellPump)
            SymbolFactor = aWell.XSymbolFactor(svDataSource)
            ' Example: a well at (100, 50) with a factor of 2 spans X from 98 to 102 and Y from 48
            ' to 52.
            x1 = aWell.X - SymbolFactor
            x2 = aWell.X + SymbolFactor
            y1 = aWell.Y - SymbolFactor
            y2 = aWell.Y + SymbolFactor
            Dim p0, p1 As Vector3d
            p0 = New Vector3d()
            p1 = New Vector3d()
            Dim aPolygon As Polygon3d

            ' The list is cleared so repeated calls rebuild the marker rather than append to it.
            aWell.Positions3D1.Clear()
            p0.X = x1
            p0.Y = y1
            ' Elevation comes from the composite top surface; where that gives NaN, the surface at
            ' index Count - 1 of SurfaceInfoList is queried instead.
            p0.Z = svDataSource.CompositeTopSurface.GetInterpolatedElevation(x1, y1, False)
            If Double.IsNaN(p0.Z) Then
                p0.Z = svDataSource.GetElevationForOnePointAtOneSurface(svDataSource.SurfaceInfoList.Count - 1, x1, y1, 0, False).Z
            End If

            p1.X = x2
            p1.Y = y2
            p1.Z = svDataSource.CompositeTopSurface.GetInterpolatedElevation(x2, y2, False)
            If Double.IsNaN(p1.Z) Then
                p1.Z = svDataSource.GetElevationForOnePointAtOneSurface(svDataSource.SurfaceInfoList.Count - 1, x2, y2, 0, False).Z
            End If
            ' First diagonal, from corner (x1, y1) to corner (x2, y2), is handed to
            ' AddWellSegments for Positions3D1.
            aPolygon = New Polygon3d()
            aPolygon.Add(p0)
            aPolygon.Add(p1)
            AddWellSegments(aWell.Positions3D1, aPolygon, svDataSource)

            ' New vectors for the second diagonal, from (x1, y2) to (x2, y1), which fills
            ' Positions3D2 using the same NaN fallback for each end.
            p0 = New Vector3d()
            p1 = New Vector3d()
            aWell.Positions3D2.Clear()
            p0.X = x1
            p0.Y = y2
            p0.Z = svDataSource.CompositeTopSurface.GetInterpolatedElevation(x1, y2, False)
            If Double.IsNaN(p0.Z) Then
                p0.Z = svDataSource.GetElevationForOnePointAtOneSurface(svDataSource.SurfaceInfoList.Count - 1, x1, y2, 0, False).Z
            End If

            p1.X = x2
            p1.Y = y1
            p1.Z = svDataSource.CompositeTopSurface.GetInterpolatedElevation(x2, y1, False)
            If Double.IsNaN(p1.Z) Then
                p1.Z = svDataSource.GetElevationForOnePointAtOneSurface(svDataSource.SurfaceInfoList.Count - 1, x2, y1, 0, False).Z
            End If
            aPolygon = New Polygon3d()
            aPolygon.Add(p0)
            aPolygon.Add(p1)
            AddWellSegments(aWell.Positions3D2, aPolygon, svDataSource)
        Next
    End Sub
#End Region

End Class

End Namespace
