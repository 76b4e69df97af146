' Keeps report view templates in a list sorted by integer key, in which adding an entry replaces
' any entry with the same key, and defines a view template for slope triangles and a key comparer
' for it. The list builds its own default report template with key 399 and a fixed set of overlay
' positions. Key lookups, removals and Validate all search this list by key, using a dummy
' template as the search probe. Every method that changes the list sets a dirty flag, and
' NeedsSaving also reports changes inside any entry. Validate trims, sorts, de-duplicates and
' re-seeds the list from the defaults.
Option Strict On
Option Explicit On
Imports System.Math

Namespace View
  ' A collection of View Templates for FEM Dsiplay
  '
  ' NOTE: This class MUST NOT be used wit .Net Binary Formatter serialization. This formatter is incapable of handling generic
  '       collection classes! It produces objects of the right size but with zero elements
  '
  <Serializable()> Public Class ReportViewTemplateList
    Inherits List(Of ReportViewTemplate)

    ' The default report templates, used, if they have not been customized by the user
    Private Shared Function GenerateSingleOverlayPosition(ByVal visible As Boolean, ByVal fractionX As Double, ByVal fractionY As Double) As ReportViewTemplate.OverlayPosition
      ' OverlayPosition is filled field by field without New, so it must be a value type, and the
      ' caller receives its own copy.
      Dim pos As ReportViewTemplate.OverlayPosition

      pos.visible = visible
      pos.fractionX = fractionX
      pos.fractionY = fractionY

      Return pos
    End Function

    Private Shared Function GenerateDefaltReportTemplate() As ReportViewTemplate
      ' An empty product array and key 399 mark the general report default, which
      ' FixInvalidKeyReferences uses as the fallback for entries that are not report-keyed.
      Dim t As New ReportViewTemplate(New GlobalSettings.SYMENIA_SOFTWARE() {}, 399, "ReportDefault")

      ' Fractions here range from 0.01 to 1.0; entries with visible False keep a position but
      ' start hidden.
      t.OverlaySettings("BoundaryLegend") = GenerateSingleOverlayPosition(True, 0.99, 0.5)
      t.OverlaySettings("FrontEndMaterialLegend") = GenerateSingleOverlayPosition(True, 0.99, 0.99)
      t.OverlaySettings("BackEndMaterialLegend") = GenerateSingleOverlayPosition(True, 0.99, 0.99)
      t.OverlaySettings("FrontEndModelInformationLegend") = GenerateSingleOverlayPosition(False, 0.75, 0.95)
      t.OverlaySettings("BackEndModelInformationLegend") = GenerateSingleOverlayPosition(False, 0.75, 0.95)
      t.OverlaySettings("FrontEndElevationContourLegend") = GenerateSingleOverlayPosition(True, 0.99, 0.01)
      t.OverlaySettings("FrontEndDiscretePointsContourLegend") = GenerateSingleOverlayPosition(True, 0.75, 0.95)
      t.OverlaySettings("FrontEndStressFieldContourLegend") = GenerateSingleOverlayPosition(True, 0.75, 0.95)
      t.OverlaySettings("FrontEndRandomFieldContourLegend") = GenerateSingleOverlayPosition(True, 0.75, 0.95)
      t.OverlaySettings("BackEndLayerContourLegend") = GenerateSingleOverlayPosition(True, 0.75, 0.95)
      t.OverlaySettings("BackEndColumnBaseContourLegend") = GenerateSingleOverlayPosition(True, 0.15, 0.01)
      t.OverlaySettings("BackEndLayerIsosurfaceLegend") = GenerateSingleOverlayPosition(False, 0.75, 0.95)
      t.OverlaySettings("BackEndSlopeFOSContourLegend") = GenerateSingleOverlayPosition(True, 0.01, 0.01)
      t.OverlaySettings("AnimationTimestepLegend") = GenerateSingleOverlayPosition(True, 0.5, 1.0)
      t.OverlaySettings("NodeInformationLegend") = GenerateSingleOverlayPosition(True, 0.01, 0.01)
      t.OverlaySettings("SlopeInformationLegend") = GenerateSingleOverlayPosition(True, 0.99, 0.01)
      t.OverlaySettings("SingleColumnLegend") = GenerateSingleOverlayPosition(True, 0.99, 0.5)
      t.OverlaySettings("OrientationAxis") = GenerateSingleOverlayPosition(True, 0.08, 0.9)
      t.OverlaySettings("PickingTextureOverlay") = GenerateSingleOverlayPosition(False, 0.1, 0.1)
      t.OverlaySettings("DepthTextureOverlay") = GenerateSingleOverlayPosition(False, 0.3, 0.1)
      t.OverlaySettings("SeismicLegend") = GenerateSingleOverlayPosition(True, 0.5, 0.8)
      t.OverlaySettings("SelectedColumnLegend") = GenerateSingleOverlayPosition(True, 0.99, 0.5)
      t.OverlaySettings("SensorVisLegend") = GenerateSingleOverlayPosition(True, 0.01, 0.01)

      Return t
    End Function

    ' The list of default report templates
    Private _defaultTemplates() As ReportViewTemplate = {GenerateDefaltReportTemplate()}

    ''' <summary>
    ''' Starts True, so a fresh or copied list counts as unsaved until MarkAsSaved runs.
    ''' </summary>
    Private _notSaved As Boolean = True

    ' ============================================================================================================================================
    '
    ' Construction
    '
    Public Sub New()
      MyBase.New()
    End Sub

    Public Sub New(ByVal l As ReportViewTemplateList)
      MyBase.New()

      ' Deep-copies the given list; see MemberCopy.
      MemberCopy(l)
    End Sub


    ' Access to default templates
    Public Function DefaultTemplates(ByVal key As Integer) As ReportViewTemplate
      ' Linear scan over the built-in defaults only; returns Nothing for any key without a
      ' default, and callers such as FixInvalidKeyReferences can pass that Nothing on.
      For Each t In _defaultTemplates
        If key = t.Key Then Return t
      Next

      Return Nothing
    End Function


    ' ============================================================================================================================================
    '
    ' Collection access
    '
    Public Overloads Sub Add(ByVal item As ReportViewTemplate)
      Dim index As Integer

      ' BinarySearch only gives correct results while the list is sorted by key; Insert, the Item
      ' setter, Reverse and the Sort overloads other than SortByKey can break that order.
      index = BinarySearch(item, New ReportViewTemplateByKeyComparer)
      If index < 0 Then
        ' Xor with all bits set is the bitwise complement, which turns a negative search result
        ' into the insertion point, e.g. -3 becomes 2.
        index = index Xor &HFFFFFFFF
      Else
        ' Replace the existing entry with the same key
        MyBase.RemoveAt(index)
      End If

      ' An insertion point equal to Count means the new key is larger than every key present, so
      ' the item is appended.
      If index = Count Then
        MyBase.Add(item)
      Else
        MyBase.Insert(index, item)
      End If

      _notSaved = True
    End Sub

    ' Add a range of report templates
    Public Overloads Sub AddRange(ByVal collection As IEnumerable(Of ReportViewTemplate))
      For Each item As ReportViewTemplate In collection
        ' Items go in one by one through Add, so the list stays key-sorted and a later item with a
        ' repeated key replaces the earlier one.
        Add(item)
      Next
    End Sub

    ' Insert a report template at the given index
    Public Overloads Sub Insert(ByVal index As Integer, ByVal item As ReportViewTemplate)
      ' Places the item exactly where asked, without a key check, so it can break the key order
      ' that the searches rely on.
      MyBase.Insert(index, item)
      _notSaved = True
    End Sub

    ' Remove a report template
    Public Overloads Function Remove(ByVal item As ReportViewTemplate) As Boolean
      ' Marks the list dirty even if the item was not found.
      _notSaved = True

      Return MyBase.Remove(item)
    End Function

    ' Remove a report template by its key
    Public Overloads Function RemoveByKey(ByVal reportKey As Integer) As Boolean
      ' A probe that carries only the key, so the comparer can find the entry with the same key.
      Dim dummy As New ReportViewTemplate(New GlobalSettings.SYMENIA_SOFTWARE() {}, reportKey)
      Dim index As Integer

      index = BinarySearch(dummy, New ReportViewTemplateByKeyComparer)
      If index < 0 Then
        index = index Xor &HFFFFFFFF
        Return False
      Else
        ' Goes through the overridden RemoveAt, which also sets the dirty flag.
        RemoveAt(index)

        Return True
      End If
    End Function

    ' Remove the report template at the given index
    Public Overloads Sub RemoveAt(ByVal index As Integer)
      MyBase.RemoveAt(index)
      _notSaved = True
    End Sub

    ' Item indexer
    Public Overloads Property Item(ByVal index As Integer) As ReportViewTemplate
      Get
        Return MyBase.Item(index)
      End Get

      Set(ByVal newItem As ReportViewTemplate)
        MyBase.Item(index) = newItem
        _notSaved = True
      End Set
    End Property

    ' Item accessor
    Public ReadOnly Property ItemByKey(ByVal reportKey As Integer) As ReportViewTemplate
      Get
        ' A getter with side effects: if the key is missing, it inserts a new entry in sorted
        ' position and marks the list dirty.
        Dim dummy As ReportViewTemplate = Nothing
        Dim index As Integer

        For Each o In _defaultTemplates
          ' A missing key that matches a built-in default is seeded with a copy of that default;
          ' all defaults are scanned, so the last match wins.
          If reportKey = o.Key Then
            dummy = New ReportViewTemplate(o)
          End If
        Next

        If dummy Is Nothing Then
          ' Any other missing key gets a blank template carrying only the key.
          dummy = New ReportViewTemplate(New GlobalSettings.SYMENIA_SOFTWARE() {}, reportKey)
        End If
        index = BinarySearch(dummy, New ReportViewTemplateByKeyComparer)

        If index < 0 Then
          index = index Xor &HFFFFFFFF

          ' Me.Insert puts the new entry at the insertion point, so Me.Item(index) below returns
          ' it in both cases.
          Me.Insert(index, dummy)
        End If

        Return Me.Item(index)
      End Get
    End Property

    ' Item accessor
    Public ReadOnly Property ItemByName(ByVal name As String) As ReportViewTemplate
      Get
        ' Exact, case-sensitive match on the first entry with that name; unlike ExistsByName, the
        ' name is not trimmed.
        For Each o In Me
          If o.Name = name Then
            Return o
          End If
        Next
        Return Nothing
      End Get
    End Property


    ' List access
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

    Public Overloads Sub Sort(ByVal comparer As IComparer(Of ReportViewTemplate))
      MyBase.Sort(comparer)
      _notSaved = True
    End Sub

    Public Overloads Sub Sort(ByVal index As Integer, ByVal count As Integer, ByVal comparer As IComparer(Of ReportViewTemplate))
      MyBase.Sort(index, count, comparer)
      _notSaved = True
    End Sub

    Public Overloads Sub Sort(ByVal comparison As Comparison(Of ReportViewTemplate))
      MyBase.Sort(comparison)
      _notSaved = True
    End Sub

    Public Shadows Sub SortByKey()
      MyBase.Sort(New ReportViewTemplateByKeyComparer)
      _notSaved = True
    End Sub

    ' Check, if an item with the given ID exists
    Public Function ExistsByKey(ByVal reportKey As Integer) As Boolean
      Return BinarySearch(New ReportViewTemplate(New GlobalSettings.SYMENIA_SOFTWARE() {}, reportKey), New ReportViewTemplateByKeyComparer) >= 0
    End Function

    Public Function ExistsByName(ByVal name As String) As Boolean
      ' Leading and trailing spaces are trimmed from the query only, not from the stored names.
      Dim dummy As String = name.Trim

      For Each o In Me
        If o.Name = dummy Then
          Return True
        End If
      Next

      Return False
    End Function

    ' Generate a unique name for a new list entry
    Public Function GetUniqueName(ByVal baseName As String, ByVal tag As String) As String
      ' Integer.MinValue means no name found so far; the private overload updates it through ByRef
      ' as it scans.
      Return GetUniqueName(baseName, tag, Integer.MinValue)
    End Function
    Private Function GetUniqueName(ByVal baseName As String, ByVal tag As String, ByRef highestIndexSoFar As Integer) As String
      For Each o In Me
        Dim val As Integer = 0
        Dim baseNameAndTag As String = baseName + tag

        ' A bare baseName counts as index 0, so its first variant gets the suffix 1.
        If o.Name = baseName Then
          highestIndexSoFar = Math.Max(highestIndexSoFar, 0)

        ElseIf o.Name IsNot Nothing AndAlso o.Name.StartsWith(baseNameAndTag) AndAlso
               Integer.TryParse(o.Name.Substring(baseNameAndTag.Length), val) Then
          highestIndexSoFar = Math.Max(highestIndexSoFar, val)
        End If
      Next

      If highestIndexSoFar = Integer.MinValue Then
        ' No entry uses the base name yet, so it can be used as it is.
        Return baseName
      Else
        Return String.Format("{0}{1}{2}", baseName, tag, (highestIndexSoFar + 1).ToString)
      End If
    End Function

    ' Hide default templates, which have not been modified by the user
    Public Sub HideDefaultTemplates()
      For Each t In _defaultTemplates
        ' ExistsByKey runs first so that ItemByKey cannot insert a new entry; an entry that still
        ' equals its default is removed.
        If ExistsByKey(t.Key) AndAlso ItemByKey(t.Key) = t Then RemoveByKey(t.Key)
      Next
    End Sub

    ' Hide report templates, which are not customized
    Public Sub HideReportTemplates()
      ' Walks from the end so removals do not shift indices that have not been visited yet.
      For i As Integer = Count - 1 To 0 Step -1
        If Me(i).IsKeyReport Then
          Me.RemoveAt(i)
        End If
      Next
    End Sub

    ' Hide custom templates, which are not assigned to entities
    Public Sub HideCustomTemplates()
      ' Walks backwards for the same reason as HideReportTemplates.
      For i As Integer = Count - 1 To 0 Step -1
        If Me(i).IsKeyCustom Then
          Me.RemoveAt(i)
        End If
      Next
    End Sub


    Public Overridable Function NeedsSaving() As Boolean
      ' The list counts as dirty if any entry is dirty, even when the list's own flag is clear.
      For Each obj In Me
        If obj.NeedsSaving Then
          Return True
        End If
      Next

      Return _notSaved
    End Function

    Public Overridable Sub MarkAsSaved()
      For Each obj In Me
        ' Clears every entry's flag as well as the list's, so NeedsSaving returns False
        ' afterwards.
        obj.MarkAsSaved()
      Next
      _notSaved = False
    End Sub

    ' Generic copy internals
    Public Overridable Overloads Sub MemberCopy(ByVal obj As Object)
      Dim l As ReportViewTemplateList

      ' Copying onto itself would clear the source before reading it, so it returns early.
      If Object.ReferenceEquals(Me, obj) Then Return

      ' CType throws if obj is not a ReportViewTemplateList.
      l = CType(obj, ReportViewTemplateList)
      Me.Clear()
      _notSaved = True
      For Each o In l
        ' Each entry is copied with the copy constructor and added through Add, so the result is
        ' key-sorted and repeated keys collapse to the last one.
        Me.Add(New ReportViewTemplate(o))
      Next
    End Sub


    ' Fix missing key references to color palette, line and point view templates
    Public Sub FixInvalidKeyReferences(ByVal allColorPaletteViewTemplates As ColorPaletteViewTemplateList, ByVal allLineViewTemplates As LineViewTemplateList, ByVal allPointViewTemplates As PointViewTemplateList)
      For Each t In Me
        If t.IsKeyReport Then
          ' Report-keyed entries fall back to the default with their own key, which is Nothing
          ' when no such default exists.
          t.FixInvalidKeyReferences(allColorPaletteViewTemplates, allLineViewTemplates, allPointViewTemplates, DefaultTemplates(t.Key))
        Else
          ' All other entries fall back to the general default with key 399.
          t.FixInvalidKeyReferences(allColorPaletteViewTemplates, allLineViewTemplates, allPointViewTemplates, DefaultTemplates(399))
        End If
      Next
    End Sub

    ' Perform a validity check and if required remove invalid
    Public Overridable Sub Validate()
      For i As Integer = Count - 1 To 0 Step -1
        ' AndAlso and And bind tighter than OrElse, so entries are dropped if they are
        ' report-keyed with default settings, or custom-keyed with an empty or null name.
        If Me(i).IsKeyReport AndAlso Me(i).HasDefaultSettings OrElse
           Me(i).IsKeyCustom And String.IsNullOrEmpty(Me(i).Name) Then
          Me.RemoveAt(i)
        End If
      Next
      ' Sorting first puts equal keys next to each other, so the loop below can remove duplicates
      ' by comparing neighbours.
      SortByKey()

      For i As Integer = Me.Count - 1 To 1 Step -1
        ' Keeps the first entry of each run of equal keys.
        If Me(i).Key = Me(i - 1).Key Then
          Me.RemoveAt(i)
        End If
      Next

      For Each dt In _defaultTemplates
        If Not ExistsByKey(dt.Key) Then
          ' Missing defaults come back as copies, but only when relevant to the product.
          If dt.RelevantForProduct Then Add(New ReportViewTemplate(dt))
        Else
          ' Both ItemByKey calls are safe because the key was found, so neither inserts anything.
          If ItemByKey(dt.Key).Name = "" Then ItemByKey(dt.Key).Name = dt.Name
        End If
      Next

      For Each o In Me
        ' Each entry validates itself after the list is trimmed and re-seeded.
        o.Validate()
      Next
    End Sub

  End Class


  ' A view template for point features, slope triangles
  <Serializable()> Public Class SlopeTriangleViewTemplate
    Inherits TemplateBase

    ' ============================================================================================================================================
    '
    ' Members
    '
    Private _notSaved As Boolean = True

    ''' <summary>
    ''' Defaults used by the shorter constructors; the font key 186 is also the fallback in
    ''' FixInvalidKeyReferences.
    ''' </summary>
    Private _size As Single = 0.2F                                              ' Slope traingle size
    Private _marginX As Single = 0.0F                                           ' Center margin x-direction
    Private _marginY As Single = 0.0F                                           ' Center margin y-direction
    Private _fontKey As Integer = 186                                           ' A font view template key
    Private _forceLabelOutside As Boolean = False                               ' The label should be placed outside of the recangle


    ' ============================================================================================================================================
    '
    ' Construction / Destruction
    '
    Public Sub New()
      MyBase.New()
    End Sub

    Public Sub New(ByVal product() As GlobalSettings.SYMENIA_SOFTWARE, ByVal pointKey As Integer)
      MyBase.New(product, pointKey)
    End Sub

    Public Sub New(ByVal product() As GlobalSettings.SYMENIA_SOFTWARE, ByVal pointKey As Integer, ByVal name As String)
      MyBase.New(product, pointKey, name)
    End Sub


    Public Sub New(ByVal product() As GlobalSettings.SYMENIA_SOFTWARE, ByVal pointKey As Integer, ByVal name As String, ByVal size As Single, ByVal marginX As Single, ByVal marginY As Single)
      MyBase.New(product, pointKey, name)

      _size = size
      _marginX = marginX
      _marginY = marginY
    End Sub

    Public Sub New(ByVal product() As GlobalSettings.SYMENIA_SOFTWARE, ByVal pointKey As Integer, ByVal name As String, ByVal size As Single, ByVal marginX As Single, ByVal marginY As Single, ByVal fontKey As Integer)
      MyBase.New(product, pointKey, name)

      _size = size
      _marginX = marginX
      _marginY = marginY
      _fontKey = fontKey
    End Sub

    Public Sub New(ByVal t As SlopeTriangleViewTemplate)
      MyBase.New()

      ' Deep copy through MemberCopy, after the base constructor has set its defaults.
      MemberCopy(t)
    End Sub

    Public Sub New(ByVal pointKey As Integer, ByVal name As String, ByVal t As SlopeTriangleViewTemplate)
      MyBase.New()

      ' Copies everything from t, then replaces the key and name, so the result is a renamed
      ' clone.
      MemberCopy(t)
      Key = pointKey
      Me.Name = name
    End Sub

    Public Sub New(ByVal pointKey As Integer, ByVal t As SlopeTriangleViewTemplate)
      MyBase.New()

      MemberCopy(t)
      Key = pointKey
    End Sub


    ' ============================================================================================================================================
    '
    ' Properties
    '
    Public Property Size As Single
      Get
        Return _size
      End Get

      Set(ByVal newSize As Single)
        ' Setters only mark the template dirty when the value actually changes, so writing the
        ' same value again does not trigger a save.
        If _size <> newSize Then
          _size = newSize
          _notSaved = True
        End If
      End Set
    End Property

    Public Property MarginX As Single
      Get
        Return _marginX
      End Get

      Set(ByVal newMargin As Single)
        If _marginX <> newMargin Then
          _marginX = newMargin
          _notSaved = True
        End If
      End Set
    End Property

    Public Property MarginY As Single
      Get
        Return _marginY
      End Get

      Set(ByVal newMargin As Single)
        If _marginY <> newMargin Then
          _marginY = newMargin
          _notSaved = True
        End If
      End Set
    End Property

    Public Property FontKey As Integer
      Get
        Return _fontKey
      End Get

      Set(ByVal newKey As Integer)
        If _fontKey <> newKey Then
          _fontKey = newKey
          _notSaved = True
        End If
      End Set
    End Property

    Public Property ForceLabelOutside As Boolean
      Get
        Return _forceLabelOutside
      End Get

      Set(ByVal newState As Boolean)
        If _forceLabelOutside <> newState Then
          _forceLabelOutside = newState
          _notSaved = True
        End If
      End Set
    End Property

    ' ============================================================================================================================================
    '
    ' Operators
    '
    Public Shared Operator =(ByVal l As SlopeTriangleViewTemplate, ByVal r As SlopeTriangleViewTemplate) As Boolean
      ' Compares the base template part first, then each slope-triangle field; all must match.
      If CType(l, TemplateBase) <> CType(r, TemplateBase) Then Return False
      If l._size <> r._size Then Return False
      If l._marginX <> r._marginX Then Return False
      If l._marginY <> r._marginY Then Return False
      If l._fontKey <> r._fontKey Then Return False
      If l._forceLabelOutside <> r._forceLabelOutside Then Return False

      Return True
    End Operator

    Public Shared Operator <>(ByVal val1 As SlopeTriangleViewTemplate, ByVal val2 As SlopeTriangleViewTemplate) As Boolean
      ' Defined as the negation of =, so the two operators always agree.
      Return Not (val1 = val2)
    End Operator


    '' Object access
    Public Overrides Sub MemberCopy(ByVal obj As Object)
      Dim t As SlopeTriangleViewTemplate

      If Object.ReferenceEquals(Me, obj) Then Return

      ' The base copies the shared template state first; the cast then throws if obj is not a
      ' SlopeTriangleViewTemplate.
      MyBase.MemberCopy(obj)
      t = CType(obj, SlopeTriangleViewTemplate)
      _size = t._size
      _marginX = t._marginX
      _marginY = t._marginY
      _fontKey = t._fontKey
      _forceLabelOutside = t._forceLabelOutside
    End Sub

    ' Fix missing key references to FontViewTemplates
    Public Sub FixInvalidKeyReferences(ByVal allFontViewTemplates As FontViewTemplateList, ByVal defaultTemplate As SlopeTriangleViewTemplate)
      ' Fallback order for a missing font key: the default template's font key, or 186 if there is
      ' no default, then the first entry of the font list.
      If Not allFontViewTemplates.ExistsByKey(_fontKey) Then
        If defaultTemplate Is Nothing Then
          _fontKey = 186
        Else
          _fontKey = defaultTemplate.FontKey
        End If
        If Not allFontViewTemplates.ExistsByKey(_fontKey) Then
          ' Needs at least one font template in the list, since it indexes entry 0.
          _fontKey = allFontViewTemplates(0).Key
        End If
      End If
    End Sub

    ' Perform a validity check and if required remove invalid
    Public Overridable Sub Validate()
    End Sub

  End Class


  '' This is a helper class for sorting of the SlopeTriangleViewTemplate list
  Public Class SlopeTriangleViewTemplateByKeyComparer
    Implements IComparer, IComparer(Of SlopeTriangleViewTemplate)

    ''' <summary>
    ''' The non-generic overload casts both arguments and hands them to the typed overload.
    ''' </summary>
    Public Function Compare(ByVal a As Object, ByVal b As Object) As Integer Implements System.Collections.IComparer.Compare
      Dim vA, vB As SlopeTriangleViewTemplate

      vA = CType(a, SlopeTriangleViewTemplate)
      vB = CType(b, SlopeTriangleViewTemplate)

      Return Compare(vA, vB)
    End Function

    Public Function Compare(ByVal a As SlopeTriangleViewTemplate, ByVal b As SlopeTriangleViewTemplate) As Integer Implements System.Collections.Generic.IComparer(Of SlopeTriangleViewTemplate).Compare
      ' Orders by ascending integer key, which gives the key order used for sorting.
      Return a.Key.CompareTo(b.Key)
    End Function

  End Class

End Namespace
