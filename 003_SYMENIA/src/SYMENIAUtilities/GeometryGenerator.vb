' Builds triangle meshes for simple solids: a box, open and capped cylinders, discs, a tube,
' spheres, ellipsoids and half a surface of revolution. It also builds line indices for a
' wireframe sphere, a ring of points and a plane patch. Each builder fills a point list and an
' index list where every three indices name one triangle (two indices name one segment in the
' outline), and returns them as a Mesh or writes them into lists the caller supplies. MakeBox
' feeds MakeHexahedron, and MakeClosedCylinder extends MakeCylinder with two AppendDisc calls. The
' sphere and ellipsoid builders share the layout from MakeSphereVertices: a pole, then numSlices
' points per ring, then the opposite pole.
Option Strict Off

Imports SYMENIA.CalroTec.Geometry

Namespace SYMENIAUtilities

Public Module GeometryGenerator
  Public Function MakeHexahedron(ByVal Corners As IList(Of Vec3)) As Mesh
    ' The fixed index table below addresses corners 0 to 7, so any other count is rejected before
    ' anything is built.
    If Corners.Count <> 8 Then Throw New ArgumentException("Need exactly 8 points to make a Hexahedron mesh")

    Dim mesh As New Mesh(Corners.Count, 36)

    mesh.Points.P = Corners.ToArray

    ' Twelve triangles, two per face, for corners in MakeBox order. With MakeBox corners where
    ' BottomLeft is below TopRight on every axis, each triangle's right-hand normal points into
    ' the box; for example, 0,1,3 spans +X then +Y on the bottom face, which gives +Z.
    mesh.Inds.I = New Integer() {
     0, 1, 3, 3, 1, 2,
     0, 3, 4, 4, 3, 7,
     5, 1, 0, 0, 4, 5,
     2, 1, 5, 5, 6, 2,
     3, 2, 6, 6, 7, 3,
     4, 6, 5, 4, 7, 6
    }

    Return mesh
  End Function

  Public Function MakeBox(ByVal BottomLeft As Vector3d, ByVal TopRight As Vector3d) As Mesh
    ' The index table depends on this corner order: 0 is BottomLeft, then the ring goes
    ' counterclockwise seen from +Z around the low-Z face (1 varies X, 2 varies both, 3 varies Y),
    ' and 4-7 repeat the ring at TopRight.Z. Swapping BottomLeft and TopRight on one axis mirrors
    ' the box and reverses every triangle's facing.
    Return MakeHexahedron(New Vec3() {
     New Vec3(BottomLeft.X, BottomLeft.Y, BottomLeft.Z),
     New Vec3(TopRight.X, BottomLeft.Y, BottomLeft.Z),
     New Vec3(TopRight.X, TopRight.Y, BottomLeft.Z),
     New Vec3(BottomLeft.X, TopRight.Y, BottomLeft.Z),
     New Vec3(BottomLeft.X, BottomLeft.Y, TopRight.Z),
     New Vec3(TopRight.X, BottomLeft.Y, TopRight.Z),
     New Vec3(TopRight.X, TopRight.Y, TopRight.Z),
     New Vec3(BottomLeft.X, TopRight.Y, TopRight.Z)
    })
  End Function

  ''' <summary>
  ''' Cylinder: side wall only, without end discs
  ''' </summary>
  Public Function MakeCylinder(radius As Double, height As Double, Optional slices As Integer = 9) As Mesh
    ' Two rings of slices points each, the bottom ring at z = 0 and then the top ring at z =
    ' height, with two triangles per slice.
    Dim m As New Mesh(slices * 2, slices * 6)
    Dim pointCount = 0

    For s = 0 To 1
      For i = 0 To slices - 1
        ' Dividing by slices - 1 puts the last point at 2π, repeating the first. With the default
        ' of 9 the steps are 45° and point 8 coincides with point 0. A slices value of 1 gives 0/0
        ' and NaN coordinates.
        Dim angle As Double = i / (slices - 1) * 2 * Math.PI
        m.Points(pointCount) = New Vec3(radius * Math.Cos(angle), radius * Math.Sin(angle), height * s)
        pointCount += 1
      Next i
    Next s

    Dim indexCount = 0
    For i = 0 To slices - 1
      ' Each pass builds the quad between bottom point i and top point i + slices. On the last
      ' pass i + slices + 1 wraps to 0 and i + 1 becomes slices, the start of the top ring.
      ' Because point slices - 1 repeats point 0, those two triangles have zero area, and the pass
      ' before has already closed the seam.
      m.Inds(indexCount) = i
      m.Inds(indexCount + 1) = i + slices
      m.Inds(indexCount + 2) = (i + slices + 1) Mod (slices * 2)

      m.Inds(indexCount + 3) = m.Inds(indexCount + 2)
      m.Inds(indexCount + 4) = i + 1
      m.Inds(indexCount + 5) = i
      indexCount += 6
    Next

    Return m
  End Function

  Public Sub AppendDisc(mesh As Mesh, radius As Double, z As Double, Optional slices As Integer = 9)
    ' Point 0 is the center, followed by a ring of slices points fanned into slices triangles at
    ' height z. The ring uses MakeCylinder's angle step, so it lines up with the cylinder's edge
    ' points.
    Dim m As New Mesh(slices + 1, slices * 3)

    m.Points(0) = New Vec3(0, 0, z)
    For i = 0 To slices - 1
      Dim angle As Double = i / (slices - 1) * 2 * Math.PI
      m.Points(i + 1) = New Vec3(radius * Math.Cos(angle), radius * Math.Sin(angle), z)
    Next i

    Dim indCount As Integer = 0
    For i = 0 To slices - 1
      m.Inds(indCount) = 0
      m.Inds(indCount + 1) = 1 + i
      ' The last triangle closes the fan back to ring point 1. Point slices repeats point 1 under
      ' this angle step, so that triangle has zero area.
      If (i < slices - 1) Then
        m.Inds(indCount + 2) = 2 + i
      Else
        m.Inds(indCount + 2) = 1
      End If
      indCount += 3
    Next

    ' The disc is built as a separate mesh with its own indices starting at 0, then passed to
    ' mesh.Concat.
    mesh.Concat(m)
  End Sub

  Public Function MakeDisk(center As Vec3, radius As Double, Optional slices As Integer = 12) As Mesh
    Dim m As New Mesh(slices + 1, slices * 3)

    m.Points(0) = center
    For i = 0 To slices - 1
      ' Unlike AppendDisc, the angle divides by slices, so no ring point repeats. The default of
      ' 12 gives 30° steps, and wrapping to point 1 closes a last triangle with real area.
      Dim angle As Double = i / slices * 2 * Math.PI
      m.Points(i + 1) = New Vec3(center.X + radius * Math.Cos(angle), center.Y + radius * Math.Sin(angle), center.Z)
    Next i

    Dim indCount As Integer = 0
    For i = 0 To slices - 1
      m.Inds(indCount) = 0
      m.Inds(indCount + 1) = 1 + i
      If (i < slices - 1) Then
        m.Inds(indCount + 2) = 2 + i
      Else
        m.Inds(indCount + 2) = 1
      End If
      indCount += 3
    Next

    Return m
  End Function

  ''' <summary>
  ''' ClosedCylinder - a cylinder with discs at either end
  ''' </summary>
  Public Function MakeClosedCylinder(radius As Double, height As Double, Optional slices As Integer = 9, Optional heightAlongY As Boolean = False) As Mesh
    Dim m As Mesh = MakeCylinder(radius, height, slices)
    ' Both caps are wound counterclockwise seen from +Z, so they face the same direction.
    AppendDisc(m, radius, 0, slices)
    AppendDisc(m, radius, height, slices)
    ' Swapping Y and Z moves the height axis onto Y. The swap is a reflection, so each triangle's
    ' right-hand facing flips relative to the unswapped mesh.
    If heightAlongY Then
      For i = 0 To m.Points.Count - 1
        With m.Points(i)
          m.Points(i) = New Vec3(.X, .Z, .Y)
        End With
      Next i
    End If
    Return m
  End Function

  ''' <summary>
  ''' Tube: mesh around a line of points, closed at both ends
  ''' </summary>
  Public Function MakeTube(points As Poly3, radius As Double, Optional slices As Integer = 8) As Mesh
    ' An empty path gives an empty mesh. A single point gives no side quads, and both caps sit on
    ' the same ring.
    If points.Count = 0 Then Return New Mesh(0, 0)

    ' Ring n occupies points n*slices through n*slices + slices - 1, followed by the first and
    ' last path points as cap centers. For example, 3 points with 8 slices give 26 points, 96 side
    ' indices and 48 cap indices.
    Dim m As New Mesh(points.Count * slices + 2, points.Count * slices * 6)

    For n = 0 To points.Count - 1
      For s = 0 To slices - 1
        Dim angle As Double = s / slices * 2 * Math.PI
        ' Each ring is offset only in X and Y, so it lies parallel to the XY plane whatever
        ' direction the path takes.
        m.Points(n * slices + s) = points(n) + radius * New Vec3(Math.Cos(angle), Math.Sin(angle), 0.0)
      Next s
    Next n

    For n = 0 To points.Count - 2
      For s = 0 To slices - 1
        Dim indexOffset = 6 * (n * slices + s)
        ' sn wraps the last slice back to 0 so that each ring closes.
        Dim sn = (s + 1) Mod slices
        m.Inds(indexOffset + 0) = n * slices + s
        m.Inds(indexOffset + 1) = n * slices + sn
        m.Inds(indexOffset + 2) = (n + 1) * slices + s
        m.Inds(indexOffset + 3) = (n + 1) * slices + s
        m.Inds(indexOffset + 4) = n * slices + sn
        m.Inds(indexOffset + 5) = (n + 1) * slices + sn
      Next s
    Next n

    Dim start = points.Count * slices
    Dim [end] = points.Count * slices + 1

    m.Points(start) = points(0)
    m.Points([end]) = points(points.Count - 1)

    ' The cap triangles fill the index range the side loop never writes, starting just after the
    ' last band.
    Dim endIndex As Integer = (points.Count - 1) * slices * 6

    For s = 0 To slices - 1
      Dim sn = (s + 1) Mod slices
      ' Each pass writes one triangle from the first ring to the start center and one from the
      ' last ring to the end center. Ring order is reversed between them, so the two caps wind
      ' oppositely.
      m.Inds(endIndex + 6 * s + 0) = s
      m.Inds(endIndex + 6 * s + 1) = sn
      m.Inds(endIndex + 6 * s + 2) = start
      m.Inds(endIndex + 6 * s + 3) = (points.Count - 1) * slices + sn
      m.Inds(endIndex + 6 * s + 4) = (points.Count - 1) * slices + s
      m.Inds(endIndex + 6 * s + 5) = [end]
    Next s
    Return m
  End Function

  Private Sub MakeSphereVertices(radius As Double,
                                 numSlices As Integer, numStacks As Integer,
                                 points As IList(Of Vector3d),
                                 ByRef normals As Polygon3d, Optional aspect As Double = 1, Optional topStack As Integer = -1)
    ' A value of -1 means the full sphere, with rings 0 through numStacks - 2.
    If topStack = -1 Then
      topStack = numStacks - 1
    End If
    normals = New Polygon3d(2 + numSlices * (topStack - 1))
    Dim d As Double = 2 * radius
    Dim d2 As Double = d * d
    ' points must be empty on entry, because callers index from 0 and take the top pole as
    ' points.Count - 1.
    points.Add(New Vector3d(0, 0, -radius))
    normals.Add(New Vector3d(0, 0, -1))
    For iStack As Integer = 0 To topStack - 1
      ' Rings are evenly spaced in z, not in angle: z0 = 2r((iStack+1)/numStacks - 0.5). With r =
      ' 1 and numStacks = 4, the rings sit at -0.5, 0 and 0.5.
      Dim z0 As Double = d * ((iStack + 1) / numStacks - 0.5)
      Dim z02 As Double = z0 * z0
      For iSlice As Integer = 0 To numSlices - 1
        ' 4*z0²/d² equals z0²/r², so xu = sqrt(r² - z0²), which is the ring radius on the sphere:
        ' 0.866, 1 and 0.866 in the example above. aspect then stretches only Y.
        Dim xu As Double = radius * Math.Sqrt(1 - 4 * z02 / d2)
        Dim pos As New Vector3d(xu * Math.Cos(2 * Math.PI * iSlice / numSlices), xu * aspect * Math.Sin(2 * Math.PI * iSlice / numSlices), z0)
        points.Add(pos)
        normals.Add(pos.Normalize())
      Next
    Next
    ' The top pole is added even when topStack stops the rings early, so the last point is always
    ' at +radius.
    points.Add(New Vector3d(0, 0, radius))
    normals.Add(New Vector3d(0, 0, 1))
  End Sub

  ''' <summary>
  ''' Produces the same points as the Sub above, without normals, collected into a new Points3 so no
  ''' caller list is involved.
  ''' </summary>
  Private Function MakeSphereVertices(radius As Double,
                                 numSlices As Integer, numStacks As Integer,
                                Optional aspect As Double = 1, Optional topStack As Integer = -1) As Points3
    Dim points As New List(Of Vec3)
    If topStack = -1 Then
      topStack = numStacks - 1
    End If
    Dim d As Double = 2 * radius
    Dim d2 As Double = d * d
    points.Add(New Vec3(0, 0, -radius))
    For iStack As Integer = 0 To topStack - 1
      Dim z0 As Double = d * ((iStack + 1) / numStacks - 0.5)
      Dim z02 As Double = z0 * z0
      Dim r As Double = radius * Math.Sqrt(1 - 4 * z02 / d2)
      For iSlice As Integer = 0 To numSlices - 1
        Dim x As Double = Math.Cos(2 * Math.PI * iSlice / numSlices)
        Dim y As Double = Math.Sin(2 * Math.PI * iSlice / numSlices)
        points.Add(New Vec3(r * x, r * aspect * y, z0))
      Next
    Next
    points.Add(New Vec3(0, 0, radius))
    Return New Points3(points)
  End Function

  Public Function MakeSphereMesh(radius As Double, numSlices As Integer, numStacks As Integer) As Mesh
    Return MakeEllipsoidMesh(radius, 1, numSlices, numStacks)
  End Function

  Public Sub MakeSphereMesh(radius As Double,
                              numSlices As Integer, numStacks As Integer,
                              points As IList(Of Vector3d), ByRef normals As Polygon3d, ByRef indices As List(Of Integer), Optional topStack As Integer = -1)
    MakeEllipsoidMesh(radius, 1, numSlices, numStacks, points, normals, indices, topStack)
  End Sub

  Public Function MakeEllipsoidMesh(radius As Double, aspect As Double, numSlices As Integer, numStacks As Integer, Optional topStack As Integer = -1) As Mesh
    If topStack = -1 Then
      topStack = numStacks - 1
    End If
    ' The top cap is built only when the rings reach numStacks - 2. With a smaller topStack the
    ' mesh stays open at the top and the +radius pole is never referenced.
    Dim isTwoSided As Boolean = topStack + 1 = numStacks
    Dim vertices As Points3 = MakeSphereVertices(radius, numSlices, numStacks, aspect, topStack)
    Dim indices As New List(Of Integer)
    ' Bottom cap: a fan around point 0 over the first ring.
    For iSlice As Integer = 0 To numSlices - 1
      indices.Add(0)
      indices.Add((iSlice + 1) Mod numSlices + 1)
      indices.Add(iSlice + 1)
    Next
    ' Each band joins ring iStack (at base) to the ring above it (at base + numSlices) with two
    ' triangles per slice, so topStack rings give topStack - 1 bands.
    For iStack As Integer = 0 To topStack - 2
      For iSlice As Integer = 0 To numSlices - 1
        Dim base As Integer = 1 + iStack * numSlices
        Dim nextSlice As Integer = (iSlice + 1) Mod numSlices
        indices.Add(base + iSlice)
        indices.Add(base + nextSlice)
        indices.Add(base + iSlice + numSlices)
        indices.Add(base + iSlice + numSlices)
        indices.Add(base + nextSlice)
        indices.Add(base + nextSlice + numSlices)
      Next
    Next
    If isTwoSided Then
      For iSlice As Integer = 0 To numSlices - 1
        ' This is the start of the last ring. Example: numSlices = 4 and numStacks = 4 give 14
        ' points and 12 + 48 + 12 = 72 indices.
        Dim base As Integer = 1 + numSlices * (numStacks - 2)
        indices.Add(base + (iSlice + 1) Mod numSlices)
        indices.Add(vertices.Count - 1)
        indices.Add(base + iSlice)
      Next
    End If
    Return New Mesh(vertices, New Indices(indices))
  End Function

  Public Sub MakeEllipsoidMesh(radius As Double, aspect As Double, numSlices As Integer, numStacks As Integer,
                               points As IList(Of Vector3d), ByRef normals As Polygon3d, ByRef indices As List(Of Integer), Optional topStack As Integer = -1)
    If topStack = -1 Then
      topStack = numStacks - 1
    End If
    Dim isTwoSided As Boolean = topStack + 1 = numStacks
    Dim polys As Integer = 1
    If isTwoSided Then
      polys = 2
    End If
    MakeSphereVertices(radius, numSlices, numStacks, points, normals, aspect, topStack)
    ' The capacity equals the exact count: 3 indices per triangle, 2(topStack-1)·numSlices band
    ' triangles, and numSlices triangles per cap.
    indices = New List(Of Integer)(3 * (numSlices * (2 * topStack - 2) + polys * numSlices))
    For iSlice As Integer = 0 To numSlices - 1
      indices.Add(0)
      indices.Add((iSlice + 1) Mod numSlices + 1)
      indices.Add(iSlice + 1)
    Next
    For iStack As Integer = 0 To topStack - 2
      For iSlice As Integer = 0 To numSlices - 1
        Dim base As Integer = 1 + iStack * numSlices
        Dim nextSlice As Integer = (iSlice + 1) Mod numSlices
        indices.Add(base + iSlice)
        indices.Add(base + nextSlice)
        indices.Add(base + iSlice + numSlices)
        indices.Add(base + iSlice + numSlices)
        indices.Add(base + nextSlice)
        indices.Add(base + nextSlice + numSlices)
      Next
    Next
    If isTwoSided Then
      For iSlice As Integer = 0 To numSlices - 1
        Dim base As Integer = 1 + numSlices * (numStacks - 2)
        indices.Add(base + (iSlice + 1) Mod numSlices)
        indices.Add(points.Count - 1)
        indices.Add(base + iSlice)
      Next
    End If
  End Sub

  Public Function MakeHybridEllipsoidMesh(rx As Double, ry As Double, n As Double) As Mesh
    ' An rx, ry or n of zero returns an empty mesh before any division by ry.
    If rx = 0 OrElse ry = 0 OrElse n = 0 Then
      Return New Mesh(0, 0)
    End If
    ' The resolution is fixed: 36 points per half ring and 72 latitude positions, the two ends
    ' being the poles. That gives 70 rings and 2522 points.
    Dim nSlices As Integer = 36
    Dim nStacks As Integer = 72
    Dim vertices As New List(Of Vec3)((nSlices - 1) * nStacks + 2)
    Dim indices As New List(Of Integer)((nSlices - 1) * 6 * (nStacks - 2))
    vertices.Add(New Vec3(0, -ry, 0))
    ' dy splits the full height 2·ry into nStacks - 1 steps, so ring 1 sits one step above the -ry
    ' pole and ring 70 one step below +ry.
    Dim dy As Double = ry * 2 / (nStacks - 1)
    For iStack As Integer = 1 To nStacks - 2
      Dim y As Double = -ry + iStack * dy
      ' The profile radius is rx·sqrt(1 - |y/ry|^n), and n = 2 gives an ellipse. For positive n
      ' the term under the root stays within (0, 1], because |y| < |ry| on every ring.
      Dim r As Double = rx * Math.Sqrt(1 - (Math.Abs(y / ry) ^ n))
      For iSlice As Integer = 0 To nSlices - 1
        ' Angles run from 0 to π inclusive with z = -sin, so each ring is a half circle on the z ≤
        ' 0 side and the mesh is open along z = 0.
        Dim x As Double = Math.Cos(Math.PI * iSlice / (nSlices - 1))
        Dim z As Double = -Math.Sin(Math.PI * iSlice / (nSlices - 1))
        vertices.Add(New Vec3(x * r, y, z * r))
      Next
    Next
    vertices.Add(New Vec3(0, ry, 0))
    For iSlice As Integer = 0 To nSlices - 2
      indices.Add(0)
      indices.Add(iSlice + 2)
      indices.Add(iSlice + 1)
    Next
    ' This builds 69 bands between the 70 rings. Slice 35 has no successor, so no triangle crosses
    ' from the last point back to the first.
    For iStack As Integer = 0 To nStacks - 4
      For iSlice As Integer = 0 To nSlices - 2
        Dim base As Integer = 1 + iStack * nSlices

        indices.Add(base + iSlice)
        indices.Add(base + iSlice + nSlices + 1)
        indices.Add(base + iSlice + nSlices)
        indices.Add(base + iSlice + 1)
        indices.Add(base + iSlice + nSlices + 1)
        indices.Add(base + iSlice)
      Next
    Next
    ' bottomIndex is the last vertex, the pole at +ry. bottomStart + 1 is the first point of the
    ' last ring, which is 2485 with these constants.
    Dim bottomIndex As Integer = vertices.Count - 1
    Dim bottomStart As Integer = bottomIndex - 1 - nSlices
    For iSlice As Integer = 0 To nSlices - 2
      indices.Add(bottomStart + iSlice + 2)
      indices.Add(bottomIndex)
      indices.Add(bottomStart + iSlice + 1)
    Next
    Return New Mesh(New Points3(vertices), New Indices(indices))
  End Function

  ''' <summary>
  ''' SphereOutline: line indices for a "wireframe" sphere.
  ''' </summary>
  Public Sub MakeSphereOutline(radius As Double,
                               numSlices As Integer, numStacks As Integer,
                               points As IList(Of Vector3d), ByRef normals As Polygon3d, ByRef indices As List(Of Integer))
    MakeSphereVertices(radius, numSlices, numStacks, points, normals)
    ' Each meridian takes 2·numStacks indices: pole to first ring, numStacks - 2 ring steps, then
    ' last ring to pole. Each of the numStacks - 1 latitude circles takes 2·numSlices, for a total
    ' of (4·numStacks - 2)·numSlices.
    indices = New List(Of Integer)((4 * numStacks - 2) * numSlices)
    For iSlice As Integer = 0 To numSlices - 1
      ' poles are drawn as beginning and end of each meridian
      indices.Add(0)
      indices.Add(iSlice + 1)
      For iStack As Integer = 0 To numStacks - 3
        indices.Add(1 + iStack * numSlices + iSlice)
        indices.Add(1 + (iStack + 1) * numSlices + iSlice)
      Next
      indices.Add(1 + (numStacks - 2) * numSlices + iSlice)
      ' The top pole is the last point only if points was empty on entry.
      indices.Add(points.Count - 1)
    Next
    ' circles of latitude
    For iStack As Integer = 0 To numStacks - 2
      For iSlice As Integer = 0 To numSlices - 1
        indices.Add(1 + iStack * numSlices + iSlice)
        ' Mod closes each circle back to slice 0.
        indices.Add(1 + iStack * numSlices + (iSlice + 1) Mod numSlices)
      Next
    Next
  End Sub

  ''' <summary>
  ''' MakeRing - a circle of points around a position in the XY plane
  ''' </summary>
  Public Function MakeRing(radius As Double, position As Vec3, numPoints As Integer) As Poly3
    Dim points As New Poly3(numPoints)
    For i As Integer = 0 To numPoints - 1
      ' Dividing by numPoints rather than numPoints - 1 keeps the first point from repeating at
      ' the end.
      Dim angle As Double = i / numPoints * 2 * Math.PI
      points.P(i) = position + radius * New Vec3(Math.Cos(angle), Math.Sin(angle), 0)
    Next i
    Return points
  End Function

  Public Function PlaneToMeshWithinXyBox(plane As Plane3d, bb As BoundingBox2d) As Mesh
    Dim pts As New Points3(4)
    ' The corners go counterclockwise seen from +Z around the box, each lifted to the plane's
    ' height at that corner.
    pts(0) = New Vec3(bb.MinX, bb.MinY, plane.GetZ(bb.MinX, bb.MinY))
    pts(1) = New Vec3(bb.MaxX, bb.MinY, plane.GetZ(bb.MaxX, bb.MinY))
    pts(2) = New Vec3(bb.MaxX, bb.MaxY, plane.GetZ(bb.MaxX, bb.MaxY))
    pts(3) = New Vec3(bb.MinX, bb.MaxY, plane.GetZ(bb.MinX, bb.MaxY))
    Dim inds As New Indices(6)
    ' Triangles 0-2-1 and 0-3-2 are wound clockwise seen from +Z, opposite to the corner order.
    inds(0) = 0
    inds(1) = 2
    inds(2) = 1
    inds(3) = 0
    inds(4) = 3
    inds(5) = 2
    Return New Mesh(pts, inds)
  End Function
End Module

End Namespace
