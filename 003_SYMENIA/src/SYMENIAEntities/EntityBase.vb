Imports SYMENIA.CalroTec.Geometry
Imports SYMENIA.CalroTec.Extensions.CloneExtensions
Imports SYMENIA.SYMENIAUtilities.Miscelllaneous

#Region "Namespaces"
Namespace SYMENIAEntities

#End Region 'Namespaces

#Region "EntityBase"
    ''' <summary>
    ''' Base for the collection system and general entity behavior
    ''' </summary>
    ''' <remarks></remarks>
    <Serializable>
    <Xml.Serialization.XmlInclude(GetType(EntityBase))>
    <Xml.Serialization.XmlInclude(GetType(AcuMeshFEAState))>
    <Xml.Serialization.XmlInclude(GetType(ArtArc))>
    <Xml.Serialization.XmlInclude(GetType(ArtArrow))>
    <Xml.Serialization.XmlInclude(GetType(ArtCalloutSimple))>
    <Xml.Serialization.XmlInclude(GetType(ArtCanvas))>
    <Xml.Serialization.XmlInclude(GetType(ArtDot))>
    <Xml.Serialization.XmlInclude(GetType(ArtLine))>
    <Xml.Serialization.XmlInclude(GetType(ArtPolyline))>
    <Xml.Serialization.XmlInclude(GetType(ArtPolygon))>
    <Xml.Serialization.XmlInclude(GetType(CameraFlyby))>
    <Xml.Serialization.XmlInclude(GetType(CrossSection))>
    <Xml.Serialization.XmlInclude(GetType(GeometryNode))>
    <Xml.Serialization.XmlInclude(GetType(GraphAxis))>
    <Xml.Serialization.XmlInclude(GetType(GraphBoundingBox))>
    <Xml.Serialization.XmlInclude(GetType(GridDots))>
    <Xml.Serialization.XmlInclude(GetType(GridLines))>
    <Xml.Serialization.XmlInclude(GetType(GroupingEntity))>
    <Xml.Serialization.XmlInclude(GetType(Isosurfaces))>
    <Xml.Serialization.XmlInclude(GetType(Material))>
    <Xml.Serialization.XmlInclude(GetType(Measurement))>
    <Xml.Serialization.XmlInclude(GetType(ModelVolume))>
    <Xml.Serialization.XmlInclude(GetType(ModelSlice))>
    <Xml.Serialization.XmlInclude(GetType(SitePhoto))>
    <Xml.Serialization.XmlInclude(GetType(StandaloneLegend))>
    <Xml.Serialization.XmlInclude(GetType(TextObject))>
    <Xml.Serialization.XmlInclude(GetType(ZoneNode))>
    <Xml.Serialization.XmlInclude(GetType(SearchWedge))>
    <Xml.Serialization.XmlInclude(GetType(SlopeReinforcement))>
    <Xml.Serialization.XmlInclude(GetType(SlipSurface))>
    <Xml.Serialization.XmlInclude(GetType(CameraView))>
    <Xml.Serialization.XmlInclude(GetType(Borehole))>
    <Xml.Serialization.XmlInclude(GetType(SlipPlane))>
    <Xml.Serialization.XmlInclude(GetType(SolrotorResult))>
    <Xml.Serialization.XmlInclude(GetType(SVSFEModels.EvneRa.S3D.FosMapSurface))>
    <Xml.Serialization.XmlInclude(GetType(FencePanel))>
    <Xml.Serialization.XmlInclude(GetType(RemoteInstrument))>
    <Xml.Serialization.XmlInclude(GetType(Piezometer))>
    <Xml.Serialization.XmlInclude(GetType(MaterialMesh))>
    <Xml.Serialization.XmlInclude(GetType(ScatterData))>
    <Xml.Serialization.XmlInclude(GetType(CT09))>
    <Xml.Serialization.XmlInclude(GetType(CTSampleGroup))>
    <Xml.Serialization.XmlInclude(GetType(PositionSensor))>
    <Xml.Serialization.XmlInclude(GetType(ValueScatter))>
    <Xml.Serialization.XmlInclude(GetType(MaterialLayers))>
    <Xml.Serialization.XmlInclude(GetType(Model.BlockModel.BlockModelEnt))>
    <Xml.Serialization.XmlInclude(GetType(CPT))>
    <Xml.Serialization.XmlInclude(GetType(ModelProfile))>
    <Xml.Serialization.XmlInclude(GetType(InterpolationSkeleton))>
    <Xml.Serialization.XmlInclude(GetType(ExternalLoad))>
    <Xml.Serialization.XmlInclude(GetType(ExternalLoad3D))>
    Public MustInherit Class EntityBase
        Implements IHonorXmlIgnore

