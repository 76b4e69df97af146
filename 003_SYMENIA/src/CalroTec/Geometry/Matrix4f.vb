' Holds a 4×4 single-precision matrix as sixteen cells in row order (rows X, Y, Z, T, each with
' columns X, Y, Z, W), along with an integer key and id used for persistence. Constructors fill
' the cells from separate values, from a flat array (optionally transposed), from three basis
' vectors plus a position, or from another matrix. The named cell properties, Key, XMLKey and Data
' share one dirty flag: they raise it when they change a value, and Data raises it on every write.
' NeedsSaving reports the flag and MarkAsSaved clears it. Arithmetic, inversion and rotation
' helpers either return new unkeyed matrices or edit the upper-left 3×3 block in place; XML
' serialization sees only the Key attribute and the Data string.
Namespace CalroTec.Geometry

''' <summary>
''' Serialized under the XML element name "Matrix". Clone copies the key, id and values into a
''' separate array, and Accept passes the instance to a visitor.
''' </summary>
<Serializable()> _
<System.Xml.Serialization.XmlRootAttribute("Matrix")> _
Public Class Matrix4f
    Implements ICloneable, AcceptsVisitors

    ''' <summary>
    ''' Marks a matrix that has no key. Constructors without a key argument leave this value in
    ''' place, IsKeyValid compares against it, and XMLKey turns it into a missing attribute.
    ''' </summary>
    Private Const INVALID_KEY = -1

    ''' <summary>
    ''' Starts True, so every new instance, including copies and clones, reports NeedsSaving until
    ''' MarkAsSaved is called.
    ''' </summary>
    Private _notSaved As Boolean = True

    ''' <summary>
    ''' Not serialized, and its setter leaves the dirty flag alone; MemberCopy, Clone and the copy
    ''' constructors carry it over.
    ''' </summary>
    Private _id As Integer = 0
    Private _key As Integer = INVALID_KEY

    ''' <summary>
    ''' Cell index is row × 4 + column, with rows X, Y, Z, T and columns X, Y, Z, W; for example TX
    ''' is slot 12 and ZW is slot 11.
    ''' </summary>
    Private _data(15) As Single

