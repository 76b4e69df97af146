' Spatial index for 2-D items with bounding boxes. Each node owns a tight box, which is its
' quadrant of the parent, and a loose box twice as wide and tall around the same midpoint. An item
' is routed to the quadrant holding its box midpoint and goes into that child when the child's
' loose box contains the whole box; otherwise it stays at the current node. A node holds up to
' _itemsPerLevel items before creating all four children and pushing down what fits. Queries
' descend into every node whose loose box touches the point or box and return that node's items
' without testing their own boxes, so results are candidates.
Imports System.Collections
Imports SYMENIA.CalroTec.Geometry
Namespace CalroTec.Algorithms

    <Serializable()> Public Class LooseQuadtree(Of T)
        Implements IEnumerable

        ''' <summary>
        ''' Quadrant indices into _children; top means larger Y and right means larger X, as
        ''' FindQuadrant assigns them.
        ''' </summary>
        Public Const TOP_LEFT As Integer = 0
        Public Const TOP_RIGHT As Integer = 1
        Public Const BOTTOM_LEFT As Integer = 2
        Public Const BOTTOM_RIGHT As Integer = 3

        Private _tightBox As New BoundingBox2d
        Private _looseBox As New BoundingBox2d
        Private _children(3) As LooseQuadtree(Of T)
        Private _contents As New List(Of QuadtreeElement)
        ''' <summary>
        ''' A split threshold rather than a hard cap: a node that already has children, or is too
        ''' small to split, keeps accepting items.
        ''' </summary>
        Private _itemsPerLevel As Integer

#Region "Constructors"
        Public Sub New(itemsPerLevel As Integer, bb As BoundingBox2d)
            _itemsPerLevel = itemsPerLevel
            _tightBox = bb
            'FIXED: Loose box will be twice as long and 
            'since min distance and 'max distance are double the tight box dimensions, 
            'the offset from the midpoint will drop both min and max values 
            'by half of a tight box dimension
            _looseBox.MinX = 2 * bb.MinX - bb.MidpointX
            ' For example, a tight X range of 0 to 10 with midpoint 5 gives a loose MinX of -5 and
            ' MaxX of 15; Y follows the same rule.
            _looseBox.MinY = 2 * bb.MinY - bb.MidpointY
            _looseBox.MaxX = 2 * bb.MaxX - bb.MidpointX
            _looseBox.MaxY = 2 * bb.MaxY - bb.MidpointY
        End Sub
#End Region

