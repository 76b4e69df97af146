' Builds a BSP tree of IBspObject items, where each node keeps the plane of its first object plus
' every later object whose bound points all lie within 0.001 of that plane. InsertObject
' classifies an object's bound points against the node plane, splits objects that straddle it, and
' recurses into the front or back child. GetOrderedList walks the tree relative to a given origin
' to list objects front-to-back or back-to-front.
Imports SYMENIA.CalroTec.Geometry

Namespace CalroTec.Algorithms
Public Class BSPNode
   Private _plane As Vector4d = Nothing
   Private _objects As New List(Of IBspObject)
   Private _front As BSPNode = Nothing
   Private _back As BSPNode = Nothing

   Public Sub New(obj As IBspObject)
      _plane = obj.GetPlane()
      _objects.Add(obj)
   End Sub

   Public Enum TraversalOrder
      FrontToBack = 0
      BackToFront = 1
   End Enum

   ' We treat node lies inside of plane as "front"
   Public Sub InsertObject(obj As IBspObject)
      ' Check number of bounds in front and back of node
      Dim numPntsFront As Integer = 0
      Dim numPntsBack As Integer = 0
      For Each pnt As Vector3d In obj.GetBounds()
         ' Points within 0.001 of the plane count for neither side, so an object merely touching
         ' the plane follows the side of its other points.
         Dim val As Double = pnt.ToHomogeneous().Dot(_plane)
         If (val > 0.001) Then
            numPntsFront += 1
         ElseIf (val < -0.001) Then
            numPntsBack += 1
         End If
      Next

      ' If node spans plane node, split node and insert pieces
      If (numPntsFront > 0 AndAlso numPntsBack > 0) Then
         ' Every piece is reinserted at this node. Its cut end lies on the plane, so it normally
         ' counts on one side only and goes down that branch.
         For Each piece As IBspObject In obj.Split(_plane)
            InsertObject(piece)
         Next
         Return
      End If

      ' If the node is coplanar, insert the object here
      If (numPntsFront = 0 AndAlso numPntsBack = 0) Then
         _objects.Add(obj)
         Return
      End If

      ' Add to the appropriate child branch
      If (numPntsFront > 0) Then
         If (_front Is Nothing) Then
            _front = New BSPNode(obj)
         Else
            _front.InsertObject(obj)
         End If
      Else
         If (_back Is Nothing) Then
            _back = New BSPNode(obj)
         Else
            _back.InsertObject(obj)
         End If
      End If
   End Sub

   Public Function GetOrderedList(origin As Vector3d, sortMode As TraversalOrder) As List(Of IBspObject)
      Dim orderedList As New List(Of IBspObject)
      Dim tmp As Double = origin.ToHomogeneous().Dot(_plane)
      ' An origin behind the plane with BackToFront, or in front with FrontToBack, lists the front
      ' subtree first, then this node's objects, then the back subtree. The next branch is the
      ' mirror case.
      If (tmp < -0.001 AndAlso sortMode = TraversalOrder.BackToFront) OrElse (tmp > 0.001 AndAlso sortMode = TraversalOrder.FrontToBack) Then
         If (_front IsNot Nothing) Then
            orderedList.AddRange(_front.GetOrderedList(origin, sortMode))
         End If
         orderedList.AddRange(_objects)
         If (_back IsNot Nothing) Then
            orderedList.AddRange(_back.GetOrderedList(origin, sortMode))
         End If
      ElseIf (tmp > 0.001 AndAlso sortMode = TraversalOrder.BackToFront) OrElse (tmp < -0.001 AndAlso sortMode = TraversalOrder.FrontToBack) Then
         If (_back IsNot Nothing) Then
            orderedList.AddRange(_back.GetOrderedList(origin, sortMode))
         End If
         orderedList.AddRange(_objects)
         If (_front IsNot Nothing) Then
            orderedList.AddRange(_front.GetOrderedList(origin, sortMode))
         End If
      Else
         ' When the origin is within 0.001 of the plane, only the children are walked, front
         ' subtree before back.
         If (_front IsNot Nothing) Then
            orderedList.AddRange(_front.GetOrderedList(origin, sortMode))
         End If
         If (_back IsNot Nothing) Then
            orderedList.AddRange(_back.GetOrderedList(origin, sortMode))
         End If
      End If

      Return orderedList
   End Function
End Class

End Namespace
