Imports System.IO
Imports System.Xml.Serialization
Imports SYMENIA.CalroTec.Utilities


Namespace CalroTec.Geometry
''' <summary>
''' A 3x3 (single precision) matrix
''' - Column major ordering:
'''  [   column 0  column 1  column 2   ]
'''  [ XX        YX        ZX     row 0 ]
'''  [ XY        YY        ZY     row 1 ]
'''  [ XZ        YZ        ZZ     row 2 ]
''' </summary>
''' <remarks>This class is meant to be used as a privately-held immutable structure.</remarks>
<Serializable>
<XmlRoot("Matrix")>
Public Class Matrix3f
    Implements ICloneable, AcceptsVisitors

    ''' <summary>
    ''' A sentinel meaning no storage key has been assigned. Used by IsKeyValid and XMLKey.
    ''' </summary>
    Private Const INVALID_KEY As Integer = -1

#Region " CONSTRUCTORS "

    ' Default constructor
    Public Sub New()
    End Sub

    ' Constructor by key (used when loading)
    Public Sub New(key As Integer)
        _key = key
    End Sub

    ''' <summary>
    ''' Constructor that is a rotation about the given position
    ''' </summary>
    ''' <param name="pitch">Rotation about Y (in radians)</param>
    ''' <param name="yaw">Rotation about Z (in radians)</param>
    ''' <param name="roll">Rotation about X (in radians)</param>
    Public Sub New(pitch As Single, yaw As Single, roll As Single)
        Dim rot1 = New Matrix3f
        ' Pitch is negated, so a positive pitch turns the opposite way from
        ' SetYRotationFromAngle(pitch).
        rot1.SetYRotationFromAngle(-pitch)
        Dim rot2 = New Matrix3f
        rot2.SetZRotationFromAngle(yaw)
        Dim rot3 = New Matrix3f
        rot3.SetXRotationFromAngle(roll)
        ' With the reversed operator this equals rot1.MultiplyBy(rot2).MultiplyBy(rot3). Under
        ' MultiplyBy a vector is turned by roll about X first, then yaw about Z, then by -pitch
        ' about Y.
        MemberCopy(rot3 * rot2 * rot1)
    End Sub

    ''' <summary>
    ''' Allows construction from separate values
    ''' </summary>
    ''' <param name="xx">Indicies are [valueColumn, valueLine]</param>
    ''' <param name="xy"></param>
    ''' <param name="xz"></param>
    ''' <param name="yx"></param>
    ''' <param name="yy"></param>
    ''' <param name="yz"></param>
    ''' <param name="zx"></param>
    ''' <param name="zy"></param>
    ''' <param name="zz"></param>
    Public Sub New(xx As Single, xy As Single, xz As Single, yx As Single, yy As Single, yz As Single,
                   zx As Single, zy As Single, zz As Single)
        ' The storage is column major: indices 0 to 2 hold column 0, which is XX, XY, XZ.
        _data(0) = xx
        _data(1) = xy
        _data(2) = xz
        _data(3) = yx
        _data(4) = yy
        _data(5) = yz
        _data(6) = zx
        _data(7) = zy
        _data(8) = zz
    End Sub

    ''' <summary>
    ''' Constructor by key and individual values (used when loading)
    ''' </summary>
    Public Sub New(key As Integer, xx As Single, xy As Single, xz As Single, yx As Single, yy As Single,
                   yz As Single, zx As Single, zy As Single, zz As Single)
        _key = key
        _data(0) = xx
        _data(1) = xy
        _data(2) = xz
        _data(3) = yx
        _data(4) = yy
        _data(5) = yz
        _data(6) = zx
        _data(7) = zy
        _data(8) = zz
    End Sub

    ''' <summary>
    ''' Allows construction from array of numbers
    ''' </summary>
    Public Sub New(data() As Single)
        ' Exactly nine values are required, in XX, XY, XZ, YX, YY, YZ, ZX, ZY, ZZ order. They are
        ' copied, so the caller's array is not kept.
        If data.Length <> _data.Length Then Throw New InvalidDataException("Matrix m{" & data.Length & "} must contain exactly nine elements")
        For i As Integer = 0 To _data.Length - 1
            _data(i) = data(i)
        Next i
    End Sub

    ''' <summary>
    ''' Constructor by key and array of numbers (used when loading)
    ''' </summary>
    Public Sub New(key As Integer, data() As Single)
        If data.Length <> _data.Length Then Throw New InvalidDataException("Matrix m{" & data.Length & "} must contain exactly nine elements")
        _key = key
        For i As Integer = 0 To _data.Length - 1
            _data(i) = data(i)
        Next i
    End Sub

    ' Allows copy construction
    Public Sub New(p As Matrix3f)
        ' Values are copied element by element, so the new matrix does not share the source array.
        ' It does share its key and ID.
        MemberCopy(p)
    End Sub

    ' Constructor by key and matrix (used when loading)
    Public Sub New(key As Integer, p As Matrix3f)
        ' The copy brings the source key, so the given key must be set after it.
        MemberCopy(p)
        _key = key
    End Sub

    Public Overrides Function ToString() As String
        ' Values are listed column by column, separated by "; ". The identity gives "1.000, 0.000,
        ' 0.000; 0.000, 1.000, 0.000; 0.000, 0.000, 1.000", with the current culture's decimal
        ' separator.
        Return ToString("F3")
    End Function


    Public Overloads Function ToString(format As String) As String
        Return XX.ToString(format) & ", " & XY.ToString(format) & ", " & XZ.ToString(format) & "; " &
               YX.ToString(format) & ", " & YY.ToString(format) & ", " & YZ.ToString(format) & "; " &
               ZX.ToString(format) & ", " & ZY.ToString(format) & ", " & ZZ.ToString(format)
    End Function


    ' Converts Matrix3f to Matrix3d
    Public Function ToMatrix3d() As Matrix3d
        Return New Matrix3d(_data(0), _data(1), _data(2), _data(3), _data(4), _data(5), _data(6), _data(7), _data(8))
    End Function

    ' Since the class is effectively immutable, we need a way to set the data when we need to.  Flatten allows us to both modify
    ' the data as well as reconstitute it.
    Public Function Flatten() As Single()
        ' This is the live backing array, not a copy. Writing to it changes this matrix but does
        ' not set _notSaved.
        Return _data
    End Function

    Private _id As Integer = 0

    <XmlIgnore>
    Public Property ID As Integer
        Get
            Return _id
        End Get
        Set(value As Integer)
            ' Changing the ID does not mark the matrix as unsaved, unlike Key and the value
            ' setters.
            If _id <> value Then _id = value
        End Set
    End Property

    Private _key As Integer = INVALID_KEY

    <XmlIgnore>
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

    <XmlAttribute("Key")>
    Public Property XMLKey As String
        Get
            ' Returning Nothing makes XmlSerializer omit the Key attribute for a matrix with no
            ' key.
            If _key = INVALID_KEY Then Return Nothing
            Return _key.ToString
        End Get
        Set(value As String)
            Dim newValue As Integer = INVALID_KEY
            If Integer.TryParse(value, newValue) Then
                If _key <> newValue Then
                    _key = newValue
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

    Public Property Data As String
        Get
            Return Conversion.Array1DToString(_data, -1)
        End Get
        Set(value As String)
            ' The backing array is replaced, so arrays obtained earlier from Flatten or Values no
            ' longer track this matrix. The matrix is marked unsaved even if the text is
            ' unchanged.
            _data = Conversion.StringToArray1D_Single(value)
            _notSaved = True
        End Set
    End Property

#End Region

#Region " ACCESSORS AND OPERATORS "

    ''' <summary>
    ''' Exact Single comparison of the nine values only. Key, ID and save state are ignored. A NaN
    ''' entry makes a matrix unequal to itself.
    ''' </summary>
    Public Shared Operator =(m1 As Matrix3f, m2 As Matrix3f) As Boolean
        For i As Integer = 0 To 8
            If m1._data(i) <> m2._data(i) Then Return False
        Next
        Return True
    End Operator

    Public Shared Operator <>(m1 As Matrix3f, m2 As Matrix3f) As Boolean
        Return Not (m1 = m2)
    End Operator

    <XmlIgnore>
    Public Property XX As Single
        Get
            Return _data(0)
        End Get
        Set(value As Single)
            If _data(0) <> value Then
                _data(0) = value
                _notSaved = True
            End If
        End Set
    End Property

    <XmlIgnore>
    Public Property XY As Single
        Get
            Return _data(1)
        End Get
        Set(value As Single)
            If _data(1) <> value Then
                _data(1) = value
                _notSaved = True
            End If
        End Set
    End Property

    <XmlIgnore>
    Public Property XZ As Single
        Get
            Return _data(2)
        End Get
        Set(value As Single)
            If _data(2) <> value Then
                _data(2) = value
                _notSaved = True
            End If
        End Set
    End Property

    <XmlIgnore>
    Public Property YX As Single
        Get
            Return _data(3)
        End Get
        Set(value As Single)
            If _data(3) <> value Then
                _data(3) = value
                _notSaved = True
            End If
        End Set
    End Property

    <XmlIgnore>
    Public Property YY As Single
        Get
            Return _data(4)
        End Get
        Set(value As Single)
            If _data(4) <> value Then
                _data(4) = value
                _notSaved = True
            End If
        End Set
    End Property

    <XmlIgnore>
    Public Property YZ As Single
        Get
            Return _data(5)
        End Get
        Set(value As Single)
            If _data(5) <> value Then
                _data(5) = value
                _notSaved = True
            End If
        End Set
    End Property

    <XmlIgnore>
    Public Property ZX As Single
        Get
            Return _data(6)
        End Get
        Set(value As Single)
            If _data(6) <> value Then
                _data(6) = value
                _notSaved = True
            End If
        End Set
    End Property

    <XmlIgnore>
    Public Property ZY As Single
        Get
            Return _data(7)
        End Get
        Set(value As Single)
            If _data(7) <> value Then
                _data(7) = value
                _notSaved = True
            End If
        End Set
    End Property

    <XmlIgnore>
    Public Property ZZ As Single
        Get
            Return _data(8)
        End Get
        Set(value As Single)
            If _data(8) <> value Then
                _data(8) = value
                _notSaved = True
            End If
        End Set
    End Property

    ' Returns a copy of the transpose of the matrix
    Public Function Transpose() As Matrix3f
        ' The result is a new matrix with no key and ID 0.
        Return New Matrix3f With {.XX = XX, .YX = XY, .ZX = XZ, .XY = YX, .YY = YY, .ZY = YZ, .XZ = ZX, .YZ = ZY, .ZZ = ZZ}
    End Function

    ' Returns a copy of the inverse of the matrix
    <XmlIgnore>
    Public ReadOnly Property Inverse As Matrix3f
        Get
            Dim inv As New Matrix3f()
            inv.XX = _data(4) * _data(8) - _data(5) * _data(7)
            inv.YX = _data(5) * _data(6) - _data(3) * _data(8)
            inv.ZX = _data(3) * _data(7) - _data(4) * _data(6)
            inv.XY = _data(2) * _data(7) - _data(1) * _data(8)
            inv.YY = _data(0) * _data(8) - _data(2) * _data(6)
            inv.ZY = _data(1) * _data(6) - _data(0) * _data(7)
            inv.XZ = _data(1) * _data(5) - _data(2) * _data(4)
            inv.YZ = _data(2) * _data(3) - _data(0) * _data(5)
            inv.ZZ = _data(0) * _data(4) - _data(1) * _data(3)
            ' Cofactor expansion along XX, XY, XZ, reusing the adjugate entries just computed.
            Dim det As Single = _data(0) * inv.XX + _data(1) * inv.YX + _data(2) * inv.ZX
            ' Only an exact zero is rejected. A nearly singular matrix still returns very large
            ' entries.
            If det = 0 Then Throw New InvalidDataException("Determinant is zero.")
            ' The division builds a new matrix, so the inverse has no key.
            Return inv / det
        End Get
    End Property

    Private _data(8) As Single

    ''' <summary>
    ''' Returns a clone of this object.
    ''' </summary>
    Public Function Clone() As Object Implements ICloneable.Clone
        ' The clone carries the same key and ID as this object.
        Return New Matrix3f(Me)
    End Function

    ''' <summary>
    ''' Make this object Accept() a visit from the given visitor.
    ''' </summary>
    Public Sub Accept(visitor As Visitor) Implements AcceptsVisitors.Accept
        visitor.Visit(Me)
    End Sub

    Public Function Values() As Single()
        Return _data
    End Function

    ''' <summary>
    ''' Sets matrix to 0
    ''' </summary>
    Public Sub SetToZero()
        ' The setters mark the matrix unsaved only when a value actually changes.
        XX = 0 : XY = 0 : XZ = 0
        YX = 0 : YY = 0 : YZ = 0
        ZX = 0 : ZY = 0 : ZZ = 0
    End Sub

    ''' <summary>
    ''' Sets matrix to identity
    ''' </summary>
    Public Sub SetToIdentity()
        XX = 1 : XY = 0 : XZ = 0
        YX = 0 : YY = 1 : YZ = 0
        ZX = 0 : ZY = 0 : ZZ = 1
    End Sub

    Public Sub SetFrom(m As Matrix3f)
        ' Only values are copied. This matrix keeps its own key and ID, and it is marked unsaved
        ' only if some value differs.
        XX = m.XX : YX = m.YX : ZX = m.ZX
        XY = m.XY : YY = m.YY : ZY = m.ZY
        XZ = m.XZ : YZ = m.YZ : ZZ = m.ZZ
    End Sub

    ''' <summary>
    ''' Returns an identity matrix.
    ''' </summary>
    Public Shared Function Identity() As Matrix3f
        Dim m As New Matrix3f()
        m.SetToIdentity()
        Return m
    End Function

    ''' <summary>
    ''' Set the matrix to be a rotation by radians around the x axis:
    ''' <pre>1 0   0</pre>
    ''' <pre>0 Cw -Sw</pre>
    ''' <pre>0 Sw  Cw</pre>
    ''' </summary>
    Public Sub SetXRotationFromAngle(w As Single)
        XX = 1 : YX = 0 : ZX = 0
        ' Math.Cos and Math.Sin return Double. Each value is narrowed to Single on assignment.
        XY = 0 : YY = Math.Cos(w) : ZY = -Math.Sin(w)
        XZ = 0 : YZ = Math.Sin(w) : ZZ = Math.Cos(w)
    End Sub

    ''' <summary>
    ''' Set the matrix to be a rotation by radians around the y axis:
    ''' <pre> Cw 0 Sw</pre>
    ''' <pre> 0  1 0 </pre>
    ''' <pre>-Sw 0 Cw</pre>
    ''' </summary>
    Public Sub SetYRotationFromAngle(w As Single)
        XX = Math.Cos(w) : YX = 0 : ZX = Math.Sin(w)
        XY = 0 : YY = 1 : ZY = 0
        XZ = -Math.Sin(w) : YZ = 0 : ZZ = Math.Cos(w)
    End Sub

    ''' <summary>
    ''' Set the matrix to be a rotation by radians around the z axis:
    ''' <pre>Cw -Sw 0</pre>
    ''' <pre>Sw  Cw 0</pre>
    ''' <pre>0   0  1</pre>
    ''' </summary>
    Public Sub SetZRotationFromAngle(w As Single)
        XX = Math.Cos(w) : YX = -Math.Sin(w) : ZX = 0
        XY = Math.Sin(w) : YY = Math.Cos(w) : ZY = 0
        XZ = 0 : YZ = 0 : ZZ = 1
    End Sub

    Public Sub SetRotationFromQuaternion(q As Vector4f)
        ' Dividing by the squared norm lets non-unit quaternions work. For example, q = (0, 0, 1,
        ' 1) gives d = 2 and s = 1, so XX = 0, YX = -1, XY = 1, YY = 0, ZZ = 1, the same as
        ' SetZRotationFromAngle(pi/2).
        Dim d As Single = q.X * q.X + q.Y * q.Y + q.Z * q.Z + q.W * q.W
        Dim s As Single = 0
        ' A zero quaternion leaves s = 0, so the result is the identity instead of a division by
        ' zero.
        If d > 0 Then s = 2 / d

        Dim xs As Single = q.X * s
        Dim ys As Single = q.Y * s
        Dim zs As Single = q.Z * s
        Dim wxs As Single = q.W * xs
        Dim wys As Single = q.W * ys
        Dim wzs As Single = q.W * zs
        Dim xxs As Single = q.X * xs
        Dim xys As Single = q.X * ys
        Dim xzs As Single = q.X * zs
        Dim yys As Single = q.Y * ys
        Dim yzs As Single = q.Y * zs
        Dim zzs As Single = q.Z * zs

        XX = 1 - (yys + zzs) : YX = xys - wzs : ZX = xzs + wys
        XY = xys + wzs : YY = 1 - (xxs + zzs) : ZY = yzs - wxs
        XZ = xzs - wys : YZ = yzs + wxs : ZZ = 1 - (xxs + yys)
    End Sub

    ''' <summary>
    ''' Finds the matrix that rotates a vector in the src direction to the dst direction,
    ''' </summary>
    Public Shared Function GetRotationBetweenVectors(src As Vector3f, dst As Vector3f) As Matrix3f
        Dim inSrc As Vector3f = src.Normalize()
        Dim inDst As Vector3f = dst.Normalize()
        Dim cross As Vector3f = inSrc.Cross(inDst)
        Dim sin As Single = cross.Length()
        Dim cos As Single = inSrc.Dot(inDst)

        Dim rot As Matrix3f
        ' sin is a vector length, so it is never negative. The threshold is on the sine of the
        ' angle between the normalized inputs.
        If Math.Abs(sin) < 0.000001 Then
            'src and dst are close to the same direction, so just check if they are parallel or anti-parallel

            If cos > 0 Then
                'the vectors are close to parallel
                rot = Identity()
                Return rot
            Else
                'the vectors are close to anti-parallel
                'we return a rotation of 180 degrees around the x axis
                rot = New Matrix3f(1, 0, 0,
                                    0, -1, 0,
                                    0, 0, -1)
                Return rot
            End If
        End If

        ' general case
        Dim crossMatrix As New Matrix3f(0, -cross.Z, cross.Y,
                                        cross.Z, 0, -cross.X,
                                        -cross.Y, cross.X, 0)

        ' we have sin and cos now (NOT theta and we don't need it!)
        rot = Identity() + crossMatrix + crossMatrix * crossMatrix * (1 - cos) / (sin * sin)

        Return rot
    End Function

    ''' <summary>
    ''' Compute the matrix-vector product of this by a vector
    ''' </summary>
    Public Function MultiplyBy(v As Vector3f) As Vector3f
        Return New Vector3f With {
            .X = XX * v.X + YX * v.Y + ZX * v.Z,
            .Y = XY * v.X + YY * v.Y + ZY * v.Z,
            .Z = XZ * v.X + YZ * v.Y + ZZ * v.Z
        }
    End Function

    ''' <summary>
    ''' Compute the matrix-matrix product of this by m
    ''' </summary>
    Public Function MultiplyBy(m As Matrix3f) As Matrix3f
        ' This is the standard product this x m in the column-major layout. For example, the
        ' result's XX is row 0 of this (XX, YX, ZX) times column 0 of m (XX, XY, XZ).
        Return New Matrix3f With {
            .XX = XX * m.XX + YX * m.XY + ZX * m.XZ,
            .YX = XX * m.YX + YX * m.YY + ZX * m.YZ,
            .ZX = XX * m.ZX + YX * m.ZY + ZX * m.ZZ,
            .XY = XY * m.XX + YY * m.XY + ZY * m.XZ,
            .YY = XY * m.YX + YY * m.YY + ZY * m.YZ,
            .ZY = XY * m.ZX + YY * m.ZY + ZY * m.ZZ,
            .XZ = XZ * m.XX + YZ * m.XY + ZZ * m.XZ,
            .YZ = XZ * m.YX + YZ * m.YY + ZZ * m.YZ,
            .ZZ = XZ * m.ZX + YZ * m.ZY + ZZ * m.ZZ
        }
    End Function

    Public Shared Operator +(m1 As Matrix3f, m2 As Matrix3f) As Matrix3f
        Return New Matrix3f(m1.XX + m2.XX, m1.XY + m2.XY, m1.XZ + m2.XZ,
                             m1.YX + m2.YX, m1.YY + m2.YY, m1.YZ + m2.YZ,
                             m1.ZX + m2.ZX, m1.ZY + m2.ZY, m1.ZZ + m2.ZZ)
    End Operator

    Public Shared Operator -(m1 As Matrix3f, m2 As Matrix3f) As Matrix3f
        Return New Matrix3f(m1.XX - m2.XX, m1.XY - m2.XY, m1.XZ - m2.XZ,
                             m1.YX - m2.YX, m1.YY - m2.YY, m1.YZ - m2.YZ,
                             m1.ZX - m2.ZX, m1.ZY - m2.ZY, m1.ZZ - m2.ZZ)
    End Operator

    ''' <summary>
    ''' Returns matrix-matrix concatenation
    ''' </summary>
    Public Shared Operator *(m1 As Matrix3f, m2 As Matrix3f) As Matrix3f
        ' Operator order is reversed relative to MultiplyBy: m1 * m2 equals m2.MultiplyBy(m1).
        ' With the vector operator this means the operators act on the transpose of what
        ' MultiplyBy uses.
        Return m2.MultiplyBy(m1)
    End Operator

    ''' <summary>
    ''' Returns matrix-vector multiplication
    ''' </summary>
    Public Shared Operator *(m As Matrix3f, v As Vector3f) As Vector3f
        ' This reads each column as a row, so m * v equals m.Transpose().MultiplyBy(v), not
        ' m.MultiplyBy(v).
        Return New Vector3f With {
            .X = m.XX * v.X + m.XY * v.Y + m.XZ * v.Z,
            .Y = m.YX * v.X + m.YY * v.Y + m.YZ * v.Z,
            .Z = m.ZX * v.X + m.ZY * v.Y + m.ZZ * v.Z
        }
    End Operator

    Public Shared Operator *(m As Matrix3f, c As Single) As Matrix3f
        Return _
            New Matrix3f(m.XX * c, m.XY * c, m.XZ * c, m.YX * c, m.YY * c, m.YZ * c, m.ZX * c, m.ZY * c, m.ZZ * c)
    End Operator

    Public Shared Operator /(m As Matrix3f, c As Single) As Matrix3f
        Return _
            New Matrix3f(m.XX / c, m.XY / c, m.XZ / c, m.YX / c, m.YY / c, m.YZ / c, m.ZX / c, m.ZY / c, m.ZZ / c)
    End Operator

#End Region

#Region " MISC MATH UTILITIES "

    ''' <summary>
    ''' Renormalizes the rotation matrix completely even if it has shear it may have introduced.
    ''' </summary>
    Public Function RenormalizeRotation() As Matrix3f
        Dim n As New Matrix3f()
        ' Extract the +Z axis
        Dim zLen As Single = CSng(Math.Sqrt(XZ * XZ + YZ * YZ + ZZ * ZZ))
        ' Normalize
        n.XZ = XZ / zLen
        n.YZ = YZ / zLen
        n.ZZ = ZZ / zLen

        ' Compute +X as the original +Y crossed with the new +Z.
        n.XX = n.ZZ * YY - n.YZ * ZY
        n.YX = n.XZ * ZY - n.ZZ * XY
        n.ZX = n.YZ * XY - n.XZ * YY

        ' Normalize the X axis
        Dim xLen As Single = CSng(Math.Sqrt(n.XX * n.XX + n.YX * n.YX + n.ZX * n.ZX))
        n.XX /= xLen
        n.YX /= xLen
        n.ZX /= xLen

        ' Compute +Y as +Z crossed with +X
        n.XY = n.ZX * n.YZ - n.YX * n.ZZ
        n.YY = n.XX * n.ZZ - n.ZX * n.XZ
        n.ZY = n.YX * n.XZ - n.XX * n.YZ

        ' Normalize the Y axis
        Dim yLen As Single = CSng(Math.Sqrt(n.XY * n.XY + n.YY * n.YY + n.ZY * n.ZY))
        n.XY /= yLen
        n.YY /= yLen
        n.ZY /= yLen
        Return n
    End Function

#End Region

#Region "Persistence"

    ''' <summary>
    ''' Starts True, so every new matrix, including results of arithmetic, reports that it needs
    ''' saving.
    ''' </summary>
    Private _notSaved As Boolean = True

    Public Function IsKeyValid() As Boolean
        Return _key <> INVALID_KEY
    End Function

    Public Overridable Function NeedsSaving() As Boolean
        Return _notSaved
    End Function

    Public Overridable Sub MarkAsSaved()
        _notSaved = False
    End Sub

    ' Copies all members of obj to this object
    Public Overridable Sub MemberCopy(obj As Object)
        ' Copying onto itself is skipped. A non-Matrix3f argument fails in CType.
        If Not ReferenceEquals(Me, obj) Then
            Dim m = CType(obj, Matrix3f)
            ' ID, key and values are copied, but not _notSaved, so the target keeps its own save
            ' state.
            _id = m._id
            _key = m._key
            For i As Integer = 0 To _data.Length - 1
                _data(i) = m._data(i)
            Next
        End If
    End Sub

    Public Sub Validate()

    End Sub

#End Region

End Class
End Namespace
