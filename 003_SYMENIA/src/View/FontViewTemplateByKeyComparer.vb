' Orders FontViewTemplate objects by Key for both the generic and the non-generic comparer
' interfaces, with the non-generic version casting and delegating.
Namespace View
Public Class FontViewTemplateByKeyComparer
    Implements System.Collections.IComparer, IComparer(Of FontViewTemplate)

    Public Function Compare(x As Object, y As Object) As Integer Implements System.Collections.IComparer.Compare
        Dim X2 As FontViewTemplate = DirectCast(x, FontViewTemplate)
        Dim Y2 As FontViewTemplate = DirectCast(y, FontViewTemplate)
        Return Compare(X2, Y2)
    End Function

    Public Function Compare(a As FontViewTemplate, b As FontViewTemplate) As Integer Implements IComparer(Of FontViewTemplate).Compare
        ' Ascending Key order comes from Integer.CompareTo, and equal keys return 0.
        Return a.Key.CompareTo(b.Key)
    End Function
End Class
End Namespace