#Region "Fields"
        'Used by derived classes for an external interface independent of the main UI so that this can serves as a base from controls below the UI like SPH.
        <NonSerialized, Xml.Serialization.XmlIgnore>
        Public RWLock As New System.Threading.ReaderWriterLockSlim(System.Threading.LockRecursionPolicy.SupportsRecursion)
        ''' <summary>
        ''' Stays Nothing for entities with no scene attached. MemberCopy never copies it, so a copy
        ''' starts without one.
        ''' </summary>
        <NonSerialized, Xml.Serialization.XmlIgnore>
        Public SceneInterface As SceneInterfaceBase = Nothing
        ''' <summary>
        ''' Not marked XmlIgnore, so it is written with the entity. MemberCopy does not copy it.
        ''' </summary>
        Public LocalView As View.CustomView = Nothing

#Region "Properties Fields"
        ''' <summary>
        ''' Starts True, so a new entity counts as unsaved until MarkAsSaved is called, even if no
        ''' property has been set.
        ''' </summary>
        Dim _notSaved As Boolean = True
        Private _key As Integer = -1
        Private _name As String = ""
        Private _customKeys As List(Of Integer) = Nothing
        Private _date As Date = DateTime.Now
        Private _observationDate As Nullable(Of Date) = Nothing
        Private _labels As List(Of String) = Nothing
        Private _parent As EntityCollection = Nothing
        Private _visible As Boolean = False
        Private _handledByRecalculateSystem As Boolean = True
        ''' <summary>
        ''' Kept out of XML because XmlSerializer cannot write types that implement IDictionary.
        ''' Nothing here means no per-view setting has been made.
        ''' </summary>
        Private _perSceneVisibility As Dictionary(Of SVSFEModels.SYMENIADataSource.DisplayView, Boolean) = Nothing
        Private _recalculateTime As Nullable(Of Date) = Nothing
        Private _layer As LAYER_TYPE = LAYER_TYPE.NONE
        ''' <summary>
        ''' Only a flag. Setting it calls nothing on SceneInterface; whoever ends the operation must
        ''' act on it.
        ''' </summary>
        Private _dataChangedPostponed As Boolean = False    'Should we call SceneInterface.DataChanged when the current operation ends.
        ''' <summary>
        ''' Four slots, indexed by SelectionMode as 0 to 3. Each stays Nothing until
        ''' ResizeSelectionArrays sizes it, and every reader treats Nothing as "nothing selectable".
        ''' </summary>
        Private _selectionValues(3) As System.Collections.BitArray      'For each selection type what values are selected 0=selection, 1=Point, 2=Line, 3=Face
        ''' <summary>
        ''' One flag per selection mode, in the same 0 to 3 order as _selectionValues.
        ''' </summary>
        Private _selectionEnabled() As Boolean = {True, True, True, True}  'Shows the selection type is enabled (can be selected in the GUI)
        ''' <summary>
        ''' Last list handed out by XMLSelectionEnabled. XmlSerializer adds loaded values to it.
        ''' </summary>
        <NonSerialized>
        Private _loadedSelectionEnabled As List(Of Boolean) = Nothing
        Private _geometryTransform As Matrix4d = Nothing
#End Region 'Properties Fields

#End Region 'Fields

#Region "Properties"
        ''' <summary>
        ''' Unique Identifier within the collection
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks>System debug uses a negative value so that it applies to all scenes which cannot be.</remarks>
        <Xml.Serialization.XmlAttribute()>
        Public Property Key() As Integer
            Get
                Return _key
            End Get
            Set(value As Integer)
                ' Only a real change marks the entity unsaved. A local view made by
                ' SetDefaultLocalView keeps the old key if this changes later.
                If _key <> value Then
                    _key = value
                    MarkAsNeedingSaving()
                End If
            End Set
        End Property

        ''' <summary>
        ''' Name of the Entity
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        <Xml.Serialization.XmlAttribute()>
        Public Property Name() As String
            Get
                Return _name
            End Get
            Set(value As String)
                ' VB string comparison treats Nothing and "" as equal, so switching between them
                ' is not a change and does not mark saving.
                If _name <> value Then
                    _name = value
                    MarkAsNeedingSaving()
                End If
            End Set
        End Property

        ''' <summary>
        '''Unique Identifier that is standard across varieties of datasets
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        <Xml.Serialization.XmlIgnore()>
        Public Property CustomKeys() As List(Of Integer)
            Get
                Return _customKeys
            End Get
            Set(value As List(Of Integer))
                ' Marks unsaved on every set, even when the same list is assigned again.
                _customKeys = value
                MarkAsNeedingSaving()
            End Set
        End Property
        <Xml.Serialization.XmlElement("CustomKeys")>
        Public Property XMLCustomKeys() As String
            Get
                ' Returning Nothing makes XmlSerializer leave the element out, so an empty or
                ' missing list writes nothing.
                If _customKeys Is Nothing OrElse _customKeys.Count = 0 Then Return vbNullString
                ' Example: {12, 7, 30} becomes "12,7,30".
                Dim tempString As String = _customKeys(0).ToString
                For i As Integer = 1 To _customKeys.Count - 1
                    tempString &= "," & _customKeys(i).ToString
                Next
                Return tempString
            End Get
            Set(strValue As String)
                Dim tempCustomKeys As Integer
                ' The list must already exist at its final length before this setter runs. Its
                ' length never changes here, and when it is Nothing the value is not applied at
                ' all.
                If _customKeys IsNot Nothing Then
                    For i As Integer = 0 To _customKeys.Count - 1
                        ' Every slot is reset first, so slots with no matching text value end up
                        ' as -1.
                        _customKeys(i) = -1
                    Next

                    If Not String.IsNullOrEmpty(strValue) Then
                        Dim strVals() As String = strValue.Split(","c)
                        ' Only as many values as both sides hold are used. Example: a list of 3
                        ' with "5,x" gives {5, -1, -1}, and a fourth value in the text would be
                        ' ignored.
                        For i As Integer = 0 To Math.Min(strVals.Length, _customKeys.Count) - 1
                            tempCustomKeys = -1
                            ' TryParse writes 0 on failure, but that value is never stored, so
                            ' unparsable entries stay -1.
                            If Integer.TryParse(strVals(i), tempCustomKeys) Then
                                _customKeys(i) = tempCustomKeys
                            End If
                        Next
                    End If
                    MarkAsNeedingSaving()
                End If
            End Set
        End Property

        ''' <summary>
        ''' Date Time created
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        <Xml.Serialization.XmlAttribute()>
        Public Property [Date]() As Date
            Get
                Return _date
            End Get
            Set(value As Date)
                ' Marks unsaved on every set, including the set made during XML load.
                _date = value
                MarkAsNeedingSaving()
            End Set
        End Property
        Public Property ObservationDate() As Nullable(Of Date)
            Get
                Return _observationDate
            End Get
            Set(value As Nullable(Of Date))
                _observationDate = value
                MarkAsNeedingSaving()
            End Set
        End Property
        ''' <summary>
        ''' Labels for searching and sorting
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        <Xml.Serialization.XmlIgnore()>
        Public Property Labels() As List(Of String)
            Get
                Return _labels
            End Get
            Set(value As List(Of String))
                ' Stores the caller's list itself, so later edits to that list reach this entity
                ' without marking it unsaved.
                _labels = value
                MarkAsNeedingSaving()
            End Set
        End Property
        <Xml.Serialization.XmlElement("Labels")>
        Public Property XMLLabels() As String
            Get
                ' Returning Nothing makes XmlSerializer omit the element for an empty or missing
                ' list.
                If _labels Is Nothing OrElse _labels.Count = 0 Then Return vbNullString
                Dim tempString As String = _labels(0)
                For i As Integer = 1 To _labels.Count - 1
                    ' Labels are joined with commas and split on commas when read back, so a label
                    ' containing a comma comes back as several labels. Example: {"a", "b,c"} is
                    ' written as "a,b,c" and read as three labels.
                    tempString &= "," & _labels(i)
                Next
                Return tempString
            End Get
            Set(strValue As String)
                ' Loading always leaves a non-null list, even when the stored text is empty.
                If _labels Is Nothing Then _labels = New List(Of String) Else _labels.Clear()
                If Not String.IsNullOrEmpty(strValue) Then
                    ' Empty parts are kept. Example: "a,,b" gives three labels, the middle one "".
                    _labels.AddRange(strValue.Split(","c))
                End If
                MarkAsNeedingSaving()
            End Set
        End Property

        ''' <summary>
        ''' 
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        <Xml.Serialization.XmlAttribute()>
        Public Property Visible() As Boolean
            Get
                Return _visible
            End Get
            Set(value As Boolean)
                If _visible <> value Then
                    _visible = value
                    MarkAsNeedingSaving()
                End If
            End Set
        End Property

        ''' <summary>
        ''' Is this entity currently being handled by the model's recalculate system
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        <Xml.Serialization.XmlAttribute()>
        Public Property HandledByRecalculateSystem() As Boolean
            Get
                Return _handledByRecalculateSystem
            End Get
            Set(value As Boolean)
                ' Only a real change marks the entity unsaved.
                If _handledByRecalculateSystem <> value Then
                    _handledByRecalculateSystem = value
                    MarkAsNeedingSaving()
                End If
            End Set
        End Property

        Public Property GeometryTransform() As Matrix4d
            Get
                Return _geometryTransform
            End Get
            Set(value As Matrix4d)
                ' No XmlIgnore, so the matrix is written with the entity. MemberCopy does not copy
                ' it.
                _geometryTransform = value
                MarkAsNeedingSaving()
            End Set
        End Property

        ''' <summary>
        ''' The element name is what existing XML files contain, so renaming it stops those files
        ''' from loading this value.
        ''' </summary>
        <Xml.Serialization.XmlElement("SectionEnabled")>
        Public Property XMLSelectionEnabled() As List(Of Boolean)
            Get
                ' Returns a copy. Values added after the first four, as XML loading does, are
                ' taken back into the entity; other edits do not change it.
                ApplyLoadedSelectionEnabled()
                _loadedSelectionEnabled = New List(Of Boolean)(_selectionEnabled)
                Return _loadedSelectionEnabled
            End Get
            Set(value As List(Of Boolean))
                _loadedSelectionEnabled = Nothing
                ' The incoming list needs at least four items or indexing throws. Items past the
                ' fourth are ignored.
                For selectionMode As Integer = 0 To 3
                    _selectionEnabled(selectionMode) = value(selectionMode)
                Next
            End Set
        End Property

        <Xml.Serialization.XmlIgnore()>
        Public Property Parent() As EntityCollection
            Get
                ' Not serialized; the collection sets it again on load. RemoveParentInformation
                ' clears it.
                Return _parent
            End Get
            Set(value As EntityCollection)
                _parent = value
            End Set
        End Property

        <Xml.Serialization.XmlIgnore()>
        Public Property PerSceneVisibility() As Dictionary(Of SVSFEModels.SYMENIADataSource.DisplayView, Boolean)
            Get
                Return _perSceneVisibility
            End Get
            Set(value As Dictionary(Of SVSFEModels.SYMENIADataSource.DisplayView, Boolean))
                ' Assigning this does not mark the entity unsaved.
                _perSceneVisibility = value
            End Set
        End Property

        ''' <summary>
        ''' What time was this entity last recalculated. The interpretation of time is defined by the application at the root of the Collection system.
        ''' </summary>
        ''' <remarks></remarks>
        <Xml.Serialization.XmlIgnore()>
        Public Property RecalculateTime() As Nullable(Of Date)
            Get
                Return _recalculateTime
            End Get
            Set(value As Nullable(Of Date))
                ' Not serialized and does not mark saving. It is runtime state owned by the
                ' recalculate system.
                _recalculateTime = value
            End Set
        End Property

        ''' <summary>
        ''' Entities rights of display
        ''' </summary>
        ''' <remarks>
        ''' In general the derived class will impose its own default
        ''' </remarks>
        <Xml.Serialization.XmlAttribute()>
        Public Property Layer() As LAYER_TYPE
            Get
                Return _layer
            End Get
            Set(value As LAYER_TYPE)
                ' Only a real change marks the entity unsaved.
                If _layer <> value Then
                    _layer = value
                    MarkAsNeedingSaving()
                End If
            End Set
        End Property

        <Xml.Serialization.XmlIgnore()>
        Public Property DataChangedPostponed() As Boolean
            Get
                Return _dataChangedPostponed
            End Get
            Set(value As Boolean)
                ' Does not mark saving and is not serialized, so it only lives for the current
                ' operation.
                _dataChangedPostponed = value
            End Set
        End Property
#End Region 'Properties

#Region "Indexers"
        ''' <summary>
        ''' Is the selection mode selected
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks>Quick way to determine if anything is selected for this mode</remarks>
        <Xml.Serialization.XmlIgnore()>
        Default Public ReadOnly Property ContainsSelection(ByVal selectionMode As SVSFEModels.GeneralDEF.SelectionMode) As Boolean
            Get
                ' The array itself always exists with four slots; the per-slot check below is what
                ' matters.
                If _selectionValues Is Nothing Then Return False
                If _selectionValues(selectionMode) Is Nothing Then Return False
                ' Linear scan that stops at the first set bit.
                For iIndex As Integer = 0 To _selectionValues(selectionMode).Count - 1
                    If _selectionValues(selectionMode)(iIndex) Then Return True
                Next
                Return False
            End Get
        End Property

        ''' <summary>
        ''' How many points are in the model for this index
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        <Xml.Serialization.XmlIgnore()>
        Public ReadOnly Property NumSelectableValues(ByVal selectionMode As SVSFEModels.GeneralDEF.SelectionMode) As Integer
            Get
                ' The mode must be 0 to 3, or the array access throws. An unsized slot counts as 0
                ' selectable values.
                If _selectionValues(selectionMode) Is Nothing Then Return 0
                Return _selectionValues(selectionMode).Length
            End Get
        End Property
        <Xml.Serialization.XmlIgnore()>
        Public ReadOnly Property NumSelectableValues() As Integer()
            Get
                ' Indexed by SelectionMode value: 0 selection, 1 point, 2 line, 3 face.
                Dim vals(3) As Integer
                For selectionMode As Integer = 0 To 3
                    vals(selectionMode) = NumSelectableValues(selectionMode)
                Next
                Return vals
            End Get
        End Property

        ''' <summary>
        ''' How many values are selected for this type
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property NumSelectedValues(ByVal selectionMode As SVSFEModels.GeneralDEF.SelectionMode) As Integer
            Get
                Dim selectedCount As Integer = 0
                ' Cost grows with the number of selectable values, because every index is visited.
                For index As Integer = 0 To Me.NumSelectableValues(selectionMode) - 1
                    If Me.Selected(selectionMode, index) Then selectedCount += 1
                Next
                Return selectedCount
            End Get
        End Property

        ''' <summary>
        ''' Is the current item selectable
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property Selected(ByVal selectionMode As SVSFEModels.GeneralDEF.SelectionMode, ByVal index As Integer) As Boolean
            Get
                ' An index past the sized length reads as not selected instead of throwing. A
                ' negative index still reaches BitArray and throws.
                If _selectionValues(selectionMode) Is Nothing OrElse _selectionValues(selectionMode).Count <= index Then Return False
                Return _selectionValues(selectionMode)(index)
            End Get
            Set(value As Boolean)
                ' Writes past the sized length are dropped. The setter neither marks the entity
                ' unsaved nor updates the scene.
                If _selectionValues(selectionMode) IsNot Nothing AndAlso _selectionValues(selectionMode).Count > index Then
                    _selectionValues(selectionMode)(index) = value
                End If
            End Set
        End Property
        ''' <summary>
        ''' Is this mode allowed to be selected
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        <Xml.Serialization.XmlIgnore()>
        Public Property SelectionModeEnabled(ByVal selectionMode As SVSFEModels.GeneralDEF.SelectionMode) As Boolean
            Get
                ' The mode must be 0 to 3, or the array access throws.
                ApplyLoadedSelectionEnabled()
                Return _selectionEnabled(selectionMode)
            End Get
            Set(value As Boolean)
                ' Only a real change marks the entity unsaved.
                ApplyLoadedSelectionEnabled()
                If _selectionEnabled(selectionMode) <> value Then
                    _selectionEnabled(selectionMode) = value
                    MarkAsNeedingSaving()
                End If
            End Set
        End Property

        ''' <summary>
        ''' All Point Objects in the Model
        ''' </summary>
        ''' <value>List of Locations in the model's coordinate system</value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Overridable ReadOnly Property SelectionPoints(ByVal selectedOnly As Boolean) As List(Of Vector3d)
            Get
                ' Base entities have no selectable points; derived types override this.
                Return New List(Of Vector3d)
            End Get
        End Property

        ''' <summary>
        ''' All Line Objects in the Model
        ''' </summary>
        ''' <value>List of Location pairs (solid = 1-4 //dashed=5-8)</value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Overridable ReadOnly Property SelectionLines(ByVal selectedOnly As Boolean) As List(Of LineSegment3)
            Get
                Return New List(Of LineSegment3)
            End Get
        End Property

        <Xml.Serialization.XmlIgnore()>
        Public Overridable ReadOnly Property SelectionObjectOutline() As List(Of LineSegment3)
            Get
                ' A new empty list on every call, so callers can change it freely.
                Return New List(Of LineSegment3)
            End Get
        End Property

        ''' <summary>
        ''' List of polygons
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Overridable ReadOnly Property SelectionZones(ByVal selectedOnly As Boolean) As List(Of LineSegment3)
            Get
                Return New List(Of LineSegment3)
            End Get
        End Property

        ''' <summary>
        ''' Bounding box of the graphics data(does not include labels or other text information)
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks>In general 2D and lighter entity representations (text) will be disabled by default.</remarks>
        <Xml.Serialization.XmlIgnore()>
        Public ReadOnly Property BoundingBox() As BoundingBox3d
            Get
                ' Nothing until a derived class fills internalBoundingBox. RebuildGeometryCache
                ' resets it to Nothing.
                Return internalBoundingBox
            End Get
        End Property
#End Region 'Indexers

#Region "Methods"
        ''' <summary>
        ''' Parameterless Constructor
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub New()

        End Sub

        ''' <summary>
        ''' Create a basic entity with a known location in an entity collection
        ''' </summary>
        ''' <param name="name"></param>
        ''' <remarks></remarks>
        Public Sub New(ByVal key As Integer, ByVal name As String)
            ' Fields are set directly, so no save marking happens here, but _notSaved already
            ' starts True.
            _key = key
            _name = name
        End Sub

        ''' <summary>
        ''' Clone from a generic entity base
        ''' </summary>
        ''' <returns>Copy as an entity base</returns>
        ''' <remarks></remarks>
        Public MustOverride Overloads Function Clone() As EntityBase

        ''' <summary>
        ''' Entity Type
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks>Used for GUI display and database serialization(like table names) </remarks>
        <Xml.Serialization.XmlIgnore>
        Public MustOverride ReadOnly Property EntityTypeName() As String

        ''' <summary>
        ''' Entity Type Plural Name
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks>Used for GUI display </remarks>
        <Xml.Serialization.XmlIgnore>
        Public MustOverride ReadOnly Property EntityTypeNamePlural() As String

        ''' <summary>
        ''' Get the volume of memory being held by this object.
        ''' </summary>
        ''' <returns>Approximate number of bytes used by this object</returns>
        ''' <remarks>The interface may leave an entity Visible but disconnect the data while the entity is being edited.</remarks>
        Public Overridable ReadOnly Property GetMemoryEstimate() As Long
            Get
                ' The base reports 0, so totals only count derived types that override this.
                Return 0
            End Get
        End Property

        ''' <summary>
        ''' Round the values of the entity to the chosen decimals places
        ''' </summary>
        ''' <param name="decimalPlaces">Decimal places to round to(6 max)</param>
        ''' <remarks></remarks>
        Public Overridable Sub Round(ByVal decimalPlaces As Integer)

        End Sub

        ''' <summary>
        ''' Bound the values to a range
        ''' </summary>
        ''' <param name="minimum"></param>
        ''' <param name="maximum"></param>
        ''' <remarks></remarks>
        Public Overridable Sub Range(ByVal minimum As Double, ByVal maximum As Double)

        End Sub

        ''' <summary>
        ''' Update the contour ranges
        ''' </summary>
        ''' <remarks></remarks>
        Public Overridable Sub UpdateContourRanges(ByVal reverseColorMap As Boolean, ByVal colorScheme As SVSFEModels.GeneralDEF.COLOR_SCHEME)

        End Sub

        ''' <summary>
        ''' Label the object as needing to be saved
        ''' </summary>
        ''' <remarks>This tag will be removed by the serialization routine when the object is written to disk.</remarks>
        Public Sub MarkAsNeedingSaving()
            ' Only a flag. Derived NeedsSaving or MarkAsSaved overrides may also look at their own
            ' state.
            _notSaved = True
        End Sub

        ''' <summary>
        ''' Determine if the object must be saved
        ''' </summary>
        ''' <remarks></remarks>
        Public Overridable Function NeedsSaving() As Boolean
            Return _notSaved
        End Function

        ''' <summary>
        ''' Confirms that the object has been saved and no longer needs saving
        ''' </summary>
        ''' <remarks>Generally this is accessed by the serialization/database interface</remarks>
        Public Overridable Sub MarkAsSaved()
            _notSaved = False
        End Sub

        ''' <summary>
        ''' Remove any information which would be dependent upon the parent
        ''' </summary>
        ''' <remarks>This should be called to prep for a each before being serialized.</remarks>
        Public Overridable Sub RemoveParentInformation()
            ' Only the parent link is cleared. Other references stay in place.
            _parent = Nothing
        End Sub

#Region "Operations"
        ''' <summary>
        ''' Clearout any values which accelerated canned operations(temporary values)
        ''' </summary>
        ''' <remarks></remarks>
        Public Overridable Sub InvalidateCache()

        End Sub

        ''' <summary>
        ''' Validate the bounding box.
        ''' </summary>
        ''' <remarks></remarks>
        Public Overridable Sub Validate()
            ' Calls nothing when no bounding box has been built yet.
            If internalBoundingBox IsNot Nothing Then internalBoundingBox.Validate()
        End Sub

#Region "Selection"
        ''' <summary>
        ''' Any selection type
        ''' </summary>
        ''' <remarks></remarks>
        Public Overridable Sub ClearSelection(ByVal selectionMode As SVSFEModels.GeneralDEF.SelectionMode)
            ' Bits are cleared but the length stays, so the selectable count does not change. The
            ' scene is not told.
            If _selectionValues(selectionMode) IsNot Nothing Then _selectionValues(selectionMode).SetAll(False)
        End Sub

        ''' <summary>
        ''' Can the whole object be selected by a single point?
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Overridable Function SelectEntireObjectAsCells() As Boolean
            Return False
        End Function
#End Region 'Selection

#End Region

#End Region

#Region "Static Methods"
        ''' <summary>
        ''' Allowed to delete if it is Referenced elsewhere
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Overridable Function AllowDeletionOfReferenced() As Boolean
            ' By default a referenced entity cannot be deleted.
            Return False
        End Function

        ''' <summary>
        ''' Use this before going into a mode to avoid selection
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub DisableAllSelection()
            ' Both disables each mode and clears its bits. Unlike SelectionModeEnabled, this does
            ' not mark the entity unsaved.
            ApplyLoadedSelectionEnabled()
            For selectionMode As Integer = 0 To 3
                _selectionEnabled(selectionMode) = False
                If _selectionValues(selectionMode) IsNot Nothing Then _selectionValues(selectionMode).SetAll(False)
            Next
        End Sub

        Private Sub ApplyLoadedSelectionEnabled()
            If _loadedSelectionEnabled Is Nothing Then Return
            Dim loaded As List(Of Boolean) = _loadedSelectionEnabled
            _loadedSelectionEnabled = Nothing
            If loaded.Count < 8 Then Return
            For selectionMode As Integer = 0 To 3
                _selectionEnabled(selectionMode) = loaded(4 + selectionMode)
            Next
        End Sub

        ''' <summary>
        ''' Copy the contents of one entity into another
        ''' </summary>
        ''' <param name="entity"></param>
        ''' <remarks></remarks>
        Public Overridable Sub MemberCopy(ByVal entity As EntityBase)
            ' Don't memberCopy if argument and destination the same entity!
            If ReferenceEquals(Me, entity) Then
                ' Copying onto itself would null the custom key and label lists before reading
                ' them, so it is skipped.
                Exit Sub
            End If

            'explicit member copy because binary layers cloning is using serialization
            _key = entity._key
            _name = entity._name
            ' The lists are copied into new ones, so later edits to either entity's list do not
            ' reach the other.
            _customKeys = Nothing
            If entity._customKeys IsNot Nothing Then _customKeys = New List(Of Integer)(entity._customKeys)
            ' Not copied: parent, scene interface, lock, local view, geometry transform,
            ' recalculate flag and time, selection state, and the saved flag.
            _date = entity.Date
            _observationDate = entity._observationDate
            _labels = Nothing
            If entity._labels IsNot Nothing Then _labels = New List(Of String)(entity._labels)

            _visible = entity._visible
            'entity is only a clone and is not part of the Collection system hence the parent should not be cloned.
            _perSceneVisibility = Nothing
            If entity._perSceneVisibility IsNot Nothing Then
                ' Copied into a new dictionary, so scene visibility changes on the copy stay
                ' separate.
                _perSceneVisibility = New Dictionary(Of SVSFEModels.SYMENIADataSource.DisplayView, Boolean)(entity._perSceneVisibility)
            End If

            internalBoundingBox = Nothing
            ' The copy starts with no bounding box when the source has none.
            If entity.internalBoundingBox IsNot Nothing Then internalBoundingBox = New BoundingBox3d(entity.internalBoundingBox)

            _layer = entity._layer
        End Sub
