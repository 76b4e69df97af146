Imports System.Globalization
Imports System.IO
Imports System.Text.RegularExpressions
Imports System.Threading
Imports SYMENIA.CalroTec
Imports SYMENIA.CalroTec.Algorithms
Imports SYMENIA.CalroTec.Geometry
Imports SYMENIA.SYMENIAEntities
Imports SYMENIA.SYMENIAUtilities
Imports SYMENIA.SYMENIAUtilities.Algorithms

Namespace SYMENIAUtilities
    ''' <summary>
    ''' Shared helpers for grid setup, row deletion, clipboard copy and clipboard paste. The two
    ''' StringBuilders are shared by every copy method and by RemoveDuplicates, and each call clears
    ''' them first, so calls must not overlap. The clipboard calls need the single-threaded
    ''' apartment UI thread that Windows Forms requires.
    ''' </summary>
    Public Class SYMENIADataGridView


        ''' <summary>
        ''' For Tabbed Text when Copy - see HandleCopy Functions
        ''' </summary>
        ''' <remarks></remarks>
        Private Shared _myTabText As New Text.StringBuilder()

        ''' <summary>
        ''' For CSV Text when Copy - see HandleCopy Functions
        ''' </summary>
        ''' <remarks></remarks>
        Private Shared _myCSVText As New Text.StringBuilder()

#Region "DataGridView Formatting"
        ''' <summary>
        ''' Column Header 1 Owner
        ''' </summary>
        ''' <param name="DataGridView1">the Interactive GridView1</param>
        ''' <param name="blnAllowToAddRows">Set true to show a blank row at the end of the data table. This allows a user to enter new data a row at a time.
        ''' Otherwise set to false to disable the blank row at the end and block additions</param>
        ''' <param name="blnReadOnly_0"></param>
        ''' <param name="strColumnHeader_0">the name of the data column</param>
        ''' <param name="sortMode_0">For the alphabetical or numerical display of data values in the column
        ''' vbScriptHost.Automatic then displayed in the natural order that the data are added to the datatable
        ''' Or vbScriptHost.Programmatic indicating that the data will be added to the table somewhere else in the code</param>
        ''' <param name="dataType_0">The type of numerical data allowed in the column
        ''' comma delimited data, not so important in this routine where one column is thought of as data and second column is for spacing</param>
        ''' <param name="strColumnFormat_0">display with  nnn decimal points with scientific exponent representation if needed</param>
        ''' <remarks></remarks>
        Public Shared Sub Format_DataGridView1(ByVal DataGridView1 As DataGridView,
                                               ByVal blnAllowToAddRows As Boolean,
                                               ByVal blnReadOnly_0 As Boolean,
                                               ByVal strColumnHeader_0 As String,
                                               ByVal sortMode_0 As DataGridViewColumnSortMode,
                                               ByVal dataType_0 As System.Type,
                                               ByVal strColumnFormat_0 As String)

            'Display error symbols And error text message if a row of data does not validate
            DataGridView1.ShowRowErrors = True
            ' Thin column for the row header
            DataGridView1.RowHeadersWidth = 40

            ' Setting this property to False prevents users from adding rows to the grid.
            DataGridView1.AllowUserToAddRows = blnAllowToAddRows

            ' 'Copy' does not include the column headers but includes the row headers
            DataGridView1.ClipboardCopyMode = DataGridViewClipboardCopyMode.EnableWithoutHeaderText

            '***The Following Statements control how data are loaded in the table

            'columns: 0=x; 1=? Freqency
            DataGridView1.Columns(0).HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
            ' The grid must already have column 0, otherwise the indexer throws
            ' ArgumentOutOfRangeException.
            DataGridView1.Columns(0).ReadOnly = blnReadOnly_0
            DataGridView1.Columns(0).HeaderText = strColumnHeader_0
            DataGridView1.Columns(0).SortMode = sortMode_0
            ' ValueType decides the type that an edited cell value is parsed into. Format only
            ' changes how values are shown, not what is stored.
            DataGridView1.Columns(0).ValueType = dataType_0 'single'integer
            'display with  nnn decimal points with scientific exponent representation if needed
            DataGridView1.Columns(0).DefaultCellStyle.Format = strColumnFormat_0
            DataGridView1.Columns(0).DefaultCellStyle.Alignment = DataGridViewContentAlignment.BottomCenter

        End Sub

        ''' <summary>
        '''  Column Header 2 Owner
        ''' </summary>
        ''' <param name="DataGridView1">the Interactive GridView1</param>
        ''' <param name="blnAllowToAddRows">Set true to show a blank row at the end of the data table. This allows a user to enter new data a row at a time.
        ''' Otherwise set to false to disable the blank row at the end and block additions</param>
        ''' <param name="blnReadOnly_0">true (default) means column data can only be read. Otherwise thru code, columns can be written with data</param>
        ''' <param name="blnReadOnly_1">true (default) means column data can only be read. Otherwise thru code, columns can be written with data</param>
        ''' <param name="strColumnHeader_0">the name of the first data column, FORMSPACE for graph</param>
        ''' <param name="strColumnHeader_1">the name of the second data column, system frequencies for graph</param>
        ''' <param name="sortMode_0">For the alphabetical or numerical display of data values in the column
        ''' vbScriptHost.Automatic then displayed in the natural order that the data are added to the datatable
        ''' Or vbScriptHost.Programmatic indicating that the data will be added to the table somewhere else in the code</param>
        ''' <param name="sortMode_1">For the alphabetical or numerical display of data values in the column
        ''' vbScriptHost.Automatic then displayed in the natural order that the data are added to the datatable
        ''' Or vbScriptHost.Programmatic indicating that the data will be added to the table somewhere else in the code</param>
        ''' <param name="dataType_0">'single- the numerical data allowed in the 1st column
        ''' comma delimited data or plain number noting that ',' or '.' may be used for the decimal point, depending on the region setting</param>
        ''' <param name="dataType_1">'single, the numerical data allowed in the 2nd column
        ''' comma delimited data or plain number noting that ',' or '.' may be used for the decimal point, depending on the region setting</param>
        ''' <param name="strColumnFormat_0">Format of data in the 1st column with or without a suffix * of numeric values for the 1st column
        ''' display with  nnn decimal points with scientific exponent representation if needed</param>
        ''' <param name="strColumnFormat_1">Format of data in the 2nd column with or without a suffix * of numeric values for the second column
        ''' display with  nnn decimal points with scientific exponent representation if needed</param>
        ''' <remarks></remarks>
        Public Shared Sub Format_DataGridView(ByVal DataGridView1 As DataGridView,
                                              ByVal blnAllowToAddRows As Boolean,
                                              ByVal blnReadOnly_0 As Boolean,
                                              ByVal blnReadOnly_1 As Boolean,
                                              ByVal strColumnHeader_0 As String,
                                              ByVal strColumnHeader_1 As String,
                                              ByVal sortMode_0 As DataGridViewColumnSortMode,
                                              ByVal sortMode_1 As DataGridViewColumnSortMode,
                                              ByVal dataType_0 As System.Type,
                                              ByVal dataType_1 As System.Type,
                                              ByVal strColumnFormat_0 As String,
                                              ByVal strColumnFormat_1 As String)

            'Display error symbols And error text message if a row of data does not validate
            DataGridView1.ShowRowErrors = True
            ' Thin column for the row header
            DataGridView1.RowHeadersWidth = 40

            ' Setting this property to False prevents users from adding rows to the grid.
            DataGridView1.AllowUserToAddRows = blnAllowToAddRows

            ' 'Copy' does not include the column headers but includes the row headers
            DataGridView1.ClipboardCopyMode = DataGridViewClipboardCopyMode.EnableWithoutHeaderText

            '***The Following Statements control how data are loaded in the table

            'columns: 0=x; 1=? Freqency
            DataGridView1.Columns(0).HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
            ' The grid must already have at least two columns.
            DataGridView1.Columns(1).HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
            DataGridView1.Columns(0).ReadOnly = blnReadOnly_0
            DataGridView1.Columns(1).ReadOnly = blnReadOnly_1
            DataGridView1.Columns(0).HeaderText = strColumnHeader_0
            DataGridView1.Columns(1).HeaderText = strColumnHeader_1
            DataGridView1.Columns(0).SortMode = sortMode_0
            DataGridView1.Columns(1).SortMode = sortMode_1
            DataGridView1.Columns(0).ValueType = dataType_0 'single'integer
            DataGridView1.Columns(1).ValueType = dataType_1 'single'integer
            'display with  nnn decimal points with scientific exponent representation if needed
            DataGridView1.Columns(0).DefaultCellStyle.Format = strColumnFormat_0
            DataGridView1.Columns(1).DefaultCellStyle.Format = strColumnFormat_1
            DataGridView1.Columns(0).DefaultCellStyle.Alignment = DataGridViewContentAlignment.BottomCenter
            DataGridView1.Columns(1).DefaultCellStyle.Alignment = DataGridViewContentAlignment.BottomCenter

        End Sub
        ''' <summary>
        ''' Column Header Formatting for 3 Owner
        ''' </summary>
        ''' <param name="DataGridView1"></param>
        ''' <param name="blnAllowToAddRows"></param>
        ''' <param name="blnReadOnly"></param>
        ''' <param name="strColumnHeader_0"></param>
        ''' <param name="strColumnHeader_1"></param>
        ''' <param name="strColumnHeader_2"></param>
        ''' <param name="sortMode"></param>
        ''' <param name="dataType"></param>
        ''' <param name="strColumnFormat"></param>
        ''' <remarks></remarks>
        Public Shared Sub Format_DataGridView_3(ByVal DataGridView1 As DataGridView,
                                                ByVal blnAllowToAddRows As Boolean,
                                                ByVal blnReadOnly As Boolean,
                                                ByVal strColumnHeader_0 As String,
                                                ByVal strColumnHeader_1 As String,
                                                ByVal strColumnHeader_2 As String,
                                                ByVal sortMode As DataGridViewColumnSortMode,
                                                ByVal dataType As System.Type,
                                                ByVal strColumnFormat As String)
            'Display error symbols And error text message if a row of data does not validate
            DataGridView1.ShowRowErrors = True
            ' Thin column for the row header
            DataGridView1.RowHeadersWidth = 40

            ' Setting this property to False prevents users from adding rows to the grid.
            DataGridView1.AllowUserToAddRows = blnAllowToAddRows

            ' 'Copy' does not include the column headers but includes the row headers
            DataGridView1.ClipboardCopyMode = DataGridViewClipboardCopyMode.EnableWithoutHeaderText

            '***The Following Statements control how data are loaded in the table

            'columns: 0=x; 1=? Freqency
            'This setting means, don't allow data entry into column 0. (Data already comes from asc file)
            'this makes the column's default display background gray
            'The user could copy but not paste into these columns
            'or those setting could be made programically at run time
            DataGridView1.Columns(0).ReadOnly = blnReadOnly
            ' The grid must already have at least three columns.
            DataGridView1.Columns(1).ReadOnly = blnReadOnly
            DataGridView1.Columns(2).ReadOnly = blnReadOnly

            DataGridView1.Columns(0).HeaderText = strColumnHeader_0
            DataGridView1.Columns(1).HeaderText = strColumnHeader_1
            DataGridView1.Columns(2).HeaderText = strColumnHeader_2

            DataGridView1.Columns(0).SortMode = sortMode
            DataGridView1.Columns(1).SortMode = sortMode
            DataGridView1.Columns(2).SortMode = sortMode
            DataGridView1.Columns(0).ValueType = dataType
            DataGridView1.Columns(1).ValueType = dataType
            DataGridView1.Columns(2).ValueType = dataType
            DataGridView1.Columns(0).DefaultCellStyle.Format = strColumnFormat
            DataGridView1.Columns(1).DefaultCellStyle.Format = strColumnFormat
            DataGridView1.Columns(2).DefaultCellStyle.Format = strColumnFormat
            DataGridView1.Columns(0).DefaultCellStyle.Alignment = DataGridViewContentAlignment.BottomCenter
            DataGridView1.Columns(1).DefaultCellStyle.Alignment = DataGridViewContentAlignment.BottomCenter
            DataGridView1.Columns(2).DefaultCellStyle.Alignment = DataGridViewContentAlignment.BottomCenter

        End Sub

        ''' <summary>
        ''' Column Header Formatting for 4 Owner
        ''' </summary>
        ''' <param name="DataGridView1"></param>
        ''' <param name="blnAllowToAddRows"></param>
        ''' <param name="blnReadOnly"></param>
        ''' <param name="strColumnHeader_0"></param>
        ''' <param name="strColumnHeader_1"></param>
        ''' <param name="strColumnHeader_2"></param>
        ''' <param name="strColumnHeader_3"></param>
        ''' <param name="sortMode"></param>
        ''' <param name="dataType"></param>
        ''' <param name="strColumnFormat"></param>
        ''' <remarks></remarks>
        Public Shared Sub Format_DataGridView_4(ByVal DataGridView1 As DataGridView,
                                                ByVal blnAllowToAddRows As Boolean,
                                                ByVal blnReadOnly As Boolean,
                                                ByVal strColumnHeader_0 As String,
                                                ByVal strColumnHeader_1 As String,
                                                ByVal strColumnHeader_2 As String,
                                                ByVal strColumnHeader_3 As String,
                                                ByVal sortMode As DataGridViewColumnSortMode,
                                                ByVal dataType As System.Type,
                                                ByVal strColumnFormat As String)
            'Display error symbols And error text message if a row of data does not validate
            DataGridView1.ShowRowErrors = True
            ' Thin column for the row header
            DataGridView1.RowHeadersWidth = 40

            ' Setting this property to False prevents users from adding rows to the grid.
            DataGridView1.AllowUserToAddRows = blnAllowToAddRows

            ' 'Copy' does not include the column headers but includes the row headers
            DataGridView1.ClipboardCopyMode = DataGridViewClipboardCopyMode.EnableWithoutHeaderText

            '***The Following Statements control how data are loaded in the table

            'columns: 0=x; 1=? Freqency
            'This setting means, don't allow data entry into column 0. (Data already comes from asc file)
            'this makes the column's default display background gray
            'The user could copy but not paste into these columns
            'or those setting could be made programically at run time
            DataGridView1.Columns(0).ReadOnly = blnReadOnly
            ' The grid must already have at least four columns.
            DataGridView1.Columns(1).ReadOnly = blnReadOnly
            DataGridView1.Columns(2).ReadOnly = blnReadOnly
            DataGridView1.Columns(3).ReadOnly = blnReadOnly

            DataGridView1.Columns(0).HeaderText = strColumnHeader_0
            DataGridView1.Columns(1).HeaderText = strColumnHeader_1
            DataGridView1.Columns(2).HeaderText = strColumnHeader_2
            DataGridView1.Columns(3).HeaderText = strColumnHeader_3

            DataGridView1.Columns(0).SortMode = sortMode
            DataGridView1.Columns(1).SortMode = sortMode
            DataGridView1.Columns(2).SortMode = sortMode
            DataGridView1.Columns(3).SortMode = sortMode
            DataGridView1.Columns(0).ValueType = dataType
            DataGridView1.Columns(1).ValueType = dataType
            DataGridView1.Columns(2).ValueType = dataType
            DataGridView1.Columns(3).ValueType = dataType
            DataGridView1.Columns(0).DefaultCellStyle.Format = strColumnFormat
            DataGridView1.Columns(1).DefaultCellStyle.Format = strColumnFormat
            DataGridView1.Columns(2).DefaultCellStyle.Format = strColumnFormat
            DataGridView1.Columns(3).DefaultCellStyle.Format = strColumnFormat

            DataGridView1.Columns(0).DefaultCellStyle.Alignment = DataGridViewContentAlignment.BottomCenter
            DataGridView1.Columns(1).DefaultCellStyle.Alignment = DataGridViewContentAlignment.BottomCenter
            DataGridView1.Columns(2).DefaultCellStyle.Alignment = DataGridViewContentAlignment.BottomCenter
            DataGridView1.Columns(3).DefaultCellStyle.Alignment = DataGridViewContentAlignment.BottomCenter

        End Sub
        ''' <summary>
        ''' Column Header Formatting for 5 Owner
        ''' </summary>
        ''' <param name="DataGridView1"></param>
        ''' <param name="blnAllowToAddRows"></param>
        ''' <param name="blnReadOnly"></param>
        ''' <param name="strColumnHeader_0"></param>
        ''' <param name="strColumnHeader_1"></param>
        ''' <param name="strColumnHeader_2"></param>
        ''' <param name="strColumnHeader_3"></param>
        ''' <param name="strColumnHeader_4"></param>
        ''' <param name="sortMode"></param>
        ''' <param name="dataType"></param>
        ''' <param name="strColumnFormat"></param>
        ''' <remarks></remarks>
        Public Shared Sub Format_DataGridView_5(ByVal DataGridView1 As DataGridView,
                                                ByVal blnAllowToAddRows As Boolean,
                                                ByVal blnReadOnly As Boolean,
                                                ByVal strColumnHeader_0 As String,
                                                ByVal strColumnHeader_1 As String,
                                                ByVal strColumnHeader_2 As String,
                                                ByVal strColumnHeader_3 As String,
                                                ByVal strColumnHeader_4 As String,
                                                ByVal sortMode As DataGridViewColumnSortMode,
                                                ByVal dataType As System.Type,
                                                ByVal strColumnFormat As String)
            'Display error symbols And error text message if a row of data does not validate
            DataGridView1.ShowRowErrors = True
            ' Thin column for the row header
            DataGridView1.RowHeadersWidth = 40

            ' Setting this property to False prevents users from adding rows to the grid.
            DataGridView1.AllowUserToAddRows = blnAllowToAddRows

            ' 'Copy' does not include the column headers but includes the row headers
            DataGridView1.ClipboardCopyMode = DataGridViewClipboardCopyMode.EnableWithoutHeaderText

            '***The Following Statements control how data are loaded in the table

            'columns: 0=x; 1=? Freqency
            'This setting means, don't allow data entry into column 0. (Data already comes from asc file)
            'this makes the column's default display background gray
            'The user could copy but not paste into these columns
            'or those setting could be made programically at run time
            DataGridView1.Columns(0).ReadOnly = blnReadOnly
            ' The grid must already have at least five columns.
            DataGridView1.Columns(1).ReadOnly = blnReadOnly
            DataGridView1.Columns(2).ReadOnly = blnReadOnly
            DataGridView1.Columns(3).ReadOnly = blnReadOnly
            DataGridView1.Columns(4).ReadOnly = blnReadOnly

            DataGridView1.Columns(0).HeaderText = strColumnHeader_0
            DataGridView1.Columns(1).HeaderText = strColumnHeader_1
            DataGridView1.Columns(2).HeaderText = strColumnHeader_2
            DataGridView1.Columns(3).HeaderText = strColumnHeader_3
            DataGridView1.Columns(4).HeaderText = strColumnHeader_4

            DataGridView1.Columns(0).SortMode = sortMode
            DataGridView1.Columns(1).SortMode = sortMode
            DataGridView1.Columns(2).SortMode = sortMode
            DataGridView1.Columns(3).SortMode = sortMode
            DataGridView1.Columns(4).SortMode = sortMode
            DataGridView1.Columns(0).ValueType = dataType
            DataGridView1.Columns(1).ValueType = dataType
            DataGridView1.Columns(2).ValueType = dataType
            DataGridView1.Columns(3).ValueType = dataType
            DataGridView1.Columns(4).ValueType = dataType
            DataGridView1.Columns(0).DefaultCellStyle.Format = strColumnFormat
            DataGridView1.Columns(1).DefaultCellStyle.Format = strColumnFormat
            DataGridView1.Columns(2).DefaultCellStyle.Format = strColumnFormat
            DataGridView1.Columns(3).DefaultCellStyle.Format = strColumnFormat
            DataGridView1.Columns(4).DefaultCellStyle.Format = strColumnFormat

            DataGridView1.Columns(0).DefaultCellStyle.Alignment = DataGridViewContentAlignment.BottomCenter
            DataGridView1.Columns(1).DefaultCellStyle.Alignment = DataGridViewContentAlignment.BottomCenter
            DataGridView1.Columns(2).DefaultCellStyle.Alignment = DataGridViewContentAlignment.BottomCenter
            DataGridView1.Columns(3).DefaultCellStyle.Alignment = DataGridViewContentAlignment.BottomCenter
            DataGridView1.Columns(4).DefaultCellStyle.Alignment = DataGridViewContentAlignment.BottomCenter
        End Sub
