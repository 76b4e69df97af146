' Provides two 2x2 matrix types, one in Double and one in Single precision, each storing its four
' entries row-wise in a four-element array. Both carry the same key, unsaved-flag and XML handling
' as Elevationd: entry setters set the flag only when a value really changes, and arithmetic
' returns new matrices. MultiplyBy puts its argument on the left, and the * operators use the
' ordinary product, so m1 * m2 is implemented as m2.MultiplyBy(m1). ToMatrix2f and ToMatrix2d
' convert between the two types.
Imports System.IO
Imports System.Xml.Serialization
Imports SYMENIA.CalroTec.Utilities

Namespace CalroTec.Geometry

    ' The Matrix class provides some very basic matrix-vector functionality.

#Region "Matrix2d class"

''' <summary>
''' Index 0 is XX, 1 is XY, 2 is YX and 3 is YY, so XX and XY form the first row.
''' </summary>
<Serializable(), XmlRoot("Matrix")>
Public Class Matrix2d
    Implements ICloneable
    Implements AcceptsVisitors

    ' idsaving
    Private Const INVALID_KEY As Integer = -1
    Private _notSaved As Boolean = True
    Private _id As Integer = 0
    Private _key As Integer = INVALID_KEY


    ' row-wise storage (to be compatible with standard matrix functions)
    Private _data(3) As Double

    Public Sub New()
    End Sub

    Public Sub New(key As Integer)
        _key = key
    End Sub

    Public Sub New(xx As Double, xy As Double, yx As Double, yy As Double)
        _data(0) = xx : _data(1) = xy
        _data(2) = yx : _data(3) = yy
    End Sub

    Public Sub New(key As Integer, xx As Double, xy As Double, yx As Double, yy As Double)
        _key = key
        _data(0) = xx : _data(1) = xy
        _data(2) = yx : _data(3) = yy
    End Sub

    ''' <summary>
    ''' Takes exactly four values in row-wise order; any other length throws InvalidDataException.
    ''' </summary>
    Public Sub New(data As Double())
        If data.Length <> _data.Length Then Throw _
            New InvalidDataException("Matrix m{" & data.Length & "} must contain exactly nine elements")

        For idx As Integer = 0 To _data.Length - 1
            _data(idx) = data(idx)
        Next
    End Sub

    Public Sub New(key As Integer, data As Double())
        If data.Length <> _data.Length Then Throw _
            New InvalidDataException("Matrix m{" & data.Length & "} must contain exactly nine elements")
        _key = key
        For idx As Integer = 0 To _data.Length - 1
            _data(idx) = data(idx)
        Next
    End Sub

    ''' <summary>
    ''' Copies key, ID and entries, but not the unsaved flag.
    ''' </summary>
    Public Sub New(p As Matrix2d)
        MemberCopy(p)
    End Sub

    Public Sub New(key As Integer, p As Matrix2d)
        MemberCopy(p)
        _key = key
    End Sub

    Public Overrides Function ToString() As String
        Return ToString("F3")
    End Function

    ''' <summary>
    ''' Prints row by row, with ", " between entries and "; " between rows: identity gives "1.000,
    ''' 0.000; 0.000, 1.000".
    ''' </summary>
    Public Overloads Function ToString(format As String) As String
        Return XX.ToString(format) & ", " & XY.ToString(format) & "; " &
               YX.ToString(format) & ", " & YY.ToString(format)
    End Function

    ''' <summary>
    ''' Each entry is narrowed to Single, keeping only about seven significant digits.
    ''' </summary>
    Public Function ToMatrix2f() As Matrix2f
        Return New Matrix2f(CSng(_data(0)), CSng(_data(1)), CSng(_data(2)), CSng(_data(3)))
    End Function

    ''' <summary>
    ''' Returns the backing array itself; writing into it changes this matrix without setting the
    ''' unsaved flag.
    ''' </summary>
    Public Function Flatten() As Double()
        Return _data
    End Function

    <XmlIgnore()>
    Public Property ID() As Integer
        Get
            Return _id
        End Get
        Set(value As Integer)
            ' Changing ID does not mark the matrix unsaved.
            If _id <> value Then
                _id = value
            End If
        End Set
    End Property

    ''' <summary>
    ''' One-based index; if 0 or lower, it is not saved.
    ''' </summary>
    ''' <value>One-based Key</value>
    <XmlIgnore()>
    Public Property Key() As Integer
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
    Public Property XMLKey() As String
        Get
            ' Returning Nothing for key -1 lets XmlSerializer leave the Key attribute out.
            If _key = INVALID_KEY Then
                Return Nothing
            Else
                Return _key.ToString
            End If
        End Get
        Set(value As String)
            Dim v As Integer = -1
            ' Anything that does not parse as an integer resets the key to -1.
            If Integer.TryParse(value, v) Then
                If _key <> v Then
                    _key = v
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

    Public Property Data() As String
        Get
            Return Conversion.Array1DToString(_data, -1)
        End Get
        Set(value As String)
            ' The parsed array replaces the backing array as a whole rather than being copied into
            ' it.
            _data = Conversion.StringToArray1D_Double(value)
            _notSaved = True
        End Set
    End Property

    ''' <summary>
    ''' Compares the four entries exactly, ignoring key and ID; a matrix holding NaN is never equal
    ''' to itself because NaN &lt;&gt; NaN.
    ''' </summary>
    Public Shared Operator =(m1 As Matrix2d, m2 As Matrix2d) As Boolean
        For i As Integer = 0 To 3
            If m1._data(i) <> m2._data(i) Then Return False
        Next
        Return True
    End Operator

    Public Shared Operator <>(m1 As Matrix2d, m2 As Matrix2d) As Boolean
        Return Not (m1 = m2)
    End Operator

    <XmlIgnore()>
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

    <XmlIgnore()>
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

    <XmlIgnore()>
    Public Property YX() As Double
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
    <XmlIgnore()>
    Public Property YY() As Double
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

    Public Function Transpose() As Matrix2d
        ' Swaps the off-diagonal entries into a new matrix that has no key.
        Return New Matrix2d() With {
         .XX = Me.XX,
         .YX = Me.XY,
         .XY = Me.YX,
         .YY = Me.YY
        }
    End Function

    ''' <summary>
    ''' Divides the adjugate by the determinant d: for [[2, 1], [1, 1]], d = 1 and the result is
    ''' [[1, -1], [-1, 2]]. When d is 0, Double division gives infinities or NaN rather than an
    ''' exception.
    ''' </summary>
    Public Function Inverse() As Matrix2d

        Dim d As Double = XX * YY - XY * YX
        Return New Matrix2d(YY / d, -XY / d, -YX / d, XX / d)

    End Function

    ' implements the interface methods:
    Public Function Clone() As Object Implements System.ICloneable.Clone
        Return New Matrix2d(Me)
    End Function

    Public Sub Accept(visitor As Visitor) Implements AcceptsVisitors.Accept
        visitor.Visit(Me)
    End Sub


    ' extra functions:
    Public Function Values() As Double()
        Return _data
    End Function

    ''' <summary>
    ''' Goes through the setters, so the matrix is marked unsaved only if an entry actually changes.
    ''' </summary>
    Public Sub SetToZero()
        XX = 0
        XY = 0
        YX = 0
        YY = 0
    End Sub

    Public Sub SetToIdentity()
        XX = 1.0
        XY = 0.0
        YX = 0.0
        YY = 1.0
    End Sub

    Public Sub SetFrom(m As Matrix2d)
        XX = m.XX
        YX = m.YX
        XY = m.XY
        YY = m.YY
    End Sub

    Public Shared Function Identity() As Matrix2d
        Dim m As New Matrix2d
        m.SetToIdentity()
        Return m
    End Function

    ''' <summary>
    ''' Treats v as a row vector on the left and returns v * M. With M = [[1, 2], [3, 4]] and v =
    ''' (1, 0) this gives (1, 2), whereas the * operator gives M * v = (1, 3).
    ''' </summary>
    Public Function MultiplyBy(v As Vector2d) As Vector2d

        Dim vres As New Vector2d With {
         .X = XX * v.X + YX * v.Y,
         .Y = XY * v.X + YY * v.Y
        }
        Return vres
    End Function

    ''' <summary>
    ''' Returns m * Me, with the argument on the left, the same convention as the vector overload.
    ''' </summary>
    Public Function MultiplyBy(m As Matrix2d) As Matrix2d

        Dim mres As New Matrix2d With {
         .XX = XX * m.XX + YX * m.XY,
         .YX = XX * m.YX + YX * m.YY,
         .XY = XY * m.XX + YY * m.XY,
         .YY = XY * m.YX + YY * m.YY
        }
        Return mres
    End Function

    Public Shared Operator +(m1 As Matrix2d, m2 As Matrix2d) As Matrix2d
        Return New Matrix2d(
         m1.XX + m2.XX, m1.XY + m2.XY,
         m1.YX + m2.YX, m1.YY + m2.YY)
    End Operator

    Public Shared Operator -(m1 As Matrix2d, m2 As Matrix2d) As Matrix2d
        Return New Matrix2d(
         m1.XX - m2.XX, m1.XY - m2.XY,
         m1.YX - m2.YX, m1.YY - m2.YY)
    End Operator

    ''' <summary>
    ''' Column-vector product M * v, taking each result component from one row of M.
    ''' </summary>
    Public Shared Operator *(m As Matrix2d, v As Vector2d) As Vector2d
        Return New Vector2d With {
                .X = m.XX * v.X + m.XY * v.Y,
                .Y = m.YX * v.X + m.YY * v.Y
        }
    End Operator

    ''' <summary>
    ''' The Single scalar widens to Double before each entry is scaled.
    ''' </summary>
    Public Shared Operator *(m As Matrix2d, c As Single) As Matrix2d
        Return New Matrix2d(m.XX * c, m.XY * c, m.YX * c, m.YY * c)
    End Operator

    Public Shared Operator /(m As Matrix2d, c As Single) As Matrix2d
        Return New Matrix2d(m.XX / c, m.XY / c, m.YX / c, m.YY / c)
    End Operator

    Public Shared Operator *(m1 As Matrix2d, m2 As Matrix2d) As Matrix2d

        ' Since MultiplyBy puts its argument on the left, this yields the ordinary product m1 *
        ' m2: [[1, 2], [3, 4]] * [[0, 1], [1, 0]] = [[2, 1], [4, 3]].
        Return m2.MultiplyBy(m1)
    End Operator


    ' idsaving
    Public Function IsKeyValid() As Boolean
        ' Only -1 counts as invalid, so a key of 0 passes.
        Return _key <> INVALID_KEY
    End Function
    Overridable Function NeedsSaving() As Boolean
        Return _notSaved
    End Function

    Overridable Sub MarkAsSaved()
        _notSaved = False
    End Sub

    ' MemberCopy copies all members from obj to this,
    Overridable Sub MemberCopy(obj As Object)
        ' DirectCast throws InvalidCastException for anything but a Matrix2d; entries are copied
        ' into this matrix's own array rather than sharing the source's.
        If Not ReferenceEquals(Me, obj) Then
            With DirectCast(obj, Matrix2d)
                _id = ._id
                _key = ._key
                For idx As Integer = 0 To _data.Length - 1
                    _data(idx) = ._data(idx)
                Next
            End With
        End If
    End Sub

    Public Sub Validate()

    End Sub
End Class
#End Region

#Region "Matrix2f class"

''' <summary>
''' Single-precision counterpart of Matrix2d with the same row-wise layout, key handling and
''' multiplication conventions.
''' </summary>
<Serializable(), XmlRoot("Matrix")>
Public Class Matrix2f
    Implements System.ICloneable
    Implements AcceptsVisitors

    ' idsaving
    Private Const INVALID_KEY As Integer = -1
    Private _notSaved As Boolean = True
    Private _id As Integer = 0
    Private _key As Integer = INVALID_KEY


    ' row-wise storage (to be compatible with standard matrix functions)
    Private _data(3) As Single

    Public Sub New()
    End Sub

    Public Sub New(key As Integer)
        _key = key
    End Sub

    Public Sub New(xx As Single, xy As Single, yx As Single, yy As Single)
        _data(0) = xx : _data(1) = xy
        _data(2) = yx : _data(3) = yy
    End Sub

    Public Sub New(key As Integer, xx As Single, xy As Single, yx As Single, yy As Single)
        _key = key
        _data(0) = xx : _data(1) = xy
        _data(2) = yx : _data(3) = yy
    End Sub

    ''' <summary>
    ''' Takes exactly four values in row-wise order; any other length throws InvalidDataException.
    ''' </summary>
    Public Sub New(data As Single())
        If data.Length <> _data.Length Then Throw _
            New InvalidDataException("Matrix m{" & data.Length & "} must contain exactly nine elements")

        For idx As Integer = 0 To _data.Length - 1
            _data(idx) = data(idx)
        Next
    End Sub

    Public Sub New(key As Integer, data As Single())
        If data.Length <> _data.Length Then Throw _
            New InvalidDataException("Matrix m{" & data.Length & "} must contain exactly nine elements")
        _key = key
        For idx As Integer = 0 To _data.Length - 1
            _data(idx) = data(idx)
        Next
    End Sub

    Public Sub New(p As Matrix2f)
        MemberCopy(p)
    End Sub

    Public Sub New(key As Integer, p As Matrix2f)
        MemberCopy(p)
        _key = key
    End Sub

    Public Overrides Function ToString() As String
        Return ToString("F3")
    End Function

    Public Overloads Function ToString(format As String) As String
        Return XX.ToString(format) & ", " & XY.ToString(format) & "; " &
               YX.ToString(format) & ", " & YY.ToString(format)
    End Function

    ''' <summary>
    ''' Widening each Single to Double is exact, so no precision is lost here.
    ''' </summary>
    Public Function ToMatrix2d() As Matrix2d
        Return New Matrix2d(CDbl(_data(0)), CDbl(_data(1)), CDbl(_data(2)), CDbl(_data(3)))
    End Function

    ''' <summary>
    ''' Returns the backing array itself, so writes through it skip the unsaved flag.
    ''' </summary>
    Public Function Flatten() As Single()
        Return _data
    End Function

    <XmlIgnore()>
    Public Property ID() As Integer
        Get
            Return _id
        End Get
        Set(value As Integer)
            If _id <> value Then
                _id = value
            End If
        End Set
    End Property

    ''' <summary>
    ''' One-based index; if 0 or lower, it is not saved.
    ''' </summary>
    ''' <value>One-based Key</value>
    <XmlIgnore()>
    Public Property Key() As Integer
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
    Public Property XMLKey() As String
        Get
            If _key = INVALID_KEY Then
                Return Nothing
            Else
                Return _key.ToString
            End If
        End Get
        Set(value As String)
            Dim v As Integer = -1
            If Integer.TryParse(value, v) Then
                If _key <> v Then
                    _key = v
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

    Public Property Data() As String
        Get
            Return Conversion.Array1DToString(_data, -1)
        End Get
        Set(value As String)
            ' The parsed Single array replaces the backing array as a whole.
            _data = Conversion.StringToArray1D_Single(value)
            _notSaved = True
        End Set
    End Property

    ''' <summary>
    ''' Exact comparison of the four entries; key and ID are ignored, and NaN entries make the
    ''' result False.
    ''' </summary>
    Public Shared Operator =(m1 As Matrix2f, m2 As Matrix2f) As Boolean
        For i As Integer = 0 To 3
            If m1._data(i) <> m2._data(i) Then Return False
        Next
        Return True
    End Operator

    Public Shared Operator <>(m1 As Matrix2f, m2 As Matrix2f) As Boolean
        Return Not (m1 = m2)
    End Operator

    <XmlIgnore()>
    Public Property XX() As Single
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

    <XmlIgnore()>
    Public Property XY() As Single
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

    <XmlIgnore()>
    Public Property YX() As Single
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
    <XmlIgnore()>
    Public Property YY() As Single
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

    Public Function Transpose() As Matrix2f
        Return New Matrix2f() With {
         .XX = Me.XX,
         .YX = Me.XY,
         .XY = Me.YX,
         .YY = Me.YY
        }
    End Function

    ''' <summary>
    ''' Same adjugate-over-determinant formula in Single arithmetic, so nearly singular matrices
    ''' lose precision sooner than in Matrix2d; d = 0 gives infinities or NaN.
    ''' </summary>
    Public Function Inverse() As Matrix2f

        Dim d As Single = XX * YY - XY * YX
        Return New Matrix2f(YY / d, -XY / d, -YX / d, XX / d)

    End Function

    ' implements the interface methods:
    Public Function Clone() As Object Implements System.ICloneable.Clone
        Return New Matrix2f(Me)
    End Function

    Public Sub Accept(visitor As Visitor) Implements AcceptsVisitors.Accept
        visitor.Visit(Me)
    End Sub

    ' extra functions:
    Public Function Values() As Single()
        Return _data
    End Function

    Public Sub SetToZero()
        XX = 0.0!
        XY = 0.0!
        YX = 0.0!
        YY = 0.0!
    End Sub

    Public Sub SetToIdentity()
        XX = 1.0!
        XY = 0.0!
        YX = 0.0!
        YY = 1.0!
    End Sub

    Public Sub SetFrom(m As Matrix2f)
        XX = m.XX
        YX = m.YX
        XY = m.XY
        YY = m.YY
    End Sub

    Public Shared Function Identity() As Matrix2f
        Dim m As New Matrix2f
        m.SetToIdentity()
        Return m
    End Function

    ''' <summary>
    ''' Takes and returns a Vector2d, while the * operator works on Vector2f; as in Matrix2d it
    ''' computes v * M with v as a row vector.
    ''' </summary>
    Public Function MultiplyBy(v As Vector2d) As Vector2d

        Dim vres As New Vector2d With {
         .X = XX * v.X + YX * v.Y,
         .Y = XY * v.X + YY * v.Y
        }
        Return vres
    End Function

    Public Function MultiplyBy(m As Matrix2f) As Matrix2f

        Dim mres As New Matrix2f With {
         .XX = XX * m.XX + YX * m.XY,
         .YX = XX * m.YX + YX * m.YY,
         .XY = XY * m.XX + YY * m.XY,
         .YY = XY * m.YX + YY * m.YY
        }
        Return mres
    End Function

    Public Shared Operator +(m1 As Matrix2f, m2 As Matrix2f) As Matrix2f
        Return New Matrix2f(
         m1.XX + m2.XX, m1.XY + m2.XY,
         m1.YX + m2.YX, m1.YY + m2.YY)
    End Operator

    Public Shared Operator -(m1 As Matrix2f, m2 As Matrix2f) As Matrix2f
        Return New Matrix2f(
         m1.XX - m2.XX, m1.XY - m2.XY,
         m1.YX - m2.YX, m1.YY - m2.YY)
    End Operator

    ''' <summary>
    ''' Column-vector product M * v in Single arithmetic.
    ''' </summary>
    Public Shared Operator *(m As Matrix2f, v As Vector2f) As Vector2f
        Dim p As New Vector2f With {
                .X = m.XX * v.X + m.XY * v.Y,
                .Y = m.YX * v.X + m.YY * v.Y
        }
        Return p
    End Operator

    Public Shared Operator *(m As Matrix2f, c As Single) As Matrix2f
        Return New Matrix2f(m.XX * c, m.XY * c, m.YX * c, m.YY * c)
    End Operator

    Public Shared Operator /(m As Matrix2f, c As Single) As Matrix2f
        Return New Matrix2f(m.XX / c, m.XY / c, m.YX / c, m.YY / c)
    End Operator

    ''' <summary>
    ''' m2.MultiplyBy(m1) puts m1 on the left, giving the ordinary product m1 * m2.
    ''' </summary>
    Public Shared Operator *(m1 As Matrix2f, m2 As Matrix2f) As Matrix2f

        Return m2.MultiplyBy(m1)
    End Operator


    ' idsaving
    Public Function IsKeyValid() As Boolean
        Return _key <> INVALID_KEY
    End Function
    Overridable Function NeedsSaving() As Boolean
        Return _notSaved
    End Function

    Overridable Sub MarkAsSaved()
        _notSaved = False
    End Sub

    ' MemberCopy copies all members from obj to this,
    Overridable Sub MemberCopy(obj As Object)
        ' DirectCast throws InvalidCastException for anything but a Matrix2f; the copy onto itself
        ' is skipped.
        If Not ReferenceEquals(Me, obj) Then
            With DirectCast(obj, Matrix2f)
                _id = ._id
                _key = ._key
                For idx As Integer = 0 To _data.Length - 1
                    _data(idx) = ._data(idx)
                Next
            End With
        End If
    End Sub

    Public Sub Validate()

    End Sub
End Class
#End Region
End Namespace
