' Orders Vector4d values by W first, then X, Y and Z, moving to the next key only on exact
' equality; for example, (9,0,0,1) sorts before (0,0,0,2). The Object overload casts both
' arguments and forwards them, so a non-Vector4d throws InvalidCastException.
Namespace CalroTec.Geometry
  Public Class Vector4dByWComparer
    Implements Collections.IComparer, Collections.Generic.IComparer(Of Vector4d)

    Public Overloads Function Compare(ByVal a As Object, ByVal b As Object) As Integer Implements Collections.IComparer.Compare
      Dim aVector As Vector4d = CType(a, Vector4d)
      Dim bVector As Vector4d = CType(b, Vector4d)
      Return Compare(aVector, bVector)
    End Function

    Public Overloads Function Compare(ByVal a As Vector4d, ByVal b As Vector4d) As Integer Implements Collections.Generic.IComparer(Of Vector4d).Compare
      If (a.W = b.W) Then
        If (a.X = b.X) Then
          If (a.Y = b.Y) Then
            Return (a.Z.CompareTo(b.Z))
          End If
          Return (a.Y.CompareTo(b.Y))
        End If
        Return (a.X.CompareTo(b.X))
      End If
      Return (a.W.CompareTo(b.W))
    End Function

  End Class
End Namespace
