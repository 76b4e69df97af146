' Keeps a list of point display templates ordered by integer key so key lookups can use binary
' search, and tracks whether the list or any template in it has changed since the last save. The
' shadowed mutators set a shared unsaved flag; NeedsSaving combines that flag with each template's
' own state, and MarkAsSaved clears both. A fixed table of built-in templates supplies copies when
' a key is looked up and when Validate restores missing entries. The key-based members assume key
' order. Add keeps that order, and SortByKey or Validate restore it after index-based edits or
' other sorts.
Imports SYMENIA.SVSFEModels

Namespace View
    ''' <summary>
    ''' Each instance carries its own table of built-in templates. Some are tagged for one software
    ''' product and others carry an empty product array. Keys in that table are distinct, so a key
    ''' matches at most one default.
    ''' </summary>
    <Serializable>
    Public Class PointViewTemplateList
        Inherits List(Of PointViewTemplate)
        ''' <summary>
        ''' List of defaults in case they don't exist.
        ''' </summary>
        Private _defaultTemplates() As PointViewTemplate = {
                                                            New PointViewTemplate({GlobalSettings.SYMENIA_SOFTWARE.LANROREN}, 117, "FreezingFront"),
                                                            New PointViewTemplate({GlobalSettings.SYMENIA_SOFTWARE.LANROREN}, 116, "ContaminantFront"),
                                                            New PointViewTemplate({GlobalSettings.SYMENIA_SOFTWARE.LANROREN}, 115, "AirPressureFront"),
                                                            New PointViewTemplate({GlobalSettings.SYMENIA_SOFTWARE.LANROREN}, 114, "IceFront"),
                                                            New PointViewTemplate({GlobalSettings.SYMENIA_SOFTWARE.LANROREN}, 198, "Polyline"),
                                                            New PointViewTemplate({GlobalSettings.SYMENIA_SOFTWARE.LANROREN}, 197, "PiezometricLine"),
                                                            New PointViewTemplate({GlobalSettings.SYMENIA_SOFTWARE.LANROREN}, 196, "River"),
                                                            New PointViewTemplate({GlobalSettings.SYMENIA_SOFTWARE.LANROREN}, 195, "Tunnel"),
                                                            New PointViewTemplate({GlobalSettings.SYMENIA_SOFTWARE.LANROREN}, 194, "Well"),
                                                            New PointViewTemplate({GlobalSettings.SYMENIA_SOFTWARE.LANROREN}, 193, "WellScreen"),
                                                            New PointViewTemplate({GlobalSettings.SYMENIA_SOFTWARE.LANROREN}, 192, "ArtLine"),
                                                            New PointViewTemplate({GlobalSettings.SYMENIA_SOFTWARE.LANROREN}, 191, "FluxSection"),
                                                            New PointViewTemplate({GlobalSettings.SYMENIA_SOFTWARE.LANROREN}, 190, "ArtDot"),
                                                            New PointViewTemplate({GlobalSettings.SYMENIA_SOFTWARE.LANROREN}, 187, "ArtArc"),
                                                            New PointViewTemplate({GlobalSettings.SYMENIA_SOFTWARE.LANROREN}, 189, "ArtPolygon"),
                                                            New PointViewTemplate({GlobalSettings.SYMENIA_SOFTWARE.LANROREN}, 188, "ArtWorkArrowHead"),
                                                            New PointViewTemplate({GlobalSettings.SYMENIA_SOFTWARE.LANROREN}, 180, "LayerVector"),
                                                            New PointViewTemplate({GlobalSettings.SYMENIA_SOFTWARE.LANROREN}, 178, "LayerMesh"),
                                                            New PointViewTemplate({GlobalSettings.SYMENIA_SOFTWARE.LANROREN}, 177, "LayerRegion"),
                                                            New PointViewTemplate({GlobalSettings.SYMENIA_SOFTWARE.LANROREN}, 176, "LayerCross"),
                                                            New PointViewTemplate({GlobalSettings.SYMENIA_SOFTWARE.LANROREN}, 175, "LayerCross2"),
                                                            New PointViewTemplate({}, 400, "No Symbol"),
                                                            New PointViewTemplate({}, 398, "Filled Dot", GeneralDEF.POINT_SYMBOL.CIRCLE_FILLED, 6),
                                                            New PointViewTemplate({}, 397, "Filled Square", GeneralDEF.POINT_SYMBOL.SQUARE_FILLED, 6),
                                                            New PointViewTemplate({}, 279, "Large Filled Square", GeneralDEF.POINT_SYMBOL.SQUARE_FILLED, 16),
                                                            New PointViewTemplate({}, 139, "Crossed X", GeneralDEF.POINT_SYMBOL.CROSS_X, 10),
                                                            New PointViewTemplate({}, 126, "Large Filled Equilateral Up Triangle", GeneralDEF.POINT_SYMBOL.EQUILATERAL_UP_TRIANGLE_FILLED, 16),
                                                            New PointViewTemplate({GlobalSettings.SYMENIA_SOFTWARE.TAILINGSPLANNER}, 396, "Small Filled Square", SVSFEModels.GeneralDEF.POINT_SYMBOL.SQUARE_FILLED, 2),
                                                            New PointViewTemplate({GlobalSettings.SYMENIA_SOFTWARE.TAILINGSPLANNER}, 395, "Small Filled Equilateral Up Triangle", SVSFEModels.GeneralDEF.POINT_SYMBOL.EQUILATERAL_UP_TRIANGLE_FILLED, 2),
                                                            New PointViewTemplate({GlobalSettings.SYMENIA_SOFTWARE.TAILINGSPLANNER}, 394, "Small Crossed X", SVSFEModels.GeneralDEF.POINT_SYMBOL.CROSS_X, 2),
                                                            New PointViewTemplate({GlobalSettings.SYMENIA_SOFTWARE.TAILINGSPLANNER}, 393, "Small Filled Diamond", SVSFEModels.GeneralDEF.POINT_SYMBOL.DIAMOND_FILLED, 2),
                                                            New PointViewTemplate({GlobalSettings.SYMENIA_SOFTWARE.TAILINGSPLANNER}, 392, "Small Filled Circle", SVSFEModels.GeneralDEF.POINT_SYMBOL.CIRCLE_FILLED, 2),
                            New PointViewTemplate({}, 399, "Control Point", SVSFEModels.GeneralDEF.POINT_SYMBOL.CROSS_HAIRS, 10, Color.DarkGray),
                            New PointViewTemplate({}, 401, "Point Selection", SVSFEModels.GeneralDEF.POINT_SYMBOL.RETICLE, 15, 2, Color.OrangeRed),
                            New PointViewTemplate({GlobalSettings.SYMENIA_SOFTWARE.LANROREN}, 383, "Thick Red Crosshair", SVSFEModels.GeneralDEF.POINT_SYMBOL.CROSS_HAIRS, 15, 2, Color.Red),
                            New PointViewTemplate({GlobalSettings.SYMENIA_SOFTWARE.LANROREN}, 382, "Thick Blue Reticle", SVSFEModels.GeneralDEF.POINT_SYMBOL.RETICLE, 15, 2, Color.Blue),
                            New PointViewTemplate({GlobalSettings.SYMENIA_SOFTWARE.LANROREN}, 381, "GeoProMesh Node", SVSFEModels.GeneralDEF.POINT_SYMBOL.CIRCLE_FILLED, 4, Color.DarkGray),
                            New PointViewTemplate({GlobalSettings.SYMENIA_SOFTWARE.LANROREN}, 380, "SAFE Stress Points Node", SVSFEModels.GeneralDEF.POINT_SYMBOL.CIRCLE_FILLED, 4, Color.Green),
                            New PointViewTemplate({GlobalSettings.SYMENIA_SOFTWARE.LANROREN}, 379, "Axis Point", SVSFEModels.GeneralDEF.POINT_SYMBOL.RETICLE, 4, 2, Color.Red)
                        }

        ''' <summary>
        ''' A new list is empty and already counts as unsaved, because _notSaved starts True.
        ''' </summary>
        Public Sub New()
        End Sub

        ''' <summary>
        ''' Deep-copies another list through MemberCopy, so the new list ends up sorted by key and
        ''' marked unsaved.
        ''' </summary>
        Public Sub New(p As PointViewTemplateList)
            MemberCopy(p)
        End Sub

#Region "Custom Sort Functions"

        ''' <summary>
        ''' Inserts by key instead of appending, which keeps the list in key order. An item whose
        ''' key is already present replaces the old entry at the same position.
        ''' </summary>
        Public Shadows Sub Add(item As PointViewTemplate)
            Dim idx As Integer = Me.BinarySearch(item, New PointViewTemplateByKeyComparer)
            If idx < 0 Then
                ' BinarySearch returns the bitwise complement of the insertion point when the key
                ' is missing. Xor -1 turns it back into that point. For example, with keys 10, 20,
                ' 30, adding 25 gives -3, and -3 Xor -1 = 2, so the item goes between 20 and 30.
                idx = idx Xor -1
            Else
                ' The matching entry is removed first so the new item takes its slot. Adding key
                ' 20 to 10, 20, 30 removes index 1 and then inserts at index 1.
                MyBase.RemoveAt(idx)
            End If
            ' After a removal or for a key larger than all others, idx can equal Count, and the
            ' item is appended.
            If idx = Me.Count Then
                MyBase.Add(item)
            Else
                MyBase.Insert(idx, item)
            End If
            _notSaved = True
        End Sub

        ''' <summary>
        ''' Each item goes through the sorting Add, so the result stays in key order. A later item
        ''' with the same key replaces an earlier one.
        ''' </summary>
        Public Shadows Sub AddRange(collection As IEnumerable(Of PointViewTemplate))
            For Each item As PointViewTemplate In collection
                Me.Add(item)
            Next
        End Sub

        ''' <summary>
        ''' Places the item exactly at the caller's index without checking its key. Putting it out
        ''' of key order makes later binary searches by key unreliable until SortByKey runs.
        ''' </summary>
        Public Shadows Sub Insert(index As Integer, item As PointViewTemplate)
            MyBase.Insert(index, item)
            _notSaved = True
        End Sub

        ''' <summary>
        ''' The unsaved flag is set even when the item is not found and nothing is removed.
        ''' </summary>
        Public Shadows Function Remove(item As PointViewTemplate) As Boolean
            _notSaved = True
            Return MyBase.Remove(item)
        End Function

        ''' <summary>
        ''' Searches with a probe template that carries only the key. Returns False and leaves the
        ''' list untouched when no entry has that key.
        ''' </summary>
        Public Function RemoveByKey(pointKey As Integer) As Boolean
            Dim tempItem As New PointViewTemplate({}, pointKey)
            Dim idx As Integer = Me.BinarySearch(tempItem, New PointViewTemplateByKeyComparer)
            If idx < 0 Then
                idx = idx Xor -1
                Return False
            Else
                ' Goes through the shadowed RemoveAt, so a successful removal also marks the list
                ' unsaved.
                Me.RemoveAt(idx)
                Return True
            End If
        End Function

        Public Shadows Sub RemoveAt(index As Integer)
            MyBase.RemoveAt(index)
            _notSaved = True
        End Sub

        ''' <summary>
        ''' Assigning through the indexer marks the list unsaved. The new value's key is not checked
        ''' against its position.
        ''' </summary>
        Default Public Shadows Property Item(index As Integer) As PointViewTemplate
            Get
                Return MyBase.Item(index)
            End Get
            Set
                MyBase.Item(index) = Value
                _notSaved = True
            End Set
        End Property

        ''' <summary>
        ''' Never returns Nothing. A missing key is filled with a copy of the matching built-in
        ''' template, or with a blank template holding just the key. That entry is inserted at its
        ''' sorted position, so even a read can grow the list and mark it unsaved. For example,
        ''' reading key 398 on an empty list inserts a copy of "Filled Dot".
        ''' </summary>
        Public ReadOnly Property ItemByKey(pointKey As Integer) As PointViewTemplate
            Get
                Dim templateItem As PointViewTemplate = Nothing

                'Check if pointKey is a default SVO or LANROREN key
                For Each defaultT As PointViewTemplate In _defaultTemplates
                    If pointKey = defaultT.Key Then
                        templateItem = New PointViewTemplate(defaultT) 'Copy the default template
                    End If
                Next
                If templateItem Is Nothing Then
                    templateItem = New PointViewTemplate({}, pointKey) 'Return a blank PointViewTemplate corresponding to the key if it does not exist
                End If

                ' The probe built above is compared only by key. When the key is found, the stored
                ' entry is returned and the probe is discarded.
                Dim idx As Integer = Me.BinarySearch(templateItem, New PointViewTemplateByKeyComparer)
                If idx < 0 Then
                    idx = idx Xor -1
                    ' The shadowed Insert is used here, so the inserted entry also sets the
                    ' unsaved flag.
                    Me.Insert(idx, templateItem)
                End If
                Return MyBase.Item(idx)
            End Get
        End Property

        ''' <summary>
        ''' Linear scan that returns the first entry whose name equals the argument, or Nothing when
        ''' none does.
        ''' </summary>
        Public ReadOnly Property ItemByName(name As String) As PointViewTemplate
            Get
                For Each item As PointViewTemplate In Me
                    If item.Name = name Then
                        Return item
                    End If
                Next
                Return Nothing
            End Get
        End Property