#End Region

        ''' <summary>
        ''' based on the Selection here due with delete Rows from DataGridViewRowCollection
        ''' </summary>
        ''' <param name="DataGridView1"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Shared Function HandleDeleteRows(ByVal DataGridView1 As DataGridView) As Boolean
            ' Asks for confirmation and then deletes the selected rows. In CellSelect mode
            ' SelectedRows stays empty, so rows are found through their selected cells instead.
            ' Returns True only when rows were removed. A No answer, an empty selection or an
            ' exception gives False, and the exception text is shown first.
            Dim selectedRowCount As Integer

            Try
                If DataGridView1.SelectionMode = DataGridViewSelectionMode.CellSelect Then
                    Return HandleDeleteRowsWithSelectedCell(DataGridView1)
                End If

                selectedRowCount = DataGridView1.Rows.GetRowCount(DataGridViewElementStates.Selected)
                Dim i As Integer
                If selectedRowCount > 0 Then
                    If MessageBox.Show(GlobalSettings.Language.Translate("ConfirmDeletion"), GlobalSettings.Language.Translate("TR_Delete"), MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
                        Dim RowsToDeleteLst As New List(Of Integer)
                        For i = 0 To selectedRowCount - 1
                            ' The new row can be selected together with data rows. It is left out
                            ' here so it is never passed for deletion.
                            If Not DataGridView1.SelectedRows(i).IsNewRow Then
                                RowsToDeleteLst.Add(DataGridView1.SelectedRows(i).Index)
                            End If
                        Next i
                        ' SelectedRows is not ordered by row index, and the merge in
                        ' HandleDeleteRowsWithSelected needs ascending indexes.
                        RowsToDeleteLst.Sort()

                        Return HandleDeleteRowsWithSelected(DataGridView1, RowsToDeleteLst)
                    End If
                End If
            Catch ex As Exception
                MessageBox.Show(ex.ToString(), GlobalSettings.Language.Translate("TR_Delete"), MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try
        End Function

        ''' <summary>
        ''' based on the Selection here due with delete Rows from DataGridViewRowCollection
        ''' </summary>
        ''' <param name="DataGridView1"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Shared Function HandleDeleteRowsWithSelectedCell(ByVal DataGridView1 As DataGridView) As Boolean
            ' Deletes every row that has at least one selected cell, after confirmation. The index
            ' list from GetDataGridViewSelectedRowIndexLst is already sorted and free of
            ' duplicates, as HandleDeleteRowsWithSelected requires. Returns False on a No answer,
            ' on an empty selection, or after an exception has been shown.
            Dim selectedRowIndexesLst As New List(Of Integer)
            Try
                selectedRowIndexesLst = GetDataGridViewSelectedRowIndexLst(DataGridView1)
                If selectedRowIndexesLst.Count > 0 Then
                    If MessageBox.Show(GlobalSettings.Language.Translate("ConfirmDeletion"), GlobalSettings.Language.Translate("TR_Delete"), MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
                        If HandleDeleteRowsWithSelected(DataGridView1, selectedRowIndexesLst) Then Return True
                    End If
                End If
            Catch ex As Exception
                MessageBox.Show(ex.ToString(), GlobalSettings.Language.Translate("TR_Delete"), MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try
        End Function

        ''' <summary>
        ''' Rebuilds the grid instead of removing rows one at a time. Every row is copied out, the
        ''' collection is cleared, and each row whose index is not in SelectedIndexLst is added back
        ''' in its old order. The list is walked in step with the row index, so it must be sorted
        ''' ascending, hold no duplicates, and hold only indexes below the row count. A duplicate
        ''' entry makes the walk drop the row after the intended one, and an index past the end
        ''' pushes the row pointer beyond the array. Example: rows 0 to 4 with the list {1, 3} put
        ''' back rows 0, 2 and 4. The same row objects are re-added, so their cell values, styles
        ''' and tags survive. RowsRemoved still fires for every row and RowsAdded for every kept
        ''' one. Rows.Clear throws InvalidOperationException on a data-bound grid. Any exception is
        ''' shown and the result is False, and an exception after Clear leaves only the rows added
        ''' so far.
        ''' </summary>
        Public Shared Function HandleDeleteRowsWithSelected(ByVal DataGridView1 As DataGridView, ByVal SelectedIndexLst As List(Of Integer)) As Boolean
            Try

                'copy all datagridview rows to array. in order to delete selected rows
                Dim rows As DataGridViewRow() = New DataGridViewRow(DataGridView1.Rows.Count - 1) {}
                ' CopyTo includes the uncommitted new row when AllowUserToAddRows is True, and the
                ' array is sized from Rows.Count so it has a slot for that row.
                DataGridView1.Rows.CopyTo(rows, 0)
                'get an extra empty row after copy, now remove it from the array
                If DataGridView1.Rows(DataGridView1.Rows.Count - 1).IsNewRow Then
                    rows(rows.Length - 1) = Nothing
                End If

                'remove all rows
                DataGridView1.Rows.Clear()

                'add rows that remained
                Dim i As Integer = 0
                Dim J As Integer = 0
                'not processed yet and more choices exist
                While i < rows.Length OrElse J < SelectedIndexLst.Count
                    'if choices is empty or not reach the next item in choices
                    If J >= SelectedIndexLst.Count OrElse i < SelectedIndexLst(J) Then
                        If rows(i) IsNot Nothing Then
                            DataGridView1.Rows.Add(rows(i))
                        End If
                        i += 1
                    Else
                        i += 1
                        J += 1
                    End If
                End While

                Return True
            Catch ex As Exception
                MessageBox.Show(ex.ToString(), GlobalSettings.Language.Translate("TR_Delete"), MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try
        End Function

        ''' <summary>
        ''' Copy Water Table String To Clipboard
        ''' </summary>
        ''' <param name="dataSource"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Shared Function HandleCopyWaterTable(ByVal dataSource As List(Of List(Of String))) As Boolean
            ' Puts the string table on the clipboard twice: tab-separated as Unicode text, and
            ' joined by the CSV separator as a UTF-8 stream. Cells are written as given, with no
            ' quoting, so a cell holding a tab, a separator or a line break shifts the columns
            ' when pasted. The CSV separator is the current culture's ListSeparator: ","
            ' under en-US and ";" under de-DE. An empty table leaves the text empty, and
            ' DataObject.SetText throws for an empty string. Clipboard errors propagate to the
            ' caller.
            Dim hasGroupSeparator As String = Threading.Thread.CurrentThread.CurrentCulture.TextInfo.ListSeparator

            'Used for Speed
            _myTabText.Length = 0
            _myCSVText.Length = 0

            For I = 0 To dataSource.Count - 1
                For J = 0 To dataSource(I).Count - 1
                    If J > 0 Then _myTabText.Append(vbTab)
                    'Remove the following lines if delimited by comma is not desired when pasting into the clipboard
                    If J > 0 Then _myCSVText.Append(hasGroupSeparator)

                    _myTabText.Append(dataSource(I)(J))
                    _myCSVText.Append(dataSource(I)(J))
                Next J
                _myTabText.AppendLine()
                _myCSVText.AppendLine()
            Next I

            ' Put the tab-delimited text onto the clipboard
            Clipboard.Clear()

            Dim d As New DataObject()
            d.SetText(_myTabText.ToString())

            ' Place the comma-delimited text onto the clipboard.
            Dim byteCSVText As Byte() = Text.Encoding.UTF8.GetBytes(_myCSVText.ToString)
            ' The CSV is stored as a stream of UTF-8 bytes without a byte order mark, not as a
            ' string. Pasting it back here takes the stream branch in HandlePaste_1.
            Dim inMemoryCSVStream As New MemoryStream(byteCSVText)
            d.SetData(DataFormats.CommaSeparatedValue, inMemoryCSVStream)
            ' SetDataObject without the copy flag keeps the data on the clipboard only while this
            ' process runs.
            Clipboard.SetDataObject(d)

            Return True
        End Function

        ''' <summary>
        ''' The user enters their 2 data values in the data table as OPs
        ''' They then click the Copy button to copy data to the HandleCopy Function.
        ''' With their mouse they paste from the clipboard into a spreadsheet and then Save As *.csv (spreadsheet) file
        ''' It needs to have a text column with a name so click in the upper left of the table (tan rectangle)
        ''' This selects the data in a tabulated form
        ''' Ctrl-c, to copy
        ''' Paste into an open spreadsheet giving the x, y columns headers
        ''' Save spreadsheet file
        ''' In a text editor, sweep out the " characters and any header
        ''' print to a text file
        ''' Finally deal with the file in AutoCAD path writing below
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Shared Function HandleCopy(ByVal dataSource As ArrayList, ByVal name As String) As Boolean
            ' Writes name alone on the first line, then one line per inner ArrayList. Each cell
            ' goes through CType to Single, so it must be a number or a numeric string, otherwise
            ' InvalidCastException reaches the caller. Values are cut to Single precision, so
            ' 0.123456789 is written as 0.1234568. Decimal marks follow the current culture.
            Dim hasGroupSeparator As String = Threading.Thread.CurrentThread.CurrentCulture.TextInfo.ListSeparator

            Dim d1 As ArrayList

            'Used for Speed
            _myTabText.Length = 0
            _myCSVText.Length = 0

            _myTabText.Append(name)
            _myCSVText.Append(name)
            _myTabText.AppendLine()
            _myCSVText.AppendLine()
            Dim I As Integer
            For I = 0 To dataSource.Count - 1
                ' Every item of dataSource must itself be an ArrayList, because this assignment
                ' casts it.
                d1 = dataSource.Item(I)
                Dim J As Integer
                For J = 0 To d1.Count - 1
                    If J > 0 Then _myTabText.Append(vbTab)
                    'Remove the following lines if delimited by comma is not desired when pasting into the clipboard
                    If J > 0 Then _myCSVText.Append(hasGroupSeparator)

                    _myTabText.Append(CType(d1.Item(J), Single))
                    _myCSVText.Append(CType(d1.Item(J), Single))
                Next J
                _myTabText.AppendLine()
                _myCSVText.AppendLine()
            Next I


            ' Put the tab-delimited text onto the clipboard
            Clipboard.Clear()

            Dim d As New DataObject()
            d.SetText(_myTabText.ToString())

            ' Place the comma-delimited text onto the clipboard.
            Dim byteCSVText As Byte() = Text.Encoding.UTF8.GetBytes(_myCSVText.ToString)
            Dim inMemoryCSVStream As New MemoryStream(byteCSVText)
            d.SetData(DataFormats.CommaSeparatedValue, inMemoryCSVStream)
            Clipboard.SetDataObject(d)

            Return True
        End Function
        ''' <summary>
        ''' The user enters their 2 data values in the data table as OPs
        ''' They then click the Copy button to copy data to the HandleCopy Function.
        ''' With their mouse they paste from the clipboard into a spreadsheet and then Save As *.csv (spreadsheet) file
        ''' It needs to have a text column with a name so click in the upper left of the table (tan rectangle)
        ''' This selects the data in a tabulated form
        ''' Ctrl-c, to copy
        ''' Paste into an open spreadsheet giving the x, y columns headers
        ''' Save spreadsheet file
        ''' In a text editor, sweep out the " characters and any header
        ''' print to a text file
        ''' Finally deal with the file in AutoCAD path writing below
        ''' </summary>
        ''' <param name="dataSource"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Shared Function HandleCopy(ByVal dataSource As Single(,), ByVal para1() As Single, para2() As Single, strPropName1 As String, strPropName2 As String) As Boolean
            ' Writes a two-way table. The first line is "FOS" and strPropName1. The second line is
            ' strPropName2 followed by every para1 value. Each further line starts with one para2
            ' value followed by dataSource(i, j) for every para1 index i. dataSource is indexed as
            ' (para1 index, para2 index), so its first dimension must cover para1 and its second
            ' must cover para2. Example, with | standing for the separator: para1 {1, 2} and para2
            ' {10} give the lines FOS|P1, then P2|1|2, then 10|d(0,0)|d(1,0).
            Dim hasGroupSeparator As String = Threading.Thread.CurrentThread.CurrentCulture.TextInfo.ListSeparator

            'Used for Speed
            _myTabText.Length = 0
            _myCSVText.Length = 0

            _myTabText.Append("FOS")
            _myCSVText.Append("FOS")
            _myTabText.Append(vbTab)
            _myCSVText.Append(hasGroupSeparator)

            _myTabText.Append(strPropName1)
            _myCSVText.Append(strPropName1)
            _myTabText.AppendLine()
            _myCSVText.AppendLine()

            _myTabText.Append(strPropName2)
            _myCSVText.Append(strPropName2)

            For i = 0 To para1.Length - 1
                _myTabText.Append(vbTab)
                'Remove the following lines if delimited by comma is not desired when pasting into the clipboard
                _myCSVText.Append(hasGroupSeparator)
                _myTabText.Append(para1(i))
                _myCSVText.Append(para1(i))
            Next
            _myTabText.AppendLine()
            _myCSVText.AppendLine()

            For j = 0 To para2.Length - 1
                _myTabText.Append(para2(j))
                _myCSVText.Append(para2(j))
                For i = 0 To para1.Length - 1
                    _myTabText.Append(vbTab)
                    'Remove the following lines if delimited by comma is not desired when pasting into the clipboard
                    _myCSVText.Append(hasGroupSeparator)
                    _myTabText.Append(dataSource(i, j))
                    _myCSVText.Append(dataSource(i, j))
                Next
                _myTabText.AppendLine()
                _myCSVText.AppendLine()
            Next

            ' Put the tab-delimited text onto the clipboard
            Clipboard.Clear()

            Dim d As New DataObject()
            d.SetText(_myTabText.ToString())

            ' Place the comma-delimited text onto the clipboard.
            Dim byteCSVText As Byte() = Text.Encoding.UTF8.GetBytes(_myCSVText.ToString)
            Dim inMemoryCSVStream As New MemoryStream(byteCSVText)
            d.SetData(DataFormats.CommaSeparatedValue, inMemoryCSVStream)
            Clipboard.SetDataObject(d)

            Return True
        End Function

        ''' <summary>
        ''' Copy Chart Data to Clipboard without Header Information - bug#3456
        ''' </summary>
        ''' <param name="theChartData"></param>
        ''' <param name="theChartTemplate"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Shared Function HandleCopy(ByVal theChartData As SVSFEModels.SYMENIAGraphDataD,
                                          ByVal theChartTemplate As View.SYMENIAGraphTemplate,
                                          Optional ByVal OnlySelectedDataSeries As Boolean = False) As Boolean
            ' Copies chart series as columns, with two cells per included series (X and Y) in 2D
            ' and three (X, Y and Z) otherwise. The header line has an empty cell and the series
            ' label for each included series. Values stay Double here rather than being cut to
            ' Single. Returns False when either argument is Nothing.
            If theChartData Is Nothing OrElse theChartTemplate Is Nothing Then Return False

            Dim hasGroupSeparator As String = Threading.Thread.CurrentThread.CurrentCulture.TextInfo.ListSeparator

            Dim I As Integer
            Dim J As Integer
            Dim hasMoreData As Boolean
            Dim lineIndex As Integer

            J = 0
            'Used for Speed
            _myTabText.Length = 0
            _myCSVText.Length = 0
            'do not add the extra Tab and column separator because the name is not included
            For I = 0 To theChartData.SeriesCount - 1
                ' When OnlySelectedDataSeries is False, seriesLabelVisibles is never read. When it
                ' is True, seriesLabelVisibles needs an entry for every series.
                If (OnlySelectedDataSeries AndAlso theChartTemplate.seriesLabelVisibles(I)) OrElse Not OnlySelectedDataSeries Then
                    If J > 0 Then _myTabText.Append(vbTab)
                    'Remove the following lines if delimited by comma is not desired when pasting into the clipboard
                    If J > 0 Then _myCSVText.Append(hasGroupSeparator)

                    _myTabText.Append("")
                    _myCSVText.Append("")
                    _myTabText.Append(vbTab)
                    _myCSVText.Append(hasGroupSeparator)
                    _myTabText.Append(theChartData.GetASeriesLabel(theChartTemplate, I))
                    _myCSVText.Append(theChartData.GetASeriesLabel(theChartTemplate, I))
                    J += 1
                End If
            Next I
            _myTabText.AppendLine()
            _myCSVText.AppendLine()

            ' Lines are written until no included series has an X value at lineIndex. The check
            ' runs while each line is being built, so the last line written holds only separators.
            ' Once every included series has run out of X values, any remaining Y or Z values are
            ' not written. Example: included series with 3 and 1 X values give four data lines,
            ' and the fourth is empty.
            hasMoreData = True
            lineIndex = 0
            While hasMoreData
                hasMoreData = False
                J = 0
                For I = 0 To theChartData.SeriesCount - 1
                    If (OnlySelectedDataSeries AndAlso theChartTemplate.seriesLabelVisibles(I)) OrElse Not OnlySelectedDataSeries Then

                        If theChartTemplate.is2D Then
                            Dim seriesDataX As List(Of Double) = theChartData.GetASeriesX(I)
                            Dim seriesDataY As List(Of Double) = theChartData.GetASeriesY(I)

                            If J > 0 Then _myTabText.Append(vbTab)
                            'Remove the following lines if delimited by comma is not desired when pasting into the clipboard
                            If J > 0 Then _myCSVText.Append(hasGroupSeparator)

                            hasMoreData = hasMoreData OrElse (lineIndex < seriesDataX.Count)
                            If lineIndex < seriesDataX.Count Then _myTabText.Append(seriesDataX(lineIndex))
                            If lineIndex < seriesDataX.Count Then _myCSVText.Append(seriesDataX(lineIndex))
                            _myTabText.Append(vbTab)
                            _myCSVText.Append(hasGroupSeparator)
                            If lineIndex < seriesDataY.Count Then _myTabText.Append(seriesDataY(lineIndex))
                            If lineIndex < seriesDataY.Count Then _myCSVText.Append(seriesDataY(lineIndex))
                        Else
                            Dim seriesDataX As List(Of Double) = theChartData.GetASeriesX(I)
                            Dim seriesDataY As List(Of Double) = theChartData.GetASeriesY(I)
                            Dim seriesDataZ As List(Of Double) = theChartData.GetASeriesZ(I)

                            If J > 0 Then _myTabText.Append(vbTab)
                            'Remove the following lines if delimited by comma is not desired when pasting into the clipboard
                            If J > 0 Then _myCSVText.Append(hasGroupSeparator)

                            hasMoreData = hasMoreData OrElse (lineIndex < seriesDataX.Count)
                            If lineIndex < seriesDataX.Count Then _myTabText.Append(seriesDataX(lineIndex))
                            If lineIndex < seriesDataX.Count Then _myCSVText.Append(seriesDataX(lineIndex))
                            _myTabText.Append(vbTab)
                            _myCSVText.Append(hasGroupSeparator)
                            If lineIndex < seriesDataY.Count Then _myTabText.Append(seriesDataY(lineIndex))
                            If lineIndex < seriesDataY.Count Then _myCSVText.Append(seriesDataY(lineIndex))
                            _myTabText.Append(vbTab)
                            _myCSVText.Append(hasGroupSeparator)
                            If lineIndex < seriesDataZ.Count Then _myTabText.Append(seriesDataZ(lineIndex))
                            If lineIndex < seriesDataZ.Count Then _myCSVText.Append(seriesDataZ(lineIndex))
                        End If

                        J += 1
                    End If
                Next
                _myTabText.AppendLine()
                _myCSVText.AppendLine()
                lineIndex += 1
            End While

            ' Put the tab-delimited text onto the clipboard
            Clipboard.Clear()

            Dim d As New DataObject()
            d.SetText(_myTabText.ToString())

            ' Place the comma-delimited text onto the clipboard.
            Dim byteCSVText As Byte() = Text.Encoding.UTF8.GetBytes(_myCSVText.ToString)
            Dim inMemoryCSVStream As New MemoryStream(byteCSVText)
            d.SetData(DataFormats.CommaSeparatedValue, inMemoryCSVStream)
            Clipboard.SetDataObject(d)

            Return True
        End Function

        ''' <summary>
        ''' Copy to Clipboard to paste into Excel or R1C1 Table
        ''' Copy data from soure1 graph and source2 graphs
        ''' </summary>
        ''' <param name="dataSource"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Shared Function HandleCopy(ByVal dataSource As SVSFEModels.SYMENIAGraphSource) As Boolean
            ' Copies all series side by side as X and Y column pairs, one line per point index up
            ' to MaxPoints. The header has an empty cell and the legend for each series, so each
            ' legend sits above its series' Y column. Shorter series leave their cells empty.
            ' Values are cut to Single.
            Dim hasGroupSeparator As String = Threading.Thread.CurrentThread.CurrentCulture.TextInfo.ListSeparator

            'Used for Speed
            _myTabText.Length = 0
            _myCSVText.Length = 0

            For I As Integer = 0 To dataSource.GetSeriesX.Count - 1
                If I > 0 Then _myTabText.Append(vbTab)
                'Remove the following lines if delimited by comma is not desired when pasting into the clipboard
                If I > 0 Then _myCSVText.Append(hasGroupSeparator)

                _myTabText.Append("")
                _myCSVText.Append("")
                _myTabText.Append(vbTab)
                _myCSVText.Append(hasGroupSeparator)
                _myTabText.Append(dataSource.GetLineLegend(I))
                _myCSVText.Append(dataSource.GetLineLegend(I))
            Next I
            _myTabText.AppendLine()
            _myCSVText.AppendLine()

            For J As Integer = 0 To dataSource.MaxPoints - 1
                For I As Integer = 0 To dataSource.GetSeriesX.Count - 1
                    Dim seriesDataX As ArrayList = dataSource.GetSeriesX(I)
                    Dim seriesDataY As ArrayList = dataSource.GetSeriesY(I)

                    If I > 0 Then _myTabText.Append(vbTab)
                    'Remove the following lines if delimited by comma is not desired when pasting into the clipboard
                    If I > 0 Then _myCSVText.Append(hasGroupSeparator)

                    If J < seriesDataX.Count Then _myTabText.Append(CType(seriesDataX(J), Single))
                    If J < seriesDataX.Count Then _myCSVText.Append(CType(seriesDataX(J), Single))
                    _myTabText.Append(vbTab)
                    _myCSVText.Append(hasGroupSeparator)
                    If J < seriesDataY.Count Then _myTabText.Append(CType(seriesDataY(J), Single))
                    If J < seriesDataY.Count Then _myCSVText.Append(CType(seriesDataY(J), Single))
                Next I

                _myTabText.AppendLine()
                _myCSVText.AppendLine()
            Next J

            ' Put the tab-delimited text onto the clipboard
            Clipboard.Clear()

            Dim d As New DataObject()
            d.SetText(_myTabText.ToString())

            ' Place the comma-delimited text onto the clipboard.
            Dim byteCSVText As Byte() = Text.Encoding.UTF8.GetBytes(_myCSVText.ToString)
            Dim inMemoryCSVStream As New MemoryStream(byteCSVText)
            d.SetData(DataFormats.CommaSeparatedValue, inMemoryCSVStream)
            Clipboard.SetDataObject(d)

            Return True
        End Function

        ''' <summary>
        ''' Copy to Clipboard to paste into Excel or R1C1 Table with transpose
        ''' </summary>
        ''' <param name="dataSource"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Shared Function HandleCopyTranspose(ByVal dataSource As SVSFEModels.SYMENIAGraphSource) As Boolean
            ' Writes every series except the last as one line: legend, first X, first Y. The last
            ' series follows with one line per point up to MaxPoints, each starting with an empty
            ' cell and then X and Y. Every other series needs at least one point and the last
            ' series at least MaxPoints points, or the ArrayList indexer throws.
            Dim hasGroupSeparator As String = Threading.Thread.CurrentThread.CurrentCulture.TextInfo.ListSeparator

            'Used for Speed
            _myTabText.Length = 0
            _myCSVText.Length = 0

            For I As Integer = 0 To dataSource.GetSeriesX.Count - 2
                Dim seriesDataX As ArrayList = dataSource.GetSeriesX(I)
                Dim seriesDataY As ArrayList = dataSource.GetSeriesY(I)

                _myTabText.Append(dataSource.GetLineLegend(I))
                _myCSVText.Append(dataSource.GetLineLegend(I))
                _myTabText.Append(vbTab)
                _myCSVText.Append(hasGroupSeparator)
                _myTabText.Append(CType(seriesDataX(0), Single))
                _myCSVText.Append(CType(seriesDataX(0), Single))
                _myTabText.Append(vbTab)
                _myCSVText.Append(hasGroupSeparator)
                _myTabText.Append(CType(seriesDataY(0), Single))
                _myCSVText.Append(CType(seriesDataY(0), Single))
                _myTabText.AppendLine()
                _myCSVText.AppendLine()
            Next I

            For J As Integer = 0 To dataSource.MaxPoints - 1
                _myTabText.Append(vbTab)
                _myCSVText.Append(hasGroupSeparator)

                Dim seriesDataX As ArrayList = dataSource.GetSeriesX(dataSource.GetSeriesX.Count - 1)
                Dim seriesDataY As ArrayList = dataSource.GetSeriesY(dataSource.GetSeriesX.Count - 1)

                _myTabText.Append(CType(seriesDataX(J), Single))
                _myCSVText.Append(CType(seriesDataX(J), Single))
                _myTabText.Append(vbTab)
                _myCSVText.Append(hasGroupSeparator)
                _myTabText.Append(CType(seriesDataY(J), Single))
                _myCSVText.Append(CType(seriesDataY(J), Single))

                _myTabText.AppendLine()
                _myCSVText.AppendLine()
            Next J

            ' Put the tab-delimited text onto the clipboard
            Clipboard.Clear()

            Dim d As New DataObject()
            d.SetText(_myTabText.ToString())

            ' Place the comma-delimited text onto the clipboard.
            Dim byteCSVText As Byte() = Text.Encoding.UTF8.GetBytes(_myCSVText.ToString)
            Dim inMemoryCSVStream As New MemoryStream(byteCSVText)
            d.SetData(DataFormats.CommaSeparatedValue, inMemoryCSVStream)
            Clipboard.SetDataObject(d)

            Return True
        End Function

        ''' <summary>
        ''' Copy selected series data to the clipboard for pasteing into Excel or R1C1
        ''' </summary>
        ''' <param name="dataSource"></param>
        ''' <param name="selectedSeries"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Shared Function HandleCopy(ByVal dataSource As SVSFEModels.SYMENIAGraphSource, ByVal selectedSeries As List(Of Boolean), ByVal CopyType As String) As Boolean
            ' With CopyType "X", the output is one shared X column taken from the first selected
            ' series, then one Y column per selected series, under the header "X" followed by the
            ' legends. With CopyType "Y", the output is one X column per selected series and a
            ' single Y column from the last selected series, under the legends followed by "Y".
            ' Example with series 0 and 2 selected: each point line is x0, y0, y2 for "X" and x0,
            ' x2, y2 for "Y". The comparison is case-sensitive. Any other CopyType leaves the text
            ' empty, and DataObject.SetText throws ArgumentNullException for an empty string.
            ' selectedSeries needs an entry for every series.
            Dim hasGroupSeparator As String = Threading.Thread.CurrentThread.CurrentCulture.TextInfo.ListSeparator

            Dim firstSelectedSeries As Integer = -1
            Dim lastSelectedSeries As Integer

            ' With no series selected, firstSelectedSeries stays -1 and lastSelectedSeries stays
            ' 0, so only empty lines follow the header.
            For i As Integer = 0 To selectedSeries.Count - 1
                If selectedSeries(i) Then
                    If firstSelectedSeries = -1 Then firstSelectedSeries = i
                    lastSelectedSeries = i
                End If
            Next

            'Used for Speed
            _myTabText.Length = 0
            _myCSVText.Length = 0

            Dim seriesIndex As Integer = -1

            If CopyType = "X" Then
                _myTabText.Append("X")
                _myCSVText.Append("X")
                _myTabText.Append(vbTab)
                _myCSVText.Append(hasGroupSeparator)
                For i As Integer = 0 To dataSource.GetSeriesX.Count - 1
                    If selectedSeries(i) Then
                        seriesIndex += 1
                        If seriesIndex > 0 Then _myTabText.Append(vbTab)
                        'Remove the following lines if delimited by comma is not desired when pasting into the clipboard
                        If seriesIndex > 0 Then _myCSVText.Append(hasGroupSeparator)

                        _myTabText.Append(dataSource.GetLineLegend(i))
                        _myCSVText.Append(dataSource.GetLineLegend(i))
                    End If
                Next i
                _myTabText.AppendLine()
                _myCSVText.AppendLine()

                For j As Integer = 0 To dataSource.MaxPoints - 1
                    seriesIndex = -1
                    For i As Integer = 0 To dataSource.GetSeriesX.Count - 1
                        If selectedSeries(i) Then
                            Dim seriesDataX As ArrayList = dataSource.GetSeriesX(i)
                            Dim seriesDataY As ArrayList = dataSource.GetSeriesY(i)
                            seriesIndex += 1
                            If i = firstSelectedSeries AndAlso j < seriesDataX.Count Then _myTabText.Append(CType(seriesDataX(j), Single))
                            If i = firstSelectedSeries AndAlso j < seriesDataX.Count Then _myCSVText.Append(CType(seriesDataX(j), Single))
                            _myTabText.Append(vbTab)
                            _myCSVText.Append(hasGroupSeparator)
                            If j < seriesDataY.Count Then _myTabText.Append(CType(seriesDataY(j), Single))
                            If j < seriesDataY.Count Then _myCSVText.Append(CType(seriesDataY(j), Single))
                        End If
                    Next i
                    _myTabText.AppendLine()
                    _myCSVText.AppendLine()
                Next j
            ElseIf CopyType = "Y" Then
                For i As Integer = 0 To dataSource.GetSeriesX.Count - 1
                    If selectedSeries(i) Then
                        seriesIndex += 1
                        If seriesIndex > 0 Then _myTabText.Append(vbTab)
                        'Remove the following lines if delimited by comma is not desired when pasting into the clipboard
                        If seriesIndex > 0 Then _myCSVText.Append(hasGroupSeparator)

                        _myTabText.Append(dataSource.GetLineLegend(i))
                        _myCSVText.Append(dataSource.GetLineLegend(i))
                    End If
                Next i
                _myTabText.Append(vbTab)
                _myCSVText.Append(hasGroupSeparator)
                _myTabText.Append("Y")
                _myCSVText.Append("Y")
                _myTabText.AppendLine()
                _myCSVText.AppendLine()

                For j As Integer = 0 To dataSource.MaxPoints - 1
                    seriesIndex = -1
                    For i As Integer = 0 To dataSource.GetSeriesX.Count - 1
                        If selectedSeries(i) Then
                            Dim seriesDataX As ArrayList = dataSource.GetSeriesX(i)
                            Dim seriesDataY As ArrayList = dataSource.GetSeriesY(i)
                            seriesIndex += 1
                            If j < seriesDataX.Count Then _myTabText.Append(CType(seriesDataX(j), Single))
                            If j < seriesDataX.Count Then _myCSVText.Append(CType(seriesDataX(j), Single))
                            _myTabText.Append(vbTab)
                            _myCSVText.Append(hasGroupSeparator)
                            If i = lastSelectedSeries AndAlso j < seriesDataY.Count Then _myTabText.Append(CType(seriesDataY(j), Single))
                            If i = lastSelectedSeries AndAlso j < seriesDataY.Count Then _myCSVText.Append(CType(seriesDataY(j), Single))
                        End If
                    Next i
                    _myTabText.AppendLine()
                    _myCSVText.AppendLine()
                Next j
            End If

            ' Put the tab-delimited text onto the clipboard
            Clipboard.Clear()

            Dim d As New DataObject()
            d.SetText(_myTabText.ToString())

            ' Place the comma-delimited text onto the clipboard.
            Dim byteCSVText As Byte() = Text.Encoding.UTF8.GetBytes(_myCSVText.ToString)
            Dim inMemoryCSVStream As New MemoryStream(byteCSVText)
            d.SetData(DataFormats.CommaSeparatedValue, inMemoryCSVStream)
            Clipboard.SetDataObject(d)

            Return True
        End Function
        ''' <summary>
        ''' Copy selected series to the clipboard for pasting into Excel or R1C1
        ''' </summary>
        ''' <param name="dataSource"></param>
        ''' <param name="selectedSeries"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Shared Function HandleCopy(ByVal dataSource As SVSFEModels.SYMENIAGraphSource, ByVal selectedSeries As List(Of Boolean)) As Boolean
            ' Works like the overload without a selection, but copies only the series flagged in
            ' selectedSeries. seriesIndex counts the copied series so that separators fall only
            ' between them. selectedSeries needs an entry for every series.
            Dim hasGroupSeparator As String = Threading.Thread.CurrentThread.CurrentCulture.TextInfo.ListSeparator
            'Used for Speed
            _myTabText.Length = 0
            _myCSVText.Length = 0

            Dim seriesIndex As Integer = -1

            For I As Integer = 0 To dataSource.GetSeriesX.Count - 1
                If selectedSeries(I) Then
                    seriesIndex += 1
                    If seriesIndex > 0 Then _myTabText.Append(vbTab)
                    'Remove the following lines if delimited by comma is not desired when pasting into the clipboard
                    If seriesIndex > 0 Then _myCSVText.Append(hasGroupSeparator)

                    _myTabText.Append("")
                    _myCSVText.Append("")
                    _myTabText.Append(vbTab)
                    _myCSVText.Append(hasGroupSeparator)
                    _myTabText.Append(dataSource.GetLineLegend(I))
                    _myCSVText.Append(dataSource.GetLineLegend(I))
                End If
            Next I
            _myTabText.AppendLine()
            _myCSVText.AppendLine()

            For J As Integer = 0 To dataSource.MaxPoints - 1
                seriesIndex = -1
                For I As Integer = 0 To dataSource.GetSeriesX.Count - 1
                    If selectedSeries(I) Then
                        Dim seriesDataX As ArrayList = dataSource.GetSeriesX(I)
                        Dim seriesDataY As ArrayList = dataSource.GetSeriesY(I)

                        seriesIndex += 1
                        If seriesIndex > 0 Then _myTabText.Append(vbTab)
                        'Remove the following lines if delimited by comma is not desired when pasting into the clipboard
                        If seriesIndex > 0 Then _myCSVText.Append(hasGroupSeparator)

                        If J < seriesDataX.Count Then _myTabText.Append(CType(seriesDataX(J), Single))
                        If J < seriesDataX.Count Then _myCSVText.Append(CType(seriesDataX(J), Single))
                        _myTabText.Append(vbTab)
                        _myCSVText.Append(hasGroupSeparator)
                        If J < seriesDataY.Count Then _myTabText.Append(CType(seriesDataY(J), Single))
                        If J < seriesDataY.Count Then _myCSVText.Append(CType(seriesDataY(J), Single))
                    End If
                Next I
                _myTabText.AppendLine()
                _myCSVText.AppendLine()
            Next J

            ' Put the tab-delimited text onto the clipboard
            Clipboard.Clear()

            Dim d As New DataObject()
            d.SetText(_myTabText.ToString())

            ' Place the comma-delimited text onto the clipboard.
            Dim byteCSVText As Byte() = Text.Encoding.UTF8.GetBytes(_myCSVText.ToString)
            Dim inMemoryCSVStream As New MemoryStream(byteCSVText)
            d.SetData(DataFormats.CommaSeparatedValue, inMemoryCSVStream)
            Clipboard.SetDataObject(d)

            Return True
        End Function

        ''' <summary>
        ''' Copy to Clipboard from 2 source tables
        ''' </summary>
        ''' <param name="dataSource1"></param>
        ''' <param name="dataSource2"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Shared Function HandleCopy(ByVal dataSource1 As SVSFEModels.SYMENIAGraphSource,
                                          ByVal dataSource2 As SVSFEModels.SYMENIAGraphSource) As Boolean
            ' Places the series of dataSource2 to the right of those of dataSource1 on the same
            ' lines, running to the larger of the two MaxPoints values. Each dataSource2 series
            ' starts with its own separator, which also divides the two blocks. If dataSource1 has
            ' no series, every line starts with a separator.
            Dim hasGroupSeparator As String = Threading.Thread.CurrentThread.CurrentCulture.TextInfo.ListSeparator

            'Used for Speed
            _myTabText.Length = 0
            _myCSVText.Length = 0

            For I As Integer = 0 To dataSource1.GetSeriesX.Count - 1
                If I > 0 Then _myTabText.Append(vbTab)
                'Remove the following lines if delimited by comma is not desired when pasting into the clipboard
                If I > 0 Then _myCSVText.Append(hasGroupSeparator)

                _myTabText.Append("")
                _myCSVText.Append("")
                _myTabText.Append(vbTab)
                _myCSVText.Append(hasGroupSeparator)
                _myTabText.Append(dataSource1.GetLineLegend(I))
                _myCSVText.Append(dataSource1.GetLineLegend(I))
            Next I

            For I As Integer = 0 To dataSource2.GetSeriesX.Count - 1
                _myTabText.Append(vbTab)
                _myCSVText.Append(hasGroupSeparator)
                _myTabText.Append("")
                _myCSVText.Append("")
                _myTabText.Append(vbTab)
                _myCSVText.Append(hasGroupSeparator)
                _myTabText.Append(dataSource2.GetLineLegend(I))
                _myCSVText.Append(dataSource2.GetLineLegend(I))
            Next I
            _myTabText.AppendLine()
            _myCSVText.AppendLine()

            For J As Integer = 0 To Math.Max(dataSource1.MaxPoints, dataSource2.MaxPoints) - 1
                For I As Integer = 0 To dataSource1.GetSeriesX.Count - 1
                    Dim seriesDataX As ArrayList = dataSource1.GetSeriesX(I)
                    Dim seriesDataY As ArrayList = dataSource1.GetSeriesY(I)

                    If I > 0 Then _myTabText.Append(vbTab)
                    'Remove the following lines if delimited by comma is not desired when pasting into the clipboard
                    If I > 0 Then _myCSVText.Append(hasGroupSeparator)

                    If J < seriesDataX.Count Then _myTabText.Append(CType(seriesDataX(J), Single))
                    If J < seriesDataX.Count Then _myCSVText.Append(CType(seriesDataX(J), Single))
                    _myTabText.Append(vbTab)
                    _myCSVText.Append(hasGroupSeparator)
                    If J < seriesDataY.Count Then _myTabText.Append(CType(seriesDataY(J), Single))
                    If J < seriesDataY.Count Then _myCSVText.Append(CType(seriesDataY(J), Single))
                Next I

                For I As Integer = 0 To dataSource2.GetSeriesX.Count - 1
                    Dim seriesDataX As ArrayList = dataSource2.GetSeriesX(I)
                    Dim seriesDataY As ArrayList = dataSource2.GetSeriesY(I)

                    _myTabText.Append(vbTab)
                    _myCSVText.Append(hasGroupSeparator)
                    If J < seriesDataX.Count Then _myTabText.Append(CType(seriesDataX(J), Single))
                    If J < seriesDataX.Count Then _myCSVText.Append(CType(seriesDataX(J), Single))
                    _myTabText.Append(vbTab)
                    _myCSVText.Append(hasGroupSeparator)
                    If J < seriesDataY.Count Then _myTabText.Append(CType(seriesDataY(J), Single))
                    If J < seriesDataY.Count Then _myCSVText.Append(CType(seriesDataY(J), Single))
                Next I

                _myTabText.AppendLine()
                _myCSVText.AppendLine()
            Next J

            ' Put the tab-delimited text onto the clipboard
            Clipboard.Clear()

            Dim d As New DataObject()
            d.SetText(_myTabText.ToString())

            ' Place the comma-delimited text onto the clipboard.
            Dim byteCSVText As Byte() = Text.Encoding.UTF8.GetBytes(_myCSVText.ToString)
            Dim inMemoryCSVStream As New MemoryStream(byteCSVText)
            d.SetData(DataFormats.CommaSeparatedValue, inMemoryCSVStream)
            Clipboard.SetDataObject(d)

            Return True
        End Function

        ''' <summary>
        ''' Paste from Excel or R1C1 into the DataGridView using copying and pasting
        ''' </summary>
        ''' <param name="DataGridView1"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Shared Function HandlePaste(ByVal DataGridView1 As DataGridView) As Boolean
            ' Plain paste with no rounding. Only numbers are kept, and in a non-virtual grid the
            ' rows are inserted directly.
            Return HandlePaste_1(DataGridView1, False, 0, False, True, Nothing)
        End Function

        ''' <summary>
        ''' Called when there is the need to only Enter 6 digits
        ''' </summary>
        ''' <param name="DataGridView1"></param>
        ''' <param name="nDigits"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Shared Function HandlePaste(ByVal DataGridView1 As DataGridView, ByVal nDigits As Integer) As Boolean
            ' Rounds pasted numbers to nDigits decimals. Math.Round accepts only 0 to 15 digits,
            ' so the parsers skip rounding when nDigits is above 15. A negative nDigits makes
            ' Math.Round throw, which the parsers turn into a False result. Midpoints round to
            ' even: with two digits, 0.125 gives 0.12 and 0.375 gives 0.38.
            Return HandlePaste_1(DataGridView1, True, nDigits, False, True, Nothing)
        End Function

        ''' <summary>
        ''' doNotRoundLastField exempts the last pastable column from rounding. OnlyNum controls
        ''' what happens to non-numeric cells: depending on the parser they are blanked, removed, or
        ''' stripped down to digits.
        ''' </summary>
        Public Shared Function HandlePaste(ByVal DataGridView1 As DataGridView, ByVal nDigits As Integer, ByVal doNotRoundLastField As Boolean, ByVal OnlyNum As Boolean) As Boolean
            Return HandlePaste_1(DataGridView1, True, nDigits, doNotRoundLastField, OnlyNum, Nothing)
        End Function
        ''' <summary>
        ''' Virtual variants. In a VirtualMode grid the parsed rows come back in pastedRows and are
        ''' not inserted. In a non-virtual grid pastedRows is left as passed, except on the CSV
        ''' stream path, which also returns the inserted rows.
        ''' </summary>
        Public Shared Function HandlePasteVirtual(ByVal DataGridView1 As DataGridView, ByRef pastedRows() As DataGridViewRow) As Boolean
            Return HandlePaste_1(DataGridView1, False, 0, False, True, pastedRows)
        End Function
        Public Shared Function HandlePasteVirtual(ByVal DataGridView1 As DataGridView, ByVal onlyNum As Boolean, ByRef pastedRows() As DataGridViewRow) As Boolean
            Return HandlePaste_1(DataGridView1, False, 0, False, onlyNum, pastedRows)
        End Function
        ''' <summary>
        ''' Called when there is the need to only Enter 6 digits
        ''' </summary>
        ''' <param name="DataGridView1"></param>
        ''' <param name="nDigits"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Shared Function HandlePasteVirtual(ByVal DataGridView1 As DataGridView, ByVal nDigits As Integer, ByRef pastedRows() As DataGridViewRow) As Boolean
            Return HandlePaste_1(DataGridView1, True, nDigits, False, True, pastedRows)
        End Function

        Public Shared Function HandlePasteVirtual(ByVal DataGridView1 As DataGridView, ByVal nDigits As Integer, ByVal doNotRoundLastField As Boolean, ByVal OnlyNum As Boolean, ByRef pastedRows() As DataGridViewRow) As Boolean
            Return HandlePaste_1(DataGridView1, True, nDigits, doNotRoundLastField, OnlyNum, pastedRows)
        End Function
        ''' <summary>
        ''' Get the number of visible columns
        ''' </summary>
        ''' <param name="DataGridView1"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Private Shared Function GetPastableColumnCount(ByVal DataGridView1 As DataGridView) As Integer
            ' Counts the columns up to and including the last visible one. Only trailing hidden
            ' columns are dropped, so a hidden column between visible ones still counts and
            ' receives pasted values. Example: four columns with visibility True, False, True,
            ' False give 3. Returns 0 when every column is hidden.
            Dim colCount As Integer = DataGridView1.ColumnCount
            While colCount > 0 AndAlso Not DataGridView1.Columns(colCount - 1).Visible
                colCount -= 1
            End While
            Return colCount
        End Function

        Private Shared Function HandlePaste_1(ByVal DataGridView1 As DataGridView, ByVal blnApplyRounding As Boolean, ByVal nDigits As Integer, ByVal doNotRoundLastField As Boolean, ByVal OnlyNum As Boolean, ByRef pastedRows() As DataGridViewRow) As Boolean
            ' Chooses a parser by what the clipboard holds, in this order: an entity copied inside
            ' the program, then the CSV format, then plain text. A CSV entry delivered as a string
            ' is split on commas. A CSV entry delivered as a MemoryStream, which is how the copy
            ' methods in this class write it, goes through HandlePaste_FromXls. A CSV entry that
            ' is neither leaves the result False without any message. Plain text is split on tabs
            ' if it contains any, otherwise on commas. Text containing a CRLF, a space and a CRLF
            ' goes to the CHM table parser. If the chosen text parser fails,
            ' HandlePaste_FromPlainTxt gets a second try before the message that the data did not
            ' come from a grid is shown. Any exception is shown and the result is False.
            Dim boolReturn As Boolean
            Dim boolPasted As Boolean
            Try
                Dim objExcelData As IDataObject = Clipboard.GetDataObject()

                If objExcelData IsNot Nothing Then

                    ' Entities copied inside the program are checked before any text format.
                    If EntityBase.IsNodeOnClipboard Then
                        Dim clipboardItem As EntityBase = EntityBase.ReadFromClipboard
                        If TypeOf clipboardItem Is GeometryNode Then
                            boolReturn = HandlePaste_FromGeometryNode(DataGridView1, CType(clipboardItem, GeometryNode), blnApplyRounding, nDigits, doNotRoundLastField, pastedRows)
                        Else
                            MessageBox.Show(GlobalSettings.Language.Translate("ClipboardDataDoesNotSeemToBeCopiedFromExcelOrAnotherDataGrid"), GlobalSettings.Language.Translate("TR_Paste"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                            boolReturn = False
                        End If
                    ElseIf objExcelData.GetDataPresent(DataFormats.CommaSeparatedValue) Then
                        Dim clipboardData As Object = objExcelData.GetData(DataFormats.CommaSeparatedValue)
                        If clipboardData IsNot Nothing AndAlso TypeOf clipboardData Is String Then
                            boolReturn = HandlePaste_FromOtherCells(DataGridView1, clipboardData.ToString(), ","c, blnApplyRounding, nDigits, doNotRoundLastField, OnlyNum, pastedRows)
                        ElseIf clipboardData IsNot Nothing AndAlso TypeOf clipboardData Is MemoryStream Then
                            boolReturn = HandlePaste_FromXls(DataGridView1, objExcelData, blnApplyRounding, nDigits, doNotRoundLastField, OnlyNum, pastedRows)
                        End If
                    ElseIf objExcelData.GetDataPresent(DataFormats.Text) Then
                        Dim textData As Object = objExcelData.GetData(DataFormats.Text)
                        If textData IsNot Nothing AndAlso TypeOf textData Is String AndAlso textData.ToString.Contains(vbTab) Then
                            ' With a tab separator, HandlePaste_FromOtherCells shows no message on
                            ' a format mismatch, so a failed tab parse falls through quietly to
                            ' the plain-text parser. With a comma separator, the WrongFormatOfData
                            ' message appears first.
                            boolPasted = HandlePaste_FromOtherCells(DataGridView1, textData.ToString(), ControlChars.Tab, blnApplyRounding, nDigits, doNotRoundLastField, OnlyNum, pastedRows)
                        ElseIf textData IsNot Nothing AndAlso TypeOf textData Is String AndAlso textData.ToString.Contains(",") Then
                            boolPasted = HandlePaste_FromOtherCells(DataGridView1, textData.ToString(), ","c, blnApplyRounding, nDigits, doNotRoundLastField, OnlyNum, pastedRows)
                        ElseIf textData IsNot Nothing AndAlso TypeOf textData Is String AndAlso textData.ToString.Contains(vbCrLf & " " & vbCrLf) Then
                            'Do some special handling with CHM table copied from Chezy-Manning
                            Dim culture As CultureInfo = CultureInfo.CurrentCulture
                            Try
                                ' The CHM table is parsed under a copy of the current culture
                                ' whose NumberFormat is a new NumberFormatInfo, which is
                                ' culture-independent: '.' is the decimal mark and ',' the group
                                ' mark. Double.TryParse, IsNumeric and the CType conversions from
                                ' string in HandlePaste_FromCHMTable all read the thread culture.
                                ' Example: under de-DE, "2.5" would parse as 25 because '.' groups
                                ' digits there, while under this format it parses as 2.5. The
                                ' Finally block restores the user's culture even when parsing
                                ' throws.
                                Dim newCulture As CultureInfo = CType(System.Threading.Thread.CurrentThread.CurrentCulture.Clone(), CultureInfo)
                                newCulture.NumberFormat = New NumberFormatInfo()
                                System.Threading.Thread.CurrentThread.CurrentCulture = newCulture
                                boolPasted = HandlePaste_FromCHMTable(DataGridView1, textData.ToString(), blnApplyRounding, nDigits, doNotRoundLastField, OnlyNum, pastedRows)
                            Finally
                                System.Threading.Thread.CurrentThread.CurrentCulture = culture
                            End Try
                        End If
                        If boolPasted Then
                            boolReturn = True
                        ElseIf HandlePaste_FromPlainTxt(DataGridView1, textData.ToString(), blnApplyRounding, nDigits, doNotRoundLastField, OnlyNum, pastedRows) Then
                            boolReturn = True
                        Else
                            MessageBox.Show(GlobalSettings.Language.Translate("ClipboardDataDoesNotSeemToBeCopiedFromExcelOrAnotherDataGrid"), GlobalSettings.Language.Translate("TR_Paste"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                            boolReturn = False
                        End If
                    Else
                        MessageBox.Show(GlobalSettings.Language.Translate("ClipboardDataDoesNotSeemToBeCopiedFromExcelOrAnotherDataGrid"), GlobalSettings.Language.Translate("TR_Paste"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                        boolReturn = False
                    End If
                Else
                    ' GetDataObject gives Nothing when the clipboard holds no data.
                    MessageBox.Show(GlobalSettings.Language.Translate("ClipboardIsEmpty"), GlobalSettings.Language.Translate("TR_Paste"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    boolReturn = False
                End If
            Catch ex As Exception
                MessageBox.Show(ex.ToString(), GlobalSettings.Language.Translate("TR_Paste"), MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try
            Return boolReturn
        End Function
        ''' <summary>
        ''' This one handles plain text pasted from other programs
        ''' </summary>
        ''' <param name="DataGridView1"></param>
        ''' <param name="strValues"></param>
        ''' <param name="blnApplyRounding"></param>
        ''' <param name="nDigits"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Private Shared Function HandlePaste_FromPlainTxt(ByVal DataGridView1 As DataGridView, ByVal strValues As String, ByVal blnApplyRounding As Boolean, ByVal nDigits As Integer, ByVal doNotRoundLastField As Boolean, ByVal OnlyNum As Boolean, ByRef pastedRows() As DataGridViewRow) As Boolean
            ' This is the last-resort parser. CRLF, tab and space all become commas, so the line
            ' breaks in the source are ignored and the tokens are regrouped into rows of exactly
            ' GetPastableColumnCount values. Example: with two columns, the text "1 2" CRLF "3 4
            ' 5" gives the rows (1, 2) and (3, 4). The trailing 5 is dropped because a final group
            ' is kept only when it is complete. A lone CR or LF is not a separator. A comma used
            ' as the decimal mark splits the number: "1,5" becomes the two values 1 and 5. Returns
            ' False on any exception or when no complete row is found.
            Try
                Dim selectedRowCount As Integer = DataGridView1.Rows.GetRowCount(DataGridViewElementStates.Selected)
                Dim rowIndex As Integer
                Dim firstSelectedRowIndex As Integer
                Dim columnCount As Integer = GetPastableColumnCount(DataGridView1)
                'Replace all the separator characters by commas
                Dim replacedString As String = strValues.Replace(vbCrLf, ",").Replace(vbTab, ",").Replace(" ", ",")
                ' SelectedRows(0) is not guaranteed to be the topmost selected row, so the
                ' insertion point can be any selected row. With no selected row, the data goes
                ' before the new row if there is one, otherwise at the end. The clamp that follows
                ' keeps the index at 0 or above.
                If selectedRowCount > 0 Then
                    firstSelectedRowIndex = DataGridView1.SelectedRows.Item(0).Index
                ElseIf DataGridView1.AllowUserToAddRows Then
                    firstSelectedRowIndex = DataGridView1.RowCount - 1
                Else
                    firstSelectedRowIndex = DataGridView1.RowCount
                End If
                If firstSelectedRowIndex < 0 Then firstSelectedRowIndex = 0

                Dim columnCollection As Array
                Dim newRowArray As Array
                Dim procStringList As New List(Of String)
                Dim procString As String = ""
                columnCollection = replacedString.Split(","c)
                Dim colIndex As Integer = 0
                For rowIndex = 0 To UBound(columnCollection)
                    ' Empty tokens from runs of separators are skipped, so they never count as
                    ' cells.
                    If CStr(columnCollection.GetValue(rowIndex)).Trim <> "" Then
                        If colIndex = columnCount AndAlso procString <> "" Then
                            procStringList.Add(procString.Substring(0, procString.Length - 1))
                            procString = CStr(columnCollection.GetValue(rowIndex)).Trim & ","
                            colIndex = 1
                        Else
                            procString &= CStr(columnCollection.GetValue(rowIndex)).Trim & ","
                            colIndex += 1
                        End If
                    End If
                Next

                If rowIndex = UBound(columnCollection) + 1 AndAlso colIndex = columnCount AndAlso procString <> "" Then
                    procStringList.Add(procString.Substring(0, procString.Length - 1))
                End If

                If procStringList.Count = 0 Then Return False
                Dim dgvRows(procStringList.Count - 1) As DataGridViewRow
                colIndex = 0
                Dim tmpDouble As Double
                For rowIndex = 0 To procStringList.Count - 1
                    newRowArray = procStringList(rowIndex).Split(","c)
                    If GetPastableColumnCount(DataGridView1) <= newRowArray.GetUpperBound(0) + 1 Then
                        'replace all non-number cell by a blank string
                        For I As Integer = 0 To UBound(newRowArray)
                            ' With OnlyNum, a non-numeric token becomes a single space instead of
                            ' being removed. The row keeps its width, and that cell receives the
                            ' space as text.
                            If Not Double.TryParse(newRowArray.GetValue(I).ToString, tmpDouble) Then
                                If OnlyNum Then
                                    newRowArray.SetValue(" ", I)
                                End If
                            End If
                        Next
                        Select Case GetPastableColumnCount(DataGridView1)
                            Case 1
                                'One Column
                                If CStr(newRowArray.GetValue(0)) <> "" Then
                                    Dim aValue As Object
                                    If Double.TryParse(newRowArray.GetValue(0).ToString, tmpDouble) Then
                                        aValue = CDbl(newRowArray.GetValue(0))
                                        ' With one column, that column is also the last field, so
                                        ' doNotRoundLastField turns rounding off completely.
                                        ' Example: nDigits 2 turns 3.14159 into 3.14.
                                        If blnApplyRounding AndAlso nDigits <= 15 AndAlso Not doNotRoundLastField Then aValue = Math.Round(CDbl(newRowArray.GetValue(0)), nDigits)
                                    Else
                                        aValue = newRowArray.GetValue(0).ToString
                                    End If


                                    ' Each new row is cloned from RowTemplate, so it takes the
                                    ' template's style and height. CreateCells then builds one
                                    ' cell per grid column and fills in the values in column
                                    ' order.
                                    dgvRows(colIndex) = CType(DataGridView1.RowTemplate.Clone, DataGridViewRow)
                                    dgvRows(colIndex).CreateCells(DataGridView1, aValue)
                                End If
                                colIndex += 1
                            Case 2
                                'Two columns
                                Dim aValues(1) As Object
                                If CStr(newRowArray.GetValue(0)) <> "" AndAlso CStr(newRowArray.GetValue(1)) <> "" Then
                                    If Double.TryParse(newRowArray.GetValue(0).ToString, tmpDouble) Then
                                        aValues(0) = CDbl(newRowArray.GetValue(0))
                                        If blnApplyRounding AndAlso nDigits <= 15 Then aValues(0) = Math.Round(CDbl(newRowArray.GetValue(0)), nDigits)
                                    Else
                                        aValues(0) = newRowArray.GetValue(0).ToString
                                    End If
                                    If Double.TryParse(newRowArray.GetValue(1).ToString, tmpDouble) Then
                                        aValues(1) = CDbl(newRowArray.GetValue(1))
                                        If blnApplyRounding AndAlso nDigits <= 15 AndAlso Not doNotRoundLastField Then aValues(1) = Math.Round(CDbl(newRowArray.GetValue(1)), nDigits)
                                    Else
                                        aValues(1) = newRowArray.GetValue(1).ToString
                                    End If
                                    dgvRows(colIndex) = CType(DataGridView1.RowTemplate.Clone, DataGridViewRow)
                                    dgvRows(colIndex).CreateCells(DataGridView1, aValues(0), aValues(1))
                                End If
                                colIndex += 1
                            Case 3
                                'Three columns
                                Dim aValues(2) As Object
                                If CStr(newRowArray.GetValue(0)) <> "" AndAlso CStr(newRowArray.GetValue(1)) <> "" AndAlso CStr(newRowArray.GetValue(2)) <> "" Then
                                    If Double.TryParse(newRowArray.GetValue(0).ToString, tmpDouble) Then
                                        aValues(0) = CDbl(newRowArray.GetValue(0))
                                        If blnApplyRounding AndAlso nDigits <= 15 Then aValues(0) = Math.Round(CDbl(newRowArray.GetValue(0)), nDigits)
                                    Else
                                        aValues(0) = newRowArray.GetValue(0).ToString
                                    End If
                                    If Double.TryParse(newRowArray.GetValue(1).ToString, tmpDouble) Then
                                        aValues(1) = CDbl(newRowArray.GetValue(1))
                                        If blnApplyRounding AndAlso nDigits <= 15 Then aValues(1) = Math.Round(CDbl(newRowArray.GetValue(1)), nDigits)
                                    Else
                                        aValues(1) = newRowArray.GetValue(1).ToString
                                    End If
                                    If Double.TryParse(newRowArray.GetValue(2).ToString, tmpDouble) Then
                                        aValues(2) = CDbl(newRowArray.GetValue(2))
                                        If blnApplyRounding AndAlso nDigits <= 15 AndAlso Not doNotRoundLastField Then aValues(2) = Math.Round(CDbl(newRowArray.GetValue(2)), nDigits)
                                    Else
                                        aValues(2) = newRowArray.GetValue(2).ToString
                                    End If

                                    dgvRows(colIndex) = CType(DataGridView1.RowTemplate.Clone, DataGridViewRow)
                                    dgvRows(colIndex).CreateCells(DataGridView1, aValues(0), aValues(1), aValues(2))
                                End If
                                colIndex += 1
                            Case 4
                                'four columns
                                Dim aValues(3) As Object
                                If CStr(newRowArray.GetValue(0)) <> "" AndAlso CStr(newRowArray.GetValue(1)) <> "" AndAlso CStr(newRowArray.GetValue(2)) <> "" AndAlso CStr(newRowArray.GetValue(3)) <> "" Then
                                    If Double.TryParse(newRowArray.GetValue(0).ToString, tmpDouble) Then
                                        aValues(0) = CDbl(newRowArray.GetValue(0))
                                        If blnApplyRounding AndAlso nDigits <= 15 Then aValues(0) = Math.Round(CDbl(newRowArray.GetValue(0)), nDigits)
                                    Else
                                        aValues(0) = newRowArray.GetValue(0).ToString
                                    End If
                                    If Double.TryParse(newRowArray.GetValue(1).ToString, tmpDouble) Then
                                        aValues(1) = CDbl(newRowArray.GetValue(1))
                                        If blnApplyRounding AndAlso nDigits <= 15 Then aValues(1) = Math.Round(CDbl(newRowArray.GetValue(1)), nDigits)
                                    Else
                                        aValues(1) = newRowArray.GetValue(1).ToString
                                    End If
                                    If Double.TryParse(newRowArray.GetValue(2).ToString, tmpDouble) Then
                                        aValues(2) = CDbl(newRowArray.GetValue(2))
                                        If blnApplyRounding AndAlso nDigits <= 15 Then aValues(2) = Math.Round(CDbl(newRowArray.GetValue(2)), nDigits)
                                    Else
                                        aValues(2) = newRowArray.GetValue(2).ToString
                                    End If
                                    If Double.TryParse(newRowArray.GetValue(3).ToString, tmpDouble) Then
                                        aValues(3) = CDbl(newRowArray.GetValue(3))
                                        If blnApplyRounding AndAlso nDigits <= 15 AndAlso Not doNotRoundLastField Then aValues(3) = Math.Round(CDbl(newRowArray.GetValue(3)), nDigits)
                                    Else
                                        aValues(3) = newRowArray.GetValue(3).ToString
                                    End If

                                    dgvRows(colIndex) = CType(DataGridView1.RowTemplate.Clone, DataGridViewRow)
                                    dgvRows(colIndex).CreateCells(DataGridView1, aValues(0), aValues(1), aValues(2), aValues(3))
                                End If
                                colIndex += 1
                            Case 5
                                'five columns
                                Dim aValues(4) As Object
                                If CStr(newRowArray.GetValue(0)) <> "" AndAlso CStr(newRowArray.GetValue(1)) <> "" AndAlso CStr(newRowArray.GetValue(2)) <> "" AndAlso CStr(newRowArray.GetValue(3)) <> "" AndAlso CStr(newRowArray.GetValue(4)) <> "" Then
                                    If Double.TryParse(newRowArray.GetValue(0).ToString, tmpDouble) Then
                                        aValues(0) = CDbl(newRowArray.GetValue(0))
                                        If blnApplyRounding AndAlso nDigits <= 15 Then aValues(0) = Math.Round(CDbl(newRowArray.GetValue(0)), nDigits)
                                    Else
                                        aValues(0) = newRowArray.GetValue(0).ToString
                                    End If
                                    If Double.TryParse(newRowArray.GetValue(1).ToString, tmpDouble) Then
                                        aValues(1) = CDbl(newRowArray.GetValue(1))
                                        If blnApplyRounding AndAlso nDigits <= 15 Then aValues(1) = Math.Round(CDbl(newRowArray.GetValue(1)), nDigits)
                                    Else
                                        aValues(1) = newRowArray.GetValue(1).ToString
                                    End If
                                    If Double.TryParse(newRowArray.GetValue(2).ToString, tmpDouble) Then
                                        aValues(2) = CDbl(newRowArray.GetValue(2))
                                        If blnApplyRounding AndAlso nDigits <= 15 Then aValues(2) = Math.Round(CDbl(newRowArray.GetValue(2)), nDigits)
                                    Else
                                        aValues(2) = newRowArray.GetValue(2).ToString
                                    End If
                                    If Double.TryParse(newRowArray.GetValue(3).ToString, tmpDouble) Then
                                        aValues(3) = CDbl(newRowArray.GetValue(3))
                                        If blnApplyRounding AndAlso nDigits <= 15 Then aValues(3) = Math.Round(CDbl(newRowArray.GetValue(3)), nDigits)
                                    Else
                                        aValues(3) = newRowArray.GetValue(3).ToString
                                    End If
                                    If Double.TryParse(newRowArray.GetValue(4).ToString, tmpDouble) Then
                                        aValues(4) = CDbl(newRowArray.GetValue(4))
                                        If blnApplyRounding AndAlso nDigits <= 15 AndAlso Not doNotRoundLastField Then aValues(4) = Math.Round(CDbl(newRowArray.GetValue(4)), nDigits)
                                    Else
                                        aValues(4) = newRowArray.GetValue(4).ToString
                                    End If

                                    dgvRows(colIndex) = CType(DataGridView1.RowTemplate.Clone, DataGridViewRow)
                                    dgvRows(colIndex).CreateCells(DataGridView1, aValues(0), aValues(1), aValues(2), aValues(3), aValues(4))
                                End If
                                colIndex += 1
                            ' More than five pastable columns, or none at all, rejects the whole
                            ' paste.
                            Case Else
                                Return False
                        End Select
                    Else
                        Return False
                    End If
                Next

                ' In VirtualMode the parsed rows are handed back to the caller instead of being
                ' inserted, and the caller must store them.
                If DataGridView1.VirtualMode Then
                    pastedRows = dgvRows
                Else
                    ' Rows selected at or after the insertion point are deselected here, and the
                    ' same indexes are selected again after InsertRange. The insert shifts the old
                    ' rows down, so those indexes then point at pasted rows. Example: with rows 2
                    ' and 3 selected and three rows pasted at 2, rows 2 and 3 end up selected, and
                    ' these are the first two pasted rows. The old rows, now at 5 and 6, are not
                    ' selected.
                    Dim lstSelectedIndexes As New List(Of Integer)
                    For Each item As DataGridViewRow In DataGridView1.SelectedRows
                        If item.Index >= firstSelectedRowIndex Then
                            lstSelectedIndexes.Add(item.Index)
                            item.Selected = False
                        End If
                    Next
                    ' Inserting at an index moves the row at that index down, so the data lands
                    ' before the new row even when the new row is the selected one.
                    DataGridView1.Rows.InsertRange(firstSelectedRowIndex, dgvRows)
                    For Each item In lstSelectedIndexes
                        DataGridView1.Rows(item).Selected = True
                    Next
                End If

                Return True
            Catch
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Copy Chmtable Data into DatagridView
        ''' improve paste new line from excel interactive DGV
        ''' </summary>
        ''' <param name="DataGridView1"></param>
        ''' <param name="strValues"></param>
        ''' <param name="blnApplyRounding"></param>
        ''' <param name="nDigits"></param>
        ''' <param name="doNotRoundLastField"></param>
        ''' <param name="OnlyNum"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Private Shared Function HandlePaste_FromCHMTable(ByVal DataGridView1 As DataGridView, ByVal strValues As String, ByVal blnApplyRounding As Boolean, ByVal nDigits As Integer, ByVal doNotRoundLastField As Boolean, ByVal OnlyNum As Boolean, ByRef pastedRows() As DataGridViewRow) As Boolean
            ' Parses a table whose records are separated by blank lines. The text is split at CR,
            ' Trim removes the LF left at the start of each piece, and the lines of one record are
            ' joined with commas. Example: the lines "1", "2", " ", "3", "4", " " give the records
            ' "1,2" and "3,4". A record is kept only when a blank line follows it, so a last
            ' record without one is dropped. A record with no numeric item, such as a heading, is
            ' skipped. A numeric record with fewer items than pastable columns rejects the whole
            ' paste, and items beyond the column count are ignored. Up to seven pastable columns
            ' are handled. Returns False on any exception.
            Try
                Dim rowIndex As Integer
                Dim firstSelectedRowIndex As Integer
                If DataGridView1.Rows.GetRowCount(DataGridViewElementStates.Selected) > 0 Then
                    firstSelectedRowIndex = DataGridView1.SelectedRows.Item(0).Index
                ElseIf DataGridView1.AllowUserToAddRows Then
                    firstSelectedRowIndex = DataGridView1.RowCount - 1
                Else
                    firstSelectedRowIndex = DataGridView1.RowCount
                End If
                If firstSelectedRowIndex < 0 Then firstSelectedRowIndex = 0

                Dim columnCollection As Array
                Dim newRowArray As Array
                Dim procStringList As New List(Of String)
                Dim procString As String = ""
                'Split the text into lines
                columnCollection = strValues.Split(ControlChars.Cr)

                For rowIndex = 0 To UBound(columnCollection)
                    If CStr(columnCollection.GetValue(rowIndex)).Trim = "" Then
                        'empty line
                        If procString.Trim.Length > 0 Then
                            'remove last comma
                            procStringList.Add(procString.Substring(0, procString.Length - 1))
                        End If
                        procString = ""
                    Else
                        procString &= CStr(columnCollection.GetValue(rowIndex)).Trim & ","
                    End If
                Next

                If procStringList.Count = 0 Then Return False

                Dim dgvRows As New List(Of DataGridViewRow)
                Dim colIndex As Integer = 0
                Dim tmpDouble As Double
                Dim hasNumber As Boolean = True

                For rowIndex = 0 To procStringList.Count - 1
                    newRowArray = procStringList(rowIndex).Split(","c)
                    'try to verify number exists in string array
                    hasNumber = False
                    ' IsNumeric reads the thread culture, which HandlePaste_1 has switched to
                    ' culture-independent number formatting for this parser.
                    For Each item As Object In newRowArray
                        If IsNumeric(CStr(item)) Then
                            hasNumber = True
                        End If
                    Next

                    If hasNumber Then
                        hasNumber = True
                        If GetPastableColumnCount(DataGridView1) <= newRowArray.GetUpperBound(0) + 1 Then
                            'replace all non-number cell by a blank string
                            For I As Integer = 0 To UBound(newRowArray)
                                If Not Double.TryParse(newRowArray.GetValue(I).ToString, tmpDouble) Then
                                    hasNumber = False
                                    ' With OnlyNum, a non-numeric item becomes a single space, so
                                    ' the record keeps its width.
                                    If OnlyNum Then
                                        newRowArray.SetValue(" ", I)
                                    End If
                                Else
                                    hasNumber = True
                                End If
                            Next
                            Select Case GetPastableColumnCount(DataGridView1)
                                Case 1
                                    'One Column
                                    If CStr(newRowArray.GetValue(0)) <> "" Then
                                        Dim aValue As Object
                                        If Double.TryParse(newRowArray.GetValue(0).ToString, tmpDouble) Then
                                            aValue = CType(newRowArray.GetValue(0), Double)
                                            If blnApplyRounding AndAlso nDigits <= 15 AndAlso Not doNotRoundLastField Then aValue = Math.Round(CType(newRowArray.GetValue(0), Double), nDigits)
                                        Else
                                            aValue = newRowArray.GetValue(0).ToString
                                        End If

                                        dgvRows.Add(DirectCast(DataGridView1.RowTemplate.Clone, DataGridViewRow))
                                        dgvRows(colIndex).CreateCells(DataGridView1, aValue)
                                    End If
                                    colIndex += 1
                                Case 2
                                    'Two columns 
                                    Dim aValues(1) As Object
                                    If CStr(newRowArray.GetValue(0)) <> "" AndAlso CStr(newRowArray.GetValue(1)) <> "" Then
                                        If Double.TryParse(newRowArray.GetValue(0).ToString, tmpDouble) Then
                                            aValues(0) = CType(newRowArray.GetValue(0), Double)
                                            If blnApplyRounding AndAlso nDigits <= 15 Then aValues(0) = Math.Round(CType(newRowArray.GetValue(0), Double), nDigits)
                                        Else
                                            aValues(0) = newRowArray.GetValue(0).ToString
                                        End If
                                        If Double.TryParse(newRowArray.GetValue(1).ToString, tmpDouble) Then
                                            aValues(1) = CType(newRowArray.GetValue(1), Double)
                                            If blnApplyRounding AndAlso nDigits <= 15 AndAlso Not doNotRoundLastField Then aValues(1) = Math.Round(CType(newRowArray.GetValue(1), Double), nDigits)
                                        Else
                                            aValues(1) = newRowArray.GetValue(1).ToString
                                        End If
                                        dgvRows.Add(DirectCast(DataGridView1.RowTemplate.Clone, DataGridViewRow))
                                        dgvRows(colIndex).CreateCells(DataGridView1, aValues(0), aValues(1))
                                    End If
                                    colIndex += 1
                                Case 3
                                    'Three columns
                                    Dim aValues(2) As Object
                                    If CStr(newRowArray.GetValue(0)) <> "" AndAlso CStr(newRowArray.GetValue(1)) <> "" AndAlso CStr(newRowArray.GetValue(2)) <> "" Then
                                        If Double.TryParse(newRowArray.GetValue(0).ToString, tmpDouble) Then
                                            aValues(0) = CType(newRowArray.GetValue(0), Double)
                                            If blnApplyRounding AndAlso nDigits <= 15 Then aValues(0) = Math.Round(CType(newRowArray.GetValue(0), Double), nDigits)
                                        Else
                                            aValues(0) = newRowArray.GetValue(0).ToString
                                        End If
                                        If Double.TryParse(newRowArray.GetValue(1).ToString, tmpDouble) Then
                                            aValues(1) = CType(newRowArray.GetValue(1), Double)
                                            If blnApplyRounding AndAlso nDigits <= 15 Then aValues(1) = Math.Round(CType(newRowArray.GetValue(1), Double), nDigits)
                                        Else
                                            aValues(1) = newRowArray.GetValue(1).ToString
                                        End If
                                        If Double.TryParse(newRowArray.GetValue(2).ToString, tmpDouble) Then
                                            aValues(2) = CType(newRowArray.GetValue(2), Double)
                                            If blnApplyRounding AndAlso nDigits <= 15 AndAlso Not doNotRoundLastField Then aValues(2) = Math.Round(CType(newRowArray.GetValue(2), Double), nDigits)
                                        Else
                                            aValues(2) = newRowArray.GetValue(2).ToString
                                        End If
                                        dgvRows.Add(DirectCast(DataGridView1.RowTemplate.Clone, DataGridViewRow))
                                        dgvRows(colIndex).CreateCells(DataGridView1, aValues(0), aValues(1), aValues(2))
                                    End If
                                    colIndex += 1
                                Case 4
                                    'four columns
                                    Dim aValues(3) As Object
                                    If CStr(newRowArray.GetValue(0)) <> "" AndAlso CStr(newRowArray.GetValue(1)) <> "" AndAlso CStr(newRowArray.GetValue(2)) <> "" AndAlso CStr(newRowArray.GetValue(3)) <> "" Then
                                        If Double.TryParse(newRowArray.GetValue(0).ToString, tmpDouble) Then
                                            aValues(0) = CType(newRowArray.GetValue(0), Double)
                                            If blnApplyRounding AndAlso nDigits <= 15 Then aValues(0) = Math.Round(CType(newRowArray.GetValue(0), Double), nDigits)
                                        Else
                                            aValues(0) = newRowArray.GetValue(0).ToString
                                        End If
                                        If Double.TryParse(newRowArray.GetValue(1).ToString, tmpDouble) Then
                                            aValues(1) = CType(newRowArray.GetValue(1), Double)
                                            If blnApplyRounding AndAlso nDigits <= 15 Then aValues(1) = Math.Round(CType(newRowArray.GetValue(1), Double), nDigits)
                                        Else
                                            aValues(1) = newRowArray.GetValue(1).ToString
                                        End If
                                        If Double.TryParse(newRowArray.GetValue(2).ToString, tmpDouble) Then
                                            aValues(2) = CType(newRowArray.GetValue(2), Double)
                                            If blnApplyRounding AndAlso nDigits <= 15 Then aValues(2) = Math.Round(CType(newRowArray.GetValue(2), Double), nDigits)
                                        Else
                                            aValues(2) = newRowArray.GetValue(2).ToString
                                        End If
                                        If Double.TryParse(newRowArray.GetValue(3).ToString, tmpDouble) Then
                                            aValues(3) = CType(newRowArray.GetValue(3), Double)
                                            If blnApplyRounding AndAlso nDigits <= 15 AndAlso Not doNotRoundLastField Then aValues(3) = Math.Round(CType(newRowArray.GetValue(3), Double), nDigits)
                                        Else
                                            aValues(3) = newRowArray.GetValue(3).ToString
                                        End If
                                        dgvRows.Add(DirectCast(DataGridView1.RowTemplate.Clone, DataGridViewRow))
                                        dgvRows(colIndex).CreateCells(DataGridView1, aValues(0), aValues(1), aValues(2), aValues(3))
                                    End If
                                    colIndex += 1
                                Case 5
                                    'five columns
                                    Dim aValues(4) As Object
                                    If CStr(newRowArray.GetValue(0)) <> "" AndAlso CStr(newRowArray.GetValue(1)) <> "" AndAlso CStr(newRowArray.GetValue(2)) <> "" AndAlso CStr(newRowArray.GetValue(3)) <> "" AndAlso CStr(newRowArray.GetValue(4)) <> "" Then
                                        If Double.TryParse(newRowArray.GetValue(0).ToString, tmpDouble) Then
                                            aValues(0) = CType(newRowArray.GetValue(0), Double)
                                            If blnApplyRounding AndAlso nDigits <= 15 Then aValues(0) = Math.Round(CType(newRowArray.GetValue(0), Double), nDigits)
                                        Else
                                            aValues(0) = newRowArray.GetValue(0).ToString
                                        End If
                                        If Double.TryParse(newRowArray.GetValue(1).ToString, tmpDouble) Then
                                            aValues(1) = CType(newRowArray.GetValue(1), Double)
                                            If blnApplyRounding AndAlso nDigits <= 15 Then aValues(1) = Math.Round(CType(newRowArray.GetValue(1), Double), nDigits)
                                        Else
                                            aValues(1) = newRowArray.GetValue(1).ToString
                                        End If
                                        If Double.TryParse(newRowArray.GetValue(2).ToString, tmpDouble) Then
                                            aValues(2) = CType(newRowArray.GetValue(2), Double)
                                            If blnApplyRounding AndAlso nDigits <= 15 Then aValues(2) = Math.Round(CType(newRowArray.GetValue(2), Double), nDigits)
                                        Else
                                            aValues(2) = newRowArray.GetValue(2).ToString
                                        End If
                                        If Double.TryParse(newRowArray.GetValue(3).ToString, tmpDouble) Then
                                            aValues(3) = CType(newRowArray.GetValue(3), Double)
                                            If blnApplyRounding AndAlso nDigits <= 15 Then aValues(3) = Math.Round(CType(newRowArray.GetValue(3), Double), nDigits)
                                        Else
                                            aValues(3) = newRowArray.GetValue(3).ToString
                                        End If
                                        If Double.TryParse(newRowArray.GetValue(4).ToString, tmpDouble) Then
                                            aValues(4) = CType(newRowArray.GetValue(4), Double)
                                            If blnApplyRounding AndAlso nDigits <= 15 AndAlso Not doNotRoundLastField Then aValues(4) = Math.Round(CType(newRowArray.GetValue(4), Double), nDigits)
                                        Else
                                            aValues(4) = newRowArray.GetValue(4).ToString
                                        End If
                                        dgvRows.Add(DirectCast(DataGridView1.RowTemplate.Clone, DataGridViewRow))
                                        dgvRows(colIndex).CreateCells(DataGridView1, aValues(0), aValues(1), aValues(2), aValues(3), aValues(4))
                                    End If
                                    colIndex += 1
                                Case 6
                                    'six columns
                                    Dim aValues(5) As Object
                                    If CStr(newRowArray.GetValue(0)) <> "" AndAlso CStr(newRowArray.GetValue(1)) <> "" AndAlso CStr(newRowArray.GetValue(2)) <> "" AndAlso CStr(newRowArray.GetValue(3)) <> "" AndAlso CStr(newRowArray.GetValue(4)) <> "" AndAlso CStr(newRowArray.GetValue(5)) <> "" Then
                                        If Double.TryParse(newRowArray.GetValue(0).ToString, tmpDouble) Then
                                            aValues(0) = CType(newRowArray.GetValue(0), Double)
                                            If blnApplyRounding AndAlso nDigits <= 15 Then aValues(0) = Math.Round(CType(newRowArray.GetValue(0), Double), nDigits)
                                        Else
                                            aValues(0) = newRowArray.GetValue(0).ToString
                                        End If
                                        If Double.TryParse(newRowArray.GetValue(1).ToString, tmpDouble) Then
                                            aValues(1) = CType(newRowArray.GetValue(1), Double)
                                            If blnApplyRounding AndAlso nDigits <= 15 Then aValues(1) = Math.Round(CType(newRowArray.GetValue(1), Double), nDigits)
                                        Else
                                            aValues(1) = newRowArray.GetValue(1).ToString
                                        End If
                                        If Double.TryParse(newRowArray.GetValue(2).ToString, tmpDouble) Then
                                            aValues(2) = CType(newRowArray.GetValue(2), Double)
                                            If blnApplyRounding AndAlso nDigits <= 15 Then aValues(2) = Math.Round(CType(newRowArray.GetValue(2), Double), nDigits)
                                        Else
                                            aValues(2) = newRowArray.GetValue(2).ToString
                                        End If
                                        If Double.TryParse(newRowArray.GetValue(3).ToString, tmpDouble) Then
                                            aValues(3) = CType(newRowArray.GetValue(3), Double)
                                            If blnApplyRounding AndAlso nDigits <= 15 Then aValues(3) = Math.Round(CType(newRowArray.GetValue(3), Double), nDigits)
                                        Else
                                            aValues(3) = newRowArray.GetValue(3).ToString
                                        End If
                                        If Double.TryParse(newRowArray.GetValue(4).ToString, tmpDouble) Then
                                            aValues(4) = CType(newRowArray.GetValue(4), Double)
                                            If blnApplyRounding AndAlso nDigits <= 15 Then aValues(4) = Math.Round(CType(newRowArray.GetValue(4), Double), nDigits)
                                        Else
                                            aValues(4) = newRowArray.GetValue(4).ToString
                                        End If
                                        If Double.TryParse(newRowArray.GetValue(5).ToString, tmpDouble) Then
                                            aValues(5) = CType(newRowArray.GetValue(5), Double)
                                            If blnApplyRounding AndAlso nDigits <= 15 AndAlso Not doNotRoundLastField Then aValues(5) = Math.Round(CType(newRowArray.GetValue(5), Double), nDigits)
                                        Else
                                            aValues(5) = newRowArray.GetValue(5).ToString
                                        End If
                                        dgvRows.Add(DirectCast(DataGridView1.RowTemplate.Clone, DataGridViewRow))
                                        dgvRows(colIndex).CreateCells(DataGridView1, aValues(0), aValues(1), aValues(2), aValues(3), aValues(4), aValues(5))
                                    End If
                                    colIndex += 1
                                Case 7
                                    'seven columns
                                    Dim aValues(6) As Object
                                    If CStr(newRowArray.GetValue(0)) <> "" AndAlso CStr(newRowArray.GetValue(1)) <> "" AndAlso CStr(newRowArray.GetValue(2)) <> "" AndAlso CStr(newRowArray.GetValue(3)) <> "" AndAlso CStr(newRowArray.GetValue(4)) <> "" AndAlso CStr(newRowArray.GetValue(5)) <> "" Then
                                        If Double.TryParse(newRowArray.GetValue(0).ToString, tmpDouble) Then
                                            aValues(0) = CType(newRowArray.GetValue(0), Double)
                                            If blnApplyRounding AndAlso nDigits <= 15 Then aValues(0) = Math.Round(CType(newRowArray.GetValue(0), Double), nDigits)
                                        Else
                                            aValues(0) = newRowArray.GetValue(0).ToString
                                        End If
                                        If Double.TryParse(newRowArray.GetValue(1).ToString, tmpDouble) Then
                                            aValues(1) = CType(newRowArray.GetValue(1), Double)
                                            If blnApplyRounding AndAlso nDigits <= 15 Then aValues(1) = Math.Round(CType(newRowArray.GetValue(1), Double), nDigits)
                                        Else
                                            aValues(1) = newRowArray.GetValue(1).ToString
                                        End If
                                        If Double.TryParse(newRowArray.GetValue(2).ToString, tmpDouble) Then
                                            aValues(2) = CType(newRowArray.GetValue(2), Double)
                                            If blnApplyRounding AndAlso nDigits <= 15 Then aValues(2) = Math.Round(CType(newRowArray.GetValue(2), Double), nDigits)
                                        Else
                                            aValues(2) = newRowArray.GetValue(2).ToString
                                        End If
                                        If Double.TryParse(newRowArray.GetValue(3).ToString, tmpDouble) Then
                                            aValues(3) = CType(newRowArray.GetValue(3), Double)
                                            If blnApplyRounding AndAlso nDigits <= 15 Then aValues(3) = Math.Round(CType(newRowArray.GetValue(3), Double), nDigits)
                                        Else
                                            aValues(3) = newRowArray.GetValue(3).ToString
                                        End If
                                        If Double.TryParse(newRowArray.GetValue(4).ToString, tmpDouble) Then
                                            aValues(4) = CType(newRowArray.GetValue(4), Double)
                                            If blnApplyRounding AndAlso nDigits <= 15 Then aValues(4) = Math.Round(CType(newRowArray.GetValue(4), Double), nDigits)
                                        Else
                                            aValues(4) = newRowArray.GetValue(4).ToString
                                        End If
                                        If Double.TryParse(newRowArray.GetValue(5).ToString, tmpDouble) Then
                                            aValues(5) = CType(newRowArray.GetValue(5), Double)
                                            If blnApplyRounding AndAlso nDigits <= 15 Then aValues(5) = Math.Round(CType(newRowArray.GetValue(5), Double), nDigits)
                                        Else
                                            aValues(5) = newRowArray.GetValue(5).ToString
                                        End If
                                        If Double.TryParse(newRowArray.GetValue(6).ToString, tmpDouble) Then
                                            aValues(6) = CType(newRowArray.GetValue(6), Double)
                                            If blnApplyRounding AndAlso nDigits <= 15 AndAlso Not doNotRoundLastField Then aValues(6) = Math.Round(CType(newRowArray.GetValue(6), Double), nDigits)
                                        Else
                                            aValues(6) = newRowArray.GetValue(6).ToString
                                        End If
                                        dgvRows.Add(DirectCast(DataGridView1.RowTemplate.Clone, DataGridViewRow))
                                        dgvRows(colIndex).CreateCells(DataGridView1, aValues(0), aValues(1), aValues(2), aValues(3), aValues(4), aValues(5), aValues(6))
                                    End If
                                    colIndex += 1
                                Case Else
                                    Return False
                            End Select
                        Else
                            Return False
                        End If
                    Else
                        Continue For
                    End If
                Next

                If DataGridView1.VirtualMode Then
                    pastedRows = dgvRows.ToArray
                Else
                    Dim lstSelectedIndexes As New List(Of Integer)
                    For Each item As DataGridViewRow In DataGridView1.SelectedRows
                        If item.Index >= firstSelectedRowIndex Then
                            lstSelectedIndexes.Add(item.Index)
                            item.Selected = False
                        End If
                    Next
                    DataGridView1.Rows.InsertRange(firstSelectedRowIndex, dgvRows.ToArray)
                    For Each item In lstSelectedIndexes
                        DataGridView1.Rows(item).Selected = True
                    Next
                End If

                Return True
            Catch
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Copy from the clipboard ="," or ="tab", strValues is a return string from clipboard
        ''' Hanlde paste data from clipboard into datagrid view. make sure that data are organized row by row,col by col
        ''' </summary>
        ''' <param name="DataGridView1"></param>
        ''' <param name="strValues">DataString is a return string from clipboard</param>
        ''' <param name="Separator">paste action use as a model for paste style. support = vbTab and "," (since data from excel is csv type), = vbcrlf</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Private Shared Function HandlePaste_FromOtherCells(ByVal DataGridView1 As DataGridView, ByVal strValues As String, ByVal Separator As Char, ByVal blnApplyRounding As Boolean, ByVal nDigits As Integer, ByVal doNotRoundLastField As Boolean, ByVal OnlyNum As Boolean, ByRef pastedRows() As DataGridViewRow) As Boolean
            ' Create the array of rows to hold the pasted data
            Dim rowIndex As Integer
            ' Parses rows separated by CR and cells separated by Separator. The LF left at the
            ' start of each row does not stop a number from parsing, because Double.TryParse
            ' allows leading white space. With OnlyNum, non-numeric cells are removed rather than
            ' blanked, so the remaining cells shift left: the cells "A", "1", "2" fill two columns
            ' with 1 and 2. A row with fewer cells than pastable columns rejects the whole paste,
            ' and extra cells are ignored. Error messages appear only for the comma separator, so
            ' a failed tab parse is silent and HandlePaste_1 can fall back to another parser.
            Dim firstSelectedRowIndex As Integer
            Try
                If DataGridView1.Rows.GetRowCount(DataGridViewElementStates.Selected) > 0 Then
                    firstSelectedRowIndex = DataGridView1.SelectedRows.Item(0).Index

                Else
                    If DataGridView1.AllowUserToAddRows Then
                        firstSelectedRowIndex = DataGridView1.RowCount - 1
                    Else
                        firstSelectedRowIndex = DataGridView1.RowCount
                    End If

                End If
                If firstSelectedRowIndex < 0 Then firstSelectedRowIndex = 0

                Dim rows As Array = strValues.Split(ControlChars.Cr)
                Dim newRowArray As ArrayList

                If rows.Length = 0 Then
                    Return False
                End If
                Dim newRows(rows.Length - 1) As DataGridViewRow
                Dim colIndex As Integer
                colIndex = 0

                For rowIndex = 0 To UBound(rows)
                    Dim tmpDouble As Double
                    If CStr(rows.GetValue(rowIndex)).Trim <> "" Then
                        ' A last line that holds only the separator, such as a trailing ",", is
                        ' not treated as a data row.
                        If rowIndex <> UBound(rows) OrElse CStr(rows.GetValue(rowIndex)).Trim <> CStr(Separator) Then
                            newRowArray = New ArrayList(CStr(rows.GetValue(rowIndex)).Split(Separator))
                            'first pass, remove this cell if not number
                            For i = newRowArray.Count - 1 To 0 Step -1
                                If Not Double.TryParse(newRowArray.Item(i).ToString, tmpDouble) Then
                                    If OnlyNum Then
                                        newRowArray.RemoveAt(i)
                                    End If
                                End If
                            Next

                            If GetPastableColumnCount(DataGridView1) <= newRowArray.Count Then
                                Dim tmpCellValue As Object
                                Dim columnCount As Integer = GetPastableColumnCount(DataGridView1)
                                Dim aValues(columnCount - 1) As Object
                                Dim boolEmptyData As Boolean = True
                                For i = 0 To columnCount - 1
                                    tmpCellValue = newRowArray.Item(i)
                                    ' The flag starts True and turns False at the first empty
                                    ' cell. The loop then stops, and no row is created for that
                                    ' line.
                                    If CStr(tmpCellValue) <> "" Then
                                        If Double.TryParse(tmpCellValue.ToString, tmpDouble) Then
                                            aValues(i) = tmpDouble
                                            ' Every column is rounded, except the last one when
                                            ' doNotRoundLastField is set.
                                            If blnApplyRounding AndAlso nDigits <= 15 AndAlso (i < columnCount - 1 OrElse Not doNotRoundLastField) Then aValues(i) = Math.Round(tmpDouble, nDigits)
                                        Else
                                            aValues(i) = tmpCellValue.ToString
                                        End If
                                    Else
                                        boolEmptyData = False
                                        Exit For
                                    End If
                                Next i
                                If boolEmptyData Then
                                    newRows(colIndex) = CType(DataGridView1.RowTemplate.Clone, DataGridViewRow)
                                    newRows(colIndex).CreateCells(DataGridView1, aValues)
                                End If

                                colIndex += 1
                            Else
                                If Separator = ","c Then
                                    MessageBox.Show(GlobalSettings.Language.Translate("WrongFormatOfData"), GlobalSettings.Language.Translate("TR_Paste"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                                End If
                                Return False
                            End If
                        End If
                    End If

                Next rowIndex

                'delete empty row at the end of the array if exist
                If colIndex < newRows.Length Then
                    ' Shrinks the array to the rows that were counted, dropping the slots of blank
                    ' lines.
                    ReDim Preserve newRows(colIndex - 1)
                End If

                If DataGridView1.VirtualMode Then
                    pastedRows = newRows
                Else
                    Dim lstSelectedIndexes As New List(Of Integer)
                    For Each item As DataGridViewRow In DataGridView1.SelectedRows
                        If item.Index >= firstSelectedRowIndex Then
                            lstSelectedIndexes.Add(item.Index)
                            item.Selected = False
                        End If
                    Next
                    DataGridView1.Rows.InsertRange(firstSelectedRowIndex, newRows)
                    For Each item In lstSelectedIndexes
                        DataGridView1.Rows(item).Selected = True
                    Next
                End If

                Return True
            Catch ex As Exception
                If Separator = ","c Then
                    MessageBox.Show(ex.ToString(), GlobalSettings.Language.Translate("TR_Paste"), MessageBoxButtons.OK, MessageBoxIcon.Error)
                End If
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Paste a geometry Node from SYMENIA into DataGridView
        ''' </summary>
        ''' <param name="DataGridView1"></param>
        ''' <param name="geoNode"></param>
        ''' <param name="blnApplyRounding"></param>
        ''' <param name="nDigits"></param>
        ''' <param name="doNotRoundLastField"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Private Shared Function HandlePaste_FromGeometryNode(ByVal DataGridView1 As DataGridView, ByVal geoNode As GeometryNode, ByVal blnApplyRounding As Boolean, ByVal nDigits As Integer, ByVal doNotRoundLastField As Boolean, ByRef pastedRows() As DataGridViewRow) As Boolean
            ' Create the array of rows to hold the pasted data
            Dim i As Integer
            ' Turns the points of a copied geometry node into rows, one point per row. One, two or
            ' three pastable columns take X; X and Y; or X, Y and Z. A grid node needs current X,
            ' Y and Z arrays with at least one value each, and is converted to a polygon. An
            ' indexed mesh is expanded from its nodes and indexes. Other data types, an empty
            ' point set, or more than three columns return False. Example: with two columns and
            ' nDigits 1, the point (1.234, 5.678, 9) gives the row 1.2, 5.7, and Z is not pasted.
            Dim firstSelectedRowIndex As Integer
            Try
                If DataGridView1.Rows.GetRowCount(DataGridViewElementStates.Selected) > 0 Then
                    firstSelectedRowIndex = DataGridView1.SelectedRows.Item(0).Index

                Else
                    If DataGridView1.AllowUserToAddRows Then
                        firstSelectedRowIndex = DataGridView1.RowCount - 1
                    Else
                        firstSelectedRowIndex = DataGridView1.RowCount
                    End If
                End If
                If firstSelectedRowIndex < 0 Then firstSelectedRowIndex = 0

                Dim rowPoints As Polygon3d = Nothing

                Select Case geoNode.DataType
                    Case GeometryNode.GEOMETRY_DATA_TYPE.GRID
                        If geoNode.GridXCurrent Is Nothing OrElse geoNode.GridXCurrent.Count = 0 Then
                            Return False
                        End If
                        If geoNode.GridYCurrent Is Nothing OrElse geoNode.GridYCurrent.Count = 0 Then
                            Return False
                        End If
                        If geoNode.GridZCurrent Is Nothing OrElse geoNode.GridZCurrent.Count = 0 Then
                            Return False
                        End If

                        rowPoints = geoNode.GridCurrentAsPolygon
                    Case GeometryNode.GEOMETRY_DATA_TYPE.MESH
                        If geoNode.IsIndexedMesh Then
                            rowPoints = Miscellaneous.GetMeshFromNodesAndIndexes(geoNode.PointsCurrent, geoNode.MeshCurrent)
                        Else
                            rowPoints = geoNode.PointsCurrent
                        End If
                    Case GeometryNode.GEOMETRY_DATA_TYPE.POLYGON, GeometryNode.GEOMETRY_DATA_TYPE.REGION, GeometryNode.GEOMETRY_DATA_TYPE.POLYLINE, GeometryNode.GEOMETRY_DATA_TYPE.LINESEGMENTS, GeometryNode.GEOMETRY_DATA_TYPE.SCATTER
                        rowPoints = geoNode.PointsCurrent
                    Case Else
                        Return False
                End Select

                ' A node without points returns False, which HandlePaste_1 passes on as the paste
                ' result without a message.
                If rowPoints Is Nothing OrElse rowPoints.Count = 0 Then Return False
                Dim newRows(rowPoints.Count - 1) As DataGridViewRow
                Dim colIndex As Integer
                colIndex = 0

                For i = 0 To rowPoints.Count - 1
                    If GetPastableColumnCount(DataGridView1) <= 3 Then
                        'up to three columns
                        Select Case GetPastableColumnCount(DataGridView1)
                            Case 1
                                'one columns
                                Dim aValue As Object = rowPoints(i).X
                                If blnApplyRounding AndAlso nDigits <= 15 AndAlso Not doNotRoundLastField Then aValue = Math.Round(rowPoints(i).X, nDigits)

                                newRows(colIndex) = CType(DataGridView1.RowTemplate.Clone, DataGridViewRow)
                                newRows(colIndex).CreateCells(DataGridView1, aValue)
                                colIndex += 1
                            Case 2
                                'two columns
                                Dim aValues(1) As Object
                                aValues(0) = rowPoints(i).X
                                aValues(1) = rowPoints(i).Y

                                If blnApplyRounding AndAlso nDigits <= 15 Then aValues(0) = Math.Round(rowPoints(i).X, nDigits)
                                If blnApplyRounding AndAlso nDigits <= 15 AndAlso Not doNotRoundLastField Then aValues(1) = Math.Round(rowPoints(i).Y, nDigits)

                                newRows(colIndex) = CType(DataGridView1.RowTemplate.Clone, DataGridViewRow)
                                newRows(colIndex).CreateCells(DataGridView1, aValues(0), aValues(1))
                                colIndex += 1
                            Case 3
                                'three columns
                                Dim aValues(2) As Object
                                aValues(0) = rowPoints(i).X
                                aValues(1) = rowPoints(i).Y
                                aValues(2) = rowPoints(i).Z
                                If blnApplyRounding AndAlso nDigits <= 15 Then aValues(0) = Math.Round(rowPoints(i).X, nDigits)
                                If blnApplyRounding AndAlso nDigits <= 15 Then aValues(1) = Math.Round(rowPoints(i).Y, nDigits)
                                If blnApplyRounding AndAlso nDigits <= 15 AndAlso Not doNotRoundLastField Then aValues(2) = Math.Round(rowPoints(i).Z, nDigits)

                                newRows(colIndex) = CType(DataGridView1.RowTemplate.Clone, DataGridViewRow)
                                newRows(colIndex).CreateCells(DataGridView1, aValues(0), aValues(1), aValues(2))
                                colIndex += 1
                            Case Else
                                MessageBox.Show(GlobalSettings.Language.Translate("WrongFormatOfData"), GlobalSettings.Language.Translate("TR_Paste"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                                Return False
                        End Select

                    Else
                        MessageBox.Show(GlobalSettings.Language.Translate("WrongFormatOfData"), GlobalSettings.Language.Translate("TR_Paste"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                        Return False
                    End If

                Next i

                'delete empty row at the end of the array if exist
                If colIndex < newRows.Length Then
                    ReDim Preserve newRows(colIndex - 1)
                End If

                If DataGridView1.VirtualMode Then
                    pastedRows = newRows
                Else
                    Dim lstSelectedIndexes As New List(Of Integer)
                    For Each item As DataGridViewRow In DataGridView1.SelectedRows
                        If item.Index >= firstSelectedRowIndex Then
                            lstSelectedIndexes.Add(item.Index)
                            item.Selected = False
                        End If
                    Next
                    DataGridView1.Rows.InsertRange(firstSelectedRowIndex, newRows)
                    For Each item In lstSelectedIndexes
                        DataGridView1.Rows(item).Selected = True
                    Next
                End If

                Return True
            Catch ex As Exception
                MessageBox.Show(ex.ToString(), GlobalSettings.Language.Translate("TR_Paste"), MessageBoxButtons.OK, MessageBoxIcon.Error)
                Return False
            End Try
        End Function

        Private Shared Function HandlePaste_FromXls(ByVal DataGridView1 As DataGridView, ByVal objExcelData As IDataObject, ByVal blnApplyRounding As Boolean, ByVal nDigits As Integer, ByVal doNotRoundLastField As Boolean, ByVal OnlyNum As Boolean, ByRef pastedRows() As DataGridViewRow) As Boolean
            ' Reads the CSV clipboard entry as a stream. Cells are split at the current culture's
            ' TextInfo.ListSeparator, not at a fixed comma: "," under en-US and ";" under de-DE.
            ' The copy methods in this class write the same separator between cells. Up to eight
            ' pastable columns are handled. Returns True even when no row was
            ' produced, and returns False after showing an exception.
            Dim csvReader As New StreamReader(CType(objExcelData.GetData(DataFormats.CommaSeparatedValue), Stream))
            Try
                Dim line As String
                Dim lineCols() As String
                Dim nStartingRow As Integer

                If DataGridView1.Rows.GetRowCount(DataGridViewElementStates.Selected) > 0 Then
                    nStartingRow = DataGridView1.SelectedRows.Item(0).Index
                Else
                    If DataGridView1.AllowUserToAddRows Then
                        nStartingRow = DataGridView1.RowCount - 1
                    Else
                        nStartingRow = DataGridView1.RowCount
                    End If
                End If

                If nStartingRow < 0 Then nStartingRow = 0

                Dim dgvRows(1) As DataGridViewRow
                Dim count As Integer = 0

                ' Peek returns -1 at the end of the data and 0 for a NUL character, so reading
                ' also stops at a NUL instead of treating it as a line.
                While csvReader.Peek > 0
                    'RQF-771
                    'text data pasted into the clipboard by excel might have a return character within a cell.
                    'excel puts double quotes around the text when there is a new line in the cell.
                    'so, if a double quote is present, read until the second double quote
                    line = csvReader.ReadLine
                    ' Removes the quotes around a cell and deletes any list separators inside the
                    ' quoted text, so that cell is not split later. Example with ",": the line
                    ' a,"1,234",b becomes a,1234,b. A quote with no partner on its line pulls in
                    ' the next line, joined with a space, to handle cells that contain a line
                    ' break. At the end of the data, a lone quote is simply removed. This repeats
                    ' until no quote is left on the line.
                    While line.Contains(Chr(34))
                        Dim firstQuote As Integer = line.IndexOf(Chr(34))
                        Dim secondQuote As Integer = line.IndexOf(Chr(34), firstQuote + 1)
                        If secondQuote > firstQuote Then
                            'ctc#1797, sometimes when a return is embedded into a cell of text, excel copies it with a quote at the beginning
                            Dim str As String = ""
                            If firstQuote > 0 Then str = line.Substring(0, firstQuote)

                            str &= line.Substring(firstQuote + 1, secondQuote - firstQuote - 1).Replace(System.Threading.Thread.CurrentThread.CurrentCulture.TextInfo.ListSeparator, "")

                            str &= line.Substring(secondQuote + 1)

                            line = str
                        ElseIf csvReader.Peek >= 0 Then
                            'the quoted cell goes on in the next line
                            line &= " " & csvReader.ReadLine
                        Else
                            line = line.Remove(firstQuote, 1)
                        End If
                    End While




                    ' ToCharArray makes each character of a multi-character list separator split
                    ' the line on its own.
                    lineCols = line.Split(Thread.CurrentThread.CurrentCulture.TextInfo.ListSeparator.ToCharArray)
                    ' With OnlyNum, a line that produced a single cell but contains spaces is
                    ' split again on spaces and tabs, with empty parts dropped. This lets numbers
                    ' aligned with whitespace still fill several columns.
                    If lineCols.Length = 1 AndAlso OnlyNum AndAlso line.Contains(" ") Then
                        lineCols = line.Split(New String() {" ", vbTab}, StringSplitOptions.RemoveEmptyEntries)
                    End If
                    ' A line is used when it has at least as many cells as pastable columns and a
                    ' non-empty first cell. Extra cells are ignored.
                    If GetPastableColumnCount(DataGridView1) <= lineCols.GetUpperBound(0) + 1 AndAlso CStr(lineCols.GetValue(0)) <> "" Then

                        Dim boolHasEmptyCell As Boolean = False
                        Dim newRow(GetPastableColumnCount(DataGridView1) - 1) As Object
                        For cellIndex As Integer = 0 To GetPastableColumnCount(DataGridView1) - 1
                            Dim cellVal As String = CStr(lineCols.GetValue(cellIndex))
                            ' Once a cell is empty the flag stays set, later cells are not
                            ' converted, and the row is skipped below.
                            If cellVal = "" Then boolHasEmptyCell = True
                            Dim tmpDouble As Double
                            If Double.TryParse(cellVal, tmpDouble) AndAlso Not boolHasEmptyCell Then
                                newRow(cellIndex) = tmpDouble
                                ' Every column is rounded, except the last one when
                                ' doNotRoundLastField is set.
                                If blnApplyRounding AndAlso nDigits <= 15 AndAlso (cellIndex < GetPastableColumnCount(DataGridView1) - 1 OrElse Not doNotRoundLastField) Then newRow(cellIndex) = Math.Round(tmpDouble, nDigits)
                            ElseIf Not Double.TryParse(cellVal, tmpDouble) AndAlso Not boolHasEmptyCell Then
                                If OnlyNum Then
                                    ' With OnlyNum, everything except digits, '.' and ',' is
                                    ' stripped, and the cell is kept if the rest parses. The kept
                                    ' value is stored as text, not as a Double. Example: "12.5 m"
                                    ' becomes "12.5". A minus sign is stripped too, so "-3 m"
                                    ' becomes "3".
                                    cellVal = System.Text.RegularExpressions.Regex.Replace(cellVal, "[^\d\.\,]", "")
                                    If Not Double.TryParse(cellVal, tmpDouble) Then
                                        newRow(cellIndex) = ""
                                        boolHasEmptyCell = True
                                    Else
                                        newRow(cellIndex) = cellVal
                                    End If
                                Else
                                    newRow(cellIndex) = cellVal
                                End If
                            Else
                                boolHasEmptyCell = True
                            End If

                        Next

                        ' The array doubles when it is full (2, 4, 8 and so on) and is cut down to
                        ' count after the loop.
                        If count >= dgvRows.Length Then
                            ReDim Preserve dgvRows(dgvRows.Length * 2 - 1)
                        End If
                        Select Case GetPastableColumnCount(DataGridView1)
                            Case 1
                                ' A row with an empty cell, or a cell that OnlyNum could not turn
                                ' into a number, is dropped silently and not counted.
                                If boolHasEmptyCell Then Continue While
                                dgvRows(count) = CType(DataGridView1.RowTemplate.Clone, DataGridViewRow)
                                dgvRows(count).CreateCells(DataGridView1, newRow(0))
                                count += 1
                            Case 2
                                If boolHasEmptyCell Then Continue While
                                dgvRows(count) = CType(DataGridView1.RowTemplate.Clone, DataGridViewRow)
                                dgvRows(count).CreateCells(DataGridView1, newRow(0), newRow(1))
                                count += 1
                            Case 3
                                If boolHasEmptyCell Then Continue While
                                dgvRows(count) = CType(DataGridView1.RowTemplate.Clone, DataGridViewRow)
                                dgvRows(count).CreateCells(DataGridView1, newRow(0), newRow(1), newRow(2))
                                count += 1
                            Case 4
                                If boolHasEmptyCell Then Continue While
                                dgvRows(count) = CType(DataGridView1.RowTemplate.Clone, DataGridViewRow)
                                dgvRows(count).CreateCells(DataGridView1, newRow(0), newRow(1), newRow(2), newRow(3))
                                count += 1
                            Case 5
                                If boolHasEmptyCell Then Continue While
                                dgvRows(count) = CType(DataGridView1.RowTemplate.Clone, DataGridViewRow)
                                dgvRows(count).CreateCells(DataGridView1, newRow(0), newRow(1), newRow(2), newRow(3), newRow(4))
                                count += 1
                            Case 6
                                If boolHasEmptyCell Then Continue While
                                dgvRows(count) = CType(DataGridView1.RowTemplate.Clone, DataGridViewRow)
                                dgvRows(count).CreateCells(DataGridView1, newRow(0), newRow(1), newRow(2), newRow(3), newRow(4), newRow(5))
                                count += 1
                            Case 7
                                If boolHasEmptyCell Then Continue While
                                dgvRows(count) = CType(DataGridView1.RowTemplate.Clone, DataGridViewRow)
                                dgvRows(count).CreateCells(DataGridView1, newRow(0), newRow(1), newRow(2), newRow(3), newRow(4), newRow(5), newRow(6))
                                count += 1
                            Case 8
                                If boolHasEmptyCell Then Continue While
                                dgvRows(count) = CType(DataGridView1.RowTemplate.Clone, DataGridViewRow)
                                dgvRows(count).CreateCells(DataGridView1, newRow(0), newRow(1), newRow(2), newRow(3), newRow(4), newRow(5), newRow(6), newRow(7))
                                count += 1
                            Case Else
                                MessageBox.Show(GlobalSettings.Language.Translate("needToHandle8ColumnsData"), GlobalSettings.Language.Translate("HandlePaste"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                                Return False
                        End Select
                    ElseIf GetPastableColumnCount(DataGridView1) > lineCols.GetUpperBound(0) + 1 OrElse CStr(lineCols.GetValue(0)) <> "" Then
                        'If the check is GetPastableColumnCount(DataGridView1) = lineCols.GetUpperBound(0) + 1, number of paste columns is equal to number of blank row's columns
                        If GetPastableColumnCount(DataGridView1) >= lineCols.GetUpperBound(0) + 1 Then
                            ' This branch is reached for a line with too few cells, or for one
                            ' with enough cells but an empty first cell. The second kind is
                            ' skipped without a message. A line with more than one cell but too
                            ' few aborts the paste. A single-cell line only raises count and
                            ' creates no row, which marks the single-cell case to be handled after
                            ' the loop.
                            If lineCols.Length > 1 Then
                                MessageBox.Show(GlobalSettings.Language.Translate("TR_PasteDataNotMatchDataGridViewColumn"), GlobalSettings.Language.Translate("TR_Paste"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                                Return False
                            Else
                                count += 1
                            End If
                        Else
                            MessageBox.Show(GlobalSettings.Language.Translate("WrongFormatOfData"), GlobalSettings.Language.Translate("TR_Paste"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                            Return False
                        End If
                    End If
                End While

                If count > 0 Then
                    ' When there is one single-cell line and no row, the first line is read again.
                    ' If it is one cell, its text is written into every selected cell, with no
                    ' rounding or number check. DiscardBufferedData must run before the seek,
                    ' because the reader has already buffered text past the position being reset.
                    If count = 1 AndAlso dgvRows(0) Is Nothing Then
                        'when there is no space between cells, no dgvrow is created
                        csvReader.DiscardBufferedData()
                        csvReader.BaseStream.Seek(0, SeekOrigin.Begin)
                        line = csvReader.ReadLine
                        While line.Contains(Chr(34))
                            Dim firstQuote As Integer = line.IndexOf(Chr(34))
                            Dim secondQuote As Integer = line.IndexOf(Chr(34), firstQuote + 1)
                            If secondQuote > firstQuote Then
                                'ctc#1797, sometimes when a return is embedded into a cell of text, excel copies it with a quote at the beginning
                                Dim str As String = ""
                                If firstQuote > 0 Then str = line.Substring(0, firstQuote)

                                str &= line.Substring(firstQuote + 1, secondQuote - firstQuote - 1).Replace(System.Threading.Thread.CurrentThread.CurrentCulture.TextInfo.ListSeparator, "")

                                str &= line.Substring(secondQuote + 1)

                                line = str
                            ElseIf csvReader.Peek >= 0 Then
                                'the quoted cell goes on in the next line
                                line &= " " & csvReader.ReadLine
                            Else
                                line = line.Remove(firstQuote, 1)
                            End If
                        End While
                        lineCols = line.Split(Thread.CurrentThread.CurrentCulture.TextInfo.ListSeparator.ToCharArray)
                        If lineCols.Length = 1 AndAlso OnlyNum AndAlso line.Contains(" ") Then
                            lineCols = line.Split(New String() {" ", vbTab}, StringSplitOptions.RemoveEmptyEntries)
                        End If
                        'when text without number was paste into a cell, copy the first cell to other selected cells
                        If lineCols.Length = 1 AndAlso DataGridView1.SelectedCells.Count > 0 Then
                            For Each dgcell As DataGridViewCell In DataGridView1.SelectedCells
                                dgcell.Value = lineCols(0)
                            Next
                        End If
                    Else
                        ' Cuts off the unused growth slots so that only filled slots are inserted
                        ' or returned.
                        ReDim Preserve dgvRows(count - 1)

                        If DataGridView1.VirtualMode Then
                            pastedRows = dgvRows
                        Else
                            Dim lstSelectedIndexes As New List(Of Integer)
                            For Each item As DataGridViewRow In DataGridView1.SelectedRows
                                If item.Index >= nStartingRow Then
                                    lstSelectedIndexes.Add(item.Index)
                                    item.Selected = False
                                End If
                            Next
                            DataGridView1.Rows.InsertRange(nStartingRow, dgvRows)
                            For Each item In lstSelectedIndexes
                                DataGridView1.Rows(item).Selected = True
                            Next
                            pastedRows = dgvRows
                        End If
                    End If

                End If
                Return True
            Catch ex As Exception
                MessageBox.Show(ex.ToString(), GlobalSettings.Language.Translate("TR_Paste"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Finally
                ' Closing the reader also closes the clipboard stream it wraps.
                If csvReader IsNot Nothing Then csvReader.Close()
            End Try
        End Function

#Region "Sorting"
        ''' <summary>
        ''' Sorting data following colIndex ASC. Can sort up to 4 columns
        ''' </summary>
        ''' <param name="DataGridView1"></param>
        ''' <param name="colIndex"></param>
        ''' <remarks></remarks>
        Public Shared Sub SortData_ASC(ByVal DataGridView1 As DataGridView, ByVal colIndex As Integer)
            ' Sorts the grid in place by column 0 or column 1 and carries up to four columns
            ' along. Nothing happens when any cell of a data row in the pastable columns is empty
            ' or does not parse as Single. Values are read and written back as Single, so digits
            ' beyond Single precision are lost: 1.23456789 comes back as about 1.234568. For any
            ' other colIndex, or for a single column, NotImplementedYet is shown and the cells are
            ' written back unchanged.
            Dim r1 As ArrayList = New ArrayList()
            Dim r2 As ArrayList = New ArrayList()
            Dim r3 As ArrayList = New ArrayList()
            Dim r4 As ArrayList = New ArrayList()
            Try
                'Check all rows with new rows
                For Each rowTemp As DataGridViewRow In DataGridView1.Rows
                    If rowTemp.IsNewRow Then Continue For
                    For i As Integer = 0 To GetPastableColumnCount(DataGridView1) - 1
                        Dim v1 As Single
                        If rowTemp.Cells(i).Value Is Nothing OrElse Not Single.TryParse(rowTemp.Cells(i).Value.ToString, v1) Then Exit Sub
                    Next
                Next

                For i As Integer = 0 To DataGridView1.RowCount - 1
                    ' The new row's cells hold Nothing, so the new row adds no entries to the
                    ' lists.
                    If DataGridView1.Rows(i).Cells(0).Value IsNot Nothing Then r1.Add(CType(DataGridView1.Rows(i).Cells(0).Value, Single))
                    If GetPastableColumnCount(DataGridView1) > 1 AndAlso DataGridView1.Rows(i).Cells(1).Value IsNot Nothing Then r2.Add(CType(DataGridView1.Rows(i).Cells(1).Value, Single))
                    If GetPastableColumnCount(DataGridView1) > 2 AndAlso DataGridView1.Rows(i).Cells(2).Value IsNot Nothing Then r3.Add(CType(DataGridView1.Rows(i).Cells(2).Value, Single))
                    If GetPastableColumnCount(DataGridView1) > 3 AndAlso DataGridView1.Rows(i).Cells(3).Value IsNot Nothing Then r4.Add(CType(DataGridView1.Rows(i).Cells(3).Value, Single))
                Next
                If r1.Count < 2 AndAlso r2.Count < 2 AndAlso r4.Count < 2 Then Exit Sub
                'quick sort. r1, r2 , r3 and r4 are arrays of floats
                If colIndex = 0 Then
                    If r4.Count > 0 Then
                        QuickSortIncreasing_4(r1, r2, r3, r4, 0, r1.Count - 1)
                    ElseIf r3.Count > 0 Then
                        QuickSortIncreasing_3(r1, r2, r3, 0, r1.Count - 1)
                    ElseIf r2.Count > 0 Then
                        QuickSortIncreasing_ForSingleArray(r1, r2, 0, r1.Count - 1)
                    Else
                        MessageBox.Show(GlobalSettings.Language.Translate("NotImplementedYet"), GlobalSettings.Language.Translate("SortingData"), MessageBoxButtons.OK, MessageBoxIcon.Error)
                    End If
                ElseIf colIndex = 1 Then
                    If r4.Count > 0 Then
                        ' For column 1, the lists of columns 0 and 1 swap places in the call
                        ' compared with the column-0 sort.
                        QuickSortIncreasing_4(r2, r1, r3, r4, 0, r1.Count - 1)
                    ElseIf r3.Count > 0 Then
                        QuickSortIncreasing_3(r2, r1, r3, 0, r1.Count - 1)
                    ElseIf r2.Count > 0 Then
                        QuickSortIncreasing_ForSingleArray(r2, r1, 0, r1.Count - 1)
                    Else
                        MessageBox.Show(GlobalSettings.Language.Translate("NotImplementedYet"), GlobalSettings.Language.Translate("SortingData"), MessageBoxButtons.OK, MessageBoxIcon.Error)
                    End If
                Else
                    MessageBox.Show(GlobalSettings.Language.Translate("NotImplementedYet"), GlobalSettings.Language.Translate("SortingData"), MessageBoxButtons.OK, MessageBoxIcon.Error)
                End If
                For i As Integer = 0 To r1.Count - 1
                    DataGridView1.Rows(i).Cells(0).Value = CType(r1(i), Single)
                    If r2.Count > 0 Then DataGridView1.Rows(i).Cells(1).Value = CType(r2(i), Single)
                    If r3.Count > 0 Then DataGridView1.Rows(i).Cells(2).Value = CType(r3(i), Single)
                    If r4.Count > 0 Then DataGridView1.Rows(i).Cells(3).Value = CType(r4(i), Single)
                Next
            Catch ex As Exception
                MessageBox.Show(ex.ToString(), GlobalSettings.Language.Translate("SortingData"), MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try
        End Sub

#End Region

        ''' <summary>
        ''' Sort following colIndex and remove rows whose value in that column repeats the previous row
        ''' </summary>
        ''' <param name="DataGridView1"></param>
        ''' <param name="colIndex"></param>
        ''' <param name="s"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Shared Function RemoveDuplicates(ByVal DataGridView1 As DataGridView, ByVal colIndex As Integer, ByRef s As String) As Integer
            ' Removes every row whose value in colIndex equals the value in the row above, and
            ' returns how many rows were removed. A grid whose only row has an empty first cell
            ' returns 0 at once. The grid is sorted first so that equal values sit next to each
            ' other. When SortData_ASC declines to sort, only rows that already sit next to each
            ' other are found. A cell matches only when it holds an Integer, Single or Double
            ' exactly equal to the cell above, so text and other types never match. From each run
            ' of equal rows the first is kept. Example: equal values in rows 4, 5 and 6 remove
            ' rows 5 and 6. No confirmation is asked.
            If DataGridView1.Rows.Count = 1 AndAlso DataGridView1.Rows(0).Cells(0).Value Is Nothing Then Return 0

            'Sort the data of the dataGridView following colIndex
            SortData_ASC(DataGridView1, colIndex)

            'Check duplicates and delete
            Dim count As Integer = 0
            s = ""
            Dim list As New List(Of Integer)
            Dim remaining As Boolean = False
            ' s lists at most maxItems pairs as (value, other column), where the other column is
            ' column 1, or column 0 when colIndex is not 0. Further duplicates add a final "..."
            ' line. Pairs are listed from the bottom of the grid upward. This method reuses the
            ' shared CSV builder, so any previous content of that builder is lost.
            Dim maxItems As Integer = 20 'Note: have to change it accordingly to the formatting for displaying interactive number

            'Used for Speed
            _myCSVText.Length = 0

            With DataGridView1.Rows
                For I As Integer = .Count - 1 To 1 Step -1
                    If .Item(I).Cells(colIndex).Value IsNot Nothing AndAlso .Item(I - 1).Cells(colIndex).Value IsNot Nothing Then
                        'Remove by Integer, Single or Double 
                        If (.Item(I).Cells(colIndex).Value.GetType() Is GetType(Integer) AndAlso CType(.Item(I).Cells(colIndex).Value, Integer) = CType(.Item(I - 1).Cells(colIndex).Value, Integer)) _
                            OrElse (.Item(I).Cells(colIndex).Value.GetType() Is GetType(Single) AndAlso CType(.Item(I).Cells(colIndex).Value, Single) = CType(.Item(I - 1).Cells(colIndex).Value, Single)) _
                            OrElse (.Item(I).Cells(colIndex).Value.GetType() Is GetType(Double) AndAlso CType(.Item(I).Cells(colIndex).Value, Double) = CType(.Item(I - 1).Cells(colIndex).Value, Double)) Then
                            If count < maxItems Then
                                If _myCSVText.Length <> 0 Then _myCSVText.AppendLine()
                                ' The other cell must hold a value. ToString on an empty cell
                                ' throws, and the exception reaches the caller.
                                _myCSVText.Append("(" & .Item(I).Cells(colIndex).Value.ToString() & ", " & .Item(I).Cells(CInt(IIf(colIndex = 0, 1, 0))).Value.ToString() & ")")
                            Else
                                remaining = True
                            End If
                            list.Add(I)
                            count += 1
                        End If
                    End If
                Next
            End With

            'Reorder list and delete
            list.Reverse()
            ' The list was filled bottom-up. Reversing it makes it ascending, as
            ' HandleDeleteRowsWithSelected requires.
            If count > 0 Then HandleDeleteRowsWithSelected(DataGridView1, list)

            If remaining Then
                _myCSVText.AppendLine()
                _myCSVText.Append("...")
            End If

            s = _myCSVText.ToString
            Return count
        End Function

        ''' <summary>
        ''' Get Selected Row Index Lst
        ''' </summary>
        ''' <param name="DataGridView1"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Shared Function GetDataGridViewSelectedRowIndexLst(ByVal DataGridView1 As DataGridView) As List(Of Integer)
            ' Returns the distinct row indexes of all selected cells in ascending order. The list
            ' is kept sorted while it is built, so no sort or de-duplication step is needed
            ' afterwards. The list is empty when no cell is selected. If a cell of the new row is
            ' selected, that row's index is included as well.
            Dim result As New List(Of Integer)
            If DataGridView1.SelectedCells Is Nothing OrElse DataGridView1.SelectedCells.Count = 0 Then Return result
            Dim selectedCells = DataGridView1.SelectedCells

            ' The number of selected cells is an upper bound on the number of distinct rows, so
            ' the list never has to grow.
            result.Capacity = selectedCells.Count
            For i = 0 To selectedCells.Count - 1
                ' For a value that is not in the list, BinarySearch returns the bitwise complement
                ' of its insertion point, and Xor -1 turns that back into the index. Example: with
                ' the list {2, 5}, looking up 3 returns -2, and -2 Xor -1 gives 1, so 3 is
                ' inserted between 2 and 5. Indexes already present are skipped, which removes the
                ' repeats when several cells of one row are selected.
                Dim j = result.BinarySearch(selectedCells(i).OwningRow.Index)
                If j < 0 Then
                    j = j Xor -1
                    result.Insert(j, selectedCells(i).OwningRow.Index)
                End If
            Next
            Return result
        End Function

        ''' <summary>
        ''' List of rows, ordered by position
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Shared Function GetDataGridViewOrderedSelectedRows(ByVal dgv As DataGridView) As List(Of DataGridViewRow)
            ' SelectedRows is not ordered by row index, hence the explicit ordering. The list is
            ' empty in CellSelect mode.
            Return New List(Of DataGridViewRow)(From dgvr As DataGridViewRow In dgv.SelectedRows
                                                Order By dgvr.Index)
        End Function

        ''' <summary>
        ''' Combining the Columns of a DataGridView into Single string Space Separated
        ''' Focus here on the data portion of the DataGridView and its tab-delineated format for copy operations
        ''' </summary>
        ''' <param name="DataGridView1"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Shared Function ExportDataGridViewToString(ByVal DataGridView1 As DataGridView, Optional ByVal showHeader As Boolean = True) As String
            ' Joins the pastable columns with single spaces, one line per row ending in CRLF, with
            ' an optional header line of column titles. Returns "" for a missing grid or a grid
            ' without rows. A grid holding only the new row gives just the header. Every pastable
            ' cell of a data row needs a value, because ToString on Nothing throws. A value that
            ' contains spaces cannot be told apart from several values in the result.
            Dim strTmp As String = ""
            If DataGridView1 Is Nothing OrElse DataGridView1.Rows.Count <= 0 Then Return strTmp
            If showHeader Then
                For I As Integer = 0 To GetPastableColumnCount(DataGridView1) - 1
                    strTmp &= DataGridView1.Columns(I).HeaderText & " "
                Next
                strTmp = strTmp.Trim & vbCrLf
            End If
            For II = 0 To DataGridView1.Rows.Count - 1
                Dim row = DataGridView1.Rows(II)
                If (Not row.IsNewRow) Then
                    For J As Integer = 0 To GetPastableColumnCount(DataGridView1) - 1
                        strTmp &= row.Cells(J).Value.ToString & " "
                    Next
                    strTmp = strTmp.Trim & vbCrLf
                End If
            Next II
            Return strTmp
        End Function

    End Class
End Namespace
