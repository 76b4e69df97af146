' Imports a text DEM elevation file into three lists: X positions of the profiles, Y positions of
' the rows, and a row-major Z list where cell (ix, iy) sits at iy * GridX.Count + ix. Read resets
' the ring buffer and reads two fixed-size header blocks. It finds where the first profile record
' begins, which picks one of three layouts, and parses header fields at fixed offsets. It then
' derives the grid extent from the corners or from a pass over the profile records, reads every
' profile's elevations into GridZ, and calls Validate for the bounding box and default Z scale.
' All stream parsing goes through the 1024-byte ring that BufferReadBytes tops up and the
' ReadInteger, ReadDouble and ReadString overloads consume, so those calls must stay in file
' order. Progress and completion are raised as events, and the lists reach XML through
' string-valued mirror properties.
Imports System.IO
Imports SYMENIA.CalroTec.Algorithms
Imports SYMENIA.CalroTec.Geometry
Imports SYMENIA.CalroTec.Utilities

Namespace CalroTec.Importers

  ''' <summary>
  ''' Holds the imported grid and the header values of one DEM file; Read fills it, MemberCopy
  ''' copies it, and the property setters mark it unsaved.
  ''' </summary>
  <Serializable> Public Class ImportDEMGridFile

    ''' <summary>
    ''' Values match the integer unit codes in the header, because ReadInteger results are assigned
    ''' straight to _groundUnits and _elevationUnits.
    ''' </summary>
    Public Enum UNITS
      RADIANS = 0
      FEET = 1
      METERS = 2
      ARC_SECONDS = 3
    End Enum

    ''' <summary>
    ''' Header code 0 selects GEOGRAPHIC; Read treats any other code as LINEAR.
    ''' </summary>
    Enum COORDINATE_TYPE
      GEOGRAPHIC = 0
      LINEAR = 1
    End Enum

    ''' <summary>
    ''' Raised by Read with 0 to 100, from stream position over file length, for each profile whose
    ''' percentage differs from the last one sent or when more than 500 ms have passed since then.
    ''' </summary>
    Public Event ImportProgress(percent As Integer)
    Public Event ImportComplete(success As Boolean)

    ''' <summary>
    ''' Starts True, so a new instance counts as unsaved; each setter below sets it, and only
    ''' MarkAsSaved clears it.
    ''' </summary>
    Private _notSaved As Boolean = True
    Private _abort As Boolean = False
    ''' <summary>
    ''' Read sets this False at its start and checks it before each profile in both profile loops;
    ''' the memory barriers keep a value written by another thread visible to the reading loop.
    ''' </summary>
    Public Property Abort As Boolean
      Get
        Dim temp = _abort
        System.Threading.Thread.MemoryBarrier()
        Return temp
      End Get
      Set(value As Boolean)
        System.Threading.Thread.MemoryBarrier()
        _abort = value
      End Set
    End Property

    Private _gridX As New List(Of Double)
    ''' <summary>
    ''' Only the string form below is serialized; XmlSerializer ignores this list form.
    ''' </summary>
    <Xml.Serialization.XmlIgnore()>
    Public Property GridX As List(Of Double)
      Get
        Return _gridX
      End Get
      Set(value As List(Of Double))
        _gridX = value
        _notSaved = True
      End Set
    End Property
    ''' <summary>
    ''' XML mirror of GridX: the getter turns the list into text, and the setter replaces the list
    ''' with a new one parsed from text.
    ''' </summary>
    <Xml.Serialization.XmlElement("GridX")>
    Public Property XMLGridX As String
      Get
        'set real size scalar to negative number to add header
        Return Utilities.Conversion.Array1DToString(_gridX, -1)
      End Get
      Set(value As String)
        _gridX = Utilities.Conversion.StringToList1D_Double(value)
        _notSaved = True
      End Set
    End Property

    Private _gridY As New List(Of Double)

    <Xml.Serialization.XmlIgnore()>
    Public Property GridY As List(Of Double)
      Get
        Return _gridY
      End Get
      Set(value As List(Of Double))
        _gridY = value
        _notSaved = True
      End Set
    End Property
    <Xml.Serialization.XmlElement("GridY")>
    Public Property XMLGridY As String
      Get
        'set real size scalar to negative number to add header
        Return Utilities.Conversion.Array1DToString(_gridY, -1)
      End Get
      Set(value As String)

        _gridY = Utilities.Conversion.StringToList1D_Double(value)
        _notSaved = True
      End Set
    End Property

    Private _gridZ As New List(Of Double)
    <Xml.Serialization.XmlIgnore()>
    Public Property GridZ As List(Of Double)
      Get
        Return _gridZ
      End Get
      Set(value As List(Of Double))
        _gridZ = value
        _notSaved = True
      End Set
    End Property

    ''' <summary>
    ''' The Z text keeps the same row-major order that Grid indexes into.
    ''' </summary>
    <Xml.Serialization.XmlElement("GridZ")>
    Public Property XMLGridZ As String
      Get
        'set real size scalar to negative number to add header
        Return Utilities.Conversion.Array1DToString(_gridZ, -1)
      End Get
      Set(value As String)
        _gridZ = Utilities.Conversion.StringToList1D_Double(value)
        _notSaved = True
      End Set
    End Property

    ''' <summary>
    ''' Builds the points column by column: all Y rows for the first X, then the next X, so point k
    ''' is Grid(k \ GridY.Count, k Mod GridY.Count). GridZ must hold GridX.Count * GridY.Count
    ''' values.
    ''' </summary>
    <Xml.Serialization.XmlIgnore()>
    Public ReadOnly Property GridAsPolygon As Polygon3d
      Get
        Dim result As New Polygon3d
        Dim gXCount As Integer = _gridX.Count
        Dim gYCount As Integer = _gridY.Count
        For i As Integer = 0 To gXCount - 1
          For ii As Integer = 0 To gYCount - 1
            result.Add(Grid(i, ii))
          Next
        Next

        Return result
      End Get
    End Property

    ''' <summary>
    ''' Z is row-major: with 4 X values, (ix 1, iy 2) reads _gridZ(2 * 4 + 1) = _gridZ(9). The
    ''' setter writes X and Y into the shared axis lists, so it moves the whole column ix and the
    ''' whole row iy, not one point.
    ''' </summary>
    <Xml.Serialization.XmlIgnore()>
    Default Public Property Grid(ix As Integer, iy As Integer) As Vector3d
      Get
        Return New Vector3d(x:=_gridX(ix), y:=_gridY(iy), z:=_gridZ((iy * _gridX.Count) + ix))
      End Get
      Set(value As Vector3d)
        _gridX(ix) = value.X
        _gridY(iy) = value.Y
        _gridZ((iy * _gridX.Count) + ix) = value.Z
        _notSaved = True
      End Set
    End Property

    ''' <summary>
    ''' _boundingBox and _defaultScaleZ are assigned only in Validate; edits through the properties
    ''' leave them as they were.
    ''' </summary>
    Dim _boundingBox As New BoundingBox3d()
    <Xml.Serialization.XmlIgnore()>
    Public ReadOnly Property BoundingBox As BoundingBox3d
      Get
        Return _boundingBox
      End Get
    End Property

    Private _defaultScaleZ As Double = 1
    Public ReadOnly Property DefaultScaleZ As Double
      Get
        Return _defaultScaleZ
      End Get
    End Property

    Public Function NeedsSaving() As Boolean
      Return _notSaved
    End Function

    Protected Sub MarkAsSaved()
      _notSaved = False
    End Sub

    ''' <summary>
    ''' The three lists become new lists holding the same values, so later list edits on either
    ''' object do not reach the other; a Nothing list stays Nothing. obj must be an
    ''' ImportDEMGridFile for the CType to succeed. The ring buffer, bounding box, Z scale and save
    ''' flag are not copied.
    ''' </summary>
    Protected Sub MemberCopy(obj As Object)
      Dim original As ImportDEMGridFile = CType(obj, ImportDEMGridFile)

      _gridX = Nothing
      If original._gridX IsNot Nothing Then
        _gridX = New List(Of Double)
        _gridX.AddRange(original._gridX)
      End If

      _gridY = Nothing
      If original._gridY IsNot Nothing Then
        _gridY = New List(Of Double)
        _gridY.AddRange(original._gridY)
      End If

      _gridZ = Nothing
      If original._gridZ IsNot Nothing Then
        _gridZ = New List(Of Double)
        _gridZ.AddRange(original._gridZ)
      End If

      _fileName = original._fileName
      _comments = original._comments

      _coordinateType = original._coordinateType
      _groundUnits = original._groundUnits
      _elevationUnits = original._elevationUnits

      _deltaX = original._deltaX
      _deltaY = original._deltaY
      _deltaZ = original._deltaZ

      _cornerSW = CType(original._cornerSW.Clone, Vector2d)
      _cornerNW = CType(original._cornerNW.Clone, Vector2d)
      _cornerNE = CType(original._cornerNE.Clone, Vector2d)
      _cornerSE = CType(original._cornerSE.Clone, Vector2d)

      _oldFormat = original._oldFormat
      _newFormat = original._newFormat
      _fixedLength = original._fixedLength
      _dataStartOffset = original._dataStartOffset
      _profileCount = original._profileCount
    End Sub

    ''' <summary>
    ''' GridX and GridY must be non-empty and ascending, because their first and last entries are
    ''' taken as the X and Y extent. NaN cells fail both comparisons and so never set the Z extent.
    ''' </summary>
    Public Sub Validate()
      Dim bottomZ As Double = Double.MaxValue
      Dim topZ As Double = Double.MinValue
      For Each z As Double In _gridZ
        If bottomZ > z Then
          bottomZ = z
        End If
        If topZ < z Then
          topZ = z
        End If
      Next
      _boundingBox = New BoundingBox3d(_gridX(0), _gridX(_gridX.Count - 1), _gridY(0), _gridY(_gridY.Count - 1), bottomZ, topZ)
      Dim delta As Vector3d = _boundingBox.Delta
      ' Compares the smaller horizontal span with the vertical span: spans of 1000, 2000 and 100
      ' give 1000 / 100 * 0.3 = 3 for nicenum, and the result is held at 1 or more.
      _defaultScaleZ = Math.Max(Miscellaneous.nicenum(Math.Min(delta.X, delta.Y) / delta.Z * 0.3, False), 1.0)
    End Sub

    ''' <summary>
    ''' Checks only the layout marker: it reads the same two header blocks as Read and accepts the
    ''' file when the second block holds VERSION_1P1_HEADER at its start, at its end or at any later
    ''' index. A short header gives INVALID, an IOException is rethrown, and any other exception
    ''' gives CANNOT_DETERMINE.
    ''' </summary>
    Public Shared Function IsSupportedFormat(filename As String) As FILE_FORMAT
      ' VB array bounds are upper bounds, so each array has one spare byte; only the header length
      ' is read and decoded.
      Dim header1(HEADER_1_LENGTH) As Byte
      Dim header2(HEADER_2_LENGTH) As Byte
      Dim fs As FileStream = Nothing
      Dim utf As New System.Text.UTF8Encoding()
      Try
        IsSupportedFormat = FILE_FORMAT.CANNOT_DETERMINE
        If File.Exists(filename) Then
          fs = New FileStream(filename, FileMode.Open, FileAccess.Read)

          If fs.Read(header1, 0, HEADER_1_LENGTH) < HEADER_1_LENGTH Then
            Return FILE_FORMAT.INVALID
          End If

          Dim head1 As String = utf.GetString(header1, 0, HEADER_1_LENGTH)

          If fs.Read(header2, 0, HEADER_2_LENGTH) < HEADER_2_LENGTH Then
            Return FILE_FORMAT.INVALID
          End If

          Dim head2 As String = utf.GetString(header2, 0, HEADER_2_LENGTH)

          If Not head2.StartsWith(VERSION_1P1_HEADER) AndAlso Not head2.EndsWith(VERSION_1P1_HEADER) _
            AndAlso head2.IndexOf(VERSION_1P1_HEADER, 1) = -1 Then
            Return FILE_FORMAT.INVALID
          End If
          Return FILE_FORMAT.VALID_SUPPORTED
        End If
      Catch iex As IOException
        Throw
      Catch ex As Exception
        Return FILE_FORMAT.CANNOT_DETERMINE
      Finally
        If fs IsNot Nothing Then
          fs.Close()
        End If
      End Try
      ' Reached only when the file does not exist, since every path inside the If returns.
      Return FILE_FORMAT.INVALID
    End Function

    ''' <summary>
    ''' Empties the lists in place, so holders of the list references see them empty; the bounding
    ''' box and the save flag are untouched.
    ''' </summary>
    Public Sub Clear()
      _gridX.Clear()
      _gridY.Clear()
      _gridZ.Clear()
    End Sub

    Private _fileName As String = ""
    Private _comments As String = ""
    Private _coordinateType As COORDINATE_TYPE = COORDINATE_TYPE.LINEAR
    Private _groundUnits As UNITS = UNITS.METERS
    Private _elevationUnits As UNITS = UNITS.METERS
    Private _deltaX As Double = 0
    Private _deltaY As Double = 0
    Private _deltaZ As Double = 0
    Private _cornerSW As New Vector2d()
    Private _cornerNW As New Vector2d()
    Private _cornerNE As New Vector2d()
    Private _cornerSE As New Vector2d()

    ''' <summary>
    ''' Read and IsSupportedFormat search the second header block for this text; where it starts
    ''' tells Read where the first profile record begins.
    ''' </summary>
    Private Const VERSION_1P1_HEADER As String = "     1     1"
    ''' <summary>
    ''' The first block holds every field parsed in header pass 2; its last field, the profile
    ''' count, ends at 858 + 6 = 864.
    ''' </summary>
    Private Const HEADER_1_LENGTH As Integer = 864
    Private Const HEADER_2_LENGTH As Integer = 172

    Private _oldFormat As Boolean = False    'Data starts right after initial header
    Private _newFormat As Boolean = False    'Corner points with hhh
    Private _fixedLength As Boolean = True   'Line lengths are defined by _dataStartOffset
    ''' <summary>
    ''' Byte offset of the first profile record; the fixed layout steps in 1024-byte blocks from
    ''' here.
    ''' </summary>
    Private _dataStartOffset As Integer = 1024
    ''' <summary>
    ''' Number of profile records; each becomes one GridX entry.
    ''' </summary>
    Private _profileCount As Integer = 0


    ''' <summary>
    ''' Runs three stages on one stream: header parsing, an extent pass and the elevation pass. All
    ''' state, the ring buffer included, lives in fields of this instance, so Read calls on one
    ''' instance must not overlap.
    ''' </summary>
    Public Overloads Sub Read(filename As String)
      Dim fs As FileStream = Nothing
      Dim succeeded As Boolean = False
      Try
        Abort = False
        RaiseEvent ImportProgress(0)
        fs = New FileStream(filename, FileMode.Open, FileAccess.Read)
        Dim fileLength As Long = fs.Length
        Dim timeStamp1 As Date = DateTime.Now
        Dim percent As Integer = 0

        ' Layout flags and the ring are reset so a second Read on the same instance starts clean.
        _oldFormat = False    'Data starts right after initial header
        _newFormat = False    'Corner points with hhh
        _fixedLength = True   'Line lengths are defined by _dataStartOffset
        _dataStartOffset = 1024
        Array.Clear(_buffer, 0, _buffer.Length)
        _bufferStart = 0
        _bufferEnd = 0

        'Header pass 1
        Dim header1 As String = ReadString(fs, "header", HEADER_1_LENGTH)

        Dim header2 As String = ReadString(fs, "header", HEADER_2_LENGTH)

        ' The marker at the start of block 2 means records follow the 864-byte header directly. At
        ' its end it sits at 1036 - 12 = 1024, the default offset. At any other index k, records
        ' start at 864 + k and are read as one continuous stream; for example, k = 10 gives 874.
        If header2.StartsWith(VERSION_1P1_HEADER) Then
          _oldFormat = True
          _dataStartOffset = HEADER_1_LENGTH
        Else
          If header2.EndsWith(VERSION_1P1_HEADER) Then
            _newFormat = True
          Else
            _dataStartOffset = header2.IndexOf(VERSION_1P1_HEADER, 1)
            If _dataStartOffset = -1 Then
              Throw New InvalidDataException("Unknown or invalid DEM file format")
            End If
            _fixedLength = False
            _dataStartOffset += HEADER_1_LENGTH
          End If
        End If

        'Header pass 2
        _fileName = header1.Substring(0, 40).Trim()
        _comments = header1.Substring(40, 40).Trim()
        Dim coordinateType As Integer = ReadInteger(header1.Substring(156, 6), "coordinate system")
        If coordinateType = 0 Then
          _coordinateType = COORDINATE_TYPE.GEOGRAPHIC
        Else
          _coordinateType = COORDINATE_TYPE.LINEAR
        End If
        Dim i As Integer
        ' The fifteen projection parameters, bytes 168 to 527, are parsed only so malformed text
        ' is rejected; their values are discarded.
        For i = 0 To 14
          ReadDouble(header1.Substring(168 + (i * 24), 24), "map projection parameter #" & i)
        Next
        _groundUnits = ReadInteger(header1.Substring(528, 6), "ground coordinate units")
        _elevationUnits = ReadInteger(header1.Substring(534, 6), "elevation coordinate units")
        _cornerSW.X = ReadDouble(header1.Substring(546, 24), "SW DEM X coordinate")
        _cornerSW.Y = ReadDouble(header1.Substring(570, 24), "SW DEM Y coordinate")
        _cornerNW.X = ReadDouble(header1.Substring(594, 24), "NW DEM X coordinate")
        _cornerNW.Y = ReadDouble(header1.Substring(618, 24), "NW DEM Y coordinate")
        _cornerNE.X = ReadDouble(header1.Substring(642, 24), "NE DEM X coordinate")
        _cornerNE.Y = ReadDouble(header1.Substring(666, 24), "NE DEM Y coordinate")
        _cornerSE.X = ReadDouble(header1.Substring(690, 24), "SE DEM X coordinate")
        _cornerSE.Y = ReadDouble(header1.Substring(714, 24), "SE DEM Y coordinate")

        ' Geographic corners are divided by 3600 here, and the finished axes are multiplied by
        ' 3600 at the end, so the extent math works on values 3600 times smaller than the
        ' header's.
        If _coordinateType = COORDINATE_TYPE.GEOGRAPHIC Then
          _cornerSW /= 3600
          _cornerNW /= 3600
          _cornerNE /= 3600
          _cornerSE /= 3600
        End If

        _deltaX = ReadDouble(header1.Substring(816, 12), "X resolution")
        _deltaY = ReadDouble(header1.Substring(828, 12), "Y resolution")
        _deltaZ = ReadDouble(header1.Substring(840, 12), "Z resolution")
        _profileCount = ReadInteger(header1.Substring(858, 6), "column count")
        ' Each profile needs at least one byte, so a count above the file length is rejected
        ' before it sizes GridX.
        If _profileCount < 0 OrElse _profileCount > fileLength Then
          Throw New InvalidDataException("Invalid DEM column count " & _profileCount)
        End If

        ' cornerBounds becomes the grid extent: the four corners for geographic files, or the
        ' start and top of every profile for linear files.
        Dim cornerBounds As New BoundingBox2d()
        If _coordinateType = COORDINATE_TYPE.GEOGRAPHIC Then
          cornerBounds.Combine(_cornerSW)
          cornerBounds.Combine(_cornerNW)
          cornerBounds.Combine(_cornerNE)
          cornerBounds.Combine(_cornerSE)
        Else
          'Record Pass
          timeStamp1 = DateTime.Now
          percent = 0
          RaiseEvent ImportProgress(0)
          ' The extent pass reads only each profile's leading fields. The fixed layout seeks to
          ' each profile's block; the continuous layout seeks once and must read past every
          ' elevation token to reach the next profile.
          fs.Seek(0, SeekOrigin.Begin)
          If Not _fixedLength Then
            fs.Seek(_dataStartOffset, SeekOrigin.Begin)
          End If
          Array.Clear(_buffer, 0, _buffer.Length)
          _bufferStart = 0
          _bufferEnd = 0

          Dim lineSegment As Integer = 0
          Dim nextOffset As Integer = 0
          For iProfile As Int32 = 0 To _profileCount - 1
            If Abort Then
              Exit For
            End If
            Dim percent2 As Integer = CInt((100 * fs.Position) / fileLength)
            Dim skipProgress As Boolean = False
            If percent = percent2 Then
              Dim timeStamp2 As Date = DateTime.Now
              Dim tsdiff As TimeSpan = timeStamp2.Subtract(timeStamp1)
              If tsdiff.TotalMilliseconds <= 500 Then
                skipProgress = True
              End If
            End If
            If Not skipProgress Then
              timeStamp1 = DateTime.Now
              percent = percent2
              RaiseEvent ImportProgress(percent)
            End If
            If _fixedLength Then
              ' Each fixed-layout profile starts on a 1024-byte block counted from
              ' _dataStartOffset; clearing the ring drops bytes left over from the previous block.
              fs.Seek(_dataStartOffset + (lineSegment * 1024L), SeekOrigin.Begin)
              Array.Clear(_buffer, 0, _buffer.Length)
              _bufferStart = 0
              _bufferEnd = 0
            End If
            Dim iproCNo As Integer = ReadInteger(fs, "row number")
            Dim ncol As Integer = ReadInteger(fs, "column number", 6)
            Dim nrow As Integer = ReadInteger(fs, "row count", 6)
            Dim nprow As Integer = ReadInteger(fs, "column count", 6)
            Dim dStartX As Double = ReadDouble(fs, "row X start value", 24)
            Dim dStartY As Double = ReadDouble(fs, "row Y start value", 24)
            cornerBounds.Combine(New Vector2d(dStartX, dStartY))
            ' The top Y is the start Y plus (rows - 1) steps: start 1000, 11 rows and step 30 give
            ' 1300.
            cornerBounds.Combine(New Vector2d(dStartX, dStartY + ((nrow - 1) * _deltaY)))
            If _fixedLength Then
              lineSegment += 1
              ' A fixed-layout profile spans 144 bytes plus 6 per elevation, counted against 1020
              ' per block: 300 elevations give 1944, which is over 1020, so the profile takes two
              ' blocks.
              nextOffset = 144 + nrow * 6
              While nextOffset > 1020
                nextOffset -= 1020
                lineSegment += 1
              End While
            Else
              Dim dLocalDatumElev As Double = ReadDouble(fs, "dLocalDatumElev", 24)
              Dim dProfileMin As Double = ReadDouble(fs, "dProfileMin", 24)
              Dim dProfileMax As Double = ReadDouble(fs, "dProfileMax", 24)
              For iDatum As Int32 = 0 To nrow - 1
                Dim iElev As Int32 = ReadInteger(fs, "iElev")
              Next
            End If
          Next iProfile

        End If

        ' Skip and start values are fixed at 1 and 0, so every profile and every row is kept,
        ' i_pts equals the profile count, and cell (ix, iy) takes profile ix, row iy.
        Dim i_start As Int32 = 0
        Dim j_start As Int32 = 0
        Dim i_skip As Int32 = 1
        Dim j_skip As Int32 = 1
        Dim i_end As Int32 = 0
        Dim j_end As Int32 = 0
        Dim ncache As Integer = _profileCount
        Dim i_pts As Int32 = ncache \ i_skip - i_start - j_start
        _gridX.Clear()
        _gridX.Capacity = i_pts
        For ix As Int32 = 0 To i_pts - 1
          ' X spacing is DeltaX / (i_pts - 1), so the last X falls on MaxX. For example, MinX 0,
          ' DeltaX 90 and 4 profiles give 0, 30, 60, 90.
          _gridX.Add(cornerBounds.MinX + (ix - i_start) * cornerBounds.DeltaX / Math.Max(i_pts - 1, 1))
        Next
        Dim j_pts As Int32 = -1
        Dim rowSpan As Double
        ' Geographic extents are 3600 times smaller than the resolution's units, so the span is
        ' scaled back before it is divided by the row spacing.
        If _coordinateType = COORDINATE_TYPE.GEOGRAPHIC Then
          rowSpan = cornerBounds.DeltaY / _deltaY * 3600
        Else
          ' CInt rounds to the nearest whole number, which absorbs floating error. For example,
          ' 299.8 / 30 gives 10, so j_pts is 11 rows.
          rowSpan = cornerBounds.DeltaY / _deltaY
        End If
        ' The Not form also rejects NaN, because every comparison with NaN is False; a zero span
        ' over a zero Y resolution gives 0 / 0.
        If Not (rowSpan >= 0 AndAlso rowSpan < fileLength) Then
          Throw New InvalidDataException("Invalid DEM row extent")
        End If
        j_pts = CInt(rowSpan) + 1
        j_pts = j_pts \ j_skip
        j_pts = j_pts - (j_start + j_end)
        ' The product is taken as Long, so it cannot overflow Integer before the comparison; every
        ' cell must be backed by at least one byte of the file.
        If CLng(i_pts) * j_pts > fileLength Then
          Throw New InvalidDataException("DEM grid size does not match file length")
        End If
        _gridY.Clear()
        _gridY.Capacity = j_pts
        For iy As Int32 = 0 To j_pts - 1
          _gridY.Add(cornerBounds.MinY + (iy - j_start) * cornerBounds.DeltaY / Math.Max(j_pts - 1, 1))
        Next
        ' Zero-filled so the elevation pass can assign by index; cells that no profile reaches
        ' keep 0.
        _gridZ.Clear()
        _gridZ.Capacity = i_pts * j_pts
        While _gridZ.Count < i_pts * j_pts
          _gridZ.Add(0)
        End While

        timeStamp1 = DateTime.Now
        percent = 0
        RaiseEvent ImportProgress(percent)
        ' The elevation pass reads from the first record straight through as one token stream,
        ' without the per-block seeks of the extent pass; the token readers skip the spaces
        ' between values.
        fs.Seek(_dataStartOffset, SeekOrigin.Begin)
        Array.Clear(_buffer, 0, _buffer.Length)
        _bufferStart = 0
        _bufferEnd = 0
        For iProfile As Int32 = 0 To _profileCount - 1
          If Abort Then
            Exit For
          End If
          ' Position counts bytes already buffered ahead, so the percentage can lead the parsed
          ' profile by up to one buffer.
          Dim percent_2 As Integer = CInt((100 * fs.Position) / fileLength)
          Dim skipProgress As Boolean = False
          If percent = percent_2 Then
            Dim timeStamp2 As Date = DateTime.Now
            Dim tsdiff As TimeSpan = timeStamp2.Subtract(timeStamp1)
            If tsdiff.TotalMilliseconds <= 500 Then
              skipProgress = True
            End If
          End If
          If Not skipProgress Then
            timeStamp1 = DateTime.Now
            percent = percent_2
            RaiseEvent ImportProgress(percent)
          End If
          'Store data
          Dim iproCNo As Integer = ReadInteger(fs, "row number")
          Dim ncol As Integer = ReadInteger(fs, "column number", 6)
          Dim nrow As Integer = ReadInteger(fs, "row count", 6)
          Dim nprow As Integer = ReadInteger(fs, "column count", 6)
          Dim dStartX As Double = ReadDouble(fs, "row X start value", 24)
          Dim dStartY As Double = ReadDouble(fs, "row Y start value", 24)
          Dim dLocalDatumElev As Double = ReadDouble(fs, "dLocalDatumElev", 24)
          Dim dProfileMin As Double = ReadDouble(fs, "dProfileMin", 24)
          Dim dProfileMax As Double = ReadDouble(fs, "dProfileMax", 24)
          ' Grid row of the profile's first elevation: start Y 1090, MinY 1000 and Y resolution 30
          ' give row 3, so its elevations fill rows 3, 4 and so on.
          Dim j As Integer = CInt((dStartY - cornerBounds.MinY) / _deltaY)
          ' Other sources use Arc-Seconds instead of degrees, but there should
          ' be a unit flag in the header which will need to be checked.
          If _coordinateType = COORDINATE_TYPE.GEOGRAPHIC Then
            ' Start Y is in the header's units, so MinY is scaled back by 3600 before the
            ' subtraction.
            j = CInt((dStartY - (cornerBounds.MinY * 3600)) / _deltaY)
          End If
          For iDatum As Int32 = j To j + nrow - 1
            Dim iElev As Int32 = _
                ReadInteger(
                    fs,
                    "elevation datum (" & iProfile &
                    ", " & (iDatum + j) & ")")
            ' With skip 1 and start 0, the test reduces to iDatum lying in 0 to j_pts - 1; rows
            ' outside the computed extent are read and then dropped.
            If iProfile Mod i_skip <= 0 AndAlso _
                 iDatum Mod j_skip <= 0 AndAlso _
                 iProfile \ i_skip >= i_start AndAlso _
                 iProfile \ i_skip < i_pts + i_start AndAlso _
                 iDatum \ j_skip >= j_start AndAlso _
                 iDatum \ j_skip < j_pts + j_start Then
              ' Matches the Grid layout: 4 profiles, profile 2 and row 3 give 3 * 4 + 2 = 14.
              Dim id As Int32 = _
                  (iDatum \ j_skip - j_start) * i_pts + iProfile \ i_skip - i_start
              If id < _gridZ.Count Then
                ' These two codes become NaN, which Validate leaves out of the Z extent.
                If iElev = -32767 OrElse iElev = -32768 Then
                  _gridZ(id) = Double.NaN
                Else
                  ' Elevation is the integer times the Z resolution, and feet are scaled by
                  ' 0.3048: 100 at 0.5 feet gives 15.24.
                  If _elevationUnits = ImportDEMGridFile.UNITS.FEET Then
                    _gridZ(id) = iElev * _deltaZ * 0.3048
                  Else
                    _gridZ(id) = iElev * _deltaZ
                  End If
                End If
              End If
            End If
          Next iDatum
        Next

        If _coordinateType = COORDINATE_TYPE.GEOGRAPHIC Then
          'Reload _gridX and _gridY in degrees
          For i = 0 To _gridX.Count - 1
            _gridX(i) *= 3600
          Next i
          For i = 0 To _gridY.Count - 1
            _gridY(i) *= 3600
          Next i
        End If

        ' Also runs after an abort, on a grid whose unread cells are still 0.
        Validate()
        succeeded = True
      Finally
        If fs IsNot Nothing Then
          fs.Close()
        End If
        ' This is raised on every exit, including when an exception propagates. The flag is False
        ' then, or after an abort.
        RaiseEvent ImportComplete(succeeded AndAlso Not Abort)
      End Try

    End Sub

    Dim _enc As New System.Text.UTF8Encoding
    ''' <summary>
    ''' _bufferStart is the next unread byte and _bufferEnd the next write slot; equal values mean
    ''' empty, and wrapped refills stop one byte short of _bufferStart.
    ''' </summary>
    Dim _buffer(1023) As Byte
    Dim _bufferStart As Integer = 0
    Dim _bufferEnd As Integer = 0
    ''' <summary>
    ''' Tops the ring up only when fewer than 512 bytes are unread, then returns the unread count.
    ''' With start 900 and end 1024, 124 bytes are unread, so it reads up to 899 bytes into slots 0
    ''' to 898 and returns 124 plus what it read.
    ''' </summary>
    Private Function BufferReadBytes(fs As FileStream) As Integer
      If _bufferEnd >= _bufferStart Then
        If _bufferEnd - _bufferStart < (_buffer.Length \ 2) Then
          If _bufferEnd < _buffer.Length Then
            Dim bytesread = fs.Read(_buffer, _bufferEnd, _buffer.Length - _bufferEnd)
            _bufferEnd += bytesread
            ' End of file: nothing was added, so the current unread count is returned.
            If bytesread = 0 Then
              Return _bufferEnd - _bufferStart
            End If
          End If
          ' The tail is full, so the read wraps to the front of the array.
          If _bufferEnd = _buffer.Length AndAlso _bufferStart > 0 Then
            Dim bytesread = fs.Read(_buffer, 0, _bufferStart - 1)
            _bufferEnd = bytesread
          End If
        End If
      Else
        ' Already wrapped: the gap between end and start is filled.
        If _bufferEnd < _bufferStart _
            AndAlso (_buffer.Length + _bufferEnd - _bufferStart) < (_buffer.Length \ 2) Then

          Dim bytesread = fs.Read(_buffer, _bufferEnd, _bufferStart - _bufferEnd - 1)
          _bufferEnd += bytesread
        End If
      End If

      If _bufferEnd >= _bufferStart Then
        Return _bufferEnd - _bufferStart
      End If

      Return _buffer.Length + _bufferEnd - _bufferStart
    End Function

    ''' <summary>
    ''' With bytes = 0 it reads one space-delimited token of at most 32 bytes; otherwise it reads
    ''' exactly that many bytes as a fixed-width field. The text must parse as an Integer, or
    ''' InvalidDataException names the field.
    ''' </summary>
    Private Function ReadInteger(fs As FileStream, description As String, Optional bytes As Integer = 0) As Integer
      Dim b As Integer = BufferReadBytes(fs)
      Dim data(bytes) As Byte
      Dim value As Integer = 0
      If bytes = 0 Then
        ' Only the space byte is skipped; if skipping empties the ring, one more refill is tried
        ' before giving up.
        While _buffer(_bufferStart) = 32 AndAlso _bufferStart <> _bufferEnd
          _bufferStart = (_bufferStart + 1) Mod _buffer.Length
        End While

        If _bufferStart = _bufferEnd Then
          b = BufferReadBytes(fs)
          If b = 0 Then
            Throw New IO.InvalidDataException("Missing DEM file data, file likely corrupt")
          End If
          While _buffer(_bufferStart) = 32 AndAlso _bufferStart <> _bufferEnd
            _bufferStart = (_bufferStart + 1) Mod _buffer.Length
          End While
        End If

        If _bufferStart = _bufferEnd Then
          Throw New IO.InvalidDataException("Missing DEM file data, file likely corrupt")
        End If
        ReDim data(32)
        Dim d As Byte = _buffer(_bufferStart)
        Do
          data(bytes) = d
          bytes += 1
          _bufferStart += 1
          If _bufferStart >= _buffer.Length Then
            _bufferStart = 0
          End If
          d = _buffer(_bufferStart)
          ' A minus sign after the first byte ends the token, so 12-5 yields 12 and leaves -5 for
          ' the next call.
          If bytes >= 32 OrElse d = 32 OrElse (d = 45 AndAlso bytes <> 1) Then 'Dash may return for negative numbers
            Exit Do
          End If
        Loop While _bufferStart <> _bufferEnd
      Else
        ' A fixed-width field needs all of its bytes unread after the single refill above.
        If b < bytes Then
          Throw New IO.InvalidDataException("Missing DEM file data, file likely corrupt")
        End If

        ' The field may wrap: start 1020 and 6 bytes copy 4 bytes from the tail and 2 from the
        ' front, which leaves start at 2.
        Dim bytesA As Integer = Math.Min(bytes, _buffer.Length - _bufferStart)
        Dim bytesB As Integer = bytes - bytesA
        If bytesA > 0 Then
          Array.Copy(_buffer, _bufferStart, data, 0, bytesA)
        End If
        If bytesB > 0 Then
          Array.Copy(_buffer, 0, data, bytesA, bytesB)
        End If
        _bufferStart += bytesA
        If _bufferStart >= _buffer.Length Then
          _bufferStart = 0
        End If
        _bufferStart += bytesB
      End If

      Dim dstring As String = _enc.GetString(data, 0, bytes)
      If Not Integer.TryParse(dstring, value) Then
        Throw New IO.InvalidDataException("Unable to read " & description & " from {" & dstring & "}")
      End If
      Return value
    End Function

    ''' <summary>
    ''' Same token and fixed-width rules as the stream ReadInteger, but the text is parsed as a
    ''' Double.
    ''' </summary>
    Private Function ReadDouble(fs As FileStream, description As String, Optional bytes As Integer = 0) As Double
      Dim b As Integer = BufferReadBytes(fs)
      Dim data(bytes) As Byte
      Dim value As Double = 0.0
      If bytes = 0 Then
        While _buffer(_bufferStart) = 32 AndAlso _bufferStart <> _bufferEnd
          _bufferStart = (_bufferStart + 1) Mod _buffer.Length
        End While

        If _bufferStart = _bufferEnd Then
          b = BufferReadBytes(fs)
          If b = 0 Then
            Throw New IO.InvalidDataException("Missing DEM file data, file likely corrupt")
          End If
          While _buffer(_bufferStart) = 32 AndAlso _bufferStart <> _bufferEnd
            _bufferStart = (_bufferStart + 1) Mod _buffer.Length
          End While
        End If

        If _bufferStart = _bufferEnd Then
          Throw New IO.InvalidDataException("Missing DEM file data, file likely corrupt")
        End If

        ReDim data(32)
        Dim d As Byte = _buffer(_bufferStart)
        Do
          data(bytes) = d
          bytes += 1
          _bufferStart += 1
          If _bufferStart >= _buffer.Length Then
            _bufferStart = 0
          End If
          d = _buffer(_bufferStart)
          If bytes >= 32 OrElse d = 32 OrElse (d = 45 AndAlso bytes <> 1) Then 'Dash may return for negative numbers
            Exit Do
          End If
        Loop While _bufferStart <> _bufferEnd
      Else
        If b < bytes Then
          Throw New IO.InvalidDataException("Missing DEM file data, file likely corrupt")
        End If

        Dim bytesA As Integer = Math.Min(bytes, _buffer.Length - _bufferStart)
        Dim bytesB As Integer = bytes - bytesA
        If bytesA > 0 Then
          Array.Copy(_buffer, _bufferStart, data, 0, bytesA)
        End If
        If bytesB > 0 Then
          Array.Copy(_buffer, 0, data, bytesA, bytesB)
        End If
        _bufferStart += bytesA
        If _bufferStart >= _buffer.Length Then
          _bufferStart = 0
        End If
        _bufferStart += bytesB
      End If

      ' D or d exponents, as in 1.5D+03, become E so that Double.TryParse accepts them.
      Dim dstring As String = _enc.GetString(data, 0, bytes).Replace("d", "e").Replace("D", "E")
      If Not Double.TryParse(dstring, value) Then
        Throw New IO.InvalidDataException("Unable to read " & description & " from {" & dstring & "}")
      End If
      Return value
    End Function

    ''' <summary>
    ''' Reads exactly bytes bytes as text with the same wrap-around copy; for Read's 864-byte
    ''' header, the refill fills the just-cleared ring with up to 1024 bytes.
    ''' </summary>
    Private Function ReadString(fs As FileStream, description As String, bytes As Integer) As String
      Dim b = BufferReadBytes(fs)
      Dim data(bytes) As Byte
      If b < bytes Then
        Throw New IO.InvalidDataException("Missing DEM file data, file likely corrupt")
      End If

      Dim bytesA As Integer = Math.Min(bytes, _buffer.Length - _bufferStart)
      Dim bytesB As Integer = bytes - bytesA
      If bytesA > 0 Then
        Array.Copy(_buffer, _bufferStart, data, 0, bytesA)
      End If
      If bytesB > 0 Then
        Array.Copy(_buffer, 0, data, bytesA, bytesB)
      End If
      _bufferStart += bytesA
      If _bufferStart >= _buffer.Length Then
        _bufferStart = 0
      End If
      _bufferStart += bytesB
      Return _enc.GetString(data, 0, bytes)
    End Function

    ''' <summary>
    ''' Parses a header field cut out with Substring; Integer.TryParse allows surrounding spaces, so
    ''' right-aligned fields parse as they stand.
    ''' </summary>
    Private Function ReadInteger(s As String, description As String) As Integer
      Dim value As Integer = 0
      If Not Integer.TryParse(s, value) Then
        Throw New IO.InvalidDataException("Unable to read " & description & " from {" & s & "}")
      End If
      Return value
    End Function

    ''' <summary>
    ''' Header counterpart of the stream ReadDouble with the same D-to-E rewrite; the error message
    ''' shows the text as read, before the rewrite.
    ''' </summary>
    Private Function ReadDouble(s As String, description As String) As Double
      Dim value As Double = 0.0
      If Not Double.TryParse(s.Replace("d", "e").Replace("D", "E"), value) Then
        Throw New IO.InvalidDataException("Unable to read " & description & " from {" & s & "}")
      End If
      Return value
    End Function

  End Class

End Namespace
