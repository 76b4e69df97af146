Option Explicit On
Option Strict On

Imports System.Math
Imports System.Xml.Serialization
Imports SYMENIA.CalroTec.Algorithms
Imports SYMENIA.SVSFEModels.GeneralDEF
Imports SYMENIA.CalroTec.Utilities

Namespace CalroTec.Geometry

    ''' <summary>
    ''' Defines the a grid of (X,Y, Z) values and meta data. {all single precision}
    ''' </summary>
    <Serializable()> _
   <XmlRoot("Grid")> _
    Public Class Gridf
        Implements ICloneable, AcceptsVisitors

#Region " Inner Class "

        'This class contains intersection information for one grid and one polygon.
        Public Class PolyData
            Implements ICloneable

            ''' <summary>
            ''' One flag per grid vertex at _nX * iy + ix, True where the vertex lies inside or on
            ''' the outline. Filled only for DATA surfaces.
            ''' </summary>
            Public PointMap() As Boolean = Nothing
            ''' <summary>
            ''' Three consecutive vertices per triangle.
            ''' </summary>
            Public Triangles As Polygon3f = New Polygon3f
            ''' <summary>
            ''' One normal per vertex of Triangles.
            ''' </summary>
            Public Normals As Polygon3f = New Polygon3f
            ''' <summary>
            ''' Filled with one upward normal per vertex when an outline is added.
            ''' CalculateOrientation rebuilds it from Triangles.
            ''' </summary>
            Public FaceNormals As Polygon3f = New Polygon3f
            ''' <summary>
            ''' One value per vertex of Triangles, sized by AddPolygonIntersection. Negative values
            ''' lower the vertex when drawn.
            ''' </summary>
            Public OffsetZ() As Single = Nothing

            Public Function Clone() As Object Implements ICloneable.Clone

                Dim pd = New PolyData
                pd.MemberCopy(Me)
                Return pd

            End Function

            ''' <summary>
            ''' PointMap and OffsetZ are copied element by element, so the clone's arrays are
            ''' separate from the source's.
            ''' </summary>
            Private Sub MemberCopy(ByVal source As PolyData)

                PointMap = Nothing
                If (Not source.PointMap Is Nothing) Then
                    ReDim PointMap(source.PointMap.Length - 1)
                    For i As Integer = 0 To source.PointMap.Length - 1
                        PointMap(i) = source.PointMap(i)
                    Next i
                End If

                Triangles = New Polygon3f(source.Triangles)
                Normals = New Polygon3f(source.Normals)
                FaceNormals = New Polygon3f(source.FaceNormals)

                OffsetZ = Nothing
                If (Not source.OffsetZ Is Nothing) Then
                    ReDim OffsetZ(source.OffsetZ.Length - 1)
                    For i As Integer = 0 To source.OffsetZ.Length - 1
                        OffsetZ(i) = source.OffsetZ(i)
                    Next i
                End If

            End Sub

        End Class

#End Region

#Region " Constants "
        ''' <summary>
        ''' Data value that represents a Gridf as not defined.
        ''' </summary>
        Public Shared NOT_DEFINED As Single = Single.NaN
        Public Enum SURFACE_TYPE_OPTIONS
            GRID = 1
            TIN = 2
        End Enum
#End Region

