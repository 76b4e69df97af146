' Stores the display settings for contour plots (plot type, line stroke, colour scheme, banding,
' out-of-range colours and label font key) and keeps them in a list ordered by integer key.
' ContourTemplate setters flag the template for saving, and ContourTemplateList tracks its own
' edits in _notSaved, which NeedsSaving combines with every item's flag. The list's Add,
' ItemByKey, ExistsByKey and RemoveByKey binary-search with ContourTemplateByKeyComparer, so they
' depend on the list staying sorted by key. Validate prunes, sorts and de-duplicates the list,
' then restores the built-in templates keyed 393 to 400.
Imports SYMENIA.SVSCAD

Namespace View
<Serializable>
Public Class ContourTemplate
    Inherits TemplateBase

    <Serializable>
    Public Enum ContourPlotType
        AverageElement
        Flood
        Lines
        FloodAndLines
        ''' <summary>
        ''' Count of the real plot types, which VB numbers 0 to 3, so this member is 4;
        ''' GetDescription returns "Unknown" for it.
        ''' </summary>
        NumContourPlotTypes
    End Enum

    'Default values
    Private Const DEFAULT_TYPE As ContourPlotType = ContourPlotType.FloodAndLines
    ''' <summary>
    ''' The defaults are repeated in the field initialisers below, so a newly built template passes
    ''' HasDefaultSettings until a setter changes one of these values.
    ''' </summary>
    Private Const DEFAULT_RAINBOW_LINES As Boolean = False
    Private Const DEFAULT_USE_MINIMUM_OOR_COLOR As Boolean = False
    Private Const DEFAULT_USE_MAXIMUM_OOR_COLOR As Boolean = False
    Private Const DEFAULT_FONT_KEY As Integer = 400
    Private Const DEFAULT_USE_COLOR_BANDS As Boolean = True
    Private Const DEFAULT_REVERSE_COLOR_MAP As Boolean = False
    Private Const DEFAULT_COLOR_SCHEME As SVSFEModels.GeneralDEF.COLOR_SCHEME = SVSFEModels.GeneralDEF.COLOR_SCHEME.AUTUMN

    ''' <summary>
    ''' Color cannot be a Const in VB, so the line colour default and its companion style are Shared
    ''' fields instead.
    ''' </summary>
    Private Shared DEFAULT_LINE_STYLE As CADDEF.SYMENIA_LINE_STYLE = CADDEF.SYMENIA_LINE_STYLE.SOLID
    Private Shared DEFAULT_LINE_COLOR As Color = Color.Black
    Private Const DEFAULT_LINE_WEIGHT As Integer = 2

