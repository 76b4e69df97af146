' Holds a 3×3 matrix of doubles in a nine-element array, with an ID, a cross-reference key and a
' dirty flag for saving. It can be filled as a rotation about one axis, from pitch/yaw/roll, from
' a quaternion or from one direction onto another. The math members combine, invert, transpose and
' re-orthonormalize matrices, returning new instances instead of changing this one. Taking the
' first letter of a component name as its row, operator * is the ordinary product, while
' a.MultiplyBy(b) returns b·a and MultiplyBy(v) applies the transpose. Component setters, Key,
' XMLKey and Data turn on the dirty flag, which NeedsSaving reads and MarkAsSaved clears.
Imports System.IO
Imports System.Text
Imports System.Xml.Serialization
Imports System.Drawing
Imports SYMENIA.CalroTec.Utilities


Namespace CalroTec.Geometry
    ''' <summary> 
    ''' Matrix3d class implements a square matrix of dimension
    ''' three. 
    ''' </summary>
    <Serializable(), XmlRoot("Matrix")>
    Public Class Matrix3d
        Implements ICloneable
        Implements AcceptsVisitors

#Region  "Construction"
        ''' <summary>
        ''' Builds a Z-axis rotation; see SetZRotationFromAngle for how the sign of angle differs
        ''' between the two ways of multiplying by a vector.
        ''' </summary>
        Public Shared Function FromRotationAngle(angle As Double) As Matrix3d
            Dim mat As New Matrix3d
            mat.SetZRotationFromAngle(angle)
            Return mat
        End Function

        Public Sub New()
        End Sub

        Public Sub New(key As Integer)
            _key = key
        End Sub

        ''' <summary>
        ''' Composes mX * mZ * mY, so under operator * with a vector the pitch matrix acts first,
        ''' then yaw, then roll; pitch is negated before its Y rotation is built.
        ''' </summary>
        Public Sub New(pitch As Double, yaw As Double, roll As Double)
            'Provide the means to get a rotation matrix from the same parameters 
            ' that were used to create the DirectionVector that it was generated from.
            Dim mY As New Matrix3d
            Dim mZ As New Matrix3d
            Dim mX As New Matrix3d
            mY.SetYRotationFromAngle(-pitch)
            mZ.SetZRotationFromAngle(yaw)
            mX.SetXRotationFromAngle(roll)
            MemberCopy(mX * mZ * mY)
        End Sub

        Public Sub New(
                          xx As Double, xy As Double, xz As Double,
                          yx As Double, yy As Double, yz As Double,
                          zx As Double, zy As Double, zz As Double
                      )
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

        Public Sub New(
                          key As Integer,
                          xx As Double, xy As Double, xz As Double,
                          yx As Double, yy As Double, yz As Double,
                          zx As Double, zy As Double, zz As Double
                      )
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
        ''' Copies in the same order as the nine-component constructor; any length other than nine
        ''' throws InvalidDataException.
        ''' </summary>
        Public Sub New(data() As Double)
            If data.Length = _data.Length Then
                For i As Integer = 0 To _data.Length - 1
                    _data(i) = data(i)
                Next
            Else
                Throw New InvalidDataException("Matrix m{" & data.Length & "} must contain exactly nine elements")
            End If
        End Sub

        Public Sub New(key As Integer, data() As Double)
            If data.Length = _data.Length Then
                _key = key
                For i As Integer = 0 To _data.Length - 1
                    _data(i) = data(i)
                Next
            Else
                Throw New InvalidDataException("Matrix m{" & data.Length & "} must contain exactly nine elements")
            End If
        End Sub

        Public Sub New(p As Matrix3d)
            MemberCopy(p)
        End Sub

        ''' <summary>
        ''' MemberCopy also copies p's key, so key has to be assigned after it.
        ''' </summary>
        Public Sub New(key As Integer, p As Matrix3d)
            MemberCopy(p)
            _key = key
        End Sub

