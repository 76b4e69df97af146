' A two-dimensional single-precision point or vector that carries an integer key, an ID and a
' selection flag alongside X and Y, and serializes to XML as a "Point" element whose X, Y and
' optional Key are attributes. The Key, X and Y setters raise an unsaved flag that NeedsSaving
' reports and MarkAsSaved clears, so every in-place change that should count as an edit goes
' through those properties. Arithmetic operators and helpers such as Normalize, ToPolar and Abs
' return new instances, while IncreaseBy, Round, Range and Rotate change the point itself.
' Distance, projection, barycentric triangle and vertex-convexity routines share the same
' signed-area and dot-product arithmetic. The comparer classes at the end supply orderings by
' length, by X then Y, by Y then X, and by the Single key of a pair.
Imports System.IO
Imports System.Xml.Serialization

Namespace CalroTec.Geometry

<Serializable>
<XmlRoot("Point")>
Public Class Vector2f
    Implements ICloneable
    Implements IComparable(Of Vector2f)
    Implements AcceptsVisitors

#Region " enums "
    ''' <summary>
    ''' Marks a point that has no key. New instances start with it, XMLKey writes no attribute for
    ''' it, and IsKeyValid treats every other value, negatives included, as valid.
    ''' </summary>
    Private Const INVALID_KEY As Integer = -1 'should be always positive

    <Serializable>
    Enum VERTEXTYPE
        CONVEX = 0     'less then 180 degrees
        CONCAVE = 1    'more then 180 degrees
        NEITHER = 2    'equal to 180 degrees (should be removed when creating the polygon)
    End Enum
#End Region

#Region " constructors "
    ''' <summary>
    ''' Constructors that take no key leave _key at INVALID_KEY, and every constructor leaves the
    ''' unsaved flag at its initial True.
    ''' </summary>
    Public Sub New()
    End Sub

    Public Sub New(ByVal key As Integer)
        _key = key
    End Sub

    Public Sub New(ByVal x As Single, ByVal y As Single)
        _x = x
        _y = y
    End Sub

    Public Sub New(ByVal key As Integer, ByVal x As Single, ByVal y As Single)
        _key = key
        _x = x
        _y = y
    End Sub

    Public Sub New(ByVal p As Single())
        ' Any length other than two is rejected before either element is read, so a three-element
        ' array does not silently drop its last value.
        If p.Length <> 2 Then Throw New InvalidDataException("Array p{" & p.Length & "} must contain exactly two elements")
        _x = p(0)
        _y = p(1)
    End Sub

    Public Sub New(ByVal key As Integer, ByVal p As Single())
        If p.Length <> 2 Then Throw New InvalidDataException("Array p{" & p.Length & "} must contain exactly two elements")
        _key = key
        _x = p(0)
        _y = p(1)
    End Sub

    ''' <summary>
    ''' Goes through MemberCopy, so the copy also takes over the source's ID, key and selection
    ''' state, not just its coordinates.
    ''' </summary>
    Public Sub New(ByVal p As Vector2f)
        MemberCopy(p)
    End Sub

    Public Sub New(ByVal key As Integer, ByVal p As Vector2f)
        ' The key must be assigned after MemberCopy, because MemberCopy overwrites _key with the
        ' source's key.
        MemberCopy(p)
        _key = key
    End Sub

    Public Sub New(ByVal p As SIMPLE_2D_POINT_F)
        _x = p.X
        _y = p.Y
    End Sub

    Public Sub New(ByVal key As Integer, ByVal p As SIMPLE_2D_POINT_F)
        _key = key
        _x = p.X
        _y = p.Y
    End Sub
#End Region

#Region " Safe Set"
    ''' <summary>
    ''' Writes the fields directly, so unlike the X and Y setters this does not mark the point as
    ''' needing saving.
    ''' </summary>
    Public Sub SetValues(ByVal x As Single, ByVal y As Single)
        _x = x
        _y = y
    End Sub

    Public Sub SetValues([other] As Vector2f)
        SetValues(other.X, other.Y)
    End Sub

#End Region

#Region " converters "
    Public Overrides Function ToString() As String
        ' With "F3", the point (1.5, -2) prints as "1.500, -2.000", using the current culture's
        ' decimal separator.
        Return ToString("F3")
    End Function

    Public Overloads Function ToString(ByVal format As String) As String
        Return _x.ToString(format) & ", " & _y.ToString(format)
    End Function
    Public Function ToSimple2DPointF() As SIMPLE_2D_POINT_F
        Return New SIMPLE_2D_POINT_F(Me)
    End Function

    Public Function ToVector2d() As Vector2d
        Return New Vector2d(_x, _y)
    End Function

    Public Function Flatten() As Single()
        Return {_x, _y}
    End Function

#End Region


