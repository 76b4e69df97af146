Imports SYMENIA.SVSCAD.CADDEF, SYMENIA.GlobalSettings

Namespace View
''' <summary>
''' Represents a strongly typed list of ViewTemplates that can be accessed by index and by key. Precomputes default templates, reducing the amount needed to save.
''' </summary>
<Serializable()>
Public Class LineViewTemplateList
  Inherits List(Of LineViewTemplate)

#Region "Property Declarations"

  'default stuff is automatically not saved
  Private _defaultTemplates() As LineViewTemplate = {
      New LineViewTemplate({SYMENIA_SOFTWARE.LANROREN}, 199, "WaterTable", New LINE_STROKE(2, SYMENIA_LINE_STYLE.DASH_DOT, Color.Blue)),
      New LineViewTemplate({SYMENIA_SOFTWARE.LANROREN}, 117, "FreezingFront", New LINE_STROKE(2, SYMENIA_LINE_STYLE.DASH_DOT, Color.Red)),
      New LineViewTemplate({SYMENIA_SOFTWARE.LANROREN}, 116, "ContaminantFront", New LINE_STROKE(2, SYMENIA_LINE_STYLE.DASH_DOT, Color.Green)),
      New LineViewTemplate({SYMENIA_SOFTWARE.LANROREN}, 115, "AirPressureFront", New LINE_STROKE(2, SYMENIA_LINE_STYLE.DASH_DOT, Color.Orange)),
      New LineViewTemplate({SYMENIA_SOFTWARE.LANROREN}, 114, "IceFront", New LINE_STROKE(2, SYMENIA_LINE_STYLE.DASH_DOT, Color.Yellow)),
      New LineViewTemplate({SYMENIA_SOFTWARE.LANROREN}, 198, "Polyline", New LINE_STROKE(2, SYMENIA_LINE_STYLE.DASHED, Color.Black)),
      New LineViewTemplate({SYMENIA_SOFTWARE.LANROREN}, 197, "PiezometricLine", New LINE_STROKE(2, SYMENIA_LINE_STYLE.DASH_DOT, Color.Blue)),
      New LineViewTemplate({SYMENIA_SOFTWARE.LANROREN}, 202, "PiezometricLine_Prob", New LINE_STROKE(1, SYMENIA_LINE_STYLE.DASH_DOT, Color.Blue)),
      New LineViewTemplate({SYMENIA_SOFTWARE.LANROREN}, 196, "River", New LINE_STROKE(2, SYMENIA_LINE_STYLE.SOLID, Color.Blue)),
      New LineViewTemplate({SYMENIA_SOFTWARE.LANROREN}, 195, "Tunnel"),
      New LineViewTemplate({SYMENIA_SOFTWARE.LANROREN}, 194, "Well"),
      New LineViewTemplate({SYMENIA_SOFTWARE.LANROREN}, 193, "WellScreen", New LINE_STROKE(3, SYMENIA_LINE_STYLE.SOLID, Color.Blue)),
      New LineViewTemplate({SYMENIA_SOFTWARE.LANROREN}, 192, "ArtLine"),
      New LineViewTemplate({SYMENIA_SOFTWARE.LANROREN}, 191, "FluxSection", New LINE_STROKE(2, SYMENIA_LINE_STYLE.SOLID, Color.Blue)),
      New LineViewTemplate({SYMENIA_SOFTWARE.LANROREN}, 190, "ArtDot", New LINE_STROKE(1, SYMENIA_LINE_STYLE.SOLID, Color.Red)),
      New LineViewTemplate({SYMENIA_SOFTWARE.LANROREN}, 187, "ArtArc", New LINE_STROKE(1, SYMENIA_LINE_STYLE.SOLID, Color.Black)),
      New LineViewTemplate({SYMENIA_SOFTWARE.LANROREN}, 189, "ArtPolygon"),
      New LineViewTemplate({SYMENIA_SOFTWARE.LANROREN}, 180, "LayerVector", New LINE_STROKE(1, SYMENIA_LINE_STYLE.SOLID, Color.Black)),
      New LineViewTemplate({SYMENIA_SOFTWARE.LANROREN}, 178, "LayerMesh", New LINE_STROKE(1, SYMENIA_LINE_STYLE.SOLID, Color.Black)),
      New LineViewTemplate({SYMENIA_SOFTWARE.LANROREN}, 177, "LayerRegion", New LINE_STROKE(2, SYMENIA_LINE_STYLE.SOLID, Color.Black)),
      New LineViewTemplate({SYMENIA_SOFTWARE.LANROREN}, 176, "LayerCross", New LINE_STROKE(1, SYMENIA_LINE_STYLE.SOLID, Color.Black)),
      New LineViewTemplate({SYMENIA_SOFTWARE.LANROREN}, 175, "LayerCross2", New LINE_STROKE(1, SYMENIA_LINE_STYLE.SOLID, Color.Red)),
      New LineViewTemplate({SYMENIA_SOFTWARE.LANROREN}, 200, "SlopeMesh", New LINE_STROKE(1, SYMENIA_LINE_STYLE.SOLID, Color.FromArgb(128, color.DarkGoldenrod))),
      New LineViewTemplate({SYMENIA_SOFTWARE.LANROREN}, 201, "SlopeCutoutMesh", New LINE_STROKE(1, SYMENIA_LINE_STYLE.SOLID, Color.Orange)),
      New LineViewTemplate({SYMENIA_SOFTWARE.LANROREN}, 169, "SlopeMass", New LINE_STROKE(1, SYMENIA_LINE_STYLE.SOLID, Color.Black)),
      New LineViewTemplate({SYMENIA_SOFTWARE.LANROREN}, 400, "Search Grid", New LINE_STROKE(1, SYMENIA_LINE_STYLE.SOLID, Color.Gray)),
      New LineViewTemplate({SYMENIA_SOFTWARE.LANROREN}, 399, "Tangent Plane", New LINE_STROKE(1, SYMENIA_LINE_STYLE.SOLID, Color.Gray)),
      New LineViewTemplate({SYMENIA_SOFTWARE.LANROREN}, 398, "Slope Entry", New LINE_STROKE(2, SYMENIA_LINE_STYLE.SOLID, Color.Red)),
      New LineViewTemplate({SYMENIA_SOFTWARE.LANROREN}, 397, "Slope Exit", New LINE_STROKE(2, SYMENIA_LINE_STYLE.SOLID, Color.Red)),
      New LineViewTemplate({SYMENIA_SOFTWARE.LANROREN}, 501, "Search Wedge", New LINE_STROKE(1, SYMENIA_LINE_STYLE.SOLID, Color.FromArgb(150, color.DarkCyan))),
      New LineViewTemplate({SYMENIA_SOFTWARE.LANROREN}, 395, "Slope Direction", New LINE_STROKE(2, SYMENIA_LINE_STYLE.SOLID, Color.DarkGray)),
      New LineViewTemplate({SYMENIA_SOFTWARE.LANROREN}, 393, "Specified Slope Direction", New LINE_STROKE(2, SYMENIA_LINE_STYLE.DASHED, Color.FromArgb(192, color.DarkGray))),
      New LineViewTemplate({SYMENIA_SOFTWARE.LANROREN}, 179, "Region"),
      New LineViewTemplate({SYMENIA_SOFTWARE.LANROREN}, 396, "Slope Ellipsoid", New LINE_STROKE(1, SYMENIA_LINE_STYLE.SOLID, Color.FromArgb(96, color.Gray))),
      New LineViewTemplate({SYMENIA_SOFTWARE.LANROREN}, 402, "Slip Surface", New LINE_STROKE(2, SYMENIA_LINE_STYLE.SOLID, Color.DarkRed)),
      New LineViewTemplate({}, 172, "ChartGrid", New LINE_STROKE(1, SYMENIA_LINE_STYLE.SOLID, Color.LightGray)),
      New LineViewTemplate({}, 171, "ChartLine", New LINE_STROKE(2, SYMENIA_LINE_STYLE.SOLID, Color.Black)),
      New LineViewTemplate({}, 129, "AxisLine", 2, SYMENIA_LINE_STYLE.SOLID),
      New LineViewTemplate({}, 128, "ChartAxisLine", New LINE_STROKE(2, SYMENIA_LINE_STYLE.SOLID, Color.Black)),
      New LineViewTemplate({}, 165, "ChartMinorTick", New LINE_STROKE(1, SYMENIA_LINE_STYLE.SOLID, Color.Black)),
      New LineViewTemplate({}, 164, "ChartMajorTick", New LINE_STROKE(2, SYMENIA_LINE_STYLE.SOLID, Color.Black)),
      New LineViewTemplate({SYMENIA_SOFTWARE.SVDESIGNER}, 147, "GridObject", New LINE_STROKE(1, SYMENIA_LINE_STYLE.SOLID, Color.Blue)),
      New LineViewTemplate({SYMENIA_SOFTWARE.SVDESIGNER}, 122, "LayerObject", New LINE_STROKE(1, SYMENIA_LINE_STYLE.SOLID, Color.Blue)),
      New LineViewTemplate({SYMENIA_SOFTWARE.SVDESIGNER}, 146, "MeshObject", New LINE_STROKE(1, SYMENIA_LINE_STYLE.SOLID, Color.Black)),
      New LineViewTemplate({SYMENIA_SOFTWARE.SVDESIGNER}, 145, "PolygonObject", New LINE_STROKE(1, SYMENIA_LINE_STYLE.SOLID, Color.Black)),
      New LineViewTemplate({}, 124, "Dashed Black Line", New LINE_STROKE(2, SYMENIA_LINE_STYLE.DASHED, Color.Black)),
      New LineViewTemplate({}, 144, "Thin Dark Blue Line", New LINE_STROKE(1, SYMENIA_LINE_STYLE.SOLID, Color.DarkBlue)),
      New LineViewTemplate({}, 143, "Thin Black Line", New LINE_STROKE(1, SYMENIA_LINE_STYLE.SOLID, Color.Black)),
      New LineViewTemplate({}, 168, "Thin Dashed Black Line", New LINE_STROKE(1, SYMENIA_LINE_STYLE.DASHED, Color.Black)),
      New LineViewTemplate({}, 142, "MinorTick", 1, SYMENIA_LINE_STYLE.SOLID),
      New LineViewTemplate({}, 141, "MajorTick", 2, SYMENIA_LINE_STYLE.SOLID),
      New LineViewTemplate({}, 123, "Thin Dark Gray Line", New LINE_STROKE(1, SYMENIA_LINE_STYLE.SOLID, Color.DarkGray)),
      New LineViewTemplate({SYMENIA_SOFTWARE.SVDESIGNER}, 277, 408, "DXF", New LINE_STROKE(1, SYMENIA_LINE_STYLE.SOLID, Color.Black)),
      New LineViewTemplate({}, 394, "Line Selection", New LINE_STROKE(5, SYMENIA_LINE_STYLE.SOLID, Color.OrangeRed)),
      New LineViewTemplate({SYMENIA_SOFTWARE.LANROREN}, 203, "Tension Crack", New LINE_STROKE(2, SYMENIA_LINE_STYLE.DASHED, Color.DarkGray)),
      New LineViewTemplate({SYMENIA_SOFTWARE.LANROREN}, 204, "TensionCrack_Prob", New LINE_STROKE(1, SYMENIA_LINE_STYLE.DASHED, Color.DarkGray)),
      New LineViewTemplate({SYMENIA_SOFTWARE.LANROREN}, 381, "Range Plot", New LINE_STROKE(2, SYMENIA_LINE_STYLE.DASHED, Color.Red)),
      New LineViewTemplate({SYMENIA_SOFTWARE.LANROREN}, 380, "Slope 2D Slice Line", New LINE_STROKE(1, SYMENIA_LINE_STYLE.SOLID, Color.DarkGray)),
      New LineViewTemplate({SYMENIA_SOFTWARE.LANROREN}, 379, "Slope 2D Slice Highlight", New LINE_STROKE(2, SYMENIA_LINE_STYLE.SOLID, Color.Yellow)),
      New LineViewTemplate({SYMENIA_SOFTWARE.LANROREN}, 378, "Slope 2D Slice Arrow", New LINE_STROKE(1, SYMENIA_LINE_STYLE.SOLID, Color.Black)),
      New LineViewTemplate({SYMENIA_SOFTWARE.LANROREN}, 206, "SAFE Search Boundary", New LINE_STROKE(1, SYMENIA_LINE_STYLE.DASH_DOT, Color.DarkGray)),
      New LineViewTemplate({SYMENIA_SOFTWARE.LANROREN}, 207, "SOLROTORSlipLine", New LINE_STROKE(4, SYMENIA_LINE_STYLE.SOLID, Color.DarkGray)),
      New LineViewTemplate({SYMENIA_SOFTWARE.LANROREN}, 208, "Bedding Guide", New LINE_STROKE(2, SYMENIA_LINE_STYLE.SOLID, Color.DarkMagenta)),
      New LineViewTemplate({SYMENIA_SOFTWARE.LANROREN}, 209, "BoundaryLine", New LINE_STROKE(2, SYMENIA_LINE_STYLE.DASH_DOT, Color.DarkGreen)),
      New LineViewTemplate({SYMENIA_SOFTWARE.LANROREN}, 210, "BlastZoneLine", New LINE_STROKE(3, SYMENIA_LINE_STYLE.SOLID, Color.Orange))
      }

  Private _notSaved As Boolean = True

#End Region 'Property Declarations

#Region "Default Constructor"

  ''' <summary>
  ''' Default constructor creates a new ViewTemplateList
  ''' </summary>
  Public Sub New()
  End Sub

