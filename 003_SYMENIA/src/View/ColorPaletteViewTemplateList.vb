' Keeps a collection of colour palette templates ordered by integer key, together with a built-in
' table of default palettes, and tracks whether anything needs saving. Keyed lookups, removals and
' inserts all rely on BinarySearch with ColorPaletteViewTemplateByKeyComparer, so the list must
' stay sorted by key. Add, Validate and SortByKey keep that order, while Insert, the Item setter,
' Reverse and the other Sort overloads can break it. Every mutating member sets _notSaved, and
' NeedsSaving combines that flag with each template's own flag. ItemByKey, HideDefaultTemplates
' and Validate compare the list with the default table, adding or removing entries by key.
Imports System.Drawing

Namespace View
<Serializable>
Public Class ColorPaletteViewTemplateList
    Inherits List(Of ColorPaletteViewTemplate)

    ''' <summary>
    ''' Built-in palettes with keys 400 to 413, created again for each list instance. The 16-colour
    ''' entries carry literal ARGB values, and the SPECIAL and earth-tone entries take their colours
    ''' from the importer and soil colour tables. ItemByKey and Validate insert copies built with
    ''' the copy constructor, never these objects themselves.
    ''' </summary>
    Private _defaultTemplates As ColorPaletteViewTemplate() = {
        New ColorPaletteViewTemplate(New GlobalSettings.SYMENIA_SOFTWARE() {}, 400, "Changing Seasons", ColorPaletteViewTemplate.COLOR_PALETTE_TYPE.COLOR_16, New Color() {
            Color.FromArgb(-14735072), Color.FromArgb(-786678), Color.FromArgb(-14076124), Color.FromArgb(-330210),
            Color.FromArgb(-12626385), Color.FromArgb(-2568403), Color.FromArgb(-10320582), Color.FromArgb(-4871364),
            Color.FromArgb(-8080583), Color.FromArgb(-8028867), Color.FromArgb(-5776594), Color.FromArgb(-11054798),
            Color.FromArgb(-3539175), Color.FromArgb(-13422814), Color.FromArgb(-2687222), Color.FromArgb(-14277603)}),
        New ColorPaletteViewTemplate(New GlobalSettings.SYMENIA_SOFTWARE() {}, 401, "En Vogue", ColorPaletteViewTemplate.COLOR_PALETTE_TYPE.COLOR_16, New Color() {
            Color.FromArgb(-2424836), Color.FromArgb(-11315131), Color.FromArgb(-5898273), Color.FromArgb(-6909799),
            Color.FromArgb(-4456514), Color.FromArgb(-3291155), Color.FromArgb(-7163793), Color.FromArgb(-6177342),
            Color.FromArgb(-11569839), Color.FromArgb(-7299409), Color.FromArgb(-12757201), Color.FromArgb(-8749677),
            Color.FromArgb(-11842769), Color.FromArgb(-10528660), Color.FromArgb(-7369097), Color.FromArgb(-13489871)}),
        New ColorPaletteViewTemplate(New GlobalSettings.SYMENIA_SOFTWARE() {}, 402, "Full Spectrum", ColorPaletteViewTemplate.COLOR_PALETTE_TYPE.COLOR_16, New Color() {
            Color.FromArgb(-10026753), Color.FromArgb(-6400), Color.FromArgb(-15269633), Color.FromArgb(-16640),
            Color.FromArgb(-16763137), Color.FromArgb(-26880), Color.FromArgb(-16728321), Color.FromArgb(-41216),
            Color.FromArgb(-16711760), Color.FromArgb(-55296), Color.FromArgb(-16711908), Color.FromArgb(-65495),
            Color.FromArgb(-11075840), Color.FromArgb(-65360), Color.FromArgb(-3145984), Color.FromArgb(-3407617)}),
        New ColorPaletteViewTemplate(New GlobalSettings.SYMENIA_SOFTWARE() {}, 403, "Full Spectrum Dark", ColorPaletteViewTemplate.COLOR_PALETTE_TYPE.COLOR_16, New Color() {
            Color.FromArgb(-13434752), Color.FromArgb(-8359168), Color.FromArgb(-15925120), Color.FromArgb(-8364032),
            Color.FromArgb(-16769920), Color.FromArgb(-8369664), Color.FromArgb(-16752512), Color.FromArgb(-8376576),
            Color.FromArgb(-16744361), Color.FromArgb(-8383744), Color.FromArgb(-16744433), Color.FromArgb(-8388587),
            Color.FromArgb(-13991936), Color.FromArgb(-8388521), Color.FromArgb(-9928704), Color.FromArgb(-10092416)}),
        New ColorPaletteViewTemplate(New GlobalSettings.SYMENIA_SOFTWARE() {}, 404, "Full Spectrum Pastel", ColorPaletteViewTemplate.COLOR_PALETTE_TYPE.COLOR_16, New Color() {
            Color.FromArgb(-3696129), Color.FromArgb(-2151), Color.FromArgb(-5793281), Color.FromArgb(-5991),
            Color.FromArgb(-6706177), Color.FromArgb(-9831), Color.FromArgb(-6693633), Color.FromArgb(-15463),
            Color.FromArgb(-6684696), Color.FromArgb(-21095), Color.FromArgb(-6684757), Color.FromArgb(-26209),
            Color.FromArgb(-4849767), Color.FromArgb(-26155), Color.FromArgb(-1769575), Color.FromArgb(-812545)}),
        New ColorPaletteViewTemplate(New GlobalSettings.SYMENIA_SOFTWARE() {}, 405, "Late Summer", ColorPaletteViewTemplate.COLOR_PALETTE_TYPE.COLOR_16, New Color() {
            Color.FromArgb(-14080481), Color.FromArgb(-44278), Color.FromArgb(-13160412), Color.FromArgb(-371426),
            Color.FromArgb(-11123665), Color.FromArgb(-2600915), Color.FromArgb(-8036550), Color.FromArgb(-4894916),
            Color.FromArgb(-5017543), Color.FromArgb(-8043203), Color.FromArgb(-2394578), Color.FromArgb(-11062478),
            Color.FromArgb(-36327), Color.FromArgb(-13426141), Color.FromArgb(-40694), Color.FromArgb(-14279391)}),
        New ColorPaletteViewTemplate(New GlobalSettings.SYMENIA_SOFTWARE() {}, 406, "Key Spectral", ColorPaletteViewTemplate.COLOR_PALETTE_TYPE.COLOR_16, New Color() {
            Color.FromArgb(-4036691), Color.FromArgb(-3541), Color.FromArgb(-5489327), Color.FromArgb(-1424),
            Color.FromArgb(-4773336), Color.FromArgb(-6178757), Color.FromArgb(-8504280), Color.FromArgb(-4718774),
            Color.FromArgb(-7056057), Color.FromArgb(-11075792), Color.FromArgb(-2193573), Color.FromArgb(-14169033),
            Color.FromArgb(-26822), Color.FromArgb(-10576846), Color.FromArgb(-18937), Color.FromArgb(-14720734)}),
        New ColorPaletteViewTemplate(New GlobalSettings.SYMENIA_SOFTWARE() {}, 407, "Mother Nature", ColorPaletteViewTemplate.COLOR_PALETTE_TYPE.COLOR_16, New Color() {
            Color.FromArgb(-7300714), Color.FromArgb(-11058641), Color.FromArgb(-1062), Color.FromArgb(-11848913),
            Color.FromArgb(-4443), Color.FromArgb(-3609145), Color.FromArgb(-6469), Color.FromArgb(-4013919),
            Color.FromArgb(-5207953), Color.FromArgb(-5656688), Color.FromArgb(-9083057), Color.FromArgb(-8023174),
            Color.FromArgb(-7374473), Color.FromArgb(-10982307), Color.FromArgb(-10990779), Color.FromArgb(-14077902)}),
        New ColorPaletteViewTemplate(New GlobalSettings.SYMENIA_SOFTWARE() {}, 413, "RenleLor", ColorPaletteViewTemplate.COLOR_PALETTE_TYPE.COLOR_16, New Color() {
            Color.FromArgb(-1023926), Color.FromArgb(-6123264), Color.FromArgb(-9200554), Color.FromArgb(-16732766),
            Color.FromArgb(-3834021), Color.FromArgb(-6909112), Color.FromArgb(-12868309), Color.FromArgb(-16734224),
            Color.FromArgb(-3310581), Color.FromArgb(-8218112), Color.FromArgb(-16734141), Color.FromArgb(-11235585),
            Color.FromArgb(-5469366), Color.FromArgb(-10051584), Color.FromArgb(-16733075), Color.FromArgb(-6979585)}),
        New ColorPaletteViewTemplate(New GlobalSettings.SYMENIA_SOFTWARE() {}, 408, "DXF", ColorPaletteViewTemplate.COLOR_PALETTE_TYPE.SPECIAL, SYMENIA.CalroTec.Importers.ImportDXFFile.DXFColorTable),
        New ColorPaletteViewTemplate(New GlobalSettings.SYMENIA_SOFTWARE() {}, 409, "All Soils", ColorPaletteViewTemplate.COLOR_PALETTE_TYPE.SPECIAL, SYMENIA.SVSFEModels.SYMENIASoilColors.SoilColorTable()),
        New ColorPaletteViewTemplate(New GlobalSettings.SYMENIA_SOFTWARE() {}, 410, "Earth Tones", ColorPaletteViewTemplate.COLOR_PALETTE_TYPE.COLOR_16, SYMENIA.SVSFEModels.SYMENIASoilColors.SoilColorPalette1()),
        New ColorPaletteViewTemplate(New GlobalSettings.SYMENIA_SOFTWARE() {}, 411, "Dark Earth", ColorPaletteViewTemplate.COLOR_PALETTE_TYPE.COLOR_16, SYMENIA.SVSFEModels.SYMENIASoilColors.SoilColorPalette2()),
        New ColorPaletteViewTemplate(New GlobalSettings.SYMENIA_SOFTWARE() {}, 412, "Pale Earth", ColorPaletteViewTemplate.COLOR_PALETTE_TYPE.COLOR_16, SYMENIA.SVSFEModels.SYMENIASoilColors.SoilColorPalette3())
    }

