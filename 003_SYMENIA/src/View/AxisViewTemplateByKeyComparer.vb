Imports SYMENIA.View

Namespace View
''' <summary>
''' This class serves as a comparer for List&lt;AxisViewTemplate&gt;.
''' It allows one to sort objects by Key property.
''' </summary>
''' <remarks>The class has two forms to accomodate both the nongeneric IComparer interface for older programs and also the IComparer(Of AxisViewTemplate) interface.</remarks>
Public Class AxisViewTemplateByKeyComparer
    Implements IComparer
    Implements IComparer(Of AxisViewTemplate)

    ''' <summary>
    ''' This one is for the old style nongeneric sort program.
    ''' </summary>
    Public Function Compare(a As Object, b As Object) As Integer Implements IComparer.Compare
        ' A cast of an object of another type throws InvalidCastException. Nothing casts to
        ' Nothing and then fails in the typed overload when Key is read.
        Dim templateA As AxisViewTemplate = CType(a, AxisViewTemplate)
        Dim templateB As AxisViewTemplate = CType(b, AxisViewTemplate)

        Return Compare(templateA, templateB)
    End Function

    ''' <summary>
    ''' This one is for the new generics List sort program.
    ''' </summary>
    Public Function Compare(a As AxisViewTemplate, b As AxisViewTemplate) As Integer Implements IComparer(Of AxisViewTemplate).Compare
        ' Orders by Key alone, so two templates with the same key compare as equal. The list's
        ' BinarySearch calls depend on this ordering.
        Return a.Key.CompareTo(b.Key)
    End Function
End Class
End Namespace
