' Holds an axis-aligned 3D bounding box in single precision as a minimum corner and a maximum
' corner. Both corners start inverted, so the first combined point sets them. The Combine
' overloads grow the box from points, point lists, grids, strips, grid-line arrays and other
' boxes. Every one of them passes each coordinate through IsValidCoordinate, so NaN, infinities
' and values beyond half the Single range are ignored. Queries read the two corners directly,
' while the resizing helpers write back through the validating setters. A dirty flag and the
' corners' own save state together drive NeedsSaving and MarkAsSaved.
Imports SYMENIA.CalroTec.Algorithms
Imports SYMENIA.CalroTec.Geometry
Imports SYMENIA.SVSFEModels
Imports System.IO
Imports System.Xml.Serialization

Namespace CalroTec.Geometry

  ''' <summary>
  ''' Serialized under the element name BoundingBox. Every other property is XmlIgnore, so
  ''' MinimumPoint and MaximumPoint are the only public read/write properties the XML serializer
  ''' writes, and reading them back runs their validating setters.
  ''' </summary>
  <Serializable()>
  <XmlRoot("BoundingBox")>
  Public Class BoundingBox3f
    Implements ICloneable

    ''' <summary>
    ''' Starts True, so a new or copied box reports that it needs saving until MarkAsSaved runs; the
    ''' corner-point setters set it again.
    ''' </summary>
    Private _notSaved As Boolean = True

    'Constants at half of the Single value range
    '  Single value range = +/- 3.4x10 ^38 
    'halfSingleMin = -1.7x10 ^ 38
    'halfSingleMax = +1.7x10 ^ 38
    Private Const halfSingleMin As Single = -Single.MaxValue / 2
    Private Const halfSingleMax As Single = Single.MaxValue / 2

    ''' <summary>
    ''' Empty-box sentinels: the minimum sits at Single.MaxValue and the maximum at Single.MinValue,
    ''' so any valid coordinate is below the one and above the other and sets both on the first
    ''' Combine. Both sentinels fail IsValidCoordinate, so they never spread from one empty box to
    ''' another through Combine.
    ''' </summary>
    Private _minimumPoint As New Vector3f(Single.MaxValue, Single.MaxValue, Single.MaxValue)
    Private _maximumPoint As New Vector3f(Single.MinValue, Single.MinValue, Single.MinValue)


    ''' <summary>
    ''' Leaves the box in the empty sentinel state.
    ''' </summary>
    Public Sub New()

    End Sub

    ''' <summary>
    ''' Each value is stored only if IsValidCoordinate accepts it; otherwise that side keeps its
    ''' sentinel. Nothing checks that a minimum does not exceed its maximum.
    ''' </summary>
    Public Sub New(minX As Single, maxX As Single, minY As Single, maxY As Single,
                   minZ As Single, maxZ As Single)
      If IsValidCoordinate(minX) Then _minimumPoint.X = minX
      If IsValidCoordinate(maxX) Then _maximumPoint.X = maxX
      If IsValidCoordinate(minY) Then _minimumPoint.Y = minY
      If IsValidCoordinate(maxY) Then _maximumPoint.Y = maxY
      If IsValidCoordinate(minZ) Then _minimumPoint.Z = minZ
      If IsValidCoordinate(maxZ) Then _maximumPoint.Z = maxZ
    End Sub

    ''' <summary>
    ''' Works like the six-value constructor, taking the array in the order minX, maxX, minY, maxY,
    ''' minZ, maxZ. Values returns the same order, so New BoundingBox3f(bb.Values()) rebuilds a box
    ''' with the same valid sides. Any length other than six throws InvalidDataException.
    ''' </summary>
    Public Sub New(data() As Single)
      If data.Length <> 6 Then
        Throw New InvalidDataException("Array data{" & data.Length & "} must contain exactly six elements")
      End If
      If IsValidCoordinate(data(0)) Then _minimumPoint.X = data(0)
      If IsValidCoordinate(data(1)) Then _maximumPoint.X = data(1)
      If IsValidCoordinate(data(2)) Then _minimumPoint.Y = data(2)
      If IsValidCoordinate(data(3)) Then _maximumPoint.Y = data(3)
      If IsValidCoordinate(data(4)) Then _minimumPoint.Z = data(4)
      If IsValidCoordinate(data(5)) Then _maximumPoint.Z = data(5)
    End Sub

    ''' <summary>
    ''' Starts empty and combines one point, so a valid point gives a zero-size box at that point,
    ''' and a Nothing point leaves the box empty.
    ''' </summary>
    Public Sub New(p As Vector3f)
      Combine(p)
    End Sub

    ''' <summary>
    ''' A Nothing list leaves the box empty.
    ''' </summary>
    Public Sub New(c As IList(Of Vector3f))
      Combine(c)
    End Sub

    ''' <summary>
    ''' i0 and i1 bound the points' ID values, inclusive, not their positions in the list.
    ''' </summary>
    Public Sub New(c As IList(Of Vector3f), i0 As Integer, i1 As Integer)
      Combine(c, i0, i1)
    End Sub

    Public Sub New(g As Gridf)
      Combine(g)
    End Sub

    ''' <summary>
    ''' Grows over every grid in the collection; an empty collection leaves the box empty.
    ''' </summary>
    Public Sub New(gc As GridfCollection)
      For Each g As Gridf In gc
        Combine(g)
      Next
    End Sub

    ''' <summary>
    ''' Copies the 2D extent and the given Z range directly, without the IsValidCoordinate filter
    ''' the other constructors apply.
    ''' </summary>
    Public Sub New(bb As BoundingBox2f, minZ As Single, maxZ As Single)
      _minimumPoint.X = bb.MinX
      _maximumPoint.X = bb.MaxX
      _minimumPoint.Y = bb.MinY
      _maximumPoint.Y = bb.MaxY
      _minimumPoint.Z = minZ
      _maximumPoint.Z = maxZ
    End Sub

    ''' <summary>
    ''' Copy constructor, also used by Clone; it copies only the corner values, so the new box still
    ''' reports that it needs saving.
    ''' </summary>
    Public Sub New(bb As BoundingBox3f)
      MemberCopy(bb)
    End Sub


    Public Overrides Function ToString() As String
      Return ToString("F3")
    End Function

    ''' <summary>
    ''' Lists the pairs as { {minX, maxX}, {minY, maxY}, {minZ, maxZ} }. With "F3" and X from 0 to
    ''' 10, the first pair reads {0.000, 10.000} in the current culture's number format.
    ''' </summary>
    Public Overloads Function ToString(format As String) As String
      Return "{ {" & _minimumPoint.X.ToString(format) & ", " & _maximumPoint.X.ToString(format) &
             "}, {" & _minimumPoint.Y.ToString(format) & ", " & _maximumPoint.Y.ToString(format) &
             "}, {" & _minimumPoint.Z.ToString(format) & ", " & _maximumPoint.Z.ToString(format) &
             "} }"
    End Function


    ''' <summary>
    ''' Passes the six sides in the same min/max pair order the constructors use.
    ''' </summary>
    Public Function ToBoundingBox3d() As BoundingBox3d
      Return New BoundingBox3d(_minimumPoint.X, _maximumPoint.X,
                               _minimumPoint.Y, _maximumPoint.Y,
                               _minimumPoint.Z, _maximumPoint.Z)
    End Function

    ''' <summary>
    ''' Drops the Z range and keeps X and Y.
    ''' </summary>
    Public Function ToBoundingBox2f() As BoundingBox2f
      Return New BoundingBox2f(_minimumPoint.X, _maximumPoint.X,
                               _minimumPoint.Y, _maximumPoint.Y)
    End Function


    ''' <summary>
    ''' The getter returns a new Vector3f, so changing the returned point does not change the box.
    ''' On set, each component goes through the validity filter on its own, and invalid ones are
    ''' skipped.
    ''' </summary>
    Public Property MinimumPoint() As Vector3f
      Get
        Return New Vector3f(_minimumPoint)
      End Get
      Set(ByVal value As Vector3f)
        If IsValidCoordinate(value.X) Then _minimumPoint.X = value.X
        If IsValidCoordinate(value.Y) Then _minimumPoint.Y = value.Y
        If IsValidCoordinate(value.Z) Then _minimumPoint.Z = value.Z
        _notSaved = True
      End Set
    End Property


    Public Property MaximumPoint() As Vector3f
      Get
        Return New Vector3f(_maximumPoint)
      End Get
      Set(ByVal value As Vector3f)
        If IsValidCoordinate(value.X) Then _maximumPoint.X = value.X
        If IsValidCoordinate(value.Y) Then _maximumPoint.Y = value.Y
        If IsValidCoordinate(value.Z) Then _maximumPoint.Z = value.Z
        _notSaved = True
      End Set
    End Property

    ''' <summary>
    ''' Max minus min. For an empty box this is Single.MinValue minus Single.MaxValue, which
    ''' overflows to negative infinity, so a negative delta marks an empty axis.
    ''' </summary>
    <XmlIgnore()> Public ReadOnly Property DeltaX() As Single
      Get
        Return _maximumPoint.X - _minimumPoint.X
      End Get
    End Property

    <XmlIgnore()> Public ReadOnly Property DeltaY() As Single
      Get
        Return _maximumPoint.Y - _minimumPoint.Y
      End Get
    End Property

    <XmlIgnore()> Public ReadOnly Property DeltaZ() As Single
      Get
        Return _maximumPoint.Z - _minimumPoint.Z
      End Get
    End Property

    <XmlIgnore()> Public ReadOnly Property Delta() As Vector3f
      Get
        Return New Vector3f(DeltaX(), DeltaY(), DeltaZ())
      End Get
    End Property

    ''' <summary>
    ''' Plan-view extent, X and Y only.
    ''' </summary>
    <XmlIgnore()> Public ReadOnly Property DeltaXY() As Vector2f
      Get
        Return New Vector2f(DeltaX(), DeltaY())
      End Get
    End Property


    ''' <summary>
    ''' Each corner property reads and writes the extreme named for each axis, here the minimum on
    ''' all three. The setters filter each component through IsValidCoordinate and mark the box
    ''' unsaved.
    ''' </summary>
    <XmlIgnore()> Public Property MinXMinYMinZ() As Vector3f
      Get
        Return New Vector3f(_minimumPoint.X, _minimumPoint.Y, _minimumPoint.Z)
      End Get
      Set(ByVal value As Vector3f)
        If IsValidCoordinate(value.X) Then _minimumPoint.X = value.X
        If IsValidCoordinate(value.Y) Then _minimumPoint.Y = value.Y
        If IsValidCoordinate(value.Z) Then _minimumPoint.Z = value.Z
        _notSaved = True
      End Set
    End Property

    ''' <summary>
    ''' Writing this corner moves min X, min Y and max Z, so the opposite corner MaxXMaxYMinZ is
    ''' unaffected.
    ''' </summary>
    <XmlIgnore()> Public Property MinXMinYMaxZ() As Vector3f
      Get
        Return New Vector3f(_minimumPoint.X, _minimumPoint.Y, _maximumPoint.Z)
      End Get
      Set(ByVal value As Vector3f)
        If IsValidCoordinate(value.X) Then _minimumPoint.X = value.X
        If IsValidCoordinate(value.Y) Then _minimumPoint.Y = value.Y
        If IsValidCoordinate(value.Z) Then _maximumPoint.Z = value.Z
        _notSaved = True
      End Set
    End Property

    <XmlIgnore()> Public Property MinXMaxYMinZ() As Vector3f
      Get
        Return New Vector3f(_minimumPoint.X, _maximumPoint.Y, _minimumPoint.Z)
      End Get
      Set(ByVal value As Vector3f)
        If IsValidCoordinate(value.X) Then _minimumPoint.X = value.X
        If IsValidCoordinate(value.Y) Then _maximumPoint.Y = value.Y
        If IsValidCoordinate(value.Z) Then _minimumPoint.Z = value.Z
        _notSaved = True
      End Set
    End Property

    <XmlIgnore()> Public Property MinXMaxYMaxZ() As Vector3f
      Get
        Return New Vector3f(_minimumPoint.X, _maximumPoint.Y, _maximumPoint.Z)
      End Get
      Set(ByVal value As Vector3f)
        If IsValidCoordinate(value.X) Then _minimumPoint.X = value.X
        If IsValidCoordinate(value.Y) Then _maximumPoint.Y = value.Y
        If IsValidCoordinate(value.Z) Then _maximumPoint.Z = value.Z
        _notSaved = True
      End Set
    End Property

    <XmlIgnore()> Public Property MaxXMinYMinZ() As Vector3f
      Get
        Return New Vector3f(_maximumPoint.X, _minimumPoint.Y, _minimumPoint.Z)
      End Get
      Set(ByVal value As Vector3f)
        If IsValidCoordinate(value.X) Then _maximumPoint.X = value.X
        If IsValidCoordinate(value.Y) Then _minimumPoint.Y = value.Y
        If IsValidCoordinate(value.Z) Then _minimumPoint.Z = value.Z
        _notSaved = True
      End Set
    End Property

    <XmlIgnore()> Public Property MaxXMinYMaxZ() As Vector3f
      Get
        Return New Vector3f(_maximumPoint.X, _minimumPoint.Y, _maximumPoint.Z)
      End Get
      Set(ByVal value As Vector3f)
        If IsValidCoordinate(value.X) Then _maximumPoint.X = value.X
        If IsValidCoordinate(value.Y) Then _minimumPoint.Y = value.Y
        If IsValidCoordinate(value.Z) Then _maximumPoint.Z = value.Z
        _notSaved = True
      End Set
    End Property

    <XmlIgnore()> Public Property MaxXMaxYMinZ() As Vector3f
      Get
        Return New Vector3f(_maximumPoint.X, _maximumPoint.Y, _minimumPoint.Z)
      End Get
      Set(ByVal value As Vector3f)
        If IsValidCoordinate(value.X) Then _maximumPoint.X = value.X
        If IsValidCoordinate(value.Y) Then _maximumPoint.Y = value.Y
        If IsValidCoordinate(value.Z) Then _minimumPoint.Z = value.Z
        _notSaved = True
      End Set
    End Property

    <XmlIgnore()> Public Property MaxXMaxYMaxZ() As Vector3f
      Get
        Return New Vector3f(_maximumPoint.X, _maximumPoint.Y, _maximumPoint.Z)
      End Get
      Set(ByVal value As Vector3f)
        If IsValidCoordinate(value.X) Then _maximumPoint.X = value.X
        If IsValidCoordinate(value.Y) Then _maximumPoint.Y = value.Y
        If IsValidCoordinate(value.Z) Then _maximumPoint.Z = value.Z
        _notSaved = True
      End Set
    End Property


    ''' <summary>
    ''' The single-side setters apply the same validity filter but leave the dirty flag alone.
    ''' IncreaseByPercent, ExpandBy and ExpandToRoundNumber write through these setters, so an
    ''' invalid result keeps the old value.
    ''' </summary>
    <XmlIgnore()> Public Property MinX() As Single
      Get
        Return _minimumPoint.X
      End Get
      Set(ByVal value As Single)
        If IsValidCoordinate(value) Then _minimumPoint.X = value
      End Set
    End Property


    <XmlIgnore()> Public Property MaxX() As Single
      Get
        Return _maximumPoint.X
      End Get
      Set(ByVal value As Single)
        If IsValidCoordinate(value) Then _maximumPoint.X = value
      End Set
    End Property


    <XmlIgnore()> Public Property MinY() As Single
      Get
        Return _minimumPoint.Y
      End Get
      Set(ByVal value As Single)
        If IsValidCoordinate(value) Then _minimumPoint.Y = value
      End Set
    End Property


    <XmlIgnore()> Public Property MaxY() As Single
      Get
        Return _maximumPoint.Y
      End Get
      Set(ByVal value As Single)
        If IsValidCoordinate(value) Then _maximumPoint.Y = value
      End Set
    End Property


    <XmlIgnore()> Public Property MinZ() As Single
      Get
        Return _minimumPoint.Z
      End Get
      Set(ByVal value As Single)
        If IsValidCoordinate(value) Then _minimumPoint.Z = value
      End Set
    End Property


    <XmlIgnore()> Public Property MaxZ() As Single
      Get
        Return _maximumPoint.Z
      End Get
      Set(ByVal value As Single)
        If IsValidCoordinate(value) Then _maximumPoint.Z = value
      End Set
    End Property


    ''' <summary>
    ''' Half the sum of the two sides. For an empty box, Single.MaxValue plus Single.MinValue is
    ''' exactly 0, so the midpoint reads 0. Valid sides stay below half the Single range, so their
    ''' sum cannot overflow.
    ''' </summary>
    <XmlIgnore()> Public ReadOnly Property MidpointX() As Single
      Get
        Return (_minimumPoint.X + _maximumPoint.X) / 2
      End Get
    End Property

    <XmlIgnore()> Public ReadOnly Property MidpointY() As Single
      Get
        Return (_minimumPoint.Y + _maximumPoint.Y) / 2
      End Get
    End Property

    <XmlIgnore()> Public ReadOnly Property MidpointZ() As Single
      Get
        Return (_minimumPoint.Z + _maximumPoint.Z) / 2
      End Get
    End Property

    <XmlIgnore()> Public ReadOnly Property Midpoint() As Vector3f
      Get
        Return New Vector3f(MidpointX(), MidpointY(), MidpointZ())
      End Get
    End Property


    ''' <summary>
    ''' Returns a new box built by the copy constructor, so it has its own corner point objects.
    ''' </summary>
    Public Function Clone() As Object Implements ICloneable.Clone
      Return New BoundingBox3f(Me)
    End Function

    ''' <summary>
    ''' Order matches the array constructor: minX, maxX, minY, maxY, minZ, maxZ.
    ''' </summary>
    Public Function Values() As Single()
      Return New Single() {_minimumPoint.X, _maximumPoint.X,
                           _minimumPoint.Y, _maximumPoint.Y,
                           _minimumPoint.Z, _maximumPoint.Z}
    End Function

    ''' <summary>
    ''' Applies the same Vector3f.IncreaseBy to both corners without going through
    ''' IsValidCoordinate, so an empty box's sentinels are passed to it as well.
    ''' </summary>
    Public Sub IncreaseBy(ByVal v As Vector3f)
      _minimumPoint.IncreaseBy(v)
      _maximumPoint.IncreaseBy(v)
    End Sub

    Public Sub IncreaseBy(ByVal x As Single, ByVal y As Single, ByVal z As Single)
      _minimumPoint.IncreaseBy(x, y, z)
      _maximumPoint.IncreaseBy(x, y, z)
    End Sub

    Public Sub DecreaseBy(ByVal v As Vector3f)
      _minimumPoint.DecreaseBy(v)
      _maximumPoint.DecreaseBy(v)
    End Sub

    Public Sub DecreaseBy(ByVal x As Single, ByVal y As Single, ByVal z As Single)
      _minimumPoint.DecreaseBy(x, y, z)
      _maximumPoint.DecreaseBy(x, y, z)
    End Sub

    ''' <summary>
    ''' Builds the shifted box through the six-value constructor, so any side pushed outside the
    ''' valid range stays at its sentinel. Shifting an empty box by a vector with valid components
    ''' gives an empty box again, because Single.MaxValue plus a value above half of
    ''' -Single.MaxValue is still above the valid limit.
    ''' </summary>
    Public Shared Operator +(ByVal bb As BoundingBox3f, ByVal r As Vector3f) As BoundingBox3f
      Return New BoundingBox3f(bb.MinX + r.X, bb.MaxX + r.X, bb.MinY + r.Y, bb.MaxY + r.Y, bb.MinZ + r.Z, bb.MaxZ + r.Z)
    End Operator

    Public Shared Operator -(ByVal bb As BoundingBox3f, ByVal r As Vector3f) As BoundingBox3f
      Return New BoundingBox3f(bb.MinX - r.X, bb.MaxX - r.X, bb.MinY - r.Y, bb.MaxY - r.Y, bb.MinZ - r.Z, bb.MaxZ - r.Z)
    End Operator

    ''' <summary>
    ''' Compares the components exactly, with no tolerance; EquivalentTo rounds instead. Both
    ''' operands must be non-Nothing because their properties are read directly. Two empty boxes
    ''' compare equal, since they hold the same sentinels.
    ''' </summary>
    Public Overloads Shared Operator =(ByVal bb1 As BoundingBox3f, ByVal bb2 As BoundingBox3f) As Boolean
      Return (bb1.MinX = bb2.MinX AndAlso bb1.MaxX = bb2.MaxX AndAlso
              bb1.MinY = bb2.MinY AndAlso bb1.MaxY = bb2.MaxY AndAlso
              bb1.MinZ = bb2.MinZ AndAlso bb1.MaxZ = bb2.MaxZ)
    End Operator


    Public Overloads Shared Operator <>(ByVal bb1 As BoundingBox3f, ByVal bb2 As BoundingBox3f) As Boolean
      Return Not (bb1 = bb2)
    End Operator


    ''' <summary>
    ''' Compares all six sides through General.EquivalentTo with the given number of decimal places,
    ''' reading the other box's fields directly.
    ''' </summary>
    Public Function EquivalentTo(ByVal bb As BoundingBox3f, ByVal decimalPlaces As Integer) As Boolean
      Return General.EquivalentTo(_minimumPoint.X, bb._minimumPoint.X, decimalPlaces) AndAlso
             General.EquivalentTo(_maximumPoint.X, bb._maximumPoint.X, decimalPlaces) AndAlso
             General.EquivalentTo(_minimumPoint.Y, bb._minimumPoint.Y, decimalPlaces) AndAlso
             General.EquivalentTo(_maximumPoint.Y, bb._maximumPoint.Y, decimalPlaces) AndAlso
             General.EquivalentTo(_minimumPoint.Z, bb._minimumPoint.Z, decimalPlaces) AndAlso
             General.EquivalentTo(_maximumPoint.Z, bb._maximumPoint.Z, decimalPlaces)
    End Function

    ''' <summary>
    ''' Returns to the empty sentinel state so the box can be regrown with Combine; the dirty flag
    ''' is not touched.
    ''' </summary>
    Public Sub Reset()
      _minimumPoint.X = Single.MaxValue
      _maximumPoint.X = Single.MinValue
      _minimumPoint.Y = Single.MaxValue
      _maximumPoint.Y = Single.MinValue
      _minimumPoint.Z = Single.MaxValue
      _maximumPoint.Z = Single.MinValue
    End Sub

    ''' <summary>
    ''' Each axis and side is handled on its own, so an invalid component skips only its own axis.
    ''' Example: an empty box combined with (1, 2, 3) becomes 1..1, 2..2, 3..3. Combining it then
    ''' with (NaN, 5, 0) gives Y 2..5 and Z 0..3 and leaves X at 1..1.
    ''' </summary>
    Public Sub Combine(x As Single, y As Single, z As Single)
      If IsValidCoordinate(x) AndAlso _minimumPoint.X > x Then _minimumPoint.X = x
      If IsValidCoordinate(x) AndAlso _maximumPoint.X < x Then _maximumPoint.X = x
      If IsValidCoordinate(y) AndAlso _minimumPoint.Y > y Then _minimumPoint.Y = y
      If IsValidCoordinate(y) AndAlso _maximumPoint.Y < y Then _maximumPoint.Y = y
      If IsValidCoordinate(z) AndAlso _minimumPoint.Z > z Then _minimumPoint.Z = z
      If IsValidCoordinate(z) AndAlso _maximumPoint.Z < z Then _maximumPoint.Z = z
    End Sub

    Public Sub Combine(p As Vector3f)
      If p Is Nothing Then Exit Sub
      Combine(p.X, p.Y, p.Z)
    End Sub

    ''' <summary>
    ''' A Nothing list adds nothing, and Nothing entries are skipped by Combine(p).
    ''' </summary>
    Public Sub Combine(c As IList(Of Vector3f))
      If c IsNot Nothing Then
        For Each p As Vector3f In c
          Combine(p)
        Next p
      End If
    End Sub

    ''' <summary>
    ''' Unlike the overload above, each entry's ID is read before Combine(p) checks for Nothing, so
    ''' entries must not be Nothing here. Example: IDs 3, 7 and 12 with i0 = 5 and i1 = 12 combine
    ''' only the last two points.
    ''' </summary>
    Public Sub Combine(c As IList(Of Vector3f), i0 As Integer, i1 As Integer)
      If c IsNot Nothing Then
        For Each p As Vector3f In c
          If p.ID >= i0 AndAlso p.ID <= i1 Then Combine(p)
        Next p
      End If
    End Sub

    ''' <summary>
    ''' Public entry point with no Z offset.
    ''' </summary>
    Public Sub Combine(g As Gridf)
      Combine(g, 0.0)
    End Sub

    ''' <summary>
    ''' offset shifts only Z and is added to every sampled point before it is combined.
    ''' </summary>
    Private Sub Combine(g As Gridf, offset As Single)
      Dim offsetVector As New Vector3f(0.0, 0.0, offset)

      Select Case g.SurfaceOption
        Case GeneralDEF.SURFACE_DEFINITION_OPTIONS.DATA
          ' A grid with no rows and no columns but some scattered points uses the scatter. A grid
          ' with both NX and NY non-zero samples every node. One with exactly one of them zero
          ' adds nothing.
          If g.NX = 0 AndAlso g.NY = 0 AndAlso g.Scatter.Count > 0 Then
            For Each p As Vector3f In g.Scatter
              Combine(p + offsetVector)
            Next p
          ElseIf g.NX <> 0 AndAlso g.NY <> 0 Then
            For i As Integer = 0 To g.NX - 1
              For j As Integer = 0 To g.NY - 1
                Combine(g.Point(i, j) + offsetVector)
              Next j
            Next i
          End If


        ' A constant surface has no X or Y extent, so only the Z range can grow here, and only if
        ' the constant is a valid coordinate.
        Case GeneralDEF.SURFACE_DEFINITION_OPTIONS.CONSTANT
          If IsValidCoordinate(g.SurfaceConstant) AndAlso
             _minimumPoint.Z > g.SurfaceConstant Then _minimumPoint.Z = g.SurfaceConstant
          If IsValidCoordinate(g.SurfaceConstant) AndAlso
             _maximumPoint.Z < g.SurfaceConstant Then _maximumPoint.Z = g.SurfaceConstant


        ' Mesh nodes are passed on to the matching Combine overload; any option not listed here
        ' adds nothing.
        Case GeneralDEF.SURFACE_DEFINITION_OPTIONS.MESH
          If g.MeshNodes IsNot Nothing Then
            Combine(g.MeshNodes)
          End If


      End Select


    End Sub

    ''' <summary>
    ''' Passes each of the NE polygons to the Combine overload that matches its type; an NE of 0
    ''' adds nothing.
    ''' </summary>
    Public Sub Combine(vs As VerticalStripf)
      For i As Integer = 0 To vs.NE - 1
        Combine(vs.Polygon(i))
      Next i
    End Sub

    ''' <summary>
    ''' Only the first and last X and Y grid lines are read, so those arrays must be non-empty and
    ''' in ascending order; an empty array throws on index 0. Every Z value is checked, so Z may be
    ''' unsorted or empty. Example: x = {0, 5, 10} widens X to at least 0..10, while {10, 0, 5}
    ''' would try 10 as minimum and 5 as maximum.
    ''' </summary>
    Public Sub Combine(xGridLineList() As Single, yGridLineList() As Single, zGridLineList() As Single)
      If IsValidCoordinate(xGridLineList(0)) AndAlso
         _minimumPoint.X > xGridLineList(0) Then _minimumPoint.X = xGridLineList(0)
      If IsValidCoordinate(xGridLineList(xGridLineList.Length - 1)) AndAlso
         _maximumPoint.X < xGridLineList(xGridLineList.Length - 1) Then _maximumPoint.X = xGridLineList(xGridLineList.Length - 1)
      If IsValidCoordinate(yGridLineList(0)) AndAlso
         _minimumPoint.Y > yGridLineList(0) Then _minimumPoint.Y = yGridLineList(0)
      If IsValidCoordinate(yGridLineList(yGridLineList.Length - 1)) AndAlso
         _maximumPoint.Y < yGridLineList(yGridLineList.Length - 1) Then _maximumPoint.Y = yGridLineList(yGridLineList.Length - 1)
      For Each yz As Single In zGridLineList
        If IsValidCoordinate(yz) AndAlso
           _minimumPoint.Z > yz Then _minimumPoint.Z = yz
        If IsValidCoordinate(yz) AndAlso
           _maximumPoint.Z < yz Then _maximumPoint.Z = yz
      Next yz
    End Sub


    ''' <summary>
    ''' List version of the same rules; an empty X or Y list throws ArgumentOutOfRangeException.
    ''' </summary>
    Public Sub Combine(xGridLineList As List(Of Single), yGridLineList As List(Of Single), zGridLineList As List(Of Single))
      If IsValidCoordinate(xGridLineList(0)) AndAlso
         _minimumPoint.X > xGridLineList(0) Then _minimumPoint.X = xGridLineList(0)
      If IsValidCoordinate(xGridLineList(xGridLineList.Count - 1)) AndAlso
         _maximumPoint.X < xGridLineList(xGridLineList.Count - 1) Then _maximumPoint.X = xGridLineList(xGridLineList.Count - 1)
      If IsValidCoordinate(yGridLineList(0)) AndAlso
         _minimumPoint.Y > yGridLineList(0) Then _minimumPoint.Y = yGridLineList(0)
      If IsValidCoordinate(yGridLineList(yGridLineList.Count - 1)) AndAlso
         _maximumPoint.Y < yGridLineList(yGridLineList.Count - 1) Then _maximumPoint.Y = yGridLineList(yGridLineList.Count - 1)
      For Each yz In zGridLineList
        If IsValidCoordinate(yz) AndAlso
           _minimumPoint.Z > yz Then _minimumPoint.Z = yz
        If IsValidCoordinate(yz) AndAlso
           _maximumPoint.Z < yz Then _maximumPoint.Z = yz
      Next yz
    End Sub


    ''' <summary>
    ''' Grows X and Y only and leaves Z unchanged.
    ''' </summary>
    Public Sub Combine(bb As BoundingBox2f)
      If IsValidCoordinate(bb.MinX) AndAlso
         _minimumPoint.X > bb.MinX Then _minimumPoint.X = bb.MinX
      If IsValidCoordinate(bb.MaxX) AndAlso
         _maximumPoint.X < bb.MaxX Then _maximumPoint.X = bb.MaxX
      If IsValidCoordinate(bb.MinY) AndAlso
         _minimumPoint.Y > bb.MinY Then _minimumPoint.Y = bb.MinY
      If IsValidCoordinate(bb.MaxY) AndAlso
         _maximumPoint.Y < bb.MaxY Then _maximumPoint.Y = bb.MaxY
    End Sub

    ''' <summary>
    ''' Reads the other box's fields directly. An empty box's sentinels fail IsValidCoordinate, so
    ''' combining with an empty box changes nothing.
    ''' </summary>
    Public Sub Combine(bb As BoundingBox3f)
      If IsValidCoordinate(bb._minimumPoint.X) AndAlso
         _minimumPoint.X > bb._minimumPoint.X Then _minimumPoint.X = bb._minimumPoint.X
      If IsValidCoordinate(bb._maximumPoint.X) AndAlso
         _maximumPoint.X < bb._maximumPoint.X Then _maximumPoint.X = bb._maximumPoint.X
      If IsValidCoordinate(bb._minimumPoint.Y) AndAlso
         _minimumPoint.Y > bb._minimumPoint.Y Then _minimumPoint.Y = bb._minimumPoint.Y
      If IsValidCoordinate(bb._maximumPoint.Y) AndAlso
         _maximumPoint.Y < bb._maximumPoint.Y Then _maximumPoint.Y = bb._maximumPoint.Y
      If IsValidCoordinate(bb._minimumPoint.Z) AndAlso
         _minimumPoint.Z > bb._minimumPoint.Z Then _minimumPoint.Z = bb._minimumPoint.Z
      If IsValidCoordinate(bb._maximumPoint.Z) AndAlso
         _maximumPoint.Z < bb._maximumPoint.Z Then _maximumPoint.Z = bb._maximumPoint.Z
    End Sub

    ''' <summary>
    ''' Hands each axis's minimum and maximum to Miscellaneous.EnsureMinimumSeparation in turn: X,
    ''' then Y, then Z.
    ''' </summary>
    Public Sub EnsureMinimumSeparation()
      SYMENIA.CalroTec.Algorithms.Miscellaneous.EnsureMinimumSeparation(_minimumPoint.X, _maximumPoint.X)
      SYMENIA.CalroTec.Algorithms.Miscellaneous.EnsureMinimumSeparation(_minimumPoint.Y, _maximumPoint.Y)
      SYMENIA.CalroTec.Algorithms.Miscellaneous.EnsureMinimumSeparation(_minimumPoint.Z, _maximumPoint.Z)
    End Sub

    ''' <summary>
    ''' Sums log10 of each extent, counts any extent of 10 or less as 1, and accepts totals below
    ''' 15. Example: 1000 by 1000 by 100 gives 3 + 3 + 2 = 8 and is accepted; 1e6 by 1e6 by 1e4
    ''' gives 6 + 6 + 4 = 16 and is rejected. An empty box has negative deltas, scores 3 and is
    ''' accepted.
    ''' </summary>
    Public Function IsReasonableSize() As Boolean
      Return ((If(DeltaX > 10.0, Math.Log10(DeltaX), 1.0) + If(DeltaY > 10.0, Math.Log10(DeltaY), 1.0) + If(DeltaZ > 10.0, Math.Log10(DeltaZ), 1.0)) < 15)
    End Function

    ''' <summary>
    ''' Bounds are inclusive and invalid coordinates are never inside. An empty box contains no
    ''' point, because every valid value lies below its minimum.
    ''' </summary>
    Public Function IsPointInBox(x As Single, y As Single, z As Single) As Boolean
      If Not IsValidCoordinate(x) OrElse x < _minimumPoint.X OrElse x > _maximumPoint.X Then Return False
      If Not IsValidCoordinate(y) OrElse y < _minimumPoint.Y OrElse y > _maximumPoint.Y Then Return False
      If Not IsValidCoordinate(z) OrElse z < _minimumPoint.Z OrElse z > _maximumPoint.Z Then Return False
      Return True
    End Function

    Public Function IsPointInBox(p As Vector3f) As Boolean
      Return IsPointInBox(p.X, p.Y, p.Z)
    End Function

    ''' <summary>
    ''' Plan-view test that ignores the Z range entirely.
    ''' </summary>
    Public Function IsPointInBox(x As Single, y As Single) As Boolean
      If Not IsValidCoordinate(x) OrElse x < _minimumPoint.X OrElse x > _maximumPoint.X Then Return False
      If Not IsValidCoordinate(y) OrElse y < _minimumPoint.Y OrElse y > _maximumPoint.Y Then Return False
      Return True
    End Function

    Public Function IsPointInBox(p As Vector2f) As Boolean
      Return IsPointInBox(p.X, p.Y)
    End Function

    ''' <summary>
    ''' Inclusive on all sides, so a box contains itself. An empty bb, with minimums at
    ''' Single.MaxValue and maximums at Single.MinValue, passes every test and counts as contained
    ''' in any box.
    ''' </summary>
    Public Function ContainsBoundingBox(bb As BoundingBox3f) As Boolean
      Return bb.MinX >= _minimumPoint.X AndAlso
             bb.MinY >= _minimumPoint.Y AndAlso
             bb.MinZ >= _minimumPoint.Z AndAlso
             bb.MaxX <= _maximumPoint.X AndAlso
             bb.MaxY <= _maximumPoint.Y AndAlso
             bb.MaxZ <= _maximumPoint.Z
    End Function

    ''' <summary>
    ''' Uses strict comparisons, so boxes that only share a face do not intersect: X ranges 0..1 and
    ''' 1..2 fail on 1 &gt; 1.
    ''' </summary>
    Public Function IntersectsBoundingBox(bb As BoundingBox3f) As Boolean
      Return (_minimumPoint.X < bb._maximumPoint.X) AndAlso
             (_maximumPoint.X > bb._minimumPoint.X) AndAlso
             (_minimumPoint.Y < bb._maximumPoint.Y) AndAlso
             (_maximumPoint.Y > bb._minimumPoint.Y) AndAlso
             (_minimumPoint.Z < bb._maximumPoint.Z) AndAlso
             (_maximumPoint.Z > bb._minimumPoint.Z)
    End Function

    ''' <summary>
    ''' Solves the plan line for y at the given x. When b is near zero the line is parallel to the Y
    ''' axis and meets x = const nowhere or everywhere, so Nothing is returned. Example: a = 0, b =
    ''' 1, c = -2 gives y = 2 for any x.
    ''' </summary>
    Private Shared Function SliceXLineIntersection(a As Single, b As Single, c As Single, x As Single) As Vector2f

      'a * x + b * y + c = 0
      ' common formulae: a * x + b * y + c = 0
      '                            where a = cosPhi
      '                                  b = sinPhi
      '                                  c = negDist
      'm_cosPhi * m_x + m_sinPhi * m_y + m_negDist = 0

      If Math.Abs(b) < 0.000001 Then Return Nothing

      Dim y As Single = (-c - a * x) / b
      Return New Vector2f(x, y)
    End Function

    ''' <summary>
    ''' Mirror of SliceXLineIntersection that solves for x at the given y. It returns Nothing when a
    ''' is near zero, meaning the line is parallel to the X axis.
    ''' </summary>
    Private Shared Function SliceYLineIntersection(a As Single, b As Single, c As Single, y As Single) As Vector2f

      'a * x + b * y + c = 0
      ' common formulae: a * x + b * y + c = 0
      '                            where a = cosPhi
      '                                  b = sinPhi
      '                                  c = negDist
      'm_cosPhi * m_x + m_sinPhi * m_y + m_negDist = 0

      If Math.Abs(a) < 0.000001 Then Return Nothing

      Dim x As Single = (-c - b * y) / a
      Return New Vector2f(x, y)
    End Function


    ''' <summary>
    ''' Treats the plan line as a vertical plane and cuts the box with it. Each side line (x = MinX,
    ''' x = MaxX, y = MinY, y = MaxY) whose hit lies within that side's span adds a vertical edge: a
    ''' MinZ point, then a MaxZ point. Left and right are tried first, front and back only while
    ''' fewer than four points are held. Any count other than four returns Nothing.
    ''' </summary>
    Public Function IntersectWithVerticalPlane(a As Single, b As Single, c As Single) As Polygon3f

      'a * x + b * y + c = 0

      ' common formulae: x * cosPhi + y * sinPhi + negDist = 0
      '                            where a = cosPhi
      '                                  b = sinPhi
      '                                  c = negDist
      'm_cosPhi * m_x + m_sinPhi * m_y + m_negDist = 0

      Dim pLeft As Vector2f = SliceXLineIntersection(a, b, c, MinX)
      Dim pRight As Vector2f = SliceXLineIntersection(a, b, c, MaxX)
      Dim pFront As Vector2f = SliceYLineIntersection(a, b, c, MinY)
      Dim pBack As Vector2f = SliceYLineIntersection(a, b, c, MaxY)

      Dim p As New Polygon3f
      ' Example: box 0..10 in X and Y with plane x - y = 0 (a = 1, b = -1, c = 0). Left gives (0,
      ' 0) and right gives (10, 10), making four points, so front and back are skipped.
      If pLeft IsNot Nothing AndAlso (MinY <= pLeft.Y AndAlso pLeft.Y <= MaxY) Then
        p.Add(New Vector3f(pLeft.X, pLeft.Y, MinZ))
        p.Add(New Vector3f(pLeft.X, pLeft.Y, MaxZ))
      End If
      If pRight IsNot Nothing AndAlso (MinY <= pRight.Y AndAlso pRight.Y <= MaxY) Then
        p.Add(New Vector3f(pRight.X, pRight.Y, MinZ))
        p.Add(New Vector3f(pRight.X, pRight.Y, MaxZ))
      End If

      ' If no left or right intersection, try front and back
      If pFront IsNot Nothing AndAlso (MinX <= pFront.X AndAlso pFront.X <= MaxX AndAlso p.Count < 4) Then
        p.Add(New Vector3f(pFront.X, pFront.Y, MinZ))
        p.Add(New Vector3f(pFront.X, pFront.Y, MaxZ))
      End If
      If pBack IsNot Nothing AndAlso (MinX <= pBack.X AndAlso pBack.X <= MaxX AndAlso p.Count < 4) Then
        p.Add(New Vector3f(pBack.X, pBack.Y, MinZ))
        p.Add(New Vector3f(pBack.X, pBack.Y, MaxZ))
      End If

      If p.Count <> 4 Then ' no intersection within the box found
        Return Nothing
      Else
        Return p
      End If

    End Function
    ''' <summary>
    ''' Each side moves out by percent of its extent, so the extent grows by twice that. Example: X
    ''' 0..10 with percent 10 becomes -1..11, and a negative percent shrinks the box. On an empty
    ''' box the extents are negative infinity, the new values come out infinite or NaN, and the
    ''' setters reject them, so the box stays empty.
    ''' </summary>
    Public Sub IncreaseByPercent(percent As Single)
      Dim dx As Single = MaxX - MinX
      Dim dy As Single = MaxY - MinY
      Dim dz As Single = MaxZ - MinZ

      MinX -= dx * percent / 100
      MaxX += dx * percent / 100
      MinY -= dy * percent / 100
      MaxY += dy * percent / 100
      MinZ -= dz * percent / 100
      MaxZ += dz * percent / 100
    End Sub

    ''' <summary>
    ''' Adds a fixed margin on both sides of each axis; negative values shrink the box, and the
    ''' setters drop results outside the valid range. Example: X 0..10 expanded by 2 becomes -2..12.
    ''' </summary>
    Public Sub ExpandBy(x As Single, y As Single, z As Single)
      MinX -= x
      MaxX += x
      MinY -= y
      MaxY += y
      MinZ -= z
      MaxZ += z
    End Sub

    ''' <summary>
    ''' Snaps minimums down and maximums up to whole numbers, so the box can only grow: 1.2..3.7
    ''' becomes 1..4, and a minimum of -0.5 becomes -1. Empty sides stay at their sentinels, because
    ''' the rounded sentinels are still rejected by the setters.
    ''' </summary>
    Public Sub ExpandToRoundNumber()
      MinX = Math.Floor(MinX)
      MinY = Math.Floor(MinY)
      MinZ = Math.Floor(MinZ)
      MaxX = Math.Ceiling(MaxX)
      MaxY = Math.Ceiling(MaxY)
      MaxZ = Math.Ceiling(MaxZ)
    End Sub

    ''' <summary>
    ''' Cutting the range at half of Single.MaxValue keeps the empty-box sentinels out. It also
    ''' means any two stored coordinates can be added or subtracted, as in Delta and Midpoint,
    ''' without overflowing.
    ''' </summary>
    Private Function IsValidCoordinate(v As Single) As Boolean
      Return Not Single.IsInfinity(v) AndAlso
             Not Single.IsNaN(v) AndAlso
             v > halfSingleMin AndAlso
             v < halfSingleMax
    End Function


    ''' <summary>
    ''' True when the box's own flag is set or either corner reports unsaved changes of its own.
    ''' </summary>
    Public Overridable Function NeedsSaving() As Boolean
      If _minimumPoint.NeedsSaving Then Return True
      If _maximumPoint.NeedsSaving Then Return True
      Return _notSaved
    End Function

    ''' <summary>
    ''' Clears the flag on both corners and on the box, so NeedsSaving returns False until something
    ''' changes again.
    ''' </summary>
    Public Overridable Sub MarkAsSaved()
      _minimumPoint.MarkAsSaved()
      _maximumPoint.MarkAsSaved()
      _notSaved = False
    End Sub

    ''' <summary>
    ''' Copying a box onto itself is skipped. Otherwise obj is cast to BoundingBox3f, which fails
    ''' for other types, and the values are copied into this box's existing corner objects rather
    ''' than replacing them. The dirty flag is not copied.
    ''' </summary>
    Public Overridable Sub MemberCopy(obj As Object)
      If Not ReferenceEquals(Me, obj) Then
        Dim bb3f As BoundingBox3f = CType(obj, BoundingBox3f)
        _minimumPoint.MemberCopy(bb3f._minimumPoint)
        _maximumPoint.MemberCopy(bb3f._maximumPoint)
      End If
    End Sub

    ''' <summary>
    ''' Hands validation to each corner point in turn.
    ''' </summary>
    Public Sub Validate()
      _minimumPoint.Validate()
      _maximumPoint.Validate()
    End Sub


  End Class


End Namespace