#End Region

#Region "Methods"

#Region "Output and Conversion"
#End Region

#Region "Conversion"

        ''' <summary>
        ''' Three decimals by default, with rows split by "; ", so the identity prints as 1.000,
        ''' 0.000, 0.000; 0.000, 1.000, 0.000; 0.000, 0.000, 1.000, with the decimal mark following
        ''' the current culture.
        ''' </summary>
        Public Overrides Function ToString() As String
            Return ToString("F3")
        End Function

        Public Overloads Function ToString(format As String) As String
            Dim sb As New StringBuilder
            sb.Append(XX.ToString(format) & ", ")
            sb.Append(XY.ToString(format) & ", ")
            sb.Append(XZ.ToString(format) & "; ")
            sb.Append(YX.ToString(format) & ", ")
            sb.Append(YY.ToString(format) & ", ")
            sb.Append(YZ.ToString(format) & "; ")
            sb.Append(ZX.ToString(format) & ", ")
            sb.Append(ZY.ToString(format) & ", ")
            sb.Append(ZZ.ToString(format))
            Return sb.ToString
        End Function

        ''' <summary>
        ''' Each component is narrowed to Single, losing precision beyond about seven significant
        ''' digits.
        ''' </summary>
        Public Function ToMatrix3f() As Matrix3f
            Return New Matrix3f(
                                   CSng(_data(0)), CSng(_data(1)), CSng(_data(2)),
                                   CSng(_data(3)), CSng(_data(4)), CSng(_data(5)),
                                   CSng(_data(6)), CSng(_data(7)), CSng(_data(8)))
        End Function

#End Region

#Region "Flatten and Unflatten"

        ''' <summary>
        ''' Returns the internal array itself, not a copy, so writes into it change this matrix
        ''' without setting the dirty flag; Values behaves the same way.
        ''' </summary>
        Public Function Flatten() As Double()
            Return _data
        End Function

#End Region

#End Region

#Region "Properties and Attributes"

#Region "Declarations"
        ''' <summary>
        ''' Key value that means no cross-reference key; IsKeyValid and XMLKey test against it.
        ''' </summary>
        Private Const INVALID_KEY As Integer = -1

#End Region

#Region "Member Variables"
        ''' <summary>
        ''' Starts True, so every new matrix counts as unsaved; MemberCopy does not touch it, so a
        ''' copy stays unsaved too.
        ''' </summary>
        Private _notSaved As Boolean = True
        Private _id As Integer = 0  ' unique identifier for this matrix
        Private _key As Integer = INVALID_KEY ' unique index value for cross-referencing XML links
        ''' <summary>
        ''' Indexes 0-2 hold XX, XY, XZ, indexes 3-5 hold YX, YY, YZ, and indexes 6-8 hold ZX, ZY,
        ''' ZZ.
        ''' </summary>
        Private _data(8) As Double

#End Region

#Region "Public Properties"

        ''' <summary>
        ''' Unlike Key and the components, changing ID does not set the dirty flag, and ID is left
        ''' out of XML.
        ''' </summary>
        <XmlIgnore>
        Public Property ID As Integer
            Get
                Return _id
            End Get
            Set(value As Integer)
                If _id <> value Then
                    _id = value
                End If
            End Set
        End Property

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

        ''' <summary>
        ''' XML view of Key: the invalid key maps to Nothing, which XmlSerializer leaves out as an
        ''' attribute. On read, Nothing or text that does not parse as an Integer resets the key to
        ''' INVALID_KEY, and a parsed "-1" gives the same result.
        ''' </summary>
        <XmlAttribute("Key")>
        Public Property XMLKey As String
            Get
                If _key = INVALID_KEY Then
                    Return Nothing
                Else
                    Return _key.ToString
                End If
            End Get
            Set(value As String)
                Dim val As Integer = INVALID_KEY

                If Integer.TryParse(value, val) Then
                    If _key <> val Then
                        _key = val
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
        ''' Serialized text of the nine components, made and read by the Conversion helpers; the
        ''' setter replaces _data with whatever array the parse returns.
        ''' </summary>
        Public Property Data As String
            Get
                Return Conversion.Array1DToString(_data, -1)
            End Get

            Set(value As String)
                _data = Conversion.StringToArray1D_Double(value)
                _notSaved = True
            End Set
        End Property
