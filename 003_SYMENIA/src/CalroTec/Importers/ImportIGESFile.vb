Imports System.IO
Imports System.IO.Compression
Imports SYMENIA.CalroTec.Geometry

Namespace CalroTec.Importers
  <Serializable()> Public Class ImportIGESFile

#Region "Events"
    Public Event ImportProgress(ByVal percent As Integer)
    Public Event ImportComplete(ByVal success As Boolean)
#End Region

#Region "enumerations"
    Private Enum FileState
      [SEARCH]
      [TABLE]
      [LAYERS]
      [LAYER_ENTITY]
      [SECTION]
      [ENTITIES]
      [POINT_ENTITY]
      [LINE_ENTITY]
      [POLYLINE_ENTITY]
      [POLYLINE_VERTEX_ENTITY]
      [POLYLINE_SEQEND_ENTITY]
      [LWPOLYLINE_ENTITY]
      [THREEDFACE_ENTITY]
    End Enum

    <Serializable()> Public Enum IGES_OBJECT_TYPE
      UNKNOWN = 0
      LINE = 110
      POINT = 116
      POLYGON = 117
    End Enum
#End Region

#Region "Constants"
    ''' <summary>
    ''' Two 80-column lines, each followed by CRLF: 2 × (80 + 2) = 164. The buffer is declared with
    ''' upper bound 164, so it holds 165 characters.
    ''' </summary>
    Private Const FORMAT_LENGTH As Integer = 164
    Private Const FORMAT_TAG_FIRST_LINE As String = "S      1"
    Private Const FORMAT_TAG_SECOND_LINE As String = "G      1"
#End Region

#Region "Data Members"
    Private _notSaved As Boolean = True
    Private _abort As Boolean = False

    ' Properties
    Private _fileDate As Date = Date.Now
    Private _header As String = ""

    Private _entities As New Dictionary(Of Integer, Entity)
    'vertex list
    Private _meshData As New List(Of Polygon3d)
    'index list
    Private _meshIndexes As New List(Of List(Of Integer))

    Private _pointData As New List(Of Polygon3d)
    Private _lineData As New List(Of Polygon3d)
    Private _polygonData As New List(Of List(Of Polygon3d))

    Private _separator As String = ","
    Private _terminator As String = ";"
    Private _entityType As IGES_OBJECT_TYPE = IGES_OBJECT_TYPE.UNKNOWN
    Private _needMoreData As Boolean = False
    Private _rawData As String = ""
    Private _rawDataPDPtr As Integer = -1
#End Region

#Region "Properties"
    Public Property Abort() As Boolean
      Get
        Dim ret As Boolean = _abort
        ' The barriers let another thread set Abort while Read is looping and have the loop see
        ' it.
        Threading.Thread.MemoryBarrier()
        Return ret
      End Get
      Set(ByVal Value As Boolean)
        Threading.Thread.MemoryBarrier()
        _abort = Value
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

    Public Property Header() As String
      Get
        Return _header
      End Get
      Set(ByVal Value As String)
        _header = Value
      End Set
    End Property

    Public Property MeshData() As List(Of Polygon3d)
      Get
        Return _meshData
      End Get
      Set(ByVal Value As List(Of Polygon3d))
        _meshData = Value
        _notSaved = True
      End Set
    End Property

    Public Property MeshIndexes() As List(Of List(Of Integer))
      Get
        Return _meshIndexes
      End Get
      Set(ByVal Value As List(Of List(Of Integer)))
        _meshIndexes = Value
        _notSaved = True
      End Set
    End Property

    Public Property PointData() As List(Of Polygon3d)
      Get
        Return _pointData
      End Get
      Set(ByVal Value As List(Of Polygon3d))
        _pointData = Value
        _notSaved = True
      End Set
    End Property

    Public Property LineData() As List(Of Polygon3d)
      Get
        Return _lineData
      End Get
      Set(ByVal Value As List(Of Polygon3d))
        _lineData = Value
        _notSaved = True
      End Set
    End Property

    Public Property PolygonData() As List(Of List(Of Polygon3d))
      Get
        Return _polygonData
      End Get
      Set(ByVal Value As List(Of List(Of Polygon3d)))
        _polygonData = Value
        _notSaved = True
      End Set
    End Property
