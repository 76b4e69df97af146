' Keeps user arrowhead display templates, each pairing a TemplateBase identity (key, name,
' products) with a deep-copied CADDEF.ARROWHEAD, in a list kept sorted by key. Lookups and inserts
' rely on BinarySearch with ArrowHeadViewTemplateByKeyComparer, so that order must hold before any
' keyed call. Every change to the list sets _notSaved, and NeedsSaving also asks each template.
' Validate tidies a loaded list: it drops report templates that keep default settings and custom
' templates with an empty name, removes duplicate keys, restores missing built-in defaults, and
' then validates each template.
Imports SYMENIA.SVSCAD

Namespace View
    ''' <summary>
    '''  Holds information for a user-specified view template
    ''' </summary>
    <Serializable()> Public Class ArrowHeadViewTemplate
        Inherits TemplateBase

        ''' <summary>
        ''' Starts as a default-constructed arrowhead, so HasDefaultSettings is true for templates
        ''' built without an explicit arrowhead.
        ''' </summary>
        Private _arrowHead As New CADDEF.ARROWHEAD

        Public Sub New()
        End Sub

        Public Sub New(product() As GlobalSettings.SYMENIA_SOFTWARE, arrowHeadKey As Integer)
            MyBase.New(product, arrowHeadKey)
        End Sub

        Public Sub New(product() As GlobalSettings.SYMENIA_SOFTWARE, arrowHeadKey As Integer, name As String)
            MyBase.New(product, arrowHeadKey, name)
        End Sub
        Public Sub New(product() As GlobalSettings.SYMENIA_SOFTWARE, arrowHeadKey As Integer, name As String, arrowHead As CADDEF.ARROWHEAD)
            MyBase.New(product, arrowHeadKey, name)
            ' Stores a copy made by the ARROWHEAD copy constructor, so later edits to the caller's
            ' instance do not reach this template.
            Me._arrowHead = New CADDEF.ARROWHEAD(arrowHead)
        End Sub

        ''' <summary>
        ''' Copy constructor: MemberCopy copies the base members and a new copy of the source's
        ''' arrowhead.
        ''' </summary>
        Public Sub New(s As ArrowHeadViewTemplate)
            MemberCopy(s)
        End Sub
        ''' <summary>
        ''' Copies everything from s, then replaces only the key.
        ''' </summary>
        Public Sub New(arrowHeadKey As Integer, s As ArrowHeadViewTemplate)
            MemberCopy(s)
            Key = arrowHeadKey
        End Sub

        ''' <summary>
        ''' Copies everything from s, then replaces both the key and the name.
        ''' </summary>
        Public Sub New(arrowHeadKey As Integer, name As String, s As ArrowHeadViewTemplate)
            MemberCopy(s)
            Key = arrowHeadKey
            Me.Name = name
        End Sub
        Public Overrides Function ToString() As String
            Return $"""{Name}"" {Key}, {_arrowHead.ToString()}"
        End Function

        Public Property ArrowHead() As CADDEF.ARROWHEAD
            Get
                Return _arrowHead
            End Get
            Set(value As CADDEF.ARROWHEAD)
                ' The setter stores the given value directly, unlike the constructors, which copy
                ' it; it also marks the template dirty.
                _arrowHead = value
                MarkAsNeedingSaving()
            End Set
        End Property

        ''' <summary>
        ''' Compares six arrowhead fields with a freshly constructed ARROWHEAD; these are the same
        ''' six fields the = operator checks.
        ''' </summary>
        Public Function HasDefaultSettings() As Boolean
            Dim defaultArrowHead As New CADDEF.ARROWHEAD
            Return _arrowHead.HeadSize.Scaling = defaultArrowHead.HeadSize.Scaling AndAlso
                   _arrowHead.HeadSize.Size = defaultArrowHead.HeadSize.Size AndAlso
                   _arrowHead.HeadWidth = defaultArrowHead.HeadWidth AndAlso
                   _arrowHead.HeadCenter = defaultArrowHead.HeadCenter AndAlso
                   _arrowHead.Head3D = defaultArrowHead.Head3D AndAlso
                   _arrowHead.HeadDoubleEnded = defaultArrowHead.HeadDoubleEnded
        End Function

        ''' <summary>
        ''' Overwrites those six fields with a fresh ARROWHEAD's values and marks the template
        ''' dirty. Validate uses it to reset a restored default whose report-key entry it had
        ''' removed.
        ''' </summary>
        Public Sub ApplyDefaultSettings()
            Dim defaultArrowHead As New CADDEF.ARROWHEAD
            _arrowHead.HeadSize.Scaling = defaultArrowHead.HeadSize.Scaling
            _arrowHead.HeadSize.Size = defaultArrowHead.HeadSize.Size
            _arrowHead.HeadWidth = defaultArrowHead.HeadWidth
            _arrowHead.HeadCenter = defaultArrowHead.HeadCenter
            _arrowHead.Head3D = defaultArrowHead.Head3D
            _arrowHead.HeadDoubleEnded = defaultArrowHead.HeadDoubleEnded
            MarkAsNeedingSaving()
        End Sub

        Public Shared Operator =(l As ArrowHeadViewTemplate, r As ArrowHeadViewTemplate) As Boolean
            ' The casts make this call the TemplateBase inequality operator, so base members are
            ' compared first; arrowhead fields are checked only if they match.
            If CType(l, TemplateBase) <> CType(r, TemplateBase) Then Return False

            If l._arrowHead.Head3D <> r._arrowHead.Head3D Then Return False
            If l._arrowHead.HeadCenter <> r._arrowHead.HeadCenter Then Return False
            If l._arrowHead.HeadSize.Scaling <> r._arrowHead.HeadSize.Scaling Then Return False
            If l._arrowHead.HeadSize.Size <> r._arrowHead.HeadSize.Size Then Return False
            If l._arrowHead.HeadWidth <> r._arrowHead.HeadWidth Then Return False
            If l._arrowHead.HeadDoubleEnded <> r._arrowHead.HeadDoubleEnded Then Return False
            Return True
        End Operator

        Public Shared Operator <>(val1 As ArrowHeadViewTemplate, val2 As ArrowHeadViewTemplate) As Boolean
            Return Not (val1 = val2)
        End Operator

        ''' <summary>
        ''' Skips self-copy. Otherwise the base copies its members, and the arrowhead is copied
        ''' rather than shared. obj must be an ArrowHeadViewTemplate or DirectCast throws.
        ''' </summary>
        Public Overrides Sub MemberCopy(obj As Object)
            If Not ReferenceEquals(Me, obj) Then
                MyBase.MemberCopy(obj)
                Dim s As ArrowHeadViewTemplate = DirectCast(obj, ArrowHeadViewTemplate)
                _arrowHead = New CADDEF.ARROWHEAD(s._arrowHead)
            End If
        End Sub

        ''' <summary>
        ''' Has no body here; ArrowHeadViewTemplateList.Validate calls it on each template that
        ''' remains.
        ''' </summary>
        Public Overridable Sub Validate()
        End Sub
    End Class

    ''' <summary>
    ''' IComparer for sorting the ArrowHeadViewList by key
    ''' </summary>
    ''' <remarks>The ArrowHeadViewTemplate list must be sorted by this comparer object for BinarySearch to function properly.</remarks>
    Public Class ArrowHeadViewTemplateByKeyComparer
        Implements IComparer
        Implements IComparer(Of ArrowHeadViewTemplate)

        ''' <summary>
        ''' Compares two ArrowHeadView items by their keys
        ''' </summary>
        ''' <param name="a">Left operand</param>
        ''' <param name="b">right operand</param>
        Public Overloads Function Compare(a As Object, b As Object) As Integer Implements IComparer.Compare
            Dim lhs As ArrowHeadViewTemplate = DirectCast(a, ArrowHeadViewTemplate)
            Dim rhs As ArrowHeadViewTemplate = DirectCast(b, ArrowHeadViewTemplate)
            Return Compare(lhs, rhs)
        End Function

        Public Overloads Function Compare(a As ArrowHeadViewTemplate, b As ArrowHeadViewTemplate) As Integer Implements IComparer(Of ArrowHeadViewTemplate).Compare
            ' Orders by Key alone, so templates with equal keys compare as 0 whatever their names
            ' or settings.
            Return a.Key.CompareTo(b.Key)
        End Function
    End Class

    ''' <summary>
    ''' List of ArrowHeadView items
    ''' </summary>
    <Serializable()> Public Class ArrowHeadViewTemplateList
        Inherits List(Of ArrowHeadViewTemplate)

        ''' <summary>
        ''' Built-in templates with an empty product array. ItemByKey seeds missing entries from
        ''' them, HideDefaultTemplates removes unchanged ones, and Validate restores missing ones.
        ''' The template with key 180 has no arrowhead argument, so it keeps default settings.
        ''' </summary>
        Private _defaultTemplates() As ArrowHeadViewTemplate = {
            New ArrowHeadViewTemplate(New GlobalSettings.SYMENIA_SOFTWARE() {}, 188, "ArtWorkArrowHead", New CADDEF.ARROWHEAD(New CADDEF.OBJECTSIZE(CADDEF.OBJECTSCALING.SCREENUNITS, 20), 0.33, 1.0, False, False)),
            New ArrowHeadViewTemplate(New GlobalSettings.SYMENIA_SOFTWARE() {}, 112, "ExternalLoadsArrowHead", New CADDEF.ARROWHEAD(New CADDEF.OBJECTSIZE(CADDEF.OBJECTSCALING.SCREENUNITS, 28), 0.33, 1.0, True, False)),
            New ArrowHeadViewTemplate(New GlobalSettings.SYMENIA_SOFTWARE() {}, 162, "AxisArrowHead", New CADDEF.ARROWHEAD(New CADDEF.OBJECTSIZE(CADDEF.OBJECTSCALING.PERCENTAGE, 40), 0.5333333333333333, 1.0, True, False)),
            New ArrowHeadViewTemplate(New GlobalSettings.SYMENIA_SOFTWARE() {}, 180, "LayerVector"),
            New ArrowHeadViewTemplate(New GlobalSettings.SYMENIA_SOFTWARE() {}, 113, "FluxSectionArrowHead", New CADDEF.ARROWHEAD(New CADDEF.OBJECTSIZE(CADDEF.OBJECTSCALING.SCREENUNITS, 20), 0.66, 1.0, False, False))
        }

        ''' <summary>
        ''' Starts True, so a new or copied list reports NeedsSaving until MarkAsSaved is called.
        ''' </summary>
        Private _notSaved As Boolean = True

        Public Sub New()
        End Sub

        Public Sub New(l As ArrowHeadViewTemplateList)
            MemberCopy(l)
        End Sub

        ''' <summary>
        ''' Adds an item to the list in its sorting place.
        ''' </summary>
        Public Shadows Sub Add(item As ArrowHeadViewTemplate)
            ' A negative result is the bitwise complement of the insertion point. For example, -3
            ' Xor -1 gives 2. A non-negative result means the key is already present; that entry
            ' is removed and the new item takes its slot, so keys stay unique.
            Dim index As Integer = BinarySearch(item, New ArrowHeadViewTemplateByKeyComparer)
            If index < 0 Then
                index = index Xor &HFFFFFFFF
            Else
                MyBase.RemoveAt(index)
            End If
            If index = Me.Count Then
                MyBase.Add(item)
            Else
                MyBase.Insert(index, item)
            End If
            _notSaved = True
        End Sub

        ''' <summary>
        ''' Add a collection of items to the list in its sorting place.
        ''' </summary>
        Public Overloads Sub AddRange(collection As IEnumerable(Of ArrowHeadViewTemplate))
            ' Each item goes through the sorted Add, so a later item with a duplicate key replaces
            ' an earlier one.
            For Each item As ArrowHeadViewTemplate In collection
                Add(item)
            Next
        End Sub

        ''' <summary>
        ''' Inserts at the caller's index without a key check, so callers must choose an index that
        ''' keeps the key order BinarySearch needs.
        ''' </summary>
        Public Overloads Sub Insert(index As Integer, item As ArrowHeadViewTemplate)
            MyBase.Insert(index, item)
            _notSaved = True
        End Sub

        Public Overloads Function Remove(item As ArrowHeadViewTemplate) As Boolean
            _notSaved = True
            Return MyBase.Remove(item)
        End Function

        Public Function RemoveByKey(arrowHeadKey As Integer) As Boolean

            ' A probe carrying only the key is enough, because the comparer looks at Key alone.
            Dim k As New ArrowHeadViewTemplate(New GlobalSettings.SYMENIA_SOFTWARE() {}, arrowHeadKey)

            Dim index As Integer = BinarySearch(k, New ArrowHeadViewTemplateByKeyComparer())
            If index < 0 Then
                index = index Xor &HFFFFFFFF
                Return False
            Else
                ' Uses this class's RemoveAt, so the list is marked dirty; no flag is set when
                ' nothing is removed.
                RemoveAt(index)
                Return True
            End If

        End Function

        Public Overloads Sub RemoveAt(index As Integer)
            MyBase.RemoveAt(index)
            _notSaved = True
        End Sub

        Public Default Overloads Property Item(index As Integer) As ArrowHeadViewTemplate
            Get
                Return MyBase.Item(index)
            End Get
            Set(value As ArrowHeadViewTemplate)
                MyBase.Item(index) = (value)
                _notSaved = True
            End Set
        End Property


        ''' <summary>
        ''' Despite being a read-only property, it inserts a template when the key is missing. It
        ''' uses a copy of the matching built-in default, or else a blank template with that key, so
        ''' reading can make the list need saving. Callers that must not add entries check
        ''' ExistsByKey first.
        ''' </summary>
        Public ReadOnly Property ItemByKey(arrowHeadKey As Integer) As ArrowHeadViewTemplate
            Get
                Dim key As ArrowHeadViewTemplate = Nothing
                ' The loop has no early exit; if two defaults shared a key, the last one would be
                ' used.
                For Each defaultTemplate As ArrowHeadViewTemplate In _defaultTemplates
                    If arrowHeadKey = defaultTemplate.Key Then
                        key = New ArrowHeadViewTemplate(defaultTemplate)
                    End If
                Next
                If key Is Nothing Then key = New ArrowHeadViewTemplate(New GlobalSettings.SYMENIA_SOFTWARE() {}, arrowHeadKey)

                Dim index As Integer = BinarySearch(key, New ArrowHeadViewTemplateByKeyComparer())
                If index < 0 Then
                    index = index Xor &HFFFFFFFF
                    Insert(index, key)
                End If

                Return MyBase.Item(index)
            End Get
        End Property

        Public ReadOnly Property ItemByName(name As String) As ArrowHeadViewTemplate
            Get
                ' Linear scan with an exact, untrimmed name match; returns the first match, or
                ' Nothing if there is none.
                For Each item As ArrowHeadViewTemplate In Me
                    If item.Name = name Then Return item
                Next
                Return Nothing
            End Get
        End Property

        Public Overloads Sub Reverse()
            ' Reverse and every Sort except SortByKey can break key order; call SortByKey
            ' afterwards before using Add, RemoveByKey, ItemByKey or ExistsByKey.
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

        Public Overloads Sub Sort(comparer As IComparer(Of ArrowHeadViewTemplate))
            MyBase.Sort(comparer)
            _notSaved = True
        End Sub

        Public Overloads Sub Sort(index As Integer, count As Integer, comparer As IComparer(Of ArrowHeadViewTemplate))
            MyBase.Sort(index, count, comparer)
            _notSaved = True
        End Sub

        Public Overloads Sub Sort(comparison As Comparison(Of ArrowHeadViewTemplate))
            MyBase.Sort(comparison)
            _notSaved = True
        End Sub

        ''' <summary>
        ''' Sorts the arrowHeadView list by the ArrowHeadView key
        ''' </summary>
        Public Overloads Sub SortByKey()
            MyBase.Sort(New ArrowHeadViewTemplateByKeyComparer())
            _notSaved = True
        End Sub

        ''' <summary>
        ''' Checks if an ArrowHeadView with the specified key exists
        ''' </summary>
        ''' <param name="arrowHeadKey">The key</param>
        ''' <returns>boolean</returns>
        Public Function ExistsByKey(arrowHeadKey As Integer) As Boolean
            Dim tmpView As New ArrowHeadViewTemplate(New GlobalSettings.SYMENIA_SOFTWARE() {}, arrowHeadKey)
            Return BinarySearch(tmpView, New ArrowHeadViewTemplateByKeyComparer()) >= 0
        End Function

        Public Function ExistsByName(name As String) As Boolean
            ' Only the argument is trimmed; stored names are compared exactly as they are.
            Dim name1 As String = name.Trim
            For Each v As ArrowHeadViewTemplate In Me
                If v.Name = name1 Then Return True
            Next
            Return False
        End Function

        ''' <summary>
        ''' Starting at Integer.MinValue marks that no related name has been seen yet.
        ''' </summary>
        Public Function GetUniqueName(baseName As String, tag As String) As String
            Dim highestIndexSoFar As Integer = Integer.MinValue
            Return GetUniqueName(baseName, tag, highestIndexSoFar)
        End Function

        ''' <summary>
        ''' An exact baseName match counts as index 0, and a name of baseName followed by tag and an
        ''' integer counts as that integer. With base "Arrow" and tag "_": the names "Arrow" and
        ''' "Arrow_3" give "Arrow_4"; "Arrow" alone gives "Arrow_1"; no related names give "Arrow".
        ''' </summary>
        Private Function GetUniqueName(baseName As String, tag As String, ByRef highestIndexSoFar As Integer) As String
            For Each arrowheadview As ArrowHeadViewTemplate In Me
                Dim nameIndex As Integer = 0
                Dim uniqueName As String = baseName & tag
                If arrowheadview.Name = baseName Then
                    highestIndexSoFar = Math.Max(highestIndexSoFar, 0)
                ElseIf arrowheadview.Name IsNot Nothing AndAlso arrowheadview.Name.StartsWith(uniqueName) AndAlso Integer.TryParse(arrowheadview.Name.Substring(uniqueName.Length), nameIndex) Then
                    highestIndexSoFar = Math.Max(highestIndexSoFar, nameIndex)
                End If
            Next

            If highestIndexSoFar = Integer.MinValue Then
                Return baseName
            Else
                Return $"{baseName}{tag}{(highestIndexSoFar + 1).ToString()}"
            End If
        End Function

        Public Sub HideDefaultTemplates()
            For Each d As ArrowHeadViewTemplate In _defaultTemplates
                '  Hides template only if not changed to non-default
                If (ExistsByKey(d.Key) AndAlso ItemByKey(d.Key) = d) Then
                    RemoveByKey(d.Key)
                End If
            Next
        End Sub

        Public Sub HideReportTemplates()
            ' Iterates backwards so RemoveAt does not shift the indexes still to be visited.
            For index As Integer = Count - 1 To 0 Step -1
                If Me(index).IsKeyReport Then RemoveAt(index)
            Next
        End Sub


        Public Sub HideCustomTemplates()
            ' Iterates backwards for the same reason as HideReportTemplates.
            For index As Integer = Count - 1 To 0 Step -1
                If Me(index).IsKeyCustom Then RemoveAt(index)
            Next
        End Sub

        ''' <summary>
        ''' The list needs saving if any template reports NeedsSaving or the list itself changed
        ''' since the last MarkAsSaved.
        ''' </summary>
        Public Overridable Function NeedsSaving() As Boolean
            For Each template As ArrowHeadViewTemplate In Me
                If template.NeedsSaving Then Return True
            Next
            Return _notSaved
        End Function

        ''' <summary>
        ''' Clears the flag on every template as well as on the list, so NeedsSaving returns False
        ''' until the next change.
        ''' </summary>
        Public Overridable Overloads Sub MarkAsSaved()
            For Each template As ArrowHeadViewTemplate In Me
                template.MarkAsSaved()
            Next
            _notSaved = False
        End Sub

        ''' <summary>
        ''' Copies member-by-member from the source to this new list of ArrowHeadViewTemplates.
        ''' </summary>
        ''' <param name="obj">Source list of ArrowHeadViewTemplates</param>
        Public Overridable Overloads Sub MemberCopy(obj As Object)
            If Not ReferenceEquals(Me, obj) Then
                Dim source As ArrowHeadViewTemplateList = DirectCast(obj, ArrowHeadViewTemplateList)
                ' Each copied template goes through Add, so the result is sorted by key and a
                ' later duplicate key replaces an earlier one.
                Clear()
                _notSaved = True
                For Each template In source
                    Add(New ArrowHeadViewTemplate(template))
                Next
            End If
        End Sub

        ''' <summary>
        ''' Validates all arrowHeadView templates in the list.
        ''' </summary>
        Public Sub Validate()
            ' Records which keys the first pass removed. Only presence is checked later; the
            ' counts are not used.
            Dim iReportTemplates As New Dictionary(Of Integer, Integer)

            ' Backwards iteration keeps indexes valid while removing.
            For index As Integer = Count - 1 To 0 Step -1
                If ((Me(index).IsKeyReport AndAlso Me(index).HasDefaultSettings()) _
                  OrElse (Me(index).IsKeyCustom And String.IsNullOrEmpty(Me(index).Name))) Then
                    'remove templates for elements or custom templates with empty name if they have the key of the report templates or have no user-defined settings
                    If iReportTemplates.ContainsKey(Me(index).Key) Then
                        iReportTemplates(Me(index).Key) += 1
                    Else
                        iReportTemplates.Add(Me(index).Key, 1)
                    End If
                    RemoveAt(index)
                End If
            Next

            ' Makes sure only one arrowhead template exists for each key
            SortByKey()
            ' After sorting, duplicates sit next to each other, and removing the later one in each
            ' pair leaves one per key. List.Sort is unstable, so which duplicate survives does not
            ' depend on the earlier order.
            For index As Integer = Count - 1 To 1 Step -1
                If Me(index).Key = Me(index - 1).Key Then RemoveAt(index)
            Next

            '  Adds default templates if they are missing
            For Each dt As ArrowHeadViewTemplate In _defaultTemplates
                If Not (ExistsByKey(dt.Key)) Then
                    ' A missing default is restored only when RelevantForProduct is true. If the
                    ' first pass had removed that key, the restored copy gets fresh default
                    ' settings rather than the values stored in _defaultTemplates.
                    If dt.RelevantForProduct Then
                        Add(New ArrowHeadViewTemplate(dt))
                        If iReportTemplates.ContainsKey(dt.Key) Then
                            ' The key was just added, so ItemByKey finds it and does not insert
                            ' again.
                            ItemByKey(dt.Key).ApplyDefaultSettings()
                        End If
                    End If
                ElseIf ItemByKey(dt.Key).Name = "" Then
                    ' Adds default name
                    ItemByKey(dt.Key).Name = dt.Name
                End If
            Next

            ' Validate each template
            For Each template As ArrowHeadViewTemplate In Me
                ' Runs after removals, deduplication and restoration, so only the templates that
                ' remain are validated.
                template.Validate()
            Next
        End Sub


    End Class
End Namespace
