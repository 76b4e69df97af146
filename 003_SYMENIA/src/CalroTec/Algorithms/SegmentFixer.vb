Imports CytaDex
Imports SYMENIA.CalroTec.Extensions
Imports SYMENIA.CalroTec.Geometry

Namespace CalroTec.Algorithms
''' <summary>
''' Collects 2D segments as pairs of deduplicated point indices. Fix splits every segment that
''' passes within tolerance of another indexed point, and can first add segment-segment intersection
''' points.
''' </summary>
Public Class SegmentFixer
    Private applyOffset As Boolean
    Private offset As Vec2
    Private segTolSq As Double
    Private pointTolSq As Double

    ''' <summary>
    ''' Each segment is one packed key with the lower index first, so a repeated or reversed segment
    ''' collapses into a single entry.
    ''' </summary>
    Private segs As HashSet(Of ULong) = New HashSet(Of ULong)()
    Private indexer As DynamicPointIndexer2
    Private fixedIndexedSegs As List(Of (Int32, Int32))
    Private valid As Boolean = False

    Public Sub New(Optional pointTolerance As Double = 0.000000001, Optional pointToSegTolerance As Double = 0.000000001, Optional applyOffset As Boolean = True)
        Me.applyOffset = applyOffset
        pointTolSq = pointTolerance.Squared()
        segTolSq = pointToSegTolerance.Squared()
        indexer = New DynamicPointIndexer2(pointTolerance)
    End Sub

    Public Sub AddSegment(p0 As Vec2, p1 As Vec2)
        Dim p0i = AddPoint(p0)
        Dim p1i = AddPoint(p1)
        AddSeg(p0i, p1i)
        ' Any addition clears valid, so the getters rerun Fix before returning results.
        valid = False
    End Sub

    Public Function AddPoint(point As Vec2) As Int32
        Dim adjustedPoint = AdjustInputPoint(point)
        valid = False
        Return indexer.Add(adjustedPoint, False)
    End Function

    Public Sub AddGeometry(geom As IGeometry2)
        If TypeOf geom Is IPolyline2 Then
            Dim pline As Polyline2 = DirectCast(geom, IPolyline2).GetPolyline()
            For i = 0 To pline.Count - 2
                Dim p0 = pline(i)
                Dim p1 = pline(i + 1)
                AddSegment(p0, p1)
            Next
        ElseIf TypeOf geom Is IPolygon2 Then
            Dim poly As Poly2 = DirectCast(geom, IPolygon2).GetPoly()
            For i = 0 To poly.Count - 1
                Dim p0 = poly(i)
                ' The Mod wraps the last vertex back to the first, so the closing edge is
                ' included.
                Dim p1 = poly(((i + 1) Mod poly.Count))
                AddSegment(p0, p1)
            Next
        ElseIf TypeOf geom Is IMesh2 Then
            Dim mesh = DirectCast(geom, IMesh2).GetMesh()
            ' Mesh indices are read as consecutive pairs, with each pair forming one segment.
            For i = 0 To mesh.Inds.Count - 1 Step 2
                Dim p0 = mesh.Points(mesh.Inds(i))
                Dim p1 = mesh.Points(mesh.Inds(i + 1))
                AddSegment(p0, p1)
            Next
        Else
            ' Other geometry contributes only points, which can still become split points for
            ' segments.
            Dim points = geom.GetPoints()
            For i = 0 To points.Count - 1
                AddPoint(points(i))
            Next
        End If
    End Sub

    Public Sub Fix(Optional fixIntersections As Boolean = True)
        If fixIntersections Then
            Dim pts2 As List(Of Vec2) = indexer.GetDeduplicated()
            'We only care about the line segments, so create a list of polylines that represent the line segments;
            'this makes the intersection finder believe they are segments, not chains, and it will find segment-segment intersections for us
            Dim segPolylineList As List(Of Polyline2) = New List(Of Polyline2)(segs.Count)
            For Each seg In segs
                Dim pts = DecodeSeg(seg)
                Dim pline = New Polyline2(2)
                pline(0) = pts2(pts.Item1)
                pline(1) = pts2(pts.Item2)
                segPolylineList.Add(pline)
            Next
            'Compute intersection points, and add them to the points index
            Dim intersectionPts() As Vec2 = LineIntersection.FindIntersectionPoints(segPolylineList)
            For Each pt In intersectionPts
                ' These points only go into the index. SplitSegments is what cuts segments at
                ' them.
                indexer.Add(pt, False)
            Next
        End If

        'Fix the overlapping segments by fitting them to the indexed points
        SplitSegments()

        'Repackage the segments as their constituent point indices
        fixedIndexedSegs = New List(Of (Int32, Int32))(segs.Count)
        For Each seg In segs
            Dim pts = DecodeSeg(seg)
            fixedIndexedSegs.Add((pts.Item1, pts.Item2))
        Next

        valid = True
    End Sub

    Public Function GetIndexedSegments() As List(Of (Int32, Int32))
        If Not valid Then
            Fix()
        End If
        Return fixedIndexedSegs
    End Function

    Public Function GetIndexedSegmentsFlat() As List(Of Int32)
        If Not valid Then
            Fix()
        End If
        Dim segsFlat = New List(Of Int32)(fixedIndexedSegs.Count * 2)
        For Each seg In fixedIndexedSegs
            segsFlat.Add(seg.Item1)
            segsFlat.Add(seg.Item2)
        Next
        Return segsFlat
    End Function

    Public Function GetSegments() As List(Of LineSegment2)
        If Not valid Then
            Fix()
        End If

        'Get deduplicated points and convert from indexed segments to actual segments
        Dim pts2 As List(Of Vec2) = indexer.GetDeduplicated()
        Return fixedIndexedSegs.Select(Function(seg) As LineSegment2
                                           Dim p0 = pts2(seg.Item1) + offset
                                           Dim p1 = pts2(seg.Item2) + offset
                                           Return New LineSegment2(p0, p1)
                                       End Function).ToList()
    End Function

    Public Function GetAllPoints() As List(Of Vec2)
        Return indexer.GetDeduplicated().Select(Function(p) p + offset).ToList()
    End Function

    Public Function GetOffsetPoints() As (List(Of Vec2), Vec2)
        Return (indexer.GetDeduplicated(), offset)
    End Function

    Private Sub AddSeg(i0 As Int32, i1 As Int32)
        If i0 <> i1 Then
            ' Swapping makes (a, b) and (b, a) encode the same key. A segment whose ends merged
            ' into one index is dropped.
            If i0 > i1 Then i0.SwapWith(i1)
            segs.Add(EncodeSeg(i0, i1))
        End If
    End Sub

    Private Function EncodeSeg(i0 As Int32, i1 As Int32) As UInt64
        ' Indices must be non-negative. Example: (2, 5) packs to 2 << 32 Or 5 = 8589934597.
        Return (CType(i0, UInt64) << 32) Or CType(i1, UInt64)
    End Function

    Private Function DecodeSeg(seg As UInt64) As (Int32, Int32)
        Dim i0 As Int32 = CType(seg >> 32, Int32)
        Dim i1 As Int32 = CType(seg And CType(UInt32.MaxValue, UInt64), Int32)
        Return (i0, i1)
    End Function

    Private Function AdjustInputPoint(p As Vec2) As Vec2
        'We apply an offset, rounded to the nearest integer, to all of our input points, and store the offset
        '    This increases accuracy for our calculations, which are optimized for numbers close to 0
        If applyOffset Then
            ' The offset comes only from the first point added, rounded to integers, and every
            ' later point is shifted by it. GetSegments and GetAllPoints add it back.
            ' GetIndexedSegments and GetOffsetPoints stay in shifted coordinates.
            offset = p
            offset.Round(0)
            applyOffset = False
        End If
        Return New Vec2(p.X - offset.X, p.Y - offset.Y)
    End Function

    Private Sub SplitSegments()
        'Given a list of unique points, and of segments, goes through all of the segments and splits
        '    any segments that pass through an intermediate point to overlap with that point

        Dim pts2 As Points2 = New Points2(indexer.GetDeduplicated())
        Dim pointKd As KdTree2 = New KdTree2(pts2)

        ' The set is rebuilt from scratch, so only the split pieces survive.
        Dim oldSegs = segs
        segs = New HashSet(Of ULong)()
        For Each seg In oldSegs
            Dim pts = DecodeSeg(seg)
            SplitSegmentsRecursive(pts.Item1, pts.Item2, pts2, pointKd)
        Next
    End Sub

    Private Sub SplitSegmentsRecursive(i0 As Int32, i1 As Int32, points As Points2, pointKd As KdTree2)
        Dim p0 = points(i0)
        Dim p1 = points(i1)
        Dim mid = (p0 + p1) / 2
        ' Dividing by just under 4 makes the radius slightly more than half the length, so the
        ' circle covers the whole segment. For length 2, radSq is about 1.0000025. The endpoints
        ' are skipped by index below.
        Dim radSq As Double = p0.DistanceSqTo(p1) / 3.99999

        'Find the closest point to this segment; if it's within segTolSq, then split there and try again
        'We search a smaller circle than our segment length, just in case it's an endpoint, so it won't have already been the one found
        Dim inds() As Int32 = pointKd.RadiusSqSearch(mid, radSq)
        For Each ind In inds
            If ind <> i0 AndAlso ind <> i1 Then
                Dim pt = points(ind)
                Dim segVec = p1 - p0
                ' This is the fraction of the way along the segment. Requiring it to be strictly
                ' between 0 and 1 stops points beyond the ends from causing a split.
                Dim projFract As Double = ((pt.X - p0.X) * segVec.X + (pt.Y - p0.Y) * segVec.Y) / segVec.LengthSquared()
                If projFract > 0 AndAlso projFract < 1 Then
                    Dim projPt As Vec2 = p0 + projFract * segVec
                    If projPt.DistanceSqTo(pt) < segTolSq Then
                        ' The first qualifying point splits the segment, and each half is checked
                        ' again. Exit Sub keeps the unsplit segment from being added.
                        SplitSegmentsRecursive(i0, ind, points, pointKd)
                        SplitSegmentsRecursive(ind, i1, points, pointKd)
                        Exit Sub
                    End If
                End If
            End If
        Next
        AddSeg(i0, i1)
    End Sub
End Class
End Namespace
