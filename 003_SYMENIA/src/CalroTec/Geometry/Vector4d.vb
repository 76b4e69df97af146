' A four-component double-precision point that also serves as a quaternion, with X, Y, Z as the
' vector part and W as the scalar part. It serializes to XML under the element name Point, with X,
' Y, Z, W and Key as attributes. Property setters for Key, X, Y, Z and W set the unsaved flag only
' when a value really changes. Constructors, Round, Range and MemberCopy write the fields directly
' and leave the flag alone. Equality and the ordering operators go through CompareTo. Arithmetic
' operators build new points that keep the left operand's Key, while IncreaseBy, MultiplyBy and
' the like change the point in place.
Namespace CalroTec.Geometry
  <Serializable(), Xml.Serialization.XmlRoot("Point")>
  Public Class Vector4d
    Implements ICloneable, IComparable(Of Vector4d), AcceptsVisitors

#Region "Constructors"

    ''' <summary>
    ''' Starts True, so every new point, including clones and copies, reports NeedsSaving until
    ''' MarkAsSaved is called.
    ''' </summary>
    Dim _notSaved As Boolean = True
#End Region

#Region "Data Members"
    ''' <summary>
    ''' Ignored by XML serialization and copied only by MemberCopy; changing it never marks the
    ''' point unsaved.
    ''' </summary>
    Dim _id As Integer = 0
    Const INVALID_KEY As Integer = -1
    ''' <summary>
    ''' Starts at INVALID_KEY (-1), which IsKeyValid tests and which XMLKey writes out as a missing
    ''' attribute.
    ''' </summary>
    Dim _key As Integer = INVALID_KEY
    Dim _x As Double = 0.0
    Dim _y As Double = 0.0
    Dim _z As Double = 0.0
    Dim _w As Double = 0.0
    Dim _selected As Boolean = False
#End Region

#Region "Constructors"

    ''' <summary>
    ''' Creating a 0 point
    ''' </summary>
    Public Sub New()
    End Sub

    ''' <summary>
    ''' Make sure all coordinates are initialized to zero
    ''' </summary>
    Public Sub New(ByVal key As Integer)
      _key = key
    End Sub

    Public Sub New(ByVal x As Double,
                   ByVal y As Double,
                   ByVal z As Double,
                   ByVal w As Double)
      _x = x
      _y = y
      _z = z
      _w = w
    End Sub

    Public Sub New(ByVal key As Integer,
                   ByVal x As Double,
                   ByVal y As Double,
                   ByVal z As Double,
                   ByVal w As Double)
      _key = key
      _x = x
      _y = y
      _z = z
      _w = w
    End Sub

    ''' <summary>
    ''' Any array whose length is not four throws InvalidDataException; a three-element array, for
    ''' example, reports p{3}. Elements are read in X, Y, Z, W order.
    ''' </summary>
    Public Sub New(ByVal p() As Double)
      If p.Length <> 4 Then
        Throw New System.IO.InvalidDataException("Array p{" & p.Length & "} must contain exactly four elements")
      End If
      _x = p(0)
      _y = p(1)
      _z = p(2)
      _w = p(3)
    End Sub

    Public Sub New(ByVal key As Integer, ByVal p() As Double)
      If p.Length <> 4 Then
        Throw New System.IO.InvalidDataException("Array p{" & p.Length & "} must contain exactly four elements")
      End If
      _key = key
      _x = p(0)
      _y = p(1)
      _z = p(2)
      _w = p(3)
    End Sub

    ''' <summary>
    ''' W stays 0.0, so a Vector3d (x, y, z) becomes (x, y, z, 0).
    ''' </summary>
    Public Sub New(ByVal p As Vector3d)
      _x = p.X
      _y = p.Y
      _z = p.Z
    End Sub

    Public Sub New(ByVal key As Integer, ByVal p As Vector3d)
      _key = key
      _x = p.X
      _y = p.Y
      _z = p.Z
    End Sub

    ''' <summary>
    ''' To be used on quaternions only!
    ''' </summary>
    Public Sub New(ByVal axis As Vector3d, ByVal angle As Double)
      ' Builds the unit quaternion (axis·sin(θ/2), cos(θ/2)) from an angle in radians. For
      ' example, axis (0,0,2) with angle π/2 normalizes to (0,0,1) and gives (0, 0, 0.7071,
      ' 0.7071).
      Dim sa As Double = Math.Sin(angle / 2.0)
      Dim ca As Double = Math.Cos(angle / 2.0)
      Dim normAxis As Vector3d = axis.Normalize
      _x = normAxis.X * sa
      _y = normAxis.Y * sa
      _z = normAxis.Z * sa
      _w = ca
    End Sub

    Public Sub New(ByVal p As Vector4d)
      ' MemberCopy brings across ID, Key, coordinates and Selected, but _notSaved keeps its True
      ' default, so the copy needs saving.
      MemberCopy(p)
    End Sub
    Public Sub New(ByVal key As Integer, ByVal p As Vector4d)
      MemberCopy(p)
      ' Key is assigned after MemberCopy so the given key overrides the copied one; swapping these
      ' two lines would lose it.
      _key = key
    End Sub
    Public Sub New(ByVal p As SIMPLE_4D_POINT_D)
      _x = p.X
      _y = p.Y
      _z = p.Z
      _w = p.W
    End Sub

    Public Sub New(ByVal key As Integer, ByVal p As SIMPLE_4D_POINT_D)
      _key = key
      _x = p.X
      _y = p.Y
      _z = p.Z
      _w = p.W
    End Sub

    Public Overrides Function ToString() As String
      ' Gives three decimal places: (1, 2.5, 0, 1) becomes "1.000, 2.500, 0.000, 1.000". The
      ' number format follows the current culture.
      Return ToString("F3")
    End Function

    Public Overloads Function ToString(ByVal format As String) As String
      Return _x.ToString(format) & ", " & _y.ToString(format) & ", " & _z.ToString(format) & ", " & _w.ToString(format)
    End Function

