' Holds one contour level as an ordered run of line segments. It turns that run into polygons or
' polylines by walking consecutive segments and splitting wherever one segment's end does not meet
' the next segment's start. Property setters and the overridden list mutators raise a private
' dirty flag, and NeedsSaving and MarkAsSaved combine that flag with each segment's own save
' state. MemberCopy does the deep copy behind the copy constructor and rebuilds every segment
' through the segment copy constructor.
Namespace CalroTec.Geometry

    ''' <summary>
    ''' a contour line made of line segments at one level
    ''' </summary>
    <Serializable()>
    <System.Xml.Serialization.XmlRoot("ContourLine")>
    Public Class ContourLined
        Inherits Utilities.PartitionedArray(Of ContourLineSegmentd)

        ''' <summary>
        ''' Dirty flag for this line's own settings and segment list. It starts True, so a newly
        ''' built line reports that it needs saving until MarkAsSaved runs.
        ''' </summary>
        Dim _notSaved As Boolean = True
        Dim _is3D As Boolean = False
        Dim _level As Double = 0
        Dim _lineLength As Double = 0
        Dim _overrideColor As Boolean = False
        ''' <summary>
        ''' Three colour bytes used together with _overrideColor. The Color setter and MemberCopy
        ''' copy into this array rather than replacing it, so the reference stays the same for the
        ''' object's life.
        ''' </summary>
        Dim _color() As Byte = New Byte(2) {}

        ''' <summary>
        ''' Constructor
        ''' </summary>
        Public Sub New()

        End Sub

        ''' <summary>
        ''' Constructor
        ''' </summary>
        ''' <param name="is3D">true if 3D</param>
        ''' <param name="level">level of the line</param>
        Public Sub New(ByVal is3D As Boolean, ByVal level As Double)
            _is3D = is3D
            _level = level
        End Sub

        ''' <summary>
        ''' Copy constructor
        ''' </summary>
        ''' <param name="l">class to copy</param>
        Public Sub New(ByVal l As ContourLined)
            ' The list is empty at this point, so MemberCopy only fills it. The copy stays marked
            ' unsaved because _notSaved starts True and each Add sets it again.
            MemberCopy(l)
        End Sub

        ''' <summary>
        ''' Converts the line into a list of 2D polygons, starting a new one at each gap.
        ''' </summary>
        Public Function To2DListPolygon() As List(Of Polygon2f)
            ' Each segment contributes only its start point. A polygon is closed with the previous
            ' segment's end point when the next start differs from it, tested by exact equality
            ' with no tolerance. Example: (0,0)-(1,0), (1,0)-(1,1), (5,5)-(6,5) gives
            ' [(0,0),(1,0),(1,1)] and [(5,5)]. An empty line gives one empty polygon, and
            ' coordinates are narrowed to Single.
            Dim polygons As List(Of Polygon2f) = New List(Of Polygon2f)()
            Dim polygon As Polygon2f = New Polygon2f()
            For i As Integer = 0 To Count - 1
                If i > 0 Then
                    If MyBase.Item(i - 1).XE <> MyBase.Item(i).XS OrElse MyBase.Item(i - 1).YE <> MyBase.Item(i).YS Then
                        polygon.Add(New Vector2f(CSng(MyBase.Item(i - 1).XE), CSng(MyBase.Item(i - 1).YE)))
                        polygons.Add(polygon)
                        polygon = New Polygon2f()
                    End If
                End If
                polygon.Add(New Vector2f(CSng(MyBase.Item(i).XS), CSng(MyBase.Item(i).YS)))
            Next
            polygons.Add(polygon)
            Return polygons
        End Function

        ''' <summary>
        ''' Converts the line into a list of 3D polygons, starting a new one at each gap.
        ''' </summary>
        Public Function To3DListPolygon() As List(Of Polygon3f)
            ' Same walk as To2DListPolygon, but a gap is also found when only Z differs, so
            ' segments that meet in plan but not in height start a new polygon.
            Dim polygons As List(Of Polygon3f) = New List(Of Polygon3f)()
            Dim polygon As Polygon3f = New Polygon3f()
            For i As Integer = 0 To Count - 1
                If i > 0 Then
                    If MyBase.Item(i - 1).XE <> MyBase.Item(i).XS OrElse MyBase.Item(i - 1).YE <> MyBase.Item(i).YS OrElse MyBase.Item(i - 1).ZE <> MyBase.Item(i).ZS Then
                        polygon.Add(New Vector3f(CSng(MyBase.Item(i - 1).XE), CSng(MyBase.Item(i - 1).YE), CSng(MyBase.Item(i - 1).ZE)))
                        polygons.Add(polygon)
                        polygon = New Polygon3f()
                    End If
                End If
                polygon.Add(New Vector3f(CSng(MyBase.Item(i).XS), CSng(MyBase.Item(i).YS), CSng(MyBase.Item(i).ZS)))
            Next
            polygons.Add(polygon)
            Return polygons
        End Function

        Public Property Is3D() As Boolean
            Get
                Return _is3D
            End Get
            Set(value As Boolean)
                ' The flag is raised only on an actual change, so assigning the current value
                ' leaves a saved line clean; the other scalar setters work the same way.
                If _is3D <> value Then
                    _is3D = value
                    _notSaved = True
                End If
            End Set
        End Property

        Public Property Level() As Double
            Get
                Return _level
            End Get
            Set(value As Double)
                If _level <> value Then
                    _level = value
                    _notSaved = True
                End If
            End Set
        End Property

        Public Property LineLength() As Double
            Get
                Return _lineLength
            End Get
            Set(value As Double)
                If _lineLength <> value Then
                    _lineLength = value
                    _notSaved = True
                End If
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

        Public Property Color() As Byte()
            Get
                Return _color
            End Get
            Set(value As Byte())
                ' The incoming array must hold at least three bytes. Only the first three are
                ' compared and copied, and the flag is raised only if one of them differs.
                If _color(0) <> value(0) OrElse _color(1) <> value(1) OrElse _color(2) <> value(2) Then
                    _color(0) = value(0)
                    _color(1) = value(1)
                    _color(2) = value(2)
                    _notSaved = True
                End If
            End Set
        End Property

        ''' <summary>
        ''' Removes all segments and sets a new level.
        ''' </summary>
        ''' <param name="level">the new level</param>
        Public Sub Reset(ByVal level As Double)
            ' Clears the segments and the length but keeps Is3D, OverrideColor and Color as they
            ' were.
            Clear()
            _level = level
            _lineLength = 0
        End Sub

        ''' <summary>
        ''' Add an entry to the end of the segment array
        ''' </summary>
        ''' <param name="item">item to add</param>
        Public Overloads Sub Add(ByVal item As ContourLineSegmentd)
            MyBase.Add(item)
            _notSaved = True
        End Sub

        Public Overloads Sub Insert(ByVal index As Integer, ByVal item As ContourLineSegmentd)
            MyBase.Insert(index, item)
            _notSaved = True
        End Sub

        ''' <summary>
        ''' The flag is set before removal, so the line is marked unsaved even when the item was
        ''' absent and False is returned.
        ''' </summary>
        Public Overloads Function Remove(ByVal item As ContourLineSegmentd) As Boolean
            _notSaved = True
            Return MyBase.Remove(item)
        End Function

        Public Overloads Sub RemoveAt(ByVal index As Integer)
            _notSaved = True
            MyBase.RemoveAt(index)
        End Sub

        ''' <summary>
        ''' Return the element at the specified index
        ''' </summary>
        ''' <param name="index">the index of the element to return</param>
        Default Public Overloads Property Item(ByVal index As Integer) As ContourLineSegmentd
            Get
                Return MyBase.Item(index)
            End Get
            Set(ByVal value As ContourLineSegmentd)
                MyBase.Item(index) = value
                _notSaved = True
            End Set
        End Property

        Public Sub RescaleNormals(ByVal scaleX As Double, ByVal scaleY As Double, ByVal scaleZ As Double, ByVal scaleOrigin As Vector3d)
            ' Delegates with zero offsets on all three axes.
            RescaleNormals(scaleX, scaleY, scaleZ, scaleOrigin, 0, 0, 0)
        End Sub

        Public Sub RescaleNormals(ByVal scaleX As Double, ByVal scaleY As Double, ByVal scaleZ As Double, ByVal scaleOrigin As Vector3d, ByVal offsetX As Double, ByVal offsetY As Double, ByVal offsetZ As Double)
            ' Each segment rescales its own normal; the line holds no normal data of its own.
            For Each segment As ContourLineSegmentd In Me
                segment.RescaleNormal(scaleX, scaleY, scaleZ, scaleOrigin, offsetX, offsetY, offsetZ)
            Next
        End Sub

        ''' <summary>
        ''' Joins consecutive connected segments into polylines.
        ''' </summary>
        ''' <returns>list of polylines</returns>
        Public Function ToPolylines() As List(Of Polyline3d)
            ' Segments are grouped into runs where each start lies within 0.001 of the previous
            ' end on every axis. A run's polyline holds the first segment's start followed by the
            ' end of every segment in the run. Example: (0,0,0)-(1,0,0), (1.0005,0,0)-(2,0,0),
            ' (5,0,0)-(6,0,0) gives [(0,0,0),(1,0,0),(2,0,0)] and [(5,0,0),(6,0,0)]. An empty line
            ' gives an empty list.
            Dim polylines As List(Of Polyline3d) = New List(Of Polyline3d)()
            Dim index As Integer = 0
            While index < Count
                Dim polyline As Polyline3d = New Polyline3d() From {New Vector3d(MyBase.Item(index).XS, MyBase.Item(index).YS, MyBase.Item(index).ZS), New Vector3d(MyBase.Item(index).XE, MyBase.Item(index).YE, MyBase.Item(index).ZE)}
                index += 1
                Do While index < Count
                    ' Any axis outside the tolerance ends the run, and the outer loop starts a new
                    ' polyline at this same index.
                    If Not (Math.Abs(MyBase.Item(index).XS - MyBase.Item(index - 1).XE) < 0.001) OrElse Not (Math.Abs(MyBase.Item(index).YS - MyBase.Item(index - 1).YE) < 0.001) OrElse Not (Math.Abs(MyBase.Item(index).ZS - MyBase.Item(index - 1).ZE) < 0.001) Then
                        Exit Do
                    End If
                    polyline.Add(New Vector3d(MyBase.Item(index).XE, MyBase.Item(index).YE, MyBase.Item(index).ZE))
                    index += 1
                Loop
                polylines.Add(polyline)
            End While
            Return polylines
        End Function

