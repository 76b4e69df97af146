' Holds an axis-aligned 3D box as a minimum and a maximum corner, and grows it by taking the union
' with points, point lists, grids and other boxes. A new box starts empty: the corners hold
' inverted sentinels, so the first Combine call sets both corners to the first accepted point.
' Every Combine overload and most setters pass each coordinate through IsValidCoordinate and skip
' it one at a time if it fails, so NaN, infinities and the sentinels themselves never widen a box.
' Most constructors just call Combine. On top of these corners the class answers containment and
' intersection queries, slices the box with planes and segments, and rebuilds it around
' transformed corners. A `_notSaved` flag together with each corner's own tracking drives
' NeedsSaving and MarkAsSaved.
Imports System.Xml.Serialization
Imports SYMENIA.SVSFEModels

Namespace CalroTec.Geometry
''' <summary>
''' The XML root name is "BoundingBox". Every other public read/write property is marked XmlIgnore,
''' so MinimumPoint and MaximumPoint are the members XmlSerializer writes. On reading, their setters
''' validate each component and set `_notSaved`.
''' </summary>
<Serializable()>
<XmlRoot("BoundingBox")> Public Class BoundingBox3d
    Implements ICloneable

#Region "Private variables"

    ''' <summary>
    ''' Starts True, so a new box reports NeedsSaving until MarkAsSaved is called. Only the
    ''' corner-property setters set it back to True; the MinX..MaxZ setters, Combine and Reset leave
    ''' it alone.
    ''' </summary>
    Private _notSaved As Boolean = True

    ''' <summary>
    ''' The empty-box sentinel is the minimum at +Double.MaxValue and the maximum at
    ''' Double.MinValue. Any real coordinate is then below the minimum and above the maximum, so the
    ''' first Combine sets both corners to it.
    ''' </summary>
    Private _minimumPoint As New Vector3d(Double.MaxValue, Double.MaxValue, Double.MaxValue)
    Private _maximumPoint As New Vector3d(Double.MinValue, Double.MinValue, Double.MinValue)

#End Region

#Region "Constructors"

    Public Sub New()
    End Sub

    ''' <summary>
    ''' Arguments come in per-axis pairs (min, max). A coordinate that fails IsValidCoordinate keeps
    ''' its sentinel. For example, New(0, 10, NaN, 5, 0, 1) leaves MinY at Double.MaxValue while the
    ''' other five are set. Min and max are not compared or swapped.
    ''' </summary>
    Public Sub New(ByVal minX As Double, ByVal maxX As Double, ByVal minY As Double, ByVal maxY As Double, ByVal minZ As Double, ByVal maxZ As Double)
        If IsValidCoordinate(minX) Then _minimumPoint.X = minX
        If IsValidCoordinate(maxX) Then _maximumPoint.X = maxX

        If IsValidCoordinate(minY) Then _minimumPoint.Y = minY
        If IsValidCoordinate(maxY) Then _maximumPoint.Y = maxY

        If IsValidCoordinate(minZ) Then _minimumPoint.Z = minZ
        If IsValidCoordinate(maxZ) Then _maximumPoint.Z = maxZ
    End Sub

    ''' <summary>
    ''' The element order is minX, maxX, minY, maxY, minZ, maxZ, the same order Values() returns.
    ''' Any length other than 6 throws InvalidDataException before a field is touched.
    ''' </summary>
    Public Sub New(ByVal data() As Double)
        If data.Length <> 6 Then Throw New System.IO.InvalidDataException("Array data{" & data.Length & "} must contain exactly six elements")
        If IsValidCoordinate(data(0)) Then _minimumPoint.X = data(0)
        If IsValidCoordinate(data(1)) Then _maximumPoint.X = data(1)

        If IsValidCoordinate(data(2)) Then _minimumPoint.Y = data(2)
        If IsValidCoordinate(data(3)) Then _maximumPoint.Y = data(3)

        If IsValidCoordinate(data(4)) Then _minimumPoint.Z = data(4)
        If IsValidCoordinate(data(5)) Then _maximumPoint.Z = data(5)
    End Sub

    ''' <summary>
    ''' Nothing leaves the box empty; otherwise each of the six coordinates is copied when it passes
    ''' IsValidCoordinate.
    ''' </summary>
    Public Sub New(ByVal aabb As ManagedGeometry.AABB3d)
        If aabb Is Nothing = False Then
            If IsValidCoordinate(aabb.MinX) Then _minimumPoint.X = aabb.MinX
            If IsValidCoordinate(aabb.MaxX) Then _maximumPoint.X = aabb.MaxX

            If IsValidCoordinate(aabb.MinY) Then _minimumPoint.Y = aabb.MinY
            If IsValidCoordinate(aabb.MaxY) Then _maximumPoint.Y = aabb.MaxY

            If IsValidCoordinate(aabb.MinZ) Then _minimumPoint.Z = aabb.MinZ
            If IsValidCoordinate(aabb.MaxZ) Then _maximumPoint.Z = aabb.MaxZ
        End If
    End Sub

    ''' <summary>
    ''' The single-point and collection constructors below all start from the empty sentinels and
    ''' delegate to the matching Combine overload. A single valid point therefore gives a zero-size
    ''' box with min equal to max.
    ''' </summary>
    Public Sub New(ByVal p As Vec3)
        Combine(p)
    End Sub

    Public Sub New(ByVal c As Points3)
        Combine(c)
    End Sub

    Public Sub New(ByVal p As Vector3d)
        Combine(p)
    End Sub

    Public Sub New(ByVal c As IList(Of Vec3))
        Combine(c)
    End Sub

    Public Sub New(ByVal c As IList(Of Vector3d))
        Combine(c)
    End Sub

    Public Sub New(ByVal c As IEnumerable(Of Vector3d))
        Combine(c)
    End Sub

    ''' <summary>
    ''' Selects points by their ID property, not by list position. See the matching Combine
    ''' overload.
    ''' </summary>
    Public Sub New(ByVal c As IList(Of Vector3d), ByVal i0 As Integer, ByVal i1 As Integer)
        Combine(c, i0, i1)
    End Sub

    Public Sub New(ByVal g As Gridd)
        Combine(g)
    End Sub

    ''' <summary>
    ''' Unions every grid in the collection in turn. An empty collection leaves the box empty.
    ''' </summary>
    Public Sub New(ByVal gc As GriddCollection)
        For Each g As Gridd In gc
            Combine(g)
        Next
    End Sub

    ''' <summary>
    ''' Copies the 2D extents and the given Z limits directly, without the IsValidCoordinate filter
    ''' the other constructors apply.
    ''' </summary>
    Public Sub New(ByVal bb As BoundingBox2d, ByVal minZ As Double, ByVal maxZ As Double)
        _minimumPoint.X = bb.MinX
        _maximumPoint.X = bb.MaxX

        _minimumPoint.Y = bb.MinY
        _maximumPoint.Y = bb.MaxY

        _minimumPoint.Z = minZ
        _maximumPoint.Z = maxZ
    End Sub

    ''' <summary>
    ''' Copy constructor that goes through MemberCopy, which fills this box's two corner objects
    ''' from those of bb. Clone uses it.
    ''' </summary>
    Public Sub New(ByVal bb As BoundingBox3d)
        MemberCopy(bb)
    End Sub