#Region " Members "

        ''' <summary>
        ''' Starts True, so a new grid, including one built by copying, reports NeedsSaving until
        ''' MarkAsSaved.
        ''' </summary>
        Private _notSaved As Boolean = True
        Private _id As Integer = 0
        Private _key As Integer = -1

        Private _surfaceOption As SURFACE_DEFINITION_OPTIONS = SURFACE_DEFINITION_OPTIONS.DATA
        Private _surfaceType As SURFACE_TYPE_OPTIONS = SURFACE_TYPE_OPTIONS.GRID
        Private _surfaceConstant As Single = 0 'm
        Private _modifierSurfaceRelative As Single = 0
        Private _relativeSurfaceID As Integer = -1

        Private _nX As Integer = 0
        Private _nY As Integer = 0
        Private _valueX() As Single = Nothing 'm
        Private _valueY() As Single = Nothing 'm
        ''' <summary>
        ''' Z values are stored row by row, with X varying fastest: the value at (ix, iy) is
        ''' _valueZ(_nX * iy + ix). Example: with _nX = 4, point (2, 1) is index 6. PointMap,
        ''' _normal and _offsetZ use the same index.
        ''' </summary>
        Private _valueZ() As Single = Nothing 'm

        Private _meshNodes As Polygon3f = Nothing
        Private _meshIndexes As List(Of Integer) = Nothing
        Private _normal() As Vector3f = Nothing
        ''' <summary>
        ''' Two entries per grid index: 2 * (_nX * iy + ix) is the cell triangle holding corner (ix,
        ''' iy), and the next entry is the one holding corner (ix + 1, iy + 1).
        ''' </summary>
        Private _faceNormal() As Vector3f = Nothing
        Private _offsetZ() As Single = Nothing
        ''' <summary>
        ''' One entry per AddPolygonIntersection call since the last ClearPolygonIntersections. The
        ''' newest is always last.
        ''' </summary>
        Private _polyData As List(Of PolyData) = New List(Of PolyData)

        Private _kdTree As SortedList(Of String, Int32) = Nothing
        Private _scatter As Polygon3f = New Polygon3f
        ''' <summary>
        ''' These hold sounding lists read from XML until Validate moves them into _scatter and sets
        ''' them to Nothing.
        ''' </summary>
        Private _sx As ArrayList = Nothing
        Private _sy As ArrayList = Nothing
        Private _sz As ArrayList = Nothing

        Private Const INVALID_KEY As Integer = -1

        Private _TIN_TRIANGLED As Boolean = False
        Private _TIN_INTERPOLATION_INITIALIZED As Boolean = False
#End Region

#Region " Construction "

        ''' <summary>
        ''' Allocates a new, empty grid.
        ''' </summary>
        Public Sub New()
        End Sub

        ''' <summary>
        ''' Allocates a Gridf with the given key.
        ''' </summary>
        Public Sub New(ByVal key As Integer)

            _key = key

        End Sub

        ''' <summary>
        ''' Allocates a Gridf with the given number of gridlines.
        ''' </summary>
        Public Sub New(ByVal nX As Integer, ByVal nY As Integer)

            _nX = nX
            _nY = nY
            ' X, Y and Z start filled with zeros. The normal arrays hold Nothing until
            ' CalculateOrientation.
            ReAllocateArrays()

        End Sub

        ''' <summary>
        ''' Allocates a grid with the given key and number of gridlines.
        ''' </summary>
        Public Sub New(ByVal key As Integer, ByVal nX As Integer, ByVal nY As Integer)

            _key = key
            _nX = nX
            _nY = nY
            ReAllocateArrays()

        End Sub

        ''' <summary>
        ''' Allocates a grid with a copy of a given grid's properties and data.
        ''' </summary>
        Public Sub New(ByVal g As Gridf)

            MemberCopy(g)

        End Sub

        ''' <summary>
        ''' Allocates a Gridf with a copy of the given grid's properties and data, with a new key.
        ''' </summary>
        Public Sub New(ByVal key As Integer, ByVal g As Gridf)

            MemberCopy(g)
            _key = key

        End Sub

#End Region

#Region " Properties "

        ''' <summary>
        ''' Gets or sets the database id, used when the Gridf is being written to the database.
        ''' </summary>
        <XmlIgnore()> _
        Public Property ID() As Integer
            Get

                'Return the id.
                Return _id

            End Get
            Set(ByVal value As Integer)

                'Set the id.
                If _id <> value Then
                    ' Unlike the other setters this does not set _notSaved, so a new database id
                    ' alone never makes NeedsSaving return True.
                    _id = value
                End If

            End Set
        End Property

        ''' <summary>
        ''' Gets the key, a unique integer that identifies the Gridf within its container.
        ''' </summary>
        <XmlIgnore()> _
        Public Property Key() As Integer
            Get

                'Return the key.
                Return _key

            End Get
            Set(ByVal value As Integer)

                'Set the key.
                If _key <> value Then
                    _key = value
                    _notSaved = True
                End If

            End Set
        End Property
        <XmlAttribute("Key")> _
        Public Property XMLKey() As String
            Get

                'Return the key.
                If _key = INVALID_KEY Then
                    ' Returning Nothing leaves the Key attribute out of the XML while the key is
                    ' invalid.
                    Return Nothing
                Else
                    Return _key.ToString()
                End If

            End Get
            Set(ByVal value As String)

                Dim newKey As Integer = INVALID_KEY
                ' Text that does not parse as an integer resets the key to INVALID_KEY.
                If Int32.TryParse(value, newKey) Then
                    If _key <> newKey Then
                        _key = newKey
                        _notSaved = True
                    End If
                ElseIf _key <> INVALID_KEY Then
                    _key = INVALID_KEY
                    _notSaved = True
                End If

            End Set
        End Property

        ''' <summary>
        ''' Gets or sets the grid's surface type (constant, surface array, mesh arrays, etc.).
        ''' </summary>
        Public Property SurfaceOption() As SURFACE_DEFINITION_OPTIONS
            Get

                'Return the surface option.
                Return _surfaceOption

            End Get
            Set(ByVal value As SURFACE_DEFINITION_OPTIONS)

                'Set the surface option.
                If _surfaceOption <> value Then
                    _surfaceOption = value
                    _notSaved = True
                End If

            End Set
        End Property

        ''' <summary>
        ''' Gets or sets the grid's surface type (gridded or triangulated).
        ''' </summary>
        Public Property SurfaceType() As SURFACE_TYPE_OPTIONS
            Get

                'Return the surface type.
                Return _surfaceType

            End Get
            Set(ByVal value As SURFACE_TYPE_OPTIONS)

                'Set the surface type.
                If _surfaceType <> value Then
                    _surfaceType = value
                    _notSaved = True
                End If

            End Set
        End Property

        ''' <summary>
        ''' Gets/sets the constant z value of the grid.
        ''' </summary>
        Public Property SurfaceConstant() As Single
            Get

                'Return the constant.
                Return _surfaceConstant

            End Get
            Set(ByVal value As Single)

                'Set the constant.
                If _surfaceConstant <> value Then
                    _surfaceConstant = value
                    _notSaved = True
                End If

            End Set
        End Property

        ''' <summary>
        ''' Gets/sets the surface modifier relative to the surface's 'm_relativeSurfaceID'.
        ''' </summary>
        Public Property ModifierSurfaceRelative() As Single
            Get

                'Return the modifier.
                Return _modifierSurfaceRelative

            End Get
            Set(ByVal value As Single)

                'Set the modifier.
                If _modifierSurfaceRelative <> value Then
                    _modifierSurfaceRelative = value
                    _notSaved = True
                End If

            End Set
        End Property

        ''' <summary>
        ''' Gets/sets the surface id this surface is relative to.
        ''' </summary>
        Public Property RelativeSurfaceID() As Integer
            Get

                'Return the id.
                Return _relativeSurfaceID

            End Get
            Set(ByVal value As Integer)

                'Set the id.
                If _relativeSurfaceID <> value Then
                    _relativeSurfaceID = value
                    _notSaved = True
                End If

            End Set
        End Property

        ''' <summary>
        ''' Gets/sets the number of gridlines in the X and Y directions.
        ''' </summary>
        <XmlAttribute()> _
        Public Property NX() As Integer
            Get

                'Return the number of gridlines in the X-direction.
                Return _nX

            End Get
            Set(ByVal value As Integer)

                'Change _nX, the real number of columns.
                If _nX <> value Then

                    'If the number of gridlines in the X-direction changed, reallocate all arrays.
                    _nX = value
                    ' Z values keep their flat index, so existing rows shift to other columns.
                    ' InsertGridLineX adds a column with values kept in place.
                    ReAllocateArrays()
                    _notSaved = True

                End If

            End Set
        End Property
        <XmlAttribute()> _
        Public Property NY() As Integer
            Get

                'Return the number of gridlines in the Y-direction.
                Return _nY

            End Get
            Set(ByVal value As Integer)

                'Change _nY, the real number of rows.
                If _nY <> value Then

                    'If the number of gridlines in the Y-direction changed, reallocate all arrays.
                    _nY = value
                    ReAllocateArrays()
                    _notSaved = True

                End If

            End Set
        End Property

        ''' <summary>
        ''' Gets or sets the (X,Y) coordinates for gridline points.
        ''' </summary>
        Public Property Grid_Xs() As String
            Get

                'Return the coordinate data.
                Return Conversion.Array1DToString(_valueX, -1)

            End Get
            Set(ByVal value As String)

                Dim newXs() As Single = Conversion.StringToArray1D_Single(value)
                If (newXs Is Nothing) Then
                    _nX = 0
                Else
                    _nX = newXs.Length
                End If
                ReAllocateArrays()
                ' The parsed array itself is kept. ReAllocateArrays ran first to size Z and the
                ' per-vertex arrays for the new _nX.
                _valueX = newXs
                _notSaved = True

            End Set
        End Property
        <XmlIgnore()> _
        Public Property X(ByVal item As Integer) As Single
            Get

                'Return the X-value for the given gridline point.
                If _valueX Is Nothing Then
                    Throw New System.IndexOutOfRangeException("No X data to read!")
                End If
                Return _valueX(item)

            End Get
            Set(ByVal value As Single)

                'Set the X-value for the given gridline point.
                If _valueX Is Nothing Then
                    Throw New System.IndexOutOfRangeException("No X array to write to!")
                End If
                If _valueX(item) <> value Then
                    _valueX(item) = value
                    _notSaved = True
                End If

            End Set
        End Property
        <XmlIgnore()> _
        Public Property X() As Single()
            Get

                'Return the X-values array.
                If (_valueX Is Nothing) Then
                    Throw New System.IndexOutOfRangeException("No X data to read!")
                End If
                ' Returns the stored array, so writes through it do not set _notSaved.
                Return _valueX

            End Get
            Set(ByVal value As Single())

                'Set the X-values array.
                If (value Is Nothing) Then
                    _nX = 0
                Else
                    _nX = value.Length
                End If
                ReAllocateArrays()
                ' Copies into the array ReAllocateArrays sized, so the caller's array is not kept,
                ' unlike Grid_Xs.
                For i As Integer = 0 To _nX - 1
                    _valueX(i) = value(i)
                Next i
                _notSaved = True

            End Set
        End Property

        Public Property Grid_Ys() As String
            Get

                'Return the coordinate data.
                Return Conversion.Array1DToString(_valueY, -1)

            End Get
            Set(ByVal value As String)

                Dim newYs() As Single = Conversion.StringToArray1D_Single(value)
                If (newYs Is Nothing) Then
                    _nY = 0
                Else
                    _nY = newYs.Length
                End If
                ReAllocateArrays()
                _valueY = newYs
                _notSaved = True

            End Set
        End Property
        Public Property Y(ByVal item As Integer) As Single
            Get

                'Return the Y-value for the given gridline point.
                If _valueY Is Nothing Then
                    Throw New System.IndexOutOfRangeException("No Y data to read!")
                End If
                Return _valueY(item)

            End Get
            Set(ByVal value As Single)

                'Set the Y-value for the given gridline point.
                If _valueY Is Nothing Then
                    Throw New System.IndexOutOfRangeException("No Y array to write!")
                End If
                If _valueY(item) <> value Then
                    _valueY(item) = value
                    _notSaved = True
                End If

            End Set
        End Property
        <XmlIgnore()> _
        Public Property Y() As Single()
            Get

                'Return the Y-values array.
                If (_valueY Is Nothing) Then
                    Throw New System.IndexOutOfRangeException("No Y data to read!")
                End If
                Return _valueY

            End Get
            Set(ByVal value As Single())

                'Set the Y-values.
                If (value Is Nothing) Then
                    _nY = 0
                Else
                    _nY = value.Length
                End If
                ReAllocateArrays()
                For i As Integer = 0 To _nY - 1
                    _valueY(i) = value(i)
                Next i
                _notSaved = True

            End Set
        End Property

        ''' <summary>
        ''' Gets or sets the Z-values of the gridline points.
        ''' </summary>
        ''' <remarks>Datatype is single precision.</remarks>
        Public Property Grid_Zs() As String
            Get

                'Return the Z data.
                Return Conversion.Array1DToString(_valueZ, -1)

            End Get
            Set(ByVal value As String)

                ' Accepted forms are Nothing (only for an empty grid), exactly _nX * _nY values,
                ' or (value, flag) pairs. The test uses _nX and _nY, so NX and NY (or Grid_Xs and
                ' Grid_Ys) must be set first.
                Dim newZs() As Single = Conversion.StringToArray1D_Single(value)

                If newZs Is Nothing Then

                    ' Nothing is accepted only when the grid has no vertices.
                    If (_nX * _nY) <> 0 Then Throw New System.IndexOutOfRangeException("Z data does not match X / Y array!")
                    _valueZ = newZs

                ElseIf _nX * _nY = newZs.Length Then

                    ' The parsed array is kept as is. A list of exactly _nX * _nY values is always
                    ' read as plain values, never as pairs.
                    _valueZ = newZs

                ElseIf _nX * _nY <= newZs.Length \ 2 OrElse _
                       _nX * _nY = (newZs.Length \ 2) - 1 Then

                    ' Pair form: the value is at 2i and the flag at 2i + 1. A flag of exactly 1
                    ' keeps the value; anything else stores 0. Values go into the existing
                    ' _valueZ, which must already hold _nX * _nY entries. Example: _nX * _nY = 2
                    ' and parsed values {5, 1, 7, 0} give {5, 0}. With an empty grid, any
                    ' non-empty list passes and nothing is stored.
                    For i As Integer = 0 To (_nX * _nY) - 1
                        If (newZs(2 * i + 1) = 1.0F) Then
                            _valueZ(i) = newZs(2 * i)
                        Else
                            _valueZ(i) = 0.0F
                        End If
                    Next

                Else

                    Throw New System.IndexOutOfRangeException("Z data does not match X / Y array!")

                End If

                _notSaved = True

            End Set
        End Property
        ''' <summary>
        ''' Gets or sets the Z-value of the gridline point at the given gridline indexes.
        ''' </summary>
        ''' <remarks>Datatype is single precision.</remarks>
        Public Property Z(ByVal ix As Integer, ByVal iy As Integer) As Single
            Get

                'Return the Z data.
                If (_valueZ Is Nothing) Then
                    Throw New System.IndexOutOfRangeException("No Z data to read!")
                End If
                Return _valueZ(_nX * iy + ix)

            End Get
            Set(ByVal value As Single)

                'Set the Z-value.
                If (_valueZ Is Nothing) Then
                    Throw New System.IndexOutOfRangeException("No Z array to write!")
                End If
                ' NaN never equals itself, so writing NOT_DEFINED always sets _notSaved, even over
                ' a NaN.
                If _valueZ(_nX * iy + ix) <> value Then
                    _valueZ(_nX * iy + ix) = value
                    _notSaved = True
                End If

            End Set
        End Property
        ''' <summary>
        ''' Gets or sets the Z-values of the gridline points.
        ''' </summary>
        ''' <remarks>Datatype is single precision.</remarks>
        <XmlIgnore()> _
        Public Property Z() As Single()
            Get

                'Return the Z data.
                If (_valueZ Is Nothing) Then
                    Throw New System.IndexOutOfRangeException("No Z data to read!")
                End If
                ' Returns the stored array, so writes through it do not set _notSaved.
                Return _valueZ

            End Get
            Set(ByVal value As Single())

                'Set the Z-values array.
                If (value Is Nothing) Then
                    If _nX * _nY <> 0 Then Throw New System.IndexOutOfRangeException("Z data does not match X / Y array!")
                ElseIf _nX * _nY <> value.Length Then
                    Throw New System.IndexOutOfRangeException("Z data does not match X / Y array!")
                End If
                For i As Integer = 0 To _nX * _nY - 1
                    _valueZ(i) = value(i)
                Next i
                _notSaved = True

            End Set
        End Property

        ''' <summary>
        ''' Returns the current minimum Z value in the array.
        ''' </summary>
        ''' <value>Read only.</value>
        Public ReadOnly Property MinimumZ() As Single
            Get

                'Return the lowest value in the array.
                If _valueZ Is Nothing Then
                    Throw New System.IndexOutOfRangeException("No Z data to read!")
                End If
                ' NaN values never win the comparison, so undefined points are skipped. An empty
                ' array returns Single.MaxValue.
                Dim zMin As Single = Single.MaxValue
                For Each zValue As Single In _valueZ
                    If zMin > zValue Then
                        zMin = zValue
                    End If
                Next zValue
                Return zMin

            End Get
        End Property

        ''' <summary>
        ''' Returns the current maximum Z value in the array.
        ''' </summary>
        ''' <value>Read only.</value>
        Public ReadOnly Property MaximumZ() As Single
            Get

                If _valueZ Is Nothing Then
                    Throw New System.IndexOutOfRangeException("No Z data to read!")
                End If
                ' NaN values are skipped. An empty array returns Single.MinValue.
                Dim maxZ As Single = Single.MinValue
                For Each zValue As Single In _valueZ
                    If maxZ < zValue Then
                        maxZ = zValue
                    End If
                Next zValue
                Return maxZ

            End Get
        End Property

        ''' <summary>
        ''' Gets or sets a (X,Y,Z) triplicate at a given position in the gridline points.
        ''' </summary>
        ''' <remarks>Datatype is Vector3f structure.</remarks>
        Public Property Point(ByVal ix As Integer, ByVal iy As Integer) As Vector3f
            Get

                'Return the Z data.
                If _valueX Is Nothing Then
                    Throw New System.IndexOutOfRangeException("No X data to read!")
                ElseIf _valueY Is Nothing Then
                    Throw New System.IndexOutOfRangeException("No Y data to read!")
                ElseIf _valueZ Is Nothing Then
                    Throw New System.IndexOutOfRangeException("No Z data to read!")
                End If
                Return New Vector3f(_valueX(ix), _valueY(iy), _valueZ(_nX * iy + ix))

            End Get
            Set(ByVal value As Vector3f)
                If _valueX Is Nothing Then
                    Throw New System.IndexOutOfRangeException("No X data to read!")
                ElseIf _valueY Is Nothing Then
                    Throw New System.IndexOutOfRangeException("No Y data to read!")
                ElseIf _valueZ Is Nothing Then
                    Throw New System.IndexOutOfRangeException("No Z data to read!")
                End If

                ' X(ix) is shared by the whole column and Y(iy) by the whole row. Setting one
                ' point therefore moves its gridlines for every other point on them.
                If _valueX(ix) <> value.X Then
                    _valueX(ix) = value.X
                    _notSaved = True
                End If
                If _valueY(iy) <> value.Y Then
                    _valueY(iy) = value.Y
                    _notSaved = True
                End If
                If _valueZ(_nX * iy + ix) <> value.Z Then
                    _valueZ(_nX * iy + ix) = value.Z
                    _notSaved = True
                End If

            End Set
        End Property

        ''' <summary>
        ''' Gets/sets the nodes for a gridf defined with surface set to mesh input (optional).
        ''' </summary>
        ''' <value>Null if no mesh nodes has been defined, or if it has not been initialized.</value>
        Public Property MeshNodes() As Polygon3f
            Get
                Return _meshNodes
            End Get
            Set(ByVal value As Polygon3f)

                ' The given Polygon3f is kept by reference. NeedsSaving also asks it for its own
                ' unsaved state.
                _meshNodes = value
                _notSaved = True

            End Set
        End Property

        ''' <summary>
        ''' Gets/sets the node indexes for a gridf defined with surface set to mesh input (optional).
        ''' </summary>
        ''' <value>Null if not initialized.</value>
        <XmlIgnore()> _
        Public Property MeshIndexes() As List(Of Integer)
            Get
                Return _meshIndexes
            End Get
            Set(ByVal value As List(Of Integer))

                _meshIndexes = value
                _notSaved = True

            End Set
        End Property
        <XmlElement("MeshIndexes")> _
        Public Property XMLMeshIndexes() As String
            Get
                ' An empty or missing index list writes Nothing, which leaves the element out of
                ' the XML.
                If (_meshIndexes Is Nothing) OrElse (_meshIndexes.Count = 0) Then
                    Return Nothing
                Else
                    Return Conversion.Array1DToString(_meshIndexes.ToArray(), -1)
                End If
            End Get
            Set(ByVal value As String)
                _meshIndexes = Conversion.StringToList1D_Integer(value)
                _notSaved = True
            End Set
        End Property

        Public ReadOnly Property TheNormals() As Vector3f()
            Get
                Return _normal
            End Get
        End Property

        Public ReadOnly Property TheFaceNormals() As Vector3f()
            Get
                Return _faceNormal
            End Get
        End Property

        Public ReadOnly Property TheOffsetZ() As Single()
            Get
                Return _offsetZ
            End Get
        End Property

        Public ReadOnly Property ThePolyData() As List(Of PolyData)
            Get
                Return _polyData
            End Get
        End Property

        ''' <summary>
        ''' Gets/sets the KDTree for the grid.
        ''' </summary>
        ''' <value>Null if not initialized.</value>
        <XmlIgnore()> _
        Public Property KDTree() As SortedList(Of String, Int32)
            Get
                Return _kdTree
            End Get
            Set(ByVal value As SortedList(Of String, Int32))
                ' Not serialized and not marked unsaved, but MemberCopy copies it.
                _kdTree = value
            End Set
        End Property

        ''' <summary>
        ''' Gets or sets a list of Z value soundings.
        ''' </summary>
        Public Property Scatter() As Polygon3f
            Get
                Return _scatter
            End Get
            Set(ByVal value As Polygon3f)
                _scatter = value
                _notSaved = True
            End Set
        End Property

        ''' <summary>
        ''' Gets the minimum thickness of triangles, derived from the grid's bounding box.
        ''' </summary>
        <XmlIgnore()> _
        Public ReadOnly Property MinimumThickness() As Single
            Get

                'Return MinimumThickness
                Dim box As New BoundingBox3f(Me)
                ' The result equals max(DeltaX, DeltaY) / 100, as DeltaZ cancels. Example: a 200
                ' by 50 by 10 box gives range 20 and thickness 2. A flat box (DeltaZ = 0) makes
                ' range infinite or NaN and the result NaN.
                Dim range As Single = Max(box.DeltaX, box.DeltaY) / box.DeltaZ
                Return (box.DeltaZ * range / 100)

            End Get
        End Property

        ''' <summary>
        ''' Gets or sets the list of X-values of the original soundings for TIN interpolation.
        ''' </summary>
        <XmlArray("Scatter_Data_X")> _
        <XmlArrayItem("X", GetType(System.Single))> _
        Public Property SX() As ArrayList
            Get
                Return _sx
            End Get
            Set(ByVal value As ArrayList)
                _sx = value
                _notSaved = True
            End Set
        End Property

        ''' <summary>
        ''' Gets or sets the list of Y-values of the original soundings for TIN interpolation.
        ''' </summary>
        <XmlArray("Scatter_Data_Y")> _
        <XmlArrayItem("Y", GetType(System.Single))> _
        Public Property SY() As ArrayList
            Get
                Return _sy
            End Get
            Set(ByVal value As ArrayList)
                _sy = value
                _notSaved = True
            End Set
        End Property

        ''' <summary>
        ''' Gets or sets the list of Z(elevation)-values of the original soundings for TIN interpolation.
        ''' </summary>
        <XmlArray("Scatter_Data_Z")> _
        <XmlArrayItem("Z", GetType(System.Single))> _
        Public Property SZ() As ArrayList
            Get
                Return _sz
            End Get
            Set(ByVal value As ArrayList)
                _sz = value
                _notSaved = True
            End Set
        End Property

#End Region

#Region " Public Functions - Cloning & Save / Restore "

        ''' <summary>
        ''' Returns a copy of the grid.
        ''' </summary>
        Public Function Clone() As Object Implements ICloneable.Clone

            'Return a copy of the Gridf.
            Return New Gridf(Me)

        End Function

        Public Sub Accept(ByVal visitor As Visitor) Implements AcceptsVisitors.Accept
            visitor.Visit(Me)
        End Sub

