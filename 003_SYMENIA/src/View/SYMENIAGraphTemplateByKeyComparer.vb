Namespace View

    ''' <summary>
    ''' Sorts SYMENIAGraphTemplate objects based on their Key.
    ''' </summary>
    Public Class SYMENIAGraphTemplateByKeyComparer
        Implements IComparer, IComparer(Of SYMENIAGraphTemplate)

        ''' <summary>
        ''' Sorts SYMENIAGraphTemplate objects based on their Key.
        ''' </summary>
        ''' <param name="a">The first SYMENIAGraphTemplate object.</param>
        ''' <param name="b">The second SYMENIAGraphTemplate object.</param>
        ''' <returns>
        ''' Returns zero if the objects have equal keys; a positive number if the first object has the greater Key; otherwise a negative number.
        ''' </returns>
        Public Function Compare(ByVal a As Object, ByVal b As Object) As Integer Implements IComparer.Compare
            ' A null argument passes the cast and then fails on Key in the typed overload. Any
            ' other type throws InvalidCastException.
            Dim t1 As SYMENIAGraphTemplate = DirectCast(a, SYMENIAGraphTemplate)
            Dim t2 As SYMENIAGraphTemplate = DirectCast(b, SYMENIAGraphTemplate)

            Return Compare(t1, t2)
        End Function

        ''' <summary>
        ''' Sorts SYMENIAGraphTemplate objects based on their Key.
        ''' </summary>
        ''' <param name="a">The first SYMENIAGraphTemplate object.</param>
        ''' <param name="b">The second SYMENIAGraphTemplate object.</param>
        ''' <returns>
        ''' Returns zero if the objects have equal keys; a positive number if the first object has the greater Key; otherwise a negative number.
        ''' </returns>
        Public Function Compare(ByVal a As SYMENIAGraphTemplate, ByVal b As SYMENIAGraphTemplate) As Integer Implements IComparer(Of SYMENIAGraphTemplate).Compare
            ' Keys alone decide the order. Two templates with the same key compare as equal
            ' whatever their names, which lets BinarySearch in the list find a template from a
            ' key-only probe.
            Return a.Key.CompareTo(b.Key)
        End Function

    End Class

End Namespace
