' Deduplicates undirected edges and triangles of an index mesh by packing each sorted index tuple
' into one Decimal key in a sorted dictionary, whose value counts repeat occurrences.
' GetLineSegmentsFromNodeIndexes rebuilds the dictionary from a flat triangle index list and
' splits the edges into those seen once and those seen more than once. The Add, Remove and
' Retrieve methods work on the same dictionary step by step, so the indexCount passed to them must
' exceed every index and stay the same from adding to retrieving, or the keys cannot be unpacked.
' Line and triangle keys share the one dictionary.
Namespace CalroTec.Algorithms
Public Class RemoveDuplicateLineSegments
    ''' <summary>
    ''' The key is a packed, sorted index tuple, and the value is the number of adds beyond the
    ''' first (0 after one add). SortedDictionary keeps keys ascending, so retrieved tuples come out
    ''' ordered by their smallest index.
    ''' </summary>
    Private _lineSegmentDictionary As SortedDictionary(Of Decimal, Integer)

    ''' <summary>
    ''' Removes duplicate line segments
    ''' </summary>
    Public Sub New()
        _lineSegmentDictionary = New SortedDictionary(Of Decimal, Integer)
    End Sub

    Public Sub GetLineSegmentsFromNodeIndexes(indexes As IList(Of Integer), externalLineSegments As List(Of Integer), internalLineSegments As List(Of Integer))
        If externalLineSegments Is Nothing Then
            externalLineSegments = New List(Of Integer)
        Else
            externalLineSegments.Clear()
        End If

        If internalLineSegments Is Nothing Then
            internalLineSegments = New List(Of Integer)
        Else
            internalLineSegments.Clear()
        End If

        _lineSegmentDictionary.Clear()

        ' indexCount is one more than the largest index, the smallest base that keeps every packed
        ' key unique; indexes up to 9 give 10.
        Dim indexCount As Integer = 0
        For i = 0 To indexes.Count - 1
            indexCount = Math.Max(indexCount, indexes(i) + 1)
        Next

        ' Indexes are read as consecutive triangles, and a trailing group of one or two indexes is
        ' skipped by the check below.
        For i = 0 To indexes.Count - 1 Step 3
            If i + 2 < indexes.Count Then
                Dim index0 = indexes(i)
                Dim index1 = indexes(i + 1)
                Dim index2 = indexes(i + 2)
                GetLineSegmentsFromNodeIndexesHelper(index0, index1, indexCount)
                GetLineSegmentsFromNodeIndexesHelper(index0, index2, indexCount)
                GetLineSegmentsFromNodeIndexesHelper(index1, index2, indexCount)
            End If
        Next

        ' Unpacks each key. With indexCount 10, edge (7,3) was stored as 37, giving node0 =
        ' Floor(3.7) = 3 and node1 = 37 Mod 10 = 7.
        For Each dictionaryKey In _lineSegmentDictionary.Keys

            Dim node0 = Math.Floor(dictionaryKey / indexCount)
            Dim node1 = dictionaryKey Mod indexCount

            ' A value above 0 means two or more triangles share the edge, so it is interior, while
            ' edges used by only one triangle form the outer boundary.
            If _lineSegmentDictionary.Item(dictionaryKey) > 0 Then
                internalLineSegments.Add(node0)
                internalLineSegments.Add(node1)
            Else
                externalLineSegments.Add(node0)
                externalLineSegments.Add(node1)
            End If

        Next
    End Sub

    Private Sub GetLineSegmentsFromNodeIndexesHelper(node0 As Integer, node1 As Integer, nodeCount As Integer)
        ' Degenerate edges with equal ends are ignored, and sorting the pair into ascending order
        ' makes (a,b) and (b,a) the same key.
        If node0 <> node1 Then

            Dim reorder(1) As Integer

            reorder(0) = node0
            reorder(1) = node1

            If reorder(0) > reorder(1) Then
                Dim i As Integer = reorder(1)
                reorder(1) = reorder(0)
                reorder(0) = i
            End If

            ' Doing the arithmetic in Decimal keeps the product from overflowing Integer when the
            ' index count is large.
            Dim dictionaryKey As Decimal = (CDec(reorder(0)) * nodeCount) + reorder(1)

            If _lineSegmentDictionary.ContainsKey(dictionaryKey) Then
                _lineSegmentDictionary.Item(dictionaryKey) += 1
            Else
                _lineSegmentDictionary.Add(dictionaryKey, 0)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Uses the same packing as the helper, but the caller supplies indexCount, which must exceed
    ''' both indices and match the value later given to RetrieveLineSegments.
    ''' </summary>
    Public Sub AddNonDuplicateLineSegmentIndices(index0 As Integer, index1 As Integer, indexCount As Integer)
        If index0 <> index1 Then

            Dim reorder(1) As Integer

            reorder(0) = index0
            reorder(1) = index1

            If reorder(0) > reorder(1) Then
                Dim i As Integer = reorder(1)
                reorder(1) = reorder(0)
                reorder(0) = i
            End If

            Dim dictionaryKey As Decimal = (CDec(reorder(0)) * indexCount) + reorder(1)

            If _lineSegmentDictionary.ContainsKey(dictionaryKey) Then
                _lineSegmentDictionary.Item(dictionaryKey) += 1
            Else
                _lineSegmentDictionary.Add(dictionaryKey, 0)
            End If
        End If

    End Sub

    Public Sub AddNonDuplicateTriangleSegmentIndices(index0 As Integer, index1 As Integer, index2 As Integer, indexCount As Integer)
        If index0 <> index1 AndAlso index0 <> index2 AndAlso index1 <> index2 Then
            ' Triangles with a repeated index are ignored. The three compare-swaps below sort any
            ' order: (8,5,2) becomes (5,8,2), then (5,2,8), then (2,5,8).
            Dim reorder(2) As Integer

            reorder(0) = index0
            reorder(1) = index1
            reorder(2) = index2

            ' Re-order the indexes so the smallest index is in the first coordinate of the array
            If reorder(0) > reorder(1) Then
                Dim i As Integer = reorder(1)
                reorder(1) = reorder(0)
                reorder(0) = i
            End If

            ' Re-order the indexes again so the largest index is in the third coordinate.
            If reorder(1) > reorder(2) Then
                Dim i As Integer = reorder(2)
                reorder(2) = reorder(1)
                reorder(1) = i
            End If

            ' Re-order the indexes again.
            If reorder(0) > reorder(1) Then
                Dim i As Integer = reorder(1)
                reorder(1) = reorder(0)
                reorder(0) = i
            End If

            ' Packs the sorted triple in base indexCount, so with 10 the triple (2,5,8) becomes
            ' 258.
            Dim dictionaryKey As Decimal = ((CDec(reorder(0)) * indexCount) * indexCount) + (CDec(reorder(1)) * indexCount) + reorder(2)

            If _lineSegmentDictionary.ContainsKey(dictionaryKey) Then
                _lineSegmentDictionary.Item(dictionaryKey) += 1
            Else
                _lineSegmentDictionary.Add(dictionaryKey, 0)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Deletes the key whatever its repeat count, so an edge that was added several times
    ''' disappears after one call.
    ''' </summary>
    Public Sub RemoveNonDuplicateLineSegmentIndices(index0 As Integer, index1 As Integer, indexCount As Integer)
        If index0 <> index1 Then

            Dim reorder(1) As Integer

            reorder(0) = index0
            reorder(1) = index1

            If reorder(0) > reorder(1) Then
                Dim i As Integer = reorder(1)
                reorder(1) = reorder(0)
                reorder(0) = i
            End If

            Dim dictionaryKey As Decimal = (CDec(reorder(0)) * indexCount) + reorder(1)

            If _lineSegmentDictionary.ContainsKey(dictionaryKey) Then
                _lineSegmentDictionary.Remove(dictionaryKey)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Counts distinct keys, not the total number of adds including repeats.
    ''' </summary>
    Public Function RetrieveLineSegmentsCount() As Integer
        Return _lineSegmentDictionary.Keys.Count
    End Function

    Public Sub RetrieveLineSegments(indexes As List(Of Integer), indexCount As Integer)
        indexes.Clear()
        ' Reserves two slots per key up front, and a larger existing capacity is kept.
        indexes.Capacity = Math.Max(indexes.Capacity, _lineSegmentDictionary.Keys.Count * 2)
        For Each dictionaryKey As Decimal In _lineSegmentDictionary.Keys
            indexes.Add(Math.Floor(dictionaryKey / indexCount))
            indexes.Add(dictionaryKey Mod indexCount)
        Next
    End Sub

    ''' <summary>
    ''' Gives the same number as RetrieveLineSegmentsCount, because triangle keys live in the same
    ''' dictionary.
    ''' </summary>
    Public Function RetrieveTriangleSegmentsCount() As Integer
        Return _lineSegmentDictionary.Keys.Count
    End Function

    Public Sub RetrieveTriangleSegments(indexes As List(Of Integer), indexCount As Integer)
        indexes.Clear()
        indexes.Capacity = Math.Max(indexes.Capacity, _lineSegmentDictionary.Keys.Count * 3)
        For Each dictionaryKey As Decimal In _lineSegmentDictionary.Keys
            ' Reverses the base-indexCount packing. With 10, the key 258 gives Floor(2.58) = 2,
            ' then Floor((258 Mod 100) / 10) = 5, then 258 Mod 10 = 8.
            indexes.Add(Math.Floor((dictionaryKey / indexCount) / indexCount))
            indexes.Add(Math.Floor((dictionaryKey Mod (CDec(indexCount) * indexCount)) / indexCount))
            indexes.Add(dictionaryKey Mod indexCount)
        Next
    End Sub
End Class
End Namespace