#End Region

#Region " Public Functions - Modify Grid Data "

        ''' <summary>
        ''' Return true if the gridline intersects both the x (or easting) value and y (or northing) value.
        ''' </summary>
        ''' <param name="xValue">Easting (x) value.</param>
        ''' <param name="yValue">Northing (y) value.</param>
        ''' <param name="ix">Returns the index of the matching X gridline, _nX otherwise.</param>
        ''' <param name="iy">Returns the index of the matching Y gridline, _nY otherwise.</param>
        Private Function GetGridLines(ByVal xValue As Single, ByVal yValue As Single, ByRef ix As Integer, _
                                      ByRef iy As Integer) As Boolean

            ' Gridlines match only on exact Single equality. With no match, the For counter ends
            ' at _nX (or _nY), one past the last index.
            Dim xInt As Boolean = False
            For ix = 0 To _nX - 1
                If _valueX(ix) = xValue Then
                    xInt = True
                    Exit For
                End If
            Next
            Dim yInt As Boolean = False
            For iy = 0 To _nY - 1
                If _valueY(iy) = yValue Then
                    yInt = True
                    Exit For
                End If
            Next
            ' Both searches always run, so ix and iy are always overwritten.
            Return xInt And yInt

        End Function

        ''' <summary>
        ''' Inserts a gridline line in the X-direction.
        ''' </summary>
        ''' <param name="x">The gridline (X-value) to insert in the grid.</param>
        ''' <param name="z">Optional values for the gridline defined at the intersecting arrays of length _nY.</param>
        Public Sub InsertGridLineX(ByVal x As Single, ByVal z() As Single)

            'Find the index to the greater value first.
            Dim iReturn As Integer = _nX
            ' A gridline already at exactly x leaves the grid unchanged, so duplicates are never
            ' inserted. iReturn is the first column with a larger X, or _nX to append, so
            ' gridlines must be ascending.
            For i As Integer = 0 To _nX - 1
                If _valueX(i) > x Then
                    iReturn = i
                    Exit For
                ElseIf _valueX(i) = x Then
                    Exit Sub
                End If
            Next i

            'Make a back up copy of the values.
            Dim iClose As Integer = iReturn
            ' Clamping to 1 .. _nX - 1 picks the nearest pair of existing lines. A new line before
            ' the first or after the last is extrapolated from the two outer lines. The grid needs
            ' at least two X gridlines, otherwise iClose - 1 is negative.
            If iClose <= 0 Then iClose = 1
            If iClose >= _nX Then iClose = _nX - 1
            ' The two neighbouring columns are copied out before ReAllocateArrays. Once _nX grows,
            ' the flat Z array no longer lines up with the old columns.
            Dim z1(_nY - 1) As Single
            Dim z2(_nY - 1) As Single
            For iy As Integer = 0 To _nY - 1
                z1(iy) = _valueZ(_nX * iy + iClose - 1)
                z2(iy) = _valueZ(_nX * iy + iClose)
            Next iy

            'Resize the arrays, make room for the new values.
            _nX += 1
            ReAllocateArrays()

            'Copy the new values array.
            For iy As Integer = 0 To _nY - 1
                Dim zj As Single = Single.NaN
                If (z Is Nothing) OrElse (z.Length <= iy) Then
                    ' _valueX has not been shifted yet, so iClose - 1 and iClose still hold the
                    ' two old neighbouring gridlines.
                    Dim xj1 As Single = _valueX(iClose - 1)
                    Dim xj2 As Single = _valueX(iClose)
                    ' Example: X = {0, 10}, row Z = {2, 4}. x = 5 gives 2 + 5 * 2 / 10 = 3. x = 20
                    ' lies beyond the last line and gives 2 + 20 * 2 / 10 = 6.
                    zj = z1(iy) + ((x - xj1) * (z2(iy) - z1(iy)) / (xj2 - xj1))
                Else
                    zj = z(iy)
                End If
                ' Rows are handled in ascending order. Every earlier row has already gained one
                ' slot, so row iy's old values now start at _nX * iy with the new _nX. Shifting
                ' the tail right by one opens the slot at column iReturn. Example: 2 by 2 {a, b,
                ' c, d} with a line inserted at column 1 ends as {a, z0, b, c, z1, d}.
                For j As Integer = _valueZ.Length - 1 To _nX * iy + iReturn + 1 Step -1
                    _valueZ(j) = _valueZ(j - 1)
                Next j
                _valueZ(_nX * iy + iReturn) = zj
            Next iy
            ' X values move only after the Z loop, which reads the old positions of _valueX.
            For j As Integer = _nX - 1 To iReturn + 1 Step -1
                _valueX(j) = _valueX(j - 1)
            Next j
            _valueX(iReturn) = x

        End Sub

        ''' <summary>
        ''' Inserts a gridline line in the Y-direction.
        ''' </summary>
        ''' <param name="y">The gridline (Y-value) to insert in the grid.</param>
        ''' <param name="z">If not null then the values to set defined at the intersecting arrays dimensioned to length _nX.</param>
        Public Sub InsertGridLineY(ByVal y As Single, ByVal z() As Single)

            'Find the index to the greater value first.
            Dim iReturn As Integer = _nY
            For i As Integer = 0 To _nY - 1
                If _valueY(i) > y Then
                    iReturn = i
                    Exit For
                ElseIf _valueY(i) = y Then
                    Exit Sub
                End If
            Next i

            'Make a back up copy of the values.
            Dim iClose As Integer = iReturn
            ' Same clamping as in InsertGridLineX. At least two Y gridlines are needed, and a line
            ' beyond either end is extrapolated from the two outer rows.
            If iClose <= 0 Then iClose = 1
            If iClose >= _nY Then iClose = _nY - 1
            Dim z1(_nX - 1) As Single
            Dim z2(_nX - 1) As Single
            For ix As Integer = 0 To _nX - 1
                z1(ix) = _valueZ(_nX * (iClose - 1) + ix)
                z2(ix) = _valueZ(_nX * (iClose) + ix)
            Next

            'Resize the arrays, make room for the new values.
            _nY += 1
            ReAllocateArrays()

            'Copy the new values array.
            For ix As Integer = 0 To _nX - 1
                Dim zj As Single = Single.NaN
                If (z Is Nothing) OrElse (z.Length <= ix) Then
                    Dim yj1 As Single = _valueY(iClose - 1)
                    Dim yj2 As Single = _valueY(iClose)
                    zj = z1(ix) + ((y - yj1) * (z2(ix) - z1(ix)) / (yj2 - yj1))
                Else
                    zj = z(ix)
                End If
                ' _nX is unchanged, so ReAllocateArrays only appended a row at the end. Each of
                ' the _nX passes shifts the tail right by one, so together they open the whole row
                ' iReturn.
                For j As Integer = _valueZ.Length - 1 To _nX * iReturn + ix + 1 Step -1
                    _valueZ(j) = _valueZ(j - 1)
                Next j
                _valueZ(_nX * iReturn + ix) = zj
            Next
            ' Y values move only after the Z loop has read the old neighbours.
            For j As Integer = _nY - 1 To iReturn + 1 Step -1
                _valueY(j) = _valueY(j - 1)
            Next j
            _valueY(iReturn) = y

        End Sub

        ''' <summary>
        ''' Reallocates the coordinate, Z, normal and offset arrays to match the number of gridlines.
        ''' </summary>
        Private Sub ReAllocateArrays()

            'Reallocate the arrays. First organize the x and y values.
            If _nX = 0 Then
                _valueX = Nothing
            Else
                ' ReDim Preserve keeps the leading values. New entries start at 0, and shrinking
                ' drops the tail.
                If _valueX Is Nothing OrElse _valueX.Length <> _nX Then
                    ReDim Preserve _valueX(_nX - 1)
                End If
            End If

            If _nY = 0 Then
                _valueY = Nothing
            Else
                If _valueY Is Nothing OrElse _valueY.Length <> _nY Then
                    ReDim Preserve _valueY(_nY - 1)
                End If
            End If

            'Reallocate the z, normal and face normal values.
            If _nX = 0 OrElse _nY = 0 Then
                ' With either count at 0 there are no vertices, so Z and every per-vertex array
                ' are dropped, including each PolyData's PointMap.
                _valueZ = Nothing
                _normal = Nothing
                _faceNormal = Nothing
                For Each pd As PolyData In _polyData
                    pd.PointMap = Nothing
                Next pd
                _offsetZ = Nothing
            Else
                ' ReDim Preserve keeps values by flat index, not by (ix, iy). After _nX changes,
                ' old values read back in other columns. Example: with _nX going from 2 to 3, the
                ' old (0, 1) value at index 2 reads back as (2, 0). InsertGridLineX and
                ' InsertGridLineY move the values themselves for this reason.
                If (_valueZ Is Nothing) OrElse (_valueZ.Length <> _nX * _nY) Then
                    ReDim Preserve _valueZ(_nX * _nY - 1)
                    ReDim Preserve _normal(_nX * _nY - 1)
                    ' Two face normals per grid index, one for each triangle of a cell.
                    ReDim Preserve _faceNormal(2 * _nX * _nY - 1)
                    For Each pd As PolyData In _polyData
                        ReDim Preserve pd.PointMap(_nX * _nY - 1)
                    Next pd
                    ReDim Preserve _offsetZ(_nX * _nY - 1)
                End If
            End If

        End Sub

        ''' <summary>
        ''' Returns the average of all z values.
        ''' </summary>
        ''' <returns>The average of all z values.</returns>
        Public Function AverageZ() As Single

            ' Nothing or an empty array returns 0 rather than NaN.
            If (_valueZ Is Nothing) OrElse (_valueZ.Length = 0) Then
                Return 0
            End If

            ' Summed in Single precision, so a single NaN makes the average NaN.
            Dim sum As Single = 0
            For Each zValue As Single In _valueZ
                sum += zValue
            Next zValue
            sum = sum / (_valueZ.Length)
            Return sum

        End Function

