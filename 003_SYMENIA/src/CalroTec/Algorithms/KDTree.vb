' Builds a k-d tree over fixed-length coordinate arrays and answers exact-match,
' nearest-neighbour, k-nearest and axis-aligned box queries on it. Each KDNode is the root of its
' own subtree. The public constructor makes a node that splits on coordinate 0, and every child
' created by InsertNode splits on the next coordinate, wrapping round at the dimension count.
' Inserts and lookups treat points whose coordinates all lie within the node tolerance as the same
' point. The k-nearest search feeds squared distances into a BoundedPriorityQueue and prunes
' subtrees against its largest kept distance, while KDNodeEnumerator walks all nodes with an
' explicit stack.
Imports System.Collections
Imports System.IO

Namespace CalroTec.Algorithms
    Public Class KDNode(Of T)
        Implements IEnumerable

        Private _leftChild As KDNode(Of T) = Nothing
        Private _rightChild As KDNode(Of T) = Nothing
        Private _data As KDNodeData = Nothing
        ''' <summary>
        ''' Coordinate index compared at this node: points smaller on it go left, and equal or
        ''' larger go right.
        ''' </summary>
        Private _splitIndex As Integer
        ''' <summary>
        ''' Per-coordinate tolerance for treating two positions as the same point; children are
        ''' given the parent's value.
        ''' </summary>
        Private _tolerance As Double

#Region "Constructors"
        Public Sub New(position As Double(), value As T, Optional tolerance As Double = 0.0005)
            _data = New KDNodeData(position, value)
            _splitIndex = 0
            _tolerance = tolerance
        End Sub

        Private Sub New(position As Double(), value As T, splitIndex As Integer, tolerance As Double)
            _data = New KDNodeData(position, value)
            ' The depth-driven index wraps; for example, in 3-D a parent splitting on 2 passes 3,
            ' and the child splits on 0.
            _splitIndex = splitIndex Mod (_data.position.GetUpperBound(0) + 1)
            _tolerance = tolerance
        End Sub
#End Region

#Region "Private and Protected Methods"
        Private Function IsDuplicate(position As Double()) As Boolean
            ' Loops over this node's dimension count, so the position passed in needs at least
            ' that many coordinates.
            Dim arraySize As Integer = _data.position.GetUpperBound(0)
            For i As Integer = 0 To arraySize
                ' The tolerance is inclusive: with 0.0005, (1.0, 2.0) and (1.0004, 2.0) count as
                ' duplicates, but (1.0006, 2.0) does not.
                If Math.Abs(position(i) - _data.position(i)) > _tolerance Then
                    Return False
                End If
            Next
            Return True
        End Function

        ''' <summary>
        ''' Squared Euclidean distance over pnt1's coordinates; for example, (0, 0) to (3, 4) gives
        ''' 25. The searches compare squared values throughout, so no square root is needed.
        ''' </summary>
        Private Shared Function DistanceSq(pnt1 As Double(), ByRef pnt2 As Double()) As Double
            Dim result As Double = 0
            For i As Integer = 0 To pnt1.GetUpperBound(0)
                Dim diff As Double = pnt1(i) - pnt2(i)
                result += diff * diff
            Next
            Return result
        End Function

        Private Sub FindNearestKHelper(ByRef candidates As BoundedPriorityQueue(Of KDNodeData), position As Double())
            ' The priority is the squared distance, so the queue keeps the k closest nodes and its
            ' HighestPriority is the farthest of them.
            candidates.Enqueue(_data, DistanceSq(position, _data.position))

            Dim otherChild As KDNode(Of T)
            If position(_splitIndex) < _data.position(_splitIndex) Then
                otherChild = _rightChild
                If _leftChild IsNot Nothing Then
                    _leftChild.FindNearestKHelper(candidates, position)
                End If
            Else
                otherChild = _leftChild
                If _rightChild IsNot Nothing Then
                    _rightChild.FindNearestKHelper(candidates, position)
                End If
            End If

            Dim splitDistance As Double = Math.Abs(_data.position(_splitIndex) - position(_splitIndex))
            ' The far subtree can only hold closer points if the split plane is nearer than the
            ' worst kept candidate, compared squared; until k candidates are held, every subtree
            ' is searched.
            If Not candidates.Full OrElse splitDistance * splitDistance < candidates.HighestPriority Then
                If otherChild IsNot Nothing Then
                    otherChild.FindNearestKHelper(candidates, position)
                End If
            End If
        End Sub

        Private Sub FindNearestHelper(ByRef candidate As KDNodeData, ByRef candidateDistanceSq As Double, position As Double())
            Dim distance As Double = DistanceSq(position, _data.position)
            ' The candidate and its squared distance are shared ByRef across the whole recursion,
            ' so each visited node can only tighten the bound.
            If distance < candidateDistanceSq Then
                candidate = _data
                candidateDistanceSq = distance
            End If

            Dim otherChild As KDNode(Of T)
            ' The near side is searched first, by the same rule InsertNode uses, so the bound
            ' shrinks before the far side is tested.
            If position(_splitIndex) < _data.position(_splitIndex) Then
                otherChild = _rightChild
                If _leftChild IsNot Nothing Then
                    _leftChild.FindNearestHelper(candidate, candidateDistanceSq, position)
                End If
            Else
                otherChild = _leftChild
                If _rightChild IsNot Nothing Then
                    _rightChild.FindNearestHelper(candidate, candidateDistanceSq, position)
                End If
            End If

            Dim splitDistance As Double = Math.Abs(_data.position(_splitIndex) - position(_splitIndex))
            ' The far side is visited only if the split plane is strictly closer than the best
            ' match; for example, a best of 4 with the plane 1.5 away gives 2.25 < 4, so it is
            ' searched.
            If splitDistance * splitDistance < candidateDistanceSq AndAlso otherChild IsNot Nothing Then
                otherChild.FindNearestHelper(candidate, candidateDistanceSq, position)
            End If
        End Sub

        Private Function PointInBoundingBox(boundingBox As Double()) As Boolean
            For i As Integer = 0 To _data.position.GetUpperBound(0)
                ' The box layout is min then max per coordinate: index 2i holds the lower bound
                ' and 2i+1 the upper bound, both inclusive.
                If _data.position(i) < boundingBox(2 * i) OrElse _data.position(i) > boundingBox(2 * i + 1) Then
                    Return False
                End If
            Next
            Return True
        End Function
