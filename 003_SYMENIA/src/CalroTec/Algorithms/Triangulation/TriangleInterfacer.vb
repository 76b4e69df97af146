' Triangulates a 2D or 3D point set through TriangleLibrary.Triangulate, with optional constraint
' segments, an outer boundary and holes, and post-processes the result. A caller builds an
' instance with vertices and a mode, may set the input lists, call SetBoundary2D/3D or
' AddHole2D/3D, then runs Triangulate directly or through ThreadProc and reads the results from
' the Get methods. Triangulate first runs PrepareForTriangulation2D or 3D, which compacts, merges
' and re-indexes the inputs and moves them into a local frame whose origin is the floored minimum
' corner. TriangulateHelper then builds the library arguments and switch string, and Triangulate
' shifts the output back, restores Z values and removes duplicate vertices. Progress and abort
' state are shared fields: Abort sets a flag that each Aborted check turns into progress -1, and
' Progress combines the stage counter with the library's counter.
Imports CytaDex
Imports SYMENIA.CalroTec
Imports SYMENIA.CalroTec.Geometry
Imports SYMENIA.ObsaLor
Imports SYMENIA.SVSFEModels

Namespace CalroTec.Algorithms.Triangulation
Public Class TriangleInterfacer

    ''' <summary>
    ''' Read only by PrepareForTriangulation3D when a segment list is set. When True, every input
    ''' vertex survives the compaction step, not only those referenced by segments, boundary or
    ''' holes. The 2D path ignores it.
    ''' </summary>
    Public KeepAllOriginalPoints As Boolean = False
    ''' <summary>
    ''' Shared by every instance built with TriangulationType.Road_Layer_Builder. Those constructors
    ''' assign this object itself, not a clone, and then set its coordTorelance, so every such
    ''' instance sees that value.
    ''' </summary>
    Private Shared _defaultMeshSettings As New MESH_SETTINGS()

    ''' <summary>
    ''' Plain 2D constructor. Settings are derived from the input's bounding box, with the default
    ''' 3D merge distance as the coordinate tolerance. Steiner points are disabled, so
    ''' TriangulateHelper adds no interior grid, and the type stays NotSet, so the non-road switch
    ''' string is used.
    ''' </summary>
    Public Sub New(meshVerticesIn As Polygon2d, mode As TriangulationMode)
        _meshIndexesOut = New List(Of Integer)()
        _meshBoundaryOut = New List(Of Integer)()
        _2dVersion = True
        ' Records the caller's vertex count before SetBoundary or AddHole can append more;
        ' preparation later replaces it with the merged count.
        _meshVerticesInCount = meshVerticesIn.Count
        _meshVerticesIn2D = New Polygon2d(meshVerticesIn)

        ' The double-precision box is converted to the float box that the MESH_SETTINGS
        ' constructor takes.
        Dim bounds As BoundingBox2f = (New BoundingBox2d(meshVerticesIn)).ToBoundingBox2f()
        _meshSettings = New MESH_SETTINGS(bounds.MinX, bounds.MaxX, bounds.MinY, bounds.MaxY)
        _meshSettings.coordTorelance = _meshSettings.DEFAULT_3D_MERGE_DISTANCE
        _mode = mode
        _noSteinerPoints = True
    End Sub

    ''' <summary>
    ''' Caller settings are cloned, so the instance never changes the caller's object. Steiner
    ''' points are allowed, so TriangulateHelper may add a grid and append the switches driven by
    ''' the settings.
    ''' </summary>
    Public Sub New(meshVerticesIn As Polygon2d, mode As TriangulationMode, meshSettings As MESH_SETTINGS)
        _meshIndexesOut = New List(Of Integer)()
        _meshBoundaryOut = New List(Of Integer)()
        _2dVersion = True
        _meshVerticesInCount = meshVerticesIn.Count
        _meshVerticesIn2D = New Polygon2d(meshVerticesIn)
        _meshSettings = meshSettings.Clone()
        _mode = mode
        _noSteinerPoints = False
    End Sub

    ''' <summary>
    ''' The type decides the settings and the Steiner policy. Intersection and Mesh_Generate build
    ''' settings from the bounds and forbid Steiner points. Road_Layer_Builder takes the shared
    ''' default settings with a 0.0009 tolerance and allows them. The stored type also selects the
    ''' switch string and the post-processing branch in Triangulate.
    ''' </summary>
    Public Sub New(meshVerticesIn As Polygon2d, mode As TriangulationMode, type As TriangulationType)
        _meshIndexesOut = New List(Of Integer)()
        _meshBoundaryOut = New List(Of Integer)()
        _2dVersion = True
        _meshVerticesInCount = meshVerticesIn.Count
        _meshVerticesIn2D = New Polygon2d(meshVerticesIn)

        Dim bounds As BoundingBox2f = (New BoundingBox2d(meshVerticesIn)).ToBoundingBox2f()
        _mode = mode
        _meshingType = type

        If type = TriangulationType.Intersection Then
            _meshSettings = New MESH_SETTINGS(bounds.MinX, bounds.MaxX, bounds.MinY, bounds.MaxY)
            _noSteinerPoints = True
        ElseIf type = TriangulationType.Mesh_Generate Then
            _meshSettings = New MESH_SETTINGS(bounds.MinX, bounds.MaxX, bounds.MinY, bounds.MaxY)
            _noSteinerPoints = True
        ElseIf type = TriangulationType.Road_Layer_Builder Then
            _meshSettings = _defaultMeshSettings
            _meshSettings.coordTorelance = 0.0009F
            _noSteinerPoints = False
        End If
    End Sub

    ''' <summary>
    ''' 3D constructors mirror the 2D ones, with _2dVersion False so that Triangulate takes the 3D
    ''' path and carries Z. This plain form derives its settings only from the XY extent and leaves
    ''' coordTorelance unset.
    ''' </summary>
    Public Sub New(meshVerticesIn As Polygon3d, mode As TriangulationMode)
        _meshIndexesOut = New List(Of Integer)()
        _meshBoundaryOut = New List(Of Integer)()
        _2dVersion = False
        _meshVerticesInCount = meshVerticesIn.Count
        _meshVerticesIn3D = New Polygon3d(meshVerticesIn)

        Dim bounds As BoundingBox3f = (New BoundingBox3d(meshVerticesIn)).ToBoundingBox3f()
        _meshSettings = New MESH_SETTINGS(bounds.MinX, bounds.MaxX, bounds.MinY, bounds.MaxY)
        _mode = mode
        _noSteinerPoints = True
    End Sub

    ''' <summary>
    ''' Clones the caller's settings and allows Steiner points, as the 2D form with settings does.
    ''' </summary>
    Public Sub New(meshVerticesIn As Polygon3d, mode As TriangulationMode, meshSettings As MESH_SETTINGS)
        _meshIndexesOut = New List(Of Integer)()
        _meshBoundaryOut = New List(Of Integer)()
        _2dVersion = False
        _meshVerticesInCount = meshVerticesIn.Count
        _meshVerticesIn3D = New Polygon3d(meshVerticesIn)
        _meshSettings = meshSettings.Clone()
        _mode = mode
        _noSteinerPoints = False
    End Sub

    ''' <summary>
    ''' Chooses settings and Steiner policy by type in the same way as the 2D typed constructor.
    ''' </summary>
    Public Sub New(meshVerticesIn As Polygon3d, mode As TriangulationMode, type As TriangulationType)
        _meshIndexesOut = New List(Of Integer)()
        _meshBoundaryOut = New List(Of Integer)()
        _2dVersion = False
        _meshVerticesInCount = meshVerticesIn.Count
        _meshVerticesIn3D = New Polygon3d(meshVerticesIn)

        Dim bounds As BoundingBox3f = (New BoundingBox3d(meshVerticesIn)).ToBoundingBox3f()
        _mode = mode
        _meshingType = type

        If type = TriangulationType.Intersection Then
            _meshSettings = New MESH_SETTINGS(bounds.MinX, bounds.MaxX, bounds.MinY, bounds.MaxY)
            _noSteinerPoints = True
        ElseIf type = TriangulationType.Mesh_Generate Then
            _meshSettings = New MESH_SETTINGS(bounds.MinX, bounds.MaxX, bounds.MinY, bounds.MaxY)
            _noSteinerPoints = True
        ElseIf type = TriangulationType.Road_Layer_Builder Then
            _meshSettings = _defaultMeshSettings
            _meshSettings.coordTorelance = 0.0009F
            _noSteinerPoints = False
        End If
    End Sub

    ''' <summary>
    ''' Returns triangles as index triples into the caller's data. It drops points with invalid
    ''' coordinates and points closer than 0.0009 in XY to an already kept one, triangulates the
    ''' rest as an unconstrained road layer, and maps the indexes back. Example: data [A, B, B2, C]
    ''' with B2 within 0.0009 of B keeps [A, B, C] with map [0, 1, 3], so triangle (0, 1, 2) is
    ''' returned as (0, 1, 3).
    ''' </summary>
    Public Shared Function TriangulateAndGetTriangleList(data As Polygon3d) As List(Of Integer)
        Dim filteredData As Polygon3d = New Polygon3d(data.Count)
        Dim filteredDataInA2Data As List(Of Integer) = New List(Of Integer)(data.Count)

        Using kd As IntegerKDTree2D = New IntegerKDTree2D()

            For p As Integer = 0 To data.Count - 1

                If data(p).HasValidCoordinates Then
                    Dim m As Integer
                    Dim nearestX As Double
                    Dim nearestY As Double

                    ' The kept-point test compares squared distance with 0.00000081, which is
                    ' 0.0009 squared. A point 0.0005 from a kept one gives 0.00000025 and is
                    ' dropped; an empty tree always keeps the point.
                    If Not kd.FindNearest(data(p).X, data(p).Y, nearestX, nearestY, m) OrElse (data(p).X - nearestX) ^ 2 + (data(p).Y - nearestY) ^ 2 >= 0.00000081 Then
                        ' The tree stores the position in data, but only its distance test is used
                        ' here.
                        kd.InsertNode(data(p).X, data(p).Y, p)
                        filteredData.Add(data(p))
                        ' filteredDataInA2Data(i) is the position in data of the i-th kept point;
                        ' it drives the remap at the end.
                        filteredDataInA2Data.Add(p)
                    End If
                End If
            Next
        End Using

        ' Road_Layer_Builder makes Triangulate snap any extra output vertex onto its nearest input
        ' vertex, so the output vertex list is expected to match filteredData one for one.
        Dim bt As New TriangleInterfacer(filteredData, TriangulationMode.Unconstrained, TriangulationType.Road_Layer_Builder)
        bt.Triangulate()
        Dim m3D As Polygon3d = bt.GetMeshVertices3D()

        ' If the counts differ, the output indexes would not line up with filteredDataInA2Data, so
        ' the caller gets Nothing.
        If m3D Is Nothing OrElse m3D.Count <> filteredData.Count Then
            Return Nothing
        End If

        Dim filteredTriangleList As List(Of Integer) = bt.GetMeshIndexes()
        ' Both names refer to the same list, so the remap below overwrites the triangulator's own
        ' index list in place and returns it.
        Dim originalTriangleList As List(Of Integer) = filteredTriangleList

        For i As Integer = 0 To filteredTriangleList.Count - 1
            originalTriangleList(i) = filteredDataInA2Data(filteredTriangleList(i))
        Next

        Return originalTriangleList
    End Function

    ''' <summary>
    ''' Triangulates data unconstrained as a road layer and returns the library's boundary pairs.
    ''' When the output has as many vertices as data, the pairs are returned as they are. When it
    ''' has fewer, data is replaced through ByRef by the output vertices, so the pairs index the new
    ''' list. When it has more, only pairs with both indexes below data.Count are kept.
    ''' </summary>
    Public Shared Function TriangulateAndGetBoundaryList(ByRef data As Polygon3d) As List(Of Integer)
        Dim bt As New TriangleInterfacer(data, TriangulationMode.Unconstrained, TriangulationType.Road_Layer_Builder)
        bt.Triangulate()

        If data.Count = bt.GetMeshVertices3D().Count Then
            Return bt.GetMeshBoundary()
        ElseIf data.Count > bt.GetMeshVertices3D().Count Then
            data = bt.GetMeshVertices3D()
            Return bt.GetMeshBoundary()
        End If

        Dim filteredBoundaryList As List(Of Integer) = bt.GetMeshBoundary()
        Dim originalBoundaryList As New List(Of Integer)(filteredBoundaryList.Count)

        ' Steps through the list in pairs; the p + 1 check drops a trailing unpaired index.
        For p As Integer = 0 To filteredBoundaryList.Count - 1 Step 2

            If p + 1 < filteredBoundaryList.Count AndAlso filteredBoundaryList(p) < data.Count AndAlso filteredBoundaryList(p + 1) < data.Count Then
                originalBoundaryList.AddRange(filteredBoundaryList.GetRange(p, 2))
            End If
        Next

        Return originalBoundaryList
    End Function

    ''' <summary>
    ''' Prepares the 2D state and returns True when there is nothing to triangulate. With a segment
    ''' list, it first keeps only the vertices that constraints reference and renumbers the lists.
    ''' It then shifts every vertex by the floored box minimum, rounds to nine decimals and merges
    ''' coincident points, remaps segments, boundary and holes to the merged vertices, and builds
    ''' _boundary and one inside point per hole. The nodeRemover it creates goes back to the caller
    ''' for TriangulateHelper's grid lookups.
    ''' </summary>
    Private Function PrepareForTriangulation2D(ByRef nodeRemover As RemoveDuplicateNodes2D) As Boolean

        If _segmentsListIn IsNot Nothing Then
            ' Keys are the vertex indexes used by any constraint, each starting at -1; the compact
            ' indexes are filled in below. Because every index taken from these lists is a key,
            ' the later lookups find an entry for each of them.
            Dim triIndexToNewIndex As New SortedDictionary(Of Integer, Integer)()

            For p As Integer = 0 To _segmentsListIn.Count - 1

                If Not triIndexToNewIndex.ContainsKey(_segmentsListIn(p)) Then
                    triIndexToNewIndex.Add(_segmentsListIn(p), -1)
                End If
            Next

            ' A boundary list with two or fewer entries is ignored here and in every later
            ' boundary step.
            If _boundaryListIn IsNot Nothing AndAlso _boundaryListIn.Count > 2 Then

                For p As Integer = 0 To _boundaryListIn.Count - 1

                    If Not triIndexToNewIndex.ContainsKey(_boundaryListIn(p)) Then
                        triIndexToNewIndex.Add(_boundaryListIn(p), -1)
                    End If
                Next
            End If

            If _holesListIn IsNot Nothing AndAlso _holesListIn.Count > 0 Then

                For p As Integer = 0 To _holesListIn.Count - 1

                    For u As Integer = 0 To _holesListIn(p).Count - 1

                        If Not triIndexToNewIndex.ContainsKey(_holesListIn(p)(u)) Then
                            triIndexToNewIndex.Add(_holesListIn(p)(u), -1)
                        End If
                    Next
                Next
            End If

            ' Example: with 10 vertices and segments {4, 7}, only vertices 4 and 7 are kept. They
            ' become 0 and 1, and the segment list turns into {0, 1}.
            Dim keepPointFlags As New List(Of Boolean)(_meshVerticesIn2D.Count)

            For p As Integer = 0 To _meshVerticesIn2D.Count - 1
                keepPointFlags.Add(triIndexToNewIndex.ContainsKey(p))
            Next

            Dim new2Old As New Polygon2d()
            Dim count As Integer = 0

            For p As Integer = 0 To _meshVerticesIn2D.Count - 1

                If keepPointFlags(p) Then
                    new2Old.Add(_meshVerticesIn2D(p))
                    ' Compact indexes are assigned in ascending input order, so the kept vertices
                    ' keep their relative order.
                    triIndexToNewIndex(p) = count
                    count += 1
                End If
            Next

            _meshVerticesIn2D = new2Old

            ' Do segment list
            Dim newSegmentList As New List(Of Integer)()

            For p As Integer = 0 To _segmentsListIn.Count - 1 Step 2

                ' A pair is dropped when either index is negative, when it has no partner, or when
                ' both ends map to the same compact vertex.
                If p + 1 < _segmentsListIn.Count AndAlso _segmentsListIn(p) >= 0 AndAlso _segmentsListIn(p + 1) >= 0 Then
                    Dim v0 As Integer = triIndexToNewIndex(_segmentsListIn(p))
                    Dim v1 As Integer = triIndexToNewIndex(_segmentsListIn(p + 1))

                    If v0 <> v1 AndAlso v0 <> -1 AndAlso v1 <> -1 Then
                        newSegmentList.Add(v0)
                        newSegmentList.Add(v1)
                    End If
                End If
            Next

            _segmentsListIn = newSegmentList

            ' Do boundary list
            If _boundaryListIn IsNot Nothing AndAlso _boundaryListIn.Count > 2 Then
                Dim newBoundaryList As New List(Of Integer)()

                For p As Integer = 0 To _boundaryListIn.Count - 1 Step 2

                    If p + 1 < _boundaryListIn.Count AndAlso _boundaryListIn(p) >= 0 AndAlso _boundaryListIn(p + 1) >= 0 Then
                        Dim v0 As Integer = triIndexToNewIndex(_boundaryListIn(p))
                        Dim v1 As Integer = triIndexToNewIndex(_boundaryListIn(p + 1))

                        If v0 <> v1 AndAlso v0 <> -1 AndAlso v1 <> -1 Then
                            newBoundaryList.Add(v0)
                            newBoundaryList.Add(v1)
                        End If
                    End If
                Next

                _boundaryListIn = newBoundaryList
            End If

            ' Do holes list
            If _holesListIn IsNot Nothing AndAlso _holesListIn.Count > 0 Then
                Dim newHolesList As New List(Of List(Of Integer))()

                For p As Integer = 0 To _holesListIn.Count - 1
                    newHolesList.Add(New List(Of Integer)())

                    For u As Integer = 0 To _holesListIn(p).Count - 1

                        If _holesListIn(p)(u) >= 0 Then

                            ' A hole entry that repeats the previous input entry is skipped. The
                            ' check below also avoids appending the same compact index twice in a
                            ' row.
                            If u = 0 OrElse _holesListIn(p)(u - 1) <> _holesListIn(p)(u) Then
                                Dim v As Integer = triIndexToNewIndex(_holesListIn(p)(u))

                                If v <> -1 Then

                                    ' If hole is already closed, don't add first element twice.
                                    If newHolesList(newHolesList.Count - 1).Count = 0 OrElse newHolesList(newHolesList.Count - 1)(newHolesList(newHolesList.Count - 1).Count - 1) <> v Then
                                        newHolesList(newHolesList.Count - 1).Add(v)
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next

                _holesListIn = newHolesList
            End If

            ' The value 5 marks the end of the compaction stage on the progress scale that later
            ' stages add to.
            _progress = 5
        End If

        ' The local origin is the box minimum rounded down to whole units. Example: MinX 1234.7
        ' becomes 1234, so a vertex at 1240.25 is handled as 6.25. Triangulate adds this origin
        ' back to the output, and the error parsing in TriangulateHelper does the same.
        _bb2 = New BoundingBox2d(_meshVerticesIn2D)
        _bb2.MinX = Math.Floor(_bb2.MinX)
        _bb2.MinY = Math.Floor(_bb2.MinY)
        Dim preserveMesh As Polygon2d = _meshVerticesIn2D
        ' Replaces whatever nodeRemover the caller passed in. The code after the loop reads
        ' _meshVerticesIn2D as the vertices that AddNonDuplicate accepted, which is why it is
        ' taken from Result before the loop runs.
        nodeRemover = New RemoveDuplicateNodes2D(0.0, 0.0, 9)
        _meshVerticesIn2D = nodeRemover.Result

        For p As Integer = 0 To preserveMesh.Count - 1
            Dim v As New Vector2d()
            v.X = preserveMesh(p).X - _bb2.MinX
            v.Y = preserveMesh(p).Y - _bb2.MinY
            ' Rounding to nine decimals before the add makes points that differ only beyond that
            ' precision coincide. Every later lookup shifts and rounds the same way so it finds
            ' the same entry.
            v.Round(9)
            nodeRemover.AddNonDuplicate(v)
        Next

        ' From here on the count is the merged count, not the constructor's.
        _meshVerticesInCount = _meshVerticesIn2D.Count

        ' compact segments list according to removed duplicates
        If _meshVerticesIn2D.Count <> preserveMesh.Count AndAlso _segmentsListIn IsNot Nothing Then
            Dim originalList As List(Of Integer) = _segmentsListIn
            Dim nv As New Vector2d()
            _segmentsListIn = New List(Of Integer)()

            For p As Integer = 0 To originalList.Count - 1 Step 2
                nv.SetValues(preserveMesh(originalList(p)).X - _bb2.MinX, preserveMesh(originalList(p)).Y - _bb2.MinY)
                nv.Round(9)
                Dim index0 As Integer = nodeRemover.GetIndex(nv)
                nv.SetValues(preserveMesh(originalList(p + 1)).X - _bb2.MinX, preserveMesh(originalList(p + 1)).Y - _bb2.MinY)
                nv.Round(9)
                Dim index1 As Integer = nodeRemover.GetIndex(nv)

                If index0 >= 0 AndAlso index1 >= 0 AndAlso index0 <> index1 Then
                    _segmentsListIn.Add(index0)
                    _segmentsListIn.Add(index1)
                End If
            Next
        End If

        ' An index boundary is chained into polygons, and only the first polygon becomes
        ' _boundary2D.
        If _boundaryListIn IsNot Nothing AndAlso _boundaryListIn.Count > 2 Then
            Dim boundaryPolygons As List(Of List(Of Integer)) = Miscellaneous.SortLineSegmentsIntoPolygons(_boundaryListIn)
            Dim boundaryIn As New List(Of Integer)()
            Dim polygonCount As Integer = boundaryPolygons.Count

            If boundaryPolygons.Count > 0 Then
                boundaryIn = boundaryPolygons(0)
            End If

            _boundary2D = New Polygon2d()

            ' compact segments list according to removed duplicates
            If _meshVerticesIn2D.Count = preserveMesh.Count Then

                For p As Integer = 0 To boundaryIn.Count - 1
                    _boundary2D.Add(_meshVerticesIn2D(boundaryIn(p)))
                Next
            Else
                Dim originalList As List(Of Integer) = boundaryIn
                Dim nv As New Vector2d()

                For p As Integer = 0 To originalList.Count - 1
                    nv.SetValues(preserveMesh(originalList(p)).X - _bb2.MinX, preserveMesh(originalList(p)).Y - _bb2.MinY)
                    nv.Round(9)
                    Dim index0 As Integer = nodeRemover.GetIndex(nv)

                    If index0 >= 0 AndAlso (p = 0 OrElse _boundaryListIn(p - 1) <> index0) Then
                        _boundary2D.Add(_meshVerticesIn2D(index0))
                    End If
                Next

                ' _boundaryListIn is rebuilt entry by entry with the merged indexes; entries whose
                ' lookup misses are left out.
                originalList = _boundaryListIn
                _boundaryListIn = New List(Of Integer)()

                For p As Integer = 0 To originalList.Count - 1
                    nv.SetValues(preserveMesh(originalList(p)).X - _bb2.MinX, preserveMesh(originalList(p)).Y - _bb2.MinY)
                    nv.Round(9)
                    Dim index0 As Integer = nodeRemover.GetIndex(nv)

                    If index0 >= 0 Then
                        _boundaryListIn.Add(index0)
                    End If
                Next
            End If
        ElseIf _boundary2D IsNot Nothing Then
            _boundaryListIn = New List(Of Integer)()

            For p As Integer = 0 To _boundary2D.Count - 1
                _boundary2D(p).X -= _bb2.MinX
                _boundary2D(p).Y -= _bb2.MinY
                _boundary2D(p).Round(9)
                Dim index As Integer = nodeRemover.GetIndex(_boundary2D(p))

                If index >= 0 Then

                    If _boundaryListIn.Count = 0 Then
                        _boundaryListIn.Add(index)
                    Else
                        _boundaryListIn.Add(index)
                        _boundaryListIn.Add(index)
                    End If
                End If
            Next

            If _boundaryListIn.Count > 0 Then
                _boundaryListIn.Add(_boundaryListIn(0))
            End If
        End If

        ' _boundary is the polygon TriangulateHelper tests grid points against and that the abort
        ' check below inspects. An empty one is treated as no boundary.
        _boundary = _boundary2D

        If _boundary IsNot Nothing AndAlso _boundary.Count = 0 Then
            _boundary = Nothing
        End If

        ' Hole points are stored flat as x, y, one pair per hole, and passed to the library with
        ' the segments.
        _holePoints = New List(Of Double)()

        If _holesListIn IsNot Nothing AndAlso _holesListIn.Count > 0 Then
            Dim preserveHole As List(Of Integer)
            Dim index As Integer
            Dim v As New Vector2d()

            For p As Integer = 0 To _holesListIn.Count - 1
                preserveHole = _holesListIn(p)
                _holesListIn(p) = New List(Of Integer)()

                ' Each hole entry is remapped through its shifted, rounded coordinates to a merged
                ' vertex index.
                For u As Integer = 0 To preserveHole.Count - 1
                    v.SetValues(preserveMesh(preserveHole(u)).X - _bb2.MinX, preserveMesh(preserveHole(u)).Y - _bb2.MinY)
                    v.Round(9)
                    index = nodeRemover.GetIndex(v)
                    _holesListIn(p).Add(index)
                Next

                Dim hp2 As New Polygon2d()

                For Each index2 As Integer In _holesListIn(p)
                    hp2.Add(_meshVerticesIn2D(index2))
                Next

                ' FindInsidePoint gives the single point inside each hole ring that the library
                ' receives for that hole.
                Dim insidePoint As Vector2d = hp2.FindInsidePoint()
                _holePoints.Add(insidePoint.X)
                _holePoints.Add(insidePoint.Y)
            Next
        End If

        ' Returns True, meaning abort, when the boundary has fewer than three points or zero area,
        ' or when fewer than three vertices remain. Triangulate then sets progress to -1 and
        ' builds no output.
        If _boundary IsNot Nothing Then

            If _boundary.Count < 3 Then
                Return True
            ElseIf _boundary.Area() = 0.0 Then
                Return True
            End If
        End If

        If _meshVerticesIn2D.Count < 3 Then

            'nothing to triangulate 
            Return True
        End If

        Return False
    End Function

    ''' <returns>True if algorithm has aborted.</returns>
    Private Function PrepareForTriangulation3D(ByRef nodeRemover As RemoveDuplicateNodes3D) As Boolean

        ' With a segment list, the compaction works as in 2D: only vertices used by segments,
        ' boundary or holes are kept and renumbered, unless KeepAllOriginalPoints keeps them all.
        If _segmentsListIn IsNot Nothing Then
            Dim triIndexToNewIndex As New SortedDictionary(Of Integer, Integer)()

            For p As Integer = 0 To _segmentsListIn.Count - 1

                If Not triIndexToNewIndex.ContainsKey(_segmentsListIn(p)) Then
                    triIndexToNewIndex.Add(_segmentsListIn(p), -1)
                End If
            Next

            If _boundaryListIn IsNot Nothing AndAlso _boundaryListIn.Count > 2 Then

                For p As Integer = 0 To _boundaryListIn.Count - 1

                    If Not triIndexToNewIndex.ContainsKey(_boundaryListIn(p)) Then
                        triIndexToNewIndex.Add(_boundaryListIn(p), -1)
                    End If
                Next
            End If

            If _holesListIn IsNot Nothing AndAlso _holesListIn.Count > 0 Then

                For p As Integer = 0 To _holesListIn.Count - 1

                    For u As Integer = 0 To _holesListIn(p).Count - 1

                        If Not triIndexToNewIndex.ContainsKey(_holesListIn(p)(u)) Then
                            triIndexToNewIndex.Add(_holesListIn(p)(u), -1)
                        End If
                    Next
                Next
            End If

            Dim keepPointFlags As New List(Of Boolean)(_meshVerticesIn3D.Count)

            For p As Integer = 0 To _meshVerticesIn3D.Count - 1

                ' With KeepAllOriginalPoints set, every vertex is kept, so the compact numbering
                ' equals the input numbering and only the constraint lists get cleaned.
                If Not KeepAllOriginalPoints Then
                    keepPointFlags.Add(triIndexToNewIndex.ContainsKey(p))
                Else
                    keepPointFlags.Add(True)
                End If
            Next

            Dim new2Old As New Polygon3d()
            Dim count As Integer = 0

            For p As Integer = 0 To _meshVerticesIn3D.Count - 1

                If keepPointFlags(p) Then
                    new2Old.Add(_meshVerticesIn3D(p))
                    triIndexToNewIndex(p) = count
                    count += 1
                End If
            Next

            _meshVerticesIn3D = new2Old

            ' Do segment list
            Dim newSegmentList As New List(Of Integer)(_segmentsListIn.Count)

            For p As Integer = 0 To _segmentsListIn.Count - 1 Step 2

                If p + 1 < _segmentsListIn.Count AndAlso _segmentsListIn(p) >= 0 AndAlso _segmentsListIn(p + 1) >= 0 Then
                    Dim v0 As Integer = triIndexToNewIndex(_segmentsListIn(p))
                    Dim v1 As Integer = triIndexToNewIndex(_segmentsListIn(p + 1))

                    If v0 <> v1 AndAlso v0 <> -1 AndAlso v1 <> -1 Then
                        newSegmentList.Add(v0)
                        newSegmentList.Add(v1)
                    End If
                End If
            Next

            _segmentsListIn = newSegmentList

            ' Do boundary list
            If _boundaryListIn IsNot Nothing AndAlso _boundaryListIn.Count > 2 Then
                Dim newBoundaryList As New List(Of Integer)(_boundaryListIn.Count)

                For p As Integer = 0 To _boundaryListIn.Count - 1 Step 2

                    If p + 1 < _boundaryListIn.Count AndAlso _boundaryListIn(p) >= 0 AndAlso _boundaryListIn(p + 1) >= 0 Then
                        Dim v0 As Integer = triIndexToNewIndex(_boundaryListIn(p))
                        Dim v1 As Integer = triIndexToNewIndex(_boundaryListIn(p + 1))

                        If v0 <> v1 AndAlso v0 <> -1 AndAlso v1 <> -1 Then
                            newBoundaryList.Add(v0)
                            newBoundaryList.Add(v1)
                        End If
                    End If
                Next

                _boundaryListIn = newBoundaryList
            End If

            ' Do holes list
            If _holesListIn IsNot Nothing AndAlso _holesListIn.Count > 0 Then
                Dim newHolesList As New List(Of List(Of Integer))()

                For p As Integer = 0 To _holesListIn.Count - 1
                    newHolesList.Add(New List(Of Integer)())

                    For u As Integer = 0 To _holesListIn(p).Count - 1

                        If _holesListIn(p)(u) >= 0 Then

                            If u = 0 OrElse _holesListIn(p)(u - 1) <> _holesListIn(p)(u) Then
                                Dim v As Integer = triIndexToNewIndex(_holesListIn(p)(u))

                                If v <> -1 Then

                                    ' If hole is already closed, don't add first element twice.
                                    If newHolesList(newHolesList.Count - 1).Count = 0 OrElse newHolesList(newHolesList.Count - 1)(newHolesList(newHolesList.Count - 1).Count - 1) <> v Then

                                        ' On the last input entry, an index equal to the ring's
                                        ' first one is the closing repeat and is not appended, so
                                        ' each hole is stored as an open ring.
                                        If u = _holesListIn(p).Count - 1 Then

                                            ' Last element is same as first.
                                            If newHolesList(newHolesList.Count - 1)(0) <> v Then
                                                newHolesList(newHolesList.Count - 1).Add(v)
                                            End If
                                        Else
                                            newHolesList(newHolesList.Count - 1).Add(v)
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next

                _holesListIn = newHolesList
            End If

            _progress = 5
        End If

        ' Merge stage: each vertex is either added to newVertices or mapped to an existing one
        ' within mergeDistance in XY. originalIndexToNewIndexMap records where each input index
        ' ended up, and the kd tree stores positions in newVertices.
        If _meshVerticesIn3D.Count > 0 Then
            Dim mergeDistance As Double = GeneralDEF.FULLDECTHRESH
            Dim prePoints As Integer = _progress
            Dim originalIndexToNewIndexMap As Integer() = New Integer(_meshVerticesIn3D.Count - 1) {}
            Dim originalIndexToNewIndexMapLength As Integer = originalIndexToNewIndexMap.Length
            Dim newVertices As New Polygon3d()
            Dim bounds3 As New BoundingBox3d(_meshVerticesIn3D)

            Using kd As New IntegerKDTree2D()
                Dim segmentLimit As Dictionary(Of Integer, Integer) = Nothing
                Dim progressTotal As Integer = _meshVerticesIn3D.Count

                ' With MergeablePointsIn set, two passes run. Vertices not in the list go first
                ' and stay as inserted; listed vertices run second and snap onto an earlier one
                ' within range. A listed vertex therefore maps to a nearby unlisted one even if it
                ' comes earlier in the input.
                If _mergeablePointsIn IsNot Nothing Then
                    segmentLimit = _mergeablePointsIn.ToDictionary(Function(k) k)
                    ' progressTotal is doubled so that the two passes share this stage's progress
                    ' range.
                    progressTotal = _meshVerticesIn3D.Count * 2

                    For index As Integer = 0 To _meshVerticesIn3D.Count - 1

                        If Not segmentLimit.ContainsKey(index) Then
                            Dim x As Double = _meshVerticesIn3D(index).X
                            Dim y As Double = _meshVerticesIn3D(index).Y
                            Dim nearestX As Double
                            Dim nearestY As Double
                            Dim foundIndex As Integer

                            ' Squared distances are compared, so a vertex exactly mergeDistance
                            ' away is kept separate.
                            If Not kd.FindNearest(x, y, nearestX, nearestY, foundIndex) OrElse (x - nearestX) * (x - nearestX) + (y - nearestY) * (y - nearestY) >= mergeDistance * mergeDistance Then
                                kd.InsertNode(x, y, newVertices.Count)
                                originalIndexToNewIndexMap(index) = newVertices.Count
                                newVertices.Add(_meshVerticesIn3D(index))
                            Else
                                originalIndexToNewIndexMap(index) = foundIndex
                            End If

                            'stop if algorithim is aborted
                            If Aborted() Then
                                Return True
                            End If
                        End If

                        ' Multiplication happens before integer division. Example: with 200
                        ' vertices and progressTotal 400, index 100 adds 5 * 100 \ 400 = 1.
                        _progress = prePoints + 5 * index \ progressTotal
                    Next
                End If

                For index As Integer = 0 To _meshVerticesIn3D.Count - 1

                    If segmentLimit Is Nothing OrElse segmentLimit.ContainsKey(index) Then
                        Dim x As Double = _meshVerticesIn3D(index).X
                        Dim y As Double = _meshVerticesIn3D(index).Y
                        Dim nearestX As Double
                        Dim nearestY As Double
                        Dim foundIndex As Integer

                        If Not kd.FindNearest(x, y, nearestX, nearestY, foundIndex) OrElse (x - nearestX) * (x - nearestX) + (y - nearestY) * (y - nearestY) >= mergeDistance * mergeDistance Then
                            kd.InsertNode(x, y, newVertices.Count)
                            originalIndexToNewIndexMap(index) = newVertices.Count
                            newVertices.Add(_meshVerticesIn3D(index))
                        Else
                            originalIndexToNewIndexMap(index) = foundIndex
                        End If

                        'stop if algorithim is aborted
                        If Aborted() Then
                            Return True
                        End If
                    End If

                    'update the progress
                    If progressTotal > _meshVerticesIn3D.Count Then
                        ' In the two-pass case the second pass starts 5 higher. Without mergeable
                        ' points this stage moves progress by up to 10; for example, 100 vertices
                        ' at index 50 add 10 * 50 \ 100 = 5.
                        _progress = prePoints + 5 + 5 * index \ progressTotal
                    Else
                        _progress = prePoints + 10 * index \ progressTotal
                    End If
                Next

                ' _meshVerticesIn3D is replaced before the segments are processed.
                ' AddAllSegmentPieces3D reads vertices by the kd tree's indexes, and those are
                ' positions in newVertices.
                _meshVerticesIn3D.Clear()
                _meshVerticesIn3D.AddRange(newVertices)
                _progress = prePoints + 10

                ' compact segments list according to removed duplicates
                If _segmentsListIn IsNot Nothing Then
                    Dim overlappingSegmentSplitter As OverlappingSegmentSplitterV2
                    prePoints = _progress
                    Dim newSegmentsList As New List(Of Integer)()

                    For i As Integer = 0 To _segmentsListIn.Count - 1 Step 2

                        If i + 1 < _segmentsListIn.Count AndAlso _segmentsListIn(i) >= 0 AndAlso _segmentsListIn(i) < originalIndexToNewIndexMapLength AndAlso _segmentsListIn(i + 1) >= 0 AndAlso _segmentsListIn(i + 1) < originalIndexToNewIndexMapLength Then
                            Dim v0 As Integer = originalIndexToNewIndexMap(_segmentsListIn(i))
                            Dim v1 As Integer = originalIndexToNewIndexMap(_segmentsListIn(i + 1))

                            If v0 <> -1 AndAlso v1 <> -1 AndAlso v0 <> v1 Then
                                AddAllSegmentPieces3D(kd, v0, v1, newSegmentsList)
                            End If
                        End If

                        'stop if algorithim is aborted
                        If Aborted() Then
                            Return True
                        End If
                    Next

                    _segmentsListIn.Clear()
                    _segmentsListIn.AddRange(newSegmentsList)

                    'remove overlapping line segments
                    overlappingSegmentSplitter = New OverlappingSegmentSplitterV2(_meshVerticesIn3D.Count, _segmentsListIn.Count)

                    _meshVerticesIn3D.ForEach(Sub(vertex) overlappingSegmentSplitter.AddOriginalPoint(vertex.X, vertex.Y, vertex.Z))

                    For i As Integer = 0 To _segmentsListIn.Count - 2 Step 2
                        overlappingSegmentSplitter.AddSegment(_segmentsListIn(i), _segmentsListIn(i + 1))
                        ' update the progress
                        _progress = prePoints + 10 * i \ _segmentsListIn.Count \ 2

                        'stop if algorithim is aborted
                        If Aborted() Then
                            Return True
                        End If
                    Next

                    ' get the segments back
                    _segmentsListIn = overlappingSegmentSplitter.ExtractOverlappingSegmentIndices()
                    _progress = prePoints + 10
                End If
            End Using

            'update elevations
            If _elevationsMeshIndexesIn IsNot Nothing Then
                Dim newElevationsList As New List(Of Integer)()

                For p As Integer = 0 To _elevationsMeshIndexesIn.Count - 1 Step 3

                    If p + 2 < _elevationsMeshIndexesIn.Count AndAlso _elevationsMeshIndexesIn(p) >= 0 AndAlso _elevationsMeshIndexesIn(p) < originalIndexToNewIndexMapLength AndAlso _elevationsMeshIndexesIn(p + 1) >= 0 AndAlso _elevationsMeshIndexesIn(p + 1) < originalIndexToNewIndexMapLength AndAlso _elevationsMeshIndexesIn(p + 2) >= 0 AndAlso _elevationsMeshIndexesIn(p + 2) < originalIndexToNewIndexMapLength Then
                        Dim v0 As Integer = originalIndexToNewIndexMap(_elevationsMeshIndexesIn(p))
                        Dim v1 As Integer = originalIndexToNewIndexMap(_elevationsMeshIndexesIn(p + 1))
                        Dim v2 As Integer = originalIndexToNewIndexMap(_elevationsMeshIndexesIn(p + 2))

                        If v0 <> v1 AndAlso v1 <> v2 AndAlso v0 <> v2 Then
                            newElevationsList.Add(v0)
                            newElevationsList.Add(v1)
                            newElevationsList.Add(v2)
                        End If
                    End If
                Next

                _elevationsMeshIndexesIn.Clear()
                _elevationsMeshIndexesIn.AddRange(newElevationsList)
            End If

            'update boundary list
            If _boundaryListIn IsNot Nothing Then
                Dim newBoundaryList As New List(Of Integer)()

                For p As Integer = 0 To _boundaryListIn.Count - 1

                    If _boundaryListIn(p) >= 0 AndAlso _boundaryListIn(p) < originalIndexToNewIndexMapLength Then
                        Dim v0 As Integer = originalIndexToNewIndexMap(_boundaryListIn(p))
                        newBoundaryList.Add(v0)
                    End If
                Next

                _boundaryListIn.Clear()
                _boundaryListIn.AddRange(newBoundaryList)
            End If

            'update holes list
            If _holesListIn IsNot Nothing Then
                Dim newHolesList As New List(Of List(Of Integer))()

                For p As Integer = 0 To _holesListIn.Count - 1
                    Dim newHoleList As New List(Of Integer)()

                    For u As Integer = 0 To _holesListIn(p).Count - 1

                        If _holesListIn(p)(u) >= 0 AndAlso _holesListIn(p)(u) < originalIndexToNewIndexMapLength Then
                            Dim v As Integer = originalIndexToNewIndexMap(_holesListIn(p)(u))
                            newHoleList.Add(v)
                        End If
                    Next

                    newHolesList.Add(newHoleList)
                Next

                _holesListIn.Clear()
                _holesListIn.AddRange(newHolesList)
            End If
        End If

        ' When the boundary came from SetBoundary3D rather than an index list, its points also
        ' widen the box that sets the local origin.
        _bb3 = New BoundingBox3d(_meshVerticesIn3D)

        If _boundaryListIn Is Nothing AndAlso _boundary3D IsNot Nothing Then
            _bb3.Combine(_boundary3D)
        End If

        _bb3.MinX = Math.Floor(_bb3.MinX)
        _bb3.MinY = Math.Floor(_bb3.MinY)
        _bb3.MinZ = Math.Floor(_bb3.MinZ)
        Dim preserveMesh As Polygon3d = _meshVerticesIn3D
        ' Rounding and duplicate removal work as in 2D. The added DoubleKDTree2D maps XY to Z for
        ' vertices that carry their own elevation.
        nodeRemover = New RemoveDuplicateNodes3D(0.0, 0.0, 0.0, False, 9)
        Dim kdTree As New DoubleKDTree2D()
        _meshVerticesIn3D = nodeRemover.Result
        Dim foundX As Double
        Dim foundY As Double

        For p As Integer = 0 To preserveMesh.Count - 1
            Dim v As New Vector3d()
            v.X = preserveMesh(p).X - _bb3.MinX
            v.Y = preserveMesh(p).Y - _bb3.MinY

            ' Vertices before _meshVerticesInCount keep their own Z and are recorded in kdTree.
            ' Later ones, such as points appended by SetBoundary3D or AddHole3D, take the Z of the
            ' nearest recorded vertex through FindNearest's last argument and are rounded again so
            ' the stored Z is rounded too.
            If p < _meshVerticesInCount Then
                v.Z = preserveMesh(p).Z
                v.Round(9)
                nodeRemover.AddNonDuplicate(v)
                kdTree.InsertNode(v.X, v.Y, v.Z)
            Else
                v.Round(9)
                kdTree.FindNearest(v.X, v.Y, foundX, foundY, v.Z)
                v.Round(9)
                nodeRemover.AddNonDuplicate(v)
            End If
        Next

        _meshVerticesInCount = _meshVerticesIn3D.Count

        ' compact segments list according to removed duplicates
        If _meshVerticesIn3D.Count <> preserveMesh.Count AndAlso _segmentsListIn IsNot Nothing Then
            Dim originalList As List(Of Integer) = _segmentsListIn
            _segmentsListIn = New List(Of Integer)()
            Dim nv As New Vector3d()

            For p As Integer = 0 To originalList.Count - 1 Step 2
                nv.SetValues(preserveMesh(originalList(p)).X - _bb3.MinX, preserveMesh(originalList(p)).Y - _bb3.MinY, preserveMesh(originalList(p)).Z)
                nv.Round(9)
                Dim index0 As Integer = nodeRemover.GetIndex(nv)
                nv.SetValues(preserveMesh(originalList(p + 1)).X - _bb3.MinX, preserveMesh(originalList(p + 1)).Y - _bb3.MinY, preserveMesh(originalList(p + 1)).Z)
                nv.Round(9)
                Dim index1 As Integer = nodeRemover.GetIndex(nv)

                If index0 >= 0 AndAlso index1 >= 0 AndAlso index0 <> index1 Then
                    _segmentsListIn.Add(index0)
                    _segmentsListIn.Add(index1)
                End If
            Next
        End If

        'do 3D boundary list
        If _boundaryListIn IsNot Nothing AndAlso _boundaryListIn.Count > 2 Then
            ' An index boundary is chained into polygons, and the first polygon becomes
            ' _boundary3D.
            Dim boundaryPolygons As List(Of List(Of Integer)) = Miscellaneous.SortLineSegmentsIntoPolygons(_boundaryListIn)
            Dim boundaryIn As New List(Of Integer)()
            Dim polygonCount As Integer = boundaryPolygons.Count

            If boundaryPolygons.Count > 0 Then
                boundaryIn = boundaryPolygons(0)
            End If

            _boundary3D = New Polygon3d()

            If _meshVerticesIn3D.Count = preserveMesh.Count Then

                'if point count is same
                For p As Integer = 0 To boundaryIn.Count - 1
                    _boundary3D.Add(_meshVerticesIn3D(boundaryIn(p)))
                Next
            Else
                Dim originalList As List(Of Integer) = boundaryIn
                Dim nv As New Vector3d()

                For p As Integer = 0 To originalList.Count - 1
                    nv.SetValues(preserveMesh(originalList(p)).X - _bb3.MinX, preserveMesh(originalList(p)).Y - _bb3.MinY, preserveMesh(originalList(p)).Z)
                    nv.Round(9)
                    Dim index0 As Integer = nodeRemover.GetIndex(nv)

                    If index0 >= 0 AndAlso (p = 0 OrElse _boundaryListIn(p - 1) <> index0) Then
                        _boundary3D.Add(_meshVerticesIn3D(index0))
                    End If
                Next

                originalList = _boundaryListIn
                _boundaryListIn = New List(Of Integer)()

                For p As Integer = 0 To originalList.Count - 1
                    nv.SetValues(preserveMesh(originalList(p)).X - _bb3.MinX, preserveMesh(originalList(p)).Y - _bb3.MinY, preserveMesh(originalList(p)).Z)
                    nv.Round(9)
                    Dim index0 As Integer = nodeRemover.GetIndex(nv)

                    If index0 >= 0 Then
                        _boundaryListIn.Add(index0)
                    End If
                Next
            End If
        ElseIf _boundary3D IsNot Nothing Then
            _boundaryListIn = New List(Of Integer)()
            Dim boundaryFoundX As Double
            Dim boundaryFoundY As Double

            For p As Integer = 0 To _boundary3D.Count - 1
                _boundary3D(p).X -= _bb3.MinX
                _boundary3D(p).Y -= _bb3.MinY
                ' Z has to be set before rounding and GetIndex, because the duplicate remover
                ' stored these vertices with the Z taken from the same nearest-vertex search.
                kdTree.FindNearest(_boundary3D(p).X, _boundary3D(p).Y, boundaryFoundX, boundaryFoundY, _boundary3D(p).Z)
                _boundary3D(p).Round(9)
                Dim index As Integer
                Dim lastExtraBoundaryPoint As Boolean = False
                index = nodeRemover.GetIndex(_boundary3D(p))

                If index >= 0 AndAlso Not lastExtraBoundaryPoint Then

                    If _boundaryListIn.Count = 0 Then
                        _boundaryListIn.Add(index)
                    Else
                        If p <> _boundary3D.Count - 1 OrElse (p = _boundary3D.Count - 1 AndAlso _boundary3D(p) <> _boundary3D(0)) Then
                            _boundaryListIn.Add(index)
                            _boundaryListIn.Add(index)
                        End If
                    End If
                End If
            Next

            If _boundaryListIn.Count > 0 Then
                _boundaryListIn.Add(_boundaryListIn(0))
            End If
        End If

        ' _boundary is the XY projection used for grid containment and for the area check.
        If _boundary3D IsNot Nothing AndAlso _boundary3D.Count > 0 Then
            _boundary = _boundary3D.ToPolygon2d()
        Else
            _boundary = Nothing
        End If

        _holePoints = New List(Of Double)()

        If _holesListIn IsNot Nothing AndAlso _holesListIn.Count > 0 Then
            Dim preserveHole As List(Of Integer)
            Dim index As Integer
            Dim tmpVector3d As New Vector3d()

            For p As Integer = 0 To _holesListIn.Count - 1
                preserveHole = _holesListIn(p)
                _holesListIn(p) = New List(Of Integer)()

                For u As Integer = 0 To preserveHole.Count - 1
                    tmpVector3d.SetValues(preserveMesh(preserveHole(u)).X - _bb3.MinX, preserveMesh(preserveHole(u)).Y - _bb3.MinY, preserveMesh(preserveHole(u)).Z)
                    tmpVector3d.Round(9)
                    index = nodeRemover.GetIndex(tmpVector3d)

                    ' Hole entries whose lookup misses are dropped. Holes left empty get no inside
                    ' point and are removed below, which keeps _holePoints in step with the
                    ' remaining holes.
                    If index > -1 Then
                        _holesListIn(p).Add(index)
                    End If
                Next

                If _holesListIn(p).Count > 0 Then
                    Dim hp2 As New Polygon2d()

                    For Each index2 As Integer In _holesListIn(p)
                        hp2.Add(_meshVerticesIn3D(index2).ToVector2d())
                    Next

                    Dim insidePoint As Vector2d = hp2.FindInsidePoint()
                    _holePoints.Add(insidePoint.X)
                    _holePoints.Add(insidePoint.Y)
                End If
            Next

            'remove the empty holes list
            For p As Integer = _holesListIn.Count - 1 To 0 Step -1

                If _holesListIn(p).Count = 0 Then
                    _holesListIn.RemoveAt(p)
                End If
            Next
        End If

        If _boundary IsNot Nothing Then

            If _boundary.Count < 3 Then
                Return True
            ElseIf _boundary.Area() = 0.0 Then
                Return True
            End If
        End If

        If _meshVerticesIn3D.Count < 3 Then

            'nothing to triangulate 
            Return True
        End If

        Return False
    End Function

    ''' <summary>
    ''' Searches all the points in the rectangle spanned by m0 and m1 and if it finds a point on the line segment then divide the segment into piecewise 
    ''' segments and applied recursively. 
    ''' </summary>
    ''' <param name="kd">A structure that contains all the points.</param>
    ''' <param name="m0">Index of the first point.</param>
    ''' <param name="m1">Index of the second point.</param>
    ''' <param name="newSegmentsList">The list to add the piecewise segments to.</param>
    Private Sub AddAllSegmentPieces3D(kd As IntegerKDTree2D, m0 As Integer, m1 As Integer, newSegmentsList As List(Of Integer))
        Dim dectecionThreshold As Double = GeneralDEF.FULLDECTHRESH
        Dim pt0 As Vector3d = _meshVerticesIn3D(m0)
        Dim pt1 As Vector3d = _meshVerticesIn3D(m1)

        ' To speed this operation - search only points in a bounding polygon that overlaps the line segment most of the way. 
        Dim bestSearchRectangleSize As Double = Math.Min(pt0.DistanceXYTo(pt1) / 2.1, dectecionThreshold)

        'the best rectangle 
        Dim searchRectHalfWidth As Double = bestSearchRectangleSize * 0.7071067811865476
        ' The search radius is the smaller of the segment's XY length divided by 2.1 and the
        ' detection threshold. The half-width is that radius times 0.7071067811865476, which is
        ' one over the square root of two. Example: a 4.2-long segment with a threshold of 1 gives
        ' radius 1 and half-width about 0.707.
        Dim searchRectHalfHeight As Double = searchRectHalfWidth
        Dim bestSearchRectangleSizeSquared As Double = bestSearchRectangleSize * bestSearchRectangleSize
        Dim searchRectHalfWidthSquard As Double = searchRectHalfWidth * searchRectHalfWidth
        Dim searchRectHalfHeightSquard As Double = searchRectHalfWidthSquard
        Dim nearSegment As Boolean = False

        ' The box covers both endpoints plus the half-width on every side, so points near either
        ' end are candidates too.
        Dim quickSearchPolygon As New BoundingBox2d(pt0.X, pt0.X, pt0.Y, pt0.Y)
        quickSearchPolygon.Combine(pt1.X, pt1.Y)
        quickSearchPolygon.MinX -= searchRectHalfWidth
        quickSearchPolygon.MaxX += searchRectHalfWidth
        quickSearchPolygon.MinY -= searchRectHalfHeight
        quickSearchPolygon.MaxY += searchRectHalfHeight

        For Each nearM As Integer In kd.GetPointsInBoundingBox(quickSearchPolygon.MinX, quickSearchPolygon.MaxX, quickSearchPolygon.MinY, quickSearchPolygon.MaxY)

            ' The segment's own endpoints are skipped. Every other candidate is tested against the
            ' three squared limits, and the test also sets nearSegment.
            If nearM <> m0 AndAlso nearM <> m1 Then
                Dim nearPT As Vector3d = _meshVerticesIn3D(nearM)

                If SYMENIAUtilities.Geometry.IsPointNearLineSegment(nearPT.X, nearPT.Y, pt0.X, pt0.Y, pt1.X, pt1.Y, searchRectHalfWidthSquard, searchRectHalfHeightSquard, bestSearchRectangleSizeSquared, nearSegment) Then

                    ' The segment is split at the first qualifying point and each half is
                    ' processed again, so several points on one segment produce a chain of pieces.
                    ' Return stops the search once both halves have been added.
                    If Not nearSegment Then
                        AddAllSegmentPieces3D(kd, m0, nearM, newSegmentsList)
                        AddAllSegmentPieces3D(kd, nearM, m1, newSegmentsList)
                        Return
                    End If
                End If
            End If
        Next

        ' No point to split at was found, so the whole segment is added as one pair.
        newSegmentsList.Add(m0)
        newSegmentsList.Add(m1)
    End Sub

    ''' <summary>
    ''' Parameterless entry point in the shape a thread-start delegate takes; it runs Triangulate on
    ''' the instance state.
    ''' </summary>
    Public Sub ThreadProc()
        Triangulate()
    End Sub

    ''' <summary>
    ''' Returns the live list, not a copy, and TriangulateAndGetTriangleList relies on this when it
    ''' remaps in place. It is Nothing after an abort inside TriangulateHelper.
    ''' </summary>
    Public Function GetMeshIndexes() As List(Of Integer)
        Return _meshIndexesOut
    End Function

    ''' <summary>
    ''' Pairs of vertex indexes taken from the library's segment output.
    ''' </summary>
    Public Function GetMeshBoundary() As List(Of Integer)
        Return _meshBoundaryOut
    End Function

    ''' <summary>
    ''' Filled only by the 2D path; it is Nothing for 3D instances and before Triangulate.
    ''' </summary>
    Public Function GetMeshVertices2D() As Polygon2d
        Return _meshVerticesOut2D
    End Function

    ''' <summary>
    ''' Filled only by the 3D path; it is Nothing for 2D instances and before Triangulate.
    ''' </summary>
    Public Function GetMeshVertices3D() As Polygon3d
        Return _meshVerticesOut3D
    End Function

    ''' <summary>
    ''' Filled only when MakeIndexedMesh is False: three vertices per triangle, in triangle order.
    ''' </summary>
    Public Function GetNonIndexedMesh2D() As Polygon2d
        Return _nonIndexedMeshOut2D
    End Function

    Public Function GetNonIndexedMesh3D() As Polygon3d
        Return _nonIndexedMeshOut3D
    End Function

    ''' <summary>
    ''' Sets the flag that every Aborted check sees; the same field is also passed into the library
    ''' call.
    ''' </summary>
    Public Sub Abort()
        _abort = 1
    End Sub

    ''' <summary>
    ''' Reports whether Abort was called. As a side effect it sets progress to -1 each time it finds
    ''' the flag, so anyone polling Progress sees the abort.
    ''' </summary>
    Public Function Aborted() As Boolean

        If _abort = 0 Then
            Return False
        End If

        _progress = -1
        Return True
    End Function

    ''' <summary>
    ''' Runs the whole pipeline on the instance state. Progress ends at -1 on abort or when
    ''' preparation finds nothing to triangulate, and at 100 on completion. Both paths prepare, call
    ''' TriangulateHelper, shift results back to the caller's frame and can expand a non-indexed
    ''' mesh. The 3D path also restores Z, handles vertices the library added, and removes
    ''' duplicates and degenerate triangles.
    ''' </summary>
    Public Sub Triangulate()

        If _2dVersion Then
            Dim nodeRemover2D As RemoveDuplicateNodes2D = Nothing

            If PrepareForTriangulation2D(nodeRemover2D) Then
                _progress = -1
                Return
            End If

            _meshVerticesOut2D = TriangulateHelper(nodeRemover2D, Nothing)

            ' TriangulateHelper returns Nothing on abort, so this check has to come before any use
            ' of its result.
            If Aborted() Then
                Return
            End If

            'update bounds
            For p As Integer = 0 To _meshVerticesOut2D.Count - 1
                ' Adds back the floored origin removed during preparation; the result is then
                ' rounded to nine decimals.
                _meshVerticesOut2D(p).X += _bb2.MinX
                _meshVerticesOut2D(p).Y += _bb2.MinY
            Next

            _meshVerticesOut2D.Round(9)

            ' Expands each index into its vertex, so every three entries form one triangle.
            If Not _makeIndexedMesh Then
                _nonIndexedMeshOut2D = New Polygon2d()

                For p As Integer = 0 To _meshIndexesOut.Count - 1
                    _nonIndexedMeshOut2D.Add(_meshVerticesOut2D(_meshIndexesOut(p)))
                Next
            End If
        Else
            Dim nodeRemover3D As RemoveDuplicateNodes3D = Nothing

            If PrepareForTriangulation3D(nodeRemover3D) Then
                _progress = -1
                Return
            End If

            Dim meshVerticesOut2D As Polygon2d = TriangulateHelper(Nothing, nodeRemover3D)

            If Aborted() Then
                Return
            End If

            ' The library returns only XY, so Z is copied from the prepared input. This relies on
            ' the output listing the input vertices first and in input order.
            _meshVerticesOut3D = New Polygon3d(meshVerticesOut2D)

            For index As Integer = 0 To _meshVerticesIn3D.Count - 1
                _meshVerticesOut3D(index).Z = _meshVerticesIn3D(index).Z
            Next

            ' Every type except Road_Layer_Builder keeps added vertices. Duplicates within
            ' 0.0000000009 are merged, new vertices get an interpolated Z, and degenerate
            ' triangles are dropped.
            If _meshingType <> TriangulationType.Road_Layer_Builder Then
                'remove duplicates
                Dim distanceTolerance As Double = 0.0000000009
                ' The backup keeps the unrounded coordinates. Rounding is used only for the
                ' duplicate search, and the kept vertices are taken from the backup.
                Dim mesh3dBackup As New Polygon3d(_meshVerticesOut3D)
                Dim itemIn As New List(Of Integer)(_meshVerticesOut3D.Count)
                Dim itemOut As New List(Of Integer)(_meshVerticesOut3D.Count)
                _meshVerticesOut3D.Round(9)
                Dim bb3 As New BoundingBox3d(_meshVerticesOut3D)

                Using kdTree As New IntegerKDTree2D()

                    For i As Integer = 0 To _meshVerticesOut3D.Count - 1
                        Dim x As Double = _meshVerticesOut3D(i).X
                        Dim y As Double = _meshVerticesOut3D(i).Y
                        Dim nearestX As Double
                        Dim nearestY As Double
                        Dim foundIndex As Integer

                        ' itemIn lists the output index of each kept vertex, and itemOut maps
                        ' every output index to its kept position. Example: if vertex 5 lies
                        ' within tolerance of vertex 2, itemOut(5) equals itemOut(2) and vertex 5
                        ' is not kept.
                        If Not kdTree.FindNearest(x, y, nearestX, nearestY, foundIndex) OrElse (x - nearestX) ^ 2 + (y - nearestY) ^ 2 >= distanceTolerance ^ 2 Then
                            kdTree.InsertNode(x, y, itemIn.Count)
                            itemOut.Add(itemIn.Count)
                            itemIn.Add(i)
                        Else
                            itemOut.Add(foundIndex)
                        End If
                    Next
                End Using

                _meshVerticesOut3D.Clear()

                For i As Integer = 0 To itemIn.Count - 1
                    _meshVerticesOut3D.Add(mesh3dBackup(itemIn(i)))
                Next

                'finished recreating _meshVerticesOut3D.

                'update indexes
                Dim newBoundaryList As New List(Of Integer)(_meshBoundaryOut.Count)

                ' Boundary indexes are translated through the same itemOut map for the elevation
                ' step below.
                For i As Integer = 0 To _meshBoundaryOut.Count - 1
                    newBoundaryList.Add(itemOut(_meshBoundaryOut(i)))
                Next

                'z values not assigned by Triangle.
                'So search for points with valid (default) z values and interpolate into it. 
                If _meshVerticesOut3D.Count > _meshVerticesInCount Then
                    Dim bounds3D As New BoundingBox3d(_meshVerticesIn3D)
                    Dim cache As New ElevationCache(bounds3D.MinX, bounds3D.MaxX, bounds3D.MinY, bounds3D.MaxY)

                    'add the elevations to cache
                    If _elevationsMeshIndexesIn IsNot Nothing Then
                        Dim kd As New DoubleKDTree2D()
                        For i As Integer = 0 To _meshVerticesInCount - 1
                            kd.InsertNode(_meshVerticesOut3D(i).X, _meshVerticesOut3D(i).Y, _meshVerticesOut3D(i).Z)
                        Next

                        Dim quadTree As LooseQuadtree(Of Integer) = Miscellaneous.BuildIndexedQuadTree(_meshVerticesIn3D, _elevationsMeshIndexesIn, 10, False)

                        'interpolate the elevations from nearest point
                        Dim didManualProcess As Boolean = False
                        Dim oldMeshPoints As New Polygon3d()
                        oldMeshPoints.AddRange(_meshVerticesOut3D.GetRange(0, _meshVerticesInCount))

                        ' Added boundary vertices get their Z first. It comes from the elevation
                        ' triangles when ElevationsMeshIndexesInFromMesh is set and the lookup
                        ' distance is below the General.POW10M(18) limit; otherwise it is the
                        ' average of the five nearest seeded vertices. Each one goes into
                        ' oldMeshPoints with that Z.
                        For Each newMeshIndex As Integer In newBoundaryList

                            If newMeshIndex >= _meshVerticesInCount Then

                                'calculate the altitude from the tin
                                Dim mpt As New Vector3d(_meshVerticesOut3D(newMeshIndex).X, _meshVerticesOut3D(newMeshIndex).Y, 0.0)

                                If ElevationsMeshIndexesInFromMesh Then
                                    'get the elevation from the MESH that was used as the [ElevationsMeshIndexesIn] 
                                    'that is, we assume the [ElevationsMeshIndexesIn] came from the MESH

                                    Dim ds3 As Double
                                    Dim elevation As Double = Miscellaneous.GetTheElevationFromIndexedQuadTree(quadTree, _meshVerticesIn3D, _elevationsMeshIndexesIn, mpt.ToVector2d(), ds3)

                                    If ds3 < General.POW10M(18) Then
                                        mpt.Z = elevation
                                    Else
                                        'we have a hole in the first triangulation,
                                        'so use the original DEM elevations
                                        'for a better match of the elevations
                                        kd.FindKNearestAverage(mpt.X, mpt.Y, 5, mpt.Z)
                                        ' Any fallback disables the direct use of the elevation
                                        ' triangles below, so the cache is built from a
                                        ' retriangulation instead.
                                        didManualProcess = True
                                    End If
                                Else
                                    'otherwise, get elevations from the original data
                                    kd.FindKNearestAverage(mpt.X, mpt.Y, 5, mpt.Z)
                                End If

                                oldMeshPoints.Add(mpt)
                            End If
                        Next

                        ' The cache is filled one of two ways. Either the elevation triangles go
                        ' in as given, or the input vertices plus the added boundary vertices are
                        ' retriangulated with TriangulateAndGetTriangleList. In that case each
                        ' triangle with XY area of at least 0.000000001 is cached, giving a
                        ' surface that covers those boundary vertices.
                        If ElevationsMeshIndexesInFromMesh AndAlso Not didManualProcess Then
                            For imp As Integer = 0 To _elevationsMeshIndexesIn.Count - 1 Step 3
                                Dim p1 As Vector3d = _meshVerticesOut3D(_elevationsMeshIndexesIn(imp))
                                Dim p2 As Vector3d = _meshVerticesOut3D(_elevationsMeshIndexesIn(imp + 1))
                                Dim p3 As Vector3d = _meshVerticesOut3D(_elevationsMeshIndexesIn(imp + 2))
                                cache.AddTriangle(p1.X, p1.Y, p1.Z, p2.X, p2.Y, p2.Z, p3.X, p3.Y, p3.Z, imp \ 3)
                            Next
                        Else
                            oldMeshPoints.Round(9)
                            Dim oldTriangleList As List(Of Integer) = TriangulateAndGetTriangleList(oldMeshPoints)

                            For it As Integer = 0 To oldTriangleList.Count - 3 Step 3
                                Dim p1 As Vector3d = oldMeshPoints(oldTriangleList(it))
                                Dim p2 As Vector3d = oldMeshPoints(oldTriangleList(it + 1))
                                Dim p3 As Vector3d = oldMeshPoints(oldTriangleList(it + 2))

                                If p1.AreaXY(p2, p3) >= 0.000000001 Then
                                    cache.AddTriangle(p1.X, p1.Y, p1.Z, p2.X, p2.Y, p2.Z, p3.X, p3.Y, p3.Z, it \ 3)
                                End If
                            Next
                        End If
                    Else
                        ' Without elevation triangles, the input vertices are read as consecutive
                        ' triples (0-1-2, 3-4-5 and so on), and each triple is cached as one
                        ' triangle. A trailing one or two vertices are not used.
                        For imp As Integer = 0 To _meshVerticesIn3D.Count - 3 Step 3
                            Dim p1 As Vector3d = _meshVerticesIn3D(imp)
                            Dim p2 As Vector3d = _meshVerticesIn3D(imp + 1)
                            Dim p3 As Vector3d = _meshVerticesIn3D(imp + 2)
                            cache.AddTriangle(p1.X, p1.Y, p1.Z, p2.X, p2.Y, p2.Z, p3.X, p3.Y, p3.Z, imp \ 3)
                        Next
                    End If

                    Dim preExistingCount As Integer = _meshVerticesIn3D.Count

                    ' Every vertex from the input count onward gets its Z from the cache at its
                    ' XY, with 0.001 as the search argument. A NaN result falls back to inverse
                    ' squared distance weighting over the first _meshVerticesInCount input
                    ' vertices.
                    For ip As Integer = preExistingCount To _meshVerticesOut3D.Count - 1
                        Dim foundDistance As Double
                        Dim foundTriangle As Integer = 0
                        _meshVerticesOut3D(ip).Z = cache.GetElevationAtPoint(_meshVerticesOut3D(ip).X, _meshVerticesOut3D(ip).Y, 0.001, foundDistance, foundTriangle)

                        'z value interpolated by the cache may return NaN. 
                        If Double.IsNaN(_meshVerticesOut3D(ip).Z) Then
                            _meshVerticesOut3D(ip).Z = SherpherdScatterInterpolate(_meshVerticesIn3D, _meshVerticesInCount, _meshVerticesOut3D(ip).X, _meshVerticesOut3D(ip).Y)
                        End If

                        'stop if algorithim is aborted
                        If Aborted() Then
                            Return
                        End If
                    Next

                    _progress += 15
                End If

                'remove degenerate triangles
                Dim filteredTriangleList As New List(Of Integer)()

                ' Triangles are remapped through itemOut. A triangle is dropped if an index is out
                ' of range or if two corners merged into one vertex.
                For i As Integer = 0 To _meshIndexesOut.Count - 1 Step 3

                    If i + 2 < _meshIndexesOut.Count AndAlso _meshIndexesOut(i) >= 0 AndAlso _meshIndexesOut(i) < itemOut.Count AndAlso _meshIndexesOut(i + 1) >= 0 AndAlso _meshIndexesOut(i + 1) < itemOut.Count AndAlso _meshIndexesOut(i + 2) >= 0 AndAlso _meshIndexesOut(i + 2) < itemOut.Count Then
                        Dim v0 As Integer = itemOut(_meshIndexesOut(i))
                        Dim v1 As Integer = itemOut(_meshIndexesOut(i + 1))
                        Dim v2 As Integer = itemOut(_meshIndexesOut(i + 2))

                        If v0 <> v1 AndAlso v0 <> v2 AndAlso v1 <> v2 Then
                            filteredTriangleList.Add(v0)
                            filteredTriangleList.Add(v1)
                            filteredTriangleList.Add(v2)
                        End If
                    End If
                Next

                _meshIndexesOut.Clear()
                _meshIndexesOut.AddRange(filteredTriangleList)
                _progress += 20
            Else

                'remove duplicates
                If _meshVerticesOut3D.Count > _meshVerticesInCount Then
                    Dim itemOut As New List(Of Integer)(_meshVerticesOut3D.Count)
                    _meshVerticesOut3D.Round(9)
                    Dim bb3 As New BoundingBox3d(_meshVerticesOut3D)

                    ' The tree is seeded with vertex 0, then the other input vertices, each
                    ' storing its own index, so FindNearestK(1) always returns an input vertex
                    ' index.
                    Dim kdTree As New KDNode(Of Integer)(New Double(1) {_meshVerticesOut3D(0).X, _meshVerticesOut3D(0).Y}, 0, 0.0005)
                    itemOut.Add(0)

                    For i As Integer = 1 To _meshVerticesInCount - 1
                        kdTree.InsertNode(New Double(1) {_meshVerticesOut3D(i).X, _meshVerticesOut3D(i).Y}, i)
                        itemOut.Add(i)
                    Next

                    For i As Integer = _meshVerticesInCount To _meshVerticesOut3D.Count - 1
                        Dim nodeList As List(Of KDNode(Of Integer).KDNodeData) = kdTree.FindNearestK(1, New Double(1) {_meshVerticesOut3D(i).X, _meshVerticesOut3D(i).Y})
                        itemOut.Add(nodeList(0).value)
                    Next

                    _meshVerticesOut3D.RemoveRange(_meshVerticesInCount, _meshVerticesOut3D.Count - _meshVerticesInCount)

                    'update indexes
                    Dim filteredTriangleList As New List(Of Integer)()

                    For i As Integer = 0 To _meshIndexesOut.Count - 1 Step 3

                        If i + 2 < _meshIndexesOut.Count AndAlso _meshIndexesOut(i) >= 0 AndAlso _meshIndexesOut(i) < itemOut.Count AndAlso _meshIndexesOut(i + 1) >= 0 AndAlso _meshIndexesOut(i + 1) < itemOut.Count AndAlso _meshIndexesOut(i + 2) >= 0 AndAlso _meshIndexesOut(i + 2) < itemOut.Count Then
                            Dim v0 As Integer = itemOut(_meshIndexesOut(i))
                            Dim v1 As Integer = itemOut(_meshIndexesOut(i + 1))
                            Dim v2 As Integer = itemOut(_meshIndexesOut(i + 2))

                            If v0 <> v1 AndAlso v0 <> v2 AndAlso v1 <> v2 Then
                                filteredTriangleList.Add(v0)
                                filteredTriangleList.Add(v1)
                                filteredTriangleList.Add(v2)
                            End If
                        End If
                    Next

                    _meshIndexesOut.Clear()
                    _meshIndexesOut.AddRange(filteredTriangleList)
                    _progress += 20
                End If
            End If

            ' Rounding, adding the floored origin back and rounding again returns the vertices to
            ' the caller's frame at nine decimals.
            _meshVerticesOut3D.Round(9)

            'update bounds
            For p As Integer = 0 To _meshVerticesOut3D.Count - 1
                _meshVerticesOut3D(p).X += _bb3.MinX
                _meshVerticesOut3D(p).Y += _bb3.MinY
            Next

            _meshVerticesOut3D.Round(9)

            If Not _makeIndexedMesh Then
                _nonIndexedMeshOut3D = New Polygon3d()

                For p As Integer = 0 To _meshIndexesOut.Count - 1
                    _nonIndexedMeshOut3D.Add(_meshVerticesOut3D(_meshIndexesOut(p)))
                Next
            End If
        End If

        _progress = 100
    End Sub

    ''' <summary>
    ''' Builds the library input from the prepared state, calls TriangleLibrary.Triangulate and
    ''' converts its result. Vertices are flattened to x, y pairs. Boundary, hole rings and segments
    ''' become one list of index pairs, and the switch string depends on mode, type and settings. It
    ''' returns output vertices in the local frame, fills _meshIndexesOut and _meshBoundaryOut, and
    ''' rewrites known library errors into caller coordinates; on abort it returns Nothing.
    ''' </summary>
    Private Function TriangulateHelper(ByRef nodeRemover2D As RemoveDuplicateNodes2D, ByRef nodeRemover3D As RemoveDuplicateNodes3D) As Polygon2d
        Dim meshOut2D As New Polygon2d()
        Dim points As Polygon2d

        If _2dVersion Then
            points = New Polygon2d(_meshVerticesIn2D)
        Else
            points = _meshVerticesIn3D.ToPolygon2d()
        End If

        'add a grid of interior points when there is a mesh spacing greater than 1,
        'so that the segments will not cross.
        If _meshSettings.MeshSpacing > 1 AndAlso Not _noSteinerPoints Then
            Dim minX As Double = 0.0
            Dim minY As Double = 0.0
            Dim width As Double
            Dim height As Double
            ' Only the 2D preparation sets _bb2, so its presence picks the frame whose extent
            ' sizes the grid.
            If _bb2 IsNot Nothing Then
                width = _bb2.MaxX - _bb2.MinX
                height = _bb2.MaxY - _bb2.MinY
            Else
                width = _bb3.MaxX - _bb3.MinX
                height = _bb3.MaxY - _bb3.MinY
            End If
            Dim incrementWidth As Double = (width - minX) / _meshSettings.MeshSpacing
            Dim incrementHeight As Double = (height - minY) / _meshSettings.MeshSpacing
            Dim nv2 As New Vector2d()
            Dim nv3 As New Vector3d()

            For i As Double = minX To width Step incrementWidth
                For j As Double = minY To height Step incrementHeight

                    If _boundary IsNot Nothing Then

                        If Not _boundary.Contains(i, j) AndAlso _boundary.PointInsidePolygon(i, j) Then

                            If _2dVersion Then
                                nv2.SetValues(i, j)

                                ' GetIndex returns -1 when no merged vertex matches, so a grid
                                ' point never duplicates an input vertex exactly.
                                If nodeRemover2D.GetIndex(nv2) = -1 Then
                                    points.Add(New Vector2d(i, j))
                                End If
                            Else
                                nv3.SetValues(i, j, 0.0)

                                If nodeRemover3D.GetIndex(nv3) = -1 Then
                                    points.Add(New Vector2d(i, j))
                                End If
                            End If
                        End If
                    ElseIf _2dVersion Then
                        nv2.SetValues(i, j)

                        If nodeRemover2D.GetIndex(nv2) = -1 Then
                            points.Add(New Vector2d(i, j))
                        End If
                    Else
                        nv3.SetValues(i, j, 0.0)

                        If nodeRemover3D.GetIndex(nv3) = -1 Then
                            points.Add(New Vector2d(i, j))
                        End If
                    End If
                Next

                'stop if algorithim is aborted
                If Aborted() Then
                    _meshIndexesOut = Nothing
                    Return Nothing
                End If
            Next
        End If

        Dim pointCount As Integer = points.Count
        ' The library takes a flat list: x then y for each point, in point order.
        Dim vertices As New List(Of Double)(points.Count * 2)

        For p As Integer = 0 To points.Count - 1
            vertices.Add(points(p).X)
            vertices.Add(points(p).Y)
        Next

        Dim segments As New List(Of Integer)()

        ' Boundary pairs go first. Next comes each hole ring of more than two vertices as closed
        ' pairs, so ring [0, 1, 2] adds 0, 1, 1, 2, 2, 0. The free segments come last.
        If _boundaryListIn IsNot Nothing AndAlso _boundaryListIn.Count > 0 Then
            segments.AddRange(_boundaryListIn)
        End If

        Dim holesListCount As Integer = 0

        If _holesListIn IsNot Nothing AndAlso _holesListIn.Count > 0 Then

            For Each holeList As List(Of Integer) In _holesListIn

                If holeList.Count > 2 Then
                    segments.Add(holeList(0))

                    For p As Integer = 1 To holeList.Count - 1
                        segments.Add(holeList(p))
                        holesListCount += 1
                        segments.Add(holeList(p))
                    Next

                    segments.Add(holeList(0))
                    holesListCount += 1
                End If
            Next

            Dim holesCount As Integer = _holesListIn.Count
        End If

        ' The free segment list is passed only when it holds more than two entries.
        If _segmentsListIn IsNot Nothing AndAlso _segmentsListIn.Count > 2 Then
            segments.AddRange(_segmentsListIn)
        End If

        If Aborted() Then
            _meshIndexesOut = Nothing
            Return Nothing
        End If

        Dim triSwitches As String

        ' Road_Layer_Builder uses a fixed switch string for each mode. Other types start from a
        ' mode-based string and get q20 when the angle constraint equals its default. Example: a
        ' non-road Unconstrained instance with the default angle and no Steiner points ends up
        ' with pzcjBQq20Y.
        If _meshingType = TriangulationType.Road_Layer_Builder Then

            If _mode = TriangulationMode.Polygon Then
                triSwitches = "pzBQYYS"
            Else
                triSwitches = "pzcBQYYS"
            End If
        Else

            If _mode = TriangulationMode.Polygon Then
                triSwitches = "pzBQ"
            Else
                triSwitches = "pzcjBQ"
            End If

            If _meshSettings.Angle_Constraint = _meshSettings.DEFAULT_ANGLE_CONSTRAINT Then
                triSwitches += "q20"
            End If
        End If

        If _meshingType <> TriangulationType.Road_Layer_Builder Then

            ' When Steiner points are allowed, the settings add S with the node limit, q with a
            ' non-default angle, a with an area limit and u with the mesh spacing. Each is added
            ' only when its value is positive, and the floating ones only when not NaN.
            If _noSteinerPoints Then
                triSwitches += "Y"
            Else

                If _meshSettings.Max_Nodes > 0 Then
                    triSwitches += "S" + _meshSettings.Max_Nodes.ToString()
                End If

                If Not Double.IsNaN(_meshSettings.Angle_Constraint) AndAlso _meshSettings.Angle_Constraint > 0.0 AndAlso _meshSettings.Angle_Constraint <> _meshSettings.DEFAULT_ANGLE_CONSTRAINT Then
                    triSwitches += "q" + _meshSettings.Angle_Constraint.ToString()
                End If

                If Not Double.IsNaN(_meshSettings.Area_Constraint) AndAlso _meshSettings.Area_Constraint > 0.0 Then
                    triSwitches += "a" + _meshSettings.Area_Constraint.ToString()
                End If

                If Not Single.IsNaN(_meshSettings.Mesh_Spacing) AndAlso _meshSettings.Mesh_Spacing > 0.0F Then
                    triSwitches += "u" + _meshSettings.Mesh_Spacing.ToString()
                End If
            End If
        End If

        ' This is the last abort check before the library call. The call receives the switch
        ' string, vertex list, hole points, segments, and the message id, library progress and
        ' abort fields. _libraryProgress is read by Progress and written nowhere else in this
        ' class.
        If Aborted() Then
            _meshIndexesOut = Nothing
            Return Nothing
        End If

        'returns the triangulated result.
        Dim tar As TriangleLibrary.TriangulationResult = TriangleLibrary.Triangulate(triSwitches, vertices, _holePoints, segments, _messageId, _libraryProgress, _abort)

        If tar IsNot Nothing Then

            Try
                Dim pq As String = tar.errorMessage
                Dim intersect As String = "Internal error in segmentintersection():  Topological inconsistency after splitting subsegment"
                Dim insertSegment As String = "Internal error in insertsegment():  Unable to locate PSLG vertex"
                Dim preciseError As String = "Error:  Ran out of precision at"
                Dim findDirection As String = "Internal error in finddirection():  Unable to find a triangle leading from"
                Dim badSegment As String = "Internal error in segmentintersection():  Attempt to find intersection of parallel segments while considering subsegment"

                ' Library errors carry coordinates in the local frame. For the known prefixes,
                ' fixed offsets locate each coordinate pair, the floored origin is added back, and
                ' the message is rebuilt with three decimals, so the caller sees its own
                ' coordinates. Unknown messages pass through unchanged, and a parsing exception
                ' falls back to the raw message.
                If pq.StartsWith(intersect) Then
                    Dim segmentTemp As String = pq.Substring(intersect.Length + 2)
                    Dim split1 As String = segmentTemp.Substring(segmentTemp.IndexOf(")") + 3)
                    segmentTemp = segmentTemp.Substring(0, segmentTemp.IndexOf(")"))
                    Dim split2 As String = split1.Substring(split1.IndexOf(")") + 6)
                    split1 = split1.Substring(0, split1.IndexOf(")"))
                    split2 = split2.Substring(0, split2.IndexOf(")"))
                    Dim segmentX As Double = Double.Parse(segmentTemp.Substring(0, segmentTemp.IndexOf(",")))
                    Dim segmentY As Double = Double.Parse(segmentTemp.Substring(segmentTemp.IndexOf(",") + 1))
                    Dim split1X As Double = Double.Parse(split1.Substring(0, split1.IndexOf(",")))
                    Dim split1Y As Double = Double.Parse(split1.Substring(split1.IndexOf(",") + 1))
                    Dim split2X As Double = Double.Parse(split2.Substring(0, split2.IndexOf(",")))
                    Dim split2Y As Double = Double.Parse(split2.Substring(split2.IndexOf(",") + 1))

                    If _2dVersion Then
                        segmentX += _bb2.MinX
                        segmentY += _bb2.MinY
                        split1X += _bb2.MinX
                        split1Y += _bb2.MinY
                        split2X += _bb2.MinX
                        split2Y += _bb2.MinY
                    Else
                        segmentX += _bb3.MinX
                        segmentY += _bb3.MinY
                        split1X += _bb3.MinX
                        split1Y += _bb3.MinY
                        split2X += _bb3.MinX
                        split2Y += _bb3.MinY
                    End If

                    _returnMessage = intersect + " (" + segmentX.ToString("F3") + "," + segmentY.ToString("F3") + ") (" + split1X.ToString("F3") + "," + split1Y.ToString("F3") + ") at (" + split2X.ToString("F3") + "," + split2Y.ToString("F3") + ")."
                ElseIf pq.StartsWith(insertSegment) Then
                    Dim point As String = pq.Substring(insertSegment.Length + 3)
                    point = point.Substring(0, point.IndexOf(")"))
                    Dim pointX As Double = Double.Parse(point.Substring(0, point.IndexOf(",")))
                    Dim pointY As Double = Double.Parse(point.Substring(point.IndexOf(",") + 1))

                    If _2dVersion Then
                        pointX += _bb2.MinX
                        pointY += _bb2.MinY
                    Else
                        pointX += _bb3.MinX
                        pointY += _bb3.MinY
                    End If

                    _returnMessage = insertSegment + " (" + pointX.ToString("F3") + "," + pointY.ToString("F3") + ") in triangulation."
                ElseIf pq.StartsWith(preciseError) Then
                    Dim point As String = pq.Substring(preciseError.Length + 3)
                    point = point.Substring(0, point.IndexOf(")"))
                    Dim pointX As Double = Double.Parse(point.Substring(0, point.IndexOf(",")))
                    Dim pointY As Double = Double.Parse(point.Substring(point.IndexOf(",") + 1))

                    If _2dVersion Then
                        pointX += _bb2.MinX
                        pointY += _bb2.MinY
                    Else
                        pointX += _bb3.MinX
                        pointY += _bb3.MinY
                    End If

                    _returnMessage = preciseError + " (" + pointX.ToString("F3") + "," + pointY.ToString("F3") + "."
                ElseIf pq.StartsWith(findDirection) Then
                    Dim segmentTemp As String = pq.Substring(findDirection.Length + 2)
                    Dim split1 As String = segmentTemp.Substring(segmentTemp.IndexOf(")") + 3)
                    segmentTemp = segmentTemp.Substring(0, segmentTemp.IndexOf(")"))
                    split1 = split1.Substring(0, split1.IndexOf(")"))
                    Dim segmentX As Double = Double.Parse(segmentTemp.Substring(0, segmentTemp.IndexOf(",")))
                    Dim segmentY As Double = Double.Parse(segmentTemp.Substring(segmentTemp.IndexOf(",") + 1))
                    Dim split1X As Double = Double.Parse(split1.Substring(0, split1.IndexOf(",")))
                    Dim split1Y As Double = Double.Parse(split1.Substring(split1.IndexOf(",") + 1))

                    If _2dVersion Then
                        segmentX += _bb2.MinX
                        segmentY += _bb2.MinY
                        split1X += _bb2.MinX
                        split1Y += _bb2.MinY
                    Else
                        segmentX += _bb3.MinX
                        segmentY += _bb3.MinY
                        split1X += _bb3.MinX
                        split1Y += _bb3.MinY
                    End If

                    _returnMessage = findDirection + " (" + segmentX.ToString("F3") + "," + segmentY.ToString("F3") + ") (" + split1X.ToString("F3") + "," + split1Y.ToString("F3") + ")."
                ElseIf pq.StartsWith(badSegment) Then
                    Dim segmentTemp As String = pq.Substring(badSegment.Length + 2)
                    Dim split1 As String = segmentTemp.Substring(segmentTemp.IndexOf(")") + 3)
                    segmentTemp = segmentTemp.Substring(0, segmentTemp.IndexOf(")"))
                    split1 = split1.Substring(0, split1.IndexOf(")"))
                    Dim segmentX As Double = Double.Parse(segmentTemp.Substring(0, segmentTemp.IndexOf(",")))
                    Dim segmentY As Double = Double.Parse(segmentTemp.Substring(segmentTemp.IndexOf(",") + 1))
                    Dim split1X As Double = Double.Parse(split1.Substring(0, split1.IndexOf(",")))
                    Dim split1Y As Double = Double.Parse(split1.Substring(split1.IndexOf(",") + 1))

                    If _2dVersion Then
                        segmentX += _bb2.MinX
                        segmentY += _bb2.MinY
                        split1X += _bb2.MinX
                        split1Y += _bb2.MinY
                    Else
                        segmentX += _bb3.MinX
                        segmentY += _bb3.MinY
                        split1X += _bb3.MinX
                        split1Y += _bb3.MinY
                    End If

                    _returnMessage = badSegment + " (" + segmentX.ToString("F3") + "," + segmentY.ToString("F3") + ") (" + split1X.ToString("F3") + "," + split1Y.ToString("F3") + ")."
                Else
                    _returnMessage = pq
                End If
            Catch ex As Exception
                _returnMessage = tar.errorMessage
            End Try
        End If

        If Aborted() Then
            _meshIndexesOut = Nothing
            Return Nothing
        End If

        ' tar.points is a flat x, y list, so half its length is the output vertex count.
        meshOut2D.Capacity = tar.points.Count \ 2

        For p As Integer = 0 To tar.points.Count \ 2 - 1
            meshOut2D.Add(New Vector2d(tar.points(2 * p), tar.points(2 * p + 1)))
        Next

        ' In Polygon mode, triangles with area below 0.0000000001 are dropped; every other mode
        ' keeps each library triangle.
        If _mode = TriangulationMode.Polygon Then
            _meshIndexesOut.Clear()
            Dim triVerts As New Polygon2d()
            Dim v0 As New Vector2d()
            Dim v1 As New Vector2d()
            Dim v2 As New Vector2d()

            For p As Integer = 0 To tar.triangles.Count - 1 Step 3
                v0.X = meshOut2D(tar.triangles(p)).X
                v0.Y = meshOut2D(tar.triangles(p)).Y
                v1.X = meshOut2D(tar.triangles(p + 1)).X
                v1.Y = meshOut2D(tar.triangles(p + 1)).Y
                v2.X = meshOut2D(tar.triangles(p + 2)).X
                v2.Y = meshOut2D(tar.triangles(p + 2)).Y
                ' The same three Vector2d objects are reused for each triangle, since only the
                ' area is needed from them.
                triVerts.Clear()
                triVerts.Add(v0)
                triVerts.Add(v1)
                triVerts.Add(v2)

                If Not triVerts.Area() < 0.0000000001 Then
                    _meshIndexesOut.AddRange(New Integer() {tar.triangles(p), tar.triangles(p + 1), tar.triangles(p + 2)})
                End If
            Next
        Else
            _meshIndexesOut.AddRange(tar.triangles)
        End If

        'return the boundary using indexes into _meshVerticesOut2D
        _meshBoundaryOut.AddRange(tar.segments)

        If Aborted() Then
            _meshIndexesOut = Nothing
            Return Nothing
        End If

        ' Adds 5 to the stage counter for the library step.
        _progress += 5
        Return meshOut2D
    End Function

    ''' <summary>
    ''' Sherpherd/Distance Weighted Interpolation
    ''' </summary>
    ''' <param name="scatterPoints">List of points to do interpolation with</param>
    ''' <param name="scatterPointsCount">Actual number of items to be taken into account</param>
    ''' <param name="x">Coordinate in the source data system</param>
    ''' <param name="y">Coordinate in the source data system</param>
    Public Shared Function SherpherdScatterInterpolate(scatterPoints As Polygon3d, scatterPointsCount As Integer, x As Double, y As Double) As Double
        Dim sumDistClosenessInv2 As Double = 0.0
        Dim secondTerm As Double = 0.0
        Dim finalZ As Double

        For index As Integer = 0 To scatterPointsCount - 1
            ' Weights are inverse squared XY distances: z = sum(z_i / d_i^2) / sum(1 / d_i^2).
            ' Example: z 10 at distance 1 and z 20 at distance 2 give weights 1 and 0.25, so the
            ' result is (10 + 5) / 1.25 = 12.
            Dim sumSqr As Double = (x - scatterPoints(index).X) ^ 2.0 + (y - scatterPoints(index).Y) ^ 2.0

            ' An exact hit returns that point's Z directly, which also avoids dividing by zero.
            If sumSqr = 0.0 Then
                finalZ = scatterPoints(index).Z
                Return finalZ
            End If

            Dim distClosenessInv As Double = 1.0 / sumSqr
            sumDistClosenessInv2 += distClosenessInv
            secondTerm += distClosenessInv * scatterPoints(index).Z
        Next

        ' With a count of zero both sums stay 0 and the result is NaN.
        finalZ = secondTerm / sumDistClosenessInv2
        Return finalZ
    End Function

    ''' <summary>
    ''' Sherpherd/Distance Weighted Interpolation
    ''' </summary>
    ''' <param name="scatterPoints">List of points to do interpolation with</param>
    ''' <param name="scatterPointsCount">Actual number of items to be taken into account</param>
    ''' <param name="x">Coordinate in the source data system</param>
    ''' <param name="y">Coordinate in the source data system</param>
    Public Shared Function SherpherdScatterInterpolate(scatterPoints As List(Of KDNode(Of Double).KDNodeData), scatterPointsCount As Integer, x As Double, y As Double) As Double
        Dim sumDistClosenessInv2 As Double = 0.0
        Dim secondTerm As Double = 0.0
        Dim finalZ As Double

        For index As Integer = 0 To scatterPointsCount - 1
            ' Same weighting as the Polygon3d overload, reading XY from position(0) and
            ' position(1) and using the stored value as Z.
            Dim sumSqr As Double = (x - scatterPoints(index).position(0)) ^ 2.0 + (y - scatterPoints(index).position(1)) ^ 2.0

            If sumSqr = 0.0 Then
                finalZ = scatterPoints(index).value
                Return finalZ
            End If

            Dim distClosenessInv As Double = 1.0 / sumSqr
            sumDistClosenessInv2 += distClosenessInv
            secondTerm += distClosenessInv * scatterPoints(index).value
        Next

        finalZ = secondTerm / sumDistClosenessInv2
        Return finalZ
    End Function

    Public Function Progress() As Integer
        ' Adds one twentieth of the library counter once it is positive. Example: stage progress
        ' 15 and library progress 60 report 18.
        If _libraryProgress > 0 Then Return _progress + _libraryProgress \ 20
        Return _progress
    End Function

    Public Function MessageId() As Integer
        ' Returns the id field that is passed into the library call.
        Return _messageId
    End Function

    ''' <summary>
    ''' Triangles as index triples into the input vertices. The 3D preparation remaps and filters
    ''' them, and Triangulate uses them to give added vertices their elevations.
    ''' </summary>
    Public Property ElevationsMeshIndexesIn() As List(Of Integer)
        Get
            Return _elevationsMeshIndexesIn
        End Get
        Set
            _elevationsMeshIndexesIn = Value
        End Set
    End Property

    ''' <summary>
    ''' When True, Triangulate treats ElevationsMeshIndexesIn as a surface and looks up added
    ''' boundary vertices on it before falling back to nearest-point averages.
    ''' </summary>
    Public Property ElevationsMeshIndexesInFromMesh() As Boolean
        Get
            Return _elevationsMeshIndexesInFromMesh
        End Get
        Set
            _elevationsMeshIndexesInFromMesh = Value
        End Set
    End Property

    ''' <summary>
    ''' Index pairs of constraint segments. Setting a list also enables the compaction step that
    ''' drops vertices no constraint uses, unless KeepAllOriginalPoints keeps them in 3D.
    ''' </summary>
    Public Property SegmentsListIn() As List(Of Integer)
        Get
            Return _segmentsListIn
        End Get
        Set
            _segmentsListIn = Value
        End Set
    End Property

    ''' <summary>
    ''' Index pairs forming the outer boundary. Setting it clears _boundary, which preparation
    ''' rebuilds from these indexes.
    ''' </summary>
    Public Property BoundaryListIn() As List(Of Integer)
        Get
            Return _boundaryListIn
        End Get
        Set
            _boundaryListIn = Value
            _boundary = Nothing
        End Set
    End Property

    ''' <summary>
    ''' Indexes of vertices that the 3D merge stage processes last, so they snap onto nearby
    ''' vertices that are not listed.
    ''' </summary>
    Public Property MergeablePointsIn() As List(Of Integer)
        Get
            Return _mergeablePointsIn
        End Get
        Set
            _mergeablePointsIn = Value
            _boundary = Nothing
        End Set
    End Property

    ''' <summary>
    ''' One index ring per hole; AddHole2D and AddHole3D create the outer list when it is missing.
    ''' </summary>
    Public Property HolesListIn() As List(Of List(Of Integer))
        Get
            Return _holesListIn
        End Get
        Set
            _holesListIn = Value
        End Set
    End Property

    ''' <summary>
    ''' Error text left by TriangulateHelper, with coordinates moved back into the caller's frame
    ''' for the known messages; empty by default.
    ''' </summary>
    Public ReadOnly Property ReturnMessage() As String
        Get
            Return _returnMessage
        End Get
    End Property

    ''' <summary>
    ''' When False, Triangulate also fills the non-indexed vertex lists, three vertices per
    ''' triangle.
    ''' </summary>
    Public Property MakeIndexedMesh() As Boolean
        Get
            Return _makeIndexedMesh
        End Get
        Set
            _makeIndexedMesh = Value
        End Set
    End Property

    ''' <summary>
    ''' _progress is the stage counter and _libraryProgress the library's counter; both it and
    ''' _messageId are passed into the library call.
    ''' </summary>
    Private _progress As Integer = 0, _libraryProgress As Integer = 0, _messageId As Integer

    ' If set to 1, the triangulation process should abort.
    Private _abort As Integer = 0

    ' If true, we clear the memory internally.
    Private _cleanMemory As Boolean = True

    Private _2dVersion As Boolean = True
    Private _makeIndexedMesh As Boolean = True
    ''' <summary>
    ''' Holds the constructor's count until preparation replaces it with the merged count.
    ''' Triangulate compares the output count against it to detect vertices the library added.
    ''' </summary>
    Private _meshVerticesInCount As Integer = 0
    Private _meshVerticesIn2D As Polygon2d = Nothing
    Private _meshVerticesIn3D As Polygon3d = Nothing
    Private _meshIndexesOut As List(Of Integer) = Nothing
    Private _meshBoundaryOut As List(Of Integer) = Nothing

    Private _nonIndexedMeshOut2D As Polygon2d = Nothing
    Private _nonIndexedMeshOut3D As Polygon3d = Nothing

    Private _triangles2D As List(Of Polygon2d) = Nothing
    Private _triangles3D As List(Of Polygon3d) = Nothing

    Private _meshVerticesOut2D As Polygon2d = Nothing
    Private _meshVerticesOut3D As Polygon3d = Nothing

    ''' <summary>
    ''' Local-frame origins, whose minimum is floored during preparation. Triangulate and the error
    ''' parsing add the minimum back, and only the one matching the instance's dimension is set.
    ''' </summary>
    Private _bb2 As BoundingBox2d = Nothing
    Private _bb3 As BoundingBox3d = Nothing
    Private _mode As TriangulationMode
    Private _meshingType As TriangulationType = TriangulationType.NotSet
    ''' <summary>
    ''' Set by the constructors. When True, no grid points are added and, for non-road types, no
    ''' switches driven by the settings are appended.
    ''' </summary>
    Private _noSteinerPoints As Boolean = False
    Private _meshSettings As MESH_SETTINGS
    Private _elevationsMeshIndexesInFromMesh As Boolean = False
    Private _elevationsMeshIndexesIn As List(Of Integer) = Nothing
    Private _segmentsListIn As List(Of Integer) = Nothing
    Private _boundaryListIn As List(Of Integer) = Nothing
    Private _mergeablePointsIn As List(Of Integer) = Nothing
    ''' <summary>
    ''' 2D boundary used for grid containment and the abort check, rebuilt during preparation from
    ''' _boundary2D, _boundary3D or BoundaryListIn.
    ''' </summary>
    Private _boundary As Polygon2d = Nothing
    Private _boundary2D As Polygon2d = Nothing
    Private _boundary3D As Polygon3d = Nothing
    Private _holesListIn As List(Of List(Of Integer)) = Nothing
    ''' <summary>
    ''' Flat x, y inside points, one pair per hole, built during preparation.
    ''' </summary>
    Private _holePoints As List(Of Double) = Nothing
    Private _returnMessage As String = ""

    ''' <summary>
    ''' Stores a copy of the boundary, appends its points to the input vertices, and clears the
    ''' index boundary. Preparation then takes the coordinate branch and finds each boundary point
    ''' among the merged vertices. Must be called before Triangulate.
    ''' </summary>
    Public Sub SetBoundary2D(inBoundary As Polygon2d)
        _boundary2D = New Polygon2d(inBoundary)
        _boundary = Nothing
        _boundaryListIn = Nothing

        For p As Integer = 0 To inBoundary.Count - 1
            _meshVerticesIn2D.Add(inBoundary(p))
        Next
    End Sub

    ''' <summary>
    ''' Works as SetBoundary2D, with NaN Z values replaced by 0 in the stored copy. The appended
    ''' vertices sit after the constructor's vertex count, so preparation replaces their Z with that
    ''' of the nearest vertex that has its own.
    ''' </summary>
    Public Sub SetBoundary3D(inBoundary As Polygon3d)
        _boundary3D = New Polygon3d(inBoundary)

        For Each v As Vector3d In _boundary3D

            If Double.IsNaN(v.Z) Then
                v.Z = 0.0
            End If
        Next

        _boundary = Nothing
        _boundaryListIn = Nothing

        For p As Integer = 0 To _boundary3D.Count - 1
            _meshVerticesIn3D.Add(New Vector3d(_boundary3D(p)))
        Next
    End Sub

    ''' <summary>
    ''' Appends the hole's points to the input vertices and records their new indexes as one ring in
    ''' HolesListIn. Example: with 10 vertices, a three-point hole adds indexes 10, 11 and 12.
    ''' </summary>
    Public Sub AddHole2D(inHole As Polygon2d)

        If HolesListIn Is Nothing Then
            HolesListIn = New List(Of List(Of Integer))()
        End If

        Dim newHoleList As New List(Of Integer)()

        For p As Integer = 0 To inHole.Count - 1
            _meshVerticesIn2D.Add(inHole(p))
            newHoleList.Add(_meshVerticesIn2D.Count - 1)
        Next

        HolesListIn.Add(newHoleList)
    End Sub

    ''' <summary>
    ''' 3D form of AddHole2D. The appended points lie beyond the constructor's count, so preparation
    ''' gives them the Z of the nearest vertex that has its own.
    ''' </summary>
    Public Sub AddHole3D(inHole As Polygon3d)

        If HolesListIn Is Nothing Then
            HolesListIn = New List(Of List(Of Integer))()
        End If

        Dim newHoleList As New List(Of Integer)()

        For p As Integer = 0 To inHole.Count - 1
            _meshVerticesIn3D.Add(inHole(p))
            newHoleList.Add(_meshVerticesIn3D.Count - 1)
        Next

        HolesListIn.Add(newHoleList)
    End Sub
End Class
End Namespace