#Region "Constructors and Destructors"

    ''' <summary>
    ''' Leaves every cell at zero, not at identity, and keeps the key at INVALID_KEY; use Identity
    ''' or SetToIdentity for a unit matrix.
    ''' </summary>
    Public Sub New()
    End Sub

    Public Sub New(ByVal key As Integer)
        _key = key
    End Sub

    ''' <summary>
    ''' Arguments arrive row by row in array order, so the first four become row X and the last four
    ''' row T.
    ''' </summary>
    Public Sub New(ByVal xx As Single, ByVal xy As Single, ByVal xz As Single, ByVal xw As Single, ByVal yx As Single, ByVal yy As Single, ByVal yz As Single, ByVal yw As Single, ByVal zx As Single, ByVal zy As Single, ByVal zz As Single, ByVal zw As Single, ByVal tx As Single, ByVal ty As Single, ByVal tz As Single, ByVal tw As Single)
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

    Public Sub New(ByVal key As Integer, ByVal xx As Single, ByVal xy As Single, ByVal xz As Single, ByVal xw As Single, ByVal yx As Single, ByVal yy As Single, ByVal yz As Single, ByVal yw As Single, ByVal zx As Single, ByVal zy As Single, ByVal zz As Single, ByVal zw As Single, ByVal tx As Single, ByVal ty As Single, ByVal tz As Single, ByVal tw As Single)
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
    ''' Any length other than sixteen throws InvalidDataException, and a null array fails on
    ''' data.Length before any cell is written.
    ''' </summary>
    Public Sub New(ByVal data As Single(), Optional ByVal transpose As Boolean = False)
        If data.Length <> _data.Length Then
            Throw New System.IO.InvalidDataException("Matrix m{" & data.Length & "} must contain exactly sixteen elements")
        Else
            ' With transpose, cell (r, c) takes data(c × 4 + r), so input laid out column after
            ' column ends up in row order; for example data(4) becomes XY and data(1) becomes YX.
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
                ' Copies element by element, so later changes to the caller's array do not reach
                ' this matrix.
                For i = 0 To _data.Length - 1
                    _data(i) = data(i)
                Next
            End If
        End If
    End Sub

    ''' <summary>
    ''' The array constructor runs first, so the length check happens before the key is assigned.
    ''' </summary>
    Public Sub New(ByVal key As Integer, ByVal data As Single(), Optional ByVal transpose As Boolean = False)
        Me.New(data, transpose)

        _key = key
    End Sub

    ''' <summary>
    ''' Right, up and look become rows X, Y and Z, and position becomes row T, with the W column set
    ''' to 0, 0, 0, 1. Under MultiplyBy(Vector4f), a point (x, y, z, 1) therefore maps to x·right +
    ''' y·up + z·look + position.
    ''' </summary>
    Public Sub New(ByVal right As Vector3f, ByVal up As Vector3f, ByVal look As Vector3f, ByVal position As Vector3f)
        _data(0) = right.X
        _data(1) = right.Y
        _data(2) = right.Z
        _data(3) = 0

        _data(4) = up.X
        _data(5) = up.Y
        _data(6) = up.Z
        _data(7) = 0

        _data(8) = look.X
        _data(9) = look.Y
        _data(10) = look.Z
        _data(11) = 0

        _data(12) = position.X
        _data(13) = position.Y
        _data(14) = position.Z
        _data(15) = 1
    End Sub

    ''' <summary>
    ''' Same layout as the unkeyed vector constructor, with the key set first.
    ''' </summary>
    Public Sub New(ByVal key As Integer, ByVal right As Vector3f, ByVal up As Vector3f, ByVal look As Vector3f, ByVal position As Vector3f)
        _key = key

        _data(0) = right.X
        _data(1) = right.Y
        _data(2) = right.Z
        _data(3) = 0

        _data(4) = up.X
        _data(5) = up.Y
        _data(6) = up.Z
        _data(7) = 0

        _data(8) = look.X
        _data(9) = look.Y
        _data(10) = look.Z
        _data(11) = 0

        _data(12) = position.X
        _data(13) = position.Y
        _data(14) = position.Z
        _data(15) = 1
    End Sub

    ''' <summary>
    ''' MemberCopy copies the id, key and values, but the new instance still reports NeedsSaving
    ''' because the dirty flag is not copied.
    ''' </summary>
    Public Sub New(ByVal p As Matrix4f)
        MemberCopy(p)
    End Sub

    ''' <summary>
    ''' The key argument replaces the key just copied from p.
    ''' </summary>
    Public Sub New(ByVal key As Integer, ByVal p As Matrix4f)
        MemberCopy(p)

        _key = key
    End Sub

#End Region

#Region "Public Methods"

    Public Overrides Function ToString() As String
        Return ToString("F3")
    End Function

    ''' <summary>
    ''' Rows are separated by "; " and cells within a row by ", ", in array order; format is passed
    ''' to Single.ToString for every cell.
    ''' </summary>
    Public Overloads Function ToString(ByVal format As String) As String
        Return XX.ToString(format) & ", " & XY.ToString(format) & ", " & XZ.ToString(format) & ", " & XW.ToString(format) & "; " & YX.ToString(format) & ", " & YY.ToString(format) & ", " & YZ.ToString(format) & ", " & YW.ToString(format) & "; " & ZX.ToString(format) & ", " & ZY.ToString(format) & ", " & ZZ.ToString(format) & ", " & ZW.ToString(format) & "; " & TX.ToString(format) & ", " & TY.ToString(format) & ", " & TZ.ToString(format) & ", " & TW.ToString(format)
    End Function

    ''' <summary>
    ''' Cells are passed in array order, so the layout is unchanged; the key and id are not carried
    ''' over.
    ''' </summary>
    Public Function ToMatrix4d() As Matrix4d
        Return New Matrix4d(_data(0), _data(1), _data(2), _data(3), _data(4), _data(5), _data(6), _data(7), _data(8), _data(9), _data(10), _data(11), _data(12), _data(13), _data(14), _data(15))
    End Function

    ''' <summary>
    ''' Returns the live backing array rather than a copy. Writes through it change this matrix
    ''' without raising the dirty flag, and a later Data assignment swaps in a new array, leaving
    ''' the returned one detached.
    ''' </summary>
    Public Function Flatten() As Single()
        Return _data
    End Function

#End Region

