' Holds a double-precision 3D point or vector together with an integer key, an ID, a selection
' flag and a flag that records unsaved changes. Every constructor sets that unsaved flag, and so
' do the Key, XMLKey, X, Y and Z setters when their value actually changes. Only MarkAsSaved
' clears it, and methods that write the coordinate fields directly, such as SetValues and Round,
' leave it as it is. Operators and most geometric queries return new instances, while IncreaseBy,
' ScaleBy, Negate and similar methods change this instance through the property setters. XML
' serialization writes a Point element with X, Y, Z and an optional Key attribute, and the
' comparison operators order points by X, then Y, then Z.
Imports System.ComponentModel
Imports System.IO
Imports System.Xml
Imports System.Xml.Serialization

Namespace CalroTec.Geometry
    <Serializable()>
    <XmlRoot("Point")>
    Public Class Vector3d
        Implements ICloneable, IComparable(Of Vector3d), AcceptsVisitors

        ''' <summary>
        ''' Classification returned by TestVertex, based on the turn direction at a vertex and on
        ''' the winding order the caller declares for the polygon.
        ''' </summary>
        <Serializable()>
        Public Enum VERTEXTYPE
            CONVEX
            CONCAVE
            NEITHER
        End Enum

        ''' <summary>
        ''' Sentinel meaning "no key". IsKeyValid and XMLKey test against it, so a key of -1 passed
        ''' to a constructor or setter cannot be told apart from having no key at all.
        ''' </summary>
        Const INVALID_KEY As Integer = -1

        ''' <summary>
        ''' True while the point has changes that have not been marked as saved. MarkAsSaved clears
        ''' it, and MemberCopy neither copies nor resets it.
        ''' </summary>
        Private _notSaved As Boolean
        ''' <summary>
        ''' Identifier that is never serialized. Its setter does not raise the unsaved flag, so
        ''' changing the ID alone does not make NeedsSaving return True.
        ''' </summary>
        Private _id As Integer
        ''' <summary>
        ''' Integer key that defaults to INVALID_KEY. The arithmetic operators pass the left
        ''' operand's key on to their results.
        ''' </summary>
        Private _key As Integer
        Private _x As Double
        Private _y As Double
        Private _z As Double
        ''' <summary>
        ''' Selection state. It is not serialized, and changing it does not count as an unsaved
        ''' change.
        ''' </summary>
        Private _selected As Boolean

        ''' <summary>
        ''' Each constructor first resets every field to the same defaults, so any field a
        ''' particular overload does not set keeps a known value: ID 0, no key, origin, not
        ''' selected, and unsaved.
        ''' </summary>
        Public Sub New()
            _notSaved = True
            _id = 0
            _key = INVALID_KEY
            _x = 0.0
            _y = 0.0
            _z = 0.0
            _selected = False
        End Sub

        ''' <summary>
        ''' Creates a point at the origin that carries only the given key.
        ''' </summary>
        Public Sub New(key As Integer)
            _notSaved = True
            _id = 0
            _key = INVALID_KEY
            _x = 0.0
            _y = 0.0
            _z = 0.0
            _selected = False
            _key = key
        End Sub

        Public Sub New(x As Double, y As Double, z As Double)
            _notSaved = True
            _id = 0
            _key = INVALID_KEY
            _x = 0.0
            _y = 0.0
            _z = 0.0
            _selected = False
            _x = x
            _y = y
            _z = z
        End Sub

        Public Sub New(key As Integer, x As Double, y As Double, z As Double)
            _notSaved = True
            _id = 0
            _key = INVALID_KEY
            _x = 0.0
            _y = 0.0
            _z = 0.0
            _selected = False
            _key = key
            _x = x
            _y = y
            _z = z
        End Sub

        ''' <summary>
        ''' The array must hold exactly three values in X, Y, Z order; any other length raises
        ''' InvalidDataException. A Nothing array fails with NullReferenceException when Length is
        ''' read.
        ''' </summary>
        Public Sub New(p As Double())
            _notSaved = True
            _id = 0
            _key = INVALID_KEY
            _x = 0.0
            _y = 0.0
            _z = 0.0
            _selected = False

            If (p.Length <> 3) Then
                Throw New InvalidDataException("Array p{" & p.Length & "} must contain exactly three elements")
            End If

            _x = p(0)
            _y = p(1)
            _z = p(2)
        End Sub

        ''' <summary>
        ''' Same length rule as the array-only overload, but it also assigns the key. The length
        ''' check runs before the key is set.
        ''' </summary>
        Public Sub New(key As Integer, p As Double())
            _notSaved = True
            _id = 0
            _key = INVALID_KEY
            _x = 0.0
            _y = 0.0
            _z = 0.0
            _selected = False

            If (p.Length <> 3) Then
                Throw New InvalidDataException("Array p{" & p.Length & "} must contain exactly three elements")
            End If

            _key = key
            _x = p(0)
            _y = p(1)
            _z = p(2)
        End Sub

        ''' <summary>
        ''' Takes X and Y from the 2D point and leaves Z at 0.0.
        ''' </summary>
        Public Sub New(p As Vector2d)
            _notSaved = True
            _id = 0
            _key = INVALID_KEY
            _x = 0.0
            _y = 0.0
            _z = 0.0
            _selected = False
            _x = p.X
            _y = p.Y
        End Sub

        Public Sub New(key As Integer, p As Vector2d)
            _notSaved = True
            _id = 0
            _key = INVALID_KEY
            _x = 0.0
            _y = 0.0
            _z = 0.0
            _selected = False
            _key = key
            _x = p.X
            _y = p.Y
        End Sub

        ''' <summary>
        ''' Copy constructor. MemberCopy carries over the ID, key, coordinates and selection state,
        ''' but the new instance always starts out unsaved.
        ''' </summary>
        Public Sub New(p As Vector3d)
            _notSaved = True
            _id = 0
            _key = INVALID_KEY
            _x = 0.0
            _y = 0.0
            _z = 0.0
            _selected = False
            MemberCopy(p)
        End Sub

        ''' <summary>
        ''' Assigns through the X, Y and Z property setters rather than the fields. Because the
        ''' constructor has already set the unsaved flag, this makes no observable difference.
        ''' </summary>
        Public Sub New(ByRef p As Vec3)
            _notSaved = True
            _id = 0
            _key = INVALID_KEY
            _x = 0.0
            _y = 0.0
            _z = 0.0
            _selected = False
            X = p.X
            Y = p.Y
            Z = p.Z
        End Sub

        ''' <summary>
        ''' Copies everything from p through MemberCopy, then replaces only the key.
        ''' </summary>
        Public Sub New(key As Integer, p As Vector3d)
            _notSaved = True
            _id = 0
            _key = INVALID_KEY
            _x = 0.0
            _y = 0.0
            _z = 0.0
            _selected = False
            MemberCopy(p)
            _key = key
        End Sub

        Public Sub New(p As SIMPLE_3D_POINT_D)
            _notSaved = True
            _id = 0
            _key = INVALID_KEY
            _x = 0.0
            _y = 0.0
            _z = 0.0
            _selected = False
            _x = p.X
            _y = p.Y
            _z = p.Z
        End Sub

        ''' <summary>
        ''' The single-precision coordinates widen to Double without any loss of precision.
        ''' </summary>
        Public Sub New(p As SIMPLE_3D_POINT_F)
            _notSaved = True
            _id = 0
            _key = INVALID_KEY
            _x = 0.0
            _y = 0.0
            _z = 0.0
            _selected = False
            _x = p.X
            _y = p.Y
            _z = p.Z
        End Sub

        ''' <summary>
        ''' Z comes from the optional argument and defaults to 0.
        ''' </summary>
        Public Sub New(p As SIMPLE_2D_POINT_F, Optional z As Single = 0)
            _notSaved = True
            _id = 0
            _key = INVALID_KEY
            _x = 0.0
            _y = 0.0
            _z = 0.0
            _selected = False
            _x = p.X
            _y = p.Y
            _z = z

        End Sub

        Public Sub New(p As SIMPLE_2D_POINT_D, Optional z As Double = 0)
            _notSaved = True
            _id = 0
            _key = INVALID_KEY
            _x = 0.0
            _y = 0.0
            _z = 0.0
            _selected = False
            _x = p.X
            _y = p.Y
            _z = z

        End Sub

        Public Sub New(key As Integer, p As SIMPLE_3D_POINT_D)
            _notSaved = True
            _id = 0
            _key = INVALID_KEY
            _x = 0.0
            _y = 0.0
            _z = 0.0
            _selected = False
            _key = key
            _x = p.X
            _y = p.Y
            _z = p.Z
        End Sub

        ''' <summary>
        ''' Formats each coordinate with the current culture's default number format and joins them
        ''' with ", ".
        ''' </summary>
        Public Overrides Function ToString() As String
            Return _x.ToString() + ", " + _y.ToString() + ", " + _z.ToString()
        End Function

        ''' <summary>
        ''' Applies the same format string to all three coordinates; for example "F2" on (1, 2.5, 3)
        ''' gives "1.00, 2.50, 3.00".
        ''' </summary>
        Public Overloads Function ToString(format As String) As String
            Return _x.ToString(format) + ", " + _y.ToString(format) + ", " + _z.ToString(format)
        End Function

        Public Function ToSimple3DPointD() As SIMPLE_3D_POINT_D
            Return New SIMPLE_3D_POINT_D(Me)
        End Function

        Public Function ToVector2d() As Vector2d
            Return New Vector2d(_x, _y)
        End Function

        ''' <summary>
        ''' CSng narrows each coordinate to single precision, so fine digits are lost and magnitudes
        ''' beyond the Single range become infinity.
        ''' </summary>
        Public Function ToVector3f() As Vector3f
            Return New Vector3f(CSng(_x), CSng(_y), CSng(_z))
        End Function

        Public Function ToManagedVec3d() As ManagedGeometry.Vec3d
            Return New ManagedGeometry.Vec3d(X, Y, Z)
        End Function

        Public Function ToVec3() As Vec3
            Return New Vec3(X, Y, Z)
        End Function

        ''' <summary>
        ''' Appends w = 1.0, the homogeneous form that 4x4 transforms need so that translation
        ''' applies to a point.
        ''' </summary>
        Public Function ToHomogeneous() As Vector4d
            Return New Vector4d(_x, _y, _z, 1.0)
        End Function

        ''' <summary>
        ''' Returns a new array on every call, so writing to the result does not change this point.
        ''' </summary>
        Public Function Flatten() As Double()
            Return New Double() {_x, _y, _z}
        End Function

        <XmlIgnore()>
        Public Property ID As Integer
            Get
                Return _id
            End Get
            Set(value As Integer)
                ' Changing the ID never marks the point as unsaved, unlike the Key and coordinate
                ' setters.
                If _id <> value Then
                    _id = value
                End If
            End Set
        End Property

        <XmlIgnore()>
        Public Property Key As Integer
            Get
                Return _key
            End Get
            Set(value As Integer)
                If _key <> value Then
                    _key = value
                    _notSaved = True
                End If
            End Set
        End Property

        ''' <summary>
        ''' Serialized as the Key attribute in place of the Integer property. Returning Nothing for
        ''' an invalid key makes XmlSerializer omit the attribute.
        ''' </summary>
        <XmlAttribute("Key")>
        Public Property XMLKey As String
            Get
                Return If(_key = INVALID_KEY, Nothing, _key.ToString())
            End Get
            Set(value As String)
                ' On deserialization, text that does not parse as an Integer, including an absent
                ' or empty attribute value, resets the key to INVALID_KEY instead of throwing.
                Dim keyOutput As Integer = INVALID_KEY
                If Integer.TryParse(value, keyOutput) Then
                    If _key <> keyOutput Then
                        _key = keyOutput
                        _notSaved = True
                    End If
                Else
                    If _key <> INVALID_KEY Then
                        _key = INVALID_KEY
                        _notSaved = True
                    End If
                End If
            End Set
        End Property

        <XmlAttribute> Public Property X As Double
            Get
                Return _x
            End Get
            Set(value As Double)
                ' Assigns only when the value differs, so writing the same value back does not
                ' mark the point as unsaved.
                If _x <> value Then
                    _x = value
                    _notSaved = True
                End If
            End Set
        End Property

        <XmlAttribute> Public Property Y As Double
            Get
                Return _y
            End Get
            Set(value As Double)
                If _y <> value Then
                    _y = value
                    _notSaved = True
                End If
            End Set
        End Property

        <XmlAttribute> Public Property Z As Double
            Get
                Return _z
            End Get
            Set(value As Double)
                If _z <> value Then
                    _z = value
                    _notSaved = True
                End If
            End Set
        End Property

        <XmlIgnore()>
        Public Property Selected As Boolean
            Get
                Return _selected
            End Get
            Set(value As Boolean)
                If _selected <> value Then
                    _selected = value
                End If
            End Set
        End Property

        ''' <summary>
        ''' True only when General.IsValidCoordinate accepts all three coordinates. It is marked
        ''' XmlIgnore because it is derived and read-only.
        ''' </summary>
        <XmlIgnore()>
        Public ReadOnly Property HasValidCoordinates() As Boolean
            Get
                Return General.IsValidCoordinate(_z) AndAlso General.IsValidCoordinate(_y) AndAlso General.IsValidCoordinate(_x)
            End Get
        End Property

