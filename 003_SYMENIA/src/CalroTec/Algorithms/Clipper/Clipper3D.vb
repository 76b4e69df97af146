' Runs polygon boolean operations on 3D polygons by projecting them onto XY, passing them to the
' integer clipping routines inherited from ClipperCommon, and converting the results back. X and Y
' are offset by a rounded bounding box and scaled to integers, while each point's Z double is
' carried bit for bit in the integer Z slot, so elevations pass through the clip. Callers fill
' Subjects and Clips, then call SetOperation for flat results or TreeSetOperation for outer
' polygons with holes; both rebuild the bounding box first. With ReAddMissingPoints set, original
' vertices lying on result edges are looked up (quadtree or kd-tree) and reinserted with their own
' elevations.
Imports SYMENIA.CalroTec
Imports SYMENIA.CalroTec.Geometry
Imports SYMENIA.CalroTec.Algorithms.Clipper

Namespace CalroTec.Algorithms.Clipper
  Public Class Clipper3D
    Inherits ClipperCommon
    Private _subjPolyFillType As PolyFillType
    Private _clipPolyFillType As PolyFillType
    ''' <summary>
    ''' Set by GenerateBoundingBox; both conversion functions read its minimum corner, so it must be
    ''' built before any point is converted.
    ''' </summary>
    Private _boundingBox As BoundingBox3d
    Private _subjects As New List(Of Polygon3d)
    Private _clips As New List(Of Polygon3d)

    Sub New(Optional reAddMissingPoints As Boolean = False, Optional subjPolyFillType As PolyFillType = PolyFillType.pftEvenOdd, Optional clipPolyFillType As PolyFillType = PolyFillType.pftEvenOdd)
      MyBase.New(reAddMissingPoints)
      _subjPolyFillType = subjPolyFillType
      _clipPolyFillType = clipPolyFillType
    End Sub

    Public ReadOnly Property Subjects As List(Of Polygon3d)
      Get
        Return _subjects
      End Get
    End Property

    Public ReadOnly Property Clips As List(Of Polygon3d)
      Get
        Return _clips
      End Get
    End Property

    ''' <summary>
    ''' X and Y become offsets from the box minimum times INT_FACTOR, while Z is not scaled but
    ''' stored as the raw bits of the double, so IntPointToVector restores it exactly.
    ''' </summary>
    Private Function VectorToIntPoint(p As Vector3d) As IntPoint
      Return New IntPoint((p.X - _boundingBox.MinX) * INT_FACTOR, (p.Y - _boundingBox.MinY) * INT_FACTOR, BitConverter.DoubleToInt64Bits(p.Z))
    End Function
    Private Function IntPointToVector(p As IntPoint) As Vector3d
      Return New Vector3d(p.X / INT_FACTOR + _boundingBox.MinX, p.Y / INT_FACTOR + _boundingBox.MinY, BitConverter.Int64BitsToDouble(p.Z))
    End Function
    Private Function PolyToClipper(poly As Polygon3D) As List(Of IntPoint)
      Dim pc As New List(Of IntPoint)(poly.Count)
      For Each p As Vector3d In poly
        pc.Add(VectorToIntPoint(p))
      Next
      Return pc
    End Function

    ''' <summary>
    ''' Reads _subjects(0) directly, so at least one subject polygon must exist before either set
    ''' operation is called.
    ''' </summary>
    Private Sub GenerateBoundingBox()
      _boundingBox = New BoundingBox3d(_subjects(0))
      For i As Integer = 1 To _subjects.Count - 1
        _boundingBox.Combine(_subjects(i))
      Next
      For i As Integer = 0 To Clips.Count - 1
        _boundingBox.Combine(_clips(i))
      Next
      _boundingBox.ExpandToRoundNumber()
    End Sub

    ''' <summary>
    ''' Rebuilds one result ring edge by edge; with ReAddMissingPoints it also reinserts original
    ''' vertices found in the kd-tree that lie on each edge, taking their elevation from kdElev at
    ''' the same index as kdPoints.
    ''' </summary>
    Private Function BuildSingleSolutionPolygon(solPoly As List(Of IntPoint), kdt As CytaDex.KdTree2, kdPoints As Points2, kdElev() As Double) As Polygon3D
      Dim p3d As New Polygon3D(solPoly.Count)
      For i As Integer = 0 To solPoly.Count - 1
        If ReAddMissingPoints Then
          Dim p1 As Vector3d = IntPointToVector(solPoly(i))
          ' The Mod wraps the last vertex back to the first, so the closing edge is processed too.
          Dim p2 As Vector3d = IntPointToVector(solPoly((i + 1) Mod solPoly.Count))
          ' A circle centred on the edge midpoint with radius just over half the edge length
          ' covers the whole edge, e.g. p1 (0,0) and p2 (10,0) give centre (5,0) and radius 5.01.
          Dim foundPoints As Integer() = kdt.RadiusSearch(New Vec2((p1.X + p2.X) / 2, (p1.Y + p2.Y) / 2), 0.501 * p1.DistanceXYTo(p2), True)
          ' Skips p1 when it repeats the p2 added by the previous edge.
          If p3d.Count = 0 OrElse p1.DistanceXYTo(p3d.Last) >= 0.0001 Then p3d.Add(p1)

          ' Keyed by distance from p1 so reinserted points come out in order along the edge; a
          ' second point at exactly the same distance is dropped.
          Dim pointsToInclude As New SortedDictionary(Of Double, Vector3d)
          For i2 As Integer = 0 To foundPoints.Length - 1
            Dim ix As Integer = foundPoints(i2)
            Dim pt As Vec2 = kdPoints(ix)
            Dim qq As Double = 0.0, pi1 As Double = pt.X, pi2 As Double = pt.Y, px1 As Double = p1.X, py1 As Double = p1.Y, px2 As Double = p2.X, py2 As Double = p2.Y, pix As Double = 0.0, piy As Double = 0.0
            ' Only points whose qq from PointLineSegmentIntersection is below 1e-8 count as lying
            ' on the edge.
            If SYMENIAUtilities.Geometry.PointLineSegmentIntersection(pi1, pi2, px1, py1, px2, py2, pix, piy, qq) AndAlso qq < 0.00000001 Then
              If p3d.Count = 0 OrElse p3d.Last.DistanceXYSqTo(pt.X, pt.Y) >= 0.00000001 Then
                Dim dist As Double = p1.DistanceXYTo(pt.X, pt.Y)
                If Not pointsToInclude.ContainsKey(dist) Then pointsToInclude.Add(dist, New Vector3d(pt.X, pt.Y, kdElev(ix)))
              End If
            End If
          Next
          p3d.AddRange(pointsToInclude.Values)

          If p2.DistanceXYTo(p3d.Last) >= 0.0001 Then p3d.Add(p2)
        Else
          p3d.Add(IntPointToVector(solPoly(i)))
        End If
        ' Drops a last point that coincides with the first, so the ring is not stored closed.
        If p3d.Count > 1 AndAlso p3d(0).DistanceXYTo(p3d.Last) < 0.0001 Then p3d.RemoveAt(p3d.Count - 1)
      Next
      Return p3d
    End Function
    ''' <summary>
    ''' Same edge walk as the kd-tree overload, but candidates come from the quadtree as {source,
    ''' polygon index, point index} triples and keep the original Vector3d, elevation included.
    ''' </summary>
    Private Function BuildSingleSolutionPolygon(solPoly As List(Of IntPoint), pointQuadtree As LooseQuadtree(Of Integer())) As Polygon3D
      Dim p3d As New Polygon3D(solPoly.Count)
      For i As Integer = 0 To solPoly.Count - 1
        If ReAddMissingPoints Then
          Dim p1 As Vector3d = IntPointToVector(solPoly(i))
          Dim p2 As Vector3d = IntPointToVector(solPoly((i + 1) Mod solPoly.Count))
          Dim bb As New BoundingBox2d(p1.X, p1.X, p1.Y, p1.Y)
          bb.Combine(p2.X, p2.Y)
          Dim foundPts As List(Of Integer()) = pointQuadtree.GetBoundingBoxIntersection(bb)
          ' Candidates are ranked by XY distance to p2 before the on-edge test below.
          Dim pq As New BoundedPriorityQueue(Of Integer())(foundPts.Count)
          For Each ptr As Integer() In foundPts
            If ptr(0) = 0 Then
              pq.Enqueue(ptr, p2.DistanceXYTo(_subjects(ptr(1))(ptr(2))))
            Else
              pq.Enqueue(ptr, p2.DistanceXYTo(_clips(ptr(1))(ptr(2))))
            End If
          Next

          If p3d.Count = 0 OrElse p1.DistanceXYTo(p3d.Last) >= 0.0001 Then p3d.Add(p1)

          Dim foundPoints As List(Of Integer()) = pq.FlattenAndDequeue
          For Each ptr As Integer() In foundPoints
            ' A first entry of 0 means a subject vertex, any other value a clip vertex.
            Dim pt As Vector3d = If(ptr(0) = 0, _subjects, _clips)(ptr(1))(ptr(2))
            Dim qq As Double = 0.0, pi1 As Double = pt.X, pi2 As Double = pt.Y, px1 As Double = p1.X, py1 As Double = p1.Y, px2 As Double = p2.X, py2 As Double = p2.Y, pix As Double = 0.0, piy As Double = 0.0
            If SYMENIAUtilities.Geometry.PointLineSegmentIntersection(pi1, pi2, px1, py1, px2, py2, pix, piy, qq) AndAlso qq < 0.00000001 Then
              If p3d.Count = 0 OrElse pt.DistanceXYSqTo(p3d.Last) >= 0.00000001 Then
                p3d.Add(pt)
              End If
            End If
          Next

          If p2.DistanceXYTo(p3d.Last) >= 0.0001 Then p3d.Add(p2)
        Else
          p3d.Add(IntPointToVector(solPoly(i)))
        End If
        If p3d.Count > 1 AndAlso p3d(0).DistanceXYTo(p3d.Last) < 0.0001 Then p3d.RemoveAt(p3d.Count - 1)
      Next
      Return p3d
    End Function

    ''' <summary>
    ''' Runs without progress reporting or cancellation, using 100 as the end value.
    ''' </summary>
    Public Function SetOperation(ct As ClipType, Optional groupSize As Integer = 0) As List(Of Polygon3d)
      Dim progress As Integer = 0, abort As Boolean = False
      Return SetOperation(ct, progress, 100, abort, groupSize)
    End Function

    Public Function SetOperation(ct As ClipType, ByRef progress As Integer, progressEndValue As Integer, ByRef abort As Boolean, Optional groupSize As Integer = 0) As List(Of Polygon3d)
      ' A non-positive group size puts all clips into one group.
      If groupSize <= 0 Then groupSize = _clips.Count


      GenerateBoundingBox()

      Dim subjs As New List(Of List(Of IntPoint))(Subjects.Count)
      For Each p As Polygon3D In _subjects
        subjs.Add(PolyToClipper(p))
      Next

      Dim clipPolys As New List(Of List(Of IntPoint))(Clips.Count)
      For i = 0 To _clips.Count - 1
        clipPolys.Add(PolyToClipper(Clips(i)))
      Next

      ' The end value passed is one below progressEndValue (never below the current progress), so
      ' the final assignment below reaches it; subjs is then read back as the solution rings.
      SetOperationStandard(ct, subjs, clipPolys, _subjPolyFillType, _clipPolyFillType, progress, Math.Max(progress, progressEndValue - 1), abort, groupSize)
      If abort Then Return New List(Of Polygon3d)

      Dim pointQuadtree As LooseQuadtree(Of Integer()) = Nothing
      If ReAddMissingPoints Then
        ' Each original vertex goes in with a small box around it, so a query with an edge's
        ' bounding box finds vertices on or next to that edge.
        pointQuadtree = New LooseQuadtree(Of Integer())(10, _boundingBox.ToBoundingBox2d)
        For j = 0 To _subjects.Count - 1
          For i = 0 To Subjects(j).Count - 1
            Dim boundp As New BoundingBox2d(_subjects(j)(i).X - 0.00005, _subjects(j)(i).X + 0.00005, _subjects(j)(i).Y - 0.0005, _subjects(j)(i).Y + 0.0005)
            pointQuadtree.Insert({0, j, i}, boundp)
          Next
        Next
        ' Clip vertices are only candidates for union and undefined operations; other operations
        ' reinsert subject vertices only.
        If ct = ClipType.ctUnion OrElse ct = ClipType.ctUndefined Then
          For j = 0 To _clips.Count - 1
            For i = 0 To Clips(j).Count - 1
              Dim boundp As New BoundingBox2d(_clips(j)(i).X - 0.00005, _clips(j)(i).X + 0.00005, _clips(j)(i).Y - 0.0005, _clips(j)(i).Y + 0.0005)
              pointQuadtree.Insert({1, j, i}, boundp)
            Next
          Next
        End If
      End If

      Dim res As New List(Of Polygon3d)(subjs.Count)
      For Each solPoly As List(Of IntPoint) In subjs
        res.Add(BuildSingleSolutionPolygon(solPoly, pointQuadtree))
        ' Abort is checked after each ring; a cancelled run returns an empty list, not partial
        ' results.
        If abort Then Return New List(Of Polygon3d)
      Next

      progress = progressEndValue
      Return res
    End Function

    ''' <summary>
    ''' Walks the PolyTree: each child of the given node becomes an outer polygon, its children its
    ''' holes, and each hole's children are handled by recursion as new outer polygons appended to
    ''' the same result list.
    ''' </summary>
    Private Sub TreeResultBuilder(result As List(Of Polygons.SimplePolygon3D), tree As PolyNode, kdt As CytaDex.KdTree2, kdPoints As Points2, kdElev() As Double)
      For Each ch As PolyNode In tree.Childs
        Dim sp As Polygons.SimplePolygon3D
        sp.polygon = BuildSingleSolutionPolygon(ch.Contour, kdt, kdPoints, kdElev)
        sp.holes = New List(Of Polygon3D)
        ' sp.holes is a list object, so holes added after this Add still show up in the stored
        ' entry.
        result.Add(sp)
        For Each hl As PolyNode In ch.Childs
          sp.holes.Add(BuildSingleSolutionPolygon(hl.Contour, kdt, kdPoints, kdElev))
          'Get rid of deformed holes (points merged together in clipperlib)
          For i As Integer = sp.holes.Count - 1 To 0 Step -1
            ' Holes left with fewer than three points after conversion are removed.
            If sp.holes(i).Count < 3 Then sp.holes.RemoveAt(i)
          Next
          TreeResultBuilder(result, hl, kdt, kdPoints, kdElev)
        Next
      Next
    End Sub

    Public Function TreeSetOperation(ct As ClipType) As List(Of Polygons.SimplePolygon3D)
      GenerateBoundingBox()

      Dim subjectsStartingIndex As Integer = 0, maxNumberOfPointsInOnePolygon As Integer = 0
      ' Holds the starting index of each polygon in one flat numbering, subjects first, then
      ' clips.
      Dim subjIndexes As New List(Of Integer)(_subjects.Count)
      For Each sp As Polygon3D In _subjects
        subjIndexes.Add(subjectsStartingIndex)
        subjectsStartingIndex += sp.Count
        maxNumberOfPointsInOnePolygon = Math.Max(maxNumberOfPointsInOnePolygon, sp.Count)
      Next

      Dim clipsStartingIndex As Integer = 0
      For Each cp As Polygon3D In _clips
        subjIndexes.Add(subjectsStartingIndex + clipsStartingIndex)
        clipsStartingIndex += cp.Count
        maxNumberOfPointsInOnePolygon = Math.Max(maxNumberOfPointsInOnePolygon, cp.Count)
      Next

      Dim kdPoints As Points2 = Nothing
      Dim kdt As CytaDex.KdTree2 = Nothing
      ' The kd-tree over subject points is only built above 49 points; smaller inputs use the
      ' exact-match scan below.
      If subjectsStartingIndex > 49 Then
        kdPoints = New Points2(subjectsStartingIndex)
        Dim fi As Integer = -1
        For Each p3d As Polygon3D In _subjects
          For Each p As Vector3d In p3d
            fi += 1
            kdPoints(fi) = New Vec2(p.X, p.Y)
          Next
        Next
        kdt = New CytaDex.KdTree2(kdPoints)
      End If

      Dim subjs As New List(Of List(Of IntPoint))(_subjects.Count)
      For Each p As Polygon3D In _subjects
        subjs.Add(PolyToClipper(p))
      Next

      Dim clipPolys As New List(Of List(Of IntPoint))(_clips.Count)
      For i As Integer = 0 To _clips.Count - 1
        clipPolys.Add(PolyToClipper(_clips(i)))
      Next

      For ci As Integer = 0 To clipPolys.Count - 1
        Dim cl As List(Of IntPoint) = clipPolys(ci)
        For ii As Integer = 0 To cl.Count - 1
          Dim p3d As Vector3d = IntPointToVector(cl(ii))
          ' A clip vertex with NaN elevation borrows the elevation of a subject vertex at the same
          ' XY position, in both the stored clip polygon and its integer copy.
          If Double.IsNaN(p3d.Z) Then
            If kdt IsNot Nothing Then
              Dim found As Integer() = kdt.RadiusSearch(New Vec2(p3d.X, p3d.Y), 0.000001, False)
              If found.Count > 0 Then
                'point lies on subjects
                For i As Integer = subjIndexes.Count - 1 To 0 Step -1
                  If found(0) >= subjIndexes(i) Then
                    _clips(ci)(ii).Z = _subjects(i)(found(0) - subjIndexes(i)).Z
                    cl(ii) = New IntPoint(cl(ii).X, cl(ii).Y, subjs(i)(found(0) - subjIndexes(i)).Z)
                    Exit For
                  End If
                Next
              End If
            Else
              ' Without a kd-tree, integer X and Y must match exactly; if several subject points
              ' match, the last one wins.
              For Each sl As List(Of IntPoint) In subjs
                For Each ip As IntPoint In sl
                  If ip.X = cl(ii).X AndAlso ip.Y = cl(ii).Y Then
                    cl(ii) = ip
                    _clips(ci)(ii).Z = IntPointToVector(ip).Z
                  End If
                Next
              Next
            End If
          End If
        Next
      Next

      Dim tree As PolyTree = SetOperationTree(ct, subjs, clipPolys, _subjPolyFillType, _clipPolyFillType, SubjectsAreLines)
      ' Drops the subject-only tree; the lookup rebuilt below also holds clip points.
      kdt = Nothing : kdPoints = Nothing

      Dim kdElev() As Double = Nothing
      ' Built after the NaN fix-ups, so kdElev holds the elevations borrowed by clip vertices.
      If ReAddMissingPoints Then
        kdPoints = New Points2(subjectsStartingIndex + clipsStartingIndex)
        kdElev = New Double(subjectsStartingIndex + clipsStartingIndex - 1) {}
        Dim fi As Integer = -1
        For Each p3d As Polygon3D In _subjects
          For Each p As Vector3d In p3d
            fi += 1
            kdPoints(fi) = New Vec2(p.X, p.Y)
            kdElev(fi) = p.Z
          Next
        Next
        For Each p3d As Polygon3D In _clips
          For Each p As Vector3d In p3d
            fi += 1
            kdPoints(fi) = New Vec2(p.X, p.Y)
            kdElev(fi) = p.Z
          Next
        Next
        kdt = New CytaDex.KdTree2(kdPoints)
      End If

      Dim res As New List(Of Polygons.SimplePolygon3D)
      TreeResultBuilder(res, tree, kdt, kdPoints, kdElev)
      Return res
    End Function

  End Class

End Namespace