#End Region

#Region "Properties"
        Public ReadOnly Property LeftChild As KDNode(Of T)
            Get
                Return _leftChild
            End Get
        End Property

        Public ReadOnly Property RightChild As KDNode(Of T)
            Get
                Return _rightChild
            End Get
        End Property

        Public ReadOnly Property Data As KDNodeData
            Get
                Return _data
            End Get
        End Property
#End Region

#Region "Public Methods"
        ''' <summary>
        ''' Returns the existing node that matches within tolerance, leaving its value unchanged, or
        ''' Nothing when a new leaf was added, so callers can tell the two cases apart.
        ''' </summary>
        Public Function InsertNode(position As Double(), value As T) As KDNode(Of T)
            If IsDuplicate(position) Then
                Return Me
            ElseIf position(_splitIndex) < _data.position(_splitIndex) Then
                If _leftChild IsNot Nothing Then
                    Return _leftChild.InsertNode(position, value)
                Else
                    _leftChild = New KDNode(Of T)(position, value, _splitIndex + 1, _tolerance)
                    Return Nothing
                End If
            ElseIf _rightChild IsNot Nothing Then
                Return _rightChild.InsertNode(position, value)
            Else
                _rightChild = New KDNode(Of T)(position, value, _splitIndex + 1, _tolerance)
                Return Nothing
            End If
        End Function

        ''' <summary>
        ''' k = 1 uses the single-best search. Otherwise, results come out of the queue farthest
        ''' first, and fewer than k nodes are returned when the tree holds fewer than k.
        ''' </summary>
        Public Function FindNearestK(k As Integer, position As Double()) As List(Of KDNodeData)
            If k = 1 Then
                Return New List(Of KDNodeData) From {FindNearest(position)}
            Else
                Dim candidates As New BoundedPriorityQueue(Of KDNodeData)(k)
                FindNearestKHelper(candidates, position)
                Return candidates.FlattenAndDequeue()
            End If
        End Function

        Public Function FindNearest(position As Double()) As KDNodeData
            ' The candidate starts as the default structure and the bound as Double.MaxValue, so
            ' the first node visited at a smaller distance becomes the candidate.
            Dim candidate As KDNodeData = Nothing
            Dim candidateDistanceSq As Double = Double.MaxValue
            FindNearestHelper(candidate, candidateDistanceSq, position)
            Return candidate
        End Function

        ''' <summary>
        ''' Follows the same path InsertNode would and returns the value of the first node on it
        ''' within tolerance, or nullValue when the path ends; nodes off that path are not checked.
        ''' </summary>
        Public Function GetNodeAtPoint(position As Double(), nullValue As T) As T
            If IsDuplicate(position) Then
                Return _data.value
            ElseIf position(_splitIndex) < _data.position(_splitIndex) Then
                If _leftChild IsNot Nothing Then
                    Return _leftChild.GetNodeAtPoint(position, nullValue)
                Else
                    Return nullValue
                End If
            ElseIf _rightChild IsNot Nothing Then
                Return _rightChild.GetNodeAtPoint(position, nullValue)
            Else
                Return nullValue
            End If
        End Function

        Public Function FindPointsInBoundingBox(boundingBox As Double()) As List(Of KDNodeData)
            ' The dimension check uses integer division; for example, a 2-D tree needs a 4-entry
            ' box.
            If _data.position.Length <> boundingBox.Length \ 2 Then
                Throw New InvalidDataException("Bounding box and KDTree do not have matching dimensions.")
            End If

            Dim result As New List(Of KDNodeData)
            If PointInBoundingBox(boundingBox) Then
                result.Add(_data)
            End If
            ' Equal split values were sent right on insert, so the right side is searched when the
            ' box's upper bound reaches the split value, and the left side when its lower bound
            ' does.
            If boundingBox(2 * _splitIndex + 1) >= _data.position(_splitIndex) AndAlso _rightChild IsNot Nothing Then
                result.AddRange(_rightChild.FindPointsInBoundingBox(boundingBox))
            End If
            If boundingBox(2 * _splitIndex) <= _data.position(_splitIndex) AndAlso _leftChild IsNot Nothing Then
                result.AddRange(_leftChild.FindPointsInBoundingBox(boundingBox))
            End If
            Return result
        End Function

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return New KDNodeEnumerator(Of T)(Me)
        End Function
