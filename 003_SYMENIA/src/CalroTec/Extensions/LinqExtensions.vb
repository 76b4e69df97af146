Imports System.Runtime.CompilerServices
Namespace CalroTec.Extensions
Public Module LinqExtensions

    ''' <summary>
    ''' Strict less-than keeps the first element
    ''' on ties. An empty input returns Nothing or default and leaves minVal at Double.MaxValue.
    ''' Elements scoring NaN or Double.MaxValue are never picked.
    ''' </summary>
    <Extension()>
    Public Function WhereMinimized(Of T)(collection As IEnumerable(Of T), pred As Func(Of T, Double), Optional ByRef minVal As Double = Double.MaxValue) As T
        minVal = Double.MaxValue
        Dim minEl As T = Nothing

        For Each el In collection
            Dim val = pred(el)
            If val < minVal Then
                minVal = val
                minEl = el
            End If
        Next

        Return minEl
    End Function

    ''' <summary>
    ''' Returns -1 when the input is empty or no element scores below Double.MaxValue. Ties keep the
    ''' lowest index.
    ''' </summary>
    <Extension()>
    Public Function WhereMinimizedIndex(Of T)(collection As IEnumerable(Of T), pred As Func(Of T, Double), Optional ByRef minVal As Double = Double.MaxValue) As Integer
        minVal = Double.MaxValue
        Dim minEl As Integer = -1
        Dim foundEl As Boolean = False

        Dim curInd As Integer = -1
        For Each el In collection
            curInd += 1
            Dim val = pred(el)
            If val < minVal Then
                minVal = val
                minEl = curInd
                foundEl = True
            End If
        Next

        If Not foundEl Then Return -1
        Return minEl
    End Function

    ''' <summary>
    ''' Returns the number which occurs most often. In case of a tie, the first encountered is returned.
    ''' </summary>
    <Extension()>
    Public Function StatisticsMode(collection As IEnumerable(Of Double)) As Double
        ' GroupBy keeps first-appearance order and the descending sort is stable, which is what
        ' makes ties go to the first value seen. {3,1,3,1} gives 3. An empty input gives 0.
        Return (From n In collection
                Group By n Into Group
                Order By Group.Count Descending
                Select CType(n, Double)).FirstOrDefault()
    End Function
    ''' <summary>
    ''' Returns the number which occurs most often. In case of a tie, the first encountered is returned.
    ''' </summary>
    <Extension()>
    Public Function StatisticsMode(collection As IEnumerable(Of Integer)) As Integer
        Return (From n In collection
                Group By n Into Group
                Order By Group.Count Descending
                Select CType(n, Integer)).FirstOrDefault()
    End Function
    ''' <summary>
    ''' Returns the number which occurs most often. In case of a tie, the first encountered is returned.
    ''' </summary>
    <Extension()>
    Public Function StatisticsMode(collection As IEnumerable(Of Object)) As Object
        ' Groups by Equals, so boxed values of different types never group together. An empty
        ' input gives Nothing.
        Return (From n In collection
                Group By n Into Group
                Order By Group.Count Descending
                Select CType(n, Object)).FirstOrDefault()
    End Function


    <Extension()>
    Public Function IsNullOrEmpty(Of T)(ByVal collection As ICollection(Of T)) As Boolean
        ' Works on a Nothing reference because the extension is a static call, and Nothing counts
        ' as empty.
        Return collection Is Nothing OrElse collection.Count = 0
    End Function

    ''' <summary>
    ''' Checks if nullable bool cointains a value and if it is set to true.
    ''' </summary>
    <Extension()>
    Public Function HasValueAndTrue(ByVal val As Boolean?) As Boolean
        Return val.HasValue AndAlso val.Value
    End Function

    ''' <summary>
    ''' Checks if value is not true. This happens if the value is False or Null
    ''' </summary>
    <Extension()>
    Public Function NotTrue(ByVal val As Boolean?) As Boolean
        ' Nothing counts as not true, so this is not the negation of a plain Boolean.
        Return Not val.HasValue OrElse val.Value = False
    End Function
End Module

End Namespace