#Region " standard propertis "
    <XmlIgnore>
    Public Property ID As Integer
        Get
            Return _id
        End Get
        Set
            ' Unlike Key, X and Y, changing the ID does not raise the unsaved flag.
            If _id <> Value Then
                _id = Value
            End If
        End Set
    End Property

    <XmlIgnore>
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
    ''' Stands in for Key during XML serialization. Returning Nothing for INVALID_KEY makes
    ''' XmlSerializer leave the attribute out. On reading, "12" sets the key to 12, while text that
    ''' does not parse as an integer resets it to INVALID_KEY. The flag is raised only when the
    ''' stored key actually changes.
    ''' </summary>
    <XmlAttribute("Key")>
    Public Property XMLKey As String
        Get
            If _key = INVALID_KEY Then
                Return Nothing
            End If
            Return _key.ToString
        End Get
        Set(ByVal value As String)
            Dim nu As Integer = INVALID_KEY
            If Integer.TryParse(value, nu) Then
                If _key <> nu Then
                    _key = nu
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

    <XmlAttribute()>
    Public Property X() As Single
        Get
            Return _x
        End Get
        Set(ByVal value As Single)
            ' The inequality check means that assigning the same value again leaves the unsaved
            ' flag as it is.
            If _x <> value Then
                _x = value
                _notSaved = True
            End If
        End Set
    End Property

    <XmlAttribute()>
    Public Property Y() As Single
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

    <XmlIgnore>
    Public Property Selected() As Boolean
        Get
            Return _selected
        End Get
        Set(ByVal value As Boolean)
            ' Selection is view state only: it is excluded from XML and never raises the unsaved
            ' flag.
            If _selected <> value Then
                _selected = value
            End If
        End Set
    End Property

    <XmlIgnore>
    Public ReadOnly Property HasValidCoordinates As Boolean
        Get
            ' Both coordinates must pass General.IsValidCoordinate for the point to count as
            ' valid.
            Return (General.IsValidCoordinate(_y) AndAlso General.IsValidCoordinate(_x))
        End Get
    End Property

    Private _id As Integer = 0
    Private _key As Integer = INVALID_KEY
    Private _x As Single = 0
    Private _y As Single = 0
    Private _selected As Boolean = False
#End Region

#Region " clone "
    Public Overridable Function Clone() As Object Implements ICloneable.Clone
        Return New Vector2f(Me)
    End Function
#End Region

#Region " Comparable "
    ''' <summary>
    ''' Orders by X first and uses Y only to break ties. (1, 5) sorts before (2, 0) because 1 &lt;
    ''' 2, and (1, 5) sorts after (1, 3) because 5 &gt; 3. Key, ID and selection play no part.
    ''' </summary>
    Public Function CompareTo(ByVal p As Vector2f) As Integer Implements IComparable(Of Vector2f).CompareTo
        If _x = p._x Then
            Return _y.CompareTo(p._y)
        End If
        Return _x.CompareTo(p._x)
    End Function
#End Region

#Region "Visitor"
    Public Sub Accept(visitor As Visitor) Implements AcceptsVisitors.Accept
        ' The visitor receives this instance through its Visit overload for Vector2f.
        visitor.Visit(Me)
    End Sub
#End Region

#Region " System Function "

    Public Function Values() As Single()
        Return {_x, _y}
    End Function

    Public Function Length() As Single
        ' Math.Sqrt works in Double, and the result is narrowed back to Single on return.
        Return Math.Sqrt(_x * _x + _y * _y)
    End Function

    Public Function EquivalentTo(ByVal p As Vector2f, ByVal decimalPlaces As Integer) As Boolean
        Return EquivalentTo(p._x, p._y, decimalPlaces)
    End Function

    Public Function EquivalentTo(ByVal x As Single, ByVal y As Single, ByVal decimalPlaces As Integer) As Boolean
        ' Compares each coordinate separately through General.EquivalentTo at the given number of
        ' decimal places, and both must match.
        Return General.EquivalentTo(_x, x, decimalPlaces) AndAlso General.EquivalentTo(_y, y, decimalPlaces)
    End Function

    Public Sub Round(ByVal decimalPlaces As Integer)
        ' Math.Round uses banker's rounding by default, so a midpoint value goes to the even
        ' neighbour. The fields are written directly, so the unsaved flag is not raised.
        _x = Math.Round(_x, decimalPlaces)
        _y = Math.Round(_y, decimalPlaces)
    End Sub

    Public Sub Range(ByVal minimum As Single, ByVal maximum As Single)
        ' Clamps each coordinate independently. With minimum 0 and maximum 10, (-3, 12) becomes
        ' (0, 10). If minimum exceeds maximum, both coordinates end up equal to minimum, because
        ' the outer Max is evaluated last.
        _x = Math.Max(minimum, Math.Min(_x, maximum))
        _y = Math.Max(minimum, Math.Min(_y, maximum))
    End Sub

    ''' <summary>
    ''' Returns a new unit vector without a key and leaves this point unchanged. A zero-length
    ''' vector gets a tiny divisor in place of zero, so it returns (0, 0) rather than NaN.
    ''' </summary>
    Public Function Normalize() As Vector2f
        Dim length As Single = Me.Length()
        If length = 0 Then
            length = 1.0E-25
        End If
        Return New Vector2f(_x / length, _y / length)
    End Function

    Public Sub Abs()
        ' Goes through the properties, so the unsaved flag is raised only if a sign actually
        ' flips.
        Me.X = Math.Abs(Me.X)
        Me.Y = Math.Abs(Me.Y)
    End Sub

    ''' <summary>
    ''' Builds a new point from the absolute coordinates and does not copy the source's key.
    ''' </summary>
    Public Shared Function Abs(ByVal a As Vector2f) As Vector2f
        Return New Vector2f(Math.Abs(a.X), Math.Abs(a.Y))
    End Function

