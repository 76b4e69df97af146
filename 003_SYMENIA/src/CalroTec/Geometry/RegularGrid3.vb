' Holds elevations sampled on a regular XY grid whose nodes sit at MinPoint plus whole multiples
' of CellSize. Elevs is one flat row-major array sized by SetResolution, which both full
' constructors call; the empty constructor leaves it unallocated until SetResolution runs. The
' indexer, bilinear interpolation and the export to axis and value arrays all locate nodes through
' ElevIndex.
Namespace CalroTec.Geometry

    Public Class RegularGrid3
        Public MinPoint As Vec2
        Public CellSize As Vec2
        Public NumPointsX As Integer = 0
        Public NumPointsY As Integer = 0
        ''' <summary>
        ''' Node (ix, iy) lives at iy * NumPointsX + ix, so the length must stay NumPointsX *
        ''' NumPointsY.
        ''' </summary>
        Public Elevs As Double()
        Public Sub New()
        End Sub
        Public Sub New(minPoint As Vec2, cellWidth As Double, cellHeight As Double, nx As Integer, ny As Integer)
            Me.MinPoint = minPoint
            CellSize = New Vec2(cellWidth, cellHeight)
            SetResolution(nx, ny)
        End Sub
        Public Sub New(rect As BoundingBox2d, nx As Integer, ny As Integer)
            MinPoint = rect.MinimumPoint.ToVec2
            With rect.Delta
                ' Dividing by n - 1 puts the first and last nodes on the box edges; a width of 10
                ' with nx = 11 gives cells 1 wide.
                CellSize = New Vec2(.X / (nx - 1), .Y / (ny - 1))
            End With
            SetResolution(nx, ny)
        End Sub
        Public Sub SetResolution(nx As Integer, ny As Integer)
            NumPointsX = nx
            NumPointsY = ny
            ' ReDim without Preserve discards earlier elevations, and new entries start at zero,
            ' not NaN.
            ReDim Elevs(nx * ny - 1)
        End Sub
        Public Sub InvalidateElevations()
            For i As Integer = 0 To Elevs.Length - 1
                Elevs(i) = Double.NaN
            Next
        End Sub
        Public Function ElevIndex(ix As Integer, iy As Integer) As Integer
            ' With NumPointsX = 4, node (1, 2) maps to index 9.
            Return iy * NumPointsX + ix
        End Function
        Default Public Property Elevation(ix As Integer, iy As Integer) As Double
            Get
                Return Elevs(ElevIndex(ix, iy))
            End Get
            Set(value As Double)
                Elevs(ElevIndex(ix, iy)) = value
            End Set
        End Property
        Public Function GetX(ix As Integer) As Double
            Return MinPoint.X + CellSize.X * ix
        End Function
        Public Function GetY(iy As Integer) As Double
            Return MinPoint.Y + CellSize.Y * iy
        End Function
        Public Function GetPointXY(ix As Integer, iy As Integer) As Vec2
            Return New Vec2(GetX(ix), GetY(iy))
        End Function
        Public Function GetPoint(ix As Integer, iy As Integer) As Vec3
            Return New Vec3(GetX(ix), GetY(iy), Elevation(ix, iy))
        End Function
        Public Function InterpolateElevationBilinear(x As Double, y As Double) As Double
            Dim fx0 As Double = (x - MinPoint.X) / CellSize.X
            Dim fy0 As Double = (y - MinPoint.Y) / CellSize.Y
            ' The floored value picks the lower-left node, and points left of or below the grid
            ' return NaN.
            Dim ix0 As Integer = Math.Floor(fx0)
            Dim iy0 As Integer = Math.Floor(fy0)
            If ix0 < 0 OrElse iy0 < 0 Then
                Return Double.NaN
            End If
            Dim deltaX As Double = fx0 - ix0
            Dim deltaY As Double = fy0 - iy0
            ' A fraction under 0.001 reuses the same node, so points on the last column or row
            ' interpolate instead of stepping past the grid.
            Dim ix1 As Integer = If(deltaX < 0.001, ix0, ix0 + 1)
            Dim iy1 As Integer = If(deltaY < 0.001, iy0, iy0 + 1)
            If ix1 >= NumPointsX OrElse iy1 >= NumPointsY Then
                Return Double.NaN
            End If
            Dim v00 As Double = Elevation(ix0, iy0)
            Dim v10 As Double = Elevation(ix1, iy0)
            Dim v01 As Double = Elevation(ix0, iy1)
            Dim v11 As Double = Elevation(ix1, iy1)
            ' vx0 blends along X on row iy1 and vx1 on row iy0. With deltaX = 0.25, v00 = 0 and
            ' v10 = 4, vx1 is 1. A NaN at any of the four nodes gives NaN.
            Dim vx0 As Double = v01 + deltaX * (v11 - v01)
            Dim vx1 As Double = v00 + deltaX * (v10 - v00)
            Return vx1 + deltaY * (vx0 - vx1)
        End Function
        Public Function ToNonRegularGrid() As (Double(), Double(), Double())
            Dim xs(NumPointsX - 1) As Double
            Dim ys(NumPointsY - 1) As Double
            ' zs keeps the row-major order of Elevs, so zs(iy * xs.Length + ix) pairs with xs(ix)
            ' and ys(iy).
            Dim zs(Elevs.Length - 1) As Double
            For ix As Integer = 0 To NumPointsX - 1
                xs(ix) = GetX(ix)
            Next
            For iy As Integer = 0 To NumPointsY - 1
                ys(iy) = GetY(iy)
            Next
            Dim index As Integer = 0
            For iy As Integer = 0 To NumPointsY - 1
                For ix As Integer = 0 To NumPointsX - 1
                    zs(index) = Elevation(ix, iy)
                    index += 1
                Next
            Next
            Return (xs, ys, zs)
        End Function
    End Class

End Namespace
