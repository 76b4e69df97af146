' Keeps font templates for the view layer, plus label templates that point to a font by its key.
' FontViewTemplateList keeps its templates sorted by key, so Add, RemoveByKey, ExistsByKey and
' ItemByKey can find them by binary search with FontViewTemplateByKeyComparer. A built-in array of
' default templates is what Validate restores and what HideDefaultTemplates strips back out. A
' list-level dirty flag, set by the shadowing mutators, is combined with each item's own
' NeedsSaving to decide whether the collection needs saving. LabelViewTemplate holds a show flag,
' a selection flag that is not serialized, and a font key, which FixInvalidKeyReferences repairs
' against a FontViewTemplateList.
Imports System.Drawing
Imports System.Xml.Serialization
Imports SYMENIA.GlobalSettings

Namespace View

    <Serializable()>
    Public Class FontViewTemplateList
        Inherits List(Of FontViewTemplate)

        ''' <summary>
        ''' Built-in defaults, one per key, in no key order, so lookups here scan the array rather
        ''' than binary-search it. This is an instance field, so each list builds its own array and
        ''' Font objects. Every entry has an empty product array, and one entry is given only a key
        ''' and a name.
        ''' </summary>
        Private _defaultTemplates() As FontViewTemplate = {
            New FontViewTemplate(New SYMENIA_SOFTWARE() {}, &HBA, "SlopeTriangle", New Font("Arial", 9.75!), Color.Black, Color.White),
            New FontViewTemplate(New SYMENIA_SOFTWARE() {}, &HB9, "BoundaryName", New Font("Arial", 8.25!), Color.DarkBlue, Color.White),
            New FontViewTemplate(New SYMENIA_SOFTWARE() {}, &HB8, "LegendTitle", New Font("Arial", 10.0!, FontStyle.Bold), Color.Red, Color.Transparent),
            New FontViewTemplate(New SYMENIA_SOFTWARE() {}, &HB7, "LegendText", New Font("Arial", 8.0!), Color.Black, Color.Transparent),
            New FontViewTemplate(New SYMENIA_SOFTWARE() {}, &HB6, "BackAnalysis", New Font("Arial", 10.0!), Color.Red, Color.White),
            New FontViewTemplate(New SYMENIA_SOFTWARE() {}, &HB5, "ArtText", New Font("Arial", 12.0!), Color.Black, Color.White),
            New FontViewTemplate(New SYMENIA_SOFTWARE() {}, &HAE, "LayerNode", New Font("Arial", 8.0!, FontStyle.Italic), Color.Black, Color.White),
            New FontViewTemplate(New SYMENIA_SOFTWARE() {}, &HAD, "LayerHighlightNode", New Font("Arial", 8.0!, FontStyle.Italic), Color.Red, Color.White),
            New FontViewTemplate(New SYMENIA_SOFTWARE() {}, &HCD, "LayerElement", New Font("Arial", 8.0!, FontStyle.Italic), Color.Black, Color.LightGray),
            New FontViewTemplate(New SYMENIA_SOFTWARE() {}, &HAA, "ChartLabelText", New Font("Arial", 9.0!, FontStyle.Regular), Color.Black, Color.White),
            New FontViewTemplate(New SYMENIA_SOFTWARE() {}, &H8A, "ChartFootnoteText", New Font("Arial", 9.0!, FontStyle.Regular), Color.Black, Color.White),
            New FontViewTemplate(New SYMENIA_SOFTWARE() {}, &HA6, "ChartTitleText", New Font("Arial", 10.0!, FontStyle.Bold), Color.Black, Color.White),
            New FontViewTemplate(New SYMENIA_SOFTWARE() {}, &H7F, "ChartLegendTitle", New Font("Arial", 10.0!, FontStyle.Bold), Color.Red, Color.White),
            New FontViewTemplate(New SYMENIA_SOFTWARE() {}, &H8C, "ChartLegendText", New Font("Arial", 8.0!), Color.Black, Color.White),
            New FontViewTemplate(New SYMENIA_SOFTWARE() {}, &HA1, "XAxisLabelText", New Font("Arial", 9.0!, FontStyle.Italic), Color.Black, Color.White),
            New FontViewTemplate(New SYMENIA_SOFTWARE() {}, &H98, "YAxisLabelText", New Font("Arial", 9.0!, FontStyle.Italic), Color.Black, Color.White),
            New FontViewTemplate(New SYMENIA_SOFTWARE() {}, &H89, "ZAxisLabelText", New Font("Arial", 9.0!, FontStyle.Italic), Color.Black, Color.White),
            New FontViewTemplate(New SYMENIA_SOFTWARE() {}, &HA0, "XAxisTitleText", New Font("Arial", 12.0!, FontStyle.Regular), Color.Black, Color.White),
            New FontViewTemplate(New SYMENIA_SOFTWARE() {}, &H97, "YAxisTitleText", New Font("Arial", 12.0!, FontStyle.Regular), Color.Black, Color.White),
            New FontViewTemplate(New SYMENIA_SOFTWARE() {}, &H88, "ZAxisTitleText", New Font("Arial", 12.0!, FontStyle.Regular), Color.Black, Color.White),
            New FontViewTemplate(New SYMENIA_SOFTWARE() {}, &H87, "ChartXAxisLabelText", New Font("Arial", 9.0!, FontStyle.Italic), Color.Black, Color.White),
            New FontViewTemplate(New SYMENIA_SOFTWARE() {}, &H86, "ChartYAxisLabelText", New Font("Arial", 9.0!, FontStyle.Italic), Color.Black, Color.White),
            New FontViewTemplate(New SYMENIA_SOFTWARE() {}, &H85, "ChartZAxisLabelText", New Font("Arial", 9.0!, FontStyle.Italic), Color.Black, Color.White),
            New FontViewTemplate(New SYMENIA_SOFTWARE() {}, &H84, "ChartXAxisTitleText", New Font("Arial", 12.0!, FontStyle.Regular), Color.Black, Color.White),
            New FontViewTemplate(New SYMENIA_SOFTWARE() {}, &H83, "ChartYAxisTitleText", New Font("Arial", 12.0!, FontStyle.Regular), Color.Black, Color.White),
            New FontViewTemplate(New SYMENIA_SOFTWARE() {}, &H82, "ChartZAxisTitleText", New Font("Arial", 12.0!, FontStyle.Regular), Color.Black, Color.White),
            New FontViewTemplate(New SYMENIA_SOFTWARE() {}, &H190, "DefaultContourLabel"),
            New FontViewTemplate(New SYMENIA_SOFTWARE() {}, &H18F, "Slope Slice Text", New Font("Arial", 8.0!, FontStyle.Regular), Color.DarkBlue, Color.White),
            New FontViewTemplate(New SYMENIA_SOFTWARE() {}, &H18E, "External Load Text", New Font("Arial", 9.75!), Color.Black, Color.White)
        }
        ''' <summary>
        ''' Starts True, so a freshly built list reports NeedsSaving until MarkAsSaved is called.
        ''' </summary>
        Private _notSaved As Boolean = True

        ''' <summary>
        ''' Produces an empty list; the defaults are not added until Validate runs.
        ''' </summary>
        Public Sub New()
            'nothing
        End Sub

        ''' <summary>
        ''' Deep-copies through MemberCopy, so the entries are re-added in key order and duplicate
        ''' keys collapse to the last one copied.
        ''' </summary>
        Public Sub New(ByVal p As FontViewTemplateList)
            MemberCopy(p)
        End Sub

        ''' <summary>
        ''' Returns the array's own instance, not a copy, so changes made through it alter this
        ''' list's defaults. Returns Nothing for a key that has no default.
        ''' </summary>
        Public Function DefaultTemplates(ByVal key As Integer) As FontViewTemplate
            For Each fvt As FontViewTemplate In _defaultTemplates
                If key = fvt.Key Then
                    Return fvt
                End If
            Next
            Return Nothing
        End Function

        ' It is important to avoid having two fonts with the same key.
        Public Shadows Sub Add(ByVal item As FontViewTemplate)
            ' Use BinarySearch to find the right insertion point.
            ' If a match is found, then remove the old value.
            ' This is fast, O(logn), and well worth it to have a list 
            ' that always remains sorted.
            Dim index As Integer = BinarySearch(item, New FontViewTemplateByKeyComparer())
            ' Example: with keys [2,5,9], adding key 7 makes BinarySearch return -3; Not -3 is 2,
            ' so the item is inserted at index 2, giving [2,5,7,9]. Adding key 5 finds index 1,
            ' removes the old entry and inserts the new one at the same index.
            If index < 0 Then
                ' The BinarySearch result is a negative number which is the 
                ' bitwise complement of insertion index when no match found.
                index = Not index
            Else
                ' The item with the same matching key value is found.
                ' So, we remove the one that is already there before
                ' inserting the new one.
                MyBase.RemoveAt(index)
            End If
            ' Appending when the insertion point is past the end keeps the list in key order
            ' without calling Insert.
            If index = Count Then
                MyBase.Add(item)
            Else
                MyBase.Insert(index, item)
            End If
            _notSaved = True
        End Sub

        ''' <summary>
        ''' Goes through Add for every item, so the result stays sorted and a later item with the
        ''' same key replaces an earlier one.
        ''' </summary>
        Public Shadows Sub AddRange(ByVal collection As IEnumerable(Of FontViewTemplate))
            For Each item As FontViewTemplate In collection
                Add(item)
            Next
        End Sub

        ''' <summary>
        ''' Places the item exactly at index without checking key order. Callers must keep the keys
        ''' ordered, or call SortByKey, before using the binary-search methods again.
        ''' </summary>
        Public Shadows Sub Insert(ByVal index As Integer, ByVal item As FontViewTemplate)
            MyBase.Insert(index, item)
            _notSaved = True
        End Sub

        ''' <summary>
        ''' The flag is set before the removal, so the list is marked dirty even when the item was
        ''' not present.
        ''' </summary>
        Public Shadows Function Remove(ByVal item As FontViewTemplate) As Boolean
            _notSaved = True
            Return MyBase.Remove(item)
        End Function

        Public Function RemoveByKey(ByVal fontKey As Integer) As Boolean
            ' A throwaway probe carrying only the key, used because BinarySearch compares whole
            ' templates through the key comparer.
            Dim key As New FontViewTemplate(New SYMENIA_SOFTWARE() {}, fontKey)
            ' Assumes the list is sorted by key; otherwise BinarySearch may miss an existing key
            ' and return False.
            Dim index As Integer = BinarySearch(key, New FontViewTemplateByKeyComparer())
            If index < 0 Then
                index = Not index
                Return False
            Else
                ' Nothing else to do here. The BinarySearch method
                ' already told us that the item exists in this SortedList.
                ' So, invoke the RemoveAt method and return true.
                RemoveAt(index)
                Return True
            End If
        End Function

        Public Shadows Sub RemoveAt(ByVal index As Integer)
            MyBase.RemoveAt(index)
            _notSaved = True
        End Sub

        ''' <summary>
        ''' The setter replaces the entry in place without re-sorting, so assigning a template with
        ''' a different key can break the order the binary searches rely on.
        ''' </summary>
        Default Public Overloads Property Item(ByVal index As Integer) As FontViewTemplate
            Get
                Return MyBase.Item(index)
            End Get
            Set(ByVal value As FontViewTemplate)
                MyBase.Item(index) = value
                _notSaved = True
            End Set
        End Property

        ''' <summary>
        ''' Despite being a getter, this changes the list. If the key is missing, it inserts a copy
        ''' of the matching default, or a bare template with only that key, and returns that new
        ''' entry. Because the insert goes through the shadowed Insert, merely reading a missing key
        ''' makes NeedsSaving true.
        ''' </summary>
        Public ReadOnly Property ItemByKey(ByVal fontKey As Integer) As FontViewTemplate
            Get
                Dim key As FontViewTemplate = Nothing
                ' The loop does not stop at a match, so if the defaults held a key twice the last
                ' copy would win.
                For Each dft As FontViewTemplate In _defaultTemplates
                    If fontKey = dft.Key Then
                        key = New FontViewTemplate(dft)
                    End If
                Next
                If key Is Nothing Then
                    key = New FontViewTemplate(New SYMENIA_SOFTWARE() {}, fontKey)
                End If
                Dim index As Integer = BinarySearch(key, New FontViewTemplateByKeyComparer())
                If index < 0 Then
                    index = Not index
                    ' Note that insert is used, not the Add method defined above.
                    Me.Insert(index, key)
                End If
                ' The item with the matching key value is found at the specified index.
                Return MyBase.Item(index)
            End Get
        End Property

        ''' <summary>
        ''' Matching is an exact, case-sensitive comparison against the untrimmed argument. Order
        ''' follows the list's key order, so the first match is the one with the lowest key among
        ''' duplicates.
        ''' </summary>
        Public ReadOnly Property ItemByName(ByVal name As String) As FontViewTemplate
            Get
                ' Since the list can contain duplicate names, this 
                '   indexer will only return the first one found.
                For Each fvt As FontViewTemplate In Me
                    If fvt.Name = name Then
                        Return fvt
                    End If
                Next
                Return Nothing
            End Get
        End Property

        Public Shadows Sub Reverse()
            MyBase.Reverse()
            _notSaved = True
        End Sub

        Public Shadows Sub Reverse(ByVal index As Integer, ByVal count As Integer)
            MyBase.Reverse(index, count)
            _notSaved = True
        End Sub

        ''' <summary>
        ''' Sorting by anything other than key leaves ExistsByKey, RemoveByKey, ItemByKey and Add
        ''' working on an unsorted list until SortByKey is called.
        ''' </summary>
        Public Shadows Sub Sort()
            MyBase.Sort()
            _notSaved = True
        End Sub

        Public Shadows Sub Sort(ByVal comparer As IComparer(Of FontViewTemplate))
            MyBase.Sort(comparer)
            _notSaved = True
        End Sub

        Public Shadows Sub Sort(ByVal index As Integer, ByVal count As Integer, ByVal comparer As IComparer(Of FontViewTemplate))
            MyBase.Sort(index, count, comparer)
            _notSaved = True
        End Sub

        Public Shadows Sub Sort(ByVal comparison As Comparison(Of FontViewTemplate))
            MyBase.Sort(comparison)
            _notSaved = True
        End Sub

        ''' <summary>
        ''' Restores the order that the binary-search methods depend on; Validate calls this before
        ''' it checks keys.
        ''' </summary>
        Public Sub SortByKey()
            MyBase.Sort(New FontViewTemplateByKeyComparer())
            _notSaved = True
        End Sub

        ''' <summary>
        ''' If the list is not in key order the result is unreliable.
        ''' </summary>
        Public Function ExistsByKey(ByVal fontKey As Integer) As Boolean
            ' Make sure the list is sorted by key before calling this function.
            Dim index As Integer = BinarySearch(New FontViewTemplate(New SYMENIA_SOFTWARE() {}, fontKey), New FontViewTemplateByKeyComparer())
            Return (index >= 0)
        End Function

        Public Function ExistsByName(ByVal name As String) As Boolean
            ' Only the argument is trimmed, so " Title " matches a stored "Title", but a stored
            ' name with spaces never matches.
            Dim fname As String = name.Trim
            For Each fvt As FontViewTemplate In Me
                If fvt.Name = fname Then
                    Return True
                End If
            Next
            Return False
        End Function

        ''' <summary>
        ''' Example with baseName "Label" and tag "_": names "Label" and "Label_2" give a highest
        ''' index of 2, so the result is "Label_3". If only "Label" exists the result is "Label_1".
        ''' If neither the base name nor any numbered name exists, "Label" is returned unchanged.
        ''' </summary>
        Public Function GetUniqueName(ByVal baseName As String, ByVal tag As String) As String
            Dim highestIndexSoFar As Integer = Integer.MinValue
            Return GetUniqueName(baseName, tag, highestIndexSoFar)
        End Function

        ''' <summary>
        ''' Integer.MinValue marks that nothing matched. A plain baseName counts as index 0, and any
        ''' name of the form prefix followed by a parsable integer counts as that integer.
        ''' </summary>
        Private Function GetUniqueName(ByVal baseName As String, ByVal tag As String, ByRef highestIndexSoFar As Integer) As String
            For Each sft As FontViewTemplate In Me
                Dim index As Integer = 0
                Dim prefix As String = baseName & tag
                If sft.Name = baseName Then
                    highestIndexSoFar = Math.Max(highestIndexSoFar, 0)
                ElseIf sft.Name IsNot Nothing AndAlso sft.Name.StartsWith(prefix) AndAlso Integer.TryParse(sft.Name.Substring(prefix.Length), index) Then
                    highestIndexSoFar = Math.Max(highestIndexSoFar, index)
                End If
            Next
            If highestIndexSoFar = Integer.MinValue Then
                Return baseName
            Else
                Return String.Format("{0}{1}{2}", baseName, tag, (highestIndexSoFar + 1).ToString())
            End If
        End Function

        ''' <summary>
        ''' Removes every entry that still equals its built-in default under FontViewTemplate's =
        ''' operator, so only customised defaults stay. AndAlso matters here: calling ItemByKey on a
        ''' missing key would insert that key instead of just testing it.
        ''' </summary>
        Public Sub HideDefaultTemplates()
            For Each fvt As FontViewTemplate In _defaultTemplates
                If ExistsByKey(fvt.Key) AndAlso
                    ItemByKey(fvt.Key) = fvt Then

                    RemoveByKey(fvt.Key)
                End If
            Next
        End Sub

        ''' <summary>
        ''' Walks backwards so that removing an entry does not shift the indices still to be
        ''' visited; the same pattern is used in HideCustomTemplates and Validate.
        ''' </summary>
        Public Sub HideReportTemplates()
            For i As Integer = Count - 1 To 0 Step -1
                If Me(i).IsKeyReport() Then
                    RemoveAt(i)
                End If
            Next
        End Sub

        Public Sub HideCustomTemplates()
            For i As Integer = Count - 1 To 0 Step -1
                If Me(i).IsKeyCustom() Then
                    RemoveAt(i)
                End If
            Next
        End Sub

        ''' <summary>
        ''' The list needs saving if any single template does, or if its own membership or order
        ''' changed.
        ''' </summary>
        Public Overridable Function NeedsSaving() As Boolean
            For Each fvwt As FontViewTemplate In Me
                If fvwt.NeedsSaving() Then
                    Return True
                End If
            Next
            Return _notSaved
        End Function

        ''' <summary>
        ''' Clears both the per-item flags and the list flag, so NeedsSaving returns False until the
        ''' next change.
        ''' </summary>
        Public Overridable Sub MarkAsSaved()
            For Each fvwt As FontViewTemplate In Me
                fvwt.MarkAsSaved()
            Next
            _notSaved = False
        End Sub

        ' There is a unintensional link between the new list and old list.
        ' It looks like the ValueTypes in the old list are being transfered 
        ' to the new list as references.
        Public Overridable Sub MemberCopy(ByVal obj As Object)
            ' Copying onto itself is skipped, because Clear would otherwise empty the source
            ' before it is read. A non-list argument throws InvalidCastException from DirectCast.
            If Not ReferenceEquals(Me, obj) Then
                Dim fvtl As FontViewTemplateList = DirectCast(obj, FontViewTemplateList)
                Clear()
                _notSaved = True
                For Each fvwt As FontViewTemplate In fvtl
                    ' Each entry is rebuilt with the copy constructor and re-added through Add, so
                    ' the copy comes out key-sorted and de-duplicated.
                    Add(New FontViewTemplate(fvwt))
                Next
            End If
        End Sub

        ''' <summary>
        ''' Normalises the list in four passes: drop report templates left at default settings and
        ''' custom templates with no name; sort by key and drop duplicate keys; restore missing
        ''' defaults and blank default names; then validate each item.
        ''' </summary>
        Public Sub Validate()
            Dim showReportFonts As New Dictionary(Of Integer, Integer)
            For i As Integer = Count - 1 To 0 Step -1
                ' The plain And evaluates both operands, so IsNullOrEmpty runs even for keys that
                ' are not custom. That is harmless here, since it only reads the name.
                If (Me(i).IsKeyReport AndAlso Me(i).HasDefaultSettings) OrElse (Me(i).IsKeyCustom And String.IsNullOrEmpty(Me(i).Name)) Then
                    ' The dictionary only records which keys were dropped in this pass; the counts
                    ' themselves are never read afterwards.
                    If showReportFonts.ContainsKey(Me(i).Key) Then
                        showReportFonts.Item(Me(i).Key) += 1
                    Else
                        showReportFonts.Add(Me(i).Key, 1)
                    End If
                    RemoveAt(i)
                End If
            Next
            ' Sorting brings equal keys next to each other, and the passes after this one rely on
            ' that order for ExistsByKey.
            SortByKey()
            For i As Integer = Count - 1 To 1 Step -1
                ' Of two adjacent equal keys the later one is removed. List.Sort is not stable, so
                ' which of the original duplicates survives is not determined by their earlier
                ' order.
                If Me(i).Key = Me(i - 1).Key Then
                    RemoveAt(i)
                End If
            Next
            For Each fvt As FontViewTemplate In _defaultTemplates
                If Not ExistsByKey(fvt.Key) Then
                    ' Defaults that are not relevant for the current product are left out rather
                    ' than restored.
                    If fvt.RelevantForProduct Then
                        Add(New FontViewTemplate(fvt))
                        ' A default whose key was dropped in the first pass is re-added and then
                        ' reset through ApplyDefaultSettings, which marks it for saving.
                        If showReportFonts.ContainsKey(fvt.Key) Then
                            ItemByKey(fvt.Key).ApplyDefaultSettings()
                        End If
                    End If
                ElseIf ItemByKey(fvt.Key).Name = "" Then
                    ItemByKey(fvt.Key).Name = fvt.Name
                End If
            Next
            ' Make sure each template in the primary list is valid.
            For Each fvt As FontViewTemplate In Me
                fvt.Validate()
            Next
        End Sub

    End Class

    <Serializable()>
    Public Class LabelViewTemplate
        Inherits TemplateBase

        ''' <summary>
        ''' Defaults to shown.
        ''' </summary>
        Private _show As Boolean = True
        ''' <summary>
        ''' UI state only: it is left out of XML by XmlIgnore and changing it does not mark the
        ''' template as needing saving, yet it still counts in = and HasDefaultSettings.
        ''' </summary>
        Private _selected As Boolean = False
        ''' <summary>
        ''' Matches the key of the "ArtText" entry in FontViewTemplateList's default array.
        ''' </summary>
        Private _fontKey As Integer = &HB5 ' key for artText

        Public Sub New()
            MyBase.New()
        End Sub

        Public Sub New(ByVal product() As SYMENIA_SOFTWARE, ByVal labelKey As Integer)
            MyBase.New(product, labelKey)
        End Sub

        Public Sub New(ByVal product() As SYMENIA_SOFTWARE, ByVal labelKey As Integer, ByVal name As String)
            MyBase.New(product, labelKey, name)
        End Sub

        Public Sub New(ByVal product() As SYMENIA_SOFTWARE, ByVal labelKey As Integer, ByVal name As String, ByVal fontKey As Integer)
            MyBase.New(product, labelKey, name)
            _fontKey = fontKey
        End Sub

        Public Sub New(ByVal product() As SYMENIA_SOFTWARE, ByVal labelKey As Integer, ByVal name As String, ByVal show As Boolean, ByVal fontKey As Integer)
            MyBase.New(product, labelKey, name)
            _show = show
            _fontKey = fontKey
        End Sub

        ''' <summary>
        ''' The copy constructors copy every field through MemberCopy; the next two then override
        ''' the key, and the name too.
        ''' </summary>
        Public Sub New(ByVal s As LabelViewTemplate)
            MemberCopy(s)
        End Sub

        Public Sub New(ByVal labelKey As Integer, ByVal s As LabelViewTemplate)
            MemberCopy(s)
            Key = labelKey
        End Sub

        Public Sub New(ByVal labelKey As Integer, ByVal name As String, ByVal s As LabelViewTemplate)
            MemberCopy(s)
            Key = labelKey
            Me.Name = name
        End Sub

        ''' <summary>
        ''' Example: name "Axis", key 5, shown, font key 7 gives the text "Axis" 5, True 7, with the
        ''' name in quotes.
        ''' </summary>
        Public Overrides Function ToString() As String
            Return String.Format("""{0}"" {1}, {2} {3}", Name, Key, _show.ToString, _fontKey.ToString)
        End Function

        ''' <summary>
        ''' The setter marks the template as needing saving only when the value actually changes.
        ''' </summary>
        Public Property Show As Boolean
            Get
                Return _show
            End Get
            Set(ByVal value As Boolean)
                If _show <> value Then
                    _show = value
                    MarkAsNeedingSaving()
                End If
            End Set
        End Property

        <XmlIgnore()>
        Public Property Selected As Boolean
            Get
                Return _selected
            End Get
            Set(ByVal value As Boolean)
                If _selected <> value Then
                    _selected = value
                End If
            End Set
        End Property

        Public Property FontKey As Integer
            Get
                Return _fontKey
            End Get
            Set(ByVal value As Integer)
                If _fontKey <> value Then
                    _fontKey = value
                    MarkAsNeedingSaving()
                End If
            End Set
        End Property

        ''' <summary>
        ''' True only when the template is shown, not selected and uses the same font key that
        ''' ApplyDefaultSettings writes.
        ''' </summary>
        Public Function HasDefaultSettings() As Boolean
            If _show AndAlso Not _selected AndAlso _fontKey = &HB5 Then
                Return True
            Else
                Return False
            End If
        End Function

        ''' <summary>
        ''' Fields are written directly, then the template is marked as needing saving.
        ''' </summary>
        Public Sub ApplyDefaultSettings()
            _show = True
            _selected = False
            _fontKey = &HB5
            MarkAsNeedingSaving()
        End Sub

        ''' <summary>
        ''' The base templates are compared first through TemplateBase's operator, then show,
        ''' selection and font key, so two otherwise identical templates that differ only in
        ''' selection are unequal.
        ''' </summary>
        Public Shared Operator =(ByVal l As LabelViewTemplate, ByVal r As LabelViewTemplate) As Boolean
            If DirectCast(l, TemplateBase) <> DirectCast(r, TemplateBase) Then
                Return False
            ElseIf l._show <> r._show Then
                Return False
            ElseIf l._selected <> r._selected Then
                Return False
            ElseIf l._fontKey <> r._fontKey Then
                Return False
            Else
                Return True
            End If
        End Operator

        Public Shared Operator <>(ByVal val1 As LabelViewTemplate, ByVal val2 As LabelViewTemplate) As Boolean
            Return Not (val1 = val2)
        End Operator

        ''' <summary>
        ''' The base members are copied before the label fields. Self-copy is skipped, and any
        ''' argument that is not a LabelViewTemplate throws InvalidCastException.
        ''' </summary>
        Public Overrides Sub MemberCopy(ByVal obj As Object)
            If Not ReferenceEquals(Me, obj) Then
                MyBase.MemberCopy(obj)
                Dim o As LabelViewTemplate = DirectCast(obj, LabelViewTemplate)
                _show = o._show
                _selected = o._selected
                _fontKey = o._fontKey
            End If
        End Sub

        ''' <summary>
        ''' Needs allFontViewTemplates to be in key order for ExistsByKey. A broken key falls back
        ''' first to the default template's font key, or to the "ArtText" key when there is none,
        ''' and then to the first entry in the list. An empty list makes Item(0) throw. The field is
        ''' written directly, so the repair does not mark the template as needing saving.
        ''' </summary>
        Public Sub FixInvalidKeyReferences(ByVal allFontViewTemplates As FontViewTemplateList, ByVal defaultTemplate As LabelViewTemplate)
            If Not allFontViewTemplates.ExistsByKey(_fontKey) Then
                If defaultTemplate Is Nothing Then
                    _fontKey = &HB5 ' default is art text
                Else
                    _fontKey = defaultTemplate.FontKey
                End If
                If Not allFontViewTemplates.ExistsByKey(_fontKey) Then
                    _fontKey = allFontViewTemplates.Item(0).Key
                End If
            End If
        End Sub

        ''' <summary>
        ''' Does nothing here; it is an overridable hook for derived templates.
        ''' </summary>
        Public Overridable Sub Validate()
        End Sub

    End Class

    Public Class LabelViewTemplateByKeyComparer
        Implements IComparer, IComparer(Of LabelViewTemplate)

        ''' <summary>
        ''' The non-generic overload casts both arguments and delegates to the typed overload below.
        ''' </summary>
        Public Function Compare(ByVal a As Object, ByVal b As Object) As Integer Implements IComparer.Compare
            Dim flua As LabelViewTemplate = DirectCast(a, LabelViewTemplate)
            Dim flub As LabelViewTemplate = DirectCast(b, LabelViewTemplate)
            Return Compare(flua, flub)
        End Function

        ''' <summary>
        ''' Orders templates by ascending Key.
        ''' </summary>
        Public Function Compare(ByVal a As LabelViewTemplate, ByVal b As LabelViewTemplate) As Integer Implements IComparer(Of LabelViewTemplate).Compare
            Return a.Key.CompareTo(b.Key)
        End Function

    End Class

End Namespace
