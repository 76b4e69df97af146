' Converts between polygons and triangle meshes in both directions. To mesh a polygon that may
' self-intersect, the code first splits it with an even-odd Clipper union into simple outer rings
' with holes (CalculateSimplePolygons). Each piece is then triangulated: triangles and
' quadrilaterals take a direct shortcut, and other pieces go to a mesher or triangulator. The
' pieces' vertex and index lists are joined with index offsets. PolygonFromMesh does the reverse:
' it turns a triangle index list into boundary segments, chains them into rings and unions the
' rings into outlines.
Imports NLog
Imports CytaDex
Imports SYMENIA.CalroTec.Algorithms.Clipper
Imports SYMENIA.CalroTec.Algorithms.Triangulation
Imports SYMENIA.CalroTec.Geometry

Namespace CalroTec.Algorithms
    Public Class Polygons

#Region "Members"
        ''' <summary>
        ''' Pairs an outer ring with the rings cut out of it, as returned by the Clipper tree
        ''' operation and consumed by the SimplePolygon3D mesh overloads.
        ''' </summary>
        Public Structure SimplePolygon3D
            Public polygon As Polygon3d
            Public holes As List(Of Polygon3d)
        End Structure
        ''' <summary>
        ''' 2D counterpart of SimplePolygon3D, used by the 2D mesh overloads and the SimplePolygon2D
        ''' GenMesh2 overload.
        ''' </summary>
        Public Structure SimplePolygon2D
            Public polygon As Polygon2d
            Public holes As List(Of Polygon2d)
        End Structure

#End Region

