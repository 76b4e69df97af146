' Slices a triangle mesh with a plane and builds, in the plane's local frame, 2D line segments,
' then polygons with holes, then triangulated meshes lifted back to 3D. Execute runs these stages
' in a fixed order, and each stage reads the public field the previous one filled. Triangle
' vertices go through InputTransform, are intersected with the plane, and are mapped by transform
' into the local frame. The resulting segments are cleaned by a SegmentFixer. When
' PointInsideVolume is set, polygons are kept only if an interior point, mapped back by
' invTransform, tests inside the volume.
Imports SYMENIA.CalroTec.Algorithms
Imports SYMENIA.CalroTec.Geometry

Namespace CalroTec.Algorithms.Slicing
Public Class VolumeMeshSlicer
    Private mvm As Mesh
    Private plane As Plane
    Private transform As Mat4
    Private invTransform As Mat4

    ''' <summary>
    ''' Applied to every mesh vertex before intersection; identity unless changed before Execute.
    ''' </summary>
    Public InputTransform As Mat4 = Matrix4d.Identity().ToMat4()

    Public Segments As List(Of LineSegment2)
    Public Polys As List(Of PolyWithHoles2)
    Public Meshes As List(Of Mesh)

    Public Delegate Function PointInsideVolumeDelegate(p As Vec3) As Boolean
    ''' <summary>
    ''' Optional; when set, Calc2dPolygons turns off even-odd fill and uses this callback to decide
    ''' which polygons are filled.
    ''' </summary>
    Public PointInsideVolume As PointInsideVolumeDelegate = Nothing

    Public Sub New(mvm As Mesh, plane As Plane)
        Me.mvm = mvm
        Me.plane = plane
        Me.transform = plane.GetTransformToLocalCoords()
        Me.invTransform = transform.GetInverted()
    End Sub

    Public Sub New(mvm As Mesh, plane As Plane, transform As Mat4)
        Me.mvm = mvm
        Me.plane = plane
        Me.transform = transform
        Me.invTransform = transform.GetInverted()
    End Sub

    ''' <summary>
    ''' Later stages need earlier results: polys reads Segments and mesh reads Polys, so asking for
    ''' a mesh runs all three stages.
    ''' </summary>
    Public Sub Execute(segments As Boolean, polys As Boolean, mesh As Boolean)
        If segments Or polys Or mesh Then Calc2dSegments()
        If polys Or mesh Then Calc2dPolygons()
        If mesh Then CalcMesh()
    End Sub

    Private Sub CalcMesh()
        Meshes = New List(Of Mesh)()
        If Polys.Count = 0 Then Exit Sub

        ' Each polygon is triangulated in 2D; its points are placed at z = 0 and mapped through
        ' invTransform, while its index list is reused as is.
        For Each poly In Polys
            Dim genMesh As GenMesh2 = New GenMesh2(False, Nothing, Nothing, True)
            genMesh.AddGeometry(poly)
            Dim mesh2 As Mesh2 = genMesh.Exec(Nothing)
            Dim mesh3 As Mesh = New Mesh(New Points3(mesh2.Points.Count), mesh2.Inds, False)
            For i = 0 To mesh2.Points.Count - 1
                Dim pt As Vec2 = mesh2.Points(i)
                mesh3.Points(i) = invTransform * New Vec3(pt.X, pt.Y, 0)
            Next

            Meshes.Add(mesh3)
        Next
    End Sub

    Private Sub Calc2dPolygons()
        ' Fewer than three segments cannot close a polygon.
        If Segments.Count < 3 Then
            Polys = New List(Of PolyWithHoles2)()
            Exit Sub
        End If
        Dim removeHolePolys As Boolean = PointInsideVolume IsNot Nothing
        ' evenOddFill is on only when there is no volume callback; expandPinched is always
        ' requested.
        Polys = Algorithms.SegmentsToPolys.ToPolys(Segments, True, Not removeHolePolys, True)
        If removeHolePolys Then
            Polys = Polys.Where(Function(poly) PolyIsFilled(poly)).ToList()
        End If
    End Sub

    Private Sub Calc2dSegments()
        ' A 0.001 tolerance is used both for merging points and for splitting segments at points
        ' lying on them.
        Dim fixer As SegmentFixer = New SegmentFixer(0.001, 0.001, True)
        If mvm.Points.Count < 3 OrElse mvm.Inds.Count < 3 Then
            Segments = New List(Of LineSegment2)()
            Exit Sub
        End If

        ' Reads the indices as triples; the bound Count - 3 skips an incomplete trailing triple,
        ' e.g. 7 indices give i = 0 and 3.
        For i = 0 To mvm.Inds.Count - 3 Step 3
            Dim t0 As Vec3 = InputTransform * mvm.Points(mvm.Inds(i))
            Dim t1 As Vec3 = InputTransform * mvm.Points(mvm.Inds(i + 1))
            Dim t2 As Vec3 = InputTransform * mvm.Points(mvm.Inds(i + 2))

            Dim intersection As (Vec3, Vec3)? =
                Miscellaneous.CalculateVerticalPlaneTriangleIntersection(t0, t1, t2, plane)
            If intersection.HasValue Then
                ' Moves the intersection endpoints into the plane's local frame before they are
                ' converted to 2D.
                Dim p0 As Vec3 = transform * intersection.Value.Item1
                Dim p1 As Vec3 = transform * intersection.Value.Item2
                fixer.AddSegment(p0.ToVec2(), p1.ToVec2())
            End If
        Next

        'Grab the segments
        fixer.Fix()
        ' GetSegments adds the fixer's stored offset back, so the segments are in local-frame
        ' coordinates.
        Segments = fixer.GetSegments()
    End Sub

    Private Function PolyIsFilled(poly As PolyWithHoles2) As Boolean
        Dim insidePoint As Vec2 = poly.poly.FindAnInsidePoint()
        Dim bbox As BoundingBox2d = Nothing
        ' Starting from a point inside the outer ring, steps up by 1% of the ring's bounding-box
        ' height while the point lies in a hole; the box is built only on the first step. The loop
        ' throws if the point leaves the outer ring.
        While poly.holes.Any(Function(hole) hole.PointInside(insidePoint))
            If bbox Is Nothing Then bbox = New BoundingBox2d(poly.poly.P)
            insidePoint = New Vec2(insidePoint.X, insidePoint.Y + bbox.DeltaY / 100.0)
            If Not poly.poly.PointInside(insidePoint) Then
                Throw New Exception("Failed to find an appropriate inside point in poly")
            End If
        End While

        Dim mvmTestPt As Vec3 = invTransform * New Vec3(insidePoint.X, insidePoint.Y, 0)
        Return PointInsideVolume(mvmTestPt)
    End Function
End Class
End Namespace