#Region "Properties"
        Public ReadOnly Property ContentsCount As Integer
            Get
                Return _contents.Count
            End Get
        End Property

        ''' <summary>
        ''' Default property, so node(i) returns the value of the i-th item stored at this node
        ''' only, not in its descendants.
        ''' </summary>
        Default Public ReadOnly Property Contents(index As Integer) As T
            Get
                Return _contents(index).value
            End Get
        End Property

        ''' <summary>
        ''' Returns Nothing for every index until the node has subdivided, since ValidateChildren
        ''' creates all four children at once.
        ''' </summary>
        Public ReadOnly Property Child(index As Integer) As LooseQuadtree(Of T)
            Get
                Return _children(index)
            End Get
        End Property

        ''' <summary>
        ''' Counts the items at this node and, recursively, in all descendants.
        ''' </summary>
        Public ReadOnly Property TotalCount As Integer
            Get
                Dim count As Integer = _contents.Count
                For Each childNode As LooseQuadtree(Of T) In _children
                    If childNode IsNot Nothing Then
                        count += childNode.TotalCount
                    End If
                Next
                Return count
            End Get
        End Property
#End Region

#Region "Private Methods"
        Private Sub ValidateChildren()
            ' All four children are created together, so checking one slot tells whether the node
            ' has subdivided.
            If _children(TOP_LEFT) Is Nothing Then
                Dim topLeftBox As New BoundingBox2d(_tightBox.MinX, _tightBox.MidpointX, _tightBox.MidpointY, _tightBox.MaxY)
                Dim topRightBox As New BoundingBox2d(_tightBox.MidpointX, _tightBox.MaxX, _tightBox.MidpointY, _tightBox.MaxY)
                Dim bottomLeftBox As New BoundingBox2d(_tightBox.MinX, _tightBox.MidpointX, _tightBox.MinY, _tightBox.MidpointY)
                Dim bottomRightBox As New BoundingBox2d(_tightBox.MidpointX, _tightBox.MaxX, _tightBox.MinY, _tightBox.MidpointY)
                _children(TOP_LEFT) = New LooseQuadtree(Of T)(_itemsPerLevel, topLeftBox)
                _children(TOP_RIGHT) = New LooseQuadtree(Of T)(_itemsPerLevel, topRightBox)
                _children(BOTTOM_LEFT) = New LooseQuadtree(Of T)(_itemsPerLevel, bottomLeftBox)
                _children(BOTTOM_RIGHT) = New LooseQuadtree(Of T)(_itemsPerLevel, bottomRightBox)

                Dim remaining As New List(Of QuadtreeElement)
                For Each element As QuadtreeElement In _contents
                    ' Existing items move to the child chosen by their midpoint, and that child's
                    ' Insert may subdivide in turn; items whose box sticks out of that child's
                    ' loose box stay here.
                    If Not _children(FindQuadrant(element.boundingBox.MidpointX, element.boundingBox.MidpointY)).Insert(element.value, element.boundingBox) Then
                        remaining.Add(element)
                    End If
                Next
                _contents = remaining
            End If
        End Sub

        Private Function FindQuadrant(pointX As Double, pointY As Double) As Integer
            Dim quadrant As Integer
            ' The loose and tight boxes share a midpoint; a coordinate exactly on it counts as
            ' left or bottom because the tests are strict.
            If pointX > _looseBox.MidpointX Then
                If pointY > _looseBox.MidpointY Then
                    quadrant = TOP_RIGHT
                Else
                    quadrant = BOTTOM_RIGHT
                End If
            ElseIf pointY > _looseBox.MidpointY Then
                quadrant = TOP_LEFT
            Else
                quadrant = BOTTOM_LEFT
            End If
            Return quadrant
        End Function

        Private Function SubdivisionValid() As Boolean
            ' Subdivision stops once the tight box is under 0.002 in either dimension, which
            ' bounds the tree depth.
            Return _tightBox.DeltaX >= 0.002 AndAlso _tightBox.DeltaY >= 0.002
        End Function
#End Region

#Region "Public Methods"
        Public Function Insert(item As T, bb As BoundingBox2d) As Boolean
            ' A False result tells the parent to keep the item itself; an item outside the root's
            ' loose box is not stored at all.
            If Not _looseBox.ContainsBoundingBox(bb) Then
                Return False
            End If

            Dim quadrant As Integer = FindQuadrant(bb.MidpointX, bb.MidpointY)
            If _children(quadrant) IsNot Nothing AndAlso _children(quadrant).Insert(item, bb) Then
                Return True
            ElseIf _contents.Count < _itemsPerLevel OrElse _children(quadrant) IsNot Nothing OrElse Not SubdivisionValid() Then
                _contents.Add(New QuadtreeElement(item, bb))
                Return True
            Else
                ' Over the threshold with no children, the node subdivides and retries the
                ' quadrant; Insert returns True whenever the item fits this node's loose box.
                ValidateChildren()
                If Not _children(quadrant).Insert(item, bb) Then
                    _contents.Add(New QuadtreeElement(item, bb))
                End If
                Return True
            End If
        End Function

        Public Sub Rebalance()
        End Sub

        ''' <summary>
        ''' bb only prunes subtrees whose loose box cannot hold it; without bb, the whole tree is
        ''' searched. Only the first item rc matches is removed, with this node searched before its
        ''' children in index order, and children left empty are kept.
        ''' </summary>
        Public Function Remove(item As T, rc As RemoveCallback, Optional bb As BoundingBox2d = Nothing) As Boolean
            If bb IsNot Nothing AndAlso Not _looseBox.ContainsBoundingBox(bb) Then
                Return False
            End If

            For i As Integer = 0 To _contents.Count - 1
                If rc(_contents(i).value, item) Then
                    _contents.RemoveAt(i)
                    Return True
                End If
            Next

            For Each childNode As LooseQuadtree(Of T) In _children
                If childNode IsNot Nothing AndAlso childNode.Remove(item, rc, bb) Then
                    Return True
                End If
            Next
            Return False
        End Function

        Private Sub GetPointIntersectionHelper(result As List(Of T), x As Double, y As Double)
            ' The loose-box test is inclusive. Items of every node reached are added without
            ' checking their own boxes, children's items before this node's, and result is
            ' appended to rather than cleared.
            If x >= _looseBox.MinX AndAlso x <= _looseBox.MaxX AndAlso y >= _looseBox.MinY AndAlso y <= _looseBox.MaxY Then
                For i As Integer = 0 To 3
                    If _children(i) IsNot Nothing Then
                        _children(i).GetPointIntersectionHelper(result, x, y)
                    End If
                Next
                For Each element As QuadtreeElement In _contents
                    result.Add(element.value)
                Next
            End If
        End Sub

        Public Sub GetPointIntersection(result As List(Of T), x As Double, y As Double)
            ' Coordinates that fail General.IsValidCoordinate add nothing to result.
            If General.IsValidCoordinate(x) AndAlso General.IsValidCoordinate(y) Then
                GetPointIntersectionHelper(result, x, y)
            End If
        End Sub

        Public Function GetBoundingBoxIntersection(boundingBox As BoundingBox2d) As List(Of T)
            Dim result As New List(Of T)
            If _looseBox.IntersectsBoundingBox(boundingBox) Then
                ' Child results are gathered first, so the total can be summed and the capacity
                ' set once before copying.
                Dim childResults(3) As List(Of T)
                For i As Integer = 0 To 3
                    If _children(i) IsNot Nothing Then
                        childResults(i) = _children(i).GetBoundingBoxIntersection(boundingBox)
                    End If
                Next

                Dim total As Integer = _contents.Count
                For i As Integer = 0 To 3
                    If childResults(i) IsNot Nothing Then
                        total += childResults(i).Count
                    End If
                Next
                result.Capacity = total

                For Each element As QuadtreeElement In _contents
                    result.Add(element.value)
                Next
                For i As Integer = 0 To 3
                    If _children(i) IsNot Nothing Then
                        result.AddRange(childResults(i))
                    End If
                Next
            End If
            Return result
        End Function

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return New LooseQuadtreeEnumerator(Of T)(Me)
        End Function
#End Region

#Region "Nested Types"
        ''' <summary>
        ''' Pairs a stored value with the bounding box it was inserted under; that box's midpoint
        ''' picks its quadrant when the node later subdivides.
        ''' </summary>
        Public Structure QuadtreeElement
            Public boundingBox As BoundingBox2d
            Public value As T

            Public Sub New(v As T, bb As BoundingBox2d)
                boundingBox = bb
                value = v
            End Sub
        End Structure

        ''' <summary>
        ''' Decides whether a stored item, i1, matches the item being removed, i2.
        ''' </summary>
        Public Delegate Function RemoveCallback(ByRef i1 As T, ByRef i2 As T) As Boolean
#End Region

    End Class
End Namespace