#End Region

        ''' <summary>
        ''' Result record returned by the searches and the enumerator; the position array reference
        ''' is stored as passed.
        ''' </summary>
        Public Structure KDNodeData
            Public position As Double()
            Public value As T

            Public Sub New(p As Double(), v As T)
                position = p
                value = v
            End Sub
        End Structure

    End Class

    ''' <summary>
    ''' Pre-order walk: each MoveNext pops a node and pushes its left child, then its right child,
    ''' so the right subtree is visited before the left.
    ''' </summary>
    Public Class KDNodeEnumerator(Of T)
        Implements IEnumerator

        Private _visitList As New Stack(Of KDNode(Of T))
        Private _rootNode As KDNode(Of T) = Nothing
        Private _currentNode As KDNode(Of T) = Nothing

        Public Sub New(root As KDNode(Of T))
            _rootNode = root
            Me.Reset()
        End Sub

        ''' <summary>
        ''' Boxes the node's KDNodeData, and needs a prior MoveNext that returned True, since no
        ''' node is current before that.
        ''' </summary>
        Public ReadOnly Property Current As Object Implements IEnumerator.Current
            Get
                Return _currentNode.Data
            End Get
        End Property

        Public Function MoveNext() As Boolean Implements IEnumerator.MoveNext
            If _visitList.Count = 0 Then
                Return False
            End If
            _currentNode = _visitList.Pop()
            If _currentNode.LeftChild IsNot Nothing Then
                _visitList.Push(_currentNode.LeftChild)
            End If
            If _currentNode.RightChild IsNot Nothing Then
                _visitList.Push(_currentNode.RightChild)
            End If
            Return True
        End Function

        ''' <summary>
        ''' Restarts the walk with a stack holding only the root.
        ''' </summary>
        Public Sub Reset() Implements IEnumerator.Reset
            _visitList.Clear()
            _visitList.Push(_rootNode)
        End Sub
    End Class
End Namespace
