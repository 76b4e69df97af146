' Holds a 4x4 double matrix as a flat 16-element array. Indices 0–3, 4–7, 8–11 and 12–15 are the
' X, Y, Z and T rows, and each element is also exposed as a named property. On top of that storage
' the class offers in-place editing, products, inversion and conversion to other matrix and array
' forms. Each element setter marks the matrix unsaved only when its value changes, so bulk
' operations routed through the setters leave the flag alone when they reproduce the same numbers.
' Vectors are treated as columns: each row dotted with (x, y, z, w) gives one output component, so
' XW, YW and ZW act as the translation. A persistence key and ID travel through copies and clones
' but not through the arithmetic operators.
Imports System.IO
Imports System.Xml.Serialization
Imports SYMENIA.CalroTec.Utilities


Namespace CalroTec.Geometry
    ''' <summary>
    ''' XML serialization carries only the key attribute and the Data string, because every element,
    ''' Key and ID property is marked XmlIgnore.
    ''' </summary>
    <Serializable, XmlRoot("Matrix")>
    Public Class Matrix4d
        Implements ICloneable
        Implements AcceptsVisitors

        ''' <summary>
        ''' Sentinel meaning "no key". XMLKey serializes it as nothing, and IsKeyValid tests against
        ''' it.
        ''' </summary>
        Private Const INVALID_KEY As Integer = -1