#End Region 'Default Constructor

#Region "Object Copying"

  ''' <summary>
  ''' Copy constructor creates a new ViewTemplateList as a copy of the input ViewTemplateList
  ''' </summary>
  Public Sub New(ByVal l As LineViewTemplateList)
    MemberCopy(l)
  End Sub

#End Region 'Object Copying

#Region "Adding Items"

  ''' <summary>
  ''' Adds an item to the list
  ''' </summary>
  ''' <param name="item">ViewTemplate to add</param>
  Public Shadows Sub Add(ByVal item As LineViewTemplate)
    ' The list must already be in key order for this BinarySearch; Insert, the Item setter,
    ' Reverse and the Sort overloads can break that order, and SortByKey restores it.
    Dim index As Integer = Me.BinarySearch(item, New LineViewTemplateByKeyComparer())

    If (index < 0) Then
      ' BinarySearch returns the complement of the insertion point when the key is missing, so Xor
      ' -1 recovers it; for example, -3 becomes 2.
      index = index Xor -1
    Else
      ' An existing item with the same key is dropped and the new one goes into the same slot, so
      ' keys stay unique and in order.
      MyBase.RemoveAt(index)
    End If

    ' The insertion point can equal Count when the new key is larger than every key in the list.
    If (index = Me.Count) Then
      MyBase.Add(item)
    Else
      MyBase.Insert(index, item)
    End If

    _notSaved = True
  End Sub

  ''' <summary>
  ''' Adds ViewTemplates to the list
  ''' </summary>
  ''' <param name="collection">ViewTemplates to add</param>
  Public Shadows Sub AddRange(ByVal collection As IEnumerable(Of LineViewTemplate))
    ' Each item goes through Add, so a later item with an existing key replaces the earlier one,
    ' and the order of the input does not matter.
    For Each item As LineViewTemplate In collection
      Me.Add(item)
    Next
  End Sub

#End Region 'Adding Items

#Region "Inserting Items"


  ''' <summary>
  ''' Inserts a ViewTemplates at a given index
  ''' </summary>
  ''' <param name="index">Index to insert item at</param>
  ''' <param name="item">ViewTemplate to insert</param>
  Public Shadows Sub Insert(ByVal index As Integer, ByVal item As LineViewTemplate)
    ' This puts the item exactly at the given index and does not keep key order, which the key
    ' lookups rely on.
    MyBase.Insert(index, item)
    _notSaved = True
  End Sub

