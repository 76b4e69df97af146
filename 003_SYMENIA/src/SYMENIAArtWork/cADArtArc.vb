' Holds one arc of artwork: a centre point, a radius, start and end angles, an application tag and
' a line key, plus an integer key that identifies the arc and a dirty flag for saving. Every
' setter that changes a value raises the flag. NeedsSaving also checks the point's own flag, and
' MarkAsSaved clears both, so a caller saves when NeedsSaving is True and then calls MarkAsSaved.
' In XML the integer key is hidden and written through a string attribute instead.
' CADArtArcByKeyComparer orders arcs by key for sorting and binary search.
Imports System.Xml.Serialization
Namespace SYMENIAArtWork
<Serializable()> _
Public Class CADArtArc
    ''' <summary>
    ''' Key value meaning no key has been assigned; IsKeyValid and XMLKey both test against it.
    ''' </summary>
    Const INVALID_KEY As Integer = -1

    ''' <summary>
    ''' Starts True, so a newly built or copied arc counts as unsaved until MarkAsSaved runs;
    ''' MemberCopy never touches it.
    ''' </summary>
    Private _notSaved As Boolean = True
    Private _key As Integer = INVALID_KEY       ' Identification key.

    Private _appName As GlobalSettings.SYMENIA_SOFTWARE = GlobalSettings.SYMENIA_SOFTWARE.NULL       ' Kind of Arc.
    Private _point As SYMENIA.CalroTec.Geometry.Vector3f = New SYMENIA.CalroTec.Geometry.Vector3f
    Private _radius As Single = 0.0
    Private _startAngle As Single = 0.0
    Private _endAngle As Single = 0.0
    ''' <summary>
    ''' Default line key, kept unless a constructor taking lineKey or the LineKey setter replaces
    ''' it.
    ''' </summary>
    Private _lineKey As Integer = 187

    ''' <summary>
    ''' Leaves every field at its initializer: key -1, appName NULL, a new point, radius and both
    ''' angles 0, line key 187.
    ''' </summary>
    Public Sub New()

    End Sub
    Public Sub New(ByVal key As Integer)
        _key = key
    End Sub
    ''' <summary>
    ''' The constructors all take a key and appName, then a position as x and y, as x, y and z, or
    ''' as a ready point, then a radius, optional start and end angles and an optional line key; the
    ''' two-coordinate forms set z to 0, and any value not passed keeps its field default.
    ''' </summary>
    Public Sub New(ByVal key As Integer, ByVal appName As GlobalSettings.SYMENIA_SOFTWARE, ByVal x As Single, ByVal y As Single, ByVal radius As Single)
        _key = key
        _appName = appName
        _point = New SYMENIA.CalroTec.Geometry.Vector3f(x, y, 0.0)
        _radius = radius
    End Sub
    Public Sub New(ByVal key As Integer, ByVal appName As GlobalSettings.SYMENIA_SOFTWARE, ByVal x As Single, ByVal y As Single, ByVal z As Single, ByVal radius As Single)
        _key = key
        _appName = appName
        _point = New SYMENIA.CalroTec.Geometry.Vector3f(x, y, z)
        _radius = radius
    End Sub
    Public Sub New(ByVal key As Integer, ByVal appName As GlobalSettings.SYMENIA_SOFTWARE, ByVal point As SYMENIA.CalroTec.Geometry.Vector3f, ByVal radius As Single)
        _key = key
        _appName = appName
        ' The point argument is stored as passed rather than built from coordinates as in the
        ' other overloads.
        _point = point
        _radius = radius
    End Sub
    Public Sub New(ByVal key As Integer, ByVal appName As GlobalSettings.SYMENIA_SOFTWARE, ByVal x As Single, ByVal y As Single, ByVal radius As Single, ByVal lineKey As Integer)
        _key = key
        _appName = appName
        _point = New SYMENIA.CalroTec.Geometry.Vector3f(x, y, 0.0)
        _radius = radius
        _lineKey = lineKey
    End Sub
    Public Sub New(ByVal key As Integer, ByVal appName As GlobalSettings.SYMENIA_SOFTWARE, ByVal x As Single, ByVal y As Single, ByVal z As Single, ByVal radius As Single, ByVal lineKey As Integer)
        _key = key
        _appName = appName
        _point = New SYMENIA.CalroTec.Geometry.Vector3f(x, y, z)
        _radius = radius
        _lineKey = lineKey
    End Sub
    Public Sub New(ByVal key As Integer, ByVal appName As GlobalSettings.SYMENIA_SOFTWARE, ByVal point As SYMENIA.CalroTec.Geometry.Vector3f, ByVal radius As Single, ByVal lineKey As Integer)
        _key = key
        _appName = appName
        _point = point
        _radius = radius
        _lineKey = lineKey
    End Sub
    Public Sub New(ByVal key As Integer, ByVal appName As GlobalSettings.SYMENIA_SOFTWARE, ByVal x As Single, ByVal y As Single, ByVal radius As Single, ByVal startAngle As Single, ByVal endAngle As Single)
        _key = key
        _appName = appName
        _point = New SYMENIA.CalroTec.Geometry.Vector3f(x, y, 0.0)
        _radius = radius
        _startAngle = startAngle
        _endAngle = endAngle
    End Sub
    Public Sub New(ByVal key As Integer, ByVal appName As GlobalSettings.SYMENIA_SOFTWARE, ByVal x As Single, ByVal y As Single, ByVal z As Single, ByVal radius As Single, ByVal startAngle As Single, ByVal endAngle As Single)
        _key = key
        _appName = appName
        _point = New SYMENIA.CalroTec.Geometry.Vector3f(x, y, z)
        _radius = radius
        _startAngle = startAngle
        _endAngle = endAngle
    End Sub
    Public Sub New(ByVal key As Integer, ByVal appName As GlobalSettings.SYMENIA_SOFTWARE, ByVal point As SYMENIA.CalroTec.Geometry.Vector3f, ByVal radius As Single, ByVal startAngle As Single, ByVal endAngle As Single)
        _key = key
        _appName = appName
        _point = point
        _radius = radius
        _startAngle = startAngle
        _endAngle = endAngle
    End Sub
    Public Sub New(ByVal key As Integer, ByVal appName As GlobalSettings.SYMENIA_SOFTWARE, ByVal x As Single, ByVal y As Single, ByVal radius As Single, ByVal startAngle As Single, ByVal endAngle As Single, ByVal lineKey As Integer)
        _key = key
        _appName = appName
        _point = New SYMENIA.CalroTec.Geometry.Vector3f(x, y, 0.0)
        _radius = radius
        _startAngle = startAngle
        _endAngle = endAngle
        _lineKey = lineKey
    End Sub
    Public Sub New(ByVal key As Integer, ByVal appName As GlobalSettings.SYMENIA_SOFTWARE, ByVal x As Single, ByVal y As Single, ByVal z As Single, ByVal radius As Single, ByVal startAngle As Single, ByVal endAngle As Single, ByVal lineKey As Integer)
        _key = key
        _appName = appName
        _point = New SYMENIA.CalroTec.Geometry.Vector3f(x, y, z)
        _radius = radius
        _startAngle = startAngle
        _endAngle = endAngle
        _lineKey = lineKey
    End Sub
    Public Sub New(ByVal key As Integer, ByVal appName As GlobalSettings.SYMENIA_SOFTWARE, ByVal point As SYMENIA.CalroTec.Geometry.Vector3f, ByVal radius As Single, ByVal startAngle As Single, ByVal endAngle As Single, ByVal lineKey As Integer)
        _key = key
        _appName = appName
        _point = point
        _radius = radius
        _startAngle = startAngle
        _endAngle = endAngle
        _lineKey = lineKey
    End Sub
    ''' <summary>
    ''' Copy constructor: MemberCopy fills the data fields from s, while _notSaved keeps its initial
    ''' True, so the copy reports NeedsSaving until it is marked saved.
    ''' </summary>
    Public Sub New(ByVal s As CADArtArc)
        Me.MemberCopy(s)
    End Sub
    ''' <summary>
    ''' Same copy, then the key is overwritten; for example New CADArtArc(5, s) gives s's geometry
    ''' under key 5.
    ''' </summary>
    Public Sub New(ByVal key As Integer, s As CADArtArc)
        Me.MemberCopy(s)
        _key = key
    End Sub

    <XmlIgnore()>
    Public Property Key As Integer
        Get
            Return _key
        End Get
        Set(value As Integer)
            ' Assigning the key it already has leaves the dirty flag alone, so rewriting unchanged
            ' values does not force a save.
            If _key <> value Then
                _key = value
                _notSaved = True
            End If
        End Set
    End Property
    ' Exist to make XML serial numbers easy to read
    <XmlAttribute("Key")>
    Public Property XMLKey As String
        Get
            ' Returning Nothing for an unassigned key makes XmlSerializer leave the Key attribute
            ' out of the element.
            If _key = INVALID_KEY Then
                Return Nothing
            Else
                Return _key.ToString()
            End If
        End Get
        Set(value As String)
            Dim fake As Integer = INVALID_KEY
            ' Text that parses sets the key, so "42" gives 42; anything else resets it to
            ' INVALID_KEY. Either way the flag is raised only when the key actually changes.
            If Integer.TryParse(value, fake) Then
                If _key <> fake Then
                    _key = fake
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
    Public Property AppName As GlobalSettings.SYMENIA_SOFTWARE
        Get
            Return _appName
        End Get
        Set(value As GlobalSettings.SYMENIA_SOFTWARE)
            If _appName <> value Then
                _appName = value
                _notSaved = True
            End If
        End Set
    End Property
    Public Property Point As SYMENIA.CalroTec.Geometry.Vector3f
        Get
            Return _point
        End Get
        Set(value As SYMENIA.CalroTec.Geometry.Vector3f)
            ' Unlike the other setters, this marks the arc dirty even when the same point is
            ' assigned again.
            _point = value
            _notSaved = True
        End Set
    End Property
    Public Property Radius As Single
        Get
            Return _radius
        End Get
        Set(value As Single)
            If _radius <> value Then
                _radius = value
                _notSaved = True
            End If
        End Set
    End Property
    Public Property StartAngle As Single
        Get
            Return _startAngle
        End Get
        Set(value As Single)
            If _startAngle <> value Then
                _startAngle = value
                _notSaved = True
            End If
        End Set
    End Property
    Public Property EndAngle As Single
        Get
            Return _endAngle
        End Get
        Set(value As Single)
            If _endAngle <> value Then
                _endAngle = value
                _notSaved = True
            End If
        End Set
    End Property
    Public Property LineKey As Integer
        Get
            Return _lineKey
        End Get
        Set(value As Integer)
            If _lineKey <> value Then
                _lineKey = value
                _notSaved = True
            End If
        End Set
    End Property
    ''' <summary>
    ''' True for any key other than -1, including other negative numbers.
    ''' </summary>
    Public Function IsKeyValid() As Boolean
        Return (_key <> INVALID_KEY)
    End Function
    Public Overridable Function NeedsSaving() As Boolean
        ' The point's own NeedsSaving is checked first, so an arc counts as unsaved whenever its
        ' point does, even if no arc setter ran.
        If _point.NeedsSaving() Then
            Return True
        End If
        Return _notSaved
    End Function
    Public Overridable Sub MarkAsSaved()
        ' The point's flag is cleared too; otherwise NeedsSaving would keep returning True through
        ' the point.
        _point.MarkAsSaved()
        _notSaved = False
    End Sub
    Public Overridable Sub MemberCopy(ByVal obj As Object)
        ' Copying an arc onto itself is skipped. obj must be a CADArtArc: another type throws
        ' InvalidCastException, and Nothing throws NullReferenceException at the first field read.
        If Not ReferenceEquals(Me, obj) Then
            Dim p As CADArtArc = CType(obj, CADArtArc)

            _key = p._key
            _appName = p._appName
            ' The source point's values go into this arc's existing point through its MemberCopy
            ' instead of replacing the reference.
            _point.MemberCopy(p._point)
            _radius = p._radius
            _startAngle = p._startAngle
            _endAngle = p._endAngle
            _lineKey = p._lineKey
        End If
    End Sub
    ''' <summary>
    ''' Only the point has a check to run; radius and angles are not validated here.
    ''' </summary>
    Public Sub Validate()
        _point.Validate()
    End Sub
End Class
#Region "Comparer Class"
''' <summary>
''' Sorts arcs by ascending Key, so an unassigned key of -1 sorts before keys 0 and up. Both
''' arguments must be non-null.
''' </summary>
Public Class CADArtArcByKeyComparer
    Implements System.Collections.IComparer
    Implements IComparer(Of CADArtArc)

    ''' <summary>
    ''' Untyped entry point: it casts both objects and forwards to the typed overload, so arguments
    ''' that are not CADArtArc throw InvalidCastException.
    ''' </summary>
    Public Function Compare(ByVal a As Object, ByVal b As Object) As Integer Implements IComparer.Compare
        Dim pa1 As CADArtArc = CType(a, CADArtArc)
        Dim pa2 As CADArtArc = CType(b, CADArtArc)

        Return Compare(pa1, pa2)
    End Function
    Public Function Compare(ByVal a As CADArtArc, ByVal b As CADArtArc) As Integer Implements IComparer(Of CADArtArc).Compare
        Return a.Key.CompareTo(b.Key)
    End Function
End Class
#End Region
End Namespace