#End Region

#Region " Distance / Line Functions "

    Public Overloads Function DistanceTo(ByVal x As Single, ByVal y As Single) As Single
        Return Math.Sqrt(DistanceSqTo(x, y))
    End Function
    ''' <summary>
    ''' The squared distance skips the square root, which makes it cheaper when distances only need
    ''' to be compared.
    ''' </summary>
    Public Overloads Function DistanceSqTo(ByVal x As Single, ByVal y As Single) As Single
        Return (x - _x) * (x - _x) + (y - _y) * (y - _y)
    End Function

    Public Overloads Function DistanceTo(ByVal p As Vector2f) As Single
        Return DistanceTo(p._x, p._y)
    End Function
    Public Overloads Function DistanceSqTo(ByVal p As Vector2f) As Single
        Return DistanceSqTo(p._x, p._y)
    End Function

    Public Overloads Function DistanceToLine(ByVal A As Single, ByVal B As Single, ByVal C As Single) As Single
        ' Perpendicular distance from this point to the line A*x + B*y + C = 0. If A and B are
        ' both zero, the Single division yields Infinity or NaN rather than throwing.
        Return Math.Abs(A * _x + B * _y + C) / CSng(Math.Sqrt(A * A + B * B))
    End Function

    Public Overloads Function DistanceToLine(ByVal p1 As Vector2f, ByVal p2 As Vector2f) As Single
        '  Line containing points p1 and p2 has pseudo
        '  equation: a * x + b*y + c = 0.
        Dim a As Single = p2._y - p1._y
        Dim b As Single = p1._x - p2._x
        Dim c As Single = p1._y * (p2._x - p1._x) + p1._x * (p1._y - p2._y)
        Return DistanceToLine(A:=a, B:=b, C:=c)
    End Function
#End Region

#Region " Trig functions "

    '// COmpute the cross Product
    Public Function Cross(ByVal p As Vector2f) As Single
        Return Cross(p._x, p._y)
    End Function
    Public Function Cross(ByVal x As Single, ByVal y As Single) As Single
        ' The z component of the 3-D cross product. It is positive when (x, y) lies
        ' counter-clockwise from this vector, and zero when the two are parallel.
        Return _x * y - _y * x
    End Function

    '// Compute the dot Product
    Public Function Dot(ByVal p As Vector2f) As Single
        Return Dot(p._x, p._y)
    End Function

    Public Function Dot(ByVal x As Single, ByVal y As Single) As Single
        Return _x * x + _y * y
    End Function


    Public Function Angle(ByVal p As Vector2f) As Single
        Return Angle(p._x, p._y)
    End Function
    ''' <summary>
    ''' Signed angle in radians that turns this vector's direction onto (x, y), wrapped into the
    ''' range from -pi to pi.
    ''' </summary>
    Public Function Angle(ByVal x As Single, ByVal y As Single) As Single
        ' // Compute the Angle from a point
        Dim result As Single = CSng((Math.Atan2(y, x) - Math.Atan2(_y, _x)))

        ' For this = (0, -1) and the other point (-1, 0), the raw difference is pi - (-pi/2) =
        ' 3pi/2. The first loop subtracts 2pi once, giving -pi/2.
        While result > CSng(Math.PI)
            result -= CSng((2 * Math.PI))
        End While
        While result < -Math.PI
            result += CSng((2 * Math.PI))
        End While

        Return result

    End Function
#End Region

#Region " File functions.. not used "
    Public Sub GetLineSegmentStandardForm(ByVal v As Vector2f, ByRef a As Single, ByRef b As Single, ByRef c As Single)
        GetLineSegmentStandardForm(v.X, v.Y, a, b, c)
    End Sub

    '// Compute the standard 3 constant for the line segement
    Public Sub GetLineSegmentStandardForm(ByVal x As Single, ByVal y As Single, ByRef a As Single, ByRef b As Single, ByRef c As Single)
        ' For this = (0, 0) and (2, 1): p = (2, 1), so the first branch gives a = 0.5, b = -1 and
        ' c = 0. Normalization then divides by b, giving a = -0.5, b = 1 and c = 0, which is y =
        ' 0.5x.
        Dim p As New Vector2f(x - _x, y - _y)
        If Math.Abs(p.Y) < Math.Abs(p.X) Then
            ' calculate as y as a function of x
            Dim ta As Single = p.Y / p.X
            Dim tc As Single = y - x * ta
            a = ta
            b = -1
            c = tc
        Else
            ' calculate as x as a function of y
            Dim ta As Single = p.X / p.Y
            Dim tc As Single = x - y * ta
            a = -1
            b = ta
            c = tc
        End If
        ' Normalise the coefs of the line to keep
        ' the numbers on manageable scales
        If Math.Abs(a) > Math.Abs(b) Then
            b = b / a
            c = c / a
            a = 1
        Else
            a = a / b
            c = c / b
            b = 1
        End If
    End Sub