#Region "Interface"
        ''' <summary>
        ''' Goes through the copy constructor, so the clone keeps the ID, key and selection but is
        ''' always unsaved.
        ''' </summary>
        Public Function Clone() As Object Implements ICloneable.Clone
            Return New Vector3d(Me)
        End Function

        ''' <summary>
        ''' Lexicographic order: Y breaks ties on X and Z breaks ties on Y. For example, (1, 5, 0)
        ''' sorts before (2, 0, 0). A Nothing argument throws NullReferenceException.
        ''' </summary>
        Public Function CompareTo(p As Vector3d) As Integer Implements IComparable(Of Vector3d).CompareTo
            If (_x = p._x) Then
                If (_y = p._y) Then
                    Return _z.CompareTo(p._z)
                Else
                    Return _y.CompareTo(p._y)
                End If
            Else
                Return _x.CompareTo(p._x)
            End If
        End Function

#End Region

        Public Sub Accept(visitor As Visitor) Implements AcceptsVisitors.Accept
            visitor.Visit(Me)
        End Sub

        Public Function Values() As Double()
            Return {_x, _y, _z}
        End Function

        ''' <summary>
        ''' Euclidean length measured from the origin; LengthXY ignores Z.
        ''' </summary>
        Public Function Length() As Double
            Return Math.Sqrt(_x * _x + _y * _y + _z * _z)
        End Function

        Public Function LengthXY() As Double
            Return Math.Sqrt(_x * _x + _y * _y)
        End Function

        ''' <summary>
        ''' True only when every axis matches according to General.EquivalentTo at the given number
        ''' of decimal places. The XY, XZ and YZ variants below test just two axes.
        ''' </summary>
        Public Function EquivalentTo(p As Vector3d, decimalPlaces As Integer) As Boolean
            Return EquivalentTo(p._x, p._y, p._z, decimalPlaces)
        End Function

        Public Function EquivalentTo(x As Double, y As Double, z As Double, decimalPlaces As Integer) As Boolean
            Return General.EquivalentTo(_x, x, decimalPlaces) AndAlso General.EquivalentTo(_y, y, decimalPlaces) AndAlso
                General.EquivalentTo(_z, z, decimalPlaces)
        End Function

        Public Function EquivalentXYTo(p As Vector3d, decimalPlaces As Integer) As Boolean
            Return EquivalentXYTo(p._x, p._y, decimalPlaces)
        End Function

        Public Function EquivalentXYTo(x As Double, y As Double, decimalPlaces As Integer) As Boolean
            Return General.EquivalentTo(_x, x, decimalPlaces) AndAlso General.EquivalentTo(_y, y, decimalPlaces)
        End Function

        Public Function EquivalentXZTo(p As Vector3d, decimalPlaces As Integer) As Boolean
            Return EquivalentXZTo(p._x, p._z, decimalPlaces)
        End Function

        Public Function EquivalentXZTo(x As Double, z As Double, decimalPlaces As Integer) As Boolean
            Return General.EquivalentTo(_x, x, decimalPlaces) AndAlso General.EquivalentTo(_z, z, decimalPlaces)
        End Function

        Public Function EquivalentYZTo(p As Vector3d, decimalPlaces As Integer) As Boolean
            Return EquivalentYZTo(p._y, p._z, decimalPlaces)
        End Function

        Public Function EquivalentYZTo(y As Double, z As Double, decimalPlaces As Integer) As Boolean
            Return General.EquivalentTo(_y, y, decimalPlaces) AndAlso General.EquivalentTo(_z, z, decimalPlaces)
        End Function

        ''' <summary>
        ''' Math.Round with no MidpointRounding argument rounds halves to even, so 2.5 becomes 2 and
        ''' 3.5 becomes 4. The fields are written directly, so the unsaved flag is not raised.
        ''' </summary>
        Public Sub Round(decimalPlaces As Integer)
            _x = Math.Round(_x, decimalPlaces)
            _y = Math.Round(_y, decimalPlaces)
            _z = Math.Round(_z, decimalPlaces)
        End Sub

        ''' <summary>
        ''' Clamps each coordinate independently; with minimum 0 and maximum 10, (-5, 3, 12) becomes
        ''' (0, 3, 10). If minimum is greater than maximum, every coordinate ends up equal to
        ''' minimum because Math.Max is applied last.
        ''' </summary>
        Public Sub Range(minimum As Double, maximum As Double)
            _x = Math.Max(minimum, Math.Min(_x, maximum))
            _y = Math.Max(minimum, Math.Min(_y, maximum))
            _z = Math.Max(minimum, Math.Min(_z, maximum))
        End Sub

        ''' <summary>
        ''' Returns a new keyless unit vector. For a zero vector the tiny substitute divisor avoids
        ''' dividing by zero, and 0 / 1e-25 gives back the zero vector.
        ''' </summary>
        Public Function Normalize() As Vector3d
            Dim l As Double = Length()

            If (l = 0.0) Then l = 1.0E-25

            Return New Vector3d(_x / l, _y / l, _z / l)
        End Function

        ''' <summary>
        ''' Theta is the direction in the XY plane from GetRotationAngleXY. Alpha is the elevation
        ''' above that plane in radians, with the same sign as Z. A zero vector gives length 0 and
        ''' therefore a NaN alpha.
        ''' </summary>
        Public Sub GetRotationAngles(ByRef theta As Double, ByRef alpha As Double)
            Dim length As Double = Math.Sqrt(Math.Pow(_x, 2) + Math.Pow(_y, 2) + Math.Pow(_z, 2))
            theta = GetRotationAngleXY()
            alpha = Math.Asin(Math.Abs(_z) / length)
            If _z < 0.0 Then alpha = -alpha
        End Sub

        ''' <summary>
        ''' Takes the reference angle atan(|y|/|x|) and then moves it into the right quadrant.
        ''' Results lie in [-π/2, 3π/2) rather than Atan2's (-π, π]: (-1, -1) gives 5π/4, (0, -2)
        ''' gives -π/2, and (0, 0) gives 0.
        ''' </summary>
        Public Function GetRotationAngleXY() As Double
            Dim angle As Double

            If _x <> 0.0 Then
                angle = Math.Atan(Math.Abs(_y) / Math.Abs(_x))
            ElseIf _x = 0.0 And _y <> 0.0 Then
                angle = Math.PI / 2.0
            ElseIf _x = 0.0 And _y = 0.0 Then
                angle = 0.0
            End If

            ' Quadrant placement: below the X axis on the right becomes negative, the left half
            ' (including the negative X axis) is measured from π, and the upper left is reflected
            ' about π/2.
            If _x >= 0.0 And _y < 0.0 Then
                angle = -angle
            ElseIf _x < 0.0 And _y <= 0.0 Then
                angle = Math.PI + angle
            ElseIf _x <= 0.0 And _y > 0.0 Then
                angle = Math.PI - angle
            End If

            Return angle
        End Function

        ''' <summary>
        ''' Angle in degrees within [0, 180], computed as atan2 of the cross-product length and the
        ''' dot product. This stays accurate near 0 and 180, where an acos form is not. For (1,0,0)
        ''' and (0,1,0) the cross length is 1 and the dot is 0, giving 90.
        ''' </summary>
        Public Function AngleTo(other As Vector3d) As Double
            Cross(other)

            Return Math.Atan2(Cross(other).Length(), Dot(other)) * 180.0 / Math.PI
        End Function

        Public Function DistanceTo(x As Double, y As Double, z As Double) As Double
            Return Math.Sqrt(DistanceSqTo(x, y, z))
        End Function

        ''' <summary>
        ''' The squared forms skip the square root, so callers that only compare distances can use
        ''' them more cheaply. The XY, XZ and YZ families drop one axis.
        ''' </summary>
        Public Function DistanceSqTo(x As Double, y As Double, z As Double) As Double
            Return (x - _x) * (x - _x) + (y - _y) * (y - _y) + (z - _z) * (z - _z)
        End Function

        Public Function DistanceTo(p As Vector3d) As Double
            Return DistanceTo(p._x, p._y, p._z)
        End Function

        Public Function DistanceSqTo(p As Vector3d) As Double
            Return DistanceSqTo(p._x, p._y, p._z)
        End Function

        Public Function DistanceXYTo(x As Double, y As Double) As Double
            Return Math.Sqrt(DistanceXYSqTo(x, y))
        End Function

        Public Function DistanceXYSqTo(x As Double, y As Double) As Double
            Return (x - _x) * (x - _x) + (y - _y) * (y - _y)
        End Function

        Public Function DistanceXYTo(p As Vector3d) As Double
            Return DistanceXYTo(p._x, p._y)
        End Function

        Public Function DistanceXYSqTo(p As Vector3d) As Double
            Return DistanceXYSqTo(p._x, p._y)
        End Function

        Public Function DistanceXZTo(x As Double, z As Double) As Double
            Return Math.Sqrt(DistanceXZSqTo(x, z))
        End Function

        Public Function DistanceXZSqTo(x As Double, z As Double) As Double
            Return (x - _x) * (x - _x) + (z - _z) * (z - _z)
        End Function

        Public Function DistanceXZTo(p As Vector3d) As Double
            Return DistanceXZTo(p._x, p._z)
        End Function

        Public Function DistanceXZSqTo(p As Vector3d) As Double
            Return DistanceXZSqTo(p._x, p._z)
        End Function

        Public Function DistanceYZTo(y As Double, z As Double) As Double
            Return Math.Sqrt(DistanceYZSqTo(y, z))
        End Function

        Public Function DistanceYZSqTo(y As Double, z As Double) As Double
            Return (y - _y) * (y - _y) + (z - _z) * (z - _z)
        End Function

        Public Function DistanceYZTo(p As Vector3d) As Double
            Return DistanceYZTo(p._y, p._z)
        End Function

        Public Function DistanceYZSqTo(p As Vector3d) As Double
            Return DistanceYZSqTo(p._y, p._z)
        End Function

        Public Function Cross(p As Vector3d) As Vector3d
            Return Cross(p._x, p._y, p._z)
        End Function

        ''' <summary>
        ''' Right-handed cross product: (1,0,0) × (0,1,0) gives (0,0,1). The result is a new keyless
        ''' instance.
        ''' </summary>
        Public Function Cross(x As Double, y As Double, z As Double) As Vector3d
            Return New Vector3d(_y * z - _z * y, -_x * z + _z * x, _x * y - _y * x)
        End Function

        Public Function Dot(p As Vector3d) As Double
            Return Dot(p._x, p._y, p._z)
        End Function

        Public Function Dot(x As Double, y As Double, z As Double) As Double
            Return _x * x + _y * y + _z * z
        End Function

        ''' <summary>
        ''' Equality here means CompareTo returns 0, so the key, ID and selection are ignored. Two
        ''' Nothing references are equal, and Nothing never equals an instance.
        ''' </summary>
        Public Shared Operator =(l As Vector3d, r As Vector3d) As Boolean
            If ReferenceEquals(l, r) Then
                Return True
            ElseIf l Is Nothing OrElse r Is Nothing Then
                Return False
            Else
                Return l.CompareTo(r) = 0
            End If
        End Operator

        Public Shared Operator <>(val1 As Vector3d, val2 As Vector3d) As Boolean
            Return Not (val1 = val2)
        End Operator

        ''' <summary>
        ''' In the ordering operators Nothing sorts below every instance, and a reference compared
        ''' with itself counts as equal.
        ''' </summary>
        Public Shared Operator >(l As Vector3d, r As Vector3d) As Boolean
            If ReferenceEquals(l, r) Then
                Return False
            ElseIf (r Is Nothing) Then
                Return True
            ElseIf (l Is Nothing) Then
                Return False
            Else
                Return l.CompareTo(r) > 0
            End If
        End Operator

        Public Shared Operator <(l As Vector3d, r As Vector3d) As Boolean
            If ReferenceEquals(l, r) Then
                Return False
            ElseIf (r Is Nothing) Then
                Return False
            ElseIf (l Is Nothing) Then
                Return True
            Else
                Return l.CompareTo(r) < 0
            End If
        End Operator

        Public Shared Operator >=(l As Vector3d, r As Vector3d) As Boolean
            If ReferenceEquals(l, r) Then
                Return True
            ElseIf (r Is Nothing) Then
                Return True
            ElseIf (l Is Nothing) Then
                Return False
            Else
                Return l.CompareTo(r) >= 0
            End If
        End Operator

        Public Shared Operator <=(l As Vector3d, r As Vector3d) As Boolean
            If ReferenceEquals(l, r) Then
                Return True
            ElseIf (r Is Nothing) Then
                Return False
            ElseIf (l Is Nothing) Then
                Return True
            Else
                Return l.CompareTo(r) <= 0
            End If
        End Operator

        ''' <summary>
        ''' The result keeps the left operand's key, but its ID is 0 and its selection is cleared. A
        ''' Nothing operand throws NullReferenceException.
        ''' </summary>
        Public Shared Operator +(l As Vector3d, r As Vector3d) As Vector3d
            Return New Vector3d(l.Key, (l._x + r._x), (l._y + r._y), (l._z + r._z))
        End Operator

        Public Shared Operator -(l As Vector3d, r As Vector3d) As Vector3d
            Return New Vector3d(l.Key, (l._x - r._x), (l._y - r._y), (l._z - r._z))
        End Operator

        Public Shared Operator *(l As Vector3d, r As Double) As Vector3d
            Return New Vector3d(l.Key, (l._x * r), (l._y * r), (l._z * r))
        End Operator

        ''' <summary>
        ''' When the scalar is on the left, the key still comes from the vector.
        ''' </summary>
        Public Shared Operator *(r As Double, l As Vector3d) As Vector3d
            Return New Vector3d(l.Key, (l._x * r), (l._y * r), (l._z * r))
        End Operator

        ''' <summary>
        ''' Division by zero follows IEEE rules and yields infinities, or NaN for zero components.
        ''' </summary>
        Public Shared Operator /(l As Vector3d, r As Double) As Vector3d
            Return New Vector3d(l.Key, (l._x / r), (l._y / r), (l._z / r))
        End Operator

        Public Shared Operator -(p As Vector3d) As Vector3d
            Return New Vector3d(p.Key, (-p._x), (-p._y), (-p.Z))
        End Operator

        ''' <summary>
        ''' Updates through the property setters, so the point becomes unsaved only if a coordinate
        ''' actually changes.
        ''' </summary>
        Public Sub IncreaseBy(v As Vector3d)
            X += v._x
            Y += v._y
            Z += v._z
        End Sub

        Public Sub IncreaseBy(x As Double, y As Double, z As Double)
            Me.X += x
            Me.Y += y
            Me.Z += z
        End Sub

        Public Sub DecreaseBy(v As Vector3d)
            X -= v.X
            Y -= v.Y
            Z -= v.Z
        End Sub

        Public Sub DecreaseBy(x As Double, y As Double, z As Double)
            Me.X -= x
            Me.Y -= y
            Me.Z -= z
        End Sub

        Public Sub MultiplyBy(v As Double)
            X *= v
            Y *= v
            Z *= v
        End Sub

        ''' <summary>
        ''' Division by zero follows IEEE rules and turns the coordinates into infinities or NaN
        ''' rather than throwing.
        ''' </summary>
        Public Sub DivideBy(v As Double)
            X /= v
            Y /= v
            Z /= v
        End Sub

        Public Sub Negate()
            X = -X
            Y = -Y
            Z = -Z
        End Sub

        Public Sub ScaleBy(scale As Vector3d)
            X *= scale.X
            Y *= scale.Y
            Z *= scale.Z
        End Sub

        Public Sub ScaleBy(scaleX As Double, scaleY As Double, scaleZ As Double)
            X *= scaleX
            Y *= scaleY
            Z *= scaleZ
        End Sub

        ''' <summary>
        ''' Scales relative to scaleOrigin instead of the world origin: X becomes origin + (X -
        ''' origin) * scale. For example, X = 4 with origin 2 and scale 3 gives 8.
        ''' </summary>
        Public Sub ScaleBy(scale As Vector3d, scaleOrigin As Vector3d)
            X = scaleOrigin.X + (X - scaleOrigin.X) * scale.X
            Y = scaleOrigin.Y + (Y - scaleOrigin.Y) * scale.Y
            Z = scaleOrigin.Z + (Z - scaleOrigin.Z) * scale.Z
        End Sub

        Public Sub ScaleBy(scaleX As Double, scaleY As Double, scaleZ As Double, scaleOrigin As Vector3d)
            X = scaleOrigin.X + (X - scaleOrigin.X) * scaleX
            Y = scaleOrigin.Y + (Y - scaleOrigin.Y) * scaleY
            Z = scaleOrigin.Z + (Z - scaleOrigin.Z) * scaleZ
        End Sub

        ''' <summary>
        ''' Signed XY area of the triangle (this, p1, p2) by the shoelace formula; Z is ignored. The
        ''' result is positive for counter-clockwise order, so (0,0), (1,0), (0,1) gives 0.5.
        ''' GetAreaXYOfTriangle computes the same value.
        ''' </summary>
        Public Function AreaXY(p1 As Vector3d, p2 As Vector3d) As Double
            Return (_x * p1._y - p1._x * _y + (p1._x * p2._y - p2._x * p1._y) + (p2._x * _y - _x * p2._y)) / 2.0
        End Function

        Public Sub Rotate(axis As Vector3d, angle As Double)
            Rotate(axis.X, axis.Y, axis.Z, angle)
        End Sub

        Public Sub Rotate(origin As Vector2d, axis As Vector3d, angle As Double)
            Rotate(origin.X, origin.Y, axis.X, axis.Y, axis.Z, angle)
        End Sub

        ''' <summary>
        ''' Delegates to the shared Geometry.Rotate with the origin fixed at (0, 0), passing the
        ''' coordinate fields as both the input and the last three arguments.
        ''' </summary>
        Public Sub Rotate(axisX As Double, axisY As Double, axisZ As Double, angle As Double)
            SYMENIA.SYMENIAUtilities.Geometry.Rotate(_x, _y, _z, 0.0, 0.0, axisX, axisY, axisZ, angle, _x, _y, _z)
        End Sub

        ''' <summary>
        ''' The origin is given only in XY, so the axis passes through (originX, originY) in that
        ''' plane.
        ''' </summary>
        Public Sub Rotate(originX As Double, originY As Double, axisX As Double, axisY As Double, axisZ As Double, _
         angle As Double)
            SYMENIA.SYMENIAUtilities.Geometry.Rotate(_x, _y, _z, originX, originY, axisX, axisY, axisZ, angle, _x, _y, _z)
        End Sub

        Public Sub RotateZ(origin As Vector2d, angle As Double)
            RotateZ(origin.X, origin.Y, angle)
        End Sub

        Public Sub RotateZ(angle As Double)
            SYMENIA.SYMENIAUtilities.Geometry.RotateZ(_x, _y, 0.0, 0.0, angle, _x, _y)
        End Sub

        Public Sub RotateZ(originX As Double, originY As Double, angle As Double)
            SYMENIA.SYMENIAUtilities.Geometry.RotateZ(_x, _y, originX, originY, angle, _x, _y)
        End Sub

        ''' <summary>
        ''' Unlike RotateZ, the origin here lies in the X-Z plane, and only X and Z are passed
        ''' along.
        ''' </summary>
        Public Sub RotateY(originX As Double, originZ As Double, angle As Double)
            SYMENIA.SYMENIAUtilities.Geometry.RotateY(_x, _z, originX, originZ, angle, _x, _z)
        End Sub

        ''' <summary>
        ''' X is blended linearly. For Y and Z, the difference is first wrapped into [-π, π) with
        ''' ((d mod 2π) + 3π) mod 2π - π; adding 3π keeps VB's sign-preserving Mod positive. For
        ''' example, Y = 0.1 and destination 6.2 give d = 6.1, which wraps to about -0.18, so the
        ''' angle turns the short way through 0.
        ''' </summary>
        Public Function LerpEulerRotation(alpha As Double, destination As Vector3d) As Vector3d
            Return New Vector3d(X + alpha * (destination.X - X), Y + alpha * ((((destination.Y - Y) Mod 6.283185307179586) + 9.42477796076938) Mod 6.283185307179586 - 3.141592653589793), Z + alpha * ((((destination.Z - Z) Mod 6.283185307179586) + 9.42477796076938) Mod 6.283185307179586 - 3.141592653589793))
        End Function

        ''' <summary>
        ''' Converts the normalized direction into angles in radians: the X component is the
        ''' elevation asin(z), the Y component is atan2(y, -x), and the Z component is always 0. For
        ''' example, (1, 0, 0) gives (0, π, 0).
        ''' </summary>
        Public Function DirectionToEulerAngles() As Vector3d
            Dim dir As Vector3d = Normalize()

            Return New Vector3d(Math.Asin(dir.Z), Math.Atan2(dir.Y, -dir.X), 0.0)
        End Function

        ''' <summary>
        ''' Scalar-times-vector and then + both keep this point's key. Alpha is not clamped, so
        ''' values outside 0 to 1 extrapolate: 0 reproduces this point and 1 reaches the
        ''' destination.
        ''' </summary>
        Public Function Lerp(alpha As Double, destination As Vector3d) As Vector3d
            Return (1.0 - alpha) * Me + alpha * destination
        End Function


        ''' <summary>
        ''' Writes the fields directly, bypassing the property setters, so the point is not marked
        ''' unsaved.
        ''' </summary>
        Public Sub SetValues(x As Double, y As Double, z As Double)
            _x = x
            _y = y
            _z = z
        End Sub

        Public Sub SetValues(other As Vector3d)
            SetValues(other.X, other.Y, other.Z)
        End Sub

        ''' <summary>
        ''' 頂点タイプを調べる
        ''' </summary>
        Public Function TestVertex(p1 As Vector3d, p2 As Vector3d, isClockwisePolygon As Boolean) As VERTEXTYPE
            ' The running sum is twice the signed XY area of (this, p1, p2), and only its sign is
            ' used. A negative sum is a clockwise turn, which is convex in a clockwise polygon. An
            ' exact zero means collinear and returns NEITHER.
            Dim area As Double = 0.0

            area += _x * p1._y - p1._x * _y
            area += p1._x * p2._y - p2._x * p1._y
            area += p2._x * _y - _x * p2._y

            If (area < 0.0) Then
                If (isClockwisePolygon) Then
                    Return VERTEXTYPE.CONVEX
                Else
                    Return VERTEXTYPE.CONCAVE
                End If
            ElseIf (area > 0.0) Then
                If (isClockwisePolygon) Then
                    Return VERTEXTYPE.CONCAVE
                Else
                    Return VERTEXTYPE.CONVEX
                End If
            Else
                Return VERTEXTYPE.NEITHER
            End If
        End Function

        Public Function GetAreaXYOfTriangle(p1 As Vector3d, p2 As Vector3d) As Double
            Return (_x * p1._y - p1._x * _y + (p1._x * p2._y - p2._x * p1._y) + (p2._x * _y - _x * p2._y)) / 2.0
        End Function

        ''' <summary>
        ''' Unsigned 3D area, computed as half the magnitude of the cross product of the two edges
        ''' from this point. For (0,0,0), (2,0,0) and (0,2,0) the cross product is (0,0,4), so the
        ''' area is 2.
        ''' </summary>
        Public Function GetAreaOfTriangle(p1 As Vector3d, p2 As Vector3d) As Double
            Dim vect1x As Double = p1._x - _x, vect1y As Double = p1._y - _y, vect1z As Double = p1._z - _z
            Dim vect2x As Double = p2._x - _x, vect2y As Double = p2._y - _y, vect2z As Double = p2._z - _z

            Dim resX As Double = vect1y * vect2z - vect1z * vect2y
            Dim resY As Double = -vect1x * vect2z + vect1z * vect2x
            Dim resZ As Double = vect1x * vect2y - vect1y * vect2x

            Return Math.Sqrt(resX * resX + resY * resY + resZ * resZ) / 2.0
        End Function

        Public Function GetCentroidOfTriangle(p1 As Vector3d, p2 As Vector3d) As Vector3d
            Return New Vector3d((_x + p1._x + p2._x) / 3.0, (_y + p1._y + p2._y) / 3.0, (_z + p1._z + p2._z) / 3.0)
        End Function

        ''' <summary>
        ''' Unit normal of (p1 - this) × (p2 - this), so counter-clockwise vertices seen from +Z
        ''' give (0,0,1). A degenerate triangle yields the zero vector through Normalize.
        ''' </summary>
        Public Function GetNormalForTriangle(p1 As Vector3d, p2 As Vector3d) As Vector3d
            Dim res2 As Vector3d = p2 - Me
            Dim res1 As Vector3d = p1 - Me
            Dim nor As Vector3d = res1.Cross(res2)
            Return nor.Normalize()
        End Function

        Public Function GetZValueFromRectangle(q As Vector2d, p1 As Vector3d, p2 As Vector3d, p3 As Vector3d) As Double
            'https://math.stackexchange.com/questions/1154548/finding-the-height-of-a-point-on-a-rectangle-on-a-plane-in-3d-space/3111835#3111835

            Dim area12 As Double = Math.Abs((p1._x - _x) * (p3._y - _y))
            ' Bilinear interpolation over an axis-aligned rectangle. This point is one corner, p1
            ' is offset from it along X, p3 along Y, and p2 is the opposite corner. Each corner is
            ' weighted by the area of the sub-rectangle opposite it. For a 2x2 square with q at
            ' (0.5, 0.5), the weights are 0.5625, 0.1875, 0.0625 and 0.1875. A zero-area rectangle
            ' divides by zero.
            Dim area2 As Double = Math.Abs((p1._x - q.X) * (p2._y - q.Y))
            Dim area3 As Double = Math.Abs((q.X - _x) * (p3._y - q.Y))
            Dim area4 As Double = Math.Abs((q.X - _x) * (q.Y - _y))
            Dim area1 As Double = Math.Abs((p1._x - q.X) * (q.Y - p1._y))

            Return _z * (area2 / area12) + p1._z * (area3 / area12) + p2._z * (area4 / area12) +
                p3._z * (area1 / area12)
        End Function

        ''' <summary>
        ''' Solves Ax + By + Cz + D = 0 for z. A vertical plane (C = 0) returns 0.0 instead of
        ''' dividing by zero.
        ''' </summary>
        Public Function GetZValueFromTriangle(p1 As Vector3d, p2 As Vector3d, x As Double, y As Double) As Double
            Dim A As Double = 0.0, B As Double = 0.0, C As Double = 0.0, D As Double = 0.0
            CalculatePlaneEquationFromTriangle(p1, p2, A, B, C, D)

            If C <> 0.0 Then
                Return -(D + A * x + B * y) / C
            Else
                Return 0.0
            End If
        End Function

        Public Sub CalculatePlaneEquationFromTriangle(p1 As Vector3d, p2 As Vector3d, ByRef A As Double, ByRef B As Double, _
         ByRef C As Double, ByRef D As Double)
            SYMENIA.SYMENIAUtilities.Geometry.CalculatePlaneEquation(X, Y, Z, p1.X, p1.Y, p1.Z, p2.X, p2.Y, p2.Z, A, B, C, D)

            ' These are the components of (p1 - this) × (p2 - this), and D = -(normal · this). For
            ' the points (0,0,1), (1,0,1) and (0,1,1) this gives A = 0, B = 0, C = 1 and D = -1,
            ' which is the plane z = 1. These are the values the caller receives.
            A = _y * (p1._z - p2._z) + p1._y * (p2._z - _z) + p2._y * (_z - p1._z)
            B = _z * (p1._x - p2._x) + p1._z * (p2._x - _x) + p2._z * (_x - p1._x)
            C = _x * (p1._y - p2._y) + p1._x * (p2._y - _y) + p2._x * (_y - p1._y)
            D = -(_x * (p1._y * p2._z - p2._y * p1._z) + p1._x * (p2._y * _z - _y * p2._z) + p2._x * (_y * p1._z - p1._y * _z))
        End Sub

        ''' <summary>
        ''' Builds two more points and fits a plane through them and this point. When an angle in
        ''' radians is nonzero, the extra point drops to z = 0 at a horizontal distance of |z| /
        ''' tan(angle); for example, z = 5 with alphaX = π/4 places v1 5 units toward -X. A zero
        ''' angle instead keeps the same z at an offset of 10.
        ''' </summary>
        Public Sub CalculatePlaneEquationFromAngles(alphaX As Double, alphaY As Double, ByRef A As Double, _
         ByRef B As Double, ByRef C As Double, ByRef D As Double)
            Dim v1 As New Vector3d(), v2 As New Vector3d()

            If alphaX = 0.0 Then
                v1._x = _x - 10
                v1._y = _y
                v1._z = _z
            Else
                v1._x = _x - Math.Abs(_z - 0) / Math.Tan(alphaX)
                v1._y = _y
                v1._z = 0
            End If

            If alphaY = 0.0 Then
                v2._y = _y - 10
                v2._x = _x
                v2._z = _z
            Else
                v2._x = _x
                v2._y = _y - Math.Abs(_z - 0) / Math.Tan(alphaY)
                v2._z = 0
            End If

            CalculatePlaneEquationFromTriangle(v1, v2, A, B, C, D)
        End Sub

        ''' <summary>
        ''' Uses the triangle inequality: a point lies on the segment when the two distances to its
        ''' ends add up to the segment length. For a segment from (0,0,0) to (2,0,0), the point
        ''' (1,0,0) gives 0 and passes, while (3,0,0) gives 2 and fails.
        ''' </summary>
        Public Function IntersectsLineSegment(segment As LineSegmentd, Optional threshold As Double = 0.000001) As Boolean
            Dim d0 As Double = DistanceTo(segment.StartPoint)
            Dim d1 As Double = DistanceTo(segment.EndPoint)
            Dim l As Double = segment.StartPoint.DistanceTo(segment.EndPoint)
            Return (Math.Abs(d0 + d1 - l) <= threshold)
        End Function

        Public Function IntersectsLineSegment(p0 As Vector3d, p1 As Vector3d, Optional threshold As Double = 0.000001) As Boolean
            Dim d0 As Double = DistanceTo(p0)
            Dim d1 As Double = DistanceTo(p1)
            Dim l As Double = p0.DistanceTo(p1)
            Return (Math.Abs(d0 + d1 - l) <= threshold)
        End Function

        Public Function IntersectsLineSegmentXY(p0 As Vector3d, p1 As Vector3d, Optional threshold As Double = 0.000001) _
         As Boolean
            Dim d0 As Double = DistanceXYTo(p0)
            Dim d1 As Double = DistanceXYTo(p1)
            Dim l As Double = p0.DistanceXYTo(p1)
            Return (Math.Abs(d0 + d1 - l) <= threshold)
        End Function

        ''' <summary>
        ''' Projects onto the infinite line through p0 and p1, since u is not clamped, and returns
        ''' the distance to the foot of the projection. For (1,1,0) with p0 = (0,0,0) and p1 =
        ''' (2,0,0), u is 0.5, ip is (1,0,0) and the distance is 1. The result ip carries p0's key.
        ''' </summary>
        Public Function PointLineIntersection(p0 As Vector3d, p1 As Vector3d, ByRef ip As Vector3d) As Double
            Dim l145 As Double = p0.DistanceTo(p1)

            ' For a near-zero-length segment, ip is set to the p1 object itself rather than a
            ' copy, so changing ip also changes p1.
            If l145 < 0.00000001 Then
                ip = p1
                Return DistanceTo(p1)
            Else
                Dim u As Double = (Me - p0).Dot(p1 - p0)
                u /= l145 * l145
                ip = p0 + u * (p1 - p0)
                Return DistanceTo(ip)
            End If
        End Function

        Public Function PointLineIntersectionXY(p0 As Vector3d, p1 As Vector3d, ByRef ip As Vector3d) As Double
            Dim l145 As Double = p0.DistanceXYTo(p1)

            If l145 < 0.00000001 Then
                ip = p1
                Return DistanceXYTo(p1)
            Else
                ' The projection parameter uses only XY, but ip is still interpolated in 3D
                ' including Z, and the returned distance is measured in XY.
                Dim u As Double = (_x - p0._x) * (p1._x - p0._x) + (_y - p0._y) * (p1._y - p0._y)
                u /= l145 * l145
                ip = p0 + u * (p1 - p0)
                Return DistanceXYTo(ip)
            End If
        End Function

        ''' <summary>
        ''' Walks each polyline's consecutive vertex pairs in enumeration order and returns the
        ''' first segment this point lies on, as judged by IntersectsLineSegment. It returns Nothing
        ''' if there is none. Polylines with fewer than two points contribute no segments.
        ''' </summary>
        Public Function IntersectingSegmentFromLines(lines As IEnumerable(Of Polyline3d),
         Optional threshold As Double = 0.000001) As LineSegmentd?
            Dim segment As New LineSegmentd()

            For Each line As Polyline3d In lines
                For i As Integer = 0 To line.Count - 2
                    segment.StartPoint = line(i)
                    segment.EndPoint = line(i + 1)

                    If IntersectsLineSegment(segment, threshold) Then
                        Return segment
                    End If
                Next
            Next

            Return Nothing
        End Function

        ''' <summary>
        ''' Keeps the segment with the smallest distance; with strict &lt;, ties keep the earlier
        ''' segment. Once a distance is within the threshold, each inner loop exits on its first
        ''' pass. When no segment exists, distance is left unchanged and Nothing is returned.
        ''' </summary>
        Public Function NearestSegmentFromLines(lines As IEnumerable(Of Polyline3d), ByRef intersectPoint As Vector3d, _
         ByRef distance As Double, Optional threshold As Double = 0.000001) As LineSegmentd?
            Dim segment As New LineSegmentd()
            Dim nearestSegment As New LineSegmentd()
            Dim point As New Vector3d()
            Dim d As Double = Double.MaxValue

            For Each line As Polyline3d In lines
                For i As Integer = 0 To line.Count - 2
                    If (d <= threshold) Then
                        Exit For
                    End If

                    segment.StartPoint = line(i)
                    segment.EndPoint = line(i + 1)

                    DistanceToLineSegment(segment, point, distance, threshold)

                    If distance < d Then
                        d = distance
                        nearestSegment = segment

                        ' The closest point is copied into the caller's instance in place, and
                        ' only when the caller supplies one; passing Nothing skips this. SetValues
                        ' does not mark that instance unsaved.
                        If Not intersectPoint Is Nothing Then
                            intersectPoint.SetValues(point)
                        End If
                    End If
                Next
            Next

            If d < Double.MaxValue Then
                distance = d

                Return nearestSegment
            Else
                Return Nothing
            End If
        End Function

        ''' <summary>
        ''' Returns True only when the perpendicular foot falls within the segment, allowing
        ''' threshold as slack on the parameter u. Otherwise it reports the nearer endpoint and
        ''' returns False. ip is always a new instance. The same threshold also decides when a
        ''' segment counts as zero-length.
        ''' </summary>
        Public Function DistanceToLineSegment(segment As LineSegmentd, ByRef ip As Vector3d, ByRef d As Double, _
         Optional threshold As Double = 0.000001) As Boolean
            Dim startPoint As Vector3d = segment.StartPoint
            Dim endPoint As Vector3d = segment.EndPoint
            Dim l As Double = startPoint.DistanceTo(endPoint)

            If l < threshold Then
                ip = New Vector3d(endPoint)
                d = DistanceTo(endPoint)

                Return False
            Else
                Dim u As Double = (_x - startPoint._x) * (endPoint._x - startPoint._x) + (_y - startPoint._y) * (endPoint._y - startPoint._y) + (_z - startPoint._z) * (endPoint._z - startPoint._z)
                u /= l * l

                ' Beyond either end, the nearer endpoint wins, and equal distances pick the start.
                ' For a segment from (0,0,0) to (10,0,0) and the point (12,1,0), u is 1.2, so the
                ' end point at distance √5 is returned.
                If (u < -threshold) Or (u > 1.0 + threshold) Then
                    Dim ds As Double = Me.DistanceTo(startPoint)
                    Dim de As Double = Me.DistanceTo(endPoint)

                    If ds > de Then
                        d = de
                        ip = New Vector3d(endPoint)
                    Else
                        d = ds
                        ip = New Vector3d(startPoint)
                    End If

                    Return False
                End If

                Dim X As Double = startPoint._x + u * (endPoint._x - startPoint._x)
                Dim Y As Double = startPoint._y + u * (endPoint._y - startPoint._y)
                Dim Z As Double = startPoint._z + u * (endPoint._z - startPoint._z)
                ip = New Vector3d(X, Y, Z)
                d = Me.DistanceTo(ip)

                Return True
            End If
        End Function

        ''' <summary>
        ''' Subtracts the normal scaled by the signed distance: p - n(n·p + D)/(n·n). For the plane
        ''' z - 2 = 0 and the point (3,4,7), the offset is 5 and the result is (3,4,2). A zero
        ''' normal divides by zero.
        ''' </summary>
        Public Function ProjectOntoPlane(planeA As Double, planeB As Double, planeC As Double, planeD As Double) As Vector3d
            Dim norm As New Vector3d(planeA, planeB, planeC)

            Return Me - norm * ((planeD + norm.Dot(Me)) / norm.Dot(norm))
        End Function

        Public Function IsKeyValid() As Boolean
            Return (_key <> INVALID_KEY)
        End Function

        Public Overridable Function NeedsSaving() As Boolean
            Return _notSaved
        End Function

        Public Overridable Sub MarkAsSaved()
            _notSaved = False
        End Sub

        ''' <summary>
        ''' Compares only the exact coordinate values, ignoring the key, ID and selection. Any
        ''' argument that is not a Vector3d is unequal.
        ''' </summary>
        Public Overrides Function Equals(obj As Object) As Boolean
            Dim other As Vector3d = TryCast(obj, Vector3d)

            If Not other Is Nothing Then
                Return _x = other._x AndAlso _y = other._y AndAlso _z = other._z
            End If

            Return False
        End Function

        Public Overrides Function GetHashCode() As Integer
            ' The component hashes are summed as Long so the addition cannot overflow, then masked
            ' to 31 bits so CInt always fits. Points with equal coordinates get equal hashes,
            ' matching Equals.
            Return CInt((CLng(_x.GetHashCode()) + CLng(_y.GetHashCode()) + _z.GetHashCode()) And 2147483647L)
        End Function

        ''' <summary>
        ''' Copy member variables to each other
        ''' </summary>
        ''' <param name="obj">source object</param>
        ''' <remarks>
        ''' This method does not care destiny and source id.
        ''' </remarks>
        Public Overridable Sub MemberCopy(obj As Object)
            ' Copying an instance onto itself is skipped. Despite the remarks, the ID and key are
            ' copied too, while the unsaved flag is not. An argument that is not a Vector3d throws
            ' InvalidCastException.
            If Not ReferenceEquals(Me, obj) Then
                Dim other As Vector3d = DirectCast(obj, Vector3d)

                _id = other._id
                _key = other._key
                _x = other._x
                _y = other._y
                _z = other._z
                _selected = other._selected
            End If
        End Sub

        ''' <summary>
        ''' Validate integrity of members
        ''' </summary>
        ''' <remarks>
        ''' Throw exception if integrity fails.
        ''' </remarks>
        Public Overridable Sub Validate()
            ' there is no validation formula.
        End Sub
    End Class
End Namespace
