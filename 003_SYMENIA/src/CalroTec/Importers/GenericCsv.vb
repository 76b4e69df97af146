Imports System.IO
Imports System.Reflection
Imports ExcelDataReader


Namespace CalroTec.Importers
    <Serializable>
    Public Class CsvImportConfig
        ''' <summary>
        ''' Array of internal field IDs that match the respective CSV columns - indexes are 0-based
        ''' </summary>
        ''' <returns></returns>
        Public Columns As List(Of String)
        ''' <summary>
        ''' How many rows in the CSV file we ignore at the start, such as headers, captions, etc
        ''' </summary>
        ''' <returns></returns>
        Public SkipFirstRows As Integer = 0
        ''' <summary>
        ''' Defaults to "Comma"
        ''' </summary>
        ''' <returns></returns>
        Public Delimiter As Char = ","
        Public DecimalSeparator As Char = "."

        ''' <summary>
        ''' Equality looks only at SkipFirstRows and the exact order of column IDs. Delimiter and
        ''' DecimalSeparator are not compared.
        ''' </summary>
        Public Overrides Function Equals(other As Object) As Boolean
            If other Is Nothing Then Return False
            If Not TypeOf other Is CsvImportConfig Then Return False
            If other Is Me Then Return True
            Dim _other As CsvImportConfig = other
            If Me.SkipFirstRows <> _other.SkipFirstRows Then Return False
            If Me.Columns.Count <> _other.Columns.Count Then Return False
            If Not Me.Columns.SequenceEqual(_other.Columns) Then Return False
            Return True 'if we got that we're equal
        End Function
    End Class

    ''' <summary>
    ''' This was being used to track best matches between csv and model fields - have abandoned this whole concept for now
    ''' </summary>
    ''' <remarks></remarks>
    Public Class Field
        Public FieldInfo As FieldInfo = Nothing
        Public Attrs As CsvImportFieldAttribute = Nothing
        Public Refs As Integer = 0
    End Class

    ''' <summary>
    ''' Reads the whole file in the constructor and keeps one T per data row in Data. T's public
    ''' instance fields are matched to configured column IDs through CsvImportFieldAttribute.
    ''' </summary>
    Public Class GenericCsv(Of T As New)
        Private _path As String
        Private _config As CsvImportConfig
        Private _fileDate As Date
        Public Shared BindFlags As Reflection.BindingFlags = BindingFlags.Instance Or BindingFlags.Public

        Private _outData As List(Of T) = New List(Of T) 'First index is datapoints, second is columns

        Public Shared Function GetFieldsAndAttrs() As List(Of Field)
            Dim lst As New List(Of Field)
            Dim arr As FieldInfo() = GetType(T).GetFields(BindFlags)
            For Each fi As FieldInfo In arr
                Dim attr As CsvImportFieldAttribute = Nothing
                Dim arr2 As Object() = fi.GetCustomAttributes(False)
                For Each item In arr2
                    If TypeOf item Is CsvImportFieldAttribute Then
                        attr = item
                        Exit For
                    End If
                Next
                ' Only fields that carry the attribute and are not hidden can be targeted. If a
                ' field has several attributes, the first CsvImportFieldAttribute found is used.
                If attr IsNot Nothing AndAlso Not attr.Hide Then lst.Add(New Field With {.FieldInfo = fi, .Attrs = attr, .Refs = 0})
            Next
            Return lst
        End Function

        Public Sub New(ByVal filePath As String, config As CsvImportConfig)
            _path = filePath
            _config = config
            If Not IO.File.Exists(filePath) Then Throw New IO.FileNotFoundException("Specified CSV file does not exit")
            If config.Columns Is Nothing OrElse config.Columns.Count = 0 Then
                Throw New InvalidDataException("Invalid columns specifications")
            End If

            Dim fldList As List(Of Field) = GetFieldsAndAttrs() 'This filters the list of model fields to only those that are visible, have an import ID, etc
            Dim idToField As New Dictionary(Of String, Field)
            For Each item In fldList 'build dictionary so that we can reference the field attrs and fieldinfo more quickly by ID
                ' Two visible fields with the same Id make Add throw, so IDs must be unique within
                ' T.
                idToField.Add(item.Attrs.Id, item)
            Next

            _fileDate = IO.File.GetLastWriteTime(filePath)

            ' The extension test ignores case. Any other extension is read as delimited text.
            If filePath.EndsWith(GlobalSettings.FILEEXT_XLS, StringComparison.InvariantCultureIgnoreCase) OrElse filePath.EndsWith(GlobalSettings.FILEEXT_XLSX, StringComparison.InvariantCultureIgnoreCase) Then
                Using fs As New IO.FileStream(filePath, IO.FileMode.Open, IO.FileAccess.Read, IO.FileShare.Read)
                    ReadXLS(fs, idToField)
                End Using
            Else
                Using sr As New StreamReader(filePath)
                    ReadCSV(sr, idToField)
                End Using
            End If

        End Sub

        Public ReadOnly Property FileDate As Date
            Get
                Return _fileDate
            End Get
        End Property

        Public ReadOnly Property Data As List(Of T)
            Get
                Return _outData
            End Get
        End Property

        Private Sub ReadCSV(reader As StreamReader, idToField As Dictionary(Of String, Field))
            ' Skipped rows are counted as raw lines, so blank lines at the top count too.
            For y As Integer = 0 To _config.SkipFirstRows - 1
                reader.ReadLine() 'waste the row
            Next
            Do While Not reader.EndOfStream
                Dim line As String = reader.ReadLine
                ' Blank lines after the skipped rows produce no record.
                If String.IsNullOrWhiteSpace(line) Then Continue Do
                ' A plain Split does not respect quoting, so a delimiter inside a value shifts
                ' later columns. Columns beyond the configured count are ignored.
                Dim arr As String() = line.Split(_config.Delimiter)
                If arr.Count < _config.Columns.Count Then
                    Throw New FormatException("CSV file contains fewer columns than specification")
                End If
                Dim count1 As Integer = arr.Count
                Dim count2 As Integer = _config.Columns.Count
                Dim obj As New T
                Dim tSub As Type = obj.GetType()
                For x As Integer = 0 To _config.Columns.Count - 1
                    Dim id As String = _config.Columns(x)

                    ' An empty ID marks a column to skip.
                    If Not String.IsNullOrEmpty(id) Then
                        ' An ID that is not a visible tagged field of T throws
                        ' KeyNotFoundException.
                        Dim field As Field = idToField(id)
                        Dim fName As String = field.FieldInfo.Name
                        Dim fiMember As FieldInfo = tSub.GetField(fName, BindFlags) 'the old way was to use our methods, now we just use good ol FieldInfo
                        Try
                            SetFromText(obj, fiMember, field, arr(x))
                        Catch fex As FormatException
                            ' Data is cleared before the error propagates.
                            _outData = Nothing
                            Throw New FormatException($"Could not parse a CSV cell to the required format:{vbCrLf}'{arr(x)}' to {fiMember.FieldType.ToString()}")
                        End Try
                    End If
                Next
                _outData.Add(obj)
            Loop
        End Sub

        ''' <summary>
        ''' Sets one field of obj from the text of a cell, as read from a CSV line or an Excel sheet.
        ''' </summary>
        Private Sub SetFromText(obj As T, fiMember As FieldInfo, field As Field, rawVal As String)
            Dim val As String = rawVal.Trim()
            Dim setWithoutConversion As Boolean = False
            ' Double fields get extra handling. A blank cell becomes NaN. The
            ' configured separator is swapped for the current culture's separator,
            ' so "12,5" becomes "12.5" under a "." culture. With AllowDateTime, a
            ' date such as 1899-12-31 is stored as OADate 1.0.
            If fiMember.FieldType Is GetType(Double) Then 'Add this so that dates will get in as a Double with a value of OADate
                If String.IsNullOrWhiteSpace(rawVal) Then
                    fiMember.SetValue(obj, Double.NaN)
                    setWithoutConversion = True
                Else
                    Dim regionalDecimalSeparator As String = Application.CurrentCulture.NumberFormat.NumberDecimalSeparator
                    If _config.DecimalSeparator <> regionalDecimalSeparator Then
                        rawVal = rawVal.Replace(_config.DecimalSeparator, regionalDecimalSeparator)
                    End If
                    If field.Attrs.AllowDateTime Then 'Tx M3 files contain the actual timestamp in mm/dd/yyyy hh:mm:ss[ XM] format
                        Try
                            Dim dtVal As Date = Convert.ToDateTime(rawVal)
                            fiMember.SetValue(obj, dtVal.ToOADate())
                            setWithoutConversion = True
                        Catch fex As FormatException
                            'Try it as a numeric
                        End Try
                    End If
                End If
            End If
            ' The blank test uses the trimmed value, but rawVal is converted
            ' untrimmed. Blank cells in non-Double fields keep T's default value.
            If Not setWithoutConversion AndAlso Not String.IsNullOrEmpty(val) Then
                ' ChangeType parses with the current culture. That is why the
                ' separator swap above must run first.
                Dim newVal As Object = Convert.ChangeType(rawVal, fiMember.FieldType)
                fiMember.SetValue(obj, newVal)
            End If
        End Sub

        Private Sub ReadXLS(fs As FileStream, idToField As Dictionary(Of String, Field))
            Using reader As IExcelDataReader = ExcelReaderFactory.CreateReader(fs)
                ' Skipped rows are counted as spreadsheet rows, as returned by the reader.
                For y As Integer = 0 To _config.SkipFirstRows - 1
                    reader.Read()
                Next
                While reader.Read
                    ' Only rows with too few columns are rejected. Extra columns are ignored.
                    If reader.FieldCount < _config.Columns.Count Then
                        Throw New FormatException("Excel file contains fewer columns than specification")
                    End If
                    Dim count As Integer = reader.FieldCount
                    Dim count2 As Integer = _config.Columns.Count
                    Dim obj As New T
                    Dim tSub As Type = obj.GetType()

                    For x As Integer = 0 To _config.Columns.Count - 1
                        Dim id As String = _config.Columns(x)

                        If Not String.IsNullOrEmpty(id) Then
                            Dim field As Field = idToField(id)
                            Dim fName As String = field.FieldInfo.Name
                            Dim fiMember As FieldInfo = tSub.GetField(fName, BindFlags)
                            Try
                                ' A cell is converted from its text, as ReadCSV converts a CSV cell.
                                ' A number keeps all its digits and a blank cell is "".
                                Dim cell As Object = reader.GetValue(x)
                                SetFromText(obj, fiMember, field, If(TypeOf cell Is Double, CDbl(cell).ToString("R"), Convert.ToString(cell)))
                            Catch fex As FormatException
                                _outData = Nothing
                                Throw New FormatException($"Could not parse an Excel cell to the required format:{vbCrLf}'{reader.GetValue(x)}' to {fiMember.FieldType.ToString()}")
                            End Try
                        End If
                    Next
                    _outData.Add(obj)
                End While
            End Using
        End Sub

    End Class
End Namespace