#End Region

#Region " Operators "

    '// Comparison operators.
    '// Compares first X coordinates and if the same then the Y coordinate.

    '/ <summary>
    '/ Compare to see if two points are equal
    '/ </summary>
    '/ <param name="l">l hand argument</param>
    '/ <param name="r">r hand argument</param>
    '/ <returns>boolean true or false if the points are equal 1 or -1</returns>
    Public Shared Operator =(ByVal l As Vector2f, ByVal r As Vector2f) As Boolean
        ' Nothing equals Nothing, Nothing never equals an instance, and two instances are equal
        ' when their X and Y match, whatever their keys.
        If (l Is r) Then 'also if both are null
            Return True
        End If
        If (l Is Nothing OrElse r Is Nothing) Then
            Return False
        End If
        Return (l.CompareTo(r) = 0)
    End Operator

    Public Shared Operator <>(val1 As Vector2f, val2 As Vector2f) As Boolean
        Return Not (val1 = val2)
    End Operator

    ''' <summary>
    ''' The ordering operators treat Nothing as smaller than any instance. So v &gt; Nothing and
    ''' Nothing &lt; v are True, while a reference compared with itself is neither greater nor
    ''' smaller than itself.
    ''' </summary>
    Public Shared Operator >(ByVal l As Vector2f, ByVal r As Vector2f) As Boolean
        If (l Is r) Then
            Return False
        End If
        If (r Is Nothing) Then 'if reversed order Nothing is <
            Return True
        End If
        If (l Is Nothing) Then
            Return False
        End If
        Return (l.CompareTo(r) > 0)
    End Operator

    Public Shared Operator <(ByVal l As Vector2f, ByVal r As Vector2f) As Boolean
        If (l Is r) Then
            Return False
        End If
        If (r Is Nothing) Then 'if reversed order Nothing is <
            Return False
        End If
        If (l Is Nothing) Then
            Return True
        End If
        Return (l.CompareTo(r) < 0)
    End Operator
    Public Shared Operator >=(ByVal l As Vector2f, ByVal r As Vector2f) As Boolean
        If (l Is r) Then
            Return True
        End If
        If (r Is Nothing) Then 'if reversed order Nothing is <
            Return True
        End If
        If (l Is Nothing) Then
            Return False
        End If
        Return (l.CompareTo(r) >= 0)
    End Operator
    Public Shared Operator <=(ByVal l As Vector2f, ByVal r As Vector2f) As Boolean
        If (l Is r) Then
            Return True
        End If
        If (r Is Nothing) Then 'if reversed order Nothing is <
            Return False
        End If
        If (l Is Nothing) Then
            Return True
        End If
        Return (l.CompareTo(r) <= 0)
    End Operator
    '// Translate by Vector
    '/ <summary>
    '/ Translate by a distance
    '/ Keep the ids intact especially the parent
    '/ </summary>
    '/ <param name="l">point</param>
    '/ <param name="r">distance</param>
    '/ <returns>translated point</returns>
    Public Shared Operator +(ByVal l As Vector2f, ByVal r As Vector2f) As Vector2f
        ' The result keeps the left operand's key but not its ID or selection, and it is a new
        ' instance, so neither operand is changed.
        Return New Vector2f(l.Key, l._x + r._x, l._y + r._y)
    End Operator

    Public Shared Operator -(ByVal l As Vector2f, ByVal r As Vector2f) As Vector2f
        Return New Vector2f(l.Key, l._x - r._x, l._y - r._y)
    End Operator

    Public Shared Operator *(ByVal l As Vector2f, ByVal r As Single) As Vector2f
        Return New Vector2f(l.Key, l._x * r, l._y * r)
    End Operator

    Public Shared Operator *(ByVal r As Single, ByVal l As Vector2f) As Vector2f
        Return New Vector2f(l.Key, l._x * r, l._y * r)
    End Operator

    Public Shared Operator /(ByVal l As Vector2f, ByVal r As Single) As Vector2f
        ' Dividing by zero follows Single arithmetic and produces Infinity or NaN coordinates
        ' rather than an exception.
        Return New Vector2f(l.Key, l._x / r, l._y / r)
    End Operator

    Public Shared Operator -(ByVal p As Vector2f) As Vector2f
        Return New Vector2f(p.Key, -p._x, -p._y)
    End Operator

#End Region

#Region " Modify this point "

    ''' <summary>
    ''' Goes through the X and Y properties, so the point is marked unsaved only when a coordinate
    ''' actually changes, for example not when adding (0, 0).
    ''' </summary>
    Public Sub IncreaseBy(ByVal v As Vector2f)
        X += v.X
        Y += v.Y
    End Sub

    Public Sub IncreaseBy(ByVal x As Single, ByVal y As Single)
        Me.X += x
        Me.Y += y
    End Sub

    Public Sub DecreaseBy(ByVal v As Vector2f)
        X -= v.X
        Y -= v.Y
    End Sub

    Public Sub DecreaseBy(ByVal x As Single, ByVal y As Single)
        Me.X -= x
        Me.Y -= y
    End Sub

    Public Sub MultiplyBy(ByVal v As Single)
        Me.X *= v
        Me.Y *= v
    End Sub

    Public Sub DivideBy(ByVal v As Single)
        Me.X /= v
        Me.Y /= v
    End Sub

    Public Overloads Sub Negate()
        Me.X = -Me.X
        Me.Y = -Me.Y
    End Sub
#End Region

#Region " Polar/Rectangular "

    ''' <summary>
    ''' Packs the polar form into a new point, with the radius in X and the angle in radians in Y.
    ''' For example, (0, 2) becomes (2, pi/2).
    ''' </summary>
    Public Function ToPolar() As Vector2f
        Return New Vector2f(CSng((Math.Sqrt(_x * _x + _y * _y))), CSng((Math.Atan2(_y, _x))))
    End Function

    Public Function ToRectangular() As Vector2f
        ' Reads X as the radius and Y as the angle in radians, the reverse of ToPolar. (2, pi/2)
        ' maps back to about (0, 2).
        Return New Vector2f(_x * CSng(Math.Cos(_y)), _x * CSng(Math.Sin(_y)))
    End Function

#End Region

#Region " Line segment  "
    '// Get the intersection with a horizontal line
    Public Function GetXIntersection(ByVal y As Single, ByVal p1 As Vector2f, ByRef x As Single) As Boolean
        ' Intersects the segment from this point to p1 with the horizontal line at height y. x is
        ' written only when the method returns True.
        If _y = p1._y Then
            Return False 'line segment is horizontal	
        End If
        ' The range test includes both endpoints. For this = (0, 0), p1 = (4, 2) and y = 1, x = 0
        ' - (-1 / -2) * (-4) = 2.
        If ((y >= _y AndAlso y <= p1._y) OrElse (y >= p1._y AndAlso y <= _y)) Then
            x = _x - (_y - y) / (_y - p1._y) * (_x - p1._x)
            Return True
        End If
        Return False
    End Function

    '// Get the intersection with a vertical line
    Public Function GetYIntersection(ByVal x As Single, ByVal p1 As Vector2f, ByRef y As Single) As Boolean
        ' Mirror of GetXIntersection for the vertical line at x. A vertical segment returns False
        ' even when it lies on that line.
        If _x = p1._x Then
            Return False 'line segment is vertical
        End If
        If ((x >= _x AndAlso x <= p1._x) OrElse (x >= p1._x AndAlso x <= _x)) Then
            y = _y - (_x - x) / (_x - p1._x) * (_y - p1._y)
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Projects this point onto the segment from p0 to p1. ip receives the foot of the
    ''' perpendicular and d the distance to it. When the projection falls outside the segment, or
    ''' the segment has near-zero length, the method returns False with the nearest endpoint and its
    ''' distance.
    ''' </summary>
    Public Function PointLineSegmentIntersection(ByVal p0 As Vector2f, ByVal p1 As Vector2f, ByRef ip As Vector2f, ByRef d As Single) As Boolean '


        Dim ll As Single = p0.DistanceTo(p1)
        If ll < 0.00000001 Then
            ' Protect against ill-conditioned lines
            ip = New Vector2f(p1)
            d = DistanceTo(p1)
            Return False
        End If

        Dim u As Single = ((_x - p0._x) * (p1._x - p0._x) + (_y - p0._y) * (p1._y - p0._y))
        ' u is the projection parameter: 0 at p0 and 1 at p1. For p0 = (0, 0), p1 = (2, 0) and the
        ' point (1, 1), u = 2 / 4 = 0.5, so ip = (1, 0) and d = 1.
        u = u / (ll * ll)
        ' The small tolerance keeps projections that land just past an endpoint through rounding
        ' inside the segment. For the point (3, 1) with the segment above, u = 1.5, so p1 is
        ' reported with d of about 1.414.
        If ((u < -0.0000001) Or (u > 1.0000001)) Then
            ' Intersection is not within the line segment
            ' Dose not make sense for the project we output the closest endpoint/ distance
            Dim dp0 As Single = DistanceTo(p0)
            Dim dp1 As Single = DistanceTo(p1)
            ' When both endpoints are equally distant, p0 is reported.
            If dp0 > dp1 Then
                d = dp1
                ip = New Vector2f(p1)
                Return False
            End If
            d = dp0
            ip = New Vector2f(p0)
            Return False
        End If

        ' Compute closest point on the line (rather then the line segment)
        Dim intx As Single = p0._x + u * (p1._x - p0._x) '// the point of intersection
        Dim inty As Single = p0._y + u * (p1._y - p0._y)
        ip = New Vector2f(intx, inty)

        ' Compute the distance to the closest point in the line (rather then the line-segment)
        d = DistanceTo(ip)

        Return True

    End Function

    ''' <summary>
    ''' Same projection as PointLineSegmentIntersection but onto the infinite line, so u is never
    ''' range-checked. False is returned only when p0 and p1 are nearly coincident.
    ''' </summary>
    Public Function PointLineIntersection(ByVal p0 As Vector2f, ByVal p1 As Vector2f, ByRef ip As Vector2f, ByRef d As Single) As Boolean '

        Dim ll As Single = p0.DistanceTo(p1)
        If ll < 0.00000001 Then
            ' Protect against ill-conditioned lines
            ip = New Vector2f(p1)
            d = DistanceTo(p1)
            Return False
        End If

        Dim u As Single = ((_x - p0._x) * (p1._x - p0._x) + (_y - p0._y) * (p1._y - p0._y))
        u = u / (ll * ll)

        ' Compute closest point on the line (rather then the line segment)
        Dim intx As Single = p0._x + u * (p1._x - p0._x) '// the point of intersection
        Dim inty As Single = p0._y + u * (p1._y - p0._y)
        ip = New Vector2f(intx, inty)

        ' Compute the distance to the closest point in the line (rather then the line-segment)
        d = DistanceTo(ip)

        Return True

    End Function
#End Region

#Region " Area & Rotate"
    Public Overloads Function Area(ByVal p1 As Vector2f, ByVal p2 As Vector2f) As Double
        Return Area(p1.X, p1.Y, p2.X, p2.Y)
    End Function
    ''' <summary>
    ''' Signed triangle area of this point, p1 and p2, positive when they run counter-clockwise. For
    ''' (0, 0), (1, 0) and (0, 1), the three terms sum to 1, so the area is 0.5.
    ''' </summary>
    Public Overloads Function Area(ByVal p1x As Single, ByVal p1y As Single, ByVal p2x As Single, ByVal p2y As Single) As Single
        Dim aTot As Single
        aTot = _x * p1y - p1x * _y
        aTot += p1x * p2y - p2x * p1y
        aTot += p2x * _y - _x * p2y
        Return (aTot / 2)
    End Function

    Public Overloads Sub Rotate(ByVal origin As Vector2f, ByVal angle As Single)
        Rotate(origin.X, origin.Y, angle)
    End Sub

    Public Overloads Sub Rotate(ByVal angle As Single)
        ' Rotates about (0, 0) by passing this point's own fields to RotateZ as both the source
        ' and the destination coordinates.
        SYMENIAUtilities.Geometry.RotateZ(_x, _y, 0, 0, angle, _x, _y)
    End Sub

    Public Overloads Sub Rotate(ByVal originX As Single, ByVal originY As Single, ByVal angle As Single)
        SYMENIAUtilities.Geometry.RotateZ(_x, _y, originX, originY, angle, _x, _y)
    End Sub

#End Region

#Region "Triangle"
    ''' <summary>
    ''' Twice the signed area of the corner formed by this point, p1 and p2. For (0, 0), (1, 0) and
    ''' (0, 1), atot = 1 &gt; 0, so the corner is CONVEX in a counter-clockwise polygon and CONCAVE
    ''' in a clockwise one. Collinear points give NEITHER.
    ''' </summary>
    Public Function TestVertex(ByVal p1 As Vector2f, ByVal p2 As Vector2f, ByVal isClockwisePolygon As Boolean) As VERTEXTYPE
        Dim atot As Single = 0
        atot += _x * p1._y - p1._x * _y
        atot += p1._x * p2._y - p2._x * p1._y
        atot += p2._x * _y - _x * p2._y
        If (atot < 0) Then '// concave
            If isClockwisePolygon Then
                Return VERTEXTYPE.CONVEX
            Else
                Return VERTEXTYPE.CONCAVE
            End If
        ElseIf atot > 0 Then
            If isClockwisePolygon Then
                Return VERTEXTYPE.CONCAVE
            Else
                Return VERTEXTYPE.CONVEX
            End If
        Else
            Return VERTEXTYPE.NEITHER
        End If
    End Function


    ' // Helper function to determine if point is in triangle
    Public Function IsInsideTriangleExcludeBoundary(ByVal p0 As Vector2f, ByVal p1 As Vector2f, ByVal p2 As Vector2f) As Boolean

        ' Points on the triangle's edges are rejected through Polygon2f's boundary test before the
        ' barycentric test. The final check also uses a strict u + v < 1.
        Dim tempPointList As New Polygon2f()
        tempPointList.AddRange(New Vector2f() {p0, p1, p2})

        Dim u, v As Single
        If tempPointList.PointOnPolygonBoundary(Me) Then
            Return False 'on boundary
        End If
        IsInsideTriangleHelper(p0, p1, p2, u, v)
        Return (u >= 0 And v >= 0 And (u + v) < 1)
    End Function


    Public Function IsInsideTriangleExcludeBoundary(ByVal p0x As Single, ByVal p0y As Single,
                                     ByVal p1x As Single, ByVal p1y As Single,
                                     ByVal p2x As Single, ByVal p2y As Single) As Boolean
        Return IsInsideTriangleExcludeBoundary(New Vector2f(p0x, p0y), New Vector2f(p1x, p1y), New Vector2f(p2x, p2y))
    End Function


    Public Function IsInsideTriangleIncludeBoundary(ByVal p0 As Vector2f, ByVal p1 As Vector2f, ByVal p2 As Vector2f) As Boolean
        Return IsInsideTriangleIncludeBoundary(p0.X, p0.Y, p1.X, p1.Y, p2.X, p2.Y)
    End Function

    Private Function DistSq(p0x As Single, p0y As Single, p1x As Single, p1y As Single) As Single
        Return (p1x - p0x) * (p1x - p0x) + (p1y - p0y) * (p1y - p0y)
    End Function

    ' // Helper function to determine if point is in triangle
    Public Function IsInsideTriangleIncludeBoundary(ByVal p0x As Single, ByVal p0y As Single,
                                    ByVal p1x As Single, ByVal p1y As Single,
                                    ByVal p2x As Single, ByVal p2y As Single) As Boolean

        ' An edge counts when the point lies inside the edge's bounding box and area squared <=
        ' 0.00000025 * length squared. Since area = length * distance / 2, this means the
        ' perpendicular distance is at most 0.001.
        If (X >= Math.Min(p0x, p1x) AndAlso X <= Math.Max(p0x, p1x) AndAlso
            Y >= Math.Min(p0y, p1y) AndAlso Y <= Math.Max(p0y, p1y)) AndAlso
            Math.Pow(Math.Abs(Area(p0x, p0y, p1x, p1y)), 2) <= 0.00000025 * DistSq(p0x, p0y, p1x, p1y) Then
            Return True
        End If
        If (X >= Math.Min(p1x, p2x) AndAlso X <= Math.Max(p1x, p2x) AndAlso
            Y >= Math.Min(p1y, p2y) AndAlso Y <= Math.Max(p1y, p2y)) AndAlso
            Math.Pow(Math.Abs(Area(p1x, p1y, p2x, p2y)), 2) <= 0.00000025 * DistSq(p1x, p1y, p2x, p2y) Then
            Return True
        End If
        If (X >= Math.Min(p2x, p0x) AndAlso X <= Math.Max(p2x, p0x) AndAlso
            Y >= Math.Min(p2y, p0y) AndAlso Y <= Math.Max(p2y, p0y)) AndAlso
            Math.Pow(Math.Abs(Area(p2x, p2y, p0x, p0y)), 2) <= 0.00000025 * DistSq(p2x, p2y, p0x, p0y) Then
            Return True
        End If

        Dim u, v As Single
        Me.IsInsideTriangleHelper(p0x, p0y, p1x, p1y, p2x, p2y, u, v)
        ' Unlike the exclude-boundary variant, u + v equal to 1 counts as inside.
        Return (u >= 0 And v >= 0 And (u + v) <= 1)
    End Function


    ''' <summary>
    ''' Barycentric test: u weights the p0-to-p2 edge and v the p0-to-p1 edge. For triangle (0, 0),
    ''' (1, 0), (0, 1) and point (0.25, 0.25), the dot products are 1, 0, 0.25, 1 and 0.25, so u = v
    ''' = 0.25 and the point is inside.
    ''' </summary>
    Private Sub IsInsideTriangleHelper(ByVal p0x As Single, ByVal p0y As Single,
                                    ByVal p1x As Single, ByVal p1y As Single,
                                    ByVal p2x As Single, ByVal p2y As Single,
                                    ByRef u As Single, ByRef v As Single)

        Dim v0x As Single = p2x - p0x
        Dim v0y As Single = p2y - p0y
        Dim v1x As Single = p1x - p0x
        Dim v1y As Single = p1y - p0y
        Dim v2x As Single = X - p0x
        Dim v2y As Single = Y - p0y


        Dim dot00 As Single = v0x * v0x + v0y * v0y
        Dim dot01 As Single = v0x * v1x + v0y * v1y
        Dim dot02 As Single = v0x * v2x + v0y * v2y
        Dim dot11 As Single = v1x * v1x + v1y * v1y
        Dim dot12 As Single = v1x * v2x + v1y * v2y

        ' Despite its name, this is the denominator itself, not its inverse. For collinear
        ' vertices it is zero, and the Single division gives Infinity or NaN, which makes the
        ' callers' comparisons return False.
        Dim invDenom As Single = dot00 * dot11 - dot01 * dot01
        u = (dot11 * dot02 - dot01 * dot12) / invDenom
        v = (dot00 * dot12 - dot01 * dot02) / invDenom
    End Sub

    Private Sub IsInsideTriangleHelper(ByVal p0 As Vector2f, ByVal p1 As Vector2f, ByVal p2 As Vector2f, ByRef u As Single, ByRef v As Single)
        IsInsideTriangleHelper(p0.X, p0.Y, p1.X, p1.Y, p2.X, p2.Y, u, v)
    End Sub

#End Region


#Region " save file "
    Public Function IsKeyValid() As Boolean
        ' Only INVALID_KEY counts as having no key.
        Return (_key <> INVALID_KEY)
    End Function

    ''' <summary>
    ''' True from construction, so a new point needs saving until MarkAsSaved is called.
    ''' </summary>
    Private _notSaved As Boolean = True
    Public Overridable Function NeedsSaving() As Boolean
        Return _notSaved
    End Function

    Public Overridable Sub MarkAsSaved()
        _notSaved = False
    End Sub

    ''' <summary>
    ''' Equality covers only X and Y and ignores key, ID and selection, matching CompareTo and the =
    ''' operator.
    ''' </summary>
    Public Overrides Function Equals(ByVal obj As Object) As Boolean
        Dim p As Vector2f = TryCast(obj, Vector2f)
        If p IsNot Nothing Then
            Dim test As Boolean = (_x = p._x AndAlso _y = p._y)

            Return test
        End If

        Return False
    End Function

    Public Overrides Function GetHashCode() As Integer
        ' The hashes are added in a Long so the sum cannot overflow. Masking with Integer.MaxValue
        ' keeps the result non-negative.
        Dim hash As Long = CLng(_x.GetHashCode()) + _y.GetHashCode()
        Return CInt(hash And Integer.MaxValue)
    End Function

    ''' <summary>
    ''' Copies ID, key, coordinates and selection but not the unsaved flag. DirectCast throws
    ''' InvalidCastException if obj is not a Vector2f, and copying an instance onto itself returns
    ''' immediately.
    ''' </summary>
    Public Overridable Sub MemberCopy(ByVal obj As Object)
        If Object.ReferenceEquals(Me, obj) Then
            Return
        End If

        Dim p As Vector2f = DirectCast(obj, Vector2f)

        _id = p._id
        _key = p._key
        _x = p._x
        _y = p._y
        _selected = p._selected

    End Sub

    ''' <summary>
    ''' Empty overridable hook for derived classes.
    ''' </summary>
    Public Overridable Sub Validate()
    End Sub
