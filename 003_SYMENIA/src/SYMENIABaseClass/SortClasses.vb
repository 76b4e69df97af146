' Supplies IComparer implementations for the non-generic sorting APIs. Two order values as
' numbers, ascending or descending, one orders ListView rows by the number in a given column, and
' one orders values as strings.
Namespace SYMENIABaseClass
Public Class SortNumberAscending
  Implements IComparer

  Public Function Compare(x As Object, y As Object) As Integer Implements IComparer.Compare
    Dim retVal As Integer
    ' Both operands go through CDbl, so numeric strings compare by value, e.g. "10" after "9". If
    ' either is NaN, no branch matches and the result stays 0.
    If CDbl(x) < CDbl(y) Then
      retVal = -1
    ElseIf CDbl(x) = CDbl(y) Then
      retVal = 0
    ElseIf CDbl(x) > CDbl(y) Then
      retVal = 1
    End If
    Return retVal
  End Function

End Class
Public Class SortNumberDescending
  Implements IComparer

  Public Function Compare(x As Object, y As Object) As Integer Implements IComparer.Compare
    Dim retVal As Integer
    ' The signs are swapped from the ascending comparer, so Compare(2, 10) returns 1.
    If CDbl(x) < CDbl(y) Then
      retVal = 1
    ElseIf CDbl(x) = CDbl(y) Then
      retVal = 0
    ElseIf CDbl(x) > CDbl(y) Then
      retVal = -1
    End If
    Return retVal
  End Function

End Class

Public Class ListViewItemSortNumberAscending
  Implements IComparer

  Private _colNum As Integer = 0

  Public Sub New(colNum As Integer)
    _colNum = colNum
  End Sub

  Public Function Compare(x As Object, y As Object) As Integer Implements IComparer.Compare
    Dim retVal As Integer
    Dim lvi1 As ListViewItem = DirectCast(x, ListViewItem)
    Dim lvi2 As ListViewItem = DirectCast(y, ListViewItem)
    Try

      ' Double.TryParse uses the current culture, so a cell such as "1,5" reads differently by
      ' locale.
      retVal = CellValue(lvi1).CompareTo(CellValue(lvi2))
    Catch ex As Exception

    End Try
    ' An exception leaves retVal at 0, so the pair counts as equal.
    Return retVal
  End Function

  Private Function CellValue(lvi As ListViewItem) As Double
    Dim d As Double
    ' Missing or unparseable cells become negative infinity, so they sort before every numeric
    ' cell and tie with each other.
    If _colNum < lvi.SubItems.Count AndAlso Double.TryParse(lvi.SubItems(_colNum).Text, d) Then
      Return d
    End If
    Return Double.NegativeInfinity
  End Function

End Class
Public Class SortStringAscending
  Implements IComparer

  Public Function Compare(x As Object, y As Object) As Integer Implements IComparer.Compare
    Dim retVal As Integer
    ' These operators follow Option Compare, so ordering is binary or case-insensitive text
    ' depending on that setting.
    If CStr(x) < CStr(y) Then
      retVal = -1
    ElseIf CStr(x) = CStr(y) Then
      retVal = 0
    ElseIf CStr(x) > CStr(y) Then
      retVal = 1
    End If
    Return retVal
  End Function

End Class
End Namespace
