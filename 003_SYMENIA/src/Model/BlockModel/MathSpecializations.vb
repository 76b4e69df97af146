' Stores block models in which each box-shaped block carries a categorical value, and answers
' point, nearest-block and vertical-column queries through an R-tree built over the block extents.
' A second class does the same for convex polyhedra bounded by planes. The block model interns
' equal values so that each distinct value is held once and has an index. On the first tree build
' it can merge runs of equal blocks into larger ones. Simplify handles cubes and SimplifyLinear
' handles lines. Each pass rebuilds both the block list and the tree, so block indices change
' after merging.
Imports NLog
Imports SYMENIA.Model.BlockModel
Imports SYMENIA.CalroTec.Geometry
Imports SYMENIA.CalroTec.Extensions
Namespace Model.BlockModel
Public Class CategoricalBlockModel(Of T As IEquatable(Of T))
    Implements IBlockModel(Of T)
    Implements ICategoricalBlockModel(Of T)
    ''' <summary>
    ''' Read only when the tree is first built in AddBlocks; blocks added after that are indexed but
    ''' never merged.
    ''' </summary>
    Public MergeBlocks As Boolean = True
    Private ReadOnly enableTree As Boolean
    Private bb As New BoundingBox3d
    ''' <summary>
    ''' Created on the first AddBlocks call that supplies boxes while queries are enabled; later
    ''' calls insert into it directly.
    ''' </summary>
    Private rtree As CytaDex.RTree
    Dim blocks As New List(Of Block(Of T))
    ''' <summary>
    ''' Each distinct value appears here once, and valueMap gives its position, which
    ''' GetBlocksGroupedByValue uses as the group index.
    ''' </summary>
    Dim values As New List(Of T)
    Dim valueMap As New Dictionary(Of T, Integer)
    Sub New(enableQueries As Boolean)
        enableTree = enableQueries
    End Sub
    ''' <summary>
    ''' The parameter hides the field, so the field is reached as Me.blocks throughout.
    ''' </summary>
    Public Sub AddBlocks(blocks As IEnumerable(Of Block(Of T))) Implements IBlockModel(Of T).AddBlocks
        Dim count = blocks.Count
        Dim rtreeData As New List(Of Tuple(Of Vec3, Vec3, Integer))(count)
        With Me.blocks
            .Capacity += count
        End With
        For Each block In blocks
            Dim valuei As Integer
            If Not valueMap.TryGetValue(block.Data, valuei) Then
                valueMap(block.Data) = values.Count
                values.Add(block.Data)
            Else
                ' Makes every block with an equal value share the first stored instance of that
                ' value.
                block.Data = values(valuei)
            End If
            Me.blocks.Add(block) 'Might be faster to keep blocks in an array while tree is built
            ' Block extent is centre plus or minus half the size, and it feeds both the model
            ' bounds and the tree entry.
            Dim pv As Vec3 = block.Size / 2
            Dim min As Vec3 = block.Center - pv
            Dim max As Vec3 = block.Center + pv
            bb.Combine(min)
            bb.Combine(max)
            If enableTree Then
                Dim ind As Integer = Me.blocks.Count - 1
                If rtree Is Nothing Then
                    ' Boxes are collected so that the first tree is built in one go, with each
                    ' tree index equal to the block's position in Me.blocks.
                    rtreeData.Add(New Tuple(Of Vec3, Vec3, Integer)(min, max, ind))
                Else
                    rtree.AddBox(min, max, ind)
                End If
            End If
        Next
        ' Merge order is cubes up to 7 wide, then lines up to 7 long, then lines up to 3 long;
        ' each pass works on the previous pass's output.
        If rtree Is Nothing AndAlso rtreeData.Count > 0 Then
            rtree = New CytaDex.RTree(rtreeData)
            If MergeBlocks Then
                Simplify(3)
                SimplifyLinear(3)
                SimplifyLinear(1)
            End If
        End If

    End Sub

    Public Function BlockValueAt(x As Double, y As Double, z As Double) As T Implements IBlockModel(Of T).BlockValueAt
        ' Points outside the overall bounds return the default of T without consulting the tree.
        If Not bb.IsPointInBox(x, y, z) Then Return Nothing 'Check bounding box coverage
        Dim point = New Vec3(x, y, z)
        Dim bi = rtree.BlockAt(point) 'Find overlapping blocks
        If bi.HasValue Then Return blocks(bi.Value).Data
        Return Nothing
    End Function
    Public Function FindNearest(x As Double, y As Double, z As Double) As T Implements IBlockModel(Of T).FindNearest
        If blocks.Count() = 0 Then Return Nothing
        Dim point = New Vec3(x, y, z)
        Dim bi = rtree.KnnSearch(point, 1)(0) 'Search nearest blocks
        Return blocks(bi).Data 'Return data
    End Function
    Public Function BlocksThroughColumn(x As Double, y As Double) As List(Of Block(Of T)) Implements IBlockModel(Of T).BlocksThroughColumn
        If Not bb.IsPointInBox(x, y, bb.MinZ) Then Return New List(Of Block(Of T))() 'Check bounding box coverage
        ' The segment runs one unit below and above the model bounds so that it fully crosses
        ' every block in the column.
        Dim minPt = New Vec3(x, y, bb.MinZ - 1)
        Dim maxPt = New Vec3(x, y, bb.MaxZ + 1)
        Return rtree.IntersectSegment(minPt, maxPt).Select(Function(inter) New Block(Of T)(blocks(inter))).ToList()
    End Function
    Public Function LayersThroughColumn(x As Double, y As Double) As List(Of Layer(Of T)) Implements ICategoricalBlockModel(Of T).LayersThroughColumn
        If Not bb.IsPointInBox(x, y, bb.MinZ) Then Return New List(Of Layer(Of T))() 'Check bounding box coverage
        ' Consecutive blocks with equal values join one layer. For example, unit blocks centred at
        ' z 0.5, 1.5 and 2.5 with values A, A and B give layer A with botZ 0 and height 2, then
        ' layer B with botZ 2 and height 1.
        Dim blocks = BlocksThroughColumn(x, y).OrderBy(Function(b) b.Center.Z) 'Order blocks fron bottom up
        Dim currLayer As Layer(Of T) = Nothing
        Dim layers = New List(Of Layer(Of T))
        For Each bl In blocks
            If currLayer Is Nothing OrElse Not bl.Data.Equals(currLayer.data) Then
                currLayer = New Layer(Of T) With {.botZ = bl.Center.Z - bl.Size.Z / 2, .height = bl.Size.Z, .data = bl.Data} 'Create new layer
                layers.Add(currLayer)
            Else
                currLayer.height += bl.Size.Z 'add another block to current layer
            End If
        Next
        Return layers
    End Function

    Public Function GetAllBlocks() As IEnumerable(Of Block(Of T)) Implements IBlockModel(Of T).GetAllBlocks
        Return blocks
    End Function


    Public Function HasData() As Boolean Implements IBlockModel(Of T).HasData
        Return blocks.Count > 0
    End Function
    Public Function GetBoundingBox() As BoundingBox3d Implements IBlockModel(Of T).GetBoundingBox
        Return bb
    End Function
    Public Function GetBlocksGroupedByValue() As List(Of Block(Of T))() Implements ICategoricalBlockModel(Of T).GetBlocksGroupedByValue
        ' One list per interned value, indexed through valueMap, so every block value must have
        ' been interned by AddBlocks.
        Dim group(values.Count() - 1) As List(Of Block(Of T))
        For i = 0 To group.Length - 1
            group(i) = New List(Of Block(Of T))(256)
        Next
        For Each bl In blocks
            Dim valuei = valueMap(bl.Data)
            group(valuei).Add(New Block(Of T)(bl))
        Next
        Return group
    End Function
    Public Function GetValues() As List(Of T) Implements ICategoricalBlockModel(Of T).GetValues
        ' Returns a new list so callers cannot change the interned values.
        Return New List(Of T)(values)
    End Function

    ''' <summary>
    ''' Merges each unused block with the (2w+1)³ equal neighbours centred on it into one block of
    ''' (2w+1) times its size, trying w from maxWidth down to 1 so that larger cubes win.
    ''' </summary>
    Public Sub Simplify(maxWidth As Integer)
        Dim simplifiedBlocks As New List(Of Block(Of T))(blocks.Count)
        Dim simplifiedData As New List(Of Tuple(Of Vec3, Vec3, Integer))(blocks.Count)
        Dim usedBlocks(blocks.Count - 1) As Boolean
        Dim MergeTotal = 0 'Total for logging only
        For width = maxWidth To 1 Step -1
            Dim searchWidth = width * 2 + 1
            Dim numSearch = searchWidth * searchWidth * searchWidth
            Dim numHorizontalAdjacent = searchWidth * searchWidth
            ' One slot larger than the number of blocks expected in the search cube.
            Dim found(numSearch) As Integer 'Additional element for num found for perfomance
            Dim logger = New Stopwatch
            logger.Start()
            ' Grid offsets in block units from -w to w on each axis, for example 27 offsets when w
            ' is 1.
            Dim relativeSearch(numSearch - 1) As Vec3
            Dim relativeFound(numSearch - 1) As Boolean
            Dim ri = 0
            For z = -width To width
                For y = -width To width
                    For x = -width To width
                        relativeSearch(ri) = New Vec3(x, y, z)
                        ri += 1
                    Next
                Next
            Next


            For i = 0 To blocks.Count - 1
                Dim bl = blocks(i)
                If usedBlocks(i) Then Continue For
                Dim sizeSearch = bl.Size * width
                ' Cheap corner probes reject a block before the box query. The negative corner is
                ' always checked, the positive corner from w 2, and three more corners from w 3.
                Dim sbi As Integer? = rtree.BlockAt(bl.Center - sizeSearch)
                If sbi Is Nothing OrElse Not blocks(sbi).CompareBlock(bl) Then Continue For 'Neg point differs
                If width > 1 Then
                    sbi = rtree.BlockAt(bl.Center + sizeSearch)
                    If sbi Is Nothing OrElse Not blocks(sbi).CompareBlock(bl) Then Continue For 'Pos point differs
                    If width > 2 Then
                        sbi = rtree.BlockAt(bl.Center + New Vec3(bl.Size.X, bl.Size.Y, -bl.Size.Z) * width)
                        If sbi Is Nothing OrElse Not blocks(sbi).CompareBlock(bl) Then Continue For 'crosspoint differs
                        sbi = rtree.BlockAt(bl.Center + New Vec3(bl.Size.X, -bl.Size.Y, bl.Size.Z) * width)
                        If sbi Is Nothing OrElse Not blocks(sbi).CompareBlock(bl) Then Continue For 'crosspoint differs
                        sbi = rtree.BlockAt(bl.Center + New Vec3(-bl.Size.X, bl.Size.Y, bl.Size.Z) * width)
                        If sbi Is Nothing OrElse Not blocks(sbi).CompareBlock(bl) Then Continue For 'crosspoint differs
                    End If
                End If
                Dim searchMin As Vec3 = bl.Center - sizeSearch
                Dim searchMax As Vec3 = bl.Center + sizeSearch
                Dim foundCount = rtree.IntersectBoxPrealloc(searchMin, searchMax, found)
                ' The search cube must hold exactly the expected number of blocks. Any other count
                ' means a gap or extra pieces.
                If foundCount <> numSearch Then Continue For
                ' Also confirms that the candidates are unused, match this block, and sit
                ' one-to-one on the grid offsets.
                If Not CheckNearbyBlockPattern(relativeFound, relativeSearch, numSearch, usedBlocks, bl, found) Then Continue For

                ' Centre is kept and size grows, for example w 1 turns a unit block into one of
                ' size 3 covering 27 blocks.
                bl.Size *= searchWidth
                simplifiedBlocks.Add(bl)
                Dim sb As Vec3 = bl.Size * 0.5
                simplifiedData.Add(New Tuple(Of Vec3, Vec3, Integer)(bl.Center - sb, bl.Center + sb, simplifiedBlocks.Count - 1))
                ' The centre block itself is among those found, so it is marked used along with
                ' its neighbours.
                For ui = 0 To numSearch - 1
                    usedBlocks(found(ui)) = True
                Next
                MergeTotal += foundCount
            Next
            LogManager.GetCurrentClassLogger().Trace($"Search Width {width}: {MergeTotal} / {blocks.Count} merged. Ellapsed: {logger.Elapsed.TotalSeconds}")
        Next

        ' Blocks that were never merged are carried over unchanged.
        For i = 0 To blocks.Count - 1
            If usedBlocks(i) Then Continue For 'Block simplified
            Dim bl = blocks(i)
            simplifiedBlocks.Add(bl)
            Dim sb As Vec3 = bl.Size / 2
            simplifiedData.Add(New Tuple(Of Vec3, Vec3, Integer)(bl.Center - sb, bl.Center + sb, simplifiedBlocks.Count - 1))
        Next

        LogManager.GetCurrentClassLogger().Trace("Total blocks now: " & simplifiedBlocks.Count)
        ' All indices in found and usedBlocks refer to the old list, so the list and the tree are
        ' swapped only after every width is done.
        rtree.Dispose()
        blocks = simplifiedBlocks
        rtree = New CytaDex.RTree(simplifiedData)
    End Sub
    ''' <summary>
    ''' Line-shaped merges along x, y and z in turn. For w from maxWidth down to 1, a run of 2w+1
    ''' equal blocks centred on a block is merged. The final w of 0 merges a block with its single
    ''' neighbour on the positive side.
    ''' </summary>
    Private Sub SimplifyLinear(maxWidth As Integer)
        Dim simplifiedBlocks As New List(Of Block(Of T))(blocks.Count)
        Dim simplifiedData As New List(Of Tuple(Of Vec3, Vec3, Integer))(blocks.Count)
        Dim usedBlocks(blocks.Count - 1) As Boolean
        Dim MergeTotal = 0 'Total for logging only
        For width = maxWidth To 0 Step -1
            Dim isZeroStep As Boolean = width = 0
            ' The zero step looks at two blocks, the current one and the next one along the axis.
            Dim searchWidth = If(isZeroStep, 2, width * 2 + 1)
            Dim multi As Integer = If(isZeroStep, 1, width)
            Dim unitVectors = {
                New Integer() {1, 0, 0},
                New Integer() {0, 1, 0},
                New Integer() {0, 0, 1}
            }
            For Each strider As Integer() In unitVectors
                Dim numSearch = searchWidth
                Dim found(numSearch) As Integer 'Additional element for num found for perfomance
                Dim relativeSearch(numSearch - 1) As Vec3
                Dim relativeFound(numSearch - 1) As Boolean
                Dim ri = 0
                ' Only the axis in strider gets a range, from -w to w or from 0 to 1, so the
                ' number of offsets equals searchWidth.
                For z = If(isZeroStep, 0, -width * strider(2)) To multi * strider(2)
                    For y = If(isZeroStep, 0, -width * strider(1)) To multi * strider(1)
                        For x = If(isZeroStep, 0, -width * strider(0)) To multi * strider(0)
                            relativeSearch(ri) = New Vec3(x, y, z)
                            ri += 1
                        Next
                    Next
                Next

                Dim sw As New Stopwatch
                sw.Start()
                For i = 0 To blocks.Count - 1
                    Dim bl = blocks(i)
                    If usedBlocks(i) Then Continue For
                    ' The 0.001 factor pushes the query box slightly past the outermost centres
                    ' along the axis and gives it a small thickness across the other axes.
                    Dim sizeSearch As New Vec3(bl.Size.X * (strider(0) + 0.001) * multi, bl.Size.Y * (strider(1) + 0.001) * multi, bl.Size.Z * (strider(2) + 0.001) * multi)
                    Dim searchMin As Vec3 = If(isZeroStep, bl.Center, bl.Center - sizeSearch)
                    Dim searchMax As Vec3 = bl.Center + sizeSearch
                    Dim foundCount = rtree.IntersectBoxPrealloc(searchMin, searchMax, found)
                    If foundCount <> numSearch Then Continue For
                    If Not CheckNearbyBlockPattern(relativeFound, relativeSearch, numSearch, usedBlocks, bl, found) Then Continue For

                    Dim xm = If(strider(0) = 1, searchWidth, 1)
                    Dim ym = If(strider(1) = 1, searchWidth, 1)
                    Dim zm = If(strider(2) = 1, searchWidth, 1)
                    ' A pair is re-centred midway between the two blocks. For example, unit blocks
                    ' at x 0.5 and 1.5 become one block at x 1.0 with size 2.
                    If isZeroStep Then bl.Center += New Vec3((bl.Size.X * strider(0)) * 0.5, (bl.Size.Y * strider(1)) * 0.5, (bl.Size.Z * strider(2)) * 0.5)
                    ' Only the merged axis grows, for example by 7 for a run with w 3.
                    bl.Size = New Vec3(bl.Size.X * xm, bl.Size.Y * ym, bl.Size.Z * zm)
                    simplifiedBlocks.Add(bl)
                    Dim sb As Vec3 = bl.Size / 2
                    simplifiedData.Add(New Tuple(Of Vec3, Vec3, Integer)(bl.Center - sb, bl.Center + sb, simplifiedBlocks.Count - 1))
                    For ui = 0 To numSearch - 1
                        usedBlocks(found(ui)) = True
                    Next
                    MergeTotal += foundCount
                Next
                LogManager.GetCurrentClassLogger().Trace($"Linear Search Width {width}: {MergeTotal} / {blocks.Count} merged. Ellapsed: {sw.Elapsed.TotalSeconds}")
            Next
        Next
        For i = 0 To blocks.Count - 1
            If usedBlocks(i) Then Continue For 'Block simplified
            Dim bl = blocks(i)
            simplifiedBlocks.Add(bl)
            Dim sb As Vec3 = bl.Size / 2
            simplifiedData.Add(New Tuple(Of Vec3, Vec3, Integer)(bl.Center - sb, bl.Center + sb, simplifiedBlocks.Count - 1))
        Next

        LogManager.GetCurrentClassLogger().Trace("Total blocks now: " & simplifiedBlocks.Count)
        rtree.Dispose()
        blocks = simplifiedBlocks
        rtree = New CytaDex.RTree(simplifiedData)
    End Sub
    ''' <summary>
    ''' Succeeds only when each of the first mergedSize candidates is unused, compares equal to
    ''' block, and sits at a distinct offset of relativeSearch measured in block sizes.
    ''' </summary>
    Private Function CheckNearbyBlockPattern(relativeFound As Boolean(), relativeSearch As Vec3(), mergedSize As Integer, usedBlocks As Boolean(), block As Block(Of T), adjacentInds As Integer()) As Boolean
        Array.Clear(relativeFound, 0, relativeFound.Length)
        For k = 0 To mergedSize - 1
            Dim bi = adjacentInds(k)
            Dim nei = blocks(adjacentInds(k))
            If usedBlocks(bi) OrElse Not block.CompareBlock(nei) Then
                Return False
            End If
            Dim found = False
            For i = 0 To relativeSearch.Length - 1
                If relativeFound(i) Then Continue For
                ' The expected centre is the block centre moved by the offset scaled by the block
                ' size, and it is matched within 0.001 per axis.
                Dim relP = block.Center + block.Size * relativeSearch(i)
                If nei.Center.X.IsWithinTolerance(relP.X, 0.001) AndAlso
                                nei.Center.Y.IsWithinTolerance(relP.Y, 0.001) AndAlso
                                nei.Center.Z.IsWithinTolerance(relP.Z, 0.001) Then
                    found = True
                    relativeFound(i) = True
                    Exit For
                End If
            Next
            ' A neighbour off the grid, or two neighbours on the same offset, rejects the merge.
            If found = False Then Return False
        Next
        Return True
    End Function