#End Region

#Region "Sort Functions"
        Public Shadows Sub Reverse()
            MyBase.Reverse()
            _notSaved = True
        End Sub

        Public Shadows Sub Reverse(index As Integer, count As Integer)
            MyBase.Reverse(index, count)
            _notSaved = True
        End Sub

        Public Shadows Sub Sort()
            MyBase.Sort()
            _notSaved = True
        End Sub

        Public Shadows Sub Sort(comparer As IComparer(Of PointViewTemplate))
            MyBase.Sort(comparer)
            _notSaved = True
        End Sub

        Public Shadows Sub Sort(index As Integer, count As Integer, comparer As IComparer(Of PointViewTemplate))
            MyBase.Sort(index, count, comparer)
            _notSaved = True
        End Sub

        Public Shadows Sub Sort(comparison As Comparison(Of PointViewTemplate))
            MyBase.Sort(comparison)
            _notSaved = True
        End Sub

        ''' <summary>
        ''' Restores the key order that Add, RemoveByKey, ItemByKey and ExistsByKey rely on. The
        ''' other Sort overloads may leave the list in a different order.
        ''' </summary>
        Public Overloads Sub SortByKey()
            MyBase.Sort(New PointViewTemplateByKeyComparer)
            _notSaved = True
        End Sub

