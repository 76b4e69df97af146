' Orders seismic boundary condition sets by ascending integer key, which the list relies on for
' its binary searches. The untyped overload casts both arguments, so objects that are not sets
' raise InvalidCastException.
Namespace Model
Public Class SeismicBoundaryConditionSetByKeyComparer
    Implements IComparer, IComparer(Of SeismicBoundaryConditionSet)
    Public Sub New()
    End Sub
    Public Function Compare(a As Object, b As Object) As Integer Implements IComparer.Compare
        Dim p1 As SeismicBoundaryConditionSet = CType(a, SeismicBoundaryConditionSet)
        Dim p2 As SeismicBoundaryConditionSet = CType(b, SeismicBoundaryConditionSet)
        Return Compare(p1, p2)
    End Function
    Public Function Compare(a As SeismicBoundaryConditionSet, b As SeismicBoundaryConditionSet) As Integer Implements IComparer(Of SeismicBoundaryConditionSet).Compare
        Return a.Key.CompareTo(b.Key)
    End Function
End Class
End Namespace
