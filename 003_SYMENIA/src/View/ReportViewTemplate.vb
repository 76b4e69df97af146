' Holds one report's view settings: overlay placement by overlay name, chart settings by graph
' name, palette and style template keys, and two background colours. Named lookups create a
' default entry on first use. All setters outside the XML properties call MarkAsNeedingSaving from
' TemplateBase. For XmlSerializer, both maps are exposed through surrogate properties. Overlays
' become a Base64 BinaryFormatter blob of a flat ArrayList, read back through a binder that limits
' which types may appear. Graph settings become a list of name/settings pairs.
' FixInvalidKeyReferences points keys that match no existing template at a fallback, and a
' separate comparer orders templates by Key.
Namespace View

<Serializable()>
Public Class ReportViewTemplate
    Inherits TemplateBase

    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub New(ByVal product() As GlobalSettings.SYMENIA_SOFTWARE, ByVal reportKey As Integer)
        MyBase.New(product, reportKey)
    End Sub

    Public Sub New(ByVal product() As GlobalSettings.SYMENIA_SOFTWARE, ByVal reportKey As Integer, ByVal name As String)
        MyBase.New(product, reportKey, name)
    End Sub

    ''' <summary>
    ''' The parameterless base constructor runs implicitly first, then MemberCopy overwrites base
    ''' and derived state from s.
    ''' </summary>
    Public Sub New(ByVal s As ReportViewTemplate)
        MemberCopy(s)
    End Sub

    Public Sub New(ByVal reportKey As Integer, ByVal s As ReportViewTemplate)
        MemberCopy(s)
        ' Assigned after MemberCopy, because the copy would otherwise overwrite the new key with
        ' the key of s.
        key = reportKey
    End Sub

    Public Sub New(ByVal reportKey As Integer, ByVal name As String, ByVal s As ReportViewTemplate)
        MemberCopy(s)
        key = reportKey
        ' Key and name are set after the copy so that both replace the values copied from s.
        Me.name = name
    End Sub

    <Serializable()>
    Public Class SpecificGraphSettings
        Public showLegend As Boolean = True
        Public showXGrid As Boolean = True
        Public showXMinorGrid As Boolean = True
        Public showYGrid As Boolean = True
        Public showYMinorGrid As Boolean = True
        Public showZGrid As Boolean = True
        Public showZMinorGrid As Boolean = True
        ''' <summary>
        ''' The bounds field starts as Nothing and is filled only by MemberCopy or by callers.
        ''' </summary>
        Public automaticBounds As Boolean = True
        Public bounds As SYMENIA.CalroTec.Geometry.BoundingBox3d = Nothing
        Public xCrossPosition0 As Double = 0
        Public xCrossPosition1 As Double = 0
        Public yCrossPosition0 As Double = 0
        Public yCrossPosition1 As Double = 0
        Public zCrossPosition0 As Double = 0
        Public zCrossPosition1 As Double = 0
        ''' <summary>
        ''' -1 means no chart template has been assigned yet; EnsureGraphSettingsKeyExists sets it
        ''' from the template it is given.
        ''' </summary>
        Public chartTemplateKey As Integer = -1

        Public Sub New()
        End Sub

        Public Sub New(ByVal gs As SpecificGraphSettings)
            MemberCopy(gs)
        End Sub

        ''' <summary>
        ''' Copies every field from gs. The bounds field is handled differently from the rest.
        ''' </summary>
        Public Sub MemberCopy(ByVal gs As SpecificGraphSettings)
            showLegend = gs.showLegend
            showXGrid = gs.showXGrid
            showXMinorGrid = gs.showXMinorGrid
            showYGrid = gs.showYGrid
            showYMinorGrid = gs.showYMinorGrid
            showZGrid = gs.showZGrid
            showZMinorGrid = gs.showZMinorGrid
            automaticBounds = gs.automaticBounds
            ' A new BoundingBox3d is built only when the source has one; if gs.bounds is Nothing,
            ' this object keeps whatever bounds it already had.
            If gs.bounds IsNot Nothing Then
                bounds = New SYMENIA.CalroTec.Geometry.BoundingBox3d(gs.bounds)
            End If
            xCrossPosition0 = gs.xCrossPosition0
            xCrossPosition1 = gs.xCrossPosition1
            yCrossPosition0 = gs.yCrossPosition0
            yCrossPosition1 = gs.yCrossPosition1
            zCrossPosition0 = gs.zCrossPosition0
            zCrossPosition1 = gs.zCrossPosition1
            chartTemplateKey = gs.chartTemplateKey
        End Sub
    End Class

    ''' <summary>
    ''' Restricts what the XMLOverlaySettings setter may deserialize: the ArrayList container and
    ''' OverlayAlignment pass, and any other named type throws SerializationException.
    ''' </summary>
    Public Class OverlaySettingsDeserializationBinder
        Inherits System.Runtime.Serialization.SerializationBinder

        Public Overrides Function BindToType(ByVal assemblyName As String, ByVal typeName As String) As Type
            Dim returntype As Type
            Dim sharedAssemblyName As String

            If typeName = GetType(Collections.ArrayList).FullName Then
                Return GetType(Collections.ArrayList)
            End If
            If typeName <> GetType(OverlayAlignment).FullName Then
                Throw New System.Runtime.Serialization.SerializationException("Unexpected type in overlay settings: " & typeName)
            End If

            ' OverlayAlignment is resolved in the currently executing assembly, whatever assembly
            ' name the stream recorded.
            sharedAssemblyName = System.Reflection.Assembly.GetExecutingAssembly().FullName
            returntype = Type.GetType(String.Format("{0}, {1}", typeName, sharedAssemblyName))
            Return returntype
        End Function
    End Class


    ''' <summary>
    ''' Overlay state by overlay name. OverlayPosition is a structure, so lookups return copies.
    ''' </summary>
    Private _overlayMap As New Dictionary(Of String, OverlayPosition)
    ''' <summary>
    ''' Graph settings by graph name. The values are reference objects that callers may change in
    ''' place.
    ''' </summary>
    Private _graphSettingsMap As New Dictionary(Of String, SpecificGraphSettings)
    ''' <summary>
    ''' The initial values of the key fields below also serve as the fallbacks in
    ''' FixInvalidKeyReferences when no default template is given.
    ''' </summary>
    Private _defaultColorTemplateKey As Integer = 413
    Private _materialPaletteKey As Integer = 410
    ' Default material palette
    Private _backgroundColor As Color = Color.White
    Private _backgroundColorAlternate As Color = Color.White
    Private _lineSelectionStyleKey As Integer = 394
    Private _pointSelectionStyleKey As Integer = 401
    Private _pointControlStyleKey As Integer = 399
    Private _cptDataPaletteKey As Integer = 411

    <Serializable()>
    Public Enum OverlayAlignment
        Float = 0
        Top = 1
        Bottom = 2
        Left = 3
        Right = 4
    End Enum

    <Serializable()>
    Public Structure OverlayPosition
        ''' <summary>
        ''' An entry created by EnsureOverlaySettingsKeyExists is invisible, not minimized, at
        ''' 0.8/0.8, with the alignment left at 0 (Float).
        ''' </summary>
        Public visible As Boolean
        Public minimized As Boolean
        Public alignment As OverlayAlignment
        Public fractionX As Double
        Public fractionY As Double
    End Structure

    ''' <summary>
    ''' The default property lets callers write template(name) to read or set visibility. A read
    ''' adds a default entry if none exists.
    ''' </summary>
    Default Public Property OverlayVisibility(ByVal overlayName As String) As Boolean
        Get
            EnsureOverlaySettingsKeyExists(overlayName)
            Return _overlayMap(overlayName).visible
        End Get
        Set(value As Boolean)
            EnsureOverlaySettingsKeyExists(overlayName)
            ' A Dictionary indexer returns a copy of the structure, so the copy is changed and
            ' written back; setting visible on the lookup directly would not reach the map.
            Dim op As OverlayPosition = _overlayMap(overlayName)
            op.visible = value
            _overlayMap(overlayName) = op
            Me.MarkAsNeedingSaving()
        End Set
    End Property

    Public Property OverlaySettings(ByVal overlayName As String) As OverlayPosition
        Get
            ' Reading also inserts a default entry, so even a query makes HasDefaultSettings
            ' return False afterwards.
            EnsureOverlaySettingsKeyExists(overlayName)
            Return _overlayMap(overlayName)
        End Get
        Set(value As OverlayPosition)
            EnsureOverlaySettingsKeyExists(overlayName)

            _overlayMap(overlayName) = value
            Me.MarkAsNeedingSaving()
        End Set
    End Property

    <Xml.Serialization.XmlElement("OverlaySettings")>
    Public Property XMLOverlaySettings() As String
        Get
            ' Each overlay is flattened into six consecutive items, in this order: name, visible,
            ' minimized, fractionX, fractionY, alignment. The setter depends on this order.
            Dim tempArray As New Collections.ArrayList
            For Each key As String In _overlayMap.Keys
                tempArray.Add(key)
                tempArray.Add(_overlayMap(key).visible)
                tempArray.Add(_overlayMap(key).minimized)
                tempArray.Add(_overlayMap(key).fractionX)
                tempArray.Add(_overlayMap(key).fractionY)
                tempArray.Add(_overlayMap(key).alignment)
            Next
            Dim binaryFormatter As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter
            Dim outputStream As New IO.MemoryStream
            binaryFormatter.Serialize(outputStream, tempArray)
            ' The MemoryStream bytes are wrapped as Base64 so the binary blob fits in one XML text
            ' element.
            Return Convert.ToBase64String(outputStream.ToArray())
        End Get
        Set(ByVal value As String)
            Dim binaryFormatter As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter
            ' The binder must be in place before Deserialize, so that only the types it allows are
            ' built from the stored bytes.
            binaryFormatter.Binder = New OverlaySettingsDeserializationBinder()
            Dim inputStream As New IO.MemoryStream(Convert.FromBase64String(value))
            Dim tempArray As Collections.ArrayList = binaryFormatter.Deserialize(inputStream)
            ' Loading replaces the whole overlay map; entries that existed before are dropped.
            _overlayMap = New Dictionary(Of String, OverlayPosition)
            ' This is the start index of the last complete six-item group. With 12 items, maxi is
            ' 6 and groups start at 0 and 6. With 14 items, the two trailing items are ignored.
            ' With fewer than 6, the loop does not run and the map stays empty.
            Dim maxi As Integer = tempArray.Count - 6
            Dim op As OverlayPosition

            For i As Integer = 0 To maxi Step 6
                ' The boxed items are converted to strings and parsed back. A group in which any
                ' field fails to parse is skipped without error.
                If Boolean.TryParse(tempArray(i + 1), op.visible) AndAlso
                        Boolean.TryParse(tempArray(i + 2), op.minimized) AndAlso
                        Double.TryParse(tempArray(i + 3), op.fractionX) AndAlso
                        Double.TryParse(tempArray(i + 4), op.fractionY) AndAlso
                        [Enum].TryParse(tempArray(i + 5), op.alignment) Then
                    ' Indexer assignment, not Add, so a name that appears twice keeps its last
                    ' group.
                    _overlayMap(tempArray(i)) = op
                End If
            Next
        End Set
    End Property

    ''' <summary>
    ''' Creates the default entry used by the overlay getters and setters; an existing entry is left
    ''' untouched.
    ''' </summary>
    Private Sub EnsureOverlaySettingsKeyExists(ByVal overlayName As String)
        If Not _overlayMap.ContainsKey(overlayName) Then
            Dim op As OverlayPosition
            op.visible = False
            op.minimized = False
            op.fractionX = 0.8
            op.fractionY = 0.8
            _overlayMap.Add(overlayName, op)
        End If
    End Sub

    ''' <summary>
    ''' Does nothing when the name is absent.
    ''' </summary>
    Public Sub RemoveOverlay(ByVal overlayName As String)
        If _overlayMap.ContainsKey(overlayName) Then
            _overlayMap.Remove(overlayName)
        End If
    End Sub

    ''' <summary>
    ''' The getter returns the stored object itself, so changes made by the caller go straight into
    ''' the map without marking the template for saving.
    ''' </summary>
    Public Property SpecificGraph(ByVal graphName As String) As SpecificGraphSettings
        Get
            If _graphSettingsMap.ContainsKey(graphName) = False Then
                _graphSettingsMap.Add(graphName, New SpecificGraphSettings)
            End If
            Return _graphSettingsMap(graphName)
        End Get
        Set(value As SpecificGraphSettings)
            If _graphSettingsMap.ContainsKey(graphName) = False Then
                ' The setter stores the given reference as is; it is not copied.
                _graphSettingsMap.Add(graphName, value)
            Else
                _graphSettingsMap(graphName) = value
            End If
            Me.MarkAsNeedingSaving()
        End Set
    End Property

    <Serializable()>
    Public Structure SerializedGraphSetting
        Public graphName As String
        Public settings As SpecificGraphSettings
    End Structure

    ''' <summary>
    ''' XmlSerializer cannot write a Dictionary, so the map is exposed as a list of name/settings
    ''' pairs.
    ''' </summary>
    <Xml.Serialization.XmlElement("SpecificGraph")>
    Public Property XMLSpecificGraph() As List(Of SerializedGraphSetting)
        Get
            Dim sgsArray As New List(Of SerializedGraphSetting)
            For Each key As String In _graphSettingsMap.Keys
                Dim sgs As New SerializedGraphSetting
                sgs.graphName = key
                sgs.settings = _graphSettingsMap(key)
                sgsArray.Add(sgs)
            Next
            Return sgsArray
        End Get
        Set(ByVal value As List(Of SerializedGraphSetting))
            For Each s As SerializedGraphSetting In value
                ' Add is used, so a graph name that is already in the map, or repeated in value,
                ' throws ArgumentException.
                _graphSettingsMap.Add(s.graphName, s.settings)
            Next
        End Set
    End Property

    ''' <summary>
    ''' Seeds a new entry from the chart template's defaults; bounds, cross positions and
    ''' automaticBounds keep the SpecificGraphSettings field defaults. An existing entry is left
    ''' unchanged, even if chartTemplate differs.
    ''' </summary>
    Public Sub EnsureGraphSettingsKeyExists(ByVal graphName As String, ByVal chartTemplate As SYMENIAGraphTemplate)
        If Not _graphSettingsMap.ContainsKey(graphName) Then
            Dim newGraphsSettings As New SpecificGraphSettings
            newGraphsSettings.chartTemplateKey = chartTemplate.Key
            newGraphsSettings.showXGrid = chartTemplate.ShowXGridDefault
            newGraphsSettings.showXMinorGrid = chartTemplate.ShowXMinorGridDefault
            newGraphsSettings.showYGrid = chartTemplate.ShowYGridDefault
            newGraphsSettings.showYMinorGrid = chartTemplate.ShowYMinorGridDefault
            newGraphsSettings.showZGrid = chartTemplate.ShowZGridDefault
            newGraphsSettings.showZMinorGrid = chartTemplate.ShowZMinorGridDefault
            newGraphsSettings.showLegend = chartTemplate.ShowLegendDefault
            _graphSettingsMap.Add(graphName, newGraphsSettings)
        End If
    End Sub

    Public Property DefaultColorTemplateKey() As Integer
        Get
            Return _defaultColorTemplateKey
        End Get
        Set(ByVal value As Integer)
            ' Saving is marked only when the value actually changes; the same holds for the other
            ' palette keys and the colours below.
            If _defaultColorTemplateKey <> value Then
                _defaultColorTemplateKey = value
                Me.MarkAsNeedingSaving()
            End If
        End Set
    End Property

    Public Property MaterialPaletteKey() As Integer
        Get
            Return _materialPaletteKey
        End Get
        Set(value As Integer)
            If _materialPaletteKey <> value Then
                _materialPaletteKey = value
                Me.MarkAsNeedingSaving()
            End If
        End Set
    End Property

    Public Property CPTuDataPaletteKey() As Integer
        Get
            Return _cptDataPaletteKey
        End Get
        Set(value As Integer)
            If _cptDataPaletteKey <> value Then
                _cptDataPaletteKey = value
                Me.MarkAsNeedingSaving()
            End If
        End Set
    End Property

    ''' <summary>
    ''' Color is not written to XML directly; XmlBackgroundColor carries it as a string.
    ''' </summary>
    <Xml.Serialization.XmlIgnore()>
    Public Property BackgroundColor() As Color
        Get
            Return _backgroundColor
        End Get
        Set(ByVal value As Color)
            If _backgroundColor <> value Then
                _backgroundColor = value
                Me.MarkAsNeedingSaving()
            End If
        End Set
    End Property

    <Xml.Serialization.XmlElement("BackgroundColor")>
    Public Property XmlBackgroundColor() As String
        Get
            Return SYMENIA.CalroTec.Utilities.Conversion.ColorToString(_backgroundColor)
        End Get
        Set(ByVal value As String)
            ' Loading through XML does not mark the template for saving.
            _backgroundColor = SYMENIA.CalroTec.Utilities.Conversion.StringToColor(value)
        End Set
    End Property

    <Xml.Serialization.XmlIgnore()>
    Public Property BackgroundColorAlternate() As Color
        Get
            Return _backgroundColorAlternate
        End Get
        Set(ByVal value As Color)
            If _backgroundColorAlternate <> value Then
                _backgroundColorAlternate = value
                Me.MarkAsNeedingSaving()
            End If
        End Set
    End Property

    <Xml.Serialization.XmlElement("BackgroundColorAlternate")>
    Public Property XmlBackgroundColorAlternate() As String
        Get
            Return SYMENIA.CalroTec.Utilities.Conversion.ColorToString(_backgroundColorAlternate)
        End Get
        Set(ByVal value As String)
            _backgroundColorAlternate = SYMENIA.CalroTec.Utilities.Conversion.StringToColor(value)
        End Set
    End Property

    Public Property LineSelectionStyleKey() As Integer
        Get
            Return _lineSelectionStyleKey
        End Get
        Set(ByVal value As Integer)
            ' Unlike the palette keys, the three style keys mark saving even when the value is
            ' unchanged.
            _lineSelectionStyleKey = value
            Me.MarkAsNeedingSaving()
        End Set
    End Property

    Public Property PointSelectionStyleKey() As Integer
        Get
            Return _pointSelectionStyleKey
        End Get
        Set(ByVal value As Integer)
            _pointSelectionStyleKey = value
            Me.MarkAsNeedingSaving()
        End Set
    End Property

    Public Property PointControlStyleKey() As Integer
        Get
            Return _pointControlStyleKey
        End Get
        Set(ByVal value As Integer)
            _pointControlStyleKey = value
            Me.MarkAsNeedingSaving()
        End Set
    End Property

    ''' <summary>
    ''' Looks only at the overlay map; graph settings, keys and colours are not considered.
    ''' </summary>
    Public Function HasDefaultSettings() As Boolean
        Return _overlayMap.Count = 0
    End Function

    Public Shared Operator =(ByVal l As ReportViewTemplate, ByVal r As ReportViewTemplate) As Boolean
        ' Base template equality is checked first, and then overlay entries key by key. The
        ' minimized flags, graph settings, palette and style keys, and colours are not compared,
        ' so templates that differ only in those compare equal.
        If DirectCast(l, TemplateBase) <> DirectCast(r, TemplateBase) Then
            Return False
        End If
        ' If the counts match and every left key is found on the right, the two key sets are
        ' identical.
        If l._overlayMap.Keys.Count <> r._overlayMap.Keys.Count Then
            Return False
        End If
        For Each key As String In l._overlayMap.Keys
            If r._overlayMap.ContainsKey(key) = False Then
                Return False
            ElseIf (l._overlayMap(key).visible <> r._overlayMap(key).visible) _
                    OrElse (l._overlayMap(key).fractionX <> r._overlayMap(key).fractionX) _
                    OrElse (l._overlayMap(key).fractionY <> r._overlayMap(key).fractionY) _
                    OrElse (l._overlayMap(key).alignment <> r._overlayMap(key).alignment) Then
                Return False
            End If
        Next
        Return True
    End Operator

    Public Shared Operator <>(ByVal val1 As ReportViewTemplate, ByVal val2 As ReportViewTemplate) As [Boolean]
        Return Not (val1 = val2)
    End Operator

    Public Overrides Sub MemberCopy(ByVal obj As Object)
        ' Copying onto itself is skipped entirely.
        If Object.ReferenceEquals(Me, obj) = False Then
            MyBase.MemberCopy(obj)
            ' Throws InvalidCastException if obj is not a ReportViewTemplate.
            Dim rvt As ReportViewTemplate = DirectCast(obj, ReportViewTemplate)
            ' New dictionaries, so adding or removing entries later does not affect rvt. Overlay
            ' values are structures and so become independent copies.
            _overlayMap = New Dictionary(Of String, OverlayPosition)(rvt._overlayMap)
            ' The SpecificGraphSettings objects are reference types, so both templates share the
            ' same instances after the copy.
            _graphSettingsMap = New Dictionary(Of String, SpecificGraphSettings)(rvt._graphSettingsMap)
            _defaultColorTemplateKey = rvt._defaultColorTemplateKey
            _materialPaletteKey = rvt._materialPaletteKey
            _backgroundColor = rvt._backgroundColor
            _backgroundColorAlternate = rvt._backgroundColorAlternate
            _lineSelectionStyleKey = rvt._lineSelectionStyleKey
            _pointSelectionStyleKey = rvt._pointSelectionStyleKey
            _pointControlStyleKey = rvt._pointControlStyleKey
            _cptDataPaletteKey = rvt._cptDataPaletteKey
        End If
    End Sub

    ''' <summary>
    ''' Five keys are checked: the default colour, the material palette, line selection, point
    ''' selection and point control. Each key that is missing from its list is replaced by the
    ''' default template's value, or by the literal initial value when defaultTemplate is Nothing.
    ''' If that is also missing, the key of the list's first item is used.
    ''' </summary>
    Public Sub FixInvalidKeyReferences(ByVal allColorPaletteViewTemplates As ColorPaletteViewTemplateList,
                                       ByVal allLineViewTemplates As LineViewTemplateList,
                                       ByVal allPointViewTemplates As PointViewTemplateList,
                                       ByVal defaultTemplate As ReportViewTemplate)
        If Not allColorPaletteViewTemplates.ExistsByKey(_defaultColorTemplateKey) Then
            If defaultTemplate Is Nothing Then
                _defaultColorTemplateKey = 413
            Else
                _defaultColorTemplateKey = defaultTemplate.DefaultColorTemplateKey
            End If
            If Not allColorPaletteViewTemplates.ExistsByKey(_defaultColorTemplateKey) Then
                _defaultColorTemplateKey = allColorPaletteViewTemplates.Item(0).Key
            End If
        End If

        If Not allColorPaletteViewTemplates.ExistsByKey(_materialPaletteKey) Then
            If defaultTemplate Is Nothing Then
                _materialPaletteKey = 410
            Else
                _materialPaletteKey = defaultTemplate.MaterialPaletteKey
            End If
            If Not allColorPaletteViewTemplates.ExistsByKey(_materialPaletteKey) Then
                _materialPaletteKey = allColorPaletteViewTemplates.Item(0).Key
            End If
        End If

        If Not allLineViewTemplates.ExistsByKey(_lineSelectionStyleKey) Then
            If defaultTemplate Is Nothing Then
                _lineSelectionStyleKey = 394
            Else
                _lineSelectionStyleKey = defaultTemplate.LineSelectionStyleKey
            End If
            If Not allLineViewTemplates.ExistsByKey(_lineSelectionStyleKey) Then
                _lineSelectionStyleKey = allLineViewTemplates.Item(0).Key
            End If
        End If

        If Not allPointViewTemplates.ExistsByKey(_pointSelectionStyleKey) Then
            If defaultTemplate Is Nothing Then
                _pointSelectionStyleKey = 401
            Else
                _pointSelectionStyleKey = defaultTemplate.PointSelectionStyleKey
            End If
            If Not allPointViewTemplates.ExistsByKey(_pointSelectionStyleKey) Then
                _pointSelectionStyleKey = allPointViewTemplates.Item(0).Key
            End If
        End If

        ' Point control style is checked against the same point template list as point selection.
        If Not allPointViewTemplates.ExistsByKey(_pointControlStyleKey) Then
            If defaultTemplate Is Nothing Then
                _pointControlStyleKey = 399
            Else
                _pointControlStyleKey = defaultTemplate.PointControlStyleKey
            End If
            If Not allPointViewTemplates.ExistsByKey(_pointControlStyleKey) Then
                _pointControlStyleKey = allPointViewTemplates.Item(0).Key
            End If
        End If
    End Sub

    Public Overridable Sub Validate()

    End Sub
End Class

Public Class ReportViewTemplateByKeyComparer
    Implements IComparer
    Implements IComparer(Of ReportViewTemplate)

    ''' <summary>
    ''' The non-generic overload converts both objects implicitly to ReportViewTemplate and
    ''' delegates to the typed Compare.
    ''' </summary>
    Public Function Compare(a As Object, b As Object) As Integer Implements IComparer.Compare
        Dim objA As ReportViewTemplate = a
        Dim objB As ReportViewTemplate = b
        Return Compare(objA, objB)
    End Function

    Public Function Compare(a As ReportViewTemplate, b As ReportViewTemplate) As Integer Implements IComparer(Of ReportViewTemplate).Compare
        ' Sorts ascending by Key; a Nothing argument throws when Key is read.
        Return a.Key.CompareTo(b.Key)
    End Function
End Class

End Namespace
