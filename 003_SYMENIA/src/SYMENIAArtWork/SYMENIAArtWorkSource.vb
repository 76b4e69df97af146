' Holds one artwork as five lists of texts, lines, polygons, arcs and dots, each serialized as an
' XML array. Save state is aggregated: NeedsSaving is true when any list reports unsaved changes
' or the container's own flag is set, and MarkAsSaved clears every list and then that flag.
' MemberCopy builds new list objects from the source's lists through their copy constructors, so a
' copy never shares list instances with its source.
Imports SYMENIA.CalroTec
Imports SYMENIA.CalroTec.Graphic

Namespace SYMENIAArtWork
    <Serializable>
    Public Class SYMENIAArtWorkSource
        ''' <summary>
        ''' The container's own dirty flag; it covers replacing or clearing whole lists, while edits
        ''' inside a list are tracked by that list.
        ''' </summary>
        Private _notSaved As Boolean = True

        Public Sub New()

        End Sub
        ''' <summary>
        ''' Copy constructor
        ''' </summary>
        ''' <param name="a"></param>
        Public Sub New(a As SYMENIAArtWorkSource)
            ' MemberCopy leaves _notSaved alone, so a copy starts with the flag still True.
            MemberCopy(a)
        End Sub
#Region "Members"
        ''' <summary>
        ''' Created with the object so every list exists before deserialization or use; each element
        ''' is written as ArtText inside an array element named after the property.
        ''' </summary>
        Private _artTextSettings As New CADArtTextList
        <Xml.Serialization.XmlArrayItem("ArtText")>
        Public Property ArtTexts As CADArtTextList
            Get
                Return _artTextSettings
            End Get
            Set(value As CADArtTextList)
                ' Stores the list passed in as is and raises the flag without comparing it to the
                ' current one.
                _artTextSettings = value
                _notSaved = True
            End Set
        End Property

        Private _artLineSettings As New CADArtLineList

        ''' <summary>
        ''' XmlArray renames the array element to ArtLines, so the XML does not carry the
        ''' TempArtLines property name.
        ''' </summary>
        <Xml.Serialization.XmlArray("ArtLines")>
        <Xml.Serialization.XmlArrayItem("ArtLine")>
        Public Property TempArtLines As CADArtLineList
            Get
                Return _artLineSettings
            End Get
            Set(value As CADArtLineList)
                _artLineSettings = value
                _notSaved = True
            End Set
        End Property

        Private _artPolygonSettings As New CADArtPolygonList
        <Xml.Serialization.XmlArrayItem("ArtPolygon")>
        Public Property ArtPolygons As CADArtPolygonList
            Get
                Return _artPolygonSettings
            End Get
            Set(value As CADArtPolygonList)
                _artPolygonSettings = value
                _notSaved = True
            End Set
        End Property

        Private _artArcSettings As New CADArtArcList
        <Xml.Serialization.XmlArrayItem("ArtArc")>
        Public Property ArtArcs As CADArtArcList
            Get
                Return _artArcSettings
            End Get
            Set(value As CADArtArcList)
                _artArcSettings = value
                _notSaved = True
            End Set
        End Property

        Private _artDotSettings As New CADArtDotList
        <Xml.Serialization.XmlArrayItem("ArtDot")>
        Public Property ArtDots As CADArtDotList
            Get
                Return _artDotSettings
            End Get
            Set(value As CADArtDotList)
                _artDotSettings = value
                _notSaved = True
            End Set
        End Property
#End Region
        Public Sub Clear()
            _artTextSettings.Clear()
            ' Only the line list is checked for Nothing before it is cleared; the other four lists
            ' are cleared directly.
            If Not IsNothing(_artLineSettings) Then _artLineSettings.Clear()
            _artPolygonSettings.Clear()
            _artArcSettings.Clear()
            _artDotSettings.Clear()
            _notSaved = True
        End Sub

        ''' <summary>
        ''' Lists are checked in a fixed order and the first one with unsaved changes ends the
        ''' check.
        ''' </summary>
        Public Overridable Function NeedsSaving() As Boolean
            If _artTextSettings.NeedsSaving Then Return True
            If _artLineSettings.NeedsSaving Then Return True
            If _artPolygonSettings.NeedsSaving Then Return True
            If _artArcSettings.NeedsSaving Then Return True
            If _artDotSettings.NeedsSaving Then Return True
            Return _notSaved
        End Function

        ''' <summary>
        ''' Each list clears its own state before the container flag is cleared, which keeps
        ''' NeedsSaving False until the next edit.
        ''' </summary>
        Public Overridable Sub MarkAsSaved()
            _artTextSettings.MarkAsSaved()
            _artLineSettings.MarkAsSaved()
            _artPolygonSettings.MarkAsSaved()
            _artArcSettings.MarkAsSaved()
            _artDotSettings.MarkAsSaved()
            _notSaved = False
        End Sub

        Public Overridable Sub MemberCopy(ByVal obj As Object)
            ' A self copy would replace each list with a copy of itself, so it returns at once.
            If Object.ReferenceEquals(Me, obj) Then Return 'do not self copy
            Dim s As SYMENIAArtWorkSource = CType(obj, SYMENIAArtWorkSource)

            _artTextSettings = New CADArtTextList(s._artTextSettings)
            _artLineSettings = New CADArtLineList(s._artLineSettings)
            _artPolygonSettings = New CADArtPolygonList(s._artPolygonSettings)
            _artArcSettings = New CADArtArcList(s._artArcSettings)
            _artDotSettings = New CADArtDotList(s._artDotSettings)
        End Sub

        ''' <summary>
        ''' Validation is forwarded to each list in turn; the container adds no checks of its own.
        ''' </summary>
        Public Sub Validate()
            _artTextSettings.Validate()
            _artLineSettings.Validate()
            _artPolygonSettings.Validate()
            _artArcSettings.Validate()
            _artDotSettings.Validate()
        End Sub

    End Class
End Namespace
