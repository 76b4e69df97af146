Imports SYMENIA.CalroTec.Geometry
Imports System.Runtime.CompilerServices

Namespace Model.BlockModel
    ''' <summary>
    ''' A implementation of a regular grid block model.
    ''' </summary>
    Public Class RegularCategoricalBlockModel(Of T As IEquatable(Of T))
        Implements IBlockModel(Of T), ICategoricalBlockModel(Of T)

        Private ReadOnly nx As Integer ' size in X
        Private ReadOnly ny As Integer ' size in Y, corresponds to first index in grid array
        Private ReadOnly nz As Integer ' size in Z
        Private ReadOnly origin As Vec3 ' origin of the block model
        Private ReadOnly blockSize As Vec3 ' size of a block in the block model
        Private ReadOnly bb As BoundingBox3d ' bounding box in global coordinates
        ''' <summary>
        ''' Cell (ix, iy, iz) is stored at grid(iy)(ix * nz + iz), so each Z column is nz
        ''' consecutive bytes. Code 0 marks an empty cell.
        ''' </summary>
        Private grid()() As Byte ' [ny][nx*nz] storage for block values, nx*nz is 1 Z-column
        ''' <summary>
        ''' values(0) is never assigned, so an empty cell reads as the default of T. Codes run from
        ''' 1 to nextVal - 1, and nextVal itself must fit in a byte, so there is room for at most
        ''' 254 distinct values.
        ''' </summary>
        Private values(255) As T ' value held by the indexed block, blocks have bytes
        Private valueMap As New Dictionary(Of T, Byte) ' lookup table from values to block byte codes
        Private nextVal As Byte = 1 ' the next value is assigned this byte code

        Public Sub New(dimX As Integer, dimY As Integer, dimZ As Integer, origin As Vec3, blockSize As Vec3)
            Me.blockSize = blockSize
            Me.origin = origin
            ' init with dimensions
            nx = dimX
            ny = dimY
            nz = dimZ
            ReDim Me.grid(ny - 1)
            For i = 0 To ny - 1
                Me.grid(i) = New Byte(nx * nz - 1) {}
            Next
            Me.bb = New BoundingBox3d()
            Me.bb.Combine(origin)
            ' The box spans from origin to origin plus n cells per axis. Example: origin.X 0, nx
            ' 10 and blockSize.X 2 give X from 0 to 20.
            Me.bb.Combine(origin + New Vec3(nx * blockSize.X, ny * blockSize.Y, nz * blockSize.Z))
        End Sub

        Public ReadOnly Property RegularBlockSize As Vec3
            Get
                Return blockSize
            End Get
        End Property

        Public Sub AddBlocks(blocks As IEnumerable(Of Block(Of T))) Implements IBlockModel(Of T).AddBlocks
            For Each blk In blocks
                AddBlock(blk.Center, blk.Data)
            Next
        End Sub

        ''' <summary>
        ''' Gives each new distinct value the next code, then stores that code in the cell
        ''' containing center. The center must map inside the grid, because GridInd does not clamp.
        ''' </summary>
        Public Sub AddBlock(center As Vec3, data As T)
            Dim v As Byte = Me.nextVal
            If Not (valueMap.TryGetValue(data, v)) Then
                Dim nv As Byte = CByte(Me.nextVal + 1)
                valueMap(data) = Me.nextVal
                v = Me.nextVal
                values(v) = data
                Me.nextVal = nv
            End If
            Dim tup = GridInd(center.X, center.Y, center.Z)
            grid(tup.Item1)(tup.Item2) = v
        End Sub

        Public Function BlockValueAt(x As Double, y As Double, z As Double) As T Implements IBlockModel(Of T).BlockValueAt
            ' Outside the box the result is the default of T, which is the same result an empty
            ' cell gives.
            If Not (bb.IsPointInBox(x, y, z)) Then
                Return Nothing
            End If
            Dim tup = GridInd(x, y, z)
            Dim v As Byte = grid(tup.Item1)(tup.Item2)
            Return values(v)
        End Function

        Public Function FindNearest(x As Double, y As Double, z As Double) As T Implements IBlockModel(Of T).FindNearest
            If nextVal = 1 Then ' no data in the block model
                Return Nothing
            ElseIf bb.IsPointInBox(x, y, z) Then ' we know the cell
                Return BlockValueAt(x, y, z)
            Else ' find the nearest cell
                Dim tup = GridInd(x, y, z)
                ' Clamps the Y, X and Z indices separately, so the lookup stays inside the arrays.
                Dim iy As Integer = Math.Max(Math.Min(tup.Item1, Me.ny - 1), 0)
                Dim ix As Integer = Math.Max(Math.Min(CType(Math.Round(((x - origin.X) / blockSize.X) - 0.5), Integer), Me.nx - 1), 0)
                Dim iz As Integer = Math.Max(Math.Min(CType(Math.Round(((z - origin.Z) / blockSize.Z) - 0.5), Integer), Me.nz - 1), 0)
                Dim v As Byte = grid(iy)(ix * Me.nz + iz)
                Return values(v)
            End If
        End Function

        ''' <summary>
        ''' Returns all nz cells of the column from bottom to top. Empty cells are included,
        ''' carrying the default of T.
        ''' </summary>
        Public Function BlocksThroughColumn(x As Double, y As Double) As List(Of Block(Of T)) Implements IBlockModel(Of T).BlocksThroughColumn

            Dim ls As New List(Of Block(Of T))(Me.nz)
            If Not (bb.IsPointInBox(x, y, origin.Z)) Then
                Return ls
            End If
            ' Querying at origin.Z gives iz 0, so Item2 is the start of the column and the next nz
            ' bytes are its cells.
            Dim tup = GridInd(x, y, origin.Z)
            ' Recovers the X index from the flat offset ix * nz.
            Dim ix As Integer = tup.Item2 \ nz
            For iz As Integer = 0 To nz - 1
                Dim v As Byte = grid(tup.Item1)(tup.Item2 + iz)
                ls.Add(New Block(Of T)() With {.Data = values(v), .Center = CellCenter(ix, tup.Item1, iz), .Size = blockSize})
            Next
            Return ls

        End Function

        ''' <summary>
        ''' Merges runs of equal codes, bottom to top, into layers. Empty cells are skipped and end
        ''' the current layer. Example with origin.Z 0 and blockSize.Z 1: codes 1,1,0,2 give a layer
        ''' at 0 of height 2 and a layer at 3 of height 1.
        ''' </summary>
        Public Function LayersThroughColumn(x As Double, y As Double) As List(Of Layer(Of T)) Implements ICategoricalBlockModel(Of T).LayersThroughColumn

            Dim layers As New List(Of Layer(Of T))()
            If Not (bb.IsPointInBox(x, y, origin.Z)) Then
                Return layers
            End If
            Dim currentLayer As Layer(Of T) = Nothing
            Dim prevVal As Integer = 0
            Dim tup = GridInd(x, y, origin.Z)
            For iz As Integer = 0 To nz - 1
                Dim v As Byte = grid(tup.Item1)(tup.Item2 + iz)
                If v <> 0 Then
                    ' currentLayer is always set here when prevVal equals a non-zero v, because
                    ' the previous cell opened or extended it.
                    If Not (prevVal = v) Then
                        currentLayer = New Layer(Of T)() With {.botZ = origin.Z + iz * blockSize.Z, .height = blockSize.Z, .data = values(v)}
                        layers.Add(currentLayer)
                    Else
                        currentLayer.height += blockSize.Z
                    End If
                End If
                prevVal = v
            Next
            Return layers

        End Function

        ''' <summary> Has enough data to calculate a bounding box. </summary>
        Public Function HasData() As Boolean Implements IBlockModel(Of T).HasData
            Return nx > 0 AndAlso ny > 0 AndAlso nz > 0 AndAlso valueMap.Count > 0 ' need existing values for dimensions to matter
        End Function

        Public Function GetBoundingBox() As BoundingBox3d Implements IBlockModel(Of T).GetBoundingBox
            Return bb
        End Function

        ''' <summary>
        ''' The result is indexed by code: list v holds the blocks of values(v), and list 0 always
        ''' stays empty.
        ''' </summary>
        Public Function GetBlocksGroupedByValue() As List(Of Block(Of T))() Implements ICategoricalBlockModel(Of T).GetBlocksGroupedByValue
            Dim ret As List(Of Block(Of T))() = New List(Of Block(Of T))(nextVal - 1) {}
            For i As Integer = 0 To ret.Length - 1
                ret(i) = New List(Of Block(Of T))(64)
            Next
            For iy As Integer = 0 To Me.ny - 1
                For ix As Integer = 0 To Me.nx - 1
                    Dim ixb As Integer = ix * nz
                    For iz As Integer = 0 To Me.nz - 1
                        Dim v As Byte = grid(iy)(ixb + iz)
                        If v <> 0 Then
                            ' only add a block if we have it set
                            ret(v).Add(New Block(Of T)() With {.Data = values(v), .Center = CellCenter(ix, iy, iz), .Size = blockSize})
                        End If
                    Next
                Next
            Next
            Return ret
        End Function

        ''' <summary>
        ''' Values are in code order, so item k belongs to list k + 1 of the grouping methods.
        ''' </summary>
        Public Function GetValues() As List(Of T) Implements ICategoricalBlockModel(Of T).GetValues
            Dim ls As New List(Of T)()
            For i As Integer = 1 To Me.nextVal - 1
                ls.Add(values(i))
            Next
            Return ls
        End Function

        ''' <summary>
        ''' Works like GetBlocksGroupedByValue, but also flags each face whose neighbour is outside
        ''' the grid or holds a different code, empty included. With onlyBoundaryBlocks, blocks with
        ''' no flagged face are left out.
        ''' </summary>
        Public Function GetBlocksGroupedByValueWithBoundaries(onlyBoundaryBlocks As Boolean) As List(Of RegularBlock)()

            Dim groups As List(Of RegularBlock)() = New List(Of RegularBlock)(Me.nextVal - 1) {}
            For i As Integer = 0 To groups.Length - 1
                groups(i) = New List(Of RegularBlock)(64)
            Next
            Dim ibit As Byte = 1 ' 1
            For iy As Integer = 0 To Me.ny - 1
                For ix As Integer = 0 To Me.nx - 1
                    Dim ixb As Integer = ix * nz
                    For iz As Integer = 0 To Me.nz - 1
                        Dim cuv As Integer = ixb + iz
                        Dim v As Byte = grid(iy)(cuv)
                        If v <> 0 Then
                            ' only add a block if we have it set
                            Dim boundaries As Byte = 0
                            ' OrElse stops the neighbour read from running past the grid edge.
                            ' Neighbours are 1 apart in Z, nz apart in X, and one row apart in Y.
                            If iz = 0 OrElse grid(iy)(cuv - 1) <> v Then
                                ' bottom
                                boundaries = boundaries Or ibit
                            End If
                            If iz = nz - 1 OrElse grid(iy)(cuv + 1) <> v Then
                                ' top
                                boundaries = boundaries Or (CByte(ibit << 1))
                            End If
                            If ix = 0 OrElse grid(iy)(cuv - nz) <> v Then
                                ' left
                                boundaries = boundaries Or (CByte(ibit << 2))
                            End If
                            If ix = nx - 1 OrElse grid(iy)(cuv + nz) <> v Then
                                ' right
                                boundaries = boundaries Or (CByte(ibit << 3))
                            End If
                            If iy = 0 OrElse grid(iy - 1)(cuv) <> v Then
                                ' south
                                boundaries = boundaries Or (CByte(ibit << 4))
                            End If
                            If iy = ny - 1 OrElse grid(iy + 1)(cuv) <> v Then
                                ' north
                                boundaries = boundaries Or (CByte(ibit << 5))
                            End If
                            ' we add the block
                            If boundaries > 0 OrElse Not (onlyBoundaryBlocks) Then
                                ' Example: a block at iz 0 whose upper neighbour has a different
                                ' code gets bottom and top, so boundaryFaces is 3.
                                groups(v).Add(New RegularBlock() With {.data = values(v), .center = CellCenter(ix, iy, iz), .boundaryFaces = boundaries})
                            End If
                        End If
                    Next
                Next
            Next
            Return groups

        End Function

        Private Function CellCenter(ix As Integer, iy As Integer, iz As Integer) As Vec3
            ' Example: origin.X 0, blockSize.X 2 and ix 1 give a centre at X 3.
            Return origin + New Vec3((ix + 0.5) * blockSize.X, (iy + 0.5) * blockSize.Y, (iz + 0.5) * blockSize.Z)
        End Function

        Private Function GridInd(x As Double, y As Double, z As Double) As (Integer, Integer)
            ' converts from global coords to i,j,k index
            Dim dx As Double = x - origin.X
            Dim dy As Double = y - origin.Y
            Dim dz As Double = z - origin.Z
            ' Subtracting 0.5 and rounding maps a coordinate to its cell. Math.Round sends ties to
            ' the even number, so a point on an inner face goes to the even index, and a point on
            ' the upper face of the box goes to the last cell. Example with blockSize
            ' 2: dx 3 gives 1, dx 4 gives 2, dx 2 gives 0.
            Dim iy As Integer = CType(Math.Round((dy / blockSize.Y) - 0.5), Integer)
            Dim ix As Integer = CType(Math.Round((dx / blockSize.X) - 0.5), Integer)
            Dim iz As Integer = CType(Math.Round((dz / blockSize.Z) - 0.5), Integer)
            If iy = ny AndAlso dy / blockSize.Y <= ny Then iy = ny - 1
            If ix = nx AndAlso dx / blockSize.X <= nx Then ix = nx - 1
            If iz = nz AndAlso dz / blockSize.Z <= nz Then iz = nz - 1
            ' Returns the row and the flat column offset; neither is range checked.
            Return (iy, ix * Me.nz + iz)
        End Function

        ''' <summary>
        ''' Block in the a grid, with boundary face tests
        ''' </summary>
        Public Class RegularBlock

            Public center As Vec3
            Public data As T
            ''' <summary>
            ''' Only the model sets these bits; the properties below read them.
            ''' </summary>
            Friend boundaryFaces As Byte ' lowest 8 bits: bottom|top|left|right|south|north
            ' testing for the style of boundary
            Public ReadOnly Property HasBottom As Boolean
                Get
                    Return (boundaryFaces And 1) > 0
                End Get
            End Property
            Public ReadOnly Property HasTop As Boolean
                Get
                    Return (boundaryFaces And 2) > 0
                End Get
            End Property
            Public ReadOnly Property HasLeft As Boolean
                Get
                    Return (boundaryFaces And 4) > 0
                End Get
            End Property
            Public ReadOnly Property HasRight As Boolean
                Get
                    Return (boundaryFaces And 8) > 0
                End Get
            End Property
            Public ReadOnly Property HasSouth As Boolean
                Get
                    Return (boundaryFaces And 16) > 0
                End Get
            End Property
            Public ReadOnly Property HasNorth As Boolean
                Get
                    Return (boundaryFaces And 32) > 0
                End Get
            End Property

        End Class

        ''' <summary>
        ''' Runs lazily, so the grid is read during enumeration. Order is Y, then X, then Z, and
        ''' empty cells are skipped.
        ''' </summary>
        Public Iterator Function GetAllBlocks() As IEnumerable(Of Block(Of T)) Implements IBlockModel(Of T).GetAllBlocks
            For iy As Integer = 0 To Me.ny - 1
                For ix As Integer = 0 To Me.nx - 1
                    Dim ixb As Integer = ix * nz
                    For iz As Integer = 0 To Me.nz - 1
                        Dim v As Byte = grid(iy)(ixb + iz)
                        If v <> 0 Then
                            ' only return a block if it has a value
                            Yield New Block(Of T)() With {.Data = values(v), .Center = CellCenter(ix, iy, iz), .Size = blockSize}
                        End If
                    Next
                Next
            Next

        End Function


    End Class
End Namespace