#Region " Public Members "

    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub New(ByVal product As GlobalSettings.SYMENIA_SOFTWARE(), ByVal contourKey As Integer)
        MyBase.New(product, contourKey)
    End Sub

    Public Sub New(ByVal product As GlobalSettings.SYMENIA_SOFTWARE(), ByVal contourKey As Integer, ByVal name As String)
        MyBase.New(product, contourKey, name)
    End Sub

    ''' <summary>
    ''' Only this overload chooses the plot type; the others keep the FloodAndLines initialiser.
    ''' </summary>
    Public Sub New(ByVal product As GlobalSettings.SYMENIA_SOFTWARE(), ByVal contourKey As Integer, name As String, ByVal plotType As ContourPlotType)
        MyBase.New(product, contourKey, name)
        _plotType = plotType
    End Sub

    Public Sub New(ByVal s As ContourTemplate)
        MyBase.New()
        MemberCopy(s)
    End Sub

    ''' <summary>
    ''' MemberCopy also copies the source key, so the new key must be assigned after it or it would
    ''' be overwritten.
    ''' </summary>
    Public Sub New(ByVal contourKey As Integer, ByVal s As ContourTemplate)
        MyBase.New()
        MemberCopy(s)
        Key = contourKey
    End Sub

    Public Sub New(ByVal contourKey As Integer, ByVal name As String, ByVal s As ContourTemplate)
        MyBase.New()
        MemberCopy(s)
        Key = contourKey
        Me.Name = name
    End Sub

    ''' <summary>
    ''' For a fresh template named Default with key 400 this gives "Default" 400, FloodAndLines
    ''' AUTUMN ColorBands.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return String.Format("""{0}"" {1}, {2} {3} {4}", Name, Key, _plotType.ToString, _colorScheme.ToString, If(_useColorBands, "ColorBands", "NoColorBands"))
    End Function

    Public Property PlotType() As ContourPlotType
        Get
            Return _plotType
        End Get
        Set(ByVal value As ContourPlotType)
            ' Comparing first means that assigning the same value leaves the save flag untouched;
            ' the same pattern is used by every setter except LineStroke.
            If _plotType <> value Then
                _plotType = value
                MarkAsNeedingSaving()
            End If
        End Set
    End Property

    Public Property RainbowLines() As Boolean
        Get
            Return _rainbowLines
        End Get
        Set(ByVal value As Boolean)
            If _rainbowLines <> value Then
                _rainbowLines = value
                MarkAsNeedingSaving()
            End If
        End Set
    End Property

    Public Property UseMinimumOutOfRangeColor() As Boolean
        Get
            Return _useMinimumOutOfRangeColor
        End Get
        Set(ByVal value As Boolean)
            If _useMinimumOutOfRangeColor <> value Then
                _useMinimumOutOfRangeColor = value
                MarkAsNeedingSaving()
            End If
        End Set
    End Property

    Public Property UseMaximumOutOfRangeColor() As Boolean
        Get
            Return _useMaximumOutOfRangeColor
        End Get
        Set(ByVal value As Boolean)
            If _useMaximumOutOfRangeColor <> value Then
                _useMaximumOutOfRangeColor = value
                MarkAsNeedingSaving()
            End If
        End Set
    End Property

    Public Property LabelFontKey() As Integer
        Get
            Return _labelFontKey
        End Get
        Set(ByVal value As Integer)
            If _labelFontKey <> value Then
                _labelFontKey = value
                MarkAsNeedingSaving()
            End If
        End Set
    End Property

    Public Property LineStroke() As CADDEF.LINE_STROKE
        Get
            Return _lineStroke
        End Get
        Set(value As CADDEF.LINE_STROKE)
            ' Unlike the other setters, this one marks the template for saving even when the same
            ' stroke is assigned again.
            _lineStroke = value
            MarkAsNeedingSaving()
        End Set
    End Property

    Public Property UseColorBands() As Boolean
        Get
            Return _useColorBands
        End Get
        Set(ByVal value As Boolean)
            If _useColorBands <> value Then
                _useColorBands = value
                MarkAsNeedingSaving()
            End If
        End Set
    End Property

    Public Property ReverseColorMap() As Boolean
        Get
            Return _reverseColorMap
        End Get
        Set(ByVal value As Boolean)
            If _reverseColorMap <> value Then
                _reverseColorMap = value
                MarkAsNeedingSaving()
            End If
        End Set
    End Property

    Public Property ColorScheme() As SVSFEModels.GeneralDEF.COLOR_SCHEME
        Get
            Return _colorScheme
        End Get
        Set(ByVal value As SVSFEModels.GeneralDEF.COLOR_SCHEME)
            If _colorScheme <> value Then
                _colorScheme = value
                MarkAsNeedingSaving()
            End If
        End Set
    End Property

    ''' <summary>
    ''' Maps a plot type to its display text; any value outside the four real types, including
    ''' NumContourPlotTypes, falls through to "Unknown".
    ''' </summary>
    Public Shared Function GetDescription(plotType As ContourPlotType) As String
        Select Case plotType
            Case ContourPlotType.AverageElement
                Return "Average Element"
            Case ContourPlotType.Flood
                Return "Flood"
            Case ContourPlotType.Lines
                Return "Lines"
            Case ContourPlotType.FloodAndLines
                Return "Flood and Lines"
            Case Else
                Return "Unknown"
        End Select
    End Function

    ''' <summary>
    ''' Checks only the contour settings, not name, key or product. A template built by
    ''' GetDefaultFoSContourTemplate returns False, because its scheme is PASTELS, its line weight
    ''' is 1 and it has no colour bands.
    ''' </summary>
    Public Function HasDefaultSettings() As Boolean
        Return (_plotType = DEFAULT_TYPE AndAlso
                _rainbowLines = DEFAULT_RAINBOW_LINES AndAlso
                _useMinimumOutOfRangeColor = DEFAULT_USE_MINIMUM_OOR_COLOR AndAlso
                _useMaximumOutOfRangeColor = DEFAULT_USE_MAXIMUM_OOR_COLOR AndAlso
                _labelFontKey = DEFAULT_FONT_KEY AndAlso
                _useColorBands = DEFAULT_USE_COLOR_BANDS AndAlso
                _reverseColorMap = DEFAULT_REVERSE_COLOR_MAP AndAlso
                _colorScheme = DEFAULT_COLOR_SCHEME AndAlso
                _lineStroke.LineWeight = DEFAULT_LINE_WEIGHT AndAlso
                _lineStroke.LineStyle = DEFAULT_LINE_STYLE AndAlso
                _lineStroke.LineColor = DEFAULT_LINE_COLOR)
    End Function

    ''' <summary>
    ''' Resets only the contour settings, so name, key and product survive, and always flags the
    ''' template for saving, even when nothing changed.
    ''' </summary>
    Public Sub ApplyDefaultSettings()
        _plotType = DEFAULT_TYPE
        _rainbowLines = DEFAULT_RAINBOW_LINES
        _useMinimumOutOfRangeColor = DEFAULT_USE_MINIMUM_OOR_COLOR
        _useMaximumOutOfRangeColor = DEFAULT_USE_MAXIMUM_OOR_COLOR
        _labelFontKey = DEFAULT_FONT_KEY
        _useColorBands = DEFAULT_USE_COLOR_BANDS
        _reverseColorMap = DEFAULT_REVERSE_COLOR_MAP
        _colorScheme = DEFAULT_COLOR_SCHEME
        _lineStroke.LineWeight = DEFAULT_LINE_WEIGHT
        _lineStroke.LineStyle = DEFAULT_LINE_STYLE
        _lineStroke.LineColor = DEFAULT_LINE_COLOR
        MarkAsNeedingSaving()
    End Sub

    ''' <summary>
    ''' Compares the TemplateBase part first, then each contour field, returning False at the first
    ''' difference; the line stroke is compared with its own &lt;&gt; operator.
    ''' </summary>
    Public Shared Operator =(ByVal l As ContourTemplate, ByVal r As ContourTemplate) As Boolean
        ' The casts make VB use the TemplateBase operators, since calling this class's operator
        ' here would recurse.
        If DirectCast(l, TemplateBase) <> DirectCast(r, TemplateBase) Then
            Return False
        End If
        If l._plotType <> r._plotType Then
            Return False
        End If
        If l._rainbowLines <> r._rainbowLines Then
            Return False
        End If
        If l._useMinimumOutOfRangeColor <> r._useMinimumOutOfRangeColor Then
            Return False
        End If
        If l._useMaximumOutOfRangeColor <> r._useMaximumOutOfRangeColor Then
            Return False
        End If
        If l._labelFontKey <> r._labelFontKey Then
            Return False
        End If
        If l._useColorBands <> r._useColorBands Then
            Return False
        ElseIf l._reverseColorMap <> r._reverseColorMap Then
            Return False
        End If
        If l._colorScheme <> r._colorScheme Then
            Return False
        End If
        If l._lineStroke <> r._lineStroke Then
            Return False
        End If

        Return True
    End Operator

    Public Shared Operator <>(ByVal val1 As ContourTemplate, ByVal val2 As ContourTemplate) As Boolean
        Return Not (val1 = val2)
    End Operator

    ''' <summary>
    ''' Copying onto itself returns at once. Any object other than a ContourTemplate makes the
    ''' DirectCast throw after the base members have already been copied.
    ''' </summary>
    Public Overrides Sub MemberCopy(ByVal obj As Object)
        If Object.ReferenceEquals(Me, obj) Then
            Return
        End If
        Call MyBase.MemberCopy(obj)
        Dim s = DirectCast(obj, ContourTemplate)
        _plotType = s._plotType
        _rainbowLines = s._rainbowLines
        _useMinimumOutOfRangeColor = s._useMinimumOutOfRangeColor
        _useMaximumOutOfRangeColor = s._useMaximumOutOfRangeColor
        _labelFontKey = s._labelFontKey
        _useColorBands = s._useColorBands
        _reverseColorMap = s._reverseColorMap
        _colorScheme = s._colorScheme
        ' The stroke is rebuilt through its copy constructor rather than assigned, so the two
        ' templates do not share one stroke object.
        _lineStroke = New CADDEF.LINE_STROKE(s._lineStroke)
    End Sub

    ''' <summary>
    ''' Repairs a label font key that names no font template. It tries the given default template's
    ''' key, or 400 when none is given, and then the first font template. For example, with fonts
    ''' keyed 10 and 20 and no default, 400 is tried first and then 10 is chosen.
    ''' </summary>
    Public Sub FixInvalidKeyReferences(allFontViewTemplates As FontViewTemplateList, defaultTemplate As ContourTemplate)
        If Not allFontViewTemplates.ExistsByKey(_labelFontKey) Then
            If defaultTemplate Is Nothing Then
                _labelFontKey = DEFAULT_FONT_KEY
            Else
                _labelFontKey = defaultTemplate.LabelFontKey
            End If

            ' The fallback key may be missing too; this last step expects the font list to hold at
            ' least one entry.
            If Not allFontViewTemplates.ExistsByKey(_labelFontKey) Then
                _labelFontKey = allFontViewTemplates(0).Key
            End If
        End If
    End Sub

#End Region

#Region " Validation "

    Public Overridable Sub Validate()
    End Sub

#End Region

#Region " Private Members "

    ''' <summary>
    ''' The fields start at the same values as the DEFAULT_ constants above, which is what
    ''' ApplyDefaultSettings restores.
    ''' </summary>
    Private _plotType As ContourPlotType = ContourPlotType.FloodAndLines
    Private _rainbowLines As Boolean = False
    Private _useMinimumOutOfRangeColor As Boolean = False
    Private _useMaximumOutOfRangeColor As Boolean = False
    Private _labelFontKey As Integer = DEFAULT_FONT_KEY
    Private _lineStroke As CADDEF.LINE_STROKE = New CADDEF.LINE_STROKE(DEFAULT_LINE_WEIGHT, DEFAULT_LINE_STYLE, DEFAULT_LINE_COLOR)
    Private _useColorBands As Boolean = True
    Private _reverseColorMap As Boolean = False
    Private _colorScheme As SVSFEModels.GeneralDEF.COLOR_SCHEME = SVSFEModels.GeneralDEF.COLOR_SCHEME.AUTUMN
#End Region

End Class

''' <summary>
''' Orders templates by Key in ascending order. Every binary search in ContourTemplateList uses it,
''' so sorting with any other comparer breaks those lookups until SortByKey is called.
''' </summary>
Public Class ContourTemplateByKeyComparer
    Implements IComparer, IComparer(Of ContourTemplate)

    Public Function Compare(ByVal a As Object, ByVal b As Object) As Integer Implements System.Collections.IComparer.Compare
        Dim item1 = DirectCast(a, ContourTemplate)
        Dim item2 = DirectCast(b, ContourTemplate)
        Return Compare(item1, item2)
    End Function

    ''' <summary>
    ''' Both arguments must be non-null; the untyped overload above casts and forwards here.
    ''' </summary>
    Public Function Compare(a As ContourTemplate, b As ContourTemplate) As Integer Implements IComparer(Of ContourTemplate).Compare
        Return a.Key.CompareTo(b.Key)
    End Function

End Class

<Serializable()> Public Class ContourTemplateList
    Inherits List(Of ContourTemplate)

    ''' <summary>
    ''' Built-in templates keyed 400 down to 393. Key 400 has an empty product array and the others
    ''' name LANROREN; Validate restores these, HideDefaultTemplates removes unchanged copies, and
    ''' ItemByKey clones them for missing keys.
    ''' </summary>
    Private _defaultTemplates As ContourTemplate() = {New ContourTemplate(New GlobalSettings.SYMENIA_SOFTWARE() {}, 400, "Default"), New ContourTemplate(New GlobalSettings.SYMENIA_SOFTWARE() {GlobalSettings.SYMENIA_SOFTWARE.LANROREN}, 399, "FrontEndDefault"), New ContourTemplate(New GlobalSettings.SYMENIA_SOFTWARE() {GlobalSettings.SYMENIA_SOFTWARE.LANROREN}, 398, "BackEndDefault"), New ContourTemplate(New GlobalSettings.SYMENIA_SOFTWARE() {GlobalSettings.SYMENIA_SOFTWARE.LANROREN}, 397, "IsosurfaceDefault", ContourTemplate.ContourPlotType.Flood), GetDefaultFoSContourTemplate(New GlobalSettings.SYMENIA_SOFTWARE() {GlobalSettings.SYMENIA_SOFTWARE.LANROREN}, 396, "BackendFOSDefault"), New ContourTemplate(New GlobalSettings.SYMENIA_SOFTWARE() {GlobalSettings.SYMENIA_SOFTWARE.LANROREN}, 395, "BackendColumnDefault", ContourTemplate.ContourPlotType.AverageElement), New ContourTemplate(New GlobalSettings.SYMENIA_SOFTWARE() {GlobalSettings.SYMENIA_SOFTWARE.LANROREN}, 394, "KulhawyDefault"), New ContourTemplate(New GlobalSettings.SYMENIA_SOFTWARE() {GlobalSettings.SYMENIA_SOFTWARE.LANROREN}, 393, "SeismicDefault", ContourTemplate.ContourPlotType.Flood)}

    ''' <summary>
    ''' Builds the factor-of-safety default: the PASTELS scheme, no colour bands and a line weight
    ''' of 1, set directly on the template's stroke.
    ''' </summary>
    Private Shared Function GetDefaultFoSContourTemplate(ByVal product As GlobalSettings.SYMENIA_SOFTWARE(), ByVal legendKey As Integer, ByVal name As String) As ContourTemplate
        Dim t = New ContourTemplate(product, legendKey, name)
        With t
            .ColorScheme = SVSFEModels.GeneralDEF.COLOR_SCHEME.PASTELS
            .LineStroke.LineWeight = 1
            .UseColorBands = False
        End With
        Return t
    End Function

    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub New(ByVal p As ContourTemplateList)
        MyBase.New()
        Call MemberCopy(p)
    End Sub

    ''' <summary>
    ''' Linear search of the built-in templates; returns Nothing when the key is not one of them.
    ''' </summary>
    Public Function DefaultTemplates(ByVal key As Integer) As ContourTemplate
        For Each t In _defaultTemplates
            If key = t.Key Then
                Return t
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Inserts in key order, replacing any template that already has the same key. With keys 393,
    ''' 396 and 400, adding 398 makes BinarySearch return -3, and -3 Xor -1 gives 2, so 398 goes in
    ''' before 400.
    ''' </summary>
    Public Overloads Sub Add(ByVal item As ContourTemplate)
        Dim index As Integer = BinarySearch(item, New ContourTemplateByKeyComparer())
        If index < 0 Then
            '  index = bitwise complement of (index of first element that is larger than value)
            index = index Xor -1
        Else
            '  remove the current element, because it's going to be replaced
            Call MyBase.RemoveAt(index)
        End If

        '  index = index of first element that is larger than value
        If index = Me.Count Then
            ' An index equal to Count means the new key is the largest, so it is appended.
            Call MyBase.Add(item)
        Else
            Call MyBase.Insert(index, item)
        End If
        ' The list is marked unsaved even when an existing template was only replaced.
        _notSaved = True
    End Sub

    Public Overloads Sub AddRange(collection As IEnumerable(Of ContourTemplate))
        For Each p As ContourTemplate In collection
            Add(p)
        Next
    End Sub

    ''' <summary>
    ''' Inserts at the caller's position without checking key order, so a wrong index breaks later
    ''' binary searches.
    ''' </summary>
    Public Overloads Sub Insert(ByVal index As Integer, ByVal item As ContourTemplate)
        Call MyBase.Insert(index, item)
        _notSaved = True
    End Sub

    ''' <summary>
    ''' Marks the list unsaved even when the item is not present and nothing is removed.
    ''' </summary>
    Public Overloads Function Remove(ByVal item As ContourTemplate) As Boolean
        _notSaved = True
        Return MyBase.Remove(item)
    End Function

    ''' <summary>
    ''' Searches with a placeholder template carrying only the key, and goes through this class's
    ''' RemoveAt so that the list is marked unsaved.
    ''' </summary>
    Public Overloads Function RemoveByKey(ByVal contourKey As Integer) As Boolean
        Dim index = BinarySearch(New ContourTemplate(New GlobalSettings.SYMENIA_SOFTWARE() {}, contourKey), New ContourTemplateByKeyComparer())
        If index < 0 Then
            ' don't do anything if not present
            index = index Xor -1
            Return False
        Else
            RemoveAt(index)
            Return True
        End If
    End Function

    Public Overloads Sub RemoveAt(ByVal index As Integer)
        Call MyBase.RemoveAt(index)
        _notSaved = True
    End Sub

    Public Overloads Property Item(ByVal index As Integer) As ContourTemplate
        Get
            Return MyBase.Item(index)
        End Get
        Set(ByVal value As ContourTemplate)
            MyBase.Item(index) = value
            _notSaved = True
        End Set
    End Property

    ''' <summary>
    ''' Reading a missing key inserts a new template: a clone of the built-in template with that
    ''' key, or a blank one. The returned object is the one held in the list, so changes to it apply
    ''' to the list.
    ''' </summary>
    Public Overloads ReadOnly Property ItemByKey(ByVal templateKey As Integer) As ContourTemplate
        Get
            Dim obj As ContourTemplate = Nothing
            For Each item As ContourTemplate In _defaultTemplates
                If templateKey = item.Key Then
                    obj = New ContourTemplate(item)
                End If
            Next

            ' Keys that are not built-in get a blank template with an empty product array and
            ' default settings.
            If (obj Is Nothing) Then
                obj = New ContourTemplate(New GlobalSettings.SYMENIA_SOFTWARE() {}, templateKey)
            End If

            ' The probe is inserted only when absent; when the key is found, the existing element
            ' is returned and the probe is discarded.
            Dim index As Integer = MyBase.BinarySearch(obj, New ContourTemplateByKeyComparer())
            If index < 0 Then
                index = index Xor -1
                Insert(index, obj)
            End If

            ' After an insert, index now points at the new element.
            Return MyBase.Item(index)
        End Get
    End Property

    ''' <summary>
    ''' Returns the first template whose name matches exactly, or Nothing.
    ''' </summary>
    Public ReadOnly Property ItemByName(ByVal name As String) As ContourTemplate
        Get
            For Each obj As ContourTemplate In Me
                If obj.Name = name Then
                    Return obj
                End If
            Next
            Return Nothing
        End Get
    End Property

    Public Overloads Sub Reverse()
        Call MyBase.Reverse()
        _notSaved = True
    End Sub

    Public Overloads Sub Reverse(ByVal index As Integer, ByVal count As Integer)
        Call MyBase.Reverse(index, count)
        _notSaved = True
    End Sub

    Public Overloads Sub Sort()
        Call MyBase.Sort()
        _notSaved = True
    End Sub

    Public Overloads Sub Sort(ByVal comparer As IComparer(Of ContourTemplate))
        Call MyBase.Sort(comparer)
        _notSaved = True
    End Sub

    Public Overloads Sub Sort(ByVal index As Integer, ByVal count As Integer, ByVal comparer As IComparer(Of ContourTemplate))
        Call MyBase.Sort(index, count, comparer)
        _notSaved = True
    End Sub

    Public Overloads Sub Sort(ByVal comparison As Comparison(Of ContourTemplate))
        Call MyBase.Sort(comparison)
        _notSaved = True
    End Sub

    Public Overloads Sub SortByKey()
        Call MyBase.Sort(New ContourTemplateByKeyComparer())
        _notSaved = True
    End Sub

    Public Function ExistsByKey(ByVal pointKey As Integer) As Boolean
        Return (MyBase.BinarySearch(New ContourTemplate(New GlobalSettings.SYMENIA_SOFTWARE() {}, pointKey), New ContourTemplateByKeyComparer()) >= 0)
    End Function

    ''' <summary>
    ''' Only the argument is trimmed; stored names are compared as they are.
    ''' </summary>
    Public Function ExistsByName(ByVal name As String) As Boolean
        Dim _name As String = name.Trim()
        For Each obj As ContourTemplate In Me
            If obj.Name = _name Then
                Return True
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' Starts the running maximum at Integer.MinValue, which means no matching name has been found
    ''' yet.
    ''' </summary>
    Public Overloads Function GetUniqueName(baseName As String, tag As String) As String
        Dim highestIndexSoFar As Integer = Integer.MinValue
        Return GetUniqueName(baseName, tag, highestIndexSoFar)
    End Function

    ''' <summary>
    ''' With tag " Copy " and names "Contour" and "Contour Copy 3", the bare name gives 0 and the
    ''' suffix gives 3, so the result is "Contour Copy 4"; with only "Contour" present it is
    ''' "Contour Copy 1".
    ''' </summary>
    Private Overloads Function GetUniqueName(baseName As String, tag As String, ByRef highestIndexSoFar As Integer) As String
        For Each obj As ContourTemplate In Me
            Dim index As Integer = 0
            Dim baseNameTag As String = baseName + tag
            ' The bare base name counts as index 0, so the first suffixed name becomes 1.
            If obj.Name = baseName Then
                highestIndexSoFar = Math.Max(highestIndexSoFar, 0)
            ElseIf obj.Name IsNot Nothing AndAlso obj.Name.StartsWith(baseNameTag) AndAlso Integer.TryParse(obj.Name.Substring(baseNameTag.Length), index) Then
                highestIndexSoFar = Math.Max(highestIndexSoFar, index)
            End If
        Next

        ' No name matched, so the base name itself is still free.
        If highestIndexSoFar = Integer.MinValue Then
            Return baseName
        Else
            Return String.Format("{0}{1}{2}", baseName, tag, (highestIndexSoFar + 1).ToString)
        End If
    End Function

    ''' <summary>
    ''' Removes built-in templates only while they still equal the originals, so edited copies stay
    ''' visible.
    ''' </summary>
    Public Sub HideDefaultTemplates()
        For Each template In _defaultTemplates
            ' ExistsByKey is checked first because ItemByKey would otherwise insert a missing
            ' template.
            If Me.ExistsByKey(template.Key) AndAlso Me.ItemByKey(template.Key) = template Then
                RemoveByKey(template.Key)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Iterating backwards keeps the indices of unvisited items valid as items are removed.
    ''' </summary>
    Public Sub HideReportTemplates()
        For index = Count - 1 To 0 Step -1
            If Me(index).IsKeyReport Then
                RemoveAt(index)
            End If
        Next
    End Sub

    Public Sub HideCustomTemplates()
        For index = Count - 1 To 0 Step -1
            If Me(index).IsKeyCustom Then
                RemoveAt(index)
            End If
        Next
    End Sub

#Region " ISVSSaveable "

    ''' <summary>
    ''' True when any template needs saving or the list itself changed; a new list starts unsaved.
    ''' </summary>
    Public Overridable Function NeedsSaving() As Boolean
        For Each item As ContourTemplate In Me
            If item.NeedsSaving Then
                Return True
            End If
        Next

        ' Reached only when no template needs saving.
        Return _notSaved
    End Function

    ''' <summary>
    ''' Clears the save flags of every template and of the list.
    ''' </summary>
    Public Overridable Sub MarkAsSaved()
        For Each item As ContourTemplate In Me
            item.MarkAsSaved()
        Next

        _notSaved = False
    End Sub

#End Region

#Region " SYMENIAValidateable "
    ''' <summary>
    ''' Replaces the contents with copies of the source's templates. Adding them through Add keeps
    ''' key order, and when keys repeat the last one wins.
    ''' </summary>
    Public Overridable Sub MemberCopy(ByVal obj As Object)
        ' Without this check, Clear would empty the source before it is copied.
        If Object.ReferenceEquals(Me, obj) Then
            Return
        End If
        Dim p As ContourTemplateList = DirectCast(obj, ContourTemplateList)
        Me.Clear()
        _notSaved = True
        For Each s In p
            Me.Add(New ContourTemplate(s))
        Next
    End Sub

    ''' <summary>
    ''' Templates with report keys fall back to the built-in template with the same key (or
    ''' DEFAULT_FONT_KEY when there is none); all others fall back to the template keyed 400.
    ''' </summary>
    Public Sub FixInvalidKeyReferences(allFontViewTemplates As FontViewTemplateList)
        For Each item As ContourTemplate In Me
            If item.IsKeyReport Then
                item.FixInvalidKeyReferences(allFontViewTemplates, DefaultTemplates(item.Key))
            Else
                item.FixInvalidKeyReferences(allFontViewTemplates, DefaultTemplates(400))
            End If
        Next
    End Sub

    ''' <summary>
    ''' Removes report templates left at default settings and custom templates with no name, sorts
    ''' by key, drops duplicate keys, restores missing built-in templates, and then validates each
    ''' template.
    ''' </summary>
    Public Sub Validate()
        Dim templatesToRestore As New Dictionary(Of Integer, Integer)
        ' Iterates backwards so that removal does not shift items not yet visited; the dictionary
        ' counts removals per key, but only whether a key appears is used later.
        For index As Integer = Count - 1 To 0 Step -1
            If (Me(index).IsKeyReport AndAlso Me(index).HasDefaultSettings()) OrElse
                (Me(index).IsKeyCustom And String.IsNullOrEmpty(Me(index).Name)) Then
                If templatesToRestore.ContainsKey(Me(index).Key) Then
                    templatesToRestore(Me(index).Key) += 1
                Else
                    templatesToRestore.Add(Me(index).Key, 1)
                End If
                RemoveAt(index)
            End If
        Next
        ' Sorting first puts same-key templates next to each other and restores the order the
        ' binary searches need.
        SortByKey()
        ' Keeps the lower-indexed template of each same-key pair; List.Sort is not stable, so
        ' which original survives is not set by the earlier order.
        For index As Integer = Count - 1 To 1 Step -1
            If Me(index).Key = Me(index - 1).Key Then
                RemoveAt(index)
            End If
        Next

        ' Only built-in templates relevant to the current product are restored.
        For Each d In _defaultTemplates
            If Not ExistsByKey(d.Key) Then
                If d.RelevantForProduct Then
                    Add(New ContourTemplate(d))
                    If templatesToRestore.ContainsKey(d.Key) Then
                        ' A template removed above for having default settings is restored as a
                        ' copy with settings reset, which also flags it for saving.
                        ItemByKey(d.Key).ApplyDefaultSettings()
                    End If
                End If
            Else
                ' A built-in key that is present keeps its settings and only gets its built-in
                ' name back when the name is empty.
                If ItemByKey(d.Key).Name = "" Then
                    ItemByKey(d.Key).Name = d.Name
                End If
            End If
        Next

        ' Each template's own Validate runs last, after the list has been rebuilt.
        For Each item As ContourTemplate In Me
            item.Validate()
        Next
    End Sub
#End Region

#Region " Private Members "
    ''' <summary>
    ''' Starts True, so a new or copied list needs saving until MarkAsSaved is called.
    ''' </summary>
    Private _notSaved As Boolean = True
#End Region

End Class
End Namespace
