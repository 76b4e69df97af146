' Reads Wavefront OBJ text into named layers, each holding a vertex list and a flat list of
' triangle vertex indices. Read drives the work: it switches the thread's number format, clears
' state with ImportBegin and feeds each line to ImportOneLine, raising throttled progress events
' and polling Abort. It then calls ImportEnd to compact every layer's vertices and renumber its
' triangles, and raises ImportComplete with the outcome. During the line pass every "v" line goes
' into one shared _vertices list that each new layer references, and "f" lines are fan-split into
' triangles appended to every layer named by the latest "g" line.
Imports System.IO
Imports System.Threading

Imports SYMENIA.CalroTec.Geometry
Imports SYMENIA.CalroTec.Algorithms

Namespace CalroTec.Importers
  <Serializable()> _
  Public Class ImportLightwaveOBJFile

    ''' <summary>
    ''' One named part of the mesh; TriangleNodes index into this layer's own Vertices once
    ''' ImportEnd has run.
    ''' </summary>
    <Serializable()> _
    Public Class Layer
      Public Vertices As New Polygon3d
      ''' <summary>
      ''' Read as consecutive triples, one triangle per three entries, holding zero-based vertex
      ''' numbers.
      ''' </summary>
      Public TriangleNodes As New List(Of Integer)
      Public Name As String = ""

      Public Function BoundingBox() As BoundingBox3d
        Return New BoundingBox3d(Vertices)
      End Function

      ''' <summary>
      ''' Feeds the ratio of the smaller horizontal extent to the height, times 0.3, through nicenum
      ''' and clamps the integer result to at least 1; for a 100 x 50 x 10 box the value passed in
      ''' is 50 / 10 * 0.3 = 1.5.
      ''' </summary>
      Public Function DefaultScaleZ() As Integer
        Dim bbDelta As Vector3d = BoundingBox().Delta
        Return Math.Max(CInt(Miscellaneous.nicenum(Math.Min(bbDelta.X, bbDelta.Y) / bbDelta.Z * 0.3!, False)), 1)
      End Function
    End Class

    Public Event ImportProgress(ByVal percent As Integer)
    Public Event ImportComplete(ByVal success As Boolean)

    Private _notSaved As Boolean = True
    ''' <summary>
    ''' True when any layer's vertex list reports unsaved changes, or when FileDate or Layers was
    ''' assigned after the last MarkAsSaved.
    ''' </summary>
    Public Function NeedsSaving() As Boolean
      For Each oneLayer As Layer In _layers
        If oneLayer.Vertices.NeedsSaving Then
          Return True
        End If
      Next
      Return _notSaved
    End Function

    Protected Sub MarkAsSaved()
      For Each oneLayer As Layer In _layers
        oneLayer.Vertices.MarkAsSaved()
      Next
      _notSaved = False
    End Sub

    Private _abort As Boolean = False
    ''' <summary>
    ''' The barriers let another thread set this flag while Read runs; the loop in Read checks it
    ''' before each line.
    ''' </summary>
    Public Property Abort() As Boolean
      Get
        Dim localAbort As Boolean = _abort
        Thread.MemoryBarrier()
        Return localAbort
      End Get
      Set(ByVal value As Boolean)
        Thread.MemoryBarrier()
        _abort = value
      End Set
    End Property

    Private _fileDate As Date = Date.Now
    Public Property FileDate() As Date
      Get
        Return _fileDate
      End Get
      Set(ByVal value As Date)
        _fileDate = value
        _notSaved = True
      End Set
    End Property

    Private _layers As New List(Of Layer)
    Public Property Layers() As List(Of Layer)
      Get
        Return _layers
      End Get
      Set(ByVal value As List(Of Layer))
        _layers = value
        _notSaved = True
      End Set
    End Property

    ''' <summary>
    ''' Copies the abort flag and file date but not the save flag or the import-time _activeLayers
    ''' and _vertices. Triangle lists are rebuilt item by item, so editing the copy's lists leaves
    ''' the source's alone.
    ''' </summary>
    Protected Sub MemberCopy(ByVal obj As Object)
      Dim copyTarget As ImportLightwaveOBJFile = CType(obj, ImportLightwaveOBJFile)
      _abort = copyTarget._abort
      _fileDate = copyTarget._fileDate

      'Layers
      _layers = Nothing
      ' A source without a layer list leaves this object's list Nothing too, until Validate
      ' replaces it with an empty one.
      If copyTarget._layers IsNot Nothing Then
        _layers = New List(Of Layer)
        For Each sourceLayer As Layer In copyTarget._layers
          Dim newLayer As New Layer
          newLayer.Vertices = New Polygon3d(sourceLayer.Vertices)
          For Each node As Integer In sourceLayer.TriangleNodes
            newLayer.TriangleNodes.Add(node)
          Next
          newLayer.Name = sourceLayer.Name
          _layers.Add(newLayer)
        Next
      End If
    End Sub

    ''' <summary>
    ''' Called at the end of Read, so a layer list set to Nothing through Layers is turned back into
    ''' an empty list.
    ''' </summary>
    Public Sub Validate()
      If _layers Is Nothing Then
        _layers = New Generic.List(Of Layer)
      Else
        For Each oneLayer As Layer In _layers
          oneLayer.Vertices.Validate()
        Next
      End If
    End Sub

    ''' <summary>
    ''' A stream has no file date, so the import time is used as FileDate.
    ''' </summary>
    Public Sub Read(ByVal data As MemoryStream)
      Read(New StreamReader(data), Date.Now)
    End Sub

    Public Sub Read(ByVal filename As String)
      Read(New StreamReader(filename), File.GetLastWriteTime(filename))
    End Sub

    ''' <summary>
    ''' Shared by both public overloads; it closes the reader it is given, so callers must not reuse
    ''' it.
    ''' </summary>
    Private Sub Read(ByVal sr As StreamReader, ByVal lastWriteDate As Date)
      ' We need to set the culture back to what it was when we are done, otherwise the rest of this application
      ' won't work correctly.
      '
      Dim saveCultureInfo As Globalization.CultureInfo = Nothing
      Dim completed As Boolean = False
      Try
        Abort = False
        RaiseEvent ImportProgress(0)

        Dim fileLength As Long = sr.BaseStream.Length
        saveCultureInfo = Globalization.CultureInfo.CurrentCulture
        Dim cultInfo As Globalization.CultureInfo = CType(Thread.CurrentThread.CurrentCulture.Clone, Globalization.CultureInfo)
        cultInfo.NumberFormat = New System.Globalization.NumberFormatInfo ' Use US-ascii conventions for formating floats (period not comma, no thousands)
        System.Threading.Thread.CurrentThread.CurrentCulture = cultInfo

        ' Going through the property also sets _notSaved, so a freshly read file always reports
        ' that it needs saving.
        FileDate = lastWriteDate
        ImportBegin()

        Dim lastReport As Date = Date.Now
        Dim lastPercent As Integer = 0

        ' An empty stream ends the loop before the percent division runs, so a zero fileLength is
        ' never divided by.
        While Not Abort AndAlso Not sr.EndOfStream
          ' Report progress when the percentage changes, otherwise no more than twice/second
          Dim percent As Integer = CInt(100 * sr.BaseStream.Position / fileLength)
          Dim reportNow As Boolean = True
          If lastPercent = percent Then
            Dim nowTime As Date = Date.Now
            Dim duration As TimeSpan = nowTime.Subtract(lastReport)
            If duration.TotalMilliseconds <= 500 Then
              reportNow = False
            End If
          End If
          If reportNow Then
            lastReport = Date.Now
            lastPercent = percent
            RaiseEvent ImportProgress(lastPercent)
          End If

          ' If a line throws, ImportEnd and the abort clearing are skipped, so _layers keeps
          ' whatever was read before that line, and ImportComplete reports False.
          ImportOneLine(sr.ReadLine)
        End While
        ImportEnd()

        ' ImportEnd has already compacted the partial data; ImportBegin then throws all of it
        ' away, so an aborted read ends with no layers.
        If Abort Then
          ImportBegin() ' Clear out partially imported data
        End If
        Validate()
        completed = True

      Finally
        If sr IsNot Nothing Then
          sr.Close()
        End If
        If saveCultureInfo IsNot Nothing Then
          Thread.CurrentThread.CurrentCulture = saveCultureInfo
        End If

        ' Raised from Finally, so it also fires when an exception propagates. success is False
        ' when the import was aborted or threw.
        RaiseEvent ImportComplete(completed AndAlso Not Abort)
      End Try
    End Sub

#Region "IMPORT"

    ''' <summary>
    ''' Indexes into _layers for the layers named by the latest "g" line; each face is appended to
    ''' every one of them.
    ''' </summary>
    Private _activeLayers() As Integer = Nothing
    ''' <summary>
    ''' Every "v" line of the whole file, in order; negative face indices are counted back from its
    ''' current length.
    ''' </summary>
    Private _vertices As New Polygon3d

    Private Sub ImportBegin()
      _activeLayers = Nothing
      _vertices.Clear()
      _layers.Clear()
    End Sub

    ''' <summary>
    ''' Keywords are matched on the first whitespace-separated field; any keyword not listed below
    ''' is ignored without error.
    ''' </summary>
    Private Sub ImportOneLine(ByVal strOneLine As String)
      strOneLine = Trim(strOneLine)
      If Not String.IsNullOrEmpty(strOneLine) AndAlso Not strOneLine.StartsWith("#") Then
        Dim separators() As String = {" ", vbTab}
        Dim fields() As String = strOneLine.Split(separators, StringSplitOptions.RemoveEmptyEntries)
        Select Case fields(0)
          Case "g"
            If fields.Length < 2 Then
              Throw New InvalidDataException("Group code is missing an identifier")
            End If
            ' Names are split from the rest of the line after the keyword, so "g a b" makes the
            ' following faces go to both layer a and layer b.
            Dim layerNames() As String = strOneLine.Substring(fields(0).Length).Split(separators, StringSplitOptions.RemoveEmptyEntries)
            Dim layerIndices As New List(Of Integer)
            ' A name already present reuses that layer's position; a name repeated on one line is
            ' listed twice, so its layer receives each face twice.
            For Each layerName As String In layerNames
              Dim foundLayer As Boolean = False
              Dim layerPos As Integer = -1
              For Each oneLayer As Layer In _layers
                layerPos += 1
                If oneLayer.Name = layerName Then
                  layerIndices.Add(layerPos)
                  foundLayer = True
                  Exit For
                End If
              Next
              If Not foundLayer Then
                AddLayer(layerName)
                layerIndices.Add(_layers.Count - 1)
              End If
            Next
            _activeLayers = layerIndices.ToArray
          Case "v"
            ' Fields past the Z coordinate are ignored; parsing uses the period-decimal number
            ' format installed by Read.
            If fields.Length < 4 Then
              Throw New InvalidDataException("Vertex data is missing")
            End If
            Dim newVertex As New Vector3d
            If Not Double.TryParse(fields(1), newVertex.X) Then
              Throw New InvalidDataException("Vertex X coordinate is invalid")
            End If
            If Not Double.TryParse(fields(2), newVertex.Y) Then
              Throw New InvalidDataException("Vertex Y coordinate is invalid")
            End If
            If Not Double.TryParse(fields(3), newVertex.Z) Then
              Throw New InvalidDataException("Vertex Z coordinate is invalid")
            End If
            _vertices.Add(newVertex)
          ' Texture and normal lines are accepted but their data is not kept.
          Case "vt", "vn"
          Case "f"
            If fields.Length < 4 Then
              ' name, 3 vertices are at least required to make a triangle
              Throw New InvalidDataException("Face data is missing")
            End If

            ' Fan triangulation: "f 1 2 3 4" gives vertexIndex 3 and 4, producing triangles
            ' (0,1,2) and (0,2,3) after the one-based numbers are shifted.
            For vertexIndex As Integer = 3 To fields.Length - 1
              ' A face before any "g" line creates a default layer; ReDim gives a one-element
              ' array whose value is 0, which points at that layer.
              If _layers.Count = 0 Then
                AddLayer("Layer 1")
                ReDim _activeLayers(0)
              End If

              For Each layerIndex As Integer In _activeLayers
                Dim targetLayer As Layer = _layers.Item(layerIndex)
                ' Fan triangulate all faces in the mesh
                targetLayer.TriangleNodes.Add(GetVertexNumber(fields(1)))
                targetLayer.TriangleNodes.Add(GetVertexNumber(fields(vertexIndex - 1)))
                targetLayer.TriangleNodes.Add(GetVertexNumber(fields(vertexIndex)))
              Next
            Next
        End Select
      End If
    End Sub

    ''' <summary>
    ''' Runs once after the line pass; for each layer it drops vertices that no triangle uses or
    ''' that lack valid coordinates, then renumbers the triangles to match.
    ''' </summary>
    Private Sub ImportEnd()
      For Each oneLayer As Layer In _layers
        ' Layers made by AddLayer all reference the same _vertices object; each gets a new
        ' Polygon3d before its vertices are cleared and refilled below.
        oneLayer.Vertices = New Polygon3d(oneLayer.Vertices) ' If NaNs exist in the source data (plot points) then we will end up with extra elements.

        ' Keys are every vertex number any triangle of this layer references, including numbers
        ' past the end of the list; each value starts at -1, meaning dropped.
        Dim usedVertexes As New SortedDictionary(Of Integer, Integer)
        For i As Integer = 0 To oneLayer.TriangleNodes.Count - 1
          If Not usedVertexes.ContainsKey(oneLayer.TriangleNodes.Item(i)) Then
            usedVertexes.Add(oneLayer.TriangleNodes.Item(i), -1)
          End If
        Next
        Dim usedVertexMask As New List(Of Boolean)(oneLayer.Vertices.Count)
        For i As Integer = 0 To oneLayer.Vertices.Count - 1
          usedVertexMask.Add(usedVertexes.ContainsKey(i) AndAlso oneLayer.Vertices(i).HasValidCoordinates)
        Next
        Dim newVertices As New Polygon3d
        Dim foundInvalidVertexses As Boolean = False
        Dim nextVertexNumber As Integer = 0
        Dim droppedVertices As Integer = 0
        ' With five vertices, references to 0, 2, 3 and 4 and vertex 3 invalid, the map becomes
        ' 0→0, 2→1, 4→2 and 3 stays -1, while vertex 1 is dropped as unused.
        For i As Integer = 0 To oneLayer.Vertices.Count - 1
          If usedVertexMask.Item(i) Then
            newVertices.Add(oneLayer.Vertices.Item(i))
            usedVertexes(i) = nextVertexNumber
            nextVertexNumber += 1
          Else
            ' Setting the flag for unused vertices too means that whenever any vertex is removed,
            ' the triangle list is rebuilt below with the new numbering.
            droppedVertices += 1
            foundInvalidVertexses = True
          End If
        Next

        oneLayer.Vertices.Clear()
        oneLayer.Vertices.AddRange(newVertices)

        ' Try to remove redundant trianglar elements
        Dim faceAdjacencyMap As New Algorithms.RemoveDuplicateLineSegments
        ' Triangles that reference a dropped vertex or collapse onto fewer than three vertices are
        ' skipped and force the rebuild below.
        For i As Integer = 0 To oneLayer.TriangleNodes.Count - 1 Step 3
          If IsTriangleValid(oneLayer.TriangleNodes, usedVertexes, i) Then
            Dim nodes() As Integer = GetTriangleNodes(oneLayer.TriangleNodes, usedVertexes, i)
            faceAdjacencyMap.AddNonDuplicateTriangleSegmentIndices(nodes(0), nodes(1), nodes(2), oneLayer.Vertices.Count)
          Else
            foundInvalidVertexses = True
          End If
        Next
        ' When nothing was dropped the map is the identity, so leaving TriangleNodes untouched
        ' keeps its old numbers valid; otherwise the list is rebuilt from the map.
        If foundInvalidVertexses OrElse faceAdjacencyMap.RetrieveTriangleSegmentsCount() * 3 < oneLayer.TriangleNodes.Count Then
          faceAdjacencyMap.RetrieveTriangleSegments(oneLayer.TriangleNodes, oneLayer.Vertices.Count)
        End If
      Next
    End Sub

    ''' <summary>
    ''' The new layer references the shared _vertices list rather than a copy, so vertices read
    ''' later still show up in it until ImportEnd separates them.
    ''' </summary>
    Private Sub AddLayer(ByVal name As String)
      _layers.Add(New Layer)
      Dim newLayer As Layer = _layers.Item(_layers.Count - 1)
      newLayer.Name = name
      newLayer.Vertices = _vertices
    End Sub

    ' Returns 0 based number
    Private Function GetVertexNumber(ByVal faceElement As String) As Integer
      Dim separators() As String = {"/"}
      ' Only the part before the first slash is used, so "7/3/2" and "7//2" both give vertex 7.
      Dim fields() As String = faceElement.Split(separators, StringSplitOptions.RemoveEmptyEntries)

      ' WaveFront .OBJ files are 1 based, but negative offsets relative to the current vertex count are used as well.
      Dim elementNumber As Integer = 0
      If Not Integer.TryParse(fields(0), elementNumber) Then
        Throw New InvalidDataException("Face element data is invalid (must be numeric)")
      End If
      ' Positive numbers are not range-checked here; a number past the final vertex count keeps
      ' the value -1 in ImportEnd, which then drops its triangle.
      If elementNumber > 0 Then
        Return elementNumber - 1
      ElseIf elementNumber = 0 Then
        Throw New InvalidDataException("Face element data is invalid (cannot be zero)")
      ElseIf _vertices.Count + elementNumber >= _vertices.Count OrElse _vertices.Count + elementNumber < 0 Then
        Throw New InvalidDataException("Face element data is invalid (out of range)")
      End If
      ' A negative number counts back from the vertices read so far: with 10 vertices, -1 gives 9,
      ' while -11 would give -1 and is rejected above.
      Return _vertices.Count + elementNumber
    End Function

#End Region


    ''' <summary>
    ''' Both map lookups rely on ImportEnd having put every referenced vertex number in the map,
    ''' with -1 for dropped ones.
    ''' </summary>
    Private Function IsTriangleValid(ByVal mesh As List(Of Integer), ByVal map As SortedDictionary(Of Integer, Integer), ByVal index As Integer) As Boolean
      ' The triangle is invalid if 1) it would be incomplete, 2) it references invalid (skipped) nodes, 3) degenerate (composed of fewer than 3 vertexes) 
      If index + 2 >= mesh.Count Then
        Return False
      End If

      Dim old1 As Integer = mesh.Item(index)
      Dim old2 As Integer = mesh.Item(index + 1)
      Dim old3 As Integer = mesh.Item(index + 2)
      If Not map.ContainsKey(old1) OrElse Not map.ContainsKey(old2) OrElse Not map.ContainsKey(old3) Then
        Return False
      End If

      Dim new1 As Integer = map.Item(old1)
      Dim new2 As Integer = map.Item(old2)
      Dim new3 As Integer = map.Item(old3)
      ' Distinct kept vertices get distinct new numbers, so equal values here mean the face named
      ' the same vertex twice.
      If new1 = new2 OrElse new1 = new3 OrElse new2 = new3 _
        OrElse new1 = -1 OrElse new2 = -1 OrElse new3 = -1 Then
        Return False
      End If

      Return True
    End Function

    ' Returns 0 based non-redundant unique elements
    Private Function GetTriangleNodes(ByVal mesh As List(Of Integer), ByVal map As SortedDictionary(Of Integer, Integer), ByVal index As Integer) As Integer()
      ' Expects IsTriangleValid to have passed for this index, since the lookups below throw on a
      ' missing key.
      Dim old1 As Integer = mesh.Item(index)
      Dim old2 As Integer = mesh.Item(index + 1)
      Dim old3 As Integer = mesh.Item(index + 2)

      Dim new1 As Integer = map.Item(old1)
      Dim new2 As Integer = map.Item(old2)
      Dim new3 As Integer = map.Item(old3)

      ' Bubble sort for easier searching on segment endpoint
      Dim tempindex As Integer
      ' Three compare-and-swap steps order the numbers ascending: (5,2,3) becomes (2,5,3), then
      ' (2,3,5), and the last check swaps nothing.
      If new1 > new2 Then
        tempindex = new1
        new1 = new2
        new2 = tempindex
      End If
      If new2 > new3 Then
        tempindex = new2
        new2 = new3
        new3 = tempindex
      End If
      If new1 > new2 Then
        tempindex = new1
        new1 = new2
        new2 = tempindex
      End If

      Return New Integer() {new1, new2, new3}
    End Function

  End Class
End Namespace
