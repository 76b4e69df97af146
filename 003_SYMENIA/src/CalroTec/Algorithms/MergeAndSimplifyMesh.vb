Imports SYMENIA.CalroTec.Geometry

Namespace CalroTec.Algorithms
''' <summary>
''' Merges the points of a mesh GeometryNode that lie within a tolerance of each other, drops the
''' triangles this collapses and the points no triangle uses (CytaDex.MergeAndSimplifyMesh does the
''' work). The node itself is left as it is; Execute returns the merged points and indexes.
''' </summary>
Public Class MergeAndSimplifyMesh
    Public Class Result
        Public Points As New Polygon3d
        Public Mesh As New List(Of Integer)
    End Class

    Private ReadOnly _node As SYMENIAEntities.GeometryNode

    Public Sub New(node As SYMENIAEntities.GeometryNode)
        _node = node
    End Sub

    ''' <summary>
    ''' With keepUnusedPoints the points of the node that no triangle uses stay in the result, after
    ''' the merged ones.
    ''' </summary>
    Public Function Execute(tolerance As Double, keepUnusedPoints As Boolean) As Result
        Dim pts(_node.Points.Count - 1) As Vec3
        For i As Integer = 0 To _node.Points.Count - 1
            pts(i) = New Vec3(_node.Points(i).X, _node.Points(i).Y, _node.Points(i).Z)
        Next
        Dim source As New Mesh(New Points3(pts, False), New Indices(_node.Mesh), True)
        Dim merged As Mesh = CytaDex.MergeAndSimplifyMesh.Execute(source, tolerance)
        Dim res As New Result
        For Each p As Vec3 In merged.Points.P
            res.Points.Add(New Vector3d(p.X, p.Y, p.Z))
        Next
        res.Mesh.AddRange(merged.Inds.I)
        If keepUnusedPoints Then
            Dim used As New HashSet(Of Integer)(_node.Mesh)
            For i As Integer = 0 To _node.Points.Count - 1
                If Not used.Contains(i) Then res.Points.Add(New Vector3d(_node.Points(i)))
            Next
        End If
        Return res
    End Function
End Class
End Namespace
