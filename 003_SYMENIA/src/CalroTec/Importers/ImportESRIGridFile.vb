Imports System.IO
Imports System.Threading
Imports System.Xml.Serialization
Imports SYMENIA.CalroTec
Imports SYMENIA.CalroTec.Algorithms.Miscellaneous
Imports SYMENIA.CalroTec.Geometry
Imports SYMENIA.CalroTec.Utilities.Conversion

Namespace CalroTec.Importers
    ''' <summary>
    ''' 
    ''' Class to read an ESRI ASCII Grid file, also known as an ASCII Raster file
    ''' 
    ''' This file format has attributes that are similar to those of GEOTIFF (*.tif) 
    ''' and ERDAS Imagine (*.img) files. Not all attributes are used.
    ''' 
    ''' The ASCII Grid file format that consists of a seven-line ASCII text string header 
    ''' followed by data contained in a a matrix of cell values. The header contains 
    ''' information relating to the location and dimensions of the cell grid as well as 
    ''' identifying how the cells should be represented. The first six lines of the header 
    ''' describe the raster dimensions and lower left corner coordinates. 
    '''	ncols         750
    '''	nrows         326
    '''	xllcorner     231647
    '''	yllcorner     4218603
    '''	cellsize      30
    '''	NODATA_value  -99999
    '''	654321 123456 394857 837465 89340 ...
    ''' 
    ''' </summary>
    <Serializable()> _
    Public Class ImportESRIGridFile
        ' Member variables
        Private Const FORMAT_LENGTH As Integer = 4
        ''' <summary>
        ''' The text forms are compared case-insensitively with the first four characters in
        ''' IsSupportedFormat.
        ''' </summary>
        Private Const FORMAT_DSAA As String = "DSAA"
        Private Const FORMAT_DSBB As String = "DSBB"
        Private Const FORMAT_DSRB As String = "DSRB"
        Private Const FORMAT_GENERIC As String = "NCOL"
        ''' <summary>
        ''' Each binary constant is compared with the first four bytes of a stream read as a
        ''' little-endian UInt32.
        ''' </summary>
        Private Const FORMAT_DSAA_BIN As UInt32 = &H41415344UI
        Private Const FORMAT_DSBB_BIN As UInt32 = &H42425344UI
        Private Const FORMAT_DSRB_BIN As UInt32 = &H42525344UI
        Private Const FORMAT_GENERIC_BIN As UInt32 = &H6C6F636EUI

        Private Const TAG_GRID As UInt32 = &H44495247UI
        Private Const TAG_DATA As UInt32 = &H41544144UI
        Private Const TAG_FAULT As UInt32 = &H49544C46UI

        Private _notSaved As Boolean = True
        Private _abort As Boolean = False
        Private _gridX As List(Of Double) = New List(Of Double)
        Private _gridY As List(Of Double) = New List(Of Double)
        Private _gridZ As List(Of Double) = New List(Of Double)
        Private _boundingBox As BoundingBox3d = New BoundingBox3d

        Private _defaultScaleZ As Double = 1
        Private _isDSAAFormat As Boolean = False
        Private _DSAALineNumber As Integer = 0
        Private _xllcorner As Double = 0
        Private _yllcorner As Double = 0
        Private _cellsize As Double = 0
        Private _NODATA_value As Double = 0

        Private _currentCol As Integer = 0
        Private _currentRow As Integer = 0
        ''' <summary>
        ''' _bytesAvailable is used only while a read is in progress, so it is left out of
        ''' serialization.
        ''' </summary>
        <NonSerialized()> _
        Private _bytesAvailable As Long = 0

        ''' <summary>ImportProgressEvent raised to report the import progress</summary>
        Public Event ImportProgress(percent As Integer)
        ''' <summary>ImportCompleteEvent raised to signal cancelled or completed import</summary>
        Public Event ImportComplete(success As Boolean)

        ''' <summary>
        ''' Abort information
        ''' </summary>
        Public Property Abort() As Boolean
            Get
                ' The barriers make a value set on another thread, for example a cancel from the
                ' UI, visible to the import loop, and keep the read from being reordered around
                ' it.
                Dim temp As Boolean
                temp = _abort
                Thread.MemoryBarrier()
                Return temp
            End Get
            Set(ByVal value As Boolean)
                Thread.MemoryBarrier()
                Me._abort = value
            End Set
        End Property
        ''' <summary>
        ''' GridX information 
        ''' </summary>
        <XmlIgnore()> _
        Public Property GridX() As List(Of Double)
            Get
                Return _gridX
            End Get
            Set(ByVal value As List(Of Double))
                _gridX = value
                ' Every setter marks the object as needing to be saved.
                _notSaved = True
            End Set
        End Property
        ''' <summary>
        ''' Serialized version of gridX 
        ''' </summary>
        <XmlElement("GridX")> _
        Public Property XMLGridX() As String
            Get
                ' The list properties are marked XmlIgnore, so the coordinates travel in XML
                ' through these string forms.
                Return Array1DToString(_gridX)
            End Get
            Set(ByVal value As String)
                _gridX = CalroTec.Utilities.Conversion.StringToList1D_Double(value)
                _notSaved = True
            End Set
        End Property
        ''' <summary>
        ''' GridY information 
        ''' </summary>
        <XmlIgnore()> _
        Public Property GridY() As List(Of Double)
            Get
                Return _gridY
            End Get
            Set(ByVal value As List(Of Double))
                _gridY = value
                _notSaved = True
            End Set
        End Property
        ''' <summary>
        ''' Serialized version of gridY
        ''' </summary>
        <XmlElement("GridY")> _
        Public Property XMLGridY() As String
            Get
                Return Array1DToString(_gridY)
            End Get
            Set(ByVal value As String)
                _gridY = CalroTec.Utilities.Conversion.StringToList1D_Double(value)
                _notSaved = True
            End Set
        End Property
        ''' <summary>
        ''' GridZ information 
        ''' </summary>
        <XmlIgnore()> _
        Public Property GridZ() As List(Of Double)
            Get
                Return _gridZ
            End Get
            Set(ByVal value As List(Of Double))
                _gridZ = value
                _notSaved = True
            End Set
        End Property
        ''' <summary>
        ''' Serialized version of gridZ
        ''' </summary>
        <XmlElement("GridZ")> _
        Public Property XMLGridZ() As String
            Get
                Return Array1DToString(_gridZ)
            End Get
            Set(ByVal value As String)
                _gridZ = CalroTec.Utilities.Conversion.StringToList1D_Double(value)
                _notSaved = True
            End Set
        End Property
        ''' <summary>
        ''' Polygon3d information 
        ''' </summary>
        <XmlIgnore()> _
        Public ReadOnly Property GridAsPolygon() As Polygon3d
            Get
                ' Points are added column by column, Y varying fastest, giving nx * ny points
                ' including NaN heights.
                Dim g As Polygon3d = New Polygon3d()
                Dim nx As Integer = _gridX.Count
                Dim ny As Integer = _gridY.Count
                For ix As Integer = 0 To nx - 1
                    For iy As Integer = 0 To ny - 1
                        g.Add(Me(ix, iy))
                    Next
                Next
                Return g
            End Get
        End Property
        ''' <summary>
        ''' BoundingBox information 
        ''' </summary>
        <XmlIgnore()> _
        Public ReadOnly Property BoundingBox() As BoundingBox3d
            Get
                Return _boundingBox
            End Get
        End Property
        ''' <summary>
        '''  DefaultScaleZ information 
        '''  Default scaling for Z values
        ''' </summary>
        Public ReadOnly Property DefaultScaleZ() As Double
            Get
                Return _defaultScaleZ
            End Get
        End Property
        ''' <summary>
        ''' Overload the default indexer for the object to give direct access to 
        ''' read and set specific data values as a Vector3d
        ''' <example>
        ''' Dim value as Vector3d = expressionDTM(10, 10) 
        ''' expressionDTM(10, 10) = New Vector3d(10, 5, 0)
        ''' </example>
        ''' </summary>
        ''' <param name="ix">Index of the column</param>
        ''' <param name="iy">Index of the row</param>
        ''' <value>Vector3d (x, y, value)</value>
        ''' <returns>Vector3d (x, y, value)</returns>
        ''' <remarks>This is read/write and provides a convient syntax for data access</remarks>
        <XmlIgnore()> _
        Default Public Property Grid(ByVal ix As Integer, ByVal iy As Integer) As Vector3d
            Get
                ' Z is stored row by row with X varying fastest at index iy * nx + ix. For
                ' example, with nx = 4, (1, 2) is index 9.
                Return New Vector3d(_gridX(ix), _gridY(iy), _gridZ(iy * _gridX.Count + ix))
            End Get
            Set(ByVal value As Vector3d)
                _gridX(ix) = value.X
                _gridY(iy) = value.Y
                ' The Z index uses the current X count, so resizing _gridX without rebuilding
                ' _gridZ changes which cell each index reaches.
                _gridZ(iy * _gridX.Count + ix) = value.Z
                _notSaved = True
            End Set
        End Property
        ''' <summary>
        ''' NeedsSaving returns true is not yet saved
        ''' </summary>
        Public Function NeedsSaving() As Boolean
            Return _notSaved
        End Function
        ''' <summary>
        ''' MarkAsSaved sets the notsaved flag to false
        ''' </summary>
        Protected Sub MarkAsSaved()
            _notSaved = False
        End Sub

        ''' <summary>
        ''' MemberCopy - deep copy of another ImportESRIGridFile object into the current object
        ''' </summary>
        Protected Sub MemberCopy(obj As Object)
            ' CType throws InvalidCastException if obj is not an ImportESRIGridFile.
            Dim g As ImportESRIGridFile = CType(obj, ImportESRIGridFile)

            ' First clear all arrays
            _gridX = Nothing
            If g._gridX IsNot Nothing Then
                _gridX = New List(Of Double)
                _gridX.AddRange(g._gridX)
            End If

            _gridY = Nothing
            If g._gridY IsNot Nothing Then
                _gridY = New List(Of Double)
                _gridY.AddRange(g._gridY)
            End If

            _gridZ = Nothing
            If g._gridZ IsNot Nothing Then
                _gridZ = New List(Of Double)
                _gridZ.AddRange(g._gridZ)
            End If

        End Sub
        ''' <summary>
        ''' Aligns boundingBox cache with the current state
        ''' </summary>
        Public Sub Validate()
            ' NaN heights fail both comparisons and so take no part in the Z range.
            Dim min As Double = Double.MaxValue
            Dim max As Double = Double.MinValue
            For Each z As Double In _gridZ
                If min > z Then min = z
                If max < z Then max = z
            Next

            ' The X and Y extents are taken from the first and last coordinates, so they are the
            ' minimum and maximum only when the coordinates ascend. At least one X and one Y value
            ' are required.
            _boundingBox = New BoundingBox3d(_gridX(0), _gridX(_gridX.Count - 1), _
                                             _gridY(0), _gridY(_gridY.Count - 1), min, max)
            ' Compute a default scaling value, so that the default scaling is 30% of the 
            ' horizontal scale and to within a power of 10 of 1
            Dim delta As Vector3d = _boundingBox.Delta
            ' For example, a smaller horizontal extent of 500 and a Z range of 50 give 500 / 50 *
            ' 0.3 = 3 before nicenum. The result is never below 1.
            _defaultScaleZ = Math.Max(nicenum(Math.Min(delta.X, delta.Y) / delta.Z * 0.3, False), 1)
        End Sub
        ''' <summary>
        ''' Checks file format
        ''' </summary>
        ''' <param name="filename">filename to be checked</param>
        ''' <returns>File Format</returns>
        Public Shared Function IsSupportedFormat(ByVal filename As String) As FILE_FORMAT
            ' A VB array bound is the upper index, so this holds 5 chars, of which only the first
            ' 4 are filled.
            Dim data(FORMAT_LENGTH) As Char
            Dim str As String = ""

            Dim sr As StreamReader = Nothing
            Try
                IsSupportedFormat = FILE_FORMAT.CANNOT_DETERMINE
                If File.Exists(filename) Then
                    sr = New StreamReader(filename)
                    ' A file shorter than four characters yields a shorter string, which matches
                    ' no format.
                    For i As Integer = 0 To sr.Read(data, 0, FORMAT_LENGTH) - 1
                        str = str + data(i)
                    Next
                    Select Case str.ToUpper
                        Case FORMAT_DSAA, FORMAT_DSBB, FORMAT_DSRB, FORMAT_GENERIC
                            IsSupportedFormat = FILE_FORMAT.VALID_SUPPORTED
                            Exit Function
                    End Select
                End If
            Catch e1 As IOException
                ' I/O failures such as a locked file propagate to the caller. Any other exception
                ' reports CANNOT_DETERMINE.
                Throw
            Catch e2 As Exception
                IsSupportedFormat = FILE_FORMAT.CANNOT_DETERMINE
                Exit Function
            Finally
                If sr IsNot Nothing Then
                    sr.Close()
                End If
            End Try
            ' A missing file or an unrecognised tag ends here as INVALID. A match leaves earlier
            ' through Exit Function, after the Finally has closed the reader.
            IsSupportedFormat = FILE_FORMAT.INVALID
        End Function

        ''' <summary>
        ''' Reset all data
        ''' </summary>
        Public Sub Clear()
            _gridX.Clear()
            _gridY.Clear()
            _gridZ.Clear()
        End Sub

        Public Sub Read(data As MemoryStream)
            Dim br As BinaryReader = Nothing
            Try
                br = New BinaryReader(data)
                ' The first four bytes pick the reader. Position is reset so the chosen reader
                ' sees them again as its own magic. A stream shorter than four bytes makes
                ' ReadUInt32 throw EndOfStreamException. An unrecognised value returns without
                ' reading or raising any event.
                Dim ival As UInt32 = br.ReadUInt32
                data.Position = 0
                ' An ESRI header may be written in any case, so "NCOL" reads as "ncol".
                If (ival Or &H20202020UI) = FORMAT_GENERIC_BIN Then ival = FORMAT_GENERIC_BIN

                Select Case ival
                    Case FORMAT_DSAA_BIN, FORMAT_GENERIC_BIN
                        ' The StreamReader shares the MemoryStream, and closing it in Read(sr)
                        ' closes that stream too.
                        Read(New StreamReader(data))
                    Case FORMAT_DSBB_BIN ' Surfer 6
                        ReadVersion6(br)
                    Case FORMAT_DSRB_BIN ' Surfer 7
                        ReadVersion7(br)
                End Select
            Finally
                If br IsNot Nothing Then
                    br.Close()
                End If
            End Try
        End Sub
        ''' <summary>
        ''' Read the given file and determine its format 
        ''' </summary>
        ''' <param name="filename">Filename to read</param>
        Public Sub Read(ByVal filename As String)
            Dim br As BinaryReader = Nothing
            Try
                br = New BinaryReader(New FileStream(filename, FileMode.Open, FileAccess.Read))
                Dim ival As UInt32 = br.ReadUInt32
                br.BaseStream.Position = 0
                If (ival Or &H20202020UI) = FORMAT_GENERIC_BIN Then ival = FORMAT_GENERIC_BIN

                Select Case ival
                    Case FORMAT_DSAA_BIN, FORMAT_GENERIC_BIN
                        ' The BinaryReader still holds the file open here. Both it and this
                        ' StreamReader open for reading and allow other readers, so the second
                        ' open succeeds. The StreamReader starts again at the beginning of the
                        ' file.
                        Read(New StreamReader(filename))
                    Case FORMAT_DSBB_BIN ' Surfer 6
                        ReadVersion6(br)
                    Case FORMAT_DSRB_BIN ' Surfer 7
                        ReadVersion7(br)
                End Select
            Finally
                If br IsNot Nothing Then
                    br.Close()
                End If
            End Try
        End Sub

        ''' <summary>
        ''' Read the given file and make sure its formatted correctly 
        ''' </summary>
        ''' <param name="sr">Streamreader to read data from.</param>
        Private Sub Read(sr As StreamReader)
            Dim succeeded As Boolean = False
            Try
                ' Abort is reset at the start of each import so an earlier cancel does not stop
                ' this one.
                Abort = False
                RaiseEvent ImportProgress(0)

                ' Save the file size for progress reporting
                Dim fileSize As Long = sr.BaseStream.Length
                ' This is stored before header parsing because CheckGridSize uses it to bound the
                ' grid dimensions.
                _bytesAvailable = fileSize

                ' Reset all variables before we start importing
                ImportBegin()

                ' Import the file - with progress updates
                Dim startTime As DateTime = DateTime.Now
                Dim lastUpdate As Integer = 0
                While Not Abort AndAlso Not sr.EndOfStream
                    ' Trigger update if % complete has changed or it has been more than 500 ms
                    Dim percent As Integer = CInt(100 * sr.BaseStream.Position / fileSize)
                    Dim nowTime As DateTime = DateTime.Now
                    Dim diffTime As TimeSpan = nowTime.Subtract(startTime)
                    If lastUpdate <> percent OrElse diffTime.TotalMilliseconds > 500 Then
                        startTime = DateTime.Now
                        lastUpdate = percent
                        RaiseEvent ImportProgress(lastUpdate)
                    End If

                    ' Next Line and process
                    ImportOneLine(sr.ReadLine)
                End While

                ImportEnd()
                If Abort Then
                    Clear()
                Else
                    Validate()
                End If
                succeeded = True
            Finally
                If sr IsNot Nothing Then
                    sr.Close()
                End If
                ' This is raised from Finally so listeners hear of completion on every exit path.
                ' The argument is False when an exception propagates or after an abort.
                RaiseEvent ImportComplete(succeeded AndAlso Not Abort)
            End Try
        End Sub
        ''' <summary>
        ''' Initialize variables before reading the file
        ''' </summary>
        Private Sub ImportBegin()
            ' Parse state is reset so a second Read on the same object does not inherit DSAA mode
            ' or row and column positions.
            Me._isDSAAFormat = False
            Me._DSAALineNumber = 0
            Me._currentCol = 0
            Me._currentRow = 0
            Clear()
        End Sub
        ''' <summary>
        ''' Checks that a grid of nx by ny values can be held by the given number of bytes
        ''' </summary>
        Private Shared Sub CheckGridSize(ByVal nx As Long, ByVal ny As Long, ByVal bytesPerValue As Long, ByVal available As Long)
            Dim maxValues As Long = Math.Max(available, 0L) \ bytesPerValue
            ' Dividing the value budget by nx, rather than multiplying nx by ny, keeps the test
            ' free of overflow. For example, 1000 bytes at 4 bytes each allow 250 values, so nx =
            ' 20 permits ny up to 12 and ny = 13 throws. A zero dimension always passes, and nx >
            ' 0 guards the division.
            If nx < 0 OrElse ny < 0 OrElse (nx > 0 AndAlso ny > maxValues \ nx) Then
                Throw New System.IO.InvalidDataException("Grid size {" & nx.ToString & ", " & ny.ToString & "} exceeds the size of the file")
            End If
        End Sub
        ''' <summary>
        ''' Process each line in the file and determining its contents
        ''' </summary>
        ''' <param name="strOneLine">Each single row</param>
        Private Sub ImportOneLine(ByVal strOneLine As String)
            strOneLine = Trim(strOneLine)
            ' Ignore first 5 characters which are the file type identifier
            If strOneLine.StartsWith(FORMAT_DSBB) OrElse strOneLine.StartsWith(FORMAT_DSRB) Then
                Throw New System.IO.InvalidDataException("Surfer binary data format not supported")
            ElseIf strOneLine.StartsWith(FORMAT_DSAA) Then
                Me._isDSAAFormat = True
                ' Surfer text grids have no NODATA header. This fixed value replaces any earlier
                ' one, and cells parsing equal to it become NaN.
                Me._NODATA_value = 1.7014117331926443E+38
            ElseIf Me._isDSAAFormat AndAlso Me._DSAALineNumber < 4 Then
                ' After the DSAA tag, the next four non-keyword lines are control lines: counts, X
                ' range, Y range and Z range. Every line after them is data.
                Select Case Me._DSAALineNumber
                    Case 0 ' xcount ycount (1st line is number of columns, followed rows
                        Dim vals() As String = strOneLine.Split(New String() {" "}, StringSplitOptions.RemoveEmptyEntries)
                        If vals.Length <> 2 Then
                            Throw New System.IO.InvalidDataException("Badly formed control data {" & strOneLine & "}")
                        End If

                        ' Attempt to read the first line which contains X and Y
                        Dim xcount As Integer = 0
                        Dim ycount As Integer = 0
                        If Not Integer.TryParse(vals(0), xcount) Then
                            Throw New System.IO.InvalidDataException("Badly formed control data {" & strOneLine & "}")
                        End If
                        If Not Integer.TryParse(vals(1), ycount) Then
                            Throw New System.IO.InvalidDataException("Badly formed control data {" & strOneLine & "}")
                        End If
                        ' Each text value needs at least one byte, so the counts are bounded by
                        ' the stream length before any list is grown.
                        CheckGridSize(xcount, ycount, 1, _bytesAvailable)
                        ' Capacity is raised before the fill loop so the Adds do not reallocate
                        ' repeatedly. Capacity is never reduced.
                        Me._gridX.Capacity = Math.Max(Me._gridX.Capacity, xcount)
                        Me._gridX.Clear()
                        While Me._gridX.Count < xcount
                            Me._gridX.Add(0)
                        End While
                        Me._gridY.Capacity = Math.Max(Me._gridY.Capacity, ycount)
                        Me._gridY.Clear()
                        While Me._gridY.Count < ycount
                            Me._gridY.Add(0)
                        End While
                        ' CheckGridSize has already bounded xcount * ycount by the stream length.
                        Me._gridZ.Capacity = Math.Max(Me._gridZ.Capacity, xcount * ycount)
                        Me._gridZ.Clear()
                        While Me._gridZ.Count < xcount * ycount
                            Me._gridZ.Add(0)
                        End While
                    Case 1 ' xmin xmax
                        Dim vals() As String = strOneLine.Split(New String() {" "}, StringSplitOptions.RemoveEmptyEntries)
                        If vals.Length <> 2 Then
                            Throw New System.IO.InvalidDataException("Badly formed control data {" & strOneLine & "}")
                        End If

                        ' Attempt to read the line which contains X min and X max
                        Dim xmin As Double = 0
                        Dim xmax As Double = 0
                        If Not Double.TryParse(vals(0), xmin) Then
                            Throw New System.IO.InvalidDataException("Badly formed control data {" & strOneLine & "}")
                        End If
                        If Not Double.TryParse(vals(1), xmax) Then
                            Throw New System.IO.InvalidDataException("Badly formed control data {" & strOneLine & "}")
                        End If
                        ' The spacing divides by nx - 1 because both ends are grid lines. For
                        ' example, 0 to 100 over 5 columns gives a step of 25: 0, 25, 50, 75 and
                        ' 100. The extra half step lets xmax be included once despite rounding.
                        Dim xDiff As Double = (xmax - xmin) / (Me._gridX.Count - 1)
                        Dim xcount As Integer = 0
                        For xval As Double = xmin To xmax + xDiff * 0.5 Step xDiff
                            Me.GridX(xcount) = xval
                            xcount += 1
                        Next
                        Me._cellsize = CSng(xDiff)
                    Case 2 ' ymin yMax
                        Dim vals() As String = strOneLine.Split(New String() {" "}, StringSplitOptions.RemoveEmptyEntries)
                        If vals.Length <> 2 Then
                            Throw New System.IO.InvalidDataException("Badly formed control data {" & strOneLine & "}")
                        End If
                        ' Attempt to read the line which contains Y min and Y max
                        Dim ymin As Double = 0
                        Dim ymax As Double = 0
                        If Not Double.TryParse(vals(0), ymin) Then
                            Throw New System.IO.InvalidDataException("Badly formed control data {" & strOneLine & "}")
                        End If
                        If Not Double.TryParse(vals(1), ymax) Then
                            Throw New System.IO.InvalidDataException("Badly formed control data {" & strOneLine & "}")
                        End If
                        Dim yDiff As Double = (ymax - ymin) / (Me._gridY.Count - 1)
                        Dim ycount As Integer = 0
                        For yval As Double = ymin To ymax + yDiff * 0.5 Step yDiff
                            Me.GridY(ycount) = yval
                            ycount += 1
                        Next
                        Me._cellsize = CSng(yDiff)
                    Case 3 ' ignore min and max z
                End Select
                Me._DSAALineNumber += 1
            ElseIf strOneLine.StartsWith("ncols", StringComparison.OrdinalIgnoreCase) Then
                Dim val As Integer = 0
                ' Substring skips the keyword. Integer.TryParse with default styles accepts the
                ' whitespace that follows it.
                If Not Integer.TryParse(strOneLine.Substring(5), val) Then
                    Throw New System.IO.InvalidDataException("Badly formed control data {" & strOneLine & "}")
                End If
                ' Header keys may come in either order. The other dimension is taken as 1 until it
                ' is known, and whichever of ncols or nrows comes second sizes the Z list.
                CheckGridSize(val, Math.Max(Me._gridY.Count, 1), 1, _bytesAvailable)
                Me._gridX.Capacity = Math.Max(Me._gridX.Capacity, val)
                Me._gridX.Clear()
                While Me._gridX.Count < val
                    Me._gridX.Add(0)
                End While
                Me._gridZ.Capacity = Math.Max(Me._gridZ.Capacity, val * Me._gridY.Count)
                Me._gridZ.Clear()
                While Me._gridZ.Count < val * Me._gridY.Count
                    Me._gridZ.Add(0)
                End While
            ElseIf strOneLine.StartsWith("nrows", StringComparison.OrdinalIgnoreCase) Then
                Dim val As Integer = 0
                If Not Integer.TryParse(strOneLine.Substring(5), val) Then
                    Throw New System.IO.InvalidDataException("Badly formed control data {" & strOneLine & "}")
                End If
                CheckGridSize(Math.Max(Me._gridX.Count, 1), val, 1, _bytesAvailable)
                Me._gridY.Capacity = Math.Max(Me._gridY.Capacity, val)
                Me._gridY.Clear()
                While Me._gridY.Count < val
                    Me._gridY.Add(0)
                End While
                Me._gridZ.Capacity = Math.Max(Me._gridZ.Capacity, Me._gridX.Count * val)
                Me._gridZ.Clear()
                While Me._gridZ.Count < Me._gridX.Count * val
                    Me._gridZ.Add(0)
                End While
            ElseIf strOneLine.StartsWith("xllcorner", StringComparison.OrdinalIgnoreCase) Then
                If Not Double.TryParse(strOneLine.Substring(9), Me._xllcorner) Then
                    Throw New System.IO.InvalidDataException("Badly formed control data {" & strOneLine & "}")
                End If
            ElseIf strOneLine.StartsWith("yllcorner", StringComparison.OrdinalIgnoreCase) Then
                If Not Double.TryParse(strOneLine.Substring(9), Me._yllcorner) Then
                    Throw New System.IO.InvalidDataException("Badly formed control data {" & strOneLine & "}")
                End If
            ElseIf strOneLine.StartsWith("cellsize", StringComparison.OrdinalIgnoreCase) Then
                If Not Double.TryParse(strOneLine.Substring(8), Me._cellsize) Then
                    Throw New System.IO.InvalidDataException("Badly formed control data {" & strOneLine & "}")
                End If
            ElseIf strOneLine.StartsWith("NODATA_value", StringComparison.OrdinalIgnoreCase) Then
                If Not Double.TryParse(strOneLine.Substring(12), Me._NODATA_value) Then
                    Throw New System.IO.InvalidDataException("Badly formed control data {" & strOneLine & "}")
                End If
            ElseIf Not strOneLine = "" Then
                ' Cell-centre coordinates are filled in only when the first data line arrives,
                ' because by then every header key has been read whatever its order. Surfer text
                ' coordinates come from their own header lines instead.
                If Me._currentRow = 0 AndAlso Not Me._isDSAAFormat Then
                    Dim xval As Integer = 0
                    ' Coordinates are cell centres: xllcorner + cellsize/2 + i*cellsize. For
                    ' example, 231647 with cellsize 30 gives 231662, 231692 and so on. Ending the
                    ' loop at (n - 0.5) cells absorbs rounding, so exactly n values are written.
                    For i As Double = Me._xllcorner + Me._cellsize / 2 To Me._xllcorner + Me._cellsize / 2 + (Me._gridX.Count - 0.5) * Me._cellsize Step Me._cellsize
                        Me._gridX(xval) = i
                        xval += 1
                    Next
                    Dim yval As Integer = 0
                    For i As Double = Me._yllcorner + Me._cellsize / 2 To Me._yllcorner + Me._cellsize / 2 + (Me._gridY.Count - 0.5) * Me._cellsize Step Me._cellsize
                        Me._gridY(yval) = i
                        yval += 1
                    Next
                End If

                Dim vals() As String
                ' Double.TryParse uses the current culture. Where the decimal separator is a
                ' comma, the comma must not split values, or "1,5" would become two numbers.
                If Thread.CurrentThread.CurrentCulture.NumberFormat.NumberDecimalSeparator = "," Then
                    vals = strOneLine.Split(New String() {" ", vbTab, ";", "|"}, StringSplitOptions.RemoveEmptyEntries)
                Else
                    vals = strOneLine.Split(New String() {" ", vbTab, ",", ";", "|"}, StringSplitOptions.RemoveEmptyEntries)
                End If
                ' ESRI lines must hold exactly one full row. Surfer text lines may hold any number
                ' of values.
                If vals.Length <> Me._gridX.Count AndAlso Not Me._isDSAAFormat Then
                    Throw New System.IO.InvalidDataException("ESRI file contains invalid data {" & strOneLine & "}, " & Me._gridX.Count & " columns expected")
                End If
                For i As Integer = Me._currentCol To Me._currentCol + vals.Length - 1
                    Dim val As Double = 0
                    ' This textual form is turned into NaN before parsing. All other values are
                    ' compared with _NODATA_value after parsing.
                    If Me._isDSAAFormat AndAlso vals(i - Me._currentCol).ToUpper = "1.70141E+038" Then
                        val = Double.NaN
                    ElseIf Not Double.TryParse(vals(i - Me._currentCol), val) Then
                        Throw New System.IO.InvalidDataException("Bad data value in column " & i & ": {" & strOneLine & "}")
                    End If
                    ' NaN marks a blank cell. It is skipped by the min/max scan in Validate
                    ' because every comparison with NaN is false.
                    If val = Me._NODATA_value Then
                        val = Double.NaN
                    End If
                    If Me._isDSAAFormat Then
                        ' Surfer text rows are stored in file order, starting at ymin. Here i
                        ' already includes _currentCol. For example, with 10 columns, row 2 and
                        ' column 4 land at index 24.
                        Me._gridZ(Me._currentRow * Me._gridX.Count + i) = val
                    Else
                        ' ESRI rows run from the top of the grid down, so file row r is stored at
                        ' grid row ny - (r + 1). For example, with 326 rows the first data line
                        ' fills row 325, next to the highest Y.
                        Me._gridZ((Me.GridY.Count - (Me._currentRow + 1)) * Me._gridX.Count + i) = val
                    End If
                Next
                ' A Surfer text row may wrap over several lines, so the column position carries
                ' across lines. The row advances only once nx values have been placed.
                If Me._isDSAAFormat Then
                    Me._currentCol += vals.Length
                    If Me._currentCol >= Me._gridX.Count Then
                        Me._currentCol = 0
                        Me._currentRow += 1
                    End If
                Else
                    Me._currentCol = 0
                    Me._currentRow += 1
                End If
            End If
        End Sub
        ''' <summary>
        ''' The number of data rows must equal nrows exactly, whether too few or too many.
        ''' </summary>
        Private Sub ImportEnd()
            If Me._currentRow < Me._gridY.Count Then
                Throw New System.IO.InvalidDataException("ESRI file appears to be missing " & (Me._gridY.Count - Me._currentRow) & " rows of data")
            ElseIf Me._currentRow > Me._gridY.Count Then
                Throw New System.IO.InvalidDataException("ESRI file appears to contain " & (Me._currentRow - Me._gridY.Count) & " extra rows of data")
            End If
        End Sub
        ''' <summary>
        ''' Surfer binary 6 format 
        ''' </summary>
        Private Sub ReadVersion6(br As BinaryReader)
            Dim succeeded As Boolean = False
            Try
                Abort = False
                RaiseEvent ImportProgress(0)

                ' Save the file size for progress reporting
                Dim fileSize As Long = br.BaseStream.Length

                ' Place a bound on the amount of time between updates
                Dim startTime As DateTime = DateTime.Now
                Dim lastUpdate As Integer = 0

                Dim nx As Integer
                Dim ny As Integer
                Dim xStart As Double
                Dim xEnd As Double
                Dim yStart As Double
                Dim yEnd As Double

                If Not Abort AndAlso br.PeekChar <> -1 Then
                    Dim magic As UInt32 = br.ReadUInt32
                    ' Check the first word to see if it is the correct versions
                    If magic <> FORMAT_DSBB_BIN Then Throw New System.IO.InvalidDataException("This is not a Surfer 6 format file!")
                    nx = br.ReadInt16
                    ny = br.ReadInt16
                    ' At least two lines per axis keep the (n - 1) step divisor from being zero.
                    If nx < 2 OrElse ny < 2 Then
                        Throw New System.IO.InvalidDataException("At least two X and Y grid lines must be specified, detected {" & nx.ToString & ", " & ny.ToString & "}")
                    End If
                    xStart = br.ReadDouble
                    xEnd = br.ReadDouble
                    yStart = br.ReadDouble
                    yEnd = br.ReadDouble
                    Dim zMin As Double = br.ReadDouble
                    Dim zMax As Double = br.ReadDouble
                    ' After the header, the remaining bytes must hold nx * ny four-byte Single
                    ' values.
                    CheckGridSize(nx, ny, 4, fileSize - br.BaseStream.Position)

                    ' Resize the grid and clear it to 0
                    _gridX.Capacity = Math.Max(_gridX.Capacity, nx)
                    _gridX.Clear()
                    ' xStart and xEnd always start at 1/2 step volume into true grid - should only be included once
                    Dim xStep As Double = (xEnd - xStart) / (nx - 1)
                    For i As Double = xStart To xEnd + xStep * 0.5 Step xStep
                        _gridX.Add(i)
                    Next

                    ' Resize the grid and clear it to 0
                    _gridY.Capacity = Math.Max(_gridY.Capacity, ny)
                    _gridY.Clear()
                    ' yStart and yEnd always start at 1/2 step volume into true grid and should only be included once
                    Dim yStep As Double = (yEnd - yStart) / (ny - 1)
                    For i As Double = yStart To yEnd + yStep * 0.5 Step yStep
                        _gridY.Add(i)
                    Next

                    ' Resize the grid Z and clear it to 0
                    _gridZ.Capacity = Math.Max(_gridZ.Capacity, nx * ny)
                    _gridZ.Clear()
                    While _gridZ.Count < nx * ny
                        _gridZ.Add(0)
                    End While
                End If
                Dim xi As Integer = 0
                Dim yi As Integer = 0

                ' The loop runs once per cell, nx * ny times, unless Abort is set.
                For i As Integer = 0 To _gridZ.Count - 1
                    If Abort Then ' Cancel the import
                        Exit For
                    Else ' Next value and process
                        ' Trigger update if % complete has changed or it has been more than 500 ms
                        Dim percent As Integer = CInt(100 * br.BaseStream.Position / fileSize)
                        Dim nowTime As DateTime = DateTime.Now
                        Dim diffTime As TimeSpan = nowTime.Subtract(startTime)
                        If lastUpdate <> percent OrElse diffTime.TotalMilliseconds > 500 Then
                            startTime = DateTime.Now
                            lastUpdate = percent
                            RaiseEvent ImportProgress(lastUpdate)
                        End If

                        ' Next value and process
                        Dim value As Double = br.ReadSingle
                        ' Values arrive row by row with X varying fastest, in the same layout the
                        ' indexer uses.
                        Dim index As Integer = yi * _gridX.Count + xi
                        If index >= _gridZ.Count Then
                            Throw New System.IO.InvalidDataException("Number of Z values exceeds the size of the specified grid")
                        End If
                        _gridZ(index) = value
                        xi += 1
                        If xi >= _gridX.Count Then
                            yi += 1
                            xi = 0
                        End If
                    End If
                Next

                If Abort Then
                    Clear()
                Else
                    Validate()
                End If
                succeeded = True

            Finally
                If br IsNot Nothing Then
                    br.Close()
                End If
                RaiseEvent ImportComplete(succeeded AndAlso Not Abort)
            End Try
        End Sub
        ''' <summary>
        ''' Surfer binary 7 format
        ''' </summary>
        Private Sub ReadVersion7(br As BinaryReader)
            Dim succeeded As Boolean = False
            Try
                Abort = False
                RaiseEvent ImportProgress(0)

                ' Save the file size for progress reporting
                Dim fileSize As Long = br.BaseStream.Length

                ' Place a bound on the amount of time between updates
                Dim startTime As DateTime = DateTime.Now
                Dim lastUpdate As Integer = 0

                If Not Abort AndAlso br.PeekChar <> -1 Then
                    Dim magic As UInt32 = br.ReadUInt32
                    ' Check the first word to see if it is the correct versions
                    If magic <> FORMAT_DSRB_BIN Then Throw New System.IO.InvalidDataException("This is not a Surfer 7 format file!")
                    'Read the header 
                    Dim sz As Int32 = br.ReadInt32
                    ' The size is checked against the bytes remaining before ReadBytes allocates a
                    ' buffer of that size.
                    If sz < 0 OrElse sz > br.BaseStream.Length - br.BaseStream.Position Then
                        Throw New System.IO.InvalidDataException("Header section size exceeds the size of the file")
                    End If
                    ' The header payload is consumed so the stream is positioned at the first
                    ' tagged section.
                    Dim pData() As Byte = br.ReadBytes(sz)
                    If sz >= 4 Then
                        Dim hdr As Int32 = BitConverter.ToInt32(pData, 0)
                        ' Expect this to be version 1 the first time around
                    End If

                End If
                Dim readGrid As Boolean = False
                Dim readData As Boolean = False
                ' Sections are read as an Int32 id, an Int32 size and then the payload, until both
                ' the grid and the data have been seen. A file lacking either one runs out in
                ' ReadInt32, which throws EndOfStreamException.
                While Not Abort AndAlso Not (readGrid AndAlso readData)
                    ' Trigger update if % complete has changed or it has been more than 500 ms
                    Dim percent As Integer = CInt(100 * br.BaseStream.Position / fileSize)
                    Dim nowTime As DateTime = DateTime.Now
                    Dim diffTime As TimeSpan = nowTime.Subtract(startTime)
                    If lastUpdate <> percent OrElse diffTime.TotalMilliseconds > 500 Then
                        startTime = DateTime.Now
                        lastUpdate = percent
                        RaiseEvent ImportProgress(lastUpdate)
                    End If

                    Dim secid As Integer = br.ReadInt32()
                    Dim sz As Integer = br.ReadInt32()
                    If sz < 0 OrElse sz > br.BaseStream.Length - br.BaseStream.Position Then
                        Throw New System.IO.InvalidDataException("Section size exceeds the size of the file")
                    End If
                    Dim pSection() As Byte = br.ReadBytes(sz)

                    ' The payload of a section with any other id is already consumed, so that
                    ' section is simply passed over.
                    If secid = TAG_GRID Then ' Grid Section
                        ' The bytes left after the grid section bound the size of the data
                        ' section, at 8 bytes per value.
                        _bytesAvailable = fileSize - br.BaseStream.Position
                        ReadVersion7Grid(pSection)
                        readGrid = True
                    ElseIf secid = TAG_DATA Then ' Data section
                        ' The data section can only be placed once the grid section has set nx, ny
                        ' and NoData.
                        If Not readGrid Then Throw New System.IO.InvalidDataException("Format error; grid section must precede data section")
                        ReadVersion7Data(pSection)
                        readData = True
                    End If
                End While
                If Abort Then
                    Clear()
                Else
                    Validate()
                End If
                succeeded = True

            Finally
                If br IsNot Nothing Then
                    br.Close()
                End If
                RaiseEvent ImportComplete(succeeded AndAlso Not Abort)
            End Try
        End Sub
        Private Sub ReadVersion7Grid(ByVal b As Byte())
            ' Read grid information Ny, Nx, X origin, Y origin, X spacing, Y spacing, 
            ' Z min, Z max, rotation and no data value
            If b.Length < 72 Then Throw New System.IO.InvalidDataException("Grid section does not match the file specification!")
            ' In this section Ny precedes Nx.
            Dim ny As Int32 = BitConverter.ToInt32(b, 0)
            Dim nx As Int32 = BitConverter.ToInt32(b, 4)
            If nx < 2 OrElse ny < 2 Then
                Throw New System.IO.InvalidDataException("At least two X and Y grid lines must be specified, detected {" & nx.ToString & ", " & ny.ToString & "}")
            End If
            CheckGridSize(nx, ny, 8, _bytesAvailable)
            Dim xStart As Double = BitConverter.ToDouble(b, 8)
            Dim yStart As Double = BitConverter.ToDouble(b, 16)
            Dim xStep As Double = BitConverter.ToDouble(b, 24)
            Dim yStep As Double = BitConverter.ToDouble(b, 32)
            Dim zMin As Double = BitConverter.ToDouble(b, 40)
            Dim zMax As Double = BitConverter.ToDouble(b, 48)
            Dim rotate As Double = BitConverter.ToDouble(b, 56)
            Dim noData As Double = BitConverter.ToDouble(b, 64)
            ' Resize the grid and clear it to 0
            _gridX.Capacity = Math.Max(_gridX.Capacity, nx)
            _gridX.Clear()
            ' Coordinates are origin + spacing * i. For example, origin 100 and spacing 10 give
            ' 100, 110, 120 and so on.
            For i As Integer = 0 To nx - 1
                _gridX.Add(xStart + xStep * i)
            Next
            ' Resize the grid and clear it to 0
            _gridY.Capacity = Math.Max(_gridY.Capacity, ny)
            _gridY.Clear()
            For i As Integer = 0 To ny - 1
                _gridY.Add(yStart + yStep * i)
            Next
            ' Resize the grid Z and clear it to 0
            _gridZ.Capacity = Math.Max(_gridZ.Capacity, nx * ny)
            _gridZ.Clear()
            While _gridZ.Count < nx * ny
                _gridZ.Add(0)
            End While
            ' Set the NoData value
            _NODATA_value = noData
        End Sub
        Private Sub ReadVersion7Data(ByVal b As Byte())
            Dim xi As Integer = 0
            Dim yi As Integer = 0
            ' Each value is an 8-byte Double, stored row by row with X varying fastest. If there
            ' are fewer values than cells, the rest keep the 0 they were filled with.
            For i As Integer = 0 To b.Length - 1 Step 8
                Dim value As Double = BitConverter.ToDouble(b, i)
                ' Any value at or above the NoData value counts as blank, not only an exact match.
                If value >= _NODATA_value Then value = Double.NaN
                ' This guards against a data section holding more values than nx * ny.
                Dim index As Integer = yi * _gridX.Count + xi
                If index >= _gridZ.Count Then
                    Throw New System.IO.InvalidDataException("Number of Z values exceeds the size of the specified grid")
                End If
                _gridZ(index) = value
                xi += 1
                If xi >= _gridX.Count Then
                    yi += 1
                    xi = 0
                End If
            Next
        End Sub
    End Class
End Namespace
