' Imports TetGen mesh text files (a .node file with its companion .face or .ele file, or a single
' .smesh file) into a list of layers, each pairing the node coordinates with a flat list of
' zero-based triangle vertex indices. Read is the entry point: it switches the thread to a neutral
' number format, clears the layers, dispatches to the per-format readers, then restores the
' culture and raises ImportComplete. The node reader fills the shared _nodes list and sets _is3D,
' and the face and element readers depend on both, so they must run after it. Each reader maps
' file position onto its own slice of the progress range and polls Abort between lines.
Imports System.IO
Imports System.Threading
Imports System.Xml.XPath

Imports SYMENIA.CalroTec.Geometry
Imports SYMENIA.CalroTec.Algorithms


Namespace CalroTec.Importers
    'http://www.tetgen.org/1.5/doc/manual/manual002.html#SECTION00531300000000000000
    <Serializable>
    Public Class ImportTetgenFile
        ''' <summary>
        ''' One imported surface: node coordinates plus triangle indices taken three at a time,
        ''' named after the face marker when the data came from a face or smesh file.
        ''' </summary>
        <Serializable>
        Public Class Layer
            ''' <summary>
            ''' Holds the node list given to the layer through MemberCopy when the layer is created,
            ''' so every layer uses the file's node numbering.
            ''' </summary>
            Public Vertices As New Polygon3d
            ''' <summary>
            ''' Zero-based indices into Vertices; each consecutive group of three forms one
            ''' triangle.
            ''' </summary>
            Public TriangleNodes As New List(Of Integer)
            ''' <summary>
            ''' Set to the last token of a face or facet line (the boundary marker); element files
            ''' leave it empty.
            ''' </summary>
            Public Name As String = ""
            Public Function BoundingBox() As BoundingBox3d
                Return New BoundingBox3d(Vertices)
            End Function
            ''' <summary>
            ''' Divides the smaller horizontal extent by the vertical extent, scales by 0.3 and
            ''' passes the result through nicenum, never returning less than 1. Example: extents
            ''' X=100, Y=200, Z=10 give 100 / 10 * 0.3 = 3 before nicenum.
            ''' </summary>
            Public Function DefaultScaleZ() As Integer
                Dim bb As Vector3d = BoundingBox().Delta
                Return Math.Max(CInt(Miscellaneous.nicenum(Math.Min(bb.X, bb.Y) / bb.Z * 0.3F, False)), 1)
            End Function
        End Class

#Region "Events"
        ''' <summary>
        ''' Raised with a percentage between the progStart and progEnd of the running reader. Read
        ''' splits the range 0–99 between its two file reads.
        ''' </summary>
        Public Event ImportProgress(ByVal percent As Integer)
        Public Event ImportComplete(ByVal success As Boolean)
#End Region

        ''' <summary>
        ''' Number of characters IsSupportedFormat reads from the start of a file.
        ''' </summary>
        Private Const FORMAT_LENGTH As Integer = 10

        ''' <summary>
        ''' Starts True and is set True again by the FileDate and Layers setters; only MarkAsSaved
        ''' clears it.
        ''' </summary>
        Private _notSaved As Boolean = True

        ''' <summary>
        ''' Polled by every read loop. Setting it from another thread stops the loop at the next
        ''' line, and the reader then empties the layers.
        ''' </summary>
        Private _abort As Boolean = False
        Private _fileDate As DateTime = DateTime.Now
        ''' <summary>
        ''' True when the node header declares three coordinate columns. It decides how many columns
        ''' each node line must have and whether Read opens the .face file or the .ele file.
        ''' </summary>
        Private _is3D As Boolean = False

        ''' <summary>
        ''' Nodes from the last node header read. Face and element readers pass this list to each
        ''' new layer, so a node file must be read before them.
        ''' </summary>
        Private _nodes As Polygon3d = Nothing
        Private _layers As New List(Of Layer)

        Public Sub New()
        End Sub

        ''' <summary>
        ''' The memory barriers stop a worker thread from reading a stale cached value, so a flag
        ''' set by another thread is seen by the read loops.
        ''' </summary>
        Public Property Abort() As Boolean
            Get
                Abort = _abort
                Thread.MemoryBarrier()
            End Get
            Set(ByVal Value As Boolean)
                Thread.MemoryBarrier()
                _abort = Value
            End Set
        End Property

        ''' <summary>
        ''' Read sets this to the source file's last write time, which also marks the object as
        ''' needing a save.
        ''' </summary>
        Public Property FileDate() As DateTime
            Get
                Return _fileDate
            End Get
            Set(ByVal Value As DateTime)
                _fileDate = Value
                _notSaved = True
            End Set
        End Property

        Public ReadOnly Property Is3D() As Boolean
            Get
                Return _is3D
            End Get
        End Property

        ''' <summary>
        ''' Replacing the list marks the object unsaved. Changing the returned list in place does
        ''' not.
        ''' </summary>
        Public Property Layers() As List(Of Layer)
            Get
                Return _layers
            End Get
            Set(value As List(Of Layer))
                _layers = value
                _notSaved = True
            End Set
        End Property

        Public Function NeedsSaving() As Boolean
            NeedsSaving = _notSaved
        End Function
        Protected Sub MarkAsSaved()
            _notSaved = False
        End Sub

        ''' <summary>
        ''' Builds fresh layer objects: each gets a Polygon3d constructed from the source vertices
        ''' and its own new index list, so adding triangles to one object's layers does not touch
        ''' the other's lists. _nodes and _notSaved are left unchanged.
        ''' </summary>
        Protected Sub MemberCopy(ByVal obj As Object)
            Dim Source As ImportTetgenFile = DirectCast(obj, ImportTetgenFile)
            _abort = Source._abort
            _fileDate = Source._fileDate
            _is3D = Source._is3D

            ' A null source list leaves this object's list null too; Validate replaces a null list
            ' with an empty one.
            _layers = Nothing
            If Not (Source._layers Is Nothing) Then
                _layers = New List(Of Layer)
                For Each sourceLayer As Layer In Source._layers
                    Dim newlayer As New Layer
                    newlayer.Vertices = New Polygon3d(sourceLayer.Vertices)
                    For Each index As Integer In sourceLayer.TriangleNodes
                        newlayer.TriangleNodes.Add(index)
                    Next
                    newlayer.Name = sourceLayer.Name
                    _layers.Add(newlayer)
                Next
            End If
        End Sub

        ''' <summary>
        ''' Makes sure _layers is not null and has each layer validate its vertices. Every reader
        ''' calls it last, including after an abort has emptied the layers.
        ''' </summary>
        Public Sub Validate()
            If _layers Is Nothing Then
                _layers = New List(Of Layer)
            Else
                For Each currentLayer As Layer In _layers
                    currentLayer.Vertices.Validate()
                Next
            End If
        End Sub

        ''' <summary>
        ''' Returns INVALID for a missing file and VALID_SUPPORTED for any existing file whose first
        ''' characters can be read, whatever they contain. I/O errors are rethrown; any other
        ''' exception gives CANNOT_DETERMINE.
        ''' </summary>
        Public Shared Function IsSupportedFormat(filename As String) As FILE_FORMAT
            Dim charArray(0 To FORMAT_LENGTH) As Char
            Dim charstr As String = ""
            Dim fsLas As System.IO.StreamReader = Nothing
            Try
                ' Set before the file check so an exception caught below still has a defined
                ' result.
                IsSupportedFormat = FILE_FORMAT.CANNOT_DETERMINE
                If System.IO.File.Exists(filename) Then
                    fsLas = New System.IO.StreamReader(filename)
                    Dim numChars As Integer = fsLas.Read(charArray, 0, FORMAT_LENGTH)
                    For i As Integer = 0 To numChars - 1
                        charstr &= charArray(i)
                    Next
                    IsSupportedFormat = FILE_FORMAT.VALID_SUPPORTED
                Else
                    IsSupportedFormat = FILE_FORMAT.INVALID
                End If
            Catch eIO As System.IO.IOException
                Throw
            Catch e As Exception
                IsSupportedFormat = FILE_FORMAT.CANNOT_DETERMINE
            Finally
                If Not fsLas Is Nothing Then
                    fsLas.Close()
                End If
            End Try
        End Function

        ''' <summary>
        ''' Empties only the layer list; _nodes keeps its points until the next node header replaces
        ''' it.
        ''' </summary>
        Public Sub Clear()
            _layers.Clear()
        End Sub

        ''' <summary>
        ''' Caps a capacity taken from a header count at the file size in bytes, because each item
        ''' takes at least one byte of text. Example: count 1,000,000, perItem 3, available 500
        ''' gives 500 * 3 = 1500. A negative count gives 0, and the product is held at
        ''' Integer.MaxValue.
        ''' </summary>
        Private Shared Function BoundedCapacity(ByVal count As Integer, ByVal perItem As Integer, ByVal available As Long) As Integer
            Dim items As Long = Math.Max(0L, Math.Min(CLng(count), available))
            Return CInt(Math.Min(items * perItem, CLng(Integer.MaxValue)))
        End Function
        ''' <summary>
        ''' Any exception from a reader still runs the Finally block, which restores the culture and
        ''' raises ImportComplete(False) before the exception leaves this method.
        ''' </summary>
        Public Sub Read(ByVal filename As String)
            Dim originalCulture As Globalization.CultureInfo = Nothing
            Dim newCulture As Globalization.CultureInfo
            Dim success As Boolean = False

            Try
                Abort = False
                RaiseEvent ImportProgress(0)
                ' A fresh NumberFormatInfo uses invariant formatting, so Double.TryParse and CInt
                ' expect "." as the decimal separator whatever the user's locale is.
                originalCulture = Globalization.CultureInfo.CurrentCulture
                newCulture = Thread.CurrentThread.CurrentCulture.Clone
                newCulture.NumberFormat = New Globalization.NumberFormatInfo
                Thread.CurrentThread.CurrentCulture = newCulture

                Clear()
                ' The companion file name swaps the last four characters, so "mesh.node" becomes
                ' "mesh.face" or "mesh.ele". The node read gets progress 0–49 and the second file
                ' 50–99. Names with any other ending load nothing.
                If filename.EndsWith(".node") Then
                    ' Must come first: it sets _is3D and _nodes, which the branch below and the
                    ' face or element reader both use.
                    ReadNodeFile(New StreamReader(filename), System.IO.File.GetLastWriteTime(filename), 0, 49)
                    If Abort Then
                    ElseIf _is3D Then
                        ReadFaceFile(New StreamReader(filename.Substring(0, filename.Length - 4) & "face"), 50, 99)
                    Else
                        ReadElementFile(New StreamReader(filename.Substring(0, filename.Length - 4) & "ele"), 50, 99)
                    End If
                ElseIf filename.EndsWith(".smesh") Then
                    ReadSMeshFile(New StreamReader(filename), System.IO.File.GetLastWriteTime(filename), 0, 99)
                End If

                ' Each reader resets Abort on entry, so this sees only an abort raised during the
                ' last file read.
                If Abort Then Clear()

                Validate()
                ' Reached only when no exception was thrown, so a thrown parse error leaves
                ' success False.
                success = Not Abort
            Finally
                If Not originalCulture Is Nothing Then
                    Thread.CurrentThread.CurrentCulture = originalCulture
                End If
                ' Raised from Finally so listeners hear of every exit, including a thrown parse
                ' error. The flag is True only when the read ended without an exception or abort.
                RaiseEvent ImportComplete(success)
            End Try
        End Sub

        ''' <param name="progStart">the starting percentage</param>
        ''' <param name="progEnd">the ending percentage</param>
        Private Sub ReadNodeFile(ByVal sr As StreamReader, ByVal lastWriteDate As DateTime, ByVal progStart As Integer, ByVal progEnd As Integer)
            ' Abort is reset here, so an abort requested before Read starts has no effect.
            Try
                Abort = False
                Me.FileDate = lastWriteDate


                RaiseEvent ImportProgress(progStart)

                ' Total bytes in the file, used both as the denominator for progress and as the
                ' bound passed to BoundedCapacity.
                Dim length As Long = sr.BaseStream.Length
                Dim lastSignal As DateTime = DateTime.Now
                Dim lastPercent As Integer = 0

                Dim numNodes As Integer = 0
                ' An empty file skips the header, leaving numNodes at 0 so the loop below reads
                ' nothing and _nodes keeps its earlier value.
                If Not Abort AndAlso Not sr.EndOfStream Then

                    ' The division yields a Double that is rounded to Integer. Example: range 0–49
                    ' at byte 5000 of 10000 gives 24.5, rounded to 24. StreamReader reads ahead in
                    ' blocks, so Position and the percentage advance in jumps.
                    Dim curPercent As Integer = (progEnd - progStart) * sr.BaseStream.Position / length
                    If lastPercent = curPercent AndAlso DateTime.Now.Subtract(lastSignal).TotalMilliseconds <= 500 Then
                    Else
                        lastSignal = DateTime.Now
                        lastPercent = curPercent
                        RaiseEvent ImportProgress(lastPercent + progStart)
                    End If

                    Dim delimiters() As String = {" "}

                    ' Skips lines starting with "#". If the stream ends while skipping, the last
                    ' comment line is kept and then fails the header parse.
                    Dim temp As String = Trim(sr.ReadLine)
                    While temp.StartsWith("#") AndAlso Not sr.EndOfStream
                        temp = Trim(sr.ReadLine)
                    End While
                    Dim strs() As String = temp.Split(delimiters, StringSplitOptions.RemoveEmptyEntries)
                    ' First header token is the node count; the list's starting capacity comes
                    ' from BoundedCapacity.
                    If strs.Length > 0 AndAlso Integer.TryParse(Trim(strs(0)), numNodes) Then
                        _nodes = New Polygon3d(BoundedCapacity(numNodes, 1, length))
                    Else
                        Throw New InvalidDataException("Invalid file format")
                    End If
                    Dim numCols As Integer = 0
                    ' Second header token is the dimension. Any value other than 3 is treated as
                    ' 2D, and Z is left as the Vector3d default.
                    If strs.Length > 1 AndAlso Integer.TryParse(Trim(strs(1)), numCols) Then
                        _is3D = (numCols = 3)
                    Else
                        Throw New InvalidDataException("Invalid file format")
                    End If
                End If

                Dim numRead As Integer = 0
                ' Stops after numNodes points, at end of file, or on abort, whichever comes first;
                ' nothing checks that the declared count was reached.
                While Not Abort AndAlso Not sr.EndOfStream AndAlso numRead < numNodes
                    Dim curPercent As Integer = (progEnd - progStart) * sr.BaseStream.Position / length
                    If lastPercent = curPercent AndAlso DateTime.Now.Subtract(lastSignal).TotalMilliseconds <= 500 Then
                    Else
                        lastSignal = DateTime.Now
                        lastPercent = curPercent
                        RaiseEvent ImportProgress(lastPercent + progStart)
                    End If

                    Dim delimiters() As String = {" "}
                    Dim temp As String = Trim(sr.ReadLine)
                    While temp.StartsWith("#") AndAlso Not sr.EndOfStream
                        temp = Trim(sr.ReadLine)
                    End While
                    Dim strs() As String = temp.Split(delimiters, StringSplitOptions.RemoveEmptyEntries)
                    ' A node line is index, X, Y and, in 3D, Z. Extra columns such as attributes
                    ' or markers are ignored, and the leading index is not checked, so nodes are
                    ' stored in file order.
                    If (_is3D AndAlso strs.Length < 4) OrElse (Not _is3D AndAlso strs.Length < 3) Then
                        Throw New InvalidDataException("File does not contain the correct number of columns")
                    End If
                    ' Only a trailing comment line at end of file reaches here with a "#" token;
                    ' it is neither stored nor counted.
                    If Not strs(0).StartsWith("#") Then
                        Dim v As New Vector3d
                        If Not Double.TryParse(strs(1), v.X) OrElse Not Double.TryParse(strs(2), v.Y) Then Throw New InvalidDataException("Invalid data format")
                        If _is3D Then
                            If Not Double.TryParse(strs(3), v.Z) Then Throw New InvalidDataException("Invalid data format")
                        End If

                        _nodes.Add(v)
                        numRead += 1
                    End If
                End While
                ' Clears only the layers, which are still empty at this point; points already
                ' added to _nodes remain.
                If Abort Then Clear()

                Validate()
            Finally
                If Not sr Is Nothing Then sr.Close()
                RaiseEvent ImportProgress(progEnd)
            End Try
        End Sub
        ''' <param name="progStart">the starting percentage</param>
        ''' <param name="progEnd">the ending percentage</param>
        Private Sub ReadElementFile(ByVal sr As StreamReader, ByVal progStart As Integer, ByVal progEnd As Integer)
            ' Reads a .ele file into one layer. Triangles are copied as they are, and four-node
            ' tetrahedra are split into their four faces.
            Try
                Abort = False

                RaiseEvent ImportProgress(progStart)

                Dim length As Long = sr.BaseStream.Length
                Dim lastSignal As DateTime = DateTime.Now
                Dim lastPercent As Integer = 0

                ' Header tokens are the element count and the number of nodes per element; any
                ' further header tokens are ignored.
                Dim numElems As Integer = 0
                Dim nodesPerElement As Integer = 0
                If Not Abort AndAlso Not sr.EndOfStream Then
                    Dim curPercent As Integer = (progEnd - progStart) * sr.BaseStream.Position / length
                    If lastPercent = curPercent AndAlso DateTime.Now.Subtract(lastSignal).TotalMilliseconds <= 500 Then
                    Else
                        lastSignal = DateTime.Now
                        lastPercent = curPercent
                        RaiseEvent ImportProgress(lastPercent + progStart)
                    End If

                    Dim delimiters() As String = {" "}
                    Dim temp As String = Trim(sr.ReadLine)
                    While temp.StartsWith("#") AndAlso Not sr.EndOfStream
                        temp = Trim(sr.ReadLine)
                    End While
                    Dim strs() As String = temp.Split(delimiters, StringSplitOptions.RemoveEmptyEntries)
                    If strs.Length <= 0 OrElse Not Integer.TryParse(Trim(strs(0)), numElems) Then
                        Throw New InvalidDataException("Invalid file format")
                    End If
                    ' The layer is created from the header, so a file with a header but no
                    ' elements still yields one empty layer.
                    If strs.Length > 1 AndAlso Integer.TryParse(Trim(strs(1)), nodesPerElement) Then
                        _layers.Add(New Layer)
                        _layers(_layers.Count - 1).Vertices.MemberCopy(_nodes)
                        ' Reserves 3 indices per triangle, or 12 per tetrahedron (four faces of
                        ' three).
                        _layers(_layers.Count - 1).TriangleNodes.Capacity = BoundedCapacity(numElems, CInt(IIf(nodesPerElement = 3, 3, 12)), length)
                    Else
                        Throw New InvalidDataException("Invalid file format")
                    End If
                End If

                Dim numRead As Integer = 0
                ' Indices are converted with CInt, so a non-numeric index raises a cast exception
                ' rather than InvalidDataException.
                While Not Abort AndAlso Not sr.EndOfStream AndAlso numRead < numElems
                    Dim curPercent As Integer = (progEnd - progStart) * sr.BaseStream.Position / length
                    If lastPercent = curPercent AndAlso DateTime.Now.Subtract(lastSignal).TotalMilliseconds <= 500 Then
                    Else
                        lastSignal = DateTime.Now
                        lastPercent = curPercent
                        RaiseEvent ImportProgress(lastPercent + progStart)
                    End If

                    Dim delimiters() As String = {" "}
                    Dim temp As String = Trim(sr.ReadLine)
                    While temp.StartsWith("#") AndAlso Not sr.EndOfStream
                        temp = Trim(sr.ReadLine)
                    End While
                    Dim strs() As String = temp.Split(delimiters, StringSplitOptions.RemoveEmptyEntries)
                    ' Needs the element index plus nodesPerElement node indices; extra attribute
                    ' columns are ignored.
                    If strs.Length < 1 + nodesPerElement Then
                        Throw New InvalidDataException("File does not contain the correct number of columns")
                    End If

                    If Not strs(0).StartsWith("#") Then
                        ' File indices are treated as one-based, so each is reduced by 1 to index
                        ' Vertices.
                        If nodesPerElement = 3 Then
                            _layers(_layers.Count - 1).TriangleNodes.AddRange({CInt(strs(1)) - 1, CInt(strs(2)) - 1, CInt(strs(3)) - 1})
                        ElseIf nodesPerElement = 4 Then
                            'break apart into 4 triangles
                            _layers(_layers.Count - 1).TriangleNodes.AddRange({CInt(strs(1)) - 1, CInt(strs(2)) - 1, CInt(strs(3)) - 1})
                            ' Together with the triangle above and the two below, this lists every
                            ' three-node subset of the tetrahedron. Example: "7 1 2 3 4" gives
                            ' (0,1,2), (0,1,3), (0,2,3) and (1,2,3).
                            _layers(_layers.Count - 1).TriangleNodes.AddRange({CInt(strs(1)) - 1, CInt(strs(2)) - 1, CInt(strs(4)) - 1})
                            _layers(_layers.Count - 1).TriangleNodes.AddRange({CInt(strs(1)) - 1, CInt(strs(3)) - 1, CInt(strs(4)) - 1})
                            _layers(_layers.Count - 1).TriangleNodes.AddRange({CInt(strs(2)) - 1, CInt(strs(3)) - 1, CInt(strs(4)) - 1})
                        Else
                            Throw New InvalidDataException("Unsupported element length, must be 3 or 4")
                        End If

                        numRead += 1
                    End If
                End While
                If Abort Then Clear()

                Validate()
            Finally
                If Not sr Is Nothing Then sr.Close()
                RaiseEvent ImportProgress(progEnd)
            End Try
        End Sub
        ''' <summary>
        ''' Reads a .face file. Each triangle goes to the layer named after its boundary marker (the
        ''' last token), and a new layer is created the first time a marker appears.
        ''' </summary>
        Private Sub ReadFaceFile(ByVal sr As StreamReader,
                                 ByVal progStart As Integer, ByVal progEnd As Integer)
            Try
                Abort = False

                RaiseEvent ImportProgress(progStart)

                Dim length As Long = sr.BaseStream.Length
                Dim lastSignal As DateTime = DateTime.Now
                Dim lastPercent As Integer = 0

                Dim numFaces As Integer = 0
                If Not Abort AndAlso Not sr.EndOfStream Then
                    Dim curPercent As Integer = (progEnd - progStart) * sr.BaseStream.Position / length
                    If lastPercent = curPercent AndAlso DateTime.Now.Subtract(lastSignal).TotalMilliseconds <= 500 Then
                    Else
                        lastSignal = DateTime.Now
                        lastPercent = curPercent
                        RaiseEvent ImportProgress(lastPercent + progStart)
                    End If

                    Dim delimiters() As String = {" "}
                    Dim temp As String = Trim(sr.ReadLine)
                    While temp.StartsWith("#") AndAlso Not sr.EndOfStream
                        temp = Trim(sr.ReadLine)
                    End While
                    Dim strs() As String = temp.Split(delimiters, StringSplitOptions.RemoveEmptyEntries)
                    ' Only the face count is read from the header. The first layer is created here
                    ' unnamed and gets its name from the first face.
                    If strs.Length > 0 AndAlso Integer.TryParse(Trim(strs(0)), numFaces) Then
                        _layers.Add(New Layer)
                        _layers(_layers.Count - 1).Vertices.MemberCopy(_nodes)
                        _layers(_layers.Count - 1).TriangleNodes.Capacity = BoundedCapacity(numFaces, 3, length)
                    Else
                        Throw New InvalidDataException("Invalid file format")
                    End If
                End If

                Dim numRead As Integer = 0
                ' numRead counts faces, not lines, so comment lines do not use up the declared
                ' count.
                While Not Abort AndAlso Not sr.EndOfStream AndAlso numRead < numFaces
                    Dim curPercent As Integer = (progEnd - progStart) * sr.BaseStream.Position / length
                    If lastPercent = curPercent AndAlso DateTime.Now.Subtract(lastSignal).TotalMilliseconds <= 500 Then
                    Else
                        lastSignal = DateTime.Now
                        lastPercent = curPercent
                        RaiseEvent ImportProgress(lastPercent + progStart)
                    End If

                    'it appears tetgen reads in as CCW but outputs face files as CW, even though the face file is marked as CCW
                    'Even tetgen readers that read the tetgen face file, say the orientation is CW.
                    Dim delimiters() As String = {" "}
                    Dim temp As String = Trim(sr.ReadLine)
                    While temp.StartsWith("#") AndAlso Not sr.EndOfStream
                        temp = Trim(sr.ReadLine)
                    End While
                    Dim strs() As String = temp.Split(delimiters, StringSplitOptions.RemoveEmptyEntries)
                    ' A face line needs at least index, three node indices and a marker, which is
                    ' five tokens.
                    If strs.Length < 5 Then
                        Throw New InvalidDataException("File does not contain the correct number of columns")
                    End If

                    If Not strs(0).StartsWith("#") Then
                        ' Searches by name before the first face names the header layer. Marker
                        ' tokens are never empty, so the unnamed header layer cannot match.
                        Dim foundIndex As Integer = -1
                        For i As Integer = 0 To _layers.Count - 1
                            If _layers(i).Name = strs(strs.Length - 1) Then foundIndex = i
                        Next
                        ' The first face always goes to the header layer; it takes that face's
                        ' marker as its name.
                        If numRead = 0 Then
                            _layers(_layers.Count - 1).Name = strs(strs.Length - 1)
                            foundIndex = _layers.Count - 1
                        ElseIf foundIndex = -1 Then
                            _layers.Add(New Layer)
                            _layers(_layers.Count - 1).Name = strs(strs.Length - 1)
                            _layers(_layers.Count - 1).Vertices.MemberCopy(_nodes)
                            ' Reserves room for the remaining faces. Example: numFaces 10 with
                            ' numRead 4 gives 7 faces, that is 21 indices.
                            _layers(_layers.Count - 1).TriangleNodes.Capacity = BoundedCapacity(numFaces - numRead + 1, 3, length)
                            foundIndex = _layers.Count - 1
                        End If

                        ' Adds one triangle with one-based file indices converted to zero-based;
                        ' the face's own index in the first column is not used.
                        _layers(foundIndex).TriangleNodes.AddRange({CInt(strs(1)) - 1, CInt(strs(2)) - 1, CInt(strs(3)) - 1})

                        numRead += 1
                    End If
                End While
                If Abort Then Clear()

                Validate()
            Finally
                If Not sr Is Nothing Then sr.Close()
                RaiseEvent ImportProgress(progEnd)
            End Try
        End Sub

        ''' <summary>
        ''' Reads a single .smesh file holding nodes and then facets, with the whole 0–99 progress
        ''' range. Facets are grouped into named layers as in ReadFaceFile, and each facet with more
        ''' than three vertices is split into a fan of triangles.
        ''' </summary>
        Private Sub ReadSMeshFile(ByVal sr As StreamReader, ByVal lastWriteDate As DateTime, ByVal progStart As Integer, ByVal progEnd As Integer)
            Try
                Abort = False
                Me.FileDate = lastWriteDate

                RaiseEvent ImportProgress(progStart)

                Dim length As Long = sr.BaseStream.Length
                Dim lastSignal As DateTime = DateTime.Now
                Dim lastPercent As Integer = 0

                'read the nodes up front
                Dim numNodes As Integer = 0
                ' Node parsing below repeats ReadNodeFile, so the node header, _is3D and _nodes
                ' follow the same rules.
                Dim numCols As Integer = 0
                Dim numRead As Integer, numFaces As Integer
                If Not Abort AndAlso Not sr.EndOfStream Then

                    Dim curPercent As Integer = (progEnd - progStart) * sr.BaseStream.Position / length
                    If lastPercent = curPercent AndAlso DateTime.Now.Subtract(lastSignal).TotalMilliseconds <= 500 Then
                    Else
                        lastSignal = DateTime.Now
                        lastPercent = curPercent
                        RaiseEvent ImportProgress(lastPercent + progStart)
                    End If

                    Dim delimiters() As String = {" "}

                    Dim temp As String = Trim(sr.ReadLine)
                    While temp.StartsWith("#") AndAlso Not sr.EndOfStream
                        temp = Trim(sr.ReadLine)
                    End While
                    Dim strs() As String = temp.Split(delimiters, StringSplitOptions.RemoveEmptyEntries)
                    If strs.Length > 0 AndAlso Integer.TryParse(Trim(strs(0)), numNodes) Then
                        ' Replaces _nodes, so layers built later in this read use these points.
                        _nodes = New Polygon3d(BoundedCapacity(numNodes, 1, length))
                    Else
                        Throw New InvalidDataException("Invalid file format")
                    End If
                    If strs.Length > 1 AndAlso Integer.TryParse(Trim(strs(1)), numCols) Then
                        _is3D = (numCols = 3)
                    Else
                        Throw New InvalidDataException("Invalid file format")
                    End If
                End If

                numRead = 0
                While Not Abort AndAlso Not sr.EndOfStream AndAlso numRead < numNodes
                    Dim curPercent As Integer = (progEnd - progStart) * sr.BaseStream.Position / length
                    If lastPercent = curPercent AndAlso DateTime.Now.Subtract(lastSignal).TotalMilliseconds <= 500 Then
                    Else
                        lastSignal = DateTime.Now
                        lastPercent = curPercent
                        RaiseEvent ImportProgress(lastPercent + progStart)
                    End If

                    Dim delimiters() As String = {" "}
                    Dim temp As String = Trim(sr.ReadLine)
                    While temp.StartsWith("#") AndAlso Not sr.EndOfStream
                        temp = Trim(sr.ReadLine)
                    End While
                    Dim strs() As String = temp.Split(delimiters, StringSplitOptions.RemoveEmptyEntries)
                    If (_is3D AndAlso strs.Length < 4) OrElse (Not _is3D AndAlso strs.Length < 3) Then
                        Throw New InvalidDataException("File does not contain the correct number of columns")
                    End If
                    If Not strs(0).StartsWith("#") Then
                        Dim v As New Vector3d
                        If Not Double.TryParse(strs(1), v.X) OrElse Not Double.TryParse(strs(2), v.Y) Then Throw New InvalidDataException("Invalid data format")
                        If _is3D Then
                            If Not Double.TryParse(strs(3), v.Z) Then Throw New InvalidDataException("Invalid data format")
                        End If

                        _nodes.Add(v)
                        numRead += 1
                    End If
                End While

                'now read the faces
                numFaces = 0
                ' Facet section header. If the nodes ran to end of file, no layer is created and
                ' the layers stay empty.
                If Not Abort AndAlso Not sr.EndOfStream Then
                    'read the number of faces
                    Dim curPercent As Integer = (progEnd - progStart) * sr.BaseStream.Position / length
                    If lastPercent = curPercent AndAlso DateTime.Now.Subtract(lastSignal).TotalMilliseconds <= 500 Then
                    Else
                        lastSignal = DateTime.Now
                        lastPercent = curPercent
                        RaiseEvent ImportProgress(lastPercent + progStart)
                    End If

                    Dim delimiters() As String = {" "}
                    Dim temp As String = Trim(sr.ReadLine)
                    While temp.StartsWith("#") AndAlso Not sr.EndOfStream
                        temp = Trim(sr.ReadLine)
                    End While
                    Dim strs() As String = temp.Split(delimiters, StringSplitOptions.RemoveEmptyEntries)
                    ' Only the first token, the facet count, is read; the layer created here is
                    ' named by the first facet.
                    If strs.Length > 0 AndAlso Integer.TryParse(Trim(strs(0)), numFaces) Then
                        _layers.Add(New Layer)
                        _layers(_layers.Count - 1).Vertices.MemberCopy(_nodes)
                        _layers(_layers.Count - 1).TriangleNodes.Capacity = BoundedCapacity(numFaces, 3, length)
                    Else
                        Throw New InvalidDataException("Invalid file format")
                    End If
                End If

                numRead = 0
                ' Stops after numFaces facets, so lines after the facet list are not read.
                While Not Abort AndAlso Not sr.EndOfStream AndAlso numRead < numFaces
                    Dim curPercent As Integer = (progEnd - progStart) * sr.BaseStream.Position / length
                    If lastPercent = curPercent AndAlso DateTime.Now.Subtract(lastSignal).TotalMilliseconds <= 500 Then
                    Else
                        lastSignal = DateTime.Now
                        lastPercent = curPercent
                        RaiseEvent ImportProgress(lastPercent + progStart)
                    End If

                    'it appears tetgen reads in as CCW but outputs face files as CW, even though the face file is marked as CCW
                    'Even tetgen readers that read the tetgen face file, say the orientation is CW.
                    Dim delimiters() As String = {" "}
                    Dim temp As String = Trim(sr.ReadLine)
                    While temp.StartsWith("#") AndAlso Not sr.EndOfStream
                        temp = Trim(sr.ReadLine)
                    End While
                    Dim strs() As String = temp.Split(delimiters, StringSplitOptions.RemoveEmptyEntries)
                    ' Runs before the continuation check below, so a facet's first line must
                    ' already hold at least five tokens.
                    If strs.Length < 5 Then
                        Throw New InvalidDataException("File does not contain the correct number of columns")
                    End If

                    If Not strs(0).StartsWith("#") Then
                        ' The first token is the facet's vertex count. When this line holds fewer
                        ' indices than that, the tokens of the next non-comment line are appended, so a
                        ' facet may continue onto one more line. The layer name is then taken from
                        ' the last token of the joined list.
                        If CInt(strs(0)) >= strs.Length AndAlso Not sr.EndOfStream Then
                            ' count is the number of tokens on the first line; the next line's
                            ' tokens are copied in after them.
                            Dim count As Integer = strs.Length
                            Dim temp2 As String = Trim(sr.ReadLine)
                            While temp2.StartsWith("#") AndAlso Not sr.EndOfStream
                                temp2 = Trim(sr.ReadLine)
                            End While
                            Dim strs2() As String = temp2.Split(delimiters, StringSplitOptions.RemoveEmptyEntries)
                            ' Grows strs so the second line's tokens can be placed after the first
                            ' line's at position count.
                            Array.Resize(strs, strs.Length + strs2.Length)
                            Array.ConstrainedCopy(strs2, 0, strs, count, strs2.Length)
                        End If
                        ' Layer lookup by the last token, the same as in ReadFaceFile.
                        Dim foundIndex As Integer = -1
                        For i As Integer = 0 To _layers.Count - 1
                            If _layers(i).Name = strs(strs.Length - 1) Then foundIndex = i
                        Next
                        ' As in ReadFaceFile, the first facet names the layer made from the
                        ' header.
                        If numRead = 0 Then
                            _layers(_layers.Count - 1).Name = strs(strs.Length - 1)
                            foundIndex = _layers.Count - 1
                        ElseIf foundIndex = -1 Then
                            _layers.Add(New Layer)
                            _layers(_layers.Count - 1).Name = strs(strs.Length - 1)
                            _layers(_layers.Count - 1).Vertices.MemberCopy(_nodes)
                            ' Reserves room for the remaining facets at three indices each; a
                            ' facet fanned into several triangles may grow the list past this.
                            _layers(_layers.Count - 1).TriangleNodes.Capacity = BoundedCapacity(numFaces - numRead + 1, 3, length)
                            foundIndex = _layers.Count - 1
                        End If

                        ' Fans the polygon from its first vertex: n vertices give n−2 triangles.
                        ' Example: "4 1 2 3 4 5" (the last token being the marker) gives (0,1,2)
                        ' and (0,2,3).
                        For i As Integer = 0 To CInt(strs(0)) - 3
                            _layers(foundIndex).TriangleNodes.AddRange({CInt(strs(1)) - 1, CInt(strs(i + 2)) - 1, CInt(strs(i + 3)) - 1})
                        Next
                        numRead += 1
                    End If
                End While

                ' On abort the layers are emptied; the points already read stay in _nodes.
                If Abort Then Clear()

                Validate()
            Finally
                If Not sr Is Nothing Then sr.Close()
                RaiseEvent ImportProgress(progEnd)
            End Try
        End Sub

    End Class

End Namespace
