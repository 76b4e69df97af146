' Keeps a list of slope-triangle view templates ordered by key, with at most one template per key,
' plus a small built-in set of default templates used to restore or reset entries. Add, ItemByKey,
' RemoveByKey and ExistsByKey all use a binary search with the key comparer, so they rely on the
' list staying sorted by key. Insert, Sort and Reverse can break that order, and Validate restores
' it with SortByKey. Every change sets a list-level dirty flag, and NeedsSaving combines that flag
' with each template's own state until MarkAsSaved clears both.
Namespace View
<Serializable> Public Class SlopeTriangleViewTemplateList
    Inherits List(Of SlopeTriangleViewTemplate)

#Region "Membervariables"

    ''' <summary>
    ''' Built-in templates, held per instance. The one entry has key 186 and name "SlopeTriangle".
    ''' They are used to seed, reset and repair entries.
    ''' </summary>
    Dim _defaultTemplates() As SlopeTriangleViewTemplate = _
        {
            New SlopeTriangleViewTemplate({GlobalSettings.SYMENIA_SOFTWARE.LANROREN}, 186, "SlopeTriangle")
        }

    ''' <summary>
    ''' List-level dirty flag. It starts True so a new or copied list counts as unsaved. Only the
    ''' overloads in this class set it; calls made through a List(Of SlopeTriangleViewTemplate)
    ''' reference reach the base methods and leave it unchanged.
    ''' </summary>
    Dim _notSaved As Boolean = True

#End Region 'Membervariables

#Region "Constructor"

    Public Sub New()
    End Sub

    Public Sub New(ByVal p As SlopeTriangleViewTemplateList)
        ' Deep copy: each template is cloned and re-added through the key-sorted Add.
        MemberCopy(p)
    End Sub

#End Region

#Region "Methods"

#Region "Default Templates"

    ''' <summary>
    ''' Returns the stored default instance itself, not a copy, or Nothing when no default has this
    ''' key.
    ''' </summary>
    Public Function DefaultTemplates(ByVal key As Integer) As SlopeTriangleViewTemplate
        For Each t As SlopeTriangleViewTemplate In _defaultTemplates
            If key = t.Key Then
                Return t
            End If
        Next t
        Return Nothing
    End Function

#End Region 'Default Templates

#Region "List"

    ''' <summary>
    ''' List-Add with save of the add in the list by the defined order. <c>(See also: <b>Overrides List.Add</b>)</c>
    ''' </summary>
    Public Overloads Sub Add(ByVal item As SlopeTriangleViewTemplate)
        ' When the key is missing, BinarySearch returns the bitwise complement of the insertion
        ' point. Example: keys [10, 186, 300] and a new key 200 give -3, and -3 Xor -1 = 2, so the
        ' item goes between 186 and 300.
        Dim ndx As Integer = BinarySearch(item, New SlopeTriangleViewTemplateByKeyComparer())
        If ndx < 0 Then
            ' When the key is already present, the old entry is removed first so the new item
            ' takes its slot and keys stay unique.
            ndx = ndx Xor -1
        Else
            ' Overwrite existing
            MyBase.RemoveAt(ndx)
        End If
        If ndx = Count Then
            MyBase.Add(item)
        Else
            MyBase.Insert(ndx, item)
        End If
        _notSaved = True
    End Sub

    Public Overloads Sub AddRange(ByVal collection As IEnumerable(Of SlopeTriangleViewTemplate))
        For Each f As SlopeTriangleViewTemplate In collection
            ' Each item goes through the sorted Add, so a later duplicate key replaces an earlier
            ' one.
            Add(f)
        Next
    End Sub

    Public Overloads Sub Insert(ByVal index As Integer, ByVal item As SlopeTriangleViewTemplate)
        ' Inserts at the given position with no key check, so the caller must keep key order or
        ' call Validate afterwards.
        MyBase.Insert(index, item)
        _notSaved = True
    End Sub

    Public Overloads Function Remove(ByVal item As SlopeTriangleViewTemplate) As Boolean
        _notSaved = True
        Return MyBase.Remove(item)
    End Function

    ''' <summary>
    ''' Deletes a ViewTemplate from the List by key.
    ''' </summary>
    Public Function RemoveByKey(ByVal slopeTriangleKey As Integer) As Boolean
        ' A blank template carrying only the key serves as the search probe, because the comparer
        ' looks only at keys.
        Dim tmpSlopeTriangleViewTemplate As SlopeTriangleViewTemplate = New SlopeTriangleViewTemplate({}, slopeTriangleKey)
        Dim ndx As Integer = BinarySearch(tmpSlopeTriangleViewTemplate, New SlopeTriangleViewTemplateByKeyComparer())
        If ndx < 0 Then
            ndx = ndx Xor -1
            Return False
        Else
            RemoveAt(ndx)
            Return True
        End If
    End Function

    Public Overloads Sub RemoveAt(ByVal index As Integer)
        MyBase.RemoveAt(index)
        _notSaved = True
    End Sub

    ''' <summary>
    ''' List-Item get/set with save of the set in the list by the defined order. <c>(See also: <b>Overrides List.Item</b>)</c>
    ''' </summary>
    Default Public Overloads Property Item(ByVal index As Integer) As SlopeTriangleViewTemplate
        Get
            Return MyBase.Item(index)
        End Get
        Set
            MyBase.Item(index) = Value
            _notSaved = True
        End Set
    End Property

    ''' <summary>
    ''' Despite being read-only, this property inserts a missing key: it adds a copy of the matching
    ''' default, or a blank template when no default matches. That insert goes through Insert, so it
    ''' also marks the list unsaved.
    ''' </summary>
    Public ReadOnly Property ItemByKey(ByVal slopeTriangleKey As Integer) As SlopeTriangleViewTemplate
        Get
            Dim r As SlopeTriangleViewTemplate = Nothing
            For Each p As SlopeTriangleViewTemplate In _defaultTemplates
                If slopeTriangleKey = p.Key Then
                    r = New SlopeTriangleViewTemplate(p)
                End If
            Next
            If r Is Nothing Then
                r = New SlopeTriangleViewTemplate({}, slopeTriangleKey)
            End If
            Dim ndx As Integer = BinarySearch(r, New SlopeTriangleViewTemplateByKeyComparer())
            If ndx < 0 Then
                ndx = ndx Xor -1
                Insert(ndx, r)
            End If
            ' ndx now points either at the found entry or at the entry just inserted at the
            ' complement position.
            Return MyBase.Item(ndx)
        End Get
    End Property

    ''' <summary>
    ''' Uses exact, case-sensitive equality and returns the first match, or Nothing if no name
    ''' matches.
    ''' </summary>
    Public ReadOnly Property ItemByName(ByVal name As String) As SlopeTriangleViewTemplate
        Get
            For Each f As SlopeTriangleViewTemplate In Me
                If f.Name = name Then
                    Return f
                End If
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

    Public Overloads Sub Sort(ByVal comparer As IComparer(Of SlopeTriangleViewTemplate))
        MyBase.Sort(comparer)
        _notSaved = True
    End Sub

    Public Overloads Sub Sort(ByVal index As Integer, ByVal count As Integer, ByVal comparer As IComparer(Of SlopeTriangleViewTemplate))
        MyBase.Sort(index, count, comparer)
        _notSaved = True
    End Sub

    Public Overloads Sub Sort(ByVal comparison As Comparison(Of SlopeTriangleViewTemplate))
        MyBase.Sort(comparison)
        _notSaved = True
    End Sub

#End Region 'List

#Region "Available Functions"

    Public Sub SortByKey()
        MyBase.Sort(New SlopeTriangleViewTemplateByKeyComparer())
        _notSaved = True
    End Sub

    Public Function ExistsByKey(ByVal slopeTriangleKey As Integer) As Boolean
        Return BinarySearch(New SlopeTriangleViewTemplate({}, slopeTriangleKey), New SlopeTriangleViewTemplateByKeyComparer()) >= 0
    End Function

    Public Function ExistsByName(ByVal name As String) As Boolean
        ' Only the argument is trimmed, not the stored names. A Nothing argument throws on Trim.
        Dim ttrim = name.Trim
        For Each f As SlopeTriangleViewTemplate In Me
            If f.Name = ttrim Then Return True
        Next
        Return False
    End Function

    ''' <summary>
    ''' Get a unique name for a new SlopeTriangleViewTemplate by adding a number to the base name.
    ''' </summary>
    ''' <param name="baseName"> The name to start from </param>
    ''' <param name="tag"> The tag to add in between the name and the new increasing number as a string.</param>
    Public Function GetUniqueName(ByVal baseName As String, ByVal tag As String) As String
        ' Integer.MinValue means nothing has matched yet. In that case the base name is returned
        ' unchanged.
        Dim highestIndexSoFar = Integer.MinValue
        Return GetUniqueName(baseName, tag, highestIndexSoFar)
    End Function

    Private Function GetUniqueName(ByVal baseName As String, ByVal tag As String,
                                   ByRef highestIndexSoFar As Integer) As String


        For Each f As SlopeTriangleViewTemplate In Me

            Dim n As Integer = 0

            Dim digitPart As String = baseName + tag

            ' The bare base name counts as index 0, so the next free name gets suffix 1.
            If f.Name = baseName Then
                highestIndexSoFar = Math.Max(highestIndexSoFar, 0)

            ElseIf f.Name IsNot Nothing AndAlso f.Name.StartsWith(digitPart) _
                 AndAlso Int32.TryParse(f.Name.Substring(digitPart.Length), n) Then
                ' Example: with baseName "Tri", tag "_" and names "Tri" and "Tri_2", the highest
                ' index becomes 2 and the result is "Tri_3". Suffixes that don't parse as integers
                ' are ignored.
                highestIndexSoFar = Math.Max(highestIndexSoFar, n)

            End If


        Next

        If highestIndexSoFar = Integer.MinValue Then
            Return baseName
        Else
            Return $"{baseName}{tag}{(highestIndexSoFar + 1).ToString}"
        End If

    End Function

    ''' <summary>
    ''' Hides all default SlopeTriangleViewTemplates.
    ''' </summary>
    Public Sub HideDefaultTemplates()
        For Each slopeTriangleViewTemplate As SlopeTriangleViewTemplate In _defaultTemplates
            ' The item is removed only while it still equals its default, so edited ones stay.
            If ExistsByKey(slopeTriangleViewTemplate.Key) AndAlso ItemByKey(slopeTriangleViewTemplate.Key) = slopeTriangleViewTemplate Then
                RemoveByKey(slopeTriangleViewTemplate.Key)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Hides all report SlopeTriangleViewTemplates.
    ''' </summary>
    Public Sub HideReportTemplates()
        ' The loop runs backwards so that each RemoveAt shifts only indices already visited.
        For i As Integer = Count - 1 To 0 Step -1
            If MyBase.Item(i).IsKeyReport Then
                RemoveAt(i)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Hides all customized SlopeTriangleViewTemplates.
    ''' </summary>
    Public Sub HideCustomTemplates()
        For i As Integer = Count - 1 To 0 Step -1
            If MyBase.Item(i).IsKeyCustom Then
                RemoveAt(i)
            End If
        Next
    End Sub

#End Region 'Available Functions

#Region "IIO_Swap"

    Public Overridable Function NeedsSaving() As Boolean
        For Each f As SlopeTriangleViewTemplate In Me
            ' One changed template is enough to report the whole list as unsaved, even if the
            ' list-level flag is clear.
            If f.NeedsSaving Then
                Return True
            End If
        Next
        Return _notSaved
    End Function

    Public Overridable Sub MarkAsSaved()
        For Each f As SlopeTriangleViewTemplate In Me
            f.MarkAsSaved()
        Next
        _notSaved = False
    End Sub

#End Region 'IIO_Swap

#Region "ObjCopy"

    Public Overridable Sub MemberCopy(ByVal obj As Object)
        ' The self-check matters: Clear would otherwise empty the source before it is read. A
        ' non-list argument makes DirectCast throw InvalidCastException.
        If (Not ReferenceEquals(Me, obj)) Then
            Dim src As SlopeTriangleViewTemplateList = DirectCast(obj, SlopeTriangleViewTemplateList)
            Clear()
            _notSaved = True
            For Each f As SlopeTriangleViewTemplate In src
                Add(New SlopeTriangleViewTemplate(f))
            Next
        End If
    End Sub

#End Region 'ObjCopy

#End Region 'Methods

#Region "Internal"

    ''' <summary>
    ''' Fixes the font key references of every SlopeTriangleViewTemplate of this list
    ''' if they point to a non existing or deleted FontViewTemplate.
    ''' </summary>
    ''' <param name="allFontViewTemplates">All current FontViewTemplates of the project.</param>
    Public Sub FixInvalidKeyReferences(ByVal allFontViewTemplates As FontViewTemplateList)
        For Each slopeTriangleViewTemplate As SlopeTriangleViewTemplate In Me
            ' Report-keyed templates are repaired against the default with their own key, which
            ' may be Nothing. All other templates fall back to the default with key 186.
            If (slopeTriangleViewTemplate.IsKeyReport) Then
                slopeTriangleViewTemplate.FixInvalidKeyReferences(allFontViewTemplates, DefaultTemplates(slopeTriangleViewTemplate.Key))
            Else
                slopeTriangleViewTemplate.FixInvalidKeyReferences(allFontViewTemplates, DefaultTemplates(186))
            End If
        Next
    End Sub

    ''' <summary>
    ''' Validates the SlopeTriangleViewTemplateList
    ''' </summary>
    Public Sub Validate()
        ' Sorting comes first so that duplicate keys end up next to each other. List.Sort is not
        ' stable, so which of the duplicates survives is not fixed.
        SortByKey()
        For i As Integer = Count - 1 To 1 Step -1
            ' Comparing each entry with its predecessor while walking down leaves exactly one
            ' entry per key.
            If (Item(i).Key = Item(i - 1).Key) Then
                RemoveAt(i)
            End If
        Next
        For Each slopeTriangleViewTemplate As SlopeTriangleViewTemplate In _defaultTemplates
            If Not ExistsByKey(slopeTriangleViewTemplate.Key) Then
                ' A missing default is restored only when it is flagged as relevant for the
                ' product.
                If slopeTriangleViewTemplate.RelevantForProduct Then
                    Add(New SlopeTriangleViewTemplate(slopeTriangleViewTemplate))
                End If
            ElseIf (ItemByKey(slopeTriangleViewTemplate.Key).Name = "") Then
                ItemByKey(slopeTriangleViewTemplate.Key).Name = slopeTriangleViewTemplate.Name
            End If
        Next
        For Each slopeTriangleViewTemplate As SlopeTriangleViewTemplate In Me
            ' Each template is validated only after the list-level repairs, so restored defaults
            ' are validated too.
            slopeTriangleViewTemplate.Validate()
        Next
    End Sub

#End Region 'Internal

End Class
End Namespace
