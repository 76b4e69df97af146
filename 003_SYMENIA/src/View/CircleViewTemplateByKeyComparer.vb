Imports SYMENIA.View

Namespace View
''' <summary>
''' This class serves as a comparer for List&lt;CircleViewTemplate&gt;.
''' It allows one to sort objects by Key property.
''' </summary>
''' <remarks>The class has two forms to accomodate both the nongeneric IComparer interface for older programs and also the IComparer(Of CircleViewTemplate) interface.</remarks>
Public Class CircleViewTemplateByKeyComparer
    Implements IComparer
    Implements IComparer(Of CircleViewTemplate)

    ''' <summary>
    ''' This one is for the old style nongeneric sort program.
    ''' </summary>
    Public Function Compare(a As Object, b As Object) As Integer Implements IComparer.Compare
        ' A cast of an object of another type throws InvalidCastException. Nothing passes through
        ' and fails when Key is read.
        Dim templateA As CircleViewTemplate = CType(a, CircleViewTemplate)
        Dim templateB As CircleViewTemplate = CType(b, CircleViewTemplate)

        Return Compare(templateA, templateB)
    End Function

    ''' <summary>
    ''' This one is for the new generics List sort program.
    ''' </summary>
    Public Function Compare(a As CircleViewTemplate, b As CircleViewTemplate) As Integer Implements IComparer(Of CircleViewTemplate).Compare
        ' Integer.CompareTo avoids the overflow that subtracting keys could cause. Orders by Key
        ' only, so templates with equal keys compare as equal.
        Return a.Key.CompareTo(b.Key)
    End Function
End Class
End Namespace