#End Region

#Region "Operators"
        ''' <summary>
        ''' Compares all nine components exactly, ignoring ID and key, so values that differ only by
        ''' rounding compare unequal.
        ''' </summary>
        Public Shared Operator =(m1 As Matrix3d, m2 As Matrix3d) As Boolean
            For i As Integer = 0 To 8
                If m1._data(i) <> m2._data(i) Then
                    Return False
                End If
            Next
            Return True
        End Operator

        Public Shared Operator <>(m1 As Matrix3d, m2 As Matrix3d) As Boolean
            Return Not (m1 = m2)
        End Operator

#End Region

#Region "Component Accessors"

        ''' <summary>
        ''' Each component setter sets the dirty flag only when the value actually changes; the
        ''' eight that follow work the same way.
        ''' </summary>
        <XmlIgnore>
        Public Property XX() As Double
            Get
                Return _data(0)
            End Get

            Set(value As Double)
                If _data(0) <> value Then
                    _data(0) = value
                    _notSaved = True
                End If
            End Set
        End Property
        <XmlIgnore>
        Public Property XY() As Double
            Get
                Return _data(1)
            End Get

            Set(value As Double)
                If _data(1) <> value Then
                    _data(1) = value
                    _notSaved = True
                End If
            End Set
        End Property
        <XmlIgnore>
        Public Property XZ() As Double
            Get
                Return _data(2)
            End Get

            Set(value As Double)
                If _data(2) <> value Then
                    _data(2) = value
                    _notSaved = True
                End If
            End Set
        End Property
        <XmlIgnore>
        Public Property YX() As Double
            Get
                Return _data(3)
            End Get

            Set(value As Double)
                If _data(3) <> value Then
                    _data(3) = value
                    _notSaved = True
                End If
            End Set
        End Property
        <XmlIgnore>
        Public Property YY() As Double
            Get
                Return _data(4)
            End Get

            Set(value As Double)
                If _data(4) <> value Then
                    _data(4) = value
                    _notSaved = True
                End If
            End Set
        End Property
        <XmlIgnore>
        Public Property YZ() As Double
            Get
                Return _data(5)
            End Get

            Set(value As Double)
                If _data(5) <> value Then
                    _data(5) = value
                    _notSaved = True
                End If
            End Set
        End Property
        <XmlIgnore>
        Public Property ZX() As Double
            Get
                Return _data(6)
            End Get

            Set(value As Double)
                If _data(6) <> value Then
                    _data(6) = value
                    _notSaved = True
                End If
            End Set
        End Property
        <XmlIgnore>
        Public Property ZY() As Double
            Get
                Return _data(7)
            End Get

            Set(value As Double)
                If _data(7) <> value Then
                    _data(7) = value
                    _notSaved = True
                End If
            End Set
        End Property
        <XmlIgnore>
        Public Property ZZ() As Double
            Get
                Return _data(8)
            End Get

            Set(value As Double)
                If _data(8) <> value Then
                    _data(8) = value
                    _notSaved = True
                End If
            End Set
        End Property
#End Region

