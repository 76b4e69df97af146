' Provides two sort orders. One ranks Vector4d instances by their four-component Length. The other
' ranks pairs of a Double and a Vector4d by the Double alone. The untyped Compare casts both
' arguments and forwards them to the typed one.
Namespace CalroTec.Geometry
  Public Class Vector4dByLengthComparer
    Implements Collections.IComparer, Collections.Generic.IComparer(Of Vector4d)

    Public Overloads Function Compare(ByVal a As Object, ByVal b As Object) As Integer Implements Collections.IComparer.Compare
      Dim aVector As Vector4d = CType(a, Vector4d)
      Dim bVector As Vector4d = CType(b, Vector4d)
      Return Compare(aVector, bVector)
    End Function

    Public Overloads Function Compare(ByVal a As Vector4d, ByVal b As Vector4d) As Integer Implements Collections.Generic.IComparer(Of Vector4d).Compare
      ' Equal lengths count as equal: (3,0,0,0) and (0,0,0,3) both have length 3 and return 0, so
      ' the sort decides their order.
      Return (a.Length.CompareTo(b.Length))
    End Function

  End Class

  Public Class Vector4dPairComparer
    Implements Collections.Generic.IComparer(Of Collections.Generic.KeyValuePair(Of Double, Vector4d))

    Public Overloads Function Compare(ByVal a As System.Collections.Generic.KeyValuePair(Of Double, Vector4d),
                                      ByVal b As System.Collections.Generic.KeyValuePair(Of Double, Vector4d)) As Integer Implements System.Collections.Generic.IComparer(Of System.Collections.Generic.KeyValuePair(Of Double, Vector4d)).Compare
      ' Only the Double key is compared, so two pairs with equal keys tie whatever their vectors
      ' hold.
      Return (a.Key.CompareTo(b.Key))
    End Function
  End Class
End Namespace