#End Region

    Public Function ToSimple4DPointD() As SIMPLE_4D_POINT_D
      Return New SIMPLE_4D_POINT_D(Me)
    End Function

    Public Function ToVector3d() As Vector3d
      Return New Vector3d(_x, _y, _z)
    End Function

    Public Function ToVector4f() As Vector4f
      ' CSng narrows each component to single precision, so digits beyond about seven significant
      ' figures are lost.
      Return New Vector4f(CSng(_x), CSng(_y), CSng(_z), CSng(_w))
    End Function

    Public Function ToManagedVec4d() As ManagedGeometry.Vec4d
      Return New ManagedGeometry.Vec4d(X, Y, Z, W)
    End Function

#Region "Properties"
    Public Function FromHomogeneous() As Vector3d
      ' Divides X, Y and Z by W: (2, 4, 6, 2) gives (1, 2, 3). With W = 0, double division gives
      ' infinities or NaN rather than an exception.
      Return New Vector3d(_x / _w, _y / _w, _z / _w)
    End Function

    Public Function Flatten() As Double()
      ' Builds a new array on each call, so changing it does not alter the point.
      Return {_x, _y, _z, _w}
    End Function

    <Xml.Serialization.XmlIgnore()>
    Public Property ID As Integer
      Get
        Return _id
      End Get
      Set(ByVal Value As Integer)
        ' Unlike Key and the coordinates, changing ID does not mark the point unsaved.
        If _id <> Value Then _id = Value
      End Set
    End Property
    <Xml.Serialization.XmlIgnore()>
    Public Property Key() As Integer
      Get
        Return _key
      End Get
      Set(ByVal Value As Integer)
        ' Only a real change marks the point as needing saving; assigning the same key leaves the
        ' flag as it is.
        If _key <> Value Then
          _key = Value
          _notSaved = True
        End If
      End Set
    End Property
    <Xml.Serialization.XmlAttribute(AttributeName:="Key")>
    Public Property XMLKey() As String
      Get
        ' An invalid key is returned as Nothing, so XmlSerializer omits the Key attribute.
        If _key = INVALID_KEY Then Return Nothing
        Return _key.ToString
      End Get
      Set(ByVal Value As String)
        Dim newKey As Integer = INVALID_KEY
        ' Nothing or any text that is not an integer resets the key to INVALID_KEY: "12" gives 12,
        ' while "abc" gives -1. Either branch marks the point unsaved only when the key actually
        ' changes.
        If Integer.TryParse(Value, newKey) Then
          If _key <> newKey Then
            _key = newKey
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

    <Xml.Serialization.XmlAttribute()>
    Public Property X() As Double
      Get
        Return _x
      End Get
      Set(ByVal Value As Double)
        ' Uses exact double comparison, so only a changed value sets _notSaved; Y, Z and W follow
        ' the same pattern.
        If _x <> Value Then
          _x = Value
          _notSaved = True
        End If
      End Set
    End Property
    <Xml.Serialization.XmlAttribute()>
    Public Property Y() As Double
      Get
        Return _y
      End Get
      Set(ByVal Value As Double)
        If _y <> Value Then
          _y = Value
          _notSaved = True
        End If
      End Set
    End Property
    <Xml.Serialization.XmlAttribute()>
    Public Property Z() As Double
      Get
        Return _z
      End Get
      Set(ByVal Value As Double)
        If _z <> Value Then
          _z = Value
          _notSaved = True
        End If
      End Set
    End Property
    <Xml.Serialization.XmlAttribute()>
    Public Property W() As Double
      Get
        Return _w
      End Get
      Set(ByVal Value As Double)
        If _w <> Value Then
          _w = Value
          _notSaved = True
        End If
      End Set
    End Property
    <Xml.Serialization.XmlIgnore()>
    Public Property Selected() As Boolean
      Get
        Return _selected
      End Get
      Set(ByVal Value As Boolean)
        ' Selection is not persisted and never marks the point unsaved.
        If _selected <> Value Then
          _selected = Value
        End If
      End Set
    End Property
    <Xml.Serialization.XmlIgnore()>
    Public ReadOnly Property HasValidCoordinates() As Boolean
      Get
        ' All four components must pass General.IsValidCoordinate, checked from W down to X;
        ' AndAlso stops at the first failure.
        Return General.IsValidCoordinate(_w) AndAlso
               General.IsValidCoordinate(_z) AndAlso
               General.IsValidCoordinate(_y) AndAlso
               General.IsValidCoordinate(_x)
      End Get
    End Property