End Class
''' <summary>
''' Holds convex elements indexed by their bounding boxes, with point lookup refined by a plane-side
''' test.
''' </summary>
Public Class PolyhedralModel(Of T)
    Private bb As New BoundingBox3d
    Private rtree As CytaDex.RTree
    Dim elems As New List(Of ConvexPolyhedronElement)
    Class ConvexPolyhedronElement
        Public Data As T
        Private ReadOnly facePlanes As Plane()
        Private vertices As Vec3()
        Public Shared Function MakeHexahedron(p000 As Vec3, p100 As Vec3, p110 As Vec3, p010 As Vec3, p001 As Vec3, p101 As Vec3, p111 As Vec3, p011 As Vec3) As ConvexPolyhedronElement
            ' On a unit cube, the three corners of each face are ordered so that all six planes
            ' face the same way relative to the interior, which IsPointInside depends on.
            Dim elem = New ConvexPolyhedronElement({New Plane(p000, p100, p110),
                                            New Plane(p001, p111, p101),
                                            New Plane(p000, p010, p011),
                                            New Plane(p110, p100, p101),
                                            New Plane(p100, p000, p001),
                                            New Plane(p010, p110, p111)})
            elem.vertices = {p000, p100, p110, p010, p001, p101, p111, p011}
            Return elem
        End Function
        Public Sub New(planes As Plane())
            facePlanes = planes
        End Sub
        ''' <summary>
        ''' Inside means the signed distance to every face has the same sign, so the test works
        ''' whether all normals point in or all point out. Points on a face count as non-negative.
        ''' </summary>
        Public Function IsPointInside(p As Vec3) As Boolean
            Dim negs As Boolean = False
            Dim hasSet As Boolean = False
            For i = 0 To facePlanes.Length - 1
                Dim dseg = facePlanes(i).DistanceToSigned(p) >= 0
                If Not hasSet Then
                    negs = dseg
                    hasSet = True
                ElseIf dseg <> negs Then
                    Return False
                End If

            Next
            Return True
        End Function
        Public Function GetBoundingBox() As BoundingBox3d
            Dim bb As New BoundingBox3d
            For Each plane In facePlanes
                ' The box spans each plane's stored point and any stored corners. The tree and the
                ' model bounds use this box, so a point outside it is never tested against the element.
                bb.Combine(plane.point)
            Next
            If vertices IsNot Nothing Then
                For Each v In vertices
                    bb.Combine(v)
                Next
            End If
            Return bb
        End Function
    End Class
    ''' <summary>
    ''' Each element's tree index is its position in elems, and the model bounds are the union of
    ''' the element boxes.
    ''' </summary>
    Public Sub New(polys As IList(Of ConvexPolyhedronElement))
        elems.Capacity = polys.Count
        Dim rtreeData As New List(Of Tuple(Of Vec3, Vec3, Integer))(polys.Count)
        For Each poly In polys
            Dim ind As Integer = elems.Count
            elems.Add(poly)
            Dim pbb = poly.GetBoundingBox
            bb.Combine(pbb)
            Dim min As Vec3 = pbb.MinimumPoint.ToVec3()
            Dim max As Vec3 = pbb.MaximumPoint.ToVec3()
            rtreeData.Add(New Tuple(Of Vec3, Vec3, Integer)(min, max, ind))
        Next
        rtree = New CytaDex.RTree(rtreeData)
    End Sub

    Public Function BlockValueAt(x As Double, y As Double, z As Double) As T
        If Not bb.IsPointInBox(x, y, z) Then Return Nothing 'Check bounding box coverage
        Dim point = New Vec3(x, y, z)
        ' Candidate boxes can overlap, so the first candidate whose planes contain the point
        ' supplies the value.
        Dim bis = rtree.BlocksAt(point) 'Find overlapping blocks
        For Each bi In bis
            Dim elem = elems(bi)
            If elem.IsPointInside(point) Then Return elem.Data
        Next
        Return Nothing
    End Function
    Public Function FindNearest(x As Double, y As Double, z As Double) As T
        If elems.Count = 0 Then Return Nothing
        Dim point = New Vec3(x, y, z)
        ' Takes the tree's nearest candidate as is, without the plane test, and indexes elems with
        ' it.
        Dim bi = rtree.KnnSearch(point, 1)(0) 'Search nearest blocks
        Return elems(bi).Data 'Return data
    End Function

    Public Function HasData() As Boolean
        Return elems.Count > 0
    End Function
    Public Function GetBoundingBox() As BoundingBox3d
        Return bb
    End Function

End Class
End Namespace