#Region "State Variables and Constructors"
        ''' <summary>
        ''' Starts True, so a newly built or copied matrix reports NeedsSaving until MarkAsSaved is
        ''' called. MemberCopy does not touch it.
        ''' </summary>
        Private _notSaved As Boolean = True
        Private _id As Integer = 0
        ''' <summary>
        ''' Stays INVALID_KEY unless a keyed constructor, Key, XMLKey or MemberCopy sets it.
        ''' </summary>
        Private _key As Integer = INVALID_KEY
        ''' <summary>
        ''' Starts all zero, so New() yields the zero matrix, not the identity. The Data setter can
        ''' replace this array outright, after which arrays previously returned by Flatten or Values
        ''' no longer refer to this matrix.
        ''' </summary>
        Private _data() As Double = New Double(15) {}

        ''' <summary>
        ''' Zero matrix with no key. Use Identity for a unit matrix.
        ''' </summary>
        Public Sub New()
        End Sub

        Public Sub New(ByVal key As Integer)
            _key = key
        End Sub

        ''' <summary>
        ''' Element mRC goes to index 4*R + C. For example, m12 lands at index 6, which is YZ.
        ''' </summary>
        Public Sub New(ByVal mat As Mat4)
            _data(0) = mat.m00
            _data(1) = mat.m01
            _data(2) = mat.m02
            _data(3) = mat.m03
            _data(4) = mat.m10
            _data(5) = mat.m11
            _data(6) = mat.m12
            _data(7) = mat.m13
            _data(8) = mat.m20
            _data(9) = mat.m21
            _data(10) = mat.m22
            _data(11) = mat.m23
            _data(12) = mat.m30
            _data(13) = mat.m31
            _data(14) = mat.m32
            _data(15) = mat.m33
        End Sub

        ''' <summary>
        ''' Arguments are taken row by row: the first four become XX, XY, XZ, XW and the last four
        ''' become TX, TY, TZ, TW.
        ''' </summary>
        Public Sub New(ByVal xx As Double, ByVal xy As Double, ByVal xz As Double, ByVal xw As Double,
                       ByVal yx As Double, ByVal yy As Double, ByVal yz As Double, ByVal yw As Double,
                       ByVal zx As Double, ByVal zy As Double, ByVal zz As Double, ByVal zw As Double,
                       ByVal tx As Double, ByVal ty As Double, ByVal tz As Double, ByVal tw As Double)
            _data(0) = xx
            _data(1) = xy
            _data(2) = xz
            _data(3) = xw
            _data(4) = yx
            _data(5) = yy
            _data(6) = yz
            _data(7) = yw
            _data(8) = zx
            _data(9) = zy
            _data(10) = zz
            _data(11) = zw
            _data(12) = tx
            _data(13) = ty
            _data(14) = tz
            _data(15) = tw
        End Sub

        ''' <summary>
        ''' Same row-by-row layout as the unkeyed overload, with the key set first.
        ''' </summary>
        Public Sub New(ByVal key As Integer,
                       ByVal xx As Double, ByVal xy As Double, ByVal xz As Double, ByVal xw As Double,
                       ByVal yx As Double, ByVal yy As Double, ByVal yz As Double, ByVal yw As Double,
                       ByVal zx As Double, ByVal zy As Double, ByVal zz As Double, ByVal zw As Double,
                       ByVal tx As Double, ByVal ty As Double, ByVal tz As Double, ByVal tw As Double)
            _key = key
            _data(0) = xx
            _data(1) = xy
            _data(2) = xz
            _data(3) = xw
            _data(4) = yx
            _data(5) = yy
            _data(6) = yz
            _data(7) = yw
            _data(8) = zx
            _data(9) = zy
            _data(10) = zz
            _data(11) = zw
            _data(12) = tx
            _data(13) = ty
            _data(14) = tz
            _data(15) = tw
        End Sub

        ''' <summary>
        ''' Any length other than 16 throws InvalidDataException; a 9-element array gives "Matrix
        ''' m{9} must contain exactly sixteen elements". The input values are copied, so later edits
        ''' to the caller's array do not reach this matrix.
        ''' </summary>
        Public Sub New(ByVal data() As Double,
                       Optional ByVal transpose As Boolean = False)
            If data.Length <> _data.Length Then _
                Throw New InvalidDataException("Matrix m{" & data.Length & "} must contain exactly sixteen elements")

            ' With transpose the input is read column by column: input index 4*c + r goes to 4*r +
            ' c. For example, data(1) ends up in _data(4), which is YX.
            If transpose Then
                _data(0) = data(0)
                _data(1) = data(4)
                _data(2) = data(8)
                _data(3) = data(12)
                _data(4) = data(1)
                _data(5) = data(5)
                _data(6) = data(9)
                _data(7) = data(13)
                _data(8) = data(2)
                _data(9) = data(6)
                _data(10) = data(10)
                _data(11) = data(14)
                _data(12) = data(3)
                _data(13) = data(7)
                _data(14) = data(11)
                _data(15) = data(15)
            Else
                For ii As Integer = 0 To _data.Length - 1
                    _data(ii) = data(ii)
                Next
            End If
        End Sub

        Public Sub New(ByVal key As Integer, ByVal data() As Double,
                       Optional ByVal transpose As Boolean = False)
            ' Length validation and copying run in the delegated constructor before the key is
            ' assigned.
            Me.New(data, transpose)
            _key = key
        End Sub

        ''' <summary>
        ''' The four vectors fill the X, Y, Z and T rows, with W entries 0, 0, 0, 1. The position
        ''' therefore lands in TX, TY, TZ, whereas SetTranslation and the vector products use XW,
        ''' YW, ZW as the translation.
        ''' </summary>
        Public Sub New(ByVal right As Vector3d, ByVal up As Vector3d, ByVal look As Vector3d, ByVal position As Vector3d)
            _data(0) = right.X
            _data(1) = right.Y
            _data(2) = right.Z
            _data(3) = 0.0
            _data(4) = up.X
            _data(5) = up.Y
            _data(6) = up.Z
            _data(7) = 0.0
            _data(8) = look.X
            _data(9) = look.Y
            _data(10) = look.Z
            _data(11) = 0.0
            _data(12) = position.X
            _data(13) = position.Y
            _data(14) = position.Z
            _data(15) = 1.0
        End Sub

        ''' <summary>
        ''' Same row layout as the unkeyed basis constructor, with the key set first.
        ''' </summary>
        Public Sub New(ByVal key As Integer, ByVal right As Vector3d, ByVal up As Vector3d, ByVal look As Vector3d, ByVal position As Vector3d)
            _key = key
            _data(0) = right.X
            _data(1) = right.Y
            _data(2) = right.Z
            _data(3) = 0.0
            _data(4) = up.X
            _data(5) = up.Y
            _data(6) = up.Z
            _data(7) = 0.0
            _data(8) = look.X
            _data(9) = look.Y
            _data(10) = look.Z
            _data(11) = 0.0
            _data(12) = position.X
            _data(13) = position.Y
            _data(14) = position.Z
            _data(15) = 1.0
        End Sub

        ''' <summary>
        ''' MemberCopy copies the ID, the key and all sixteen values into this instance's own array.
        ''' The new instance still starts flagged as unsaved.
        ''' </summary>
        Public Sub New(ByVal p As Matrix4d)
            MemberCopy(p)
        End Sub

        ''' <summary>
        ''' The explicit key overrides the one MemberCopy copied from p.
        ''' </summary>
        Public Sub New(ByVal key As Integer, ByVal p As Matrix4d)
            MemberCopy(p)
            _key = key
        End Sub
#End Region

#Region "Debugging Methods"
        ''' <summary>
        ''' Default of three decimal places per element.
        ''' </summary>
        Public Overrides Function ToString() As String
            Return ToString("F3")
        End Function

        ''' <summary>
        ''' Rows are separated by "; " and elements by ", ". For example, the identity with "F1"
        ''' begins "1.0, 0.0, 0.0, 0.0; 0.0, 1.0, ...". Numbers use the current culture's
        ''' formatting.
        ''' </summary>
        Public Overloads Function ToString(format As String) As String
            Return XX.ToString(format) & ", " & XY.ToString(format) & ", " & XZ.ToString(format) & ", " & XW.ToString(
                format) & "; " &
                   YX.ToString(format) & ", " & YY.ToString(format) & ", " & YZ.ToString(format) & ", " & YW.ToString(
                       format) & "; " &
                   ZX.ToString(format) & ", " & ZY.ToString(format) & ", " & ZZ.ToString(format) & ", " & ZW.ToString(
                       format) & "; " &
                   TX.ToString(format) & ", " & TY.ToString(format) & ", " & TZ.ToString(format) & ", " & TW.ToString(
                       format)
        End Function
#End Region

#Region "Conversion to Mat4"
        ''' <summary>
        ''' The sixteen values are passed in storage order, row by row.
        ''' </summary>
        Public Function ToMat4() As Mat4
            Return New Mat4(_data(0), _data(1), _data(2), _data(3),
                            _data(4), _data(5), _data(6), _data(7),
                            _data(8), _data(9), _data(10), _data(11),
                            _data(12), _data(13), _data(14), _data(15))
        End Function

        ''' <summary>
        ''' Passes the same sixteen values in the same order as ToMat4.
        ''' </summary>
        Public Function ToMatrix4f() As Matrix4f
            Return New Matrix4f(_data(0), _data(1), _data(2), _data(3),
                                _data(4), _data(5), _data(6), _data(7),
                                _data(8), _data(9), _data(10), _data(11),
                                _data(12), _data(13), _data(14), _data(15))
        End Function

        ''' <summary>
        ''' Constructs the underlying matrix given by a concatenation of the matrix columns
        ''' </summary>
        Public Function Flatten() As Double()
            ' Returns the live storage array, not a copy. Writes into it change this matrix
            ' without going through the setters, so NeedsSaving does not see them.
            ' MultiplyBy(Matrix4d) relies on this reference to detect self-multiplication.
            Return _data
        End Function

        ''' <summary>
        ''' Constructs the underlying matrix given by a concatenation of the matrix columns
        ''' </summary>
        Public Function FlattenSingle() As Single()
            ' Unlike Flatten, this builds a new, detached array. Each element is narrowed to
            ' Single, which loses precision and turns magnitudes beyond Single's range into
            ' infinity.
            Return New Single() {CType(_data(0), Single), CType(_data(1), Single), CType(_data(2), Single),
                                 CType(_data(3), Single),
                                 CType(_data(4), Single), CType(_data(5), Single), CType(_data(6), Single),
                                 CType(_data(7), Single),
                                 CType(_data(8), Single), CType(_data(9), Single), CType(_data(10), Single),
                                 CType(_data(11), Single),
                                 CType(_data(12), Single), CType(_data(13), Single), CType(_data(14), Single),
                                 CType(_data(15), Single)}
        End Function
#End Region

#Region "Database management"
        ''' <summary>
        ''' Changing the ID does not mark the matrix unsaved, unlike Key.
        ''' </summary>
        <XmlIgnore()> Public Property ID() As Integer
            Get
                Return _id
            End Get
            Set(ByVal Value As Integer)
                If _id <> Value Then _id = Value
            End Set
        End Property

        ''' <summary>
        ''' A changed key marks the matrix unsaved; assigning the same key does not.
        ''' </summary>
        <XmlIgnore()> Public Property Key() As Integer
            Get
                Return _key
            End Get
            Set(ByVal Value As Integer)
                If _key <> Value Then
                    _key = Value
                    _notSaved = True
                End If
            End Set
        End Property

        ''' <summary>
        ''' Returns Nothing for the invalid key, so XmlSerializer omits the Key attribute entirely.
        ''' </summary>
        <XmlAttribute("Key")> Public Property XMLKey() As String
            Get
                If _key = INVALID_KEY Then Return Nothing
                Return _key.ToString
            End Get
            Set(ByVal value As String)
                ' Text that does not parse as an Integer, including Nothing when the attribute is
                ' absent, resets the key to INVALID_KEY. For example, "12" sets key 12 and "abc"
                ' clears it. The flag is raised only when the key actually changes.
                Dim result As Integer = INVALID_KEY
                If Integer.TryParse(value, result) Then
                    If _key <> result Then
                        _key = result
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
#End Region

