' Holds the full set of contour lines, one ContourLined per level, together with display settings
' and a flat table of per-source explosion distances. SortContourLines reorders the segments of
' each line in parallel, so connected segments become consecutive and point end-to-start. That
' ordering is what the per-line ToPolylines needs to join them into long polylines, and this
' collection's ToPolylines tags each line's result with its level and position. Setters and the
' overridden Add and indexer raise a dirty flag that NeedsSaving combines with each line's state.
' MemberCopy deep-copies settings and lines for the copy constructor.
Imports SYMENIA.CalroTec.Algorithms
Imports SYMENIA.SVSCAD.CADDEF
Imports SYMENIA.SYMENIAUtilities.Miscelllaneous

Namespace CalroTec.Geometry

    <Serializable()>
    <System.Xml.Serialization.XmlRoot("ContourLines")>
    Public Class ContourLinesd
        Inherits Utilities.PartitionedArray(Of ContourLined)

        ''' <summary>
        ''' Result record of ToPolylines: the polylines of one contour line, that line's level, and
        ''' its position in this collection.
        ''' </summary>
        Public Class LevelPolylines
            Public Lines As List(Of Polyline3d)
            Public Level As Double
            Public Index As Integer
        End Class

        ''' <summary>
        ''' Dirty flag for the collection's own settings. It starts True, so a new collection needs
        ''' saving until MarkAsSaved runs.
        ''' </summary>
        Dim _notSaved As Boolean = True
        Dim _is3D As Boolean = False
        Dim _rainbowShow As Boolean = False

        Dim _lineStroke As LINE_STROKE = New LINE_STROKE()
        Dim _overrideColor As Boolean = False
        Dim _overrideContourIndex As Integer = 0
        Dim _color() As Byte = New Byte(2) {}

        Dim _showExplosions As Boolean = False
        ''' <summary>
        ''' Flat list holding three values per source ID, one per axis, addressed as sourceID * 3 +
        ''' axis. Its length determines SourceIDCount.
        ''' </summary>
        Dim _explosionDistance As List(Of Double) = New List(Of Double)

        ''' <summary>
        ''' Constructor
        ''' </summary>
        Public Sub New()

        End Sub

        ''' <summary>
        ''' Constructor
        ''' </summary>
        ''' <param name="is3D">true if 3D</param>
        Public Sub New(is3D As Boolean)
            _is3D = is3D
        End Sub

        ''' <summary>
        ''' Copy constructor
        ''' </summary>
        ''' <param name="c">class to copy</param>
        Public Sub New(ByVal c As ContourLinesd)
            MemberCopy(c)
        End Sub

        ''' <summary>
        ''' Return the value if the lines are 3D
        ''' </summary>
        ''' <returns>returns true if the lines are 3 dimensional</returns>
        Public Property Is3D() As Boolean
            Get
                Return _is3D
            End Get
            Set(value As Boolean)
                If _is3D <> value Then
                    _is3D = value
                    _notSaved = True
                End If
            End Set
        End Property

        ''' <summary>
        ''' return the number of source ids
        ''' </summary>
        ''' <returns>number of source ids</returns>
        Public Property SourceIDCount() As Integer
            Get
                ' Integer division drops leftover entries, so a list of 7 values reports 2 source
                ' IDs.
                Return _explosionDistance.Count \ 3
            End Get
            Set(value As Integer)
                ' Pads with zeros or truncates from the end to exactly value * 3 entries, keeping
                ' the distances of retained IDs. Example: with 6 entries, setting 3 appends three
                ' zeros to reach 9, and setting 1 removes entries 3 to 5.
                If _explosionDistance.Count <> value * 3 Then
                    While _explosionDistance.Count < value * 3
                        _explosionDistance.Add(0)
                    End While
                    If _explosionDistance.Count > value * 3 Then
                        _explosionDistance.RemoveRange(value * 3, _explosionDistance.Count - value * 3)
                    End If
                    _notSaved = True
                End If
            End Set
        End Property
        Public Property RainbowShow() As Boolean
            Get
                Return _rainbowShow
            End Get
            Set(value As Boolean)
                If _rainbowShow <> value Then
                    _rainbowShow = value
                    _notSaved = True
                End If
            End Set
        End Property
        Public Property LineStroke() As LINE_STROKE
            Get
                Return _lineStroke
            End Get
            Set(value As LINE_STROKE)
                ' Unlike the other setters this one does not compare, so any assignment marks the
                ' collection unsaved. The given object is stored by reference, whereas MemberCopy
                ' builds a new LINE_STROKE.
                _lineStroke = value
                _notSaved = True
            End Set
        End Property
        Public Property OverrideColor() As Boolean
            Get
                Return _overrideColor
            End Get
            Set(value As Boolean)
                If _overrideColor <> value Then
                    _overrideColor = value
                    _notSaved = True
                End If
            End Set
        End Property
        Public Property OverrideContourIndex() As Integer
            Get
                Return _overrideContourIndex
            End Get
            Set(value As Integer)
                If _overrideContourIndex <> value Then
                    _overrideContourIndex = value
                    _notSaved = True
                End If
            End Set
        End Property
        Public Property Color() As Byte()
            Get
                Return _color
            End Get
            Set(value As Byte())
                ' The value must hold at least three bytes, which are copied into the existing
                ' array.
                If _color(0) <> value(0) OrElse _color(1) <> value(1) OrElse _color(2) <> value(2) Then
                    _color(0) = value(0)
                    _color(1) = value(1)
                    _color(2) = value(2)
                    _notSaved = True
                End If
            End Set
        End Property
        Public Property ShowExplosions() As Boolean
            Get
                Return _showExplosions
            End Get
            Set(value As Boolean)
                If _showExplosions <> value Then
                    _showExplosions = value
                    _notSaved = True
                End If
            End Set
        End Property
        ''' <summary>
        ''' Getter: retrieves the string value from the class
        ''' Setter: Write the string value into the class
        ''' for the field XML
        ''' </summary>
        <System.Xml.Serialization.XmlElement("ExplosionDistance")>
        Public Property XMLExplosionDistance As String
            Get
                Return Utilities.Conversion.Array1DToString(_explosionDistance, -1)
            End Get
            Set(ByVal value As String)
                ' The whole list is replaced by the parsed values, and the count is not checked to
                ' be a multiple of three; SourceIDCount then rounds down.
                _explosionDistance = Utilities.Conversion.StringToList1D_Double(value)
                _notSaved = True
            End Set
        End Property
        ''' <summary>
        ''' explosion distance of a source id along an axis
        ''' </summary>
        ''' <returns>the distance</returns>
        <System.Xml.Serialization.XmlIgnore()>
        Public Property ExplosionDistanceSourceID(index As Integer, axis As Integer) As Double
            Get
                ' Both the index and the axis checks throw InvalidDataException. Example: with 2
                ' source IDs, index 1 and axis 2 reads entry 5.
                If index < 0 OrElse index >= _explosionDistance.Count \ 3 Then
                    Throw New IO.InvalidDataException("Index out of range")
                End If
                If axis < 0 OrElse axis >= 3 Then
                    Throw New IO.InvalidDataException("Index out of range")
                End If
                Return _explosionDistance(index * 3 + axis)
            End Get
            Set(ByVal value As Double)
                If index < 0 OrElse index >= _explosionDistance.Count \ 3 Then
                    Throw New IO.InvalidDataException("Index out of range")
                End If
                If axis < 0 OrElse axis >= 3 Then
                    Throw New IO.InvalidDataException("Index out of range")
                End If
                ' Writes only on a change, so storing an identical value does not dirty the
                ' collection.
                If Not _explosionDistance(index * 3 + axis) = value Then
                    _explosionDistance(index * 3 + axis) = value
                    _notSaved = True
                End If
            End Set
        End Property

        ''' <summary>
        ''' Add an entry to the end of the line array
        ''' </summary>
        ''' <param name="item">item to add</param>
        Public Overloads Sub Add(ByVal item As ContourLined)
            ' Marks the collection unsaved; the added line keeps its own save state, which
            ' NeedsSaving also reads.
            MyBase.Add(item)
            _notSaved = True
        End Sub

        ''' <summary>
        ''' Return the element at the specified index
        ''' </summary>
        ''' <param name="index">the index of the element to return</param>
        Default Public Overloads Property Item(ByVal index As Integer) As ContourLined
            Get
                Return MyBase.Item(index)
            End Get
            Set(ByVal value As ContourLined)
                MyBase.Item(index) = value
                _notSaved = True
            End Set
        End Property

        ''' <summary>
        ''' Total number of line segments
        ''' </summary>
        ''' <returns>number of line segments</returns>
        Public Function LineSegmentCount() As Integer
            ' Sums the segment counts of all lines; an empty collection gives 0.
            Dim cnt As Integer = 0
            For Each l As ContourLined In Me
                cnt = cnt + l.Count
            Next
            Return cnt
        End Function

        Public Sub RescaleNormals(ByVal scaleX As Double, ByVal scaleY As Double, ByVal scaleZ As Double, ByVal scaleOrigin As Vector3d)
            ' Delegates with zero offsets on all three axes.
            RescaleNormals(scaleX, scaleY, scaleZ, scaleOrigin, 0, 0, 0)
        End Sub

        Public Sub RescaleNormals(ByVal scaleX As Double, ByVal scaleY As Double, ByVal scaleZ As Double, ByVal scaleOrigin As Vector3d, ByVal offsetX As Double, ByVal offsetY As Double, ByVal offsetZ As Double)
            ' Forwards to every line, which in turn forwards to every segment.
            For Each contour As ContourLined In Me
                contour.RescaleNormals(scaleX, scaleY, scaleZ, scaleOrigin, offsetX, offsetY, offsetZ)
            Next
        End Sub

        ''' <summary>
        ''' Reorders and reorients the segments of every contour line so that each connected chain
        ''' is one consecutive run whose segments meet end-to-start, matched in X and Y only. Each
        ''' line is handled in its own Parallel.For iteration and replaced by a rebuilt
        ''' ContourLined. A segment that touches nothing forms a run of its own.
        ''' </summary>
        Public Sub SortContourLines(Optional ByVal cpc As CalculationProgressCallback = Nothing)
            ' Create a KD tree of the first and last points of a line.
            Dim maxSourceID As Integer = 0
            ' The explosion table is first grown so every SourceID found in any segment has a
            ' slot; it is never shrunk here. Example: a highest SourceID of 4 with 3 IDs stored
            ' raises the count to 5, which is 15 entries. Because maxSourceID starts at 0, at
            ' least one slot exists afterwards.
            For Each ctr As ContourLined In Me
                For Each il As ContourLineSegmentd In ctr
                    maxSourceID = Math.Max(maxSourceID, il.SourceID)
                Next
            Next
            SourceIDCount = Math.Max(SourceIDCount, maxSourceID + 1)
            Parallel.For(0, Length, Sub(i)
                                        If Not cpc Is Nothing Then
                                            ' Iterations run in any order, so the reported
                                            ' percentages need not rise steadily.
                                            cpc.SetProgress((100 * i) \ Length)
                                        End If
                                        ' Empty lines are left unchanged.
                                        If Item(i).Count = 0 Then Exit Sub
                                        ' Two 2D KD trees index segment start points and end
                                        ' points separately, and each node carries a list of
                                        ' segment indices. The first segment seeds both roots.
                                        Dim kdstart As KDNode(Of List(Of Integer)) = New KDNode(Of List(Of Integer))({Item(i)(0).XS, Item(i)(0).YS}, New List(Of Integer)(New Integer() {0}), 0.0005)
                                        Dim kdend As KDNode(Of List(Of Integer)) = New KDNode(Of List(Of Integer))({Item(i)(0).XE, Item(i)(0).YE}, New List(Of Integer)(New Integer() {0}), 0.0005)
                                        For j As Integer = 1 To Item(i).Count - 1
                                            Dim n As KDNode(Of List(Of Integer))
                                            n = kdstart.InsertNode({Item(i)(j).XS, Item(i)(j).YS}, New List(Of Integer)(New Integer() {j}))
                                            ' When InsertNode returns a node, j is added to that
                                            ' node's index list, so one node can stand for several
                                            ' segments at the same point.
                                            If n IsNot Nothing Then n.Data.value.Add(j)
                                            n = kdend.InsertNode({Item(i)(j).XE, Item(i)(j).YE}, New List(Of Integer)(New Integer() {j}))
                                            If n IsNot Nothing Then n.Data.value.Add(j)
                                        Next
                                        ' Ensures each segment is placed in exactly one chain.
                                        Dim used As BitArray = New BitArray(Item(i).Count) ' Which were used.
                                        Dim newitem As ContourLined = New ContourLined()
                                        Dim tolerance As Double = 0.001
                                        ' Each unused segment seeds a chain that grows at both
                                        ' ends. Example: segments 0=(0,0)-(1,0), 1=(2,0)-(1,0),
                                        ' 2=(-1,0)-(0,0), seeded with 0. The head start (0,0)
                                        ' meets segment 2's end, so 2 is prepended. The tail end
                                        ' (1,0) meets segment 1's end, so 1 is swapped to
                                        ' (1,0)-(2,0) and appended. Nothing else matches, so the
                                        ' run is 2, 0, 1.
                                        For j As Integer = 0 To Item(i).Count - 1
                                            If Not used(j) Then
                                                Dim links As LinkedList(Of ContourLineSegmentd) = New LinkedList(Of ContourLineSegmentd)
                                                links.AddLast(Item(i)(j))
                                                used(j) = True
                                                While True
                                                    ' The head is re-read on every pass, because a
                                                    ' prepend makes the new segment the head.
                                                    Dim current As ContourLineSegmentd = links.First.Value
                                                    ' A segment whose start meets the head's start
                                                    ' points the wrong way, so it is swapped before
                                                    ' prepending. The search box reaches 0.001 on each
                                                    ' side in X and Y.
                                                    For Each nd As KDNode(Of List(Of Integer)).KDNodeData In kdstart.FindPointsInBoundingBox({current.XS - tolerance, current.XS + tolerance, current.YS - tolerance, current.YS + tolerance})
                                                        For Each m As Integer In nd.value
                                                            If Not m = j AndAlso Not used(m) Then
                                                                Item(i)(m).Swap()
                                                                links.AddFirst(Item(i)(m))
                                                                used(m) = True
                                                                ' Continue While restarts from the new head, so the
                                                                ' head is extended as far as possible before the
                                                                ' tail is tried.
                                                                Continue While
                                                            End If
                                                        Next
                                                    Next
                                                    ' A segment whose end meets the head's start already
                                                    ' points the right way and is prepended unchanged.
                                                    For Each nd As KDNode(Of List(Of Integer)).KDNodeData In kdend.FindPointsInBoundingBox({current.XS - tolerance, current.XS + tolerance, current.YS - tolerance, current.YS + tolerance})
                                                        For Each m As Integer In nd.value
                                                            If Not m = j AndAlso Not used(m) Then
                                                                links.AddFirst(Item(i)(m))
                                                                used(m) = True
                                                                Continue While
                                                            End If
                                                        Next
                                                    Next
                                                    current = Nothing
                                                    ' The tail is tried only once nothing more attaches
                                                    ' to the head.
                                                    current = links.Last.Value
                                                    ' A start meeting the tail's end continues the chain
                                                    ' unchanged.
                                                    For Each nd As KDNode(Of List(Of Integer)).KDNodeData In kdstart.FindPointsInBoundingBox({current.XE - tolerance, current.XE + tolerance, current.YE - tolerance, current.YE + tolerance})
                                                        For Each m As Integer In nd.value
                                                            If Not m = j AndAlso Not used(m) Then
                                                                links.AddLast(Item(i)(m))
                                                                used(m) = True
                                                                Continue While
                                                            End If
                                                        Next
                                                    Next
                                                    ' An end meeting the tail's end means the segment is
                                                    ' reversed before appending.
                                                    For Each nd As KDNode(Of List(Of Integer)).KDNodeData In kdend.FindPointsInBoundingBox({current.XE - tolerance, current.XE + tolerance, current.YE - tolerance, current.YE + tolerance})
                                                        For Each m As Integer In nd.value
                                                            If Not m = j AndAlso Not used(m) Then
                                                                Item(i)(m).Swap()
                                                                links.AddLast(Item(i)(m))
                                                                used(m) = True
                                                                Continue While
                                                            End If
                                                        Next
                                                    Next
                                                    ' Reached only when neither end found an unused
                                                    ' neighbour, which closes this chain.
                                                    Exit While
                                                End While
                                                ' Runs are appended in the order their seeds appear
                                                ' in the original line.
                                                newitem.AddRange(links)
                                            End If
                                        Next
                                        ' Copy all of the data over the old data.
                                        newitem.LineLength = Item(i).LineLength
                                        newitem.Is3D = Item(i).Is3D
                                        newitem.Level = Item(i).Level
                                        newitem.OverrideColor = Item(i).OverrideColor
                                        newitem.Color = Item(i).Color
                                        Item(i) = newitem
                                    End Sub)
        End Sub

        Public Function ToPolylines() As List(Of LevelPolylines)
            ' Each entry keeps the line's index so results can be matched back to this collection;
            ' an empty line still yields an entry with an empty polyline list.
            Dim polylines = New List(Of LevelPolylines)()
            For i = 0 To Count - 1
                polylines.Add(New LevelPolylines() With {.Lines = MyBase.Item(i).ToPolylines(), .Level = MyBase.Item(i).Level, .Index = i})
            Next
            Return polylines
        End Function