#Region "Derivative Properties"
        ''' <summary>
        ''' The result is a new matrix with the default ID and key, so only values carry over.
        ''' </summary>
        Public Function Transpose() As Matrix3d
            Return New Matrix3d() With {.XX = XX, .YX = XY, .ZX = XZ,
                                 .XY = YX, .YY = YY, .ZY = YZ,
                                 .XZ = ZX, .YZ = ZY, .ZZ = ZZ}
        End Function
        ''' <summary>
        ''' Builds the adjugate from the cofactors, gets the determinant by expanding along the
        ''' first row, then divides. Only an exactly zero determinant throws, so a nearly singular
        ''' matrix gives very large entries. Example: diag(2, 4, 5) has cofactors 20, 10, 8 and
        ''' determinant 2·20 = 40, and its inverse is diag(0.5, 0.25, 0.2).
        ''' </summary>
        <XmlIgnore>
        Public ReadOnly Property Inverse As Matrix3d
            Get
                Dim m As New Matrix3d()
                ' calculate "adjunt" (sometimes also called "adjugate")
                '      This is the formula for inverse:       1            _
                '                      inverse = --------- * adjunt(matrix)
                '                                determinant(matrix)       
                m.XX = _data(4) * _data(8) - _data(5) * _data(7)
                m.YX = _data(5) * _data(6) - _data(3) * _data(8)
                m.ZX = _data(3) * _data(7) - _data(4) * _data(6)
                m.XY = _data(2) * _data(7) - _data(1) * _data(8)
                m.YY = _data(0) * _data(8) - _data(2) * _data(6)
                m.ZY = _data(1) * _data(6) - _data(0) * _data(7)
                m.XZ = _data(1) * _data(5) - _data(2) * _data(4)
                m.YZ = _data(2) * _data(3) - _data(0) * _data(5)
                m.ZZ = _data(0) * _data(4) - _data(1) * _data(3)
                ' determinant. if this is zero, matrix is not invertable, then just leave!
                Dim det As Double = _data(0) * m.XX + _data(1) * m.YX + _data(2) * m.ZX
                If det = 0.0 Then
                    Throw New InvalidDataException("Determinant is zero.")
                Else
                    Return m / det
                End If
            End Get
        End Property
#End Region

#End Region

#Region "Methods"

#Region "Accept Visitor"

        ''' <summary>
        ''' Goes through the copy constructor, so values, ID and key are all copied.
        ''' </summary>
        Public Function Clone() As Object Implements ICloneable.Clone
            Return New Matrix3d(Me)
        End Function

        Public Sub Accept(visitor As Visitor) Implements AcceptsVisitors.Accept
            visitor.Visit(Me)
        End Sub

#End Region

#Region "Accessing Values"

        Public Function Values() As Double()
            Return _data
        End Function

#End Region