#End Region 'Inserting Items

#Region "Removing Items"

  ''' <summary>
  ''' Removes a specific item from the ViewTemplateList
  ''' </summary>
  ''' <param name="item">ViewTemplate to remove</param>
  Public Shadows Function Remove(ByVal item As LineViewTemplate) As Boolean
    ' The list is marked as changed even when the item is not found and nothing is removed.
    _notSaved = True
    Return MyBase.Remove(item)
  End Function

  ''' <summary>
  ''' Removes the ViewTemplate with a given key from the ViewTemplateList
  ''' </summary>
  ''' <param name="lineKey">Key of the ViewTemplate to remove</param>
  Public Function RemoveByKey(ByVal lineKey As Integer) As Boolean
    ' This is a probe carrying only the key, used for the binary search.
    Dim temp As New LineViewTemplate({}, lineKey)

    Dim index As Integer = Me.BinarySearch(temp, New LineViewTemplateByKeyComparer())

    If (index < 0) Then
      index = index Xor -1
      Return False
    Else
      ' This calls the shadowing RemoveAt, so the list is marked as changed.
      Me.RemoveAt(index)
      Return True
    End If
  End Function


  ''' <summary>
  ''' Removes an item at a given index
  ''' </summary>
  ''' <param name="index">Index to remove item at</param>
  Public Shadows Sub RemoveAt(ByVal index As Integer)
    MyBase.RemoveAt(index)
    _notSaved = True
  End Sub