#End Region

End Class

''' <summary>
''' Orders by distance from the origin, so vectors of equal length compare as equal whatever their
''' direction.
''' </summary>
Public Class Vector2fByLengthComparer
    Implements IComparer
    Implements IComparer(Of Vector2f)

    Public Function Compare(a As Object, b As Object) As Integer Implements IComparer.Compare
        Dim one As Vector2f = DirectCast(a, Vector2f)
        Dim two As Vector2f = DirectCast(b, Vector2f)

        Return Compare(one, two)
    End Function

    Public Function Compare(ByVal a As Vector2f, ByVal b As Vector2f) As Integer Implements IComparer(Of Vector2f).Compare
        Return a.Length.CompareTo(b.Length)
    End Function
End Class

''' <summary>
''' Orders pairs by their Single key alone and ignores the point.
''' </summary>
Public Class Vector2fPairComparer
    Implements IComparer(Of KeyValuePair(Of Single, Vector2f))

    Public Function Compare(a As KeyValuePair(Of Single, Vector2f), b As KeyValuePair(Of Single, Vector2f)) As Integer Implements IComparer(Of KeyValuePair(Of Single, Vector2f)).Compare
        Return a.Key.CompareTo(b.Key)
    End Function
End Class

''' <summary>
''' Gives the same X-then-Y order as Vector2f.CompareTo.
''' </summary>
Public Class Vector2fByXComparer
    Implements IComparer
    Implements IComparer(Of Vector2f)

    Public Function Compare(ByVal a As Object, ByVal b As Object) As Integer Implements IComparer.Compare
        Dim one As Vector2f = DirectCast(a, Vector2f)
        Dim two As Vector2f = DirectCast(b, Vector2f)
        Return Compare(one, two)
    End Function

    Public Function Compare(ByVal a As Vector2f, ByVal b As Vector2f) As Integer Implements IComparer(Of Vector2f).Compare
        If a.X = b.X Then
            Return a.Y.CompareTo(b.Y)
        End If
        Return a.X.CompareTo(b.X)
    End Function
End Class

''' <summary>
''' Orders by Y first and uses X only to break ties. (5, 1) sorts before (0, 2).
''' </summary>
Public Class Vector2fByYComparer
    Implements IComparer
    Implements IComparer(Of Vector2f)

    Public Function Compare(ByVal a As Object, ByVal b As Object) As Integer Implements IComparer.Compare
        Dim one As Vector2f = DirectCast(a, Vector2f)
        Dim two As Vector2f = DirectCast(b, Vector2f)
        Return Compare(one, two)
    End Function

    Public Function Compare(ByVal a As Vector2f, ByVal b As Vector2f) As Integer Implements IComparer(Of Vector2f).Compare
        If a.Y = b.Y Then
            Return a.X.CompareTo(b.X)
        End If
        Return a.Y.CompareTo(b.Y)
    End Function

End Class
End Namespace
