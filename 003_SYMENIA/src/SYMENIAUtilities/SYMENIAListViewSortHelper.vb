Imports System.Runtime.InteropServices
Namespace SYMENIAUtilities
''' <summary>
''' Keeps a ListView sorted by the text of one column and shows the matching header arrow.
''' OnColumnClick must be called with the clicked column index for the column or direction to
''' change.
''' </summary>
Public Class SYMENIAListViewSortHelper

    Private _listView As System.Windows.Forms.ListView
    Private _sorter As New Sorter

    Public Sub New(listView As System.Windows.Forms.ListView)
        _listView = listView
        ' From here on the ListView sorts with this Sorter. Because it starts with order None,
        ' Compare returns 0 for every pair until a column is clicked.
        _listView.ListViewItemSorter = _sorter
    End Sub

    Public Sub OnColumnClick(columnIndex As Integer)
        Dim oldColumnIndex As Integer = _sorter.SortColumnIndex

        ' The sorter starts at column 0 with order None, so a first click on column 0 lands here
        ' and None flips to Ascending. A first click on column 2 takes the other branch.
        If columnIndex = oldColumnIndex Then   'Reverse sort order
            If _sorter.SortOrder = System.Windows.Forms.SortOrder.Ascending Then
                _sorter.SortOrder = System.Windows.Forms.SortOrder.Descending
            Else
                _sorter.SortOrder = System.Windows.Forms.SortOrder.Ascending
            End If

            IndicatorSetter.SetColumnSortIndicator(_listView, columnIndex, _sorter.SortOrder)
        Else   'Sort by new column 
            _sorter.SortColumnIndex = columnIndex

            _sorter.SortOrder = System.Windows.Forms.SortOrder.Ascending

            ' Clears the previous column's arrow before drawing the new one. For example,
            ' switching from column 0 to column 2 removes 0's arrow and shows an up arrow on 2.
            IndicatorSetter.SetColumnSortIndicator(_listView, oldColumnIndex, System.Windows.Forms.SortOrder.None)

            IndicatorSetter.SetColumnSortIndicator(_listView, columnIndex, _sorter.SortOrder)
        End If

        ' Re-runs the comparer over all items with the updated column and order.
        _listView.Sort()
    End Sub

    Private Class Sorter
        Implements System.Collections.IComparer

        Private _objectCompare As New System.Collections.CaseInsensitiveComparer

        Public Property SortColumnIndex() As Integer

        Public Property SortOrder() As System.Windows.Forms.SortOrder

        Public Sub New()
            SortColumnIndex = 0
            SortOrder = System.Windows.Forms.SortOrder.None
        End Sub

        ''' <summary>
        ''' Compares the sort column's text case-insensitively and negates the result for
        ''' Descending. An index past an item's subitems makes SubItems throw.
        ''' </summary>
        Public Function Compare(x As Object, y As Object) As Integer Implements System.Collections.IComparer.Compare
            Dim item1, item2 As System.Windows.Forms.ListViewItem
            Dim rtn, temp As Integer

            item1 = CType(x, System.Windows.Forms.ListViewItem)
            item2 = CType(y, System.Windows.Forms.ListViewItem)

            temp = _objectCompare.Compare(item1.SubItems(SortColumnIndex).Text, item2.SubItems(SortColumnIndex).Text)

            If SortOrder = System.Windows.Forms.SortOrder.Ascending Then
                rtn = temp
            ElseIf SortOrder = System.Windows.Forms.SortOrder.Descending Then
                rtn = -temp
            Else
                rtn = 0
            End If

            Return rtn
        End Function
    End Class

    Public Class IndicatorSetter

        '-From CommCtrl.h
        Private Const LVCF_FMT As Integer = &H1

        Private Const HDF_SORTUP As Integer = &H400
        Private Const HDF_SORTDOWN As Integer = &H200

        Private Const LVM_GETCOLUMN As Integer = &H1000 + 95
        Private Const LVM_SETCOLUMN As Integer = &H1000 + 96

        <StructLayout(LayoutKind.Sequential, Pack:=8, CharSet:=CharSet.Auto)> _
        Private Structure LVCOLUMN
            Public mask As Integer
            Public fmt As Integer
            Public cx As Integer
            Public pszText As IntPtr
            Public cchTextMax As Integer
            Public iSubItem As Integer
            Public iImage As Integer
            Public iOrder As Integer
        End Structure

        <Runtime.InteropServices.DllImport("User32", CharSet:=Runtime.InteropServices.CharSet.Auto)> _
        Private Shared Function SendMessage(ByVal hWnd As IntPtr, ByVal msg As Integer, ByVal wParam As Integer, ByRef lParam As LVCOLUMN) As IntPtr
        End Function


        ''' <summary>
        ''' Reads the column's format flags, clears both arrow bits and writes them back. For
        ''' Ascending or Descending it then sets the matching arrow and writes again; for None it
        ''' stops after clearing.
        ''' </summary>
        Public Shared Sub SetColumnSortIndicator(lv As System.Windows.Forms.ListView, column As Integer, sortDirection As System.Windows.Forms.SortOrder)
            Dim Col As LVCOLUMN

            ' Only the format field is requested and written, so the column's width, text and
            ' image stay unchanged.
            Col.mask = LVCF_FMT

            SendMessage(lv.Handle, LVM_GETCOLUMN, column, Col)

            ' Masks off both arrow bits and keeps the alignment and other format bits.
            Col.fmt = Col.fmt And (Not HDF_SORTDOWN) And (Not HDF_SORTUP)
            SendMessage(lv.Handle, LVM_SETCOLUMN, column, Col)

            Dim indicator As Integer
            Select Case sortDirection
                Case System.Windows.Forms.SortOrder.None
                    Exit Sub

                Case System.Windows.Forms.SortOrder.Ascending
                    indicator = HDF_SORTUP

                ' Any order other than None or Ascending gets the down arrow.
                Case Else
                    indicator = HDF_SORTDOWN
            End Select

            Col.fmt = Col.fmt Or indicator
            SendMessage(lv.Handle, LVM_SETCOLUMN, column, Col)
        End Sub


    End Class
End Class
End Namespace
