Imports SYMENIA.CalroTec
Imports SYMENIA.View

Namespace View
<Serializable()>
Public Class AxisViewTemplateList
    Inherits List(Of AxisViewTemplate)

    ''' <summary>
    ''' Keys run downward from 159 and skip 152 to 151. Lookups scan the array linearly, so its
    ''' order does not matter. Key 159 also serves as the fallback defaults in
    ''' FixInvalidKeyReferences.
    ''' </summary>
    Private _defaultTemplates() As AxisViewTemplate = New AxisViewTemplate() _
    {
        New AxisViewTemplate(New GlobalSettings.SYMENIA_SOFTWARE() {}, 159, "XAxis",
                           129, 141, 142, 160, 161,
                           10, 10),
        New AxisViewTemplate(New GlobalSettings.SYMENIA_SOFTWARE() {}, 158, "YAxis",
                           129, 141, 142, 151, 152,
                           10, 10),
        New AxisViewTemplate(New GlobalSettings.SYMENIA_SOFTWARE() {}, 157, "ZAxis",
                           129, 141, 142, 136, 137,
                           10, 10),
        New AxisViewTemplate(New GlobalSettings.SYMENIA_SOFTWARE() {}, 156, "ChartXAxis",
                           128, 164, 165, 132, 135,
                           10, 5, SYMENIAGraphTemplate.LABEL_FORMAT.AUTO, 1),
        New AxisViewTemplate(New GlobalSettings.SYMENIA_SOFTWARE() {}, 155, "ChartYAxis",
                           128, 164, 165, 131, 134,
                           10, 5, SYMENIAGraphTemplate.LABEL_FORMAT.AUTO, 1),
        New AxisViewTemplate(New GlobalSettings.SYMENIA_SOFTWARE() {}, 154, "ChartZAxis",
                           128, 164, 165, 130, 133,
                           10, 5, SYMENIAGraphTemplate.LABEL_FORMAT.AUTO, 1),
        New AxisViewTemplate(New GlobalSettings.SYMENIA_SOFTWARE() {}, 153, "ChartXLogAxis",
                           128, 164, 165, 132, 135,
                           10, 5, SYMENIAGraphTemplate.LABEL_FORMAT.SCIENTIFIC, 1),
        New AxisViewTemplate(New GlobalSettings.SYMENIA_SOFTWARE() {}, 150, "ChartYLogAxis",
                           128, 164, 165, 131, 134,
                           10, 1, SYMENIAGraphTemplate.LABEL_FORMAT.SCIENTIFIC, 1),
        New AxisViewTemplate(New GlobalSettings.SYMENIA_SOFTWARE() {}, 149, "ExtraAxisX",
                           128, 164, 165, 132, 135,
                           10, 5, SYMENIAGraphTemplate.LABEL_FORMAT.AUTO, 1, 1.0, 1.0, 0.0),
        New AxisViewTemplate(New GlobalSettings.SYMENIA_SOFTWARE() {}, 148, "ExtraAxisY",
                           128, 164, 165, 131, 134,
                           10, 5, SYMENIAGraphTemplate.LABEL_FORMAT.AUTO, 1, 1.0, 1.0, 0.0)
    }

    ''' <summary>
    ''' Starts True, so a new or copied list reports needing saving until MarkAsSaved is called.
    ''' </summary>
    Private _notSaved As Boolean = True

    Public Sub New()
    End Sub

    Public Sub New(p As AxisViewTemplateList)
        MemberCopy(p)
    End Sub

    ''' <summary>
    ''' Returns the array's own instance, not a copy, so changes made by a caller alter this list's
    ''' defaults. Returns Nothing for keys not in the array.
    ''' </summary>
    Public Function DefaultTemplates(key As Integer) As AxisViewTemplate
        For Each view As SYMENIA.View.AxisViewTemplate In _defaultTemplates
            If key = view.Key Then
                Return view
            End If
        Next

        ' otherwise, it isn't a valid key
        Return Nothing
    End Function

    Public Overloads Sub Add(item As AxisViewTemplate)
        ' BinarySearch is only correct while the list is sorted by Key. Add keeps that order, but
        ' Insert, the Item setter, Reverse and Sort can break it.
        Dim index As Integer = BinarySearch(item, New SYMENIA.View.AxisViewTemplateByKeyComparer())

        If index < 0 Then
            ' destination index is the complement of the return value...
            index = index Xor -1
        Else
            ' Item with that key already exists: overwrite it.
            MyBase.RemoveAt(index)
        End If

        If index = Count Then
            MyBase.Add(item)
        Else
            MyBase.Insert(index, item)
        End If
        _notSaved = True
    End Sub

    ''' <summary>
    ''' Each item goes through Add, so the list stays sorted and a later item with the same key
    ''' replaces an earlier one.
    ''' </summary>
    Public Overloads Sub AddRange(collection As IEnumerable(Of AxisViewTemplate))
        ' just use the regular Add instead of trying some algorithm because the collection could be huge
        For Each item As AxisViewTemplate In collection
            Add(item)
        Next
    End Sub

    ''' <summary>
    ''' Inserts at the given position without regard to key order.
    ''' </summary>
    Public Overloads Sub Insert(index As Integer, item As AxisViewTemplate)
        MyBase.Insert(index, item)
        _notSaved = True
    End Sub

    ''' <summary>
    ''' The flag is set even when the item is not found.
    ''' </summary>
    Public Overloads Function Remove(item As AxisViewTemplate) As Boolean
        _notSaved = True
        Return MyBase.Remove(item)
    End Function

    Public Function RemoveByKey(axisKey As Integer) As Boolean
        ' Probe template that carries only the key, used for the comparison.
        Dim compareTemplate As AxisViewTemplate = New AxisViewTemplate(New GlobalSettings.SYMENIA_SOFTWARE() {}, axisKey)
        Dim index As Integer = BinarySearch(compareTemplate, New AxisViewTemplateByKeyComparer())

        If index < 0 Then
            ' destination index is the complement of the return value...
            ' and return a boolean to say whether it was there or not
            index = index Xor -1
            Return False
        Else
            ' Item with that key exists: remove it.
            RemoveAt(index)
            Return True
        End If
    End Function

    Public Overloads Sub RemoveAt(index As Integer)
        MyBase.RemoveAt(index)
        _notSaved = True
    End Sub

    ''' <summary>
    ''' Shadows hides the base indexer, so only calls made through this type mark the list unsaved.
    ''' Writes through a List(Of AxisViewTemplate) reference skip the flag.
    ''' </summary>
    Default Public Shadows Property Item(index As Integer) As AxisViewTemplate
        Get
            Return MyBase.Item(index)
        End Get
        Set(value As AxisViewTemplate)
            MyBase.Item(index) = value
            _notSaved = True
        End Set
    End Property

    ''' <summary>
    ''' A missing key is inserted at its sorted position: a copy of the default if one exists,
    ''' otherwise a bare template. The insert does not set _notSaved. The stored instance is
    ''' returned.
    ''' </summary>
    Public ReadOnly Property ItemByKey(axisKey As Integer) As AxisViewTemplate
        Get
            Dim axis As SYMENIA.View.AxisViewTemplate = Nothing

            For Each view As SYMENIA.View.AxisViewTemplate In _defaultTemplates
                If axisKey = view.Key Then
                    axis = New SYMENIA.View.AxisViewTemplate(view)
                End If
            Next

            If IsNothing(axis) Then
                axis = New SYMENIA.View.AxisViewTemplate(New GlobalSettings.SYMENIA_SOFTWARE() {}, axisKey)
            End If

            Dim index As Integer = BinarySearch(axis, New SYMENIA.View.AxisViewTemplateByKeyComparer())

            If index < 0 Then
                ' destination index is the complement of the return value...
                index = index Xor -1
                MyBase.Insert(index, axis)
            End If

            Return MyBase.Item(index)
        End Get
    End Property

    ''' <summary>
    ''' First exact match in list order. Unlike ExistsByName, the argument is not trimmed.
    ''' </summary>
    Public ReadOnly Property ItemByName(name As String) As AxisViewTemplate
        Get
            For Each view As SYMENIA.View.AxisViewTemplate In Me
                If view.Name = name Then
                    Return view
                End If
            Next

            ' otherwise, it isn't a valid key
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

    Public Overloads Sub Sort(comparer As IComparer(Of AxisViewTemplate))
        MyBase.Sort(comparer)
        _notSaved = True
    End Sub

    Public Overloads Sub Sort(index As Integer, count As Integer, comparer As IComparer(Of AxisViewTemplate))
        MyBase.Sort(index, count, comparer)
        _notSaved = True
    End Sub

    Public Overloads Sub Sort(comparison As Comparison(Of AxisViewTemplate))
        MyBase.Sort(comparison)
        _notSaved = True
    End Sub

    ''' <summary>
    ''' Restores the key order that BinarySearch, ExistsByKey and RemoveByKey need.
    ''' </summary>
    Public Overloads Sub SortByKey()
        MyBase.Sort(New SYMENIA.View.AxisViewTemplateByKeyComparer())
        _notSaved = True
    End Sub

    ''' <summary>
    ''' Valid only while the list is sorted by key.
    ''' </summary>
    Public Function ExistsByKey(axisKey As Integer) As Boolean
        Return BinarySearch(New AxisViewTemplate(New GlobalSettings.SYMENIA_SOFTWARE() {}, axisKey), New SYMENIA.View.AxisViewTemplateByKeyComparer()) >= 0
    End Function

    Public Function ExistsByName(name As String) As Boolean
        ' Only the argument is trimmed; stored names are compared as they are. A Nothing argument
        ' throws here.
        Dim compareName As String = name.Trim()

        For Each aView As SYMENIA.View.AxisViewTemplate In Me
            If (aView.Name = compareName) Then
                Return True
            End If
        Next

        ' otherwise, it isn't a valid key
        Return False
    End Function

    ''' <summary>
    ''' Returns a name, built from the base name and the tag, that no template in the list uses yet.
    ''' If no template is named after the base name, or after the base name followed by the tag and a number,
    ''' the base name itself is returned; otherwise the tag and one more than the highest number found are appended.
    ''' </summary>
    Public Function GetUniqueName(baseName As String, tag As String) As String
        ' Integer.MinValue marks "no matching name found".
        Dim highestIndexSoFar As Integer = Integer.MinValue
        Return GetUniqueName(baseName, tag, highestIndexSoFar)
    End Function

    ''' <summary>
    ''' With baseName "Axis" and tag " ", the names "Axis" and "Axis 2" give "Axis 3". "Axis" alone
    ''' gives "Axis 1", and no match gives "Axis". A parsed number of Integer.MaxValue makes the +1
    ''' overflow.
    ''' </summary>
    Private Function GetUniqueName(baseName As String, tag As String, ByRef highestIndexSoFar As Integer) As String
        For Each axisTemplate As AxisViewTemplate In Me
            ' extract the number from the string if it is alphanumeric
            Dim index As Integer = 0
            Dim axisName As String = baseName & tag
            If (axisTemplate.Name = baseName) Then
                highestIndexSoFar = Math.Max(highestIndexSoFar, 0)
            ElseIf (axisTemplate.Name IsNot Nothing AndAlso axisTemplate.Name.StartsWith(axisName) AndAlso Int32.TryParse(axisTemplate.Name.Substring(axisName.Length), index)) Then
                highestIndexSoFar = Math.Max(highestIndexSoFar, index)
            End If
        Next

        If highestIndexSoFar = Integer.MinValue Then
            ' no entries or valid entries exist... so return the raw baseName
            Return baseName
        End If

        Return String.Format("{0}{1}{2}", baseName, tag, (highestIndexSoFar + 1).ToString())
    End Function

    Public Sub HideDefaultTemplates()
        For Each axisDefaultTemplate As AxisViewTemplate In _defaultTemplates
            ' now if there is an exact duplicate listed, remove it.
            If (ExistsByKey(axisDefaultTemplate.Key) AndAlso (Me.ItemByKey(axisDefaultTemplate.Key) = axisDefaultTemplate)) Then
                RemoveByKey(axisDefaultTemplate.Key)
            End If
        Next
    End Sub

    Public Sub HideReportTemplates()
        ' Walking backward keeps RemoveAt from shifting indices not yet visited.
        For i As Integer = Count - 1 To 0 Step -1
            If MyBase.Item(i).IsKeyReport Then
                RemoveAt(i)
            End If
        Next
    End Sub

    Public Sub HideCustomTemplates()
        For i As Integer = Count - 1 To 0 Step -1
            If MyBase.Item(i).IsKeyCustom Then
                RemoveAt(i)
            End If
        Next
    End Sub

