' Reads LandXML surface data, from a file path or a memory stream, into a list of named layers,
' each holding 3D vertices and a flat list of triangle vertex indices. Both public Read overloads
' build an XPathDocument and pass it to a private Read. That Read resets units, projection and
' layers, then walks the Units, CoordinateSystem and Surfaces children of the root element,
' raising progress and completion events. The property setters and each layer's vertex polygon
' together decide NeedsSaving, and MemberCopy copies layers from another instance into new lists.
' IsSupportedFormat checks the start of a file without parsing it.
Imports System.IO
Imports System.Threading
Imports SYMENIA.SVSFEModels
Imports SYMENIA.CalroTec.Algorithms
Imports SYMENIA.CalroTec.Geometry
Imports SYMENIA.SVIO.DXFFile
Imports System.Xml
Imports System.Xml.XPath

Namespace CalroTec.Importers
    <Serializable()> Public Class ImportLandXMLFile
        ''' <summary>
        ''' Raised only once, with 0, at the start of Read.
        ''' </summary>
        Public Event ImportProgress(ByVal percent As Integer)
        ''' <summary>
        ''' Raised from Read's Finally block, so it fires even when parsing throws; the argument is
        ''' True only when the read finished and Abort was not set.
        ''' </summary>
        Public Event ImportComplete(ByVal success As Boolean)

        ''' <summary>
        ''' IsSupportedFormat reads at most this many characters; its buffer has one extra slot
        ''' because a VB array bound is the inclusive upper index.
        ''' </summary>
        Private Const FORMAT_LENGTH As Integer = 300

        ''' <summary>
        ''' Starts True, so a new instance reports that it needs saving until MarkAsSaved runs.
        ''' </summary>
        Private _notSaved As Boolean = True

        Private _abort As Boolean = False

        Private _fileDate As Date = Date.Now
        Private _units As GeneralDEF.UNIT_TYPE = GeneralDEF.UNIT_TYPE.METRIC
        Private _projection As String = ""
        Private _layers As New List(Of Layer)
        ''' <summary>
        ''' Holds the parsed point ids of the face being read; only slots 0 to 3 are used.
        ''' </summary>
        Private _temp(5) As Integer

        ''' <summary>
        ''' The memory barriers let a value set on one thread be seen by the thread running Read.
        ''' Read resets the flag to False when it starts and checks it only after parsing, when it
        ''' clears every layer.
        ''' </summary>
        Public Property Abort As Boolean
            Get
                Dim temp = _abort
                Thread.MemoryBarrier()
                Return temp
            End Get
            Set(ByVal value As Boolean)
                Thread.MemoryBarrier()
                _abort = value
            End Set
        End Property

        Public Property FileDate() As Date
            Get
                Return _fileDate
            End Get
            Set(ByVal value As Date)
                _fileDate = value
                _notSaved = True
            End Set
        End Property

        Public Property Units() As GeneralDEF.UNIT_TYPE
            Get
                Return _units
            End Get
            Set(ByVal value As GeneralDEF.UNIT_TYPE)
                _units = value
                _notSaved = True
            End Set
        End Property

        Public Property Projection() As String
            Get
                Return _projection
            End Get
            Set(ByVal value As String)
                _projection = value
                _notSaved = True
            End Set
        End Property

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
        ''' Returns True as soon as any layer's vertex polygon reports unsaved changes, otherwise
        ''' the object's own flag; edits to TriangleNodes or Name are not tracked here.
        ''' </summary>
        Public Function NeedsSaving() As Boolean
            For Each curLayer In _layers
                If curLayer.Vertices.NeedsSaving() Then Return True
            Next
            Return _notSaved
        End Function

        ''' <summary>
        ''' Clears the flag on each layer's polygon as well as on this object, so NeedsSaving stays
        ''' False until a setter runs or a polygon changes again.
        ''' </summary>
        Protected Sub MarkAsSaved()
            For Each curLayer In _layers
                curLayer.Vertices.MarkAsSaved()
            Next
            _notSaved = False
        End Sub

        ''' <summary>
        ''' obj must be an ImportLandXMLFile or DirectCast throws InvalidCastException. The abort
        ''' state is copied, but the saved flag is not.
        ''' </summary>
        Protected Sub MemberCopy(obj As Object)
            Dim iafop As ImportLandXMLFile = DirectCast(obj, ImportLandXMLFile)
            _abort = iafop._abort
            _fileDate = iafop._fileDate
            _units = iafop._units
            _projection = iafop._projection

            _layers = Nothing
            If iafop._layers IsNot Nothing Then
                _layers = New List(Of Layer)
                ' Each copy gets a new Polygon3d built from the source vertices and its own
                ' triangle index list, so adding or removing indices on the copy leaves the source
                ' unchanged.
                For Each srcLayer In iafop._layers
                    Dim newLayer As New Layer()
                    newLayer.Vertices = New Polygon3d(srcLayer.Vertices)
                    For Each triNode In srcLayer.TriangleNodes
                        newLayer.TriangleNodes.Add(triNode)
                    Next
                    newLayer.Name = srcLayer.Name
                    _layers.Add(newLayer)
                Next
            End If
        End Sub

        ''' <summary>
        ''' Replaces a Nothing layer list with an empty one, otherwise validates each layer's
        ''' polygon.
        ''' </summary>
        Public Sub Validate()
            If _layers Is Nothing Then
                _layers = New List(Of Layer)
            Else
                For Each curLayer In _layers
                    curLayer.Vertices.Validate()
                Next
            End If
        End Sub

        ''' <summary>
        ''' A missing file, or one whose first characters lack both markers, gives INVALID; IO
        ''' errors are rethrown and any other error gives CANNOT_DETERMINE.
        ''' </summary>
        Public Shared Function IsSupportedFormat(ByVal filename As String) As FILE_FORMAT
            Dim temp(FORMAT_LENGTH) As Char
            Dim readin = ""
            Dim sr As StreamReader = Nothing
            Try
                IsSupportedFormat = FILE_FORMAT.CANNOT_DETERMINE
                If File.Exists(filename) Then
                    sr = New StreamReader(filename)
                    ' sr.Read returns how many characters it filled, so only those are appended,
                    ' and an empty file runs the loop zero times.
                    For i = 0 To sr.Read(temp, 0, FORMAT_LENGTH) - 1
                        readin &= temp(i)
                    Next
                    ' The namespace must be written with double quotes and no spaces around the
                    ' equals sign, and both markers must fall within the first 300 characters.
                    If readin.Contains("<LandXML") AndAlso readin.Contains("xmlns=""http://www.landxml.org/schema/LandXML-") Then
                        Return FILE_FORMAT.VALID_SUPPORTED
                    End If
                End If
            Catch ex As IOException
                Throw
            Catch ex As Exception
                Return FILE_FORMAT.CANNOT_DETERMINE
            Finally
                If sr IsNot Nothing Then
                    sr.Close()
                End If
            End Try
            Return FILE_FORMAT.INVALID
        End Function

        Public Sub Read(ByVal data As MemoryStream)
            ' A stream has no file timestamp, so the current time is used unless the LandXML
            ' header supplies a date and time.
            Read(New XPathDocument(data), DateTime.Now)
        End Sub

        Public Sub Read(ByVal filename As String)
            Dim xpd = New XPathDocument(filename)
            Read(xpd, File.GetLastWriteTime(filename))
        End Sub

        Private Sub Read(xpd As XPathDocument, readDate As Date)
            Dim completed As Boolean = False
            Try
                Abort = False
                RaiseEvent ImportProgress(0)

                _units = GeneralDEF.UNIT_TYPE.METRIC
                _projection = ""

                Layers.Clear()

                Dim xpn = xpd.CreateNavigator()
                ' Moves from the document root to its first child, expected to be the LandXML
                ' element; every section below is found relative to it.
                If xpn.MoveToFirstChild() Then
                    Dim tDate As Date
                    Dim tTime As Date
                    ' Both attributes must parse, or readDate keeps the value passed in. Only the
                    ' hour, minute and second of the time are added to the date, so a time of
                    ' 14:30:05 gives 14:30:05 on that day and fractional seconds are dropped.
                    If Date.TryParse(xpn.GetAttribute("date", ""), tDate) AndAlso Date.TryParse(xpn.GetAttribute("time", ""), tTime) Then
                        Dim temp = tDate.AddHours(tTime.Hour)
                        temp = temp.AddMinutes(tTime.Minute)
                        readDate = temp.AddSeconds(tTime.Second)
                    End If

                    ' Each MoveToChild is paired with MoveToParent so the navigator is back on the
                    ' root element before the next section is sought; a failed MoveToParent is
                    ' treated as malformed XML.
                    If xpn.MoveToChild("Units", xpn.NamespaceURI) Then
                        If xpn.MoveToChild("Imperial", xpn.NamespaceURI) Then
                            If xpn.MoveToAttribute("linearUnit", "") Then
                                ' The comparison ignores case, and both foot variants map to
                                ' IMPERIAL, so which one the file used is not kept.
                                If xpn.Value.ToLower() <> "foot" AndAlso xpn.Value.ToLower() <> "ussurveyfoot" Then Throw New FormatException("Unsupported unit combination: must be either Metric(meter) or Imperial(foot)")
                                _units = GeneralDEF.UNIT_TYPE.IMPERIAL
                                If Not xpn.MoveToParent() Then Throw New FormatException("Unrecognized file format - XML error")
                            End If
                            If Not xpn.MoveToParent() Then Throw New FormatException("Unrecognized file format - XML error")
                        End If
                        ' Checked after Imperial, so when both elements carry valid units Metric
                        ' wins; an element without linearUnit leaves the units unchanged.
                        If xpn.MoveToChild("Metric", xpn.NamespaceURI) Then
                            If xpn.MoveToAttribute("linearUnit", "") Then
                                If xpn.Value.ToLower() <> "meter" Then Throw New FormatException("Unsupported unit combination: must be either Metric(meter) or Imperial(foot)")
                                _units = GeneralDEF.UNIT_TYPE.METRIC
                                If Not xpn.MoveToParent() Then Throw New FormatException("Unrecognized file format - XML error")
                            End If
                            If Not xpn.MoveToParent() Then Throw New FormatException("Unrecognized file format - XML error")
                        End If
                        If Not xpn.MoveToParent() Then Throw New FormatException("Unrecognized file format - XML error")
                    End If
                    If xpn.MoveToChild("CoordinateSystem", xpn.NamespaceURI) Then
                        ' The ogcWktCode text is stored as it stands; without it the projection
                        ' stays empty.
                        If xpn.MoveToAttribute("ogcWktCode", "") Then
                            _projection = xpn.Value
                            If Not xpn.MoveToParent() Then Throw New FormatException("Unrecognized file format - XML error")
                        End If
                        If Not xpn.MoveToParent() Then Throw New FormatException("Unrecognized file format - XML error")
                    End If
                    If xpn.MoveToChild("Surfaces", xpn.NamespaceURI) Then
                        ' Every element child of Surfaces becomes a layer, even one with no
                        ' Definition, which gives a named layer with no points.
                        For Each curSurface As XPathNavigator In xpn.SelectChildren(XPathNodeType.Element)
                            Layers.Add(New Layer())
                            Dim curLayer = Layers(Layers.Count() - 1)
                            curLayer.Name = curSurface.GetAttribute("name", "")
                            If curSurface.MoveToChild("Definition", xpn.NamespaceURI) Then
                                ' Maps each LandXML point id to its index in the layer's Vertices,
                                ' so faces can refer to ids in any order. A duplicate id makes
                                ' Dictionary.Add throw and ends the import.
                                Dim ptDict = New Dictionary(Of Integer, Integer)
                                If curSurface.MoveToChild("Pnts", xpn.NamespaceURI) Then
                                    For Each curPnt As XPathNavigator In curSurface.SelectChildren(XPathNodeType.Element)
                                        ' Integer.Parse throws when the id attribute is missing or
                                        ' not an integer.
                                        Dim id = Integer.Parse(curPnt.GetAttribute("id", ""))
                                        Dim valsText = curPnt.Value.Trim().Split({" "c}, StringSplitOptions.RemoveEmptyEntries)
                                        Dim pt As New Vector3d()
                                        ' LandXML points are written northing, easting, elevation,
                                        ' so the first value goes to Y and the second to X; "5000
                                        ' 2000 12.5" gives X=2000, Y=5000, Z=12.5. Points with
                                        ' fewer than three numbers are skipped without error,
                                        ' extra values are ignored, and parsing uses the current
                                        ' culture.
                                        If valsText.Length > 2 AndAlso Double.TryParse(valsText(0), pt.Y) AndAlso Double.TryParse(valsText(1), pt.X) AndAlso Double.TryParse(valsText(2), pt.Z) Then
                                            ' The index is taken before Add, so it equals the
                                            ' position of the new vertex.
                                            ptDict.Add(id, curLayer.Vertices.Count)
                                            curLayer.Vertices.Add(pt)
                                        End If
                                    Next
                                    If Not curSurface.MoveToParent() Then Throw New FormatException("Unrecognized file format - XML error")
                                End If
                                If curSurface.MoveToChild("Faces", xpn.NamespaceURI) Then
                                    For Each curFace As XPathNavigator In curSurface.SelectChildren(XPathNodeType.Element)
                                        Dim valsText = curFace.Value.Trim().Split({" "c}, StringSplitOptions.RemoveEmptyEntries)
                                        If valsText.Length = 3 Then
                                            ' A face is dropped without error when an id does not
                                            ' parse or names a point that was skipped or never
                                            ' defined.
                                            If Integer.TryParse(valsText(0), _temp(0)) AndAlso Integer.TryParse(valsText(1), _temp(1)) AndAlso Integer.TryParse(valsText(2), _temp(2)) AndAlso ptDict.ContainsKey(_temp(0)) AndAlso ptDict.ContainsKey(_temp(1)) AndAlso ptDict.ContainsKey(_temp(2)) Then
                                                curLayer.TriangleNodes.AddRange({ptDict(_temp(0)), ptDict(_temp(1)), ptDict(_temp(2))})
                                            End If
                                        ElseIf valsText.Length = 4 Then
                                            If Integer.TryParse(valsText(0), _temp(0)) AndAlso Integer.TryParse(valsText(1), _temp(1)) AndAlso Integer.TryParse(valsText(2), _temp(2)) AndAlso Integer.TryParse(valsText(3), _temp(3)) AndAlso ptDict.ContainsKey(_temp(0)) AndAlso ptDict.ContainsKey(_temp(1)) AndAlso ptDict.ContainsKey(_temp(2)) AndAlso ptDict.ContainsKey(_temp(3)) Then
                                                ' A four-point face a b c d is split along the a–c
                                                ' diagonal into triangles a b c and a c d.
                                                curLayer.TriangleNodes.AddRange({ptDict(_temp(0)), ptDict(_temp(1)), ptDict(_temp(2))})
                                                curLayer.TriangleNodes.AddRange({ptDict(_temp(0)), ptDict(_temp(2)), ptDict(_temp(3))})
                                            End If
                                        Else
                                            ' Any other number of ids throws, so one malformed
                                            ' face ends the whole import.
                                            Throw New FormatException("Unrecognized file format - XML error")
                                        End If
                                    Next
                                    If Not curSurface.MoveToParent() Then Throw New FormatException("Unrecognized file format - XML error")
                                End If
                            End If
                            curLayer = Nothing
                        Next
                    End If
                End If

                ' Uses the setter, so the object is marked as needing saving after every read.
                FileDate = readDate

                ' Abort is checked only here, after all parsing, so setting it does not shorten
                ' the read; it only discards the result.
                If Abort Then Layers.Clear()

                Validate()
                completed = True
            Finally
                RaiseEvent ImportComplete(completed AndAlso Not Abort)
            End Try
        End Sub

        ''' <summary>
        ''' TriangleNodes holds consecutive triples of indices into Vertices, one triple per
        ''' triangle.
        ''' </summary>
        <Serializable()> Public Class Layer
            Public Vertices As New Polygon3d()
            Public TriangleNodes As New List(Of Integer)
            Public Name As String = ""

            Public Function BoundingBox() As BoundingBox3d
                Return New BoundingBox3d(Vertices)
            End Function

            Public Function DefaultScaleZ() As Integer
                Dim delta = BoundingBox().Delta
                ' Takes the smaller horizontal extent over the vertical extent, times 0.3, rounds
                ' it with nicenum and keeps at least 1; extents 1000, 500 and 25 give 500 / 25 ×
                ' 0.3 = 6 before rounding.
                Return Math.Max(CInt(Miscellaneous.nicenum(Math.Min(delta.X, delta.Y) / delta.Z * 0.3, False)), 1)
            End Function
        End Class
    End Class
End Namespace