#Region "Matrix Values"
        Public Property Data() As String
            Get
                ' Element values are serialized as one string through the Conversion helpers.
                Return Conversion.Array1DToString(_data, -1)
            End Get
            Set(ByVal value As String)
                ' Replaces the storage array with the parsed one and marks the matrix unsaved even
                ' when the values are identical.
                _data = Conversion.StringToArray1D_Double(value)
                _notSaved = True
            End Set
        End Property

        ''' <summary>
        ''' Each element property below maps to index 4*row + column, with rows X, Y, Z, T and
        ''' columns X, Y, Z, W. Assigning NaN always raises the flag, because NaN &lt;&gt; anything
        ''' is True.
        ''' </summary>
        <XmlIgnore()> Public Property XX() As Double
            Get
                Return _data(0)
            End Get
            Set(ByVal Value As Double)
                If _data(0) <> Value Then
                    _data(0) = Value
                    _notSaved = True
                End If
            End Set
        End Property

        <XmlIgnore()> Public Property XY() As Double
            Get
                Return _data(1)
            End Get
            Set(ByVal Value As Double)
                If _data(1) <> Value Then
                    _data(1) = Value
                    _notSaved = True
                End If
            End Set
        End Property

        <XmlIgnore()> Public Property XZ() As Double
            Get
                Return _data(2)
            End Get
            Set(ByVal Value As Double)
                If _data(2) <> Value Then
                    _data(2) = Value
                    _notSaved = True
                End If
            End Set
        End Property

        ''' <summary>
        ''' XW is the X translation in MultiplyBy, the Vector3d products and SetTranslation.
        ''' </summary>
        <XmlIgnore()> Public Property XW() As Double
            Get
                Return _data(3)
            End Get
            Set(ByVal Value As Double)
                If _data(3) <> Value Then
                    _data(3) = Value
                    _notSaved = True
                End If
            End Set
        End Property

        <XmlIgnore()> Public Property YX() As Double
            Get
                Return _data(4)
            End Get
            Set(ByVal Value As Double)
                If _data(4) <> Value Then
                    _data(4) = Value
                    _notSaved = True
                End If
            End Set
        End Property

        <XmlIgnore()> Public Property YY() As Double
            Get
                Return _data(5)
            End Get
            Set(ByVal Value As Double)
                If _data(5) <> Value Then
                    _data(5) = Value
                    _notSaved = True
                End If
            End Set
        End Property

        <XmlIgnore()> Public Property YZ() As Double
            Get
                Return _data(6)
            End Get
            Set(ByVal Value As Double)
                If _data(6) <> Value Then
                    _data(6) = Value
                    _notSaved = True
                End If
            End Set
        End Property

        <XmlIgnore()> Public Property YW() As Double
            Get
                Return _data(7)
            End Get
            Set(ByVal Value As Double)
                If _data(7) <> Value Then
                    _data(7) = Value
                    _notSaved = True
                End If
            End Set
        End Property

        <XmlIgnore()> Public Property ZX() As Double
            Get
                Return _data(8)
            End Get
            Set(ByVal Value As Double)
                If _data(8) <> Value Then
                    _data(8) = Value
                    _notSaved = True
                End If
            End Set
        End Property

        <XmlIgnore()> Public Property ZY() As Double
            Get
                Return _data(9)
            End Get
            Set(ByVal Value As Double)
                If _data(9) <> Value Then
                    _data(9) = Value
                    _notSaved = True
                End If
            End Set
        End Property

        <XmlIgnore()> Public Property ZZ() As Double
            Get
                Return _data(10)
            End Get
            Set(ByVal Value As Double)
                If _data(10) <> Value Then
                    _data(10) = Value
                    _notSaved = True
                End If
            End Set
        End Property

        <XmlIgnore()> Public Property ZW() As Double
            Get
                Return _data(11)
            End Get
            Set(ByVal Value As Double)
                If _data(11) <> Value Then
                    _data(11) = Value
                    _notSaved = True
                End If
            End Set
        End Property

        ''' <summary>
        ''' The T row produces the W output of MultiplyBy and the divisor in the Vector3d and Vec3
        ''' products.
        ''' </summary>
        <XmlIgnore()> Public Property TX() As Double
            Get
                Return _data(12)
            End Get
            Set(ByVal Value As Double)
                If _data(12) <> Value Then
                    _data(12) = Value
                    _notSaved = True
                End If
            End Set
        End Property

        <XmlIgnore()> Public Property TY() As Double
            Get
                Return _data(13)
            End Get
            Set(ByVal Value As Double)
                If _data(13) <> Value Then
                    _data(13) = Value
                    _notSaved = True
                End If
            End Set
        End Property

        <XmlIgnore()> Public Property TZ() As Double
            Get
                Return _data(14)
            End Get
            Set(ByVal Value As Double)
                If _data(14) <> Value Then
                    _data(14) = Value
                    _notSaved = True
                End If
            End Set
        End Property

        <XmlIgnore()> Public Property TW() As Double
            Get
                Return _data(15)
            End Get
            Set(ByVal Value As Double)
                If _data(15) <> Value Then
                    _data(15) = Value
                    _notSaved = True
                End If
            End Set
        End Property
