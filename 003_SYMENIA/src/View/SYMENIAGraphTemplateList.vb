Imports SYMENIA.GlobalSettings

Namespace View

    ''' <summary>
    ''' Collection of GraphTemplates for the system to handle.
    ''' </summary>
    <Serializable()>
    Public Class SYMENIAGraphTemplateList
        Inherits List(Of SYMENIAGraphTemplate)

        ''' <summary>
        ''' List of defaults templates that end users cannot change.
        ''' </summary>
        Private _defaultTemplates As SYMENIAGraphTemplate() = {
            New SYMENIAGraphTemplate(New SYMENIA_SOFTWARE() {SYMENIA_SOFTWARE.LANROREN}, 386, "ChartUSDA", SYMENIAGraphTemplate.GRAPH_TYPE.LINES_2D, "Default 2D"),
            New SYMENIAGraphTemplate(New SYMENIA_SOFTWARE() {SYMENIA_SOFTWARE.LANROREN}, 385, "ChartUSCS", SYMENIAGraphTemplate.GRAPH_TYPE.LINES_2D, "Default 2D"),
            New SYMENIAGraphTemplate(New SYMENIA_SOFTWARE() {SYMENIA_SOFTWARE.LANROREN}, 399, "ChartDefault2D", SYMENIAGraphTemplate.GRAPH_TYPE.LINES_2D, "Default 2D"),
            New SYMENIAGraphTemplate(New SYMENIA_SOFTWARE() {SYMENIA_SOFTWARE.LANROREN}, 398, "ChartDefault3D", SYMENIAGraphTemplate.GRAPH_TYPE.SURFACE_STRIPS, "Default 3D"),
            New SYMENIAGraphTemplate(New SYMENIA_SOFTWARE() {SYMENIA_SOFTWARE.LANROREN}, 397, "ChartSWCC", SYMENIAGraphTemplate.GRAPH_TYPE.LINES_2D, "SWCC"),
            New SYMENIAGraphTemplate(New SYMENIA_SOFTWARE() {SYMENIA_SOFTWARE.LANROREN}, 396, "ChartUnsatHydraulicConductivity", SYMENIAGraphTemplate.GRAPH_TYPE.LINES_2D, "UHC"),
            New SYMENIAGraphTemplate(New SYMENIA_SOFTWARE() {SYMENIA_SOFTWARE.LANROREN}, 395, "ChartHeat", SYMENIAGraphTemplate.GRAPH_TYPE.LINES_2D, "Heat"),
            New SYMENIAGraphTemplate(New SYMENIA_SOFTWARE() {SYMENIA_SOFTWARE.LANROREN}, 394, "ChartMultiLine", SYMENIAGraphTemplate.GRAPH_TYPE.LINES_2D, "Multiple Line"),
            New SYMENIAGraphTemplate(New SYMENIA_SOFTWARE() {SYMENIA_SOFTWARE.LANROREN}, 393, "ChartVWC3D", SYMENIAGraphTemplate.GRAPH_TYPE.SURFACE_STRIPS, "VWC"),
            New SYMENIAGraphTemplate(New SYMENIA_SOFTWARE() {SYMENIA_SOFTWARE.LANROREN}, 392, "ChartScatterData", SYMENIAGraphTemplate.GRAPH_TYPE.SCATTER_DATA, "Scatter Data"),
            New SYMENIAGraphTemplate(New SYMENIA_SOFTWARE() {SYMENIA_SOFTWARE.LANROREN}, 391, "ChartBar", SYMENIAGraphTemplate.GRAPH_TYPE.BAR_2D, "Bar"),
            New SYMENIAGraphTemplate(New SYMENIA_SOFTWARE() {SYMENIA_SOFTWARE.LANROREN}, 390, "ChartTornado", SYMENIAGraphTemplate.GRAPH_TYPE.TORNADO, "Tornado"),
            New SYMENIAGraphTemplate(New SYMENIA_SOFTWARE() {SYMENIA_SOFTWARE.LANROREN}, 389, "ChartContour2D", SYMENIAGraphTemplate.GRAPH_TYPE.CONTOUR_2D, "Contour 2D"),
            New SYMENIAGraphTemplate(New SYMENIA_SOFTWARE() {SYMENIA_SOFTWARE.LANROREN}, 388, "ChartContour3D", SYMENIAGraphTemplate.GRAPH_TYPE.CONTOUR_3D, "Contour 3D"),
            New SYMENIAGraphTemplate(New SYMENIA_SOFTWARE() {SYMENIA_SOFTWARE.LANROREN}, 387, "ChartMultiRegions", SYMENIAGraphTemplate.GRAPH_TYPE.REGIONS_2D, "Regions 2D"),
            New SYMENIAGraphTemplate(New SYMENIA_SOFTWARE() {SYMENIA_SOFTWARE.LANROREN}, 384, "ChartStageData", SYMENIAGraphTemplate.GRAPH_TYPE.STAGE_DATA, "Stage Data"),
            New SYMENIAGraphTemplate(New SYMENIA_SOFTWARE() {SYMENIA_SOFTWARE.SVDESIGNER}, 399, "ChartDefault2D", SYMENIAGraphTemplate.GRAPH_TYPE.LINES_2D, "Default 2D")
        }

        ''' <summary>
        ''' Change occured but has not yet been saved out.
        ''' </summary>
        Private _notSaved As Boolean = True

        ''' <summary>
        ''' Trivial constructor.
        ''' </summary>
        Public Sub New()
        End Sub

        ''' <summary>
        ''' Creates a copy of this parameter.
        ''' </summary>
        ''' <param name="l">The GraphTemplateList from which values will be copied.</param>
        Public Sub New(ByVal l As SYMENIAGraphTemplateList)
            MemberCopy(l)
        End Sub


        ''' <summary>
        ''' <see cref="List(Of T).Add"/>
        ''' </summary>
        ''' <param name="item"><see cref="List(Of T).Add"/></param>
        Public Overloads Sub Add(ByVal item As SYMENIAGraphTemplate)
            'insert the new portion of data in order due to the prior document,
            'the list should be naturally ordered
            Dim index As Integer = BinarySearch(item, New SYMENIAGraphTemplateByKeyComparer)
            ' BinarySearch gives a correct position only while the list is sorted by key. Insert,
            ' the Item setter and any Sort other than SortByKey can break that order. A match
            ' means the same key, so the old entry is replaced in place and keys stay unique.
            If index < 0 Then
                'binary search returns a negative number if not found
                index = Not (index)
            Else
                'if one is found, remove it then reAdd it (this handles upgrading/overwriting)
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
        ''' <see cref="List(Of T).AddRange"/>
        ''' </summary>
        ''' <param name="collection"><see cref="List(Of T).AddRange"/></param>
        Public Overloads Sub AddRange(ByVal collection As IEnumerable(Of SYMENIAGraphTemplate))
            For Each element In collection
                'use the Add function here so that collisions are handled
                Add(element)
            Next
        End Sub

        ''' <summary>
        ''' <see cref="List(Of T).Insert"/>
        ''' </summary>
        ''' <param name="index"><see cref="List(Of T).Insert"/></param>
        ''' <param name="item"><see cref="List(Of T).Insert"/></param>
        Public Overloads Sub Insert(ByVal index As Integer, ByVal item As SYMENIAGraphTemplate)
            ' The position is used as given and key order is not checked, so an out-of-order
            ' insert makes later BinarySearch lookups miss. Like the other Overloads members here,
            ' this is bypassed when the object is called through a List(Of SYMENIAGraphTemplate)
            ' reference.
            MyBase.Insert(index, item)
            _notSaved = True
        End Sub

        ''' <summary>
        ''' <see cref="List(Of T).Remove"/>
        ''' </summary>
        ''' <param name="item"><see cref="List(Of T).Remove"/></param>
        Public Overloads Function Remove(ByVal item As SYMENIAGraphTemplate) As Boolean
            ' The flag is set even when the item is not in the list.
            _notSaved = True
            Return MyBase.Remove(item)
        End Function

        ''' <summary>
        ''' Removes the template with the specified key.
        ''' </summary>
        ''' <param name="graphKey">Key of the template to remove.</param>
        Public Function RemoveByKey(ByVal graphKey As Integer) As Boolean
            ' A key-only probe is enough because the comparer looks at nothing else.
            Dim t As New SYMENIAGraphTemplate(New SYMENIA_SOFTWARE() {}, graphKey)
            Dim index As Integer = BinarySearch(t, New SYMENIAGraphTemplateByKeyComparer)

            If index < 0 Then
                'if index is negative, we didn't find the item in the list
                index = Not (index)
                Return False
            End If

            RemoveAt(index)
            Return True
        End Function

        ''' <summary>
        ''' <see cref="List(Of T).RemoveAt"/>
        ''' </summary>
        ''' <param name="index"><see cref="List(Of T).RemoveAt"/></param>
        Public Overloads Sub RemoveAt(ByVal index As Integer)
            MyBase.RemoveAt(index)
            _notSaved = True
        End Sub

        ''' <summary>
        ''' <see cref="List(Of T).Item"/>
        ''' </summary>
        Default Public Overloads Property Item(ByVal index As Integer) As SYMENIAGraphTemplate
            Get
                Return MyBase.Item(index)
            End Get
            Set(value As SYMENIAGraphTemplate)
                MyBase.Item(index) = value
                _notSaved = True
            End Set
        End Property

        ''' <summary>
        ''' Fetches a GraphTemplate by its key.
        ''' </summary>
        ReadOnly Property ItemByKey(graphKey As Integer) As SYMENIAGraphTemplate
            Get
                Dim m As SYMENIAGraphTemplate = Nothing

                'first see if we return something from the default list
                For Each t In _defaultTemplates
                    ' The loop does not stop at a match, so when two defaults share a key (399 is
                    ' listed for LANROREN and SVDESIGNER) the last one in the array is copied,
                    ' whatever the current product.
                    If graphKey = t.Key Then
                        m = New SYMENIAGraphTemplate(t)
                    End If
                Next

                If m Is Nothing Then
                    'we didn't find a default template, look for it by key
                    m = New SYMENIAGraphTemplate(New SYMENIA_SOFTWARE() {}, graphKey)
                End If

                ' Reading this property inserts a template when the key is missing, either a copy
                ' of a default or an empty one with that key, and so marks the list unsaved. Use
                ' ExistsByKey to test without adding.
                Dim index As Integer = BinarySearch(m, New SYMENIAGraphTemplateByKeyComparer)
                If index < 0 Then
                    'if index is negative, we didn't find our GraphTemplate, add it to the list now
                    index = Not (index)
                    Insert(index, m)
                End If
                Return MyBase.Item(index)
            End Get
        End Property

        ''' <summary>
        ''' Fetches a GraphTemplate by its Name.
        ''' </summary>
        ReadOnly Property ItemByName(name As String) As SYMENIAGraphTemplate
            Get
                For Each t In Me
                    ' Returns the first exact match, with no trimming, or Nothing if none matches.
                    If t.Name = name Then
                        Return t
                    End If
                Next
                Return Nothing
            End Get
        End Property

        ''' <summary>
        ''' <see cref="List(Of T).Reverse"/>
        ''' </summary>
        Public Overloads Sub Reverse()
            MyBase.Reverse()
            _notSaved = True
        End Sub

        ''' <summary>
        ''' <see cref="List(Of T).Reverse"/>
        ''' </summary>
        ''' <param name="index">
        ''' <see cref="List(Of T).Reverse(Integer, Integer)"/>
        ''' </param>
        ''' <param name="count">
        ''' <see cref="List(Of T).Reverse(Integer, Integer)"/>
        ''' </param>
        Public Overloads Sub Reverse(ByVal index As Integer, ByVal count As Integer)
            MyBase.Reverse(index, count)
            _notSaved = True
        End Sub

        ''' <summary>
        ''' <see cref="List(Of T).Sort()"/>
        ''' </summary>
        Public Overloads Sub Sort()
            MyBase.Sort()
            _notSaved = True
        End Sub

        ''' <summary>
        ''' <see cref="List(Of T).Sort(IComparer(Of T))"/>
        ''' </summary>
        ''' <param name="comparer">
        ''' <see cref="List(Of T).Sort(IComparer(Of T))"/>
        ''' </param>
        Overloads Sub Sort(ByVal comparer As IComparer(Of SYMENIAGraphTemplate))
            MyBase.Sort(comparer)
            _notSaved = True
        End Sub

        ''' <summary>
        ''' <see cref="List(Of T).Sort(Integer, Integer, IComparer(Of T))"/>
        ''' </summary>
        ''' <param name="index">
        ''' <see cref="List(Of T).Sort(Integer, Integer, IComparer(Of T))"/>
        ''' </param>
        ''' <param name="count">
        ''' <see cref="List(Of T).Sort(Integer, Integer, IComparer(Of T))"/>
        ''' </param>
        ''' <param name="comparer">
        ''' <see cref="List(Of T).Sort(Integer, Integer, IComparer(Of T))"/>
        ''' </param>
        Overloads Sub Sort(ByVal index As Integer, ByVal count As Integer, ByVal comparer As IComparer(Of SYMENIAGraphTemplate))
            MyBase.Sort(index, count, comparer)
            _notSaved = True
        End Sub

        ''' <summary>
        ''' <see cref="List(Of T).Sort(Comparison(Of T))"/>
        ''' </summary>
        ''' <param name="comparison">
        ''' <see cref="List(Of T).Sort(Comparison(Of T))"/>
        ''' </param>
        Overloads Sub Sort(ByVal comparison As Comparison(Of SYMENIAGraphTemplate))
            MyBase.Sort(comparison)
            _notSaved = True
        End Sub

        ''' <summary>
        ''' Sorts the templates by their Key.
        ''' </summary>
        Sub SortByKey()
            MyBase.Sort(New SYMENIAGraphTemplateByKeyComparer)
            _notSaved = True
        End Sub


        ''' <summary>
        ''' Returns true if the template list contains the specified key.
        ''' </summary>
        '''<param name="graphKey">Key to search for.</param>
        Public Function ExistsByKey(ByVal graphKey As Integer) As Boolean
            Dim t As New SYMENIAGraphTemplate(New SYMENIA_SOFTWARE() {}, graphKey)
            Dim index As Integer = BinarySearch(t, New SYMENIAGraphTemplateByKeyComparer)
            Return (index >= 0)
        End Function

        ''' <summary>
        ''' Returns true if the template list contains the specified name.
        ''' </summary>
        '''<param name="name">Name to search for.</param>
        Public Function ExistsByName(ByVal name As String) As Boolean
            ' Only the argument is trimmed; stored names are compared as they are. A Nothing name
            ' throws on Trim.
            Dim tName = name.Trim
            For Each t In Me
                If t.Name = tName Then
                    Return True
                End If
            Next
            Return False
        End Function

        ''' <summary>
        ''' Returns a unique name for a Graph Template. The first choice will be baseName.
        ''' </summary>
        ''' <param name="baseName">The ideal name desired.</param>
        ''' <returns>A string containing a unique name for a new Graph Template</returns>
        Public Function GetUniqueName(ByVal baseName As String, ByVal tag As String) As String
            ' Integer.MinValue marks that no name has matched yet, so the result can be baseName
            ' itself.
            Dim highestNumberUsed = Integer.MinValue
            Return GetUniqueName(baseName, tag, highestNumberUsed)
        End Function

        ''' <summary>
        ''' Returns a unique name for a Graph Template.
        ''' </summary>
        Private Function GetUniqueName(ByVal baseName As String, ByVal tag As String, ByRef highestIndexSoFar As Integer) As String
            For Each t In Me
                Dim indexFound As Integer = 0
                Dim baseToMatch = baseName & tag
                ' An exact baseName counts as number 0, so the first numbered name is 1. A name
                ' with the prefix followed by text that is not a whole number is ignored.
                If t.Name = baseName Then
                    'if we found a template with a name matching the baseName exactly
                    'then the highestNumberSoFar found should be at least zero
                    highestIndexSoFar = Math.Max(highestIndexSoFar, 0)
                ElseIf t.Name IsNot Nothing AndAlso t.Name.StartsWith(baseToMatch) AndAlso Integer.TryParse(t.Name.Substring(baseToMatch.Length), indexFound) Then
                    'if we found a template with a name matching the baseName + tag + number
                    'then the highestNumberSoFar found should be at least that high
                    highestIndexSoFar = Math.Max(highestIndexSoFar, indexFound)
                End If
            Next

            'the result will be the baseName + tag + one more than the highest value found so far
            If highestIndexSoFar = Integer.MinValue Then
                Return baseName
            Else
                ' Example with baseName "Heat" and tag "_": with no "Heat" or "Heat_n" names the
                ' result is "Heat". With only "Heat", the highest is 0 and the result is "Heat_1".
                ' With "Heat" and "Heat_2" the result is "Heat_3"; a missing "Heat_1" is not
                ' reused.
                Return String.Format("{0}{1}{2}", baseName, tag, (highestIndexSoFar + 1).ToString)
            End If
        End Function

        ''' <summary>
        ''' Remove any default templates that the provider does not use.
        ''' </summary>
        Sub HideDefaultTemplates()
            For Each t In _defaultTemplates
                ' ExistsByKey is tested first so ItemByKey cannot insert the default it is looking
                ' for. The equality operator compares key and name only, so an entry whose name
                ' differs from the default is kept.
                If ExistsByKey(t.Key) AndAlso ItemByKey(t.Key) = t Then
                    RemoveByKey(t.Key)
                End If
            Next
        End Sub

        ''' <summary>
        ''' Any report template will be omitted.
        ''' </summary>
        Sub HideReportTemplates()
            ' Walking backwards keeps the indices of unvisited entries fixed as RemoveAt shifts
            ' later items down. Report keys are 0 to 99999, which includes every built-in default
            ' key here (384 to 399), so those are removed too.
            For n = Count - 1 To 0 Step -1
                If MyBase.Item(n).IsKeyReport Then
                    RemoveAt(n)
                End If
            Next
        End Sub

        ''' <summary>
        ''' Any custom templates will be omitted.
        ''' </summary>
        Sub HideCustomTemplates()
            ' Same backward walk; custom keys are 100000 and above.
            For n = Count - 1 To 0 Step -1
                If MyBase.Item(n).IsKeyCustom Then
                    RemoveAt(n)
                End If
            Next
        End Sub

        ''' <summary>
        ''' Returns true if the list or any of its templates has changes that have not been saved.
        ''' </summary>
        Overridable Function NeedsSaving() As Boolean
            ' Each template's own flag is checked as well as the list's, so an edit inside a
            ' template counts even when the list is unchanged. A new list starts unsaved.
            For Each m In Me
                If m.NeedsSaving Then
                    Return True
                End If
            Next
            Return _notSaved
        End Function

        ''' <summary>
        ''' Marks the list and all of its templates as saved.
        ''' </summary>
        Overridable Sub MarkAsSaved()
            For Each m In Me
                m.MarkAsSaved()
            Next
            _notSaved = False
        End Sub

        ''' <summary>
        ''' Public method used to copy this class.
        ''' </summary>
        ''' <param name="obj">The class that needs to be copied.</param>
        Overridable Sub MemberCopy(ByVal obj As Object)
            ' Copying onto itself is skipped because Clear would empty the source first. A source
            ' of another type throws InvalidCastException.
            If Not ReferenceEquals(Me, obj) Then
                Dim l As SYMENIAGraphTemplateList = DirectCast(obj, SYMENIAGraphTemplateList)

                Me.Clear()
                _notSaved = True
                For Each m In l
                    ' Each copy goes through Add, so the result is sorted by key with duplicate
                    ' keys collapsed to the last one, even if the source was unordered.
                    Add(New SYMENIAGraphTemplate(m))
                Next
            End If
        End Sub

        ''' <summary>
        ''' Ensures that the templates are unique and ordered by Key.  Also adds the default templates that the
        ''' current product uses.
        ''' </summary>
        Sub Validate()
            ' Sorting comes first because duplicate removal only compares neighbours, and
            ' ExistsByKey and Add need key order. List.Sort is not stable, so which of several
            ' entries with one key survives does not depend on their earlier order.
            SortByKey()

            'remove duplicate entries
            For n = Count - 1 To 1 Step -1
                If MyBase.Item(n).Key = MyBase.Item(n - 1).Key Then
                    RemoveAt(n)
                End If
            Next

            'add missing defaults
            For Each t In _defaultTemplates
                ' Defaults for other products are not added. An existing entry with a default key
                ' is kept whatever its product.
                If Not ExistsByKey(t.Key) Then
                    If t.RelevantForProduct Then
                        Add(New SYMENIAGraphTemplate(t))
                    End If
                Else
                    'update the names of the default template (in case we change the spelling)
                    If ItemByKey(t.Key).Name <> t.Name Then
                        ' ExistsByKey was true, so ItemByKey returns the existing entry here
                        ' without inserting. Any name that differs from the default's current
                        ' name, including an empty one, is replaced.
                        ItemByKey(t.Key).Name = t.Name
                    End If
                End If
            Next

            'duplicate entries may have been removed and default entries added, ensure each template is still valid
            For Each m In Me
                ' Runs after the additions so that newly added defaults are validated too.
                m.Validate()
            Next
        End Sub
    End Class

End Namespace