#Region "Public Properties"

    ''' <summary>
    ''' Excluded from XML, and changing it does not mark the matrix unsaved.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnore()> _
    Public Property ID As Integer
        Get
            Return _id
        End Get
        Set(value As Integer)
            If _id <> value Then _id = value
        End Set
    End Property

    ''' <summary>
    ''' Excluded from XML directly because XMLKey serializes it; assigning a different value marks
    ''' the matrix unsaved.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnore()> _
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
    ''' Serialized as the "Key" attribute. Returning Nothing for INVALID_KEY lets XmlSerializer omit
    ''' the attribute, and reading a document without it maps back to INVALID_KEY.
    ''' </summary>
    <System.Xml.Serialization.XmlAttribute("Key")> _
    Public Property XMLKey As String
        Get
            If _key = INVALID_KEY Then Return Nothing
            Return _key.ToString
        End Get
        Set(value As String)
            ' Text that Integer.TryParse rejects resets the key to INVALID_KEY; for example "12"
            ' gives key 12 and "abc" gives -1. The dirty flag is raised only when the stored key
            ' actually changes.
            Dim intValue As Integer = INVALID_KEY
            If Integer.TryParse(value, intValue) Then
                If _key <> intValue Then
                    _key = intValue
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
    ''' The serialized form of the cells, built and parsed by Utilities.Conversion. The setter
    ''' replaces the whole array with whatever the conversion returns and always marks the matrix
    ''' unsaved, even when the values are equal.
    ''' </summary>
    Public Property Data As String
        Get
            Return Utilities.Conversion.Array1DToString(_data, -1)
        End Get
        Set(value As String)
            _data = Utilities.Conversion.StringToArray1D_Single(value)
            _notSaved = True
        End Set
    End Property

    ''' <summary>
    ''' Each cell property reads or writes one array slot, and its setter marks the matrix unsaved
    ''' only when the value differs. Because NaN never equals itself, assigning NaN always marks it.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnore()> _
    Public Property XX As Single
        Get
            Return _data(0)
        End Get
        Set(ByVal value As Single)
            If _data(0) <> value Then
                _data(0) = value
                _notSaved = True
            End If
        End Set
    End Property

    <System.Xml.Serialization.XmlIgnore()> _
    Public Property XY As Single
        Get
            Return _data(1)
        End Get
        Set(ByVal value As Single)
            If _data(1) <> value Then
                _data(1) = value
                _notSaved = True
            End If
        End Set
    End Property

    <System.Xml.Serialization.XmlIgnore()> _
    Public Property XZ As Single
        Get
            Return _data(2)
        End Get
        Set(ByVal value As Single)
            If _data(2) <> value Then
                _data(2) = value
                _notSaved = True
            End If
        End Set
    End Property

    <System.Xml.Serialization.XmlIgnore()> _
    Public Property XW As Single
        Get
            Return _data(3)
        End Get
        Set(ByVal value As Single)
            If _data(3) <> value Then
                _data(3) = value
                _notSaved = True
            End If
        End Set
    End Property

    <System.Xml.Serialization.XmlIgnore()> _
    Public Property YX As Single
        Get
            Return _data(4)
        End Get
        Set(ByVal value As Single)
            If _data(4) <> value Then
                _data(4) = value
                _notSaved = True
            End If
        End Set
    End Property

    <System.Xml.Serialization.XmlIgnore()> _
    Public Property YY As Single
        Get
            Return _data(5)
        End Get
        Set(ByVal value As Single)
            If _data(5) <> value Then
                _data(5) = value
                _notSaved = True
            End If
        End Set
    End Property

    <System.Xml.Serialization.XmlIgnore()> _
    Public Property YZ As Single
        Get
            Return _data(6)
        End Get
        Set(ByVal value As Single)
            If _data(6) <> value Then
                _data(6) = value
                _notSaved = True
            End If
        End Set
    End Property

    <System.Xml.Serialization.XmlIgnore()> _
    Public Property YW As Single
        Get
            Return _data(7)
        End Get
        Set(ByVal value As Single)
            If _data(7) <> value Then
                _data(7) = value
                _notSaved = True
            End If
        End Set
    End Property

    <System.Xml.Serialization.XmlIgnore()> _
    Public Property ZX As Single
        Get
            Return _data(8)
        End Get
        Set(ByVal value As Single)
            If _data(8) <> value Then
                _data(8) = value
                _notSaved = True
            End If
        End Set
    End Property

    <System.Xml.Serialization.XmlIgnore()> _
    Public Property ZY As Single
        Get
            Return _data(9)
        End Get
        Set(ByVal value As Single)
            If _data(9) <> value Then
                _data(9) = value
                _notSaved = True
            End If
        End Set
    End Property

    <System.Xml.Serialization.XmlIgnore()> _
    Public Property ZZ As Single
        Get
            Return _data(10)
        End Get
        Set(ByVal value As Single)
            If _data(10) <> value Then
                _data(10) = value
                _notSaved = True
            End If
        End Set
    End Property

    <System.Xml.Serialization.XmlIgnore()> _
    Public Property ZW As Single
        Get
            Return _data(11)
        End Get
        Set(ByVal value As Single)
            If _data(11) <> value Then
                _data(11) = value
                _notSaved = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' TX, TY and TZ (slots 12 to 14) receive the position in the vector-based constructors.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnore()> _
    Public Property TX As Single
        Get
            Return _data(12)
        End Get
        Set(ByVal value As Single)
            If _data(12) <> value Then
                _data(12) = value
                _notSaved = True
            End If
        End Set
    End Property

    <System.Xml.Serialization.XmlIgnore()> _
    Public Property TY As Single
        Get
            Return _data(13)
        End Get
        Set(ByVal value As Single)
            If _data(13) <> value Then
                _data(13) = value
                _notSaved = True
            End If
        End Set
    End Property

    <System.Xml.Serialization.XmlIgnore()> _
    Public Property TZ As Single
        Get
            Return _data(14)
        End Get
        Set(ByVal value As Single)
            If _data(14) <> value Then
                _data(14) = value
                _notSaved = True
            End If
        End Set
    End Property

    <System.Xml.Serialization.XmlIgnore()> _
    Public Property TW As Single
        Get
            Return _data(15)
        End Get
        Set(ByVal value As Single)
            If _data(15) <> value Then
                _data(15) = value
                _notSaved = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Swaps rows and columns into a new matrix that keeps this key but not the id; for example the
    ''' value in TX moves to XW.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnore()> _
    Public ReadOnly Property Transpose As Matrix4f
        Get
            Return New Matrix4f(_key, XX, YX, ZX, TX, XY, YY, ZY, TY, XZ, YZ, ZZ, TZ, XW, YW, ZW, TW)
        End Get
    End Property

    ''' <summary>
    ''' Builds the adjugate by cofactor expansion, with every cofactor written out in full, then
    ''' divides it by the determinant.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnore()> _
    Public ReadOnly Property Inverse As Matrix4f
        Get
            Dim m As New Matrix4f
            Dim det As Single

            ' Each cofactor is stored at the transposed position, so m already holds the adjugate;
            ' m.XX is the determinant of the 3×3 block left after removing row X and column X.
            m.XX = _data(5) * _data(10) * _data(15) - _data(5) * _data(11) * _data(14) - _data(9) * _data(6) * _data(15) + _data(9) * _data(7) * _data(14) + _data(13) * _data(6) * _data(11) - _data(13) * _data(7) * _data(10)
            m.YX = -_data(4) * _data(10) * _data(15) + _data(4) * _data(11) * _data(14) + _data(8) * _data(6) * _data(15) - _data(8) * _data(7) * _data(14) - _data(12) * _data(6) * _data(11) + _data(12) * _data(7) * _data(10)
            m.ZX = _data(4) * _data(9) * _data(15) - _data(4) * _data(11) * _data(13) - _data(8) * _data(5) * _data(15) + _data(8) * _data(7) * _data(13) + _data(12) * _data(5) * _data(11) - _data(12) * _data(7) * _data(9)
            m.TX = -_data(4) * _data(9) * _data(14) + _data(4) * _data(10) * _data(13) + _data(8) * _data(5) * _data(14) - _data(8) * _data(6) * _data(13) - _data(12) * _data(5) * _data(10) + _data(12) * _data(6) * _data(9)
            m.XY = -_data(1) * _data(10) * _data(15) + _data(1) * _data(11) * _data(14) + _data(9) * _data(2) * _data(15) - _data(9) * _data(3) * _data(14) - _data(13) * _data(2) * _data(11) + _data(13) * _data(3) * _data(10)
            m.YY = _data(0) * _data(10) * _data(15) - _data(0) * _data(11) * _data(14) - _data(8) * _data(2) * _data(15) + _data(8) * _data(3) * _data(14) + _data(12) * _data(2) * _data(11) - _data(12) * _data(3) * _data(10)
            m.ZY = -_data(0) * _data(9) * _data(15) + _data(0) * _data(11) * _data(13) + _data(8) * _data(1) * _data(15) - _data(8) * _data(3) * _data(13) - _data(12) * _data(1) * _data(11) + _data(12) * _data(3) * _data(9)
            m.TY = _data(0) * _data(9) * _data(14) - _data(0) * _data(10) * _data(13) - _data(8) * _data(1) * _data(14) + _data(8) * _data(2) * _data(13) + _data(12) * _data(1) * _data(10) - _data(12) * _data(2) * _data(9)
            m.XZ = _data(1) * _data(6) * _data(15) - _data(1) * _data(7) * _data(14) - _data(5) * _data(2) * _data(15) + _data(5) * _data(3) * _data(14) + _data(13) * _data(2) * _data(7) - _data(13) * _data(3) * _data(6)
            m.YZ = -_data(0) * _data(6) * _data(15) + _data(0) * _data(7) * _data(14) + _data(4) * _data(2) * _data(15) - _data(4) * _data(3) * _data(14) - _data(12) * _data(2) * _data(7) + _data(12) * _data(3) * _data(6)
            m.ZZ = _data(0) * _data(5) * _data(15) - _data(0) * _data(7) * _data(13) - _data(4) * _data(1) * _data(15) + _data(4) * _data(3) * _data(13) + _data(12) * _data(1) * _data(7) - _data(12) * _data(3) * _data(5)
            m.TZ = -_data(0) * _data(5) * _data(14) + _data(0) * _data(6) * _data(13) + _data(4) * _data(1) * _data(14) - _data(4) * _data(2) * _data(13) - _data(12) * _data(1) * _data(6) + _data(12) * _data(2) * _data(5)
            m.XW = -_data(1) * _data(6) * _data(11) + _data(1) * _data(7) * _data(10) + _data(5) * _data(2) * _data(11) - _data(5) * _data(3) * _data(10) - _data(9) * _data(2) * _data(7) + _data(9) * _data(3) * _data(6)
            m.YW = _data(0) * _data(6) * _data(11) - _data(0) * _data(7) * _data(10) - _data(4) * _data(2) * _data(11) + _data(4) * _data(3) * _data(10) + _data(8) * _data(2) * _data(7) - _data(8) * _data(3) * _data(6)
            m.ZW = -_data(0) * _data(5) * _data(11) + _data(0) * _data(7) * _data(9) + _data(4) * _data(1) * _data(11) - _data(4) * _data(3) * _data(9) - _data(8) * _data(1) * _data(7) + _data(8) * _data(3) * _data(5)
            m.TW = _data(0) * _data(5) * _data(10) - _data(0) * _data(6) * _data(9) - _data(4) * _data(1) * _data(10) + _data(4) * _data(2) * _data(9) + _data(8) * _data(1) * _data(6) - _data(8) * _data(2) * _data(5)

            ' Expands along row X using the cofactors already stored in column X of m, so no
            ' separate determinant pass is needed.
            det = _data(0) * m.XX + _data(1) * m.YX + _data(2) * m.ZX + _data(3) * m.TX

            ' Only an exactly zero determinant returns Nothing; a nearly singular matrix still
            ' divides and can yield very large cells, and callers must handle Nothing.
            If det = 0 Then Return Nothing

            ' The result is a new unkeyed matrix. Example: diag(2, 2, 2, 1) gives m.XX = 2·2·1 = 4
            ' and m.TW = 8, so det = 2·4 = 8 and the result is diag(0.5, 0.5, 0.5, 1).
            Return m / det
        End Get
    End Property

#End Region

#Region "Implements"

    ''' <summary>
    ''' Uses the copy constructor, so the clone shares the id and key, owns its own array, and
    ''' reports NeedsSaving.
    ''' </summary>
    Public Function Clone() As Object Implements System.ICloneable.Clone
        Return New Matrix4f(Me)
    End Function

    ''' <summary>
    ''' Which Visit overload runs depends on the Visitor type.
    ''' </summary>
    Public Sub Accept(ByVal visitor As Visitor) Implements AcceptsVisitors.Accept
        visitor.Visit(Me)
    End Sub