#End Region

#Region " Public Functions - Polygons "

        ''' <summary>
        ''' Clears the intersection between the Gridf and all defined polygons.
        ''' </summary>
        Public Sub ClearPolygonIntersections()

            _polyData.Clear()

        End Sub

        ''' <summary>
        ''' Adds an intersection between the Gridf and a polygon.
        ''' </summary>
        Public Sub AddPolygonIntersection(ByVal polygon As Polygon2f, ByVal sidewall As Polygon3f, ByVal decimalPlaces As Integer)

            'Allocate a Gridf.PolyData object.
            _polyData.Add(New Gridf.PolyData)
            ' Everything below writes to the entry just added, which is the last in _polyData. The
            ' clipping helpers also write to the last entry.
            Select Case _surfaceOption

                Case SURFACE_DEFINITION_OPTIONS.CONSTANT

                    'Cheat here - create triangles from the convex hull of the polygon. This
                    '       approach works except for a polygon with a hole and for a disjoint polygon.
                    Dim polygon2 As New Polygon2f
                    polygon.BuildTrianglesFromPolygon(polygon2)
                    For Each pt2 As Vector2f In polygon2
                        _polyData(_polyData.Count - 1).Triangles.Add(New Vector3f(pt2.X, pt2.Y, _surfaceConstant))
                        ' The plane is level at _surfaceConstant, so every normal points straight
                        ' up. CalculateOrientation leaves CONSTANT surfaces untouched.
                        _polyData(_polyData.Count - 1).Normals.Add(New Vector3f(0, 0, 1))
                        _polyData(_polyData.Count - 1).FaceNormals.Add(New Vector3f(0, 0, 1))
                    Next pt2

                Case SURFACE_DEFINITION_OPTIONS.DATA

                    'Fill the point map with which points lie inside, outside or along the border of the polygon.
                    ReDim Preserve _polyData(_polyData.Count - 1).PointMap(_nX * _nY - 1)

                    'Find out which points lie within the polygon.
                    For iy As Integer = 0 To _nY - 1
                        For ix As Integer = 0 To _nX - 1

                            'Does the point lie within the polygon?
                            If polygon.Contains(_valueX(ix), _valueY(iy)) Then

                                _polyData(_polyData.Count - 1).PointMap(_nX * iy + ix) = True

                            ElseIf polygon.PointOnPolygonBoundary(_valueX(ix), _valueY(iy)) Then

                                _polyData(_polyData.Count - 1).PointMap(_nX * iy + ix) = True

                            ElseIf polygon.PointInsidePolygon(_valueX(ix), _valueY(iy)) Then

                                _polyData(_polyData.Count - 1).PointMap(_nX * iy + ix) = True

                            Else

                                _polyData(_polyData.Count - 1).PointMap(_nX * iy + ix) = False

                            End If

                        Next ix
                    Next iy

                    'Find out the triangles for sections of the polygon that lie within each of the squares 
                    '   defined by the gridlines.
                    For iy As Integer = 0 To _nY - 2
                        ' The loops walk cells, not vertices, so ix and iy stop one short and ix +
                        ' 1 and iy + 1 stay in range.
                        For ix As Integer = 0 To _nX - 2

                            'Find out how many points outside the region
                            Dim pCount As Integer = 0
                            Dim interPoint3f As New List(Of Polygon3f)

                            'Read the point map at the corners of the current gridline area.
                            Dim p0Outside As Boolean = _polyData(_polyData.Count - 1).PointMap(_nX * iy + ix)
                            Dim p1Outside As Boolean = _polyData(_polyData.Count - 1).PointMap(_nX * iy + ix + 1)
                            Dim p2Outside As Boolean = _polyData(_polyData.Count - 1).PointMap(_nX * (iy + 1) + ix + 1)
                            Dim p3Outside As Boolean = _polyData(_polyData.Count - 1).PointMap(_nX * (iy + 1) + ix)

                            'Find out the points of the current gridline area.
                            Dim p0 As New Vector3f(Point(ix, iy))
                            Dim p1 As New Vector3f(Point(ix + 1, iy))
                            Dim p2 As New Vector3f(Point(ix + 1, iy + 1))
                            Dim p3 As New Vector3f(Point(ix, iy + 1))

                            'Take note the vertices used.
                            If p0Outside Then pCount += 1
                            If p1Outside Then pCount += 1
                            If p2Outside Then pCount += 1
                            If p3Outside Then pCount += 1

                            'Compose a list of intersections between the polygon and this part of the grid. Sections
                            '   where all four corner points are marked (pCount = 4) are not processed.
                            If pCount < 4 Then
                                GenerateOnePolygonGridIntersectionTriangles(p0, p1, p2, p3, sidewall, polygon, decimalPlaces)
                            End If
                        Next ix
                    Next iy

                Case SURFACE_DEFINITION_OPTIONS.MESH

                    'Note here that the grid class redefines _valueX() and _valueY() arrays 
                    '   spanning the mesh boundaries.
                    Dim meshBounds As New BoundingBox3f(_meshNodes)
                    ReDim _valueX(1)
                    _valueX(0) = meshBounds.MinX
                    _valueX(1) = meshBounds.MaxX
                    ReDim _valueY(1)
                    _valueY(0) = meshBounds.MinY
                    _valueY(1) = meshBounds.MaxY
                    ' A node counts as inside when it lies on the outline or within it.
                    Dim pointsInside As New List(Of Boolean)(_meshNodes.Count)
                    For Each p As Vector3f In _meshNodes
                        pointsInside.Add((polygon.PointOnPolygonBoundary(p.X, p.Y) OrElse polygon.PointInsidePolygon(p.X, p.Y)))
                    Next p
                    ' Counts the vertices of triangles with at least one node inside. It is used
                    ' only to presize the three lists; every triangle is still clipped below.
                    Dim polyTris As Integer = 0
                    If (Not _meshIndexes Is Nothing) Then
                        For i As Integer = 0 To _meshIndexes.Count - 1 Step 3
                            If (pointsInside(_meshIndexes(i)) OrElse _
                                pointsInside(_meshIndexes(i + 1)) OrElse _
                                pointsInside(_meshIndexes(i + 2))) Then
                                polyTris += 3
                            End If
                        Next i
                    Else
                        For i As Integer = 0 To _meshNodes.Count - 1 Step 3
                            If (pointsInside(i) OrElse _
                                pointsInside(i + 1) OrElse _
                                pointsInside(i + 2)) Then
                                polyTris += 3
                            End If
                        Next i
                    End If
                    If (polyTris > 0) Then
                        _polyData(_polyData.Count - 1).Triangles.Capacity = Math.Max(_polyData(_polyData.Count - 1).Triangles.Capacity, polyTris)
                        _polyData(_polyData.Count - 1).Normals.Capacity = Math.Max(_polyData(_polyData.Count - 1).Normals.Capacity, polyTris)
                        _polyData(_polyData.Count - 1).FaceNormals.Capacity = Math.Max(_polyData(_polyData.Count - 1).FaceNormals.Capacity, polyTris)
                    End If
                    ' Indexes, or nodes when there are no indexes, are taken three at a time, so
                    ' their counts must be multiples of three.
                    If (Not _meshIndexes Is Nothing) Then
                        For i As Integer = 0 To _meshIndexes.Count - 1 Step 3
                            GenerateOnePolygonGridIntersectionTriangles( _
                                _meshNodes(_meshIndexes(i)), _
                                _meshNodes(_meshIndexes(i + 1)), _
                                _meshNodes(_meshIndexes(i + 2)), _
                                Nothing, _
                                sidewall, _
                                polygon, _
                                decimalPlaces)
                        Next i
                    Else
                        For i As Integer = 0 To _meshNodes.Count - 1 Step 3
                            GenerateOnePolygonGridIntersectionTriangles( _
                                _meshNodes(i), _
                                _meshNodes(i + 1), _
                                _meshNodes(i + 2), _
                                Nothing, _
                                sidewall, _
                                polygon, _
                                decimalPlaces)
                        Next i
                    End If

                    'Return the gridline arrays back to the original state.
                    _valueX = Nothing
                    _valueY = Nothing

            End Select

            'Allocate the grid separation.
            For Each pd As PolyData In _polyData
                ' OffsetZ is resized for every entry, not only the new one, to one value per
                ' triangle vertex. With no triangles this gives an empty array, not Nothing.
                ' ClearGridSeparation, called next, zeroes all offsets, so separation must be
                ' recomputed after adding an outline.
                ReDim Preserve pd.OffsetZ(pd.Triangles.Count - 1)
            Next pd

            'Remove the grid separation data.
            ClearGridSeparation()

        End Sub

        ''' <summary>
        ''' Builds triangles between the grid intersection and the polygon.
        ''' </summary>
        Private Sub GenerateOnePolygonGridIntersectionTriangles(ByVal gridPoints As List(Of Polygon3f), _
                                                                ByVal count As Integer, _
                                                                ByVal p0 As Vector3f, _
                                                                ByVal p1 As Vector3f, _
                                                                ByVal p2 As Vector3f, _
                                                                ByVal p3 As Vector3f, _
                                                                ByVal sidewall As Polygon3f, _
                                                                ByVal polygon As Polygon2f)

            'Find the polygon boundary between the corner points.
            Dim searchInterPoint3f As New List(Of Polygon3f)
            Dim searchPoint3f As New Polygon3f
            Dim searchedIntersection As Boolean = False
            For Each p As Vector3f In sidewall
                If (p0.X <= p.X AndAlso p1.X >= p.X AndAlso _
                        p0.Y <= p.Y AndAlso p3.Y >= p.Y) Then

                    'A sidewall point is inside the square and within the polygon.
                    If (Not searchedIntersection) Then
                        searchedIntersection = True
                    End If

                    'Add the sidewall point to the polygon to search in.
                    If Not searchPoint3f.Contains(p) Then
                        searchPoint3f.Add(p)
                    End If

                ElseIf (searchedIntersection) Then
                    'Done the search, search should start or end with the grid or polygon points.
                    searchedIntersection = False
                    If searchPoint3f.Count > 0 Then
                        searchInterPoint3f.Add(searchPoint3f)
                    End If
                    searchPoint3f = New Polygon3f
                End If
            Next p

            If (searchedIntersection) Then
                searchedIntersection = False
                If searchPoint3f.Count > 0 Then
                    searchInterPoint3f.Add(searchPoint3f)
                End If
                searchPoint3f = New Polygon3f
            End If

            'Find the polygon boundary between the corner points.
            Dim polygonInterPoint3f As New Polygon3f
            If searchInterPoint3f.Count = 1 Then

                'One intersection, either corner points are within sidewall or also inside the polygon.
                polygonInterPoint3f = searchInterPoint3f(0)
                If (gridPoints.Count = 1) Then

                    'Add the corner points.
                    For Each p As Vector3f In gridPoints(0)
                        If (Not polygonInterPoint3f.Contains(p)) Then
                            polygonInterPoint3f.Add(p)
                        End If
                    Next p

                End If
                If Not polygon.PointInsidePolygon(polygonInterPoint3f.ToPolygon2f.Centroid()) Then

                    'Corner points outside polygon.
                    polygonInterPoint3f.Clear()

                End If

            ElseIf (searchInterPoint3f.Count > 1) Then

                If count = 0 Then

                    'No initial vertex. The first grid point is already part of the polygon intersection.
                    For Each part As Polygon3f In searchInterPoint3f
                        For Each p As Vector3f In part
                            polygonInterPoint3f.Add(p)
                        Next
                    Next

                Else

                    'One initial vertex, first grid point is outside the original polygon.
                    polygonInterPoint3f = searchInterPoint3f(0)
                    Dim polygon2 As Polygon3f = searchInterPoint3f(searchInterPoint3f.Count - 1)
                    If (polygonInterPoint3f(0).X = sidewall(0).X AndAlso polygonInterPoint3f(0).Y = sidewall(0).Y AndAlso _
                        polygon2(polygon2.Count - 1).X = sidewall(sidewall.Count - 1).X AndAlso polygon2(polygon2.Count - 1).Y = sidewall(sidewall.Count - 1).Y) Then

                        'Initial point is the start of the intersection polygon.
                        For Each p As Vector3f In polygonInterPoint3f
                            polygon2.Add(p)
                        Next p
                        polygonInterPoint3f = polygon2
                        If searchInterPoint3f.Count = 2 Then

                            'The second intersection polygon includes the second intersection.
                            For Each pt As Polygon3f In gridPoints
                                For Each p As Vector3f In pt
                                    polygonInterPoint3f.Add(p)
                                Next p
                            Next pt

                        ElseIf (searchInterPoint3f.Count = 3) Then

                            'The second intersection polygon splits into two.
                            Dim pList1 As Polygon3f = searchInterPoint3f(1)
                            For j As Integer = 0 To gridPoints.Count() - 1
                                Dim pList0 As Polygon3f = gridPoints(j)
                                InsertGridPoint(polygonInterPoint3f, pList1, pList0)
                            Next j
                            For Each p As Vector3f In pList1
                                polygonInterPoint3f.Add(p)
                            Next p

                        End If

                    Else

                        If searchInterPoint3f.Count = 3 Then

                            'The first intersection polygon includes the second intersection.
                            For Each p As Vector3f In searchInterPoint3f(1)
                                polygonInterPoint3f.Add(p)
                            Next p

                        End If

                        'The second intersection polygon includes the corner point of the square.
                        For j As Integer = 0 To gridPoints.Count() - 1
                            Dim pList0 As Polygon3f = gridPoints(j)
                            InsertGridPoint(polygonInterPoint3f, polygon2, pList0)
                        Next j
                        For Each p As Vector3f In polygon2
                            polygonInterPoint3f.Add(p)
                        Next p

                    End If

                End If

            End If

            'Create area triangles if the intersection area is defined.
            If (polygonInterPoint3f.Count > 2) Then
                Dim polygonPlane As New Polygon3f
                polygonInterPoint3f.BuildTrianglesFromPolygon(polygonPlane)
                For Each p As Vector3f In polygonPlane
                    _polyData(_polyData.Count - 1).Triangles.Add(p)
                    _polyData(_polyData.Count - 1).Normals.Add(New Vector3f(0, 0, 1))
                    _polyData(_polyData.Count - 1).FaceNormals.Add(New Vector3f(0, 0, 1))
                Next p
            End If

        End Sub

        Private Function Vector2fToIntPoint(ByVal p As Vector2f, ByVal decimalPlaces As Integer) As Clipper.IntPoint
            ' Clipper works on integers. Coordinates are taken relative to the first gridlines,
            ' scaled by 10 ^ decimalPlaces and rounded, and Z is dropped. Example: origin 1000,
            ' decimalPlaces 2, x = 1012.3456 gives 1235, which converts back to 1012.35.
            Return New Clipper.IntPoint(CLng(Math.Round((p.X - _valueX(0)) * 10 ^ decimalPlaces)), CLng(Math.Round((p.Y - _valueY(0)) * 10 ^ decimalPlaces)), 0)
        End Function

        Private Function Vector3fToIntPoint(ByVal p As Vector3f, ByVal decimalPlaces As Integer) As Clipper.IntPoint
            Return New Clipper.IntPoint(CLng(Math.Round((p.X - _valueX(0)) * 10 ^ decimalPlaces)), CLng(Math.Round((p.Y - _valueY(0)) * 10 ^ decimalPlaces)), 0)
        End Function

        Private Function IntPointToVector2f(ByVal p As Clipper.IntPoint, ByVal decimalPlaces As Integer) As Vector2f
            Return New Vector2f(CSng(p.X / (10.0 ^ decimalPlaces)) + _valueX(0), CSng(p.Y / (10.0 ^ decimalPlaces)) + _valueY(0))
        End Function

        Private Function IntPointToVector3f(ByVal p As Clipper.IntPoint, ByVal decimalPlaces As Integer) As Vector3f
            ' Z comes back as NaN, which marks the points whose height the clipping helper still
            ' has to find.
            Return New Vector3f(CSng(p.X / (10.0 ^ decimalPlaces)) + _valueX(0), CSng(p.Y / (10.0 ^ decimalPlaces)) + _valueY(0), Single.NaN)
        End Function

        ''' <summary>
        ''' Generates triangles if a grid rectangle intersects with the polygon.
        ''' </summary>
        Private Sub GenerateOnePolygonGridIntersectionTriangles(ByVal p0 As Vector3f, ByVal p1 As Vector3f, _
                                                                ByVal p2 As Vector3f, ByVal p3 As Vector3f, _
                                                                ByVal sidewall As Polygon3f, _
                                                                ByVal polygon As Polygon2f, _
                                                                ByVal decimalPlaces As Integer)

            ' The subject is the grid cell's four corners, or a mesh triangle when p3 is Nothing.
            ' The clip path is the outline, and both are in the integer space of
            ' Vector3fToIntPoint.
            Dim subjectPolygon As New List(Of Clipper.IntPoint)
            subjectPolygon.Add(Vector3fToIntPoint(p0, decimalPlaces))
            subjectPolygon.Add(Vector3fToIntPoint(p1, decimalPlaces))
            subjectPolygon.Add(Vector3fToIntPoint(p2, decimalPlaces))
            If (Not p3 Is Nothing) Then subjectPolygon.Add(Vector3fToIntPoint(p3, decimalPlaces))

            Dim clipPolygons As New List(Of List(Of Clipper.IntPoint))
            Dim polygonIntPoint As New List(Of Clipper.IntPoint)
            For Each p As Vector2f In polygon
                polygonIntPoint.Add(Vector2fToIntPoint(p, decimalPlaces))
            Next p
            clipPolygons.Add(polygonIntPoint)

            Dim perform As New Clipper.Clipper(0)
            perform.AddPath(subjectPolygon, Algorithms.Clipper.PolyType.ptSubject, True)
            perform.AddPaths(clipPolygons, Algorithms.Clipper.PolyType.ptClip, True)

            Dim intersectionPolygons As New List(Of List(Of Clipper.IntPoint))
            Dim intersectionPolygons3f As New List(Of Polygon3f)
            ' Even-odd fill on both paths: areas covered an odd number of times by the outline
            ' count as inside. When Execute returns False, this cell adds no triangles.
            If (perform.Execute(Algorithms.Clipper.ClipType.ctIntersection, intersectionPolygons, _
                                Algorithms.Clipper.PolyFillType.pftEvenOdd, Algorithms.Clipper.PolyFillType.pftEvenOdd)) Then

                For i As Integer = 0 To intersectionPolygons.Count - 1
                    Dim ipg3f As New Polygon3f
                    For Each ip As Clipper.IntPoint In intersectionPolygons(i)
                        Dim pt As Vector3f = IntPointToVector3f(ip, decimalPlaces)

                        'Determine the Z value of an X-Y point on the polygon's sidewall. If within the tolerance set the Z value of this point
                        '   to the sidewall's Z value.
                        For Each sidewallPoint As Vector3f In sidewall
                            ' The tolerance 10 ^ -decimalPlaces is one integer step, e.g. 0.01 for
                            ' two decimal places, so points moved by rounding still match. The
                            ' loop does not stop at a match, so the last sidewall point within
                            ' tolerance sets Z.
                            If Math.Abs(pt.X - sidewallPoint.X) < 10 ^ (-decimalPlaces) AndAlso _
                                Math.Abs(pt.Y - sidewallPoint.Y) < 10 ^ (-decimalPlaces) Then
                                pt.Z = sidewallPoint.Z
                            End If
                        Next sidewallPoint

                        ' Sidewall heights win over everything else. Next come cell corners, then
                        ' the triangle's plane for mesh triangles (p3 Nothing), then the cell edge
                        ' the point lies on. A quad point that is on no edge and no corner keeps Z
                        ' = NaN.
                        If Single.IsNaN(pt.Z) Then

                            'No sidewall Z value about the point. Now, determine the Z value of an X-Y point on the grid's positions.
                            If Math.Abs(pt.X - p0.X) < 10 ^ (-decimalPlaces) AndAlso _
                                Math.Abs(pt.Y - p0.Y) < 10 ^ (-decimalPlaces) Then
                                pt.Z = p0.Z
                            ElseIf Math.Abs(pt.X - p1.X) < 10 ^ (-decimalPlaces) AndAlso _
                                Math.Abs(pt.Y - p1.Y) < 10 ^ (-decimalPlaces) Then
                                pt.Z = p1.Z
                            ElseIf Math.Abs(pt.X - p2.X) < 10 ^ (-decimalPlaces) AndAlso _
                                Math.Abs(pt.Y - p2.Y) < 10 ^ (-decimalPlaces) Then
                                pt.Z = p2.Z
                            ElseIf p3 IsNot Nothing AndAlso _
                                Math.Abs(pt.X - p3.X) < 10 ^ (-decimalPlaces) AndAlso _
                                Math.Abs(pt.Y - p3.Y) < 10 ^ (-decimalPlaces) Then
                                pt.Z = p3.Z
                            ElseIf p3 Is Nothing Then

                                'Returns the value on the plane of the triangle.
                                Dim planeA As Single, planeB As Single, planeC As Single, planeD As Single
                                ' The plane A*x + B*y + C*z + D = 0 is solved for z. A vertical
                                ' triangle (C = 0) gives an infinite or NaN Z.
                                p0.CalculatePlaneEquationFromTriangle(p1, p2, planeA, planeB, planeC, planeD)
                                pt.Z = -(planeA * pt.X + planeB * pt.Y + planeD) / planeC

                            ElseIf Math.Abs(pt.X - p0.X) < 10 ^ (-decimalPlaces) Then
                                ' The edges follow the corner order p0 (ix, iy), p1 (ix + 1, iy),
                                ' p2 (ix + 1, iy + 1), p3 (ix, iy + 1). p0 to p3 and p1 to p2 are
                                ' the constant-X sides; p0 to p1 and p2 to p3 are the constant-Y
                                ' sides.
                                pt.Z = p0.Z + ((pt.Y - p0.Y) * (p3.Z - p0.Z) / (p3.Y - p0.Y))
                            ElseIf Math.Abs(pt.X - p1.X) < 10 ^ (-decimalPlaces) Then
                                pt.Z = p1.Z + ((pt.Y - p1.Y) * (p2.Z - p1.Z) / (p2.Y - p1.Y))
                            ElseIf Math.Abs(pt.Y - p0.Y) < 10 ^ (-decimalPlaces) Then
                                ' Example: p0 = (0, 0, 1), p1 = (10, 0, 3) and a point at (4, 0)
                                ' give 1 + 4 * 2 / 10 = 1.8.
                                pt.Z = p0.Z + ((pt.X - p0.X) * (p1.Z - p0.Z) / (p1.X - p0.X))
                            ElseIf Math.Abs(pt.Y - p2.Y) < 10 ^ (-decimalPlaces) Then
                                pt.Z = p2.Z + ((pt.X - p2.X) * (p3.Z - p2.Z) / (p3.X - p2.X))
                            End If
                        End If
                        ipg3f.Add(pt)
                    Next

                    Dim polygonPlane As New Polygon3f
                    ' Clipper returns polygons, not triangles. Results with more than three
                    ' vertices are split into triangles; a three-vertex result is already one.
                    If ipg3f.Count > 3 Then
                        ipg3f.BuildTrianglesFromPolygon(polygonPlane)
                    Else
                        polygonPlane = ipg3f
                    End If
                    For Each p As Vector3f In polygonPlane
                        _polyData(_polyData.Count - 1).Triangles.Add(p)
                        ' These are upward normals, kept until CalculateOrientation rewrites
                        ' Normals and FaceNormals for DATA and MESH surfaces.
                        _polyData(_polyData.Count - 1).Normals.Add(New Vector3f(0, 0, 1))
                        _polyData(_polyData.Count - 1).FaceNormals.Add(New Vector3f(0, 0, 1))
                    Next p

                Next i
            End If

        End Sub

