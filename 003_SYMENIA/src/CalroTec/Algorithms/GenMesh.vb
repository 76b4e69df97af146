' Builds a triangulated mesh from points, segments, polylines, polygons, triangle meshes and hole
' seeds, and returns it with the first hull the mesher reports. GenMesh merges points that
' coincide in 2D through an indexer and keeps each merged point's elevation in a dictionary keyed
' by that index. Constraint edges are stored as packed 64-bit index pairs. Exec can split edges at
' points lying on them, then passes vertices, edges and seeds to Mesher, adds the input offset
' back and rounds. GenMesh2 hands merging and offsetting to SegmentFixer and does the same mesh,
' shift-back and round steps in 2D. All Add calls must come before Exec.
Imports SYMENIA.CalroTec
Imports SYMENIA.CalroTec.Extensions
Imports SYMENIA.CalroTec.Geometry
Imports CytaDex

Namespace CalroTec.Algorithms
''' <summary>
''' Generates a TIN (triangle mesh) from existing input points, segments, and boundaries with potential hole seeds.
''' </summary>
Public Class GenMesh

    ''' <summary>
    ''' A negative value turns input rounding off, so coordinates are only shifted by the offset.
    ''' </summary>
    Public RoundInputDigits As Integer = -1

    ''' <summary>
    ''' Applied to mesh points and hull after the offset is added back; a negative value skips
    ''' output rounding.
    ''' </summary>
    Public RoundOutputDigits As Integer = 9

    Private ReadOnly _meshSettings As MesherSettings = Nothing
    Private ReadOnly _addHull As Boolean
    ''' <summary>
    ''' Squared so it compares directly with squared distances in SplitSegmentsRecursive; zero turns
    ''' splitting off in Exec.
    ''' </summary>
    Private ReadOnly _segTolSq As Double
    ''' <summary>
    ''' True until the first adjusted input point sets _offsetBy, then cleared so the offset stays
    ''' fixed for all later inputs.
    ''' </summary>
    Private _applyOffset As Boolean
    Private _offsetBy As New Vec3
    ''' <summary>
    ''' Each key holds the lower index in its high 32 bits; the same edge may appear more than once
    ''' until Exec collapses duplicates.
    ''' </summary>
    Private _segs As New List(Of ULong)
    Private _holeSeeds As New List(Of Geometry.Vec2)
    Private _indexer As DynamicPointIndexer2
    ''' <summary>
    ''' NaN marks an elevation still unknown, which segment splitting may fill in.
    ''' </summary>
    Private _pointElevs As New Dictionary(Of Integer, Double)
    ''' <summary>
    ''' An edge whose key is also in _segsToNotInterp is treated as not interpolating when segments
    ''' are split.
    ''' </summary>
    Private _segsToInterp As New List(Of ULong)
    Private _segsToNotInterp As New List(Of ULong)

    Public Enum ElevationOptions
        ''' <summary>
        ''' If the same point is added twice, will keep the first elevation (or NaN if the existing elevation is NaN)
        ''' </summary>
        KeepIfExists
        ''' <summary>
        ''' If the same 3d point is added twice, and the elevations don't match, interpolate vertices on existing segments and delete NaN vertices. Similar to "KeepIfExists, except for segments."
        ''' </summary>
        InterpIfExists
        ''' <summary>
        ''' Change this point's elevation to NaN -- for this point only -- new 3D point elevations will be calculated via interpolation (if possible) at mesh time.
        ''' </summary>
        Interpolate
        ''' <summary>
        ''' If the 3D point is added twice, will use the elevation of the last insertion
        ''' </summary>
        Replace
    End Enum

    Public Sub New(addHull As Boolean, Optional meshSettings As MesherSettings = Nothing, Optional tolerance As Double? = Nothing, Optional applyOffset As Boolean = True, Optional splitSegmentTol? As Double = Nothing, Optional reserveSegmentsCount As Integer = 0)
        If meshSettings Is Nothing Then
            meshSettings = New MesherSettings With {
                .Refine = False,
                .Tolerance = 0.000000001,
                .HullAlpha = 0
                }
        End If
        _addHull = addHull
        _meshSettings = meshSettings
        _applyOffset = applyOffset
        ' Example: splitSegmentTol 0.01 gives _segTolSq 0.0001; passing 0 disables splitting.
        Dim segSplitTol = If(splitSegmentTol, meshSettings.Tolerance)
        _segTolSq = segSplitTol * segSplitTol
        ' Points closer than this merge into one indexer entry, so they share one elevation.
        Dim indexTol = If(tolerance, meshSettings.Tolerance)
        _indexer = New DynamicPointIndexer2(indexTol)
        If reserveSegmentsCount > 0 Then
            _segs = New List(Of ULong)(reserveSegmentsCount)
            _segsToInterp = New List(Of ULong)(reserveSegmentsCount)
            _segsToNotInterp = New List(Of ULong)(reserveSegmentsCount)
        End If
    End Sub

    Public Sub AddGeometry(geoms As IEnumerable(Of IGeometry3), Optional replaceZ As ElevationOptions = ElevationOptions.KeepIfExists)
        For Each geom In geoms
            AddGeometry(geom, replaceZ)
        Next
    End Sub

    Public Sub AddPoints(points As IEnumerable(Of Vec3), Optional replaceZ As ElevationOptions = ElevationOptions.KeepIfExists)
        For Each point In points
            AddPoint(point, replaceZ)
        Next
    End Sub

    Public Sub AddPoints(points As IEnumerable(Of Vector3d), Optional replaceZ As ElevationOptions = ElevationOptions.KeepIfExists)
        For Each point In points
            AddPoint(point.ToVec3, replaceZ)
        Next
    End Sub

    Public Sub AddGeometry(geom As IPolyline3, Optional replaceZ As ElevationOptions = ElevationOptions.KeepIfExists)
        Dim poly = geom.GetPolyline()
        ' An open polyline with n points gives n-1 edges; fewer than two points adds nothing.
        For i = 0 To poly.Count - 2
            Dim p0 = poly(i)
            Dim p1 = poly(i + 1)
            AddSegment(p0, p1, replaceZ)
        Next
    End Sub

    Public Sub AddGeometry(geom As IMesh, Optional replaceZ As ElevationOptions = ElevationOptions.KeepIfExists)
        Dim mesh = geom.GetMesh()
        If mesh.indexed Then
            ' Each triangle adds three edges, so capacity is grown once before the loop.
            If _segs.Capacity < _segs.Count + mesh.Inds.Count * 2 \ 3 Then _segs.Capacity += mesh.Inds.Count

            ' Every index triple is one triangle; an edge shared by two triangles yields the same
            ' key twice, and Exec merges these.
            For i = 0 To mesh.Inds.Count - 1 Step 3
                Dim p0 = mesh.Points(mesh.Inds(i))
                Dim p1 = mesh.Points(mesh.Inds(i + 1))
                Dim p2 = mesh.Points(mesh.Inds(i + 2))
                AddSegment(p0, p1, replaceZ)
                AddSegment(p1, p2, replaceZ)
                AddSegment(p2, p0, replaceZ)
            Next
        Else
            If _segs.Capacity < _segs.Count + mesh.Points.Count * 2 \ 3 Then _segs.Capacity += mesh.Inds.Count

            ' Without indices, each run of three consecutive points is one triangle.
            For i = 0 To mesh.Points.Count - 1 Step 3
                Dim p0 = mesh.Points(i)
                Dim p1 = mesh.Points(i + 1)
                Dim p2 = mesh.Points(i + 2)
                AddSegment(p0, p1, replaceZ)
                AddSegment(p1, p2, replaceZ)
                AddSegment(p2, p0, replaceZ)
            Next
        End If
    End Sub

    Public Sub AddGeometry(geom As IPolygon3, Optional replaceZ As ElevationOptions = ElevationOptions.KeepIfExists)
        Dim poly = geom.GetPoly()
        For i = 0 To poly.Count - 1
            Dim p0 = poly(i)
            ' Mod wraps the last vertex back to the first to close the ring, e.g. with 4 vertices
            ' i=3 pairs with vertex 0.
            Dim p1 = poly(CInt((i + 1) Mod poly.Count))
            AddSegment(p0, p1, replaceZ)
        Next
    End Sub

    ''' <summary>
    ''' The default for a point is to add to the 3D point itself.
    ''' </summary>
    Public Sub AddGeometry(geom As IGeometry3, Optional replaceZ As ElevationOptions = ElevationOptions.KeepIfExists)
        ' Only vertices are added here; no edges are recorded.
        Dim points = geom.GetPoints
        For i = 0 To points.Count - 1
            AddPoint(points(i), replaceZ)
        Next
    End Sub

    ''' <summary>
    ''' Returns the merged point's index. A new point or Replace overwrites the stored elevation.
    ''' With InterpIfExists, an existing point with a different Z becomes NaN, e.g. (10,5,2) then
    ''' (10,5,3) gives NaN. KeepIfExists leaves an existing elevation unchanged.
    ''' </summary>
    Public Function AddPoint(point As Vec3, replaceZ As ElevationOptions) As Integer
        Dim p0 As Vec3 = AdjustInputPoint(point)
        If replaceZ = ElevationOptions.Interpolate Then
            p0 = New Vec3(p0.X, p0.Y, Double.NaN)
        End If

        Dim wasAdded As Boolean
        Dim pointIndex = _indexer.Add(p0.ToVec2, wasAdded)
        If replaceZ = ElevationOptions.Replace OrElse wasAdded Then
            _pointElevs(pointIndex) = p0.Z
        ElseIf (replaceZ = ElevationOptions.InterpIfExists) AndAlso Not wasAdded AndAlso Not _pointElevs(pointIndex) = p0.Z Then
            _pointElevs(pointIndex) = Double.NaN
        End If
        Return pointIndex
    End Function

    Public Sub AddSegment(p0 As Vec3, p1 As Vec3, Optional replaceZ As ElevationOptions = ElevationOptions.KeepIfExists)
        Dim i0 = AddPoint(p0, replaceZ)
        Dim i1 = AddPoint(p1, replaceZ)
        ' Edges added in Replace mode are recorded as not interpolating.
        AddSeg(i0, i1, replaceZ <> ElevationOptions.Replace)
    End Sub

    Public Sub AddSegmentMesh(segMesh As Mesh, Optional replaceZ As ElevationOptions = ElevationOptions.KeepIfExists)
        ' Inds holds index pairs, one pair per edge.
        For i = 0 To segMesh.Inds.Count - 1 Step 2
            Dim p0 = segMesh.Points(segMesh.Inds(i))
            Dim p1 = segMesh.Points(segMesh.Inds(i + 1))
            AddSegment(p0, p1, replaceZ)
        Next
    End Sub

    Public Sub AddHoleSeed(seedPoint As Vec2)
        ' Seeds go through the same offset as points. If a seed is the first input, it sets the
        ' offset with Z of zero.
        _holeSeeds.Add(AdjustInputPoint(seedPoint))
    End Sub

    ''' <summary>
    ''' Assume the polygon channel fill means "don't meshify inside here"
    ''' </summary>
    Public Sub AddHoleFromPoly(poly As Poly2)
        Dim p = New Polygon2d(poly.P)
        ' A point found inside the polygon marks the region the mesher should leave empty.
        AddHoleSeed((p.FindInsidePoint()).ToVec2)
    End Sub

    Public Function Exec(Optional ByRef convexHull As Points3 = Nothing) As Mesh
        ' No point has been added, so an empty mesh is returned.
        If LinqExtensions.IsNullOrEmpty(_pointElevs) Then Return New Mesh(0, 0)
        Dim points = _indexer.GetDeduplicated()
        ' Fewer than three distinct 2D positions cannot form a triangle.
        If points.Count < 3 Then Return New Mesh(0, 0)

        If _segTolSq > 0 Then
            ' Runs before vertices are built because splitting can fill NaN elevations in
            ' _pointElevs.
            SplitSegments()
        End If

        Dim vecs As New List(Of Vec3)(_pointElevs.Count)
        For Each item In _pointElevs
            Dim point = points(item.Key)
            vecs.Add(New Vec3(point.X, point.Y, item.Value))
        Next
        ' The sorted set drops duplicate edges and gives them a fixed order.
        Dim segments = New SortedSet(Of ULong)(_segs)
        Dim segs As New List(Of Integer)(segments.Count * 2)
        For Each r In segments
            ' Unpacks a key: the high half is the first index, the low half the second, e.g.
            ' (2<<32)|5 gives 2 and 5.
            Dim i0 = CInt(r >> 32)
            Dim i1 = CInt(r And &HFFFFFFFFUL)
            segs.Add(i0)
            segs.Add(i1)
        Next
        Dim mesh As Mesh = Nothing
        Using mesher As New Mesher(_meshSettings, _addHull)
            mesher.Mesh(vecs, segs, _holeSeeds)
            mesh = mesher.GetMesh
            Dim hulls = mesher.GetHulls()
            ' Only the first hull is returned through convexHull; with none, an empty set is
            ' returned.
            If hulls.Count > 0 Then
                convexHull = New Points3(hulls(0))
            Else
                convexHull = New Points3
            End If
        End Using

        If mesh Is Nothing Then Return New Mesh(0, 0)

        'handle offset mesh here, round output
        If _offsetBy.X <> 0 OrElse _offsetBy.Y <> 0 OrElse _offsetBy.Z <> 0 Then
            mesh.Points.Offset(_offsetBy)
            convexHull.Offset(_offsetBy)
        End If

        If RoundOutputDigits >= 0 Then
            mesh.Points.Round(RoundOutputDigits)
            convexHull.Round(RoundOutputDigits)
        End If

        Return mesh
    End Function

    Private Sub AddSeg(i0 As Integer, i1 As Integer, interp As Boolean)
        ' Drops an edge whose two ends merged into one indexer entry.
        If i0 = i1 Then Exit Sub
        ' Ordering the ends makes (5,2) and (2,5) produce the same key.
        If i0 > i1 Then
            i0.SwapWith(i1)
        End If
        Dim key As ULong = EncodeSeg(i0, i1)
        _segs.Add(key)
        If interp Then
            _segsToInterp.Add(key)
        Else
            _segsToNotInterp.Add(key)
        End If
    End Sub

    Private Function EncodeSeg(i0 As Integer, i1 As Integer) As ULong
        ' Example: indices 1 and 7 pack to &H0000000100000007UL.
        Return CULng(i0) << 32 Or CULng(i1)
    End Function

    Private Function AdjustInputPoint(p As Vec2) As Vec2
        If _applyOffset Then
            ' The first call sets the offset from this point, rounded by Round(0), with Z zero, so
            ' later inputs are relative to it.
            _offsetBy = New Vec3(p.X, p.Y, 0)
            _offsetBy.Round(0)
            _applyOffset = False
        End If
        If RoundInputDigits < 0 Then
            Return New Vec2(p.X - _offsetBy.X, p.Y - _offsetBy.Y)
        Else
            Return New Vec2(Math.Round(p.X - _offsetBy.X, RoundInputDigits), Math.Round(p.Y - _offsetBy.Y, RoundInputDigits))
        End If
    End Function

    Private Function AdjustInputPoint(p As Vec3) As Vec3
        If _applyOffset Then
            ' Unlike the 2D overload, the offset here includes Z, so elevations are shifted and
            ' restored as well.
            _offsetBy = p
            _offsetBy.Round(0)
            _applyOffset = False
        End If
        If RoundInputDigits < 0 Then
            Return p - _offsetBy
        Else
            Return New Vec3(Math.Round(p.X - _offsetBy.X, RoundInputDigits), Math.Round(p.Y - _offsetBy.Y, RoundInputDigits), Math.Round(p.Z - _offsetBy.Z, RoundInputDigits))
        End If
    End Function

    Private Sub SplitSegments()
        'Working with 2D points for selection.
        Dim indexedPoints = New Points2(_indexer.GetDeduplicated)
        ' The kd-tree over merged 2D positions finds points lying near each edge.
        Dim kd = New KdTree2(indexedPoints)

        Dim origSegs As List(Of ULong) = _segs
        ' Edges are rebuilt through AddSeg during recursion, which also appends them again to the
        ' interp lists.
        _segs = New List(Of ULong)
        'NOTE: Not handling first one yet as an interp one, much easier to be conservative on adding to nointerp
        Dim interpOnly As New SortedSet(Of ULong)(_segsToInterp.Except(_segsToNotInterp))
        For Each seg In origSegs
            Dim i0 As Integer = CInt(seg >> 32)
            Dim i1 As Integer = CInt(seg And &HFFFFFFFFUL)
            Dim interp = interpOnly.Contains(seg)
            SplitSegmentsRecursive(i0, i1, interp, indexedPoints, kd)
        Next
    End Sub

    Private Sub SplitSegmentsRecursive(i0 As Integer, i1 As Integer, interp As Boolean, points As Points2, pointKd As KdTree2)
        Dim p0 = points(i0)
        Dim p1 = points(i1)
        Dim pm = (p0 + p1) / 2
        ' Radius squared is slightly more than a quarter of the squared length, so the circle
        ' around the midpoint covers the whole edge. Example: length 10 gives 100/3.99 ≈ 25.06,
        ' radius ≈ 5.006.
        Dim r = (p0.DistanceSqTo(p1)) / 3.99
        Dim neighbors = pointKd.RadiusSqSearch(pm, r, False)
        For Each i In neighbors
            If i = i0 OrElse i = i1 Then Continue For
            Dim point = points(i)
            Dim v = p1 - p0
            ' p is the projection parameter along the edge: 0 at p0 and 1 at p1.
            Dim p = ((point.X - p0.X) * v.X + (point.Y - p0.Y) * v.Y) / v.LengthSquared
            ' Points that project onto or beyond an endpoint cannot split the edge.
            If p <= 0 OrElse p >= 1 Then Continue For
            ' Squared perpendicular distance from the foot of the projection, compared with the
            ' squared split tolerance.
            If ((p0 + p * v).DistanceSqTo(point) < _segTolSq) Then
                ' Fills an unknown elevation linearly along the edge, e.g. z0=10, z1=20 and p=0.25
                ' give 12.5.
                If _pointElevs(i).IsNaN() AndAlso Not interp Then
                    Dim z0 = _pointElevs(i0)
                    Dim z1 = _pointElevs(i1)
                    _pointElevs(i) = z0 + p * (z1 - z0)
                End If
                ' split this segment into two
                SplitSegmentsRecursive(i0, i, interp, points, pointKd)
                SplitSegmentsRecursive(i, i1, interp, points, pointKd)
                Return
            End If
        Next i

        ' No point lies on this edge, so it is kept whole.
        AddSeg(i0, i1, interp)
    End Sub