#End Region

#Region "Public Methods"

    ''' <summary>
    ''' Returns the same live array as Flatten, with the same effect on the dirty flag.
    ''' </summary>
    Function Values() As Single()
        Return _data
    End Function

    ''' <summary>
    ''' Writes through the setters, so only cells that were nonzero raise the dirty flag; the key
    ''' and id are kept.
    ''' </summary>
    Sub SetToZero()
        XX = 0.0F
        XY = 0.0F
        XZ = 0.0F
        XW = 0.0F
        YX = 0.0F
        YY = 0.0F
        YZ = 0.0F
        YW = 0.0F
        ZX = 0.0F
        ZY = 0.0F
        ZZ = 0.0F
        ZW = 0.0F
        TX = 0.0F
        TY = 0.0F
        TZ = 0.0F
        TW = 0.0F
    End Sub

    ''' <summary>
    ''' Writes through the setters, so a matrix that is already the identity stays marked as saved.
    ''' </summary>
    Sub SetToIdentity()
        XX = 1.0F
        XY = 0.0F
        XZ = 0.0F
        XW = 0.0F
        YX = 0.0F
        YY = 1.0F
        YZ = 0.0F
        YW = 0.0F
        ZX = 0.0F
        ZY = 0.0F
        ZZ = 1.0F
        ZW = 0.0F
        TX = 0.0F
        TY = 0.0F
        TZ = 0.0F
        TW = 1.0F
    End Sub

    ''' <summary>
    ''' Copies the values only; this matrix keeps its own key and id, and only cells that differ
    ''' raise the dirty flag.
    ''' </summary>
    Sub SetFrom(ByVal m As Matrix4f)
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

    ''' <summary>
    ''' Returns a new unkeyed identity on every call, so callers may modify it freely.
    ''' </summary>
    Shared Function Identity() As Matrix4f
        Dim m As New Matrix4f

        m.SetToIdentity()

        Return m
    End Function

    ''' <summary>
    ''' Copies only the upper-left 3×3 block; the W column and T row keep this matrix's values.
    ''' </summary>
    Sub SetRotationFrom(ByVal m As Matrix4f)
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
    ''' Performs the same block copy from a Matrix3f, matching cells by name.
    ''' </summary>
    Sub SetRotationFrom(ByVal m As Matrix3f)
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
    ''' Scales only the 3×3 block, leaving the T row and W column unchanged.
    ''' </summary>
    Sub MultiplyRotationBy(ByVal s As Single)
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

    ''' <summary>
    ''' Copies the 3×3 block into a new Matrix3f, cell by cell by name.
    ''' </summary>
    Function GetRotation() As Matrix3f
        Dim m3 As New Matrix3f
        m3.XX = XX
        m3.XY = XY
        m3.XZ = XZ
        m3.YX = YX
        m3.YY = YY
        m3.YZ = YZ
        m3.ZX = ZX
        m3.ZY = ZY
        m3.ZZ = ZZ

        Return m3
    End Function

    ''' <summary>
    ''' Takes the square root of the mean squared row length of the 3×3 block. For a pure rotation
    ''' each row has length 1, the sum is 3 and the result is 1; for diag(2, 2, 2) the sum is 12, 12
    ''' / 3 = 4 and the result is 2. A non-uniform scale yields only an average, and the Double from
    ''' Math.Sqrt is narrowed to Single.
    ''' </summary>
    Function GetRotationScale() As Single
        Return Math.Sqrt((XX * XX + XY * XY + XZ * XZ + YX * YX + YY * YY + YZ * YZ + ZX * ZX + ZY * ZY + ZZ * ZZ) / 3.0F)
    End Function

    ''' <summary>
    ''' The scale must be read before SetRotationFrom overwrites the block; reversing the two calls
    ''' would measure m instead. If m is itself scaled, its scale is multiplied by the saved one.
    ''' </summary>
    Sub SaveScaleAndSetRotationFrom(ByVal m As Matrix3f)
        Dim s As Single = GetRotationScale()

        SetRotationFrom(m)
        MultiplyRotationBy(s)
    End Sub

    ''' <summary>
    ''' Transposes the 3×3 block into a new unkeyed matrix and copies the T row and W column
    ''' unchanged. For an orthonormal block this inverts the rotation, but the translation is not
    ''' adjusted.
    ''' </summary>
    Function TransposeRotation() As Matrix4f
        Dim m As New Matrix4f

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

    ''' <summary>
    ''' Treats v as a row vector, computing v × this, so vout.X sums column X. With an identity
    ''' block, TX = 5 and v = (1, 2, 3, 1), vout.X is 1 + 5 = 6; the * operator with a Vector4f
    ''' multiplies from the other side and gives 1 for the same input.
    ''' </summary>
    Function MultiplyBy(ByVal v As Vector4f) As Vector4f
        Dim vout As New Vector4f
        vout.X = XX * v.X + YX * v.Y + ZX * v.Z + TX * v.W
        vout.Y = XY * v.X + YY * v.Y + ZY * v.Z + TY * v.W
        vout.Z = XZ * v.X + YZ * v.Y + ZZ * v.Z + TZ * v.W
        vout.W = XW * v.X + YW * v.Y + ZW * v.Z + TW * v.W

        Return vout
    End Function

    ''' <summary>
    ''' Ordinary product this × m, where cell (r, c) is row r of this dotted with column c of m.
    ''' Order matters, so a.MultiplyBy(b) generally differs from b.MultiplyBy(a); the result is
    ''' unkeyed.
    ''' </summary>
    Function MultiplyBy(ByVal m As Matrix4f) As Matrix4f
        Dim mout As New Matrix4f
        mout.XX = XX * m.XX + XY * m.YX + XZ * m.ZX + XW * m.TX
        mout.YX = YX * m.XX + YY * m.YX + YZ * m.ZX + YW * m.TX
        mout.ZX = ZX * m.XX + ZY * m.YX + ZZ * m.ZX + ZW * m.TX
        mout.TX = TX * m.XX + TY * m.YX + TZ * m.ZX + TW * m.TX
        mout.XY = XX * m.XY + XY * m.YY + XZ * m.ZY + XW * m.TY
        mout.YY = YX * m.XY + YY * m.YY + YZ * m.ZY + YW * m.TY
        mout.ZY = ZX * m.XY + ZY * m.YY + ZZ * m.ZY + ZW * m.TY
        mout.TY = TX * m.XY + TY * m.YY + TZ * m.ZY + TW * m.TY
        mout.XZ = XX * m.XZ + XY * m.YZ + XZ * m.ZZ + XW * m.TZ
        mout.YZ = YX * m.XZ + YY * m.YZ + YZ * m.ZZ + YW * m.TZ
        mout.ZZ = ZX * m.XZ + ZY * m.YZ + ZZ * m.ZZ + ZW * m.TZ
        mout.TZ = TX * m.XZ + TY * m.YZ + TZ * m.ZZ + TW * m.TZ
        mout.XW = XX * m.XW + XY * m.YW + XZ * m.ZW + XW * m.TW
        mout.YW = YX * m.XW + YY * m.YW + YZ * m.ZW + YW * m.TW
        mout.ZW = ZX * m.XW + ZY * m.YW + ZZ * m.ZW + ZW * m.TW
        mout.TW = TX * m.XW + TY * m.YW + TZ * m.ZW + TW * m.TW

        Return mout
    End Function