#End Region

#Region " Public Functions - Normals & Grid Separation "

        ''' <summary>
        ''' Removes the grid separation data.
        ''' </summary>
        Public Sub ClearGridSeparation()

            'Remove the grid separation.
            If _offsetZ IsNot Nothing Then
                For i As Integer = 0 To _offsetZ.Length - 1
                    _offsetZ(i) = 0
                Next
            End If
            For Each pd As PolyData In _polyData
                ' Relies on every PolyData having OffsetZ allocated, which AddPolygonIntersection
                ' does even when an entry has no triangles.
                For j As Integer = 0 To pd.OffsetZ.Length - 1
                    pd.OffsetZ(j) = 0
                Next
            Next
        End Sub

        ''' <summary>
        ''' Makes sure that the grids are not closer than the given sequence, otherwise when drawn
        ''' the two surfaces will experience Z-buffering.
        ''' </summary>
        Public Sub AddGridSeparation(ByVal minimumSeparation As Single, ByVal upperGrid As Gridf)

            'Search each triangle of this grid with every triangle of the higher grid.
            For j As Integer = 0 To _polyData.Count - 1
                ' Each vertex of this grid's polygon triangles is compared with every upper vertex
                ' at exactly the same X and Y, so cost grows with the product of both vertex
                ' counts. The upper grid's OffsetZ is part of the comparison, so separate the
                ' highest pair first and work downward.
                For i As Integer = 0 To _polyData(j).Triangles.Count - 1
                    _polyData(j).OffsetZ(i) = 0
                    For jj As Integer = 0 To upperGrid._polyData.Count - 1
                        For ii As Integer = 0 To upperGrid._polyData(jj).Triangles.Count - 1
                            If _polyData(j).Triangles(i).X = upperGrid._polyData(jj).Triangles(ii).X _
                                AndAlso _polyData(j).Triangles(i).Y = upperGrid._polyData(jj).Triangles(ii).Y Then
                                If _polyData(j).Triangles(i).Z + _polyData(j).OffsetZ(i) > upperGrid._polyData(jj).Triangles(ii).Z + upperGrid._polyData(jj).OffsetZ(ii) - minimumSeparation Then
                                    ' Offsets only ever lower this grid. Example: Z = 5 against an
                                    ' upper Z of 5.02 with offset 0 and minimumSeparation 0.1
                                    ' gives -0.08, so the vertex is drawn at 4.92.
                                    _polyData(j).OffsetZ(i) = upperGrid._polyData(jj).Triangles(ii).Z + upperGrid._polyData(jj).OffsetZ(ii) - minimumSeparation - _polyData(j).Triangles(i).Z
                                    Exit For
                                End If
                            End If
                        Next
                    Next
                Next
            Next

            'Generate offset for grid data.
            Select Case _surfaceOption

                Case SURFACE_DEFINITION_OPTIONS.DATA

                    'Check each grid rectangle that both grids overlap in the same grid intersection intervals.
                    For iy As Integer = 0 To _nY - 2
                        ' Each pass sets rows iy and iy + 1, so the last row is covered although
                        ' iy stops at _nY - 2; inner rows are computed twice. Both _offsetZ arrays
                        ' must exist, so both grids need X and Y gridlines.
                        For ix As Integer = 0 To _nX - 1
                            Dim ix1 As Integer = 0
                            Dim iy1 As Integer = 0
                            _offsetZ(_nX * iy + ix) = 0

                            'Do the grid lines match?
                            If upperGrid.GetGridLines(_valueX(ix), _valueY(iy), ix1, iy1) Then
                                Dim j0 As Integer = _nX * iy + ix
                                Dim zLow As Single = _valueZ(j0)
                                ' A vertex is lowered only when upperGrid has gridlines at exactly
                                ' the same X and Y. The upper height includes its own offset.
                                Dim zHigh As Single = upperGrid._valueZ(upperGrid._nX * iy1 + ix1) + _
                                    upperGrid._offsetZ(upperGrid._nX * iy1 + ix1)
                                If zLow > zHigh - minimumSeparation Then
                                    _offsetZ(_nX * iy + ix) = zHigh - minimumSeparation - zLow
                                End If
                            End If

                            'Do the grid lines match?
                            _offsetZ(_nX * (iy + 1) + ix) = 0
                            If upperGrid.GetGridLines(_valueX(ix), _valueY(iy + 1), ix1, iy1) Then
                                Dim j0 As Integer = _nX * (iy + 1) + ix
                                Dim zLow As Single = _valueZ(j0)
                                Dim zHigh As Single = upperGrid._valueZ(upperGrid._nX * iy1 + ix1) + _
                                    upperGrid._offsetZ(upperGrid._nX * iy1 + ix1)
                                If zLow > zHigh - minimumSeparation Then
                                    _offsetZ(_nX * (iy + 1) + ix) = zHigh - minimumSeparation - zLow
                                End If
                            End If

                        Next
                    Next

            End Select

        End Sub

        Private Sub InsertGridPoint(ByVal p0List As Polygon3f, _
                                    ByVal p1List As Polygon3f, _
                                    ByVal pList As Polygon3f)

            'Remove the point from the polygon if the point is already defined between p0 and p1.
            For i As Integer = pList.Count - 1 To 0 Step -1
                If p0List.Contains(pList(i)) OrElse p1List.Contains(pList(i)) Then
                    pList.RemoveAt(i)
                End If
            Next i

            'Depending on the orientation of the existing line and the last point, append the polygon
            '   to the existing list in the right order.
            If (pList.Count = 0) Then Exit Sub

            Dim pt As Vector3f = pList(0)
            Dim p0 As Vector3f = p0List(0)
            Dim p0b As Vector3f = p0List(p0List.Count - 1)
            Dim p1 As Vector3f = p1List(0)
            Dim p1b As Vector3f = p1List(p1List.Count - 1)
            Dim dist0 As Double = Math.Sqrt((pt.X - p0.X) * (pt.X - p0.X) + (pt.Y - p0.Y) * (pt.Y - p0.Y)) + _
                                    Math.Sqrt((pt.X - p1b.X) * (pt.X - p1b.X) + (pt.Y - p1b.Y) * (pt.Y - p1b.Y))
            Dim dist1 As Double = Math.Sqrt((pt.X - p0b.X) * (pt.X - p0b.X) + (pt.Y - p0b.Y) * (pt.Y - p0b.Y)) + _
                                    Math.Sqrt((pt.X - p1.X) * (pt.X - p1.X) + (pt.Y - p1.Y) * (pt.Y - p1.Y))
            If (dist0 < dist1) Then

                'Add to the end of p1 list.
                For i As Integer = 0 To pList.Count - 1
                    If (Not p0List.Contains(pList(i)) AndAlso Not p1List.Contains(pList(i))) Then
                        p1List.Add(pList(i))
                    End If
                Next i

            Else

                'Add to the end of p0 list.
                For i As Integer = 0 To pList.Count - 1
                    If (Not p0List.Contains(pList(i)) AndAlso Not p1List.Contains(pList(i))) Then
                        p0List.Add(pList(i))
                    End If
                Next i

            End If

        End Sub

        Public Sub CalculateOrientation(ByVal scaleX As Single, ByVal scaleY As Single, _
                                        ByVal scaleZ As Single, ByVal scaleOrigin As Vector3f)

            'Allocate the search list.
            'Create lists of points, normals and given gridline indexes 
            '   to find triangles with the same point.
            Dim searchPoints As New Polygon3f
            ' The six search lists are parallel: index k describes the same triangle vertex in
            ' each, so every RemoveAt must hit all six.
            Dim searchPointNormals As New Polygon3f
            Dim searchPointGridIX As New List(Of Integer)
            Dim searchPointGridIY As New List(Of Integer)
            Dim searchPointPolyDataIndex As New List(Of Integer)
            Dim searchPointTriangleIndex As New List(Of Integer)

            'Add points to the search list for each polygon triangle.
            Select Case _surfaceOption

                Case SURFACE_DEFINITION_OPTIONS.DATA, SURFACE_DEFINITION_OPTIONS.MESH

                    'Update the orientation for each triangle.
                    Dim CrossSectionNumber As Integer = 0
                    For Each essScattPolyDat As PolyData In _polyData
                        essScattPolyDat.FaceNormals.Clear()
                        essScattPolyDat.Triangles.BuildFaceNormalsFromTriangles(essScattPolyDat.FaceNormals, _
                                                                                   scaleX, scaleY, scaleZ, scaleOrigin)
                        essScattPolyDat.Normals.Clear()
                        ' Each face normal is added three times, once per vertex, so Normals lines
                        ' up with Triangles when FaceNormals holds one entry per triangle. The
                        ' vertex averaging below then overwrites these entries.
                        essScattPolyDat.Normals.Capacity = Math.Max(essScattPolyDat.Normals.Capacity, essScattPolyDat.FaceNormals.Count * 3)
                        For Each normal As Vector3f In essScattPolyDat.FaceNormals
                            essScattPolyDat.Normals.Add(New Vector3f(normal))
                            essScattPolyDat.Normals.Add(New Vector3f(normal))
                            essScattPolyDat.Normals.Add(New Vector3f(normal))
                        Next normal

                        'Add triangle data to search list.
                        For i As Integer = 0 To essScattPolyDat.Triangles.Count() - 1
                            searchPoints.Add(essScattPolyDat.Triangles(i))
                            searchPointNormals.Add(essScattPolyDat.Normals(i))
                            Dim gridIX As Integer = -1
                            Dim gridIY As Integer = -1
                            ' A vertex that is not on a grid vertex gets ix = _nX or iy = _nY from
                            ' GetGridLines, which no grid vertex matches. Such vertices are left
                            ' for the point-sharing search below.
                            GetGridLines(essScattPolyDat.Triangles(i).X, essScattPolyDat.Triangles(i).Y, gridIX, gridIY)
                            searchPointGridIX.Add(gridIX)
                            searchPointGridIY.Add(gridIY)
                            searchPointPolyDataIndex.Add(CrossSectionNumber)
                            searchPointTriangleIndex.Add(i)
                        Next i
                        CrossSectionNumber += 1
                    Next essScattPolyDat

            End Select

            'Search each grid vertex for any triangles that share the same vertex.
            'Calculate the average normal for that group of triangles sharing a points.
            Dim i1, i2, i3, i4, i5, i6, i7 As Vector3f
            ' With _nX or _nY at 0 nothing runs. Otherwise at least two gridlines are needed each
            ' way, because the first case reads ix + 1 and iy + 1.
            For iy As Integer = 0 To _nY - 1
                For ix As Integer = 0 To _nX - 1

                    If iy = 0 AndAlso ix = 0 Then
                        ' Point builds a new Vector3f on each call, so ScaleBy never changes the
                        ' stored gridline or Z values. Grid points use the same scale factors as
                        ' the polygon triangles, so both sets of normals match the drawn surface.
                        Dim v0 As Vector3f = Point(ix, iy)
                        v0.ScaleBy(scaleX, scaleY, scaleZ, scaleOrigin)
                        Dim v1 As Vector3f = Point(ix, iy + 1)
                        v1.ScaleBy(scaleX, scaleY, scaleZ, scaleOrigin)
                        Dim v2 As Vector3f = Point(ix + 1, iy)
                        v2.ScaleBy(scaleX, scaleY, scaleZ, scaleOrigin)
                        Dim vy As Vector3f = v1 - v0
                        i1 = (v2 - v0).Cross(vy)
                        _faceNormal(2 * (_nX * iy + ix)) = i1.Normalize()
                        ' Border vertices pass the raw sum and the number of grid triangles around
                        ' them (1, 2 or 3) to CalculateOrientationHelper. It folds in polygon
                        ' triangle vertices lying exactly on this grid point and normalizes. The
                        ' result comes back through the ByRef argument.
                        CalculateOrientationHelper(i1, 1, ix, iy, searchPoints, searchPointNormals, searchPointGridIX, searchPointGridIY, _
                                                   searchPointPolyDataIndex, searchPointTriangleIndex)
                    ElseIf (iy > 0 AndAlso iy < _nY - 1 AndAlso ix = 0) Then
                        Dim v0 As Vector3f = Point(ix, iy - 1)
                        v0.ScaleBy(scaleX, scaleY, scaleZ, scaleOrigin)
                        Dim v1 As Vector3f = Point(ix, iy)
                        v1.ScaleBy(scaleX, scaleY, scaleZ, scaleOrigin)
                        Dim v2 As Vector3f = Point(ix, iy + 1)
                        v2.ScaleBy(scaleX, scaleY, scaleZ, scaleOrigin)
                        Dim v3 As Vector3f = Point(ix + 1, iy - 1)
                        v3.ScaleBy(scaleX, scaleY, scaleZ, scaleOrigin)
                        Dim v4 As Vector3f = Point(ix + 1, iy)
                        v4.ScaleBy(scaleX, scaleY, scaleZ, scaleOrigin)
                        Dim v5 As Vector3f = v2 - v1
                        Dim v6 As Vector3f = v4 - v1
                        Dim v7 As Vector3f = v3 - v1
                        Dim v8 As Vector3f = v0 - v1
                        i2 = (v6).Cross(v5)
                        i3 = (v7).Cross(v6)
                        i4 = (v8).Cross(v7)
                        i1 = i2 + i3 + i4
                        _faceNormal(2 * (_nX * (iy - 1) + ix)) = i4.Normalize()
                        _faceNormal(2 * (_nX * (iy - 1) + ix) + 1) = i3.Normalize()
                        _faceNormal(2 * (_nX * iy + ix)) = i2.Normalize()
                        CalculateOrientationHelper(i1, 3, ix, iy, searchPoints, searchPointNormals, searchPointGridIX, searchPointGridIY,
                                                   searchPointPolyDataIndex, searchPointTriangleIndex)
                    ElseIf (iy = _nY - 1 AndAlso ix = 0) Then
                        Dim v0 As Vector3f = Point(ix, iy - 1)
                        v0.ScaleBy(scaleX, scaleY, scaleZ, scaleOrigin)
                        Dim v1 As Vector3f = Point(ix, iy)
                        v1.ScaleBy(scaleX, scaleY, scaleZ, scaleOrigin)
                        Dim v2 As Vector3f = Point(ix + 1, iy - 1)
                        v2.ScaleBy(scaleX, scaleY, scaleZ, scaleOrigin)
                        Dim v3 As Vector3f = Point(ix + 1, iy)
                        v3.ScaleBy(scaleX, scaleY, scaleZ, scaleOrigin)
                        Dim v4 As Vector3f = v3 - v1
                        Dim v5 As Vector3f = v2 - v1
                        Dim v6 As Vector3f = v0 - v1
                        i2 = (v5).Cross(v4)
                        i3 = (v6).Cross(v5)
                        i1 = i2 + i3
                        CalculateOrientationHelper(i1, 2, ix, iy, searchPoints, searchPointNormals, searchPointGridIX, searchPointGridIY, _
                                                   searchPointPolyDataIndex, searchPointTriangleIndex)
                    ElseIf (iy = _nY - 1 AndAlso ix > 0 AndAlso ix < _nX - 1) Then
                        Dim v0 As Vector3f = Point(ix - 1, iy)
                        v0.ScaleBy(scaleX, scaleY, scaleZ, scaleOrigin)
                        Dim v1 As Vector3f = Point(ix, iy - 1)
                        v1.ScaleBy(scaleX, scaleY, scaleZ, scaleOrigin)
                        Dim v2 As Vector3f = Point(ix, iy)
                        v2.ScaleBy(scaleX, scaleY, scaleZ, scaleOrigin)
                        Dim v3 As Vector3f = Point(ix + 1, iy - 1)
                        v3.ScaleBy(scaleX, scaleY, scaleZ, scaleOrigin)
                        Dim v4 As Vector3f = Point(ix + 1, iy)
                        v4.ScaleBy(scaleX, scaleY, scaleZ, scaleOrigin)
                        Dim v5 As Vector3f = v4 - v2
                        Dim v6 As Vector3f = v3 - v2
                        Dim v7 As Vector3f = v1 - v2
                        Dim v8 As Vector3f = v0 - v2
                        i2 = (v6).Cross(v5)
                        i3 = (v7).Cross(v6)
                        i4 = (v8).Cross(v7)
                        i1 = i2 + i3 + i4
                        CalculateOrientationHelper(i1, 3, ix, iy, searchPoints, searchPointNormals, searchPointGridIX, searchPointGridIY,
                                                   searchPointPolyDataIndex, searchPointTriangleIndex)
                    ElseIf (iy = _nY - 1 AndAlso ix = _nX - 1) Then
                        Dim v0 As Vector3f = Point(ix - 1, iy)
                        v0.ScaleBy(scaleX, scaleY, scaleZ, scaleOrigin)
                        Dim v2 As Vector3f = Point(ix, iy - 1)
                        v2.ScaleBy(scaleX, scaleY, scaleZ, scaleOrigin)
                        Dim v3 As Vector3f = Point(ix, iy)
                        v3.ScaleBy(scaleX, scaleY, scaleZ, scaleOrigin)
                        Dim vy As Vector3f = v2 - v3
                        i1 = (v0 - v3).Cross(vy)
                        _faceNormal(2 * (_nX * (iy - 1) + ix - 1) + 1) = i1.Normalize()
                        CalculateOrientationHelper(i1, 1, ix, iy, searchPoints, searchPointNormals, searchPointGridIX, searchPointGridIY,
                                                   searchPointPolyDataIndex, searchPointTriangleIndex)
                    ElseIf (iy > 0 AndAlso iy < _nY - 1 AndAlso ix = _nX - 1) Then
                        Dim v0 As Vector3f = Point(ix - 1, iy)
                        v0.ScaleBy(scaleX, scaleY, scaleZ, scaleOrigin)
                        Dim v1 As Vector3f = Point(ix - 1, iy + 1)
                        v1.ScaleBy(scaleX, scaleY, scaleZ, scaleOrigin)
                        Dim v2 As Vector3f = Point(ix, iy - 1)
                        v2.ScaleBy(scaleX, scaleY, scaleZ, scaleOrigin)
                        Dim v3 As Vector3f = Point(ix, iy)
                        v3.ScaleBy(scaleX, scaleY, scaleZ, scaleOrigin)
                        Dim v4 As Vector3f = Point(ix, iy + 1)
                        v4.ScaleBy(scaleX, scaleY, scaleZ, scaleOrigin)
                        Dim v5 As Vector3f = v2 - v3
                        Dim v6 As Vector3f = v0 - v3
                        Dim v7 As Vector3f = v1 - v3
                        Dim v8 As Vector3f = v4 - v3
                        i2 = (v6).Cross(v5)
                        i3 = (v7).Cross(v6)
                        i4 = (v8).Cross(v7)
                        i1 = i2 + i3 + i4
                        CalculateOrientationHelper(i1, 3, ix, iy, searchPoints, searchPointNormals, searchPointGridIX, searchPointGridIY,
                                                   searchPointPolyDataIndex, searchPointTriangleIndex)
                    ElseIf (iy = 0 AndAlso ix = _nX - 1) Then
                        Dim v3 As Vector3f = Point(ix - 1, iy)
                        v3.ScaleBy(scaleX, scaleY, scaleZ, scaleOrigin)
                        Dim v4 As Vector3f = Point(ix - 1, iy + 1)
                        v4.ScaleBy(scaleX, scaleY, scaleZ, scaleOrigin)
                        Dim v5 As Vector3f = Point(ix, iy)
                        v5.ScaleBy(scaleX, scaleY, scaleZ, scaleOrigin)
                        Dim v6 As Vector3f = Point(ix, iy + 1)
                        v6.ScaleBy(scaleX, scaleY, scaleZ, scaleOrigin)
                        Dim v7 As Vector3f = v3 - v5
                        Dim v8 As Vector3f = v4 - v5
                        Dim v9 As Vector3f = v6 - v5
                        i2 = (v8).Cross(v7)
                        i3 = (v9).Cross(v8)
                        i1 = i2 + i3
                        CalculateOrientationHelper(i1, 2, ix, iy, searchPoints, searchPointNormals, searchPointGridIX, searchPointGridIY,
                                                   searchPointPolyDataIndex, searchPointTriangleIndex)
                    ElseIf (iy = 0 AndAlso ix > 0 AndAlso ix < _nX - 1) Then
                        Dim v0 As Vector3f = Point(ix - 1, iy)
                        v0.ScaleBy(scaleX, scaleY, scaleZ, scaleOrigin)
                        Dim v1 As Vector3f = Point(ix - 1, iy + 1)
                        v1.ScaleBy(scaleX, scaleY, scaleZ, scaleOrigin)
                        Dim v2 As Vector3f = Point(ix, iy)
                        v2.ScaleBy(scaleX, scaleY, scaleZ, scaleOrigin)
                        Dim v3 As Vector3f = Point(ix, iy + 1)
                        v3.ScaleBy(scaleX, scaleY, scaleZ, scaleOrigin)
                        Dim v4 As Vector3f = Point(ix + 1, iy)
                        v4.ScaleBy(scaleX, scaleY, scaleZ, scaleOrigin)
                        Dim v5 As Vector3f = v0 - v2
                        Dim v6 As Vector3f = v1 - v2
                        Dim v7 As Vector3f = v3 - v2
                        Dim v8 As Vector3f = v4 - v2
                        i2 = (v6).Cross(v5)
                        i3 = (v7).Cross(v6)
                        i4 = (v8).Cross(v7)
                        i1 = i2 + i3 + i4
                        _faceNormal(2 * (_nX * iy + ix - 1)) = i2.Normalize()
                        _faceNormal(2 * (_nX * iy + ix - 1) + 1) = i3.Normalize()
                        _faceNormal(2 * (_nX * iy + ix)) = i4.Normalize()
                        CalculateOrientationHelper(i1, 3, ix, iy, searchPoints, searchPointNormals, searchPointGridIX, searchPointGridIY,
                                                   searchPointPolyDataIndex, searchPointTriangleIndex)
                    Else

                        'Scale the surrounding points.
                        Dim v0 As Vector3f = Point(ix - 1, iy)
                        v0.ScaleBy(scaleX, scaleY, scaleZ, scaleOrigin)
                        Dim v1 As Vector3f = Point(ix - 1, iy + 1)
                        v1.ScaleBy(scaleX, scaleY, scaleZ, scaleOrigin)
                        Dim v2 As Vector3f = Point(ix, iy - 1)
                        v2.ScaleBy(scaleX, scaleY, scaleZ, scaleOrigin)
                        Dim v3 As Vector3f = Point(ix, iy)
                        v3.ScaleBy(scaleX, scaleY, scaleZ, scaleOrigin)
                        Dim v4 As Vector3f = Point(ix, iy + 1)
                        v4.ScaleBy(scaleX, scaleY, scaleZ, scaleOrigin)
                        Dim v5 As Vector3f = Point(ix + 1, iy - 1)
                        v5.ScaleBy(scaleX, scaleY, scaleZ, scaleOrigin)
                        Dim v6 As Vector3f = Point(ix + 1, iy)
                        v6.ScaleBy(scaleX, scaleY, scaleZ, scaleOrigin)

                        'Calculate each of the six triangle normals around the point.
                        Dim v7 As Vector3f = v6 - v3
                        Dim v8 As Vector3f = v5 - v3
                        Dim v9 As Vector3f = v2 - v3
                        Dim v10 As Vector3f = v0 - v3
                        Dim v11 As Vector3f = v1 - v3
                        Dim v12 As Vector3f = v4 - v3
                        i2 = (v8).Cross(v7)
                        i3 = (v9).Cross(v8)
                        i4 = (v10).Cross(v9)
                        i5 = (v11).Cross(v10)
                        i6 = (v12).Cross(v11)
                        i7 = (v7).Cross(v12)

                        'Average the normals.
                        i1 = (i2 + i3 + i4 + i5 + i6 + i7) / 6
                        ' Interior vertices skip CalculateOrientationHelper. Polygon triangle
                        ' vertices on them stay in the search lists and are averaged only with
                        ' each other in the loop below.
                        i1 = i1.Normalize()
                        _faceNormal(2 * (_nX * (iy - 1) + ix - 1) + 1) = i4.Normalize()
                        _faceNormal(2 * (_nX * iy + ix - 1)) = i5.Normalize()
                        _faceNormal(2 * (_nX * iy + ix - 1) + 1) = i6.Normalize()
                        _faceNormal(2 * (_nX * (iy - 1) + ix)) = i3.Normalize()
                        _faceNormal(2 * (_nX * (iy - 1) + ix) + 1) = i2.Normalize()
                        _faceNormal(2 * (_nX * iy + ix)) = i7.Normalize()
                    End If

                    'Save the direction.
                    _normal(_nX * iy + ix) = i1
                Next ix

            Next iy

            'Search for triangles sharing a single point.
            Dim searchIndex As Integer = searchPoints.Count - 1
            ' Each pass takes the last remaining vertex, gathers every other remaining vertex with
            ' the same X and Y, and gives all of them the averaged normal. Only X and Y are
            ' compared, so vertices stacked at different heights share one normal.
            Do While searchIndex >= 0
                Dim listPolyDataIndex As New List(Of Integer)
                Dim listTriangleIndex As New List(Of Integer)

                'Search for triangles that share the single point with other triangles in the list.
                Dim average As Integer = 1

                Dim thisPoint As Vector3f = searchPoints(searchIndex)
                i1 = searchPointNormals(searchIndex)
                listPolyDataIndex.Add(searchPointPolyDataIndex(searchIndex))
                listTriangleIndex.Add(searchPointTriangleIndex(searchIndex))

                'Remove the searched point and continue search. No need to search the same triangles twice.
                searchPoints.RemoveAt(searchIndex)
                searchPointNormals.RemoveAt(searchIndex)
                searchPointGridIX.RemoveAt(searchIndex)
                searchPointGridIY.RemoveAt(searchIndex)
                searchPointPolyDataIndex.RemoveAt(searchIndex)
                searchPointTriangleIndex.RemoveAt(searchIndex)
                searchIndex -= 1

                ' Walking j downward means RemoveAt(j) leaves lower indexes valid. Each removal
                ' also lowers searchIndex so it keeps pointing at the last element.
                For j As Integer = searchIndex To 0 Step -1

                    'Does the point's coordinate form a common triangle in the gridded surface?
                    If thisPoint.X = searchPoints(j).X AndAlso thisPoint.Y = searchPoints(j).Y Then

                        'Yes, list both triangles as overlapping.
                        average += 1
                        i1 += searchPointNormals(j)
                        listPolyDataIndex.Add(searchPointPolyDataIndex(j))
                        listTriangleIndex.Add(searchPointTriangleIndex(j))

                        'Remove the searched point and continue search. No need to search the same triangles twice.
                        searchPoints.RemoveAt(j)
                        searchPointNormals.RemoveAt(j)
                        searchPointGridIX.RemoveAt(j)
                        searchPointGridIY.RemoveAt(j)
                        searchPointPolyDataIndex.RemoveAt(j)
                        searchPointTriangleIndex.RemoveAt(j)
                        searchIndex -= 1

                    End If

                Next j
                ' A vertex with no partner keeps its own normal without normalizing.
                If (average > 1) Then
                    i1 = i1 / average
                    i1 = i1.Normalize()
                End If
                For j As Integer = 0 To listPolyDataIndex.Count - 1
                    _polyData(listPolyDataIndex(j)).Normals(listTriangleIndex(j)) = i1
                Next j
            Loop

        End Sub

        ''' <summary>
        ''' Averages the given normal with the normals of the triangles that share the given grid point.
        ''' </summary>
        Private Sub CalculateOrientationHelper(ByRef normal As Vector3f, _
                                               ByVal count As Integer, ByVal ix As Integer, _
                                               ByVal iy As Integer, _
                                               ByVal searchPoints As Polygon3f, _
                                               ByVal searchPointNormals As Polygon3f, _
                                               ByVal searchPointGridIX As List(Of Integer), _
                                               ByVal searchPointGridIY As List(Of Integer), _
                                               ByVal searchPointPolyDataIndex As List(Of Integer), _
                                               ByVal searchPointTriangleIndex As List(Of Integer))

            'Search for triangles sharing a common point.
            Dim listPolyDataIndex As New List(Of Integer)
            Dim listTriangleIndex As New List(Of Integer)
            ' Walks backwards so RemoveAt does not shift the indexes still to visit. Matched
            ' vertices leave the lists, so the final search in CalculateOrientation never sees
            ' them again.
            For i As Integer = searchPoints.Count - 1 To 0 Step -1

                'Does the triangle share the point along the gridline?
                If (searchPointGridIX(i) = ix AndAlso searchPointGridIY(i) = iy) Then

                    'Yes it does, append its normal to the list of common triangle normals.
                    normal += searchPointNormals(i)
                    listPolyDataIndex.Add(searchPointPolyDataIndex(i))
                    listTriangleIndex.Add(searchPointTriangleIndex(i))

                    'Remove the searched point and continue search. No need to search the same triangles twice.
                    searchPoints.RemoveAt(i)
                    searchPointNormals.RemoveAt(i)
                    searchPointGridIX.RemoveAt(i)
                    searchPointGridIY.RemoveAt(i)
                    searchPointPolyDataIndex.RemoveAt(i)
                    searchPointTriangleIndex.RemoveAt(i)
                    count += 1

                End If

            Next i

            'Update the normals.
            If (count > 1) Then
                ' count starts at the number of grid triangles already summed into normal, so grid
                ' and polygon normals are averaged together. Normalize gives the same direction as
                ' the plain sum.
                normal = normal / count
            End If
            normal = normal.Normalize()
            For j As Integer = 0 To listPolyDataIndex.Count - 1
                _polyData(listPolyDataIndex(j)).Normals(listTriangleIndex(j)) = normal
            Next j

        End Sub