#Region "Constructor"
    Public Sub New()
    End Sub

    ''' <summary>
    ''' Copies through MemberCopy, so the new list is ordered by key. Passing Nothing makes the For
    ''' Each in MemberCopy throw NullReferenceException.
    ''' </summary>
    Public Sub New(p As ColorPaletteViewTemplateList)
        MemberCopy(p)
    End Sub

    ''' <summary>
    ''' Inserts the item at its key-sorted position, or replaces an entry that has the same key. The
    ''' list must already be sorted by key. Example with keys [400, 402, 405]: adding 403 makes
    ''' BinarySearch return -3, Not -3 is 2, and the item is inserted at index 2. Adding 402 finds
    ''' index 1, removes that entry and inserts the new one at 1. Adding 406 gives Not -4 = 3, which
    ''' equals Count, so the item is appended.
    ''' </summary>
    Shadows Sub Add(item As ColorPaletteViewTemplate)
        Dim i As Integer = BinarySearch(item, New ColorPaletteViewTemplateByKeyComparer())
        If i < 0 Then
            i = Not i
        Else
            MyBase.RemoveAt(i)
        End If
        If i = Count Then
            MyBase.Add(item)
        Else
            MyBase.Insert(i, item)
        End If
        _notSaved = True
    End Sub

    ''' <summary>
    ''' Each element goes through the keyed Add, so the result stays sorted, and a later duplicate
    ''' key overwrites an earlier one.
    ''' </summary>
    Shadows Sub AddRange(collection As IEnumerable(Of ColorPaletteViewTemplate))
        Dim obj As ColorPaletteViewTemplate
        For Each obj In collection
            Call Add(obj)
        Next
    End Sub

    ''' <summary>
    ''' Places the item at the given index with no key check, so a wrong index leaves the list
    ''' unsorted for later BinarySearch calls.
    ''' </summary>
    Shadows Sub Insert(index As Integer, item As ColorPaletteViewTemplate)
        MyBase.Insert(index, item)
        _notSaved = True
    End Sub

    ''' <summary>
    ''' Sets the unsaved flag even when the item is not found and the method returns False.
    ''' </summary>
    Shadows Function Remove(item As ColorPaletteViewTemplate) As Boolean
        _notSaved = True
        Remove = MyBase.Remove(item)
    End Function

    ''' <summary>
    ''' Finds the entry with a key-only template and BinarySearch, so the list must be sorted by
    ''' key. It returns True only if an entry was removed, and only then does RemoveAt mark the list
    ''' unsaved.
    ''' </summary>
    Public Function RemoveByKey(colorPaletteKey As Integer) As Boolean
        Dim dummyObj As New ColorPaletteViewTemplate(New GlobalSettings.SYMENIA_SOFTWARE() {}, colorPaletteKey)
        Dim index As Integer = BinarySearch(dummyObj, New ColorPaletteViewTemplateByKeyComparer())

        Dim compFound As Boolean
        If index < 0 Then
            ' re-complement and make zero based
            index = Not index
            compFound = False
        Else
            Call RemoveAt(index)
            compFound = True
        End If
        Return compFound
    End Function

    Shadows Sub RemoveAt(index As Integer)
        MyBase.RemoveAt(index)
        _notSaved = True
    End Sub

    ''' <summary>
    ''' The setter writes to the position without checking keys, so the new value can break the key
    ''' order that keyed lookups need.
    ''' </summary>
    Default Public Shadows Property Item(index As Integer) As ColorPaletteViewTemplate
        Get
            Return MyBase.Item(index)
        End Get
        Set
            MyBase.Item(index) = Value
            _notSaved = True
        End Set
    End Property

    ''' <summary>
    ''' Despite being a read-only getter, this can change the list. When the key is missing, it
    ''' inserts either a copy of the matching default template or an empty key-only template at the
    ''' sorted position, and Insert marks the list unsaved. It then returns the stored element, not
    ''' the local copy.
    ''' </summary>
    Public ReadOnly Property ItemByKey(colorPaletteKey As Integer) As ColorPaletteViewTemplate
        Get
            ' first, search among default templates
            Dim compDef As ColorPaletteViewTemplate = Nothing
            For Each def As ColorPaletteViewTemplate In _defaultTemplates
                If colorPaletteKey = def.Key Then
                    compDef = New ColorPaletteViewTemplate(def)
                End If
            Next

            ' create dummy object
            If compDef Is Nothing Then
                compDef = New ColorPaletteViewTemplate(New GlobalSettings.SYMENIA_SOFTWARE() {}, colorPaletteKey)
            End If

            ' search for object in list
            Dim index As Integer = BinarySearch(compDef, New ColorPaletteViewTemplateByKeyComparer())

            ' check if found and return
            If index < 0 Then
                ' re-complement
                index = Not index
                ' add key to list
                Call Insert(index, compDef)
            End If
            Return MyBase.Item(index)
        End Get
    End Property

    ''' <summary>
    ''' Compares names exactly, with no trimming, unlike ExistsByName. Returns the first match in
    ''' list order, or Nothing.
    ''' </summary>
    Public ReadOnly Property ItemByName(name As String) As ColorPaletteViewTemplate
        Get
            Dim obj As ColorPaletteViewTemplate
            For Each obj In Me
                If obj.Name = name Then
                    Return obj
                End If
            Next
            Return Nothing
        End Get
    End Property

    ''' <summary>
    ''' Reversing leaves the list in descending key order, so SortByKey must run before any keyed
    ''' lookup.
    ''' </summary>
    Public Shadows Sub Reverse()
        MyBase.Reverse()
        _notSaved = True
    End Sub

    Public Shadows Sub Reverse(index As Integer, count As Integer)
        MyBase.Reverse(index, count)
        _notSaved = True
    End Sub

    ''' <summary>
    ''' These overloads use the default or the given ordering, which need not be by key. The keyed
    ''' members expect a key order, so call SortByKey before using them again.
    ''' </summary>
    Public Shadows Sub Sort()
        MyBase.Sort()
        _notSaved = True
    End Sub

    Public Shadows Sub Sort(comparer As IComparer(Of ColorPaletteViewTemplate))
        MyBase.Sort(comparer)
        _notSaved = True
    End Sub

    Public Shadows Sub Sort(index As Integer, count As Integer, comparer As IComparer(Of ColorPaletteViewTemplate))
        MyBase.Sort(index, count, comparer)
        _notSaved = True
    End Sub

    Public Shadows Sub Sort(comparison As Comparison(Of ColorPaletteViewTemplate))
        MyBase.Sort(comparison)
        _notSaved = True
    End Sub

    ''' <summary>
    ''' Restores the key order that BinarySearch in Add, RemoveByKey, ExistsByKey and ItemByKey
    ''' relies on.
    ''' </summary>
    Public Sub SortByKey()
        MyBase.Sort(New ColorPaletteViewTemplateByKeyComparer())
        _notSaved = True
    End Sub

    ''' <summary>
    ''' Unlike ItemByKey, this never inserts anything, so callers use it to test for a key before
    ''' calling ItemByKey.
    ''' </summary>
    Public Function ExistsByKey(colorPaletteKey As Integer) As Boolean
        Dim dummy As New ColorPaletteViewTemplate(New GlobalSettings.SYMENIA_SOFTWARE() {}, colorPaletteKey)
        Dim index As Integer = BinarySearch(dummy, New ColorPaletteViewTemplateByKeyComparer())
        Return index >= 0
    End Function

    ''' <summary>
    ''' Trims only the argument, not the stored names, and throws NullReferenceException when name
    ''' is Nothing.
    ''' </summary>
    Public Function ExistsByName(name As String) As Boolean
        Dim cleanName As String = name.Trim()
        Dim template As ColorPaletteViewTemplate
        For Each template In Me
            If template.Name = cleanName Then
                Return True
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' Starts at Integer.MinValue, which means no name matched yet, so the private overload can
    ''' tell "no match" apart from "the plain base name exists" (index 0).
    ''' </summary>
    Public Function GetUniqueName(baseName As String, tag As String) As String
        Dim highestIndexSoFar As Integer = Integer.MinValue
        GetUniqueName = GetUniqueName(baseName, tag, highestIndexSoFar)
    End Function

    ''' <summary>
    ''' Finds the highest numeric suffix among names of the form baseName &amp; tag &amp; number,
    ''' and counts the exact baseName as 0. Example with baseName "Palette" and tag " #": names
    ''' "Palette" and "Palette #2" give highest 2, so the result is "Palette #3". Only "Palette"
    ''' gives "Palette #1". No match returns "Palette" unchanged. A suffix that does not parse as an
    ''' integer is ignored.
    ''' </summary>
    Private Function GetUniqueName(baseName As String, tag As String, ByRef highestIndexSoFar As Integer) As String
        Dim template As ColorPaletteViewTemplate

        For Each template In Me
            Dim index As Integer = 0
            Dim tagStep1 As String = baseName & tag
            If template.Name = baseName Then
                highestIndexSoFar = Math.Max(highestIndexSoFar, 0)
            ElseIf template.Name IsNot Nothing AndAlso template.Name.StartsWith(tagStep1) AndAlso Integer.TryParse(template.Name.Substring(tagStep1.Length), index) Then
                highestIndexSoFar = Math.Max(highestIndexSoFar, index)
            End If
        Next

        GetUniqueName = If(highestIndexSoFar = Integer.MinValue, baseName, baseName & tag & (highestIndexSoFar + 1).ToString())
    End Function

    Public Sub HideDefaultTemplates()
        For Each template As ColorPaletteViewTemplate In _defaultTemplates
            ' ExistsByKey runs first so that ItemByKey cannot insert a new entry. Only entries
            ' still equal to their default are removed, so edited ones stay.
            If ExistsByKey(template.Key) AndAlso ItemByKey(template.Key) = template Then
                RemoveByKey(template.Key)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Walks backwards so that removing an entry does not shift the indices that have not been
    ''' visited yet.
    ''' </summary>
    Public Sub HideReportTemplates()
        For i As Integer = Count - 1 To 0 Step -1
            If Me.Item(i).IsKeyReport Then
                RemoveAt(i)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Walks backwards for the same reason as HideReportTemplates, removing entries whose
    ''' IsKeyCustom is True.
    ''' </summary>
    Public Sub HideCustomTemplates()
        For i As Integer = Count - 1 To 0 Step -1
            If Me.Item(i).IsKeyCustom Then
                RemoveAt(i)
            End If
        Next
    End Sub


    ''' <summary>
    ''' Starts as True, so a newly built or copied list reports that it needs saving until
    ''' MarkAsSaved is called.
    ''' </summary>
    Private _notSaved As Boolean = True

    ''' <summary>
    ''' Returns True if any template reports unsaved changes, even when the list itself has not
    ''' changed since the last save.
    ''' </summary>
    Public Overridable Function NeedsSaving() As Boolean

        For Each template In Me
            If template.NeedsSaving Then
                Return True
            End If
        Next
        Return _notSaved
    End Function

    ''' <summary>
    ''' Clears the flag on every template as well as on the list, so NeedsSaving returns False until
    ''' the next change.
    ''' </summary>
    Public Overridable Sub MarkAsSaved()

        For Each template In Me
            template.MarkAsSaved()
        Next

        _notSaved = False
    End Sub

    ''' <summary>
    ''' Throws InvalidCastException when obj is not a ColorPaletteViewTemplateList, and does nothing
    ''' when obj is this list. Each source is rebuilt with the template copy constructor and added
    ''' through the keyed Add. The copy therefore ends up sorted by key, and when two sources share
    ''' a key only the last one is kept.
    ''' </summary>
    Public Overridable Sub MemberCopy(obj As Object)
        If Not ReferenceEquals(Me, obj) Then

            Dim copy As ColorPaletteViewTemplateList = CType(obj, ColorPaletteViewTemplateList)

            Me.Clear()
            _notSaved = True
            For Each source In copy
                Me.Add(
                    New ColorPaletteViewTemplate(source)
                )
            Next

        End If
    End Sub

    ''' <summary>
    ''' Sorting by key first makes entries with equal keys adjacent, so the backward loop keeps one
    ''' entry per key. List.Sort is not stable, so which of the duplicates survives is not defined.
    ''' </summary>
    Public Overridable Sub Validate()

        ' remove duplicate keys
        SortByKey()
        For i As Integer = Count - 1 To 1 Step -1
            If Item(i).Key = Item(i - 1).Key Then
                RemoveAt(i)
            End If
        Next

        ' add missing defaults
        Dim template As ColorPaletteViewTemplate
        ' A missing default is restored only when RelevantForProduct allows it. A default that is
        ' present but has an empty name gets the default name back. ExistsByKey runs first, so the
        ' ItemByKey calls here never insert.
        For Each template In _defaultTemplates
            If Not ExistsByKey(template.Key) Then
                If template.RelevantForProduct Then
                    Add(New ColorPaletteViewTemplate(template))
                End If
            Else
                If Me.ItemByKey(template.Key).Name = "" Then
                    Me.ItemByKey(template.Key).Name = template.Name
                End If
            End If
        Next

        ' validate all members
        For Each entry In Me
            ' Runs each template's own Validate after the list-level repairs, including on
            ' defaults that were just added.
            entry.Validate()
        Next
    End Sub

#End Region

End Class
End Namespace