#End Region

#Region "Overrides"

    ''' <summary>
    ''' Adds cell by cell into a new unkeyed matrix; neither operand changes.
    ''' </summary>
    Public Shared Operator +(ByVal m1 As Matrix4f, ByVal m2 As Matrix4f) As Matrix4f
        Return New Matrix4f( _
            m1.XX + m2.XX, m1.XY + m2.XY, m1.XZ + m2.XZ, m1.XW + m2.XW, _
            m1.YX + m2.YX, m1.YY + m2.YY, m1.YZ + m2.YZ, m1.YW + m2.YW, _
            m1.ZX + m2.ZX, m1.ZY + m2.ZY, m1.ZZ + m2.ZZ, m1.ZW + m2.ZW, _
            m1.TX + m2.TX, m1.TY + m2.TY, m1.TZ + m2.TZ, m1.TW + m2.TW)
    End Operator

    ''' <summary>
    ''' Subtracts cell by cell, m1 minus m2, into a new unkeyed matrix.
    ''' </summary>
    Public Shared Operator -(ByVal m1 As Matrix4f, ByVal m2 As Matrix4f) As Matrix4f
        Return New Matrix4f( _
            m1.XX - m2.XX, m1.XY - m2.XY, m1.XZ - m2.XZ, m1.XW - m2.XW, _
            m1.YX - m2.YX, m1.YY - m2.YY, m1.YZ - m2.YZ, m1.YW - m2.YW, _
            m1.ZX - m2.ZX, m1.ZY - m2.ZY, m1.ZZ - m2.ZZ, m1.ZW - m2.ZW, _
            m1.TX - m2.TX, m1.TY - m2.TY, m1.TZ - m2.TZ, m1.TW - m2.TW)
    End Operator

    ''' <summary>
    ''' Scales every cell, including the T row and W column.
    ''' </summary>
    Public Shared Operator *(ByVal m As Matrix4f, ByVal c As Single) As Matrix4f
        Return New Matrix4f( _
            m.XX * c, m.XY * c, m.XZ * c, m.XW * c, _
            m.YX * c, m.YY * c, m.YZ * c, m.YW * c, _
            m.ZX * c, m.ZY * c, m.ZZ * c, m.ZW * c, _
            m.TX * c, m.TY * c, m.TZ * c, m.TW * c)
    End Operator

    ''' <summary>
    ''' With c = 0, Single arithmetic yields infinities or NaN instead of throwing; Inverse rules
    ''' out a zero det before calling this operator.
    ''' </summary>
    Public Shared Operator /(ByVal m As Matrix4f, ByVal c As Single) As Matrix4f
        Return New Matrix4f( _
            m.XX / c, m.XY / c, m.XZ / c, m.XW / c, _
            m.YX / c, m.YY / c, m.YZ / c, m.YW / c, _
            m.ZX / c, m.ZY / c, m.ZZ / c, m.ZW / c, _
            m.TX / c, m.TY / c, m.TZ / c, m.TW / c)
    End Operator

    ''' <summary>
    ''' Equivalent to m1.MultiplyBy(m2), so m1 is on the left.
    ''' </summary>
    Public Shared Operator *(ByVal m1 As Matrix4f, ByVal m2 As Matrix4f) As Matrix4f
        Return m1.MultiplyBy(m2)
    End Operator

    ''' <summary>
    ''' Treats v as the column (x, y, z, 1): the W column acts as translation and the T row gives
    ''' the divisor, which performs the perspective divide. With identity and XW = 5, (1, 2, 3) maps
    ''' to (6, 2, 3); this reads translation from the W column, whereas the vector constructors
    ''' store position in the T row.
    ''' </summary>
    Public Shared Operator *(ByVal m As Matrix4f, ByVal v As Vector3f) As Vector3f
        Dim vout As New Vector3f
        vout.X = m.XX * v.X + m.XY * v.Y + m.XZ * v.Z + m.XW
        vout.Y = m.YX * v.X + m.YY * v.Y + m.YZ * v.Z + m.YW
        vout.Z = m.ZX * v.X + m.ZY * v.Y + m.ZZ * v.Z + m.ZW
        vout /= (m.TX * v.X + m.TY * v.Y + m.TZ * v.Z + m.TW)

        Return vout
    End Operator

    ''' <summary>
    ''' Multiplies this × v as a column vector with no divide; the result's W comes from the T row.
    ''' </summary>
    Public Shared Operator *(ByVal m As Matrix4f, ByVal v As Vector4f) As Vector4f
        Dim vout As New Vector4f
        vout.X = m.XX * v.X + m.XY * v.Y + m.XZ * v.Z + m.XW * v.W
        vout.Y = m.YX * v.X + m.YY * v.Y + m.YZ * v.Z + m.YW * v.W
        vout.Z = m.ZX * v.X + m.ZY * v.Y + m.ZZ * v.Z + m.ZW * v.W
        vout.W = m.TX * v.X + m.TY * v.Y + m.TZ * v.Z + m.TW * v.W

        Return vout
    End Operator

#End Region

#Region "Saving"

    ''' <summary>
    ''' False only while the key still holds INVALID_KEY.
    ''' </summary>
    Function IsKeyValid() As Boolean
        Return _key <> INVALID_KEY
    End Function

    ''' <summary>
    ''' True after construction and after any value change that raised the flag, until MarkAsSaved
    ''' runs.
    ''' </summary>
    Public Overridable Function NeedsSaving() As Boolean
        Return _notSaved
    End Function

    Public Overridable Sub MarkAsSaved()
        _notSaved = False
    End Sub

    ''' <summary>
    ''' Copying from itself does nothing. A non-Matrix4f argument throws InvalidCastException, and
    ''' Nothing fails on the first field read. The values go into this matrix's own array rather
    ''' than sharing the source array, and the dirty flag is left as it was.
    ''' </summary>
    Public Overridable Sub MemberCopy(ByVal obj As Object)
        If Not Object.ReferenceEquals(Me, obj) Then
            Dim theirs As Matrix4f = CType(obj, Matrix4f)

            _id = theirs._id
            _key = theirs._key

            For i = 0 To _data.Length - 1
                _data(i) = theirs._data(i)
            Next
        End If
    End Sub

    Sub Validate()

    End Sub

#End Region

End Class

End Namespace
