Namespace CalroTec.Utilities
	''' <summary>
	''' A list-like data structure whose underlying memory consists of
	''' partitions that can be reused over time. Because all data stored within
	''' is composed of references by using global pooling, this structure scales
	''' well for potentially massive collections, as long as essentially constant
	''' memory utilization is desired, as all partitions will be reused over time.
	''' Other list-like types utilize constant reallocation of the underlying
	''' memory, while a linked list utilizes node creation, initialization, and
	''' deinitialization. Hence, this array type is very different and should not
	''' be interchanged with any other list interface.
	''' This particular type is designed to be nearly or completely thread-safe.
	''' This is ensured through immutable content, that ensures that the only possibility
	''' to be accessed by multiple threads at the same time is while resizing, when
	''' resizing is forced by the same thread during resize time. This is because all memory
	''' partitions are globally pooled. Resizes must be protected by thread-safe lock
	''' code. However, since memory partitions may become shared during resize times,
	''' it is not possible to read or write to the to-be-shrunken part of this array
	''' during resizing. Since this could theoretically break existing code, and would thus
	''' be prohibited, this note is simply given here for full disclosure.
	''' Again, note that the content of blocks are manipulated and immutable, the structure
	''' itself is designed as mutable while usually readonly, but 100% read-only access
	''' will never cause problems. Read and write access combined must be synchronized
	''' from outside by using locks.
	''' This type should be used for large/massive amounts of constant elements that cannot
	''' be stored on-the-fly like in a linked list during construction. Avoid multiple threads
	''' writing to this sequence at the same time without external synchronization.
	''' </summary>
	''' <typeparam name="T"></typeparam>
	''' <remarks></remarks>
	<Serializable()>
	 Public Class PartitionedArray(Of T)
		Implements IList(Of T)

		Public Sub New()
		End Sub
		''' <summary>
		''' Blocks are taken at once; slots in recycled blocks are not cleared, so they may still
		''' hold values written by another array.
		''' </summary>
		Public Sub New(ByVal numItems As Integer)
			Length = numItems
		End Sub
		''' <summary>
		''' Index i lives in block i \ 2048 at slot i Mod 2048; for example index 5000 is block 2,
		''' slot 904.
		''' </summary>
		Private Const defaultBlockSize As Integer = 2048
		Private _blockMapping As New List(Of LinkedListNode(Of T())) 'Holder for memory blocks/partitions making up the entire list
		Private _length As Integer = 0 'Length of this array
		''' <summary>
		''' The pool fields are Shared, so every PartitionedArray of the same T draws blocks from
		''' and returns them to one pool.
		''' </summary>
		Private Shared _usedBlocks As New LinkedList(Of T())() 'Global linked list of memory blocks currently in use; length of this list will always be the same as the length between all _blockMappings when size is comparing to each others and block sizes.
		Private Shared _freeBlocks As New LinkedList(Of T())
		Private Shared _usedBlocksLookup As New HashSet(Of LinkedListNode(Of T())) 'Lookup hashset to quickly check, if a block is globally in use
		Private Shared _resizeLock As New Object 'Lock when global resizes are made
		Public Shared ReadOnly Property UsedBlocksCount() As Integer
			Get
				Return _usedBlocks.Count
			End Get
		End Property
		Public Shared ReadOnly Property FreeBlocksCount() As Integer
			Get
				Return _freeBlocks.Count
			End Get
		End Property
		Public Overrides Function ToString() As String
			Return "PartitionedArray(Of " & GetType(T).ToString() & ") Length " & _length
		End Function
		Public ReadOnly Property BlockCount() As Integer
			Get
                ' Ceiling division: 5000 items need 3 blocks, 4096 need 2, and 0 need none.
                Return (_length + defaultBlockSize - 1) \ defaultBlockSize
			End Get
		End Property
		Public ReadOnly Property BlockSize(ByVal index As Integer) As Integer
			Get
				' Only the last block can be partial: for 5000 items it holds 904, and a length
				' that is a multiple of 2048 gives a full last block.
				Return If(index = _blockMapping.Count - 1 AndAlso _length Mod defaultBlockSize <> 0, _length Mod defaultBlockSize, defaultBlockSize)
			End Get
		End Property
		Public ReadOnly Property Block(ByVal index As Integer) As T()
			Get
				Return _blockMapping(index).Value
			End Get
		End Property
		Public Property Length() As Integer
			Get
				Return _length
			End Get
			Set(ByVal value As Integer)
				_length = value
                Dim blockCountNeeded = (value + defaultBlockSize - 1) \ defaultBlockSize
				' Shrinking hands trailing blocks back to the shared free list without clearing
				' them; a later grow of any array of this T may receive them.
				If _blockMapping.Count > blockCountNeeded Then
					SyncLock _resizeLock
						For i = blockCountNeeded To _blockMapping.Count - 1
							If _usedBlocksLookup.Contains(_blockMapping(i)) Then
								_usedBlocks.Remove(_blockMapping(i))
								_freeBlocks.AddLast(_blockMapping(i))
								_usedBlocksLookup.Remove(_blockMapping(i))
							End If
						Next
						_blockMapping.RemoveRange(blockCountNeeded, _blockMapping.Count - blockCountNeeded)
					End SyncLock
				End If
				If _blockMapping.Count < blockCountNeeded Then
					SyncLock _resizeLock
						For i = _blockMapping.Count To blockCountNeeded - 1
                            If _freeBlocks.Count > 0 Then
                                        'During first test run, memory consumption was about 13% of without blockreuse and one overwriting thread, both tests at the same set of data. In the future, this reuse mechanism may be changed.
                                        _blockMapping.Add(_freeBlocks.First)
                                        ' A LinkedListNode can belong to only one list, so it must
                                        ' leave the free list before AddLast puts the same node in
                                        ' the used list; reversing the order throws.
                                        _freeBlocks.RemoveFirst()
                                        _usedBlocks.AddLast(_blockMapping(_blockMapping.Count - 1))
                                    Else
                                        Dim newblock = New T(defaultBlockSize - 1) {}
                                        _usedBlocks.AddLast(newblock)
                                        ' The mapping stores the node, not the array, so shrinking
                                        ' can move that same node between the pool lists.
                                        _blockMapping.Add(_usedBlocks.Last)
							End If
                                    ' In both branches _usedBlocks.Last is the node just mapped,
                                    ' so the lookup holds exactly what shrinking tests for.
                                    _usedBlocksLookup.Add(_usedBlocks.Last)
                        Next
					End SyncLock
				End If
			End Set
		End Property
		Public Sub Clear() Implements System.Collections.Generic.ICollection(Of T).Clear
			Length = 0
		End Sub
		Public Sub Add(ByVal item As T) Implements System.Collections.Generic.ICollection(Of T).Add
			' Every 2048th Add crosses a block boundary and takes the shared lock to get a block.
			Length += 1
			Me.Item(Length - 1) = item
		End Sub
		''' <summary>
		''' Values that are not of type T, including Nothing, are dropped without error.
		''' </summary>
		Public Sub Add(ByVal item As Object)
			If TypeOf item Is T Then
				Add(CType(item, T))
			End If
		End Sub
		Public Function Contains(ByVal item As T) As Boolean Implements System.Collections.Generic.ICollection(Of T).Contains
			Return IndexOf(item) >= 0
		End Function
		Public Sub CopyTo(ByVal array As T(), ByVal arrayIndex As Integer) Implements System.Collections.Generic.ICollection(Of T).CopyTo
			For i = 0 To Count - 1
				array(arrayIndex + i) = Me.Item(i)
			Next
		End Sub
		Public ReadOnly Property Count() As Integer Implements System.Collections.Generic.ICollection(Of T).Count
			Get
				Return Length
			End Get
		End Property
		Public ReadOnly Property IsReadOnly() As Boolean Implements System.Collections.Generic.ICollection(Of T).IsReadOnly
			Get
				Return False
			End Get
		End Property
		Public Function Remove(ByVal item As T) As Boolean Implements System.Collections.Generic.ICollection(Of T).Remove
			Dim index As Integer = IndexOf(item)
			If index < 0 Then Return False
			RemoveAt(index)
			Return True
		End Function
		Public Function GetEnumerator() As IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
				Return New PartitionedArrayEnumerator(Of T)(Me)
		End Function
		Public Function GetEnumeratorOfT() As IEnumerator(Of T)
			Return New PartitionedArrayEnumerator(Of T)(Me)
		End Function
		Private Function IEnumerable_GetEnumerator() As IEnumerator(Of T) Implements IEnumerable(Of T).GetEnumerator
			Return GetEnumeratorOfT()
		End Function
		Public Function IndexOf(ByVal item As T) As Integer Implements IList(Of T).IndexOf
			Dim comparer = EqualityComparer(Of T).Default
			For i = 0 To Length - 1
				If comparer.Equals(Me.Item(i), item) Then Return i
			Next
			Return -1
		End Function
		Public Sub Insert(index As Integer, ByVal item As T) Implements IList(Of T).Insert
			If index < 0 OrElse index > Length Then Throw New ArgumentOutOfRangeException(NameOf(index))
			Length += 1
			For i = Length - 1 To index + 1 Step -1
				Me.Item(i) = Me.Item(i - 1)
			Next
			Me.Item(index) = item
		End Sub
		Default Public Property Item(ByVal index As Integer) As T Implements IList(Of T).Item
			Get
				Return _blockMapping(index \ defaultBlockSize).Value(index Mod defaultBlockSize)
			End Get
			Set(ByVal value As T)
				_blockMapping(index \ defaultBlockSize).Value(index Mod defaultBlockSize) = value
			End Set
		End Property
		Public Sub RemoveAt(index As Integer) Implements IList(Of T).RemoveAt
			If index < 0 OrElse index >= Length Then Throw New ArgumentOutOfRangeException(NameOf(index))
			For i = index To Length - 2
				Me.Item(i) = Me.Item(i + 1)
			Next
			Length -= 1
		End Sub
		Public Sub AddRange(ByVal collection As IEnumerable(Of T))
			For Each obj In collection
				Add(obj)
			Next
		End Sub
		''' <summary>
		''' In-place quicksort, not stable; an empty or one-item array returns at once.
		''' </summary>
		Public Sub Sort(comparer As IComparer(Of T))
			QuickSort(0, Length - 1, comparer)
		End Sub
		Private Sub QuickSort(lower As Integer, upper As Integer, comparer As IComparer(Of T))
			If upper <= lower Then
				Return
			End If
			' Computing the middle this way keeps lower + upper from overflowing.
			Dim middle = lower + (upper - lower) \ 2
			Dim pivot = Me.Item(middle)
			' Parking the pivot at upper keeps it out of the partition loop below.
			Swap(upper, middle)
			Dim left = lower
			For i = lower To upper - 1
				If comparer.Compare(Me.Item(i), pivot) < 0 Then
					Swap(i, left)
					left += 1
				End If
			Next
			' Every item before left compares below the pivot, so left is the pivot's final
			' position.
			Swap(left, upper)
			QuickSort(lower, left - 1, comparer)
			QuickSort(left + 1, upper, comparer)
		End Sub
		Private Sub Swap(ByVal index1 As Integer, ByVal index2 As Integer)
			If index1 = index2 Then
				Return
			End If
			Dim temp = Item(index1)
			Item(index1) = Item(index2)
			Item(index2) = temp
		End Sub
	End Class

	''' <summary>
	''' Enumerator for PartitionedArray(Of T)
	''' </summary>
	''' <typeparam name="T"></typeparam>
	''' <remarks></remarks>
    Public Class PartitionedArrayEnumerator(Of T)
        Implements IEnumerator(Of T)
        Sub New(ByVal array As PartitionedArray(Of T))
            _array = array
        End Sub
        ''' <summary>
        ''' Starts before the first item; Current is valid only after MoveNext returns True.
        ''' </summary>
        Private _index As Integer = -1
        Private _array As PartitionedArray(Of T)
        Public ReadOnly Property Current() As T Implements System.Collections.Generic.IEnumerator(Of T).Current
            Get
                Return _array.Item(_index)
            End Get
        End Property
		Private ReadOnly Property CurrentObject() As Object Implements IEnumerator.Current
			Get
				Return _array.Item(_index)
			End Get
		End Property
		Public Function MoveNext() As Boolean Implements IEnumerator.MoveNext
			_index += 1
			' Length is read on every call, so items added during enumeration are still visited.
			Return _index < _array.Length
		End Function
		Public Sub Reset() Implements IEnumerator.Reset
			_index = -1
		End Sub
		Public Sub Dispose() Implements System.IDisposable.Dispose
			GC.SuppressFinalize(Me)
        End Sub
    End Class
End Namespace
