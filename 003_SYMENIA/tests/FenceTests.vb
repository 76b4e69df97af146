Imports SYMENIA.CalroTec.Algorithms
Imports SYMENIA.CalroTec.Geometry
Imports SYMENIA.SYMENIAEntities
Imports Xunit

Public Class FenceTests

    ''' <summary>
    ''' A vertical borehole at (x, 0) with its top at z and layers of the given thicknesses.
    ''' </summary>
    Private Shared Function Bore(key As Integer, x As Double, z As Double, ParamArray thicknesses() As Double) As Borehole
        Dim survey As New List(Of Borehole.PolarSegment) From {New Borehole.PolarSegment With {.distance = 0, .azimuth = 0, .dip = -90}}
        Dim lithology As New List(Of Borehole.LithoSegment)
        Dim depth As Double = 0
        For Each t In thicknesses
            lithology.Add(New Borehole.LithoSegment With {.fromDistance = depth, .toDistance = depth + t, .layerName = "L" & lithology.Count})
            depth += t
        Next
        Dim b As New Borehole(key, "B" & key, New Vector3d(x, 0, z), survey, lithology, depth)
        b.RebuildGeometryCache()
        Return b
    End Function

    <Fact>
    Public Sub FenceIsBuiltOverBoreholesWhoseLayersSlope()
        Dim bores() As Borehole = {Bore(1, 0, 100, 5, 7, 8), Bore(2, 100, 95, 9, 5, 11), Bore(3, 200, 105, 3, 12, 7)}
        Using fence As New FenceProjection(New Vec2(0, 0), New Vec2(200, 0), 5)
            fence.RebuildFenceData(bores)
            Assert.True(fence.HasData)

            ' the mesh fills the section between the top and the bottom of the layers
            Dim mesh As Mesh = fence.GetMesh()
            Dim area As Double = 0
            For t As Integer = 0 To mesh.Inds.Count - 1 Step 3
                Dim a As Vec3 = mesh.Points(mesh.Inds(t)), b As Vec3 = mesh.Points(mesh.Inds(t + 1)), c As Vec3 = mesh.Points(mesh.Inds(t + 2))
                area += (b - a).Cross(c - a).Length() / 2
            Next
            ' tops 100, 95, 105 and bottoms 80, 70, 83
            Assert.Equal(100 * (20 + 25) / 2 + 100 * (25 + 22) / 2, area, 6)

            ' a point of the section maps onto the fence and back
            Dim p As Vec3 = fence.Unproject(New Vec2(150, 90))
            Assert.Equal(New Double() {150, 0, 90}, {Math.Round(p.X, 9), Math.Round(p.Y, 9), Math.Round(p.Z, 9)})
        End Using
    End Sub

End Class
