Imports CytaDex
Imports SYMENIA.CalroTec.Geometry

Namespace Model.BlockModel
    ''' <summary>
    ''' Implements the basic IBlockModel(Of T) interface.
    ''' </summary>
    Public Class BlockModel(Of T)
        Implements IBlockModel(Of T)

        ''' <summary>
        ''' The box only grows as blocks are added. It is never shrunk.
        ''' </summary>
        Private bb As New BoundingBox3d

        ''' <summary>
        ''' Returns the block value at point (x, y, z)
        ''' </summary>
        Public Function BlockValueAt(x As Double, y As Double, z As Double) As T Implements IBlockModel(Of T).BlockValueAt
            ' Points outside the box return Nothing (the default of T) without querying the tree.
            If Not bb.IsPointInBox(x, y, z) Then
                Return Nothing
            End If

            Dim co = New Vec3(x, y, z)
            Dim match = rtree.BlockAt(co)
            If match.HasValue Then
                Return blocks(match.Value).Data
            Else
                Return Nothing
            End If
        End Function

        ''' <summary>
        ''' Returns the value of the nearest block to (x, y, z)
        ''' </summary>
        Public Function FindNearest(x As Double, y As Double, z As Double) As T Implements IBlockModel(Of T).FindNearest
            ' rtree is Nothing until blocks exist, and KnnSearch(...)(0) would have no element to
            ' return.
            If blocks.Count = 0 Then
                Return Nothing
            End If

            Dim co = New Vec3(x, y, z)
            Dim match = rtree.KnnSearch(co, 1)(0)
            Return blocks(match).Data
        End Function

        ''' <summary>
        ''' Returns all the blocks through the given column.
        ''' </summary>
        Public Function BlocksThroughColumn(x As Double, y As Double) As List(Of Block(Of T)) Implements IBlockModel(Of T).BlocksThroughColumn
            ' Only X and Y are tested here. Z is pinned to MinZ so the point is always in range
            ' vertically.
            If Not bb.IsPointInBox(x, y, bb.MinZ) Then
                Return New List(Of Block(Of T))
            End If

            ' The segment runs 1 unit beyond MinZ and MaxZ so that blocks touching the top or
            ' bottom of the box are still intersected.
            Dim co1 = New Vec3(x, y, bb.MinZ - 1)
            Dim co2 = New Vec3(x, y, bb.MaxZ + 1)
            Return (From inter As Integer In rtree.IntersectSegment(co1, co2)
                    Select New Block(Of T)(blocks(inter))).ToList()
        End Function

        Public Sub AddBlocks(blocks As IEnumerable(Of Block(Of T))) Implements IBlockModel(Of T).AddBlocks
            ' The input is enumerated once, into a list, so its count is known and a lazy sequence
            ' is not walked twice.
            Dim blocksC = blocks.ToList()
            Dim newBlocksC = blocksC.Count

            Dim initLsts = New List(Of Tuple(Of Vec3, Vec3, Integer))(newBlocksC)

            Me.blocks.Capacity += newBlocksC
            For Each b In blocksC
                Me.blocks.Add(b)
                Dim half = b.Size / 2
                ' For example, center (10, 10, 5) with size (2, 2, 1) spans (9, 9, 4.5) to (11,
                ' 11, 5.5).
                Dim p1 = b.Center - half
                Dim p2 = b.Center + half
                bb.Combine(p1)
                bb.Combine(p2)
                ' add to RTree
                Dim match = Me.blocks.Count - 1
                ' The first non-empty call builds the tree in bulk. Later calls insert boxes one
                ' at a time. An empty first call leaves rtree as Nothing.
                If rtree Is Nothing Then
                    initLsts.Add(New Tuple(Of Vec3, Vec3, Integer)(p1, p2, match))
                Else
                    rtree.AddBox(p1, p2, match)
                End If
            Next

            If rtree Is Nothing AndAlso initLsts.Count > 0 Then
                rtree = New RTree(initLsts)
            End If
        End Sub

        ''' <summary>
        ''' Returns an enumeration of all the blocks in the model.
        ''' </summary>
        Public Function GetAllBlocks() As IEnumerable(Of Block(Of T)) Implements IBlockModel(Of T).GetAllBlocks
            ' Returns the internal list itself, not a copy. Adding to it directly would bypass bb
            ' and the RTree.
            Return Me.blocks
        End Function

        ''' <summary>
        ''' Returns true if the model has at least one defined block
        ''' </summary>
        Public Function HasData() As Boolean Implements IBlockModel(Of T).HasData
            Return blocks.Count > 0
        End Function

        ''' <summary>
        ''' Returns a BoundingBox3d that contains all blocks
        ''' </summary>
        Public Function GetBoundingBox() As BoundingBox3d Implements IBlockModel(Of T).GetBoundingBox
            Return bb
        End Function

        Private rtree As RTree
        Private blocks As New List(Of Block(Of T))
    End Class
End Namespace