#End Region

#Region "Public Functions"
    Public Function NeedsSaving() As Boolean
      Return _notSaved
    End Function

    Protected Sub MarkAsSaved()
      _notSaved = False
    End Sub

    ''' <summary>
    ''' Copies only the abort flag, date, header and entities. Entities are rebuilt field by field,
    ''' so any new Entity field must be added here. The geometry lists and parser state are not
    ''' copied.
    ''' </summary>
    Protected Sub MemberCopy(ByVal obj As Object)
      Dim src As ImportIGESFile = CType(obj, ImportIGESFile)
      _abort = src._abort
      _fileDate = src._fileDate
      _header = src._header
      _entities = Nothing
      If (src._entities IsNot Nothing) Then
        _entities = New Dictionary(Of Integer, Entity)
        For Each item As KeyValuePair(Of Integer, Entity) In src._entities
          Dim layer As Entity = New Entity()
          With item.Value
            layer.ColorNumber = .ColorNumber
            layer.EntityLabel = .EntityLabel
            layer.FormNumber = .FormNumber
            layer.LabelDisplayAssociativity = .LabelDisplayAssociativity
            layer.Level = .Level
            layer.LineFontPattern = .LineFontPattern
            layer.LineWeightNumber = .LineWeightNumber
            layer.ParameterDataPointer = .ParameterDataPointer
            layer.ParameterLineCount = .ParameterLineCount
            layer.SequenceNumber = .SequenceNumber
            layer.StatusNumber = .StatusNumber
            layer.Structure = .Structure
            layer.SubscriptNumber = .SubscriptNumber
            layer.TransformationMatrixPointer = .TransformationMatrixPointer
            layer.Type = .Type
            layer.View = .View
          End With
          _entities.Add(item.Key, layer)
        Next
      End If
    End Sub

    Public Sub Validate()
    End Sub

    Public Shared Function IsSupportedFormat(ByVal filename As String) As FILE_FORMAT
      ' A file may be absent (INVALID), unreadable (IOException rethrown) or too short or
      ' malformed (CANNOT_DETERMINE).
      Dim buf(FORMAT_LENGTH) As Char
      Dim str As String = ""
      Dim reader As StreamReader = Nothing
      Dim Ret As FILE_FORMAT
      Try
        Ret = FILE_FORMAT.CANNOT_DETERMINE
        If File.Exists(filename) Then
          reader = New StreamReader(filename)
          Dim read As Integer = reader.Read(buf, 0, FORMAT_LENGTH) - 1
          For i As Integer = 0 To read
            str &= buf(i)
          Next
          ' First is an 'S' followed by six spaces and a '1', then column 72 must be the end of the line
          If str.Substring(72, 8) <> FORMAT_TAG_FIRST_LINE OrElse (str(80) <> ControlChars.Cr AndAlso str(80) <> ControlChars.Lf) Then
            Ret = FILE_FORMAT.VALID_NOT_SUPPORTED
          Else
            ' Next line is a 'G' followed by six spaces and a '1', then it must end
            Dim newLine = 1
            If (str(81) = ControlChars.Cr OrElse str(81) = ControlChars.Lf) Then newLine += 1
            ' With LF endings the second line starts at index 81, so its tag sits at 153 and its
            ' end at 161; with CRLF every position moves by one, to 154 and 162. A file shorter
            ' than this throws inside Substring or the indexer, which the general Catch turns into
            ' CANNOT_DETERMINE.
            If (str.Substring(152 + newLine, 8) <> FORMAT_TAG_SECOND_LINE OrElse (str(160 + newLine) <> ControlChars.Cr AndAlso str(160 + newLine) <> ControlChars.Lf)) Then
              Ret = FILE_FORMAT.VALID_NOT_SUPPORTED
            Else
              Ret = FILE_FORMAT.VALID_SUPPORTED
            End If
          End If
        Else
          Ret = FILE_FORMAT.INVALID
        End If
      Catch ioEx As IOException
        Throw
      Catch e As Exception
        Ret = FILE_FORMAT.CANNOT_DETERMINE
      Finally
        If reader IsNot Nothing Then reader.Close()
      End Try
      Return Ret
    End Function

    Public Sub Read(ByVal data As MemoryStream)
      Read(New StreamReader(data), Date.Now)
    End Sub
    Public Sub Read(ByVal filename As String)
      Read(New StreamReader(filename), File.GetLastWriteTime(filename))
    End Sub

    Private Sub Read(ByVal sr As StreamReader, ByVal fileDate As Date)
      Dim c As Globalization.CultureInfo = Nothing
      Dim succeeded As Boolean = False
      Try
        Abort = False
        ' Report progress
        RaiseEvent ImportProgress(0)

        Dim length As Long = sr.BaseStream.Length

        c = Globalization.CultureInfo.CurrentCulture
        Dim modifiedCulture As Globalization.CultureInfo = CType(Threading.Thread.CurrentThread.CurrentCulture.Clone, Globalization.CultureInfo)
        ' A new NumberFormatInfo uses "." for decimals, so Double.Parse and CInt read the file's
        ' numbers the same way on every machine. The Finally block restores the original culture.
        modifiedCulture.NumberFormat = New System.Globalization.NumberFormatInfo
        Threading.Thread.CurrentThread.CurrentCulture = modifiedCulture ' Must use the invariant number format in case of other cultures in the IGES file

        _fileDate = fileDate

        ImportBegin()
        Dim lastProgressTime = DateTime.Now
        Dim lastProgress As Integer = 0
        Do Until Abort OrElse sr.EndOfStream
          Dim progress As Integer = CInt((100 * sr.BaseStream.Position) / length)
          ' Reports when the percentage changes or at least every 500 ms, so a slow file still
          ' shows activity without an event for every line.
          If Not (lastProgress = progress AndAlso DateTime.Now.Subtract(lastProgressTime).TotalMilliseconds <= 500) Then
            lastProgressTime = DateTime.Now
            lastProgress = progress
            ' Report progress
            RaiseEvent ImportProgress(lastProgress)
          End If
          ImportOneLine(sr.ReadLine)
        Loop
        ImportEnd()
        If Abort Then
          ' Clears the partial results so an aborted import leaves no half-filled lists.
          ImportBegin()
        End If

        ' Perform postprocessing to reduces the data to its essential components and verifies data
        Validate()
        succeeded = True

      Finally
        If sr IsNot Nothing Then sr.Close()
        If c IsNot Nothing Then Threading.Thread.CurrentThread.CurrentCulture = c
        ' Raised from Finally, so it also fires when an exception escapes. Its argument is then
        ' False, as after an abort.
        RaiseEvent ImportComplete(succeeded AndAlso Not Abort)
      End Try
    End Sub

    Private Sub ImportBegin()
      _separator = ","
      _terminator = ";"
      _entityType = IGES_OBJECT_TYPE.UNKNOWN
      _needMoreData = False
      _rawData = ""
      _rawDataPDPtr = -1

      ' Clear the content of this instance 
      _header = ""
      ' The lists are cleared in place, so lists already obtained through the properties are
      ' emptied as well.
      _entities.Clear()
      _meshData.Clear()
      _meshIndexes.Clear()
      _pointData.Clear()
      _lineData.Clear()
      _polygonData.Clear()
    End Sub

    Private Sub ImportOneLine(ByVal strOneLine As String)
      ' ReadLine strips the line ending, so a valid record is exactly the 80 columns. CRLF and LF
      ' files both pass.
      If strOneLine.Length <> 80 Then Throw New InvalidDataException("All lines in IGES files must be exactly 80 characters")

      ' Columns 74-80 hold the sequence number. Integer.Parse accepts the leading spaces.
      Dim sequence As Integer = Integer.Parse(strOneLine.Substring(73))
      Select Case strOneLine(72)
        Case "S"c ' Start section:
          _header &= strOneLine.Substring(0, 72)
        Case "G"c ' Global section:
          If sequence = 1 Then
            Dim pos As Integer = 0
            ' The global section starts with the parameter delimiter and record delimiter as
            ' Hollerith strings, such as "1H,,1H;". Until then the defaults from ImportBegin are
            ' used. The same variable is passed as the start and the ByRef result, so the second
            ' call continues where the first ended.
            _separator = ReadHollerinthString(strOneLine, pos, pos)
            _terminator = ReadHollerinthString(strOneLine, pos, pos)
          End If
        Case "D"c ' Directory entry section:
          ' Directory entry section entries are two lines but we can process a complete object with one line
          If Not _needMoreData Then
            _rawData = strOneLine.Substring(0, 72)
            _needMoreData = True
          Else
            _rawData &= strOneLine.Substring(0, 72)
            _needMoreData = False

            ' Now process this as it is the last line number; the entry's number is that of its first line
            ProcessOneEntity(sequence - 1)
          End If
        Case "P"c ' Parameter data section:
          ' Parameter data section entries can be one or many consecutive lines
          ' The total data is less than 72 characters long and terminated in a ";" but the entry can spans many lines
          ' Concatenate lines until a completed terminated string is found
          ' Each line will have the parameter data pointer associated with the entry
          ' 'It acts as a sequence counter and also as the referencing code for an entry
          ' To identify multiple lines with the same data, columns 65-72 of each parameter data section record 
          ' must contain the beginning data entry number from the directory section
          Dim thisPDPtr As Integer = Integer.Parse(Trim(strOneLine.Substring(64, 8)))
          If _rawDataPDPtr = -1 Then
            _rawData = strOneLine.Substring(0, 64)
            _rawDataPDPtr = thisPDPtr
          ElseIf _rawDataPDPtr = thisPDPtr Then
            _rawData &= strOneLine.Substring(0, 64)
          Else
            ' A new pointer in columns 65-72 means the previous group is complete, so it is
            ' processed before the new group starts.
            ProcessOneDatum()
            _rawData = strOneLine.Substring(0, 64)
            _rawDataPDPtr = thisPDPtr
          End If
        Case "T"c ' Terminate section:
          ' The last parameter group has no following group to flush it, so the terminate record
          ' does it.
          If _rawDataPDPtr <> -1 Then
            ProcessOneDatum()
            _rawData = ""
            _rawDataPDPtr = -1
          End If
        Case "Q"c
        Case "R"c
      End Select
    End Sub

    Private Sub ProcessOneEntity(ByVal sequenceNumber As Integer)
      Dim Layer As Entity = New Entity
      Dim [Type] As Integer = CInt(Trim(_rawData.Substring(0, 8)))
      Select Case [Type]
        Case IGES_OBJECT_TYPE.LINE, IGES_OBJECT_TYPE.POINT
          With Layer
            .Type = CType([Type], IGES_OBJECT_TYPE)
            .ParameterDataPointer = CInt(Trim(_rawData.Substring(8, 8)))
            .Structure = CInt(Trim(_rawData.Substring(16, 8)))
            .LineFontPattern = CInt(Trim(_rawData.Substring(24, 8)))
            .Level = CInt(Trim(_rawData.Substring(32, 8)))
            .View = CInt(Trim(_rawData.Substring(40, 8)))
            .TransformationMatrixPointer = CInt(Trim(_rawData.Substring(48, 8)))
            .LabelDisplayAssociativity = CInt(Trim(_rawData.Substring(56, 8)))
            .StatusNumber = CInt(Trim(_rawData.Substring(64, 8)))
            .SequenceNumber = sequenceNumber
            .LineWeightNumber = CInt(Trim(_rawData.Substring(80, 8)))
            .ColorNumber = CInt(Trim(_rawData.Substring(88, 8)))
            .ParameterLineCount = CInt(Trim(_rawData.Substring(96, 8)))
            .FormNumber = CInt(Trim(_rawData.Substring(104, 8)))
            ' Offsets 72 to 79 start the second record and repeat the entity type, so they are not
            ' stored. Offsets 112 to 127 are not read.
            .EntityLabel = Trim(_rawData.Substring(128, 8))
            .SubscriptNumber = CInt(Trim(_rawData.Substring(136, 8)))
          End With
          ' Only LINE and POINT entries are kept, by directory entry number, which is the pointer
          ' parameter lines carry in columns 65-72.
          _entities.Add(Layer.SequenceNumber, Layer)
      End Select
    End Sub

    Private Sub ProcessOneDatum()
      ' We've terminated the data, so now we can process it
      ' Truncate anything after the terminator
      _rawData = _rawData.Substring(0, _rawData.IndexOf(_terminator))
      Dim struct As String() = _rawData.Split(New String() {_separator}, StringSplitOptions.None)

      Select Case CInt(struct(0))
        Case IGES_OBJECT_TYPE.LINE, IGES_OBJECT_TYPE.POINT
          Dim entry As Entity = Nothing
          ' Pointers with no stored entity are ignored.
          If _entities.TryGetValue(_rawDataPDPtr, entry) Then
            ' A LINE makes a polyline with two vertices, a POINT a polygon with one
            Dim poly As New Polygon3d()
            ' IGES writes double precision exponents with D, as in 1.5D2 = 150, and Double.Parse
            ' only accepts E. The values are x1, y1, z1 (and for a LINE x2, y2, z2).
            poly.Add(New Vector3d(Double.Parse(struct(1).Replace("D", "E")), Double.Parse(struct(2).Replace("D", "E")), Double.Parse(struct(3).Replace("D", "E"))))
            If entry.Type = IGES_OBJECT_TYPE.LINE Then
              poly.Add(New Vector3d(Double.Parse(struct(4).Replace("D", "E")), Double.Parse(struct(5).Replace("D", "E")), Double.Parse(struct(6).Replace("D", "E"))))
              _lineData.Add(poly)
            Else
              _pointData.Add(poly)
            End If
          End If
      End Select
    End Sub

    Private Sub ImportEnd()
      _header = Trim(_header)
    End Sub

    Private Function ReadHollerinthString(ByVal s As String, ByVal pos As Integer, ByRef nextPos As Integer) As String
      Dim offset As Integer = s.IndexOf("H", pos)
      Dim length As Integer = Integer.Parse(s.Substring(pos, offset - pos))
      Dim stext As String = s.Substring(offset + 1)
      If stext.Length <= length Then
        nextPos = -1
        Return stext
      End If
      ' Skips the text and the separator after it. For "1H,,1H;" starting at 0: offset 1, length
      ' 1, returns "," and nextPos 4, which is where "1H;" begins.
      nextPos = offset + length + 2
      Return stext.Substring(0, length)
    End Function
#End Region

#Region "Classes and Enumerations"
    Private Class Entity
      Public [Type] As IGES_OBJECT_TYPE
      Public ParameterDataPointer As Integer
      Public [Structure] As Integer
      Public LineFontPattern As Integer
      Public Level As Integer
      Public View As Integer
      Public TransformationMatrixPointer As Integer
      Public LabelDisplayAssociativity As Integer
      Public StatusNumber As Integer
      Public SequenceNumber As Integer
      Public LineWeightNumber As Integer
      Public ColorNumber As Integer
      Public ParameterLineCount As Integer
      Public FormNumber As Integer
      Public EntityLabel As String
      Public SubscriptNumber As Integer
    End Class
#End Region
  End Class
End Namespace