#Region "ICadSave getters"

        ''' <summary>
        ''' Returns true if the entire object needs saving.
        ''' </summary>
        ''' <returns>true if the object needs saving</returns>
        Public Overridable Function NeedsSaving() As Boolean
            ' One dirty segment is enough, so the loop returns at the first one; segments are
            ' checked before the line's own flag.
            For Each segment As ContourLineSegmentd In Me
                If segment.NeedsSaving() Then Return True
            Next
            Return _notSaved
        End Function

        ''' <summary>
        ''' mark the object as having been saved.
        ''' </summary>
        Public Overridable Sub MarkAsSaved()
            ' Clears every segment's state as well as this line's, mirroring NeedsSaving.
            For Each segment As ContourLineSegmentd In Me
                segment.MarkAsSaved()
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
            ' Copying onto itself is skipped because Clear would empty the source before it is
            ' read.
            If Not ReferenceEquals(Me, obj) Then
                ' DirectCast throws InvalidCastException when obj is not a ContourLined.
                Dim l As ContourLined = DirectCast(obj, ContourLined)
                Clear()
                ' Replace the items list.
                For Each segment As ContourLineSegmentd In l
                    ' Segments are rebuilt through their copy constructor and added through this
                    ' class's Add, which marks the copy unsaved. The source's _notSaved is not
                    ' copied.
                    Add(New ContourLineSegmentd(segment))
                Next
                _is3D = l._is3D
                _level = l._level
                _lineLength = l._lineLength
                _overrideColor = l._overrideColor
                ' Bytes are copied element by element into the existing array, so the two objects
                ' do not share a colour array.
                For i As Integer = 0 To _color.Length - 1
                    _color(i) = l._color(i)
                Next
            End If
        End Sub
#End Region

        ''' <summary>
        ''' Validates the data in the object.  Throws an InvalidData Exception if there is a problem.
        ''' </summary>
        Public Sub Validate()
            ' Each segment validates itself, and the first exception a segment throws propagates
            ' and ends the loop.
            For Each segment As ContourLineSegmentd In Me
                segment.Validate()
            Next
        End Sub

    End Class

End Namespace
