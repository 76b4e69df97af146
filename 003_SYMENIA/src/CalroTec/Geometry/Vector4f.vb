' Holds a four-component single-precision point or quaternion together with an integer key, an ID,
' a selection flag and an unsaved-changes flag, and supplies comparers for sorting such points.
' Values enter through the constructors or the property setters. The Key, XMLKey and coordinate
' setters raise the unsaved flag only when a value actually changes, and NeedsSaving and
' MarkAsSaved let callers track persistence. XmlSerializer writes the point as a "Point" element
' with X, Y, Z, W and an optional Key as attributes. Arithmetic operators return new instances
' carrying the left operand's key, while IncreaseBy and its siblings change the instance in place
' through the setters. Default ordering is lexicographic on X, Y, Z, W, and the comparer classes
' order by length or by a different leading component.
Imports System.IO
Imports System.Xml.Serialization

Namespace CalroTec.Geometry
    <Serializable()>
    <XmlRoot("Point")>
    Public Class Vector4f
        Implements ICloneable, IComparable(Of Vector4f), AcceptsVisitors

        ''' <summary>
        ''' Starts True, so every new instance, including clones and copies, reports NeedsSaving
        ''' until MarkAsSaved is called. After that, only the Key, XMLKey and coordinate setters
        ''' raise it again, and only on a real change.
        ''' </summary>
        Dim _notSaved As Boolean = True

        ''' <summary>
        ''' Sentinel meaning "no key". IsKeyValid tests against it, and XMLKey maps it to a missing
        ''' attribute.
        ''' </summary>
        Const INVALID_KEY As Integer = -1

        Dim _id As Integer = 0
        ''' <summary>
        ''' Every constructor that takes no key leaves this at INVALID_KEY.
        ''' </summary>
        Dim _key As Integer = INVALID_KEY
        Dim _x As Single = 0.0
        Dim _y As Single = 0.0
        Dim _z As Single = 0.0
        ''' <summary>
        ''' W stays 0 for the default constructor and the Vector3f constructors.
        ''' </summary>
        Dim _w As Single = 0.0

        Dim _selected As Boolean = False

        Sub New()
        End Sub

        Sub New(ByVal key As Integer)
            _key = key
        End Sub

        Sub New(ByVal x As Single, ByVal y As Single, ByVal z As Single, ByVal w As Single)
            _x = x
            _y = y
            _z = z
            _w = w
        End Sub

        Sub New(ByVal key As Integer, ByVal x As Single, ByVal y As Single, ByVal z As Single, ByVal w As Single)
            _key = key
            _x = x
            _y = y
            _z = z
            _w = w
        End Sub

        ''' <summary>
        ''' Copies the elements in the order x, y, z, w. Any length other than four throws
        ''' InvalidDataException, and the message names the actual length.
        ''' </summary>
        Sub New(ByVal p As Single())
            If p.Length <> 4 Then Throw New InvalidDataException("Array p{" & p.Length & "} must contain exactly four elements")
            _x = p(0) : _y = p(1) : _z = p(2) : _w = p(3)
        End Sub

        Sub New(ByVal key As Integer, ByVal p As Single())
            If p.Length <> 4 Then Throw New InvalidDataException("Array p{" & p.Length & "} must contain exactly four elements")
            _key = key
            _x = p(0) : _y = p(1) : _z = p(2) : _w = p(3)
        End Sub

        ''' <summary>
        ''' Takes X, Y and Z from the three-component vector and leaves W and the key at their
        ''' defaults of 0 and INVALID_KEY.
        ''' </summary>
        Sub New(ByVal p As Vector3f)
            _x = p.X : _y = p.Y : _z = p.Z
        End Sub

        Sub New(ByVal key As Integer, ByVal p As Vector3f)
            _key = key
            _x = p.X : _y = p.Y : _z = p.Z
        End Sub

        ''' <summary>
        ''' Copies every field except the unsaved flag through MemberCopy, so the new instance needs
        ''' saving even if the source was saved.
        ''' </summary>
        Sub New(ByVal p As Vector4f)
            MemberCopy(p)
        End Sub

        Sub New(ByVal key As Integer, ByVal p As Vector4f)
            ' MemberCopy runs first so that the explicit key overwrites the copied one.
            MemberCopy(p)
            _key = key
        End Sub

        Sub New(p As SIMPLE_4D_POINT_F)
            _x = p.X
            _y = p.Y
            _z = p.Z
            _w = p.W
        End Sub

        Sub New(key As Integer, p As SIMPLE_4D_POINT_F)
            _key = key
            _x = p.X
            _y = p.Y
            _z = p.Z
            _w = p.W
        End Sub

        ''' <summary>
        ''' Uses three fixed decimals. For example, (1, 2.5, -0.25, 0) becomes "1.000, 2.500,
        ''' -0.250, 0.000" in a culture that uses a point as its decimal separator.
        ''' </summary>
        Public Overrides Function ToString() As String
            Return ToString("F3")
        End Function

        ''' <summary>
        ''' Each component is formatted with the current culture, so the decimal separator may be a
        ''' comma, while the separator between components is always ", ".
        ''' </summary>
        Public Overloads Function ToString(ByVal format As String) As String
            Return _x.ToString(format) & ", " & _y.ToString(format) & ", " & _z.ToString(format) & ", " & _w.ToString(format)
        End Function

        Public Function ToSimple4DPointF() As SIMPLE_4D_POINT_F
            Return New SIMPLE_4D_POINT_F(Me)
        End Function

        Public Function ToVector3f() As Vector3f
            Return New Vector3f(_x, _y, _z)
        End Function

        Public Function ToVector4d() As Vector4d
            Return New Vector4d(_x, _y, _z, _w)
        End Function

        ''' <summary>
        ''' Divides X, Y and Z by W, so (2, 4, 6, 2) becomes (1, 2, 3). With W = 0, Single division
        ''' yields infinities or NaN instead of throwing.
        ''' </summary>
        Public Function FromHomogeneous() As Vector3f
            Return New Vector3f(_x / _w, _y / _w, _z / _w)
        End Function

        ''' <summary>
        ''' Returns a fresh array on each call, so changing the array does not affect the vector.
        ''' The content is the same as Values.
        ''' </summary>
        Public Function Flatten() As Single()
            Return New Single() {_x, _y, _z, _w}
        End Function

        ''' <summary>
        ''' Excluded from XML. Its setter never touches the unsaved flag, so changing only the ID
        ''' does not make NeedsSaving true.
        ''' </summary>
        <XmlIgnore()>
        Public Property ID As Integer
            Get
                Return _id
            End Get
            Set(ByVal value As Integer)
                If _id <> value Then
                    _id = value
                End If
            End Set
        End Property

        ''' <summary>
        ''' Excluded here because the key is serialized through the string property XMLKey instead.
        ''' </summary>
        <XmlIgnore()>
        Public Property Key As Integer
            Get
                Return _key
            End Get
            Set(ByVal value As Integer)
                If _key <> value Then
                    _key = value
                    _notSaved = True
                End If
            End Set
        End Property

        ''' <summary>
        ''' The getter returns Nothing for INVALID_KEY, which lets XmlSerializer omit the attribute.
        ''' The setter turns any text that does not parse as an Integer, including a missing value,
        ''' back into INVALID_KEY, and both branches raise the unsaved flag only on a real change.
        ''' </summary>
        <XmlAttribute("Key")>
        Public Property XMLKey As String
            Get
                Return If(_key = INVALID_KEY, Nothing, _key.ToString())
            End Get
            Set(ByVal value As String)
                Dim newKey As Integer = INVALID_KEY
                If Integer.TryParse(value, newKey) Then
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

        ''' <summary>
        ''' The coordinate setters compare with &lt;&gt; before assigning, so writing the same value
        ''' leaves the unsaved flag alone. Because NaN never equals itself, assigning NaN sets the
        ''' flag every time.
        ''' </summary>
        <XmlAttribute()>
        Public Property X As Single
            Get
                Return _x
            End Get
            Set(ByVal value As Single)
                If _x <> value Then
                    _x = value
                    _notSaved = True
                End If
            End Set
        End Property

        <XmlAttribute()>
        Public Property Y As Single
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

        <XmlAttribute()>
        Public Property Z As Single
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

        <XmlAttribute()>
        Public Property W As Single
            Get
                Return _w
            End Get
            Set(ByVal value As Single)
                If _w <> value Then
                    _w = value
                    _notSaved = True
                End If
            End Set
        End Property

        ''' <summary>
        ''' Not serialized and not tracked by the unsaved flag.
        ''' </summary>
        <XmlIgnore()>
        Public Property Selected As Boolean
            Get
                Return _selected
            End Get
            Set(ByVal value As Boolean)
                If _selected <> value Then
                    _selected = value
                End If
            End Set
        End Property

        <XmlIgnore()>
        Public ReadOnly Property HasValidCoordinates As Boolean
            Get
                ' Checks W first and stops at the first component that General.IsValidCoordinate
                ' rejects.
                Return (General.IsValidCoordinate(_w) AndAlso _
                        General.IsValidCoordinate(_z) AndAlso _
                        General.IsValidCoordinate(_y) AndAlso _
                        General.IsValidCoordinate(_x))
            End Get
        End Property


        ''' <summary>
        ''' Goes through the copy constructor, so the clone shares no state with the source and
        ''' starts as needing saving.
        ''' </summary>
        Public Function Clone() As Object Implements System.ICloneable.Clone
            Return New Vector4f(Me)
        End Function

        ''' <summary>
        ''' Orders lexicographically by X, then Y, then Z, then W. For example, (1, 5, 0, 0)
        ''' precedes (2, 0, 0, 0) because X decides before Y is looked at. A Nothing argument throws
        ''' NullReferenceException, since p's fields are read directly.
        ''' </summary>
        Public Function CompareTo(ByVal p As Vector4f) As Integer Implements IComparable(Of Vector4f).CompareTo
            If _x = p._x Then
                If _y = p._y Then
                    If _z = p._z Then
                        Return _w.CompareTo(p._w)
                    Else
                        Return _z.CompareTo(p._z)
                    End If
                Else
                    Return _y.CompareTo(p._y)
                End If
            Else
                Return _x.CompareTo(p._x)
            End If
        End Function

        ''' <summary>
        ''' Passes itself to the visitor so that the visitor's Vector4f handling runs.
        ''' </summary>
        Public Sub Accept(ByVal visitor As Visitor) Implements AcceptsVisitors.Accept
            visitor.Visit(Me)
        End Sub

        Public Function Values() As Single()
            Return New Single() {_x, _y, _z, _w}
        End Function

        ''' <summary>
        ''' The four-dimensional Euclidean norm, computed in Double by Math.Sqrt and narrowed to
        ''' Single. For example, (1, 2, 2, 4) gives 5.
        ''' </summary>
        Public Function Length() As Single
            Return Math.Sqrt(_x * _x + _y * _y + _z * _z + _w * _w)
        End Function

        ''' <summary>
        ''' Compares each component through General.EquivalentTo at the given number of decimal
        ''' places and stops at the first mismatch.
        ''' </summary>
        Public Function EquivalentTo(ByVal p As Vector4f, ByVal decimalPlaces As Integer) As Boolean
            Return (General.EquivalentTo(_x, p._x, decimalPlaces) AndAlso _
                    General.EquivalentTo(_y, p._y, decimalPlaces) AndAlso _
                    General.EquivalentTo(_z, p._z, decimalPlaces) AndAlso _
                    General.EquivalentTo(_w, p._w, decimalPlaces))
        End Function

        ''' <summary>
        ''' Rounds in place and bypasses the setters, so the unsaved flag is not raised. Math.Round
        ''' on the widened Double rounds half to even by default, so 2.5 at 0 places gives 2. A
        ''' decimalPlaces value outside 0 to 15 throws ArgumentOutOfRangeException.
        ''' </summary>
        Public Sub Round(ByVal decimalPlaces As Integer)
            _x = Math.Round(_x, decimalPlaces)
            _y = Math.Round(_y, decimalPlaces)
            _z = Math.Round(_z, decimalPlaces)
            _w = Math.Round(_w, decimalPlaces)
        End Sub

        ''' <summary>
        ''' Clamps each component to [minimum, maximum] in place without raising the unsaved flag.
        ''' With the range 0 to 1, (-2, 0.5, 3, 1) becomes (0, 0.5, 1, 1). If minimum exceeds
        ''' maximum, the outer Max wins and every component becomes minimum.
        ''' </summary>
        Public Sub Range(ByVal minimum As Single, ByVal maximum As Single)
            _x = Math.Max(minimum, Math.Min(_x, maximum))
            _y = Math.Max(minimum, Math.Min(_y, maximum))
            _z = Math.Max(minimum, Math.Min(_z, maximum))
            _w = Math.Max(minimum, Math.Min(_w, maximum))
        End Sub

        ''' <summary>
        ''' Returns a new unit-length vector with no key. For example, (3, 0, 4, 0) has length 5 and
        ''' yields (0.6, 0, 0.8, 0).
        ''' </summary>
        Public Function Normalize() As Vector4f
            Dim vectorLength As Single = Me.Length()
            ' Replacing a zero length with a tiny divisor avoids 0/0, so the zero vector
            ' normalizes to the zero vector instead of NaN.
            If vectorLength = 0 Then vectorLength = 0.0000000000000000000000001
            Return New Vector4f(_x / vectorLength, _y / vectorLength, _z / vectorLength, _w / vectorLength)
        End Function

        Public Function DistanceTo(ByVal p As Vector4f) As Single
            Return Math.Sqrt(DistanceSqTo(p))
        End Function

        ''' <summary>
        ''' Skips the square root, so it suits ranking or comparing distances.
        ''' </summary>
        Public Function DistanceSqTo(ByVal p As Vector4f) As Single
            Return (p._x - _x) * (p._x - _x) + _
                   (p._y - _y) * (p._y - _y) + _
                   (p._z - _z) * (p._z - _z) + _
                   (p._w - _w) * (p._w - _w)
        End Function

        ''' <summary>
        ''' Measures distance using X, Y and Z only, ignoring W.
        ''' </summary>
        Public Function DistanceXYZTo(ByVal p As Vector4f) As Single
            Return Math.Sqrt(DistanceXYZSqTo(p))
        End Function

        Public Function DistanceXYZSqTo(ByVal p As Vector4f) As Single
            Return (p._x - _x) * (p._x - _x) + _
                   (p._y - _y) * (p._y - _y) + _
                   (p._z - _z) * (p._z - _z)
        End Function

        ''' <summary>
        ''' Treats the vector as a quaternion with W as its scalar part and raises it to power p in
        ''' polar form. The norm becomes length^p, the angle acos(W/length) is multiplied by p, and
        ''' the axis (X, Y, Z)/|XYZ| is kept. For example, (0, 0, 1, 0) with p = 2 has length 1 and
        ''' angle π/2; doubling the angle to π gives (0, 0, 0, -1).
        ''' </summary>
        Public Function QuaternionPower(ByVal p As Double) As Vector4f
            Dim vectorLength As Single = Me.Length()
            Dim norm As Single = Math.Pow(vectorLength, p)
            Dim div As Single = Math.Sqrt(_x * _x + _y * _y + _z * _z)
            Dim acs As Single = Math.Acos(_w / vectorLength)

            ' When X, Y and Z are all zero the axis is undefined, and the method returns (0, 0, 0,
            ' 1) without using W or p.
            If div = 0 Then Return New Vector4f(0.0, 0.0, 0.0, 1.0)
            Return New Vector4f((norm * (_x / div)) * CSng(Math.Sin(p * acs)),
                                (norm * (_y / div)) * CSng(Math.Sin(p * acs)),
                                (norm * (_z / div)) * CSng(Math.Sin(p * acs)),
                                (norm * CSng(Math.Cos(p * acs))))
        End Function

        ''' <summary>
        ''' Computes the Hamilton product Me × p, with W as the scalar part, and the order of
        ''' operands matters. For example, i × j, that is (1, 0, 0, 0) × (0, 1, 0, 0), gives k = (0,
        ''' 0, 1, 0), whereas j × i gives (0, 0, -1, 0).
        ''' </summary>
        Public Function QuaternionMultiply(ByVal p As Vector4f) As Vector4f
            Return New Vector4f((_w * p._x) + (_x * p._w) + (_y * p._z) - (_z * p._y), _
                                (_w * p._y) - (_x * p._z) + (_y * p._w) + (_z * p._x), _
                                (_w * p._z) + (_x * p._y) - (_y * p._x) + (_z * p._w), _
                                (_w * p._w) - (_x * p._x) - (_y * p._y) - (_z * p._z))
        End Function

        Public Function Dot(ByVal p As Vector4f) As Single
            Return Me.Dot(p._x, p._y, p._z, p._w)
        End Function

        ''' <summary>
        ''' The plain four-component dot product, including W.
        ''' </summary>
        Public Function Dot(ByVal x As Single, ByVal y As Single, ByVal z As Single, ByVal w As Single) As Single
            Return (_x * x) + (_y * y) + (_z * z) + (_w * w)
        End Function

        ''' <summary>
        ''' Equality depends on the coordinates only, through CompareTo; Key, ID and Selected are
        ''' ignored. Two Nothing references are equal.
        ''' </summary>
        Public Shared Operator =(ByVal l As Vector4f, ByVal r As Vector4f) As Boolean
            If l Is r Then Return True
            If l Is Nothing OrElse r Is Nothing Then Return False
            Return (l.CompareTo(r) = 0)
        End Operator

        Public Shared Operator <>(ByVal val1 As Vector4f, ByVal val2 As Vector4f) As Boolean
            Return Not (val1 = val2)
        End Operator

        ''' <summary>
        ''' In the ordering operators, Nothing ranks below every instance. Here, &gt; is True when
        ''' only r is Nothing and False when only l is Nothing.
        ''' </summary>
        Public Shared Operator >(ByVal l As Vector4f, ByVal r As Vector4f) As Boolean
            If l Is r Then Return False
            If r Is Nothing Then Return True
            If l Is Nothing Then Return False
            Return (l.CompareTo(r) > 0)
        End Operator

        Public Shared Operator <(ByVal l As Vector4f, ByVal r As Vector4f) As Boolean
            If l Is r Then Return False
            If r Is Nothing Then Return False
            If l Is Nothing Then Return True
            Return (l.CompareTo(r) < 0)
        End Operator

        Public Shared Operator >=(ByVal l As Vector4f, ByVal r As Vector4f) As Boolean
            If l Is r Then Return True
            If r Is Nothing Then Return True
            If l Is Nothing Then Return False
            Return (l.CompareTo(r) >= 0)
        End Operator

        Public Shared Operator <=(ByVal l As Vector4f, ByVal r As Vector4f) As Boolean
            If l Is r Then Return True
            If r Is Nothing Then Return False
            If l Is Nothing Then Return True
            Return (l.CompareTo(r) <= 0)
        End Operator

        ''' <summary>
        ''' The result takes the left operand's Key but not its ID or Selected flag, and starts as
        ''' needing saving. Neither operand changes, and a Nothing operand throws
        ''' NullReferenceException.
        ''' </summary>
        Public Shared Operator +(ByVal l As Vector4f, ByVal r As Vector4f) As Vector4f
            Return New Vector4f(l.Key, l._x + r._x, l._y + r._y, l._z + r._z, l._w + r._w)
        End Operator

        Public Shared Operator -(ByVal l As Vector4f, ByVal r As Vector4f) As Vector4f
            Return New Vector4f(l.Key, l._x - r._x, l._y - r._y, l._z - r._z, l._w - r._w)
        End Operator

        Public Shared Operator *(ByVal l As Vector4f, ByVal r As Single) As Vector4f
            Return New Vector4f(l.Key, l._x * r, l._y * r, l._z * r, l._w * r)
        End Operator

        Public Shared Operator /(ByVal l As Vector4f, ByVal r As Single) As Vector4f
            ' Dividing by zero follows Single rules and yields infinities or NaN instead of an
            ' exception.
            Return New Vector4f(l.Key, l._x / r, l._y / r, l._z / r, l._w / r)
        End Operator

        Public Shared Operator -(ByVal p As Vector4f) As Vector4f
            Return New Vector4f(p.Key, -p._x, -p._y, -p._z, -p._w)
        End Operator

        ''' <summary>
        ''' Goes through the property setters, so unlike Round and Range, the unsaved flag rises for
        ''' any component that actually changes.
        ''' </summary>
        Public Sub IncreaseBy(ByVal v As Vector4f)
            Me.X += v.X : Me.Y += v.Y : Me.Z += v.Z : Me.W += v.W
        End Sub

        Public Sub IncreaseBy(ByVal x As Single, ByVal y As Single, ByVal z As Single, ByVal w As Single)
            Me.X += x : Me.Y += y : Me.Z += z : Me.W += w
        End Sub

        Public Sub DecreaseBy(ByVal v As Vector4f)
            Me.X -= v.X : Me.Y -= v.Y : Me.Z -= v.Z : Me.W -= v.W
        End Sub

        Public Sub DecreaseBy(ByVal x As Single, ByVal y As Single, ByVal z As Single, ByVal w As Single)
            Me.X -= x : Me.Y -= y : Me.Z -= z : Me.W -= w
        End Sub
        Public Sub MultiplyBy(ByVal v As Single)
            Me.X *= v : Me.Y *= v : Me.Z *= v : Me.W *= v
        End Sub

        ''' <summary>
        ''' Uses Single division, so a zero divisor produces infinities or NaN, and each such
        ''' component raises the unsaved flag.
        ''' </summary>
        Public Sub DivideBy(ByVal v As Single)
            Me.X /= v : Me.Y /= v : Me.Z /= v : Me.W /= v
        End Sub

        Public Sub Negate()
            Me.X = -Me.X : Me.Y = -Me.Y : Me.Z = -Me.Z : Me.W = -Me.W
        End Sub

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
        ''' Copies the ID, key, coordinates and selection from another Vector4f, but leaves this
        ''' instance's unsaved flag unchanged and bypasses the setters. A copy onto itself is
        ''' skipped, and an argument of another type makes CType throw InvalidCastException.
        ''' </summary>
        Public Overridable Sub MemberCopy(ByVal obj As Object)
            If Not ReferenceEquals(Me, obj) Then
                Dim p As Vector4f = CType(obj, Vector4f)
                _id = p._id
                _key = p._key
                _x = p._x
                _y = p._y
                _z = p._z
                _w = p._w
                _selected = p._selected
            End If
        End Sub

        Public Overridable Sub Validate()
        End Sub
    End Class

    ''' <summary>
    ''' Orders by four-dimensional Length alone, so different vectors of equal length tie. For
    ''' example, (3, 0, 4, 0) and (0, 5, 0, 0) both have length 5.
    ''' </summary>
    Public Class Vector4fByLengthComparer
        Implements IComparer, IComparer(Of Vector4f)

        ''' <summary>
        ''' Casts both arguments and delegates to the typed overload. An argument that is not a
        ''' Vector4f throws InvalidCastException.
        ''' </summary>
        Public Function Compare(ByVal a As Object, ByVal b As Object) As Integer Implements IComparer.Compare
            Dim p1 As Vector4f = CType(a, Vector4f)
            Dim p2 As Vector4f = CType(b, Vector4f)
            Return Compare(p1, p2)
        End Function

        Public Function Compare(ByVal a As Vector4f, ByVal b As Vector4f) As Integer Implements System.Collections.Generic.IComparer(Of Vector4f).Compare
            Return a.Length().CompareTo(b.Length)
        End Function
    End Class

    ''' <summary>
    ''' Compares only the Single key of each pair, so pairs with equal keys tie whatever their
    ''' vectors are.
    ''' </summary>
    Public Class Vector4fPairComparer
        Implements IComparer(Of KeyValuePair(Of Single, Vector4f))

        Public Function Compare(ByVal a As KeyValuePair(Of Single, Vector4f), ByVal b As KeyValuePair(Of Single, Vector4f)) As Integer Implements System.Collections.Generic.IComparer(Of KeyValuePair(Of Single, Vector4f)).Compare
            Return a.Key.CompareTo(b.Key)
        End Function
    End Class

    ''' <summary>
    ''' Gives the same order as Vector4f.CompareTo: X, then Y, Z and W.
    ''' </summary>
    Public Class Vector4fByXComparer
        Implements IComparer, IComparer(Of Vector4f)

        Public Function Compare(ByVal a As Object, ByVal b As Object) As Integer Implements IComparer.Compare
            Dim p1 As Vector4f = CType(a, Vector4f)
            Dim p2 As Vector4f = CType(b, Vector4f)
            Return Compare(p1, p2)
        End Function

        Public Function Compare(ByVal a As Vector4f, ByVal b As Vector4f) As Integer Implements System.Collections.Generic.IComparer(Of Vector4f).Compare
            If a.X = b.X Then
                If a.Y = b.Y Then
                    If a.Z = b.Z Then
                        Return a.W.CompareTo(b.W)
                    Else
                        Return a.Z.CompareTo(b.Z)
                    End If
                Else
                    Return a.Y.CompareTo(b.Y)
                End If
            Else
                Return a.X.CompareTo(b.X)
            End If
        End Function
    End Class

    ''' <summary>
    ''' Compares Y first, then X, Z and W. For example, (5, 1, 0, 0) precedes (0, 2, 0, 0) even
    ''' though its X is larger.
    ''' </summary>
    Public Class Vector4fByYComparer
        Implements IComparer, IComparer(Of Vector4f)

        Public Function Compare(ByVal a As Object, ByVal b As Object) As Integer Implements IComparer.Compare
            Dim p1 As Vector4f = CType(a, Vector4f)
            Dim p2 As Vector4f = CType(b, Vector4f)
            Return Compare(p1, p2)
        End Function

        Public Function Compare(ByVal a As Vector4f, ByVal b As Vector4f) As Integer Implements System.Collections.Generic.IComparer(Of Vector4f).Compare
            If a.Y = b.Y Then
                If a.X = b.X Then
                    If a.Z = b.Z Then
                        Return a.W.CompareTo(b.W)
                    Else
                        Return a.Z.CompareTo(b.Z)
                    End If
                Else
                    Return a.X.CompareTo(b.X)
                End If
            Else
                Return a.Y.CompareTo(b.Y)
            End If
        End Function
    End Class

    ''' <summary>
    ''' Compares Z first, then X, Y and W.
    ''' </summary>
    Public Class Vector4fByZComparer
        Implements IComparer, IComparer(Of Vector4f)

        Public Function Compare(ByVal a As Object, ByVal b As Object) As Integer Implements IComparer.Compare
            Dim p1 As Vector4f = CType(a, Vector4f)
            Dim p2 As Vector4f = CType(b, Vector4f)
            Return Compare(p1, p2)
        End Function

        Public Function Compare(ByVal a As Vector4f, ByVal b As Vector4f) As Integer Implements System.Collections.Generic.IComparer(Of Vector4f).Compare
            If a.Z = b.Z Then
                If a.X = b.X Then
                    If a.Y = b.Y Then
                        Return a.W.CompareTo(b.W)
                    Else
                        Return a.Y.CompareTo(b.Y)
                    End If
                Else
                    Return a.X.CompareTo(b.X)
                End If
            Else
                Return a.Z.CompareTo(b.Z)
            End If
        End Function
    End Class

    ''' <summary>
    ''' Compares W first, then X, Y and Z.
    ''' </summary>
    Public Class Vector4fByWComparer
        Implements IComparer, IComparer(Of Vector4f)

        Public Function Compare(ByVal a As Object, ByVal b As Object) As Integer Implements IComparer.Compare
            Dim p1 As Vector4f = CType(a, Vector4f)
            Dim p2 As Vector4f = CType(b, Vector4f)
            Return Compare(p1, p2)
        End Function

        Public Function Compare(ByVal a As Vector4f, ByVal b As Vector4f) As Integer Implements System.Collections.Generic.IComparer(Of Vector4f).Compare
            If a.W = b.W Then
                If a.X = b.X Then
                    If a.Y = b.Y Then
                        Return a.Z.CompareTo(b.Z)
                    Else
                        Return a.Y.CompareTo(b.Y)
                    End If
                Else
                    Return a.X.CompareTo(b.X)
                End If
            Else
                Return a.W.CompareTo(b.W)
            End If
        End Function
    End Class

End Namespace