#End Region

#Region "Methods"
        ''' <summary>
        ''' Writes only the W column (XW, YW, ZW). The 3x3 block, the T row and TW are left as they
        ''' are.
        ''' </summary>
        Public Sub SetTranslation(ByVal position As Vector3d)
            XW = position.X
            YW = position.Y
            ZW = position.Z
        End Sub

        ''' <summary>
        ''' Swaps the six off-diagonal pairs in place through the setters, so a symmetric matrix
        ''' keeps its saved state.
        ''' </summary>
        Public Sub Transpose()
            Dim val As Double
            val = XY
            XY = YX
            YX = val
            val = XZ
            XZ = ZX
            ZX = val
            val = XW
            XW = TX
            TX = val
            val = YZ
            YZ = ZY
            ZY = val
            val = YW
            YW = TY
            TY = val
            val = ZW
            ZW = TZ
            TZ = val
        End Sub

        ''' <summary>
        ''' Inverts in place as adjugate divided by determinant. The original values are snapshot
        ''' first because every cofactor formula reads them while the properties are being
        ''' overwritten. Each assignment already stores the cofactor of the transposed position, so
        ''' after this block the matrix holds the adjugate.
        ''' </summary>
        Public Function TryInvert() As Boolean
            Dim data(15) As Double
            For ii As Integer = 0 To 15
                data(ii) = _data(ii)
            Next
            ' Kept so the singular path can undo any flag the adjugate setters raised.
            Dim notSaved As Boolean = _notSaved

            ' The adjugate is written through the property setters into this matrix before the
            ' determinant is known. A False return restores the original values and flag.
            XX = data(5)*data(10)*data(15) - data(5)*data(11)*data(14) - data(9)*data(6)*data(15) + _
                data(9)*data(7)*data(14) + data(13)*data(6)*data(11) - data(13)*data(7)*data(10)
            YX = -data(4)*data(10)*data(15) + data(4)*data(11)*data(14) + data(8)*data(6)*data(15) - _
                data(8)*data(7)*data(14) - data(12)*data(6)*data(11) + data(12)*data(7)*data(10)
            ZX = data(4)*data(9)*data(15) - data(4)*data(11)*data(13) - data(8)*data(5)*data(15) + _
                data(8)*data(7)*data(13) + data(12)*data(5)*data(11) - data(12)*data(7)*data(9)
            TX = -data(4)*data(9)*data(14) + data(4)*data(10)*data(13) + data(8)*data(5)*data(14) - _
                data(8)*data(6)*data(13) - data(12)*data(5)*data(10) + data(12)*data(6)*data(9)

            XY = -data(1)*data(10)*data(15) + data(1)*data(11)*data(14) + data(9)*data(2)*data(15) - _
                data(9)*data(3)*data(14) - data(13)*data(2)*data(11) + data(13)*data(3)*data(10)
            YY = data(0)*data(10)*data(15) - data(0)*data(11)*data(14) - data(8)*data(2)*data(15) + _
                data(8)*data(3)*data(14) + data(12)*data(2)*data(11) - data(12)*data(3)*data(10)
            ZY = -data(0)*data(9)*data(15) + data(0)*data(11)*data(13) + data(8)*data(1)*data(15) - _
                data(8)*data(3)*data(13) - data(12)*data(1)*data(11) + data(12)*data(3)*data(9)
            TY = data(0)*data(9)*data(14) - data(0)*data(10)*data(13) - data(8)*data(1)*data(14) + _
                data(8)*data(2)*data(13) + data(12)*data(1)*data(10) - data(12)*data(2)*data(9)

            XZ = data(1)*data(6)*data(15) - data(1)*data(7)*data(14) - data(5)*data(2)*data(15) + _
                data(5)*data(3)*data(14) + data(13)*data(2)*data(7) - data(13)*data(3)*data(6)
            YZ = -data(0)*data(6)*data(15) + data(0)*data(7)*data(14) + data(4)*data(2)*data(15) - _
                data(4)*data(3)*data(14) - data(12)*data(2)*data(7) + data(12)*data(3)*data(6)
            ZZ = data(0)*data(5)*data(15) - data(0)*data(7)*data(13) - data(4)*data(1)*data(15) + _
                data(4)*data(3)*data(13) + data(12)*data(1)*data(7) - data(12)*data(3)*data(5)
            TZ = -data(0)*data(5)*data(14) + data(0)*data(6)*data(13) + data(4)*data(1)*data(14) - _
                data(4)*data(2)*data(13) - data(12)*data(1)*data(6) + data(12)*data(2)*data(5)

            XW = -data(1)*data(6)*data(11) + data(1)*data(7)*data(10) + data(5)*data(2)*data(11) - _
                data(5)*data(3)*data(10) - data(9)*data(2)*data(7) + data(9)*data(3)*data(6)
            YW = data(0)*data(6)*data(11) - data(0)*data(7)*data(10) - data(4)*data(2)*data(11) + _
                data(4)*data(3)*data(10) + data(8)*data(2)*data(7) - data(8)*data(3)*data(6)
            ZW = -data(0)*data(5)*data(11) + data(0)*data(7)*data(9) + data(4)*data(1)*data(11) - _
                data(4)*data(3)*data(9) - data(8)*data(1)*data(7) + data(8)*data(3)*data(5)
            TW = data(0)*data(5)*data(10) - data(0)*data(6)*data(9) - data(4)*data(1)*data(10) + _
                data(4)*data(2)*data(9) + data(8)*data(1)*data(6) - data(8)*data(2)*data(5)

            ' Laplace expansion along the original first row, using the cofactors now held in XX,
            ' YX, ZX and TX. Example with diag(2,2,2,1): XX = 2*2*1 = 4, the other three cofactors
            ' are 0, so det = 2*4 = 8, and XX later becomes 4/8 = 0.5.
            Dim det As Double = data(0)*XX + data(1)*YX + data(2)*ZX + data(3)*TX
            ' Only an exact zero is rejected. Nearly singular matrices pass and yield very large
            ' elements.
            If det = 0 Then
                ' Copies the snapshot back over the adjugate, so a failed attempt leaves values
                ' and flag as they were.
                data.CopyTo(_data, 0)
                _notSaved = notSaved
                Return False
            End If

            ' Divides directly in the array, so the flag reflects only the adjugate setters.
            ' Inverting the identity, whose adjugate equals itself and det is 1, leaves the flag
            ' untouched.
            For ii As Integer = 0 To 15
                _data(ii) /= det
            Next

            Return True
        End Function

        ''' <summary>
        ''' Throws InvalidDataException when the determinant is exactly zero. TryInvert has already
        ''' restored the matrix by then.
        ''' </summary>
        Public Sub Invert()
            If Not TryInvert() Then _
                Throw New InvalidDataException("Determinant is zero.")
        End Sub

        ''' <summary>
        ''' The clone keeps the key and ID, so it and the original share a key. The clone starts
        ''' flagged unsaved.
        ''' </summary>
        Public Function Clone() As Object Implements ICloneable.Clone
            Return New Matrix4d(Me)
        End Function

        Public Sub Accept(ByVal visitor As Visitor) Implements AcceptsVisitors.Accept
            ' Double dispatch: the visitor receives the concrete Matrix4d.
            visitor.Visit(Me)
        End Sub

        Public Function Values() As Double()
            ' Same live array as Flatten; writes to it bypass the setters and the flag.
            Return _data
        End Function

        ''' <summary>
        ''' Goes through the setters, so a matrix that is already zero keeps its saved state.
        ''' </summary>
        Public Sub SetToZero()
            XX = 0.0
            XY = 0.0
            XZ = 0.0
            XW = 0.0
            YX = 0.0
            YY = 0.0
            YZ = 0.0
            YW = 0.0
            ZX = 0.0
            ZY = 0.0
            ZZ = 0.0
            ZW = 0.0
            TX = 0.0
            TY = 0.0
            TZ = 0.0
            TW = 0.0
        End Sub

        ''' <summary>
        ''' Same flag behaviour as SetToZero: only elements that differ from the identity raise it.
        ''' </summary>
        Public Sub SetToIdentity()
            XX = 1.0
            XY = 0.0
            XZ = 0.0
            XW = 0.0
            YX = 0.0
            YY = 1.0
            YZ = 0.0
            YW = 0.0
            ZX = 0.0
            ZY = 0.0
            ZZ = 1.0
            ZW = 0.0
            TX = 0.0
            TY = 0.0
            TZ = 0.0
            TW = 1.0
        End Sub

        ''' <summary>
        ''' Copies all sixteen elements via the setters but not the key or ID, unlike MemberCopy.
        ''' </summary>
        Public Sub SetFrom(ByVal m As Matrix4d)
            XX = m.XX
            YX = m.YX
            ZX = m.ZX
            TX = m.TX
            XY = m.XY
            YY = m.YY
            ZY = m.ZY
            TY = m.TY
            XZ = m.XZ
            YZ = m.YZ
            ZZ = m.ZZ
            TZ = m.TZ
            XW = m.XW
            YW = m.YW
            ZW = m.ZW
            TW = m.TW
        End Sub

        Public Function IsZero() As Boolean
            For ii As Integer = 0 To 15
                ' Exact comparison with no tolerance. -0.0 counts as zero, because -0.0 <> 0 is
                ' False.
                If _data(ii) <> 0 Then Return False
            Next
            Return True
        End Function

        Public Function IsIdentity() As Boolean
            ' Exact equality checks. A product of a rotation and its inverse carrying rounding
            ' residue of about 1e-16 returns False.
            If XX <> 1 OrElse YY <> 1 OrElse ZZ <> 1 OrElse TW <> 1 Then Return False
            If XY <> 0 OrElse XZ <> 0 OrElse XW <> 0 Then Return False
            If YX <> 0 OrElse YZ <> 0 OrElse YW <> 0 Then Return False
            If ZX <> 0 OrElse ZY <> 0 OrElse ZW <> 0 Then Return False
            If TX <> 0 OrElse TY <> 0 OrElse TZ <> 0 Then Return False
            Return True
        End Function

        Public Shared Function Identity() As Matrix4d
            ' Each call returns a new, keyless instance, so callers may modify it freely.
            Dim m As New Matrix4d
            m.SetToIdentity()
            Return m
        End Function

        ''' <summary>
        ''' Copies the upper-left 3x3 only. The W column, the T row and TW keep their values.
        ''' </summary>
        Public Sub SetRotationFrom(ByVal m As Matrix4d)
            XX = m.XX
            XY = m.XY
            XZ = m.XZ
            YX = m.YX
            YY = m.YY
            YZ = m.YZ
            ZX = m.ZX
            ZY = m.ZY
            ZZ = m.ZZ
        End Sub

        Public Sub SetRotationFrom(ByVal m As Matrix3d)
            XX = m.XX
            XY = m.XY
            XZ = m.XZ
            YX = m.YX
            YY = m.YY
            YZ = m.YZ
            ZX = m.ZX
            ZY = m.ZY
            ZZ = m.ZZ
        End Sub

        ''' <summary>
        ''' Scales the 3x3 block only. Translation and the T row are unchanged.
        ''' </summary>
        Public Sub MultiplyRotationBy(ByVal s As Double)
            XX *= s
            XY *= s
            XZ *= s
            YX *= s
            YY *= s
            YZ *= s
            ZX *= s
            ZY *= s
            ZZ *= s
        End Sub

        Public Function GetRotation() As Matrix3d
            Dim m As New Matrix3d()
            m.XX = XX
            m.XY = XY
            m.XZ = XZ
            m.YX = YX
            m.YY = YY
            m.YZ = YZ
            m.ZX = ZX
            m.ZY = ZY
            m.ZZ = ZZ
            Return m
        End Function

        Public Function GetRotationFlattenedSingle() As Single()
            Return New Single() {CType(XX, Single), CType(XY, Single), CType(XZ, Single),
                                 CType(YX, Single), CType(YY, Single), CType(YZ, Single),
                                 CType(ZX, Single), CType(ZY, Single), CType(ZZ, Single)}
        End Function

        Public Function GetRotationScale() As Double
            ' Root mean square of the three row lengths. For a rotation uniformly scaled by s, the
            ' sum of squares is 3s², giving s; with s = 2 that is sqrt(12/3) = 2. Unequal row
            ' scales 1, 1, 2 give sqrt(6/3) ≈ 1.414.
            Return System.Math.Sqrt((XX*XX + XY*XY + XZ*XZ + YX*YX + YY*YY + YZ*YZ + ZX*ZX + ZY*ZY + ZZ*ZZ)/3.0)
        End Function

        Public Sub SaveScaleAndSetRotationFrom(ByVal m As Matrix3d)
            ' The scale must be measured before SetRotationFrom overwrites the 3x3; reversing
            ' these lines would measure m instead. The old scale is reproduced only if m's rows
            ' have unit length.
            Dim s As Double = GetRotationScale()
            SetRotationFrom(m)
            MultiplyRotationBy(s)
        End Sub

        ''' <summary>
        ''' Returns a new keyless matrix with only the 3x3 block transposed. The T row and W column
        ''' are copied in place, not swapped. For a pure rotation block this is its inverse
        ''' rotation, but the translation is not inverted.
        ''' </summary>
        Public Function TransposeRotation() As Matrix4d
            Dim m As New Matrix4d
            m.XX = XX
            m.YX = XY
            m.ZX = XZ
            m.TX = TX
            m.XY = YX
            m.YY = YY
            m.ZY = YZ
            m.TY = TY
            m.XZ = ZX
            m.YZ = ZY
            m.ZZ = ZZ
            m.TZ = TZ
            m.XW = XW
            m.YW = YW
            m.ZW = ZW
            m.TW = TW
            Return m
        End Function

        Public Function MultiplyBy(v As Vector4d) As Vector4d
            Return MultiplyBy(v.X, v.Y, v.Z, v.W)
        End Function

        ''' <summary>
        ''' The defaults z = 0 and w = 1 make MultiplyBy(x, y) transform a point with translation
        ''' applied; pass w = 0 for a direction. For example, with an identity block and XW = 5,
        ''' MultiplyBy(1, 2) gives (6, 2, 0, 1).
        ''' </summary>
        Public Function MultiplyBy(ByVal x As Double,
                                   ByVal y As Double,
                                   Optional ByVal z As Double = 0,
                                   Optional ByVal w As Double = 1
                                  ) As Vector4d
            Return New Vector4d With {
                    .X = XX*x + XY*y + XZ*z + XW*w,
                    .Y = YX*x + YY*y + YZ*z + YW*w,
                    .Z = ZX*x + ZY*y + ZZ*z + ZW*w,
                    .W = TX*x + TY*y + TZ*z + TW*w
                    }
        End Function

        Public Sub MultiplyBy(ByVal m As Matrix4d)
            MultiplyBy(m.Flatten)
        End Sub

        ''' <summary>
        ''' Right-multiplies in place: this becomes this × data, with data read row-major. Element
        ''' (r, c) is old row r dotted with column c of data. Throws InvalidDataException unless
        ''' exactly 16 values are given.
        ''' </summary>
        Public Sub MultiplyBy(ByVal data() As Double)
            If data.Length <> 16 Then _
                Throw New InvalidDataException("Matrix m{" & data.Length & "} must contain exactly sixteen elements")

            ' The snapshot is needed because the setters overwrite elements that later formulas
            ' still read.
            Dim temp(15) As Double
            For ii As Integer = 0 To 15
                temp(ii) = _data(ii)
            Next
            ' When data is this matrix's own array, as with MultiplyBy(Me) through Flatten, it
            ' would change mid-computation. Pointing it at the snapshot squares the matrix
            ' correctly.
            If data Is _data Then data = temp

            XX = temp(0)*data(0) + temp(1)*data(4) + temp(2)*data(8) + temp(3)*data(12)
            YX = temp(4)*data(0) + temp(5)*data(4) + temp(6)*data(8) + temp(7)*data(12)
            ZX = temp(8)*data(0) + temp(9)*data(4) + temp(10)*data(8) + temp(11)*data(12)
            TX = temp(12)*data(0) + temp(13)*data(4) + temp(14)*data(8) + temp(15)*data(12)

            XY = temp(0)*data(1) + temp(1)*data(5) + temp(2)*data(9) + temp(3)*data(13)
            YY = temp(4)*data(1) + temp(5)*data(5) + temp(6)*data(9) + temp(7)*data(13)
            ZY = temp(8)*data(1) + temp(9)*data(5) + temp(10)*data(9) + temp(11)*data(13)
            TY = temp(12)*data(1) + temp(13)*data(5) + temp(14)*data(9) + temp(15)*data(13)

            XZ = temp(0)*data(2) + temp(1)*data(6) + temp(2)*data(10) + temp(3)*data(14)
            YZ = temp(4)*data(2) + temp(5)*data(6) + temp(6)*data(10) + temp(7)*data(14)
            ZZ = temp(8)*data(2) + temp(9)*data(6) + temp(10)*data(10) + temp(11)*data(14)
            TZ = temp(12)*data(2) + temp(13)*data(6) + temp(14)*data(10) + temp(15)*data(14)

            XW = temp(0)*data(3) + temp(1)*data(7) + temp(2)*data(11) + temp(3)*data(15)
            YW = temp(4)*data(3) + temp(5)*data(7) + temp(6)*data(11) + temp(7)*data(15)
            ZW = temp(8)*data(3) + temp(9)*data(7) + temp(10)*data(11) + temp(11)*data(15)
            TW = temp(12)*data(3) + temp(13)*data(7) + temp(14)*data(11) + temp(15)*data(15)
        End Sub