#End Region

    Public Overrides Function ToString() As String
        Return ToString("F3")
    End Function

    ''' <summary>
    ''' Produces "{ {minX, maxX}, {minY, maxY}, {minZ, maxZ} }" using the current culture's number
    ''' formatting. With the default "F3", a box from 0 to 1.5 in X starts "{ {0.000, 1.500}". An
    ''' empty box prints its sentinel values.
    ''' </summary>
    Overloads Function ToString(ByVal format As String) As String
        Return "{ {" & _minimumPoint.X.ToString(format) & ", " & _maximumPoint.X.ToString(format) &
            "}, {" & _minimumPoint.Y.ToString(format) & ", " & _maximumPoint.Y.ToString(format) &
            "}, {" & _minimumPoint.Z.ToString(format) & ", " & _maximumPoint.Z.ToString(format) & "} }"
    End Function

#Region "Properties"
    ''' <summary>
    ''' Narrows each coordinate with CSng. Coordinates that passed IsValidCoordinate are within half
    ''' of Single.MaxValue in magnitude, so they stay finite as Single.
    ''' </summary>
    Function ToBoundingBox3f() As BoundingBox3f
        Return New BoundingBox3f(CSng(_minimumPoint.X), CSng(_maximumPoint.X), CSng(_minimumPoint.Y), CSng(_maximumPoint.Y), CSng(_minimumPoint.Z), CSng(_maximumPoint.Z))
    End Function

    Function ToBoundingBox2d() As BoundingBox2d
        Return New BoundingBox2d(_minimumPoint.X, _maximumPoint.X, _minimumPoint.Y, _maximumPoint.Y)
    End Function

    ''' <summary>
    ''' The getter returns a new Vector3d instance rather than the stored field. The setter writes
    ''' each component that passes IsValidCoordinate, skips the rest, and marks the box unsaved.
    ''' </summary>
    Property MinimumPoint As Vector3d
        Get
            Return New Vector3d(_minimumPoint)
        End Get
        Set(value As Vector3d)
            If IsValidCoordinate(value.X) Then _minimumPoint.X = value.X
            If IsValidCoordinate(value.Y) Then _minimumPoint.Y = value.Y
            If IsValidCoordinate(value.Z) Then _minimumPoint.Z = value.Z
            _notSaved = True
        End Set
    End Property

    Property MaximumPoint As Vector3d
        Get
            Return New Vector3d(_maximumPoint)
        End Get
        Set(value As Vector3d)
            If IsValidCoordinate(value.X) Then _maximumPoint.X = value.X
            If IsValidCoordinate(value.Y) Then _maximumPoint.Y = value.Y
            If IsValidCoordinate(value.Z) Then _maximumPoint.Z = value.Z
            _notSaved = True
        End Set
    End Property

    ''' <summary>
    ''' Max minus min on one axis. On an empty box this is Double.MinValue - Double.MaxValue, which
    ''' overflows to negative infinity.
    ''' </summary>
    <XmlIgnore()> ReadOnly Property DeltaX As Double
        Get
            Return _maximumPoint.X - _minimumPoint.X
        End Get
    End Property

    <XmlIgnore()> ReadOnly Property DeltaY As Double
        Get
            Return _maximumPoint.Y - _minimumPoint.Y
        End Get
    End Property

    <XmlIgnore()> ReadOnly Property DeltaZ As Double
        Get
            Return _maximumPoint.Z - _minimumPoint.Z
        End Get
    End Property

    <XmlIgnore()> ReadOnly Property Delta As Vector3d
        Get
            Return New Vector3d(DeltaX, DeltaY, DeltaZ)
        End Get
    End Property

    <XmlIgnore()> ReadOnly Property DeltaXY As Vector2d
        Get
            Return New Vector2d(DeltaX, DeltaY)
        End Get
    End Property

    ''' <summary>
    ''' The eight corner properties name, axis by axis, whether each component comes from the
    ''' minimum or the maximum corner. Their setters write each valid component back to that same
    ''' field and never reorder, so a setter can leave min above max.
    ''' </summary>
    <XmlIgnore()> Property MinXMinYMinZ As Vector3d
        Get
            Return New Vector3d(_minimumPoint.X, _minimumPoint.Y, _minimumPoint.Z)
        End Get
        Set(value As Vector3d)
            If IsValidCoordinate(value.X) Then _minimumPoint.X = value.X
            If IsValidCoordinate(value.Y) Then _minimumPoint.Y = value.Y
            If IsValidCoordinate(value.Z) Then _minimumPoint.Z = value.Z
            _notSaved = True
        End Set
    End Property

    <XmlIgnore()> Property MinXMinYMaxZ As Vector3d
        Get
            Return New Vector3d(_minimumPoint.X, _minimumPoint.Y, _maximumPoint.Z)
        End Get
        Set(value As Vector3d)
            If IsValidCoordinate(value.X) Then _minimumPoint.X = value.X
            If IsValidCoordinate(value.Y) Then _minimumPoint.Y = value.Y
            If IsValidCoordinate(value.Z) Then _maximumPoint.Z = value.Z
            _notSaved = True
        End Set
    End Property

    <XmlIgnore()> Property MinXMaxYMinZ As Vector3d
        Get
            Return New Vector3d(_minimumPoint.X, _maximumPoint.Y, _minimumPoint.Z)
        End Get
        Set(value As Vector3d)
            If IsValidCoordinate(value.X) Then _minimumPoint.X = value.X
            If IsValidCoordinate(value.Y) Then _maximumPoint.Y = value.Y
            If IsValidCoordinate(value.Z) Then _minimumPoint.Z = value.Z
            _notSaved = True
        End Set
    End Property

    <XmlIgnore()> Property MinXMaxYMaxZ As Vector3d
        Get
            Return New Vector3d(_minimumPoint.X, _maximumPoint.Y, _maximumPoint.Z)
        End Get
        Set(value As Vector3d)
            If IsValidCoordinate(value.X) Then _minimumPoint.X = value.X
            If IsValidCoordinate(value.Y) Then _maximumPoint.Y = value.Y
            If IsValidCoordinate(value.Z) Then _maximumPoint.Z = value.Z
            _notSaved = True
        End Set
    End Property

    <XmlIgnore()> Property MaxXMinYMinZ As Vector3d
        Get
            Return New Vector3d(_maximumPoint.X, _minimumPoint.Y, _minimumPoint.Z)
        End Get
        Set(value As Vector3d)
            If IsValidCoordinate(value.X) Then _maximumPoint.X = value.X
            If IsValidCoordinate(value.Y) Then _minimumPoint.Y = value.Y
            If IsValidCoordinate(value.Z) Then _minimumPoint.Z = value.Z
            _notSaved = True
        End Set
    End Property

    <XmlIgnore()> Property MaxXMinYMaxZ As Vector3d
        Get
            Return New Vector3d(_maximumPoint.X, _minimumPoint.Y, _maximumPoint.Z)
        End Get
        Set(value As Vector3d)
            If IsValidCoordinate(value.X) Then _maximumPoint.X = value.X
            If IsValidCoordinate(value.Y) Then _minimumPoint.Y = value.Y
            If IsValidCoordinate(value.Z) Then _maximumPoint.Z = value.Z
            _notSaved = True
        End Set
    End Property

    <XmlIgnore()> Property MaxXMaxYMinZ As Vector3d
        Get
            Return New Vector3d(_maximumPoint.X, _maximumPoint.Y, _minimumPoint.Z)
        End Get
        Set(value As Vector3d)
            If IsValidCoordinate(value.X) Then _maximumPoint.X = value.X
            If IsValidCoordinate(value.Y) Then _maximumPoint.Y = value.Y
            If IsValidCoordinate(value.Z) Then _minimumPoint.Z = value.Z
            _notSaved = True
        End Set
    End Property

    <XmlIgnore()> Property MaxXMaxYMaxZ As Vector3d
        Get
            Return New Vector3d(_maximumPoint.X, _maximumPoint.Y, _maximumPoint.Z)
        End Get
        Set(value As Vector3d)
            If IsValidCoordinate(value.X) Then _maximumPoint.X = value.X
            If IsValidCoordinate(value.Y) Then _maximumPoint.Y = value.Y
            If IsValidCoordinate(value.Z) Then _maximumPoint.Z = value.Z
            _notSaved = True
        End Set
    End Property

    ''' <summary>
    ''' The six scalar setters drop invalid values like the other setters, but unlike the corner
    ''' properties they do not set `_notSaved`.
    ''' </summary>
    <XmlIgnore()> Property MinX As Double
        Get
            Return _minimumPoint.X
        End Get
        Set(value As Double)
            If IsValidCoordinate(value) Then _minimumPoint.X = value
        End Set
    End Property

    <XmlIgnore()> Property MaxX As Double
        Get
            Return _maximumPoint.X
        End Get
        Set(value As Double)
            If IsValidCoordinate(value) Then _maximumPoint.X = value
        End Set
    End Property

    <XmlIgnore()> Property MinY As Double
        Get
            Return _minimumPoint.Y
        End Get
        Set(value As Double)
            If IsValidCoordinate(value) Then _minimumPoint.Y = value
        End Set
    End Property

    <XmlIgnore()> Property MaxY As Double
        Get
            Return _maximumPoint.Y
        End Get
        Set(value As Double)
            If IsValidCoordinate(value) Then _maximumPoint.Y = value
        End Set
    End Property

    <XmlIgnore()> Property MinZ As Double
        Get
            Return _minimumPoint.Z
        End Get
        Set(value As Double)
            If IsValidCoordinate(value) Then _minimumPoint.Z = value
        End Set
    End Property

    <XmlIgnore()> Property MaxZ As Double
        Get
            Return _maximumPoint.Z
        End Get
        Set(value As Double)
            If IsValidCoordinate(value) Then _maximumPoint.Z = value
        End Set
    End Property

    ''' <summary>
    ''' On an empty box, Double.MaxValue + Double.MinValue is exactly 0, so every midpoint of an
    ''' empty box is 0.
    ''' </summary>
    <XmlIgnore()> ReadOnly Property MidpointX As Double
        Get
            Return (_minimumPoint.X + _maximumPoint.X) / 2
        End Get
    End Property

    <XmlIgnore()> ReadOnly Property MidpointY As Double
        Get
            Return (_minimumPoint.Y + _maximumPoint.Y) / 2
        End Get
    End Property

    <XmlIgnore()> ReadOnly Property MidpointZ As Double
        Get
            Return (_minimumPoint.Z + _maximumPoint.Z) / 2
        End Get
    End Property

    <XmlIgnore()> ReadOnly Property Midpoint As Vector3d
        Get
            Return New Vector3d(MidpointX, MidpointY, MidpointZ)
        End Get
    End Property

