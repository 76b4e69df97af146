' Orders EntityBase objects by Name, with the non-generic comparer forwarding to the generic one
' so both interfaces give the same order.
Namespace SYMENIAEntities
Public Class SYMENIAEntityComparer
    Implements IComparer
    Implements IComparer(Of EntityBase)


    Public Function Compare(a As Object, b As Object) As Integer Implements IComparer.Compare
        ' Arguments that are not EntityBase fail the cast.
        Return Compare(CType(a, EntityBase), CType(b, EntityBase))
    End Function

    Public Function Compare(a As EntityBase, b As EntityBase) As Integer Implements IComparer(Of EntityBase).Compare
        ' String.CompareTo is culture-sensitive; a null a or a.Name throws.
        Return a.Name.CompareTo(b.Name)
    End Function

End Class
End Namespace
