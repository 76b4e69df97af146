' Keeps label view templates in a list ordered by integer key, using binary search for
' insert-or-replace, lookup and removal. A one-entry table of built-in templates seeds lookups and
' restores missing defaults. Each mutating override sets a private dirty flag, and NeedsSaving
' combines that flag with each item's own flag. The key-based members assume key order, so after
' Insert, the Item setter, Reverse or any Sort other than SortByKey, call SortByKey or Validate
' before using them. Validate prunes entries, drops duplicate keys and re-adds defaults.
Namespace View
<Serializable()> Public Class LabelViewTemplateList : Inherits List(Of LabelViewTemplate)

    ''' <summary>
    ''' Built-in template table read by DefaultTemplates, ItemByKey, HideDefaultTemplates,
    ''' FixInvalidKeyReferences and Validate; list entries made from it are built with the
    ''' LabelViewTemplate(template) constructor.
    ''' </summary>
    Private _defaultTemplates() As LabelViewTemplate = New LabelViewTemplate() _
    {
        New LabelViewTemplate(New GlobalSettings.SYMENIA_SOFTWARE() {}, 181, "ArtText", 181)
    }

    ''' <summary>
    ''' Linear scan of the built-in table; returns the table entry itself, or Nothing when no entry
    ''' has that key.
    ''' </summary>
    Public Function DefaultTemplates(ByVal key As Integer) As LabelViewTemplate
        For Each template As LabelViewTemplate In _defaultTemplates
            If key = template.Key Then Return template
        Next
        Return Nothing
    End Function


    ''' <summary>
    ''' A new list counts as unsaved until MarkAsSaved runs.
    ''' </summary>
    Public Sub New()
        _notSaved = True
    End Sub

    Public Sub New(ByVal p As LabelViewTemplateList)
        _notSaved = True
        MyClass.MemberCopy(p)
    End Sub

    Public Overloads Sub Add(ByVal item As LabelViewTemplate)
        ' BinarySearch returns the complement of the insertion point when the key is absent, and
        ' Xor -1 recovers it, e.g. -3 becomes 2. A match is removed and the new item goes into the
        ' same slot, so Add replaces any entry with an equal key.
        Dim index As Integer = BinarySearch(item, New LabelViewTemplateByKeyComparer())
        If index < 0 Then
            index = index Xor -1
        Else
            MyBase.RemoveAt(index)
        End If
        ' An insertion point equal to Count means the key sorts after every entry, so the item is
        ' appended.
        If index = Count Then
            MyBase.Add(item)
        Else
            MyBase.Insert(index, item)
        End If
        _notSaved = True
    End Sub

    Public Shadows Sub AddRange(ByVal collection As IEnumerable(Of LabelViewTemplate))
        ' Routing through Add keeps key order, and for repeated keys in the input the later item
        ' replaces the earlier one.
        For Each item As LabelViewTemplate In collection
            Add(item)
        Next
    End Sub

    ''' <summary>
    ''' Inserts at the given position without checking key order.
    ''' </summary>
    Public Shadows Sub Insert(ByVal index As Integer, ByVal item As LabelViewTemplate)
        MyBase.Insert(index, item)
        _notSaved = True
    End Sub

    Public Shadows Function Remove(ByVal item As LabelViewTemplate) As Boolean
        _notSaved = True
        Return MyBase.Remove(item)
    End Function

    Public Function RemoveByKey(ByVal polygonShapeIndex As Integer) As Boolean
        ' Generate a temporary item for searching.
        Dim key As New LabelViewTemplate(New GlobalSettings.SYMENIA_SOFTWARE() {}, polygonShapeIndex)
        ' The probe template carries only the key, which is all the comparer needs.
        Dim index As Integer = BinarySearch(key, New LabelViewTemplateByKeyComparer())
        If index < 0 Then
            index = index Xor -1
            Return False
        Else
            RemoveAt(index)
            Return True
        End If
    End Function

    Public Overloads Sub RemoveAt(ByVal index As Integer)
        MyBase.RemoveAt(index)
        _notSaved = True
    End Sub

    Default Public Overloads Property Item(ByVal index As Integer) As LabelViewTemplate
        Get
            Return MyBase.Item(index)
        End Get
        Set(ByVal value As LabelViewTemplate)
            ' The new value's key is not checked, so this can break key order.
            MyBase.Item(index) = value
            _notSaved = True
        End Set
    End Property

    Public ReadOnly Property ItemByKey(ByVal polygonShapeIndex As Integer) As LabelViewTemplate
        Get
            ' Unlike a plain getter, this adds a template when the key is missing: seeded from the
            ' built-in table if the key is there, otherwise a blank template with that key. It
            ' goes in at its sorted position through Insert, which also marks the list unsaved.
            Dim item As LabelViewTemplate = Nothing
            '
            ' Check if label view template key is part of default templates.
            '
            For Each l As LabelViewTemplate In _defaultTemplates
                If polygonShapeIndex = l.Key Then
                    item = New LabelViewTemplate(l)
                End If
            Next
            '
            ' Check if global custom label key is part of list.
            '
            If item Is Nothing Then
                item = New LabelViewTemplate(New GlobalSettings.SYMENIA_SOFTWARE() {}, polygonShapeIndex)
            End If

            ' When the key already exists, the seeded template is discarded and the stored entry
            ' is returned.
            Dim index As Integer = BinarySearch(item, New LabelViewTemplateByKeyComparer())
            If index < 0 Then
                index = index Xor -1
                Me.Insert(index, item)
            End If

            Return MyBase.Item(index)
        End Get
    End Property

    Public ReadOnly Property ItemByName(ByVal title As String) As LabelViewTemplate
        Get
            ' Returns the first exact match; unlike ExistsByName, the title is not trimmed.
            For Each item As LabelViewTemplate In Me
                If item.Name = title Then Return item
            Next
            Return Nothing
        End Get
    End Property

    Public Overloads Sub Reverse()
        MyBase.Reverse()
        _notSaved = True
    End Sub

    Public Overloads Sub Reverse(ByVal index As Integer, ByVal count As Integer)
        MyBase.Reverse(index, count)
        _notSaved = True
    End Sub

    Public Overloads Sub Sort()
        MyBase.Sort()
        _notSaved = True
    End Sub

    Public Overloads Sub Sort(ByVal comparer As IComparer(Of LabelViewTemplate))
        MyBase.Sort(comparer)
        _notSaved = True
    End Sub

    Public Overloads Sub Sort(ByVal index As Integer, ByVal count As Integer, ByVal comparer As IComparer(Of LabelViewTemplate))
        MyBase.Sort(index, count, comparer)
        _notSaved = True
    End Sub

    Public Overloads Sub Sort(ByVal comparison As System.Comparison(Of LabelViewTemplate))
        MyBase.Sort(comparison)
        _notSaved = True
    End Sub

    Public Overloads Sub SortByKey()
        MyBase.Sort(New LabelViewTemplateByKeyComparer())
        _notSaved = True
    End Sub

    Public Function ExistsByKey(ByVal polygonShapeIndex As Integer) As Boolean
        Dim key As New LabelViewTemplate(New GlobalSettings.SYMENIA_SOFTWARE() {}, polygonShapeIndex)
        Dim index As Integer = BinarySearch(key, New LabelViewTemplateByKeyComparer())
        If index >= 0 Then
            Return True
        End If
        Return False
    End Function

    Public Function ExistsByName(ByVal title As String) As Boolean
        ' Only the argument is trimmed, not the stored names; Trim on a Nothing title throws
        ' NullReferenceException.
        Dim titleTrimmed = title.Trim()
        For Each item As LabelViewTemplate In Me
            If item.Name = titleTrimmed Then
                Return True
            End If
        Next
        Return False
    End Function


    Public Function GetUniqueName(baseName As String, tag As String) As String
        ' Integer.MinValue marks that no existing name collides with baseName.
        Dim highestIndexSoFar As Integer = Integer.MinValue
        Return GetUniqueName(baseName, tag, highestIndexSoFar)
    End Function

    ''' <summary>
    ''' Scans names for baseName itself (index 0) or baseName+tag followed by an integer. With
    ''' baseName "Label" and tag " #": names "Label" and "Label #2" give 2, so the result is "Label
    ''' #3"; "Label" alone gives "Label #1"; no match returns "Label".
    ''' </summary>
    Private Function GetUniqueName(baseName As String, tag As String, ByRef highestIndexSoFar As Integer) As String

        For Each item As LabelViewTemplate In Me
            Dim index As Integer = 0
            Dim itemTag As String = baseName + tag

            If item.Name = baseName Then
                highestIndexSoFar = Math.Max(highestIndexSoFar, 0)
            ElseIf item.Name IsNot Nothing AndAlso item.Name.StartsWith(itemTag) AndAlso Integer.TryParse(item.Name.Substring(itemTag.Length), index) Then
                highestIndexSoFar = Math.Max(highestIndexSoFar, index)
            End If
        Next
        If (highestIndexSoFar = Integer.MinValue) Then
            Return baseName
        Else
            Return String.Format("{0}{1}{2}", baseName, tag, (highestIndexSoFar + 1).ToString())
        End If
    End Function

    Public Function IsSelected(ByVal labelKey As Integer) As Boolean
        ' Checking ExistsByKey first keeps ItemByKey from inserting a template for an unknown key.
        If Me.ExistsByKey(labelKey) Then
            Return Me.ItemByKey(labelKey).Selected
        End If
        Return False
    End Function

    Public Sub ClearSelection(ByVal labelKey As Integer)
        If Me.ExistsByKey(labelKey) Then
            Dim template As LabelViewTemplate = Me.ItemByKey(labelKey)
            template.Selected = False
        End If
    End Sub

    Public Sub HideDefaultTemplates()
        For Each template As LabelViewTemplate In _defaultTemplates
            ' An entry is removed only while it still equals its default, so edited ones stay.
            If Me.ExistsByKey(template.Key) AndAlso Me.ItemByKey(template.Key) = template Then
                Me.RemoveByKey(template.Key)
            End If
        Next
    End Sub

    Public Sub HideReportTemplates()
        ' Walking backwards lets RemoveAt run without shifting entries that are still to be
        ' visited.
        For index As Integer = Me.Count - 1 To 0 Step -1
            If Me(index).IsKeyReport Then
                Me.RemoveAt(index)
            End If
        Next
    End Sub

    Public Sub HideCustomTemplates()
        For index As Integer = Me.Count - 1 To 0 Step -1
            If Me(index).IsKeyCustom Then
                Me.RemoveAt(index)
            End If
        Next
    End Sub

    ''' <summary>
    ''' True if any item reports unsaved changes or the list itself changed.
    ''' </summary>
    Public Overridable Function NeedsSaving() As Boolean
        For Each item As LabelViewTemplate In Me
            If item.NeedsSaving Then Return True
        Next
        Return _notSaved
    End Function

    ''' <summary>
    ''' Clears both the item flags and the list flag.
    ''' </summary>
    Public Overridable Sub MarkAsSaved()
        For Each item As LabelViewTemplate In Me
            item.MarkAsSaved()
        Next
        _notSaved = False
    End Sub

    Public Overridable Sub MemberCopy(ByVal obj As Object)
        ' Without this check, Clear would empty the source before its items were copied.
        If Not Object.ReferenceEquals(Me, obj) Then ' Protection from self copy.
            ' DirectCast throws InvalidCastException if obj is not a LabelViewTemplateList.
            Dim item As LabelViewTemplateList = DirectCast(obj, LabelViewTemplateList)
            ' The base Clear does not touch the dirty flag, so it is set on the next line.
            Me.Clear()
            _notSaved = True
            For Each p As LabelViewTemplate In item
                ' Copies go through Add, so the result is ordered by key and duplicate keys
                ' collapse to the last one.
                Me.Add(New LabelViewTemplate(p))
            Next
        End If
    End Sub

    Public Sub FixInvalidKeyReferences(ByVal allFontViewTemplates As FontViewTemplateList)
        For Each item As LabelViewTemplate In Me
            If item.IsKeyReport Then
                ' Report-keyed items are checked against the built-in entry for their own key,
                ' which is Nothing if the table lacks it; all other items use the entry with key
                ' 181.
                item.FixInvalidKeyReferences(allFontViewTemplates, DefaultTemplates(item.Key))
            Else
                item.FixInvalidKeyReferences(allFontViewTemplates, DefaultTemplates(181))
            End If
        Next
    End Sub

    Public Sub Validate()
        ' Counts the keys pruned in the first pass; later only membership is read, to decide
        ' whether a re-added default gets ApplyDefaultSettings.
        Dim dict As New Dictionary(Of Integer, Integer)
        For i = Me.Count - 1 To 0 Step -1
            If (Me(i).IsKeyReport AndAlso Me(i).HasDefaultSettings()) OrElse (Me(i).IsKeyCustom And String.IsNullOrEmpty(Me(i).Name)) Then
                If dict.ContainsKey(Me(i).Key) Then
                    dict(Me(i).Key) += 1
                Else
                    dict.Add(Me(i).Key, 1)
                End If
                Me.RemoveAt(i)
            End If
        Next
        Me.SortByKey()
        ' After sorting, equal keys are adjacent, and removing the higher index keeps the first of
        ' each run, e.g. keys 3,3,5 lose index 1.
        For i = Me.Count - 1 To 1 Step -1
            If Me(i).Key = Me(i - 1).Key Then
                Me.RemoveAt(i)
            End If
        Next
        ' Missing built-in templates are re-added only if RelevantForProduct is true. An existing
        ' entry with an empty name gets the built-in name back.
        For Each template In _defaultTemplates
            If Not (Me.ExistsByKey(template.Key)) Then
                If template.RelevantForProduct Then
                    Me.Add(New LabelViewTemplate(template))
                    If dict.ContainsKey(template.Key) Then
                        ' The key was just added, so ItemByKey finds it and inserts nothing.
                        Me.ItemByKey(template.Key).ApplyDefaultSettings()
                    End If
                End If
            ElseIf Me.ItemByKey(template.Key).Name = "" Then
                Me.ItemByKey(template.Key).Name = template.Name
            End If
        Next
        ' Per-item validation runs last, after pruning and re-adding.
        For Each item As LabelViewTemplate In Me
            item.Validate()
        Next
    End Sub

#Region " Member Variables "

    ''' <summary>
    ''' Dirty flag for changes to the list itself; item-level changes are tracked by each
    ''' LabelViewTemplate.
    ''' </summary>
    Private _notSaved As Boolean

#End Region

End Class
End Namespace