#End Region 'Removing Items

#Region "Getting Items"

  ''' <summary>
  ''' Gets an item at a given index
  ''' </summary>
  ''' <param name="index">Index to get item from</param>
  Default Public Shadows Property Item(ByVal index As Integer) As LineViewTemplate
    Get
      Return MyBase.Item(index)
    End Get
    Set(ByVal value As LineViewTemplate)
      ' The replacement is not checked against key order.
      MyBase.Item(index) = value
      _notSaved = True
    End Set
  End Property

  ''' <summary>
  ''' Gets an item with a given LineViewTemplateKey
  ''' </summary>
  ''' <param name="lineKey">LineViewTemplateKey of the ViewTemplate to get</param>
  Public ReadOnly Property ItemByKey(ByVal lineKey As Integer) As LineViewTemplate
    Get
      Dim newLine As LineViewTemplate = Nothing

      ' There is no early exit, so if two defaults share a key, the last one wins. The entry is
      ' copied so that edits never reach the default array.
      For Each setting In _defaultTemplates
        If lineKey = setting.Key Then
          newLine = New LineViewTemplate(setting)
        End If
      Next

      If newLine Is Nothing Then
        newLine = New LineViewTemplate({}, lineKey)
      End If

      ' If the key is already present, the stored item is returned and the freshly built one is
      ' discarded.
      Dim index As Integer = Me.BinarySearch(newLine, New LineViewTemplateByKeyComparer())
      If (index < 0) Then
        index = index Xor -1
        ' Reading this property can add an item and mark the list unsaved. Inserting at the
        ' complemented index keeps key order.
        Insert(index, newLine)
      End If
      ' This returns the stored instance, so edits by the caller change the item in the list.
      Return MyBase.Item(index)
    End Get
  End Property

  ''' <summary>
  ''' Gets an item with a given name
  ''' </summary>
  ''' <param name="name">Name of the ViewTemplate to get</param>
  Public ReadOnly Property ItemByName(ByVal name As String) As LineViewTemplate
    Get

      ' This returns the first match on the untrimmed name, or Nothing.
      For Each LineViewTemplate As LineViewTemplate In Me
        If LineViewTemplate.Name = name Then
          Return LineViewTemplate
        End If
      Next
      Return Nothing
    End Get
  End Property

