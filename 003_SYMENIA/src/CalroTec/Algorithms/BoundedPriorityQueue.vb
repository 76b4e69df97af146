' Keeps the entries with the lowest priorities seen so far, up to a capacity fixed at
' construction, in an array-based binary max-heap whose root holds the largest kept priority.
' Enqueue fills the heap through Insert until it is full. After that it replaces the root only
' when a new priority is strictly smaller, so the root is always the current cut-off value.
' FlattenAndDequeue drains the heap by repeated DeleteRoot calls, returning elements from largest
' to smallest priority and leaving the queue empty.
Namespace CalroTec.Algorithms
    Public Class BoundedPriorityQueue(Of T)
        Private _items() As Item
        ''' <summary>
        ''' Number of heap slots in use; slots 0 to _count - 1 form the heap, and later slots may
        ''' still hold entries that are no longer part of it.
        ''' </summary>
        Private _count As Integer = 0
        Private _max As Integer

        Public Sub New(size As Integer)
            _max = size
            ReDim _items(_max - 1)
        End Sub

        Public ReadOnly Property Full As Boolean
            Get
                Return _count >= _max
            End Get
        End Property

        Public ReadOnly Property HighestPriority As Double
            Get
                If _count > 0 Then
                    Return _items(0).priority
                Else
                    Return 0
                End If
            End Get
        End Property

        Public Function FlattenAndDequeue() As List(Of T)
            Dim result As New List(Of T)
            While _count > 0
                result.Add(_items(0).element)
                DeleteRoot()
            End While
            Return result
        End Function

        Private Sub Insert(item As T, priority As Double)
            _items(_count).element = item
            _items(_count).priority = priority

            Dim index As Integer = _count
            While index > 0
                ' Parent of a 0-based heap slot: slots 1 and 2 map to 0, and slots 3 and 4 map to
                ' 1.
                Dim parent As Integer = (index + 1) \ 2 - 1
                ' Sift-up stops once the parent is at least as large, so equal priorities are
                ' never swapped.
                If _items(index).priority <= _items(parent).priority Then
                    Exit While
                End If
                Dim temp As Item = _items(index)
                _items(index) = _items(parent)
                _items(parent) = temp
                index = parent
            End While

            _count += 1
        End Sub

        Private Sub DeleteRoot()
            ' The last entry replaces the root and is sifted down, swapping with the larger child
            ' while that child is strictly larger; when both children are equal, the right one is
            ' taken.
            _items(0) = _items(_count - 1)
            _count -= 1

            Dim index As Integer = 0
            While 2 * index + 1 < _count
                Dim leftIndex As Integer = 2 * index + 1
                Dim rightIndex As Integer = 2 * index + 2
                If (rightIndex >= _count OrElse _items(leftIndex).priority > _items(rightIndex).priority) AndAlso _items(leftIndex).priority > _items(index).priority Then
                    Dim temp As Item = _items(leftIndex)
                    _items(leftIndex) = _items(index)
                    _items(index) = temp
                    index = leftIndex
                ElseIf rightIndex < _count AndAlso _items(rightIndex).priority > _items(index).priority Then
                    Dim temp As Item = _items(rightIndex)
                    _items(rightIndex) = _items(index)
                    _items(index) = temp
                    index = rightIndex
                Else
                    Exit While
                End If
            End While
        End Sub

        Public Sub Enqueue(item As T, priority As Double)
            If _count < _max Then
                Insert(item, priority)
                Return
            End If
            ' When the queue is full, a priority equal to the current maximum is rejected, so
            ' earlier entries win ties.
            If priority < _items(0).priority Then
                DeleteRoot()
                Insert(item, priority)
            End If
        End Sub

        Private Structure Item
            Public element As T
            Public priority As Double
        End Structure
    End Class

End Namespace
