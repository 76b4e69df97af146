' Adds a Matrix4d transform, initially identity, to a Mesh; Bake builds a new Mesh from the points
' and indices and multiplies each point by the transform.
Namespace CalroTec.Geometry
Public Class MeshWithTransform
    Inherits Mesh

    Public transform As Matrix4d = Matrix4d.Identity()

    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub New(other As MeshWithTransform)
        MyBase.New(other)
        transform = New Matrix4d(other.transform)
    End Sub

    Public Function Bake() As Mesh
        Dim m As New Mesh(Points, Inds, True)
        For i = 0 To m.Points.Count - 1
            m.Points(i) = transform * m.Points(i)
        Next
        Return m
    End Function
End Class
End Namespace
