' Shared geometry helpers for region points, grid and radius corner placement, and the ground
' surface and water table. The sort and vertex-type routines work on small point sets. The corner
' searches read a two-row coordinate array in which row 0 holds X and row 1 holds Y.
' GetIntersectedGroundSurfacePoints collects the ground-surface vertices between the vertical
' lines x=x0 and x=x1 into an ordered list the caller supplies.
' GetThePolygonAboveGroundSurfaceAndBelowWaterTable splits a water table polyline into runs of
' flagged vertices and passes each run to GetOnePolygonAboveGroundSurfaceAndBelowWaterTable. None
' of the routines here reads or writes class fields; results come back through ByRef parameters or
' caller-supplied lists.
Namespace SYMENIAUtilities

    Partial Public Class Geometry


#Region "Sort dimension: Need FE function"

        ''' <summary>
        ''' Exchange sort of the first n entries, ascending by X. Pass i compares slot i with every
        ''' later slot and swaps whenever slot i is larger, so after pass i, slot i holds the
        ''' smallest remaining X. Ties are not kept in order: X values 2a, 2b, 1 end as 1, 2b, 2a.
        ''' An n of 0 or 1 does nothing, and an n beyond the array length throws.
        ''' </summary>
        Public Shared Sub SortPointsByX(ByVal points() As SVSFEModels.OneRegionPoint, ByVal n As Integer)
            Dim i As Integer
            Dim j As Integer
            Dim temp As SVSFEModels.OneRegionPoint

            For i = 0 To n - 2
                For j = i + 1 To n - 1
                    If points(i).X > points(j).X Then
                        ' Swapped slots receive the results of Clone rather than the original
                        ' references. temp holds slot j's value while slot j is overwritten.
                        temp = CType(points(j).Clone, SVSFEModels.OneRegionPoint)
                        points(j) = CType(points(i).Clone, SVSFEModels.OneRegionPoint)
                        points(i) = CType(temp.Clone, SVSFEModels.OneRegionPoint)
                    End If
                Next
            Next
        End Sub
        ''' <summary>
        ''' Same exchange sort as SortPointsByX, keyed on Y, with the same tie and range behaviour.
        ''' </summary>
        Public Shared Sub SortPointsByY(ByVal points() As SVSFEModels.OneRegionPoint, ByVal n As Integer)
            Dim i As Integer
            Dim j As Integer
            Dim temp As SVSFEModels.OneRegionPoint

            For i = 0 To n - 2
                For j = i + 1 To n - 1
                    If points(i).Y > points(j).Y Then
                        temp = CType(points(j).Clone, SVSFEModels.OneRegionPoint)
                        points(j) = CType(points(i).Clone, SVSFEModels.OneRegionPoint)
                        points(i) = CType(temp.Clone, SVSFEModels.OneRegionPoint)
                    End If
                Next
            Next
        End Sub
        ''' <summary>
        ''' The three cross terms sum to twice the signed area of triangle p0, p1, p2. For example,
        ''' (0,0), (1,0), (1,1) give 0 + 1 + 0 = 1, and with blnCW False the vertex is CONVEX_POINT.
        ''' </summary>
        Public Shared Function VertexTypeInPolygon(ByVal p0 As SVSFEModels.OneRegionPoint, ByVal p1 As SVSFEModels.OneRegionPoint, ByVal p2 As SVSFEModels.OneRegionPoint, ByVal blnCW As Boolean) As VERTEX_TYPE
            Dim vType As VERTEX_TYPE = VERTEX_TYPE.ERROR_POINT
            Dim temp As Double = 0
            temp = temp + (p0.X * p1.Y - p1.X * p0.Y)
            temp = temp + (p1.X * p2.Y - p2.X * p1.Y)
            temp = temp + (p2.X * p0.Y - p0.X * p2.Y)
            ' With Y up, a negative sum means p0→p1→p2 turns clockwise, which is convex in a
            ' clockwise polygon and concave otherwise. A zero sum (collinear or repeated points)
            ' matches neither branch and returns ERROR_POINT.
            If temp < 0 Then
                If blnCW Then
                    vType = VERTEX_TYPE.CONVEX_POINT
                Else
                    vType = VERTEX_TYPE.CONCAVE_POINT
                End If
            ElseIf temp > 0 Then
                If blnCW Then
                    vType = VERTEX_TYPE.CONCAVE_POINT
                Else
                    vType = VERTEX_TYPE.CONVEX_POINT
                End If
            End If
            Return vType
        End Function
        ''' <summary>
        ''' Same turn test for 3D points; Z is never read, so the result describes the turn in the
        ''' XY plane.
        ''' </summary>
        Public Shared Function VertexTypeInPolygon(ByVal p0 As SVCommon.Geometry.SIMPLE_3D_POINT_F, ByVal p1 As SVCommon.Geometry.SIMPLE_3D_POINT_F, ByVal p2 As SVCommon.Geometry.SIMPLE_3D_POINT_F, ByVal blnCW As Boolean) As VERTEX_TYPE
            Dim vType As VERTEX_TYPE = VERTEX_TYPE.ERROR_POINT
            Dim temp As Double = 0
            temp = temp + (p0.X * p1.Y - p1.X * p0.Y)
            temp = temp + (p1.X * p2.Y - p2.X * p1.Y)
            temp = temp + (p2.X * p0.Y - p0.X * p2.Y)
            If temp < 0 Then
                If blnCW Then
                    vType = VERTEX_TYPE.CONVEX_POINT
                Else
                    vType = VERTEX_TYPE.CONCAVE_POINT
                End If
            ElseIf temp > 0 Then
                If blnCW Then
                    vType = VERTEX_TYPE.CONCAVE_POINT
                Else
                    vType = VERTEX_TYPE.CONVEX_POINT
                End If
            End If
            Return vType
        End Function
        ''' <summary>
        ''' Same turn test and return rules for 2D single-precision points.
        ''' </summary>
        Public Shared Function VertexTypeInPolygon(ByVal p0 As SVCommon.Geometry.SIMPLE_2D_POINT_F, ByVal p1 As SVCommon.Geometry.SIMPLE_2D_POINT_F, ByVal p2 As SVCommon.Geometry.SIMPLE_2D_POINT_F, ByVal blnCW As Boolean) As VERTEX_TYPE
            Dim vType As VERTEX_TYPE = VERTEX_TYPE.ERROR_POINT
            Dim temp As Double = 0
            temp = temp + (p0.X * p1.Y - p1.X * p0.Y)
            temp = temp + (p1.X * p2.Y - p2.X * p1.Y)
            temp = temp + (p2.X * p0.Y - p0.X * p2.Y)
            If temp < 0 Then
                If blnCW Then
                    vType = VERTEX_TYPE.CONVEX_POINT
                Else
                    vType = VERTEX_TYPE.CONCAVE_POINT
                End If
            ElseIf temp > 0 Then
                If blnCW Then
                    vType = VERTEX_TYPE.CONCAVE_POINT
                Else
                    vType = VERTEX_TYPE.CONVEX_POINT
                End If
            End If
            Return vType
        End Function

        ''' <summary>
        ''' Picks three corners from n points, where column i holds point i. The bottom-left and
        ''' top-left corners are the two leftmost points, and the bottom-right corner is the lowest
        ''' of the rest. For (0,0), (0,5), (10,0), (10,5) the result is bl=(0,0), tl=(0,5),
        ''' br=(10,0). With fewer than three points, brx and bry keep the values passed in.
        ''' </summary>
        Public Shared Sub GetGridPositionLines(ByVal n As Integer, ByVal points(,) As Single, ByRef brx As Single, ByRef bry As Single, ByRef blx As Single, ByRef bly As Single, ByRef tlx As Single, ByRef tly As Single)
            'determine the bottom left point first:
            Dim i As Integer
            ' firstLeftIndex starts at 0, matching the initial pick of point 0.
            Dim firstLeftIndex As Integer
            Dim secondLeftIndex As Integer
            blx = points(0, 0)
            bly = points(1, 0)

            tlx = points(0, 0)
            tly = points(1, 0)

            ' The smallest X wins, with ties on X broken by the smaller Y. Because the comparisons
            ' are strict, the first of two identical points is kept.
            For i = 1 To n - 1
                If points(0, i) < blx Then
                    blx = points(0, i)
                    bly = points(1, i)

                    firstLeftIndex = i
                ElseIf points(0, i) = blx Then
                    If points(1, i) < bly Then
                        blx = points(0, i)
                        bly = points(1, i)

                        firstLeftIndex = i
                    End If
                End If
            Next
            'find the top left point:
            For i = 0 To n - 1
                ' Seeds the top-left corner from the first point that is not the bottom-left one.
                ' Without this, when point 0 is the bottom-left, the values seeded from point 0
                ' would never be beaten and top-left would equal bottom-left.
                If i <> firstLeftIndex Then
                    tlx = points(0, i)
                    tly = points(1, i)
                    secondLeftIndex = i
                    Exit For
                End If
            Next
            ' Second-leftmost search among the remaining points, using the same X-then-Y tie rule.
            For i = 0 To n - 1
                If i <> firstLeftIndex Then
                    If points(0, i) < tlx Then
                        tlx = points(0, i)
                        tly = points(1, i)
                        secondLeftIndex = i
                    ElseIf points(0, i) = tlx Then
                        If points(1, i) < tly Then
                            tlx = points(0, i)
                            tly = points(1, i)
                            secondLeftIndex = i
                        End If
                    End If
                End If
            Next
            ' Only the coordinates swap. firstLeftIndex and secondLeftIndex keep their indices, which is
            ' enough because below they only exclude both points.
            If tly < bly Then
                ' Example: for (0,5) and (1,0), bottom-left is first (0,5) and top-left is (1,0).
                ' Since 0 < 5, the two swap to bl=(1,0) and tl=(0,5).
                blx = points(0, secondLeftIndex)
                bly = points(1, secondLeftIndex)

                tlx = points(0, firstLeftIndex)
                tly = points(1, firstLeftIndex)
            End If
            'search for the bottom right point:
            For i = 0 To n - 1
                ' Seeds the bottom-right corner from the first point that is neither left point;
                ' with n below 3 no such point exists.
                If i <> firstLeftIndex AndAlso i <> secondLeftIndex Then
                    brx = points(0, i)
                    bry = points(1, i)
                    Exit For
                End If
            Next
            For i = 0 To n - 1
                If i <> firstLeftIndex AndAlso i <> secondLeftIndex Then
                    ' Only Y decides the bottom-right corner, and the strict < keeps the lowest
                    ' index among equal Y values.
                    If points(1, i) < bry Then
                        brx = points(0, i)
                        bry = points(1, i)
                    End If
                End If
            Next
        End Sub

        ''' <summary>
        ''' Same corner search as GetGridPositionLines, in Double. rx/ry take the highest-indexed
        ''' point that is none of firstLeftIndex, secondLeftIndex or radiusIndex, and keep their passed values
        ''' when no such point exists.
        ''' </summary>
        Public Shared Sub GetRadiusPositionLines(ByVal n As Integer, ByVal points(,) As Double, ByRef brx As Double, ByRef bry As Double, ByRef blx As Double, ByRef bly As Double, ByRef tlx As Double, ByRef tly As Double, ByRef rx As Double, ByRef ry As Double)
            'determine the bottom left point first:
            Dim i As Integer
            Dim firstLeftIndex As Integer
            Dim secondLeftIndex As Integer
            ' Records which point became bottom-right so the last loop can exclude it along with
            ' the two left points.
            Dim radiusIndex As Integer

            blx = points(0, 0)
            bly = points(1, 0)

            tlx = points(0, 0)
            tly = points(1, 0)

            For i = 1 To n - 1
                If points(0, i) < blx Then
                    blx = points(0, i)
                    bly = points(1, i)

                    firstLeftIndex = i
                ElseIf points(0, i) = blx Then
                    If points(1, i) < bly Then
                        blx = points(0, i)
                        bly = points(1, i)

                        firstLeftIndex = i
                    End If
                End If
            Next
            'find the top left point:
            For i = 0 To n - 1
                If i <> firstLeftIndex Then
                    tlx = points(0, i)
                    tly = points(1, i)
                    secondLeftIndex = i
                    Exit For
                End If
            Next
            For i = 0 To n - 1
                If i <> firstLeftIndex Then
                    If points(0, i) < tlx Then
                        tlx = points(0, i)
                        tly = points(1, i)
                        secondLeftIndex = i
                    ElseIf points(0, i) = tlx Then
                        If points(1, i) < tly Then
                            tlx = points(0, i)
                            tly = points(1, i)
                            secondLeftIndex = i
                        End If
                    End If
                End If
            Next
            ' As in GetGridPositionLines, only the coordinates swap, and both left indices keep
            ' excluding their points below.
            If tly < bly Then
                blx = points(0, secondLeftIndex)
                bly = points(1, secondLeftIndex)

                tlx = points(0, firstLeftIndex)
                tly = points(1, firstLeftIndex)
            End If
            'search for the bottom right point:
            For i = 0 To n - 1
                If i <> firstLeftIndex AndAlso i <> secondLeftIndex Then
                    brx = points(0, i)
                    bry = points(1, i)
                    radiusIndex = i
                    Exit For
                End If
            Next
            For i = 0 To n - 1
                If i <> firstLeftIndex AndAlso i <> secondLeftIndex Then
                    If points(1, i) < bry Then
                        brx = points(0, i)
                        bry = points(1, i)
                        radiusIndex = i
                    End If
                End If
            Next
            ' With exactly four points this picks the single leftover point; with more, each later
            ' qualifying point overwrites the earlier one.
            For i = 0 To n - 1
                If i <> firstLeftIndex AndAlso i <> secondLeftIndex AndAlso i <> radiusIndex Then
                    rx = points(0, i)
                    ry = points(1, i)
                End If
            Next
        End Sub

        ''' <summary>
        ''' get the point between 2 points with a given ratio.
        ''' </summary>
        ''' <param name="p00">
        ''' the first end point.
        ''' </param>
        ''' <param name="p01">
        ''' the second end point.
        ''' </param>
        ''' <param name="pm">
        ''' point which is between p00 and p01.
        ''' </param>
        ''' <param name="theRatio">
        ''' theRatio*length(p01-p00)=length(pm-p00)
        ''' </param>
        ''' <remarks></remarks>
        Shared Sub GetOnePointFromTwoPoints(ByVal p00 As SVCommon.Geometry.SIMPLE_2D_POINT_D, ByVal p01 As SVCommon.Geometry.SIMPLE_2D_POINT_D, ByRef pm As SVCommon.Geometry.SIMPLE_2D_POINT_D, ByVal theRatio As Double)
            ' Linear interpolation: a ratio of 0 gives p00, 1 gives p01, and values outside 0 to 1
            ' extrapolate past the ends. Example: p00=(0,0), p01=(10,4), ratio 0.25 gives (2.5,1).
            ' The length relation in the summary holds only for ratios of 0 or more.
            pm.X = p00.X + (p01.X - p00.X) * theRatio
            pm.Y = p00.Y + (p01.Y - p00.Y) * theRatio
        End Sub

        ''' <summary>
        ''' get the point between 2 points with a given ratio.
        ''' </summary>
        ''' <param name="p00">
        ''' the first end point.
        ''' </param>
        ''' <param name="p01">
        ''' the second end point.
        ''' </param>
        ''' <param name="pm">
        ''' point which is between p00 and p01.
        ''' </param>
        ''' <param name="theRatio">
        ''' theRatio*length(p01-p00)=length(pm-p00)
        ''' </param>
        ''' <remarks></remarks>
        Shared Sub GetOnePointFromTwoPoints(ByVal p00 As SVCommon.Geometry.SIMPLE_3D_POINT_D, ByVal p01 As SVCommon.Geometry.SIMPLE_3D_POINT_D, ByRef pm As SVCommon.Geometry.SIMPLE_3D_POINT_D, ByVal theRatio As Double)
            ' The same interpolation applied to each of X, Y and Z.
            pm.X = p00.X + (p01.X - p00.X) * theRatio
            pm.Y = p00.Y + (p01.Y - p00.Y) * theRatio
            pm.Z = p00.Z + (p01.Z - p00.Z) * theRatio
        End Sub
        ''' <summary>
        ''' Finds where the vertical lines x=x0 and x=x1 meet the ground-surface edges, adds the
        ''' edge endpoints lying strictly between them, then sorts, removes duplicates and reorders
        ''' vertical pairs. Results are appended to pList, which the caller owns and reads
        ''' afterwards.
        ''' </summary>
        Public Shared Sub GetIntersectedGroundSurfacePoints(ByVal EdgeList As System.Collections.Generic.List(Of SVSFEModels.GeneralDEF.Edge), ByVal GroundSurfaceEdgeList As System.Collections.Generic.List(Of Integer), ByVal x0 As Double, ByVal y0 As Double, ByVal x1 As Double, ByVal y1 As Double, ByVal pList As System.Collections.Generic.List(Of SVCommon.Geometry.SIMPLE_2D_POINT_D))
            ' Edges whose X extent is smaller than this limit are treated as vertical.
            Dim EqualLimit As Double = SVSFEModels.EvneRa.Common.Constant.EqualLimit
            Dim p0 As SVCommon.Geometry.SIMPLE_2D_POINT_D
            ' Only X is set here; Y is filled in when a ground edge spans x0, and the same applies
            ' to p1 and x1.
            p0.X = CDbl(x0)
            Dim p1 As SVCommon.Geometry.SIMPLE_2D_POINT_D
            p1.X = CDbl(x1)
            Dim p0s As Integer
            Dim p1s As Integer
            Dim k As Integer
            Dim yy As Double
            Dim p0L As SVCommon.Geometry.SIMPLE_2D_POINT_D
            Dim p0R As SVCommon.Geometry.SIMPLE_2D_POINT_D
            Dim tempEdge As SVSFEModels.GeneralDEF.Edge
            Dim p0Found As Boolean
            Dim p1Found As Boolean
            For k = 0 To GroundSurfaceEdgeList.Count - 1
                ' GroundSurfaceEdgeList holds 1-based positions into EdgeList, hence the -1. Only
                ' edges with Position 0 take part.
                tempEdge = EdgeList(GroundSurfaceEdgeList(k) - 1)
                If tempEdge.Position = 0 Then
                    p0L = tempEdge.Point1
                    p0R = tempEdge.Point2
                    ' The span test is inclusive and works for either edge direction. A vertex
                    ' exactly at x0 matches both adjacent edges, so a later edge can overwrite p0
                    ' and p0s until both points are found.
                    If (p0.X >= p0L.X AndAlso p0.X <= p0R.X) OrElse (p0.X >= p0R.X AndAlso p0.X <= p0L.X) Then
                        If Math.Abs(p0R.X - p0L.X) < EqualLimit Then
                            ' For a vertical edge, the higher endpoint is taken as the surface
                            ' height.
                            yy = Math.Max(p0L.Y, p0R.Y)
                        Else
                            ' Example: edge (0,0)-(10,10) with x0=4 gives yy = 0 + 4·10/10 = 4.
                            yy = p0L.Y + (p0.X - p0L.X) * (p0R.Y - p0L.Y) / (p0R.X - p0L.X)
                        End If
                        p0.Y = yy
                        p0s = k
                        p0Found = True
                    End If
                    If (p1.X >= p0L.X AndAlso p1.X <= p0R.X) OrElse (p1.X >= p0R.X AndAlso p1.X <= p0L.X) Then
                        If Math.Abs(p0R.X - p0L.X) < EqualLimit Then
                            yy = Math.Max(p0L.Y, p0R.Y)
                        Else
                            yy = p0L.Y + (p1.X - p0L.X) * (p0R.Y - p0L.Y) / (p0R.X - p0L.X)
                        End If
                        p1.Y = yy
                        p1s = k
                        p1Found = True
                    End If
                    ' The scan stops once both lines are placed. p1 is listed only when its Y
                    ' differs exactly from y1.
                    If p0Found AndAlso p1Found Then
                        If p1.Y = y1 Then
                            Exit For
                        Else
                            pList.Add(p1)
                            Exit For
                        End If
                    End If
                End If
            Next
            Dim p0B As SVCommon.Geometry.SIMPLE_2D_POINT_D
            Dim p0T As SVCommon.Geometry.SIMPLE_2D_POINT_D
            Dim i As Integer
            ' Walks the edges from p0's edge to p1's edge, wrapping with Mod when p1's edge comes
            ' first. For example, with 6 edges, p0s=4 and p1s=1, k runs 4..7 and visits edges 4,
            ' 5, 0, 1. When both points share one edge, no walk happens.
            If p1s < p0s Then
                For k = p0s To p1s + GroundSurfaceEdgeList.Count
                    tempEdge = EdgeList(GroundSurfaceEdgeList(k Mod GroundSurfaceEdgeList.Count) - 1)
                    If tempEdge.Position = 0 Then
                        p0B = tempEdge.Point1
                        p0T = tempEdge.Point2
                        ' Only endpoints strictly between p0.X and p1.X qualify, so nothing
                        ' qualifies when x0 > x1. When both endpoints qualify, the one with the
                        ' larger X is added first. Contains skips vertices shared by neighbouring
                        ' edges.
                        If p0B.X < p1.X AndAlso p0B.X > p0.X AndAlso p0T.X < p1.X AndAlso p0T.X > p0.X Then
                            'find out the edge cross the vertical line x=x0:
                            ' And x=x1: if there are some vertexes on the line of x=x0/x=x1?
                            If p0B.X > p0T.X Then
                                If Not pList.Contains(p0B) Then
                                    pList.Add(p0B)
                                End If
                                If Not pList.Contains(p0T) Then
                                    pList.Add(p0T)
                                End If
                            Else
                                If Not pList.Contains(p0T) Then
                                    pList.Add(p0T)
                                End If
                                If Not pList.Contains(p0B) Then
                                    pList.Add(p0B)
                                End If
                            End If
                        ElseIf p0T.X < p1.X AndAlso p0T.X > p0.X Then
                            If Not pList.Contains(p0T) Then
                                pList.Add(p0T)
                            End If
                        Else
                            If p0B.X < p1.X AndAlso p0B.X > p0.X Then
                                If Not pList.Contains(p0B) Then
                                    pList.Add(p0B)
                                End If
                            End If
                        End If
                    End If
                Next
            ElseIf p1s > p0s Then
                ' Same collection without wraparound, for when p1's edge follows p0's edge.
                For k = p0s To p1s
                    tempEdge = EdgeList(GroundSurfaceEdgeList(k) - 1)
                    If tempEdge.Position = 0 Then
                        p0B = tempEdge.Point1
                        p0T = tempEdge.Point2
                        If p0B.X < p1.X AndAlso p0B.X > p0.X AndAlso p0T.X < p1.X AndAlso p0T.X > p0.X Then
                            'find out the edge across 
                            'the vertical line x=x0: And x=x1:
                            If p0B.X > p0T.X Then
                                If Not pList.Contains(p0B) Then
                                    pList.Add(p0B)
                                End If
                                If Not pList.Contains(p0T) Then
                                    pList.Add(p0T)
                                End If
                            Else
                                If Not pList.Contains(p0T) Then
                                    pList.Add(p0T)
                                End If
                                If Not pList.Contains(p0B) Then
                                    pList.Add(p0B)
                                End If
                            End If
                        ElseIf p0T.X < p1.X AndAlso p0T.X > p0.X Then
                            If Not pList.Contains(p0T) Then
                                pList.Add(p0T)
                            End If
                        Else
                            If p0B.X < p1.X AndAlso p0B.X > p0.X Then
                                If Not pList.Contains(p0B) Then
                                    pList.Add(p0B)
                                End If
                            End If
                        End If
                    End If
                Next
            End If
            ' The point on x=x0 is added last, and only when its Y differs exactly from y0.
            If p0Found AndAlso Not y0 = p0.Y Then
                If Not pList.Contains(p0) Then
                    pList.Add(p0)
                End If
            End If
            ' The sort is skipped when the Algorithms check reports the list already in decreasing
            ' order.
            If Not Algorithms.IsAlreadyDecreasingSorted_Point2D(pList, 0, pList.Count - 1) Then
                Algorithms.QuickSortDecreasing_Point2D(pList, 0, pList.Count - 1)
            End If
            If pList.Count > 1 Then
                'remove the duplicated points:
                Dim SimplifiedList As New List(Of SVCommon.Geometry.SIMPLE_2D_POINT_D)
                ' Only consecutive exact repeats are dropped; the first point is kept and then
                ' compared with itself in the loop.
                Dim p00 As SVCommon.Geometry.SIMPLE_2D_POINT_D = pList(0)
                SimplifiedList.Add(p00)
                For Each p In pList
                    If (p.X <> p00.X OrElse p.Y <> p00.Y) Then
                        p00 = p
                        SimplifiedList.Add(p00)
                    End If
                Next
                p0 = SimplifiedList(0)
                p00 = SimplifiedList(SimplifiedList.Count - 1)
                ' The vertical-pair pass runs only when the first and last points differ in X.
                If p0.X <> p00.X Then
                    'there are at least 2 points:
                    For i = SimplifiedList.Count - 1 To 1 Step -1
                        p0 = SimplifiedList(i)
                        p00 = SimplifiedList(i - 1)
                        If p0.X = p00.X Then
                            If ((p0.X - x0) * (p0.X - x0) + (p0.Y - y0) * (p0.Y - y0) > (p00.X - x0) * (p00.X - x0) + (p00.Y - y0) * (p00.Y - y0)) Then
                                ' p1 is no longer needed here and serves as the swap temporary. x0
                                ' and y0 are ByVal, so the caller's values do not change.
                                p1 = p0
                                SimplifiedList(i) = p00
                                SimplifiedList(i - 1) = p1
                                x0 = p00.X
                                y0 = p00.Y
                            Else
                                x0 = p0.X
                                y0 = p0.Y
                            End If
                        Else
                            x0 = p0.X
                            y0 = p0.Y
                        End If
                    Next
                End If
                ' pList is refilled in place so the caller's list reference sees the final points.
                pList.Clear()
                pList.AddRange(SimplifiedList)
            End If
        End Sub

        ''' <summary>
        ''' Flags each water table vertex, groups consecutive flagged vertices into pieces, and asks
        ''' GetOnePolygonAboveGroundSurfaceAndBelowWaterTable for one polygon per piece. Each
        ''' polygon is added to ppList as its own ArrayList.
        ''' </summary>
        Public Shared Sub GetThePolygonAboveGroundSurfaceAndBelowWaterTable(ByVal SlopeLimit As SVSFEModels.EvneRa.Common.Slope_DEF.SlopeLimit, _
                                                                            ByVal systemType As SVSFEModels.GeneralDEF.SYSTEM_TYPE, _
                                                                            ByVal RegionInfoList As System.Collections.ArrayList, _
                                                                            ByVal EdgeList As System.Collections.Generic.List(Of SVSFEModels.GeneralDEF.Edge), _
                                                                            ByVal GroundSurfaceEdgeList As System.Collections.Generic.List(Of Integer), _
                                                                            ByVal aWaterTable As SVSFEModels.OneFeature, _
                                                                            ByVal ppList As System.Collections.ArrayList, _
                                                                            ByVal sngRapidDrawDownDistance As Single)
            Dim i As Integer, SideStartPointID As Integer, SideEndPointID As Integer
            Dim found As Boolean, FoundStart As Boolean, FoundEnd As Boolean
            Dim WaterTableVertexInSlope() As Boolean = Nothing

            If aWaterTable.Polyline.nVertex > 0 Then
                ' The upper bound nVertex gives nVertex+1 slots; the loops below never read the
                ' last one.
                ReDim WaterTableVertexInSlope(aWaterTable.Polyline.nVertex)
                For i = 0 To aWaterTable.Polyline.nVertex - 1
                    Dim RegionIndex As Integer = -1, RegionFaceIndex As Integer = -1
                    Dim InsideHole As Boolean = False
                    Dim OnBoundary As Boolean = False
                    ' Each vertex is tested after lowering it by sngRapidDrawDownDistance. A
                    ' vertex is flagged when PointInsideRegions returns False, and any flag sets
                    ' found.
                    If PointInsideRegions(systemType, RegionInfoList, aWaterTable.Polyline.pVertex(i).X, aWaterTable.Polyline.pVertex(i).Y - sngRapidDrawDownDistance, RegionIndex, RegionFaceIndex, InsideHole, OnBoundary) Then
                        WaterTableVertexInSlope(i) = False
                    Else
                        WaterTableVertexInSlope(i) = True
                        found = True
                    End If
                Next
            End If

            If aWaterTable.Polyline.nVertex > 0 Then
                If found Then
                    ' The loop stops at nVertex-2 because each step also reads vertex i+1.
                    For i = 0 To aWaterTable.Polyline.nVertex - 2
                        If WaterTableVertexInSlope(i) Then
                            If Not FoundStart Then 'Found start point
                                FoundStart = True
                                SideStartPointID = i
                                'if the number of the vertices is equal to 2 and they are on the ground surface then only 1 edge is found
                                If aWaterTable.Polyline.nVertex = 2 Then
                                    FoundEnd = True
                                    SideEndPointID = i + 1
                                End If
                            Else 'Found start point before
                                ' A run started earlier ends at the first unflagged vertex after
                                ' it, or at the last vertex when that one is flagged.
                                If FoundStart AndAlso Not WaterTableVertexInSlope(i + 1) Then
                                    FoundEnd = True
                                    SideEndPointID = i + 1
                                ElseIf FoundStart AndAlso WaterTableVertexInSlope(i + 1) AndAlso i + 1 = aWaterTable.Polyline.nVertex - 1 Then
                                    FoundEnd = True
                                    SideEndPointID = i + 1
                                End If
                            End If

                        Else 'NOT WaterTableVertexInSlope(i)
                            ' Reached when the run started at the flagged vertex i-1 and vertex i
                            ' is unflagged, so the piece ends at i.
                            If FoundStart Then
                                FoundEnd = True
                                SideEndPointID = i
                            ElseIf Not FoundStart AndAlso WaterTableVertexInSlope(i + 1) Then
                                FoundStart = True
                                SideStartPointID = i
                                If i + 1 = aWaterTable.Polyline.nVertex - 1 Then
                                    FoundEnd = True
                                    SideEndPointID = i + 1
                                End If
                            End If
                        End If

                        ' Example: flags T,T,F,F,T give pieces 0..2 (found at i=1) and 3..4 (found
                        ' at i=3).
                        If FoundStart And FoundEnd Then
                            'find the upper polygon between the water table and ground surface.
                            Dim pppList As New System.Collections.ArrayList
                            'for each edge, find out the polygon 
                            GetOnePolygonAboveGroundSurfaceAndBelowWaterTable(SlopeLimit, EdgeList, GroundSurfaceEdgeList, aWaterTable, pppList, WaterTableVertexInSlope(SideStartPointID), WaterTableVertexInSlope(SideEndPointID), SideStartPointID, SideEndPointID, sngRapidDrawDownDistance)
                            ppList.Add(pppList)
                            FoundEnd = False
                            ' When the next vertex is flagged, this piece's end vertex also starts
                            ' the next piece.
                            If WaterTableVertexInSlope(i + 1) Then
                                FoundStart = True
                                SideStartPointID = SideEndPointID
                                'In this situation, there is only one polygon.
                                If i = 1 AndAlso aWaterTable.Polyline.nVertex = 3 Then
                                    If WaterTableVertexInSlope(0) AndAlso Not WaterTableVertexInSlope(1) AndAlso WaterTableVertexInSlope(2) Then
                                        SideStartPointID = 1
                                        SideEndPointID = 2
                                        pppList = New System.Collections.ArrayList
                                        GetOnePolygonAboveGroundSurfaceAndBelowWaterTable(SlopeLimit, EdgeList, GroundSurfaceEdgeList, aWaterTable, pppList, WaterTableVertexInSlope(SideStartPointID), WaterTableVertexInSlope(SideEndPointID), SideStartPointID, SideEndPointID, sngRapidDrawDownDistance)
                                        ppList.Add(pppList)
                                    End If
                                End If
                            Else
                                FoundStart = False
                            End If
                        End If
                    Next
                End If
            End If
        End Sub
#End Region


    End Class

End Namespace