#Region "Other Methods"
        ''' <summary>
        ''' Goes through the component setters, so the dirty flag is set only if some component
        ''' changes.
        ''' </summary>
        Public Sub SetToZero()
            XX = 0.0
            XY = 0.0
            XZ = 0.0
            YX = 0.0
            YY = 0.0
            YZ = 0.0
            ZX = 0.0
            ZY = 0.0
            ZZ = 0.0
        End Sub
        Public Sub SetToIdentity()
            XX = 1.0
            XY = 0.0
            XZ = 0.0
            YX = 0.0
            YY = 1.0
            YZ = 0.0
            ZX = 0.0
            ZY = 0.0
            ZZ = 1.0
        End Sub

        ''' <summary>
        ''' Copies only the nine values and keeps this matrix's ID and key, unlike MemberCopy.
        ''' </summary>
        Public Sub SetFrom(m As Matrix3d)
            XX = m.XX
            YX = m.YX
            ZX = m.ZX
            XY = m.XY
            YY = m.YY
            ZY = m.ZY
            XZ = m.XZ
            YZ = m.YZ
            ZZ = m.ZZ
        End Sub

        Public Shared Function Identity() As Matrix3d
            Dim m As New Matrix3d()
            m.SetToIdentity()
            Return m
        End Function

        ''' <summary>
        ''' Rotation about X: under MultiplyBy(v) a positive w turns Y toward Z, and operator *
        ''' turns the other way because it uses the transpose.
        ''' </summary>
        Public Sub SetXRotationFromAngle(w As Double)
            XX = 1.0
            YX = 0.0
            ZX = 0.0
            XY = 0.0
            YY = Math.Cos(w)
            ZY = -Math.Sin(w)
            XZ = 0.0
            YZ = Math.Sin(w)
            ZZ = Math.Cos(w)
        End Sub

        ''' <summary>
        ''' Rotation about Y: under MultiplyBy(v) a positive w turns Z toward X.
        ''' </summary>
        Public Sub SetYRotationFromAngle(w As Double)
            XX = Math.Cos(w)
            YX = 0.0
            ZX = Math.Sin(w)
            XY = 0.0
            YY = 1.0
            ZY = 0.0
            XZ = -Math.Sin(w)
            YZ = 0.0
            ZZ = Math.Cos(w)
        End Sub

        ''' <summary>
        ''' Rotation about Z. For w = π/2 and v = (1, 0, 0), MultiplyBy(v) gives about (0, 1, 0),
        ''' while operator * gives about (0, -1, 0) because it uses the transpose.
        ''' </summary>
        Public Sub SetZRotationFromAngle(w As Double)
            XX = Math.Cos(w)
            YX = -Math.Sin(w)
            ZX = 0.0
            XY = Math.Sin(w)
            YY = Math.Cos(w)
            ZY = 0.0
            XZ = 0.0
            YZ = 0.0
            ZZ = 1.0
        End Sub

        ''' <summary>
        ''' Scaling by s = 2/|q|² lets a non-unit quaternion still give a pure rotation, and a zero
        ''' quaternion leaves s at 0 and yields the identity. With W as the scalar part,
        ''' MultiplyBy(v) applies the rotation of q and operator * applies its inverse.
        ''' </summary>
        Public Sub SetRotationFromQuaternion(q As Vector4d)
            Dim sq As Double = q.X * q.X + q.Y * q.Y + q.Z * q.Z + q.W * q.W
            Dim s As Double = 0.0
            If sq > 0.0 Then
                s = 2.0 / sq
            End If
            Dim x As Double = q.X * s
            Dim y As Double = q.Y * s
            Dim z As Double = q.Z * s
            Dim wx As Double = q.W * x
            Dim wy As Double = q.W * y
            Dim wz As Double = q.W * z
            Dim qxx As Double = q.X * x
            Dim qxy As Double = q.X * y
            Dim qxz As Double = q.X * z
            Dim qyy As Double = q.Y * y
            Dim qyz As Double = q.Y * z
            Dim qzz As Double = q.Z * z

            XX = 1.0 - (qyy + qzz)
            YX = qxy - wz
            ZX = qxz + wy
            XY = qxy + wz
            YY = 1.0 - (qxx + qzz)
            ZY = qyz - wx
            XZ = qxz - wy
            YZ = qyz + wx
            ZZ = 1.0 - (qxx + qyy)
        End Sub

        ''' <summary>
        ''' Uses the Rodrigues form I + K + K²(1 − cos)/sin², where K is the skew matrix of from ×
        ''' to and sin is the length of that cross product; under operator * the result maps the
        ''' from direction onto the to direction. When the length is below 1e-6, parallel input
        ''' returns the identity and opposite input returns a half-turn about X, so the division by
        ''' a near-zero length is never reached.
        ''' </summary>
        Public Shared Function GetRotationBetweenVectors(src As Vector3d, dst As Vector3d) As Matrix3d
            ' Reference: this method is from the AutoDesk ObjectARX SDK documention (Link:  AcGeMatrix3d::setToRotation())
            ' Instead of using the Quaternion method, using orthonormal basis method from link below:
            '      http://en.wikipedia.org/wiki/Rotation_matrix (Vector to Vector Rotations)

            Dim m As Matrix3d
            Dim axis As Vector3d
            Dim f As Double
            Dim vfrom As Vector3d = src.Normalize()
            Dim vto As Vector3d = dst.Normalize()
            axis = vfrom.Cross(vto) ' axis multiplication by sin
            Dim length As Double = axis.Length()
            f = vfrom.Dot(vto) 'cosine of angle between vectors

            '''''''''''''''''''''''''''''''''   Special Cases   ''''''''''''''''''''''''''''''''''''''''''''''
            If Math.Abs(length) < 0.000001 Then  ' i.e. sin of the angle close to zero
                If f > 0.0 Then ' Vectors parallel
                    m = Identity()
                Else ' // Vectors antiparallel
                    m = New Matrix3d(1.0, 0.0, 0.0, 0.0, -1.0, 0.0, 0.0, 0.0, -1.0)
                End If
                Return m
            End If
            '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''

            Dim skewSymCross As New Matrix3d(0.0, -axis.Z, axis.Y, axis.Z, 0.0, -axis.X, -axis.Y, axis.X, 0.0)

            ' Only Matrix * Double is defined, so the scalar factors must stay on the right. If
            ' Cross is the usual cross product, going from (1,0,0) to (0,1,0) gives axis (0,0,1),
            ' f = 0 and length 1, and m has rows (0,-1,0), (1,0,0), (0,0,1), which maps (1,0,0) to
            ' (0,1,0) under operator *.
            m = Identity() + skewSymCross + skewSymCross * skewSymCross * (1.0 - f) / (length * length)

            Return m
        End Function

        ''' <summary>
        ''' Multiplies v by the transpose of this matrix, so the result differs from operator *(m,
        ''' v) unless the matrix is symmetric.
        ''' </summary>
        Public Function MultiplyBy(v As Vector3d) As Vector3d
            Return New Vector3d() With {
                                           .X = XX * v.X + YX * v.Y + ZX * v.Z,
                                           .Y = XY * v.X + YY * v.Y + ZY * v.Z,
                                           .Z = XZ * v.X + YZ * v.Y + ZZ * v.Z
                                       }
        End Function

        ''' <summary>
        ''' Returns m·this, not this·m, taking the first component letter as the row; operator *
        ''' depends on this and swaps its operands.
        ''' </summary>
        Public Function MultiplyBy(m As Matrix3d) As Matrix3d
            Return New Matrix3d() With {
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

#Region "Math Functions"

        Public Shared Operator +(m1 As Matrix3d, m2 As Matrix3d) As Matrix3d
            Return New Matrix3d(m1.XX + m2.XX, m1.XY + m2.XY, m1.XZ + m2.XZ,
                           m1.YX + m2.YX, m1.YY + m2.YY, m1.YZ + m2.YZ,
                           m1.ZX + m2.ZX, m1.ZY + m2.ZY, m1.ZZ + m2.ZZ)
        End Operator

        Public Shared Operator -(m1 As Matrix3d, m2 As Matrix3d) As Matrix3d
            Return New Matrix3d(m1.XX - m2.XX, m1.XY - m2.XY, m1.XZ - m2.XZ,
                           m1.YX - m2.YX, m1.YY - m2.YY, m1.YZ - m2.YZ,
                           m1.ZX - m2.ZX, m1.ZY - m2.ZY, m1.ZZ - m2.ZZ)
        End Operator

        ''' <summary>
        ''' The swapped call gives the ordinary product m1·m2, so for (a * b * c) * v the matrix c
        ''' acts on v first.
        ''' </summary>
        Public Shared Operator *(m1 As Matrix3d, m2 As Matrix3d) As Matrix3d
            Return m2.MultiplyBy(m1)
        End Operator

        Public Shared Operator *(m As Matrix3d, v As Vector3d) As Vector3d
            Return New Vector3d() With {
                                           .X = m.XX * v.X + m.XY * v.Y + m.XZ * v.Z,
                                           .Y = m.YX * v.X + m.YY * v.Y + m.YZ * v.Z,
                                           .Z = m.ZX * v.X + m.ZY * v.Y + m.ZZ * v.Z
                                       }
        End Operator

        Public Shared Operator *(m As Matrix3d, c As Double) As Matrix3d
            Return New Matrix3d(m.XX * c, m.XY * c, m.XZ * c,
                           m.YX * c, m.YY * c, m.YZ * c,
                           m.ZX * c, m.ZY * c, m.ZZ * c)
        End Operator

        ''' <summary>
        ''' A zero divisor is not checked, so Double arithmetic gives infinite or NaN components.
        ''' </summary>
        Public Shared Operator /(m As Matrix3d, c As Double) As Matrix3d
            Return New Matrix3d(m.XX / c, m.XY / c, m.XZ / c,
                           m.YX / c, m.YY / c, m.YZ / c,
                           m.ZX / c, m.ZY / c, m.ZZ / c)
        End Operator

        ''' <summary>
        ''' Keeps the direction of (XZ, YZ, ZZ) and sets (XX, YX, ZX) to the normalized cross
        ''' product of the old (XY, YY, ZY) with it. It then sets (XY, YY, ZY) to the cross product
        ''' of the new Z triple with the new X triple, giving three unit, mutually perpendicular
        ''' triples. A zero triple at any step divides by zero and gives non-finite values.
        ''' </summary>
        Public Function RenormalizeRotation() As Matrix3d
            Dim m As New Matrix3d()
            Dim mag As Double
            mag = Math.Sqrt(XZ * XZ + YZ * YZ + ZZ * ZZ)
            m.XZ = XZ / mag
            m.YZ = YZ / mag
            m.ZZ = ZZ / mag

            m.XX = m.ZZ * YY - m.YZ * ZY
            m.YX = m.XZ * ZY - m.ZZ * XY
            m.ZX = m.YZ * XY - m.XZ * YY

            mag = Math.Sqrt(m.XX * m.XX + m.YX * m.YX + m.ZX * m.ZX)
            m.XX /= mag
            m.YX /= mag
            m.ZX /= mag

            m.XY = m.ZX * m.YZ - m.YX * m.ZZ
            m.YY = m.XX * m.ZZ - m.ZX * m.XZ
            m.ZY = m.YX * m.XZ - m.XX * m.YZ

            ' This triple is already unit length in exact arithmetic, being the cross product of
            ' two perpendicular unit triples; dividing again removes rounding error.
            mag = Math.Sqrt(m.XY * m.XY + m.YY * m.YY + m.ZY * m.ZY)
            m.XY /= mag
            m.YY /= mag
            m.ZY /= mag

            Return m
        End Function

#End Region
#Region "Validity Methods"

        Public Function IsKeyValid() As Boolean
            Return _key <> INVALID_KEY
        End Function

#End Region
#End Region

#End Region

#Region "Member Variables"

#Region "Serializable Members"


#End Region

#End Region

#Region "ReferentialIntegrity implementations"

        Public Overridable Function NeedsSaving() As Boolean
            Return _notSaved
        End Function

        Public Overridable Sub MarkAsSaved()
            _notSaved = False
        End Sub

        ''' <summary>
        ''' Writes ID, key and the nine values into this matrix's existing array and leaves the
        ''' dirty flag as it was; CType throws if obj is not a Matrix3d.
        ''' </summary>
        Public Overridable Sub MemberCopy(obj As Object)
            If Me Is obj Then
                Return
            End If

            Dim m As Matrix3d = CType(obj, Matrix3d)

            _id = m._id

            _key = m._key

            'Matrix data
            For i = 0 To _data.Length - 1
                _data(i) = m._data(i)
            Next
        End Sub

#End Region

#Region "IValidatable"
        Public Sub Validate()
        End Sub

#End Region

    End Class
End Namespace
