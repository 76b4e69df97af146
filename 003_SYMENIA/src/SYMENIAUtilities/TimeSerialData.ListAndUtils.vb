' Stores and moves two-column numeric series, pairs of a key and a value held as TimeSerialData,
' between memory, parallel Double lists and delimited text files. TimeSerialDataList wraps a List
' of pairs with adding, sorting, reading and writing, while TimeSerialDataUtils offers the same
' file format and conversions as shared methods over any IList. Readers and writers both follow
' the current thread's culture. When the decimal separator is a comma, the comma is dropped from
' the read delimiters and a tab is written between columns, so a file should be read under the
' culture it was written in. Read and write failures surface as a plain Exception carrying a
' translated message and the file name.
Imports System
Imports System.IO
Imports System.Collections
Imports System.Collections.Generic
Imports System.Threading

Namespace SYMENIAUtilities

    ''' <summary>
    ''' Keeps an ordered list of key/value pairs. For Each uses a separate enumerator over
    ''' DataList, so enumerations do not share a position.
    ''' </summary>
    <Serializable()> _
    Public Class TimeSerialDataList
        Implements IEnumerator, IEnumerable
        ''' <summary>
        ''' The list starts empty, so Add, the sorts and the readers can be used right away.
        ''' </summary>
        Sub New()
            _dataList = New List(Of TimeSerialData)
        End Sub


        Private _dataList As List(Of TimeSerialData)
        ''' <summary>
        ''' The XML attributes serialize the pairs as a DataList element holding Data items; Count
        ''' is excluded because it is derived from the list.
        ''' </summary>
        <Xml.Serialization.XmlArray("DataList"), Xml.Serialization.XmlArrayItem("Data", GetType(TimeSerialData))> _
        Public Property DataList() As List(Of TimeSerialData)
            Get
                Return _dataList
            End Get
            Set(ByVal Value As List(Of TimeSerialData))
                ' The setter accepts Nothing, which is why Clear checks for it.
                _dataList = Value
            End Set
        End Property

        <Xml.Serialization.XmlIgnore()> _
        Public ReadOnly Property Count() As Integer
            Get
                Return DataList.Count
            End Get
        End Property

        Public Sub Add(ByVal obj As Object)
            ' TypeOf is False for Nothing and for every other type, so such arguments are dropped
            ' without an error.
            If TypeOf obj Is TimeSerialData Then
                _dataList.Add(CType(obj, TimeSerialData))
            Else
                Return
            End If
        End Sub

        Public Sub Add(ByVal varKey As Double, ByVal varValue As Double)
            Dim obj As New TimeSerialData(varKey, varValue)
            _dataList.Add(obj)
        End Sub

        Public Sub Clear()
            If _dataList IsNot Nothing Then
                _dataList.Clear()
            End If
        End Sub

        Public Sub SortByKey()
            ' The comparison choice is written to TimeSerialData.SortBy, reached through the type
            ' rather than this instance, before List.Sort runs with the elements' own comparison;
            ' it is set again immediately before each sort for that reason.
            TimeSerialData.SortBy = AddressOf TimeSerialData.SortByKey
            _dataList.Sort()
        End Sub

        ''' <summary>
        ''' Same pattern as SortByKey, ordering by the value column instead.
        ''' </summary>
        Public Sub SortByValue()
            TimeSerialData.SortBy = AddressOf TimeSerialData.SortByValue
            _dataList.Sort()
        End Sub

        ''' <summary>
        ''' Appends keys to timeList and values to dataList in list order and returns True only when
        ''' there are at least two pairs; with zero or one pair nothing is appended and False comes
        ''' back.
        ''' </summary>
        Public Function TosDataAsList(ByVal timeList As List(Of Double), ByVal dataList As List(Of Double)) As Boolean
            If (timeList Is Nothing) Then
                timeList = New List(Of Double)()
            End If
            If (dataList Is Nothing) Then
                dataList = New List(Of Double)()
            End If

            If (Me.DataList.Count > 1) Then
                For Each sd As TimeSerialData In Me.DataList
                    timeList.Add(sd.KeyValue)
                    dataList.Add(sd.VarValue)
                Next
                Return True
            Else
                Return False
            End If
        End Function

        Public Function ReadData(ByVal fileFullName As String, ByVal isAppended As Boolean) As Boolean
            Dim sr As StreamReader = Nothing
            Dim tokens() As String
            Dim delimList As List(Of String) = New List(Of String)

            ' The delimiter set depends on the thread culture read at call time. Under a
            ' comma-decimal culture "1,5 2" splits into "1,5" and "2"; otherwise "1.5, 2" splits
            ' on the comma and the space, and the empty piece between them is removed.
            Dim decimalSeparator As String = Thread.CurrentThread.CurrentCulture.NumberFormat.NumberDecimalSeparator
            If (decimalSeparator = ",") Then
                delimList.Add(" ")
                delimList.Add(vbTab)
                delimList.Add(";")
                delimList.Add("|")
            Else
                delimList.Add(" ")
                delimList.Add(vbTab)
                delimList.Add(",")
                delimList.Add(";")
                delimList.Add("|")
            End If

            Dim delims() As String = delimList.ToArray()
            Try
                sr = New StreamReader(fileFullName)
                Dim line As String
                Dim lineCount As Integer = 0
                Dim invalidLine As Boolean = False

                ' With isAppended False the existing pairs are cleared only after the file has
                ' opened, so a file that cannot be opened leaves the list untouched.
                If Not isAppended Then
                    Me.Clear()
                End If

                Do While Not sr.EndOfStream
                    line = sr.ReadLine()
                    line = line.Trim()
                    ' lineCount also counts blank lines, so only the very first physical line can
                    ' be skipped as a header; on any later line a non-numeric token raises
                    ' InvalidDataException.
                    lineCount += 1
                    tokens = line.Split(delims, StringSplitOptions.RemoveEmptyEntries)
                    If tokens.Length = 0 Then Continue Do

                    ' invalidLine is overwritten by each token, so for the first line only the
                    ' last token decides whether the line is skipped. For the header written by
                    ' WriteData, "varkey(s) data(m)", both tokens fail validation and the line is
                    ' dropped.
                    For i As Integer = 0 To tokens.Length - 1
                        If Not Validator.ValidateNumber(tokens(i)) Then
                            If lineCount > 1 Then
                                Throw New InvalidDataException(GlobalSettings.Language.Translate("InvalidDataInFile") & "{" & line & "}")
                            Else
                                invalidLine = True
                            End If
                        Else
                            invalidLine = False
                        End If
                    Next

                    If Not invalidLine Then
                        ' Each kept line needs at least two tokens. Only the first two are stored,
                        ' as Double values.
                        Me.Add(CType(tokens(0), Double), CType(tokens(1), Double))
                    End If

                Loop
            Catch ex As Exception
                ' Every exception in the block, including the InvalidDataException above and
                ' conversion errors, is replaced here by a plain Exception naming the file, so the
                ' specific message is not passed on.
                Throw New System.Exception(GlobalSettings.Language.Translate("FailedToReadDataFromFile") + ": " + fileFullName)
            Finally
                If sr IsNot Nothing Then
                    sr.Close()
                End If
            End Try
            ' Success always returns True; failure is reported only by throwing.
            Return True
        End Function

        Public Function WriteData(ByVal fileFullName As String, ByVal varKeyUnit As String, ByVal dataUnit As String) As Boolean
            ' The False argument makes an existing file be overwritten rather than appended to.
            Using outfile As StreamWriter = New StreamWriter(fileFullName, False)
                ' The header holds non-numeric tokens, so ReadData treats it as a header line and
                ' skips it.
                outfile.WriteLine("varkey(" + varKeyUnit + ") data(" + dataUnit + ")")
                For Each tsd As TimeSerialData In Me.DataList
                    ' The ", " separator gives "key," and "value". ReadData splits these on both
                    ' the comma and the space, and drops the empty token. Under a comma-decimal
                    ' culture a tab is written instead, since the comma is not a delimiter there.
                    outfile.WriteLine(CStr(tsd.KeyValue) + If(Thread.CurrentThread.CurrentCulture.NumberFormat.NumberDecimalSeparator = ",", vbTab, ", ") + CStr(tsd.VarValue))
                Next
            End Using
            Return True
        End Function
        
        ''' <summary>
        ''' Each call returns a new enumerator over DataList, starting at the beginning.
        ''' </summary>
        Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            ' Returns the List's own enumerator, so For Each never touches _index or the
            ' IEnumerator members below.
            Return DataList.GetEnumerator()
        End Function

        ''' <summary>
        ''' _index is the position used by this class's own IEnumerator members, starting before the
        ''' first pair; every caller using this instance as an enumerator shares it.
        ''' </summary>
        Dim _index As Int32 = -1
        Public ReadOnly Property Current() As Object Implements IEnumerator.Current
            Get
                ' Before the first MoveNext, or after MoveNext has returned False, the List
                ' indexer throws ArgumentOutOfRangeException.
                Return DataList(_index)
            End Get
        End Property

        Public Function MoveNext() As Boolean Implements IEnumerator.MoveNext
            ' Example: with two pairs, successive calls move _index to 0, 1 and 2 and return True,
            ' True and False; _index keeps growing on further calls until Reset.
            _index += 1
            Return _index < DataList.Count
        End Function

        Public Sub Reset() Implements IEnumerator.Reset
            _index = -1
        End Sub

    End Class

    ''' <summary>
    ''' Shared helpers that mirror TimeSerialDataList for any IList of pairs and for parallel Double
    ''' lists.
    ''' </summary>
    Public Class TimeSerialDataUtils
         
        ''' <summary>
        ''' Follows the same parsing rules as TimeSerialDataList.ReadData, writing into toDataList,
        ''' which is cleared unless isAppended is True; toDataList must not be Nothing.
        ''' </summary>
        Public Shared Function ReadData(ByVal fileFullName As String, ByVal toDataList As IList(Of TimeSerialData), _
                Optional ByVal isAppended As Boolean = False) As Boolean
            Dim sr As StreamReader = Nothing
            Dim tokens() As String
            Dim delimList As List(Of String) = New List(Of String)

            Dim decimalSeparator As String = Thread.CurrentThread.CurrentCulture.NumberFormat.NumberDecimalSeparator
            If (decimalSeparator = ",") Then
                delimList.Add(" ")
                delimList.Add(vbTab)
                delimList.Add(";")
                delimList.Add("|")
            Else
                delimList.Add(" ")
                delimList.Add(vbTab)
                delimList.Add(",")
                delimList.Add(";")
                delimList.Add("|")
            End If

            Dim delims() As String = delimList.ToArray()
            Try
                sr = New StreamReader(fileFullName)
                Dim line As String
                Dim lineCount As Integer = 0
                Dim invalidLine As Boolean = False

                If Not isAppended Then
                    toDataList.Clear()
                End If

                Do While Not sr.EndOfStream
                    line = sr.ReadLine()
                    line = line.Trim()
                    lineCount += 1
                    tokens = line.Split(delims, StringSplitOptions.RemoveEmptyEntries)
                    If tokens.Length = 0 Then Continue Do

                    For i As Integer = 0 To tokens.Length - 1
                        If Not Validator.ValidateNumber(tokens(i)) Then
                            If lineCount > 1 Then
                                Throw New InvalidDataException(GlobalSettings.Language.Translate("DataFileContainsInvalidData") & ": " & line)
                            Else
                                invalidLine = True
                            End If
                        Else
                            invalidLine = False
                        End If
                    Next

                    If Not invalidLine Then
                        ' Only the first two tokens are stored; a line with a single numeric token
                        ' makes tokens(1) fail, and the read ends through the catch below.
                        toDataList.Add(New TimeSerialData(CType(tokens(0), Double), CType(tokens(1), Double)))
                    End If

                Loop
            Catch ex As Exception
                Throw New System.Exception(GlobalSettings.Language.Translate("FailedToReadDataFromFile") + ": " + fileFullName)
            Finally
                If sr IsNot Nothing Then
                    sr.Close()
                End If
            End Try
            Return True
        End Function

        ''' <summary>
        ''' Writes timeHeader and dataHeader joined by ", " as the first line, then one pair per
        ''' line with the same culture-dependent separator as TimeSerialDataList.WriteData,
        ''' overwriting any existing file.
        ''' </summary>
        Public Shared Function WriteData(ByVal fileFullName As String, ByVal fromDataList As IList(Of TimeSerialData), _
                    ByVal delimeter As String, ByVal timeHeader As String, ByVal dataHeader As String) As Boolean
            Dim sr As StreamWriter = Nothing
            Try
                sr = New StreamWriter(fileFullName, False)
                ' Non-numeric header text is skipped by ReadData, while numeric header text would
                ' be read back as a pair.
                sr.WriteLine(timeHeader + ", " + dataHeader)

                For Each item As TimeSerialData In fromDataList
                    sr.WriteLine(CStr(item.KeyValue) + If(Thread.CurrentThread.CurrentCulture.NumberFormat.NumberDecimalSeparator = ",", vbTab, ", ") + CStr(item.VarValue))
                Next
            Catch ex As Exception
                Throw New System.Exception(GlobalSettings.Language.Translate("FailedToWriteDataToFile") + ": " + fileFullName)
            Finally
                If sr IsNot Nothing Then
                    sr.Close()
                End If
            End Try
            Return True
        End Function

        ''' <summary>
        ''' Writes xList(i) and yList(i) side by side, one row per xList entry; yList needs at least
        ''' as many entries as xList, otherwise the index error becomes the generic write failure.
        ''' </summary>
        Public Shared Function WriteData(ByVal fileFullName As String, ByVal xList As IList(Of Double), ByVal yList As IList(Of Double), _
                  ByVal delimeter As String, ByVal timeHeader As String, ByVal dataHeader As String) As Boolean
            Dim sr As StreamWriter = Nothing
            Try
                sr = New StreamWriter(fileFullName, False)
                sr.WriteLine(timeHeader + ", " + dataHeader)

                For i As Integer = 0 To xList.Count - 1
                    sr.WriteLine(CStr(xList(i)) + If(Thread.CurrentThread.CurrentCulture.NumberFormat.NumberDecimalSeparator = ",", vbTab, ", ") + CStr(yList(i)))
                Next
            Catch ex As Exception
                Throw New System.Exception(GlobalSettings.Language.Translate("FailedToWriteDataToFile") + ": " + fileFullName)
            Finally
                If sr IsNot Nothing Then
                    sr.Close()
                End If
            End Try
            Return True
        End Function

        ''' <summary>
        ''' Both lists must be non-empty and of the same length, otherwise False is returned and
        ''' ToDataList is left as it was. Example: x {0, 1} and y {5, 6} give the pairs (0, 5) and
        ''' (1, 6).
        ''' </summary>
        Public Shared Function ToTimeSerialData(ByVal ToDataList As IList(Of TimeSerialData), ByVal xList As IList(Of Double), _
                            ByVal yList As IList(Of Double)) As Boolean
            If xList Is Nothing OrElse xList.Count <= 0 _
                    OrElse yList Is Nothing OrElse yList.Count <= 0 OrElse xList.Count <> yList.Count Then
                Return False
            End If

            ' The target is replaced rather than extended, because earlier contents are cleared
            ' first.
            ToDataList.Clear()
            For i As Integer = 0 To xList.Count - 1
                Dim item As New TimeSerialData()
                item.KeyValue = xList.Item(i)
                item.VarValue = yList.Item(i)
                ToDataList.Add(item)
            Next
            Return True
        End Function

        ''' <summary>
        ''' Appends each key to xList and each value to yList without clearing them first, so the
        ''' pairs stay aligned by index after any existing entries.
        ''' </summary>
        Public Shared Function ToDataList(ByVal fromDataList As IList(Of TimeSerialData), _
                ByVal xList As IList(Of Double), ByVal yList As IList(Of Double)) As Boolean
            If xList Is Nothing Then
                xList = New List(Of Double)()
            End If

            If yList Is Nothing Then
                yList = New List(Of Double)()
            End If
            For Each item As TimeSerialData In fromDataList
                xList.Add(item.KeyValue)
                yList.Add(item.VarValue)
            Next
            Return True
        End Function

        Public Shared Function ToDataArrayList(ByVal fromDataList As IList(Of TimeSerialData), _
                ByRef xList As ArrayList, ByRef yList As ArrayList) As Boolean
            ' xList and yList are ByRef, so a list created here for Nothing is handed back to the
            ' caller; values are added as boxed Doubles and existing entries are kept.
            If xList Is Nothing Then
                xList = New ArrayList()
            End If

            If yList Is Nothing Then
                yList = New ArrayList()
            End If
            For Each item As TimeSerialData In fromDataList
                xList.Add(item.KeyValue)
                yList.Add(item.VarValue)
            Next
            Return True
        End Function

    End Class

End Namespace
