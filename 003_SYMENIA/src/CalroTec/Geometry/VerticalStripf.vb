' Holds an ordered list of plan points, each with one elevation slot per surface level, traced
' around a closed region. CalculateRegionSurfaceIntersections walks each region edge and inserts
' the points where the edge crosses mesh segments or data-grid lines, ordered along the edge. It
' then has every point set its own elevations from the surfaces. CalculateOrientation reads the
' finished list as a grid of columns by levels and fills the point and face normal arrays. The
' shadowed list members give each added element the strip's level count and raise a dirty flag,
' which NeedsSaving and MarkAsSaved combine with each element's own flag.
Imports SYMENIA.CalroTec.Algorithms

Namespace CalroTec.Geometry
    <Serializable, Xml.Serialization.XmlRoot("VerticalStrip")>
    Public Class VerticalStripf
        Inherits List(Of Elevationf)
        Implements ICloneable

        Sub New()
        End Sub

        ''' <summary>
        ''' Stores the level count only; the list starts empty, and each element later passed to Add
        ''' or Insert is given this count.
        ''' </summary>
        Sub New(nE As Integer)
            _nE = nE
        End Sub

        Sub New(c As VerticalStripf)
            MemberCopy(c)
        End Sub

        ''' <summary>
        ''' An empty region or an empty surface collection leaves the strip empty with NE at 0, and
        ''' the intersection pass is skipped.
        ''' </summary>
        Sub New(region As Polygon2f, surfaces As GridfCollection)

            If region.Count = 0 OrElse surfaces.Count = 0 Then Exit Sub
            CalculateRegionSurfaceIntersections(region, surfaces)

        End Sub

        ''' <summary>
        ''' Dirty flag for the strip's own changes. It starts True, so a new strip reports that it
        ''' needs saving until MarkAsSaved runs. Being private, it is not written by the XML
        ''' serializer.
        ''' </summary>
        Private _notSaved As Boolean = True
        ''' <summary>
        ''' number of grid levels thru the 3D grid 
        ''' </summary>
        <Xml.Serialization.XmlAttribute>
        Public Property NE As Integer
            Get
                Return _nE
            End Get

            Set(value As Integer)

                ' Setting the same value returns early, so the elements are not touched and the
                ' dirty flag stays as it was.
                If _nE = value Then Exit Property

                _nE = value

                ' Every element gets the new count, so all elements share the strip's level count;
                ' CalculateOrientation relies on this when it reads Point(ip, ie) for each ie
                ' below NE.
                For Each item As Elevationf In Me
                    item.NE = _nE
                Next

                _notSaved = True

            End Set
        End Property

        ''' <summary>
        ''' Backing field, written directly by the constructor, CalculateRegionSurfaceIntersections
        ''' and MemberCopy, which bypass the setter's element update and dirty flag.
        ''' </summary>
        Private _nE As Integer = 0

        ''' <summary>
        ''' Filled by CalculateOrientation with Count*NE normals stored level by level at index
        ''' Count*ie + ip; with Count 5, point 2 on level 1 is entry 7. It is Nothing until then and
        ''' is not serialized, so it has to be recomputed after loading.
        ''' </summary>
        <Xml.Serialization.XmlIgnore>
        Public ReadOnly Property PointNormals As Vector3f()
            Get
                Return _pointNormals
            End Get
        End Property

        Private _pointNormals() As Vector3f = Nothing

        ''' <summary>
        ''' Holds two triangle normals for each quad between columns ip, ip+1 and levels ie, ie+1,
        ''' at 2*((Count-1)*ie + ip) and the next slot. With Count 5 and NE 3 the array has 2*4*2 =
        ''' 16 entries, and the quad at ip 2, ie 1 uses entries 12 and 13.
        ''' </summary>
        <Xml.Serialization.XmlIgnore>
        Public ReadOnly Property FaceNormals As Vector3f()
            Get
                Return _faceNormals
            End Get
        End Property

        Private _faceNormals() As Vector3f = Nothing

        ''' <summary>
        ''' This is the class's default property, so indexing the strip directly yields a new
        ''' Vector2f built from the element's point, not the Elevationf; use Item to reach the
        ''' element.
        ''' </summary>
        <Xml.Serialization.XmlIgnore>
        Default Public ReadOnly Property Point(p As Integer) As Vector2f
            Get
                ' Only the upper bound is checked here; a negative index reaches Item and fails
                ' there with the list's own exception.
                If p >= Count Then Throw New System.IndexOutOfRangeException("No point data to read!")
                Return New Vector2f(Item(p).Point)
            End Get
        End Property

        ''' <summary>
        ''' Returns a new Vector3f built from the element's point at level e, so callers such as
        ''' CalculateOrientation can scale the result without changing the stored elevation.
        ''' </summary>
        <Xml.Serialization.XmlIgnore>
        Default Public ReadOnly Property Point(p As Integer, e As Integer) As Vector3f
            Get
                If p >= Count Then Throw New System.IndexOutOfRangeException("No point data to read!")
                Return New Vector3f(Item(p).Point(e))
            End Get
        End Property

        ''' <summary>
        ''' Plan outline in element order. After CalculateRegionSurfaceIntersections, the last
        ''' element repeats the first region vertex, so this polygon ends on its starting point.
        ''' </summary>
        <Xml.Serialization.XmlIgnore>
        Public ReadOnly Property Polygon As Polygon2f
            Get
                Polygon = New Polygon2f
                For Each v In Me
                    Polygon.Add(New Vector2f(v.X, v.Y))
                Next
            End Get
        End Property

        ''' <summary>
        ''' Builds a 3D polyline for one level from each element's X, Y with E(item) as Z; any
        ''' elevation still NaN carries NaN into the polygon.
        ''' </summary>
        Public ReadOnly Property Polygon(item As Integer) As Polygon3f
            Get
                Polygon = New Polygon3f
                For Each v In Me
                    Polygon.Add(New Vector3f(v.X, v.Y, v.E(item)))
                Next
            End Get
        End Property

        Public Function Clone() As Object Implements System.ICloneable.Clone
            Clone = New VerticalStripf(Me)
        End Function

        ''' <summary>
        ''' These Shadows members replace the List methods only when called through a VerticalStripf
        ''' reference. Calls made through a List(Of Elevationf) reference reach the base methods and
        ''' skip both the NE stamping and the dirty flag.
        ''' </summary>
        Public Shadows Sub Add(item As Elevationf)
            ' The element is given the strip's level count before it is stored, so every element
            ' keeps the same NE.
            item.NE = _nE
            MyBase.Add(item)
            _notSaved = True
        End Sub

        Public Shadows Sub Insert(index As Integer, item As Elevationf)
            item.NE = _nE
            MyBase.Insert(index, item)
            _notSaved = True
        End Sub

        ''' <summary>
        ''' The flag is raised even when the element is not found and nothing is removed.
        ''' </summary>
        Public Shadows Function Remove(item As Elevationf) As Boolean
            _notSaved = True
            Return MyBase.Remove(item)
        End Function

        Public Shadows Sub RemoveAt(index As Integer)
            _notSaved = True
            MyBase.RemoveAt(index)
        End Sub

        ''' <summary>
        ''' The setter stamps the replacement with NE and raises the dirty flag, matching Add and
        ''' Insert.
        ''' </summary>
        Public Shadows Property Item(index As Integer) As Elevationf
            Get
                Return MyBase.Item(index)
            End Get
            Set(Value As Elevationf)
                Value.NE = _nE
                MyBase.Item(index) = Value
                _notSaved = True
            End Set
        End Property

        ''' <summary>
        ''' Reordering marks the strip dirty because element order is the column order of the normal
        ''' grid. Normals computed earlier stay in the old order until CalculateOrientation runs
        ''' again.
        ''' </summary>
        Public Shadows Sub Reverse()
            MyBase.Reverse()
            _notSaved = True
        End Sub

        Public Shadows Sub Reverse(index As Integer, count As Integer)
            MyBase.Reverse(index, count)
            _notSaved = True
        End Sub

        ''' <summary>
        ''' Uses the default comparer for Elevationf; List.Sort throws InvalidOperationException if
        ''' the type offers none.
        ''' </summary>
        Public Shadows Sub Sort()
            MyBase.Sort()
            _notSaved = True
        End Sub

        Public Shadows Sub Sort(comparer As IComparer(Of Elevationf))
            MyBase.Sort(comparer)
            _notSaved = True
        End Sub

        Public Shadows Sub Sort(index As Integer, count As Integer, comparer As IComparer(Of Elevationf))
            MyBase.Sort(index, count, comparer)
            _notSaved = True
        End Sub

        Public Shadows Sub Sort(comparison As Comparison(Of Elevationf))
            MyBase.Sort(comparison)
            _notSaved = True
        End Sub

        ''' <summary>
        ''' Round and Range pass through to each element and do not set the strip's own flag. Any
        ''' change they make appears in NeedsSaving only through the element's own NeedsSaving.
        ''' </summary>
        Public Sub Round(decimalPlaces As Integer)
            For Each vs In Me
                vs.Round(decimalPlaces)
            Next
        End Sub

        Public Sub Range(minimum As Single, maximum As Single)
            For Each vs In Me
                vs.Range(minimum, maximum)
            Next
        End Sub

        ''' <summary>
        ''' Rebuilds the strip from scratch: old elements are discarded, and NE becomes the surface
        ''' count, so level k belongs to the k-th surface. A triangle region whose edges gain 2, 0
        ''' and 1 crossings ends with 3 + 3 + 1 = 7 elements: each vertex followed by its edge's
        ''' crossings, then vertex 0 again. Existing normal arrays are not reset and may no longer
        ''' match the new element count until CalculateOrientation runs.
        ''' </summary>
        Public Sub CalculateRegionSurfaceIntersections(region As Polygon2f, surfaces As GridfCollection)
            Me.Clear()
            _nE = surfaces.Count

            ' Holds one entry per surface in collection order: a quadtree of mesh segments for a
            ' mesh surface with indexes, and Nothing otherwise, so AddIntersectionPoints can tell
            ' which surfaces to query.
            Dim quadTrees As New List(Of LooseQuadtree(Of Polygon3d))

            For Each surface In surfaces
                If surface.SurfaceOption = SVSFEModels.GeneralDEF.SURFACE_DEFINITION_OPTIONS.MESH AndAlso surface.MeshIndexes IsNot Nothing Then
                    ' RemoveDuplicateLineSegments fills both lists with node indexes that are read
                    ' below in consecutive pairs, each pair making one two-point segment; the
                    ' capacities are only size hints.
                    Dim meshLineNodeIndexes As New List(Of Integer)(surface.MeshIndexes.Count \ 2 + 1)
                    Dim meshLineNodeIndexesTriangles As New List(Of Integer)(surface.MeshIndexes.Count)
                    Dim rdls As New RemoveDuplicateLineSegments
                    rdls.GetLineSegmentsFromNodeIndexes(surface.MeshIndexes, meshLineNodeIndexes, meshLineNodeIndexesTriangles)

                    ' The tree's bounds are the plan extent of all mesh nodes. Each segment is
                    ' inserted with the plan bounding box of its two end nodes, so it can later be
                    ' found by a plan box query.
                    Dim qt As New LooseQuadtree(Of Polygon3d)(10, (New BoundingBox3f(surface.MeshNodes)).ToBoundingBox2f.ToBoundingBox2d)
                    For i = 0 To meshLineNodeIndexes.Count - 1 Step 2
                        ' A trailing index without a partner is ignored rather than read past the
                        ' end.
                        If i + 1 < meshLineNodeIndexes.Count Then
                            Dim p3ij As New Polygon3d
                            p3ij.Add(surface.MeshNodes(meshLineNodeIndexes(i)).ToVector3d)
                            p3ij.Add(surface.MeshNodes(meshLineNodeIndexes(i + 1)).ToVector3d)
                            qt.Insert(p3ij, New BoundingBox2d(p3ij.ToPolygon2d))
                        End If
                    Next

                    ' The second index list is consumed the same way, and its segments go into the
                    ' same tree.
                    For i = 0 To meshLineNodeIndexesTriangles.Count - 1 Step 2
                        If i + 1 < meshLineNodeIndexesTriangles.Count Then
                            Dim p3ij As New Polygon3d
                            p3ij.Add(surface.MeshNodes(meshLineNodeIndexesTriangles(i)).ToVector3d)
                            p3ij.Add(surface.MeshNodes(meshLineNodeIndexesTriangles(i + 1)).ToVector3d)
                            qt.Insert(p3ij, New BoundingBox2d(p3ij.ToPolygon2d))
                        End If
                    Next

                    quadTrees.Add(qt)
                Else
                    quadTrees.Add(Nothing)
                End If
            Next

            Dim regionPoint As Elevationf
            ' Each region vertex is added with every elevation NaN and tagged with its vertex
            ' number, and the crossings on the edge to the next vertex follow it. The Mod wraps
            ' the last vertex's edge back to vertex 0, so the closing edge is covered too.
            For i = 0 To region.Count - 1
                regionPoint = New Elevationf(region(i), _nE)
                regionPoint.IsRegionPoint = True
                regionPoint.RegionPointID = i
                For iE = 0 To _nE - 1
                    regionPoint.E(iE) = Single.NaN
                Next
                Me.Add(regionPoint)
                AddIntersectionPoints(surfaces, quadTrees, region, i, (i + 1) Mod region.Count)
            Next

            ' Vertex 0 is appended again, with the same RegionPointID, to close the strip; the
            ' last column of the normal grid therefore sits in plan on the first.
            regionPoint = New Elevationf(region(0), _nE)
            regionPoint.IsRegionPoint = True
            regionPoint.RegionPointID = 0
            For iE = 0 To _nE - 1
                regionPoint.E(iE) = Single.NaN
            Next
            Me.Add(regionPoint)

            ' A second set of trees, built by BuildQuadTree from each mesh surface's full node and
            ' index lists, is passed to SetElevations. Elevations are resolved only after every
            ' point, including the NaN placeholders, exists in the strip.
            Dim qts As New List(Of LooseQuadtree(Of Polygon3d))
            For Each surface In surfaces
                If surface.SurfaceOption = SVSFEModels.GeneralDEF.SURFACE_DEFINITION_OPTIONS.MESH Then
                    qts.Add(Miscellaneous.BuildQuadTree(surface.MeshNodes.ToPolygon3d, surface.MeshIndexes, 10, False))
                Else
                    qts.Add(Nothing)
                End If
            Next

            For Each e In Me
                e.SetElevations(surfaces, qts)
            Next

        End Sub

        ''' <summary>
        ''' Collects the points strictly inside the edge from p0 to p1 where it crosses mesh
        ''' segments or data-surface grid lines, then appends them in order from p0 toward p1. A
        ''' mesh crossing keeps an elevation only in the level of its own surface; every other
        ''' level, and every grid-line point, stays NaN.
        ''' </summary>
        Private Sub AddIntersectionPoints(surfaces As GridfCollection,
                                          qts As List(Of LooseQuadtree(Of Polygon3d)),
                                          region As Polygon2f, regionI0 As Integer, regionI1 As Integer)
            Dim p0 = region(regionI0)
            Dim p1 = region(regionI1)

            ' Grid-line coordinates are gathered from every data surface and kept distinct by
            ' exact Single equality, so a grid line shared by several surfaces gives one point.
            Dim xValues As New List(Of Single)
            Dim yValues As New List(Of Single)
            Dim stripIntersectionPoints As New Polygon3f
            For Each surface In surfaces
                If surface.NX > 0 AndAlso surface.NY > 0 AndAlso
                   surface.SurfaceOption = SVSFEModels.GeneralDEF.SURFACE_DEFINITION_OPTIONS.DATA Then
                    For Each x In surface.X
                        If Not xValues.Contains(x) Then xValues.Add(x)
                    Next

                    For Each y In surface.Y
                        If Not yValues.Contains(y) Then yValues.Add(y)
                    Next
                ElseIf surface.SurfaceOption = SVSFEModels.GeneralDEF.SURFACE_DEFINITION_OPTIONS.MESH AndAlso
                    qts(surface.ID) IsNot Nothing Then
                    ' The query box spans the edge's two ends, so only segments whose boxes reach
                    ' that area are tested. The tree is taken at index surface.ID, so each
                    ' surface's ID has to equal its position in surfaces, the order in which the
                    ' trees were built.
                    Dim bb2d = New BoundingBox2d(p0.ToVector2d)
                    bb2d.Combine(p1.ToVector2d)
                    For Each p3ij In qts(surface.ID).GetBoundingBoxIntersection(bb2d)
                        ' Only entries with at least two points form a segment to test.
                        If p3ij.Count > 1 Then
                            Dim p0Surf = p3ij(0).ToVector3f
                            Dim p1Surf = p3ij(1).ToVector3f
                            Dim iPoint = Miscellaneous.LineSegmentLineSegment2DIntersection(p0, p1, p0Surf.ToVector2f, p1Surf.ToVector2f)
                            ' A crossing is skipped when there is no intersection, when a point
                            ' already exists at that X,Y, or when it matches either edge end at
                            ' precision 3, since region vertices are added separately. When two
                            ' meshes cross the edge at the same plan point, only the first
                            ' surface's elevation is kept there.
                            If iPoint IsNot Nothing AndAlso
                                Not stripIntersectionPoints.Contains(iPoint.X, iPoint.Y) AndAlso
                                Not p0.EquivalentTo(iPoint.X, iPoint.Y, 3) AndAlso
                                Not p1.EquivalentTo(iPoint.X, iPoint.Y, 3) Then
                                ' Elevation is interpolated linearly along the mesh segment, by X
                                ' unless the segment has no X extent, otherwise by Y; a segment
                                ' with neither extent leaves NaN. For example, ends (0,0,10) and
                                ' (4,0,18) crossed at X=1 give 10 + 8*1/4 = 12.
                                Dim ev As Single = Single.NaN
                                If p1Surf.X <> p0Surf.X Then
                                    ev = p0Surf.Z + (p1Surf.Z - p0Surf.Z) * (iPoint.X - p0Surf.X) / (p1Surf.X - p0Surf.X)
                                ElseIf p1Surf.Y <> p0Surf.Y Then
                                    ev = p0Surf.Z + (p1Surf.Z - p0Surf.Z) * (iPoint.Y - p0Surf.Y) / (p1Surf.Y - p0Surf.Y)
                                End If
                                stripIntersectionPoints.Add(New Vector3f(iPoint.X, iPoint.Y, ev))
                                ' The point carries the source surface's ID so the loop below can
                                ' place its elevation in that surface's level.
                                stripIntersectionPoints(stripIntersectionPoints.Count - 1).ID = surface.ID
                            End If
                        End If
                    Next
                End If
            Next

            ' Grid-line points are added after the mesh crossings, so ContainsX and ContainsY skip
            ' a grid line at an X or Y that a crossing already occupies.
            AddIntersectedPointsWithGridXLines(xValues, stripIntersectionPoints, p0, p1)
            AddIntersectedPointsWithGridYLines(yValues, stripIntersectionPoints, p0, p1)
            ' All collected points lie on the edge, so sorting by distance from p0 orders them
            ' along it from p0 to p1.
            stripIntersectionPoints.SortByDistanceTo(p0)
            For Each v In stripIntersectionPoints
                Me.Add(New Elevationf(v.ToVector2f, _nE))
                For i = 0 To _nE - 1
                    ' A grid-line point has NaN as its Z, so it gets NaN in every level whatever
                    ' its ID holds.
                    If i = v.ID Then
                        Me.Item(Me.Count - 1).E(i) = v.Z
                    Else
                        Me.Item(Me.Count - 1).E(i) = Single.NaN
                    End If
                Next
            Next

        End Sub

        ''' <summary>
        ''' Adds a point where each vertical grid line crosses the edge strictly between its ends.
        ''' Lines through an end are skipped, and an edge whose ends share an X gets none, since no
        ''' x passes both strict tests. The new point starts with Y 0 and Z NaN; GetYIntersection is
        ''' handed its Y, and the point is kept only when that call returns True.
        ''' </summary>
        Private Sub AddIntersectedPointsWithGridXLines(valueX As List(Of Single),
                                                       intersectionPoints As Polygon3f,
                                                       p0 As Vector2f, p1 As Vector2f)

            For Each x In valueX
                If x > p0.X AndAlso x < p1.X OrElse
                   x > p1.X AndAlso x < p0.X Then
                    If Not intersectionPoints.ContainsX(x) Then
                        Dim iPointFromX As New Vector3f(x, 0.0F, Single.NaN)
                        If p0.GetYIntersection(x, p1, iPointFromX.Y) Then
                            intersectionPoints.Add(iPointFromX)
                        End If
                    End If
                End If
            Next

        End Sub

        ''' <summary>
        ''' Mirrors the X pass with X and Y swapped: horizontal grid lines crossing the edge
        ''' strictly between its ends, skipped when a point already has that Y.
        ''' </summary>
        Private Sub AddIntersectedPointsWithGridYLines(valueY As List(Of Single),
                                                       intersectionPoints As Polygon3f,
                                                       p0 As Vector2f, p1 As Vector2f)

            For Each y In valueY
                If y > p0.Y AndAlso y < p1.Y OrElse
                   y > p1.Y AndAlso y < p0.Y Then
                    If Not intersectionPoints.ContainsY(y) Then
                        Dim iPointFromY As New Vector3f(0.0F, y, Single.NaN)
                        If p0.GetXIntersection(y, p1, iPointFromY.X) Then
                            intersectionPoints.Add(iPointFromY)
                        End If
                    End If
                End If
            Next

        End Sub

        ''' <summary>
        ''' Treats the strip as a grid of Count columns by NE levels. For each node it computes a
        ''' normal from the triangles around it, and for each quad the normals of its two triangles.
        ''' Every neighbour is scaled by the given factors about scaleOrigin before differencing, so
        ''' the normals follow the scaled shape. Count must be at least 2, since every branch reads
        ''' a neighbouring column.
        ''' </summary>
        Public Sub CalculateOrientation(scaleX As Single, scaleY As Single, scaleZ As Single, scaleOrigin As Vector3f)

            ' With fewer than two levels there are no quads; the method returns, leaving any
            ' earlier arrays unchanged.
            If _nE < 2 Then Exit Sub

            ' Both arrays are reallocated on each call, sized from the current Count and NE.
            ReDim _pointNormals(Count * _nE - 1)
            ReDim _faceNormals(2 * (Count - 1) * (_nE - 1) - 1)
            ' The nine branches below cover the four corners, the four edges and the interior of
            ' the grid, with ie as the level and ip as the column.
            For ie = 0 To _nE - 1
                For ip = 0 To Count - 1

                    'v0: point normal, v1 and v2: normals of the two triangles of the face
                    Dim v0, v1, v2, t1, t2, t3, t4, t5 As Vector3f

                    If ie = 0 AndAlso ip = 0 Then
                        Dim p0 As Vector3f = Me.Point(ip, ie)
                        p0.ScaleBy(scaleX, scaleY, scaleZ, scaleOrigin)
                        Dim p1 As Vector3f = Me.Point(ip, ie + 1)
                        p1.ScaleBy(scaleX, scaleY, scaleZ, scaleOrigin)
                        Dim p2 As Vector3f = Me.Point(ip + 1, ie)
                        p2.ScaleBy(scaleX, scaleY, scaleZ, scaleOrigin)
                        Dim p3 As Vector3f = Me.Point(ip + 1, ie + 1)
                        p3.ScaleBy(scaleX, scaleY, scaleZ, scaleOrigin)

                        Dim p10 As Vector3f = p1 - p0
                        ' Vectors toward the level above get a Z of at least 1, and vectors toward
                        ' the level below a Z of at most -1. Where two levels share an elevation,
                        ' the vertical edge keeps height and the cross products do not vanish; for
                        ' example, p1 - p0 = (0,0,0) becomes (0,0,1).
                        p10.Z = Math.Max(p10.Z, 1.0F)
                        Dim p20 As Vector3f = p2 - p0
                        Dim p23 As Vector3f = p2 - p3
                        p23.Z = Math.Min(p23.Z, -1.0F)
                        Dim p13 As Vector3f = p1 - p3

                        ' v1 is the triangle of the node with its upper and next neighbours, which
                        ' alone also gives the corner's point normal; v2 is the triangle at the
                        ' diagonal corner p3 with the same two neighbours.
                        v0 = p20.Cross(p10)
                        v1 = v0
                        v2 = p13.Cross(p23)

                    ElseIf ie > 0 AndAlso ie < _nE - 1 AndAlso ip = 0 Then
                        Dim p0 As Vector3f = Me.Point(ip, ie - 1)
                        p0.ScaleBy(scaleX, scaleY, scaleZ, scaleOrigin)
                        Dim p1 As Vector3f = Me.Point(ip, ie)
                        p1.ScaleBy(scaleX, scaleY, scaleZ, scaleOrigin)
                        Dim p2 As Vector3f = Me.Point(ip, ie + 1)
                        p2.ScaleBy(scaleX, scaleY, scaleZ, scaleOrigin)
                        Dim p3 As Vector3f = Me.Point(ip + 1, ie - 1)
                        p3.ScaleBy(scaleX, scaleY, scaleZ, scaleOrigin)
                        Dim p4 As Vector3f = Me.Point(ip + 1, ie)
                        p4.ScaleBy(scaleX, scaleY, scaleZ, scaleOrigin)
                        Dim p5 As Vector3f = Me.Point(ip + 1, ie + 1)
                        p5.ScaleBy(scaleX, scaleY, scaleZ, scaleOrigin)

                        Dim p21 As Vector3f = p2 - p1
                        p21.Z = Math.Max(p21.Z, 1.0F)
                        Dim p41 As Vector3f = p4 - p1
                        Dim p31 As Vector3f = p3 - p1
                        p31.Z = Math.Min(p31.Z, -1.0F)
                        Dim p01 As Vector3f = p0 - p1
                        p01.Z = Math.Min(p01.Z, -1.0F)
                        Dim p45 As Vector3f = p4 - p5
                        p45.Z = Math.Min(p45.Z, -1.0F)
                        Dim p25 As Vector3f = p2 - p5

                        Dim t0 As Vector3f = p41.Cross(p21)
                        t1 = p31.Cross(p41)
                        t2 = p01.Cross(p31)
                        ' The point normal averages the unnormalized cross products, so each
                        ' triangle counts in proportion to its area before the result is
                        ' normalized. The quad toward the next column and level gets t0 and the
                        ' triangle at p5.
                        v0 = (t0 + t1 + t2) / 3.0F
                        v1 = t0
                        v2 = p25.Cross(p45)

                    ElseIf ie = _nE - 1 AndAlso ip = 0 Then
                        Dim p0 As Vector3f = Me.Point(ip, ie - 1)
                        p0.ScaleBy(scaleX, scaleY, scaleZ, scaleOrigin)
                        Dim p1 As Vector3f = Me.Point(ip, ie)
                        p1.ScaleBy(scaleX, scaleY, scaleZ, scaleOrigin)
                        Dim p2 As Vector3f = Me.Point(ip + 1, ie - 1)
                        p2.ScaleBy(scaleX, scaleY, scaleZ, scaleOrigin)
                        Dim p3 As Vector3f = Me.Point(ip + 1, ie)
                        p3.ScaleBy(scaleX, scaleY, scaleZ, scaleOrigin)

                        Dim p31 As Vector3f = p3 - p1
                        Dim p21 As Vector3f = p2 - p1
                        p21.Z = Math.Min(p21.Z, -1.0F)
                        Dim p01 As Vector3f = p0 - p1
                        p01.Z = Math.Min(p01.Z, -1.0F)

                        Dim t0 As Vector3f = p21.Cross(p31)
                        t1 = p01.Cross(p21)
                        v0 = (t0 + t1) / 2.0F
                        ' Nodes on the top level or in the last column own no quad, so v1 and v2
                        ' only fill the variables here; the store below never writes them.
                        v1 = v0
                        v2 = v0

                    ElseIf ie = _nE - 1 AndAlso ip > 0 AndAlso ip < Count - 1 Then
                        Dim p0 As Vector3f = Me.Point(ip - 1, ie)
                        p0.ScaleBy(scaleX, scaleY, scaleZ, scaleOrigin)
                        Dim p1 As Vector3f = Me.Point(ip, ie - 1)
                        p1.ScaleBy(scaleX, scaleY, scaleZ, scaleOrigin)
                        Dim p2 As Vector3f = Me.Point(ip, ie)
                        p2.ScaleBy(scaleX, scaleY, scaleZ, scaleOrigin)
                        Dim p3 As Vector3f = Me.Point(ip + 1, ie - 1)
                        p3.ScaleBy(scaleX, scaleY, scaleZ, scaleOrigin)
                        Dim p4 As Vector3f = Me.Point(ip + 1, ie)
                        p4.ScaleBy(scaleX, scaleY, scaleZ, scaleOrigin)

                        Dim p42 As Vector3f = p4 - p2
                        Dim p32 As Vector3f = p3 - p2
                        p32.Z = Math.Min(p32.Z, -1.0F)
                        Dim p12 As Vector3f = p1 - p2
                        p12.Z = Math.Min(p12.Z, -1.0F)
                        Dim p02 As Vector3f = p0 - p2

                        Dim t0 As Vector3f = p32.Cross(p42)
                        t1 = p12.Cross(p32)
                        t2 = p02.Cross(p12)
                        v0 = (t0 + t1 + t2) / 3.0F
                        v1 = v0
                        v2 = v0

                    ElseIf ie = _nE - 1 AndAlso ip = Count - 1 Then
                        Dim p0 As Vector3f = Me.Point(ip - 1, ie)
                        p0.ScaleBy(scaleX, scaleY, scaleZ, scaleOrigin)
                        Dim p1 As Vector3f = Me.Point(ip, ie - 1)
                        p1.ScaleBy(scaleX, scaleY, scaleZ, scaleOrigin)
                        Dim p2 As Vector3f = Me.Point(ip, ie)
                        p2.ScaleBy(scaleX, scaleY, scaleZ, scaleOrigin)

                        Dim p12 As Vector3f = p1 - p2
                        p12.Z = Math.Min(p12.Z, -1.0F)
                        ' The last node of the top level touches a single triangle, whose normal
                        ' is used alone.
                        v0 = (p0 - p2).Cross(p12)
                        v1 = v0
                        v2 = v0

                    ElseIf ie > 0 AndAlso ie < _nE - 1 AndAlso ip = Count - 1 Then
                        Dim p0 As Vector3f = Me.Point(ip - 1, ie)
                        p0.ScaleBy(scaleX, scaleY, scaleZ, scaleOrigin)
                        Dim p1 As Vector3f = Me.Point(ip - 1, ie + 1)
                        p1.ScaleBy(scaleX, scaleY, scaleZ, scaleOrigin)
                        Dim p2 As Vector3f = Me.Point(ip, ie - 1)
                        p2.ScaleBy(scaleX, scaleY, scaleZ, scaleOrigin)
                        Dim p3 As Vector3f = Me.Point(ip, ie)
                        p3.ScaleBy(scaleX, scaleY, scaleZ, scaleOrigin)
                        Dim p4 As Vector3f = Me.Point(ip, ie + 1)
                        p4.ScaleBy(scaleX, scaleY, scaleZ, scaleOrigin)

                        Dim p23 As Vector3f = p2 - p3
                        p23.Z = Math.Min(p23.Z, -1.0F)
                        Dim p03 As Vector3f = p0 - p3
                        Dim p13 As Vector3f = p1 - p3
                        p13.Z = Math.Max(p13.Z, 1.0F)
                        Dim p43 As Vector3f = p4 - p3
                        p43.Z = Math.Max(p43.Z, 1.0F)

                        Dim t0 As Vector3f = p03.Cross(p23)
                        t1 = p13.Cross(p03)
                        t2 = p43.Cross(p13)
                        v0 = (t0 + t1 + t2) / 3.0F
                        v1 = v0
                        v2 = v0

                    ElseIf ie = 0 AndAlso ip = Count - 1 Then
                        Dim p0 As Vector3f = Me.Point(ip - 1, ie)
                        p0.ScaleBy(scaleX, scaleY, scaleZ, scaleOrigin)
                        Dim p1 As Vector3f = Me.Point(ip - 1, ie + 1)
                        p1.ScaleBy(scaleX, scaleY, scaleZ, scaleOrigin)
                        Dim p2 As Vector3f = Me.Point(ip, ie)
                        p2.ScaleBy(scaleX, scaleY, scaleZ, scaleOrigin)
                        Dim p3 As Vector3f = Me.Point(ip, ie + 1)
                        p3.ScaleBy(scaleX, scaleY, scaleZ, scaleOrigin)

                        Dim p02 As Vector3f = p0 - p2
                        Dim p12 As Vector3f = p1 - p2
                        p12.Z = Math.Max(p12.Z, 1.0F)
                        Dim p32 As Vector3f = p3 - p2
                        p32.Z = Math.Max(p32.Z, 1.0F)

                        Dim t0 As Vector3f = p12.Cross(p02)
                        t1 = p32.Cross(p12)
                        v0 = (t0 + t1) / 2.0F
                        v1 = v0
                        v2 = v0

                    ElseIf ie = 0 AndAlso ip > 0 AndAlso ip < Count - 1 Then
                        Dim p0 As Vector3f = Me.Point(ip - 1, ie)
                        p0.ScaleBy(scaleX, scaleY, scaleZ, scaleOrigin)
                        Dim p1 As Vector3f = Me.Point(ip - 1, ie + 1)
                        p1.ScaleBy(scaleX, scaleY, scaleZ, scaleOrigin)
                        Dim p2 As Vector3f = Me.Point(ip, ie)
                        p2.ScaleBy(scaleX, scaleY, scaleZ, scaleOrigin)
                        Dim p3 As Vector3f = Me.Point(ip, ie + 1)
                        p3.ScaleBy(scaleX, scaleY, scaleZ, scaleOrigin)
                        Dim p4 As Vector3f = Me.Point(ip + 1, ie)
                        p4.ScaleBy(scaleX, scaleY, scaleZ, scaleOrigin)
                        Dim p5 As Vector3f = Me.Point(ip + 1, ie + 1)
                        p5.ScaleBy(scaleX, scaleY, scaleZ, scaleOrigin)

                        Dim p02 As Vector3f = p0 - p2
                        Dim p12 As Vector3f = p1 - p2
                        p12.Z = Math.Max(p12.Z, 1.0F)
                        Dim p32 As Vector3f = p3 - p2
                        p32.Z = Math.Max(p32.Z, 1.0F)
                        Dim p42 As Vector3f = p4 - p2
                        Dim p45 As Vector3f = p4 - p5
                        p45.Z = Math.Min(p45.Z, -1.0F)
                        Dim p35 As Vector3f = p3 - p5

                        Dim t0 As Vector3f = p12.Cross(p02)
                        t1 = p32.Cross(p12)
                        t2 = p42.Cross(p32)
                        v0 = (t0 + t1 + t2) / 3.0F
                        ' On the bottom edge, the quad to the right takes t2, the node's triangle
                        ' with its next and upper neighbours, together with the diagonal triangle
                        ' at p5.
                        v1 = t2
                        v2 = p35.Cross(p45)

                    Else
                        Dim p0 As Vector3f = Me.Point(ip - 1, ie)
                        p0.ScaleBy(scaleX, scaleY, scaleZ, scaleOrigin)
                        Dim p1 As Vector3f = Me.Point(ip - 1, ie + 1)
                        p1.ScaleBy(scaleX, scaleY, scaleZ, scaleOrigin)
                        Dim p2 As Vector3f = Me.Point(ip, ie - 1)
                        p2.ScaleBy(scaleX, scaleY, scaleZ, scaleOrigin)
                        Dim p3 As Vector3f = Me.Point(ip, ie)
                        p3.ScaleBy(scaleX, scaleY, scaleZ, scaleOrigin)
                        Dim p4 As Vector3f = Me.Point(ip, ie + 1)
                        p4.ScaleBy(scaleX, scaleY, scaleZ, scaleOrigin)
                        Dim p5 As Vector3f = Me.Point(ip + 1, ie - 1)
                        p5.ScaleBy(scaleX, scaleY, scaleZ, scaleOrigin)
                        Dim p6 As Vector3f = Me.Point(ip + 1, ie)
                        p6.ScaleBy(scaleX, scaleY, scaleZ, scaleOrigin)
                        Dim p7 As Vector3f = Me.Point(ip + 1, ie + 1)
                        p7.ScaleBy(scaleX, scaleY, scaleZ, scaleOrigin)

                        Dim p63 As Vector3f = p6 - p3
                        Dim p53 As Vector3f = p5 - p3
                        p53.Z = Math.Min(p53.Z, -1.0F)
                        Dim p23 As Vector3f = p2 - p3
                        p23.Z = Math.Min(p23.Z, -1.0F)
                        Dim p03 As Vector3f = p0 - p3
                        Dim p13 As Vector3f = p1 - p3
                        p13.Z = Math.Max(p13.Z, 1.0F)
                        Dim p43 As Vector3f = p4 - p3
                        p43.Z = Math.Max(p43.Z, 1.0F)
                        Dim p67 As Vector3f = p6 - p7
                        p67.Z = Math.Min(p67.Z, -1.0F)
                        Dim p47 As Vector3f = p4 - p7

                        Dim t0 As Vector3f = p53.Cross(p63)
                        t1 = p23.Cross(p53)
                        t2 = p03.Cross(p23)
                        t3 = p13.Cross(p03)
                        t4 = p43.Cross(p13)
                        t5 = p63.Cross(p43)
                        ' An interior node touches six triangles, whose normals are taken in turn
                        ' around it and averaged. v1 reuses t5, and v2 comes from the diagonal
                        ' corner p7, giving the two triangles of the quad toward the next column
                        ' and level.
                        v0 = (t0 + t1 + t2 + t3 + t4 + t5) / 6.0F
                        v1 = t5
                        v2 = p47.Cross(p67)
                    End If

                    ' Point normals are stored level by level; face normals are written only for
                    ' nodes that have both a next column and a next level.
                    _pointNormals(Count * ie + ip) = v0.Normalize
                    If ip < Count - 1 AndAlso ie < _nE - 1 Then
                        _faceNormals(2 * ((Count - 1) * ie + ip) + 0) = v1.Normalize
                        _faceNormals(2 * ((Count - 1) * ie + ip) + 1) = v2.Normalize
                    End If
                Next
            Next

        End Sub

        ''' <summary>
        ''' Returns True if any element reports changes or the strip's own flag is set; the scan
        ''' stops at the first dirty element.
        ''' </summary>
        Public Overridable Function NeedsSaving() As Boolean

            For Each e In Me
                If e.NeedsSaving() Then Return True
            Next

            Return _notSaved

        End Function

        ''' <summary>
        ''' Asks every element to clear its own flag, then clears the strip's flag.
        ''' </summary>
        Public Overridable Sub MarkAsSaved()

            For Each e In Me
                e.MarkAsSaved()
            Next

            _notSaved = False

        End Sub

        ''' <summary>
        ''' Replaces this strip's contents with deep copies of another strip's elements and normals;
        ''' an argument that is not a VerticalStripf makes DirectCast throw.
        ''' </summary>
        Public Overridable Sub MemberCopy(obj As Object)

            ' Copying onto itself would clear the source before reading it and leave the strip
            ' empty, so a self-copy returns at once.
            If Object.ReferenceEquals(Me, obj) Then Exit Sub

            Dim v = DirectCast(obj, VerticalStripf)

            Me.Clear()
            ' NE is copied before the elements so that the stamping in Add gives each copy the
            ' source's level count.
            _nE = v._nE
            For Each e In v
                ' Each element is rebuilt with the Elevationf copy constructor and added through
                ' the shadowed Add, which also raises the dirty flag.
                Me.Add(New Elevationf(e))
            Next

            ' Normals are copied entry by entry into new Vector3f objects; Nothing entries stay
            ' Nothing, and a Nothing array stays Nothing.
            _pointNormals = Nothing
            If v._pointNormals IsNot Nothing Then
                ReDim _pointNormals(v._pointNormals.Length - 1)
                For i = 0 To v._pointNormals.Length - 1
                    _pointNormals(i) = Nothing
                    If v._pointNormals(i) IsNot Nothing Then
                        _pointNormals(i) = New Vector3f(v._pointNormals(i))
                    End If
                Next
            End If

            _faceNormals = Nothing
            If v._faceNormals IsNot Nothing Then
                ReDim _faceNormals(v._faceNormals.Length - 1)
                For i = 0 To v._faceNormals.Length - 1
                    _faceNormals(i) = Nothing
                    If v._faceNormals(i) IsNot Nothing Then
                        _faceNormals(i) = New Vector3f(v._faceNormals(i))
                    End If
                Next
            End If

        End Sub

        ''' <summary>
        ''' Numbers the elements 0, 1, 2 and so on in list order before validating any of them, so
        ''' every ID is set by the time the first element's Validate runs.
        ''' </summary>
        Public Sub Validate()
            Dim id As Integer = 0
            For Each region In Me
                region.ID = id
                id += 1
            Next

            For Each region In Me
                region.Validate()
            Next
        End Sub

    End Class
End Namespace