#Region "Methods"
        ''' <summary>
        ''' Unioning a single subject with itself under even-odd filling resolves self-intersections
        ''' and overlaps, and TreeSetOperation returns the result as outer rings with their holes;
        ''' reAddMissingPoints is passed straight to the clipper.
        ''' </summary>
        Public Shared Function CalculateSimplePolygons(input As Polygon2d, Optional reAddMissingPoints As Boolean = False) As List(Of SimplePolygon2D)
            Dim clipper2D As New Clipper2D(reAddMissingPoints, PolyFillType.pftEvenOdd, PolyFillType.pftEvenOdd)
            clipper2D.Subjects.Add(input)
            Return clipper2D.TreeSetOperation(ClipType.ctUnion)
        End Function

        ''' <summary>
        ''' Same decomposition as the 2D overload, but returns SimplePolygon3D pieces built by
        ''' Clipper3D.
        ''' </summary>
        Public Shared Function CalculateSimplePolygons(input As Polygon3d, Optional reAddMissingPoints As Boolean = False) As List(Of SimplePolygon3D)
            Dim clipper3D As New Clipper3D(reAddMissingPoints, PolyFillType.pftEvenOdd, PolyFillType.pftEvenOdd)
            clipper3D.Subjects.Add(input)
            Return clipper3D.TreeSetOperation(ClipType.ctUnion)
        End Function

        Public Shared Function PolygonFromMesh(points As Polygon3d, indexes As List(Of Integer)) As List(Of Polygon3d)

            ' Passing Nothing to the ByRef Integer gives the private overload a zero progress
            ' value; 100 is the progress end value and abort starts False, so the result can only
            ' be read from the return value.
            Return PolygonFromMesh(points, indexes, Nothing, 100, False)

        End Function

        Private Shared Function PolygonFromMesh(points As Polygon3d, indexes As List(Of Integer), ByRef progress As Integer, progressEndValue As Integer, ByRef abort As Boolean) As List(Of Polygon3d)
            ' Missing or empty input returns a list that holds one empty polygon, whereas input
            ' that forms no rings further down returns an empty list; callers that test the Count
            ' see these two cases differently.
            If points Is Nothing OrElse points.Count = 0 OrElse indexes Is Nothing OrElse indexes.Count = 0 Then
                Return New List(Of Polygon3d)({New Polygon3d})
            End If

            Dim filteredIndexes As List(Of Integer) = New List(Of Integer)

            Dim removeduplicate As RemoveDuplicateLineSegments = New RemoveDuplicateLineSegments

            ' Fills filteredIndexes as consecutive index pairs, each pair being the two endpoint
            ' indexes of one line segment taken from the node index list.
            removeduplicate.GetLineSegmentsFromNodeIndexes(indexes, filteredIndexes, Nothing)

            Dim polygons As List(Of Polygon3d) = New List(Of Polygon3d)
            Dim holes As List(Of Polygon3d) = New List(Of Polygon3d)

            Dim polygonsAndHoles As PolygonLineSegmentsd = New PolygonLineSegmentsd
            ' Each step of 2 reads one segment's endpoint pair, looks up both points and hands
            ' them to the segment collection for chaining.
            For i As Integer = 0 To filteredIndexes.Count - 1 Step 2
                polygonsAndHoles.Add(points(filteredIndexes(i)), points(filteredIndexes(i + 1)))
            Next

            ' Chains the collected segments into closed rings and splits them into outer polygons
            ' and holes; only the outer polygons are used below.
            polygonsAndHoles.SortLineSegmentsIntoPolygons(polygons, holes)

            If polygons.Count = 0 Then
                Return New List(Of Polygon3d)
            End If

            ' The rings can touch or overlap, so an even-odd union merges them into the final
            ' outlines; progress, the end value and abort go by reference into SetOperation so
            ' that the caller's variables are updated and read during the operation.
            Dim clipper3D As New Clipper3D(True, PolyFillType.pftEvenOdd, PolyFillType.pftEvenOdd)
            For Each polygon As Polygon3d In polygons
                clipper3D.Subjects.Add(polygon)
            Next

            Return clipper3D.SetOperation(ClipType.ctUnion, progress, progressEndValue, abort, 100)

        End Function

        ''' <summary>
        ''' Runs PolygonFromMesh with the caller's progress and abort variables and writes the
        ''' outlines to result. Any exception is logged instead of thrown, and result is then left
        ''' as it was before the call.
        ''' </summary>
        Public Shared Sub PolygonFromMeshWorker(points As Polygon3d, indexes As List(Of Integer), ByRef progress As Integer, progressEndValue As Integer, ByRef abort As Boolean, ByRef result As List(Of Polygon3d))
            Try
                result = Polygons.PolygonFromMesh(points, indexes, progress, progressEndValue, abort)
            Catch ex As Exception
                LogManager.GetCurrentClassLogger().Error("PolygonFromMeshWorker failed: " & ex.ToString())
            End Try
        End Sub

        ''' <summary>
        ''' Triangulates one polygon with holes into a vertex list and triangle indices. Optional
        ''' duplicate-node removal runs first. Fewer than 3 points gives an empty mesh. A triangle
        ''' or quadrilateral without holes is returned directly as the cleaned ring. Other input
        ''' goes through GenMesh, which refines only when the ring's Z values differ.
        ''' </summary>
        Public Overloads Shared Sub PolygonToMesh(simplePolygon As SimplePolygon3D, ByRef vertices As Polygon3d, ByRef indices As List(Of Integer), Optional removeDuplicate As Boolean = True)

            For Each point In simplePolygon.polygon
                If Double.IsNaN(point.Z) Then
                    point.Z = 0
                End If
            Next

            Dim polygon As SimplePolygon3D
            ' With removeDuplicate off, the caller's structure is used as is, so the returned
            ' vertices may be the caller's own ring list.
            If removeDuplicate Then
                'clean input
                polygon = New SimplePolygon3D With {
                    .polygon = RemoveDuplicateNodes.NonDuplicate3D(simplePolygon.polygon, 9),
                    .holes = New List(Of Polygon3d)
                }

                For Each hole In simplePolygon.holes
                    polygon.holes.Add(RemoveDuplicateNodes.NonDuplicate3D(hole, 9))
                Next
            Else
                polygon = simplePolygon
            End If

            ' Checked after cleaning, so a ring that shrinks below 3 nodes through duplicate
            ' removal also gives an empty vertex list and empty indices.
            If polygon.polygon.Count < 3 Then
                vertices = New Polygon3d
                indices = New List(Of Integer)
                Return
            ElseIf polygon.holes.Count = 0 AndAlso polygon.polygon.Count = 3 Then
                vertices = polygon.polygon
                indices = New List(Of Integer)({0, 1, 2})
                Return

            ElseIf polygon.holes.Count = 0 AndAlso polygon.polygon.Count = 4 Then

                vertices = polygon.polygon
                Dim backup As List(Of Integer) = New List(Of Integer)({0, 1, 2, 2, 3, 0})
                Dim backup2 As List(Of Integer) = New List(Of Integer)({0, 1, 3, 3, 1, 2})

                ' pointCenter1 is the midpoint of diagonal 1-3 and pointCenter2 the midpoint of
                ' diagonal 0-2. The inside tests work on the XY projection, so Z plays no part in
                ' choosing the split.
                Dim pointCenter1 As Vector3d = (polygon.polygon(3) + polygon.polygon(1)) / 2#
                Dim pointCenter2 As Vector3d = (polygon.polygon(2) + polygon.polygon(0)) / 2#

                Dim A1 As Boolean = False
                Dim A2 As Boolean = False

                A1 = polygon.polygon.PointInsidePolygon(pointCenter1.ToVector2d())
                A2 = polygon.polygon.PointInsidePolygon(pointCenter2.ToVector2d())

                ' If a diagonal's midpoint lies outside, that diagonal runs outside a concave
                ' quadrilateral, so the split takes the other one. If both midpoints are inside,
                ' the code compares triangle areas.
                If Not A1 Then
                    indices = backup
                    Return
                ElseIf Not A2 Then
                    indices = backup2
                    Return
                ElseIf A1 AndAlso A2 Then
                    Dim t1 As Polygon3d, t2 As Polygon3d, t3 As Polygon3d, t4 As Polygon3d
                    t1 = New Polygon3d
                    t2 = New Polygon3d
                    t3 = New Polygon3d
                    t4 = New Polygon3d
                    t1.AddRange({polygon.polygon(0), polygon.polygon(1), polygon.polygon(2)})
                    t2.AddRange({polygon.polygon(2), polygon.polygon(3), polygon.polygon(0)})
                    t3.AddRange({polygon.polygon(0), polygon.polygon(1), polygon.polygon(3)})
                    t4.AddRange({polygon.polygon(3), polygon.polygon(1), polygon.polygon(2)})

                    Dim area1 As Double = t1.Area
                    Dim area2 As Double = t2.Area
                    Dim area3 As Double = t3.Area
                    Dim area4 As Double = t4.Area

                    ' Each ratio is the larger triangle area over the smaller one, rounded to 3
                    ' decimals, and the split closer to 1 (more even triangles) wins. A tie
                    ' selects backup2, so a rectangle, where both ratios are 1, is split along
                    ' diagonal 1-3.
                    Dim val1 As Double = Math.Round(Math.Max(area1, area2) / Math.Min(area1, area2), 3)
                    Dim val2 As Double = Math.Round(Math.Max(area3, area4) / Math.Min(area3, area4), 3)
                    If val1 < val2 Then
                        indices = backup
                        Return
                    Else
                        indices = backup2
                        Return
                    End If

                End If


            End If

            'determine if the z coords vary, if not DO NOT REFINE mesh
            Dim lo As Double = polygon.polygon(0).Z
            Dim needRefine As Boolean = False
            For i As Integer = 1 To polygon.polygon.Count - 1
                If polygon.polygon(i).Z <> lo Then
                    needRefine = True
                    Exit For
                End If
            Next

            Dim meshImpl As GenMesh = New GenMesh(False, New MesherSettings With {.Refine = needRefine}, Nothing, True, Nothing, 0)
            ' The outer ring keeps its existing elevations. Holes are passed as 2D polys, so their
            ' Z values play no part in the mesh.
            meshImpl.AddGeometry(polygon.polygon.ToPoly3, GenMesh.ElevationOptions.KeepIfExists)
            For Each hole In polygon.holes
                meshImpl.AddHoleFromPoly(hole.ToPolygon2d.ToPoly2())
            Next

            Dim mesh As Mesh = meshImpl.Exec(Nothing)
            vertices = New Polygon3d(mesh.Points)
            ' The mesh's point list and index list are copied into the output lists.
            indices = New List(Of Integer)(mesh.Inds.I)

            If vertices Is Nothing Then
                vertices = New Polygon3d
                indices = New List(Of Integer)
            End If
        End Sub


        ''' <summary>
        ''' Each hole ring is added as geometry so that its edges are part of the mesh and is also
        ''' marked as a hole; tol is passed to GenMesh2 unchanged.
        ''' </summary>
        Public Overloads Shared Function PolygonToMesh(poly As Poly2, Optional holes As IEnumerable(Of Poly2) = Nothing, Optional tol As Double = 0.001) As Mesh2
            Dim iMesher As New GenMesh2(False, Nothing, tol, True)
            iMesher.AddGeometry(poly)

            If holes IsNot Nothing Then
                For Each h In holes
                    iMesher.AddGeometry(h)
                    iMesher.AddHoleFromPoly(h)
                Next
            End If

            Return iMesher.Exec(Nothing)
        End Function
        ''' <summary>
        ''' Same as the Poly2 overload but takes the rings from a SimplePolygon2D; a holes list of
        ''' Nothing is treated as having no holes.
        ''' </summary>
        Public Overloads Shared Function PolygonToMesh(poly As SimplePolygon2D, Optional tol As Double = 0.001) As Mesh2
            Dim iMesher As New GenMesh2(False, Nothing, tol, True)
            iMesher.AddGeometry(poly.polygon.ToPoly2())

            If poly.holes IsNot Nothing Then
                For Each h In poly.holes

                    Dim hp = h.ToPoly2()

                    iMesher.AddGeometry(hp)
                    iMesher.AddHoleFromPoly(hp)
                Next
            End If

            Return iMesher.Exec(Nothing)
        End Function

        ''' <summary>
        ''' Holes here are named only by seed points handed to AddHoleSeed, with no hole rings added
        ''' as geometry.
        ''' </summary>
        Public Overloads Shared Function PolygonToMesh(poly As Poly2, holeSeedPoints As IEnumerable(Of Vec2), Optional tol As Double = 0.001) As Mesh2
            Dim iMesher As New GenMesh2(False, Nothing, tol, True)
            iMesher.AddGeometry(poly)

            If holeSeedPoints IsNot Nothing Then
                For Each s In holeSeedPoints
                    iMesher.AddHoleSeed(s)
                Next
            End If

            Return iMesher.Exec(Nothing)
        End Function

        ''' <summary>
        ''' Each point is mapped by the optional transform and meshed in that frame, and the
        ''' resulting vertices are mapped back with the inverted matrix, so the returned mesh lies
        ''' in the input's coordinates.
        ''' </summary>
        Public Overloads Shared Function PolygonToMesh(points As Poly3, Optional transform As Mat4? = Nothing) As Mesh
            Dim translated As New Poly3(points.Count)
            Dim i As Integer = 0
            For Each v In points.P
                If transform Is Nothing Then
                    translated(i) = v
                Else
                    translated(i) = transform.Value * v
                End If
                i += 1
            Next
            Dim vertices As Poly3 = Nothing
            Dim indices As List(Of Integer) = Nothing
            PolygonToMesh(translated, vertices, indices)
            If transform IsNot Nothing Then
                Dim tinv As Mat4 = transform.Value.GetInverted()
                For i = 0 To vertices.Count - 1
                    vertices(i) = tinv * vertices(i)
                Next
            End If
            ' DirectCast needs the runtime vertex object to be a Points3, since it performs no
            ' conversion.
            Return New Mesh(DirectCast(vertices, Points3), New Indices(indices), False)
        End Function

        ''' <summary>
        ''' Decomposes the Poly3 through the Polygon3d path, meshes each simple piece with duplicate
        ''' removal, and writes the vertices out as Vec3 values.
        ''' </summary>
        Public Overloads Shared Sub PolygonToMesh(polygon As Poly3, ByRef vertices As Poly3, ByRef indices As List(Of Integer))
            vertices = New Poly3
            indices = New List(Of Integer)
            Dim simplePolygons As List(Of SimplePolygon3D) = Polygons.CalculateSimplePolygons(New Polygon3d(polygon), True)

            For Each simplePolygon In simplePolygons
                Dim meshVertices As Polygon3d = Nothing
                Dim meshIndices As List(Of Integer) = Nothing
                Polygons.PolygonToMesh(simplePolygon, meshVertices, meshIndices, True)

                ' Each piece's indices start at 0, so the vertex count gathered so far is added to
                ' them. For example, if the first piece added 4 vertices, the second piece's index
                ' 0 becomes 4.
                For i = 0 To meshIndices.Count - 1
                    meshIndices(i) += vertices.Count
                Next

                For i = 0 To meshVertices.Count - 1
                    vertices.AddRange({meshVertices(i).ToVec3})
                Next

                indices.AddRange(meshIndices)
            Next
        End Sub
        ''' <summary>
        ''' Same decomposition and index offsetting as the Poly3 overload, but the vertices stay as
        ''' Polygon3d points.
        ''' </summary>
        Public Overloads Shared Sub PolygonToMesh(polygon As Polygon3d, ByRef vertices As Polygon3d, ByRef indices As List(Of Integer))
            vertices = New Polygon3d()
            indices = New List(Of Integer)()
            Dim simplePolygons As List(Of SimplePolygon3D) = Polygons.CalculateSimplePolygons(polygon, True)

            For Each simplePolygon In simplePolygons
                Dim meshVertices As Polygon3d = Nothing
                Dim meshIndices As List(Of Integer) = Nothing
                Polygons.PolygonToMesh(simplePolygon, meshVertices, meshIndices, True)

                For i = 0 To meshIndices.Count - 1
                    meshIndices(i) += vertices.Count
                Next

                vertices.AddRange(meshVertices)
                indices.AddRange(meshIndices)
            Next
        End Sub
        ''' <summary>
        ''' Returns only a vertex list: the indexed mesh goes through GetMeshFromNodesAndIndexes and
        ''' replaces vertices, so no separate index list is given back. Duplicate removal is always
        ''' on here.
        ''' </summary>
        Public Overloads Shared Sub PolygonToMesh(simplePolygon As SimplePolygon3D, ByRef vertices As Polygon3d)
            Dim indices As List(Of Integer) = Nothing
            PolygonToMesh(simplePolygon, vertices, indices, True)
            vertices = Miscellaneous.GetMeshFromNodesAndIndexes(vertices, indices)

        End Sub
        ''' <summary>
        ''' Because every piece comes back without indices, the vertex lists are appended with no
        ''' offsetting.
        ''' </summary>
        Public Overloads Shared Sub PolygonToMesh(polygon As Polygon3d, ByRef vertices As Polygon3d)
            vertices = New Polygon3d()
            Dim simplePolygons As List(Of SimplePolygon3D) = Polygons.CalculateSimplePolygons(polygon, True)

            For Each simplePolygon In simplePolygons
                Dim meshVertices As Polygon3d = Nothing
                Polygons.PolygonToMesh(simplePolygon, meshVertices)
                vertices.AddRange(meshVertices)
            Next
        End Sub

        ''' <summary>
        ''' 2D counterpart of the SimplePolygon3D overload, using the same cleaning, early returns
        ''' and quadrilateral choice. Only general rings differ: they go to TriangleInterfacer
        ''' instead of GenMesh, and no refinement choice is made.
        ''' </summary>
        Public Overloads Shared Sub PolygonToMesh(simplePolygon As SimplePolygon2D, ByRef vertices As Polygon2d, ByRef indices As List(Of Integer), Optional removeDuplicate As Boolean = True)
            Dim polygon As SimplePolygon2D
            If removeDuplicate Then
                'clean input
                polygon = New SimplePolygon2D With {
                    .polygon = RemoveDuplicateNodes.NonDuplicate2D(simplePolygon.polygon, 9),
                    .holes = New List(Of Polygon2d)
                }
                ' A holes list of Nothing is accepted here and replaced by the empty list built
                ' above.
                If simplePolygon.holes IsNot Nothing Then
                    For Each hole In simplePolygon.holes
                        polygon.holes.Add(RemoveDuplicateNodes.NonDuplicate2D(hole, 9))
                    Next
                End If
            Else
                polygon = simplePolygon
            End If

            If polygon.polygon.Count < 3 Then
                vertices = New Polygon2d
                indices = New List(Of Integer)
                Return
            ElseIf polygon.holes.Count = 0 AndAlso polygon.polygon.Count = 3 Then
                vertices = polygon.polygon
                indices = New List(Of Integer)({0, 1, 2})
                Return

            ElseIf polygon.holes.Count = 0 AndAlso polygon.polygon.Count = 4 Then

                vertices = polygon.polygon
                Dim backup As List(Of Integer) = New List(Of Integer)({0, 1, 2, 2, 3, 0})
                Dim backup2 As List(Of Integer) = New List(Of Integer)({0, 1, 3, 3, 1, 2})

                ' Example: for the ring (0,0),(3,0),(2,2),(0,1), both midpoints are inside. The
                ' 0-2 split gives areas 3 and 1, a ratio of 3; the 1-3 split gives 1.5 and 2.5, a
                ' ratio of 1.667. Since 3 is not below 1.667, backup2 is chosen.
                Dim pointCenter1 As Vector2d = (polygon.polygon(3) + polygon.polygon(1)) / 2#
                Dim pointCenter2 As Vector2d = (polygon.polygon(2) + polygon.polygon(0)) / 2#

                Dim A1 As Boolean = False
                Dim A2 As Boolean = False

                A1 = polygon.polygon.PointInsidePolygon(pointCenter1)
                A2 = polygon.polygon.PointInsidePolygon(pointCenter2)

                If Not A1 Then
                    indices = backup
                    Return
                ElseIf Not A2 Then
                    indices = backup2
                    Return
                ElseIf A1 AndAlso A2 Then
                    Dim t1 As Polygon2d, t2 As Polygon2d, t3 As Polygon2d, t4 As Polygon2d
                    t1 = New Polygon2d
                    t2 = New Polygon2d
                    t3 = New Polygon2d
                    t4 = New Polygon2d
                    t1.AddRange({polygon.polygon(0), polygon.polygon(1), polygon.polygon(2)})
                    t2.AddRange({polygon.polygon(2), polygon.polygon(3), polygon.polygon(0)})
                    t3.AddRange({polygon.polygon(0), polygon.polygon(1), polygon.polygon(3)})
                    t4.AddRange({polygon.polygon(3), polygon.polygon(1), polygon.polygon(2)})

                    Dim area1 As Double = t1.Area
                    Dim area2 As Double = t2.Area
                    Dim area3 As Double = t3.Area
                    Dim area4 As Double = t4.Area

                    Dim val1 As Double = Math.Round(Math.Max(area1, area2) / Math.Min(area1, area2), 3)
                    Dim val2 As Double = Math.Round(Math.Max(area3, area4) / Math.Min(area3, area4), 3)
                    If val1 < val2 Then
                        indices = backup
                        Return
                    Else
                        indices = backup2
                        Return
                    End If

                End If


            End If

            ' The triangulator starts from an empty polygon, and the boundary and holes are set on
            ' it afterwards, before Triangulate is called.
            Dim trianglateInterface As TriangleInterfacer = New TriangleInterfacer(New Polygon2d, TriangulationMode.Polygon, TriangulationType.Road_Layer_Builder)
            trianglateInterface.SetBoundary2D(polygon.polygon)
            For Each hole In polygon.holes
                trianglateInterface.AddHole2D(hole)
            Next
            trianglateInterface.Triangulate()
            ' Vertices and indices are read back only after Triangulate has run.
            vertices = trianglateInterface.GetMeshVertices2D
            indices = trianglateInterface.GetMeshIndexes()
            If vertices Is Nothing Then
                vertices = New Polygon2d
                indices = New List(Of Integer)
            End If
        End Sub
        ''' <summary>
        ''' Splits the 2D polygon into simple pieces, meshes each piece, and shifts each piece's
        ''' indices by the vertex count gathered so far, as the 3D overload does.
        ''' </summary>
        Public Overloads Shared Sub PolygonToMesh(polygon As Polygon2d, ByRef vertices As Polygon2d, ByRef indices As List(Of Integer))
            vertices = New Polygon2d()
            indices = New List(Of Integer)()
            Dim simplePolygons As List(Of SimplePolygon2D) = Polygons.CalculateSimplePolygons(polygon, True)

            For Each simplePolygon In simplePolygons
                Dim meshVertices As Polygon2d = Nothing
                Dim meshIndices As List(Of Integer) = Nothing
                Polygons.PolygonToMesh(simplePolygon, meshVertices, meshIndices, True)

                For i = 0 To meshIndices.Count - 1
                    meshIndices(i) += vertices.Count
                Next

                vertices.AddRange(meshVertices)
                indices.AddRange(meshIndices)
            Next
        End Sub
        ''' <summary>
        ''' Unlike the 3D overload, this one passes removeDuplicate through, then replaces vertices
        ''' with the GetMeshFromNodesAndIndexes result so that only a vertex list is returned.
        ''' </summary>
        Public Overloads Shared Sub PolygonToMesh(simplePolygon As SimplePolygon2D, ByRef vertices As Polygon2d, Optional removeDuplicate As Boolean = True)
            Dim indices As List(Of Integer) = Nothing
            PolygonToMesh(simplePolygon, vertices, indices, removeDuplicate)
            vertices = Miscellaneous.GetMeshFromNodesAndIndexes(vertices, indices)

        End Sub
        ''' <summary>
        ''' Each simple piece is meshed with duplicate removal and its index-free vertex list is
        ''' appended in the order of the pieces.
        ''' </summary>
        Public Overloads Shared Sub PolygonToMesh(polygon As Polygon2d, ByRef vertices As Polygon2d)
            vertices = New Polygon2d()
            Dim simplePolygons As List(Of SimplePolygon2D) = Polygons.CalculateSimplePolygons(polygon, True)

            For Each simplePolygon In simplePolygons
                Dim meshVertices As Polygon2d = Nothing
                Polygons.PolygonToMesh(simplePolygon, meshVertices, True)
                vertices.AddRange(meshVertices)
            Next
        End Sub
#End Region

    End Class
End Namespace
