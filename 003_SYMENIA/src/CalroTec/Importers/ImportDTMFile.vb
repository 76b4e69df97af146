' Imports a triangulated terrain model stored as two text files: a DTM file and a companion STR
' file. The first header field of the DTM file names the STR file, and the DTM lines after a
' TRISOLATION line list triangles by 1-based vertex numbers. The STR file holds a header line, an
' axis record line and point records grouped by id into polylines. Read hands the DTM stream to
' ReadDTM, which parses it line by line, then reads the named STR file through ReadSTR; both share
' ImportStringFromOneLineSTR and the parse-state fields. After that, vertices no triangle uses are
' dropped, triangle indexes are renumbered, and Validate derives the bounding box and a default
' vertical scale, while events report progress and Abort lets another thread stop the loops.
Imports System.IO
Imports System.Xml.Serialization
Imports SYMENIA.CalroTec.Algorithms
Imports SYMENIA.CalroTec.Geometry

Namespace CalroTec.Importers
    ''' <summary>
    ''' One instance holds one imported model: vertices, flat triangle index triples and polylines
    ''' called strings, plus header text and an axis record.
    ''' </summary>
    <Serializable> Public Class ImportDTMFile
        ''' <summary>
        ''' IsSupportedFormat accepts a file as soon as its first line contains this text, with no
        ''' further check.
        ''' </summary>
        Private Const CHECKSUM_HEADER = ";algorithm=standard;fields="
        ''' <summary>
        ''' IsSupportedFormat only looks for OBJECT and TRISOLATION as substrings, while
        ''' ImportOneLineDTM needs TRISOLATION as the exact first field.
        ''' </summary>
        Private Const OBJECT_RECORD = "OBJECT"
        Private Const TRISOLATION_RECORD = "TRISOLATION"
        ''' <summary>
        ''' Ends the DTM triangle section; DTM header lines whose last field is END are not tried as
        ''' point records.
        ''' </summary>
        Private Const END_RECORD = "END"

        ''' <summary>
        ''' Starts True so that a newly built instance reports that it needs saving.
        ''' </summary>
        Private _notSaved As Boolean = True
        Private _abort As Boolean = False

        Private _location As String = ""
        Private _lastModified As DateTime = Nothing
        Private _purpose As String = ""
        Private _memo As String = ""

        Private _axisRecordStart As New Vector3d()
        Private _axisRecordEnd As New Vector3d()

        ''' <summary>
        ''' Every STR point in file order, including the (0,0,0) entries added for end-of-string
        ''' records, so the 0-based positions follow the numbering that triangles use.
        ''' </summary>
        Private _vertices As New Polygon3d()
        ''' <summary>
        ''' Flat list in which each run of three entries is one triangle, holding 0-based indexes
        ''' into _vertices.
        ''' </summary>
        Private _triangleNodes As New List(Of Integer)
        Private _strings As New List(Of Polygon3d)

        Private _boundingBox As New BoundingBox3d()
        Private _defaultScaleZ As Double = 1.0

        ''' <summary>
        ''' Parse state shared by the DTM and STR line handlers and reset by ImportBeginDTM and
        ''' ImportBeginSTR.
        ''' </summary>
        Private _inHeader As Boolean = True
        Private _lineNumber As Integer = 0
        Private _dtmFileName As String = ""
        Private _stringFileName As String = ""
        ''' <summary>
        ''' Id of the last point record read; 0 means no string is open, so the next point with a
        ''' nonzero id starts a new one.
        ''' </summary>
        Private _previousStringNumber As Integer = 0
        Private _eof As Boolean = False

        ''' <summary>
        ''' Whole percentage of the current file's stream position.
        ''' </summary>
        Public Event ImportProgress(ByVal percent As Integer)
        ''' <summary>
        ''' Raised by both ReadDTM and ReadSTR, so a full Read raises it twice.
        ''' </summary>
        Public Event ImportComplete(ByVal success As Boolean)

        Public Sub New()
        End Sub

#Region "Serialization"
        ''' <summary>
        ''' Polled by the read loops, so a caller on another thread can stop an import; the barriers
        ''' keep the flag from being served stale.
        ''' </summary>
        Public Property Abort() As Boolean
            Get
                Dim value As Boolean = _abort
                System.Threading.Thread.MemoryBarrier()
                Return value
            End Get
            Set
                System.Threading.Thread.MemoryBarrier()
                _abort = Value
            End Set
        End Property
        ''' <summary>
        ''' Each setter from here on marks the object as changed for NeedsSaving.
        ''' </summary>
        Public Property Location() As String
            Get
                Return _location
            End Get
            Set
                _location = Value
                _notSaved = True
            End Set
        End Property
        Public Property LastModified() As DateTime
            Get
                Return _lastModified
            End Get
            Set
                _lastModified = Value
                _notSaved = True
            End Set
        End Property
        Public Property Purpose() As String
            Get
                Return _purpose
            End Get
            Set
                _purpose = Value
                _notSaved = True
            End Set
        End Property
        Public Property Memo() As String
            Get
                Return _memo
            End Get
            Set
                _memo = Value
                _notSaved = True
            End Set
        End Property

        Public Property AxisRecordStart() As Vector3d
            Get
                Return _axisRecordStart
            End Get
            Set
                _axisRecordStart = Value
                _notSaved = True
            End Set
        End Property
        Public Property AxisRecordEnd() As Vector3d
            Get
                Return _axisRecordEnd
            End Get
            Set
                _axisRecordEnd = Value
                _notSaved = True
            End Set
        End Property
        Public Property Vertices() As Polygon3d
            Get
                Return _vertices
            End Get
            Set
                _vertices = Value
                _notSaved = True
            End Set
        End Property
        Public Property TriangleNodes() As List(Of Integer)
            Get
                Return _triangleNodes
            End Get
            Set
                _triangleNodes = Value
                _notSaved = True
            End Set
        End Property
        Public Property Strings() As List(Of Polygon3d)
            Get
                Return _strings
            End Get
            Set
                _strings = Value
                _notSaved = True
            End Set
        End Property
        ''' <summary>
        ''' Set only by Validate, so it is current only after a read or after a Validate call.
        ''' </summary>
        <XmlIgnore> Public ReadOnly Property BoundingBox() As BoundingBox3d
            Get
                Return _boundingBox
            End Get
        End Property
        Public ReadOnly Property DefaultScaleZ() As Double
            Get
                Return _defaultScaleZ
            End Get
        End Property
        ''' <summary>
        ''' True when a setter ran since MarkAsSaved, or when the axis records or the vertex list
        ''' report their own changes; edits made inside the TriangleNodes or Strings lists, as the
        ''' readers make them, are not seen here.
        ''' </summary>
        Public Function NeedsSaving() As Boolean
            If (_axisRecordStart.NeedsSaving) Then Return True
            If (_axisRecordEnd.NeedsSaving) Then Return True
            If (_vertices.NeedsSaving) Then Return True
            Return _notSaved
        End Function
        Protected Sub MarkAsSaved()
            _axisRecordStart.MarkAsSaved()
            _axisRecordEnd.MarkAsSaved()
            _vertices.MarkAsSaved()
            _notSaved = False
        End Sub
        ''' <summary>
        ''' Deep-copies another ImportDTMFile, throwing InvalidCastException for other types; each
        ''' geometry member gets a new instance and a Nothing member becomes empty. _notSaved, the
        ''' bounding box and DefaultScaleZ are not copied, so Validate must run again on the copy.
        ''' </summary>
        Protected Sub MemberCopy(obj As Object)
            Dim other = DirectCast(obj, ImportDTMFile)
            _abort = other._abort
            _location = other._location
            _lastModified = other._lastModified
            _purpose = other._purpose
            _memo = other._memo
            If other._axisRecordStart Is Nothing Then
                _axisRecordStart = New Vector3d()
            Else
                _axisRecordStart = New Vector3d(other._axisRecordStart)
            End If
            If other._axisRecordEnd Is Nothing Then
                _axisRecordEnd = New Vector3d()
            Else
                _axisRecordEnd = New Vector3d(other._axisRecordEnd)
            End If
            If other._vertices Is Nothing Then
                _vertices = New Polygon3d()
            Else
                _vertices = New Polygon3d(other._vertices)
            End If
            If other._triangleNodes Is Nothing Then
                _triangleNodes = New List(Of Integer)()
            Else
                _triangleNodes = New List(Of Integer)(other._triangleNodes)
            End If
            If other._strings Is Nothing Then
                _strings = New List(Of Polygon3d)()
            Else
                _strings = New List(Of Polygon3d)()
                For Each poly In other._strings
                    _strings.Add(New Polygon3d(poly))
                Next
            End If
        End Sub
#End Region

        ''' <summary>
        ''' Rebuilds the box from the current vertices, then takes the smaller horizontal extent
        ''' over the height, times 0.3, through Miscellaneous.nicenum, and keeps at least 1.
        ''' </summary>
        Public Sub Validate()
            _boundingBox = New BoundingBox3d(_vertices)
            Dim delta = _boundingBox.Delta
            ' E.g. extents of 1000 by 500 by 50 pass 500 / 50 * 0.3 = 3 to nicenum, and the result
            ' cannot fall below 1.0.
            _defaultScaleZ = Math.Max(Miscellaneous.nicenum(Math.Min(delta.X, delta.Y) / delta.Z * 0.3, False), 1.0)
        End Sub

        ''' <summary>
        ''' Probes a file without importing it, returning the value assigned to the function name at
        ''' whichever exit is taken.
        ''' </summary>
        Public Shared Function IsSupportedFormat(ByVal filename As String) As FILE_FORMAT
            Dim foundObject As Boolean = False
            Dim foundTrisolation As Boolean = False
            Dim sr As StreamReader = Nothing
            Try
                IsSupportedFormat = FILE_FORMAT.CANNOT_DETERMINE

                If (File.Exists(filename)) Then
                    sr = New StreamReader(filename)
                    Dim strOneLine = sr.ReadLine

                    ' A file whose first line contains the header is accepted without opening its
                    ' companion file.
                    If (strOneLine.Contains(CHECKSUM_HEADER)) Then
                        IsSupportedFormat = FILE_FORMAT.VALID_SUPPORTED
                        Exit Function
                    End If

                    ' The part before the first comma, trimmed, is taken as the companion file
                    ' name and looked up only beside the probed file.
                    Dim index = strOneLine.IndexOf(",")
                    If (index < 0) Then
                        strOneLine = strOneLine.Trim()
                    Else
                        strOneLine = Trim(strOneLine.Substring(0, index))
                    End If
                    ' This exits before any marker search when the named companion file is absent.
                    If (Not File.Exists(Path.Combine(Path.GetDirectoryName(filename), strOneLine))) Then
                        IsSupportedFormat = FILE_FORMAT.INVALID
                        Exit Function
                    End If

                    ' OBJECT and TRISOLATION may sit on different lines, but only the six lines
                    ' after the first are searched; markers further down give INVALID.
                    For index = 0 To 5
                        strOneLine = sr.ReadLine()
                        If (strOneLine.Contains(OBJECT_RECORD)) Then foundObject = True
                        If (strOneLine.Contains(TRISOLATION_RECORD)) Then foundTrisolation = True

                        If (foundObject) Then
                            If (foundTrisolation) Then
                                IsSupportedFormat = FILE_FORMAT.VALID_SUPPORTED
                                Exit Function
                            End If
                        End If
                    Next
                End If
            Catch ioEx As IOException
                ' I/O failures propagate to the caller rather than being turned into a result.
                Throw
            Catch ex As Exception
                ' An empty or short file makes ReadLine return Nothing, and the Contains call on
                ' it throws into this handler, giving CANNOT_DETERMINE.
                IsSupportedFormat = FILE_FORMAT.CANNOT_DETERMINE
                Exit Function
            Finally
                ' Runs on every exit, including the Exit Function paths.
                sr?.Close()
            End Try

            ' Reached when the file does not exist or the six lines lack one of the markers.
            IsSupportedFormat = FILE_FORMAT.INVALID
        End Function

        ''' <summary>
        ''' Leaves the axis records, LastModified and the bounding box untouched; Validate must run
        ''' to refresh the box.
        ''' </summary>
        Public Sub Clear()
            _location = ""
            _purpose = ""
            _memo = ""
            _vertices.Clear()
            _triangleNodes.Clear()
            _strings.Clear()
        End Sub

#Region "Read and Write the DTM File"
        ''' <summary>
        ''' With no DTM file name, ImportOneLineDTM keeps the STR name exactly as written and does
        ''' not check that it exists.
        ''' </summary>
        Public Sub Read(ByVal data As System.IO.MemoryStream)
            _dtmFileName = ""
            ReadDTM(New StreamReader(data))
        End Sub
        Public Sub Read(ByVal filename As String)
            _dtmFileName = filename
            ReadDTM(New StreamReader(filename))
        End Sub
        ''' <summary>
        ''' Any exception from the line parsers or from ReadSTR propagates after the reader is
        ''' closed and ImportComplete(False) is raised.
        ''' </summary>
        Private Sub ReadDTM(ByVal sr As StreamReader)
            Dim succeeded As Boolean = False
            Try
                ' Clears an abort left over from an earlier import, so a new Read always starts.
                Abort = False
                RaiseEvent ImportProgress(0)
                Dim size As Long = sr.BaseStream.Length
                ImportBeginDTM()
                Dim oldTime As DateTime = DateTime.Now
                Dim oldSeconds As Integer = 0
                While (Not Abort AndAlso Not sr.EndOfStream AndAlso Not _eof)
                    ' Position counts what the reader has buffered, so progress can run ahead of
                    ' parsing; e.g. 500 of 2000 bytes gives 100 * 500 / 2000 = 25.
                    Dim progress As Integer = (100 * sr.BaseStream.Position) / size
                    ' Reports whenever the percentage changes, and while it stays the same at most
                    ' about every 500 ms.
                    If (oldSeconds = progress) Then
                        Dim currentTime As DateTime = DateTime.Now
                        Dim deltaTime = currentTime.Subtract(oldTime)
                        If (deltaTime.TotalMilliseconds > 500) Then
                            oldTime = DateTime.Now
                            oldSeconds = progress
                            RaiseEvent ImportProgress(oldSeconds)
                        End If
                    Else
                        oldTime = DateTime.Now
                        oldSeconds = progress
                        RaiseEvent ImportProgress(oldSeconds)
                    End If

                    ' The STR file is read after this loop, so triangle indexes are checked
                    ' against the vertices only in RemoveInvalidPoints_NotReferenced.
                    ImportOneLineDTM(sr.ReadLine)
                End While

                'STR File
                If Not Abort Then ReadSTR(New StreamReader(_stringFileName))

                'Remove any vertices without triangles attached
                RemoveInvalidPoints_NotReferenced()

                ' On abort the geometry is emptied after reindexing, and Validate then computes
                ' the box from an empty vertex list.
                If (Abort) Then Clear()
                Validate()
                succeeded = True
            Finally
                sr?.Close()
                RaiseEvent ImportComplete(succeeded AndAlso Not Abort)
            End Try
        End Sub
        ''' <summary>
        ''' Resets only the parse state; the geometry lists keep their contents, so a second Read on
        ''' one instance appends to them unless Clear is called first.
        ''' </summary>
        Private Sub ImportBeginDTM()
            _inHeader = True
            _lineNumber = 0
            _stringFileName = ""
            _previousStringNumber = 0
            _eof = False
        End Sub
        Private Sub ImportOneLineDTM(ByVal strOneLine As String)
            _lineNumber += 1
            strOneLine = Trim(strOneLine)
            Dim s() As String = strOneLine.Split(New String() {","}, StringSplitOptions.RemoveEmptyEntries)
            If (_inHeader) Then
                ' Only the first header line sets the STR file name; later header lines skip this
                ' block.
                If (_stringFileName = "") Then
                    Dim strSTRfile = s(0)
                    If (_dtmFileName <> "") Then
                        ' A relative name is tried first against the DTM file's folder, then as
                        ' written, relative to the current directory; if neither exists, the read
                        ' fails.
                        If (Not Path.IsPathRooted(s(0))) Then strSTRfile = Path.Combine(Path.GetDirectoryName(_dtmFileName), s(0))
                        If (Not File.Exists(strSTRfile)) Then strSTRfile = s(0) 'Just in case the filename was given as a relative path
                        If (Not File.Exists(strSTRfile)) Then Throw New IO.InvalidDataException($"Missing string file ""{s(0)}""")
                    End If
                    _stringFileName = strSTRfile
                End If
                ' DTM header lines with more than three fields can carry point records; passing
                ' False adds them to Strings only, so they do not shift vertex numbering.
                If (s.Length > 3 AndAlso s(s.Length - 1) <> END_RECORD) Then
                    ImportStringFromOneLineSTR(False, s)
                End If
                ' Before this, the TRISOLATION line went through the point-record check above,
                ' which ignores it because its first field is not an integer.
                If (s(0) = TRISOLATION_RECORD) Then
                    _inHeader = False
                    Return
                End If
            Else
                Dim nodeIndex As Integer = -1
                ' Sets _eof so the read loop stops even if lines remain.
                If (s(0) = END_RECORD) Then
                    _eof = True
                    Return
                ElseIf (Integer.TryParse(s(0), nodeIndex)) Then
                    Dim a As Integer = Nothing
                    Dim b As Integer = Nothing
                    Dim c As Integer = Nothing
                    If (Integer.TryParse(s(1), a) = True AndAlso
                        Integer.TryParse(s(2), b) = True AndAlso
                        Integer.TryParse(s(3), c) = True) Then

                        ' Converts 1-based vertex numbers to 0-based, e.g. "12,5,6,7" appends 4,
                        ' 5, 6.
                        _triangleNodes.AddRange(New Integer() {a - 1, b - 1, c - 1})
                        Return
                    Else
                        Throw New IO.InvalidDataException($"Invalid data found; expected triangle numbers on line {_lineNumber}")
                    End If
                End If
            End If
        End Sub

        ''' <summary>
        ''' Uses the same progress loop as ReadDTM but restarts progress at 0 and raises its own
        ''' ImportComplete.
        ''' </summary>
        Private Sub ReadSTR(ByVal sr As StreamReader)
            Dim succeeded As Boolean = False
            Try
                ' Resetting here is harmless because ReadDTM calls this only when Abort is False.
                Abort = False
                RaiseEvent ImportProgress(0)
                Dim size As Long = sr.BaseStream.Length
                ImportBeginSTR()
                Dim oldTime As DateTime = DateTime.Now
                Dim oldSeconds As Integer = 0
                While (Not Abort AndAlso Not sr.EndOfStream AndAlso Not _eof)
                    Dim progress As Integer = (100 * sr.BaseStream.Position) / size
                    If (oldSeconds = progress) Then
                        Dim currentTime As DateTime = DateTime.Now
                        Dim deltaTime = currentTime.Subtract(oldTime)
                        If (deltaTime.TotalMilliseconds > 500) Then
                            oldTime = DateTime.Now
                            oldSeconds = progress
                            RaiseEvent ImportProgress(oldSeconds)
                        End If
                    Else
                        oldTime = DateTime.Now
                        oldSeconds = progress
                        RaiseEvent ImportProgress(oldSeconds)
                    End If

                    ImportOneLineSTR(sr.ReadLine)
                End While
                If (Abort) Then Clear()
                ' This box covers the vertices before unused ones are removed; ReadDTM calls
                ' Validate again afterwards.
                Validate()
                succeeded = True
            Finally
                sr?.Close()
                RaiseEvent ImportComplete(succeeded AndAlso Not Abort)
            End Try
        End Sub
        Private Sub ImportBeginSTR()
            _inHeader = True
            _lineNumber = 0
            _previousStringNumber = 0
            _eof = False
        End Sub
        Private Sub ImportOneLineSTR(ByVal strOneLine As String)
            _lineNumber += 1
            strOneLine = Trim(strOneLine)
            Dim s() As String = strOneLine.Split(New String() {","}, StringSplitOptions.RemoveEmptyEntries)

            ' Header fields are location, date, purpose and memo; a missing field keeps whatever
            ' value the instance already had.
            If (_lineNumber = 1) Then 'Header
                If (s.Length > 0) Then _location = Trim(s(0))
                ' A date that fails to parse leaves DateTime.MinValue, since TryParse writes its
                ' result either way.
                If (s.Length > 1) Then DateTime.TryParse(Trim(s(1)), _lastModified)
                If (s.Length > 2) Then _purpose = Trim(s(2))
                If (s.Length > 3) Then _memo = Trim(s(3))
                _inHeader = False
            ElseIf (_lineNumber = 2) Then 'Axis Start & End
                ' Fields 1 to 3 are the start and 4 to 6 the end, each in Y, X, Z order, and field
                ' 0 is not read; a parse failure throws after any earlier coordinates were already
                ' stored.
                If (Double.TryParse(Trim(s(1)), _axisRecordStart.Y) = True AndAlso
                    Double.TryParse(Trim(s(2)), _axisRecordStart.X) = True AndAlso
                    Double.TryParse(Trim(s(3)), _axisRecordStart.Z) = True) Then

                    If (Double.TryParse(Trim(s(4)), _axisRecordEnd.Y) = True AndAlso
                        Double.TryParse(Trim(s(5)), _axisRecordEnd.X) = True AndAlso
                        Double.TryParse(Trim(s(6)), _axisRecordEnd.Z) = True) Then Return
                End If
                Throw New IO.InvalidDataException($"Invalid data for axis record, line {_lineNumber}")
            Else
                ' Every line after the second is a point or control record.
                ImportStringFromOneLineSTR(True, s)
            End If
        End Sub

        ''' <summary>
        ''' Lines whose first field is not an integer are ignored; the flag is True for the STR file
        ''' and False for DTM header lines.
        ''' </summary>
        Private Sub ImportStringFromOneLineSTR(ByVal isStringFile As Boolean, ByVal s() As String)
            Dim id As Integer = -1
            If (Integer.TryParse(Trim(s(0)), id) = True) Then
                Dim vertex As New Vector3d()
                ' Id 0 with fewer than five fields ends the current string.
                If (id = 0 AndAlso s.Length < 5) Then  'END Of LINE RECORD
                    ' The end record still takes a position in _vertices, so it counts in the
                    ' numbering that triangles use; RemoveInvalidPoints_NotReferenced drops such
                    ' an entry unless a triangle refers to it.
                    If (isStringFile) Then _vertices.Add(New Vector3d(0, 0, 0))
                    _previousStringNumber = 0
                    Return
                ElseIf (id = 0 AndAlso Trim(s(4)) = "END") Then 'EOF RECORD
                    _previousStringNumber = 0
                    If (isStringFile) Then
                        _eof = True
                        Return
                    End If
                Else
                    ' Points with the same id in a row extend the last string, and a different id
                    ' starts a new one; e.g. ids 7, 7, 0, 7 give strings of two points and one
                    ' point, because the end record resets the previous id.
                    If (Double.TryParse(Trim(s(1)), vertex.Y) = True AndAlso
                        Double.TryParse(Trim(s(2)), vertex.X) = True AndAlso
                        Double.TryParse(Trim(s(3)), vertex.Z) = True) Then

                        If (isStringFile) Then _vertices.Add(vertex)

                        If (_previousStringNumber = id) Then
                            _strings(_strings.Count - 1).Add(vertex)
                        Else
                            _strings.Add(New Polygon3d From {vertex})
                        End If

                        _previousStringNumber = id
                        Return
                    End If
                    Throw New IO.InvalidDataException($"Invalid data for string record, line {_lineNumber}")
                End If
            End If
        End Sub

        ''' <summary>
        ''' Keeps only vertices that some triangle references, renumbers them densely in order, and
        ''' drops triangles that are degenerate or point past the vertex list. E.g. with 5 vertices
        ''' and triangles (1,3,4) and (3,4,9), vertices 1, 3 and 4 become 0, 1 and 2, and the second
        ''' triangle is dropped.
        ''' </summary>
        Private Sub RemoveInvalidPoints_NotReferenced()
            ' Keys are every distinct vertex index used by a triangle; a value of -1 means the
            ' index matched no vertex and stays that way.
            Dim map As New SortedDictionary(Of Integer, Integer)
            For index = 0 To _triangleNodes.Count - 1
                If (Not map.ContainsKey(_triangleNodes(index))) Then map.Add(_triangleNodes(index), -1)
            Next

            'create valid index map
            Dim validVertices As New List(Of Boolean)(_vertices.Count)
            ' Vertex positions absent from the map are unreferenced and are skipped below.
            For index = 0 To _vertices.Count - 1
                validVertices.Add(map.ContainsKey(index))
            Next

            'create new _vertices containning only vertices with triangles and create index validation map
            Dim newVertices = New Polygon3d()
            Dim currentIndex As Integer = 0
            ' Walking in order keeps the surviving vertices in their original relative order.
            For index = 0 To _vertices.Count - 1
                If (validVertices(index)) Then
                    newVertices.Add(_vertices(index))
                    map(index) = currentIndex
                    currentIndex += 1
                End If
            Next
            _vertices.Clear()
            _vertices.AddRange(newVertices)

            'reindex the triangle nodes, dropping the triangles IsTriangleValid rejects
            Dim newTriangleNodes As New List(Of Integer)(_triangleNodes.Count)
            ' Strings are left untouched, since they hold their own points.
            For index = 0 To _triangleNodes.Count - 1 Step 3
                If (IsTriangleValid(_triangleNodes, map, index)) Then
                    newTriangleNodes.AddRange(GetTriangleNodes(_triangleNodes, map, index))
                End If
            Next
            _triangleNodes.Clear()
            _triangleNodes.AddRange(newTriangleNodes)
        End Sub

        ''' <summary>
        ''' The bounds guard rejects a trailing group of fewer than three entries.
        ''' </summary>
        Private Function IsTriangleValid(ByVal mesh As List(Of Integer), ByVal map As SortedDictionary(Of Integer, Integer), ByVal index As Integer) As Boolean
            If (index + 2 >= mesh.Count) Then Return False
            Dim t1 = mesh(index)
            Dim t2 = mesh(index + 1)
            Dim t3 = mesh(index + 2)
            If (Not map.ContainsKey(t1)) Then Return False
            If (Not map.ContainsKey(t2)) Then Return False
            If (Not map.ContainsKey(t3)) Then Return False
            Dim r1 = map(t1)
            Dim r2 = map(t2)
            Dim r3 = map(t3)
            ' Rejects triangles that share a vertex, then those whose index had no vertex.
            If (r1 = r2 OrElse r1 = r3 OrElse r2 = r3) Then Return False
            If (r1 = -1 OrElse r2 = -1 OrElse r3 = -1) Then Return False
            Return True
        End Function
        ''' <summary>
        ''' Callers must check IsTriangleValid first, because every index is looked up without a
        ''' guard.
        ''' </summary>
        Private Function GetTriangleNodes(ByVal mesh As List(Of Integer), ByVal map As SortedDictionary(Of Integer, Integer), ByVal index As Integer) As Integer()
            Dim t1 = mesh(index)
            Dim t2 = mesh(index + 1)
            Dim t3 = mesh(index + 2)

            Dim r1 = map(t1)
            Dim r2 = map(t2)
            Dim r3 = map(t3)
            ' These three compare-swaps sort the indexes ascending, e.g. (2,0,1) becomes (0,1,2),
            ' so each triangle's original vertex order (its winding) is not kept.
            If (r1 > r2) Then Dim temp = r1 : r1 = r2 : r2 = temp
            If (r2 > r3) Then Dim temp = r2 : r2 = r3 : r3 = temp
            If (r1 > r2) Then Dim temp = r1 : r1 = r2 : r2 = temp
            Return New Integer() {r1, r2, r3}
        End Function

#End Region
    End Class
End Namespace
