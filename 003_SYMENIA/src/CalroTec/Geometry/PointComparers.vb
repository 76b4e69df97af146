' Sort orderings for Vector3d values that work with both the non-generic and the generic sort
' APIs. Each Object overload casts both arguments to Vector3d and forwards to its typed overload,
' so an argument of any other type fails in the cast. The axis comparers order lexicographically,
' each starting from a different axis, and move to the next axis only when the earlier ones are
' exactly equal. The pair comparer orders KeyValuePair entries by their Double key alone.
Imports System.Collections
Imports System.Collections.Generic

Namespace CalroTec.Geometry
Public Class Vector3dByLengthComparer
    Implements IComparer,IComparer(Of Vector3d)

    Public Function Compare(ByVal a As Object, ByVal b As Object) As Integer Implements IComparer.Compare
        Return Compare(CType(a, Vector3d), CType(b, Vector3d))
    End Function

    Public Function Compare(ByVal a As Vector3d, ByVal b As Vector3d) As Integer Implements IComparer(Of Vector3d).Compare
        Return a.Length.CompareTo(b.Length)
    End Function
End Class
Public Class Vector3dPairComparer
    Implements IComparer(Of KeyValuePair(Of Double, Vector3d))

    Public Function Compare(ByVal a As KeyValuePair(Of Double, Vector3d), ByVal b As KeyValuePair(Of Double, Vector3d)) As Integer Implements IComparer(Of KeyValuePair(Of Double, Vector3d)).Compare
        ' Only the key is compared, so two pairs with equal keys rank as equal whatever their
        ' vectors hold. List.Sort is not stable, so such pairs can come out in any relative order.
        Return a.Key.CompareTo(b.Key)
    End Function
End Class
Public Class Vector3dByXComparer
    Implements IComparer,IComparer(Of Vector3d)

    Public Function Compare(ByVal a As Object, ByVal b As Object) As Integer Implements IComparer.Compare
        Return Compare(CType(a, Vector3d), CType(b, Vector3d))
    End Function

    Public Function Compare(ByVal a As Vector3d, ByVal b As Vector3d) As Integer Implements IComparer(Of Vector3d).Compare
        ' Order is X, then Y, then Z. For example, (1,5,0) sorts before (2,0,0) because X decides
        ' before Y is looked at.
        If (a.X = b.X) Then
            If (a.Y = b.Y) Then
                Return a.Z.CompareTo(b.Z)
            Else
                Return a.Y.CompareTo(b.Y)
            End If
        Else
            Return a.X.CompareTo(b.X)
        End If
    End Function
End Class
Public Class Vector3dByYComparer
    Implements IComparer,IComparer(Of Vector3d)

    Public Function Compare(ByVal a As Object, ByVal b As Object) As Integer Implements IComparer.Compare
        Return Compare(CType(a, Vector3d), CType(b, Vector3d))
    End Function

    Public Function Compare(ByVal a As Vector3d, ByVal b As Vector3d) As Integer Implements IComparer(Of Vector3d).Compare
        ' Y decides first, then X, then Z, so (5,1,0) sorts before (0,2,0).
        If (a.Y = b.Y) Then
            If (a.X = b.X) Then
                Return a.Z.CompareTo(b.Z)
            Else
                Return a.X.CompareTo(b.X)
            End If
        Else
            Return a.Y.CompareTo(b.Y)
        End If
    End Function
End Class
Public Class Vector3dByZComparer
    Implements IComparer,IComparer(Of Vector3d)

    Public Function Compare(ByVal a As Object, ByVal b As Object) As Integer Implements IComparer.Compare
        Return Compare(CType(a, Vector3d), CType(b, Vector3d))
    End Function

    Public Function Compare(ByVal a As Vector3d, ByVal b As Vector3d) As Integer Implements IComparer(Of Vector3d).Compare
        ' Z decides first, then X, and Y comes last, not Y and then X.
        If (a.Z = b.Z) Then
            If (a.X = b.X) Then
                Return a.Y.CompareTo(b.Y)
            Else
                Return a.X.CompareTo(b.X)
            End If
        Else
            Return a.Z.CompareTo(b.Z)
        End If
    End Function
End Class
End Namespace
