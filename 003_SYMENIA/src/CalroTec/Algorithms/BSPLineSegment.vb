' Wraps a 3D segment as an object for a BSP tree. GetPlane gives a vertical plane through the
' segment, and Split cuts the segment where another plane crosses it, building the pieces through
' the overridable CloneWithNewData.
Imports SYMENIA.CalroTec.Geometry

Namespace CalroTec.Algorithms

   Public Class BSPLineSegment
      Implements IBspObject
      Private _pnt0 As Vector3d
      Private _pnt1 As Vector3d

      Public ReadOnly Property Pnt0() As Vector3d
         Get
            Return _pnt0
         End Get
      End Property
      Public ReadOnly Property Pnt1() As Vector3d
         Get
            Return _pnt1
         End Get
      End Property

      Public Sub New(pnt0 As Vector3d, pnt1 As Vector3d)
         _pnt0 = pnt0
         _pnt1 = pnt1
      End Sub

      Public Function GetBounds() As List(Of Vector3d) Implements IBspObject.GetBounds
         Return New List(Of Vector3d)() From {_pnt0, _pnt1}
      End Function

      Public Function GetPlane() As Vector4d Implements IBspObject.GetPlane
         Dim normVector As Vector3d
         If (_pnt0.EquivalentXYTo(_pnt1, 3)) Then
            ' Ends coinciding in XY (a point or a vertical segment) give no direction to cross
            ' with z, so the plane y = pnt0.Y, which holds the segment and is parallel to z, is
            ' taken.
            normVector = New Vector3d(0, 1, 0)
         Else
            ' With d = pnt1 - pnt0 this reduces to (-d.Y, d.X, 0), a horizontal normal. For
            ' example, pnt0 (0,0,0) and pnt1 (1,0,0) give normal (0,1,0) and W 0, which is the
            ' plane y = 0.
            normVector = ((_pnt1 - _pnt0).Cross(_pnt1 - (_pnt0 + New Vector3d(0, 0, 1)))).Normalize()
         End If

         Return New Vector4d(normVector.X, normVector.Y, normVector.Z, -normVector.Dot(_pnt0))
      End Function

      Public Function Split(plane As Vector4d) As List(Of IBspObject) Implements IBspObject.Split
         ' This point lies on the plane only when the normal has unit length, as GetPlane's
         ' normals do.
         Dim pointOnPlane As New Vector3d(-plane.X * plane.W, -plane.Y * plane.W, -plane.Z * plane.W)
         Dim normVec As Vector3d = plane.ToVector3d()
         ' t0 is the fraction along pnt0→pnt1 where the plane is met. For example, plane y = 0
         ' with pnt0 (0,-1,0) and pnt1 (0,3,0) gives 1/4 and split point (0,0,0).
         Dim t0 As Double = normVec.Dot(pointOnPlane - _pnt0) / normVec.Dot(_pnt1 - _pnt0)
         Dim splitPnt As Vector3d = _pnt0 + t0 * (_pnt1 - _pnt0)
         Dim retList As New List(Of IBspObject)
         ' An end already at the split point gives no piece. The second piece runs from pnt1 back
         ' to the split point.
         If (Not _pnt0.EquivalentTo(splitPnt, 3)) Then
            retList.Add(CloneWithNewData(_pnt0, splitPnt))
         End If
         If (Not _pnt1.EquivalentTo(splitPnt, 3)) Then
            retList.Add(CloneWithNewData(_pnt1, splitPnt))
         End If
         Return retList
      End Function

      Protected Overridable Function CloneWithNewData(pnt0 As Vector3d, pnt1 As Vector3d) As BSPLineSegment
         Return New BSPLineSegment(pnt0, pnt1)
      End Function
   End Class

End Namespace
