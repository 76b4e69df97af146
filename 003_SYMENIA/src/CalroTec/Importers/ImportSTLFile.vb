' Imports a triangle mesh from an STL file, in text or binary form, into a Polygon3d, with three
' vertices appended per triangle. The public Read overloads open a file or memory stream, let
' IsASCII inspect the start of the data to choose a format, and hand a new reader to the matching
' private Read. The text reader feeds each line to ImportOneLine, a small state machine driven by
' the import-state fields, while the binary reader decodes fixed-size records directly. Both
' readers throttle ImportProgress, check Abort on each step, call Validate and raise
' ImportComplete from Finally.
Option Strict On
Option Explicit On

Imports SYMENIA.CalroTec.Algorithms
Imports SYMENIA.CalroTec.Geometry
Imports System.IO

Namespace CalroTec.Importers
<Serializable> Public Class ImportSTLFile
    Dim _notSaved As Boolean = True

    ' attributes
    Dim _abort As Boolean = False
    Dim _fileDate As Date = Date.Now
    Dim _header As String = ""
    Dim _vertices As New Polygon3d

    ' import state
    Dim _lineNumber As Integer = 0
    Dim _inFacet As Boolean = False
    Dim _inLoop As Boolean = False
    Dim _count As Integer = 0
    ''' <summary>
    ''' Holds the nine coordinates of the current triangle, x, y and z for each of three corners.
    ''' The text parser fills it three values at a time at offset _count, and the binary reader
    ''' reuses it as scratch space.
    ''' </summary>
    Dim _values(8) As Double

    Dim _eof As Boolean = False

    ''' <summary>
    ''' The read loops check this once per line or triangle. The barriers let a value set from
    ''' another thread be seen.
    ''' </summary>
    Public Property Abort() As Boolean
        Get
            Dim result = _abort
            Threading.Thread.MemoryBarrier()
            Return result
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
            _notSaved = True
        End Set
    End Property
    Public Property Vertices() As Polygon3d
        Get
            Return _vertices
        End Get
        Set(ByVal Value As Polygon3d)
            _vertices = Value
            _notSaved = True
        End Set
    End Property
    Public Function BoundingBox() As BoundingBox3d
        Return New BoundingBox3d(Vertices)
    End Function
    ''' <summary>
    ''' The result is the smaller horizontal span divided by the height, times 0.3, passed through
    ''' nicenum and floored at 1. For a delta of (100, 200, 10), nicenum receives 100 / 10 * 0.3 =
    ''' 3.
    ''' </summary>
    Public Function DefaultScaleZ() As Integer
        With BoundingBox().Delta
            Return Math.Max(CInt(Miscellaneous.nicenum(Math.Min(.X, .Y) / .Z * 0.3, False)), 1)
        End With
    End Function

    ''' <summary>
    ''' Reports unsaved changes if this object's own flag or the polygon's flag is set. MarkAsSaved
    ''' clears both.
    ''' </summary>
    Public Function NeedsSaving() As Boolean
        If _vertices.NeedsSaving() Then
            Return True
        Else
            Return _notSaved
        End If
    End Function
    Protected Sub MarkAsSaved()
        _vertices.MarkAsSaved()
        _notSaved = False
    End Sub
    ''' <summary>
    ''' A new Polygon3d is built from the source's vertices, so the copy does not hold the source's
    ''' polygon instance.
    ''' </summary>
    Protected Sub MemberCopy(obj As Object)
        With CType(obj, ImportSTLFile)
            _abort = ._abort
            _fileDate = ._fileDate
            _header = ._header
            _vertices = New Polygon3d(._vertices)
        End With
    End Sub

    Public Sub Validate()
        _vertices.Validate()
        _vertices.Round(3)
    End Sub

    Public Event ImportProgress(percent As Integer)
    Public Event ImportComplete(success As Boolean)
    Public Sub Read(data As MemoryStream)
        ' IsASCII closes its reader, and with it the stream underneath. It therefore gets a
        ' separate MemoryStream built from the bytes, while data itself goes to the reader that
        ' does the import.
        If IsASCII(New BinaryReader(New MemoryStream(data.ToArray()))) Then
            Read(New StreamReader(data), Date.Now)
        Else
            Read(New BinaryReader(data), Date.Now)
        End If
    End Sub
    Public Sub Read(filename As String)
        ' The file is opened twice for the same reason: IsASCII closes the first stream, and the
        ' chosen reader opens its own.
        If IsASCII(New BinaryReader(New FileStream(filename, FileMode.Open, FileAccess.Read))) Then
            Read(New StreamReader(filename), IO.File.GetLastWriteTime(filename))
        Else
            Read(New BinaryReader(New FileStream(filename, FileMode.Open, FileAccess.Read)), IO.File.GetLastWriteTime(filename))
        End If
    End Sub

    Private Function IsASCII(br As BinaryReader) As Boolean
        Try
            Dim b As Byte() = br.ReadBytes(6)
            ' The file is text only if the first five bytes match a fixed signature and the sixth
            ' is whitespace, unless its size matches the binary layout for the triangle count in
            ' bytes 80 to 83. Files shorter than six bytes are read as binary.
            If b.Length = 6 AndAlso b(0) = 115 AndAlso
                b(1) = 111 AndAlso
                b(2) = 108 AndAlso
                b(3) = 105 AndAlso
                b(4) = 100 AndAlso
                Char.IsWhiteSpace(Chr(b(5))) Then
                ' After the six bytes already read, skipping 74 more lands at offset 80. With a
                ' count of 2, the binary size would be 84 + 50 * 2 = 184 bytes, so a 184-byte
                ' stream returns False and is read as binary. Streams under 84 bytes skip this
                ' check and count as text.
                If br.BaseStream.Length >= 84 Then
                    br.ReadBytes(74)
                    Return 84L + 50L * br.ReadInt32() <> br.BaseStream.Length
                End If
                Return True
            End If
        Finally
            If br IsNot Nothing Then
                br.Close()
            End If
        End Try
        Return False
    End Function
    Private Sub Read(sr As StreamReader, dateOfFile As Date)
        Dim ci As Globalization.CultureInfo = Nothing
        Dim success = False
        Try
            Abort = False
            FileDate = dateOfFile
            Header = ""
            Vertices.Clear()
            RaiseEvent ImportProgress(0)

            Dim length = sr.BaseStream.Length
            ci = Globalization.CultureInfo.CurrentCulture ' change number format from locale specific to "standard" invariant
            ' The clone keeps the current culture but swaps in a new NumberFormatInfo, so
            ' Double.TryParse accepts '.' as the decimal separator whatever the locale. The
            ' original culture is captured first so Finally can restore it.
            Dim ci2 = CType(Threading.Thread.CurrentThread.CurrentCulture.Clone, Globalization.CultureInfo)
            ci2.NumberFormat = New Globalization.NumberFormatInfo()
            Threading.Thread.CurrentThread.CurrentCulture = ci2
            ImportBegin()

            ' read rest of the file
            Dim progressDate = Date.Now
            Dim percent As Integer = 0
            Do Until Abort OrElse sr.EndOfStream OrElse _eof
                ' Progress is the byte position as a share of the length, so position 512 of 2048
                ' gives 25. The event fires only when the percent changes or more than 500 ms have
                ' passed since the last one.
                Dim percentNew = CInt(100L * sr.BaseStream.Position / length)
                Dim skipProgress = False
                If percent = percentNew Then
                    Dim dateNew = Date.Now
                    If dateNew.Subtract(progressDate).TotalMilliseconds <= 500 Then
                        skipProgress = True
                    End If
                End If
                If Not skipProgress Then
                    progressDate = Date.Now
                    percent = percentNew
                    RaiseEvent ImportProgress(percent)
                End If
                ImportOneLine(sr.ReadLine())
            Loop
            If Abort Then
                Header = ""
                Vertices.Clear()
            End If
            Validate()
            success = Not Abort
        Finally
            If sr IsNot Nothing Then
                sr.Close()
            End If
            If ci IsNot Nothing Then
                Threading.Thread.CurrentThread.CurrentCulture = ci
            End If
            RaiseEvent ImportComplete(success)
        End Try
    End Sub
    Private Sub ImportBegin()
        _lineNumber = 0
        _inFacet = False
        _inLoop = False
        _count = 0
        _eof = False
    End Sub
    ''' <summary>
    ''' Lines are trimmed and split on spaces and tabs, and blank lines are ignored. Keywords are
    ''' matched case-insensitively on the first word, and a line that fits no keyword for the
    ''' current state is skipped, so endsolid and unknown lines pass through.
    ''' </summary>
    Private Sub ImportOneLine(strOneLine As String)
        _lineNumber += 1
        strOneLine = Trim(strOneLine)
        Dim arr As String() = strOneLine.Split(New String() {" ", vbTab}, StringSplitOptions.RemoveEmptyEntries)
        If arr.Length < 1 Then
        ElseIf Not _inFacet AndAlso Not _inLoop Then
            ' Text after the first six characters becomes the header, so 'solid part1' gives
            ' 'part1'.
            If strOneLine.StartsWith("solid", StringComparison.InvariantCultureIgnoreCase) Then
                Header = ""
                If strOneLine.Length > 6 Then
                    Header = strOneLine.Substring(6)
                End If
            ElseIf arr(0).ToLowerInvariant = "facet" Then
                _inFacet = True
            End If
        ElseIf _inFacet AndAlso Not _inLoop Then
            If arr(0).ToLowerInvariant = "outer" Then
                _inLoop = True
                _count = 0
            ElseIf arr(0).ToLowerInvariant = "endfacet" Then
                _inFacet = False
            End If
        ElseIf _inFacet AndAlso _inLoop Then
            If arr(0).ToLowerInvariant = "vertex" Then
                ' Each accepted vertex moves _count on by 3, filling offsets 0, 3 and 6. A fourth
                ' vertex in the same loop is ignored once nine values are held.
                If _count < 9 Then
                    If Double.TryParse(arr(1), _values(_count)) AndAlso
                        Double.TryParse(arr(2), _values(_count + 1)) AndAlso
                        Double.TryParse(arr(3), _values(_count + 2)) Then
                        _count += 3
                    Else
                        Throw New InvalidDataException($"Invalid data found; expected vertex data on line {_lineNumber}")
                    End If
                End If
            ElseIf arr(0).ToLowerInvariant = "endloop" Then
                ' The exception leaves Read after Finally closes the reader, restores the culture
                ' and raises ImportComplete with False.
                If _count < 9 Then
                    Throw New InvalidDataException($"Incomplete triangle found; expected three vertices at line {_lineNumber}")
                End If
                With Vertices
                    .Add(New Vector3d(_values(0), _values(1), _values(2)))
                    .Add(New Vector3d(_values(3), _values(4), _values(5)))
                    .Add(New Vector3d(_values(6), _values(7), _values(8)))
                End With
                _inLoop = False
            End If
        End If
    End Sub
    ''' <summary>
    ''' This path leaves the thread culture alone, since its numbers come straight from binary
    ''' floats and not from text.
    ''' </summary>
    Private Sub Read(br As BinaryReader, dateOfFile As Date)
        Dim success = False
        Try
            Abort = False
            RaiseEvent ImportProgress(0)
            Dim length = br.BaseStream.Length

            FileDate = dateOfFile
            Header = ""
            Vertices.Clear()

            Dim progressDate = Date.Now
            Dim percent As Integer = 0

            ' The layout read is an 80-byte header, an Int32 triangle count, then per
            ' triangle three normal floats, nine corner floats and a UInt16 attribute. A zero or
            ' negative count reads no triangles, and a short file throws from the reader.
            Header = System.Text.Encoding.UTF8.GetString(br.ReadBytes(80))
            Dim count = br.ReadInt32
            Do While Not Abort AndAlso count > 0
                count -= 1
                Dim percentNew = CInt(100L * br.BaseStream.Position / length)
                Dim skipProgress = False
                If percent = percentNew Then
                    Dim dateNew = Date.Now
                    If dateNew.Subtract(progressDate).TotalMilliseconds <= 500 Then
                        skipProgress = True
                    End If
                End If
                If Not skipProgress Then
                    progressDate = Date.Now
                    percent = percentNew
                    RaiseEvent ImportProgress(percent)
                End If

                ' normal
                For i = 0 To 2
                    ' Normals are read only to move past them. Each corner Single is widened to
                    ' Double when stored in _values.
                    br.ReadSingle()
                Next
                ' points
                For i = 0 To 8
                    _values(i) = br.ReadSingle()
                Next
                ' attribute
                br.ReadUInt16()

                With Vertices
                    .Add(New Vector3d(_values(0), _values(1), _values(2)))
                    .Add(New Vector3d(_values(3), _values(4), _values(5)))
                    .Add(New Vector3d(_values(6), _values(7), _values(8)))
                End With
            Loop
            If Abort Then
                Header = ""
                Vertices.Clear()
            End If
            Validate()
            success = Not Abort
        Finally
            If br IsNot Nothing Then
                br.Close()
            End If
            RaiseEvent ImportComplete(success)
        End Try
    End Sub

End Class
End Namespace
