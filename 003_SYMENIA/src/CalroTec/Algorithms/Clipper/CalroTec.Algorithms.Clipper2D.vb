Imports SYMENIA.CalroTec.Geometry

Namespace CalroTec.Algorithms.Clipper
''' <summary>
''' 2D wrapper for the Clipper library
''' </summary>
Public Class Clipper2D
    Inherits ClipperCommon

    Private _subjPolyFillType As PolyFillType
    Private _clipPolyFillType As PolyFillType

    ''' <summary>
    ''' bounding box for all input polygons used to translate to IntPoint's for conversion
    ''' </summary>
    Private _boundingBox As BoundingBox2d

    Private _subjects As New List(Of Polygon2d)
    Private _clips As New List(Of Polygon2d)

    Public Sub New(Optional reAddMissingPoints As Boolean = False, Optional subjPolyFillType As PolyFillType = PolyFillType.pftEvenOdd, Optional clipPolyFillType As PolyFillType = PolyFillType.pftEvenOdd)
        MyBase.New(reAddMissingPoints)
        _subjPolyFillType = subjPolyFillType
        _clipPolyFillType = clipPolyFillType
    End Sub

    ''' <summary>
    ''' the subject polygons
    ''' </summary>
    Public ReadOnly Property Subjects As List(Of Geometry.Polygon2d)
        Get
            Return _subjects
        End Get
    End Property

    ''' <summary>
    ''' the clip polygons
    ''' </summary>
    Public ReadOnly Property Clips As List(Of Geometry.Polygon2d)
        Get
            Return _clips
        End Get
    End Property

    ''' <summary>
    ''' converts a vector point to a clipper integer point
    ''' </summary>
    Private Function VectorToIntPoint(p As Vector2d) As IntPoint
        ' The point is shifted by the shared bounding-box minimum before scaling, so the integers
        ' stay non-negative and small. IntPointToVector must use the same box to invert it. For
        ' example, with MinX = 100, X = 100.5 becomes CLng(0.5 * INT_FACTOR), and CLng rounds to
        ' the nearest integer.
        Return New IntPoint(CLng((p.X - _boundingBox.MinX) * INT_FACTOR), CLng((p.Y - _boundingBox.MinY) * INT_FACTOR), 0)
    End Function

    ''' <summary>
    ''' converts a clipper integer point to a vector point
    ''' </summary>
    Private Function IntPointToVector(p As IntPoint) As Vector2d
        Return New Vector2d(p.X / INT_FACTOR + _boundingBox.MinX, p.Y / INT_FACTOR + _boundingBox.MinY)
    End Function

    ''' <summary>
    ''' converts a polygon to an array of clipper integer points
    ''' </summary>
    Private Function PolyToClipper(poly As Polygon2d) As List(Of IntPoint)
        Dim list As New List(Of IntPoint)(poly.Count)
        For Each p In poly
            list.Add(VectorToIntPoint(p))
        Next
        Return list
    End Function

    ''' <summary>
    ''' pass in one polygon and get a clean polygon out, optionally reAddMissingPoints before doing the operation
    ''' </summary>
    Private Function BuildSingleSolutionPolygon(solPoly As List(Of IntPoint), pointQuadtree As LooseQuadtree(Of Integer())) As Polygon2d
        Dim cleanPoly As New Polygon2d(solPoly.Count)
        For i = 0 To solPoly.Count - 1
            If ReAddMissingPoints Then
                Dim p0 = IntPointToVector(solPoly(i))
                ' The Mod wraps the last vertex to the first, so the closing edge is also
                ' searched.
                Dim p1 = IntPointToVector(solPoly((i + 1) Mod solPoly.Count))
                Dim bb As New BoundingBox2d(p0)
                bb.Combine(p1)
                Dim inBox = pointQuadtree.GetBoundingBoxIntersection(bb)
                Dim pointList As New BoundedPriorityQueue(Of Integer())(inBox.Count)
                For Each o In inBox
                    If o(0) = 0 Then
                        ' The priority is the negated distance from p0, so the nearest vertices
                        ' come out first and are inserted in order along the edge from p0 towards
                        ' p1.
                        pointList.Enqueue(o, -p0.DistanceTo(_subjects(o(1))(o(2))))
                    Else
                        pointList.Enqueue(o, -p0.DistanceTo(_clips(o(1))(o(2))))
                    End If
                Next
                'first point wasn't added yet
                If cleanPoly.Count = 0 OrElse p0.DistanceTo(cleanPoly(cleanPoly.Count - 1)) >= 0.0001 Then
                    'add a new point
                    cleanPoly.Add(p0)
                End If
                For Each p In pointList.FlattenAndDequeue 'from highest priority to lowest
                    Dim q As Vector2d = DirectCast(IIf(p(0) = 0, Subjects, Clips), List(Of Polygon2d))(p(1))(p(2))
                    Dim dist As Double = 0
                    ' Only vertices lying on the segment p0-p1, within 1e-8, are reinserted.
                    ' Nearby vertices that are off the edge are ignored.
                    If q.PointLineSegmentIntersection(p0, p1, Nothing, dist) AndAlso dist < 0.00000001 Then 'if this Vector2d is on this line adjacent to p0
                        ' This squared-distance threshold of 1e-8 equals the 0.0001 distance used
                        ' for p0, so consecutive duplicates are dropped consistently.
                        If cleanPoly.Count = 0 OrElse q.DistanceSqTo(cleanPoly(cleanPoly.Count - 1)) >= 0.00000001 Then
                            'add a new point
                            cleanPoly.Add(q)
                        End If
                    End If
                Next
                ' cleanPoly is never empty here, because p0 was added when it was empty.
                If p1.DistanceSqTo(cleanPoly(cleanPoly.Count - 1)) >= 0.00000001 Then
                    cleanPoly.Add(p1)
                End If
            Else
                cleanPoly.Add(IntPointToVector(solPoly(i)))
            End If
            ' On the closing edge p1 is the first vertex again. A trailing point that coincides
            ' with the start is removed so the polygon is not closed twice.
            If cleanPoly.Count > 1 AndAlso cleanPoly(0).DistanceSqTo(cleanPoly(cleanPoly.Count - 1)) < 0.00000001 Then
                cleanPoly.RemoveAt(cleanPoly.Count - 1)
            End If
        Next

        Return cleanPoly
    End Function

    ''' <summary>
    ''' generates the bounding box for all polygons used to translate to IntPoint's for conversion
    ''' </summary>
    Private Sub GenerateBoundingBox()
        ' Requires at least one subject, because Subjects(0) is read unconditionally. The box must
        ' be rebuilt before every conversion, since both conversion directions depend on it.
        _boundingBox = New BoundingBox2d(Subjects(0))
        For i = 1 To _subjects.Count - 1
            _boundingBox.Combine(Subjects(i))
        Next
        For i = 0 To _clips.Count - 1
            _boundingBox.Combine(Clips(i))
        Next
    End Sub

    ''' <summary>
    ''' does a set operation on the polygons<br/>
    ''' </summary>
    Public Overloads Function SetOperation(ct As ClipType, Optional groupSize As Integer = 0) As List(Of Geometry.Polygon2d)
        Return SetOperation(ct, 0, 100, False, groupSize)
    End Function

    ''' <summary>
    ''' does a set operation on the polygons<br/>
    ''' </summary>
    Public Overloads Function SetOperation(ct As ClipType, ByRef progress As Integer, progressEndValue As Integer, ByRef abort As Boolean, Optional groupSize As Integer = 0) As List(Of Geometry.Polygon2d)
        ' A groupSize of zero or less puts all clips in one group.
        If groupSize <= 0 Then
            groupSize = _clips.Count
        End If

        'first find bounding box of all polygons
        GenerateBoundingBox()
        'create subject to handle winding
        Dim tsubs As New List(Of List(Of IntPoint))(_subjects.Count)
        For Each s In _subjects
            tsubs.Add(PolyToClipper(s))
        Next

        'create clips
        Dim tclips As New List(Of List(Of IntPoint))(_clips.Count)
        For i = 0 To _clips.Count - 1
            tclips.Add(PolyToClipper(Clips(i)))
        Next

        ' The tail of the progress range is left for rebuilding the polygons. progress reaches
        ' progressEndValue only after that. The solution is read back from tsubs afterwards.
        SetOperationStandard(ct, tsubs, tclips, _subjPolyFillType, _clipPolyFillType, progress, Math.Max(progress, progressEndValue - 1), abort, groupSize)
        If abort Then Return New List(Of Geometry.Polygon2d)

        Dim pointQuadtree As LooseQuadtree(Of Integer()) = Nothing
        If ReAddMissingPoints Then
            pointQuadtree = New LooseQuadtree(Of Integer())(10, _boundingBox)
            'insert all subject points into a quadtree
            For i = 0 To _subjects.Count - 1
                For j = 0 To _subjects(i).Count - 1
                    ' The tag holds {0 = subject or 1 = clip, polygon index, vertex index}.
                    ' Subjects and Clips must not change between insertion and
                    ' BuildSingleSolutionPolygon, or the indices go stale.
                    pointQuadtree.Insert({0, i, j}, New BoundingBox2d(_subjects(i)(j)))
                Next
            Next
            'insert all clip points into a quadtree
            For i = 0 To _clips.Count - 1
                For j = 0 To _clips(i).Count - 1
                    pointQuadtree.Insert({1, i, j}, New BoundingBox2d(_clips(i)(j)))
                Next
            Next
        End If

        Dim sol As New List(Of Geometry.Polygon2d)(tsubs.Count)
        For Each solPoly In tsubs
            sol.Add(BuildSingleSolutionPolygon(solPoly, pointQuadtree))
            If abort Then Return New List(Of Geometry.Polygon2d)
        Next

        progress = progressEndValue

        Return sol
    End Function

    ''' <summary>
    ''' processes a polynode tree into polygon hierarchy
    ''' </summary>
    ''' <param name="result">tree recursion result</param>
    ''' <param name="tree">parent node</param>
    ''' <param name="pointQuadtree">for re-adding missing points</param>
    Private Sub TreeResultBuilder(result As List(Of Polygons.SimplePolygon2D), tree As PolyNode, pointQuadtree As LooseQuadtree(Of Integer()))
        For Each node In tree.Childs
            Dim r As Polygons.SimplePolygon2D
            r.polygon = BuildSingleSolutionPolygon(node.Contour, pointQuadtree)
            r.holes = New List(Of Geometry.Polygon2d)
            ' The holes are added after r is stored in result, which relies on the holes list
            ' being shared by reference.
            result.Add(r)

            For Each childNode In node.Childs
                r.holes.Add(BuildSingleSolutionPolygon(childNode.Contour, pointQuadtree))
                ' Islands inside a hole are added as new top-level entries, so the result is a
                ' flat outer/hole list rather than a deep tree.
                TreeResultBuilder(result, childNode, pointQuadtree)
            Next
        Next
    End Sub

    ''' <summary>
    ''' generates a level-1 polygon hierarchy of the set operation for all inner and outer polygons
    ''' </summary>
    ''' <param name="ct">set operation type (union, difference, etc.)</param>
    Public Function TreeSetOperation(ct As ClipType) As List(Of Polygons.SimplePolygon2D)

        GenerateBoundingBox()
        'create subject to handle winding
        Dim tsubs As New List(Of List(Of IntPoint))(_subjects.Count)
        For Each s In Subjects
            tsubs.Add(PolyToClipper(s))
        Next

        'create clips
        Dim tclips As New List(Of List(Of IntPoint))(_clips.Count)
        For i = 0 To _clips.Count - 1
            tclips.Add(PolyToClipper(Clips(i)))
        Next

        ' Unlike SetOperation, this path has no progress reporting or abort check.
        Dim tree = SetOperationTree(ct, tsubs, tclips, _subjPolyFillType, _clipPolyFillType, SubjectsAreLines)

        Dim pointQuadtree As LooseQuadtree(Of Integer()) = Nothing
        If ReAddMissingPoints Then
            pointQuadtree = New LooseQuadtree(Of Integer())(10, _boundingBox)
            'insert all subject points into a quadtree
            For i = 0 To _subjects.Count - 1
                For j = 0 To Subjects(i).Count - 1
                    pointQuadtree.Insert({0, i, j}, New BoundingBox2d(Subjects(i)(j)))
                Next
            Next
            'insert all clip points into a quadtree
            For i = 0 To _clips.Count - 1
                For j = 0 To Clips(i).Count - 1
                    pointQuadtree.Insert({1, i, j}, New BoundingBox2d(Clips(i)(j)))
                Next
            Next
        End If

        Dim sol As New List(Of Polygons.SimplePolygon2D)
        TreeResultBuilder(sol, tree, pointQuadtree)

        Return sol
    End Function

    ''' <summary>
    ''' Executes the "Union" set operation between a list of polygons<br/>
    ''' It also sorts out improper types between clockwise, clockwise-hole, counter-clockwise, and counter-clockwise-hole polygons<br/>
    ''' It returns a null value in the event that inputSubjects has 0 polygons
    ''' </summary>
    ''' <param name="addMissingPoints">if True - add missing points from the input polygons into the resulting polygons</param>
    Public Shared Function MakePolygonUnion(inputSubjects As IEnumerable(Of Polygon2d), Optional addMissingPoints As Boolean = True, Optional recurseOnMultiples As Boolean = True) As List(Of Polygon2d)

        If inputSubjects.Count = 0 Then Return Nothing

        'sort out the current winding
        Dim subjPolys As New List(Of Polygon2d)
        ' Counter-clockwise inputs are reversed copies, so the caller's polygons are left
        ' unchanged. With all rings clockwise, the NonZero fill unions overlaps instead of
        ' treating them as holes.
        For Each p In inputSubjects
            If p.IsClockwisePolygon() Then
                subjPolys.Add(p)
            Else
                Dim pp = New Polygon2d(p)
                pp.Reverse()
                subjPolys.Add(pp)
            End If
        Next
        Dim clipperUnion = New Clipper2D(addMissingPoints, PolyFillType.pftNonZero, PolyFillType.pftNonZero)
        Dim polyUnion As List(Of Geometry.Polygon2d) = Nothing
        clipperUnion.Subjects.Capacity = subjPolys.Count
        clipperUnion.Subjects.AddRange(subjPolys)
        ' There are no clips, so the union runs over the subjects alone.
        clipperUnion.Clips.Capacity = 0
        'now do clipperUnion
        polyUnion = clipperUnion.SetOperation(ClipType.ctUnion)
        'not sure if it ever gets nulled, but it's a real risk if recursing infinitely
        If polyUnion Is Nothing Then Return Nothing

        'now recurse
        If polyUnion.Count <> 1 AndAlso Not polyUnion.Count = subjPolys.Count AndAlso recurseOnMultiples Then
            Return MakePolygonUnion(polyUnion, addMissingPoints, recurseOnMultiples)
        Else
            Return polyUnion
        End If

    End Function

End Class
End Namespace
