Namespace SYMENIAUtilities
Public Class SYMENIAListViewHelper

    ''' <summary>
    ''' Copies every row, plus an optional header row, to the clipboard in two forms: tab-separated
    ''' plain text and quoted CSV. It returns False and leaves the clipboard untouched when the list
    ''' has no items.
    ''' </summary>
    Public Shared Function CopyListViewToClipboard(lv As System.Windows.Forms.ListView, includeHeader As Boolean) As Boolean
        If lv.Items.Count = 0 Then
            Return False
        End If
        Dim delimitedValues As New System.Text.StringBuilder()
        Dim csvFileData As New System.Text.StringBuilder()
        If includeHeader Then
            ' Despite its name, this flag becomes True after the first field, so a separator goes
            ' before every field except the first.
            Dim firstColumn As Boolean = False
            For Each columnHeader As System.Windows.Forms.ColumnHeader In lv.Columns
                If firstColumn Then
                    delimitedValues.Append(",")
                    csvFileData.Append(vbTab)
                End If
                delimitedValues.Append(QuoteCsvField(columnHeader.Text))
                csvFileData.Append(columnHeader.Text)
                firstColumn = True
            Next
            delimitedValues.AppendLine()
            csvFileData.AppendLine()
        End If
        For Each item As System.Windows.Forms.ListViewItem In lv.Items
            Dim firstColumn As Boolean = False
            ' SubItems starts with the item's own text, so a row's field count can differ from the
            ' header's column count.
            For Each subItem As System.Windows.Forms.ListViewItem.ListViewSubItem In item.SubItems
                If firstColumn Then
                    delimitedValues.Append(",")
                    csvFileData.Append(vbTab)
                End If
                delimitedValues.Append(QuoteCsvField(subItem.Text))
                csvFileData.Append(subItem.Text)
                firstColumn = True
            Next
            delimitedValues.AppendLine()
            csvFileData.AppendLine()
        Next

        System.Windows.Forms.Clipboard.Clear()
        Dim data As New System.Windows.Forms.DataObject()
        data.SetText(csvFileData.ToString())

        ' The CSV form is supplied as a UTF-8 stream. For example, fields A and B"x become
        ' "A","B""x" here and A<tab>B"x in the text form.
        Dim byteData As Byte() = System.Text.Encoding.UTF8.GetBytes(delimitedValues.ToString())

        Dim ms As New System.IO.MemoryStream(byteData)

        data.SetData(System.Windows.Forms.DataFormats.CommaSeparatedValue, ms)

        'add the object to the clipboard 
        System.Windows.Forms.Clipboard.SetDataObject(data)

        Return True
    End Function

    Private Shared Function QuoteCsvField(value As String) As String
        If value Is Nothing Then Return String.Empty
        ' Wraps the value in quotes and doubles any inner quotes, while Nothing becomes an empty,
        ' unquoted field.
        Return """" & value.Replace("""", """""") & """"
    End Function


End Class
End Namespace