#End Region

#Region "Search Functions"

        ''' <summary>
        ''' Unlike ItemByKey, this only searches and never inserts anything.
        ''' </summary>
        Public Function ExistsByKey(pointKey As Integer) As Boolean
            Dim idx As Integer = Me.BinarySearch(New PointViewTemplate({}, pointKey), New PointViewTemplateByKeyComparer)
            Return idx >= 0
        End Function

        ''' <summary>
        ''' Only the argument is trimmed. Stored names are compared as they are.
        ''' </summary>
        Public Function ExistsByName(name As String) As Boolean
            Dim localname As String = name.Trim
            For Each item As PointViewTemplate In Me
                If item.Name = localname Then Return True
            Next
            Return False
        End Function

        ''' <summary>
        ''' Starting at Integer.MinValue marks "no name matched yet", which the private overload
        ''' uses to return baseName unchanged.
        ''' </summary>
        Public Function GetUniqueName(baseName As String, tag As String) As String
            'first find the currently highest index
            Dim highestIndex As Integer = Integer.MinValue
            Return GetUniqueName(baseName, tag, highestIndex)
        End Function

        ''' <summary>
        ''' baseName alone counts as index 0, and names of the form baseName &amp; tag &amp; integer
        ''' count as that integer. The result is one past the highest index found. With baseName
        ''' "Temp" and tag "_", the names "Temp" and "Temp_3" give "Temp_4", and only "Temp" gives
        ''' "Temp_1".
        ''' </summary>
        Private Function GetUniqueName(baseName As String, tag As String, ByRef highestIndexSoFar As Integer) As String
            For Each item As PointViewTemplate In Me
                Dim index As Integer = 0
                Dim patternPrev As String = baseName & tag
                If item.Name = baseName Then
                    highestIndexSoFar = Math.Max(highestIndexSoFar, 0)
                ElseIf item.Name IsNot Nothing AndAlso item.Name.StartsWith(patternPrev) AndAlso Integer.TryParse(item.Name.Substring(patternPrev.Length), index) Then
                    highestIndexSoFar = Math.Max(highestIndexSoFar, index)
                End If
            Next
            ' No entry matched either form, so baseName itself is still free.
            If highestIndexSoFar = Integer.MinValue Then
                Return baseName
            Else
                Return String.Format("{0}{1}{2}", baseName, tag, (highestIndexSoFar + 1).ToString) 'ugly.. but should work
            End If
        End Function

        ''' <summary>
        ''' Checking ExistsByKey first matters because ItemByKey would insert a missing default just
        ''' to compare it. AndAlso short-circuits so that insertion never happens.
        ''' </summary>
        Public Sub HideDefaultTemplates()
            For Each dT As PointViewTemplate In _defaultTemplates
                ' The list holds only copies of the defaults, so an entry is compared by value; only
                ' entries still equal to their default are removed, so edited ones stay.
                If ExistsByKey(dT.Key) AndAlso ItemByKey(dT.Key) = dT Then
                    RemoveByKey(dT.Key)
                End If
            Next
        End Sub

        Public Sub HideReportTemplates()
            ' Walks backwards so that removing an entry does not shift the indices still to be
            ' visited.
            For idx As Integer = Me.Count - 1 To 0 Step -1
                If Me.Item(idx).IsKeyReport Then
                    Me.RemoveAt(idx)
                End If
            Next
        End Sub

        Public Sub HideCustomTemplates()
            ' Walks backwards for the same reason as HideReportTemplates; each removal marks the
            ' list unsaved.
            For idx As Integer = Me.Count - 1 To 0 Step -1
                If Me.Item(idx).IsKeyCustom Then
                    Me.RemoveAt(idx)
                End If
            Next
        End Sub
