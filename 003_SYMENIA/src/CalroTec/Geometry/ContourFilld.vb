' Holds the triangles of a contour fill in a partitioned array, together with display settings
' kept per source ID and for the whole fill. Three parallel lists are indexed by a triangle's
' SourceID: a visibility flag, an alpha byte, and an explosion offset with three entries per
' source. Add and AddRange grow these lists to cover each new triangle's SourceID, and Clear
' shrinks them to zero. The XML-named string properties carry the lists through serialization.
' Save state is tracked by the container's own flag and by each triangle's flag, and NeedsSaving
' combines the two.
Option Explicit On
Option Infer Off

Namespace CalroTec.Geometry

    <Serializable(), System.Xml.Serialization.XmlRootAttribute("ContourFill")>
    Public Class ContourFilld
        Inherits SVCommon.Utilities.PartitionedArray(Of ContourFillTriangled)

        ''' <summary>
        ''' Indicates if class needs to be saved or not
        ''' </summary>
        Private _notSaved As Boolean = True

        ''' <summary>
        ''' Only stored, compared and copied here; the triangles themselves are not changed when it
        ''' is set.
        ''' </summary>
        Private _is3D As Boolean = False

        ''' <summary>
        ''' One visibility flag per source ID, where the index is a triangle's SourceID; its length
        ''' is kept in step with the alpha and explosion lists by SourceIDCount.
        ''' </summary>
        Private _showSourceID As New List(Of Boolean)
        ''' <summary>
        ''' Default Constructor
        ''' </summary>
        Public Sub New()
        End Sub

        ''' <summary>
        ''' Parameterized constructor
        ''' </summary>
        ''' <param name="is3D">Indicates whether or not the contour is 3D</param>
        Public Sub New(ByVal is3D As Boolean)
            _is3D = is3D
        End Sub

        ''' <summary>
        ''' Copy constructor
        ''' </summary>
        Public Sub New(ByVal c As ContourFilld)
            ' Field initializers have already run, so MemberCopy replaces freshly created empty
            ' lists and arrays rather than shared ones.
            MemberCopy(c)
        End Sub

        ''' <summary>
        ''' Resets object
        ''' </summary>
        Public Sub Reset()
            ' Resolves to this class's Clear, so the per-source lists are emptied along with the
            ' triangles.
            Clear()
        End Sub
        Public Property Is3D() As Boolean
            Get
                Return _is3D
            End Get
            Set(ByVal value As Boolean)
                If _is3D <> value Then
                    _is3D = value
                    _notSaved = True
                End If
            End Set
        End Property
        ''' <summary>
        ''' The count is read from the visibility list, but the setter resizes all three per-source
        ''' lists to it.
        ''' </summary>
        Public Property SourceIDCount() As Integer
            Get
                Return _showSourceID.Count
            End Get
            Set(ByVal value As Integer)
                Dim isChanged As Boolean = False
                If _showSourceID.Count <> value Then
                    ' Growing appends visible flags; for example, going from 0 to 2 gives [True,
                    ' True], alpha [255, 255] and six zero explosion entries.
                    While _showSourceID.Count < value
                        _showSourceID.Add(True)
                    End While
                    ' Shrinking drops entries from the end, so the settings for the lower source
                    ' IDs are kept.
                    If _showSourceID.Count > value Then
                        _showSourceID.RemoveRange(value, _showSourceID.Count - value)
                    End If
                    isChanged = True
                End If
                If _alphaSourceID.Count <> value Then
                    While _alphaSourceID.Count < value
                        _alphaSourceID.Add(CByte(255))
                    End While
                    If _alphaSourceID.Count > value Then
                        _alphaSourceID.RemoveRange(value, _alphaSourceID.Count - value)
                    End If
                    isChanged = True
                End If
                ' The explosion list holds an X, Y, Z triple per source, so its target length is
                ' three times the source count.
                If _explosionDistance.Count <> value * 3 Then
                    While _explosionDistance.Count < value * 3
                        _explosionDistance.Add(0)
                    End While
                    If _explosionDistance.Count > value * 3 Then
                        _explosionDistance.RemoveRange(value * 3, _explosionDistance.Count - value * 3)
                    End If
                    isChanged = True
                End If
                ' The dirty flag is raised only when at least one list actually changed length.
                If isChanged Then
                    _notSaved = True
                End If
            End Set
        End Property
        <System.Xml.Serialization.XmlElementAttribute("ShowSourceID")>
        Public Property XMLShowSourceID() As String
            Get
                Return SVCommon.Utilities.Conversion.Array1DToString(_showSourceID, -1)
            End Get
            Set(ByVal value As String)
                ' Replaces the list with the parsed one without resizing the alpha or explosion
                ' lists to match it.
                _showSourceID = SVCommon.Utilities.Conversion.StringToList1D_Boolean(value)
                _notSaved = True
            End Set
        End Property
        ''' <summary>
        ''' As the Default property, contour(i) reads the visibility flag of source i, not triangle
        ''' i; triangles are reached through Item.
        ''' </summary>
        <System.Xml.Serialization.XmlIgnoreAttribute()>
        Default Public Property ShowSourceID(ByVal index As Integer) As Boolean
            Get
                ' Out-of-range indexes throw instead of growing the list; SourceIDCount or Add
                ' must size it first.
                If ((index < 0) OrElse (index >= _showSourceID.Count)) Then
                    Throw New System.IO.InvalidDataException("Index out of range")
                End If
                Return _showSourceID(index)
            End Get
            Set(ByVal value As Boolean)
                If ((index < 0) OrElse (index >= _showSourceID.Count)) Then
                    Throw New System.IO.InvalidDataException("Index out of range")
                End If
                If _showSourceID(index) <> value Then
                    _showSourceID(index) = value
                    _notSaved = True
                End If
            End Set
        End Property
        ''' <summary>
        ''' Sets every flag in place without raising the dirty flag.
        ''' </summary>
        Public Sub ShowAllSourceID()
            For i As Integer = 0 To _showSourceID.Count - 1
                _showSourceID(i) = True
            Next
        End Sub
        Public Sub HideAllSourceID()
            For i As Integer = 0 To _showSourceID.Count - 1
                _showSourceID(i) = False
            Next
        End Sub

        ''' <summary>
        ''' One alpha byte per source ID; new entries start at 255.
        ''' </summary>
        Private _alphaSourceID As New List(Of Byte)
        <System.Xml.Serialization.XmlElementAttribute("AlphaSourceID")>
        Public Property XMLAlphaSourceID() As String
            Get
                Return SVCommon.Utilities.Conversion.Array1DToString(_alphaSourceID, -1)
            End Get
            Set(ByVal value As String)
                _alphaSourceID = SVCommon.Utilities.Conversion.StringToList1D_Byte(value)
                _notSaved = True
            End Set
        End Property
        Public Property AlphaSourceID(ByVal index As Integer) As Byte
            Get
                If ((index < 0) OrElse (index >= _alphaSourceID.Count)) Then
                    Throw New System.IO.InvalidDataException("Index out of range")
                End If
                Return _alphaSourceID(index)
            End Get
            Set(ByVal value As Byte)
                If ((index < 0) OrElse (index >= _alphaSourceID.Count)) Then
                    Throw New System.IO.InvalidDataException("Index out of range")
                End If
                If _alphaSourceID(index) <> value Then
                    _alphaSourceID(index) = value
                    _notSaved = True
                End If
            End Set
        End Property
        ''' <summary>
        ''' Writes every entry in place, leaving the dirty flag as it was.
        ''' </summary>
        Public Sub AlphaAllSourceID(ByVal value As Byte)
            For i As Integer = 0 To _alphaSourceID.Count - 1
                _alphaSourceID(i) = value
            Next
        End Sub

        Private _lineStroke As New SVSCAD.CADDEF.LINE_STROKE
        Public Property LineStroke() As SVSCAD.CADDEF.LINE_STROKE
            Get
                Return _lineStroke
            End Get
            Set(ByVal Value As SVSCAD.CADDEF.LINE_STROKE)
                ' Marks the fill unsaved only when the new stroke compares as different from the
                ' current one.
                If (_lineStroke <> Value) Then
                    _lineStroke = Value
                    _notSaved = True
                End If
            End Set
        End Property

        Private _overrideColor As Boolean = False
        Public Property OverrideColor() As Boolean
            Get
                Return _overrideColor
            End Get
            Set(ByVal Value As Boolean)
                If _overrideColor <> Value Then
                    _overrideColor = Value
                    _notSaved = True
                End If
            End Set
        End Property

        ''' <summary>
        ''' Fill-wide color; the setter copies three components, so Value needs at least three
        ''' elements and the caller's array is not kept.
        ''' </summary>
        Private _color(2) As Byte
        Public Property Color() As Byte()
            Get
                ' Returns the internal array itself, so writes through it change the color without
                ' touching the dirty flag.
                Return _color
            End Get
            Set(ByVal Value As Byte())
                If (_color(0) <> Value(0)) OrElse (_color(1) <> Value(1)) OrElse (_color(2) <> Value(2)) Then
                    _color(0) = Value(0)
                    _color(1) = Value(1)
                    _color(2) = Value(2)
                    _notSaved = True
                End If
            End Set
        End Property

        Private _showExplosions As Boolean = False
        ''' <summary>
        ''' Gets or sets a value indicating whether explosions are shown.
        ''' </summary>
        ''' <value>
        ''' True if explosions are shown, false otherwise.
        ''' </value>
        Public Property ShowExplosions() As Boolean
            Get
                Return _showExplosions
            End Get
            Set(ByVal value As Boolean)
                If _showExplosions <> value Then
                    _showExplosions = value
                    _notSaved = True
                End If
            End Set
        End Property

        ''' <summary>
        ''' Flattened X, Y, Z offsets: source i uses elements 3i, 3i+1 and 3i+2.
        ''' </summary>
        Private _explosionDistance As New List(Of Double)
        <System.Xml.Serialization.XmlElementAttribute("ExplosionDistance")>
        Public Property XMLExplosionDistance() As String
            Get
                Return SVCommon.Utilities.Conversion.Array1DToString(_explosionDistance, -1)
            End Get
            Set(ByVal value As String)
                _explosionDistance = SVCommon.Utilities.Conversion.StringToList1D_Double(value)
                _notSaved = True
            End Set
        End Property
        Public Property ExplosionDistanceSourceID(ByVal index As Integer, ByVal axis As Integer) As Double
            Get
                ' The bound is Count \ 3, so only whole triples are addressable; with 7 entries,
                ' index 2 is rejected.
                If ((index < 0) OrElse (index >= _explosionDistance.Count \ 3)) Then
                    Throw New System.IO.InvalidDataException("Index out of range")
                End If
                If ((axis < 0) OrElse (axis >= 3)) Then
                    Throw New System.IO.InvalidDataException("Index out of range")
                End If
                ' For example, index 2 and axis 1 give element 2 * 3 + 1 = 7.
                Return _explosionDistance(index * 3 + axis)
            End Get
            Set(ByVal value As Double)
                If ((index < 0) OrElse (index >= _explosionDistance.Count \ 3)) Then
                    Throw New System.IO.InvalidDataException("Index out of range")
                End If
                If ((axis < 0) OrElse (axis >= 3)) Then
                    Throw New System.IO.InvalidDataException("Index out of range")
                End If
                If _explosionDistance(index * 3 + axis) <> value Then
                    _explosionDistance(index * 3 + axis) = value
                    _notSaved = True
                End If
            End Set
        End Property

        ''' <summary>
        ''' Add a triangle to the list
        ''' </summary>
        ''' <param name="item">Item to add</param>
        Public Overloads Sub Add(ByVal item As ContourFillTriangled)
            ' Nothing is stored too, but it does not change the source count.
            MyBase.Add(item)
            If (item IsNot Nothing) Then
                ' Grows the per-source lists to cover this SourceID and never shrinks them; with a
                ' count of 2, a triangle with SourceID 4 raises it to 5. The default SourceID of
                ' -1 gives Max(count, 0), which leaves the count unchanged.
                SourceIDCount = Math.Max(SourceIDCount, item.SourceID + 1)
            End If

            'assume that the item just added hasn't been saved
            _notSaved = True
        End Sub

        ''' <summary>
        ''' Adds a triangle to the list and increment source IDs
        ''' </summary>
        ''' <param name="collection">Collection of triangles to add</param>
        Public Overloads Sub AddRange(ByVal collection As System.Collections.Generic.IEnumerable(Of ContourFillTriangled))
            ' Going through Add keeps the per-source lists sized and the dirty flag raised for
            ' each triangle.
            For Each t As ContourFillTriangled In collection
                Add(t)
            Next
        End Sub

        ''' <summary>
        ''' Completely clears list of triangles
        ''' </summary>
        Public Overloads Sub Clear()
            ' Empties the three per-source lists before the triangles go, so a cleared fill starts
            ' again from source count 0.
            SourceIDCount = 0
            MyBase.Clear()
        End Sub

        ''' <summary>
        ''' Gets the triangle that is at a given index
        ''' </summary>
        ''' <param name="index">Index of triangle to index</param>
        ''' <returns>Trianlge at the given index</returns>
        Public Overloads Property Item(ByVal index As Integer) As ContourFillTriangled
            Get
                ' Returns the stored reference, so changes to the triangle show up through its own
                ' NeedsSaving rather than through this flag.
                Return MyBase.Item(index)
            End Get
            Set(ByVal value As ContourFillTriangled)
                ' Unlike Add, replacing a slot does not resize the per-source lists for the new
                ' triangle's SourceID.
                MyBase.Item(index) = value

                'assume that the item just added hasn't been saved
                _notSaved = True
            End Set
        End Property

        ''' <summary>
        ''' Recalculate normals on scaled values
        ''' </summary>
        ''' <param name="scaleX">Scaling factor for x axis</param>
        ''' <param name="scaleY">Scaling factor for y axis</param>
        ''' <param name="scaleZ">Scaling factor for z axis</param>
        ''' <param name="scaleOrigin">Location which contour fill is scaled around</param>
        Public Sub RescaleNormals(ByVal scaleX As Double, ByVal scaleY As Double, ByVal scaleZ As Double, ByVal scaleOrigin As Vector3d)
            RescaleNormals(scaleX, scaleY, scaleZ, scaleOrigin, 0.0, 0.0, 0.0)
        End Sub

        ''' <summary>
        ''' Recalculate normals on scaled values
        ''' </summary>
        ''' <param name="scaleX">Scaling factor for x axis</param>
        ''' <param name="scaleY">Scaling factor for y axis</param>
        ''' <param name="scaleZ">Scaling factor for z axis</param>
        ''' <param name="scaleOrigin">Location which contour fill is scaled around</param>
        ''' <param name="offsetX">Offset in x direction</param>
        ''' <param name="offsetY">Offset in y direction</param>
        ''' <param name="offsetZ">Offset in z direction</param>
        Public Sub RescaleNormals(ByVal scaleX As Double, ByVal scaleY As Double, ByVal scaleZ As Double, ByVal scaleOrigin As Vector3d, ByVal offsetX As Double, ByVal offsetY As Double, ByVal offsetZ As Double)

            ' Each triangle rebuilds its scaled vertices from its unscaled ones, so repeated calls
            ' replace rather than compound earlier scaling and offsets.
            For Each t As ContourFillTriangled In Me
                If (t IsNot Nothing) Then
                    t.RescaleNormal(scaleX, scaleY, scaleZ, scaleOrigin, offsetX, offsetY, offsetZ)
                End If
            Next t

        End Sub

        ''' <summary>
        ''' Invalidates normals
        ''' </summary>
        Public Sub InvalidateNormals()
            ' Only the first triangle's normal is zeroed; AreNormalsValid reads the same triangle,
            ' so triangle 0 stands for the whole set.
            If Me.Length > 0 Then
                Item(0).InvalidateNormal()
            End If
        End Sub

        ''' <summary>
        ''' Checks if normals are valid
        ''' </summary>
        ''' <returns>True if normals are valid, otherwise False</returns>
        Public Function AreNormalsValid() As Boolean
            ' An empty fill counts as valid; otherwise the result is whether triangle 0 has a
            ' nonzero normal.
            Return ((Me.Length = 0) OrElse Item(0).IsNormalValid())
        End Function

        ''' <summary>
        ''' Indicates whether or not data needs to be saved
        ''' </summary>
        ''' <returns>True if file needs to be saved, otherwise False</returns>
        ''' <remarks>
        ''' Method checks if data has been modified before this time
        ''' </remarks>
        Public Overridable Function NeedsSaving() As Boolean
            ' Returns on the first dirty triangle, then falls back to the container's own flag.
            For Each t As ContourFillTriangled In Me
                If (t IsNot Nothing) Then
                    If t.NeedsSaving Then
                        Return True
                    End If
                End If
            Next

            Return _notSaved
        End Function

        ''' <summary>
        ''' Mark as saved
        ''' </summary>
        Public Overridable Sub MarkAsSaved()

            ' Clears each triangle's flag as well as the container's, so a following NeedsSaving
            ' returns False until something changes.
            For Each t As ContourFillTriangled In Me
                If (t IsNot Nothing) Then
                    t.MarkAsSaved()
                End If
            Next

            _notSaved = False
        End Sub

        ''' <summary>
        ''' Copies class member to current instance
        ''' </summary>
        Public Overridable Sub MemberCopy(ByVal obj As Object)
            ' Copying onto itself would clear the triangles before reading them, so that case
            ' returns early.
            If Object.ReferenceEquals(Me, obj) Then
                Exit Sub
            End If
            'cast to the correct class
            Dim s As ContourFilld = CType(obj, ContourFilld)

            'if we are here then we are using different instances

            _is3D = s._is3D

            ' Each list is copied into a new one so the two instances share no list; a missing
            ' source list stays Nothing here.
            _showSourceID = Nothing
            If s._showSourceID IsNot Nothing Then
                _showSourceID = New List(Of Boolean)(s._showSourceID)
            End If
            _alphaSourceID = Nothing
            If s._alphaSourceID IsNot Nothing Then
                _alphaSourceID = New List(Of Byte)(s._alphaSourceID)
            End If
            ' The stroke is rebuilt through its copy constructor, or created with defaults when
            ' the source has none.
            If s._lineStroke Is Nothing Then
                _lineStroke = New SVSCAD.CADDEF.LINE_STROKE()
            Else
                _lineStroke = New SVSCAD.CADDEF.LINE_STROKE(s._lineStroke)
            End If
            _overrideColor = s._overrideColor
            ' Copied element by element into this instance's own three-byte array.
            For i As Integer = 0 To _color.Length - 1
                _color(i) = s._color(i)
            Next
            _showExplosions = s._showExplosions
            _explosionDistance = Nothing
            If s._explosionDistance IsNot Nothing Then
                _explosionDistance = New List(Of Double)(s._explosionDistance)
            End If

            ' MyBase.Clear is used because this class's Clear would set SourceIDCount to 0 and
            ' wipe the per-source lists just copied.
            MyBase.Clear()
            For Each t As ContourFillTriangled In s
                ' Each triangle is cloned, and Add leaves this fill marked unsaved and widens the
                ' per-source lists if a triangle's SourceID is past their copied length.
                Me.Add(New ContourFillTriangled(t))
            Next

        End Sub

        ''' <summary>
        ''' Validates contour fill
        ''' </summary>
        Public Sub Validate()

            ' Forwards validation to every non-null triangle; the container checks nothing of its
            ' own.
            For Each t As ContourFillTriangled In Me
                If (t IsNot Nothing) Then
                    t.Validate()
                End If
            Next

        End Sub
    End Class

End Namespace
