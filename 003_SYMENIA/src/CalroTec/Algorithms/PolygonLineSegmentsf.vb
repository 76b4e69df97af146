Imports SYMENIA.CalroTec.Geometry

Namespace CalroTec.Algorithms
''' <summary>
''' Joins loose segments into closed outlines and open lines, and finds enclosed areas where
''' segments cross. Every field below is Shared, so all instances work on the same segment list and
''' graph.
''' </summary>
Public Class PolygonLineSegmentsf
    Private Class LineSegment
        Public endpoints() As Geometry.Vector3f ' p[0], p[1]
        Public pathnodes As List(Of PathFinderf.Node) ' 0: endpoints[0], 1: pathnodes[1]..., n-2: pathnodes[n-2], n-1: endpoints[1]
        Public Sub New(p0 As Vector3f, p1 As Vector3f)
            ReDim endpoints(1)
            endpoints(0) = p0
            endpoints(1) = p1
            pathnodes = New List(Of PathFinderf.Node)
        End Sub
    End Class
    ''' <summary>
    ''' Shared state: a call on one instance reads and overwrites what the previous call on any
    ''' instance left here.
    ''' </summary>
    Private Shared _lineSegments As New List(Of LineSegment)
    Private Shared _segmentIntersections(,) As Vector2f ' intersection of segment i with segment j
    Private Shared _segmentNodes As New List(Of List(Of PathFinderf.Node))
    Private Shared _workingNode1 As PathFinderf.Node = Nothing ' The nodes are destroyed during the analysis in the PathFinder
    Private Shared _workingNode2 As PathFinderf.Node = Nothing ' Node1 and Node2 are current copies for the shortest path call.
    Private Shared _graphNodes As New List(Of PathFinderf.Node)
    Private Shared _polySet As New List(Of List(Of PathFinderf.Node))

    ''' <summary>
    ''' Because _lineSegments is Shared, constructing a new instance also clears segments added
    ''' through every earlier instance.
    ''' </summary>
    Public Sub New()
        Call _lineSegments.Clear()
    End Sub

    ''' <summary>
    ''' Adds a line segment to the current set. Create a set object for each polygons.
    ''' </summary>
    Public Sub Add(x0 As Single, y0 As Single, x1 As Single, y1 As Single)
        Call Add(x0, y0, 0, x1, y1, 0)
    End Sub
    ''' <summary>
    ''' Z is stored, but IsSingular, SortLineSegmentsIntoPolygons and FindPolygons compare only X
    ''' and Y.
    ''' </summary>
    Public Sub Add(x0 As Single, y0 As Single, z0 As Single, x1 As Single, y1 As Single, z1 As Single)
        Call _lineSegments.Add(New LineSegment(New Vector3f(x0, y0, z0), New Vector3f(x1, y1, z1)))
    End Sub
    Public Sub Add(p0 As Vector2f, p1 As Vector2f)
        Call Add(p0.X, p0.Y, p1.X, p1.Y)
    End Sub
    Public Sub Add(p0 As Vector3f, p1 As Vector3f)
        Call Add(p0.X, p0.Y, p0.Z, p1.X, p1.Y, p1.Z)
    End Sub

    ''' <summary>
    ''' Determines if an end point is used by exactly one non-degenerate segment.
    ''' </summary>
    Public Function IsSingular(x As Single, y As Single) As Boolean
        ' Matching uses exact Single equality on X and Y, with no tolerance. A point shared by two
        ' segments counts 2 and returns False; an unused point returns False.
        Dim count As Integer = 0
        For i As Integer = 0 To _lineSegments.Count - 1
            'If something connected to itself, omit it.
            If _lineSegments(i).endpoints(0).X = _lineSegments(i).endpoints(1).X AndAlso
                _lineSegments(i).endpoints(0).Y = _lineSegments(i).endpoints(1).Y Then
                Continue For ' line segment is singular, so ignore.
            End If
            If _lineSegments(i).endpoints(0).X = x AndAlso _lineSegments(i).endpoints(0).Y = y Then
                count += 1
            End If
            If _lineSegments(i).endpoints(1).X = x AndAlso _lineSegments(i).endpoints(1).Y = y Then
                count += 1
            End If
        Next
        Return count = 1
    End Function

    ''' <summary>
    ''' Determines if an end point is used by exactly one non-degenerate segment.
    ''' </summary>
    Public Function IsSingular(p As Vector3f) As Boolean
        Return IsSingular(p.X, p.Y)
    End Function

    ''' <summary>
    ''' This gathers all the segments into polygonal loops for as many loops that can be found.
    ''' </summary>
    Public Sub SortLineSegmentsIntoPolygons(ByRef polys As List(Of Geometry.Polygon3f), ByRef lines As List(Of Geometry.Polygon3f))
        ' polys and lines are ByRef, so a list created here when Nothing is passed is handed back
        ' to the caller.
        If polys Is Nothing Then
            polys = New List(Of Polygon3f)()
        Else
            polys.Clear()
        End If
        If lines Is Nothing Then
            lines = New List(Of Polygon3f)()
        Else
            lines.Clear()
        End If

        ' Works on copies so _lineSegments stays intact for later calls and for FindPolygons.
        Dim segmentlist As New List(Of LineSegment)
        For Each linesegment As LineSegment In _lineSegments
            segmentlist.Add(New LineSegment(linesegment.endpoints(0), linesegment.endpoints(1)))
        Next

        ' Example: (0,0)-(1,0), (1,0)-(1,1), (1,1)-(0,0) becomes (1,1),(0,0),(1,0),(1,1). The
        ' first and last points match, so it goes to polys.
        While segmentlist.Count > 0

            Dim poly3f As New Polygon3f()
            If segmentlist.Count > 0 Then
                ' The first segment is oriented so its lower-X end comes first.
                If segmentlist(0).endpoints(0).X <= segmentlist(0).endpoints(1).X Then
                    poly3f.Add(New Vector3f(segmentlist(0).endpoints(0)))
                    poly3f.Add(New Vector3f(segmentlist(0).endpoints(1)))
                    segmentlist.RemoveAt(0)
                Else
                    poly3f.Add(New Vector3f(segmentlist(0).endpoints(1)))
                    poly3f.Add(New Vector3f(segmentlist(0).endpoints(0)))
                    segmentlist.RemoveAt(0)
                End If
            End If

            Dim change As Boolean = True
            ' Repeats until a full pass neither appends nor prepends. Each pass attaches at most
            ' one segment to each end.
            While segmentlist.Count > 0 AndAlso change <> False
                change = False
                'first, find the segments that 'belong' to the end of the current polygon
                For i As Integer = 0 To segmentlist.Count - 1

                    ' poly3f always has at least two points here, so Count - 2 is a valid index.
                    If segmentlist(i).endpoints(0).X = poly3f(poly3f.Count - 1).X AndAlso segmentlist(i).endpoints(0).Y = poly3f(poly3f.Count - 1).Y Then 'the ends meet up
                        If segmentlist(i).endpoints(1).X = poly3f(poly3f.Count - 2).X AndAlso segmentlist(i).endpoints(1).Y = poly3f(poly3f.Count - 2).Y Then
                            'if our next point is where we just came from, remove the segment as it is going nowhere.
                            segmentlist.RemoveAt(i)
                            Exit For
                        Else
                            'everything is good, update the polygon
                            poly3f.Add(New Vector3f(segmentlist(i).endpoints(1)))
                            segmentlist.RemoveAt(i)
                            change = True
                            Exit For
                        End If
                    End If
                    If segmentlist(i).endpoints(1).X = poly3f(poly3f.Count - 1).X AndAlso segmentlist(i).endpoints(1).Y = poly3f(poly3f.Count - 1).Y Then 'the ends meet up
                        If segmentlist(i).endpoints(0).X = poly3f(poly3f.Count - 2).X AndAlso segmentlist(i).endpoints(0).Y = poly3f(poly3f.Count - 2).Y Then
                            'if our next point is where we just came from, remove the segment as it is going nowhere.
                            segmentlist.RemoveAt(i)
                            Exit For
                        Else
                            'everything is good, update the polygon
                            poly3f.Add(New Vector3f(segmentlist(i).endpoints(0)))
                            segmentlist.RemoveAt(i)
                            change = True
                            Exit For
                        End If
                    End If
                Next
                'now search for the segments that belong to the beginning of the polygon
                For i As Integer = 0 To segmentlist.Count - 1

                    ' Same test as above, against the first two points, so growth also happens
                    ' backwards from the start.
                    If segmentlist(i).endpoints(0).X = poly3f(0).X AndAlso segmentlist(i).endpoints(0).Y = poly3f(0).Y Then 'the ends meet up
                        If segmentlist(i).endpoints(1).X = poly3f(1).X AndAlso segmentlist(i).endpoints(1).Y = poly3f(1).Y Then
                            'if our next point is where we just came from, remove the segment as it is going nowhere.
                            segmentlist.RemoveAt(i)
                            Exit For
                        Else
                            'everything is good, update the polygon
                            poly3f.Insert(0, New Vector3f(segmentlist(i).endpoints(1)))
                            segmentlist.RemoveAt(i)
                            change = True
                            Exit For
                        End If
                    End If
                    If segmentlist(i).endpoints(1).X = poly3f(0).X AndAlso segmentlist(i).endpoints(1).Y = poly3f(0).Y Then 'the ends meet up
                        If segmentlist(i).endpoints(0).X = poly3f(1).X AndAlso segmentlist(i).endpoints(0).Y = poly3f(1).Y Then
                            'if our next point is where we just came from, remove the segment as it is going nowhere.
                            segmentlist.RemoveAt(i)
                            Exit For
                        Else
                            'everything is good, update the polygon
                            poly3f.Insert(0, New Vector3f(segmentlist(i).endpoints(0)))
                            segmentlist.RemoveAt(i)
                            change = True
                            Exit For
                        End If
                    End If
                Next
            End While

            '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
            ' This block identifies the current polygon set iteration.
            '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
            If poly3f(0).X = poly3f(poly3f.Count - 1).X AndAlso poly3f(0).Y = poly3f(poly3f.Count - 1).Y Then 'if the polygon finished and began at the same point
                ' A closed loop keeps its closing point at both ends, so n segments yield n + 1
                ' points.
                polys.Add(poly3f)
            Else
                lines.Add(poly3f)
            End If


        End While

    End Sub

    ''' <summary>
    ''' The steps must run in this order. Each reads the Shared state the previous one builds:
    ''' crossings, then nodes per segment, then links, then loops.
    ''' </summary>
    Public Function FindPolygons() As List(Of Polygon2f)

        findIntersections()
        findNodes()
        findConnections()
        findPolys()

        Dim polylist As New List(Of Polygon2f)
        For Each poly As List(Of PathFinderf.Node) In _polySet
            If poly Is Nothing = False Then
                Dim pp As New Polygon2f()
                For Each node As PathFinderf.Node In poly
                    pp.Add(New Vector2f(node.X, node.Y))
                Next
                polylist.Add(pp)
            End If
        Next

        Return polylist
    End Function

    Private Sub findIntersections()
        ' The matrix is resized to the current segment count on every call. Entry (i, j) holds the
        ' interior crossing of segments i and j. It is Nothing for i = j, for no crossing, and for
        ' a touch at an endpoint. Shared endpoints are merged later in findNodes instead.
        ReDim _segmentIntersections(_lineSegments.Count - 1, _lineSegments.Count - 1)

        For i As Integer = 0 To _lineSegments.Count - 1
            For j As Integer = 0 To _lineSegments.Count - 1
                If i <> j Then
                    Dim x As Single = 0
                    Dim y As Single = 0
                    Dim isEnd As Boolean = False

                    If LineLine2DIntersected(_lineSegments(i).endpoints(0).X, _lineSegments(i).endpoints(0).Y, _lineSegments(i).endpoints(1).X, _lineSegments(i).endpoints(1).Y,
                                             _lineSegments(j).endpoints(0).X, _lineSegments(j).endpoints(0).Y, _lineSegments(j).endpoints(1).X, _lineSegments(j).endpoints(1).Y,
                                             x, y, isEnd) Then

                        If isEnd = False Then 'we don't care if the intersection point is one of the segment end points
                            _segmentIntersections(i, j) = New Vector2f(x, y)
                        Else
                            _segmentIntersections(i, j) = Nothing
                        End If
                    Else
                        _segmentIntersections(i, j) = Nothing
                    End If

                Else
                    _segmentIntersections(i, j) = Nothing
                End If
            Next
        Next

    End Sub

    ''' <summary>
    ''' Intersects two 2D segments. Example: (0,0)-(2,0) against (1,-1)-(1,1) gives det = 4, xx1 =
    ''' xx2 = 0.5 and (x, y) = (1, 0). x and y are written even when False is returned.
    ''' </summary>
    Private Function LineLine2DIntersected(ByVal x1 As Single, ByVal y1 As Single,
                                           ByVal x2 As Single, ByVal y2 As Single,
                                           ByVal x3 As Single, ByVal y3 As Single,
                                           ByVal x4 As Single, ByVal y4 As Single,
                                           Optional ByRef x As Single = 0, Optional ByRef y As Single = 0,
                                           Optional ByRef isEndPoint As Boolean = False) As Boolean
        ' Return false if the lines don't intersect

        ' Line AB represented as a1x + b1y = c1
        ' Line CD represented as a2x + b2y = c2
        'a1 = y2 - y1 b1 = x1 - x2 c1 = a1 * x1 + b1 * y1
        'a2 = y4 - y3 b2 = x3 - x4 c2 = a2 * x3 + b2 * y3
        Dim det = ((y4 - y3) * (x2 - x1) - (x4 - x3) * (y2 - y1))
        ' The threshold is absolute, not scaled by segment length. Parallel and collinear
        ' overlapping segments both return False.
        If (Math.Abs(det) < 0.0000000001) Then
            ' The lines are parallel.
            Return False
        End If

        ' xx1 and xx2 are the positions of the crossing along the first and second segment. 0 is
        ' the start and 1 the end.
        Dim xx1 As Single = (((x4 - x3) * (y1 - y3) - (y4 - y3) * (x1 - x3)) / det)
        Dim xx2 As Single = (((x2 - x1) * (y1 - y3) - (y2 - y1) * (x1 - x3)) / det)
        x = x1 + xx1 * (x2 - x1)
        y = y1 + xx1 * (y2 - y1)

        ' A crossing within 0.0044 of an endpoint on both axes is snapped onto that endpoint. It
        ' is then reported as an endpoint touch.
        If IsEqual(x, y, x1, y1, 0.0044F) Then
            x = x1
            y = y1
            isEndPoint = True
        End If
        If IsEqual(x, y, x2, y2, 0.0044F) Then
            x = x2
            y = y2
            isEndPoint = True
        End If
        If IsEqual(x, y, x3, y3, 0.0044F) Then
            x = x3
            y = y3
            isEndPoint = True
        End If
        If IsEqual(x, y, x4, y4, 0.0044F) Then
            x = x4
            y = y4
            isEndPoint = True
        End If

        ' Is intersection point within either lines' bounds?
        If xx1 >= -0.001 And xx1 <= 1.001 And xx2 >= -0.001 And xx2 <= 1.001 Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Axis-aligned box test with strict less-than. A difference exactly equal to the tolerance is
    ''' not equal.
    ''' </summary>
    Private Function IsEqual(ByVal x0 As Single, ByVal y0 As Single, ByVal x1 As Single, ByVal y1 As Single, ByVal tolerance As Single) As Boolean
        If Math.Abs(x0 - x1) < tolerance AndAlso Math.Abs(y0 - y1) < tolerance Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Builds one graph node per distinct X,Y from the segment endpoints and crossings. Each
    ''' segment also gets a list of the nodes lying on it.
    ''' </summary>
    Private Sub findNodes()
        'first, initialize our node sets
        _graphNodes.Clear()
        _segmentNodes.Clear()
        For i As Integer = 0 To _lineSegments.Count - 1
            _segmentNodes.Add(New List(Of PathFinderf.Node))
        Next

        'for each segment
        For i As Integer = 0 To _lineSegments.Count - 1
            Dim tmplineSegment = _lineSegments(i)
            Dim newnode As PathFinderf.Node = Nothing

            ' For each endpoint, loop through the nodes of the graph looking for a node that matches it.
            ' If a node that matches this location is found in 'nodes', then set 'newnode' to that 'nodes' node.
            ' A new node is created if no node in the graph matched. The newly created node is assigned to 'newnode'.
            ' 'newnode' is then added to the end of the '_segmentNodes', then the code tests to see if it the new node is
            ' either 'node1' or 'node2' and if it is, it is assigned to the relevant global variable.
            For Each point As Vector3f In {tmplineSegment.endpoints(0), tmplineSegment.endpoints(1)}

                newnode = Nothing
                For Each _graphNode As PathFinderf.Node In _graphNodes
                    ' Nodes are merged only on exact X,Y equality. Points that differ by any
                    ' rounding become separate nodes.
                    If _graphNode.X = point.X AndAlso _graphNode.Y = point.Y Then
                        newnode = _graphNode
                        Exit For
                    End If
                Next
                If newnode Is Nothing Then
                    newnode = New PathFinderf.Node(point.X, point.Y)
                    _graphNodes.Add(newnode)
                End If
                ' Add new node at the end of the node list identified with _segmentNodes(i)
                _segmentNodes(i).Add(newnode)

                ' When a working node is set, it is replaced by the graph node at the same X,Y. It
                ' then refers to an instance inside _graphNodes.
                If _workingNode1 IsNot Nothing AndAlso newnode.X = _workingNode1.X AndAlso newnode.Y = _workingNode1.Y Then
                    ' We do not want to delete this node from the nodes of the graph.
                    _workingNode1 = newnode
                End If
                If _workingNode2 IsNot Nothing AndAlso newnode.X = _workingNode2.X AndAlso newnode.Y = _workingNode2.Y Then
                    ' We do not want to delete this node from the nodes of the graph.
                    _workingNode2 = newnode
                End If
            Next

            'for each other segment
            For j As Integer = i To _lineSegments.Count - 1
                ' j starts at i, so only entries with j >= i are read. The diagonal is always
                ' Nothing, and the (j, i) entries are never used here.
                Dim othertriangle = _lineSegments(j)

                If _segmentIntersections(i, j) IsNot Nothing Then
                    newnode = Nothing
                    ' Examine the nodes of the graph to see if a node's X,Y matches the point of intersection. 
                    ' If a node's location is the same as the point of intersection, set newnode to that node of the graph.
                    For Each _graphNode As PathFinderf.Node In _graphNodes
                        If _graphNode.X = _segmentIntersections(i, j).X AndAlso _graphNode.Y = _segmentIntersections(i, j).Y Then
                            newnode = _graphNode
                            Exit For
                        End If
                    Next
                    ' If newnode = nothing then create a new node for the graph having a location this of the point of intersection.
                    If newnode Is Nothing Then
                        ' Create a new node, if a node at this location doesn't already exist.
                        newnode = New PathFinderf.Node(_segmentIntersections(i, j).X, _segmentIntersections(i, j).Y)
                        _graphNodes.Add(newnode) 'add this new node to the nodes of the graph
                    End If

                    If _workingNode1 IsNot Nothing AndAlso newnode.X = _workingNode1.X AndAlso newnode.Y = _workingNode1.Y Then
                        ' We do not want to delete this node from the nodes of the graph.
                        _workingNode1 = newnode
                    End If

                    If _workingNode2 IsNot Nothing AndAlso newnode.X = _workingNode2.X AndAlso newnode.Y = _workingNode2.Y Then
                        ' We do not want to delete this node from the nodes of the graph.
                        _workingNode2 = newnode
                    End If


                    ' findConnections sorts each list by distance from endpoint 0, so the
                    ' nodes become adjacent in their order along the segment.
                    _segmentNodes(i).Add(newnode) 'add this new node to the node list for this segment
                    _segmentNodes(j).Add(newnode) 'add this new node to the node list for the other segment

                End If

            Next
        Next
    End Sub

    ''' <summary>
    ''' Links each node to the next one along its segment, in both directions. A list of n nodes
    ''' gives n - 1 links.
    ''' </summary>
    Private Sub findConnections()
        For t As Integer = 0 To _segmentNodes.Count - 1 ' Consider every line segment
            'we need to connect the pathnodes to their line segments

            Dim currentsegmentNodes = _segmentNodes(t).OrderBy(Function(nd) (nd.X - _lineSegments(t).endpoints(0).X) ^ 2 + (nd.Y - _lineSegments(t).endpoints(0).Y) ^ 2).ToList()
            ' The following for loop connects the nodes in order.
            For n As Integer = 0 To currentsegmentNodes.Count - 2 ' node indexing structure in segmentNodes
                currentsegmentNodes(n).connectBoth(currentsegmentNodes(n + 1)) ' Connect nodes together.
            Next

        Next 'for each Line Segment
    End Sub
    ''' <summary>
    ''' Each link is tested as the closing edge of a loop. It is cut, a path is searched between its
    ''' ends, and then it is restored.
    ''' </summary>
    Private Sub findPolys()
        Dim tmpCounter As Integer = 0

        'now for each node
        '	for each node linked to it...
        '		find the poly containing that link
        '		check to make sure it is not a subset of an existing poly
        '		delete the link (from these nodes to the other)
        Dim nodeindex As Integer = 0
        _polySet.Clear()
        While nodeindex < _graphNodes.Count
            Dim anode = _graphNodes(nodeindex)
            nodeindex += 1
            ' Every ordered pair of linked nodes is visited, so each link is tried once from each
            ' end.
            Dim linkindex As Integer = 0
            ' Identify an anode node from the graph
            While linkindex < _graphNodes.Count
                Dim alink = _graphNodes(linkindex)
                linkindex += 1
                ' If a node is connected to anode, evaluate here.
                If anode.connectedTo(alink) Then ' Is connected toanode node?
                    ' Remove the link between anode and alink to find the polygons.
                    anode.links.RemoveAt(anode.indexOf(alink))
                    alink.links.RemoveAt(alink.indexOf(anode))

                    'find the middle of the link
                    Dim midx As Single = ((anode.X + alink.X) / 2.0F) + 0.002F 'we offset to the right by a bit in case it is collinear to some line segment
                    Dim midy As Single = (anode.Y + alink.Y) / 2.0F

                    'if the point is not in a poly we already have, then add the poly
                    Dim poly = containingPoly(anode, alink, midx + tmpCounter, midy)
                    ' A path of two nodes is only the cut link itself, so it is not kept as an
                    ' area.
                    If poly IsNot Nothing AndAlso poly.Count > 2 Then 'we do not consider 'collinear polys' (lines) as polys
                        ' A new loop is dropped when all its vertices, by X,Y, already appear in
                        ' one kept loop. The result therefore depends on the order in which loops
                        ' are found.
                        Dim isSubset As Boolean = False
                        For Each existingPoly In _polySet
                            Dim isSubPoly As Boolean = True
                            For Each pnode In poly
                                Dim isSubNode As Boolean = False
                                For Each nnode In existingPoly
                                    If pnode.X = nnode.X AndAlso pnode.Y = nnode.Y Then
                                        isSubNode = True
                                        Exit For
                                    End If
                                Next
                                If isSubNode = False Then
                                    isSubPoly = False
                                    Exit For
                                End If
                            Next
                            If isSubPoly Then
                                isSubset = True
                                Exit For
                            End If
                        Next
                        If Not isSubset Then
                            _polySet.Add(poly)
                        End If
                    End If
                    ' The link is restored before moving on, so later searches see the full graph
                    ' apart from the link under test.
                    anode.connectBoth(alink) ' Re-Connect this node back to anode
                End If
            End While ' linked node
        End While 'anode 
    End Sub

    ''' <summary>
    ''' Returns a path from node1 to node2 whose outline contains or touches (x, y). If the first
    ''' path misses the point, its first link is cut and the search is repeated.
    ''' </summary>
    Private Function containingPoly(ByVal node1 As PathFinderf.Node, ByVal node2 As PathFinderf.Node, ByVal x As Single, ByVal y As Single) As List(Of PathFinderf.Node)
        ' Only the list is copied. The node objects and their links are shared with _graphNodes.
        Dim newgraph As New List(Of PathFinderf.Node)(_graphNodes)

        'run a Dijkstra search from node1 to node2
        Dim search As New PathFinderf(newgraph)

        Dim path As List(Of PathFinderf.Node) = search.dijkstra(node1, node2)

        'check to see if the point (x,y) is contained exclusively within the polygon
        Dim poly As New Polygon2f
        For Each node In path
            poly.Add(New Vector2f(node.X, node.Y))
        Next
        ' A point on the boundary is accepted as well as one strictly inside.
        If poly.PointInsidePolygon(x, y) OrElse poly.PointOnPolygonBoundary(x, y) Then
            Return path
        ElseIf path.Count > 1 Then
            Dim askew0 As PathFinderf.Node = path(0)
            Dim askew1 As PathFinderf.Node = path(1)

            ' Each recursion level cuts one more link, so the depth is bounded by the number of
            ' links. It ends when a path has fewer than two nodes.
            askew0.links.RemoveAt(askew0.indexOf(askew1))
            askew1.links.RemoveAt(askew1.indexOf(askew0))
            path = containingPoly(node1, node2, x, y)
            ' Restored after the recursive call returns, so the graph is unchanged when this
            ' function exits.
            askew0.connectBoth(askew1)

            Return path
        Else
            'hopefully this never happens
            'although it can happen if line segments that should be connected are not
            Return Nothing
        End If
    End Function

End Class
End Namespace