#Region " INeedsSaving Implementation "

    ''' <summary>
    ''' True if any item has changed or the list itself has.
    ''' </summary>
    Public Overridable Function NeedsSaving() As Boolean
        For Each item As AxisViewTemplate In Me
            If item.NeedsSaving Then
                Return True
            End If
        Next

        Return _notSaved
    End Function

    Public Overridable Sub MarkAsSaved()
        For Each item As AxisViewTemplate In Me
            item.MarkAsSaved()
        Next

        _notSaved = False
    End Sub

#End Region


#Region " IMemberwiseCopy Implementation "

    ''' <summary>
    ''' Without this check, Clear would empty the source before it is copied. Copies go through Add,
    ''' so the result is sorted by key and duplicate keys collapse to the last one.
    ''' </summary>
    Public Overridable Sub MemberCopy(obj As Object)
        If Object.ReferenceEquals(Me, obj) Then
            Exit Sub
        End If

        Dim p As AxisViewTemplateList = CType(obj, AxisViewTemplateList)
        Clear()
        _notSaved = True

        For Each view As AxisViewTemplate In p
            Add(New AxisViewTemplate(view))
        Next
    End Sub

#End Region


#Region " Settings Validation Code "

    Public Sub FixInvalidKeyReferences(allLineViewTemplates As LineViewTemplateList, allFontViewTemplates As FontViewTemplateList, allArrowHeadViewTemplates As ArrowHeadViewTemplateList)
        For Each view As AxisViewTemplate In Me
            If view.IsKeyReport Then
                ' DefaultTemplates returns Nothing for a report key that has no built-in default.
                ' Non-report templates fall back to the key 159 defaults.
                view.FixInvalidKeyReferences(allLineViewTemplates, allFontViewTemplates, allArrowHeadViewTemplates, DefaultTemplates(view.Key))
            Else
                view.FixInvalidKeyReferences(allLineViewTemplates, allFontViewTemplates, allArrowHeadViewTemplates, DefaultTemplates(159))
            End If
        Next
    End Sub

    ''' <summary>
    ''' The steps must run in order: remove, sort, deduplicate, re-add defaults, then validate each
    ''' item. Deduplication and ExistsByKey both need the sort.
    ''' </summary>
    Public Sub Validate()

        ' FIRST, Get rid of any obsolete templates
        ' - Remove All pre-defined templates that are the same as the current default settings, but having no name. (this comes up waaaaaay too often)
        ' - If the custom template has no name, it should have been removed instead...

        ' Remove any from their appropriate lists.
        Dim removalList As New Dictionary(Of Integer, Integer)()
        For i As Integer = Count - 1 To 0 Step -1
            ' if the template is a default report template or no-named custom template, remove it from the collection
            If ((Item(i).IsKeyReport AndAlso Item(i).HasDefaultSettings()) OrElse (Item(i).IsKeyCustom And String.IsNullOrEmpty(Item(i).Name))) Then
                If (removalList.ContainsKey(Item(i).Key)) Then
                    removalList(Item(i).Key) += 1
                Else
                    removalList.Add(Item(i).Key, 1)
                End If

                RemoveAt(i)
            End If
        Next

        ' Duplicate detection and the binary searches below both need key order.
        SortByKey()

        ' check for dups (if they were somehow added), removing the higher index entries
        For i As Integer = Count - 1 To 1 Step -1
            If (Item(i).Key = Item(i - 1).Key) Then
                RemoveAt(i)
            End If
        Next

        ' THIRD, Add in any needed defaults (all template keys should exist, there should be no missing defaults)
        ' - If a key is missing, add it in. If it is key, set the name to the default name.
        For Each axisTemplate As AxisViewTemplate In _defaultTemplates
            If Not ExistsByKey(axisTemplate.Key) Then
                If (axisTemplate.RelevantForProduct) Then
                    Add(New AxisViewTemplate(axisTemplate))
                    ' A key removed above as default-like gets ApplyDefaultSettings on its fresh
                    ' copy.
                    If (removalList.ContainsKey(axisTemplate.Key)) Then
                        ItemByKey(axisTemplate.Key).ApplyDefaultSettings()
                    End If
                End If
            Else
                ' The axis templates already contain their default names for requisite keys
                ' so no need to reset it.
                If (ItemByKey(axisTemplate.Key).Name = "") Then
                    ItemByKey(axisTemplate.Key).Name = axisTemplate.Name
                End If
            End If
        Next

        ' NEXT, Run validate for each one
        For Each axisTemplate As AxisViewTemplate In Me
            ' Runs last, once the set of keys is final.
            axisTemplate.Validate()
        Next
    End Sub

#End Region

End Class
End Namespace
