' Two template classes and a comparer are defined here. LegendViewTemplateList holds legend
' templates kept in ascending Key order, so its key lookups, inserts and removals can binary
' search with LegendViewTemplateByKeyComparer. It also keeps its own array of built-in default
' legends, which Validate uses to add missing entries and fill empty names. A dirty flag combines
' with each template's NeedsSaving to report unsaved changes. LineViewTemplate stores a line
' stroke, a colour palette index and an inverted-background flag, with value-style equality and
' deep copying. LineViewTemplateByKeyComparer orders line templates by ascending Key.
Imports SYMENIA.SVSCAD

Namespace View
''' <summary>
''' List of LegendViewTemplate objects.
''' </summary>
''' <remarks>Functions as a sorted array.</remarks>
<Serializable>
Public Class LegendViewTemplateList
    Inherits Generic.List(Of LegendViewTemplate)

    ''' <summary>
    ''' Builds a default legend with LineSpacing set to 0; everything else keeps the constructor
    ''' defaults.
    ''' </summary>
    Private Shared Function GetDefaultContourLegend(product As GlobalSettings.SYMENIA_SOFTWARE(), legendKey As Integer, name As String) As LegendViewTemplate
        Dim ret = New LegendViewTemplate(product, legendKey, name)
        ret.LineSpacing = 0
        Return ret
    End Function

    ''' <summary>
    ''' Builds a default legend whose MaxItems is capped at 20.
    ''' </summary>
    Private Shared Function GetDefaultItemLimitLegend(product As GlobalSettings.SYMENIA_SOFTWARE(), legendKey As Integer, name As String) As LegendViewTemplate
        Dim ret = New LegendViewTemplate(product, legendKey, name)
        ret.MaxItems = 20
        Return ret
    End Function

    ''' <summary>
    ''' Built-in defaults, created once for each list instance. Order here does not matter, because
    ''' DefaultTemplates and Validate scan the whole array linearly. Each entry pairs a product
    ''' array with a key and a name.
    ''' </summary>
    Private _defaultTemplates As LegendViewTemplate() = New LegendViewTemplate() {
        GetDefaultContourLegend(New GlobalSettings.SYMENIA_SOFTWARE() {}, 299, "ContourLegend"),
        GetDefaultContourLegend(New GlobalSettings.SYMENIA_SOFTWARE() {GlobalSettings.SYMENIA_SOFTWARE.LANROREN}, 298, "ContourLegendAcuMesh"),
        New LegendViewTemplate(New GlobalSettings.SYMENIA_SOFTWARE() {GlobalSettings.SYMENIA_SOFTWARE.LANROREN}, 297, "NodeInfoLegendAcuMesh"),
        New LegendViewTemplate(New GlobalSettings.SYMENIA_SOFTWARE() {GlobalSettings.SYMENIA_SOFTWARE.LANROREN}, 296, "ModelInformationLegend"),
        New LegendViewTemplate(New GlobalSettings.SYMENIA_SOFTWARE() {GlobalSettings.SYMENIA_SOFTWARE.LANROREN}, 295, "ModelInformationLegendAcuMesh"),
        GetDefaultItemLimitLegend(New GlobalSettings.SYMENIA_SOFTWARE() {GlobalSettings.SYMENIA_SOFTWARE.LANROREN}, 294, "MaterialInformationLegend"),
        GetDefaultItemLimitLegend(New GlobalSettings.SYMENIA_SOFTWARE() {GlobalSettings.SYMENIA_SOFTWARE.LANROREN}, 293, "MaterialInformationLegendAcuMesh"),
        GetDefaultItemLimitLegend(New GlobalSettings.SYMENIA_SOFTWARE() {GlobalSettings.SYMENIA_SOFTWARE.LANROREN}, 292, "BoundaryConditionLegend"),
        New LegendViewTemplate(New GlobalSettings.SYMENIA_SOFTWARE() {}, 276, "OrientationAxis", 5, 7, False, 0, Color.DarkGray, Color.White, 184, 183),
        GetDefaultContourLegend(New GlobalSettings.SYMENIA_SOFTWARE() {GlobalSettings.SYMENIA_SOFTWARE.LANROREN}, 291, "SpatialVariabilityLegend"),
        New LegendViewTemplate(New GlobalSettings.SYMENIA_SOFTWARE() {GlobalSettings.SYMENIA_SOFTWARE.LANROREN}, 290, "ActiveColumnSummaryLegendAcuMesh"),
        GetDefaultContourLegend(New GlobalSettings.SYMENIA_SOFTWARE() {GlobalSettings.SYMENIA_SOFTWARE.LANROREN}, 289, "ActiveColumnContourLegendAcuMesh"),
        New LegendViewTemplate(New GlobalSettings.SYMENIA_SOFTWARE() {GlobalSettings.SYMENIA_SOFTWARE.LANROREN}, 288, "SlopeResultsLegendAcuMesh"),
        GetDefaultContourLegend(New GlobalSettings.SYMENIA_SOFTWARE() {GlobalSettings.SYMENIA_SOFTWARE.LANROREN}, 287, "FOSColorLegendAcuMesh"),
        GetDefaultContourLegend(New GlobalSettings.SYMENIA_SOFTWARE() {GlobalSettings.SYMENIA_SOFTWARE.LANROREN}, 286, "KulhawyContourLegend"),
        New LegendViewTemplate(New GlobalSettings.SYMENIA_SOFTWARE() {GlobalSettings.SYMENIA_SOFTWARE.LANROREN}, 285, "BackAnalysisFormatLegendAcuMesh", 5, 7, Color.DarkGray, Color.White, 184, 182),
        New LegendViewTemplate(New GlobalSettings.SYMENIA_SOFTWARE() {GlobalSettings.SYMENIA_SOFTWARE.LANROREN}, 284, "BackAnalysisSettingsLegend", 5, 7, Color.DarkGray, Color.White, 184, 182),
        New LegendViewTemplate(New GlobalSettings.SYMENIA_SOFTWARE() {GlobalSettings.SYMENIA_SOFTWARE.LANROREN}, 283, "SeismicLoadingLegend"),
        GetDefaultContourLegend(New GlobalSettings.SYMENIA_SOFTWARE() {GlobalSettings.SYMENIA_SOFTWARE.LANROREN}, 282, "DiscretePointsLegend"),
        New LegendViewTemplate(New GlobalSettings.SYMENIA_SOFTWARE() {}, 281, "VolumeChangeLegend"),
        New LegendViewTemplate(New GlobalSettings.SYMENIA_SOFTWARE() {}, 280, "ChartLegend", 5, 7, Color.DarkGray, Color.White, 184, 183),
        New LegendViewTemplate(New GlobalSettings.SYMENIA_SOFTWARE() {GlobalSettings.SYMENIA_SOFTWARE.LANROREN}, 278, "AnimationTimestepLegend"),
        New LegendViewTemplate(New GlobalSettings.SYMENIA_SOFTWARE() {GlobalSettings.SYMENIA_SOFTWARE.LANROREN}, 125, "VectorLegend"),
        New LegendViewTemplate(New GlobalSettings.SYMENIA_SOFTWARE() {GlobalSettings.SYMENIA_SOFTWARE.SVDESIGNER}, 300, "SensorVisLegend")
        }

    ''' <summary>
    ''' Starts True, so a freshly built list reports NeedsSaving until MarkAsSaved runs.
    ''' </summary>
    Private _notSaved As Boolean = True

    Public Sub New()

    End Sub

    ''' <summary>
    ''' Deep copies p through MemberCopy, so the two lists share no template objects.
    ''' </summary>
    Public Sub New(p As LegendViewTemplateList)
        MemberCopy(p)
    End Sub

    ''' <summary>
    ''' Linear scan of the defaults. It returns the shared default instance, not a copy, so changing
    ''' the result changes this list's defaults. Returns Nothing for an unknown key.
    ''' </summary>
    Public Function DefaultTemplates(key As Integer) As LegendViewTemplate
        For Each t In _defaultTemplates
            If key = t.Key Then
                Return t
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Inserts item in key order, or replaces an existing entry with the same key. The list must
    ''' already be sorted by key for BinarySearch to find the right slot.
    ''' </summary>
    Public Overloads Sub Add(item As LegendViewTemplate)
        Dim idx = BinarySearch(item, New LegendViewTemplateByKeyComparer())

        ' A negative result is the bitwise complement of the insertion point. With keys 125, 276,
        ' 299, adding 280 gives -3, and -3 Xor -1 gives 2, which is the slot before 299.
        If idx < 0 Then
            idx = idx Xor -1
        Else
            ' An equal key was found, so the old entry is removed and the new one is inserted at
            ' the same index, replacing it.
            MyBase.RemoveAt(idx)
        End If

        ' An insertion point equal to Count means the new key is the largest. For example, adding
        ' 300 to keys 125, 276, 299 gives -4 Xor -1 = 3, so the item is appended.
        If idx = Me.Count Then
            MyBase.Add(item)
        Else
            MyBase.Insert(idx, item)
        End If

        _notSaved = True
    End Sub

    ''' <summary>
    ''' Goes through the sorting Add for each element. Duplicate keys in collection therefore leave
    ''' only the last one with that key.
    ''' </summary>
    Public Overloads Sub AddRange(collection As System.Collections.Generic.IEnumerable(Of LegendViewTemplate))
        For Each legend As LegendViewTemplate In collection
            Add(legend)
        Next
    End Sub

    ''' <summary>
    ''' Inserts at the given index without checking key order. Callers must keep keys ascending, or
    ''' the ByKey members' binary searches can miss entries.
    ''' </summary>
    Public Overloads Sub Insert(index As Integer, item As LegendViewTemplate)
        MyBase.Insert(index, item)
        _notSaved = True
    End Sub

    ''' <summary>
    ''' Sets the dirty flag even when item is not in the list.
    ''' </summary>
    Public Overloads Function Remove(item As LegendViewTemplate) As Boolean
        _notSaved = True
        Return MyBase.Remove(item)
    End Function

    ''' <summary>
    ''' Searches with a throwaway template that carries only the key. Returns False when no entry
    ''' has that key.
    ''' </summary>
    Public Function RemoveByKey(legendKey As Integer) As Boolean
        Dim temp = New LegendViewTemplate(New GlobalSettings.SYMENIA_SOFTWARE() {}, legendKey)
        Dim idx = BinarySearch(temp, New LegendViewTemplateByKeyComparer())

        If idx < 0 Then
            idx = idx Xor -1
            Return False
        Else
            Me.RemoveAt(idx)
            Return True
        End If
    End Function

    Public Overloads Sub RemoveAt(index As Integer)
        MyBase.RemoveAt(index)
        _notSaved = True
    End Sub

    ''' <summary>
    ''' The setter replaces the element at index without re-sorting, so the new value must keep the
    ''' key order.
    ''' </summary>
    Default Public Overloads Property Item(index As Integer) As LegendViewTemplate
        Get
            Return MyBase.Item(index)
        End Get
        Set(value As LegendViewTemplate)
            MyBase.Item(index) = value
            _notSaved = True
        End Set
    End Property

    ''' <summary>
    ''' Looks up by key and, when the key is missing, inserts a new entry and returns it. Even a
    ''' read can therefore grow the list and mark it unsaved.
    ''' </summary>
    Public ReadOnly Property ItemByKey(legendKey As Integer) As LegendViewTemplate
        Get
            Dim temp As LegendViewTemplate = Nothing
            Dim idx As Integer

            ' A missing entry for a built-in key is filled from a copy of that default. Other keys
            ' get a bare template with no products.
            For Each dt In _defaultTemplates
                If legendKey = dt.Key Then
                    temp = New LegendViewTemplate(dt)
                End If
            Next

            If temp Is Nothing Then
                temp = New LegendViewTemplate(New GlobalSettings.SYMENIA_SOFTWARE() {}, legendKey)
            End If

            idx = BinarySearch(temp, New LegendViewTemplateByKeyComparer())

            ' Inserts at the complemented insertion point so the list stays in key order. Existing
            ' entries are returned unchanged.
            If idx < 0 Then
                idx = idx Xor -1
                Insert(idx, temp)
            End If

            Return MyBase.Item(idx)
        End Get
    End Property

    ''' <summary>
    ''' Property to get legend with a particular title.
    ''' </summary>
    ''' <param name="title"></param>
    ''' <returns>A LegendViewTemplate.  If not found, null.</returns>
    ''' <remarks>No Set function because we are accessing by title and a title may not exist.</remarks>
    Public ReadOnly Property ItemByName(title As String) As LegendViewTemplate
        Get
            ' Returns the first match by exact Name. Unlike ExistsByName, the title is not
            ' trimmed.
            For Each legend In Me
                If legend.Name = title Then
                    Return legend
                End If
            Next

            Return Nothing
        End Get
    End Property

    Public Overloads Sub Reverse()
        MyBase.Reverse()
        _notSaved = True
    End Sub

    Public Overloads Sub Reverse(index As Integer, count As Integer)
        MyBase.Reverse(index, count)
        _notSaved = True
    End Sub

    Public Overloads Sub Sort()
        MyBase.Sort()
        _notSaved = True
    End Sub

    Public Overloads Sub Sort(comparer As IComparer(Of LegendViewTemplate))
        MyBase.Sort(comparer)
        _notSaved = True
    End Sub

    Public Overloads Sub Sort(index As Integer, count As Integer, comparer As IComparer(Of LegendViewTemplate))
        MyBase.Sort(index, count, comparer)
        _notSaved = True
    End Sub

    Public Overloads Sub Sort(comparison As Comparison(Of LegendViewTemplate))
        MyBase.Sort(comparison)
        _notSaved = True
    End Sub

    Public Sub SortByKey()
        MyBase.Sort(New LegendViewTemplateByKeyComparer())
        _notSaved = True
    End Sub

    Public Function ExistsByKey(legendKey As Integer) As Boolean
        Return BinarySearch(New LegendViewTemplate(New GlobalSettings.SYMENIA_SOFTWARE() {}, legendKey), New LegendViewTemplateByKeyComparer()) >= 0
    End Function

    Public Function ExistsByName(title As String) As Boolean
        ' Trims only the searched title; stored names are compared as they are. A null title
        ' throws on Trim.
        Dim templateTitle As String = title.Trim()

        For Each ft In Me
            If ft.Name = templateTitle Then
                Return True
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' Starts the highest index at Integer.MinValue so the overload can tell "no match found" apart
    ''' from "matched index 0".
    ''' </summary>
    Public Function GetUniqueName(baseName As String, tag As String) As String
        Dim highestIndexSoFar As Integer = Integer.MinValue
        Return GetUniqueName(baseName, tag, highestIndexSoFar)
    End Function

    ''' <summary>
    ''' Scans every name for baseName itself, which counts as index 0, or baseName &amp; tag
    ''' followed by an integer. It returns baseName &amp; tag &amp; (highest + 1). With baseName
    ''' "Legend" and tag "_", the names "Legend" and "Legend_2" give "Legend_3", and "Legend" alone
    ''' gives "Legend_1".
    ''' </summary>
    Private Function GetUniqueName(baseName As String, tag As String, ByRef highestIndexSoFar As Integer) As String
        Dim strNum As Integer
        For Each layer As LegendViewTemplate In Me
            strNum = 0
            Dim s1 As String = baseName & tag

            ' A suffix that does not parse as an integer, such as "Legend_x", is ignored.
            If layer.Name = baseName Then
                highestIndexSoFar = Math.Max(highestIndexSoFar, 0)
            ElseIf layer.Name IsNot Nothing AndAlso layer.Name.StartsWith(s1) AndAlso Integer.TryParse(layer.Name.Substring(s1.Length), strNum) Then
                highestIndexSoFar = Math.Max(highestIndexSoFar, strNum)
            End If
        Next

        ' No name matched the pattern, so baseName is free to use as is.
        If highestIndexSoFar = Integer.MinValue Then
            'no default layers with names matching this patterns found, just return baseName
            Return baseName
        Else
            'a default matching template name was found, increment to get a unique name
            Return String.Format("{0}{1}{2}", baseName, tag, (highestIndexSoFar + 1).ToString())
        End If
    End Function

    ''' <summary>
    ''' Removes each built-in entry that still equals its default, so customised defaults stay.
    ''' ExistsByKey is checked first because ItemByKey would otherwise insert a missing key.
    ''' </summary>
    Public Sub HideDefaultTemplates()
        For Each dt In _defaultTemplates
            If ExistsByKey(dt.Key) AndAlso ItemByKey(dt.Key) = dt Then
                RemoveByKey(dt.Key)
            End If
        Next
    End Sub

    Public Sub HideReportTemplates()
        ' Walks backwards so removing an item does not shift the indices still to be visited.
        For i = Me.Count - 1 To 0 Step -1
            If Me.Item(i).IsKeyReport Then
                Me.RemoveAt(i)
            End If
        Next
    End Sub

    Public Sub HideCustomTemplates()
        For i = Me.Count - 1 To 0 Step -1
            If Me.Item(i).IsKeyCustom Then
                Me.RemoveAt(i)
            End If
        Next
    End Sub

    ''' <summary>
    ''' True if any template reports unsaved changes or the list's own structure changed.
    ''' </summary>
    Public Overridable Function NeedsSaving() As Boolean
        For Each template In Me
            If template.NeedsSaving Then Return True
        Next
        Return _notSaved
    End Function

    ''' <summary>
    ''' Clears the flag on every template as well as on the list, so NeedsSaving returns False until
    ''' the next change.
    ''' </summary>
    Public Overridable Sub MarkAsSaved()
        For Each template In Me
            template.MarkAsSaved()
        Next
        _notSaved = False
    End Sub

    ''' <summary>
    ''' DirectCast throws when obj is not a LegendViewTemplateList. Copying onto itself is skipped,
    ''' because Clear would empty the source before it is read.
    ''' </summary>
    Public Overridable Sub MemberCopy(obj As Object)
        If Not Object.ReferenceEquals(Me, obj) Then
            Dim p As LegendViewTemplateList = DirectCast(obj, LegendViewTemplateList)
            Me.Clear()
            _notSaved = True
            ' Each template is copied, and rebuilding goes through the sorting Add. The copy
            ' therefore comes out in key order, with one entry per key.
            For Each legendViewTemplate As LegendViewTemplate In p
                Me.Add(New LegendViewTemplate(legendViewTemplate))
            Next
        End If
    End Sub

    ''' <summary>
    ''' Remove all invalid keys.
    ''' </summary>
    Public Sub FixInvalidKeyReferences(allFontViewTemplates As FontViewTemplateList)
        ' Report templates are checked against the default with their own key. All other templates
        ' use the default with key 299 as the reference.
        For Each legendViewTemplate As LegendViewTemplate In Me
            If legendViewTemplate.IsKeyReport Then
                legendViewTemplate.FixInvalidKeyReferences(allFontViewTemplates, DefaultTemplates(legendViewTemplate.Key))
            Else
                legendViewTemplate.FixInvalidKeyReferences(allFontViewTemplates, DefaultTemplates(299))
            End If
        Next
    End Sub

    ''' <summary>
    ''' Normalises the list in three steps: sort by key and drop duplicate keys, add or repair the
    ''' built-in defaults, then validate each template.
    ''' </summary>
    Public Sub Validate()
        SortByKey()
        ' After sorting, equal keys sit next to each other. Removing from the top down keeps one
        ' entry per key without disturbing the indices still to be compared.
        For i = Count - 1 To 1 Step -1
            If Item(i).Key = Item(i - 1).Key Then
                RemoveAt(i)
            End If
        Next
        ' A missing default is added only when its RelevantForProduct is True. An existing default
        ' with an empty name takes the default's name.
        For Each dt In _defaultTemplates
            If Not ExistsByKey(dt.Key) Then
                If dt.RelevantForProduct Then
                    Add(New LegendViewTemplate(dt))
                End If
            ElseIf ItemByKey(dt.Key).Name = "" Then
                ItemByKey(dt.Key).Name = dt.Name
            End If
        Next
        ' Runs last, so templates added or renamed above are validated too.
        For Each t In Me
            t.Validate()
        Next
    End Sub

End Class

''' <summary>
''' A line display template: stroke weight, style and colour, a palette index, and whether the
''' colour follows the inverted background.
''' </summary>
<Serializable>
Public Class LineViewTemplate
    Inherits TemplateBase

    Private Const DEFAULT_WIDTH As Integer = 2
    Private Const DEFAULT_STYLE As CADDEF.SYMENIA_LINE_STYLE = CADDEF.SYMENIA_LINE_STYLE.SOLID
    Private Const DEFAULT_COLOR_FROM_INVERTED_BACKGROUND As Boolean = False
    ''' <summary>
    ''' A field rather than a Const, because a Color structure cannot be declared Const.
    ''' </summary>
    Private DEFAULT_COLOR As Color = Color.Black

    Private _lineStroke As CADDEF.LINE_STROKE = New CADDEF.LINE_STROKE(DEFAULT_WIDTH, DEFAULT_STYLE, DEFAULT_COLOR)
    Private _colorFromInvertedBackground As Boolean = DEFAULT_COLOR_FROM_INVERTED_BACKGROUND
    ''' <summary>
    ''' -1 is the palette value that HasDefaultSettings and ApplyDefaultSettings treat as default.
    ''' </summary>
    Private _colorPalette As Integer = -1

    Public Sub New()
    End Sub

    Public Sub New(product As GlobalSettings.SYMENIA_SOFTWARE(), lineKey As Integer)
        MyBase.New(product, lineKey)
    End Sub

    Public Sub New(product As GlobalSettings.SYMENIA_SOFTWARE(), lineKey As Integer, name As String)
        MyBase.New(product, lineKey, name)
    End Sub

    Public Sub New(product As GlobalSettings.SYMENIA_SOFTWARE(), lineKey As Integer, name As String, lineStroke As CADDEF.LINE_STROKE)
        MyBase.New(product, lineKey, name)

        _lineStroke = New CADDEF.LINE_STROKE(lineStroke)
    End Sub

    Public Sub New(product As GlobalSettings.SYMENIA_SOFTWARE(), lineKey As Integer, colorPalette As Integer, name As String, lineStroke As CADDEF.LINE_STROKE)
        MyBase.New(product, lineKey, name)

        _colorPalette = colorPalette

        _lineStroke = New CADDEF.LINE_STROKE(lineStroke)
    End Sub

    ''' <summary>
    ''' This overload always uses black and turns ColorFromInvertedBackground on, unlike the other
    ''' constructors.
    ''' </summary>
    Public Sub New(product As GlobalSettings.SYMENIA_SOFTWARE(), lineKey As Integer, name As String, lineWeight As Integer, lineStyle As CADDEF.SYMENIA_LINE_STYLE)
        MyBase.New(product, lineKey, name)

        _lineStroke = New CADDEF.LINE_STROKE(lineWeight, lineStyle, Color.Black)
        _colorFromInvertedBackground = True
    End Sub

    Public Sub New(s As LineViewTemplate)
        MemberCopy(s)
    End Sub

    ''' <summary>
    ''' Copies every setting from s, then overrides only the key.
    ''' </summary>
    Public Sub New(lineKey As Integer, s As LineViewTemplate)
        MemberCopy(s)
        Key = lineKey
    End Sub


    Public Sub New(lineKey As Integer, name As String, s As LineViewTemplate)
        MemberCopy(s)
        Key = lineKey
        Me.Name = name
    End Sub

    Public Overrides Function ToString() As String
        Return String.Format("""{0}"" {1}, {2}", Name, Key, _lineStroke.ToString())
    End Function

    ''' <summary>
    ''' The setter stores the given stroke object itself, not a copy, and always marks the template
    ''' dirty. The other setters first check that the value really changed.
    ''' </summary>
    Public Property LineStroke() As CADDEF.LINE_STROKE
        Get
            Return _lineStroke
        End Get
        Set(value As CADDEF.LINE_STROKE)
            _lineStroke = value
            MarkAsNeedingSaving()
        End Set
    End Property

    Public Property ColorPalette() As Integer
        Get
            Return _colorPalette
        End Get
        Set(value As Integer)
            If _colorPalette <> value Then
                _colorPalette = value
                MarkAsNeedingSaving()
            End If
        End Set
    End Property

    Public Property ColorFromInvertedBackground() As Boolean
        Get
            Return _colorFromInvertedBackground
        End Get
        Set(value As Boolean)
            If _colorFromInvertedBackground <> value Then
                _colorFromInvertedBackground = value
                MarkAsNeedingSaving()
            End If
        End Set
    End Property

    ''' <summary>
    ''' Compares the stroke's LineColor, while operator = compares XmlLineColor.
    ''' </summary>
    Public Function HasDefaultSettings() As Boolean
        Return _lineStroke.LineWeight = DEFAULT_WIDTH _
            AndAlso _lineStroke.LineStyle = DEFAULT_STYLE _
            AndAlso _lineStroke.LineColor = DEFAULT_COLOR _
            AndAlso _colorPalette = -1 _
            AndAlso _colorFromInvertedBackground = DEFAULT_COLOR_FROM_INVERTED_BACKGROUND
    End Function

    ''' <summary>
    ''' Changes the current stroke object in place. A stroke assigned through LineStroke is
    ''' therefore modified for its other holders too.
    ''' </summary>
    Public Sub ApplyDefaultSettings()
        _lineStroke.LineWeight = DEFAULT_WIDTH
        _lineStroke.LineStyle = DEFAULT_STYLE
        _lineStroke.LineColor = DEFAULT_COLOR
        _colorPalette = -1
        _colorFromInvertedBackground = DEFAULT_COLOR_FROM_INVERTED_BACKGROUND
        MarkAsNeedingSaving()
    End Sub

    ''' <summary>
    ''' Compares the TemplateBase part first, then the stroke fields. The inverted-background flag
    ''' is compared only when both strokes exist, and one missing stroke makes the templates
    ''' unequal. The palette is always compared.
    ''' </summary>
    Public Shared Operator =(l As LineViewTemplate, r As LineViewTemplate) As Boolean
        If CType(l, TemplateBase) <> CType(r, TemplateBase) Then
            Return False
        End If

        If l._lineStroke IsNot Nothing AndAlso r._lineStroke IsNot Nothing Then
            If l._lineStroke.XmlLineColor <> r._lineStroke.XmlLineColor Then
                Return False
            End If

            If l._lineStroke.LineStyle <> r._lineStroke.LineStyle Then
                Return False
            End If

            If l._lineStroke.LineWeight <> r._lineStroke.LineWeight Then
                Return False
            End If

            If l._colorFromInvertedBackground <> r._colorFromInvertedBackground Then
                Return False
            End If
        ElseIf l._lineStroke IsNot Nothing OrElse r._lineStroke IsNot Nothing Then
            Return False
        End If

        ' Reached when both strokes are Nothing or all stroke fields match.
        If l._colorPalette <> r._colorPalette Then
            Return False
        End If

        Return True
    End Operator

    Public Shared Operator <>(val1 As LineViewTemplate, val2 As LineViewTemplate) As Boolean
        Return Not val1 = val2
    End Operator

    ''' <summary>
    ''' Copies the base fields first, then gives this template its own stroke copy, so the two
    ''' templates never share a stroke. DirectCast throws on a non-LineViewTemplate.
    ''' </summary>
    Public Overrides Sub MemberCopy(obj As Object)
        If Not Object.ReferenceEquals(Me, obj) Then
            MyBase.MemberCopy(obj)

            Dim p As LineViewTemplate = DirectCast(obj, LineViewTemplate)
            _lineStroke = New CADDEF.LINE_STROKE(p._lineStroke)
            _colorPalette = p._colorPalette
            _colorFromInvertedBackground = p._colorFromInvertedBackground
        End If
    End Sub

    Public Overridable Sub Validate()
    End Sub

End Class

''' <summary>
''' Orders line templates by ascending Key, for use with Sort or BinarySearch.
''' </summary>
Public Class LineViewTemplateByKeyComparer
    Implements IComparer

    Implements IComparer(Of LineViewTemplate)

    ''' <summary>
    ''' The non-generic entry point casts and delegates to the typed overload. A null argument fails
    ''' when Key is read.
    ''' </summary>
    Public Overloads Function Compare(a As Object, b As Object) As Integer Implements IComparer.Compare
        Dim x = CType(a, LineViewTemplate)
        Dim y = CType(b, LineViewTemplate)

        Return Compare(x, y)
    End Function

    ''' <summary>
    ''' Equal keys compare as 0, so templates that differ only in other fields are treated as the
    ''' same position.
    ''' </summary>
    Public Overloads Function Compare(a As LineViewTemplate, b As LineViewTemplate) As Integer Implements IComparer(Of LineViewTemplate).Compare
        Return a.Key.CompareTo(b.Key)
    End Function

End Class
End Namespace