#End Region

#Region " Public Functions - Save / Restore "

        '''<summary>
        '''Returns true if the object's database key is valid.
        '''</summary>
        Public Function IsKeyValid() As Boolean

            If _key = INVALID_KEY Then Return False
            Return True

        End Function

        ''' <summary>
        ''' Returns true if an update is needed.
        ''' </summary>
        Public Overridable Function NeedsSaving() As Boolean

            ' Pending changes in the mesh nodes count as changes to the grid.
            If (_meshNodes IsNot Nothing) AndAlso _meshNodes.NeedsSaving() Then Return True
            Return _notSaved

        End Function

        ''' <summary>
        ''' Marks an the object as saved. This method is only called by the "save changes requestor" class.
        ''' </summary>
        Public Overridable Sub MarkAsSaved()

            If (_meshNodes IsNot Nothing) Then
                _meshNodes.MarkAsSaved()
            End If
            _notSaved = False

        End Sub

#End Region

#Region " Private Functions - Transfers Member Values "

        ''' <summary>
        ''' Copies the member data from source object into the current instance.
        ''' </summary>
        Public Overridable Sub MemberCopy(ByVal obj As Object)

            'Check for a copy to self.
            If ReferenceEquals(Me, obj) Then Exit Sub

            'Copy the parameters.
            Dim source = DirectCast(obj, Gridf)
            ' obj must be a Gridf, or DirectCast throws InvalidCastException. Arrays are copied
            ' element by element. _notSaved is not copied, so a copy starts as unsaved.
            _id = source._id
            _key = source._key

            _surfaceOption = source._surfaceOption
            _surfaceType = source._surfaceType
            _surfaceConstant = source._surfaceConstant
            _modifierSurfaceRelative = source._modifierSurfaceRelative
            _relativeSurfaceID = source._relativeSurfaceID

            'Copy the X-values.
            _nX = source._nX
            _nY = source._nY
            _valueX = Nothing
            If Not (source._valueX Is Nothing) Then
                ReDim _valueX(source._valueX.Length - 1)
                For i As Integer = 0 To source._valueX.Length - 1
                    _valueX(i) = source._valueX(i)
                Next i
            End If

            'Copy the Y-values.
            _valueY = Nothing
            If Not (source._valueY Is Nothing) Then
                ReDim _valueY(source._valueY.Length - 1)
                For i As Integer = 0 To source._valueY.Length - 1
                    _valueY(i) = source._valueY(i)
                Next i
            End If

            'Copy the Z-values.
            _valueZ = Nothing
            If Not (source._valueZ Is Nothing) Then
                ReDim _valueZ(source._valueZ.Length - 1)
                For i As Integer = 0 To source._valueZ.Length - 1
                    _valueZ(i) = source._valueZ(i)
                Next i
            End If

            _meshNodes = Nothing
            If (Not source._meshNodes Is Nothing) Then
                _meshNodes = New Polygon3f(source._meshNodes)
            End If

            _meshIndexes = Nothing
            If (Not source._meshIndexes Is Nothing) Then
                _meshIndexes = New List(Of Integer)(source._meshIndexes)
            End If

            'Copy grid normal data.
            _normal = Nothing
            If (Not source._normal Is Nothing) Then
                ReDim _normal(source._normal.Length - 1)
                For i As Integer = 0 To source._normal.Length - 1
                    _normal(i) = Nothing
                    If Not (source._normal(i) Is Nothing) Then
                        _normal(i) = New Vector3f(source._normal(i))
                    End If
                Next i
            End If

            'Copy grid face normal data.
            _faceNormal = Nothing
            If Not (source._faceNormal Is Nothing) Then
                ReDim _faceNormal(source._faceNormal.Length - 1)
                For i As Integer = 0 To source._faceNormal.Length - 1
                    _faceNormal(i) = Nothing
                    If Not (source._faceNormal(i) Is Nothing) Then
                        _faceNormal(i) = New Vector3f(source._faceNormal(i))
                    End If
                Next i
            End If

            'Copy the offset Z data.
            _offsetZ = Nothing
            If (Not source._offsetZ Is Nothing) Then
                ReDim _offsetZ(source._offsetZ.Length - 1)
                For i As Integer = 0 To source._offsetZ.Length - 1
                    _offsetZ(i) = source._offsetZ(i)
                Next i
            End If

            ' Each PolyData is cloned, so point maps and offsets are not shared with the source.
            _polyData.Clear()
            For Each pd As PolyData In source._polyData
                _polyData.Add(DirectCast(pd.Clone(), PolyData))
            Next pd

            _kdTree = Nothing
            If (Not source._kdTree Is Nothing) Then
                _kdTree = New SortedList(Of String, Integer)(source._kdTree)
            End If

            _scatter = New Polygon3f(source._scatter)

            'Copy the original soundings.
            _sx = Nothing
            If source._sx IsNot Nothing Then
                _sx = New ArrayList()
                For Each sxValue As Single In source._sx
                    _sx.Add(sxValue)
                Next
            End If

            _sy = Nothing
            If source._sy IsNot Nothing Then
                _sy = New ArrayList()
                For Each syValue As Single In source._sy
                    _sy.Add(syValue)
                Next
            End If

            _sz = Nothing
            If source._sz IsNot Nothing Then
                _sz = New ArrayList()
                For Each szValue As Single In source._sz
                    _sz.Add(szValue)
                Next
            End If

        End Sub
        Public Sub Validate()
            ' Turns the SX, SY and SZ lists, as read from XML, into _scatter points.
            If _sx IsNot Nothing AndAlso _sy IsNot Nothing AndAlso _sz IsNot Nothing Then
                If _sx.Count > 0 AndAlso _sy.Count > 0 AndAlso _sz.Count > 0 Then
                    ' Lists of unequal length are cut to the shortest. Example: 3, 2 and 3 items
                    ' give 2 points.
                    Dim count As Integer = Math.Min(_sx.Count, Math.Min(_sy.Count, _sz.Count))
                    ' _scatter is replaced only when all three lists have items.
                    _scatter.Clear()
                    For i As Integer = 0 To count - 1
                        _scatter.Add(New Vector3f(CSng(_sx.Item(i)), CSng(_sy.Item(i)), CSng(_sz.Item(i))))
                    Next
                End If
                ' The lists are dropped whenever all three exist, even if one was empty, so a
                ' second call does nothing.
                _sx = Nothing
                _sy = Nothing
                _sz = Nothing
            End If
        End Sub