#End Region 'Getting Items

#Region "Utility Methods"

  ''' <summary>
  ''' Reverses the ViewTemplateList
  ''' </summary>
  Public Shadows Sub Reverse()
    MyBase.Reverse()
    _notSaved = True
  End Sub

  ''' <summary>
  ''' Reverses the ViewTemplateList in a given index and count
  ''' </summary>
  ''' <param name="index">Index to start reversing at</param>
  ''' <param name="count">Number of items to reverse</param>
  Public Shadows Sub Reverse(ByVal index As Integer, ByVal count As Integer)
    MyBase.Reverse(index, count)
    _notSaved = True
  End Sub

  ''' <summary>
  ''' Sorts the ViewTemplateList
  ''' </summary>
  Public Shadows Sub Sort()
    ' This uses the element type's default comparison, which is not necessarily key order.
    MyBase.Sort()
    _notSaved = True
  End Sub

  ''' <summary>
  ''' Sorts the ViewTemplateList with a given comparer
  ''' </summary>
  ''' <param name="comparer">Comparer to sort with</param>
  Public Shadows Sub Sort(ByVal comparer As IComparer(Of LineViewTemplate))
    MyBase.Sort(comparer)
    _notSaved = True
  End Sub

  ''' <summary>
  ''' Sorts the ViewTemplateList in a given index and count
  ''' </summary>
  ''' <param name="index">Index to start sorting at</param>
  ''' <param name="count">Number of items to sort</param>
  ''' <param name="comparer">Comparer to sort with</param>
  Public Shadows Sub Sort(ByVal index As Integer, ByVal count As Integer, ByVal comparer As IComparer(Of LineViewTemplate))
    MyBase.Sort(index, count, comparer)
    _notSaved = True
  End Sub

  ''' <summary>
  ''' Sorts the ViewTemplateList using a given comparison
  ''' </summary>
  ''' <param name="comparison">Comparison to sort with</param>
  Public Shadows Sub Sort(ByVal comparison As Comparison(Of LineViewTemplate))
    MyBase.Sort(comparison)
    _notSaved = True
  End Sub

  ''' <summary>
  ''' Sorts the ViewTemplateList by LineViewTemplateKey
  ''' </summary>
  Public Sub SortByKey()
    MyBase.Sort(New LineViewTemplateByKeyComparer())
    _notSaved = True
  End Sub

  ''' <summary>
  ''' Checks if a ViewTemplate with a given key is in the ViewTemplateList
  ''' </summary>
  ''' <param name="lineKey">Key of the ViewTemplate to check for</param>
  Public Function ExistsByKey(ByVal lineKey As Integer) As Boolean
    Dim temp As New LineViewTemplate({}, lineKey)

    Dim index As Integer = Me.BinarySearch(temp, New LineViewTemplateByKeyComparer())

    Return (index >= 0)
  End Function

  ''' <summary>
  ''' Checks if a ViewTemplate with a given name is in the ViewTemplateList
  ''' </summary>
  ''' <param name="name">Name of the ViewTemplate to check for</param>
  Public Function ExistsByName(ByVal name As String) As Boolean

    ' Only the input is trimmed, not the stored names. A name of Nothing throws a
    ' NullReferenceException here.
    Dim input As String = name.Trim()
    For Each LineViewTemplate As LineViewTemplate In Me
      If LineViewTemplate.Name = input Then
        Return True
      End If
    Next
    Return False

  End Function

  ''' <summary>
  ''' Gets a unique ViewTemplate name generated from a base name and a tag
  ''' </summary>
  ''' <param name="baseName">Base name to generate name from</param>
  ''' <param name="tag">Tag to add onto the end of the name</param>
  Public Function GetUniqueName(ByVal baseName As String, ByVal tag As String) As String
    ' Integer.MinValue means that no name matching the base name or the base name plus tag has
    ' been found.
    Dim highestIndexSoFar As Integer = Integer.MinValue
    Return GetUniqueName(baseName, tag, highestIndexSoFar)
  End Function

  ''' <summary>
  ''' Gets a unique ViewTemplate name generated from a base name and a tag
  ''' </summary>
  ''' <param name="baseName">Base name to generate name from</param>
  ''' <param name="tag">Tag to add onto the end of the name</param>
  ''' <param name="highestIndexSoFar">Highest index so far</param>
  Private Function GetUniqueName(ByVal baseName As String, ByVal tag As String, ByRef highestIndexSoFar As Integer) As String

    For Each LineViewTemplate As LineViewTemplate In Me
      Dim index As Integer = 0
      Dim tempName As String = baseName & tag
      If LineViewTemplate.Name = baseName Then
        ' A bare base name counts as index 0, so the next name gets tag plus 1.
        highestIndexSoFar = Math.Max(highestIndexSoFar, 0)
      ElseIf LineViewTemplate.Name IsNot Nothing AndAlso LineViewTemplate.Name.StartsWith(tempName) AndAlso
             Integer.TryParse(LineViewTemplate.Name.Substring(tempName.Length), index) Then
        highestIndexSoFar = Math.Max(highestIndexSoFar, index)
      End If
    Next

    If (highestIndexSoFar = Integer.MinValue) Then
      Return baseName
    Else
      ' For example, with base "Line", tag "_" and existing names "Line" and "Line_2", the result
      ' is "Line_3". With only "Line" present, it is "Line_1".
      Return String.Format("{0}{1}{2}", baseName, tag, (highestIndexSoFar + 1).ToString)
    End If
  End Function

#Region "Hide defaults"

  Public Sub HideDefaultTemplates()
    For Each linekey In _defaultTemplates
      ' ExistsByKey is checked first because ItemByKey would insert a missing key instead of just
      ' reading it.
      If ExistsByKey(linekey.Key) Then
        ' Only items equal to their default, by LineViewTemplate's = operator, are removed; items
        ' that were changed stay in the list.
        If ItemByKey(linekey.Key) = linekey Then
          RemoveByKey(linekey.Key)
        End If
      End If
    Next
  End Sub

  Public Sub HideReportTemplates()
    ' The loop runs backwards so that removing an item does not shift the items not yet visited.
    For i = Me.Count - 1 To 0 Step -1
      If Item(i).IsKeyReport Then Me.RemoveAt(i)
    Next
  End Sub

  Public Sub HideCustomTemplates()
    For i = Me.Count - 1 To 0 Step -1
      If Item(i).IsKeyCustom Then Me.RemoveAt(i)
    Next
  End Sub

#End Region 'Hide defaults

#End Region 'Utility Methods

#Region "Interfaces"

  ''' <summary>
  ''' Determines if the ViewTemplateList needs saving
  ''' </summary>
  Public Overridable Function NeedsSaving() As Boolean
    ' The list needs saving if any item does, even when the list itself has not changed.
    For Each item As LineViewTemplate In Me
      If item.NeedsSaving() Then
        Return True
      End If
    Next
    ' A new list starts with this flag set, so it reports unsaved until MarkAsSaved is called.
    Return _notSaved
  End Function

  ''' <summary>
  ''' Marks the ViewTemplateList as saved
  ''' </summary>
  Public Overridable Sub MarkAsSaved()
    ' Items are cleared too, or NeedsSaving would keep returning True.
    For Each item As LineViewTemplate In Me
      item.MarkAsSaved()
    Next
    _notSaved = False
  End Sub

  ''' <summary>
  ''' Copies the list from another ViewTemplateList
  ''' </summary>
  ''' <param name="obj">ViewTemplateList to copy from</param>
  Public Overridable Sub MemberCopy(ByVal obj As Object)
    ' Copying from itself would clear the source before reading it.
    If (Not Object.ReferenceEquals(Me, obj)) Then
      ' Any object that is not a LineViewTemplateList throws an InvalidCastException.
      Dim list = DirectCast(obj, LineViewTemplateList)
      Clear()
      _notSaved = True
      For Each item As LineViewTemplate In list
        ' Each item is copied and goes through Add, so the result is in key order, and duplicate
        ' keys collapse to the last one.
        Add(New LineViewTemplate(item))
      Next
    End If
  End Sub

  ''' <summary>
  ''' Checks if the item is valid
  ''' </summary>
  Public Overridable Sub Validate()
    'For removing repeated defaults
    Dim defaultDict As New Dictionary(Of Integer, Integer)

    'parse through items in reverse (to avoid offset) and remove results
    For i = Me.Count - 1 To 0 Step -1
      ' This drops report templates still at default settings and custom templates with no name.
      ' Their keys are counted so the matching defaults can be reset below.
      If (Me.Item(i).IsKeyReport AndAlso Item(i).HasDefaultSettings) _
      OrElse (Me.Item(i).IsKeyCustom And String.IsNullOrEmpty(Me.Item(i).name)) Then
        If defaultDict.ContainsKey(Me.Item(i).Key) Then
          defaultDict(Me.Item(i).Key) += 1
        Else defaultDict.Add(Me.Item(i).Key, 1)
        End If
        Me.RemoveAt(i)
      End If
    Next i

    ' Sorting has to come before the duplicate pass and the key lookups below, because both depend
    ' on key order.
    Me.SortByKey()

    'removes extras/repeats
    For i = Me.Count - 1 To 1 Step -1
      ' Duplicates are adjacent only after the sort. List.Sort is not stable, so which of several
      ' equal-key items survives does not follow their earlier order.
      If Me.Item(i).Key = Me.Item(i - 1).Key Then
        Me.RemoveAt(i)
      End If
    Next

    'checks for missing defaults, adds any missing to list and resets repeated defaults
    For Each Default_linePattern In _defaultTemplates
      If Not ExistsByKey(Default_linePattern.Key) Then  'missing default
        ' Defaults not relevant for the product are not restored.
        If Default_linePattern.RelevantForProduct Then
          Me.Add(New LineViewTemplate(Default_linePattern))
          ' A key removed in the first pass is restored with its default settings applied.
          If defaultDict.ContainsKey(Default_linePattern.Key) Then
            Me.ItemByKey(Default_linePattern.Key).ApplyDefaultSettings()
          End If
        End If
      Else 'if default exists in existing linepatterns, copy name from default
        ' The key exists here, so ItemByKey only reads and does not insert.
        If Me.ItemByKey(Default_linePattern.Key).Name = "" Then
          Me.ItemByKey(Default_linePattern.Key).Name = Default_linePattern.Name
        End If
      End If
    Next

    'validate each item
    For Each linePattern As LineViewTemplate In Me
      ' Each item is validated only after the list-level repairs are done.
      linePattern.Validate()
    Next

  End Sub
#End Region 'Interfaces

End Class
End Namespace
