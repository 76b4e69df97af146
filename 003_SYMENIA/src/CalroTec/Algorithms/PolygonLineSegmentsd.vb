' Collects 2D or 3D line segments and turns them into shapes in two independent ways.
' SortLineSegmentsIntoPolygons chains segments whose endpoints match exactly in X and Y into open
' polylines and closed loops, ignoring crossings. FindPolygons builds a planar graph instead:
' findIntersections records interior crossings, findNodes merges endpoints and crossings into
' shared graph nodes per segment, findConnections links consecutive nodes along each segment, and
' findPolys searches cycles around each edge with PathFinderd. Those four steps must run in that
' order, because each reads the Shared fields the previous one fills. All state is Shared, so
' every instance works on one segment list, and constructing an instance clears it.
Imports SYMENIA.CalroTec.Geometry

Namespace CalroTec.Algorithms
Public Class PolygonLineSegmentsd

    Private Class LineSegment
        Public endpoints As Vector3d()
        Public pathnodes As List(Of PathFinderd.Node)

        Public Sub New(p0 As Vector3d, p1 As Vector3d)
            ReDim endpoints(1)
            endpoints(0) = p0
            endpoints(1) = p1
            pathnodes = New List(Of PathFinderd.Node)
        End Sub
    End Class

    ''' <summary>
    ''' Shared by all instances. Every graph step indexes segments by their position in this list,
    ''' so the order of Add calls fixes the segment numbers.
    ''' </summary>
    Private Shared _lineSegments As New List(Of LineSegment)
    ''' <summary>
    ''' Rebuilt by findIntersections on each FindPolygons call. Only crossings away from every
    ''' endpoint are stored, so segments that merely touch leave Nothing here.
    ''' </summary>
    Private Shared _segmentIntersections(,) As Vector2d 'first dimension line #, 2nd dimension intersecting line #.  Empty entries (null) if no intersection.
    ''' <summary>
    ''' Index i matches _lineSegments index i. One node object can appear in several of these lists,
    ''' and that shared object is what joins segments into one graph.
    ''' </summary>
    Private Shared _segmentNodes As New List(Of List(Of PathFinderd.Node)) 'segment, node
    Private Shared _workingNode1 As PathFinderd.Node = Nothing
    Private Shared _workingNode2 As PathFinderd.Node = Nothing
    ''' <summary>
    ''' Deduplicated by exact X,Y equality in findNodes. containingPoly hands a copy of this list to
    ''' PathFinderd.
    ''' </summary>
    Private Shared _graphNodes As New List(Of PathFinderd.Node)
    ''' <summary>
    ''' Each entry is one cycle kept by findPolys, stored as the node sequence returned by
    ''' PathFinderd.dijkstra.
    ''' </summary>
    Private Shared _polySet As New List(Of List(Of PathFinderd.Node))

    Public Sub New()
        ' Clears the Shared list, so a second instance wipes the segments added through the first.
        _lineSegments.Clear()
    End Sub

    Public Sub Add(x0 As Double, y0 As Double, x1 As Double, y1 As Double)
        ' The 2D overload sets Z to 0 on both ends.
        Add(x0, y0, 0, x1, y1, 0)
    End Sub

    ''' <summary>
    ''' All overloads end here. Endpoints are stored as given, with no check for zero length or
    ''' duplicates.
    ''' </summary>
    Public Sub Add(x0 As Double, y0 As Double, z0 As Double, x1 As Double, y1 As Double, z1 As Double)
        _lineSegments.Add(New LineSegment(New Vector3d(x0, y0, z0), New Vector3d(x1, y1, z1)))
    End Sub

    Public Sub Add(p0 As Vector2d, p1 As Vector2d)
        Add(p0.X, p0.Y, p1.X, p1.Y)
    End Sub

    Public Sub Add(p0 As Vector3d, p1 As Vector3d)
        Add(p0.X, p0.Y, p0.Z, p1.X, p1.Y, p1.Z)
    End Sub

    Public Sub Add(p0 As Vec3, p1 As Vec3)
        Add(p0.X, p0.Y, p0.Z, p1.X, p1.Y, p1.Z)
    End Sub

    ''' <summary>
    ''' Counts how many non-degenerate segments have an endpoint exactly at (x, y), comparing X and
    ''' Y only; true means exactly one, a dangling end. Example: segments (0,0)-(1,0) and
    ''' (1,0)-(1,1) give a count of 2 at (1,0), so false, and 1 at (0,0), so true. A segment of zero
    ''' XY length is skipped even if it lies on the point.
    ''' </summary>
    Public Function IsSingular(x As Double, y As Double) As Boolean
        Dim cnt As Integer = 0
        For i = 0 To _lineSegments.Count - 1
            If _lineSegments.Item(i).endpoints(0).X = _lineSegments.Item(i).endpoints(1).X AndAlso _lineSegments.Item(i).endpoints(0).Y = _lineSegments.Item(i).endpoints(1).Y Then
                'zero length line segment, don't count
            Else
                If _lineSegments.Item(i).endpoints(0).X = x AndAlso _lineSegments.Item(i).endpoints(0).Y = y Then
                    cnt += 1
                End If
                If _lineSegments.Item(i).endpoints(1).X = x AndAlso _lineSegments.Item(i).endpoints(1).Y = y Then
                    cnt += 1
                End If
            End If
        Next
        Return cnt = 1
    End Function

    Public Function IsSingular(p As Vector3d) As Boolean
        Return IsSingular(p.X, p.Y)
    End Function

    ''' <summary>
    ''' Greedily chains segments into polylines. It starts from the first remaining segment, then
    ''' keeps extending at the tail and the head with any segment sharing an exact X,Y endpoint,
    ''' until a pass adds nothing. A chain whose first and last points coincide goes to polys,
    ''' anything else to lines. Both ByRef lists are created if Nothing and cleared otherwise.
    ''' Segments are copied first, so _lineSegments is left intact.
    ''' </summary>
    Public Sub SortLineSegmentsIntoPolygons(ByRef polys As List(Of Polygon3d), ByRef lines As List(Of Polygon3d))
        If polys Is Nothing Then
            polys = New List(Of Polygon3d)
        Else
            polys.Clear()
        End If
        If lines Is Nothing Then
            lines = New List(Of Polygon3d)
        Else
            lines.Clear()
        End If
        Dim lineSegs As New List(Of LineSegment)
        For Each ls As LineSegment In _lineSegments
            lineSegs.Add(New LineSegment(ls.endpoints(0), ls.endpoints(1)))
        Next

        Do While lineSegs.Count > 0
            Dim poly As New Polygon3d
            If lineSegs.Count > 0 Then
                ' Orients the seed segment so the endpoint with the smaller X comes first; on a
                ' tie endpoint 0 stays first.
                If lineSegs.Item(0).endpoints(0).X <= lineSegs.Item(0).endpoints(1).X Then
                    poly.Add(New Vector3d(lineSegs.Item(0).endpoints(0)))
                    poly.Add(New Vector3d(lineSegs.Item(0).endpoints(1)))
                    lineSegs.RemoveAt(0)
                Else
                    poly.Add(New Vector3d(lineSegs.Item(0).endpoints(1)))
                    poly.Add(New Vector3d(lineSegs.Item(0).endpoints(0)))
                    lineSegs.RemoveAt(0)
                End If
            End If
            Dim foundInter As Boolean = True
            ' poly always has at least two points here, so Count - 2 and Item(1) below are valid.
            Do While lineSegs.Count > 0 AndAlso foundInter <> False
                foundInter = False
                For i = 0 To lineSegs.Count - 1
                    ' Tail extension: a segment starting or ending at the last point contributes
                    ' its other end.
                    If lineSegs.Item(i).endpoints(0).X = poly.Item(poly.Count - 1).X AndAlso lineSegs.Item(i).endpoints(0).Y = poly.Item(poly.Count - 1).Y Then
                        ' A segment that just retraces the last edge is a duplicate. It is removed
                        ' without extending the chain, and it does not set foundInter.
                        If lineSegs.Item(i).endpoints(1).X = poly.Item(poly.Count - 2).X AndAlso lineSegs.Item(i).endpoints(1).Y = poly.Item(poly.Count - 2).Y Then
                            lineSegs.RemoveAt(i)
                            Exit For
                        End If
                        poly.Add(New Vector3d(lineSegs.Item(i).endpoints(1)))
                        lineSegs.RemoveAt(i)
                        foundInter = True
                        Exit For
                    ElseIf lineSegs.Item(i).endpoints(1).X = poly.Item(poly.Count - 1).X AndAlso lineSegs.Item(i).endpoints(1).Y = poly.Item(poly.Count - 1).Y Then
                        If lineSegs.Item(i).endpoints(0).X = poly.Item(poly.Count - 2).X AndAlso lineSegs.Item(i).endpoints(0).Y = poly.Item(poly.Count - 2).Y Then
                            lineSegs.RemoveAt(i)
                            Exit For
                        End If
                        poly.Add(New Vector3d(lineSegs.Item(i).endpoints(0)))
                        lineSegs.RemoveAt(i)
                        foundInter = True
                        Exit For
                    End If
                Next
                ' Head extension mirrors the tail pass, inserting at index 0. It runs even after
                ' the tail pass extended, so one pass can grow both ends.
                For i = 0 To lineSegs.Count - 1
                    If lineSegs.Item(i).endpoints(0).X = poly.Item(0).X AndAlso lineSegs.Item(i).endpoints(0).Y = poly.Item(0).Y Then
                        If lineSegs.Item(i).endpoints(1).X = poly.Item(1).X AndAlso lineSegs.Item(i).endpoints(1).Y = poly.Item(1).Y Then
                            lineSegs.RemoveAt(i)
                            Exit For
                        End If
                        poly.Insert(0, New Vector3d(lineSegs.Item(i).endpoints(1)))
                        lineSegs.RemoveAt(i)
                        foundInter = True
                        Exit For
                    ElseIf lineSegs.Item(i).endpoints(1).X = poly.Item(0).X AndAlso lineSegs.Item(i).endpoints(1).Y = poly.Item(0).Y Then
                        If lineSegs.Item(i).endpoints(0).X = poly.Item(1).X AndAlso lineSegs.Item(i).endpoints(0).Y = poly.Item(1).Y Then
                            lineSegs.RemoveAt(i)
                            Exit For
                        End If
                        poly.Insert(0, New Vector3d(lineSegs.Item(i).endpoints(0)))
                        lineSegs.RemoveAt(i)
                        foundInter = True
                        Exit For
                    End If
                Next
            Loop
            ' The closure test uses exact X,Y equality and ignores Z. Example:
            ' (0,0)->(1,0)->(1,1)->(0,0) closes and goes to polys.
            If poly.Item(0).X = poly.Item(poly.Count - 1).X AndAlso poly.Item(0).Y = poly.Item(poly.Count - 1).Y Then
                polys.Add(poly)
            Else
                lines.Add(poly)
            End If
        Loop
    End Sub

    ''' <summary>
    ''' Repeated calls rebuild intersections, nodes and cycles from the current segment list. Each
    ''' cycle's node coordinates are then copied into a Polygon2d.
    ''' </summary>
    Public Function FindPolygons() As List(Of Polygon2d)
        findIntersections()
        findNodes()
        findConnections()
        findPolys()
        Dim result As New List(Of Polygon2d)
        For Each polySegs In _polySet
            If polySegs IsNot Nothing Then
                Dim p As New Polygon2d
                For Each pn As PathFinderd.Node In polySegs
                    p.Add(New Vector2d(pn.X, pn.Y))
                Next
                result.Add(p)
            End If
        Next

        Return result
    End Function

    Private Sub findIntersections()
        ' Fills every ordered pair (i, j), in both directions, with a crossing point or Nothing.
        ' The diagonal is always Nothing.
        ReDim _segmentIntersections(_lineSegments.Count - 1, _lineSegments.Count - 1)
        For i = 0 To _lineSegments.Count - 1
            For j = 0 To _lineSegments.Count - 1
                If i <> j Then
                    Dim x As Double = 0, y As Double = 0
                    Dim isEnd As Boolean = False
                    ' Only a proper crossing is kept. A hit that snapped to any endpoint of either
                    ' segment sets isEnd and is stored as Nothing, so segments joined end to end
                    ' are linked only through shared endpoints in findNodes.
                    If LineLine2DIntersected(_lineSegments.Item(i).endpoints(0).X,
                                        _lineSegments.Item(i).endpoints(0).Y,
                                        _lineSegments.Item(i).endpoints(1).X,
                                        _lineSegments.Item(i).endpoints(1).Y,
                                        _lineSegments.Item(j).endpoints(0).X,
                                        _lineSegments.Item(j).endpoints(0).Y,
                                        _lineSegments.Item(j).endpoints(1).X,
                                        _lineSegments.Item(j).endpoints(1).Y,
                                        x, y, isEnd) AndAlso isEnd = False Then
                        _segmentIntersections(i, j) = New Vector2d(x, y)
                    Else
                        _segmentIntersections(i, j) = Nothing
                    End If
                Else
                    _segmentIntersections(i, j) = Nothing
                End If
            Next
        Next
    End Sub

    Private Function LineLine2DIntersected(x1 As Double, y1 As Double, x2 As Double, y2 As Double, x3 As Double, y3 As Double, x4 As Double, y4 As Double, Optional ByRef x As Double = 0, Optional ByRef y As Double = 0, Optional ByRef isEndPoint As Boolean = False) As Boolean
        ' denum is the 2D cross product of the two direction vectors. A value near zero means
        ' parallel or collinear segments, which are reported as no intersection.
        Dim denum As Double = (y4 - y3) * (x2 - x1) - (x4 - x3) * (y2 - y1)

        If Math.Abs(denum) < 0.0000000001 Then
            Return False
        End If

        ' Ua and Ub are the crossing's parameters along segment 1 and segment 2, 0 at the first
        ' endpoint and 1 at the second. Example: (0,0)-(2,0) with (1,-1)-(1,1) gives denum 4, Ua
        ' 0.5, Ub 0.5 and the point (1,0).
        Dim Ua As Double = ((x4 - x3) * (y1 - y3) - (y4 - y3) * (x1 - x3)) / denum
        Dim Ub As Double = ((x2 - x1) * (y1 - y3) - (y2 - y1) * (x1 - x3)) / denum

        x = x1 + Ua * (x2 - x1)
        y = y1 + Ua * (y2 - y1)

        ' A point within 0.0044 in both X and Y of an endpoint is snapped exactly onto it, and a
        ' later check wins if several match. isEndPoint is only ever set to True, so callers must
        ' pass False in.
        If IsEqual(x, y, x1, y1, 0.0044) Then
            x = x1
            y = y1
            isEndPoint = True
        End If

        If IsEqual(x, y, x2, y2, 0.0044) Then
            x = x2
            y = y2
            isEndPoint = True
        End If

        If IsEqual(x, y, x3, y3, 0.0044) Then
            x = x3
            y = y3
            isEndPoint = True
        End If

        If IsEqual(x, y, x4, y4, 0.0044) Then
            x = x4
            y = y4
            isEndPoint = True
        End If

        'note, if the intersection point is the endpoint of a segment, then we are saying, yes...it is on the segment
        If Ua >= -0.001 And Ua <= 1.001 And Ub >= -0.001 And Ub <= 1.001 Then
            ' The 0.001 margin on both parameters accepts crossings slightly beyond either end, so
            ' near-misses at endpoints still count as hits.
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Box test, not a distance: both axis differences must be strictly under the tolerance.
    ''' </summary>
    Private Function IsEqual(x0 As Double, y0 As Double, x1 As Double, y1 As Double, tolerance As Double) As Boolean
        If Math.Abs(x0 - x1) < tolerance AndAlso Math.Abs(y0 - y1) < tolerance Then
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Gives every segment a list of graph nodes: its two endpoints and its stored crossings. Any
    ''' existing node with exactly equal X and Y is reused, so segments sharing a point share one
    ''' node object.
    ''' </summary>
    Private Sub findNodes()
        _graphNodes.Clear()
        _segmentNodes.Clear()
        For i = 0 To _lineSegments.Count - 1
            _segmentNodes.Add(New List(Of PathFinderd.Node))
        Next
        For i = 0 To _lineSegments.Count - 1
            Dim ls As LineSegment = _lineSegments.Item(i)
            Dim N As PathFinderd.Node = Nothing
            For j = 0 To _graphNodes.Count - 1
                Dim graphNode As PathFinderd.Node = _graphNodes.Item(j)
                If graphNode.X = ls.endpoints(0).X AndAlso graphNode.Y = ls.endpoints(0).Y Then
                    N = graphNode
                    Exit For
                End If
            Next
            If N Is Nothing Then
                N = New PathFinderd.Node(ls.endpoints(0).X, ls.endpoints(0).Y)
                _graphNodes.Add(N)
            End If
            ' Each segment's list holds its crossings with lower-index segments, then endpoint 0,
            ' endpoint 1 and its crossings with higher-index segments. findConnections sorts them
            ' by distance from endpoint 0 and links consecutive entries.
            _segmentNodes(i).Add(N)
            If _workingNode1 IsNot Nothing AndAlso N.X = _workingNode1.X AndAlso N.Y = _workingNode1.Y Then
                _workingNode1 = N
            End If
            If _workingNode2 IsNot Nothing AndAlso N.X = _workingNode2.X AndAlso N.Y = _workingNode2.Y Then
                _workingNode2 = N
            End If
            N = Nothing
            For j = 0 To _graphNodes.Count - 1
                Dim graphNode As PathFinderd.Node = _graphNodes.Item(j)
                If graphNode.X = ls.endpoints(1).X AndAlso graphNode.Y = ls.endpoints(1).Y Then
                    N = graphNode
                    Exit For
                End If
            Next
            If N Is Nothing Then
                N = New PathFinderd.Node(ls.endpoints(1).X, ls.endpoints(1).Y)
                _graphNodes.Add(N)
            End If
            _segmentNodes(i).Add(N)
            If _workingNode1 IsNot Nothing AndAlso N.X = _workingNode1.X AndAlso N.Y = _workingNode1.Y Then
                _workingNode1 = N
            End If
            If _workingNode2 IsNot Nothing AndAlso N.X = _workingNode2.X AndAlso N.Y = _workingNode2.Y Then
                _workingNode2 = N
            End If
            ' Starting at j = i visits each unordered pair once. The crossing is added to both
            ' segments' lists, so the (j, i) entry is never read here.
            For j = i To _lineSegments.Count - 1
                Dim ls2 As LineSegment = _lineSegments.Item(j)
                If _segmentIntersections(i, j) IsNot Nothing Then 'intersect
                    N = Nothing
                    For k = 0 To _graphNodes.Count - 1
                        Dim graphNode As PathFinderd.Node = _graphNodes.Item(k)
                        ' Crossings are looked up by exact equality too, so a crossing that equals
                        ' an earlier point reuses that node.
                        If graphNode.X = _segmentIntersections(i, j).X AndAlso graphNode.Y = _segmentIntersections(i, j).Y Then
                            N = graphNode
                            Exit For
                        End If
                    Next
                    If N Is Nothing Then
                        N = New PathFinderd.Node(_segmentIntersections(i, j).X, _segmentIntersections(i, j).Y)
                        _graphNodes.Add(N)
                    End If
                    If _workingNode1 IsNot Nothing AndAlso N.X = _workingNode1.X AndAlso N.Y = _workingNode1.Y Then
                        _workingNode1 = N
                    End If
                    If _workingNode2 IsNot Nothing AndAlso N.X = _workingNode2.X AndAlso N.Y = _workingNode2.Y Then
                        _workingNode2 = N
                    End If
                    _segmentNodes(i).Add(N)
                    _segmentNodes(j).Add(N)
                End If
            Next
        Next
    End Sub

    Private Sub findConnections()
        For i = 0 To _segmentNodes.Count - 1
            ' Sorting by squared distance from endpoint 0 orders the nodes along the segment, so
            ' linking neighbours splits it into edges between successive points. Example:
            ' (0,0)-(2,0) crossed at (1,0) sorts to (0,0), (1,0), (2,0) with keys 0, 1, 4, giving
            ' edges (0,0)-(1,0) and (1,0)-(2,0).
            Dim nodes As List(Of PathFinderd.Node) = _segmentNodes(i).OrderBy(Function(nd) (nd.X - _lineSegments(i).endpoints(0).X) ^ 2 + (nd.Y - _lineSegments(i).endpoints(0).Y) ^ 2).ToList()
            For j = 0 To nodes.Count - 2
                nodes.Item(j).connectBoth(nodes.Item(j + 1))
            Next
        Next
    End Sub

    ''' <summary>
    ''' Handles each linked pair of nodes once in each direction. The edge is removed,
    ''' containingPoly looks for a route back around it that encloses a probe point beside the edge,
    ''' and the edge is then restored. The graph's links therefore end as they began.
    ''' </summary>
    Private Sub findPolys()
        'polynodes
        Dim cnt As Integer = 0
        _polySet.Clear()
        Dim i As Integer = 0
        Do While i < _graphNodes.Count
            Dim n As PathFinderd.Node = _graphNodes.Item(i)
            i += 1
            Dim j As Integer = 0
            Do While j < _graphNodes.Count
                Dim n2 As PathFinderd.Node = _graphNodes.Item(j)
                j += 1
                If n.connectedTo(n2) Then
                    n.links.RemoveAt(n.indexOf(n2))
                    n2.links.RemoveAt(n2.indexOf(n))
                    ' The probe is the edge midpoint shifted 0.002 in +X. cnt never changes in
                    ' this method, so it adds nothing.
                    Dim x As Double = (n.X + n2.X) / 2 + 0.002
                    Dim y As Double = (n.Y + n2.Y) / 2
                    Dim npoly As List(Of PathFinderd.Node) = containingPoly(n, n2, x + cnt, y)
                    ' Cycles of two or fewer nodes are ignored. A new cycle is dropped when every
                    ' one of its points, by exact X,Y, already occurs in one stored polygon. A
                    ' cycle found again from another edge, in any rotation or direction, is
                    ' therefore kept once.
                    If npoly IsNot Nothing AndAlso npoly.Count > 2 Then
                        Dim foundIt As Boolean = False
                        For Each poly As List(Of PathFinderd.Node) In _polySet
                            Dim foundIt2 As Boolean = True
                            For Each pt As PathFinderd.Node In npoly
                                Dim foundIt3 As Boolean = False
                                For Each pt2 As PathFinderd.Node In poly
                                    If pt.X = pt2.X AndAlso pt.Y = pt2.Y Then
                                        foundIt3 = True
                                        Exit For
                                    End If
                                Next
                                If foundIt3 = False Then
                                    foundIt2 = False
                                    Exit For
                                End If
                            Next
                            If foundIt2 = True Then
                                foundIt = True
                                Exit For
                            End If
                        Next
                        If foundIt = False Then
                            _polySet.Add(npoly)
                        End If
                    End If
                    ' Restores the edge removed above before the next pair is examined.
                    n.connectBoth(n2)
                End If
            Loop
        Loop
    End Sub

    ''' <summary>
    ''' Asks PathFinderd for a shortest path from node1 to node2 over the current links, with the
    ''' node1-node2 edge already removed by findPolys. If (x, y) is inside that path's polygon or
    ''' within 0.0005 of its boundary, the path is returned. Otherwise the path's first edge is cut
    ''' and the search repeats. Each level cuts one more edge and restores it after the recursive
    ''' call returns. Nothing is returned once the path has one node or fewer.
    ''' </summary>
    Private Function containingPoly(node1 As PathFinderd.Node, node2 As PathFinderd.Node, x As Double, y As Double) As List(Of PathFinderd.Node)
        Dim g As List(Of PathFinderd.Node) = New List(Of PathFinderd.Node)(_graphNodes)
        Dim pf As New PathFinderd(g)
        Dim path As List(Of PathFinderd.Node) = pf.dijkstra(node1, node2)
        Dim testPoly As New Polygon2d
        For Each n As PathFinderd.Node In path
            testPoly.Add(New Vector2d(n.X, n.Y))
        Next
        If testPoly.PointInsidePolygon(x, y) OrElse testPoly.PointOnPolygonBoundary(x, y, 0.0005) Then
            Return path
        Else
            If path.Count > 1 Then
                Dim n1 As PathFinderd.Node = path.Item(0)
                Dim n2 As PathFinderd.Node = path.Item(1)
                n1.links.RemoveAt(n1.indexOf(n2))
                n2.links.RemoveAt(n2.indexOf(n1))
                path = containingPoly(node1, node2, x, y)
                n1.connectBoth(n2)
                Return path
            Else
                Return Nothing
            End If
        End If
    End Function
End Class
End Namespace