#End Region 'Static Methods

#Region "CopyPaste"
        Public Shared Function IsNodeOnClipboard() As Boolean
            Dim iData As System.Windows.Forms.IDataObject = System.Windows.Forms.Clipboard.GetDataObject()
            If iData Is Nothing Then Return False

            Dim countObject As Object = iData.GetData("SYMENIAEntityCollectionCount")
            If countObject Is Nothing Then Return False

            Dim CountInside As Integer = 0
            ' Only an exact count of 1 counts as a single node. A multi-entity copy, or a count
            ' that does not parse, returns False.
            Return (Integer.TryParse(countObject.ToString, CountInside) AndAlso CountInside = 1)
        End Function
        Public Shared Function ReadFromClipboard() As EntityBase
            ' Windows Forms Clipboard calls need an STA thread.
            If Not IsNodeOnClipboard() Then Return Nothing

            'Else grab the node
            Dim clipboardText As Object = System.Windows.Forms.Clipboard.GetData("SYMENIAEntityCollection")

            ' The count entry alone is not enough. A missing collection payload throws instead of
            ' returning Nothing.
            If clipboardText Is Nothing Then Throw New IO.InvalidDataException("Missing clipboard object, possibly out of memory")
            Dim EC As EntityCollection = New EntityCollection
            Dim sr As System.IO.StringReader = New System.IO.StringReader(clipboardText.ToString)
            Dim xs As New Xml.Serialization.XmlSerializer(EC.GetType)
            ' The payload is a serialized EntityCollection, and the first item is taken because
            ' the count check allowed only one. Every derived entity type must appear in the
            ' XmlInclude list on this class, or XmlSerializer cannot read it back here.
            Dim newItem As EntityBase = DirectCast(xs.Deserialize(sr), EntityCollection)(0)
            ' Bad XML throws from Deserialize before this line is reached.
            sr.Close()
            Return newItem
        End Function

        Public Overridable Sub CopySelectedCellsToClipboard()

        End Sub
        Public Overridable Sub CopySelectedPointsToClipboard()

        End Sub
