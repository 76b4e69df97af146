' Single-precision counterparts of the Vector3d comparers: an ordering by length, an ordering of
' pairs by their Single key, and an X-first ordering. The Object overloads cast their arguments
' and forward to the typed overloads.
Imports System.Collections
Imports System.Collections.Generic

Namespace CalroTec.Geometry
Public Class Vector3fByLengthComparer
    Implements IComparer,IComparer(Of Vector3f)

    Public Function Compare(ByVal a As Object, ByVal b As Object) As Integer Implements IComparer.Compare
        Return Compare(CType(a, Vector3f), CType(b, Vector3f))
    End Function

    Public Function Compare(ByVal a As Vector3f, ByVal b As Vector3f) As Integer Implements IComparer(Of Vector3f).Compare
        ' Length takes a square root on every call, so each comparison computes two roots.
        Return a.Length.CompareTo(b.Length)
    End Function
End Class
Public Class Vector3fPairComparer
    Implements IComparer(Of KeyValuePair(Of Single, Vector3f))

    Public Function Compare(ByVal a As KeyValuePair(Of Single, Vector3f), ByVal b As KeyValuePair(Of Single, Vector3f)) As Integer Implements IComparer(Of KeyValuePair(Of Single, Vector3f)).Compare
        ' Only the Single key decides, so pairs with equal keys compare equal whatever their
        ' vectors hold.
        Return a.Key.CompareTo(b.Key)
    End Function
End Class
Public Class Vector3fByXComparer
    Implements IComparer,IComparer(Of Vector3f)

    Public Function Compare(ByVal a As Object, ByVal b As Object) As Integer Implements IComparer.Compare
        Return Compare(CType(a, Vector3f), CType(b, Vector3f))
    End Function

    Public Function Compare(ByVal a As Vector3f, ByVal b As Vector3f) As Integer Implements IComparer(Of Vector3f).Compare
        ' Uses the same X, then Y, then Z order as Vector3f.CompareTo, so sorting with this
        ' comparer or with the default comparer gives the same order.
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
End Namespace