#End Region

    Public Function Clone() As Object Implements ICloneable.Clone
      ' Copies through the copy constructor, so ID, Key and Selected come along and the clone
      ' starts unsaved.
      Return New Vector4d(Me)
    End Function

    Public Function CompareTo(ByVal p As Vector4d) As Integer Implements IComparable(Of Vector4d).CompareTo
      ' Orders lexicographically by X, Y, Z, W with exact equality: (1,5,0,0) sorts before
      ' (2,0,0,0) because X decides before Y is looked at. The =, <, >, <= and >= operators and
      ' Vector4dByXComparer all follow this order.
      If _x = p._x Then
        If _y = p._y Then
          If _z = p._z Then
            Return _w.CompareTo(p._w)
          End If
          Return _z.CompareTo(p._z)
        End If
        Return _y.CompareTo(p._y)
      End If
      Return _x.CompareTo(p._x)
    End Function

    Public Sub Accept(ByVal visitor As Visitor) Implements AcceptsVisitors.Accept
      visitor.Visit(Me)
    End Sub

    Public Function Values() As Double()
      Return {_x, _y, _z, _w}
    End Function

    ''' <summary>
    ''' Treats the point like a vector and returns its length
    ''' </summary>
    Public Function Length() As Double
      ' Euclidean length over all four components, W included: (1, 2, 2, 0) gives 3.
      Return Math.Sqrt(_x * _x + _y * _y + _z * _z + _w * _w)
    End Function

    Public Function EquivalentTo(ByVal p As Vector4d, ByVal decimalPlaces As Integer) As Boolean
      ' All four components must agree to decimalPlaces as judged by General.EquivalentTo; the
      ' first mismatch ends the check.
      Return (General.EquivalentTo(_x, p._x, decimalPlaces) AndAlso
              General.EquivalentTo(_y, p._y, decimalPlaces) AndAlso
              General.EquivalentTo(_z, p._z, decimalPlaces) AndAlso
              General.EquivalentTo(_w, p._w, decimalPlaces))
    End Function

    Public Sub Round(ByVal decimalPlaces As Integer)
      ' Writes the fields directly, so rounding does not mark the point unsaved. Math.Round rounds
      ' half to even, so 0.125 to two places gives 0.12.
      _x = Math.Round(_x, decimalPlaces)
      _y = Math.Round(_y, decimalPlaces)
      _z = Math.Round(_z, decimalPlaces)
      _w = Math.Round(_w, decimalPlaces)
    End Sub

    Public Sub Range(ByVal minimum As Double, ByVal maximum As Double)
      ' Clamps each component to [minimum, maximum]; for example, 7 with (0, 5) gives 5. If
      ' minimum exceeds maximum, every component ends at minimum because Max is applied last. Like
      ' Round, this bypasses the unsaved flag.
      _x = Math.Max(minimum, Math.Min(_x, maximum))
      _y = Math.Max(minimum, Math.Min(_y, maximum))
      _z = Math.Max(minimum, Math.Min(_z, maximum))
      _w = Math.Max(minimum, Math.Min(_w, maximum))
    End Sub

    Public Function Normalize() As Vector4d
      ' Divides each component by the 4D length, so (0, 3, 0, 4) becomes (0, 0.6, 0, 0.8). A zero
      ' vector is divided by the tiny substitute and stays (0,0,0,0) instead of becoming NaN. The
      ' result carries INVALID_KEY, not this point's key.
      Dim d As Double = Length()
      ' Just in case we are trying to normalize a 0 length vector
      If d = 0.0 Then d = 1.0E-25
      Return New Vector4d(Me._x / d, Me._y / d, Me._z / d, Me._w / d)
    End Function

    Public Function DistanceTo(ByVal p As Vector4d) As Double
      Return Math.Sqrt(DistanceSqTo(p))
    End Function

    Public Function DistanceSqTo(ByVal p As Vector4d) As Double
      ' Squared 4D distance; it skips the square root, which is enough when only relative
      ' distances matter.
      Return (p._x - _x) * (p._x - _x) +
             (p._y - _y) * (p._y - _y) +
             (p._z - _z) * (p._z - _z) +
             (p._w - _w) * (p._w - _w)
    End Function

    Public Function DistanceXYZTo(ByVal p As Vector4d) As Double
      Return Math.Sqrt(DistanceXYZSqTo(p))
    End Function

    Public Function DistanceXYZSqTo(ByVal p As Vector4d) As Double
      ' Ignores W: from (0,0,0,5) to (3,4,0,0) this gives 25, whereas DistanceSqTo gives 50.
      Return (p._x - _x) * (p._x - _x) +
             (p._y - _y) * (p._y - _y) +
             (p._z - _z) * (p._z - _z)
    End Function

    Public Function QuaternionPower(ByVal p As Double) As Vector4d
      ' Raises a quaternion to power p in polar form, |q|^p·(n·sin(pB), cos(pB)), where n is the
      ' unit vector part and B = acos(W/|q|). For example, (0,0,1,0) with p = 0.5 gives B = π/2
      ' and (0, 0, 0.7071, 0.7071), a quarter turn about Z.
      Dim vecLength As Double = Length()
      Dim pp As Double = Math.Pow(vecLength, p)
      Dim A As Double = Math.Sqrt(_x * _x + _y * _y + _z * _z)
      Dim B As Double = Math.Acos(_w / vecLength)
      ' A zero vector part has no axis, so the identity quaternion is returned for any power.
      If A = 0.0 Then Return New Vector4d(0.0, 0.0, 0.0, 1.0)
      Return New Vector4d(pp * (_x / A) * Math.Sin(p * B),
                          pp * (_y / A) * Math.Sin(p * B),
                          pp * (_z / A) * Math.Sin(p * B),
                          pp * Math.Cos(p * B))
    End Function

    Public Function QuaternionMultiply(ByVal p As Vector4d) As Vector4d
      ' Hamilton product Me × p, with W as the scalar part. Order matters: i × j, with (1,0,0,0)
      ' and (0,1,0,0), gives k = (0,0,1,0), while j × i gives -k.
      Return New Vector4d(_w * p._x + _x * p._w + _y * p._z - _z * p._y,
                          _w * p._y - _x * p._z + _y * p._w + _z * p._x,
                          _w * p._z + _x * p._y - _y * p._x + _z * p._w,
                          _w * p._w - _x * p._x - _y * p._y - _z * p._z)
    End Function

    Public Function QuaternionConjugate() As Vector4d
      Return New Vector4d(-_x, -_y, -_z, _w)
    End Function

    Public Function QuaternionInverse() As Vector4d
      ' Divides the conjugate by the squared norm, so for a unit quaternion the inverse equals the
      ' conjugate. A zero quaternion gives 0/0, so every component is NaN.
      Return QuaternionConjugate() / (_x * _x + _y * _y + _z * _z + _w * _w)
    End Function

    Public Function SLERP(ByVal q As Vector4d, ByVal t As Double) As Vector4d
      ' For unit quaternions, the dot product is the cosine of the angle between them. A negative
      ' value means -q is the same rotation as q, so q is negated to take the shorter arc.
      Dim cosOmega As Double = Dot(q)
      If cosOmega < 0.0 Then
        cosOmega = -cosOmega
        q = -q
      End If
      ' Equal rotations give no arc to follow, so the two are blended linearly.
      If cosOmega >= 1.0 Then Return Me * (1.0 - t) + q * t
      ' Weights Me by sin((1-t)ω) and q by sin(tω), then divides by sin ω. At t = 0 this returns
      ' Me, and at t = 1 it returns q, possibly negated. The result keeps Me's Key through the *
      ' and + operators.
      Dim omega As Double = Math.Acos(cosOmega)
      Dim vec1 As Vector4d = Me * Math.Sin((1.0 - t) * omega)
      Dim vec2 As Vector4d = q * Math.Sin(t * omega)
      Dim ret As Vector4d = vec1 + vec2
      Return ret / Math.Sin(omega)
    End Function

    ''' <summary>
    ''' Create a Quaternion which will rotate from v1 to v2
    ''' </summary>
    Public Shared Function QuaternionFromTwoVectors(ByVal v1 As Vector3d, ByVal v2 As Vector3d) As Vector4d
      Dim v1_normal As Vector3d = v1.Normalize
      Dim v2_normal As Vector3d = v2.Normalize
      Dim dotProduct As Double = v1_normal.Dot(v2_normal)
      ' For nearly opposite vectors the cross product is too short to give an axis, so a half turn
      ' about an axis perpendicular to v1 is returned.
      If dotProduct < -0.999999 Then
        Dim axis As Vector3d
        ' The helper is the world axis along v1's smallest component, which keeps the cross
        ' product well away from zero length. For example, v1 = (0,0,1) picks (1,0,0), the cross
        ' product is (0,1,0), and the result is a half turn about Y.
        If Math.Abs(v1_normal.X) <= Math.Abs(v1_normal.Y) AndAlso Math.Abs(v1_normal.X) <= Math.Abs(v1_normal.Z) Then
          axis = v1_normal.Cross(New Vector3d(1.0, 0.0, 0.0))
        ElseIf Math.Abs(v1_normal.Y) <= Math.Abs(v1_normal.Z) Then
          axis = v1_normal.Cross(New Vector3d(0.0, 1.0, 0.0))
        Else
          axis = v1_normal.Cross(New Vector3d(0.0, 0.0, 1.0))
        End If
        Return New Vector4d(axis, Math.PI)
      ElseIf dotProduct > 0.999999 Then
        ' Nearly parallel vectors need no rotation, so the identity quaternion is returned.
        Return New Vector4d(0.0, 0.0, 0.0, 1.0)
      Else
        ' The cross product gives the rotation axis and acos of the dot product gives the angle.
        ' The axis-angle constructor normalizes the axis, and Normalize rescales the result to
        ' unit length.
        Dim cross As Vector3d = v1_normal.Cross(v2_normal) ' returns a Vector3d
        Dim _Quaternion As New Vector4d(cross, Math.Acos(dotProduct)) ' returns a Vector3d's coordinates plus angle  
        Return _Quaternion.Normalize
      End If
    End Function

    Public Function Dot(ByVal p As Vector4d) As Double
      ' Includes W, so for unit quaternions the result is the cosine that SLERP relies on.
      Return Dot(p._x, p._y, p._z, p._w)
    End Function

    Public Function Dot(ByVal x As Double,
                        ByVal y As Double,
                        ByVal z As Double,
                        ByVal w As Double) As Double
      Return _x * x + _y * y + _z * z + _w * w
    End Function

    ''' <summary>
    ''' Overload the == operator to also check for NULL building container
    ''' </summary>
    Public Shared Operator =(ByVal l As Vector4d, ByVal r As Vector4d) As Boolean
      ' The reference test handles two Nothings; otherwise equality means exact component-wise
      ' equality through CompareTo.
      If l Is r Then Return True
      If l Is Nothing OrElse r Is Nothing Then Return False
      Return (l.CompareTo(r) = 0)
    End Operator

    Public Shared Operator <>(ByVal val1 As Vector4d, ByVal val2 As Vector4d) As Boolean
      Return Not (val1 = val2)
    End Operator

    Public Shared Operator >(ByVal l As Vector4d, ByVal r As Vector4d) As Boolean
      ' In all four ordering operators, Nothing ranks below every point, and the same reference
      ' always compares equal.
      If l Is r Then Return False
      If r Is Nothing Then Return True
      If l Is Nothing Then Return False
      Return (l.CompareTo(r) > 0)
    End Operator

    Public Shared Operator <(ByVal l As Vector4d, ByVal r As Vector4d) As Boolean
      If l Is r Then Return False
      If r Is Nothing Then Return False
      If l Is Nothing Then Return True
      Return (l.CompareTo(r) < 0)
    End Operator

    Public Shared Operator >=(ByVal l As Vector4d, ByVal r As Vector4d) As Boolean
      If l Is r Then Return True
      If r Is Nothing Then Return True
      If l Is Nothing Then Return False
      Return (l.CompareTo(r) >= 0)
    End Operator

    Public Shared Operator <=(ByVal l As Vector4d, ByVal r As Vector4d) As Boolean
      If l Is r Then Return True
      If r Is Nothing Then Return False
      If l Is Nothing Then Return True
      Return (l.CompareTo(r) <= 0)
    End Operator

    ''' <summary>
    ''' Vector4ds add
    ''' </summary>
    Public Shared Operator +(ByVal l As Vector4d,
                             ByVal r As Vector4d) As Vector4d
      ' The sum takes the left operand's Key and ignores the right one's; ID and Selected are not
      ' carried over.
      Return New Vector4d(l.Key, l._x + r._x, l._y + r._y, l._z + r._z, l._w + r._w)
    End Operator

    ''' <summary>
    ''' Vector4ds subtract
    ''' </summary>
    Public Shared Operator -(ByVal l As Vector4d,
                             ByVal r As Vector4d) As Vector4d
      Return New Vector4d(l.Key, l._x - r._x, l._y - r._y, l._z - r._z, l._w - r._w)
    End Operator

    ''' <summary>
    ''' Scalar multiplication
    ''' </summary>
    Public Shared Operator *(ByVal l As Vector4d,
                             ByVal r As Double) As Vector4d
      ' Like + and -, scalar results keep the left operand's Key.
      Return New Vector4d(l.Key, l._x * r, l._y * r, l._z * r, l._w * r)
    End Operator


    ''' <summary>
    ''' Scalar division
    ''' </summary>
    Public Shared Operator /(ByVal l As Vector4d,
                             ByVal r As Double) As Vector4d
      Return New Vector4d(l.Key, l._x / r, l._y / r, l._z / r, l._w / r)
    End Operator

    ''' <summary>
    ''' Negative
    ''' </summary>
    Public Shared Operator -(ByVal p As Vector4d) As Vector4d
      Return New Vector4d(p.Key, -p._x, -p._y, -p._z, -p._w)
    End Operator

    ''' <summary>
    ''' Increase the point by a set amount
    ''' </summary>
    Public Sub IncreaseBy(ByVal v As Vector4d)
      ' Goes through the property setters, so each component that actually changes marks the point
      ' unsaved; the operators build new points instead.
      Me.X += v.X
      Me.Y += v.Y
      Me.Z += v.Z
      Me.W += v.W
    End Sub

    ''' <summary>
    ''' Increase the point by a set amount
    ''' </summary>
    Public Sub IncreaseBy(ByVal x As Double, ByVal y As Double, ByVal z As Double, ByVal w As Double)
      Me.X += x
      Me.Y += y
      Me.Z += z
      Me.W += w
    End Sub

    ''' <summary>
    ''' Decrease the point by a set amount
    ''' </summary>
    Public Sub DecreaseBy(ByVal v As Vector4d)
      Me.X -= v.X
      Me.Y -= v.Y
      Me.Z -= v.Z
      Me.W -= v.W
    End Sub

    ''' <summary>
    ''' Decrease the point by a set amount
    ''' </summary>
    Public Sub DecreaseBy(ByVal x As Double, ByVal y As Double, ByVal z As Double, ByVal w As Double)
      Me.X -= x
      Me.Y -= y
      Me.Z -= z
      Me.W -= w
    End Sub

    ''' <summary>
    ''' Scalar multiplication
    ''' </summary>
    Public Sub MultiplyBy(ByVal v As Double)
      Me.X *= v
      Me.Y *= v
      Me.Z *= v
      Me.W *= v
    End Sub

    ''' <summary>
    ''' Scalar division
    ''' </summary>
    Public Sub DivideBy(ByVal v As Double)
      ' Division by zero follows double rules, giving infinities or NaN rather than an exception.
      Me.X /= v
      Me.Y /= v
      Me.Z /= v
      Me.W /= v
    End Sub

    ''' <summary>
    ''' Make a negative point
    ''' </summary>
    Public Sub Negate()
      ' Negating 0.0 gives -0.0, which compares equal to 0.0, so the setter does not mark the
      ' point unsaved.
      Me.X = -X
      Me.Y = -Y
      Me.Z = -Z
      Me.W = -W
    End Sub

    Public Function IsKeyValid() As Boolean
      ' Only -1 counts as invalid; zero and other negative keys count as valid.
      Return _key <> INVALID_KEY
    End Function

    Public Overridable Function NeedsSaving() As Boolean
      Return _notSaved
    End Function

    Public Overridable Sub MarkAsSaved()
      _notSaved = False
    End Sub

    Public Overridable Sub MemberCopy(ByVal obj As Object)
      ' Copying onto itself is skipped. An argument that is not a Vector4d makes CType throw
      ' InvalidCastException. _notSaved is not copied, so the target keeps its own save state.
      If Object.ReferenceEquals(Me, obj) Then Exit Sub
      Dim img As Vector4d = CType(obj, Vector4d)
      _id = img._id
      _key = img._key
      _x = img._x
      _y = img._y
      _z = img._z
      _w = img._w
      _selected = img._selected
    End Sub

    ''' <summary>
    ''' Does nothing in this class; derived classes may override it.
    ''' </summary>
    Public Overridable Sub Validate()
    End Sub

  End Class

End Namespace