#Region "ICadSave getters"

        ''' <summary>
        ''' Returns true if the entire object needs saving.
        ''' </summary>
        ''' <returns>true if the object needs saving</returns>
        Public Overridable Function NeedsSaving() As Boolean
            ' Any line reporting unsaved makes the collection unsaved, and lines are checked
            ' before the collection's own flag.
            For Each l As ContourLined In Me
                If l.NeedsSaving() Then Return True
            Next
            Return _notSaved
        End Function

        ''' <summary>
        ''' mark the object as having been saved.
        ''' </summary>
        Public Overridable Sub MarkAsSaved()
            ' Clears every line, which clears its segments, and then the collection flag.
            For Each l As ContourLined In Me
                l.MarkAsSaved()
            Next
            _notSaved = False
        End Sub
#End Region

#Region "ICadSave setters"
        ''' <summary>
        ''' Copies the class and all members.
        ''' </summary>
        ''' <param name="obj"></param>
        Public Overridable Sub MemberCopy(ByVal obj As Object)
            ' Self-copy is skipped because Clear would empty the source before its lines are read.
            ' DirectCast throws InvalidCastException for an obj that is not a ContourLinesd.
            If Not ReferenceEquals(Me, obj) Then
                Dim c As ContourLinesd = DirectCast(obj, ContourLinesd)
                _is3D = c._is3D
                _rainbowShow = c._rainbowShow
                ' A missing stroke on the source becomes a default LINE_STROKE; otherwise a new
                ' copy is made so the two collections do not share it.
                If c._lineStroke Is Nothing Then
                    _lineStroke = New LINE_STROKE()
                Else
                    _lineStroke = New LINE_STROKE(c._lineStroke)
                End If
                _overrideColor = c._overrideColor
                _overrideContourIndex = c._overrideContourIndex
                For i As Integer = 0 To _color.Length - 1
                    _color(i) = c._color(i)
                Next
                _showExplosions = c._showExplosions
                ' Copied into a new list, or left as Nothing when the source has none.
                _explosionDistance = Nothing
                If Not c._explosionDistance Is Nothing Then
                    _explosionDistance = New List(Of Double)(c._explosionDistance)
                End If

                ' Lines are rebuilt through the ContourLined copy constructor and added through
                ' this class's Add, which marks the copy unsaved. The source's _notSaved is not
                ' copied.
                Clear()
                ' Replace the items list.
                For Each l As ContourLined In c
                    Add(New ContourLined(l))
                Next
            End If
        End Sub
#End Region


        ''' <summary>
        ''' Validates the data in the object.  Throws an InvalidData Exception if there is a problem.
        ''' </summary>
        Public Sub Validate()
            ' Each line validates its segments, and the first exception thrown stops the loop.
            For Each l As ContourLined In Me
                l.Validate()
            Next
        End Sub

    End Class

End Namespace
