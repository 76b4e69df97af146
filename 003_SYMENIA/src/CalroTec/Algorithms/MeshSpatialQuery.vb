' Answers highest-surface-elevation queries at an XY location on a triangle mesh, indexed or not.
' The constructor builds an R-tree of per-triangle bounding boxes and caches one reciprocal
' barycentric denominator per triangle. TopElevation asks the tree for triangles whose boxes meet
' a thin column around the point spanning the mesh's full Z range, interpolates Z inside each, and
' keeps the largest. When no triangle contains the point, edges and corners within the tolerance
' supply the height instead.
Imports SYMENIA.ManagedGeometry
Imports SYMENIA.CalroTec.Extensions
Imports SYMENIA.CalroTec.Geometry
Imports CytaDex
Namespace CalroTec.Algorithms
''' <summary>
''' Class for a mesh spatial query, which will be specifically useful for large meshes
''' </summary>
Public Class MeshSpatialQuery
        Implements IDisposable
        ''' <summary>
        ''' Stays Nothing for a null or empty mesh, which makes TopElevation return NaN.
        ''' </summary>
        Private rt As RTree

    Private mesh As Mesh
    ''' <summary>
    ''' Mesh extent from CalcBounds; its Z limits make each query box cover every height.
    ''' </summary>
    Private bounds As AABB3d
    'the numerator for calculating the barycentric coordinate for each triangle 
    Private invDenom() As Double


    Sub New(ByVal mesh As Mesh)
        Me.mesh = mesh
        BuildTree()
    End Sub

    ''' <summary>
    ''' Returns NaN when nothing lies within tolerance; triId receives the chosen triangle's id and
    ''' is left untouched otherwise.
    ''' </summary>
    Public Function TopElevation(ByVal x As Double, ByVal y As Double, Optional ByVal tolerance As Double = 0.001, Optional ByRef triId As Integer = -1) As Double
        Dim top = Double.NaN
        If rt Is Nothing Then Return top
        ' The box is 2 * tolerance wide in X and Y and tall enough to cover the mesh, so the
        ' candidates are every triangle whose bounding box touches that column.
        Dim inds() As Integer = rt.IntersectBox(New Vec3(x - tolerance, y - tolerance, bounds.MinZ - tolerance), New Vec3(x + tolerance, y + tolerance, bounds.MaxZ + tolerance))
        If inds.Length > 0 Then
            'here, the exact point is present
            For i As Integer = 0 To inds.Length - 1
                Dim z = InterpolateTriZ(inds(i), x, y)
                If top.IsNaN OrElse z > top Then
                    top = z
                    triId = inds(i)
                End If
            Next
            ' Only reached when no candidate contains the point in XY, for example just outside
            ' the mesh edge or in a vertical triangle whose denominator is NaN.
            If top.IsNaN Then
                'the point was not present, so we have to get the best Z elevation from the nearest segments
                Dim tolSq = tolerance.Squared
                For i As Integer = 0 To inds.Length - 1
                    Dim z = IntrpolateTriZFromNearSegs(inds(i), x, y, tolSq)
                    If top.IsNaN OrElse z > top Then
                        top = z
                        triId = inds(i)
                    End If
                Next
            End If
        End If
        Return top
    End Function

    Function ProjectSegment(ByVal seg As LineSegment2) As List(Of Polyline3)
        Dim polys As New List(Of Polyline3)
        Throw New NotImplementedException()
    End Function

    Private Sub BuildTree()
        If mesh Is Nothing OrElse mesh.Points.Count = 0 Then
            rt = Nothing
            Return
        End If

        ' Rounds down to whole triangles, so 10 indices give 9 and a trailing partial triangle is
        ' ignored.
        Dim pointCount As Integer = (If(mesh.indexed, mesh.Inds.Count, mesh.Points.Count) \ 3) * 3
        Dim bounds As New List(Of Tuple(Of Vec3, Vec3, Integer))(pointCount \ 3)
        ' Capacity equals the triangle count, so invDenom has one slot per triangle id i \ 3.
        ReDim invDenom(bounds.Capacity - 1)
        If mesh.indexed Then
            For i As Integer = 0 To pointCount - 1 Step 3
                AddTriangle(bounds, mesh.Inds(i), mesh.Inds(i + 1), mesh.Inds(i + 2), i \ 3)
            Next
        Else
            For i As Integer = 0 To pointCount - 1 Step 3
                AddTriangle(bounds, i, i + 1, i + 2, i \ 3)
            Next
        End If

        rt = New RTree(bounds)
        Me.bounds = mesh.CalcBounds()

    End Sub

    Private Sub AddTriangle(ByVal blocks As List(Of Tuple(Of Vec3, Vec3, Integer)), ByVal ind0 As Integer, ByVal ind1 As Integer, ByVal ind2 As Integer, ByVal triId As Integer)
        Dim v0 = mesh.Points(ind0)
        Dim v1 = mesh.Points(ind1)
        Dim v2 = mesh.Points(ind2)
        Dim t As New AABB3d
        t.Combine(v0.X, v0.Y, v0.Z)
        t.Combine(v1.X, v1.Y, v1.Z)
        t.Combine(v2.X, v2.Y, v2.Z)
        blocks.Add(New Tuple(Of Vec3, Vec3, Integer)(New Vec3(t.MinX, t.MinY, t.MinZ), New Vec3(t.MaxX, t.MaxY, t.MaxZ), triId))
        ' Twice the signed XY area of the triangle; near zero means it is vertical or degenerate
        ' in plan, and NaN marks it so interpolation skips it.
        Dim denom = (v1.Y - v2.Y) * (v0.X - v2.X) + (v2.X - v1.X) * (v0.Y - v2.Y)
        If Math.Abs(denom) < 0.000000000001 Then
            invDenom(triId) = Double.NaN
        Else
            invDenom(triId) = 1 / denom
        End If
    End Sub

    ''' <summary>
    ''' Barycentric interpolation in XY: for v1 = (0,0,1), v2 = (1,0,2), v3 = (0,1,3) the
    ''' denominator is 1, and at (0.25, 0.25) b0 = 0.5, b1 = 0.25 and b2 = 0.25, giving Z = 1.75.
    ''' </summary>
    Private Function InterpolateTriZ(ByVal triInd As Integer, ByVal x As Double, ByVal y As Double) As Double
        Dim invDen = invDenom(triInd)
        If invDen.IsNaN Then Return Double.NaN
        Dim pInds = PointInds(triInd)
        Dim v1 As Vec3 = mesh.Points(pInds.Item1)
        Dim v2 As Vec3 = mesh.Points(pInds.Item2)
        Dim v3 As Vec3 = mesh.Points(pInds.Item3)
        Dim dx = x - v3.X
        Dim dy = y - v3.Y
        Dim b0 = ((v2.Y - v3.Y) * dx + (v3.X - v2.X) * dy) * invDen
        Dim b1 = ((v3.Y - v1.Y) * dx + (v1.X - v3.X) * dy) * invDen
        Dim b2 = 1 - b0 - b1

        ' Inclusive bounds count points on edges as inside; points outside give NaN so the caller
        ' moves on to the next candidate.
        If (b0 >= 0 And b0 <= 1) And (b1 >= 0 And b1 <= 1) And (b2 >= 0 And b2 <= 1) Then
            Return b0 * v1.Z + b1 * v2.Z + b2 * v3.Z
        End If
        Return Double.NaN
    End Function

    ''' <summary>
    ''' Projects the point onto each XY edge in turn and returns from the first edge within
    ''' tolerance, using the edge's linear Z at the foot point. Past an edge's ends it falls back to
    ''' a corner's Z, preferring the nearer corner, and zero-length edges are skipped.
    ''' </summary>
    Private Function IntrpolateTriZFromNearSegs(ByVal triInd As Integer, ByVal x As Double, ByVal y As Double, ByVal tolSq As Double) As Double
        Dim pInds = PointInds(triInd)
        Dim v1 As Vec3 = mesh.Points(pInds.Item1)
        Dim v2 As Vec3 = mesh.Points(pInds.Item2)
        Dim v3 As Vec3 = mesh.Points(pInds.Item3)
        Dim verts() As Vec3 = {v1, v2, v3}
        Dim loc = New Vec2(x, y)

        For i As Integer = 0 To 2
            Dim vS = verts(i)
            Dim vE = verts((i + 1) Mod 3)
            Dim vS2 = vS.ToVec2
            Dim vE2 = vE.ToVec2
            Dim segLenSq = vS2.DistanceSqTo(vE2)
            If segLenSq < 0.000000000000000001 Then Continue For
            Dim t = (loc - vS2).Dot(vE2 - vS2) / segLenSq
            If t >= 0 And t <= 1 Then
                Dim pP = vS + (vE - vS) * t
                If loc.DistanceSqTo(pP.ToVec2) < tolSq Then
                    Return pP.Z
                End If
            Else
                Dim dS = vS2.DistanceSqTo(loc)
                Dim dE = vE2.DistanceSqTo(loc)
                If dS > dE AndAlso dE < tolSq Then
                    Return vE.Z
                End If
                If dS < tolSq Then
                    Return vS.Z
                End If
            End If
        Next
        Return Double.NaN
    End Function

    ''' <summary>
    ''' Maps a triangle id to its three point indices, through Inds for indexed meshes or as
    ''' consecutive points otherwise.
    ''' </summary>
    Private Function PointInds(ByVal triInd As Integer) As (Integer, Integer, Integer)
        Dim pIdx As Integer = triInd * 3
        Dim i0, i1, i2 As Integer
        If mesh.indexed Then
            i0 = mesh.Inds(pIdx)
            i1 = mesh.Inds(pIdx + 1)
            i2 = mesh.Inds(pIdx + 2)
        Else
            i0 = pIdx
            i1 = pIdx + 1
            i2 = pIdx + 2
        End If
        Return (i0, i1, i2)
    End Function

#Region "disposable"
    Private disposedValue As Boolean

    Protected Overridable Sub Dispose(disposing As Boolean)
        If Not disposedValue Then
            If disposing Then
                rt?.Dispose()
            End If
        End If
        disposedValue = True
    End Sub


    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in 'Dispose(disposing As Boolean)' method
        Dispose(True)
    End Sub

#End Region

End Class
End Namespace