#End Region

#Region "LocalView"
        Public Overridable Function AllowLocalView() As Boolean
            ' False by default. SetDefaultLocalView does not check this.
            Return False
        End Function

        Public Overridable Sub SetDefaultLocalView()
            LocalView = New View.CustomView()
            ' The view starts with everything hidden and shows only this entity, by its current
            ' Key. Set Key before calling.
            LocalView.DefaultVisibility = View.CustomView.DefaultVisibilityOptions.Hidden
            ' Rotation is taken from the shared default each time, so repeated calls reset any
            ' rotation the user changed.
            LocalView.Rotation.SetRotationFrom(View.CustomView.DefaultRotation())
            LocalView.CustomVisibility.Add(Key, True)
        End Sub
#End Region

#Region "SceneInterface"
        ''' <summary>
        ''' Scene Interface Base
        ''' </summary>
        ''' <remarks></remarks>
        Public MustInherit Class SceneInterfaceBase

            Public MustOverride Sub ApplySelectionToScene(ByVal selectionMode As SVSFEModels.GeneralDEF.SelectionMode)
            Public MustOverride Sub ApplyHighlightToScene(ByVal selectionMode As SVSFEModels.GeneralDEF.SelectionMode, ByVal id As Integer)

            ''' <summary>
            ''' The object is still the same but the visible location has Insert Delete or Update changed
            ''' </summary>
            ''' <remarks></remarks>
            Public MustOverride Sub DataChanged()
            ''' <summary>
            ''' Colors, labels or movement
            ''' </summary>
            ''' <remarks></remarks>
            Public MustOverride Sub ApperanceChanged()

            ''' <summary>
            ''' Object is added to or removed from the existing scene.
            ''' </summary>
            ''' <remarks></remarks>
            Public MustOverride Sub AddToScene()

            ''' <summary>
            ''' For enabling hide objects
            ''' </summary>
            Public MustOverride Sub UpdateInScene()

            ''' <summary>
            ''' When considering z-layer of near overlapping objects. ex: selected data points
            ''' </summary>
            ''' <returns>0 is the top layer above all, 1 is the default for a data set, data objects below are greater</returns>
            ''' <remarks></remarks>
            Public MustOverride Function GetRelativeDepth() As Single

        End Class