#End Region

#Region "Saving Functions"

        ''' <summary>
        ''' List-level dirty flag shared by all shadowed mutators. It is cleared only by
        ''' MarkAsSaved.
        ''' </summary>
        Dim _notSaved As Boolean = True
        ''' <summary>
        ''' Reports True if any template reports it needs saving, even when the list's own flag is
        ''' clear.
        ''' </summary>
        Public Overridable Function NeedsSaving() As Boolean
            For Each item As PointViewTemplate In Me
                If item.NeedsSaving Then Return True
            Next
            Return _notSaved
        End Function

        ''' <summary>
        ''' Clears each template's state as well as the list flag, so NeedsSaving returns False
        ''' afterwards until the next change.
        ''' </summary>
        Public Overridable Sub MarkAsSaved()
            For Each item As PointViewTemplate In Me
                item.MarkAsSaved()
            Next
            _notSaved = False
        End Sub
#End Region

        ''' <summary>
        ''' obj must be a PointViewTemplateList, and the implicit conversion fails for other types.
        ''' Copying onto itself is skipped, because clearing first would empty the source. Each item
        ''' is copied and then added with Add, so the result is key-sorted and duplicate keys
        ''' collapse to the last one.
        ''' </summary>
        Public Overridable Sub MemberCopy(ByVal obj As Object)
            If (Not Object.ReferenceEquals(Me, obj)) Then
                Dim other As PointViewTemplateList = obj
                MyBase.Clear()
                _notSaved = True
                For Each item As PointViewTemplate In other
                    Add(New PointViewTemplate(item))
                Next
            End If
        End Sub

        ''' <summary>
        ''' Runs in a fixed order: drop unwanted entries, sort, drop duplicate keys, restore
        ''' built-in templates, then validate each template. The duplicate pass depends on the sort
        ''' before it.
        ''' </summary>
        Public Sub Validate()
            'Remove duplicates, starting from the back.
            'Also remove ones with default settings (no special settings, do not serialize anyway), and customs with no name

            Dim DefaultThatAreNeformatted As New Dictionary(Of Integer, Integer)
            For idx As Integer = Me.Count - 1 To 0 Step -1
                ' AndAlso binds tighter than OrElse. An entry is dropped when it is a report key
                ' with default settings, or a custom key with an empty name.
                If (Me.Item(idx).IsKeyReport AndAlso Me.Item(idx).HasDefaultSettings OrElse (Me.Item(idx).IsKeyCustom And String.IsNullOrEmpty(Me.Item(idx).Name))) Then
                    ' Counts dropped entries per key. The third pass only checks whether a key is
                    ' present here, to re-apply default settings to a restored copy.
                    If DefaultThatAreNeformatted.ContainsKey(Me.Item(idx).Key) Then
                        DefaultThatAreNeformatted(Me.Item(idx).Key) += 1
                    Else
                        DefaultThatAreNeformatted.Add(Me.Item(idx).Key, 1)
                    End If
                    Me.RemoveAt(idx)
                End If
            Next

            'Sort by key (we need to for the duplicate removal loop below to find all the duplicates)
            Me.SortByKey()

            'Remove duplicates starting from the back.
            For idx As Integer = Me.Count - 1 To 1 Step -1
                ' After sorting, equal keys are adjacent. Each run keeps only the entry that
                ' sorted first, so at most one entry per key remains.
                If Me.Item(idx).Key = Me.Item(idx - 1).Key Then
                    Me.RemoveAt(idx)
                End If
            Next

            'Check if every default point exists in this pointviewtemplate list
            For Each defaultT As PointViewTemplate In _defaultTemplates
                ' Built-in templates that are missing are re-added only when RelevantForProduct is
                ' True. Irrelevant ones stay absent.
                If Not ExistsByKey(defaultT.Key) Then
                    If defaultT.RelevantForProduct = True Then
                        Me.Add(New PointViewTemplate(defaultT)) 'Make a copy and add it to the list.
                        If DefaultThatAreNeformatted.ContainsKey(defaultT.Key) Then
                            ' The entry was just added, so ItemByKey finds it without inserting
                            ' anything.
                            Me.ItemByKey(defaultT.Key).ApplyDefaultSettings()
                        End If
                    End If
                Else
                    ' An existing entry with an empty name takes the built-in template's name.
                    If Me.ItemByKey(defaultT.Key).Name = "" Then
                        Me.ItemByKey(defaultT.Key).Name = defaultT.Name
                    End If
                End If
            Next

            'Validate each child object
            For Each item As PointViewTemplate In Me
                ' Each template validates itself after the list-level cleanup has finished.
                item.Validate()
            Next
        End Sub

    End Class
End Namespace
