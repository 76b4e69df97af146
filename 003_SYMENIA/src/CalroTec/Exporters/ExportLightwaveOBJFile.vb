' Writes layers of 3D geometry as OBJ text, with each layer becoming a group that holds its
' vertices, optional texture coordinates, material references and faces built from its index list.
' Write(filename) and Write(MemoryStream) both hand a StreamWriter to the private writer. That
' writer switches the thread culture to a culture-independent number format, raises progress
' events, and stops early when Abort is set from another thread. Face indices are made 1-based and
' shifted by the counts of earlier layers, so all groups share one global index space. NeedsSaving
' and MarkAsSaved combine the object's own flag with each layer's vertex container.
Imports System.Globalization
Imports System.IO
Imports SYMENIA.CalroTec.Geometry
Imports SYMENIA.CalroTec.Extensions.LinqExtensions
Imports System.Threading
Imports SYMENIA.CalroTec.Extensions

Namespace CalroTec.Exporters
    <Serializable()>
    Public Class ExportLightwaveOBJFile
        Public Event ExportProgress(percent As Integer)
        Public Event ExportComplete(success As Boolean)
        ''' <summary>
        ''' When set, each vertex is written as X, Z, Y instead of X, Y, Z.
        ''' </summary>
        Public FlipYz As Boolean
        Private _notSaved As Boolean = True, _
            _abort As Boolean = False, _
            _layers As List(Of Layer) = New List(Of Layer), _
            _includeWatermark As Boolean = False

        ''' <summary>
        ''' The memory barriers let a value set on another thread reach the export loop, which reads
        ''' this property once per layer.
        ''' </summary>
        Public Property Abort As Boolean
            Get
                Dim value = _abort
                Thread.MemoryBarrier()
                Return value
            End Get
            Set(value As Boolean)
                Thread.MemoryBarrier()
                _abort = value
            End Set
        End Property

        Public Property Layers As List(Of Layer)
            Get
                Return _layers
            End Get
            Set(value As List(Of Layer))
                ' Only replacing the list marks the exporter dirty; editing the returned list in
                ' place does not.
                _layers = value
                _notSaved = True
            End Set
        End Property

        Public Property IncludeWatermark As Boolean
            Get
                Return _includeWatermark
            End Get
            Set(value As Boolean)
                _includeWatermark = value
            End Set
        End Property

        ''' <summary>
        ''' Reports true as soon as any layer's vertices report unsaved changes; otherwise it
        ''' returns the exporter's own flag.
        ''' </summary>
        Public Function NeedsSaving() As Boolean
            For Each layer In _layers
                If layer.Vertices.NeedsSaving Then Return True
            Next
            Return _notSaved
        End Function

        Protected Sub MarkAsSaved()
            For Each layer In _layers
                layer.Vertices.MarkAsSaved()
            Next
            _notSaved = False
        End Sub

        ''' <summary>
        ''' Throws InvalidCastException if obj is not this type. Each layer is rebuilt from new
        ''' copies of its vertices and node list; only stride and name are carried over besides
        ''' those, and other layer fields keep their defaults.
        ''' </summary>
        Protected Sub MemberCopy(obj As Object)
            Dim imp As ExportLightwaveOBJFile = CType(obj, ExportLightwaveOBJFile)

            _abort = imp._abort
            _layers = Nothing
            If imp._layers IsNot Nothing Then
                _layers = New List(Of Layer)
                For Each layer In imp._layers
                    Dim l As New Layer
                    l.Vertices = New Polygon3d(layer.Vertices)
                    l.Nodes = New List(Of Integer)(layer.Nodes)
                    l.Stride = layer.Stride
                    l.Name = layer.Name
                    _layers.Add(l)
                Next
            End If
        End Sub

        ''' <summary>
        ''' Called at the start of every write, so a Nothing list exports as a header-only file.
        ''' </summary>
        Sub Validate()
            If _layers Is Nothing Then
                _layers = New List(Of Layer)
            Else
                For Each layer In _layers
                    layer.Vertices.Validate()
                Next
            End If
        End Sub

        Sub Write(data As MemoryStream)
            ' The private writer closes the StreamWriter in its Finally block, which also closes
            ' this MemoryStream.
            Write(New StreamWriter(data))
        End Sub

        Sub Write(filename As String)
            Write(New StreamWriter(filename))
            ' The writer is already closed at this point, so a partial file left by an aborted
            ' export can be deleted.
            If Abort AndAlso File.Exists(filename) Then File.Delete(filename)
        End Sub

        Private Sub Write(sw As StreamWriter)
            Dim c As CultureInfo = Nothing
            Dim completed As Boolean = False

            Try
                ' A cancellation requested before the call is discarded here.
                Abort = False
                RaiseEvent ExportProgress(0)

                'Write lightwave OBJ files in US number format
                c = CultureInfo.CurrentCulture
                ' A cloned culture with a fresh NumberFormatInfo makes decimals print with "."
                ' whatever the user's locale; the saved culture is restored in Finally.
                Dim cc = DirectCast(Thread.CurrentThread.CurrentCulture.Clone(), CultureInfo)
                cc.NumberFormat = New NumberFormatInfo()
                Thread.CurrentThread.CurrentCulture = cc

                Validate()
                sw.WriteLine("#OBJ file created by " & GlobalSettings.GetBrandedSoftwareName(GlobalSettings.SYMENIA_SOFTWARE.LANROREN) & If(_includeWatermark, " - NOT FOR COMMERCIAL USE", ""))

                Dim lastTime As DateTime = DateTime.Now, lastPercent As Integer = 0
                Dim node As Integer = 0, index As Integer = 0, uv As Integer = 0
                For Each layer In _layers
                    ' Exit Sub still runs Finally: the writer is closed, the culture is restored,
                    ' and ExportComplete(False) is raised because completed stays False.
                    If Abort Then Exit Sub

                    ' With 4 layers, index 1 gives 25; an event fires when the percent changes or
                    ' 500 ms have passed.
                    Dim Percent As Integer = CInt(100 * index / _layers.Count)
                    Dim elapsed As TimeSpan = DateTime.Now.Subtract(lastTime)
                    If lastPercent <> Percent OrElse elapsed.TotalMilliseconds > 500 Then
                        lastTime = DateTime.Now
                        lastPercent = Percent
                        RaiseEvent ExportProgress(lastPercent)
                    End If

                    sw.WriteLine(String.Format("g {0}", layer.Name))

                    For Each v In layer.Vertices
                        sw.WriteLine(String.Format("v {0} {1} {2}", v.X, If(FlipYz, v.Z, v.Y), If(FlipYz, v.Y, v.Z)))
                    Next

                    ' A material is emitted only when both its file and name are set, and UVs only
                    ' with a material and a non-empty coordinate list.
                    Dim useMaterial As Boolean = Not String.IsNullOrEmpty(layer.MaterialFile) AndAlso Not String.IsNullOrEmpty(layer.MaterialName)
                    Dim useUVMap As Boolean = useMaterial AndAlso Not LinqExtensions.IsNullOrEmpty(layer.TextureCoords)
                    If useUVMap Then
                        For Each v In layer.TextureCoords
                            sw.WriteLine(String.Format("vt {0} {1}", v.X, v.Y))
                        Next
                    End If

                    If useMaterial Then
                        sw.WriteLine("mtllib " & layer.MaterialFile)
                        sw.WriteLine("usemtl " & layer.MaterialName)
                    End If

                    ' Nodes are read in groups of Stride; an incomplete trailing group is skipped,
                    ' so 7 nodes with stride 3 give faces at 0 and 3 and drop node 6.
                    For i = 0 To layer.Nodes.Count - 1 Step layer.Stride
                        If (i + layer.Stride - 1) < layer.Nodes.Count Then
                            sw.Write("f")
                            For k = 0 To layer.Stride - 1
                                ' OBJ indices are 1-based and global: if earlier layers wrote 8
                                ' vertices, local index 2 becomes 2 + 1 + 8 = 11.
                                Dim nodeNum As Integer = layer.Nodes(i + k) + 1 + node
                                If useUVMap Then
                                    ' The texture-coordinate index is shifted by the number of
                                    ' texture coordinates written for earlier layers.
                                    sw.Write(String.Format(" {0}/{1}", nodeNum, layer.Nodes(i + k) + 1 + uv))
                                Else
                                    sw.Write(String.Format(" {0}", nodeNum))
                                End If
                            Next
                            sw.WriteLine()
                        End If
                    Next

                    ' When the flag is False, the next layer's faces index from the same base as
                    ' this layer.
                    If layer.AdvanceNodeIndexOffset Then
                        node += layer.Vertices.Count
                    End If

                    If useUVMap Then uv += layer.TextureCoords.Count

                    index += 1
                Next
                completed = True

            Finally
                If sw IsNot Nothing Then sw.Close()
                If c IsNot Nothing Then Thread.CurrentThread.CurrentCulture = c
                ' Success requires that the loop finished and that no abort was requested during
                ' the write.
                RaiseEvent ExportComplete(completed AndAlso Not Abort)
            End Try
        End Sub

        <Serializable()>
        Class Layer
            Public Vertices As New Polygon3d, TextureCoords As New List(Of Vec2), Nodes As New List(Of Integer), _
                Stride As Integer = 3, Name As String = "", MaterialFile As String = "", MaterialName As String = "", _
                AdvanceNodeIndexOffset As Boolean = True

            Function BoundingBox() As BoundingBox3d
                Return New BoundingBox3d(Vertices)
            End Function

            ''' <summary>
            ''' Uses the smaller horizontal extent divided by the height, times 0.3 (for example 50
            ''' / 5 × 0.3 = 3), passes it through nicenum, and returns at least 1.
            ''' </summary>
            Function DefaultScaleZ() As Integer
                Dim box As BoundingBox3d = BoundingBox()
                Dim zScale As Integer = CInt(Algorithms.Miscellaneous.nicenum(Math.Min(box.DeltaX, box.DeltaY) / box.DeltaZ * 0.3F, False))
                Return Math.Max(zScale, 1)
            End Function
        End Class

    End Class

End Namespace