#End Region 'SceneInterface

#Region "Rays"
        Public Class RayTraceQueryConfig
            Public selectionMode As SVSFEModels.GeneralDEF.SelectionMode
            Public pickOnlyVisible As Boolean = False
            Public checkFrustumInCells As Boolean = False
            ''' <summary>
            ''' Defaults pick any hit: hidden and unselectable items count, and there is no alpha
            ''' cutoff and no frustum check.
            ''' </summary>
            Public alphaThreshold As Integer = 0
            Public selectableOnly As Boolean = False
        End Class

        Public Overridable Function QueryRayTraceCache(config As RayTraceQueryConfig, origin As Vec3, direction As Vec3, frustum As Mat4) As (t As Double, id As Integer, entity As EntityBase)
            ' A t of -1 and an id of -1 mean no hit. Overrides should return the same when the ray
            ' misses.
            Return (-1, -1, Me)
        End Function

        Public Overridable Function QueryRayTraceCache(config As RayTraceQueryConfig, origin As Vec3, frustum As Mat4, onlyVisible As Boolean) As List(Of (id As Integer, ToCamera As Vec3, entity As EntityBase))
            ' The base entity offers no pickable points.
            Return New List(Of (id As Integer, ToCamera As Vec3, entity As EntityBase))
        End Function

        Public Overridable Function QueryOcclusion(config As RayTraceQueryConfig, origin As Vec3, direction As Vec3, t As Double) As Boolean
            ' False means this entity never blocks a ray.
            Return False
        End Function

        Public Overridable Sub AmendRayTraceCache(Optional cpc As CalculationProgressCallback = Nothing)

        End Sub
        Protected Shared Sub ReallocatePointsTree(ByRef pointsTree As CytaDex.PointTree, bb As BoundingBox3d)
            ' The old tree is disposed on the caller's thread before the new one is created.
            If pointsTree IsNot Nothing Then pointsTree.Dispose()
            If bb IsNot Nothing Then
                ' The tree's extent is fixed to the box passed in. Points outside it need a new
                ' tree built from a larger box.
                pointsTree = New CytaDex.PointTree(bb.MinX, bb.MaxX, bb.MinY, bb.MaxY, bb.MinZ, bb.MaxZ)
            Else
                ' With no box the tree is left Nothing, and BuildMeshRtc then skips point
                ' indexing.
                pointsTree = Nothing
            End If
        End Sub
        Protected Shared Sub ReallocateGeometryTree(ByRef geometryTree As CytaDex.GeometryTree, bb As BoundingBox3d)
            ' A lambda cannot capture a ByRef parameter, so the old tree is held in a local for
            ' the deferred dispose.
            Dim oldTree As CytaDex.GeometryTree = geometryTree
            If geometryTree Is Nothing Then
                If bb IsNot Nothing Then
                    geometryTree = New CytaDex.GeometryTree(bb.MinX, bb.MaxX, bb.MinY, bb.MaxY, bb.MinZ, bb.MaxZ)
                Else
                    geometryTree = Nothing
                End If
            Else
                ' Disposal runs on the thread pool so the caller does not wait. No one may use the
                ' old tree after this call, since it can be disposed at any moment.
                Threading.ThreadPool.QueueUserWorkItem(Sub()
                                                           oldTree.Dispose()
                                                       End Sub)
                If bb IsNot Nothing Then
                    geometryTree = New CytaDex.GeometryTree(bb.MinX, bb.MaxX, bb.MinY, bb.MaxY, bb.MinZ, bb.MaxZ)
                Else
                    geometryTree = Nothing
                End If
            End If
        End Sub

        Protected Sub BuildMeshRtc(mesh As Mesh, pointsTree As CytaDex.PointTree, cellTree As CytaDex.GeometryTree, Optional id As Integer? = Nothing)
            If mesh Is Nothing OrElse mesh.Points Is Nothing OrElse mesh.Points.Count = 0 Then Return
            ' Without a cell tree nothing is built, not even points.
            If cellTree Is Nothing Then Return
            If mesh.indexed Then
                'build the triangles
                Dim active(mesh.Points.Count - 1) As Boolean
                For i As Integer = 0 To active.Length - 1
                    active(i) = False
                Next
                ' A trailing incomplete triangle is dropped. Example: 10 indices give 9 used and 3
                ' triangles.
                For i As Integer = 0 To mesh.Inds.Count \ 3 * 3 - 1 Step 3
                    ' Without id, the cell id is the triangle number (0, 1, 2 ...). With id, every
                    ' triangle shares it, so the whole mesh picks as one cell.
                    Dim cellId As Integer = If(id, i \ 3)
                    ' Every index must be below Points.Count, or this throws.
                    cellTree.AddTriangle(cellId, mesh.Points(mesh.Inds(i)), mesh.Points(mesh.Inds(i + 1)), mesh.Points(mesh.Inds(i + 2)))
                    active(mesh.Inds(i)) = True
                    active(mesh.Inds(i + 1)) = True
                    active(mesh.Inds(i + 2)) = True
                Next
                If pointsTree IsNot Nothing Then
                    For i As Integer = 0 To mesh.Points.Count - 1
                        ' Points are keyed by their vertex index, so a picked point maps straight
                        ' back to mesh.Points.
                        If active(i) Then pointsTree.AddPoint(CULng(i), mesh.Points(i))
                    Next
                End If
            Else
                ' Each three consecutive points form one triangle. Example: 7 points give
                ' triangles 0 and 1, and the seventh point is not part of any triangle.
                For i As Integer = 0 To mesh.Points.Count \ 3 * 3 - 1 Step 3
                    Dim cellId As Integer = If(id, i \ 3)
                    cellTree.AddTriangle(cellId, mesh.Points(i), mesh.Points(i + 1), mesh.Points(i + 2))
                Next
                If pointsTree IsNot Nothing Then
                    For i As Integer = 0 To mesh.Points.Count - 1
                        ' Every point is added here, including leftovers that belong to no
                        ' triangle.
                        pointsTree.AddPoint(CULng(i), mesh.Points(i))
                    Next
                End If
            End If
        End Sub
