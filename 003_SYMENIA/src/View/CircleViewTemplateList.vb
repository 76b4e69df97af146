Imports System.Drawing

Namespace View
    ''' <summary>
    ''' Contains information refeerable by effective key for drawing SymbolItem objects.
    ''' </summary>
    <Serializable()> Public Class CircleViewTemplateList
        Inherits List(Of CircleViewTemplate)

        ''' <summary>
        ''' Global list of default templates
        ''' </summary>
        Private _defaultTemplates() As CircleViewTemplate = {New CircleViewTemplate(New GlobalSettings.SYMENIA_SOFTWARE() {GlobalSettings.SYMENIA_SOFTWARE.LANROREN}, 195, "Tunnel"), _
                                                             New CircleViewTemplate(New GlobalSettings.SYMENIA_SOFTWARE() {GlobalSettings.SYMENIA_SOFTWARE.LANROREN}, 190, "ArtDot", System.Drawing.Color.Red), _
                                                             New CircleViewTemplate(New GlobalSettings.SYMENIA_SOFTWARE() {GlobalSettings.SYMENIA_SOFTWARE.LANROREN}, 189, "ArtPolygon")}

        ''' <summary>
        ''' Starts True so a new or copied list reports that it needs saving before anything is
        ''' changed.
        ''' </summary>
        Private _notSaved As Boolean = True

        ''' <summary>
        ''' Create the list, with predefined key values
        ''' </summary>
        ''' <remarks>
        ''' Each template will have special pen, color, brush, etc. attached to it to do the drawing.
        ''' </remarks>
        Public Sub New()
            MyBase.New()

        End Sub

        Public Sub New(ByVal p As CircleViewTemplateList)
            MyBase.New()
            ' MemberCopy re-adds through Add, so the copy comes out sorted by key with same-key
            ' duplicates collapsed.
            Me.MemberCopy(p)
        End Sub

        ''' <summary>
        ''' Adds the symbol to the list if it hasn't already been defined, taking the most appropriate spot according to 
        ''' the "BinarySearch" code (used by the List object to place one of these things in the list).
        ''' </summary>
        ''' <param name="item"></param>
        Public Overloads Sub Add(ByVal item As CircleViewTemplate)
            ' BinarySearch only gives correct answers while the list is sorted by key. Add keeps
            ' that order, but Insert, the indexer setter, Reverse and Sort with another comparer
            ' can break it. SortByKey restores it.
            Dim i As Integer = MyBase.BinarySearch(item, New CircleViewTemplateByKeyComparer())
            ' A negative result is the bitwise complement of the insertion point, and Xor -1 turns
            ' it back. A match is removed first so the new item takes its place, which means a key
            ' is never held twice through Add.
            If i < 0 Then i = i Xor (-1) Else MyBase.RemoveAt(i)    ' If 'i' is < 0, then don't replace the one that's already in the list
            ' An index equal to Count means the item sorts after every existing key.
            If (i = Me.Count) Then MyBase.Add(item) Else MyBase.Insert(i, item)
            _notSaved = True
        End Sub

        Public Overloads Sub AddRange(ByVal collection As IEnumerable(Of CircleViewTemplate))
            For Each stx In collection : Me.Add(stx) : Next
        End Sub

        Public Overloads Sub Insert(ByVal index As Integer, ByVal item As CircleViewTemplate)
            MyBase.Insert(index, item)
            _notSaved = True
        End Sub

        Public Overloads Function Remove(ByVal item As CircleViewTemplate) As Boolean
            _notSaved = True
            Return MyBase.Remove(item)
        End Function

        Public Function RemoveByKey(ByVal circleKey As Integer) As Boolean
            Dim keyTemplate As New CircleViewTemplate(New GlobalSettings.SYMENIA_SOFTWARE() {}, circleKey), index As Integer
            index = MyBase.BinarySearch(keyTemplate, New CircleViewTemplateByKeyComparer())
            If index < 0 Then index = index Xor (-1) : Return False
            Me.RemoveAt(index)
            Return True
        End Function

        Public Overloads Sub RemoveAt(ByVal index As Integer)
            MyBase.RemoveAt(index)
            _notSaved = True
        End Sub

        Default Public Overloads Property Item(ByVal index As Integer) As CircleViewTemplate
            Get
                Return MyBase.Item(index)
            End Get
            Set(ByVal value As CircleViewTemplate)
                MyBase.Item(index) = value
                _notSaved = True
            End Set
        End Property

        ''' <summary>
        ''' This getter can change the list. A missing key is inserted, using a copy of the matching
        ''' default if there is one, otherwise an empty template. The insert also marks the list as
        ''' unsaved.
        ''' </summary>
        Public ReadOnly Property ItemByKey(ByVal circleKey As Integer) As CircleViewTemplate
            Get
                Dim v As CircleViewTemplate = Nothing

                ' If we find a default template id matching this key, grab it and move on.
                For Each predefGst As CircleViewTemplate In _defaultTemplates
                    If circleKey = predefGst.Key Then v = New CircleViewTemplate(predefGst)
                Next

                ' If we didn't find a match, build a dumby template so that we can search for the item.
                If v Is Nothing Then v = New CircleViewTemplate(New GlobalSettings.SYMENIA_SOFTWARE() {}, circleKey)

                ' Set up to search ----
                Dim index2 As Integer = MyBase.BinarySearch(v, New CircleViewTemplateByKeyComparer())

                ' If we need to insert the new item, make the adjustments for this.
                If index2 < 0 Then index2 = index2 Xor (-1) : Me.Insert(index2, v)
                ' Return the thing we're looking for, whether it was freshly inserted or already existed.
                Return MyBase.Item(index2)
            End Get
        End Property

        ''' <summary>
        ''' Names must match exactly, with no trimming, unlike ExistsByName. Returns Nothing when no
        ''' template has the name.
        ''' </summary>
        Public ReadOnly Property ItemByName(ByVal name As String) As CircleViewTemplate
            Get
                For Each template In Me
                    If template.Name = name Then
                        Return template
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

        Public Overloads Sub Sort(ByVal comparer As IComparer(Of CircleViewTemplate))
            MyBase.Sort(comparer)
            _notSaved = True
        End Sub

        Public Overloads Sub Sort(ByVal index As Integer, ByVal count As Integer, ByVal comparer As IComparer(Of CircleViewTemplate))
            MyBase.Sort(index, count, comparer)
            _notSaved = True
        End Sub

        Public Overloads Sub Sort(ByVal comparison As Comparison(Of CircleViewTemplate))
            MyBase.Sort(comparison)
            _notSaved = True
        End Sub


        Public Sub SortByKey()
            MyBase.Sort(New CircleViewTemplateByKeyComparer)
            _notSaved = True
        End Sub

        Public Function ExistsByKey(ByVal circleKey As Integer) As Boolean
            Return MyBase.BinarySearch(New CircleViewTemplate(New GlobalSettings.SYMENIA_SOFTWARE() {}, circleKey), New CircleViewTemplateByKeyComparer()) >= 0
        End Function
        Public Function ExistsByName(ByVal name As String) As Boolean
            ' A Nothing name throws here. Only the argument is trimmed, not the stored names.
            Dim nm As String = name.Trim()
            For Each stx In Me
                If stx.Name = nm Then
                    Return True
                End If
            Next
            Return False

        End Function

        ''' <summary>
        ''' Tries to find unique name for given base name.  If <code>baseName</code> is not unique, attempts will be made by
        ''' appending digits 1 through INT_MAX to the end of the base name until a unique string is found.
        ''' </summary>
        ''' <param name="baseName">A name (e.g. "MyCoolView")</param>
        ''' <param name="tag">A tag to include after the base name (e.g. "_COPY")</param>
        ''' <returns>The base name itself if it doesn't exist in any template in list, or base name + tag + n where n is the
        ''' ordinal number such that base name + tag + n is unique amongst current names in list.</returns>
        ''' <remarks>ByDesign, the highest ordinal number n such that base name + tag + n is not unique amongst current names is
        ''' increased by 1 to make the template name unique in the list.  This means that a user repeatedly copying a ViewSetting
        ''' will see the names created in the system change if the user first deletes a copy from earlier in the series.  E.g.
        ''' if there are views named "MyCoolView", "MyCoolView_COPY1", "MyCoolView_COPY2", and "MyCoolView_COPY3" in the system,
        ''' and the user duplicates "MyCoolView_COPY2", the new name generated here will be "MyCoolView_COPY4".  If the user deletes
        ''' "MyCoolView_COPY4" from the system before repeteadly copying the view again, the second time the user copies the view
        ''' to a (sub)set of templates, the new name created here will also be "MyCoolView_COPY4".</remarks>
        Public Function GetUniqueName(ByVal baseName As String, ByVal tag As String) As String
            ' Integer.MinValue means no template matched the base name or a suffixed form, so the
            ' base name is returned unchanged.
            Dim highestIndexSoFar As Integer = Integer.MinValue
            Return GetUniqueName(baseName, tag, highestIndexSoFar)
        End Function

        Private Function GetUniqueName(ByVal baseName As String, ByVal tag As String, ByRef highestIndexSoFar As Integer) As String
            ' Example with tag "_COPY" and names "View", "View_COPY1" and "View_COPY3": the
            ' highest number is 3, so "View_COPY4" is returned. If only "View" exists, the highest
            ' is 0 and the result is "View_COPY1".
            For Each igt In Me
                Dim index As Integer = 0
                Dim prefix As String = baseName & tag
                If igt.Name = baseName Then
                    highestIndexSoFar = Math.Max(highestIndexSoFar, 0)
                ElseIf igt.Name IsNot Nothing AndAlso igt.Name.StartsWith(prefix) AndAlso Integer.TryParse(igt.Name.Substring(prefix.Length), index) Then
                    highestIndexSoFar = Math.Max(highestIndexSoFar, index)
                End If
            Next
            If highestIndexSoFar = Integer.MinValue Then
                Return baseName
            End If
            Return String.Format("{0}{1}{2}", baseName, tag, (highestIndexSoFar + 1).ToString())
        End Function
        ''' <summary>
        ''' Finds any of the default templates that are still in the list (since their fields might have
        ''' changed) and take them out
        ''' </summary>
        Public Sub HideDefaultTemplates()
            For Each viewTemplate As CircleViewTemplate In _defaultTemplates
                ' ExistsByKey must run first because ItemByKey inserts a missing key. Only copies
                ' equal to their default are removed, so edited ones stay.
                If Me.ExistsByKey(viewTemplate.Key) AndAlso Me.ItemByKey(viewTemplate.Key) = viewTemplate Then Me.RemoveByKey(viewTemplate.Key)
            Next
        End Sub

        ''' <summary>
        ''' Do a "find" on all the elements in the list, looking for those whose key matches a key in the
        ''' <code>_defaultTemplates</code> array and doesn't match a member of that array by name.  Those whose
        ''' keys appear in the list and whose names do NOT match their corresponding member of the
        ''' <code>_defaultTemplates</code> array are potentially customized by the user, and are called
        ''' Report Templates
        ''' </summary>
        Public Sub HideReportTemplates()
            ' Walks backwards so RemoveAt never shifts an item that has not been visited yet.
            For i As Integer = Me.Count - 1 To 0 Step -1
                If MyBase.Item(i).IsKeyReport Then Me.RemoveAt(i)
            Next
        End Sub

        ''' <summary>
        ''' Takes all of the ones that aren't still in the default lists and takes them out.
        ''' </summary>
        Public Sub HideCustomTemplates()
            For i As Integer = Me.Count - 1 To 0 Step -1
                If MyBase.Item(i).IsKeyCustom Then Me.RemoveAt(i)
            Next
        End Sub

        Public Overridable Function NeedsSaving() As Boolean
            ' The list needs saving if any template changed or the list itself changed.
            For Each s As CircleViewTemplate In Me
                If s.NeedsSaving Then Return True
            Next
            Return _notSaved
        End Function

        Public Overridable Sub MarkAsSaved()
            For Each s As CircleViewTemplate In Me
                s.MarkAsSaved()
            Next
            _notSaved = False
        End Sub

        Public Overridable Sub MemberCopy(ByVal obj As Object)
            ' Copying from itself would Clear the source before reading it.
            If Me Is obj Then Exit Sub
            Dim t As CircleViewTemplateList = obj
            Clear()
            _notSaved = True
            For Each v As CircleViewTemplate In t
                Add(New CircleViewTemplate(v))
            Next
        End Sub

        ''' <summary>
        ''' This gets called immediately before saving the set of templates to disk.
        ''' Over time, as new lists of templates get added back to a group of lists that have
        ''' been saved by older software, every once in a while some junky stuff gets created in 
        ''' the templates list.  This function's main goal is to root out and eliminate all of 
        ''' this junky stuff before it gets saved to disk.
        ''' </summary>
        Public Sub Validate()
            ' "Report Templates" used to automatically get added to the master list.  Bug has been
            ' fixed.  However, old versions of the program polluted user data by adding these templates and
            ' their settings to the master list of templates and saving them as part of the user data.
            ' A side effect of this pollution is that the lists remained stuck -- default template values
            ' for these templates were added to the lists (back into the pool of templates that were
            ' supposed to be stuff only the end user cared enough about to save).  This kept the newer
            ' software from benefitting from new changes to the default values for these templates.

            ' This purportedly fixes the problem.
            ' First, do a reverse pass through the list so that removing templates that are "report templates"
            ' doesn't skip over elements of the list, count the number of occurrences of each default template
            ' and create a dictionary mapping template key to number of occurrences.
            Dim occurrenceMap As Dictionary(Of Integer, Integer) = New Dictionary(Of Integer, Integer)()
            ' Removes report-key templates still holding default settings and custom-key templates
            ' with no name. Their keys are recorded so that defaults can be reapplied below.
            For i As Integer = Me.Count() - 1 To 0 Step -1
                If (MyBase.Item(i).IsKeyReport() AndAlso MyBase.Item(i).HasDefaultSettings()) OrElse (MyBase.Item(i).IsKeyCustom() And String.IsNullOrEmpty(MyBase.Item(i).Name())) Then
                    If occurrenceMap.ContainsKey(MyBase.Item(i).Key) Then
                        occurrenceMap.Item(MyBase.Item(i).Key) += 1
                    Else
                        occurrenceMap.Add(MyBase.Item(i).Key, 1)
                    End If
                    Me.RemoveAt(i)
                End If
            Next

            ' Next, sort the list so that duplicate keys show up adjacent to one another.  Loop over the list a second
            ' time, looking super carefully for duplicate keys.  Remove de-duped keys from the list.
            Me.SortByKey()
            ' Keeps the lowest-index template of each run of equal keys. List.Sort is not stable,
            ' so which duplicate survives does not follow the earlier order.
            For i As Integer = Me.Count() - 1 To 1 Step -1
                Dim duplicate As CircleViewTemplate = MyBase.Item(i)
                If duplicate.Key = MyBase.Item(i - 1).Key Then
                    Me.RemoveAt(i)
                End If
            Next

            ' Restore the "Report Templates" to product lists -- but only if they belong to the list.
            For Each defaultSTX As CircleViewTemplate In _defaultTemplates
                If Not Me.ExistsByKey(defaultSTX.Key()) Then
                    ' A missing default is added back only for the current product. If a polluted
                    ' copy of it was removed above, its default settings are reapplied.
                    If defaultSTX.RelevantForProduct Then
                        Me.Add(New CircleViewTemplate(defaultSTX))
                        If occurrenceMap.ContainsKey(defaultSTX.Key()) Then
                            Me.ItemByKey(defaultSTX.Key()).ApplyDefaultSettings()
                        End If
                    End If
                Else
                    ' A Nothing name also compares equal to "" here, so it is refilled too.
                    If Me.ItemByKey(defaultSTX.Key()).Name() = "" Then
                        ' If the user accidentally deleted the template name for a template, then
                        ' copy it from the defaults.
                        Me.ItemByKey(defaultSTX.Key()).Name = defaultSTX.Name
                    End If
                End If
            Next

            ' Check to see that everything inside each list is peachy keen too.
            For Each s As CircleViewTemplate In Me
                ' Per-template checks run last, after removal and de-duplication, so every
                ' template checked is one that will be saved.
                s.Validate()
            Next
        End Sub

    End Class
End Namespace
