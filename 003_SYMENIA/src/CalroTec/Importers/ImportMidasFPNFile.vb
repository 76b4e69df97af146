' Turns a mesh text file with the FPN record layout into a list of Zoned tetrahedral zones, one
' per mesh set, plus a bounding box and a default vertical scale. Read resets state through
' ImportBegin and feeds each line to ImportOneLine, which fills node and tetra dictionaries and
' builds a zone when a mesh set's node list is complete. ImportEnd then derives the box and
' Validate derives the Z scale. ImportProgress and ImportComplete report to the caller, and Abort
' can be set from a handler to stop the loop. NODE and TETRA records must come before the mesh
' sets that cite them.
Imports System.IO
Imports SYMENIA.CalroTec.Geometry
Imports SYMENIA.CalroTec.Algorithms

Namespace CalroTec.Importers

    ''' <summary>
    ''' Unit strings, file date, zones, box and scale form the kept result; the dictionaries and
    ''' mesh-set fields only hold parse state during Read, and _notSaved tracks edits made through
    ''' the public setters.
    ''' </summary>
    <Serializable()> Public Class ImportMidasFPNFile

        ''' <summary>
        ''' DATA reads keyword records; the two MESH_SET states treat lines without a handled
        ''' keyword as lists of element or node ids for the current mesh set.
        ''' </summary>
        Private Enum FileState
            DATA
            MESH_SET_ELEMENTS
            MESH_SET_NODES
        End Enum
        ''' <summary>
        ''' The names double as the record prefixes matched at the start of a line; only VER, UNIT,
        ''' NODE, TETRA, MSET, MSETE and MSETN are acted on while importing, and PROJ, UNIT and VER
        ''' while sniffing the format.
        ''' </summary>
        Private Enum RecordKeywords
            ANALSSS
            BADD
            BSET
            CCYLN
            CRECT
            ENDDATA
            LADD
            MADD
            MATGEN
            MATPORO
            MISO
            MSET
            MSETE
            MSETN
            NHEAD
            NLCON
            NODE
            PROJ
            PSOLID
            SREV
            TETRA
            UNIT
            VER
        End Enum

        ''' <summary>
        ''' The percent is 0 at the start and then runs from 50 to 100 while lines are read.
        ''' </summary>
        Public Event ImportProgress(ByVal percent As Integer)
        Public Event ImportComplete(ByVal success As Boolean)
        ''' <summary>
        ''' How many non-comment lines IsSupportedFormat examines for the header records.
        ''' </summary>
        Private Const FORMAT_LINE_LIMIT As Integer = 20
        ''' <summary>
        ''' Enum names in value order, so GetRecordKeyword can index by enum value: the members take
        ''' default values 0, 1, 2 and so on in declaration order.
        ''' </summary>
        Private Shared _recordKeywords As String() = System.Enum.GetNames(GetType(RecordKeywords))

        ''' <summary>
        ''' Starts True, so a fresh instance reports that it needs saving; only MarkAsSaved clears
        ''' it.
        ''' </summary>
        Private _notSaved As Boolean = True
        ''' <summary>
        ''' Checked before each line in Read; an ImportProgress handler can set Abort to stop early.
        ''' </summary>
        Private _abort As Boolean = False

        Private _forceUnit As String = ""
        Private _lengthUnit As String = ""
        Private _timeUnit As String = ""
        Private _fileDate As DateTime = DateTime.Now
        Private _zones As List(Of Zoned) = New List(Of Zoned)()

        Private _boundingBox As BoundingBox3d = New BoundingBox3d()
        ''' <summary>
        ''' Recomputed by Validate after each import and never below 1.
        ''' </summary>
        Private _defaultScaleZ As Integer = 1

        Private _fileState As FileState = FileState.DATA
        ''' <summary>
        ''' File node id to coordinates, with the vector's ID holding the node record's sixth field.
        ''' </summary>
        Private _nodes As Dictionary(Of Integer, Vector3d) = New Dictionary(Of Integer, Vector3d)()
        ''' <summary>
        ''' File element id to its four corner ids, still in file node ids rather than zone indices.
        ''' </summary>
        Private _tetras As Dictionary(Of Integer, Integer()) = New Dictionary(Of Integer, Integer())()
        ''' <summary>
        ''' Name, id, declared counts and gathered ids of the mesh set being read; each MSET record
        ''' resets them.
        ''' </summary>
        Private _meshSet As String = ""
        Private _meshSetID As Integer = -1
        Private _meshSetNodeCount As Integer = 0
        Private _meshSetElementCount As Integer = 0
        Private _meshSetNodes As New List(Of Integer)
        Private _meshSetElements As New List(Of Integer)

        Public Property Abort() As Boolean
            Get
                Abort = _abort
            End Get
            Set(value As Boolean)
                _abort = value
            End Set
        End Property

        Public Property ForceUnit() As String
            Get
                ForceUnit = _forceUnit
            End Get
            Set(value As String)
                ' Marks the object unsaved only when the text really changes, whereas the FileDate
                ' setter always marks it.
                If _forceUnit <> value Then
                    _forceUnit = value
                    _notSaved = True
                End If
            End Set
        End Property

        Public Property LengthUnit() As String
            Get
                LengthUnit = _lengthUnit
            End Get
            Set(value As String)
                If _lengthUnit <> value Then
                    _lengthUnit = value
                    _notSaved = True
                End If
            End Set
        End Property

        Public Property TimeUnit() As String
            Get
                TimeUnit = _timeUnit
            End Get
            Set(value As String)
                If _timeUnit <> value Then
                    _timeUnit = value
                    _notSaved = True
                End If
            End Set
        End Property

        Public Property FileDate() As DateTime
            Get
                FileDate = _fileDate
            End Get
            Set(value As DateTime)
                _fileDate = value
                _notSaved = True
            End Set
        End Property

        Public ReadOnly Property Zones() As List(Of Zoned)
            Get
                Zones = _zones
            End Get
        End Property

        ''' <summary>
        ''' Left out of XML serialization; ImportEnd rebuilds it from the zones.
        ''' </summary>
        <Xml.Serialization.XmlIgnore>
        Public ReadOnly Property BoundingBox() As BoundingBox3d
            Get
                BoundingBox = _boundingBox
            End Get
        End Property

        Public ReadOnly Property DefaultScaleZ() As Integer
            Get
                DefaultScaleZ = _defaultScaleZ
            End Get
        End Property

        ''' <summary>
        ''' True from construction and after any setter change, until MarkAsSaved is called.
        ''' </summary>
        Public Function NeedsSaving() As Boolean
            NeedsSaving = _notSaved
        End Function

        Protected Sub MarkAsSaved()
            _notSaved = False
        End Sub

        ''' <summary>
        ''' Copies the kept result from another instance of this class; DirectCast throws
        ''' InvalidCastException for any other type. New Zoned and BoundingBox3d objects are built
        ''' from the source's, while parse state and the saved flag are left as they are.
        ''' </summary>
        Protected Sub MemberCopy(ByVal obj As Object)
            Dim works As ImportMidasFPNFile = DirectCast(obj, ImportMidasFPNFile)
            _forceUnit = works._forceUnit
            _lengthUnit = works._lengthUnit
            _timeUnit = works._timeUnit
            _fileDate = works._fileDate
            ' Clearing the existing list keeps outside references obtained through Zones pointing
            ' at the refilled list.
            If _zones Is Nothing Then
                _zones = New List(Of Zoned)()
            Else
                _zones.Clear()
            End If
            If works._zones IsNot Nothing Then
                For Each zone As Zoned In works._zones
                    _zones.Add(New Zoned(zone))
                Next
            End If
            _boundingBox = New BoundingBox3d(works._boundingBox)
            _defaultScaleZ = works._defaultScaleZ
        End Sub

        ''' <summary>
        ''' The smaller of the X and Y extents, divided by the Z extent and multiplied by 0.3, goes
        ''' through Miscellaneous.nicenum, and the integer result is raised to at least 1. For
        ''' extents 100, 200 and 10 the value passed in is 100 / 10 * 0.3 = 3.
        ''' </summary>
        Public Sub Validate()
            Dim delta As Vector3d = _boundingBox.Delta
            _defaultScaleZ = Math.Max(CInt(Miscellaneous.nicenum(Math.Min(delta.X, delta.Y) / delta.Z * 0.3F, False)), 1)
        End Sub

        Private Shared ReadOnly Property GetRecordKeyword(key As RecordKeywords) As String
            Get
                Return _recordKeywords(key)
            End Get
        End Property

        ''' <summary>
        ''' Returns VALID_SUPPORTED once PROJ, UNIT and VER records have all been seen near the top
        ''' of the file. It returns INVALID when they have not been seen or the file does not exist,
        ''' and CANNOT_DETERMINE on any non-I/O exception; I/O exceptions reach the caller.
        ''' </summary>
        Public Shared Function IsSupportedFormat(filename As String) As FILE_FORMAT
            Dim existPROJ As Boolean = False, existUNIT As Boolean = False, existVER As Boolean = False
            Dim sr As StreamReader = Nothing
            Try
                IsSupportedFormat = FILE_FORMAT.CANNOT_DETERMINE
                If File.Exists(filename) Then
                    sr = New StreamReader(filename)
                    ' The check sits at the top of each pass, so it sees the results of the first
                    ' 20 reads; the 21st line read is never checked.
                    For i = 0 To FORMAT_LINE_LIMIT
                        If existPROJ AndAlso existUNIT AndAlso existVER Then
                            IsSupportedFormat = FILE_FORMAT.VALID_SUPPORTED
                            Exit Function
                        End If
                        Dim strOneLine As String = sr.ReadLine()
                        ' Lines starting with $$ after trimming are skipped without counting
                        ' toward the limit.
                        While Trim(strOneLine).StartsWith("$$")
                            strOneLine = sr.ReadLine()
                        End While
                        ' Removing spaces lets indented or spaced keywords still match their
                        ' prefixes.
                        strOneLine = strOneLine.Replace(" ", "")
                        If strOneLine.StartsWith(GetRecordKeyword(RecordKeywords.PROJ)) Then
                            existPROJ = True
                        ElseIf strOneLine.StartsWith(GetRecordKeyword(RecordKeywords.UNIT)) Then
                            existUNIT = True
                        ElseIf strOneLine.StartsWith(GetRecordKeyword(RecordKeywords.VER)) Then
                            existVER = True
                        End If
                    Next i
                End If
            Catch ex As IOException
                ' Any other exception, such as one from running out of lines before the loop ends,
                ' gives CANNOT_DETERMINE; Finally still closes the reader after Exit Function.
                Throw
            Catch ex As Exception
                IsSupportedFormat = FILE_FORMAT.CANNOT_DETERMINE
                Exit Function
            Finally
                If sr IsNot Nothing Then sr.Close()
            End Try
            ' Reached when the loop ends without all three records, or when the file does not
            ' exist.
            IsSupportedFormat = FILE_FORMAT.INVALID
        End Function

        ''' <summary>
        ''' Units are cleared here because ImportBegin leaves them alone; a stream has no file time,
        ''' so the current time becomes the file date.
        ''' </summary>
        Public Overloads Sub Read(data As MemoryStream)
            _forceUnit = ""
            _lengthUnit = ""
            _timeUnit = ""
            Read(New StreamReader(data), Date.Now)
        End Sub

        ''' <summary>
        ''' The file's last write time becomes the file date.
        ''' </summary>
        Public Overloads Sub Read(filename As String)
            _forceUnit = ""
            _lengthUnit = ""
            _timeUnit = ""
            Read(New StreamReader(filename), File.GetLastWriteTime(filename))
        End Sub

        ''' <summary>
        ''' Runs the whole import. On bad data the exception leaves after Finally has already raised
        ''' ImportComplete(False), and the reader, and with it the underlying stream, is closed in
        ''' every case.
        ''' </summary>
        Private Overloads Sub Read(sr As StreamReader, fileDate As Date)
            Dim previousCulture As Globalization.CultureInfo = Nothing
            Dim success As Boolean = False
            Try
                _abort = False
                RaiseEvent ImportProgress(0)
                Dim totalByte As Long = sr.BaseStream.Length
                previousCulture = Globalization.CultureInfo.CurrentCulture
                ' The clone gets a new NumberFormatInfo, whose settings are culture-invariant, so
                ' Double.TryParse reads '.' as the decimal separator whatever the user's locale;
                ' Finally restores the original culture.
                Dim cloneCulture As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture.Clone()
                cloneCulture.NumberFormat = New Globalization.NumberFormatInfo()
                Threading.Thread.CurrentThread.CurrentCulture = cloneCulture

                ImportBegin()
                ' Set on the field, so this does not mark the object unsaved the way the FileDate
                ' setter does.
                Me._fileDate = fileDate

                Dim oldTime As DateTime = DateTime.Now
                Dim oldPercent As Integer = 0
                Do While Not _abort AndAlso Not sr.EndOfStream
                    ' Position 500 of a 1000-byte stream gives 50 + 50 * 500 / 1000 = 75. The base
                    ' stream's position runs ahead of the parsed line by the reader's buffer, so
                    ' progress moves in buffer-sized steps.
                    Dim percent As Integer = CInt(50 + CDbl(50 * sr.BaseStream.Position) / CDbl(totalByte))
                    ' Raised when the whole percent changes, or when more than 500 ms have passed
                    ' since the last report even without a change.
                    If oldPercent <> percent OrElse DateTime.Now.Subtract(oldTime).TotalMilliseconds > 500 Then
                        oldTime = DateTime.Now
                        oldPercent = percent
                        RaiseEvent ImportProgress(oldPercent)
                    End If
                    ImportOneLine(sr.ReadLine())
                Loop
                ImportEnd()

                ' An aborted import discards partial results: ImportBegin clears the zones and
                ' ImportEnd rebuilds the box from the now empty list.
                If _abort Then
                    ImportBegin()
                    ImportEnd()
                End If

                Validate()
                success = True

            Finally
                If sr IsNot Nothing Then sr.Close()
                If previousCulture IsNot Nothing Then Threading.Thread.CurrentThread.CurrentCulture = previousCulture
                ' Reports success only when no exception occurred and Abort was not set.
                RaiseEvent ImportComplete(success AndAlso Not _abort)
            End Try
        End Sub

        ''' <summary>
        ''' Clears zones and every parse field; units, file date and bounding box are left to Read
        ''' and ImportEnd.
        ''' </summary>
        Private Sub ImportBegin()
            _zones.Clear()

            _fileState = FileState.DATA
            _nodes.Clear()
            _tetras.Clear()
            _meshSet = ""
            _meshSetID = -1
            _meshSetNodeCount = 0
            _meshSetElementCount = 0
            _meshSetNodes.Clear()
            _meshSetElements.Clear()
        End Sub

        ''' <summary>
        ''' Keyword records are split on commas only, so fields may keep surrounding spaces;
        ''' Integer.TryParse and Double.TryParse accept leading and trailing white space with their
        ''' default styles.
        ''' </summary>
        Private Sub ImportOneLine(strOneLine As String)
            strOneLine = Trim(strOneLine)
            ' Blank and $$ lines are ignored in every state, so they may also sit inside id lists.
            If strOneLine.StartsWith("$$") OrElse String.IsNullOrWhiteSpace(strOneLine) Then
                Exit Sub
            ElseIf strOneLine.StartsWith(GetRecordKeyword(RecordKeywords.VER)) Then
                ' Only the version text 2.0.0 in the second field is accepted; anything else
                ' throws InvalidDataException and ends the import.
                Dim lineFields As String() = strOneLine.Split(New String() {","}, StringSplitOptions.RemoveEmptyEntries)
                If lineFields.Length < 2 OrElse Trim(lineFields(1)) <> "2.0.0" Then Throw New InvalidDataException("FPN file version is not supported {" & strOneLine & "}")
            ElseIf strOneLine.StartsWith(GetRecordKeyword(RecordKeywords.UNIT)) Then
                Dim lineFields As String() = strOneLine.Split(New String() {","}, StringSplitOptions.RemoveEmptyEntries)
                If lineFields.Length < 4 Then Throw New InvalidDataException("Invalid FPN file format - missing units {" & strOneLine & "}")
                ' Fields 1 to 3 are force, length and time units in that order; a later UNIT
                ' record overwrites them.
                _forceUnit = Trim(lineFields(1))
                _lengthUnit = Trim(lineFields(2))
                _timeUnit = Trim(lineFields(3))
            ElseIf strOneLine.StartsWith(GetRecordKeyword(RecordKeywords.NODE)) Then
                ' Layout is NODE, id, x, y, z, then an integer kept in the vector's ID and later
                ' stored as the Tag column. A repeated node id makes Dictionary.Add throw
                ' ArgumentException.
                Dim lineFields As String() = strOneLine.Split(New String() {","}, StringSplitOptions.RemoveEmptyEntries)
                If lineFields.Length < 6 Then Throw New InvalidDataException("Invalid FPN file format - missing node data {" & strOneLine & "}")
                Dim key As Integer = 0
                Dim value As Vector3d = New Vector3d()
                If Integer.TryParse(lineFields(1), key) AndAlso Double.TryParse(lineFields(2), value.X) AndAlso Double.TryParse(lineFields(3), value.Y) AndAlso Double.TryParse(lineFields(4), value.Z) AndAlso Integer.TryParse(lineFields(5), value.ID) Then
                    _nodes.Add(key, value)
                Else
                    Throw New InvalidDataException("Invalid FPN file format - invalid node data {" & strOneLine & "}")
                End If
            ElseIf strOneLine.StartsWith(GetRecordKeyword(RecordKeywords.TETRA)) Then
                ' Field 2 is skipped and fields 3 to 6 are the corner ids: TETRA, 5, 1, 10, 11,
                ' 12, 13 stores element 5 as {10, 11, 12, 13}. A repeated element id throws from
                ' Dictionary.Add.
                Dim lineFields As String() = strOneLine.Split(New String() {","}, StringSplitOptions.RemoveEmptyEntries)
                If lineFields.Length < 7 Then Throw New InvalidDataException("Invalid FPN file format - missing element data {" & strOneLine & "}")
                Dim key As Integer = 0
                Dim value As Integer() = New Integer(3) {}
                If Integer.TryParse(lineFields(1), key) AndAlso Integer.TryParse(lineFields(3), value(0)) AndAlso Integer.TryParse(lineFields(4), value(1)) AndAlso Integer.TryParse(lineFields(5), value(2)) AndAlso Integer.TryParse(lineFields(6), value(3)) Then
                    _tetras.Add(key, value)
                Else
                    Throw New InvalidDataException("Invalid FPN file format - invalid element data {" & strOneLine & "}")
                End If
            ElseIf strOneLine.StartsWith(GetRecordKeyword(RecordKeywords.MSETE)) Then
                ' The id must match the preceding MSET, and CInt throws on non-numeric text. The
                ' count decides how many ids the following lines must supply before the state
                ' returns to DATA, and the list is pre-sized to it.
                Dim lineFields As String() = strOneLine.Split(New String() {","}, StringSplitOptions.RemoveEmptyEntries)
                If lineFields.Length < 3 Then Throw New InvalidDataException("Invalid FPN file format - missing mesh set element data {" & strOneLine & "}")
                If CInt(lineFields(1)) <> _meshSetID Then Throw New InvalidDataException("Invalid FPN file format - invalid mesh set ID {" & strOneLine & "}")
                If Not Integer.TryParse(lineFields(2), _meshSetElementCount) Then Throw New InvalidDataException("Invalid FPN file format - invalid mesh set element count {" & strOneLine & "}")
                _fileState = FileState.MESH_SET_ELEMENTS
                _meshSetElements.Clear()
                _meshSetElements.Capacity = Math.Max(_meshSetElements.Capacity, _meshSetElementCount)
            ElseIf strOneLine.StartsWith(GetRecordKeyword(RecordKeywords.MSETN)) Then
                ' Same rules as MSETE, for the node id list; only the node list is cleared, so
                ' elements gathered by an earlier MSETE of this set are kept.
                Dim lineFields As String() = strOneLine.Split(New String() {","}, StringSplitOptions.RemoveEmptyEntries)
                If lineFields.Length < 3 Then Throw New InvalidDataException("Invalid FPN file format - missing mesh set element data {" & strOneLine & "}")
                If CInt(lineFields(1)) <> _meshSetID Then Throw New InvalidDataException("Invalid FPN file format - invalid mesh set ID {" & strOneLine & "}")
                If Not Integer.TryParse(lineFields(2), _meshSetNodeCount) Then Throw New InvalidDataException("Invalid FPN file format - invalid mesh set node count {" & strOneLine & "}")
                _fileState = FileState.MESH_SET_NODES
                _meshSetNodes.Clear()
                _meshSetNodes.Capacity = Math.Max(_meshSetNodes.Capacity, _meshSetNodeCount)
            ElseIf strOneLine.StartsWith(GetRecordKeyword(RecordKeywords.MSET)) Then
                ' This branch must stay after the MSETE and MSETN tests, because MSET is a prefix
                ' of both and would otherwise capture them.
                _meshSet = ""
                _meshSetID = -1
                _meshSetNodeCount = 0
                _meshSetElementCount = 0
                _meshSetNodes.Clear()
                _meshSetElements.Clear()
                Dim lineFields As String() = strOneLine.Split(New String() {","}, StringSplitOptions.RemoveEmptyEntries)
                If lineFields.Length < 3 Then Throw New InvalidDataException("Invalid FPN file format - missing mesh set data {" & strOneLine & "}")
                If Integer.TryParse(lineFields(1), _meshSetID) Then
                    _meshSet = Trim(lineFields(2))
                Else
                    Throw New InvalidDataException("Invalid FPN file format - invalid mesh set ID {" & strOneLine & "}")
                End If
            Else
                ' In DATA state, lines reaching here are ignored, so records such as MATGEN or
                ' PSOLID pass without effect. While a list is open, every field split on commas or
                ' spaces must be an integer, so an unhandled keyword line then throws.
                Select Case _fileState
                    Case FileState.MESH_SET_ELEMENTS
                        Dim lineFields As String() = strOneLine.Split(New String() {",", " "}, StringSplitOptions.RemoveEmptyEntries)
                        If lineFields.Length < 1 Then Throw New InvalidDataException("Invalid FPN file format - missing mesh set element data {" & strOneLine & "}")
                        For Each field As String In lineFields
                            Dim value As Integer = 0
                            If Integer.TryParse(field, value) Then
                                _meshSetElements.Add(value)
                            Else
                                Throw New InvalidDataException("Invalid FPN file format - invalid mesh set element data {" & strOneLine & "}")
                            End If
                        Next
                        ' A list may span several lines; the state returns to DATA once at least
                        ' the declared count has been read.
                        If _meshSetElements.Count >= _meshSetElementCount Then _fileState = FileState.DATA
                    Case FileState.MESH_SET_NODES
                        Dim lineFields As String() = strOneLine.Split(New String() {",", " "}, StringSplitOptions.RemoveEmptyEntries)
                        If lineFields.Length < 1 Then Throw New InvalidDataException("Invalid FPN file format - missing mesh set node data {" & strOneLine & "}")
                        For Each field As String In lineFields
                            Dim value As Integer = 0
                            If Integer.TryParse(field, value) Then
                                _meshSetNodes.Add(value)
                            Else
                                Throw New InvalidDataException("Invalid FPN file format - invalid mesh set node data {" & strOneLine & "}")
                            End If
                        Next
                        ' The zone is built only when the node list completes, using the element
                        ' ids gathered since the MSET. MSETE and its list must therefore come
                        ' before MSETN for the zone to receive its elements.
                        If _meshSetNodes.Count >= _meshSetNodeCount Then
                            _zones.Add(New Zoned())
                            With _zones(_zones.Count - 1)
                                .FullTitle = _meshSet
                                .Variables.Clear()
                                .VariableMinimums.Clear()
                                .VariableMaximums.Clear()
                                .ElementType = Zoned.ELEMENT_TYPE.TETRAHEDRON
                                ' Four columns: the coordinates plus the node record's integer as
                                ' Tag. Minimums start at Double.MaxValue and maximums at
                                ' Double.MinValue, so the first node replaces both.
                                For Each column As String In {"X", "Y", "Z", "Tag"}
                                    .Variables.Add(column)
                                    .VariableMinimums.Add(Double.MaxValue)
                                    .VariableMaximums.Add(Double.MinValue)
                                Next
                                .FindSystemType()
                                .Capacity(Me._meshSetNodeCount, Me._meshSetElementCount)
                                ' Maps each file node id to its position in this zone, so elements
                                ' are stored with zone-local indices: set nodes 10, 11, 12, 13 and
                                ' 20 map to 0 to 4, and tetra {10, 11, 12, 20} becomes {0, 1, 2,
                                ' 4}.
                                Dim conversion As Dictionary(Of Integer, Integer) = New Dictionary(Of Integer, Integer)()
                                For i = 0 To (_meshSetNodes.Count - 1)
                                    ' A node id listed twice throws from Add, and an id with no
                                    ' NODE record throws KeyNotFoundException from _nodes.
                                    conversion.Add(_meshSetNodes(i), i)
                                    Dim value As Vector3d = _nodes(_meshSetNodes(i))
                                    Dim parts As Double() = value.Values()
                                    ' Widens the ranges of the leading columns from the components
                                    ' Values returns; column 3 takes its range from ID just below.
                                    For v = 0 To parts.Length - 1
                                        .VariableMinimums(v) = Math.Min(.VariableMinimums(v), parts(v))
                                        .VariableMaximums(v) = Math.Max(.VariableMaximums(v), parts(v))
                                    Next
                                    .VariableMinimums(3) = Math.Min(.VariableMinimums(3), CDbl(value.ID))
                                    .VariableMaximums(3) = Math.Max(.VariableMaximums(3), CDbl(value.ID))
                                    .SetNodeDataTo(i, New Double() {value.X, value.Y, value.Z, value.ID})
                                    .IsDatumBlanked(i) = False
                                Next
                                ' An element id with no TETRA record, or a corner that is not in
                                ' this set's node list, throws KeyNotFoundException.
                                For i = 0 To (_meshSetElements.Count - 1)
                                    Dim parts As Integer() = _tetras(_meshSetElements(i))
                                    For v = 0 To parts.Length - 1
                                        .Node(i, v) = conversion(parts(v))
                                    Next
                                Next
                            End With
                            ' Back to top-level records; the next MSET resets the mesh-set fields.
                            _fileState = FileState.DATA
                        End If
                End Select
            End If
        End Sub

        ''' <summary>
        ''' Rebuilds the box from every zone's column ranges, choosing columns by the zone's
        ''' SystemType. Three-dimensional zones use columns 0, 1 and 2, and both one-dimensional
        ''' types take X and Y from column 0 alone. Each non-3D type sets Z to 0 outright instead of
        ''' widening it, so such a zone drops a Z range gathered from earlier zones.
        ''' </summary>
        Private Sub ImportEnd()
            _boundingBox = New BoundingBox3d()
            For Each value As Zoned In _zones
                If value.SystemType = SVSFEModels.GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then
                    _boundingBox.MinX = Math.Min(_boundingBox.MinX, value.VariableMinimums(0))
                    _boundingBox.MaxX = Math.Max(_boundingBox.MaxX, value.VariableMaximums(0))
                    _boundingBox.MinY = Math.Min(_boundingBox.MinY, value.VariableMinimums(1))
                    _boundingBox.MaxY = Math.Max(_boundingBox.MaxY, value.VariableMaximums(1))
                    _boundingBox.MinZ = Math.Min(_boundingBox.MinZ, value.VariableMinimums(2))
                    _boundingBox.MaxZ = Math.Max(_boundingBox.MaxZ, value.VariableMaximums(2))
                ElseIf value.SystemType = SVSFEModels.GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_H Then
                    _boundingBox.MinX = Math.Min(_boundingBox.MinX, value.VariableMinimums(0))
                    _boundingBox.MaxX = Math.Max(_boundingBox.MaxX, value.VariableMaximums(0))
                    _boundingBox.MinY = Math.Min(_boundingBox.MinY, value.VariableMinimums(0))
                    _boundingBox.MaxY = Math.Max(_boundingBox.MaxY, value.VariableMaximums(0))
                    _boundingBox.MinZ = 0
                    _boundingBox.MaxZ = 0
                ElseIf value.SystemType = SVSFEModels.GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_V Then
                    _boundingBox.MinX = Math.Min(_boundingBox.MinX, value.VariableMinimums(0))
                    _boundingBox.MaxX = Math.Max(_boundingBox.MaxX, value.VariableMaximums(0))
                    _boundingBox.MinY = Math.Min(_boundingBox.MinY, value.VariableMinimums(0))
                    _boundingBox.MaxY = Math.Max(_boundingBox.MaxY, value.VariableMaximums(0))
                    _boundingBox.MinZ = 0
                    _boundingBox.MaxZ = 0
                Else
                    _boundingBox.MinX = Math.Min(_boundingBox.MinX, value.VariableMinimums(0))
                    _boundingBox.MaxX = Math.Max(_boundingBox.MaxX, value.VariableMaximums(0))
                    _boundingBox.MinY = Math.Min(_boundingBox.MinY, value.VariableMinimums(1))
                    _boundingBox.MaxY = Math.Max(_boundingBox.MaxY, value.VariableMaximums(1))
                    _boundingBox.MinZ = 0
                    _boundingBox.MaxZ = 0
                End If
            Next
        End Sub

    End Class

End Namespace
