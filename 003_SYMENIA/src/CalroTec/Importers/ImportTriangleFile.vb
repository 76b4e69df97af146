' Imports a vertex and segment list from a text .poly file into Layer objects, each holding
' vertices and pairs of vertex indices. Read is the entry point. It switches to a culture-neutral
' number format, clears existing layers, hands the stream to ReadPolyFile, then validates and
' reports the outcome through ImportComplete. ReadPolyFile parses a vertex header, vertex lines
' into the shared _nodes polygon, a segment header and segment lines into one new layer, and
' raises ImportProgress as it goes. Another thread can set Abort to stop the parse loops, which
' then discard the partial result.
Option Explicit On
Option Strict On

Imports SYMENIA.CalroTec.Geometry
Imports SYMENIA.CalroTec.Algorithms
Imports System.IO
Imports System.Globalization

Namespace CalroTec.Importers

    <Serializable()>
    Public Class ImportTriangleFile

        <Serializable()>
        Public Class Layer
            Public Vertices As New Polygon3d
            ''' <summary>
            ''' Zero-based vertex indices stored in pairs, as ReadPolyFile fills them: entries 2k
            ''' and 2k+1 are the endpoints of segment k.
            ''' </summary>
            Public SegmentNodes As New List(Of Integer)
            Public Name As String = ""

            Public Function BoundingBox() As BoundingBox3d
                Return New BoundingBox3d(Vertices)
            End Function

            ''' <summary>
            ''' Divides the smaller horizontal extent by the vertical extent, scales the result by
            ''' 0.3, rounds it with Miscellaneous.nicenum and never returns less than 1.
            ''' </summary>
            Public Function DefaultScaleZ() As Integer
                Dim delta = BoundingBox.Delta

                Return Math.Max(CInt(Miscellaneous.nicenum(Math.Min(delta.X, delta.Y) / delta.Z * 0.3F, False)), 1)
            End Function
        End Class

        Public Event ImportProgress(percent As Integer)
        Public Event ImportComplete(success As Boolean)

        Private Const FORMAT_LENGTH As Integer = 10
        ''' <summary>
        ''' Starts true, so a fresh object reports NeedsSaving. Only MarkAsSaved clears it, while
        ''' the FileDate and Layers setters set it again.
        ''' </summary>
        Private _notSaved As Boolean = True
        Private _abort As Boolean = False

        Private _fileDate As Date = DateTime.Now
        ''' <summary>
        ''' Holds the vertices of the most recently parsed file. Each new layer's Vertices is filled
        ''' from it through MemberCopy, and the next import replaces it.
        ''' </summary>
        Private _nodes As Polygon3d = Nothing
        Private _layers As New List(Of Layer)

        ''' <summary>
        ''' Abort may be written by another thread while Read runs. The memory barriers keep the
        ''' parse loops from acting on a stale cached value.
        ''' </summary>
        Public Property Abort As Boolean
            Get
                Dim ret As Boolean = _abort
                Threading.Thread.MemoryBarrier()
                Return ret
            End Get
            Set(value As Boolean)
                Threading.Thread.MemoryBarrier()
                _abort = value
            End Set
        End Property

        Public Property FileDate As Date
            Get
                Return _fileDate
            End Get
            Set(value As Date)
                _fileDate = value
                _notSaved = True
            End Set
        End Property

        ''' <summary>
        ''' The collection of layers that were imported.
        ''' </summary>
        Public Property Layers As List(Of Layer)
            Get
                Return _layers
            End Get
            Set(value As List(Of Layer))
                _layers = value
                _notSaved = True
            End Set
        End Property

        ''' <summary>
        ''' Every time that this object is changed it should be marked as saved.
        ''' </summary>
        Public Function NeedsSaving() As Boolean
            Return _notSaved
        End Function

        ''' <summary>
        ''' Mark this object as being saved.
        ''' </summary>
        Protected Sub MarkAsSaved()
            _notSaved = False
        End Sub

        ''' <summary>
        ''' Copies an exact copy of the object to this object.
        ''' </summary>
        ''' <remarks>This should be overwrite the object exactly so that further changes have to be explicitly noted.</remarks>
        Protected Sub MemberCopy(obj As Object)

            ' Creates new Layer objects and new SegmentNodes lists, so later edits to this
            ' object's segment lists don't reach obj. A Nothing layer list in obj leaves _layers
            ' as Nothing. _notSaved is not copied, and DirectCast throws unless obj is an
            ' ImportTriangleFile.
            Dim vobj = DirectCast(obj, ImportTriangleFile)
            _abort = vobj._abort
            _fileDate = vobj._fileDate
            _layers = Nothing


            If Not vobj._layers Is Nothing Then
                _layers = New List(Of Layer)
                For Each m In vobj._layers
                    Dim t As New Layer
                    t.Vertices = New Polygon3d(m.Vertices)
                    For Each n In m.SegmentNodes
                        t.SegmentNodes.Add(n)
                    Next
                    t.Name = m.Name
                    _layers.Add(t)
                Next
            End If
        End Sub

        Public Sub Validate()
            ' Runs after each import. A Nothing list is replaced by an empty one; otherwise each
            ' layer's vertex polygon validates itself.
            If _layers Is Nothing Then
                _layers = New List(Of Layer)
                Return
            End If

            For Each m In _layers
                m.Vertices.Validate()
            Next
        End Sub


        ''' <summary>
        ''' Checks if a file is in the supported format of the class.
        ''' </summary>
        Public Shared Function IsSupportedFormat(filename As String) As FILE_FORMAT
            ' VB array bounds give charArr FORMAT_LENGTH + 1 slots. The loop below copies only the
            ' characters Read actually returned, so an empty file runs it zero times.
            Dim charArr(FORMAT_LENGTH) As Char
            Dim fileheader As String = ""
            Dim i As Integer
            Dim str As StreamReader = Nothing

            Try
                ' An existing file that opens returns VALID_SUPPORTED, and a missing file falls
                ' through to INVALID.
                IsSupportedFormat = FILE_FORMAT.CANNOT_DETERMINE
                If File.Exists(filename) Then
                    str = New StreamReader(filename)
                    For i = 0 To str.Read(charArr, 0, FORMAT_LENGTH) - 1
                        fileheader = fileheader & charArr(i)
                    Next i

                    Return FILE_FORMAT.VALID_SUPPORTED
                End If
            Catch ex As IOException
                ' IOException propagates to the caller. Any other failure, such as
                ' UnauthorizedAccessException, gives CANNOT_DETERMINE instead.
                Throw
            Catch ex As Exception
                IsSupportedFormat = FILE_FORMAT.CANNOT_DETERMINE
                Exit Function
            Finally
                If str IsNot Nothing Then
                    str.Close()
                End If
            End Try

            IsSupportedFormat = FILE_FORMAT.INVALID
        End Function

        Public Sub Clear()
            _layers.Clear()
        End Sub

        Public Sub Read(filename As String)
            Dim defaultCulture As CultureInfo = Nothing
            Dim succeeded As Boolean = False

            Try
                Abort = False
                RaiseEvent ImportProgress(0)
                defaultCulture = CultureInfo.CurrentCulture
                ' A clone given a new NumberFormatInfo parses numbers with '.' as the decimal
                ' separator whatever the user's regional settings. "1.5" therefore parses as 1.5
                ' even where the user's culture uses a comma.
                Dim customCulture As CultureInfo = CType(Threading.Thread.CurrentThread.CurrentCulture.Clone(), CultureInfo)
                customCulture.NumberFormat = New NumberFormatInfo
                Threading.Thread.CurrentThread.CurrentCulture = customCulture

                Clear()
                ' Only names ending in lowercase ".poly" are parsed. Any other file leaves the
                ' layer list empty and still completes successfully. Progress spans 0 to 99, and
                ' ReadPolyFile closes the reader it is given.
                If filename.EndsWith(".poly") Then
                    ReadPolyFile(New StreamReader(filename), File.GetLastWriteTime(filename), 0, 99)
                End If

                ' ReadPolyFile already clears on abort. This check also catches an abort requested
                ' after it returns.
                If Abort Then
                    Clear()
                End If
                'make certain the ImportTriangleFile.ImportTriangleFile object is valid
                Validate()
                succeeded = True
            Finally
                If defaultCulture IsNot Nothing Then Threading.Thread.CurrentThread.CurrentCulture = defaultCulture
                ' This is raised on every exit, even when an exception propagates. The flag
                ' is false when the import failed or was aborted.
                RaiseEvent ImportComplete(succeeded AndAlso Not Abort)
            End Try
        End Sub

        Private Sub ReadPolyFile(sr As StreamReader, file_date As Date, progStart As Integer, progEnd As Integer)
            ' The file is read as four sections in order: vertex header, vertex lines, segment
            ' header, segment lines. Each header is read only if data remains and Abort is unset,
            ' so a file ending after its vertices produces no layer.
            Try
                Abort = False
                ' Assigning through the property also marks the object as needing saving.
                FileDate = file_date
                RaiseEvent ImportProgress(progStart)

                Dim file_size As Long = sr.BaseStream.Length
                Dim last_update As Date = DateTime.Now
                Dim percent_done As Integer = 0
                Dim verticies_count As Integer = 0
                Dim layers_count As Integer = 0

                If Not Abort AndAlso Not sr.EndOfStream Then
                    ' Read the vertex information

                    Dim newpercent As Integer = CInt((progEnd - progStart) * sr.BaseStream.Position / file_size)
                    ' Progress is stream position over length, scaled to the progStart to progEnd
                    ' span. For example, 4096 of 8192 bytes with a 0 to 99 span gives CInt(49.5) =
                    ' 50. StreamReader reads ahead in buffers, so Position advances in blocks, and
                    ' the 500 ms test re-raises the current value between jumps.
                    If percent_done <> newpercent OrElse DateTime.Now.Subtract(last_update).TotalMilliseconds > 500 Then
                        last_update = DateTime.Now
                        percent_done = newpercent
                        RaiseEvent ImportProgress(percent_done + progStart)
                    End If

                    Dim tokens = {" "}

                    Dim line As String = Trim(sr.ReadLine)
                    ' Lines starting with "#" are skipped. At end of stream the last line is kept
                    ' even if it is a comment, and the checks below then judge it.
                    While line.StartsWith("#") AndAlso Not sr.EndOfStream
                        line = Trim(sr.ReadLine)
                    End While

                    Dim words = line.Split(tokens, StringSplitOptions.RemoveEmptyEntries)

                    ' The first header number is the vertex count. It sizes _nodes and bounds the
                    ' vertex loop.
                    If words.Length > 0 AndAlso Integer.TryParse(Trim(words(0)), verticies_count) Then
                        _nodes = New Polygon3d(verticies_count)
                    Else
                        Throw New InvalidDataException("Invalid file format")
                    End If

                    Dim two As Integer = 0
                    ' The second header number must be exactly 2. Any other value, or a missing
                    ' one, rejects the file.
                    If words.Length <= 1 OrElse Not Integer.TryParse(Trim(words(1)), two) OrElse two <> 2 Then
                        Throw New InvalidDataException("Invalid file format")
                    End If
                End If

                Dim vertex_index As Integer = 0
                ' Ends after the declared count, at end of stream, or on Abort. A file with fewer
                ' vertex lines than declared ends here without error.
                While Not Abort AndAlso Not sr.EndOfStream AndAlso vertex_index < verticies_count
                    Dim newpercent As Integer = CInt((progEnd - progStart) * sr.BaseStream.Position / file_size)
                    If percent_done <> newpercent OrElse DateTime.Now.Subtract(last_update).TotalMilliseconds > 500 Then
                        last_update = DateTime.Now
                        percent_done = newpercent
                        RaiseEvent ImportProgress(percent_done + progStart)
                    End If

                    Dim tokens = {" "}

                    Dim line As String = Trim(sr.ReadLine)
                    While line.StartsWith("#") AndAlso Not sr.EndOfStream
                        line = Trim(sr.ReadLine)
                    End While

                    Dim words = line.Split(tokens, StringSplitOptions.RemoveEmptyEntries)
                    If words.Length < 3 Then
                        Throw New InvalidDataException("File does not contain the correct number of columns")
                    Else
                        'does the string represent a comment?
                        If Not words(0).StartsWith("#") Then
                            Dim vect As New Vector3d
                            ' The first column, the vertex's own number, is ignored, so vertices
                            ' are stored in file order. Only X and Y are parsed; extra columns are
                            ' dropped.
                            If Double.TryParse(words(1), vect.X) AndAlso Double.TryParse(words(2), vect.Y) Then
                                _nodes.Add(vect)
                            Else
                                Throw New InvalidDataException("Invalid data format")
                            End If
                            vertex_index += 1
                        End If
                    End If
                End While

                If Not Abort AndAlso Not sr.EndOfStream Then
                    ' Read the segment information

                    Dim newpercent As Integer = CInt((progEnd - progStart) * sr.BaseStream.Position / file_size)
                    If percent_done <> newpercent OrElse DateTime.Now.Subtract(last_update).TotalMilliseconds > 500 Then
                        last_update = DateTime.Now
                        percent_done = newpercent
                        RaiseEvent ImportProgress(percent_done + progStart)
                    End If

                    Dim tokens = {" "}

                    Dim line As String = Trim(sr.ReadLine)
                    While line.StartsWith("#") AndAlso Not sr.EndOfStream
                        line = Trim(sr.ReadLine)
                    End While

                    Dim words = line.Split(tokens, StringSplitOptions.RemoveEmptyEntries)
                    ' A missing or negative segment count throws. All segments go into one layer named
                    ' "Layer" that holds every vertex.
                    If words.Length > 0 AndAlso Integer.TryParse(Trim(words(0)), layers_count) AndAlso layers_count >= 0 Then
                        _layers.Add(New Layer)
                        With _layers(_layers.Count - 1)
                            .Name = "Layer"
                            ' Copying from _nodes means segment indices refer to positions in the
                            ' vertex order read above.
                            .Vertices.MemberCopy(_nodes)
                            .SegmentNodes.Capacity = layers_count * 2
                        End With
                    Else
                        Throw New InvalidDataException("Invalid file format")
                    End If
                End If

                Dim segment_index As Integer = 0
                ' Like the vertex loop, this ends after the declared count, at end of stream, or
                ' on Abort, and a short file is not an error.
                While Not Abort AndAlso Not sr.EndOfStream AndAlso segment_index < layers_count
                    Dim newpercent As Integer = CInt((progEnd - progStart) * sr.BaseStream.Position / file_size)
                    If percent_done <> newpercent OrElse DateTime.Now.Subtract(last_update).TotalMilliseconds > 500 Then
                        last_update = DateTime.Now
                        percent_done = newpercent
                        RaiseEvent ImportProgress(percent_done + progStart)
                    End If

                    Dim tokens = {" "}

                    Dim line As String = Trim(sr.ReadLine)
                    While line.StartsWith("#") AndAlso Not sr.EndOfStream
                        line = Trim(sr.ReadLine)
                    End While
                    Dim words = line.Split(tokens, StringSplitOptions.RemoveEmptyEntries)
                    If words.Length < 3 Then
                        Throw New InvalidDataException("File does not contain the correct number of columns")
                    Else
                        'does the string represent a comment?
                        If Not words(0).StartsWith("#") Then
                            'Using the right number of columns
                            With _layers(_layers.Count - 1)
                                ' Columns 2 and 3 are 1-based vertex numbers converted to
                                ' zero-based, so the line "1 3 4" appends 2 and 3. A non-numeric
                                ' column makes CInt throw InvalidCastException rather than
                                ' InvalidDataException.
                                .SegmentNodes.AddRange({CInt(words(1)) - 1, CInt(words(2)) - 1})
                            End With
                            segment_index += 1
                        End If
                    End If
                End While

                ' On abort the partially read layer is discarded, so Layers ends empty rather than
                ' half filled.
                If Abort Then
                    Clear()
                End If
                'make certain the ImportTriangleFile.ImportTriangleFile object is valid
                Validate()
            Finally
                ' Closing here releases the file that Read opened. progEnd is reported on every
                ' exit, including when parsing throws.
                If sr IsNot Nothing Then sr.Close()
                RaiseEvent ImportProgress(progEnd)
            End Try
        End Sub

    End Class

End Namespace