#End Region

#Region "CLONERS"
    ''' <summary>
    ''' Builds the copy through the copy constructor, which means through MemberCopy.
    ''' </summary>
    Function Clone() As Object Implements ICloneable.Clone
        Return New BoundingBox3d(Me)
    End Function

    ''' <summary>
    ''' Uses the same order as the array constructor. New BoundingBox3d(b.Values()) reproduces b
    ''' when each coordinate is valid or is a sentinel, because sentinels fail validation and the
    ''' new box keeps its own sentinels.
    ''' </summary>
    Function Values() As Double()
        Return {_minimumPoint.X, _maximumPoint.X, _minimumPoint.Y, _maximumPoint.Y, _minimumPoint.Z, _maximumPoint.Z}
    End Function
#End Region

#Region "algorithms"

    ''' <summary>
    ''' Makes the same IncreaseBy call on both corners, so both ends of every axis move together.
    ''' DecreaseBy below does the same with DecreaseBy.
    ''' </summary>
    Sub IncreaseBy(ByVal v As Vector3d)
        _minimumPoint.IncreaseBy(v)
        _maximumPoint.IncreaseBy(v)
    End Sub
    Sub IncreaseBy(ByVal x As Double, ByVal y As Double, ByVal z As Double)
        _minimumPoint.IncreaseBy(x, y, z)
        _maximumPoint.IncreaseBy(x, y, z)
    End Sub
    Sub DecreaseBy(ByVal v As Vector3d)
        _minimumPoint.DecreaseBy(v)
        _maximumPoint.DecreaseBy(v)
    End Sub
    Sub DecreaseBy(ByVal x As Double, ByVal y As Double, ByVal z As Double)
        _minimumPoint.DecreaseBy(x, y, z)
        _maximumPoint.DecreaseBy(x, y, z)
    End Sub

    ''' <summary>
    ''' Builds the result with the six-argument constructor, so any shifted coordinate that fails
    ''' IsValidCoordinate stays a sentinel. Shifting an empty box by a modest vector leaves it
    ''' empty, because Double.MaxValue + r.X is still invalid.
    ''' </summary>
    Public Shared Operator +(ByVal bb As BoundingBox3d, ByVal r As Vector3d) As BoundingBox3d
        Return New BoundingBox3d(bb.MinX + r.X, bb.MaxX + r.X, bb.MinY + r.Y, bb.MaxY + r.Y, bb.MinZ + r.Z, bb.MaxZ + r.Z)
    End Operator

    Public Shared Operator -(ByVal bb As BoundingBox3d, ByVal r As Vector3d) As BoundingBox3d
        Return New BoundingBox3d(bb.MinX - r.X, bb.MaxX - r.X, bb.MinY - r.Y, bb.MaxY - r.Y, bb.MinZ - r.Z, bb.MaxZ - r.Z)
    End Operator

    ''' <summary>
    ''' Compares the six coordinates exactly. Reading MinX on a Nothing operand throws
    ''' NullReferenceException, which is why null checks elsewhere in the class use Is Nothing.
    ''' </summary>
    Public Shared Operator =(ByVal bb1 As BoundingBox3d, ByVal bb2 As BoundingBox3d) As Boolean
        Return bb1.MinX = bb2.MinX AndAlso
               bb1.MaxX = bb2.MaxX AndAlso
               bb1.MinY = bb2.MinY AndAlso
               bb1.MaxY = bb2.MaxY AndAlso
               bb1.MinZ = bb2.MinZ AndAlso
               bb1.MaxZ = bb2.MaxZ
    End Operator

    Public Shared Operator <>(ByVal bb1 As BoundingBox3d, ByVal bb2 As BoundingBox3d) As Boolean
        Return Not bb1 = bb2
    End Operator

    ''' <summary>
    ''' All six coordinate pairs must pass General.EquivalentTo at the given decimalPlaces; the
    ''' first pair that fails ends the check.
    ''' </summary>
    Function EquivalentTo(ByVal bb As BoundingBox3d, ByVal decimalPlaces As Integer) As Boolean
        Return General.EquivalentTo(_minimumPoint.X, bb._minimumPoint.X, decimalPlaces) AndAlso
               General.EquivalentTo(_maximumPoint.X, bb._maximumPoint.X, decimalPlaces) AndAlso
               General.EquivalentTo(_minimumPoint.Y, bb._minimumPoint.Y, decimalPlaces) AndAlso
               General.EquivalentTo(_maximumPoint.Y, bb._maximumPoint.Y, decimalPlaces) AndAlso
               General.EquivalentTo(_minimumPoint.Z, bb._minimumPoint.Z, decimalPlaces) AndAlso
               General.EquivalentTo(_maximumPoint.Z, bb._maximumPoint.Z, decimalPlaces)
    End Function


    ''' <summary>
    ''' Puts back the constructor's empty sentinels, so the next Combine starts a new extent instead
    ''' of merging with the old one.
    ''' </summary>
    Sub Reset()
        _minimumPoint.X = Double.MaxValue : _maximumPoint.X = Double.MinValue
        _minimumPoint.Y = Double.MaxValue : _maximumPoint.Y = Double.MinValue
        _minimumPoint.Z = Double.MaxValue : _maximumPoint.Z = Double.MinValue
    End Sub

    ''' <summary>
    ''' Resets only the Z range. X and Y are kept while Z is rebuilt from later Combine calls.
    ''' </summary>
    Sub ResetZ()
        _minimumPoint.Z = Double.MaxValue : _maximumPoint.Z = Double.MinValue
    End Sub

    ''' <summary>
    ''' Each axis is widened on its own, and an invalid component skips only its own axis. From
    ''' empty, Combine(1, 2, 3) gives X [1,1], Y [2,2], Z [3,3]. Combine(-1, 5, NaN) then gives X
    ''' [-1,1] and Y [2,5], and Z stays [3,3].
    ''' </summary>
    Sub Combine(ByVal x As Double, ByVal y As Double, ByVal z As Double)
        If IsValidCoordinate(x) AndAlso _minimumPoint.X > x Then _minimumPoint.X = x
        If IsValidCoordinate(x) AndAlso _maximumPoint.X < x Then _maximumPoint.X = x

        If IsValidCoordinate(y) AndAlso _minimumPoint.Y > y Then _minimumPoint.Y = y
        If IsValidCoordinate(y) AndAlso _maximumPoint.Y < y Then _maximumPoint.Y = y

        If IsValidCoordinate(z) AndAlso _minimumPoint.Z > z Then _minimumPoint.Z = z
        If IsValidCoordinate(z) AndAlso _maximumPoint.Z < z Then _maximumPoint.Z = z
    End Sub

    Sub Combine(ByVal p As Vec3)
        Combine(p.X, p.Y, p.Z)
    End Sub

    ''' <summary>
    ''' Unions every point in c.P. A Nothing container is ignored.
    ''' </summary>
    Sub Combine(ByVal c As Points3)
        If c Is Nothing = False Then
            For Each p As Vec3 In c.P
                Combine(p)
            Next
        End If
    End Sub

    Sub Combine(ByVal p As Vector3d)
        If p Is Nothing = False Then Combine(p.X, p.Y, p.Z)
    End Sub

    ''' <summary>
    ''' A List(Of Vector3d) argument binds to this IList overload rather than the IEnumerable one.
    ''' Both loop over the items the same way.
    ''' </summary>
    Sub Combine(ByVal c As IList(Of Vector3d))
        If c Is Nothing = False Then
            For Each p As Vector3d In c
                Combine(p)
            Next
        End If
    End Sub

    Sub Combine(ByVal c As IList(Of Vec3))
        If c Is Nothing = False Then
            For Each p As Vec3 In c
                Combine(p)
            Next
        End If
    End Sub

    Sub Combine(ByVal c As IEnumerable(Of Vector3d))
        If c Is Nothing = False Then
            For Each p As Vector3d In c
                Combine(p)
            Next
        End If
    End Sub

    ''' <summary>
    ''' i0 and i1 are an inclusive range of point IDs, not list indices. For example, with i0 = 2
    ''' and i1 = 4, every point whose ID is 2, 3 or 4 is combined wherever it sits in the list.
    ''' </summary>
    Sub Combine(ByVal c As IList(Of Vector3d), ByVal i0 As Integer, ByVal i1 As Integer)
        If c Is Nothing = False Then
            For Each p As Vector3d In c
                If p.ID >= i0 AndAlso p.ID <= i1 Then Me.Combine(p)
            Next
        End If
    End Sub

    ''' <summary>
    ''' The public grid overload applies no vertical offset.
    ''' </summary>
    Sub Combine(ByVal g As Gridd)
        Combine(g, 0.0)
    End Sub
    ''' <summary>
    ''' How a grid contributes depends on its SurfaceOption. DATA unions every node, each shifted up
    ''' by offset in Z. CONSTANT widens only the Z range to include SurfaceConstant and leaves X and
    ''' Y as they are. MESH unions the mesh nodes. Any other option adds nothing.
    ''' </summary>
    Private Sub Combine(ByVal g As Gridd, ByVal offset As Double)
        Dim transform As Vector3d = New Vector3d(0.0, 0.0, offset)
        With g
            Select Case .SurfaceOption
                Case GeneralDEF.SURFACE_DEFINITION_OPTIONS.DATA

                    ' NX and NY are converted to Boolean here, so node iteration runs only when
                    ' both counts are nonzero.
                    If .NX AndAlso .NY Then
                        For i As Integer = 0 To .NX - 1
                            For j As Integer = 0 To .NY - 1
                                Combine(.Point(i, j) + transform)
                            Next
                        Next
                    End If

                Case GeneralDEF.SURFACE_DEFINITION_OPTIONS.CONSTANT
                    If IsValidCoordinate(.SurfaceConstant) AndAlso _minimumPoint.Z > .SurfaceConstant Then _minimumPoint.Z = .SurfaceConstant
                    If IsValidCoordinate(.SurfaceConstant) AndAlso _maximumPoint.Z < .SurfaceConstant Then _maximumPoint.Z = .SurfaceConstant
                Case GeneralDEF.SURFACE_DEFINITION_OPTIONS.MESH
                    If .MeshNodes Is Nothing = False Then
                        Combine(.MeshNodes)
                    End If
            End Select
        End With
    End Sub

    ''' <summary>
    ''' Only the first and last X and Y entries are read, so the lists are treated as ordered with
    ''' the smallest first. Z is scanned in full. For example, x = {0, 5, 10} widens X to [0,10],
    ''' and z = {3, 1, 2} widens Z to [1,3]. An empty X or Y array throws IndexOutOfRangeException.
    ''' </summary>
    Sub Combine(ByVal xGridLineList As Double(), ByVal yGridLineList As Double(), ByVal zGridLineList As Double())
        If IsValidCoordinate(xGridLineList(0)) AndAlso _minimumPoint.X > xGridLineList(0) Then _minimumPoint.X = xGridLineList(0)
        If IsValidCoordinate(xGridLineList(xGridLineList.Length - 1)) AndAlso _maximumPoint.X < xGridLineList(xGridLineList.Length - 1) Then _maximumPoint.X = xGridLineList(xGridLineList.Length - 1)

        If IsValidCoordinate(yGridLineList(0)) AndAlso _minimumPoint.Y > yGridLineList(0) Then _minimumPoint.Y = yGridLineList(0)
        If IsValidCoordinate(yGridLineList(yGridLineList.Length - 1)) AndAlso _maximumPoint.Y < yGridLineList(yGridLineList.Length - 1) Then _maximumPoint.Y = yGridLineList(yGridLineList.Length - 1)

        For Each Position As Double In zGridLineList
            If IsValidCoordinate(Position) AndAlso _minimumPoint.Z > Position Then _minimumPoint.Z = Position
            If IsValidCoordinate(Position) AndAlso _maximumPoint.Z < Position Then _maximumPoint.Z = Position
        Next
    End Sub

    ''' <summary>
    ''' Same rule as the array overload. An empty X or Y list throws ArgumentOutOfRangeException.
    ''' </summary>
    Sub Combine(ByVal xGridLineList As List(Of Double), ByVal yGridLineList As List(Of Double), ByVal zGridLineList As List(Of Double))
        If IsValidCoordinate(xGridLineList(0)) AndAlso _minimumPoint.X > xGridLineList(0) Then _minimumPoint.X = xGridLineList(0)
        If IsValidCoordinate(xGridLineList(xGridLineList.Count - 1)) AndAlso _maximumPoint.X < xGridLineList(xGridLineList.Count - 1) Then _maximumPoint.X = xGridLineList(xGridLineList.Count - 1)

        If IsValidCoordinate(yGridLineList(0)) AndAlso _minimumPoint.Y > yGridLineList(0) Then _minimumPoint.Y = yGridLineList(0)
        If IsValidCoordinate(yGridLineList(yGridLineList.Count - 1)) AndAlso _maximumPoint.Y < yGridLineList(yGridLineList.Count - 1) Then _maximumPoint.Y = yGridLineList(yGridLineList.Count - 1)

        For Each zGrid As Double In zGridLineList
            If IsValidCoordinate(zGrid) AndAlso _minimumPoint.Z > zGrid Then _minimumPoint.Z = zGrid
            If IsValidCoordinate(zGrid) AndAlso _maximumPoint.Z < zGrid Then _maximumPoint.Z = zGrid
        Next
    End Sub

    ''' <summary>
    ''' Widens X and Y only; Z is left as it is.
    ''' </summary>
    Sub Combine(ByVal bb As BoundingBox2d)
        If IsValidCoordinate(bb.MinX) AndAlso _minimumPoint.X > bb.MinX Then _minimumPoint.X = bb.MinX
        If IsValidCoordinate(bb.MaxX) AndAlso _maximumPoint.X < bb.MaxX Then _maximumPoint.X = bb.MaxX

        If IsValidCoordinate(bb.MinY) AndAlso _minimumPoint.Y > bb.MinY Then _minimumPoint.Y = bb.MinY
        If IsValidCoordinate(bb.MaxY) AndAlso _maximumPoint.Y < bb.MaxY Then _maximumPoint.Y = bb.MaxY
    End Sub

    ''' <summary>
    ''' Reads the other box's fields directly. An empty bb holds only sentinels, which fail
    ''' IsValidCoordinate, so it adds nothing.
    ''' </summary>
    Sub Combine(ByVal bb As BoundingBox3d)
        If IsValidCoordinate(bb._minimumPoint.X) AndAlso _minimumPoint.X > bb._minimumPoint.X Then _minimumPoint.X = bb._minimumPoint.X
        If IsValidCoordinate(bb._maximumPoint.X) AndAlso _maximumPoint.X < bb._maximumPoint.X Then _maximumPoint.X = bb._maximumPoint.X

        If IsValidCoordinate(bb._minimumPoint.Y) AndAlso _minimumPoint.Y > bb._minimumPoint.Y Then _minimumPoint.Y = bb._minimumPoint.Y
        If IsValidCoordinate(bb._maximumPoint.Y) AndAlso _maximumPoint.Y < bb._maximumPoint.Y Then _maximumPoint.Y = bb._maximumPoint.Y

        If IsValidCoordinate(bb._minimumPoint.Z) AndAlso _minimumPoint.Z > bb._minimumPoint.Z Then _minimumPoint.Z = bb._minimumPoint.Z
        If IsValidCoordinate(bb._maximumPoint.Z) AndAlso _maximumPoint.Z < bb._maximumPoint.Z Then _maximumPoint.Z = bb._maximumPoint.Z
    End Sub

    ''' <summary>
    ''' Makes one call to Algorithms.Miscellaneous.EnsureMinimumSeparation for each axis, passing
    ''' that axis's min and max fields.
    ''' </summary>
    Sub EnsureMinimumSeparation()
        Algorithms.Miscellaneous.EnsureMinimumSeparation(_minimumPoint.X, _maximumPoint.X)
        Algorithms.Miscellaneous.EnsureMinimumSeparation(_minimumPoint.Y, _maximumPoint.Y)
        Algorithms.Miscellaneous.EnsureMinimumSeparation(_minimumPoint.Z, _maximumPoint.Z)
    End Sub

    ''' <summary>
    ''' Adds log10 of each extent, counting any extent of 10 or less as 1. For example, extents
    ''' 1000, 100 and 5 give 3 + 2 + 1 = 6, which is under 15, so the result is True. An empty box
    ''' has negative-infinity deltas, each counts as 1, and the sum of 3 gives True.
    ''' </summary>
    Function IsReasonableSize() As Boolean
        ' Returns False if the bounding box unreasonably big (like some where near Double.MaxValue in size)
        Return (If(DeltaX > 10.0, Math.Log10(DeltaX), 1.0) +
                If(DeltaY > 10.0, Math.Log10(DeltaY), 1.0) +
                If(DeltaZ > 10.0, Math.Log10(DeltaZ), 1.0)) < 15.0
    End Function

    ''' <summary>
    ''' Bounds are inclusive, so points on a face count as inside. On an empty box every valid x is
    ''' below Double.MaxValue, so the result is False.
    ''' </summary>
    Function IsPointInBox(ByVal x As Double, ByVal y As Double, ByVal z As Double) As Boolean
        If IsValidCoordinate(x) = False OrElse x < _minimumPoint.X OrElse x > _maximumPoint.X Then Return False
        If IsValidCoordinate(y) = False OrElse y < _minimumPoint.Y OrElse y > _maximumPoint.Y Then Return False
        If IsValidCoordinate(z) = False OrElse z < _minimumPoint.Z OrElse z > _maximumPoint.Z Then Return False

        Return True
    End Function

    Function IsPointInBox(ByVal p As Vector3d) As Boolean
        Return IsPointInBox(p.X, p.Y, p.Z)
    End Function

    ''' <summary>
    ''' Plan-view test that ignores Z entirely.
    ''' </summary>
    Function IsPointInBox(ByVal x As Double, ByVal y As Double) As Boolean
        If IsValidCoordinate(x) = False OrElse x < _minimumPoint.X OrElse x > _maximumPoint.X Then Return False
        If IsValidCoordinate(y) = False OrElse y < _minimumPoint.Y OrElse y > _maximumPoint.Y Then Return False
        Return True
    End Function

    Function IsPointInBox(ByVal p As Vector2d) As Boolean
        Return IsPointInBox(p.X, p.Y)
    End Function

    ''' <summary>
    ''' Inclusive on all six sides, so a box contains itself. An empty bb, with MinX =
    ''' Double.MaxValue and MaxX = Double.MinValue, passes every comparison and is reported as
    ''' contained.
    ''' </summary>
    Function ContainsBoundingBox(ByVal bb As BoundingBox3d) As Boolean
        Return bb.MinX >= _minimumPoint.X AndAlso
               bb.MinY >= _minimumPoint.Y AndAlso
               bb.MinZ >= _minimumPoint.Z AndAlso
               bb.MaxX <= _maximumPoint.X AndAlso
               bb.MaxY <= _maximumPoint.Y AndAlso
               bb.MaxZ <= _maximumPoint.Z
    End Function

    ''' <summary>
    ''' Uses strict comparisons, so boxes that only touch do not intersect. In X, [0,1] and [1,2]
    ''' fail at 1 &gt; 1 and give False.
    ''' </summary>
    Function IntersectsBoundingBox(ByVal bb As BoundingBox3d) As Boolean
        Return _minimumPoint.X < bb._maximumPoint.X AndAlso
               _maximumPoint.X > bb._minimumPoint.X AndAlso
               _minimumPoint.Y < bb._maximumPoint.Y AndAlso
               _maximumPoint.Y > bb._minimumPoint.Y AndAlso
               _minimumPoint.Z < bb._maximumPoint.Z AndAlso
               _maximumPoint.Z > bb._minimumPoint.Z
    End Function

    ''' <summary>
    ''' Solves the plan line a*x + b*y + c = 0 for y at a given x. When |b| is under 1e-6 the line
    ''' runs parallel to the Y axis and has no single y, so Nothing is returned. For example, a = 1,
    ''' b = 1, c = -5 at x = 2 gives y = 3.
    ''' </summary>
    Private Shared Function SliceXLineIntersection(ByVal a As Double, ByVal b As Double, ByVal c As Double, ByVal x As Double) As Vector2d
        If Math.Abs(b) < 0.000001 Then Return Nothing

        Dim y As Double = (-c - a * x) / b
        Return New Vector2d(x, y)
    End Function

    ''' <summary>
    ''' The mirror of SliceXLineIntersection: solves for x at a given y, and returns Nothing when
    ''' |a| is under 1e-6.
    ''' </summary>
    Private Shared Function SliceYLineIntersection(ByVal a As Double, ByVal b As Double, ByVal c As Double, ByVal y As Double) As Vector2d
        If Math.Abs(a) < 0.000001 Then Return Nothing

        Dim x As Double = (-c - b * y) / a
        Return New Vector2d(x, y)
    End Function

    ''' <summary>
    ''' Intersects the segment with the plane a*x + b*y + c*z + d = 0 using the parameter t = -(d +
    ''' n·start) / (n·slope). A point is returned only when 0 &lt;= t &lt;= 1, that is, on the
    ''' segment itself. For example, from (0,0,0) to (10,0,0) with plane x = 2 (a = 1, d = -2), top
    ''' = 2, bottom = 10, t = 0.2, giving (2,0,0).
    ''' </summary>
    Private Shared Function LinePlaneIntersection(ByVal lineStart As Vector3d, ByVal lineEnd As Vector3d, ByVal a As Double, ByVal b As Double, ByVal c As Double, ByVal d As Double) As Vector3d

        Dim lineSlope As Vector3d = lineEnd - lineStart

        Dim Top As Double = -(d + (a * lineStart.X + b * lineStart.Y + c * lineStart.Z))
        Dim bottom As Double = (a * lineSlope.X + b * lineSlope.Y + c * lineSlope.Z)

        ' A zero denominator yields infinity or NaN here. Both fail the 0..1 test, so a segment
        ' parallel to the plane returns Nothing.
        Dim distanceFromStartToEnd As Double = Top / bottom
        If distanceFromStartToEnd >= 0 AndAlso distanceFromStartToEnd <= 1 Then
            Return lineStart + lineSlope * distanceFromStartToEnd
        Else
            Return Nothing
        End If

    End Function

    ''' <summary>
    ''' Intersects the vertical plane a*x + b*y + c = 0 with the box's four side faces. Each
    ''' plan-view hit inside the box adds a bottom point and a top point. X-face hits come first;
    ''' Y-face hits are added only while fewer than four points exist. For example, a box with X and
    ''' Y in [0,10] cut by x - y = 0 gets (0,0) and (10,10) from the X faces and skips both Y faces.
    ''' </summary>
    Function IntersectWithVerticalPlane(ByVal a As Double, ByVal b As Double, ByVal c As Double) As Polygon3d
        Dim minxLine As Vector2d = SliceXLineIntersection(a, b, c, MinX)
        Dim maxxLine As Vector2d = SliceXLineIntersection(a, b, c, MaxX)

        Dim minyLine As Vector2d = SliceYLineIntersection(a, b, c, MinY)
        Dim maxyLine As Vector2d = SliceYLineIntersection(a, b, c, MaxY)

        Dim p As New Polygon3d

        If (minxLine Is Nothing) = False Then
            If MinY <= minxLine.Y AndAlso minxLine.Y <= MaxY Then
                p.Add(New Vector3d(minxLine.X, minxLine.Y, MinZ))
                p.Add(New Vector3d(minxLine.X, minxLine.Y, MaxZ))
            End If
        End If

        If (maxxLine Is Nothing) = False Then
            If MinY <= maxxLine.Y AndAlso maxxLine.Y <= MaxY Then
                p.Add(New Vector3d(maxxLine.X, maxxLine.Y, MinZ))
                p.Add(New Vector3d(maxxLine.X, maxxLine.Y, MaxZ))
            End If
        End If

        If (minyLine Is Nothing) = False Then
            If MinX <= minyLine.X AndAlso minyLine.X <= MaxX Then
                If p.Count < 4 Then
                    p.Add(New Vector3d(minyLine.X, minyLine.Y, MinZ))
                    p.Add(New Vector3d(minyLine.X, minyLine.Y, MaxZ))
                End If
            End If
        End If

        If (maxyLine Is Nothing) = False Then
            If MinX <= maxyLine.X AndAlso maxyLine.X <= MaxX Then
                If p.Count < 4 Then
                    p.Add(New Vector3d(maxyLine.X, maxyLine.Y, MinZ))
                    p.Add(New Vector3d(maxyLine.X, maxyLine.Y, MaxZ))
                End If
            End If
        End If

        ' Anything other than exactly two plan hits, four points, is treated as no section and
        ' returns Nothing.
        If p.Count <> 4 Then
            Return Nothing
        Else
            Return p
        End If
    End Function

    Function IntersectsWithPlane() As Boolean

    End Function

    ''' <summary>
    ''' Tests the segment against the six face planes in the order min X, max X, min Y, max Y, min
    ''' Z, max Z. A hit is kept only if it also lies within that face's other two ranges. The max
    ''' planes are written as -x + MaxX = 0, which is the same plane as x = MaxX.
    ''' </summary>
    Function IntersectWithLine(ByVal lineStart As Vector3d, ByVal lineEnd As Vector3d) As Polygon3d
        Dim minxPoint As Vector3d = LinePlaneIntersection(lineStart, lineEnd, 1, 0, 0, -MinX)
        Dim maxxPoint As Vector3d = LinePlaneIntersection(lineStart, lineEnd, -1, 0, 0, MaxX)

        Dim minYPoint As Vector3d = LinePlaneIntersection(lineStart, lineEnd, 0, 1, 0, -MinY)
        Dim maxyPoint As Vector3d = LinePlaneIntersection(lineStart, lineEnd, 0, -1, 0, MaxY)

        Dim minzPoint As Vector3d = LinePlaneIntersection(lineStart, lineEnd, 0, 0, 1, -MinZ)
        Dim maxzPoint As Vector3d = LinePlaneIntersection(lineStart, lineEnd, 0, 0, -1, MaxZ)

        ' The k-d tree removes duplicate points: a segment through an edge or corner hits several
        ' faces at the same point. The Using block disposes the tree even though the function
        ' returns from inside it.
        Using kdTree As New CytaDex.IntegerKDTree3D
            Dim x As Double
            Dim y As Double
            Dim z As Double
            Dim p As New Polygon3d

            If (minxPoint Is Nothing) = False Then
                If MinY <= minxPoint.Y AndAlso minxPoint.Y <= MaxY AndAlso MinZ <= minxPoint.Z AndAlso minxPoint.Z <= MaxZ Then
                    ' The empty Then branch skips a hit when an earlier point lies within 0.001.
                    ' Otherwise the hit is recorded in the tree and appended to the result.
                    If kdTree.FindNearest(minxPoint.X, minxPoint.Y, minxPoint.Z, x, y, z, 0) AndAlso minxPoint.DistanceTo(x, y, z) < 0.001 Then
                    Else
                        kdTree.InsertNode(minxPoint.X, minxPoint.Y, minxPoint.Z, 0)
                        p.Add(minxPoint)
                    End If

                End If

            End If

            If (maxxPoint Is Nothing) = False Then
                If MinY <= maxxPoint.Y AndAlso maxxPoint.Y <= MaxY AndAlso MinZ <= maxxPoint.Z AndAlso maxxPoint.Z <= MaxZ Then
                    If kdTree.FindNearest(maxxPoint.X, maxxPoint.Y, maxxPoint.Z, x, y, z, 0) AndAlso maxxPoint.DistanceTo(x, y, z) < 0.001 Then
                    Else
                        kdTree.InsertNode(maxxPoint.X, maxxPoint.Y, maxxPoint.Z, 0)
                        p.Add(maxxPoint)
                    End If
                End If
            End If

            If (minYPoint Is Nothing) = False Then
                If MinX <= minYPoint.X AndAlso minYPoint.X <= MaxX AndAlso MinZ <= minYPoint.Z AndAlso minYPoint.Z <= MaxZ Then
                    If kdTree.FindNearest(minYPoint.X, minYPoint.Y, minYPoint.Z, x, y, z, 0) AndAlso minYPoint.DistanceTo(x, y, z) < 0.001 Then
                    Else
                        kdTree.InsertNode(minYPoint.X, minYPoint.Y, minYPoint.Z, 0)
                        p.Add(minYPoint)
                    End If

                End If
            End If

            If (maxyPoint Is Nothing) = False Then
                If MinX <= maxyPoint.X AndAlso maxyPoint.X <= MaxX AndAlso MinZ <= maxyPoint.Z AndAlso maxyPoint.Z <= MaxZ Then
                    If kdTree.FindNearest(maxyPoint.X, maxyPoint.Y, maxyPoint.Z, x, y, z, 0) AndAlso maxyPoint.DistanceTo(x, y, z) < 0.001 Then
                    Else
                        kdTree.InsertNode(maxyPoint.X, maxyPoint.Y, maxyPoint.Z, 0)
                        p.Add(maxyPoint)
                    End If

                End If
            End If

            If (minzPoint Is Nothing) = False Then
                If MinX <= minzPoint.X AndAlso minzPoint.X <= MaxX AndAlso MinY <= minzPoint.Y AndAlso minzPoint.Y <= MaxY Then
                    If kdTree.FindNearest(minzPoint.X, minzPoint.Y, minzPoint.Z, x, y, z, 0) AndAlso minzPoint.DistanceTo(x, y, z) < 0.001 Then
                    Else
                        kdTree.InsertNode(minzPoint.X, minzPoint.Y, minzPoint.Z, 0)
                        p.Add(minzPoint)
                    End If
                End If
            End If

            If (maxzPoint Is Nothing) = False Then
                If MinX <= maxzPoint.X AndAlso maxzPoint.X <= MaxX AndAlso MinY <= maxzPoint.Y AndAlso maxzPoint.Y <= MaxY Then
                    If kdTree.FindNearest(maxzPoint.X, maxzPoint.Y, maxzPoint.Z, x, y, z, 0) AndAlso maxzPoint.DistanceTo(x, y, z) < 0.001 Then
                    Else
                        kdTree.InsertNode(maxzPoint.X, maxzPoint.Y, maxzPoint.Z, 0)
                        p.Add(maxzPoint)
                    End If

                End If
            End If
            ' The result holds the distinct face hits in face order. It is an empty polygon, never
            ' Nothing, when the segment misses the box.
            Return p
        End Using
    End Function

    ''' <summary>
    ''' Returns six planes in the order bottom, top, min X, max X, min Y, max Y. Each passes through
    ''' the minimum or maximum corner, and its normal points into the box, for example +Z at the
    ''' bottom.
    ''' </summary>
    Function GetBoundingPlanes() As Plane3d()
        Dim out(5) As Plane3d
        out(0) = New Plane3d(_minimumPoint, New Vector3d(0.0, 0.0, 1.0))
        out(1) = New Plane3d(_maximumPoint, New Vector3d(0.0, 0.0, -1.0))
        out(2) = New Plane3d(_minimumPoint, New Vector3d(1.0, 0.0, 0.0))
        out(3) = New Plane3d(_maximumPoint, New Vector3d(-1.0, 0.0, 0.0))
        out(4) = New Plane3d(_minimumPoint, New Vector3d(0.0, 1.0, 0.0))
        out(5) = New Plane3d(_maximumPoint, New Vector3d(0.0, -1.0, 0.0))
        Return out
    End Function

    ''' <summary>
    ''' Transforms the eight corners and rebuilds the smallest axis-aligned box around them, so a
    ''' rotation usually enlarges the box. For example, rotating the unit square 45 degrees about Z
    ''' gives X about [-0.707,0.707] and Y about [0,1.414].
    ''' </summary>
    Sub Transform(ByVal mat As Matrix4d)
        Dim points(8) As Vector3d
        points(0) = mat * MinXMinYMinZ
        points(1) = mat * MinXMinYMaxZ
        points(2) = mat * MinXMaxYMinZ
        points(3) = mat * MinXMaxYMaxZ

        points(4) = mat * MaxXMinYMinZ
        points(5) = mat * MaxXMinYMaxZ
        points(6) = mat * MaxXMaxYMinZ
        points(7) = mat * MaxXMaxYMaxZ


        ' The corners are reset to the empty sentinels so that only the transformed corners define
        ' the new extent. Both fields are replaced with new Vector3d instances.
        _minimumPoint = New Vector3d(Double.MaxValue, Double.MaxValue, Double.MaxValue)
        _maximumPoint = New Vector3d(Double.MinValue, Double.MinValue, Double.MinValue)

        For c As Integer = 0 To 7
            Combine(points(c))
        Next

    End Sub

    ''' <summary>
    ''' Moves each side outward by percent of that axis's extent, so the total extent grows by twice
    ''' that. For example, X [0,10] at 10 percent becomes [-1,11], and a negative percent shrinks
    ''' the box. Writes go through the validating setters, so an empty box, whose ranges are
    ''' infinite, stays unchanged.
    ''' </summary>
    Sub IncreaseByPercent(ByVal percent As Double)
        Dim rangeX As Double = MaxX - MinX
        Dim rangeY As Double = MaxY - MinY
        Dim rangeZ As Double = MaxZ - MinZ
        MinX = MinX - rangeX * percent / 100
        MaxX = MaxX + rangeX * percent / 100
        MinY = MinY - rangeY * percent / 100
        MaxY = MaxY + rangeY * percent / 100
        MinZ = MinZ - rangeZ * percent / 100
        MaxZ = MaxZ + rangeZ * percent / 100
    End Sub

    ''' <summary>
    ''' Pushes each face outward by the given amount, so the extent grows by twice it. For example,
    ''' x = 1 turns X [0,10] into [-1,11]. The setters drop invalid results.
    ''' </summary>
    Sub ExpandBy(ByVal x As Double, ByVal y As Double, ByVal z As Double)
        MinX -= x
        MaxX += x
        MinY -= y
        MaxY += y
        MinZ -= z
        MaxZ += z
    End Sub


    ''' <summary>
    ''' Rounds each min down and each max up to whole numbers, so the box only grows. For example,
    ''' [0.2, 3.7] becomes [0, 4]. An empty box stays empty because rounding its sentinels still
    ''' gives invalid values.
    ''' </summary>
    Sub ExpandToRoundNumber()
        MinX = Math.Floor(MinX)
        MinY = Math.Floor(MinY)
        MinZ = Math.Floor(MinZ)
        MaxX = Math.Ceiling(MaxX)
        MaxY = Math.Ceiling(MaxY)
        MaxZ = Math.Ceiling(MaxZ)
    End Sub

    ''' <summary>
    ''' Rejects NaN, infinities, and anything outside plus or minus half of Single.MaxValue, about
    ''' 1.7e38. The Double sentinels therefore always fail, and valid values still fit a Single.
    ''' </summary>
    Private Function IsValidCoordinate(ByVal v As Double) As Boolean
        Return Not Double.IsInfinity(v) AndAlso Not Double.IsNaN(v) AndAlso v > halfSingleMin AndAlso v < halfSingleMax
    End Function

#End Region

#Region "DataSavingAndValidation"
    ''' <summary>
    ''' True when either corner object reports unsaved changes or the box's own flag is set.
    ''' </summary>
    Public Overridable Function NeedsSaving() As Boolean
        If _minimumPoint.NeedsSaving() Then
            Return True
        ElseIf _maximumPoint.NeedsSaving() Then
            Return True
        Else
            Return _notSaved
        End If
    End Function

    ''' <summary>
    ''' Clears the flags on both corner objects and on the box, so NeedsSaving returns False until
    ''' something marks it again.
    ''' </summary>
    Public Overridable Sub MarkAsSaved()
        _minimumPoint.MarkAsSaved()
        _maximumPoint.MarkAsSaved()
        _notSaved = False
    End Sub

    ''' <summary>
    ''' Copying a box onto itself is skipped. An argument that is not a BoundingBox3d makes CType
    ''' throw InvalidCastException. The `_notSaved` flag is left as it is.
    ''' </summary>
    Public Overridable Sub MemberCopy(ByVal obj As Object)
        If Object.ReferenceEquals(Me, obj) = False Then
            Dim c As BoundingBox3d = CType(obj, BoundingBox3d)
            Me._minimumPoint.MemberCopy(c._minimumPoint)
            Me._maximumPoint.MemberCopy(c._maximumPoint)
        End If
    End Sub

    ''' <summary>
    ''' Delegates validation to the two corner objects; the box adds no check of its own, such as
    ''' min against max.
    ''' </summary>
    Sub Validate()
        Me._minimumPoint.Validate()
        Me._maximumPoint.Validate()
    End Sub
#End Region

#Region "files"

    ''' <summary>
    ''' Limits used by IsValidCoordinate: half the Single range on each side of zero.
    ''' </summary>
    Const halfSingleMin As Double = -Single.MaxValue / 2
    Const halfSingleMax As Double = Single.MaxValue / 2

#End Region

End Class
End Namespace
