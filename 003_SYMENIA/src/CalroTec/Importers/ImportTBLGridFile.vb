' Reads a text table describing a regular grid, with X and Y axis values and one Z value per grid
' node, and exposes it as points, polygons and XML-serialisable strings. Read drives a
' line-by-line state machine in ImportOneLine. Header lines "X n" and "Y n" size the axis lists
' and zero-fill the Z list, and a DATA line switches to filling Z; lines from an opening "{" up to
' a line beginning with "}" are skipped. After a full read, Validate derives the bounding box and
' a default Z scale from the lists. IsSupportedFormat only checks the first lines for the two size
' headers.
Imports SYMENIA.CalroTec.Geometry

Namespace CalroTec.Importers
<Serializable()> Public Class ImportTBLGridFile

    'copy of document data
    Private _notSaved As Boolean = True
    Private _abort As Boolean = False

    ''' <summary>
    ''' Z is stored flat in row-major order with X varying fastest, so its length is GridX.Count *
    ''' GridY.Count once both headers are read.
    ''' </summary>
    Private _gridX As New List(Of Double)
    Private _gridY As New List(Of Double)
    Private _gridZ As New List(Of Double)
    ''' <summary>
    ''' Both the box and the default scale are recomputed only by Validate, so editing the grid
    ''' lists does not update them.
    ''' </summary>
    Private _boundingBox As New BoundingBox3d
    Private _defaultScaleZ As Double = 1

    ''' <summary>
    ''' Parser state shared by ImportBegin and ImportOneLine; _currentItem is the next index to fill
    ''' in the list the state selects.
    ''' </summary>
    Private _curState As CUR_STATE = CUR_STATE.NONE
    Private _currentItem As Integer = 0

    Private Enum CUR_STATE
        NONE
        COMMENT
        X
        Y
        DATA
    End Enum

    'events to declare
    Public Event ImportProgress(ByVal percent As Integer)
    Public Event ImportComplete(ByVal success As Boolean)

    ''' <summary>
    ''' Written through memory barriers so a cancel set on another thread is seen by the read loop,
    ''' which checks it before each line.
    ''' </summary>
    Public Property Abort As Boolean
        Get
            Dim local As Boolean = _abort
            Threading.Thread.MemoryBarrier()
            Return local
        End Get
        Set(value As Boolean)
            Threading.Thread.MemoryBarrier()
            _abort = value
        End Set
    End Property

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
    ''' Serialisable text form of the list; setting it replaces the list with a freshly parsed one
    ''' and marks the importer unsaved.
    ''' </summary>
    <Xml.Serialization.XmlElement("GridX")>
    Public Property XMLGridX() As String
        Get
            Return Utilities.Conversion.Array1DToString(_gridX, -1)
        End Get
        Set(value As String)
            _gridX = Utilities.Conversion.StringToList1D_Double(value)
            _notSaved = True
        End Set
    End Property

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
    Public Property XMLGridY() As String
        Get
            Return Utilities.Conversion.Array1DToString(_gridY, -1)
        End Get
        Set(value As String)
            _gridY = Utilities.Conversion.StringToList1D_Double(value)
            _notSaved = True
        End Set
    End Property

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

    <Xml.Serialization.XmlElement("GridZ")>
    Public Property XMLGridZ() As String
        Get
            Return Utilities.Conversion.Array1DToString(_gridZ, -1)
        End Get
        Set(value As String)
            _gridZ = Utilities.Conversion.StringToList1D_Double(value)
            _notSaved = True
        End Set
    End Property

    ''' <summary>
    ''' Builds a new polygon on each access, so repeated reads cost a full copy of the grid.
    ''' </summary>
    <Xml.Serialization.XmlIgnore()>
    Public ReadOnly Property GridAsPolygon() As Polygon3d
        Get
            Dim iPoly As New Polygon3d
            StoreResultsAsPolygon(iPoly)
            Return iPoly
        End Get
    End Property

    ''' <summary>
    ''' Node (ix, iy) takes its Z from index iy * GridX.Count + ix, for example ix=1 and iy=2 on a
    ''' 3-wide grid use Z index 7. Setting a node also overwrites the shared axis values for its
    ''' whole column and row.
    ''' </summary>
    <Xml.Serialization.XmlIgnore()>
    Default Public Property Grid(ByVal ix As Integer, ByVal iy As Integer) As Vector3d
        Get
            Return New Vector3d(_gridX(ix), _gridY(iy), _gridZ(iy * _gridX.Count + ix))
        End Get
        Set(value As Vector3d)
            _gridX(ix) = value.X
            _gridY(iy) = value.Y
            _gridZ(iy * _gridX.Count + ix) = value.Z
            _notSaved = True
        End Set
    End Property

    <Xml.Serialization.XmlIgnore()>
    Public ReadOnly Property BoundingBox As BoundingBox3d
        Get
            Return _boundingBox
        End Get
    End Property

    Public ReadOnly Property DefaultScaleZ As Double
        Get
            Return _defaultScaleZ
        End Get
    End Property

    ''' <summary>
    ''' Points are added with X as the outer loop, so a 2x2 grid yields (0,0), (0,1), (1,0), (1,1),
    ''' column by column. The existing contents of the output are discarded.
    ''' </summary>
    Public Sub StoreResultsAsPolygon(ByVal output As Polygon3d)

        Dim countX As Integer = _gridX.Count
        Dim countY As Integer = _gridY.Count
        output.Clear()
        output.Capacity = Math.Max(output.Capacity, countX * countY)

        For x As Integer = 0 To countX - 1
            For y As Integer = 0 To countY - 1
                output.Add(Grid(x, y))
            Next
        Next

    End Sub

    ''' <summary>
    ''' Same ordering as the Polygon3d overload, with every coordinate narrowed to single precision.
    ''' </summary>
    Public Sub StoreResultsAsPolygon(ByVal output As Polygon3f)

        Dim countX As Integer = _gridX.Count
        Dim countY As Integer = _gridY.Count
        output.Clear()
        output.Capacity = Math.Max(output.Capacity, countX * countY)

        For x As Integer = 0 To countX - 1
            For y As Integer = 0 To countY - 1
                output.Add(New SVCommon.Geometry.Vector3f(CSng(_gridX(x)), CSng(_gridY(y)), CSng(_gridZ(y * _gridX.Count + x))))
            Next
        Next

    End Sub

    ''' <summary>
    ''' Reflects only the flag; in-place edits to a list returned by GridX, GridY or GridZ do not
    ''' set it.
    ''' </summary>
    Public Function NeedsSaving() As Boolean
        Return _notSaved
    End Function

    Protected Sub MarkAsSaved()
        _notSaved = False
    End Sub

    ''' <summary>
    ''' Deep-copies the three lists so the copy and the template do not share them; a null list in
    ''' the template stays null. The bounding box and default scale are not copied.
    ''' </summary>
    Protected Sub MemberCopy(ByVal obj As Object)

        Dim template As ImportTBLGridFile = CType(obj, ImportTBLGridFile)

        _gridX = Nothing
        If template._gridX IsNot Nothing Then
            _gridX = New List(Of Double)
            _gridX.AddRange(template._gridX)
        End If

        _gridY = Nothing
        If template._gridY IsNot Nothing Then
            _gridY = New List(Of Double)
            _gridY.AddRange(template._gridY)
        End If

        _gridZ = Nothing
        If template._gridZ IsNot Nothing Then
            _gridZ = New List(Of Double)
            _gridZ.AddRange(template._gridZ)
        End If

    End Sub

    ''' <summary>
    ''' Z limits come from scanning every value, while the X and Y limits are simply the first and
    ''' last axis entries, so the box spans them in file order.
    ''' </summary>
    Public Sub Validate()
        Dim zMin As Double = Double.MaxValue
        Dim zMax As Double = Double.MinValue
        For Each value As Double In _gridZ
            If (zMin > value) Then zMin = value
            If (zMax < value) Then zMax = value
        Next
        _boundingBox = New BoundingBox3d(_gridX(0), _gridX(_gridX.Count - 1),
                                         _gridY(0), _gridY(_gridY.Count - 1),
                                         zMin, zMax)
        Dim delta As Vector3d = _boundingBox.Delta
        ' The scale starts from 0.3 times the ratio of the smaller horizontal extent to the Z
        ' extent, is passed through nicenum and is never less than 1.
        _defaultScaleZ = Math.Max(Algorithms.Miscellaneous.nicenum(
                                  Math.Min(delta.X, delta.Y) / delta.Z * 0.3, False), 1)
    End Sub

    ''' <summary>
    ''' A file that exists but lacks either header is reported as VALID_NOT_SUPPORTED rather than
    ''' INVALID; a missing file falls through to INVALID.
    ''' </summary>
    Public Shared Function IsSupportedFormat(ByVal filename As String) As FILE_FORMAT

        Dim blnSelectedXCoord As Boolean = False
        Dim blnSelectedYCoord As Boolean = False

        Dim sr As System.IO.StreamReader = Nothing

        Try

            IsSupportedFormat = FILE_FORMAT.CANNOT_DETERMINE
            If System.IO.File.Exists(filename) Then

                sr = New System.IO.StreamReader(filename)

                ' Checks at most 101 lines and stops as soon as both an "X " and a "Y " line have
                ' been seen.
                For index As Integer = 0 To 100
                    Dim strResult As String = Trim(sr.ReadLine())
                    If strResult.StartsWith("X ", StringComparison.InvariantCultureIgnoreCase) Then
                        blnSelectedXCoord = True
                    ElseIf strResult.StartsWith("Y ", StringComparison.InvariantCultureIgnoreCase) Then
                        blnSelectedYCoord = True
                    End If
                    If blnSelectedXCoord AndAlso blnSelectedYCoord Then Exit For
                Next

                If Not blnSelectedXCoord OrElse Not blnSelectedYCoord Then
                    Return FILE_FORMAT.VALID_NOT_SUPPORTED
                Else
                    Return FILE_FORMAT.VALID_SUPPORTED
                End If

            End If

        Catch exIO As System.IO.IOException
            ' IO failures propagate to the caller; any other exception is reported as
            ' CANNOT_DETERMINE.
            Throw

        Catch ex As Exception
            Return FILE_FORMAT.CANNOT_DETERMINE
        Finally
            If sr IsNot Nothing Then sr.Close()
        End Try

        Return FILE_FORMAT.INVALID

    End Function

    Public Sub Clear()
        _gridX.Clear()
        _gridY.Clear()
        _gridZ.Clear()
    End Sub


    ''' <summary>
    ''' The reader is closed when the import ends, and closing it also closes this memory stream.
    ''' </summary>
    Public Sub Read(ByVal data As IO.MemoryStream)
        Read(New IO.StreamReader(data))
    End Sub

    Public Sub Read(ByVal filename As String)
        Read(New System.IO.StreamReader(filename))
    End Sub

    ''' <summary>
    ''' Raises ImportComplete from Finally, with success False after an abort or an exception; the
    ''' exception itself still propagates afterwards.
    ''' </summary>
    Private Sub Read(ByVal sr As IO.StreamReader)

        Dim success As Boolean = False
        Try

            Abort = False
            RaiseEvent ImportProgress(0)

            ' An empty stream skips the loop at once, so the percentage division never runs with a
            ' zero length.
            Dim ilength As Long = sr.BaseStream.Length

            ImportBegin()

            'lets throttle this a little to keep from bogging
            'down the CPU with monster files
            Dim lastTime As DateTime = DateTime.Now
            Dim lastPercent As Integer = 0
            While (Not Abort AndAlso Not sr.EndOfStream)

                ' For example, position 2500 in a 10000-byte stream gives 25. The event fires when
                ' the percentage changes or more than 500 ms have passed since the last report.
                Dim percent As Integer = CInt(100L * sr.BaseStream.Position / ilength)
                If (lastPercent <> percent) OrElse (DateTime.Now.Subtract(lastTime).TotalMilliseconds > 500) Then

                    lastTime = DateTime.Now
                    lastPercent = percent
                    RaiseEvent ImportProgress(lastPercent)

                End If

                ImportOneLine(sr.ReadLine)

            End While

            ImportEnd()
            ' An aborted import discards the partial grid and skips Validate, so the bounding box
            ' keeps its previous value.
            If Abort Then
                Clear()
            Else
                Validate()
                success = True
            End If

        Finally

            If sr IsNot Nothing Then sr.Close()
            RaiseEvent ImportComplete(success)

        End Try

    End Sub

    Private Sub ImportBegin()
        _curState = CUR_STATE.NONE
        _currentItem = 0
    End Sub


    ''' <summary>
    ''' Lines are upper-cased, so the DATA marker and the headers match in any case. Values are
    ''' assigned by position across lines, so one section may span several lines, but a value past
    ''' the declared count indexes outside its list and throws.
    ''' </summary>
    Private Sub ImportOneLine(ByVal strOneLine As String)

        strOneLine = Trim(strOneLine)
        strOneLine = strOneLine.ToUpper

        ' The opening line itself is dropped, and every line stays ignored until one begins with
        ' "}".
        If strOneLine.StartsWith("{") Then
            _curState = CUR_STATE.COMMENT
            Exit Sub
        End If

        If _curState = CUR_STATE.COMMENT Then
            If strOneLine.StartsWith("}") Then
                _curState = CUR_STATE.NONE
            End If
            Exit Sub
        End If


        ' Substring(1) leaves the count with a leading space, which Integer.TryParse accepts.
        If strOneLine.StartsWith("X ", StringComparison.InvariantCultureIgnoreCase) Then

            Dim countX As Integer = 0
            If Not Integer.TryParse(strOneLine.Substring(1), countX) Then
                Throw New IO.InvalidDataException("Badly formed control data {" & strOneLine & "}")
            End If

            _gridX.Clear()
            While _gridX.Count < countX
                _gridX.Add(0)
            End While

            _gridZ.Clear()
            ' Z is resized against whichever axis was declared earlier, so after both headers it
            ' holds X count times Y count zeros in either header order.
            While _gridZ.Count < (countX * _gridY.Count)
                _gridZ.Add(0)
            End While

            _curState = CUR_STATE.X
            _currentItem = 0
            Exit Sub

        End If

        If strOneLine.StartsWith("Y ", StringComparison.InvariantCultureIgnoreCase) Then

            Dim countY As Integer = 0
            If Not Integer.TryParse(strOneLine.Substring(1), countY) Then
                Throw New IO.InvalidDataException("Badly formed control data {" & strOneLine & "}")
            End If

            _gridY.Clear()
            While _gridY.Count < countY
                _gridY.Add(0)
            End While

            _gridZ.Clear()
            While _gridZ.Count < (_gridX.Count * countY)
                _gridZ.Add(0)
            End While

            _curState = CUR_STATE.Y
            _currentItem = 0
            Exit Sub

        End If

        If strOneLine.StartsWith("DATA") Then
            _curState = CUR_STATE.DATA
            _currentItem = 0
            Exit Sub
        End If

        ' Values appearing before any header, or after a comment block closes, are ignored.
        If _curState = CUR_STATE.NONE Then Exit Sub

        Dim parts() As String
        ' Under a culture whose decimal separator is a comma, the comma is not a delimiter, so
        ' "1,5" parses as one value instead of splitting in two.
        If Threading.Thread.CurrentThread.CurrentCulture.NumberFormat.NumberDecimalSeparator = "," Then
            parts = strOneLine.Split(New String() {" ", ControlChars.Tab, ";", "|"}, StringSplitOptions.RemoveEmptyEntries)
        Else
            parts = strOneLine.Split(New String() {" ", ControlChars.Tab, ",", ";", "|"}, StringSplitOptions.RemoveEmptyEntries)
        End If

        For Each part As String In parts

            Dim value As Double = 0
            ' Parsing uses the current culture, which matches the separator choice above.
            If Not Double.TryParse(part, value) Then
                Throw New IO.InvalidDataException("Table file contains invalid data, cannot parse value {" & part & "}")
            End If

            Select Case _curState
                Case CUR_STATE.X
                    _gridX(_currentItem) = value
                Case CUR_STATE.Y
                    _gridY(_currentItem) = value
                Case CUR_STATE.DATA
                    _gridZ(_currentItem) = value
            End Select

            ' Not reset by line breaks, only by a new header or a DATA line.
            _currentItem += 1
        Next

    End Sub


    ''' <summary>
    ''' Called after the last line and before the abort check; it does nothing.
    ''' </summary>
    Private Sub ImportEnd()

    End Sub

End Class
End Namespace