#End Region

#Region " Bilinear Interpolator "
        Public Function BiLinearInterpolate(x As Single, y As Single) As Single
            ' Points outside the gridline range return NOT_DEFINED (NaN). Test the result with
            ' Single.IsNaN, since NaN compares equal to nothing, NOT_DEFINED included. Gridlines
            ' must be ascending.
            If x < Me.X(0) Or x > Me.X(Me.X.Length - 1) Or y < Me.Y(0) Or y > Me.Y(Me.Y.Length - 1) Then Return NOT_DEFINED
            Dim x1 As Single, x2 As Single, y1 As Single, y2 As Single, ix1 As Integer, ix2 As Integer, iy1 As Integer, iy2 As Integer
            Dim i As Integer
            ' Finds the first gridline above x. An x equal to the last gridline finds none and
            ' leaves i = Length.
            For i = 0 To Me.X.Length - 1
                If Me.X(i) > x Then
                    ix1 = i - 1 : ix2 = i : x1 = Me.X(ix1) : x2 = Me.X(ix2) : Exit For
                End If
            Next
            ' On the last gridline the cell collapses to one line (x1 = x2), which is read below
            ' without dividing.
            If i = Me.X.Length Then
                ix1 = i - 1 : ix2 = i - 1 : x1 = Me.X(ix1) : x2 = Me.X(ix2)
            End If
            For i = 0 To Me.Y.Length - 1
                If Me.Y(i) > y Then
                    iy1 = i - 1 : iy2 = i : y1 = Me.Y(iy1) : y2 = Me.Y(iy2) : Exit For
                End If
            Next
            If i = Me.Y.Length Then
                iy1 = i - 1 : iy2 = i - 1 : y1 = Me.Y(iy1) : y2 = Me.Y(iy2)
            End If
            Dim v1 As Single, v2 As Single
            If x1 = x2 Then
                v1 = Z(ix1, iy1)
                v2 = Z(ix1, iy2)
            Else
                v1 = ((x2 - x) / (x2 - x1)) * Z(ix1, iy1) + ((x - x1) / (x2 - x1)) * Z(ix2, iy1)
                v2 = ((x2 - x) / (x2 - x1)) * Z(ix1, iy2) + ((x - x1) / (x2 - x1)) * Z(ix2, iy2)
            End If
            If y1 = y2 Then
                Return v1
            End If
            ' Example: X = {0, 10}, Y = {0, 10}, Z(0,0) = 0, Z(1,0) = 10, Z(0,1) = 20, Z(1,1) =
            ' 30. At (5, 5), v1 = 5 and v2 = 25, so the result is 15.
            Return ((y2 - y) / (y2 - y1)) * v1 + ((y - y1) / (y2 - y1)) * v2
        End Function
#End Region

    End Class

End Namespace
