' Holds a regular 3D grid of values stored in one flat array, and converts vector collections and
' regular grids into other geometry types. RegularValueGrid3 maps an (ix, iy, iz) index to a
' position through MinPoint and CellSize, and to a storage slot through ValIndex. The Converters
' module copies vectors into a Points3, and grid axis coordinates into a GeometryNode.
Namespace CalroTec.Geometry
    Public Class RegularValueGrid3
        Public MinPoint As Vec3
        Public CellSize As Vec3
        Public NumPointsX As Integer = 0
        Public NumPointsY As Integer = 0
        Public NumPointsZ As Integer = 0
        Public Values As Double()
        Public Sub New()
        End Sub

        Public Sub New(minPoint As Vec3, cellSize As Vec3, nx As Integer, ny As Integer, nz As Integer)
            Me.MinPoint = minPoint
            Me.CellSize = cellSize
            SetResolution(nx, ny, nz)
        End Sub

        ''' <summary>
        ''' Reallocates Values with nx*ny*nz entries, which discards any existing values. Call it
        ''' whenever the counts change so that the indexer stays in range.
        ''' </summary>
        Public Sub SetResolution(nx As Integer, ny As Integer, nz As Integer)
            Me.NumPointsX = nx
            Me.NumPointsY = ny
            Me.NumPointsZ = nz
            Values = New Double(nx * ny * nz - 1) {}
        End Sub

        ''' <summary>
        ''' X varies fastest, then Y, then Z. With 4 by 3 points per layer, (1, 2, 1) maps to 1*12 +
        ''' 2*4 + 1 = 21.
        ''' </summary>
        Public Function ValIndex(ix As Integer, iy As Integer, iz As Integer) As Integer
            Return iz * NumPointsY * NumPointsX + iy * NumPointsX + ix
        End Function
        Default Public Property Value(ix As Integer, iy As Integer, iz As Integer) As Double
            Get
                Return Values(ValIndex(ix, iy, iz))
            End Get
            Set
                Values(ValIndex(ix, iy, iz)) = Value
            End Set
        End Property

        ''' <summary>
        ''' Each coordinate is MinPoint plus the index times the cell size, so index 0 is the
        ''' minimum corner. With MinPoint.X 10 and CellSize.X 0.5, index 4 gives 12.
        ''' </summary>
        Public Function GetX(ix As Integer) As Double
            Return MinPoint.X + CellSize.X * ix
        End Function
        Public Function GetY(iy As Integer) As Double
            Return MinPoint.Y + CellSize.Y * iy
        End Function
        Public Function GetZ(iz As Integer) As Double
            Return MinPoint.Z + CellSize.Z * iz
        End Function

        Public Function GetPoint(ix As Integer, iy As Integer, iz As Integer) As Vec3
            Return New Vec3(GetX(ix), GetY(iy), GetZ(iz))
        End Function

    End Class

    Public Module Converters


        Public Function VectorsToPoints3(vectors As IEnumerable(Of Vector3d)) As Points3
            ' The output is sized by Count before the loop fills it in enumeration order.
            Dim res As New Points3(vectors.Count())
            Dim n As Integer = 0
            For Each p2 As Vector3d In vectors
                res(n) = New Vec3(p2.X, p2.Y, p2.Z)
                n = n + 1
            Next
            Return res
        End Function

        Public Function RegularGridToGeometryNodeGrid(grid As RegularGrid3) As SYMENIAEntities.GeometryNode
            ' GridX and GridY are filled below from the grid's GetX and GetY in index order, while
            ' GridZ is built from grid.Elevs here in the initializer.
            Dim gritdImp As New SYMENIAEntities.GeometryNode() With {
                .DataType = SYMENIAEntities.GeometryNode.GEOMETRY_DATA_TYPE.GRID,
                .GridX = New List(Of Double)(grid.NumPointsX),
                .GridY = New List(Of Double)(grid.NumPointsY),
                .GridZ = New List(Of Double)(grid.Elevs)
            }

            For i As Integer = 0 To grid.NumPointsX - 1
                gritdImp.GridX.Add(grid.GetX(i))
            Next

            For i As Integer = 0 To grid.NumPointsY - 1
                gritdImp.GridY.Add(grid.GetY(i))
            Next

            Return gritdImp

        End Function
    End Module
End Namespace
