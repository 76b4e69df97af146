' Reads a binary 3DS model into a list of layers, each holding vertex positions and triangle
' corner indices, and raises progress and completion events along the way. Read walks the file as
' a flat run of chunks, each with a 6-byte header. For a container chunk it consumes only the
' header, so that chunk's children are read next. An unhandled chunk is skipped by its length. An
' object block opens a new layer, and each later vertex or face chunk adds to the last layer
' opened. The Abort flag, kept behind memory barriers, is checked once per chunk; an aborted read
' drops all layers.
Imports System.IO
Imports SYMENIA.CalroTec.Algorithms
Imports SYMENIA.CalroTec.Geometry

Namespace CalroTec.Importers
    <Serializable()> _
    Public Class Import3DSFile
        'event to notify if progress changes
        Public Event ImportProgress(ByVal percent As Integer)

        'event to notify if completing success or failure
        Public Event ImportComplete(ByVal success As Boolean)

        'Constants
        Const ID_MAIN_CHUNK As UShort = &H4D4D
        ''' <summary>
        ''' Read acts on only seven of these IDs; all the others, listed here or not, are skipped by
        ''' their length.
        ''' </summary>
        Const ID_3D_EDITOR_CHUNK As UShort = &H3D3D
        Const ID_OBJECT_BLOCK As UShort = &H4000
        Const ID_TRIANGULAR_MESH As UShort = &H4100
        Const ID_VERTICES_LIST As UShort = &H4110
        Const ID_FACES_DESCRIPTION As UShort = &H4120
        Const ID_FACES_MATERIAL As UShort = &H4130
        Const ID_MAPPING_COORDINATES_LIST As UShort = &H4140
        Const ID_SMOOTHING_GROUP_LIST As UShort = &H4150
        Const ID_LOCAL_COORDINATES_SYSTEM As UShort = &H4160
        Const ID_LIGHT As UShort = &H4600
        Const ID_SPOTLIGHT As UShort = &H4610
        Const ID_CAMERA As UShort = &H4700
        Const ID_MATERIAL_BLOCK As UShort = &HAFFF
        Const ID_MATERIAL_NAME As UShort = &HA000
        Const ID_AMBIENT_COLOR As UShort = &HA010
        Const ID_DIFFUSE_COLOR As UShort = &HA020
        Const ID_SPECULAR_COLOR As UShort = &HA030
        Const ID_TEXTURE_MAP_1 As UShort = &HA200
        Const ID_BUMP_MAP As UShort = &HA230
        Const ID_REFLECTION_MAP As UShort = &HA220
        Const ID_MAPPING_FILENAME As UShort = &HA300
        Const ID_MAPPING_PARAMETERS As UShort = &HA351
        Const ID_KEYFRAMER_CHUNK As UShort = &HB000
        Const ID_MESH_INFORMATION_BLOCK As UShort = &HB002
        Const ID_SPOT_LIGHT_INFORMATION_BLOCK As UShort = &HB007
        Const ID_FRAMES_START_AND_END As UShort = &HB008
        Const ID_OBJECT_NAME As UShort = &HB010
        Const ID_OBJECT_PIVOT_POINT As UShort = &HB013
        Const ID_POSITION_TRACK As UShort = &HB020
        Const ID_ROTATION_TRACK As UShort = &HB021
        Const ID_SCALE_TRACK As UShort = &HB022
        Const ID_HIERARCHY_POSITION As UShort = &HB030

        'layer structure
        <Serializable()> _
        Public Class Layer
            ''' <summary>
            ''' TriangleNodes holds indices into Vertices, three per face.
            ''' </summary>
            Public Vertices As New Geometry.Polygon3f
            Public TriangleNodes As New List(Of Integer)
            Public Name As String = ""

            Public Function BoundingBox() As Geometry.BoundingBox3f
                Return New Geometry.BoundingBox3f(Me.Vertices)
            End Function

            Public Function DefaultScaleZ() As Integer
                Dim bb As Geometry.BoundingBox3f = Me.BoundingBox
                ' Divides the smaller horizontal extent by the vertical extent, scales by 0.3,
                ' rounds through nicenum and clamps the result to at least 1; for extents 100, 50
                ' and 10 the value passed to nicenum is 50 / 10 * 0.3 = 1.5.
                Return Math.Max(CInt(Miscellaneous.nicenum(Math.Min(bb.DeltaX, bb.DeltaY) / bb.DeltaZ * 0.3F, False)), 1)
            End Function
        End Class

        'flag to indicate if object has unsaved changes
        Private _notSaved As Boolean = True

        'flag to indicate IF this file is to be aborted
        Private _abort As Boolean = False

        'variable to hold file date
        Private _fileDate As DateTime = Date.Now

        'list of layers
        Private _layers As New List(Of Layer)

        Public Property Abort() As Boolean
            Get
                ' The barrier after this read and before the write stops the flag being cached or
                ' reordered, so the Read loop sees an Abort set on another thread.
                Dim value As Boolean = _abort
                System.Threading.Thread.MemoryBarrier()
                Return value
            End Get
            Set(ByVal value As Boolean)
                System.Threading.Thread.MemoryBarrier()
                _abort = value
            End Set
        End Property

        Public Property FileDate() As DateTime
            Get
                Return _fileDate
            End Get
            Set(ByVal Value As DateTime)
                _fileDate = Value
                _notSaved = True
            End Set
        End Property

        Public Property Layers() As List(Of Layer)
            Get
                ' Callers that change the list through this getter do not set _notSaved.
                Return _Layers
            End Get
            Set(ByVal value As List(Of Layer))
                _layers = value
                _notSaved = True
            End Set
        End Property

        'check for unsaved changes...
        Public Function NeedsSaving() As Boolean
            Dim layer As Layer
            For Each layer In _layers
                ' Pending vertex changes in any layer count as unsaved, even after the class flag
                ' has been cleared.
                If layer.Vertices.NeedsSaving Then Return True
            Next
            Return _notSaved
        End Function

        'call this when saved....
        Protected Sub MarkAsSaved()
            Dim layer As Layer
            For Each layer In _layers
                layer.Vertices.MarkAsSaved()
            Next
            _notSaved = False
        End Sub

        ''' <summary>
        ''' Builds new Layer objects and lists, so this instance never shares a layer, index list or
        ''' vertex polygon object with the source; _notSaved is not copied. obj must be an
        ''' Import3DSFile, or the conversion throws.
        ''' </summary>
        Protected Sub MemberCopy(ByVal obj As Object)
            Dim sobj As Import3DSFile = obj
            Dim t As Layer

            _abort = sobj._abort
            _FileDate = sobj._fileDate

            ' A source with no list leaves _layers as Nothing, and Validate later turns that into
            ' an empty list.
            _layers = Nothing
            If sobj._layers Is Nothing = False Then
                _layers = New List(Of Layer)
                For Each lsrc As Layer In sobj._layers
                    t = New Layer
                    t.Vertices = New Geometry.Polygon3f(lsrc.Vertices)
                    For Each index As Integer In lsrc.TriangleNodes
                        t.TriangleNodes.Add(index)
                    Next

                    'copy the name of the entity
                    t.Name = lsrc.Name

                    _layers.Add(t)
                Next
            End If
        End Sub

        Public Sub Validate()
            If _Layers Is Nothing Then _Layers = New List(Of Layer)
            For Each layer As Layer In _Layers
                layer.Vertices.Validate()
            Next
        End Sub

        ''' <summary>
        ''' A memory stream has no file time, so the current time is used as the file date.
        ''' </summary>
        Public Sub Read(ByVal data As MemoryStream)
            'read a file using a memory stream instead of a file stream
            Read(New BinaryReader(CType(data, Stream)), Date.Now)
        End Sub

        Public Sub Read(ByVal filename As String)
            ' If the file cannot be opened, this throws before the private Read is entered, so no
            ' events are raised.
            Read(New BinaryReader(New FileStream(filename, FileMode.Open, FileAccess.Read)), File.GetLastWriteTime(filename))
        End Sub

        Private Sub Read(ByVal br As BinaryReader, ByVal modifiedDate As DateTime)
            Dim i As Int32
            Dim newid As UInt16
            Dim newlength As UInt32
            Dim message As String
            Dim ch As Byte
            Dim succeeded As Boolean = False

            Try
                'set flags...
                Abort = False

                RaiseEvent ImportProgress(0)

                ' Used only as the progress divisor. A zero-length stream never enters the loop,
                ' so it never divides by zero.
                Dim count As Long = br.BaseStream.Length

                FileDate = modifiedDate

                _layers.Clear()

                'variables for progress reporting
                Dim lastupdate As DateTime = Date.Now
                Dim lastpercent As Integer = 0

                ' PeekChar returns -1 at the end of the stream, which ends the loop when no abort
                ' was requested.
                While Not Abort AndAlso br.PeekChar <> -1
                    ' At position 5000 of a 20000-byte stream this gives 25. The event fires when
                    ' that value changes, or at least every 500 ms.
                    Dim percent As Integer = CInt(100 * br.BaseStream.Position / count)
                    If lastpercent <> percent OrElse Date.Now.Subtract(lastupdate).TotalMilliseconds > 500 Then
                        lastupdate = Date.Now
                        lastpercent = percent
                        RaiseEvent ImportProgress(lastpercent)
                    End If

                    newid = br.ReadUInt16()
                    ' The length counts these 6 header bytes, and the skip branch relies on that.
                    newlength = br.ReadUInt32()
                    Select Case newid
                        ' Only the object name is read here. The object's sub-chunks follow as
                        ' ordinary chunks, and that is how the later vertex and face chunks reach
                        ' this new layer.
                        Case ID_OBJECT_BLOCK
                            'name of current object
                            message = ""
                            ch = 0
                            Do
                                ch = br.ReadByte()
                                If ch <> 0 Then
                                    message = message & Chr(ch)
                                End If
                            Loop While ch AndAlso message.Length < 20  'limit strings to 20 characters max
                            _layers.Add(New Layer)
                            _layers.Item(_layers.Count - 1).Name = message
                        ' Each vertex is three singles, 12 bytes in all. A vertex chunk that comes
                        ' before any object block makes Item(-1) throw.
                        Case ID_VERTICES_LIST
                            'vertices
                            For i = 1 To br.ReadUInt16()
                                Dim x As New SVCommon.Geometry.Vector3f
                                x.X = br.ReadSingle()
                                x.Y = br.ReadSingle()
                                x.Z = br.ReadSingle()
                                _layers.Item(_layers.Count - 1).Vertices.Add(x)
                            Next
                        Case ID_FACES_DESCRIPTION
                            ' Each face is four 16-bit words; the fourth is read and discarded.
                            For i = 1 To br.ReadUInt16()
                                Dim id1 As UInt16 = br.ReadUInt16()
                                Dim id2 As UInt16 = br.ReadUInt16()
                                Dim id3 As UInt16 = br.ReadUInt16()
                                br.ReadUInt16()
                                ' The corners are stored in reverse order, which flips the winding
                                ' of each face: a face (0,1,2) becomes 2,1,0.
                                _layers.Item(_layers.Count - 1).TriangleNodes.Add(id3)
                                _layers.Item(_layers.Count - 1).TriangleNodes.Add(id2)
                                _layers.Item(_layers.Count - 1).TriangleNodes.Add(id1)
                            Next
                        ' Each UV pair is 8 bytes and is read only to move past it.
                        Case ID_MAPPING_COORDINATES_LIST
                            'mapping coordinates
                            For i = 1 To br.ReadUInt16()
                                br.ReadSingle() 'u
                                br.ReadSingle() 'v
                            Next
                        ' Only the header of these container chunks is consumed, so their children
                        ' are parsed next.
                        Case ID_TRIANGULAR_MESH, ID_3D_EDITOR_CHUNK, ID_MAIN_CHUNK
                            'do nothing
                        Case Else
                            'ignore
                            For j As UInteger = 7UI To newlength
                                ' With a length of 16, j runs from 7 to 16 and 10 bytes are
                                ' skipped, which is the length minus the header. A length below 7
                                ' skips nothing.
                                br.ReadByte()
                            Next j
                    End Select
                End While

                ' An abort can stop partway through the file, so the partly read layers are
                ' dropped.
                If Abort Then
                    'clear the contents of this file...
                    _layers.Clear()
                End If

                Validate()
                succeeded = True
            Finally
                ' Closing the reader also closes the underlying stream, even when parsing throws.
                If br IsNot Nothing Then
                    br.Close()
                End If
                ' This reports false when an exception occurred or Abort was set. An exception
                ' still propagates after the event.
                RaiseEvent ImportComplete(succeeded AndAlso Not Abort)
            End Try

        End Sub
    End Class
End Namespace
