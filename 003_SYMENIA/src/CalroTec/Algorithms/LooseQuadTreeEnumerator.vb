' Enumerates every value stored in a LooseQuadtree, visiting nodes depth-first through an explicit
' stack and stepping through each node's contents by index. MoveNext advances the index within the
' current node. Once that node is exhausted, it pops nodes, pushing their children, until it finds
' one with contents, so empty nodes are skipped.
Imports System.Collections
Namespace CalroTec.Algorithms
    Public Class LooseQuadtreeEnumerator(Of T)
        Implements IEnumerator

        Private _visitList As New Stack(Of LooseQuadtree(Of T))
        Private _rootNode As LooseQuadtree(Of T) = Nothing
        Private _currentNode As LooseQuadtree(Of T) = Nothing
        Private _currentIndex As Integer = 0

#Region "Constructor"
        Public Sub New(root As LooseQuadtree(Of T))
            _rootNode = root
            Me.Reset()
        End Sub
#End Region

        Public ReadOnly Property Current As Object Implements IEnumerator.Current
            Get
                Return _currentNode(_currentIndex)
            End Get
        End Property

        Public Function MoveNext() As Boolean Implements IEnumerator.MoveNext
            ' Reset leaves _currentNode as Nothing and the index at -1, so the first call always
            ' takes the pop branch and starts at index 0.
            If _currentNode IsNot Nothing AndAlso _currentIndex < _currentNode.ContentsCount - 1 Then
                _currentIndex += 1
            Else
                _currentIndex = 0
                Do
                    If _visitList.Count = 0 Then
                        Return False
                    End If
                    _currentNode = _visitList.Pop()
                    ' Children are pushed in index order, so the bottom-right quadrant is popped
                    ' first.
                    For i As Integer = 0 To 3
                        If _currentNode.Child(i) IsNot Nothing Then
                            _visitList.Push(_currentNode.Child(i))
                        End If
                    Next
                Loop While _currentNode.ContentsCount = 0
            End If
            Return True
        End Function

        Public Sub Reset() Implements IEnumerator.Reset
            _visitList.Clear()
            _visitList.Push(_rootNode)
            _currentNode = Nothing
            _currentIndex = -1
        End Sub

    End Class
End Namespace