#End Region

#Region "Rebuild"
        Protected Sub ResizeSelectionArrays(numPoints As Integer, numSegments As Integer, numFaces As Integer)
            ' The whole-object selection slot is a single bit. It is created once and never
            ' resized or removed.
            If _selectionValues(SVSFEModels.GeneralDEF.SelectionMode.EntireObject) Is Nothing Then
                _selectionValues(SVSFEModels.GeneralDEF.SelectionMode.EntireObject) = New System.Collections.BitArray(1, False)
            End If

            ' A count of zero or less drops the array, losing any selection for that mode.
            If numPoints <= 0 Then
                _selectionValues(SVSFEModels.GeneralDEF.SelectionMode.Points) = Nothing
            ElseIf _selectionValues(SVSFEModels.GeneralDEF.SelectionMode.Points) Is Nothing Then
                _selectionValues(SVSFEModels.GeneralDEF.SelectionMode.Points) = New System.Collections.BitArray(numPoints, False)
            ElseIf _selectionValues(SVSFEModels.GeneralDEF.SelectionMode.Points).Length <> numPoints Then
                ' Resizing keeps the bits at indices that still exist, and new bits start False.
                ' Example: 5 points with index 4 selected, resized to 3, loses that selection.
                _selectionValues(SVSFEModels.GeneralDEF.SelectionMode.Points).Length = numPoints
            End If

            If numSegments <= 0 Then
                _selectionValues(SVSFEModels.GeneralDEF.SelectionMode.LineSegments) = Nothing
            ElseIf _selectionValues(SVSFEModels.GeneralDEF.SelectionMode.LineSegments) Is Nothing Then
                _selectionValues(SVSFEModels.GeneralDEF.SelectionMode.LineSegments) = New System.Collections.BitArray(numSegments, False)
            ElseIf _selectionValues(SVSFEModels.GeneralDEF.SelectionMode.LineSegments).Length <> numSegments Then
                _selectionValues(SVSFEModels.GeneralDEF.SelectionMode.LineSegments).Length = numSegments
            End If

            If numFaces <= 0 Then
                _selectionValues(SVSFEModels.GeneralDEF.SelectionMode.ObjectCells) = Nothing
            ElseIf _selectionValues(SVSFEModels.GeneralDEF.SelectionMode.ObjectCells) Is Nothing Then
                _selectionValues(SVSFEModels.GeneralDEF.SelectionMode.ObjectCells) = New System.Collections.BitArray(numFaces, False)
            ElseIf _selectionValues(SVSFEModels.GeneralDEF.SelectionMode.ObjectCells).Length <> numFaces Then
                _selectionValues(SVSFEModels.GeneralDEF.SelectionMode.ObjectCells).Length = numFaces
            End If
        End Sub

        Protected internalBoundingBox As BoundingBox3d = Nothing

        ''' <summary>
        ''' Clear out the update cache and bounding box and update other direct references.
        ''' </summary>
        ''' <remarks></remarks>
        Public Overridable Sub RebuildGeometryCache()
            ' Derived overrides are expected to call this, then rebuild the box and call
            ' ResizeSelectionArrays with the real counts. Until then, point, line and face
            ' selection read as empty.
            internalBoundingBox = Nothing
            ResizeSelectionArrays(0, 0, 0)
        End Sub
        Public Overridable Sub UpdateReferencingMap(referencingMap As Dictionary(Of Integer, List(Of Integer)))

        End Sub