#End Region

#Region "Operators"
        ''' <summary>
        ''' Element-wise sum into a new keyless matrix. Neither operand changes.
        ''' </summary>
        Public Shared Operator +(ByVal m1 As Matrix4d, ByVal m2 As Matrix4d) As Matrix4d
            Return New Matrix4d(
                m1.XX + m2.XX, m1.XY + m2.XY, m1.XZ + m2.XZ, m1.XW + m2.XW,
                m1.YX + m2.YX, m1.YY + m2.YY, m1.YZ + m2.YZ, m1.YW + m2.YW,
                m1.ZX + m2.ZX, m1.ZY + m2.ZY, m1.ZZ + m2.ZZ, m1.ZW + m2.ZW,
                m1.TX + m2.TX, m1.TY + m2.TY, m1.TZ + m2.TZ, m1.TW + m2.TW
                )
        End Operator

        ''' <summary>
        ''' Element-wise difference into a new keyless matrix.
        ''' </summary>
        Public Shared Operator -(ByVal m1 As Matrix4d, ByVal m2 As Matrix4d) As Matrix4d
            Return New Matrix4d(
                m1.XX - m2.XX, m1.XY - m2.XY, m1.XZ - m2.XZ, m1.XW - m2.XW,
                m1.YX - m2.YX, m1.YY - m2.YY, m1.YZ - m2.YZ, m1.YW - m2.YW,
                m1.ZX - m2.ZX, m1.ZY - m2.ZY, m1.ZZ - m2.ZZ, m1.ZW - m2.ZW,
                m1.TX - m2.TX, m1.TY - m2.TY, m1.TZ - m2.TZ, m1.TW - m2.TW
                )
        End Operator

        Public Shared Operator *(ByVal m As Matrix4d, ByVal c As Double) As Matrix4d
            Return New Matrix4d(
                m.XX*c, m.XY*c, m.XZ*c, m.XW*c,
                m.YX*c, m.YY*c, m.YZ*c, m.YW*c,
                m.ZX*c, m.ZY*c, m.ZZ*c, m.ZW*c,
                m.TX*c, m.TY*c, m.TZ*c, m.TW*c
                )
        End Operator

        ''' <summary>
        ''' Division by zero follows IEEE doubles, producing infinities or NaN rather than an
        ''' exception.
        ''' </summary>
        Public Shared Operator /(ByVal m As Matrix4d, ByVal c As Double) As Matrix4d
            Return New Matrix4d(
                m.XX/c, m.XY/c, m.XZ/c, m.XW/c,
                m.YX/c, m.YY/c, m.YZ/c, m.YW/c,
                m.ZX/c, m.ZY/c, m.ZZ/c, m.ZW/c,
                m.TX/c, m.TY/c, m.TZ/c, m.TW/c
                )
        End Operator

        ''' <summary>
        ''' Result is m1 × m2, with m1 on the left. Because it starts from the copy constructor, it
        ''' carries m1's key and ID, unlike the other operators.
        ''' </summary>
        Public Shared Operator *(ByVal m1 As Matrix4d, ByVal m2 As Matrix4d) As Matrix4d
            Dim m As New Matrix4d(m1)
            m.MultiplyBy(m2)
            Return m
        End Operator

        ''' <summary>
        ''' Treats v as a point with w = 1, applies the W-column translation, then divides by the T
        ''' row dotted with (x, y, z, 1). With a T row of 0, 0, 0, 1 the divisor is 1.
        ''' </summary>
        Public Shared Operator *(ByVal m As Matrix4d, ByVal v As Vector3d) As Vector3d
            Dim out As New Vector3d
            out.X = m.XX*v.X + m.XY*v.Y + m.XZ*v.Z + m.XW
            out.Y = m.YX*v.X + m.YY*v.Y + m.YZ*v.Z + m.YW
            out.Z = m.ZX*v.X + m.ZY*v.Y + m.ZZ*v.Z + m.ZW
            Return out/(m.TX*v.X + m.TY*v.Y + m.TZ*v.Z + m.TW)
        End Operator

        ''' <summary>
        ''' Same point transform and divide as the Vector3d operator, for Vec3.
        ''' </summary>
        Public Shared Operator *(ByVal m As Matrix4d, ByVal v As Vec3) As Vec3
            Dim out As New Vec3
            out.X = m.XX*v.X + m.XY*v.Y + m.XZ*v.Z + m.XW
            out.Y = m.YX*v.X + m.YY*v.Y + m.YZ*v.Z + m.YW
            out.Z = m.ZX*v.X + m.ZY*v.Y + m.ZZ*v.Z + m.ZW
            Return out/(m.TX*v.X + m.TY*v.Y + m.TZ*v.Z + m.TW)
        End Operator

        Public Shared Operator *(ByVal m As Matrix4d, ByVal v As Vector4d) As Vector4d
            Return m.MultiplyBy(v)
        End Operator
#End Region

#Region "SaveMember"
        ''' <summary>
        ''' A key counts as valid whenever it differs from INVALID_KEY.
        ''' </summary>
        Public Function IsKeyValid() As Boolean
            Return _key <> INVALID_KEY
        End Function

        Public Overridable Function NeedsSaving() As Boolean
            Return _notSaved
        End Function

        ''' <summary>
        ''' Only this call clears the flag; any later value change through the setters raises it
        ''' again.
        ''' </summary>
        Public Overridable Sub MarkAsSaved()
            _notSaved = False
        End Sub

        ''' <summary>
        ''' Copies the ID, key and elements into the existing array, leaving the flag alone. Copying
        ''' onto itself is skipped. An object that is not a Matrix4d makes CType throw
        ''' InvalidCastException.
        ''' </summary>
        Public Overridable Sub MemberCopy(ByVal obj As Object)
            If Not ReferenceEquals(Me, obj) Then
                Dim src As Matrix4d = CType(obj, Matrix4d)
                _id = src._id
                _key = src._key
                For ii As Integer = 0 To _data.Length - 1
                    _data(ii) = src._data(ii)
                Next
            End If
        End Sub

        Public Sub Validate()
        End Sub
#End Region
    End Class
End Namespace
