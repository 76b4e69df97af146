' Holds a list of point rows (X, Y, optional Z, Value and Group) read from a delimited text file,
' together with the CSV format settings and the file's date. Read fills in default columns when
' none are configured, hands the file and format to GenericCsv(Of Datum), replaces the row list
' with the rows it returns and raises ImportComplete at the end of every call. The shared
' ParseOneLine uses no instance state: it guesses one line's separator from the characters outside
' quotes, splits the line and parses its first four fields as numbers. Property setters mark the
' object unsaved until a derived class calls MarkAsSaved, but Read writes the fields directly and
' leaves that flag alone.
Imports System.IO
Imports System.Text
Imports SYMENIA.CalroTec
Imports NLog

Namespace CalroTec.Importers
    <Serializable()> Public Class ImportArrayFile
        ''' <summary>
        ''' Row type that Read passes to GenericCsv. X and Y carry no Required argument, while Z,
        ''' Value and Group are marked Required:=False, and only the three coordinates are Ordered.
        ''' </summary>
        Public Class Datum
            <CsvImportField("X", FriendlyName:="Position X", Description:="Position X Coordinate", Ordered:=True)>
            Public X As Double

            <CsvImportField("Y", FriendlyName:="Position Y", Description:="Position Y Coordinate", Ordered:=True)>
            Public Y As Double

            <CsvImportField("Z", FriendlyName:="Position Z", Description:="Position Z Coordinate", Ordered:=True, Required:=False)>
            Public Z As Double

            <CsvImportField("Value", FriendlyName:="Value", Description:="Parameter Value", Required:=False)>
            Public Value As Double

            <CsvImportField("Group", FriendlyName:="Group", Description:="Group Code", Required:=False)>
            Public [Group] As String
        End Class

        ''' <summary>
        ''' Alternative row shapes in the same attribute style. Unlike Datum, none of their fields
        ''' is marked Required:=False, and Datum_3D_Point_With_Value also marks Value as Ordered.
        ''' </summary>
        Public Class Datum_2D_Point
            <CsvImportField("X", FriendlyName:="Position X", Description:="Position X Coordinate", Ordered:=True)>
            Public X As Double

            <CsvImportField("Y", FriendlyName:="Position Y", Description:="Position Y Coordinate", Ordered:=True)>
            Public Y As Double
        End Class

        Public Class Datum_3D_Point
            <CsvImportField("X", FriendlyName:="Position X", Description:="Position X Coordinate", Ordered:=True)>
            Public X As Double

            <CsvImportField("Y", FriendlyName:="Position Y", Description:="Position Y Coordinate", Ordered:=True)>
            Public Y As Double

            <CsvImportField("Z", FriendlyName:="Position Z", Description:="Position Z Coordinate", Ordered:=True)>
            Public Z As Double
        End Class

        Public Class Datum_3D_Point_With_Value
            <CsvImportField("X", FriendlyName:="Position X", Description:="Position X Coordinate", Ordered:=True)>
            Public X As Double

            <CsvImportField("Y", FriendlyName:="Position Y", Description:="Position Y Coordinate", Ordered:=True)>
            Public Y As Double

            <CsvImportField("Z", FriendlyName:="Position Z", Description:="Position Z Coordinate", Ordered:=True)>
            Public Z As Double

            <CsvImportField("Value", FriendlyName:="Value", Description:="Parameter Value", Ordered:=True)>
            Public Value As Double
        End Class

        ''' <summary>
        ''' ImportProgress is raised here only with 0, at the start of Read. ImportComplete is
        ''' raised once per Read call, from its Finally block.
        ''' </summary>
        Public Event ImportProgress(percent As Integer)
        Public Event ImportComplete(success As Boolean)

        ''' <summary>
        ''' Starts True, so a new instance reports NeedsSaving until MarkAsSaved is called. Only the
        ''' property setters set it back to True.
        ''' </summary>
        Private _notSaved As Boolean = True
        Private _abort As Boolean = False

        Private _format As New CsvImportConfig
        ''' <summary>
        ''' Defaults to the construction time and is replaced by the importer's FileDate on each
        ''' successful Read.
        ''' </summary>
        Private _fileDate As Date = Date.Now
        Private _data As New List(Of Datum)

        ''' <summary>
        ''' Lets another thread ask for a stop. The barriers keep the flag access from being
        ''' reordered with the surrounding memory operations. Read clears the flag on entry and
        ''' checks it again when it reports completion.
        ''' </summary>
        Public Property Abort() As Boolean
            Get
                Dim tmp As Boolean = _abort
                System.Threading.Thread.MemoryBarrier()
                Return tmp
            End Get
            Set(value As Boolean)
                System.Threading.Thread.MemoryBarrier()
                _abort = value
            End Set
        End Property

        ''' <summary>
        ''' Assigning a new config marks the object unsaved. Changing the returned config in place
        ''' does not, and Read itself adds default columns that way.
        ''' </summary>
        Public Property Format() As CsvImportConfig
            Get
                Return _format
            End Get
            Set(ByVal Value As CsvImportConfig)
                _format = Value
                _notSaved = True
            End Set
        End Property

        Public Property FileDate() As Date
            Get
                Return _fileDate
            End Get
            Set(ByVal Value As Date)
                _fileDate = Value
                _notSaved = True
            End Set
        End Property

        ''' <summary>
        ''' Replacing the list marks the object unsaved, but adding or removing rows through the
        ''' returned list does not. Read refills this same list object instead of replacing it.
        ''' </summary>
        Public Property Data() As List(Of Datum)
            Get
                Return _data
            End Get
            Set(ByVal Value As List(Of Datum))
                _data = Value
                _notSaved = True
            End Set
        End Property

        Public Function NeedsSaving() As Boolean
            Return _notSaved
        End Function

        Protected Sub MarkAsSaved()
            _notSaved = False
        End Sub

        ''' <summary>
        ''' Copies state from another ImportArrayFile, so obj must convert to that type. Format is
        ''' shared by reference, while each row is duplicated into a new Datum so the two lists can
        ''' change independently. The saved flag is not copied.
        ''' </summary>
        Protected Sub MemberCopy(obj As Object)
            Dim o As ImportArrayFile = obj

            _abort = o._abort
            _format = o._format
            _fileDate = o._fileDate

            _data.Clear()
            For Each source As Datum In o._data
                Dim n As New Datum
                n.X = source.X
                n.Y = source.Y
                n.Z = source.Z
                n.Value = source.Value
                n.Group = source.Group
                _data.Add(n)
            Next
        End Sub

        Public Sub Validate()
        End Sub

        ''' <summary>
        ''' Convenience overload with no expected column count or separator, so any field count is
        ''' accepted and no separator mismatch can throw.
        ''' </summary>
        Public Shared Function ParseOneLine(ByVal strOneLine As String, ByRef detectedColumnCount As Integer, ByRef isNumeric As Boolean, ByRef detectedSeparator As String) As Double()
            Return ParseOneLine(strOneLine, 0, detectedColumnCount, isNumeric, "", detectedSeparator)
        End Function

        ''' <summary>
        ''' Parses the csv formatted string and returns array values; isNumeric is set to False
        ''' if the input text is not numeric.
        ''' </summary>
        Public Shared Function ParseOneLine(ByVal strOneLine As String, ByVal expectedColumnCount As Integer, ByRef detectedColumnCount As Integer, ByRef isNumeric As Boolean, expectedSeparator As String, ByRef detectedSeparator As String) As Double()
            strOneLine = Trim(strOneLine)

            Dim inQuote As Boolean = False
            Dim containsTab As Boolean = False
            Dim containsSemiColon As Boolean = False
            Dim containsPipe As Boolean = False
            Dim containsSpace As Integer = 0
            Dim containsComma As Integer = 0

            Dim containsDot As Boolean = False

            ' Holds the previous character, quoted ones included. Starting it as a space means a
            ' leading delimiter only triggers the space decrement, which the Math.Max floor keeps
            ' at 0.
            Dim afterChar As Char = " "c
            ' Characters between double quotes are skipped for delimiter detection, so quoted text
            ' such as "1,5" adds no comma and no dot.
            For Each c As Char In Trim(strOneLine)
                If inQuote Then
                    If c = """" Then
                        ' unquote
                        inQuote = False
                    End If
                Else
                    ' quote
                    If c = """" Then
                        inQuote = True
                    Else
                        ' See what kinds of delimeted the file might use
                        Dim hasDelimeter As Boolean = False
                        If c = vbTab Then
                            containsTab = True
                            hasDelimeter = True
                        End If
                        If c = ";" Then
                            containsSemiColon = True
                            hasDelimeter = True
                        End If
                        If c = "|" Then
                            containsPipe = True
                            hasDelimeter = True
                        End If
                        If c = " " Then
                            containsSpace += 1
                            hasDelimeter = True
                        End If
                        If c = "," Then
                            containsComma += 1
                            hasDelimeter = True
                        End If
                        ' A dot outside quotes tells both the comma rule and
                        ' TryParseAsDotsOrCommas that commas are not decimal marks on this line.
                        If c = "." Then
                            containsDot = True
                            hasDelimeter = True
                        End If

                        ' Count contiguous blocks of spaces
                        If hasDelimeter Then
                            ' Each space was counted above, so this undoes the count when a space
                            ' follows another space or another delimiter, and when any delimiter
                            ' follows a space. For example "1 , 2" ends with no spaces counted and
                            ' "1   2" with one.
                            If afterChar = " " OrElse (c = " " AndAlso (afterChar = vbTab OrElse afterChar = ";" OrElse afterChar = "|" OrElse afterChar = "," OrElse afterChar = ".")) Then
                                containsSpace = Math.Max(0, containsSpace - 1)
                            End If
                        End If
                    End If
                End If

                afterChar = c
            Next

            ' Reasons to select tab
            If containsTab Then
                detectedSeparator = vbTab
            ElseIf containsPipe Then
                detectedSeparator = "|"
            ElseIf containsSemiColon Then
                detectedSeparator = ";"
            ElseIf containsComma > 0 Then
                ' Many files will use commas and spaces to delimit. We'll try to detect the format we see the most of
                If containsDot OrElse containsSpace = 0 Then
                    detectedSeparator = ","
                ElseIf containsComma = containsSpace + 1 Then
                    detectedSeparator = " "
                ElseIf containsComma > containsSpace + 1 Then
                    detectedSeparator = ","
                Else
                    detectedSeparator = " "
                End If
            Else
                detectedSeparator = " "
            End If

            ' This check runs before the split and the empty-line return. A blank line detects a
            ' space, so it throws whenever the expected separator is anything other than a space.
            If Not String.IsNullOrEmpty(expectedSeparator) AndAlso detectedSeparator <> expectedSeparator Then
                Throw New InvalidDataException("Inconsistency detected in CSV data - unknown data format {" & strOneLine & "}")
            End If

            ' Quoted commas become dots so the comma split cannot break a quoted decimal like
            ' "1,5" into two fields. The quote characters are kept and are trimmed later by
            ' TryParseAsDotsOrCommas.
            If detectedSeparator = "," Then
                ' Replace commas inside quotes with dots
                Dim cleanedOneLine As New StringBuilder(strOneLine.Length)
                inQuote = False
                For Each c As Char In Trim(strOneLine)
                    If inQuote Then
                        If c = """" Then
                            ' unquote
                            inQuote = False
                        End If
                    Else
                        ' quote
                        If c = """" Then
                            inQuote = True
                        End If
                    End If

                    If inQuote AndAlso c = ","c Then
                        cleanedOneLine.Append(".")
                    Else
                        cleanedOneLine.Append(c)
                    End If
                Next

                strOneLine = cleanedOneLine.ToString
            End If

            ' Separate it into fields
            Dim lineElements As String() = strOneLine.Split(New String() {detectedSeparator}, StringSplitOptions.RemoveEmptyEntries)

            ' On this return detectedColumnCount and isNumeric keep whatever the caller passed in;
            ' only detectedSeparator has been set.
            If lineElements.Length = 0 Then
                ' It's an empty line
                Return Nothing
            End If

            Dim values As Double()

            detectedColumnCount = lineElements.Length

            If expectedColumnCount > 0 AndAlso detectedColumnCount <> expectedColumnCount Then
                ' Row doesn't have the expected number of fields.
                Throw New InvalidDataException("Inconsistency detected in CSV data - unknown data format {" & strOneLine & "}")
            End If

            ReDim values(detectedColumnCount - 1)

            ' Only the first four fields are parsed, and any further fields stay 0 in the returned
            ' array. A field that fails to parse, such as a text header like X,Y,Z, is left as 0
            ' and sets isNumeric to False.
            isNumeric = True
            If lineElements.Length > 0 AndAlso Not TryParseAsDotsOrCommas(lineElements(0), containsDot, values(0)) Then
                isNumeric = False
            End If
            If lineElements.Length > 1 AndAlso Not TryParseAsDotsOrCommas(lineElements(1), containsDot, values(1)) Then
                isNumeric = False
            End If
            If lineElements.Length > 2 AndAlso Not TryParseAsDotsOrCommas(lineElements(2), containsDot, values(2)) Then
                isNumeric = False
            End If
            If lineElements.Length > 3 AndAlso Not TryParseAsDotsOrCommas(lineElements(3), containsDot, values(3)) Then
                isNumeric = False
            End If

            Return values
        End Function

        ''' <summary>
        ''' Parses the value, interpreting commas as dots when the line contains no dots
        ''' </summary>
        Private Shared Function TryParseAsDotsOrCommas(ByVal s As String, ByVal hasDots As Boolean, ByRef result As Double) As Boolean
            ' hasDots is the flag for the whole line, not for this field. When the line has dots,
            ' a comma inside a field is a thousands separator ("1,234.5" gives 1234.5). Without
            ' dots a comma is the decimal mark ("1,5" gives 1.5). Surrounding quotes and spaces
            ' are trimmed in both cases.
            If hasDots Then
                Return Double.TryParse(s.Trim(""""c, " "c), Globalization.NumberStyles.Float Or Globalization.NumberStyles.AllowThousands, Globalization.CultureInfo.InvariantCulture, result)
            Else
                Return Double.TryParse(s.Replace(",", ".").Trim(""""c, " "c), Globalization.NumberStyles.Float Or Globalization.NumberStyles.AllowThousands, Globalization.CultureInfo.InvariantCulture, result)
            End If
        End Function

        ''' <summary>
        ''' Resets Abort first so an earlier abort cannot fail this read.
        ''' </summary>
        Public Sub Read(filename As String)
            Dim succeeded As Boolean = False
            Try
                Abort = False
                ' Configured columns are used as given. Only a missing or empty column list is
                ' replaced with the five Datum fields plus a one-row header skip.
                If _format.Columns Is Nothing OrElse _format.Columns.Count = 0 Then
                    _format.Columns = New List(Of String)
                    _format.Columns.Add("X")
                    _format.Columns.Add("Y")
                    _format.Columns.Add("Z")
                    _format.Columns.Add("Value")
                    _format.Columns.Add("Group")
                    _format.SkipFirstRows = 1
                End If

                RaiseEvent ImportProgress(0)

                ' If constructing the importer throws, _data and _fileDate still hold the previous
                ' file's contents.
                Dim importer As New GenericCsv(Of Datum)(filename, _format)
                _fileDate = importer.FileDate

                _data.Clear()
                _data.AddRange(importer.Data)

                Validate()
                ' Set only after Validate returns. An exception anywhere earlier leaves it False
                ' for the completion event.
                succeeded = True
            Finally
                ' This is raised even when reading throws. Its flag is False then, or after an abort.
                RaiseEvent ImportComplete(succeeded AndAlso Not Abort)
            End Try
        End Sub
    End Class
End Namespace