End Class

' public implicitly rounding and offsetting meshing interface. Input ENU, output could be ENU or DEM.... or could do this in the verb
Public Class GenMesh2

    Public RoundOutputDigits As Integer = 9

    Private ReadOnly _meshSettings As MesherSettings
    Private ReadOnly _addHull As Boolean = False
    ''' <summary>
    ''' Merges points, builds edges and applies the input offset on behalf of this class.
    ''' </summary>
    Private ReadOnly _fixer As SegmentFixer
    Private ReadOnly _tolerance As Double
    Private _holeSeeds As New List(Of Vec2)


    Public Sub New(addHull As Boolean, Optional meshSettings As MesherSettings = Nothing, Optional tolerance As Double? = Nothing, Optional applyOffset As Boolean = True)
        If meshSettings Is Nothing Then
            meshSettings = New MesherSettings With {
                .Refine = False,
                .Tolerance = 0.000000001,
                .HullAlpha = 0
                }
        End If
        _addHull = addHull
        _tolerance = If(tolerance, meshSettings.Tolerance)
        _meshSettings = meshSettings
        ' The same tolerance is passed for both SegmentFixer tolerances.
        _fixer = New SegmentFixer(_tolerance, _tolerance, applyOffset)
    End Sub

    Public Sub AddGeometry(geoms As IEnumerable(Of IGeometry2))
        For Each geom In geoms
            _fixer.AddGeometry(geom)
        Next
    End Sub

    Public Sub AddPoints(points As IEnumerable(Of Vec2))
        For Each point In points
            _fixer.AddPoint(point)
        Next
    End Sub

    Public Sub AddGeometry(geom As IGeometry2)
        _fixer.AddGeometry(geom)
    End Sub

    Public Sub AddGeometry(geom As PolyWithHoles2)
        AddGeometry(CType(geom.poly, IGeometry2))
        For Each hole In geom.holes
            AddGeometry(CType(hole, IGeometry2))
            ' The hole boundary is added as constraint edges before its seed, so the mesher has
            ' edges enclosing the region to leave empty.
            AddHoleFromPoly(hole)
        Next
    End Sub

    Public Sub AddSegment(p0 As Vec2, p1 As Vec2)
        _fixer.AddSegment(p0, p1)
    End Sub

    Public Sub AddHoleSeed(seedPoint As Vec2)
        ' Seeds are stored in input coordinates and shifted only in Exec.
        _holeSeeds.Add(seedPoint)
    End Sub

    ''' <summary>
    ''' Assume the polygon channel fill means "don't meshify inside here"
    ''' </summary>
    Public Sub AddHoleFromPoly(poly As Poly2)
        AddHoleSeed(poly.FindAnInsidePoint)
    End Sub

    Public Function Exec(Optional ByRef convexHull As Points2 = Nothing) As Mesh2
        Dim emptyMesh As New Mesh2(0, 0)
        _fixer.Fix(False)
        Dim points As List(Of Vec2)
        Dim ams As Vec2 'additional mesh shift. For additional translation of the points to deal with precision (e.g., loading UTM or NG co-ordinates).
        ' Returns the shifted points and the shift that was applied.
        Dim offsetPoints = _fixer.GetOffsetPoints()
        points = offsetPoints.Item1
        ams = offsetPoints.Item2
        If points.Count < 3 Then Return emptyMesh

        Dim segs As List(Of Integer) = _fixer.GetIndexedSegmentsFlat
        ' Seeds are moved into the same shifted frame as the points.
        Dim holeSeeds As List(Of Vec2) = _holeSeeds.Select(Function(sp) sp - ams).ToList()
        Dim mesh As Mesh2 = Nothing
        Using mesher As New Mesher2(_meshSettings, _addHull)
            mesher.Mesh(points, segs, holeSeeds)
            mesh = mesher.GetMesh
            Dim hulls = mesher.GetHulls()
            ' Only the first hull is returned through convexHull; with none, an empty set is
            ' returned.
            If hulls.Count > 0 Then
                convexHull = New Points2(hulls(0))
            Else
                convexHull = New Points2
            End If
        End Using

        If mesh Is Nothing Then Return emptyMesh

        'handle offset mesh here, round output
        If ams.X <> 0 OrElse ams.Y <> 0 Then
            mesh.Points.Offset(ams)
            convexHull.Offset(ams)
        End If

        ' A negative RoundOutputDigits leaves points and hull unrounded.
        If RoundOutputDigits >= 0 Then
            mesh.Points.Round(RoundOutputDigits)
            convexHull.Round(RoundOutputDigits)
        End If

        Return mesh
    End Function
End Class
End Namespace