#End Region

#Region "Scenes"
        Public Sub SetAllScenesVisibility(ByVal visible As Boolean)
            ' Replaces any earlier map, so per-view settings made before are lost.
            PerSceneVisibility = New Dictionary(Of SVSFEModels.SYMENIADataSource.DisplayView, Boolean)
            For Each DV As SVSFEModels.SYMENIADataSource.DisplayView In [Enum].GetValues(GetType(SVSFEModels.SYMENIADataSource.DisplayView))
                ' NumDisplayViews is a count member, not a view, so it is kept out of the map.
                If DV = SVSFEModels.SYMENIADataSource.DisplayView.NumDisplayViews Then Continue For
                PerSceneVisibility.Add(DV, visible)
            Next
        End Sub

        Public Sub SetSceneVisibility(ByVal dv As SVSFEModels.SYMENIADataSource.DisplayView, ByVal visibility As Boolean)
            If PerSceneVisibility Is Nothing Then PerSceneVisibility = New Dictionary(Of SVSFEModels.SYMENIADataSource.DisplayView, Boolean)
            ' Remove then Add acts as an upsert. Add alone would throw when the view already has
            ' an entry.
            PerSceneVisibility.Remove(dv)
            PerSceneVisibility.Add(dv, visibility)
        End Sub
#End Region

#Region "Visitor Pattern"
        Public Overridable Sub Accept(ev As SYMENIAEntityVisitor)
            ' The base passes itself typed as EntityBase.
            ev.Visit(Me)
        End Sub
#End Region

#Region "WebAPI"

#End Region

        <Serializable>
        Public Enum LAYER_TYPE
            ''' <summary>
            ''' XmlSerializer writes enum members by name, so renaming a member breaks loading of
            ''' existing files.
            ''' </summary>
            NONE = 0
            ARTWORK = 1
        End Enum
    End Class
#End Region 'EntityBase

End Namespace 'SYMENIA.SYMENIAEntities
