' Holds one piece of artwork text: a caption placed at a Vector3d point with an anchor, a font
' key, a GlobalSettings.SYMENIA_SOFTWARE value and an integer key, plus a width and height that
' are never written to XML. Setters that change a persisted value raise a private dirty flag.
' NeedsSaving also asks the point for its own state, and MarkAsSaved clears both, so callers test
' NeedsSaving after edits and call MarkAsSaved once the data is stored. In XML the key travels as
' a string attribute, and -1 means no key. The comparer at the end orders items by Key.
Imports SYMENIA.CalroTec

Namespace SYMENIAArtWork
    <Serializable>
    Public Class CADArtText
        ''' <summary>
        ''' Marks a key that was never assigned; IsKeyValid, XMLKey and the default of _key all rely
        ''' on this one value.
        ''' </summary>
        Private Const INVALID_KEY As Integer = -1
        ''' <summary>
        ''' Starts True, so a freshly built or copied item reports NeedsSaving until MarkAsSaved
        ''' runs; the constructors write fields directly and do not touch this flag.
        ''' </summary>
        Private _notSaved As Boolean = True
        Private _key As Integer = INVALID_KEY

        Private _appName As GlobalSettings.SYMENIA_SOFTWARE = GlobalSettings.SYMENIA_SOFTWARE.NULL
        Private _caption As String = ""
        Private _point As New Geometry.Vector3d

        Private _anchor As CADArtDEF.ANCHOR_LOCATION = CADArtDEF.ANCHOR_LOCATION.BOTTOM_LEFT

        Private _width As Integer = 0
        Private _height As Integer = 0

        ''' <summary>
        ''' Font key kept by every constructor without a fontKey argument, including the
        ''' parameterless and key-only ones.
        ''' </summary>
        Private _fontKey As Integer = 181

        Public Sub New()

        End Sub
        ''' <summary>
        ''' Only the key is set; caption, point, anchor, font key and application value keep their
        ''' declared defaults.
        ''' </summary>
        Public Sub New(key As Integer)
            _key = key
        End Sub
        ''' <summary>
        ''' Each overload that takes x and y but no z builds the point with z = 0, for example (5,
        ''' 7) becomes (5, 7, 0).
        ''' </summary>
        Public Sub New(key As Integer, appName As GlobalSettings.SYMENIA_SOFTWARE, caption As String, x As Double, y As Double)
            _key = key
            _appName = appName
            _caption = caption
            _point = New Geometry.Vector3d(x, y, 0)
        End Sub
        Public Sub New(key As Integer, appName As GlobalSettings.SYMENIA_SOFTWARE, caption As String, x As Double, y As Double, z As Double)
            _key = key
            _appName = appName
            _caption = caption
            _point = New Geometry.Vector3d(x, y, z)
        End Sub
        Public Sub New(key As Integer, appName As GlobalSettings.SYMENIA_SOFTWARE, caption As String, point As Geometry.Vector3d)
            _key = key
            _appName = appName
            _caption = caption
            _point = point
        End Sub

        Public Sub New(key As Integer, appName As GlobalSettings.SYMENIA_SOFTWARE, caption As String, x As Double, y As Double, fontKey As Integer)
            _key = key
            _appName = appName
            _caption = caption
            _point = New Geometry.Vector3d(x, y, 0)
            _fontKey = fontKey
        End Sub
        Public Sub New(key As Integer, appName As GlobalSettings.SYMENIA_SOFTWARE, caption As String, x As Double, y As Double, z As Double, fontKey As Integer)
            _key = key
            _appName = appName
            _caption = caption
            _point = New Geometry.Vector3d(x, y, z)
            _fontKey = fontKey
        End Sub
        Public Sub New(key As Integer, appName As GlobalSettings.SYMENIA_SOFTWARE, caption As String, point As Geometry.Vector3d, fontKey As Integer)
            _key = key
            _appName = appName
            _caption = caption
            _point = point
            _fontKey = fontKey
        End Sub

        Public Sub New(key As Integer, appName As GlobalSettings.SYMENIA_SOFTWARE, caption As String, x As Double, y As Double, anchor As CADArtDEF.ANCHOR_LOCATION)
            _key = key
            _appName = appName
            _caption = caption
            _point = New Geometry.Vector3d(x, y, 0)
            _anchor = anchor
        End Sub
        Public Sub New(key As Integer, appName As GlobalSettings.SYMENIA_SOFTWARE, caption As String, x As Double, y As Double, z As Double, anchor As CADArtDEF.ANCHOR_LOCATION)
            _key = key
            _appName = appName
            _caption = caption
            _point = New Geometry.Vector3d(x, y, z)
            _anchor = anchor
        End Sub
        Public Sub New(key As Integer, appName As GlobalSettings.SYMENIA_SOFTWARE, caption As String, point As Geometry.Vector3d, anchor As CADArtDEF.ANCHOR_LOCATION)
            _key = key
            _appName = appName
            _caption = caption
            _point = point
            _anchor = anchor
        End Sub

        Public Sub New(key As Integer, appName As GlobalSettings.SYMENIA_SOFTWARE, caption As String, x As Double, y As Double, anchor As CADArtDEF.ANCHOR_LOCATION, fontKey As Integer)
            _key = key
            _appName = appName
            _caption = caption
            _point = New Geometry.Vector3d(x, y, 0)
            _anchor = anchor
            _fontKey = fontKey
        End Sub
        Public Sub New(key As Integer, appName As GlobalSettings.SYMENIA_SOFTWARE, caption As String, x As Double, y As Double, z As Double, anchor As CADArtDEF.ANCHOR_LOCATION, fontKey As Integer)
            _key = key
            _appName = appName
            _caption = caption
            _point = New Geometry.Vector3d(x, y, z)
            _anchor = anchor
            _fontKey = fontKey
        End Sub
        Public Sub New(key As Integer, appName As GlobalSettings.SYMENIA_SOFTWARE, caption As String, point As Geometry.Vector3d, anchor As CADArtDEF.ANCHOR_LOCATION, fontKey As Integer)
            _key = key
            _appName = appName
            _caption = caption
            _point = point
            _anchor = anchor
            _fontKey = fontKey
        End Sub

        ''' <summary>
        ''' Copy constructor; everything except the dirty flag comes from the source, so the new
        ''' item still reports NeedsSaving.
        ''' </summary>
        Public Sub New(s As CADArtText)
            MemberCopy(s)
        End Sub
        ''' <summary>
        ''' The source is copied first and the key is overwritten afterwards, so the new item keeps
        ''' the caller's key rather than the source's.
        ''' </summary>
        Public Sub New(key As Integer, s As CADArtText)
            MemberCopy(s)
            _key = key
        End Sub

        ''' <summary>
        ''' Hidden from XML because XMLKey carries the same value as the Key attribute.
        ''' </summary>
        <Xml.Serialization.XmlIgnore>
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
        <Xml.Serialization.XmlAttribute("Key")>
        Public Property XMLKey As String
            Get
                ' Returning Nothing for -1 leaves the Key attribute out of the XML, and reading it
                ' back leaves the key at -1.
                If _key = INVALID_KEY Then
                    Return Nothing
                Else
                    Return _key.ToString
                End If
            End Get
            Set(value As String)
                ' Any text that does not parse as an integer, Nothing included, resets the key to
                ' -1; "42" gives 42 and "abc" gives -1, and the flag rises only if the key
                ' actually changes.
                Dim iValue As Integer = -1
                If Integer.TryParse(value, iValue) Then
                    If _key <> iValue Then
                        _key = iValue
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

        Public Property Caption As String
            Get
                Return _caption
            End Get
            Set(value As String)
                ' VB string comparison treats Nothing and "" as equal, so swapping one for the
                ' other does not mark the item dirty.
                If _caption <> value Then
                    _caption = value
                    _notSaved = True
                End If
            End Set
        End Property

        Public Property Point As Geometry.Vector3d
            Get
                Return _point
            End Get
            Set(value As Geometry.Vector3d)
                ' Unlike the other setters, this one raises the flag without comparing, even when
                ' the same point is assigned again.
                _point = value
                _notSaved = True
            End Set
        End Property

        Public Property Anchor As CADArtDEF.ANCHOR_LOCATION
            Get
                Return _anchor
            End Get
            Set(value As CADArtDEF.ANCHOR_LOCATION)
                If _anchor <> value Then
                    _anchor = value
                    _notSaved = True
                End If
            End Set
        End Property

        ''' <summary>
        ''' Width and Height are neither serialized nor flagged as changes, so editing them never
        ''' makes NeedsSaving return True.
        ''' </summary>
        <Xml.Serialization.XmlIgnore>
        Public Property Width As Integer
            Get
                Return _width
            End Get
            Set(value As Integer)
                If _width <> value Then
                    _width = value
                End If
            End Set
        End Property

        <Xml.Serialization.XmlIgnore>
        Public Property Height As Integer
            Get
                Return _height
            End Get
            Set(value As Integer)
                If _height <> value Then
                    _height = value
                End If
            End Set
        End Property
        Public Property FontKey As Integer
            Get
                Return _fontKey
            End Get
            Set(value As Integer)
                If _fontKey <> value Then
                    _fontKey = value
                    _notSaved = True
                End If
            End Set
        End Property
        Public Function IsKeyValid() As Boolean
            Return (_key <> INVALID_KEY)
        End Function

#Region "Member Functions"
        Public Overridable Function NeedsSaving() As Boolean
            ' The point keeps its own dirty state, so edits made directly on the Point object
            ' count as unsaved changes here.
            If _point.NeedsSaving Then Return True
            Return _notSaved
        End Function

        Public Overridable Sub MarkAsSaved()
            _point.MarkAsSaved()
            _notSaved = False
        End Sub

        ''' <summary>
        ''' Copies every field but the dirty flag; the point's values go into this item's existing
        ''' point through Vector3d.MemberCopy. An obj of another type makes CType throw
        ''' InvalidCastException.
        ''' </summary>
        Public Overridable Sub MemberCopy(obj As Object)
            If (Object.ReferenceEquals(Me, obj)) Then Return 'do not self copy

            Dim s As CADArtText = CType(obj, CADArtText)
            _key = s._key

            _appName = s._appName
            _caption = s._caption
            _point.MemberCopy(s._point)

            _anchor = s._anchor

            _width = s._width
            _height = s._height

            _fontKey = s._fontKey

        End Sub

        ''' <summary>
        ''' Only the point is validated; the caption, key and font key are not checked.
        ''' </summary>
        Public Sub Validate()
            _point.Validate()
        End Sub
#End Region
    End Class
    ''' <summary>
    ''' Sorts by Key ascending, so items whose key is -1 sort ahead of any item with a non-negative
    ''' key.
    ''' </summary>
    Public Class CADArtTextByKeyComparer
        Implements IComparer
        Implements IComparer(Of CADArtText)

        ''' <summary>
        ''' Non-generic entry point; it casts both arguments and defers to the typed overload, so
        ''' non-generic and generic sorts order items the same way.
        ''' </summary>
        Public Function Compare(ByVal a As Object, ByVal b As Object) As Integer Implements System.Collections.IComparer.Compare
            Dim t0 As CADArtText = CType(a, CADArtText)
            Dim t1 As CADArtText = CType(b, CADArtText)
            Return Compare(t0, t1)
        End Function
        Public Function Compare(a As CADArtText, b As CADArtText) As Integer Implements System.Collections.Generic.IComparer(Of CADArtText).Compare
            Return (a.Key.CompareTo(b.Key))
        End Function

    End Class
End Namespace
