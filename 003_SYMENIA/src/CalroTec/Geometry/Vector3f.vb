' A mutable single-precision 3D point that is persisted through XML serialization and a save flag.
' Besides its coordinates it carries an integer key, with -1 meaning none, an id and a selection
' flag. The unsaved flag is raised only when the Key, XMLKey, X, Y or Z setters change a value;
' NeedsSaving reports it and MarkAsSaved clears it, while direct field writes such as SetValues,
' Round and Range leave it as it is. Value operators build new instances that carry the left
' operand's key, whereas the IncreaseBy, ScaleBy and Rotate families work on the point in place.
' Equality and ordering rest on the exact coordinates, ordered X, then Y, then Z. The triangle,
' plane and segment helpers treat this point as the first vertex or as the point being projected.
Imports System.IO
Imports System.Xml
Imports System.Xml.Serialization

Namespace CalroTec.Geometry

<Serializable, XmlRoot("Point")> Public Class Vector3f
    Implements ICloneable, IComparable(Of Vector3f), AcceptsVisitors
    '------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------
    '- Constants and Members ---------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------
    '------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------
    Private Const INVALID_KEY As Integer = -1

    ''' <summary>
    ''' TestVertex returns this classification for a polygon corner; NEITHER means the three points
    ''' are collinear in XY.
    ''' </summary>
    <Serializable> Public Enum VERTEXTYPE
        CONVEX
        CONCAVE
        NEITHER
    End Enum

    ''' <summary>
    ''' The flag starts True, so every new instance, copies included, reports NeedsSaving until
    ''' MarkAsSaved is called; MemberCopy does not copy it.
    ''' </summary>
    Private _notSaved As Boolean = True
    Private _id As Integer = 0
    ''' <summary>
    ''' A key of -1 marks a point that has no key: XMLKey then yields Nothing and IsKeyValid returns
    ''' False.
    ''' </summary>
    Private _key As Integer = INVALID_KEY
    Private _x As Single = 0
    Private _y As Single = 0
    Private _z As Single = 0
    Private _selected As Boolean = False

    '------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------
    '- Initializers  -----------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------
    '------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------
    Public Sub New()
    End Sub
    Public Sub New(ByVal key As Integer)
        _key = key
    End Sub
    Public Sub New(ByVal x As Single, ByVal y As Single, ByVal z As Single)
        _x = x : _y = y : _z = z
    End Sub
    Public Sub New(ByVal key As Integer, ByVal x As Single, ByVal y As Single, ByVal z As Single)
        _key = key : _x = x : _y = y : _z = z
    End Sub
    ''' <summary>
    ''' Throws InvalidDataException unless there are exactly three values; for example, a
    ''' four-element array fails with a message naming length 4. A Nothing array fails earlier, on
    ''' p.Length.
    ''' </summary>
    Public Sub New(ByVal p As Single())
        If p.Length <> 3 Then Throw New InvalidDataException($"Array p{{{p.Length}}} must contain exactly three elements")
        _x = p(0) : _y = p(1) : _z = p(2)
    End Sub
    Public Sub New(ByVal key As Integer, ByVal p As Single())
        If p.Length <> 3 Then Throw New InvalidDataException($"Array p{{{p.Length}}} must contain exactly three elements")
        _key = key : _x = p(0) : _y = p(1) : _z = p(2)
    End Sub
    ''' <summary>
    ''' Building from a 2D point leaves Z at 0 and the key at -1.
    ''' </summary>
    Public Sub New(ByVal p As Vector2f)
        _x = p.X : _y = p.Y
    End Sub
    Public Sub New(ByVal key As Integer, ByVal p As Vector2f)
        _key = key : _x = p.X : _y = p.Y
    End Sub
    ''' <summary>
    ''' MemberCopy copies the id, key, coordinates and selection, but the copy is still flagged as
    ''' unsaved.
    ''' </summary>
    Public Sub New(ByVal p As Vector3f)
        MemberCopy(p)
    End Sub
    Public Sub New(ByVal key As Integer, ByVal p As Vector3f)
        MemberCopy(p) : _key = key
    End Sub
    Public Sub New(ByVal p As SIMPLE_3D_POINT_F)
        _x = p.X : _y = p.Y : _z = p.Z
    End Sub
    Public Sub New(ByVal key As Integer, ByVal p As SIMPLE_3D_POINT_F)
        _key = key : _x = p.X : _y = p.Y : _z = p.Z
    End Sub

    '------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------
    '- Formatters --------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------
    '------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------
    Public Overrides Function ToString() As String
        ' Uses three decimals per component, so (1, 2.5, 0) gives 1.000, 2.500, 0.000 with the
        ' current culture's decimal separator.
        Return Me.ToString("F3")
    End Function
    Public Overloads Function ToString(ByVal format As String) As String
        Return _x.ToString(format) & ", " & _y.ToString(format) & ", " & _z.ToString(format)
    End Function
    Public Function ToSimple3DPointF() As SIMPLE_3D_POINT_F
        Return New SIMPLE_3D_POINT_F(Me)
    End Function
    Public Function ToVector2f() As Vector2f
        Return New Vector2f(_x, _y)
    End Function
    Public Function ToVector3d() As Vector3d
        Return New Vector3d(_x, _y, _z)
    End Function
    ''' <summary>
    ''' A w of 1 marks a position rather than a direction in homogeneous coordinates.
    ''' </summary>
    Public Function ToHomogeneous() As Vector4f
        Return New Vector4f(_x, _y, _z, 1)
    End Function
    Public Overloads Function Flatten() As Single()
        Return New Single() {_x, _y, _z}
    End Function

    '------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------
    '- Properties --------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------
    '------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------
    <XmlIgnore>
    Public Property ID As Integer
        Get
            Return _id
        End Get
        Set(ByVal value As Integer)
            ' Changing the ID never raises the unsaved flag, unlike changing the Key or the
            ' coordinates.
            If (_id <> value) Then
                _id = value
            End If
        End Set
    End Property
    <XmlIgnore> Public Property Key As Integer
        Get
            Return _key
        End Get
        Set(ByVal value As Integer)
            ' Only a real change marks the point unsaved, so assigning the same key leaves a saved
            ' point saved.
            If _key <> value Then
                _key = value
                _notSaved = True
            End If
        End Set
    End Property
    ''' <summary>
    ''' This is the XML form of Key. Reading gives Nothing for the -1 key, so XmlSerializer writes
    ''' no Key attribute. Writing "12" sets the key to 12, while text that Int32.TryParse rejects,
    ''' such as "abc", resets it to -1.
    ''' </summary>
    <XmlAttribute("Key")> Public Property XMLKey As String
        Get
            If _key = INVALID_KEY Then
                Return Nothing
            Else
                Return _key.ToString
            End If
        End Get
        Set(ByVal value As String)
            Dim k As Integer = INVALID_KEY
            ' In both branches the point is marked unsaved only when the stored key actually
            ' changes.
            If Int32.TryParse(value, k) Then
                If _key <> k Then
                    _key = k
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
    <XmlAttribute> Public Property X As Single
        Get
            Return _x
        End Get
        Set(ByVal value As Single)
            ' The comparison is exact, so any different value, however small the difference, marks
            ' the point unsaved.
            If _x <> value Then
                _x = value
                _notSaved = True
            End If
        End Set
    End Property
    <XmlAttribute> Public Property Y As Single
        Get
            Return _y
        End Get
        Set(ByVal value As Single)
            If _y <> value Then
                _y = value
                _notSaved = True
            End If
        End Set
    End Property
    <XmlAttribute> Public Property Z As Single
        Get
            Return _z
        End Get
        Set(ByVal value As Single)
            If _z <> value Then
                _z = value
                _notSaved = True
            End If
        End Set
    End Property
    <XmlIgnore> Public Property Selected As Boolean
        Get
            Return _selected
        End Get
        Set(ByVal value As Boolean)
            ' Selection is copied by MemberCopy, but it never marks the point unsaved and is not
            ' serialized.
            If _selected <> value Then _selected = value
        End Set
    End Property

    <XmlIgnore> Public ReadOnly Property HasValidCoordinates As Boolean
        Get
            ' All three components must pass General.IsValidCoordinate, and the AndAlso chain
            ' stops at the first failure.
            Return General.IsValidCoordinate(_z) AndAlso General.IsValidCoordinate(_y) AndAlso General.IsValidCoordinate(_x)
        End Get
    End Property

    '------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------
    '- Operators ---------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------
    '------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------
    Public Function Clone() As Object Implements ICloneable.Clone
        ' The clone is made through the copy constructor, so it shares the id, key and selection
        ' and starts out unsaved.
        Return New Vector3f(Me)
    End Function
    Public Function CompareTo(ByVal p As Vector3f) As Integer Implements IComparable(Of Vector3f).CompareTo
        ' Lexicographic order on X, then Y, then Z, using exact comparisons, so (1,9,9) sorts
        ' before (2,0,0). The = operator, Equals and Vector3fByXComparer follow the same order. p
        ' must not be Nothing; the operators rule that case out before calling here.
        If _x = p._x Then
            If _y = p._y Then
                Return _z.CompareTo(p._z)
            Else
                Return _y.CompareTo(p._y)
            End If
        Else
            Return _x.CompareTo(p._x)
        End If
    End Function
    Public Sub Accept(ByVal visitor As Visitor) Implements AcceptsVisitors.Accept
        ' Hands this instance to the visitor's Visit method.
        visitor.Visit(Me)
    End Sub

    '------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------
    '- Vector Operations -------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------
    '------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------
    Public Overloads Function Values() As Single()
        Return New Single() {_x, _y, _z}
    End Function

    Public Function Length() As Single
        ' Euclidean norm. The sum of squares is formed in Single before it is widened, so
        ' components above about 1.8E19 overflow to infinity.
        Return CSng(Math.Sqrt(_x * _x + _y * _y + _z * _z))
    End Function
    Public Function LengthXY() As Single
        ' Length of the projection onto the XY plane, ignoring Z: (3,4,12) gives 5 here, while
        ' Length gives 13.
        Return CSng(Math.Sqrt(_x * _x + _y * _y))
    End Function

    '------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------
    '- Methods -----------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------
    '------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------
    Public Function EquivalentTo(ByVal p As Vector3f, ByVal decimalPlaces As Integer) As Boolean
        ' Each component must pass General.EquivalentTo with the same decimalPlaces, so this is a
        ' per-axis test, not a distance test.
        Return EquivalentTo(p._x, p._y, p._z, decimalPlaces)
    End Function
    Public Function EquivalentTo(ByVal x As Single, ByVal y As Single, ByVal z As Single, ByVal decimalPlaces As Integer) As Boolean
        Return (General.EquivalentTo(_x, x, decimalPlaces) AndAlso
            General.EquivalentTo(_y, y, decimalPlaces) AndAlso
            General.EquivalentTo(_z, z, decimalPlaces))
    End Function
    Public Function EquivalentXYTo(ByVal p As Vector3f, ByVal decimalPlaces As Integer) As Boolean
        Return EquivalentXYTo(p._x, p._y, decimalPlaces)
    End Function
    Public Function EquivalentXYTo(ByVal x As Single, ByVal y As Single, ByVal decimalPlaces As Integer) As Boolean
        Return (General.EquivalentTo(_x, x, decimalPlaces) AndAlso
            General.EquivalentTo(_y, y, decimalPlaces))
    End Function
    Public Function EquivalentXZTo(ByVal p As Vector3f, ByVal decimalPlaces As Integer) As Boolean
        Return EquivalentXZTo(p._x, p._z, decimalPlaces)
    End Function
    Public Function EquivalentXZTo(ByVal x As Single, ByVal z As Single, ByVal decimalPlaces As Integer) As Boolean
        Return (General.EquivalentTo(_x, x, decimalPlaces) AndAlso
            General.EquivalentTo(_z, z, decimalPlaces))
    End Function
    Public Function EquivalentYZTo(ByVal p As Vector3f, ByVal decimalPlaces As Integer) As Boolean
        Return EquivalentYZTo(p._y, p._z, decimalPlaces)
    End Function
    Public Function EquivalentYZTo(ByVal y As Single, ByVal z As Single, ByVal decimalPlaces As Integer) As Boolean
        Return (General.EquivalentTo(_y, y, decimalPlaces) AndAlso
            General.EquivalentTo(_z, z, decimalPlaces))
    End Function
    ''' <summary>
    ''' Math.Round on a Double rounds halves to even, so at zero places 2.5 becomes 2 and 3.5
    ''' becomes 4. A decimalPlaces outside 0 to 15 throws ArgumentOutOfRangeException. The fields
    ''' are written directly, so the unsaved flag is not raised.
    ''' </summary>
    Public Sub Round(ByVal decimalPlaces As Integer)
        _x = CSng(Math.Round(_x, decimalPlaces))
        _y = CSng(Math.Round(_y, decimalPlaces))
        _z = CSng(Math.Round(_z, decimalPlaces))
    End Sub
    Public Sub Range(ByVal minimum As Single, ByVal maximum As Single)
        ' Clamps each component on its own into [minimum, maximum], so Range(0, 10) turns (-3, 5,
        ' 12) into (0, 5, 10). If minimum is greater than maximum, every component becomes
        ' minimum. The fields are written directly, so the unsaved flag is not raised.
        _x = Math.Max(minimum, Math.Min(_x, maximum))
        _y = Math.Max(minimum, Math.Min(_y, maximum))
        _z = Math.Max(minimum, Math.Min(_z, maximum))
    End Sub
    Public Function Normalize() As Vector3f
        Dim m As Single = Length()
        ' A zero-length vector is divided by a tiny nonzero value instead of zero, which gives
        ' (0,0,0) rather than NaN. The result is a new point with key -1; it does not take this
        ' point's key.
        If m = 0 Then m = 1.0E-25F
        Return New Vector3f(_x / m, _y / m, _z / m)
    End Function
    ''' <summary>
    ''' theta is the azimuth in the XY plane and alpha the elevation above it, both in radians.
    ''' theta starts as atan(|y|/|x|) and is shifted into the right quadrant, so it lies from -π/2
    ''' up to but not including 3π/2: (1,-1) gives -π/4 and (-1,-1) gives π + π/4. alpha is
    ''' asin(|z|/length) with the sign of z; a zero vector makes this 0/0, so alpha becomes NaN.
    ''' </summary>
    Public Sub GetRotationAngles(ByRef theta As Single, ByRef alpha As Single)
        Dim magnitude As Single = CSng(Math.Sqrt(Math.Pow(_x, 2) + Math.Pow(_y, 2) + Math.Pow(_z, 2)))
        If _x <> 0 Then
            theta = CSng(Math.Atan(Math.Abs(_y) / Math.Abs(_x)))
        ElseIf _x = 0 And _y <> 0 Then
            theta = CSng(Math.PI / 2)
        ElseIf _x = 0 And _y = 0 Then
            theta = 0
        End If
        If _x >= 0 And _y < 0 Then
            theta = -theta
        ElseIf _x < 0 And _y <= 0 Then
            theta = CSng(Math.PI) + theta
        ElseIf _x <= 0 And _y > 0 Then
            theta = CSng(Math.PI) - theta
        End If
        alpha = CSng(Math.Asin(Math.Abs(_z) / magnitude))
        If _z < 0 Then
            alpha = -alpha
        End If
    End Sub
    Public Function GetRotationAngleXY() As Single
        Dim theta As Single
        ' Uses the same quadrant logic as GetRotationAngles, without the elevation: (0,0) gives 0,
        ' (0,2) gives π/2, (0,-2) gives -π/2 and (-2,0) gives π.
        If _x <> 0 Then
            theta = CSng(Math.Atan(Math.Abs(_y) / Math.Abs(_x)))
        ElseIf _x = 0 And _y <> 0 Then
            theta = CSng(Math.PI / 2)
        ElseIf _x = 0 And _y = 0 Then
            theta = 0.0F
        End If
        If (_x >= 0 And _y < 0) Then
            theta = -theta
        ElseIf (_x < 0 And _y <= 0) Then
            theta = CSng(Math.PI + theta)
        ElseIf (_x <= 0 And _y > 0) Then
            theta = CSng(Math.PI - theta)
        End If
        Return theta
    End Function
    Public Overloads Function DistanceTo(ByVal x As Single, ByVal y As Single, ByVal z As Single) As Single
        Return CSng(Math.Sqrt(DistanceSqTo(x, y, z)))
    End Function
    Public Overloads Function DistanceSqTo(ByVal x As Single, ByVal y As Single, ByVal z As Single) As Single
        ' The squared distance skips the square root but keeps the same ordering, which suits
        ' nearest-point comparisons. From (0,0,0) to (1,2,2) it is 9, and DistanceTo is 3.
        Return (x - _x) * (x - _x) + (y - _y) * (y - _y) + (z - _z) * (z - _z)
    End Function
    Public Overloads Function DistanceTo(ByVal p As Vector3f) As Single
        Return DistanceTo(p._x, p._y, p._z)
    End Function
    Public Overloads Function DistanceSqTo(ByVal p As Vector3f) As Single
        Return DistanceSqTo(p._x, p._y, p._z)
    End Function
    ''' <summary>
    ''' The planar variants each drop one axis: XY ignores Z, XZ ignores Y and YZ ignores X.
    ''' </summary>
    Public Overloads Function DistanceXYTo(ByVal x As Single, ByVal y As Single) As Single
        Return CSng(Math.Sqrt(DistanceXYSqTo(x, y)))
    End Function
    Public Overloads Function DistanceXYSqTo(ByVal x As Single, ByVal y As Single) As Single
        Return (x - _x) * (x - _x) + (y - _y) * (y - _y)
    End Function
    Public Overloads Function DistanceXYTo(ByVal p As Vector3f) As Single
        Return DistanceXYTo(p._x, p._y)
    End Function
    Public Overloads Function DistanceXYSqTo(ByVal p As Vector3f) As Single
        Return DistanceXYSqTo(p._x, p._y)
    End Function
    Public Overloads Function DistanceXZTo(ByVal x As Single, ByVal z As Single) As Single
        Return CSng(Math.Sqrt(DistanceXZSqTo(x, z)))
    End Function
    Public Overloads Function DistanceXZSqTo(ByVal x As Single, ByVal z As Single) As Single
        Return (x - _x) * (x - _x) + (z - _z) * (z - _z)
    End Function
    Public Overloads Function DistanceXZTo(ByVal p As Vector3f) As Single
        Return DistanceXZTo(p._x, p._z)
    End Function
    Public Overloads Function DistanceXZSqTo(ByVal p As Vector3f) As Single
        Return DistanceXZSqTo(p._x, p._z)
    End Function
    Public Overloads Function DistanceYZTo(ByVal y As Single, ByVal z As Single) As Single
        Return CSng(Math.Sqrt(DistanceYZSqTo(y, z)))
    End Function
    Public Overloads Function DistanceYZSqTo(ByVal y As Single, ByVal z As Single) As Single
        Return (y - _y) * (y - _y) + (z - _z) * (z - _z)
    End Function
    Public Overloads Function DistanceYZTo(ByVal p As Vector3f) As Single
        Return DistanceYZTo(p._y, p._z)
    End Function
    Public Overloads Function DistanceYZSqTo(ByVal p As Vector3f) As Single
        Return DistanceYZSqTo(p._y, p._z)
    End Function

    '------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------
    '- Calculations ------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------
    '------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------
    Public Overloads Function Cross(ByVal p As Vector3f) As Vector3f
        Return Cross(p._x, p._y, p._z)
    End Function
    Public Overloads Function Cross(ByVal x As Single, ByVal y As Single, ByVal z As Single) As Vector3f
        ' The components follow the determinant expansion of this × (x,y,z). (1,0,0) × (0,1,0)
        ' gives (0,0,1), and swapping the operands flips the sign. The result carries key -1.
        Return New Vector3f(_y * z - _z * y, -_x * z + _z * x, _x * y - _y * x)
    End Function

    '------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------
    '- Calculations ------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------
    '------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------
    Public Overloads Function Dot(ByVal p As Vector3f) As Single
        Return Dot(p._x, p._y, p._z)
    End Function
    Public Overloads Function Dot(ByVal x As Single, ByVal y As Single, ByVal z As Single) As Single
        ' Sum of the component products, which is zero for perpendicular vectors: (1,0,0)·(0,5,0)
        ' = 0.
        Return _x * x + _y * y + _z * z
    End Function

    '-- Relational Operators ------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------
    Public Shared Operator =(ByVal l As Vector3f, ByVal r As Vector3f) As Boolean
        ' The same reference, including two Nothings, is equal, and a single Nothing is unequal.
        ' Otherwise, equality means CompareTo returns 0, which is an exact coordinate match that
        ' ignores the key, id and selection.
        If (l Is r) Then
            Return True
        End If

        If l Is Nothing OrElse r Is Nothing Then Return False
        Return l.CompareTo(r) = 0
    End Operator
    Public Shared Operator <>(ByVal val1 As Vector3f, ByVal val2 As Vector3f) As Boolean
        Return Not (val1 = val2)
    End Operator
    Public Shared Operator >(ByVal l As Vector3f, ByVal r As Vector3f) As Boolean
        ' Nothing ranks below every instance: a Nothing right operand makes l greater, and a
        ' Nothing left operand makes l smaller. The same-reference check comes first, so Nothing
        ' compared with Nothing is neither greater nor smaller.
        If (l Is r) Then return false
        If (r Is Nothing) Then return true
        If (l Is Nothing) Then Return false
        Return l.CompareTo(r) > 0
    End Operator
    Public Shared Operator <(ByVal l As Vector3f, ByVal r As Vector3f) As Boolean
        If (l Is r) Then return false
        If (r Is Nothing) Then Return false
        If (l Is Nothing) Then return true
        Return l.CompareTo(r) < 0
    End Operator
    Public Shared Operator >=(ByVal l As Vector3f, ByVal r As Vector3f) As Boolean
        ' For >= and <=, two Nothings count as equal through the reference check. A Nothing right
        ' operand makes >= true and <= false.
        If (l Is r) Then return true
        If (r Is Nothing) Then return true
        If (l Is Nothing) Then return false
        Return l.CompareTo(r) >= 0
    End Operator
    Public Shared Operator <=(ByVal l As Vector3f, ByVal r As Vector3f) As Boolean
        If (l Is r) Then return true
        If (r Is Nothing) Then return false
        If (l Is Nothing) Then Return true
        Return l.CompareTo(r) <= 0
    End Operator

    '------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------
    '-- Arithmetic Operators ------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------
    '------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------
    Public Shared Operator +(ByVal l As Vector3f, ByVal r As Vector3f) As Vector3f
        ' The result takes the left operand's key, so a + b keeps a's key; the id and selection
        ' are not carried over. Neither operand may be Nothing.
        Return New Vector3f(l.Key, l._x + r._x, l._y + r._y, l._z + r._z)
    End Operator
    Public Shared Operator -(ByVal l As Vector3f, ByVal r As Vector3f) As Vector3f
        Return New Vector3f(l.Key, l._x - r._x, l._y - r._y, l._z - r._z)
    End Operator
    Public Shared Operator *(ByVal l As Vector3f, ByVal r As Single) As Vector3f
        ' Scaling keeps the vector's key, so (1,2,3) * 2 gives (2,4,6).
        Return New Vector3f(l.Key, l._x * r, l._y * r, l._z * r)
    End Operator
    Public Shared Operator *(ByVal r As Single, ByVal l As Vector3f) As Vector3f
        Return New Vector3f(l.Key, l._x * r, l._y * r, l._z * r)
    End Operator
    Public Shared Operator /(ByVal l As Vector3f, ByVal r As Single) As Vector3f
        ' Dividing by 0 follows Single rules and gives infinities or NaN instead of throwing.
        Return New Vector3f(l.Key, l._x / r, l._y / r, l._z / r)
    End Operator
    Public Shared Operator -(ByVal p As Vector3f) As Vector3f
        Return New Vector3f(p.Key, -p._x, -p._y, -p.Z)
    End Operator
    Public Sub IncreaseBy(ByVal v As Vector3f)
        ' The in-place forms go through the X, Y and Z properties, so any actual change marks the
        ' point unsaved, unlike SetValues.
        X += v._x : Y += v._y : Z += v._z
    End Sub
    Public Sub IncreaseBy(ByVal x As Single, ByVal y As Single, ByVal z As Single)
        Me.X += x : Me.Y += y : Me.Z += z
    End Sub
    Public Sub DecreaseBy(ByVal v As Vector3f)
        X -= v.X : Y -= v.Y : Z -= v.Z
    End Sub
    Public Sub DecreaseBy(ByVal x As Single, ByVal y As Single, ByVal z As Single)
        Me.X -= x : Me.Y -= y : Me.Z -= z
    End Sub
    Public Sub MultiplyBy(ByVal v As Single)
        X *= v : Y *= v : Z *= v
    End Sub
    Public Sub DivideBy(ByVal v As Single)
        ' DivideBy(0) gives infinities or NaN under Single division rather than throwing.
        X /= v : Y /= v : Z /= v
    End Sub
    Public Sub Negate()
        X = -X : Y = -Y : Z = -Z
    End Sub
    Public Sub ScaleBy(ByVal scale As Vector3f)
        X *= scale.X
        Y *= scale.Y
        Z *= scale.Z
    End Sub
    Public Sub ScaleBy(ByVal scaleX As Single, ByVal scaleY As Single, ByVal scaleZ As Single)
        X *= scaleX
        Y *= scaleY
        Z *= scaleZ
    End Sub
    Public Sub ScaleBy(ByVal scale As Vector3f, ByVal scaleOrigin As Vector3f)
        ' Scales about scaleOrigin instead of the coordinate origin: with origin (1,1,1) and scale
        ' (2,2,2), the point (2,3,1) moves to (3,5,1).
        X = scaleOrigin.X + (X - scaleOrigin.X) * scale.X
        Y = scaleOrigin.Y + (Y - scaleOrigin.Y) * scale.Y
        Z = scaleOrigin.Z + (Z - scaleOrigin.Z) * scale.Z
    End Sub
    Public Sub ScaleBy(ByVal scaleX As Single, ByVal scaleY As Single, ByVal scaleZ As Single, ByVal scaleOrigin As Vector3f)
        X = scaleOrigin.X + (X - scaleOrigin.X) * scaleX
        Y = scaleOrigin.Y + (Y - scaleOrigin.Y) * scaleY
        Z = scaleOrigin.Z + (Z - scaleOrigin.Z) * scaleZ
    End Sub
    Public Function AreaXY(ByVal p1 As Vector3f, ByVal p2 As Vector3f) As Single
        ' Signed area of the XY triangle (this, p1, p2) by the shoelace formula, positive when the
        ' vertices run counterclockwise. (0,0), (1,0), (1,1) gives 0.5, and swapping p1 and p2
        ' gives -0.5.
        Return (_x * p1._y - p1._x * _y + (p1._x * p2._y - p2._x * p1._y) + (p2._x * _y - _x * p2._y)) / 2
    End Function
    Public Sub Rotate(ByVal axis As Vector3f, ByVal angle As Single)
        Rotate(axis.X, axis.Y, axis.Z, angle)
    End Sub
    Public Sub Rotate(ByVal origin As Vector2f, ByVal axis As Vector3f, ByVal angle As Single)
        Rotate(origin.X, origin.Y, axis.X, axis.Y, axis.Z, angle)
    End Sub
    Public Sub Rotate(ByVal axisX As Single, ByVal axisY As Single, ByVal axisZ As Single, ByVal angle As Single)
        ' Calls the shared Geometry.Rotate with origin (0, 0), passing the current fields both as
        ' the input and as the result arguments.
        SYMENIA.SYMENIAUtilities.Geometry.Rotate(_x, _y, _z, 0, 0, axisX, axisY, axisZ, angle, _x, _y, _z)
    End Sub
    Public Sub Rotate(ByVal originX As Single, ByVal originY As Single, ByVal axisX As Single, ByVal axisY As Single, ByVal axisZ As Single, ByVal angle As Single)
        SYMENIA.SYMENIAUtilities.Geometry.Rotate(_x, _y, _z, originX, originY, axisX, axisY, axisZ, angle, _x, _y, _z)
    End Sub
    Public Sub RotateZ(ByVal origin As Vector2f, ByVal angle As Single)
        RotateZ(origin.X, origin.Y, angle)
    End Sub
    Public Sub RotateZ(ByVal angle As Single)
        ' Only _x and _y are passed as result arguments, so Z is untouched; RotateY and RotateX
        ' likewise pass only their two axes as results.
        SYMENIA.SYMENIAUtilities.Geometry.RotateZ(_x, _y, 0, 0, angle, _x, _y)
    End Sub
    Public Sub RotateZ(ByVal originX As Single, ByVal originY As Single, ByVal angle As Single)
        SYMENIA.SYMENIAUtilities.Geometry.RotateZ(_x, _y, originX, originY, angle, _x, _y)
    End Sub
    Public Sub RotateY(ByVal originX As Single, ByVal originZ As Single, ByVal angle As Single)
        SYMENIA.SYMENIAUtilities.Geometry.RotateY(_x, _z, originX, originZ, angle, _x, _z)
    End Sub
    Public Sub RotateX(ByVal originY As Single, ByVal originZ As Single, ByVal angle As Single)
        SYMENIA.SYMENIAUtilities.Geometry.RotateX(_y, _z, originY, originZ, angle, _y, _z)
    End Sub
    Public Overloads Sub SetValues(ByVal x As Single, ByVal y As Single, ByVal z As Single)
        ' Writes the fields directly, so unlike the X, Y and Z setters it does not mark the point
        ' unsaved.
        _x = x : _y = y : _z = z
    End Sub
    Public Overloads Sub SetValues(ByVal other As Vector3f)
        SetValues(other.X, other.Y, other.Z)
    End Sub
    Public Function TestVertex(ByVal p1 As Vector3f, ByVal p2 As Vector3f, ByVal isClockwisePolygon As Boolean) As VERTEXTYPE
        ' area is twice the signed XY area of (this, p1, p2), and its sign is read against the
        ' polygon's winding. For this (0,0), p1 (1,0) and p2 (1,1) it is +1, which gives CONVEX
        ' for a counterclockwise polygon and CONCAVE for a clockwise one. A zero area, from
        ' collinear points, gives NEITHER.
        Dim area As Single = 0
        area += _x * p1._y - p1._x * _y
        area += p1._x * p2._y - p2._x * p1._y
        area += p2._x * _y - _x * p2._y
        If area < 0 Then
            If isClockwisePolygon Then
                Return VERTEXTYPE.CONVEX
            Else
                Return VERTEXTYPE.CONCAVE
            End If
        ElseIf area > 0 Then
            If isClockwisePolygon Then
                Return VERTEXTYPE.CONCAVE
            Else
                Return VERTEXTYPE.CONVEX
            End If
        Else
            Return VERTEXTYPE.NEITHER
        End If
    End Function


    '------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------
    '- Triangle Functions ------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------
    '------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------
    ' Get the area as if it were on a planar surface
    Public Function GetAreaXYOfTriangle(ByVal p1 As Vector3f, ByVal p2 As Vector3f) As Single
        ' Gives the same signed shoelace value as AreaXY; the sign depends on the vertex order, so
        ' for a size take the absolute value.
        Return (_x * p1._y - p1._x * _y + (p1._x * p2._y - p2._x * p1._y) + (p2._x * _y - _x * p2._y)) / 2
    End Function
    'Gen Area
    Public Function GetAreaOfTriangle(ByVal p1 As Vector3f, ByVal p2 As Vector3f) As Single
        ' Half the length of (p1 - this) × (p2 - this), computed in Double. The result is never
        ' negative and is measured in 3D: (0,0,0), (2,0,0), (0,2,0) gives 2, and so does the same
        ' triangle tilted out of the XY plane.
        Dim ax As Double = p1._x - _x
        Dim ay As Double = p1._y - _y
        Dim az As Double = p1._z - _z
        Dim bx As Double = p2._x - _x
        Dim by As Double = p2._y - _y
        Dim bz As Double = p2._z - _z
        Dim cx As Double = ay * bz - az * by
        Dim cy As Double = -ax * bz + az * bx
        Dim cz As Double = ax * by - ay * bx
        Return CSng(Math.Sqrt(cx * cx + cy * cy + cz * cz) / 2)
    End Function
    Public Function GetCentroidOfTriangle(ByVal p1 As Vector3f, ByVal p2 As Vector3f) As Vector3f
        ' Mean of the three vertices; the result carries key -1.
        Return New Vector3f((_x + p1._x + p2._x) / 3, (_y + p1._y + p2._y) / 3, (_z + p1._z + p2._z) / 3)
    End Function
    Public Function GetNormalForTriangle(ByVal p1 As Vector3f, ByVal p2 As Vector3f) As Vector3f
        ' The order (p1 - this) × (p2 - this) fixes the direction: (0,0,0), (1,0,0), (0,1,0) gives
        ' (0, 0, 1). A degenerate triangle gives (0, 0, 0) through Normalize.
        Dim c As Vector3f = p2 - Me
        Dim a As Vector3f = p1 - Me
        Return (a.Cross(c)).Normalize()
    End Function
    'Gen Vertical
    Public Function GetZValueFromRectangle(ByVal q As Vector2f, ByVal p1 As Vector3f, ByVal p2 As Vector3f, ByVal p3 As Vector3f) As Single
        ' Bilinear interpolation over an axis-aligned rectangle with corners this (x0,y0), p1
        ' (x1,y0), p2 (x1,y1) and p3 (x0,y1). Each corner's z is weighted by the area of the
        ' sub-rectangle between q and the opposite corner, then divided by the whole area. On the
        ' unit square, q at (0.5,0.5) gives every weight 0.25, so the result is the mean of the
        ' four z values. A rectangle with zero width or height makes total 0, and the division
        ' yields infinity or NaN.
        Dim total As Single = Math.Abs((p1._x - _x) * (p3._y - _y))
        Dim val1 As Single = Math.Abs((p1._x - q.X) * (p2._y - q.Y))
        Dim val2 As Single = Math.Abs((q.X - _x) * (p3._y - q.Y))
        Dim val3 As Single = Math.Abs((q.X - _x) * (q.Y - _y))
        Dim val4 As Single = Math.Abs((p1._x - q.X) * (q.Y - p1._y))
        Return (_z * val1 + p1._z * val2 + p2._z * val3 + p3._z * val4) / total
    End Function
    'Gen Vertical
    Public Function GetZValueFromTriangle(ByVal p1 As Vector3f, ByVal p2 As Vector3f, ByVal x As Single, ByVal y As Single) As Single
        Dim zValue As Single
        Dim A As Single = 0
        Dim B As Single = 0
        Dim c As Single = 0
        Dim d As Single = 0
        ' Solves A x + B y + C z + D = 0 for z at (x, y), and a vertical plane with C = 0 yields
        ' 0. For vertices (0,0,1), (1,0,1) and (0,1,1) the coefficients are A = B = 0, C = 1 and D
        ' = -1, so z = 1 everywhere.
        CalculatePlaneEquationFromTriangle(p1, p2, A, B, c, d)
        If c <> 0 Then
            zValue = -1 * (d + (A * x) + (B * y)) / c
        Else
            zValue = 0
        End If
        Return zValue
    End Function
    'Gen Plane
    Public Sub CalculatePlaneEquationFromTriangle(ByVal p1 As Vector3f, ByVal p2 As Vector3f, ByRef A As Single, ByRef B As Single, ByRef C As Single, ByRef D As Single)
        SYMENIA.SYMENIAUtilities.Geometry.CalculatePlaneEquation(X, Y, Z, p1.X, p1.Y, p1.Z, p2.X, p2.Y, p2.Z, A, B, C, D)
        ' A, B and C are the determinant expansions of the normal to the plane through this, p1
        ' and p2, and D places the plane through the three points; these assignments set the
        ' values returned through the ByRef arguments. (0,0,0), (1,0,0), (0,1,0) give A = 0, B =
        ' 0, C = 1 and D = 0, which is the plane z = 0. Collinear points make all four
        ' coefficients 0.
        A = _y * (p1._z - p2._z) + p1._y * (p2._z - _z) + p2._y * (_z - p1._z)
        B = _z * (p1._x - p2._x) + p1._z * (p2._x - _x) + p2._z * (_x - p1._x)
        C = _x * (p1._y - p2._y) + p1._x * (p2._y - _y) + p2._x * (_y - p1._y)
        D = -(_x * (p1._y * p2._z - p2._y * p1._z) + p1._x * (p2._y * _z - _y * p2._z) + p2._x * (_y * p1._z - p1._y * _z))
    End Sub
    'Gen Intersection
    Public Function PointLineIntersection(ByVal p0 As Vector3f, ByVal p1 As Vector3f, ByRef ip As Vector3f) As Single
        ' Returns the distance from this point to the segment p0-p1 and puts the nearest point in
        ' ip. u is the projection parameter along the segment, and the branches below clamp it to
        ' [0, 1]. For this (1,1,0), p0 (0,0,0) and p1 (2,0,0): d = 2, u = 2/4 = 0.5, ip = (1,0,0),
        ' and the result is 1.
        Dim d As Single = p0.DistanceTo(p1)
        ' A segment shorter than 1E-8 is treated as the single point p1.
        If d < 0.00000001 Then
            ' ip is set to the p1 object itself, not a copy, so later changes through ip also
            ' change p1; the clamp to p0 below does the same with p0.
            ip = p1
            Return DistanceTo(p1)
        End If
        Dim u As Single = CType(Me - p0, Vector3f).Dot(p1 - p0)
        u /= (d * d)

        If u < 0 Then
            'intersection point p0
            ip = p0
            Return DistanceTo(p0)
        ElseIf u > 1 Then
            'intersection point p1
            ip = p1
            Return DistanceTo(p1)
        Else
            'intersection point p0+u(p1-p0)
            ip = p0 + u * (p1 - p0)
            ' The interpolated ip is a new point carrying p0's key, because + keeps the key of its
            ' left operand.
            Return DistanceTo(ip)
        End If
    End Function
    'Gen Intersection
    Public Function PointLineIntersectionXY(ByVal p0 As Vector3f, ByVal p1 As Vector3f, ByRef ip As Vector3f) As Single
        ' XY-only form of PointLineIntersection: u and the distances ignore Z, but ip still gets a
        ' Z interpolated along the segment.
        Dim d As Single = p0.DistanceXYTo(p1)
        If d < 0.00000001 Then
            ip = p1
            Return DistanceXYTo(p1)
        End If
        Dim u As Single = (_x - p0._x) * (p1._x - p0._x) + (_y - p0._y) * (p1._y - p0._y)
        u /= (d * d)

        If u < 0 Then
            'intersection point p0
            ip = p0
            Return DistanceXYTo(p0)
        ElseIf u > 1 Then
            'intersection point p1
            ip = p1
            Return DistanceXYTo(p1)
        Else
            'intersection point p0+u(p1-p0)
            ip = p0 + u * (p1 - p0)
            Return DistanceXYTo(ip)
        End If
    End Function

    'Gen Plane
    Public Sub CalculatePlaneEquationFromAngles(ByVal alphaX As Single, ByVal alphaY As Single, ByRef A As Single, ByRef B As Single, ByRef C As Single, ByRef D As Single)
        Dim p1, p2 As Vector3f
        p1 = New Vector3f : p2 = New Vector3f
        ' Builds two helper points where lines from this point reach z = 0, one sloped at alphaX
        ' in the XZ plane and one at alphaY in the YZ plane (in radians, through Math.Tan), then
        ' fits the plane through all three. A zero angle uses a point 10 units back at the same
        ' height instead. For this (0,0,1) and alphaX = π/4, p1 lands at (-1,0,0). If this point's
        ' Z is already 0 and an angle is nonzero, that helper point coincides with this point and
        ' all four coefficients come out 0.
        If alphaX = 0 Then
            p1._x = _x - 10 : p1._y = _y : p1._z = _z
        Else
            p1._x = _x - CSng(Math.Abs(_z - 0) / Math.Tan(alphaX))
            p1._y = _y
            p1._z = 0
        End If
        If alphaY = 0 Then
            p2._y = _y - 10 : p2._x = _x : p2._z = _z
        Else
            p2._x = _x
            p2._y = _y - CSng(Math.Abs(_z - 0) / Math.Tan(alphaY))
            p2._z = 0
        End If
        CalculatePlaneEquationFromTriangle(p1, p2, A, B, C, D)
    End Sub

    Public Function IsKeyValid() As Boolean
        ' True for any key other than -1, including 0 and other negative values.
        Return _key <> INVALID_KEY
    End Function
    'Boolean value used to determine if object should be saved to Database or not
    Public Overridable Function NeedsSaving() As Boolean
        Return _notSaved
    End Function
    Public Overridable Sub MarkAsSaved()
        ' Only a changing Key, XMLKey, X, Y or Z setter raises the flag again after this.
        _notSaved = False
    End Sub
    Public Overrides Function Equals(ByVal obj As Object) As Boolean
        Dim other As Vector3f = TryCast(obj, Vector3f)
        ' Exact coordinate equality that ignores the key, id and selection, matching CompareTo
        ' returning 0. An argument that is Nothing or not a Vector3f gives False.
        Return If(other IsNot Nothing, (_x = other._x) AndAlso (_y = other._y) AndAlso (_z = other._z), False)
    End Function
    Public Overrides Function GetHashCode() As Integer
        ' Adds the three component hashes as Long so the sum cannot overflow, then keeps the low
        ' 31 bits so that CInt always receives a non-negative value in range.
        Return CInt(CLng(_x.GetHashCode) + CLng(_y.GetHashCode) + _z.GetHashCode And &H7FFFFFFFL)
    End Function
    Public Overridable Sub MemberCopy(ByVal obj As Object)
        ' Copying onto itself is skipped, and obj must be a Vector3f because CType fails on any
        ' other type. The unsaved flag is not copied, so the target keeps its own.
        If Not ReferenceEquals(Me, obj) Then
            With CType(obj, Vector3f)
                _id = ._id
                _key = ._key
                _x = ._x
                _y = ._y
                _z = ._z
                _selected = ._selected
            End With
        End If
    End Sub
    'No validation required
    Public Overridable Sub Validate()
    End Sub
End Class
End Namespace
