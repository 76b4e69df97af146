' Orders Vector3f values by Z, then X, then Y, for both typed and untyped sorting. The Object
' overload casts and forwards, so a non-Vector3f argument throws InvalidCastException.
Namespace CalroTec.Geometry
  Public Class Vector3fByZComparer
    Implements Collections.IComparer, Collections.Generic.IComparer(Of Vector3f)

    Public Overloads Function Compare(ByVal a As Object, ByVal b As Object) As Integer Implements Collections.IComparer.Compare
      Dim aVector As Vector3f = CType(a, Vector3f)
      Dim bVector As Vector3f = CType(b, Vector3f)
      Return Compare(aVector, bVector)
    End Function

    Public Overloads Function Compare(ByVal a As Vector3f, ByVal b As Vector3f) As Integer Implements Collections.Generic.IComparer(Of Vector3f).Compare
      ' For example, (5,0,1) sorts before (0,0,2) because Z decides first.
      If (a.Z = b.Z) Then
        If (a.X = b.X) Then
          Return a.Y.CompareTo(b.Y)
        End If
        Return (a.X.CompareTo(b.X))
      End If
      Return a.Z.CompareTo(b.Z)
    End Function

  End Class
End Namespace
