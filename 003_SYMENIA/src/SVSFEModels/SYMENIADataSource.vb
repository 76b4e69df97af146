' Holds the whole state of one model: descriptive metadata, view, snap and filter settings, keys
' of system-created entities, and four entity collections (user, two external, internal). Almost
' every property setter calls MarkAsNeedingSaving. NeedsSaving combines that flag with the dirty
' state of nested objects, and MarkAsSaved clears them together. Lookups by key, name, type, label
' or referencing key go through the nested EntityCache, which RebuildEntityLookupCache fills by
' visiting each collection and which is guarded by SyncLock on the cache object, except in the
' NonSync variants. Entity keys are reserved in one dictionary shared with that cache, and
' Validate, SYMENIAValidate and SYMENIAValidate_ArtPreCanvas repair keys, templates and canvases.
Imports SYMENIA.View
Imports SYMENIA.SYMENIAEntities
Imports SYMENIA.CalroTec
Imports SYMENIA.CalroTec.Geometry
Imports SYMENIA.SYMENIAUtilities
Imports SYMENIA.CalroTec.Importers
Imports SYMENIA.Model.BlockModel
Imports SYMENIA.SVSFEModels.Materials
Imports System.IO
Imports System.Windows.Forms

Namespace SVSFEModels
    ''' <summary>
    ''' Serializable covers binary serialization of the whole object, while the Xml.Serialization
    ''' attributes on individual members decide the XML form; XmlIgnore members are either kept only
    ''' in memory and binary form or written through another property, as FilterLabels is through
    ''' XMLFilterLabels.
    ''' </summary>
    <Serializable()>
    Public Class SYMENIADataSource
        Implements IDisposable, IKeyEntityRetriever, ISoilRetriever

        ''' <summary>
        ''' Recursive reader/writer lock exposed for callers and excluded from both binary and XML
        ''' serialization; nothing in this class acquires it, since the class's own lookups lock on
        ''' the entity cache object instead.
        ''' </summary>
        <NonSerialized()> <Xml.Serialization.XmlIgnore()> Public RWLock As New System.Threading.ReaderWriterLockSlim(Threading.LockRecursionPolicy.SupportsRecursion)

#Region "Constants"

        ''' <summary>
        ''' System labels that EntityCache.Visit attaches: EDITABLE_DATA for entities without a
        ''' source file, IMPORTED_DATA together with the file's base name for those that have one.
        ''' </summary>
        Public Const EDITABLE_DATA As String = "Editable Data"
        Public Const IMPORTED_DATA As String = "Imported Data"
        Public Const SETTINGS As String = "Settings"

        ''' <summary>
        ''' Fixed key of the grouping entity whose collection WaterTableSurfaceEntities returns; at
        ''' 99999 it sits just below KEY_BASE_FE, so keys produced by GetUniqueIndexID (100000 and
        ''' up) cannot collide with it.
        ''' </summary>
        Public Const KEY_WATER_TABLE_SURFACES As Integer = 99999

        ''' <summary>
        ''' Generated keys are KEY_BASE_FE plus a random offset: GetUniqueIndexID scales Rnd() by
        ''' KEY_RANGE_FE, giving keys from 100000 to 999999, while GetFixedSeedUniqueIndexId uses
        ''' its own modulus and stays between 100000 and 899998.
        ''' </summary>
        Public Const KEY_BASE_FE As Integer = 100000
        Public Const KEY_RANGE_FE As Integer = 899999

#End Region

#Region "Scene Enum"

        ''' <summary>
        ''' NumDisplayViews follows the last real view and so equals the number of views (7); it is
        ''' a count, not a scene, and DisplayViewToString throws for it.
        ''' </summary>
        <Serializable()>
        Public Enum DisplayView
            PlanView = 0
            XYZView = 1
            XZSlice = 2
            YZSlice = 3
            SDSlice = 4
            XYZFlyby = 5
            CustomView = 6
            NumDisplayViews
        End Enum

        ''' <summary>
        ''' Maps a view to its scene name, e.g. XZSlice gives XZScene; any value outside the seven
        ''' named views, including NumDisplayViews, raises InvalidDataException.
        ''' </summary>
        Public Shared ReadOnly Property DisplayViewToString(ByVal dv As DisplayView) As String
            Get
                Select Case dv
                    Case DisplayView.PlanView : Return "2DScene"
                    Case DisplayView.XYZView : Return "3DScene"
                    Case DisplayView.XZSlice : Return "XZScene"
                    Case DisplayView.YZSlice : Return "YZScene"
                    Case DisplayView.SDSlice : Return "SDScene"
                    Case DisplayView.XYZFlyby : Return "FlybyScene"
                    Case DisplayView.CustomView : Return "CustomView"
                    Case Else : Throw New InvalidDataException("Invalid scene")
                End Select
            End Get
        End Property

#End Region

#Region "Data Members"

        '----------------------------------------------------------------------------------------------------------
        '  File Information
        '----------------------------------------------------------------------------------------------------------
        Private _notSaved As Boolean = True
        ''' <summary>
        ''' Identifies the model; Validate replaces an empty GUID with a new one, and MemberCopy
        ''' leaves it alone, so a copy keeps its own identity.
        ''' </summary>
        Private _modelGuid As Guid
        Private _isUnique As Boolean = True
        ''' <summary>
        ''' Neither this flag nor _isUnique marks the model dirty when set, and isGUIDChanged is
        ''' kept out of the XML form.
        ''' </summary>
        Private _isGUIDChanged As Boolean = False
        ''' <summary>
        ''' Dates compare by value, so their setters mark the model dirty only when the date really
        ''' changes.
        ''' </summary>
        Private _creationDate As DateTime
        Private _lastModifiedDate As DateTime

        '----------------------------------------------------------------------------------------------------------
        '  Model Information
        '----------------------------------------------------------------------------------------------------------
        Private _title As String = ""
        ''' <summary>
        ''' Title, author and description are stored as empty strings rather than Nothing; the
        ''' properties turn an empty value back into Nothing on read.
        ''' </summary>
        Private _author As String = ""
        Private _description As String = ""

        ''' <summary>
        ''' Assigning Nothing to an Integer gives 0, so EpsgCode starts at 0 until a coordinate
        ''' system code is set; MemberCopy copies it along with the CSV configurations below.
        ''' </summary>
        Public EpsgCode As Integer = Nothing

        ''' <summary>
        ''' Previous CSV import configurations, one per import kind, each Nothing until set;
        ''' MemberCopy copies them by plain assignment.
        ''' </summary>
        Public PrevGenericCsvConfig As CsvImportConfig = Nothing
        Public PrevPiezoCsvConfig As CsvImportConfig = Nothing
        Public PrevPiezoCsvValueConfig As CsvImportConfig = Nothing
        Public PrevBoreholeHeaderCsvConfig As CsvImportConfig = Nothing
        Public PrevBoreholeSurveyCsvConfig As CsvImportConfig = Nothing
        Public PrevBoreholeLithologyCsvConfig As CsvImportConfig = Nothing
        ''' <summary>
        ''' When this has a value GetActiveBoreLayers resolves it as an entity key; when it is
        ''' Nothing the first MaterialLayers entity is used instead.
        ''' </summary>
        Public ActiveBoreholeLayersKey As Nullable(Of Integer) = Nothing
        Public SensemetricsApiKey As String = ""
        Public TransformationMatrix As Matrix4d
        ''' <summary>
        ''' Piezometer reference settings are only stored here; neither MemberCopy nor Validate
        ''' touches them.
        ''' </summary>
        Public Piezo_ReferenceDate As Nullable(Of DateTime)
        Public Piezo_ReferenceTime As Double
        Public Piezo_ReferenceTimeSet As Boolean = False
        Public SnapToPoints As Boolean = True
        ''' <summary>
        ''' NaN means no SD slice value has been chosen; the XZ and YZ slice values and the SD slice
        ''' angle further down follow the same convention.
        ''' </summary>
        Public SDSliceValue As Double = Double.NaN
        Public SDSliceOrigin As Vector3d = Nothing

        ''' <summary>
        ''' Seeded with 0, so GetFixedSeedUniqueIndexId yields the same key sequence for every fresh
        ''' instance that makes the same calls in the same order; GetUniqueIndexID uses the VB Rnd
        ''' generator instead.
        ''' </summary>
        Private rand As New Random(0)

        ''' <summary>
        ''' Anything other than THREE_DIMMENSION makes OffsetY return 0 and makes Validate force the
        ''' plan view.
        ''' </summary>
        Private _systemType As SYSTEM_TYPE = SYSTEM_TYPE.THREE_DIMMENSION

        '----------------------------------------------------------------------------------------------------------
        '  Boundating Box, ModelTransformer, scaling and steering points
        '----------------------------------------------------------------------------------------------------------
        Private _boundingBoxIncludeInvisible As Boolean = True
        ''' <summary>
        ''' _boundingBoxIncludeInvisible chooses between each collection's GeometricBoundingBox and
        ''' VisibilityBoundingBox in RecalculateBoundingBox; this margin is a percentage used by
        ''' EnsureValidBoundingBox, so the default 10 pads the box by 10% of its smaller scaled
        ''' horizontal extent.
        ''' </summary>
        Private _boundingBoxMargin As Double = 10
        ''' <summary>
        ''' Computed extents of all four collections, rebuilt by RecalculateBoundingBox; MemberCopy
        ''' leaves it Nothing when the source has no box.
        ''' </summary>
        Private _boundingBox As New BoundingBox3d
        ''' <summary>
        ''' User-defined extents returned by GetModelExtents when _autoWorldCoordinates is False;
        ''' RecalculateBoundingBox rebuilds it from the computed box whenever its X range is
        ''' inverted.
        ''' </summary>
        Private _worldCoordinateBox As New BoundingBox3d

        'Keep all corners of the user defined worldcoordinates
        Private _autoWorldCoordinates As Boolean = True
        ''' <summary>
        ''' Per-axis display scale; EnsureValidBoundingBox measures the margin on scaled X and Y
        ''' extents and divides it back by each component before applying it to that axis.
        ''' </summary>
        Private _scaling As New Vector3d(1, 1, 1)

        '
        '  Snap Information
        '
        Private _snapToObject As Boolean = True
        ''' <summary>
        ''' Snap setters mark the model dirty only on a real change; MemberCopy copies
        ''' snap-to-object, snap-to-grid and slice tolerance but not region stickiness.
        ''' </summary>
        Private _regionSticky As Boolean = False
        Private _snapToGrid As Boolean = True
        ''' <summary>
        ''' Nothing means no slice tolerance has been set, and the setter treats a change between
        ''' Nothing and a value as a change.
        ''' </summary>
        Private _sliceTolerance As Nullable(Of Double) = Nothing

        '
        ' Selectability - used to differentiate between actual mouse click and
        ' a simulated click (in which the mouse does not move)
        '  Selectability is the alpha threshold (see WorldViewer)
        '
        Private _selectionAlphaThreshold As Single = 20 '0 to 255

        '----------------------------------------------------------------------------------------------------------
        '  Display Views
        '----------------------------------------------------------------------------------------------------------
        Private _displayViews As New SYMENIADisplayViewList
        ''' <summary>
        ''' Starts in the 3D view; Validate moves a slice view back to XYZView when no slice is
        ''' selected and forces PlanView for non-3D systems.
        ''' </summary>
        Private _currentDisplayView As DisplayView = DisplayView.XYZView
        ''' <summary>
        ''' -1 means no slice, custom view or flyby is selected; Validate tests _currentDisplaySlice
        ''' &lt; 0 for the three slice views.
        ''' </summary>
        Private _currentDisplaySlice As Integer = -1
        Private _currentCustomView As Integer = -1
        Private _currentDisplayFlyby As Integer = -1

        '----------------------------------------------------------------------------------------------------------
        '  Entity Data
        '----------------------------------------------------------------------------------------------------------
        Private _userEntities As New EntityCollection
        ''' <summary>
        ''' The two external collections take part in lookups, bounding boxes, dirty tracking and
        ''' template validation, but they are kept out of XML and the path conversion helpers do not
        ''' walk them.
        ''' </summary>
        Private _externalUserEntities1 As New EntityCollection
        Private _externalUserEntities2 As New EntityCollection
        ''' <summary>
        ''' Internal entities are visited last by RebuildEntityLookupCache, so on a key or name
        ''' clash a user or external entity owns the cache slot; Validate, by contrast, registers
        ''' internal keys first.
        ''' </summary>
        Private _internalEntities As New EntityCollection

        ''' <summary>
        ''' Every key in use, with unused values; the same dictionary object is handed to
        ''' EntityCache on the next line, which is why it must be declared first, so keys reserved
        ''' by InsertIndexID and keys met during a cache rebuild land in one set.
        ''' </summary>
        Private _keysInUse As New Dictionary(Of Integer, Object)
        ''' <summary>
        ''' Lookup indexes over all four collections; their contents are only as current as the last
        ''' RebuildEntityLookupCache call.
        ''' </summary>
        Private _entityCache As New EntityCache(_keysInUse)

#Region "UI Items"

        Private _simpleModeShowGroupFolders As Boolean = True
        ''' <summary>
        ''' Validate resets AdvancedMode to False on every pass, whatever was loaded.
        ''' </summary>
        Private _advancedMode As Boolean = False

        '----------------------------------------------------------------------------------------------------------------
        '   Output File, Copying of File Links, Other Imports
        '----------------------------------------------------------------------------------------------------------------
        Private _screenshotFileName As String = ".\screenshot.png"
        ''' <summary>
        ''' Screenshot aspect parts both start at 1.0, a square image, and are copied by MemberCopy.
        ''' </summary>
        Private _screenshotAspectWidth As Double = 1.0
        Private _screenshotAspectHeight As Double = 1.0

        ' The boolean that controls whether or not we copy the file links when doing a Save As..  We default to false, but users can change using the SVOptions dialog
        ' We also set depending on user answer if user is prompted when doing a save as if links should be copied.
        Private _copyEntityFileLinks As Boolean = False
        Private _promptToCopyEntityFileLinks As Boolean = True

        '----------------------------------------------------------------------------------------------------------------
        '   Label and Date Filters
        '----------------------------------------------------------------------------------------------------------------
        Private _filterLabels As String() = Nothing
        ''' <summary>
        ''' Date filters are off by default; the start and end dates default to one year either side
        ''' of the day the object is constructed, and DateRangeDescription uses a date only when its
        ''' Apply flag is set.
        ''' </summary>
        Private _applyStartDateFilter As Boolean = False
        Private _applyEndDateFilter As Boolean = False
        Private _filterStartDate As DateTime = DateTime.Today.AddYears(-1)
        Private _filterEndDate As DateTime = DateTime.Today.AddYears(1)

#End Region

        '----------------------------------------------------------------------------------------------------------------
        '   Keys of system defined entities
        '----------------------------------------------------------------------------------------------------------------
        Private _xAxisKey As Integer = -1
        ''' <summary>
        ''' -1 marks a system entity key as not yet assigned; SystemDefinedKeys and the slice entity
        ''' properties test for negative values.
        ''' </summary>
        Private _yAxisKey As Integer = -1
        Private _zAxisKey As Integer = -1
        Private _arbitraryXAxisKey As Integer = -1
        Private _arbitraryYAxisKey As Integer = -1
        Private _xzSliceViewKey As Integer = -1
        Private _yzSliceViewKey As Integer = -1
        Private _boundingBoxKey As Integer = -1
        Private _gridDotsKey As Integer = -1
        Private _gridLinesKey As Integer = -1
        Private _axisGroupKey As Integer = -1
        Private _settingsGroupKey As Integer = -1

#End Region

#Region "Public Interface - Creation"

        ''' <summary>
        ''' XmlSerializer requires a public parameterless constructor; all initial state comes from
        ''' the field initializers.
        ''' </summary>
        Public Sub New()
            ' Do nothing
        End Sub

        ''' <summary>
        ''' Returns the MaterialLayers entity named by ActiveBoreholeLayersKey, or Nothing if that
        ''' key holds another kind of entity or none; without a key it takes the first
        ''' MaterialLayers entity in ascending key order, and indexing the empty list throws
        ''' ArgumentOutOfRangeException when the model has none.
        ''' </summary>
        Public Function GetActiveBoreLayers() As MaterialLayers
            If ActiveBoreholeLayersKey.HasValue Then
                Return Me.GetEntity(Of MaterialLayers)(ActiveBoreholeLayersKey.Value)
            Else
                ' GetEntities matches the exact runtime type, so entities of a class derived from
                ' MaterialLayers are not found by this fallback.
                Return Me.GetEntities(Of MaterialLayers)()(0)
            End If
        End Function

#End Region

#Region "Public Interface - Access to Reader/Writer Lock"


#End Region

#Region "Public Interface - Model Info"

        ''' <summary>
        ''' Unlike most setters here, ModelGUID, isUnique and isGUIDChanged store the value without
        ''' calling MarkAsNeedingSaving.
        ''' </summary>
        Public Property ModelGUID() As Guid
            Get
                Return _modelGuid
            End Get
            Set(ByVal value As Guid)
                _modelGuid = value
            End Set
        End Property

        Public Property isUnique() As Boolean
            Get
                Return _isUnique
            End Get
            Set(value As Boolean)
                _isUnique = value
            End Set
        End Property

        <Xml.Serialization.XmlIgnore()> Public Property isGUIDChanged() As Boolean
            Get
                Return _isGUIDChanged
            End Get
            Set(value As Boolean)
                _isGUIDChanged = value
            End Set
        End Property

        Public Property CreationDate() As DateTime
            Get
                Return _creationDate
            End Get
            Set(ByVal value As DateTime)
                If _creationDate <> value Then
                    _creationDate = value
                    MarkAsNeedingSaving()
                End If
            End Set
        End Property

        Public Property LastModifiedDate() As DateTime
            Get
                Return _lastModifiedDate
            End Get
            Set(ByVal value As DateTime)
                If _lastModifiedDate <> value Then
                    _lastModifiedDate = value
                    MarkAsNeedingSaving()
                End If
            End Set
        End Property


        '----------------------------------------------------------------------------------------------------------
        'Title
        '----------------------------------------------------------------------------------------------------------
        Public Property Title() As String
            Get
                ' Empty storage reads back as Nothing, so callers see Nothing both for an unset
                ' and for a blank title.
                If String.IsNullOrEmpty(_title) Then Return Nothing Else Return _title
            End Get
            Set(ByVal value As String)
                ' VB string comparison treats Nothing and an empty string as equal, so assigning
                ' Nothing over an empty title changes nothing and does not mark the model dirty.
                If _title <> value Then
                    If value Is Nothing Then
                        _title = ""
                    Else
                        _title = value
                    End If
                    MarkAsNeedingSaving()
                End If
            End Set
        End Property


        '----------------------------------------------------------------------------------------------------------
        'Author
        '----------------------------------------------------------------------------------------------------------
        Public Property Author() As String
            Get
                If String.IsNullOrEmpty(_author) Then Return Nothing Else Return _author
            End Get
            Set(ByVal value As String)
                If _author <> value Then
                    If value Is Nothing Then
                        _author = ""
                    Else
                        _author = value
                    End If
                    MarkAsNeedingSaving()
                End If
            End Set
        End Property

        '----------------------------------------------------------------------------------------------------------
        'Description
        '----------------------------------------------------------------------------------------------------------
        Public Property Description() As String
            Get
                If String.IsNullOrEmpty(_description) Then Return Nothing Else Return _description
            End Get
            Set(ByVal value As String)
                If _description <> value Then
                    If value Is Nothing Then
                        _description = ""
                    Else
                        _description = value
                    End If
                    MarkAsNeedingSaving()
                End If
            End Set
        End Property

        Public Property SystemType() As SYSTEM_TYPE
            Get
                Return _systemType
            End Get
            Set(ByVal value As SYSTEM_TYPE)
                If _systemType = value Then Return
                _systemType = value
                MarkAsNeedingSaving()
            End Set
        End Property

#End Region

#Region "Public Interface - Bounding Box, Transform, Scaling and Steering"

        ''' <summary>
        ''' Fallback unit cube, 0 to 1 on each axis, that EnsureValidBoundingBox uses for any axis
        ''' whose minimum still exceeds its maximum; subclasses can override it.
        ''' </summary>
        <Xml.Serialization.XmlIgnore()> Protected Overridable ReadOnly Property DefaultBoundingBox() As BoundingBox3d
            Get
                Return New BoundingBox3d(0, 1, 0, 1, 0, 1)
            End Get
        End Property

        Public Property BoundingBoxIncludeInvisible() As Boolean
            Get
                Return _boundingBoxIncludeInvisible
            End Get
            Set(ByVal value As Boolean)
                ' Changing this flag does not recompute the box; it takes effect on the next
                ' RecalculateBoundingBox.
                If _boundingBoxIncludeInvisible <> value Then
                    _boundingBoxIncludeInvisible = value
                    MarkAsNeedingSaving()
                End If
            End Set
        End Property

        Public Property BoundingBoxMargin() As Double
            Get
                Return _boundingBoxMargin
            End Get
            Set(ByVal value As Double)
                ' The margin likewise applies only when EnsureValidBoundingBox next runs.
                If _boundingBoxMargin <> value Then
                    _boundingBoxMargin = value
                    MarkAsNeedingSaving()
                End If
            End Set
        End Property

        '----------------------------------------------------------------------------------------------------------
        'Bounding Box
        '----------------------------------------------------------------------------------------------------------
        <Xml.Serialization.XmlIgnore()> Public Property BoundingBox() As BoundingBox3d
            Get
                Return _boundingBox
            End Get
            Set(ByVal value As BoundingBox3d)
                ' Assigning the box does not mark the model dirty; it is derived from the
                ' entities, rebuilt by RecalculateBoundingBox and kept out of XML.
                _boundingBox = value
            End Set
        End Property

        'Used for adjusting the axis so that they start near zero if needed.
        <Xml.Serialization.XmlIgnore()> Public ReadOnly Property OffsetX() As Double
            Get
                ' No offset unless there is a box with non-zero X width whose minimum is at least
                ' 99999, so small coordinates are shown raw; e.g. MinX 250 returns 0, while MinX
                ' 512345 returns the lower bound computed by loose_label.
                If _boundingBox Is Nothing OrElse _boundingBox.MinX < 99999 OrElse _boundingBox.Delta.X = 0 Then Return 0
                Dim minXOrig As Double, maxXOrig As Double
                Dim majorsDelta As Double, minorsPerMajor As Integer
                ' loose_label receives the X range and 10 and writes a lower bound, an upper
                ' bound, majorsDelta and minorsPerMajor; only the lower bound is used as the
                ' offset.
                SYMENIAUtilities.Algorithms.loose_label(_boundingBox.MinX, _boundingBox.MaxX, 10, minXOrig, maxXOrig, majorsDelta, minorsPerMajor, True)
                Return minXOrig
            End Get
        End Property

        'Used for adjusting the axis so that they start near zero if needed.
        <Xml.Serialization.XmlIgnore()> Public ReadOnly Property OffsetY() As Double
            Get
                ' Same rule as OffsetX on the Y axis, with one more exit: non-3D systems never get
                ' a Y offset.
                If _boundingBox Is Nothing OrElse _boundingBox.MinY < 99999 OrElse _boundingBox.Delta.Y = 0 OrElse _systemType <> SYSTEM_TYPE.THREE_DIMMENSION Then Return 0
                Dim minYOrig As Double, maxYOrig As Double
                Dim majorsDelta As Double, minorsPerMajor As Integer
                SYMENIAUtilities.Algorithms.loose_label(_boundingBox.MinY, _boundingBox.MaxY, 10, minYOrig, maxYOrig, majorsDelta, minorsPerMajor, True)
                Return minYOrig
            End Get
        End Property

        Public Property WorldCoordinateBox() As BoundingBox3d
            Get
                Return _worldCoordinateBox
            End Get
            Set(value As BoundingBox3d)
                ' Marks the model dirty on every assignment, even of the same box;
                ' ResetWorldCoordinateBox goes through this setter.
                _worldCoordinateBox = value
                MarkAsNeedingSaving()
            End Set
        End Property

        Public Property AutoWorldCoordinates() As Boolean
            Get
                Return _autoWorldCoordinates
            End Get
            Set(value As Boolean)
                If _autoWorldCoordinates = value Then Return
                _autoWorldCoordinates = value
                MarkAsNeedingSaving()
            End Set
        End Property

        Public Property Scaling() As Vector3d
            Get
                Return _scaling
            End Get
            Set(ByVal value As Vector3d)
                ' Also marks dirty unconditionally; NeedsSaving additionally asks the vector for
                ' its own dirty state.
                _scaling = value
                MarkAsNeedingSaving()
            End Set
        End Property

#End Region

#Region "Public Interface - Snap Options"

        Public Property SnapToObject() As Boolean
            Get
                Return _snapToObject
            End Get
            Set(ByVal value As Boolean)
                If _snapToObject = value Then Return
                _snapToObject = value
                MarkAsNeedingSaving()
            End Set
        End Property

        Public Property RegionSticky() As Boolean
            Get
                Return _regionSticky
            End Get
            Set(ByVal value As Boolean)
                If _regionSticky = value Then Return
                _regionSticky = value
                MarkAsNeedingSaving()
            End Set
        End Property

        Public Property SnapToGrid() As Boolean
            Get
                Return _snapToGrid
            End Get
            Set(ByVal value As Boolean)
                If _snapToGrid = value Then Return
                _snapToGrid = value
                MarkAsNeedingSaving()
            End Set
        End Property

        Public Property SliceTolerance() As Nullable(Of Double)
            Get
                Return _sliceTolerance
            End Get
            Set(ByVal value As Nullable(Of Double))
                ' The HasValue test catches a switch between Nothing and a value; the second
                ' comparison yields Nothing when either side is Nothing, which If treats as False.
                ' E.g. Nothing to Nothing marks nothing, 0.5 to Nothing marks dirty, 0.5 to 0.7
                ' marks dirty.
                If _sliceTolerance.HasValue <> value.HasValue OrElse _sliceTolerance <> value Then
                    _sliceTolerance = value
                    MarkAsNeedingSaving()
                End If
            End Set
        End Property

#End Region

#Region "Public Interface - Selectability"

        Public Property SelectionAlphaThreshold() As Single
            Get
                Return _selectionAlphaThreshold
            End Get
            Set(ByVal value As Single)
                If _selectionAlphaThreshold = value Then Return
                _selectionAlphaThreshold = value
                MarkAsNeedingSaving()
            End Set
        End Property

#End Region

#Region "Public Interface - Display Views"

        Public Property DisplayViews() As SYMENIADisplayViewList
            Get
                Return _displayViews
            End Get
            Set(ByVal value As SYMENIADisplayViewList)
                ' Replacing the list marks dirty; edits inside the list are reported through its
                ' own NeedsSaving.
                _displayViews = value
                MarkAsNeedingSaving()
            End Set
        End Property

        Public Property CurrentDisplayView() As DisplayView
            Get
                Return _currentDisplayView
            End Get
            Set(ByVal value As DisplayView)
                If _currentDisplayView <> value Then
                    _currentDisplayView = value
                    MarkAsNeedingSaving()
                End If
            End Set
        End Property

        Public Property CurrentCustomView() As Integer
            Get
                Return _currentCustomView
            End Get
            Set(ByVal value As Integer)
                If _currentCustomView <> value Then
                    _currentCustomView = value
                    MarkAsNeedingSaving()
                End If
            End Set
        End Property

        Public Property CurrentDisplaySlice() As Integer
            Get
                Return _currentDisplaySlice
            End Get
            Set(ByVal value As Integer)
                If _currentDisplaySlice <> value Then
                    _currentDisplaySlice = value
                    MarkAsNeedingSaving()
                End If
            End Set
        End Property

        Public Property CurrentDisplayFlyby() As Integer
            Get
                Return _currentDisplayFlyby
            End Get
            Set(ByVal value As Integer)
                If _currentDisplayFlyby <> value Then
                    _currentDisplayFlyby = value
                    MarkAsNeedingSaving()
                End If
            End Set
        End Property

#End Region

#Region "Public Interface - Entities"

        ''' <summary>
        ''' Written to XML under the element name Entities; the other three collections are
        ''' XmlIgnore'd.
        ''' </summary>
        <Xml.Serialization.XmlArray("Entities")> Public Property UserEntities() As EntityCollection
            Get
                Return _userEntities
            End Get
            Set(ByVal value As EntityCollection)
                _userEntities = value
                MarkAsNeedingSaving()
            End Set
        End Property

        <Xml.Serialization.XmlIgnore()> Public Property ExternalUserEntities1() As EntityCollection
            Get
                Return _externalUserEntities1
            End Get
            Set(ByVal value As EntityCollection)
                _externalUserEntities1 = value
            End Set
        End Property

        <Xml.Serialization.XmlIgnore()> Public Property ExternalUserEntities2() As EntityCollection
            Get
                Return _externalUserEntities2
            End Get
            Set(ByVal value As EntityCollection)
                _externalUserEntities2 = value
            End Set
        End Property

        <Xml.Serialization.XmlIgnore()> Public Property InternalEntities() As EntityCollection
            Get
                Return _internalEntities
            End Get
            Set(ByVal value As EntityCollection)
                _internalEntities = value
            End Set
        End Property

        <Xml.Serialization.XmlIgnore()> Public ReadOnly Property WaterTableSurfaceEntities() As EntityCollection
            Get
                ' Looks up the grouping entity at the fixed key 99999 through the cache; returns
                ' Nothing when none is cached, and DirectCast throws InvalidCastException if the
                ' entity there is not a GroupingEntity.
                Dim ent As EntityBase = EntityFromKey(KEY_WATER_TABLE_SURFACES)
                Return If(ent Is Nothing, Nothing, DirectCast(ent, GroupingEntity).Collection)
            End Get
        End Property

#End Region

#Region "Public Interface - UI Items"

        Public Property SimpleModeShowGroupFolders() As Boolean
            Get
                Return _simpleModeShowGroupFolders
            End Get
            Set(ByVal value As Boolean)
                If _simpleModeShowGroupFolders <> value Then
                    _simpleModeShowGroupFolders = value
                    MarkAsNeedingSaving()
                End If
            End Set
        End Property

        Public Property AdvancedMode() As Boolean
            Get
                Return _advancedMode
            End Get
            Set(ByVal value As Boolean)
                If _advancedMode <> value Then
                    _advancedMode = value
                    MarkAsNeedingSaving()
                End If
            End Set
        End Property

#End Region

#Region "Public Interface - Output File, Copying of File Links, Other Imports"

        Public Property ScreenshotFileName() As String
            Get
                Return _screenshotFileName
            End Get
            Set(ByVal value As String)
                If _screenshotFileName = value Then Return
                _screenshotFileName = value
                MarkAsNeedingSaving()
            End Set
        End Property

        Public Property ScreenshotAspectWidth() As Double
            Get
                Return _screenshotAspectWidth
            End Get
            Set(ByVal value As Double)
                If _screenshotAspectWidth <> value Then
                    _screenshotAspectWidth = value
                    MarkAsNeedingSaving()
                End If
            End Set
        End Property

        Public Property ScreenshotAspectHeight() As Double
            Get
                Return _screenshotAspectHeight
            End Get
            Set(ByVal value As Double)
                If _screenshotAspectHeight <> value Then
                    _screenshotAspectHeight = value
                    MarkAsNeedingSaving()
                End If
            End Set
        End Property

        Public Property CopyEntityFileLinks() As Boolean
            Get
                Return _copyEntityFileLinks
            End Get
            Set(ByVal value As Boolean)
                If _copyEntityFileLinks <> value Then
                    _copyEntityFileLinks = value
                    MarkAsNeedingSaving()
                End If
            End Set
        End Property

        Public Property PromptToCopyEntityFileLinks() As Boolean
            Get
                Return _promptToCopyEntityFileLinks
            End Get
            Set(ByVal value As Boolean)
                If _promptToCopyEntityFileLinks <> value Then
                    _promptToCopyEntityFileLinks = value
                    MarkAsNeedingSaving()
                End If
            End Set
        End Property

        ''' <summary>
        ''' The array form is hidden from XML; XMLFilterLabels below stores the same labels as one
        ''' comma-joined string.
        ''' </summary>
        <Xml.Serialization.XmlIgnore()> Public Property FilterLabels() As String()
            Get
                Return _filterLabels
            End Get
            Set(ByVal value As String())
                _filterLabels = value
                MarkAsNeedingSaving()
            End Set
        End Property

        <Xml.Serialization.XmlElement("FilterLabels")> Public Property XMLFilterLabels() As String
            Get
                ' Joins labels with commas, e.g. North and Pit A become North,Pit A; Nothing or an
                ' empty array writes no value.
                If _filterLabels Is Nothing OrElse _filterLabels.Length = 0 Then Return Nothing
                Dim flArray As String = _filterLabels(0)
                For i As Integer = 1 To _filterLabels.Length - 1
                    flArray &= "," & _filterLabels(i)
                Next
                Return flArray
            End Get
            Set(ByVal value As String)
                ' Reading splits on every comma, so a label that contains a comma comes back as
                ' several labels; an empty string clears the filter.
                If String.IsNullOrEmpty(value) Then
                    _filterLabels = Nothing
                Else
                    _filterLabels = value.Split(","c)
                End If
                MarkAsNeedingSaving()
            End Set
        End Property

        Public Property ApplyStartDateFilter() As Boolean
            Get
                Return _applyStartDateFilter
            End Get
            Set(ByVal value As Boolean)
                If _applyStartDateFilter = value Then Return
                _applyStartDateFilter = value
                MarkAsNeedingSaving()
            End Set
        End Property

        Public Property ApplyEndDateFilter() As Boolean
            Get
                Return _applyEndDateFilter
            End Get
            Set(ByVal value As Boolean)
                If _applyEndDateFilter = value Then Return
                _applyEndDateFilter = value
                MarkAsNeedingSaving()
            End Set
        End Property

        Public Property FilterStartDate() As DateTime
            Get
                Return _filterStartDate
            End Get
            Set(ByVal value As DateTime)
                If _filterStartDate <> value Then
                    _filterStartDate = value
                    MarkAsNeedingSaving()
                End If
            End Set
        End Property

        Public Property FilterEndDate() As DateTime
            Get
                Return _filterEndDate
            End Get
            Set(ByVal value As DateTime)
                If _filterEndDate <> value Then
                    _filterEndDate = value
                    MarkAsNeedingSaving()
                End If
            End Set
        End Property

        ''' <summary>
        ''' Builds display text from the active filters; a date counts only if its Apply flag is set
        ''' and it lies strictly inside the DateTimePicker range. Start and end both valid give
        ''' Between, start only gives Newer than, end only gives Older than, and neither falls back
        ''' to User-defined Date Range.
        ''' </summary>
        <Xml.Serialization.XmlIgnore()> Public ReadOnly Property DateRangeDescription() As String
            Get
                Dim sReturn As String = ""

                ' Dates are formatted with the current culture's short date and short time
                ' patterns.
                If _applyStartDateFilter AndAlso _filterStartDate > DateTimePicker.MinimumDateTime AndAlso _filterStartDate < DateTimePicker.MaximumDateTime Then
                    If _applyEndDateFilter AndAlso _filterEndDate > DateTimePicker.MinimumDateTime AndAlso _filterEndDate < DateTimePicker.MaximumDateTime Then
                        sReturn = "Between " & _filterStartDate.ToShortDateString() & " " & _filterStartDate.ToShortTimeString() & " and " & _filterEndDate.ToShortDateString() & " " & _filterEndDate.ToShortTimeString()
                    Else
                        sReturn = "Newer than " & _filterStartDate.ToShortDateString() & " " & _filterStartDate.ToShortTimeString()
                    End If
                ElseIf _applyEndDateFilter AndAlso _filterEndDate > DateTimePicker.MinimumDateTime AndAlso _filterEndDate < DateTimePicker.MaximumDateTime Then
                    sReturn = "Older than " & _filterEndDate.ToShortDateString() & " " & _filterEndDate.ToShortTimeString()
                Else
                    sReturn = "User-defined Date Range"
                End If

                Return sReturn
            End Get
        End Property

#End Region

#Region "Public Interface - Axes, Slice-Booundingboxand Linear-Grid"

        Public Property XAxisKey() As Integer
            Get
                Return _xAxisKey
            End Get
            Set(ByVal value As Integer)
                ' The three axis keys and the other system keys further down mark dirty even when
                ' the value is unchanged, unlike the arbitrary axis and slice view key setters,
                ' which return early.
                _xAxisKey = value
                MarkAsNeedingSaving()
            End Set
        End Property

        Public Property YAxisKey() As Integer
            Get
                Return _yAxisKey
            End Get
            Set(ByVal value As Integer)
                _yAxisKey = value
                MarkAsNeedingSaving()
            End Set
        End Property

        Public Property ZAxisKey() As Integer
            Get
                Return _zAxisKey
            End Get
            Set(ByVal value As Integer)
                _zAxisKey = value
                MarkAsNeedingSaving()
            End Set
        End Property

        Public Property ArbitraryXAxisKey() As Integer
            Get
                Return _arbitraryXAxisKey
            End Get
            Set(ByVal value As Integer)
                If _arbitraryXAxisKey = value Then Return
                _arbitraryXAxisKey = value
                MarkAsNeedingSaving()
            End Set
        End Property

        Public Property ArbitraryYAxisKey() As Integer
            Get
                Return _arbitraryYAxisKey
            End Get
            Set(ByVal value As Integer)
                If _arbitraryYAxisKey = value Then Return
                _arbitraryYAxisKey = value
                MarkAsNeedingSaving()
            End Set
        End Property

        Public Property XZSliceViewKey() As Integer
            Get
                Return _xzSliceViewKey
            End Get
            Set(ByVal value As Integer)
                If _xzSliceViewKey = value Then Return
                _xzSliceViewKey = value
                MarkAsNeedingSaving()
            End Set
        End Property

        Public Property YZSliceViewKey() As Integer
            Get
                Return _yzSliceViewKey
            End Get
            Set(ByVal value As Integer)
                If _yzSliceViewKey = value Then Return
                _yzSliceViewKey = value
                MarkAsNeedingSaving()
            End Set
        End Property

        <Xml.Serialization.XmlIgnore()> Public ReadOnly Property XZSliceEntity() As ModelSlice
            Get
                ' A negative key yields Nothing without touching the cache, a key with no cached
                ' entity also gives Nothing, and DirectCast throws if the cached entity is not a
                ' ModelSlice.
                Return If(_xzSliceViewKey < 0, Nothing, DirectCast(EntityFromKey(_xzSliceViewKey), ModelSlice))
            End Get
        End Property

        <Xml.Serialization.XmlIgnore()> Public ReadOnly Property YZSliceEntity() As ModelSlice
            Get
                Return If(_yzSliceViewKey < 0, Nothing, DirectCast(EntityFromKey(_yzSliceViewKey), ModelSlice))
            End Get
        End Property

#End Region

#Region "Other FE Defined Names"
        Public Property BoundingBoxKey() As Integer
            Get
                Return _boundingBoxKey
            End Get
            Set(ByVal value As Integer)
                _boundingBoxKey = value
                MarkAsNeedingSaving()
            End Set
        End Property

        Public Property GridDotsKey() As Integer
            Get
                Return _gridDotsKey
            End Get
            Set(ByVal value As Integer)
                _gridDotsKey = value
                MarkAsNeedingSaving()
            End Set
        End Property

        Public Property GridLinesKey() As Integer
            Get
                Return _gridLinesKey
            End Get
            Set(ByVal value As Integer)
                _gridLinesKey = value
                MarkAsNeedingSaving()
            End Set
        End Property

        Public Property AxisGroupKey() As Integer
            Get
                Return _axisGroupKey
            End Get
            Set(ByVal value As Integer)
                _axisGroupKey = value
                MarkAsNeedingSaving()
            End Set
        End Property

        Public Property SettingsGroupKey() As Integer
            Get
                Return _settingsGroupKey
            End Get
            Set(ByVal value As Integer)
                _settingsGroupKey = value
                MarkAsNeedingSaving()
            End Set
        End Property
#End Region

        '
        '   User-defined slice values to those specified on the slice entity
        '
        '   stored in meters (x coordinate for YZScene, y coordinate for XZScene)
        Private _xzSliceValue As Double = Double.NaN  ' user-specified slice location
        '   stored in meters (x coordinate for YZScene, y coordinate for XZScene)
        Private _yzSliceValue As Double = Double.NaN  ' user-specified slice location
        ''' <summary>
        ''' Slice overrides use NaN as not set; their setters do not mark the model dirty, though
        ''' MemberCopy copies them.
        ''' </summary>
        Private _sdSliceAngle As Double = Double.NaN       ' radians
        ''' <summary>
        ''' Optional per-model template set; SYMENIAValidate_EntityTemplates looks in it before
        ''' auto-generating templates, and NeedsSaving and MarkAsSaved include it.
        ''' </summary>
        Private _customViewTemplate As LanroRenTemplate = Nothing

        ''' <summary>
        ''' Collects the eight axis, bounding box and grid keys that are assigned (non-negative) in
        ''' fixed order; slice view, axis group and settings group keys are not included. E.g. with
        ''' only the X and Y axis keys set the result holds those two keys.
        ''' </summary>
        Public ReadOnly Property SystemDefinedKeys() As List(Of Integer)
            Get
                Dim systemKeys As New List(Of Integer)
                If _xAxisKey >= 0 Then systemKeys.Add(_xAxisKey)
                If _yAxisKey >= 0 Then systemKeys.Add(_yAxisKey)
                If _zAxisKey >= 0 Then systemKeys.Add(_zAxisKey)
                If _arbitraryXAxisKey >= 0 Then systemKeys.Add(_arbitraryXAxisKey)
                If _arbitraryYAxisKey >= 0 Then systemKeys.Add(_arbitraryYAxisKey)
                If _boundingBoxKey >= 0 Then systemKeys.Add(_boundingBoxKey)
                If _gridDotsKey >= 0 Then systemKeys.Add(_gridDotsKey)
                If _gridLinesKey >= 0 Then systemKeys.Add(_gridLinesKey)
                Return systemKeys
            End Get
        End Property

        Public Property XZSliceValue() As Double
            Get
                Return _xzSliceValue
            End Get
            Set(ByVal value As Double)
                _xzSliceValue = value
            End Set
        End Property

        Public Property YZSliceValue() As Double
            Get
                Return _yzSliceValue
            End Get
            Set(ByVal value As Double)
                _yzSliceValue = value
            End Set
        End Property

        Public Property SDSliceAngle() As Double
            Get
                Return _sdSliceAngle
            End Get
            Set(ByVal value As Double)
                _sdSliceAngle = value
            End Set
        End Property


#Region "LEGACY - To Be Removed"

        ''' <summary>
        ''' Legacy axis titles are only stored; MemberCopy resets all five to Nothing instead of
        ''' copying them.
        ''' </summary>
        Private _legacyXTitle As String = Nothing
        Private _legacyYTitle As String = Nothing
        Private _legacyX3DTitle As String = Nothing
        Private _legacyY3DTitle As String = Nothing
        Private _legacyZ3DTitle As String = Nothing


        Public Property LegacyXTitle() As String
            Get
                Return _legacyXTitle
            End Get
            Set(ByVal value As String)
                _legacyXTitle = value
            End Set
        End Property

        Public Property LegacyYTitle() As String
            Get
                Return _legacyYTitle
            End Get
            Set(ByVal value As String)
                _legacyYTitle = value
            End Set
        End Property

        Public Property LegacyX3DTitle() As String
            Get
                Return _legacyX3DTitle
            End Get
            Set(ByVal value As String)
                _legacyX3DTitle = value
            End Set
        End Property

        Public Property LegacyY3DTitle() As String
            Get
                Return _legacyY3DTitle
            End Get
            Set(ByVal value As String)
                _legacyY3DTitle = value
            End Set
        End Property

        Public Property LegacyZ3DTitle() As String
            Get
                Return _legacyZ3DTitle
            End Get
            Set(ByVal value As String)
                _legacyZ3DTitle = value
            End Set
        End Property

#End Region

#Region "Public Interface - Entity Lookup"

        ''' <summary>
        ''' Default property: dataSource(mode) returns a fresh list of the keys flagged for that
        ''' selection mode during the last cache rebuild, so later selection changes appear only
        ''' after RebuildEntityLookupCache.
        ''' </summary>
        <Xml.Serialization.XmlIgnore()> Default Public ReadOnly Property SelectedKeys(ByVal selectionMode As GeneralDEF.SelectionMode) As List(Of Integer)
            Get
                SyncLock _entityCache
                    Return _entityCache.SelectedKeys(selectionMode)
                End SyncLock
            End Get
        End Property

        ''' <summary>
        ''' Negative keys return Nothing without taking the lock; otherwise the lookup runs under
        ''' the cache lock and returns Nothing for unknown keys.
        ''' </summary>
        Public ReadOnly Property EntityFromKey(ByVal key As Integer) As EntityBase
            Get
                If key < 0 Then Return Nothing
                SyncLock _entityCache
                    Return _entityCache(key)
                End SyncLock
            End Get
        End Property

        ''' <summary>
        ''' TryCast makes a key that belongs to another entity type return Nothing rather than
        ''' throw.
        ''' </summary>
        Public Function GetEntity(Of T As EntityBase)(ByVal key As Integer) As T
            If key < 0 Then Return Nothing
            SyncLock _entityCache
                Return TryCast(_entityCache(key), T)
            End SyncLock
        End Function

        ''' <summary>
        ''' Same lookup as GetEntity without the lock, for use only where no concurrent cache
        ''' rebuild can happen.
        ''' </summary>
        Public Function GetEntityNonSync(Of T As EntityBase)(ByVal key As Integer) As T
            If key < 0 Then Return Nothing
            Return TryCast(_entityCache(key), T)
        End Function

        ''' <summary>
        ''' Resolves the given keys in order under one lock, skipping unknown keys and entities that
        ''' are not of type T.
        ''' </summary>
        Public Function GetEntities(Of T As EntityBase)(ByVal keys As IEnumerable(Of Integer)) As List(Of T)
            Dim entities As New List(Of T)
            SyncLock _entityCache
                For Each key As Integer In keys
                    Dim ent As T = TryCast(_entityCache(key), T)
                    If ent IsNot Nothing Then
                        entities.Add(ent)
                    End If
                Next
            End SyncLock
            Return entities
        End Function

        ''' <summary>
        ''' Collects every cached entity whose runtime type is exactly T, or any geometry subtype
        ''' for GeometryNode, with keys sorted within each type or subtype.
        ''' </summary>
        Public Function GetEntities(Of T As EntityBase)() As List(Of T)
            Dim entities As New List(Of T)
            SyncLock _entityCache
                For Each key As Integer In _entityCache.EntityKeysOfType(GetType(T))
                    Dim ent As T = TryCast(_entityCache(key), T)
                    If ent IsNot Nothing Then
                        entities.Add(ent)
                    End If
                Next
            End SyncLock
            Return entities
        End Function

        ''' <summary>
        ''' Unlike the locked overload this uses DirectCast and keeps every key: an unknown key adds
        ''' Nothing to the list, and an entity of the wrong type throws InvalidCastException.
        ''' </summary>
        Public Function GetEntitiesNonSynch(Of T As EntityBase)(ByVal keys As IEnumerable(Of Integer)) As List(Of T)
            Dim entities As New List(Of T)
            For Each key As Integer In keys
                entities.Add(DirectCast(_entityCache(key), T))
            Next
            Return entities
        End Function

        ''' <summary>
        ''' Unlocked counterpart of GetEntities(Of T)(); unknown or mistyped entries are skipped as
        ''' in the locked version.
        ''' </summary>
        Public Function GetEntitiesNonSynch(Of T As EntityBase)() As List(Of T)
            Dim entities As New List(Of T)
            For Each key As Integer In _entityCache.EntityKeysOfType(GetType(T))
                Dim ent As T = TryCast(_entityCache(key), T)
                If ent IsNot Nothing Then
                    entities.Add(ent)
                End If
            Next
            Return entities
        End Function

        ''' <summary>
        ''' Returns the first entity cached under that name, so entities sharing a name with an
        ''' earlier one are not reachable here; a Nothing name makes the SortedDictionary throw
        ''' ArgumentNullException.
        ''' </summary>
        Public ReadOnly Property EntityFromName(ByVal name As String) As EntityBase
            Get
                SyncLock _entityCache
                    Return _entityCache.EntityFromName(name)
                End SyncLock
            End Get
        End Property

        ''' <summary>
        ''' Counts Visit calls during the last rebuild, not distinct keys.
        ''' </summary>
        <Xml.Serialization.XmlIgnore()> Public ReadOnly Property EntityCount() As Integer
            Get
                SyncLock _entityCache
                    Return _entityCache.NumEntities
                End SyncLock
            End Get
        End Property

        Public ReadOnly Property EntityTypeExists(ByVal type As System.Type) As Boolean
            Get
                SyncLock _entityCache
                    Return _entityCache.EntityTypeExists(type)
                End SyncLock
            End Get
        End Property

        ''' <summary>
        ''' Returns a copied key list, so callers may keep or change it after the lock is released.
        ''' </summary>
        Public Function EntityKeys(Of T)() As List(Of Integer)
            SyncLock _entityCache
                Return _entityCache.EntityKeys(Of T)()
            End SyncLock
        End Function

        Public Function EntityKeysNonSync(Of T)() As List(Of Integer)
            Return _entityCache.EntityKeys(Of T)()
        End Function

        Public ReadOnly Property EntityKeysOfType(ByVal type As System.Type) As List(Of Integer)
            Get
                SyncLock _entityCache
                    Return _entityCache.EntityKeysOfType(type)
                End SyncLock
            End Get
        End Property

        ''' <summary>
        ''' Throws KeyNotFoundException when no entity of exactly this type was seen in the last
        ''' rebuild; geometry nodes are never registered in this map.
        ''' </summary>
        Public ReadOnly Property EntityTypeName(ByVal type As System.Type) As String
            Get
                SyncLock _entityCache
                    Return _entityCache.TypeName(type)
                End SyncLock
            End Get
        End Property

        Public ReadOnly Property EntityGeometrySubTypeExists(ByVal type As GeometryNode.GEOMETRY_DATA_TYPE) As Boolean
            Get
                SyncLock _entityCache
                    Return _entityCache.EntityGeometrySubTypeExists(type)
                End SyncLock
            End Get
        End Property

        Public ReadOnly Property EntityGeometryKeysOfSubType(ByVal type As GeometryNode.GEOMETRY_DATA_TYPE) As List(Of Integer)
            Get
                SyncLock _entityCache
                    Return _entityCache.EntityKeysOfGeometrySubType(type)
                End SyncLock
            End Get
        End Property

        ''' <summary>
        ''' The parent is the grouping entity whose collection held the key during the last rebuild;
        ''' top-level entities have none and give Nothing.
        ''' </summary>
        Public ReadOnly Property EntityParentFromKey(ByVal key As Integer) As GroupingEntity
            Get
                SyncLock _entityCache
                    Return _entityCache.ParentFromKey(key)
                End SyncLock
            End Get
        End Property

        ''' <summary>
        ''' Tells which of the four root collections the entity was found under; TestFrontOrBackEnd
        ''' and IsCanvasInUseBySystem compare the result by reference with the collection
        ''' properties.
        ''' </summary>
        Public ReadOnly Property EntityRootCollectionFromKey(ByVal key As Integer) As EntityCollection
            Get
                SyncLock _entityCache
                    Return _entityCache.RootCollectionFromKey(key)
                End SyncLock
            End Get
        End Property

        ''' <summary>
        ''' Keys of loadable entities whose FileName equals this string exactly, using the
        ''' dictionary's default case-sensitive comparison.
        ''' </summary>
        Public ReadOnly Property EntityKeysImportedFromFile(ByVal fileName As String) As List(Of Integer)
            Get
                SyncLock _entityCache
                    Return _entityCache.EntityKeysImportedFromFile(fileName)
                End SyncLock
            End Get
        End Property

        ''' <summary>
        ''' Keys of entities that reference the given key, filled by each entity's
        ''' UpdateReferencingMap plus the slice and fence panel links added after the visits;
        ''' repeats are possible.
        ''' </summary>
        Public ReadOnly Property EntityKeysReferencing(ByVal key As Integer) As List(Of Integer)
            Get
                SyncLock _entityCache
                    Return _entityCache.EntityKeysReferencing(key)
                End SyncLock
            End Get
        End Property

        <Xml.Serialization.XmlIgnore()> Public ReadOnly Property EntityTypesInUse() As List(Of System.Type)
            Get
                SyncLock _entityCache
                    Return _entityCache.EntityTypesInUse
                End SyncLock
            End Get
        End Property

        <Xml.Serialization.XmlIgnore()> Public ReadOnly Property EntityGeometrySubTypesInUse() As List(Of GeometryNode.GEOMETRY_DATA_TYPE)
            Get
                SyncLock _entityCache
                    Return _entityCache.EntityGeometrySubTypesInUse
                End SyncLock
            End Get
        End Property

        <Xml.Serialization.XmlIgnore()> Public ReadOnly Property EntityLabelsInUse() As List(Of String)
            Get
                SyncLock _entityCache
                    Return _entityCache.LabelsInUse
                End SyncLock
            End Get
        End Property

        ''' <summary>
        ''' Throws KeyNotFoundException for a label not seen in the last rebuild; a label's system
        ''' flag is fixed by whichever use registered it first.
        ''' </summary>
        Public ReadOnly Property EntityLabelIsSystem(ByVal label As String) As Boolean
            Get
                SyncLock _entityCache
                    Return _entityCache.LabelIsSystem(label)
                End SyncLock
            End Get
        End Property

        <Xml.Serialization.XmlIgnore()> Public ReadOnly Property EntityImportFileNamesInUse() As List(Of String)
            Get
                SyncLock _entityCache
                    Return _entityCache.ImportFileNamesInUse
                End SyncLock
            End Get
        End Property

        ''' <summary>
        ''' Read-only mirror of the snap-to-grid flag; XmlIgnore keeps it out of XML, where
        ''' SnapToGrid is the written property.
        ''' </summary>
        <Xml.Serialization.XmlIgnore()> Public ReadOnly Property GridSnapping() As Boolean
            Get
                Return _snapToGrid
            End Get
        End Property

        ''' <summary>
        ''' The setter does not mark dirty; NeedsSaving asks the template itself instead.
        ''' </summary>
        Public Property CustomViewTemplate() As LanroRenTemplate
            Get
                Return _customViewTemplate
            End Get
            Set(ByVal value As LanroRenTemplate)
                _customViewTemplate = value
            End Set
        End Property

#End Region

#Region "Public Interface - Create and Destroy Entities"

        ''' <summary>
        ''' Draws random keys and reserves the first one not yet in use, trying up to 799998 times
        ''' before throwing; Randomize reseeds Rnd from the system timer on every call. The key is
        ''' entered in _keysInUse at once, before any entity carries it.
        ''' </summary>
        Public Function GetUniqueIndexID() As Integer
            Const MAX_ATTEMPTS As Integer = 799998
            Dim key As Integer

            Dim i As Integer = MAX_ATTEMPTS

            Randomize()

            While i > 0
                ' Rnd() lies in [0, 1), so the key runs from 100000 to 999999. E.g. Rnd() = 0.5
                ' gives 449999.5, CInt rounds half to even to 450000, and the key is 550000.
                key = CInt(Rnd() * KEY_RANGE_FE) + KEY_BASE_FE

                If InsertIndexID(key) Then
                    Return key
                End If
                i -= 1
            End While

            Throw New Exception("Failed to generate a unique index ID")
        End Function

        ''' <summary>
        ''' Deterministic variant driven by the instance's Random(0); Mod binds tighter than +, so
        ''' the key is 100000 plus a remainder below 799999, that is 100000 to 899998.
        ''' </summary>
        Public Function GetFixedSeedUniqueIndexId() As Integer
            Const MAX_ATTEMPTS As Integer = 799998
            Dim key As Integer
            Dim i As Integer = MAX_ATTEMPTS
            While i > 0
                key = KEY_BASE_FE + rand.Next() Mod 799999
                If InsertIndexID(key) Then
                    Return key
                End If
                i -= 1
            End While
            Throw New Exception("Failed to generate a unique index ID")
        End Function

        ''' <summary>
        ''' Reserves id and reports whether it was free; False leaves the set unchanged. Nothing in
        ''' this class removes a single key, so the set is only emptied by Validate or MemberCopy.
        ''' </summary>
        Protected Function InsertIndexID(id As Integer) As Boolean
            If _keysInUse.ContainsKey(id) Then
                Return False
            End If
            _keysInUse.Add(id, Nothing)
            Return True
        End Function

        ''' <summary>
        ''' Public entry to InsertIndexID for validation code outside the class.
        ''' </summary>
        Public Function SYMENIAValidate_InsertIndexID(id As Integer) As Boolean
            Return InsertIndexID(id)
        End Function

        ''' <summary>
        ''' Rebuilds every index from scratch under the cache lock. Collections are visited user,
        ''' external 1, external 2, internal, each with CurrentRootCollection set first so Visit can
        ''' record where each key lives; Visit keeps the first entry per key and name, so earlier
        ''' collections win clashes. Slice and fence panel references come last because they need
        ''' the complete key lists, and _keysInUse is only added to, never cleared, here.
        ''' </summary>
        Public Overridable Sub RebuildEntityLookupCache()
            SyncLock _entityCache
                _entityCache.Clear()
                _entityCache.CurrentRootCollection = _userEntities
                _userEntities.Accept(_entityCache)
                _entityCache.CurrentRootCollection = _externalUserEntities1
                _externalUserEntities1.Accept(_entityCache)
                _entityCache.CurrentRootCollection = _externalUserEntities2
                _externalUserEntities2.Accept(_entityCache)
                _entityCache.CurrentRootCollection = _internalEntities
                _internalEntities.Accept(_entityCache)
                _entityCache.UpdateSliceReferences()
                _entityCache.UpdateFencePanelReferences()
            End SyncLock
        End Sub

#End Region

#Region "Public Interface - Validate"

        ''' <summary>
        ''' Unions the boxes of all four collections, using geometric boxes when invisible entities
        ''' count and visibility boxes otherwise, then normalizes the result. modelExtentsChanged is
        ''' True if normalization repaired something, the world box was reset, or GetModelExtents
        ''' differs from before; the old extents stay comparable because _boundingBox is replaced by
        ''' a new object rather than edited.
        ''' </summary>
        Public Overridable Sub RecalculateBoundingBox(Optional ByRef modelExtentsChanged As Boolean = False)
            Dim oldModelExtents As BoundingBox3d = GetModelExtents()

            Dim forceExtentsChange As Boolean = False

            ' Starting from Nothing lets the first non-empty collection box seed the union; if all
            ' four are empty EnsureValidBoundingBox supplies a fresh box.
            _boundingBox = Nothing

            ' Each collection recomputes its own box before its GeometricBoundingBox or
            ' VisibilityBoundingBox is read.
            _userEntities.RecalculateBoundingBox()
            If _boundingBoxIncludeInvisible Then
                If _userEntities.GeometricBoundingBox IsNot Nothing Then
                    ' Copied into a new BoundingBox3d so the Combine calls that follow extend this
                    ' copy and not the collection's own box.
                    _boundingBox = New BoundingBox3d(_userEntities.GeometricBoundingBox)
                End If
            Else
                If _userEntities.VisibilityBoundingBox IsNot Nothing Then
                    _boundingBox = New BoundingBox3d(_userEntities.VisibilityBoundingBox)
                End If
            End If

            _externalUserEntities1.RecalculateBoundingBox()
            If _boundingBoxIncludeInvisible Then
                If _externalUserEntities1.GeometricBoundingBox IsNot Nothing Then
                    If _boundingBox Is Nothing Then
                        _boundingBox = New BoundingBox3d(_externalUserEntities1.GeometricBoundingBox)
                    Else
                        _boundingBox.Combine(_externalUserEntities1.GeometricBoundingBox)
                    End If
                End If
            Else
                If _externalUserEntities1.VisibilityBoundingBox IsNot Nothing Then
                    If _boundingBox Is Nothing Then
                        _boundingBox = New BoundingBox3d(_externalUserEntities1.VisibilityBoundingBox)
                    Else
                        _boundingBox.Combine(_externalUserEntities1.VisibilityBoundingBox)
                    End If
                End If
            End If

            _externalUserEntities2.RecalculateBoundingBox()
            If _boundingBoxIncludeInvisible Then
                If _externalUserEntities2.GeometricBoundingBox IsNot Nothing Then
                    If _boundingBox Is Nothing Then
                        _boundingBox = New BoundingBox3d(_externalUserEntities2.GeometricBoundingBox)
                    Else
                        _boundingBox.Combine(_externalUserEntities2.GeometricBoundingBox)
                    End If
                End If
            Else
                If _externalUserEntities2.VisibilityBoundingBox IsNot Nothing Then
                    If _boundingBox Is Nothing Then
                        _boundingBox = New BoundingBox3d(_externalUserEntities2.VisibilityBoundingBox)
                    Else
                        _boundingBox.Combine(_externalUserEntities2.VisibilityBoundingBox)
                    End If
                End If
            End If

            _internalEntities.RecalculateBoundingBox()
            If _boundingBoxIncludeInvisible Then
                If _internalEntities.GeometricBoundingBox IsNot Nothing Then
                    If _boundingBox Is Nothing Then
                        _boundingBox = New BoundingBox3d(_internalEntities.GeometricBoundingBox)
                    Else
                        _boundingBox.Combine(_internalEntities.GeometricBoundingBox)
                    End If
                End If
            Else
                If _internalEntities.VisibilityBoundingBox IsNot Nothing Then
                    If _boundingBox Is Nothing Then
                        _boundingBox = New BoundingBox3d(_internalEntities.VisibilityBoundingBox)
                    Else
                        _boundingBox.Combine(_internalEntities.VisibilityBoundingBox)
                    End If
                End If
            End If

            ' BoundingBox is passed ByRef as a property, so VB writes a replaced box back through
            ' the setter.
            EnsureValidBoundingBox(BoundingBox, forceExtentsChange)

            ' An inverted world box (MinX above MaxX) is rebuilt from the freshly computed
            ' bounding box.
            If WorldCoordinateBox.MinX > WorldCoordinateBox.MaxX Then
                ResetWorldCoordinateBox()
                forceExtentsChange = True
            End If

            ' Relies on BoundingBox3d's = operator; a reset or repair forces True even when the
            ' extents compare equal.
            modelExtentsChanged = forceExtentsChange OrElse Not (oldModelExtents = GetModelExtents())
        End Sub

        ''' <summary>
        ''' Makes a box usable for display: replaces NaN or infinite minimums, gives flat axes
        ''' thickness, swaps inverted axes for the default range, pads by the margin percentage and
        ''' clamps to plus or minus 500000000. Only the minimum of each axis is tested for NaN or
        ''' infinity, and forceExtentsChange is only ever set to True here, never cleared.
        ''' </summary>
        Public Sub EnsureValidBoundingBox(ByRef bb As BoundingBox3d, ByRef forceExtentsChange As Boolean)
            If bb Is Nothing Then
                bb = New BoundingBox3d()
            End If

            ' A bad minimum first borrows the maximum; if that is bad too, the axis collapses to
            ' 0..0 and is widened further down.
            If Double.IsNaN(bb.MinX) OrElse Double.IsInfinity(bb.MinX) Then
                bb.MinX = bb.MaxX
                forceExtentsChange = True
            End If
            If Double.IsNaN(bb.MinX) OrElse Double.IsInfinity(bb.MinX) Then
                bb.MinX = 0
                bb.MaxX = 0
                forceExtentsChange = True
            End If

            If Double.IsNaN(bb.MinY) OrElse Double.IsInfinity(bb.MinY) Then
                bb.MinY = bb.MaxY
                forceExtentsChange = True
            End If
            If Double.IsNaN(bb.MinY) OrElse Double.IsInfinity(bb.MinY) Then
                bb.MinY = 0
                bb.MaxY = 0
                forceExtentsChange = True
            End If

            If Double.IsNaN(bb.MinZ) OrElse Double.IsInfinity(bb.MinZ) Then
                bb.MinZ = bb.MaxZ
                forceExtentsChange = True
            End If
            If Double.IsNaN(bb.MinZ) OrElse Double.IsInfinity(bb.MinZ) Then
                bb.MinZ = 0
                bb.MaxZ = 0
                forceExtentsChange = True
            End If

            ' Despite its name this holds the largest of the three extents; flat axes are widened
            ' by one hundredth of it, or by 1 when all three are flat. E.g. X 0..200, Y 5..5, Z
            ' 10..10 gives 200 / 100 = 2, so Y becomes 5..7 and Z 10..12.
            Dim smallestDelta As Double = Math.Max(Math.Max(bb.Delta.X, bb.Delta.Y), bb.Delta.Z)
            If smallestDelta = 0 Then
                smallestDelta = 1
            Else
                smallestDelta /= 100
            End If
            If bb.MinX = bb.MaxX Then
                bb.MaxX += smallestDelta
            End If

            If bb.MinY = bb.MaxY Then
                bb.MaxY += smallestDelta
            End If

            If bb.MinZ = bb.MaxZ Then
                bb.MaxZ += smallestDelta
            End If

            ' Only an axis still inverted after the steps above gets the default box's range for
            ' that axis.
            Dim defaultBB As BoundingBox3d = DefaultBoundingBox
            If bb.MinX > bb.MaxX Then
                bb.MinX = defaultBB.MinX
                bb.MaxX = defaultBB.MaxX
                forceExtentsChange = True
            End If
            If bb.MinY > bb.MaxY Then
                bb.MinY = defaultBB.MinY
                bb.MaxY = defaultBB.MaxY
                forceExtentsChange = True
            End If
            If bb.MinZ > bb.MaxZ Then
                bb.MinZ = defaultBB.MinZ
                bb.MaxZ = defaultBB.MaxZ
                forceExtentsChange = True
            End If
            defaultBB = Nothing

            With bb
                ' The margin is a percentage of the smaller scaled horizontal extent, applied to
                ' every axis in unscaled units. E.g. with unit scaling, X 0..200, Y 5..7 and
                ' margin 10: min(200, 2) × 10 / 100 = 0.2, so X becomes -0.2..200.2, Y 4.8..7.2
                ' and Z grows by 0.2 at each end.
                Dim margin As Double = Math.Min(.DeltaX * Scaling.X, .DeltaY * Scaling.Y) * BoundingBoxMargin / 100
                .MinX -= margin / Scaling.X
                .MaxX += margin / Scaling.X
                .MinY -= margin / Scaling.Y
                .MaxY += margin / Scaling.Y
                .MinZ -= margin / Scaling.Z
                .MaxZ += margin / Scaling.Z
            End With

            ' Final clamp keeps every bound within plus or minus 500000000.
            bb.MinX = Math.Max(bb.MinX, -500000000)
            bb.MinY = Math.Max(bb.MinY, -500000000)
            bb.MinZ = Math.Max(bb.MinZ, -500000000)
            bb.MaxX = Math.Min(bb.MaxX, +500000000)
            bb.MaxY = Math.Min(bb.MaxY, +500000000)
            bb.MaxZ = Math.Min(bb.MaxZ, +500000000)
        End Sub

        ''' <summary>
        ''' Auto mode returns the live computed box object itself; otherwise the user's world box.
        ''' </summary>
        Public Function GetModelExtents() As BoundingBox3d
            Return If(_autoWorldCoordinates, _boundingBox, _worldCoordinateBox)
        End Function

        ''' <summary>
        ''' Copies the current bounding box, then lets GenerateLevels write a new min and max back
        ''' into the box for each axis, with 11 passed as the level argument; the interval count
        ''' output is discarded. Going through the WorldCoordinateBox property marks the model
        ''' dirty.
        ''' </summary>
        Protected Sub ResetWorldCoordinateBox()
            Const CLABEL = 11

            WorldCoordinateBox = New BoundingBox3d(BoundingBox)
            Dim intervals As Integer

            SVCommon.Algorithms.LevelCalculations.GenerateLevels(WorldCoordinateBox.MinX, WorldCoordinateBox.MaxX, CLABEL, WorldCoordinateBox.MinX, WorldCoordinateBox.MaxX, intervals)
            SVCommon.Algorithms.LevelCalculations.GenerateLevels(WorldCoordinateBox.MinY, WorldCoordinateBox.MaxY, CLABEL, WorldCoordinateBox.MinY, WorldCoordinateBox.MaxY, intervals)
            SVCommon.Algorithms.LevelCalculations.GenerateLevels(WorldCoordinateBox.MinZ, WorldCoordinateBox.MaxZ, CLABEL, WorldCoordinateBox.MinZ, WorldCoordinateBox.MaxZ, intervals)
        End Sub

#End Region

#Region "Public Interface - Query"

        ''' <summary>
        ''' Adds name-to-key pairs for every cached geometry node of the given subtype to the
        ''' caller's dictionary, keeping an existing entry when a name repeats; a Nothing dictionary
        ''' does nothing. The key list is read without the cache lock, and each name through the
        ''' locked EntityFromKey.
        ''' </summary>
        Public Sub RecursiveFindGeometryByType(ByVal type As GeometryNode.GEOMETRY_DATA_TYPE, ByVal dictionary As SortedDictionary(Of String, Integer))
            Dim geometryNodeList As List(Of Integer)

            If dictionary IsNot Nothing Then
                geometryNodeList = _entityCache.EntityKeysOfGeometrySubType(type)
                If geometryNodeList IsNot Nothing Then
                    For Each key As Integer In geometryNodeList
                        Dim name As String = EntityFromKey(key).Name
                        If Not dictionary.ContainsKey(name) Then
                            dictionary.Add(name, key)
                        End If
                    Next
                End If
            End If
        End Sub

        ''' <summary>
        ''' Returns grid keys followed by mesh keys; both lists are copies taken under the lock, so
        ''' enumerating the lazy Concat later reads only those snapshots, not the live cache.
        ''' </summary>
        Public Function FindAllSurfaces() As IEnumerable(Of Integer)
            SyncLock _entityCache
                Return _entityCache.EntityKeysOfGeometrySubType(GeometryNode.GEOMETRY_DATA_TYPE.GRID) _
                        .Concat(_entityCache.EntityKeysOfGeometrySubType(GeometryNode.GEOMETRY_DATA_TYPE.MESH))
            End SyncLock
        End Function

        ''' <summary>
        ''' Returns the lowest-keyed visible ModelSlice other than the system XZ and YZ slice
        ''' entities, or -1; keys come sorted ascending from the type map.
        ''' </summary>
        Public Function FindVisibleUserSlice() As Integer
            SyncLock _entityCache
                For Each key As Integer In _entityCache.EntityKeys(Of ModelSlice)()
                    If key <> _xzSliceViewKey AndAlso key <> _yzSliceViewKey Then
                        Dim ent As EntityBase = _entityCache(key)
                        If ent IsNot Nothing AndAlso ent.Visible Then
                            Return key
                        End If
                    End If
                Next
            End SyncLock
            Return -1
        End Function

#End Region

#Region "Public Interface - Materials"

        ''' <summary>
        ''' Picks the least-used colour of the material palette named by the report view template
        ''' with key 399. Without a template, or when that palette key is missing, it returns index
        ''' 0 with a random named soil colour. Otherwise it counts soils per PaletteIndex; e.g. with
        ''' 4 colours and soils on indexes 0, 0, 1, 3 the counts are [2, 1, 0, 1] and index 2 is
        ''' returned with its colour.
        ''' </summary>
        Public Function GetAvailablePaletteColor(ByVal viewTemplate As LanroRenTemplate) As KeyValuePair(Of Integer, System.Drawing.Color)
            If viewTemplate Is Nothing OrElse Not viewTemplate.AllColorPaletteViewTemplates.ExistsByKey(viewTemplate.AllReportViewTemplates.ItemByKey(399).MaterialPaletteKey) Then
                Return New KeyValuePair(Of Integer, System.Drawing.Color)(0, SYMENIASoilColors.ColorFromName(SYMENIASoilColors.RandomName))
            End If

            Dim capPaletteVT As ReportViewTemplate = viewTemplate.AllReportViewTemplates.ItemByKey(399)
            Dim paletteVT As ColorPaletteViewTemplate = viewTemplate.AllColorPaletteViewTemplates.ItemByKey(capPaletteVT.MaterialPaletteKey)

            ' One counter per palette colour; a soil whose PaletteIndex lies outside 0 to
            ' NumColors - 1 makes the increment throw IndexOutOfRangeException.
            Dim counters(paletteVT.NumColors - 1) As Integer
            For Each s As OneSoil In TotalMaterialList()
                If s IsNot Nothing Then
                    counters(s.PaletteIndex) += 1
                End If
            Next
            Dim foundIndex As Integer = -1
            Dim minCount As Integer = Integer.MaxValue
            For i As Integer = 0 To counters.Length - 1
                ' Strict comparison keeps the lowest index among ties, so a model with no soils
                ' starts at index 0.
                If minCount > counters(i) Then
                    foundIndex = i
                    minCount = counters(i)
                End If
            Next

            Return New KeyValuePair(Of Integer, System.Drawing.Color)(foundIndex, paletteVT(foundIndex))
        End Function

        ''' <summary>
        ''' Sets index and colour together so the soil matches the chosen palette slot.
        ''' </summary>
        Public Sub AssignNewPaletteColorToSoil(ByVal aSoil As OneSoil, ByVal viewTemplate As LanroRenTemplate)
            Dim newIndexAndColor As KeyValuePair(Of Integer, System.Drawing.Color) = GetAvailablePaletteColor(viewTemplate)
            aSoil.PaletteIndex = newIndexAndColor.Key
            aSoil.PaletteColor = newIndexAndColor.Value
        End Sub

        ''' <summary>
        ''' Keeps the soil's palette index and re-reads its colour from the current palette; without
        ''' a usable palette it returns without change.
        ''' </summary>
        Public Sub UpdateSoilPaletteColor(ByVal aSoil As OneSoil, ByVal viewTemplate As LanroRenTemplate)
            If viewTemplate Is Nothing OrElse Not viewTemplate.AllColorPaletteViewTemplates.ExistsByKey(viewTemplate.AllReportViewTemplates.ItemByKey(399).MaterialPaletteKey) Then
                Exit Sub
            End If
            Dim capviewTemplate As ReportViewTemplate = viewTemplate.AllReportViewTemplates.ItemByKey(399)
            Dim paletteViewTemplate As ColorPaletteViewTemplate = viewTemplate.AllColorPaletteViewTemplates.ItemByKey(capviewTemplate.MaterialPaletteKey)
            aSoil.PaletteColor = paletteViewTemplate(aSoil.PaletteIndex)
        End Sub

        ''' <summary>
        ''' Same refresh for every current material soil.
        ''' </summary>
        Public Sub UpdateSoilPaletteColors(ByVal viewTemplate As LanroRenTemplate)
            If viewTemplate Is Nothing OrElse Not viewTemplate.AllColorPaletteViewTemplates.ExistsByKey(viewTemplate.AllReportViewTemplates.ItemByKey(399).MaterialPaletteKey) Then
                Exit Sub
            End If
            Dim capViewTemplate As ReportViewTemplate = viewTemplate.AllReportViewTemplates.ItemByKey(399)
            Dim paletteViewTemplate As ColorPaletteViewTemplate = viewTemplate.AllColorPaletteViewTemplates.ItemByKey(capViewTemplate.MaterialPaletteKey)
            For Each s As OneSoil In TotalMaterialList()
                If s IsNot Nothing Then
                    s.PaletteColor = paletteViewTemplate(s.PaletteIndex)
                End If
            Next
        End Sub

#End Region

#Region "Public Interface - Data"

        ''' <summary>
        ''' Lazy query: each enumeration re-reads the keys of entities whose type is exactly
        ''' Material and yields each one's MaterialCurrent, skipping Nothing; subclasses can
        ''' override it.
        ''' </summary>
        Public Overridable Function TotalMaterialList() As IEnumerable(Of OneSoil)
            Return Me.EntityKeys(Of Material)().Select(Function(k) DirectCast(EntityFromKey(k), Material).MaterialCurrent).Where(Function(s) s IsNot Nothing)
        End Function

        ''' <summary>
        ''' Finds the soil whose SoilIndex equals key; if none matches, key is treated as an entity
        ''' key and a Material there gives its MaterialCurrent. Negative keys return Nothing.
        ''' </summary>
        Public Overridable Function SoilByKey(ByVal key As Integer) As OneSoil Implements ISoilRetriever.SoilByKey
            If key < 0 Then Return Nothing
            Dim candidate As OneSoil = TotalMaterialList().FirstOrDefault(Function(s) s.SoilIndex = key)
            If candidate Is Nothing Then
                Dim entity As EntityBase = EntityFromKey(key)
                ' TypeOf on Nothing is False, so an unknown key simply leaves the result Nothing.
                If TypeOf entity Is Material Then
                    candidate = DirectCast(entity, Material).MaterialCurrent
                End If
            End If
            Return candidate
        End Function

        ''' <summary>
        ''' Name counterpart of SoilByKey: a SoilName match wins, then an entity of that name that
        ''' is a Material; an empty or Nothing name returns Nothing.
        ''' </summary>
        Public Function GetMaterialObject(ByVal name As String) As OneSoil
            If String.IsNullOrEmpty(name) Then
                Return Nothing
            End If
            Dim candidate As OneSoil = TotalMaterialList().FirstOrDefault(Function(s) s.SoilName = name)
            If candidate Is Nothing Then
                Dim entity As EntityBase = EntityFromName(name)
                If TypeOf entity Is Material Then
                    candidate = DirectCast(entity, Material).MaterialCurrent
                End If
            End If
            Return candidate
        End Function

        ''' <summary>
        ''' Returns an empty string, not Nothing, for an unknown key.
        ''' </summary>
        Public Function GetMaterialName(ByVal key As Integer) As String
            Dim soil As OneSoil = SoilByKey(key)
            Return If(soil Is Nothing, "", soil.SoilName)
        End Function


        ''' <summary>
        ''' Returns -1 for an unknown or empty name.
        ''' </summary>
        Public Function GetMaterialIndex(ByVal name As String) As Integer
            Dim soil As OneSoil = GetMaterialObject(name)
            Return If(soil Is Nothing, -1, soil.SoilIndex)
        End Function

        ''' <summary>
        ''' Takes the name part of combo text written as name [suffix]: Clay [3] splits into "Clay
        ''' ", "3" and "", and the trimmed Clay is looked up. Text without brackets is looked up
        ''' whole after trimming.
        ''' </summary>
        Public Function GetMaterialIndexFromCellValue(ByVal comboText As String) As Integer
            Dim valueArray() As String = comboText.Split(New Char() {"["c, "]"c})
            Return GetMaterialIndex(Trim(valueArray(0)))
        End Function

#End Region

#Region "Load and Save"

        Public Overridable Sub ClearDataFromPublicModel()
            ' Restores the default relative screenshot path, which
            ' ConvertRelativePathsToAbsolutePaths resolves against the model file's folder.
            _screenshotFileName = ".\screenshot.png"
        End Sub

        ''' <summary>
        ''' Rewrites file links in user and internal entities, plus the screenshot path, relative to
        ''' the folder of fileName; the external collections are not walked.
        ''' </summary>
        Public Sub ConvertAbsolutePathsToRelativePaths(ByVal fileName As String)
            If _userEntities IsNot Nothing Then
                For Each e As EntityBase In _userEntities
                    ConvertAbsolutePathsToRelativePaths(fileName, e)
                Next
            End If
            If _internalEntities IsNot Nothing Then
                For Each e As EntityBase In _internalEntities
                    ConvertAbsolutePathsToRelativePaths(fileName, e)
                Next
            End If
            ConvertAbsolutePathsToRelativePaths(fileName, _screenshotFileName)
        End Sub

        ''' <summary>
        ''' Recurses into groups; geometry nodes and site photos supply FileName and block models
        ''' CsvPath, and other entity types keep their paths. The ByRef helper writes the converted
        ''' value back through the property.
        ''' </summary>
        Private Sub ConvertAbsolutePathsToRelativePaths(ByVal fileName As String, ByVal e As EntityBase)
            If TypeOf e Is GroupingEntity Then
                For Each etmp As EntityBase In DirectCast(e, GroupingEntity).Collection
                    ConvertAbsolutePathsToRelativePaths(fileName, etmp)
                Next
            ElseIf TypeOf e Is GeometryNode Then
                With DirectCast(e, GeometryNode)
                    ConvertAbsolutePathsToRelativePaths(fileName, .FileName)
                End With
            ElseIf TypeOf e Is SitePhoto Then
                With DirectCast(e, SitePhoto)
                    ConvertAbsolutePathsToRelativePaths(fileName, .FileName)
                End With
            ElseIf TypeOf e Is BlockModelEnt Then
                With DirectCast(e, BlockModelEnt)
                    ConvertAbsolutePathsToRelativePaths(fileName, .CsvPath)
                End With
            End If
        End Sub

        ''' <summary>
        ''' Leaves empty paths, and paths that Relative_File_Path returns unchanged, as they are;
        ''' otherwise stores the result with a .\ prefix, the marker
        ''' ConvertRelativePathsToAbsolutePaths looks for. E.g. a result of data\a.csv is stored as
        ''' .\data\a.csv.
        ''' </summary>
        Private Sub ConvertAbsolutePathsToRelativePaths(ByVal fileName As String, ByRef pathToConvert As String)
            If String.IsNullOrEmpty(pathToConvert) Then
                Return
            End If
            Dim tmpPathAsString As String = SYMENIAUtilities.Miscelllaneous.Relative_File_Path(Path.GetDirectoryName(fileName), pathToConvert)
            If pathToConvert = tmpPathAsString Then
                Return
            End If
            pathToConvert = ".\" & tmpPathAsString
        End Sub

        ''' <summary>
        ''' Reverse of ConvertAbsolutePathsToRelativePaths over the same entities and the screenshot
        ''' path.
        ''' </summary>
        Public Sub ConvertRelativePathsToAbsolutePaths(ByVal fileName As String)
            If _userEntities IsNot Nothing Then
                For Each e As EntityBase In _userEntities
                    ConvertRelativePathsToAbsolutePaths(fileName, e)
                Next
            End If
            If _internalEntities IsNot Nothing Then
                For Each e As EntityBase In _internalEntities
                    ConvertRelativePathsToAbsolutePaths(fileName, e)
                Next
            End If
            ConvertRelativePathsToAbsolutePaths(fileName, _screenshotFileName)
        End Sub

        ''' <summary>
        ''' Same type dispatch as the relative conversion, so only group members, geometry nodes,
        ''' site photos and block models are touched.
        ''' </summary>
        Private Sub ConvertRelativePathsToAbsolutePaths(ByVal fileName As String, ByVal e As EntityBase)
            If TypeOf e Is GroupingEntity Then
                For Each etmp As EntityBase In DirectCast(e, GroupingEntity).Collection
                    ConvertRelativePathsToAbsolutePaths(fileName, etmp)
                Next
            ElseIf TypeOf e Is GeometryNode Then
                With DirectCast(e, GeometryNode)
                    ConvertRelativePathsToAbsolutePaths(fileName, .FileName)
                End With
            ElseIf TypeOf e Is SitePhoto Then
                With DirectCast(e, SitePhoto)
                    ConvertRelativePathsToAbsolutePaths(fileName, .FileName)
                End With
            ElseIf TypeOf e Is BlockModelEnt Then
                With DirectCast(e, BlockModelEnt)
                    ConvertRelativePathsToAbsolutePaths(fileName, .CsvPath)
                End With
            End If
        End Sub

        ''' <summary>
        ''' Only paths starting with .\ are expanded: with fileName C:\proj\model.xyz, .\data\a.csv
        ''' becomes C:\proj followed by \data\a.csv, since Substring(1) drops just the dot.
        ''' </summary>
        Private Sub ConvertRelativePathsToAbsolutePaths(ByVal fileName As String, ByRef pathToConvert As String)
            If Not String.IsNullOrEmpty(pathToConvert) AndAlso pathToConvert.StartsWith(".\") Then
                pathToConvert = Path.GetDirectoryName(fileName) & pathToConvert.Substring(1)
            End If
        End Sub

        '  Delegate to provide callback for checking whether a custom template definition is a back-end
        '  definition (belonging to either of System Data or Internal Entities)
        Delegate Function TestBackEndCallback(ByVal tb As TemplateBase) As Boolean

        ''' <summary>
        ''' Removes every template that TestFrontOrBackEnd classes as front-end, keeping only the
        ''' back-end ones.
        ''' </summary>
        Public Sub HideFrontEndCustomTemplates(ByVal viewTemplate As LanroRenTemplate, ByVal testBackEnd As TestBackEndCallback)
            HideFrontOrBackEndCustomTemplates(False, viewTemplate, testBackEnd)
        End Sub

        ''' <summary>
        ''' Removes every template classed as back-end, keeping only the front-end ones.
        ''' </summary>
        Public Sub HideBackEndCustomTemplates(ByVal viewTemplate As LanroRenTemplate, ByVal testBackEnd As TestBackEndCallback)
            HideFrontOrBackEndCustomTemplates(True, viewTemplate, testBackEnd)
        End Sub

        ''' <summary>
        ''' Walks all thirteen template lists of viewTemplate, each backwards so RemoveAt does not
        ''' shift items still to be tested, and removes those that fail the keep test.
        ''' </summary>
        Private Sub HideFrontOrBackEndCustomTemplates(ByVal keepFrontEnd As Boolean, ByVal viewTemplate As LanroRenTemplate, ByVal testBackEnd As TestBackEndCallback)
            ' Go through each template type, deleting those (if boolean is wrong)
            With viewTemplate.AllPointViewTemplates
                For i As Integer = .Count - 1 To 0 Step -1
                    If Not TestFrontOrBackEnd(keepFrontEnd, .Item(i), testBackEnd) Then
                        .RemoveAt(i)
                    End If
                Next
            End With
            With viewTemplate.AllLineViewTemplates
                For i As Integer = .Count - 1 To 0 Step -1
                    If Not TestFrontOrBackEnd(keepFrontEnd, .Item(i), testBackEnd) Then
                        .RemoveAt(i)
                    End If
                Next
            End With
            With viewTemplate.AllArrowHeadViewTemplates
                For i As Integer = .Count - 1 To 0 Step -1
                    If Not TestFrontOrBackEnd(keepFrontEnd, .Item(i), testBackEnd) Then
                        .RemoveAt(i)
                    End If
                Next
            End With
            With viewTemplate.AllCircleViewTemplates
                For i As Integer = .Count - 1 To 0 Step -1
                    If Not TestFrontOrBackEnd(keepFrontEnd, .Item(i), testBackEnd) Then
                        .RemoveAt(i)
                    End If
                Next
            End With
            With viewTemplate.AllContourTemplates
                For i As Integer = .Count - 1 To 0 Step -1
                    If Not TestFrontOrBackEnd(keepFrontEnd, .Item(i), testBackEnd) Then
                        .RemoveAt(i)
                    End If
                Next
            End With
            With viewTemplate.AllFontViewTemplates
                For i As Integer = .Count - 1 To 0 Step -1
                    If Not TestFrontOrBackEnd(keepFrontEnd, .Item(i), testBackEnd) Then
                        .RemoveAt(i)
                    End If
                Next
            End With
            With viewTemplate.AllLabelViewTemplates
                For i As Integer = .Count - 1 To 0 Step -1
                    If Not TestFrontOrBackEnd(keepFrontEnd, .Item(i), testBackEnd) Then
                        .RemoveAt(i)
                    End If
                Next
            End With
            With viewTemplate.AllSlopeTriangleViewTemplates
                For i As Integer = .Count - 1 To 0 Step -1
                    If Not TestFrontOrBackEnd(keepFrontEnd, .Item(i), testBackEnd) Then
                        .RemoveAt(i)
                    End If
                Next
            End With
            With viewTemplate.AllAxisViewTemplates
                For i As Integer = .Count - 1 To 0 Step -1
                    If Not TestFrontOrBackEnd(keepFrontEnd, .Item(i), testBackEnd) Then
                        .RemoveAt(i)
                    End If
                Next
            End With
            With viewTemplate.AllLegendViewTemplates
                For i As Integer = .Count - 1 To 0 Step -1
                    If Not TestFrontOrBackEnd(keepFrontEnd, .Item(i), testBackEnd) Then
                        .RemoveAt(i)
                    End If
                Next
            End With
            With viewTemplate.AllSYMENIAGraphTemplates
                For i As Integer = .Count - 1 To 0 Step -1
                    If Not TestFrontOrBackEnd(keepFrontEnd, .Item(i), testBackEnd) Then
                        .RemoveAt(i)
                    End If
                Next
            End With
            With viewTemplate.AllColorPaletteViewTemplates
                For i As Integer = .Count - 1 To 0 Step -1
                    If Not TestFrontOrBackEnd(keepFrontEnd, .Item(i), testBackEnd) Then
                        .RemoveAt(i)
                    End If
                Next
            End With
            With viewTemplate.AllReportViewTemplates
                For i As Integer = .Count - 1 To 0 Step -1
                    If Not TestFrontOrBackEnd(keepFrontEnd, .Item(i), testBackEnd) Then
                        .RemoveAt(i)
                    End If
                Next
            End With
        End Sub

        ''' <summary>
        ''' Classifies a template by the root collection of the entity sharing its key; AndAlso
        ''' binds tighter than OrElse. Front-end: not in either external collection, and the entity
        ''' exists or the callback is absent or says not back-end, so user and internal entities
        ''' count as front-end. Back-end: in an external collection, or not cached and the callback
        ''' says back-end. E.g. a template with no matching entity and a callback returning True
        ''' survives only HideFrontEndCustomTemplates.
        ''' </summary>
        Private Function TestFrontOrBackEnd(ByVal keepFrontEnd As Boolean, ByVal tb As TemplateBase, ByVal testBackEnd As TestBackEndCallback) As Boolean
            Dim matchedCollection As EntityCollection = EntityRootCollectionFromKey(tb.Key)
            ' Front-end keepers: not in an external collection and not determined to be back-end by the delegate
            ' Back-end keepers: in an external collection, or determined to be back-end by the delegate
            Return keepFrontEnd AndAlso matchedCollection IsNot ExternalUserEntities1 AndAlso
                   matchedCollection IsNot ExternalUserEntities2 AndAlso
                   (matchedCollection IsNot Nothing OrElse testBackEnd Is Nothing OrElse Not testBackEnd(tb)) OrElse
                   Not keepFrontEnd AndAlso (matchedCollection Is ExternalUserEntities1 OrElse matchedCollection Is ExternalUserEntities2 OrElse
                   matchedCollection Is Nothing AndAlso testBackEnd IsNot Nothing AndAlso testBackEnd(tb))
        End Function

#End Region

#Region "Saving State"

        ''' <summary>
        ''' Sets the model-level dirty flag; nested objects track their own.
        ''' </summary>
        Protected Sub MarkAsNeedingSaving()
            _notSaved = True
        End Sub

        ''' <summary>
        ''' True if the model flag or any tracked part is dirty: world box, scaling, user and both
        ''' external collections, display views and custom template; the internal collection is not
        ''' consulted. _notSaved starts True, so a new model needs saving until MarkAsSaved runs.
        ''' </summary>
        Public Overridable Function NeedsSaving() As Boolean
            If _worldCoordinateBox IsNot Nothing AndAlso _worldCoordinateBox.NeedsSaving() Then Return True
            If _scaling IsNot Nothing AndAlso _scaling.NeedsSaving() Then Return True
            If _userEntities IsNot Nothing AndAlso _userEntities.NeedsSaving Then Return True
            If _externalUserEntities1 IsNot Nothing AndAlso _externalUserEntities1.NeedsSaving Then Return True
            If _externalUserEntities2 IsNot Nothing AndAlso _externalUserEntities2.NeedsSaving Then Return True
            If _displayViews IsNot Nothing AndAlso _displayViews.NeedsSaving() Then Return True
            If _customViewTemplate IsNot Nothing AndAlso _customViewTemplate.NeedsSaving() Then Return True
            Return _notSaved
        End Function

        ''' <summary>
        ''' Clears the same parts NeedsSaving checks, then the model flag.
        ''' </summary>
        Public Overridable Sub MarkAsSaved()
            If _worldCoordinateBox IsNot Nothing Then _worldCoordinateBox.MarkAsSaved()
            If _scaling IsNot Nothing Then _scaling.MarkAsSaved()
            If _userEntities IsNot Nothing Then _userEntities.MarkAsSaved()
            If _externalUserEntities1 IsNot Nothing Then _externalUserEntities1.MarkAsSaved()
            If _externalUserEntities2 IsNot Nothing Then _externalUserEntities2.MarkAsSaved()
            If _displayViews IsNot Nothing Then _displayViews.MarkAsSaved()
            If _customViewTemplate IsNot Nothing Then _customViewTemplate.MarkAsSaved()
            _notSaved = False
        End Sub

#End Region

#Region "Serialization"

        ''' <summary>
        ''' Copies another data source's persistent state into this one, deep-copying boxes,
        ''' scaling, display views, the four collections and the custom template through their copy
        ''' constructors. Keys and cache are emptied, so RebuildEntityLookupCache must run before
        ''' any lookup. The GUID, uniqueness flags, save flag, current custom view, region
        ''' stickiness, selection threshold and transformation matrix are left unchanged, and the
        ''' legacy titles are cleared.
        ''' </summary>
        Public Overridable Sub MemberCopy(ByVal obj As Object)
            ' Passing itself returns at once; an argument that is not a SYMENIADataSource makes
            ' CType throw.
            If Object.ReferenceEquals(Me, obj) Then Return
            With CType(obj, SYMENIADataSource)
                _creationDate = ._creationDate
                _lastModifiedDate = ._lastModifiedDate
                _title = ._title
                _author = ._author
                _description = ._description
                _systemType = ._systemType
                _boundingBoxIncludeInvisible = ._boundingBoxIncludeInvisible
                _boundingBoxMargin = ._boundingBoxMargin
                _boundingBox = Nothing
                If ._boundingBox IsNot Nothing Then _boundingBox = New BoundingBox3d(._boundingBox)
                _worldCoordinateBox = Nothing
                If ._worldCoordinateBox IsNot Nothing Then
                    _worldCoordinateBox = New BoundingBox3d(._worldCoordinateBox)
                End If
                _autoWorldCoordinates = ._autoWorldCoordinates
                _scaling = Nothing
                If ._scaling IsNot Nothing Then _scaling = New Vector3d(._scaling)
                _snapToObject = ._snapToObject
                _snapToGrid = ._snapToGrid
                _sliceTolerance = ._sliceTolerance
                Me.SnapToPoints = .SnapToPoints

                _displayViews = Nothing
                If ._displayViews IsNot Nothing Then _displayViews = New SYMENIADisplayViewList(._displayViews)
                _currentDisplayView = ._currentDisplayView
                _currentDisplaySlice = ._currentDisplaySlice
                _currentDisplayFlyby = ._currentDisplayFlyby
                _userEntities = Nothing
                If ._userEntities IsNot Nothing Then _userEntities = New EntityCollection(._userEntities)
                _externalUserEntities1 = Nothing
                If ._externalUserEntities1 IsNot Nothing Then _externalUserEntities1 = New EntityCollection(._externalUserEntities1)
                _externalUserEntities2 = Nothing
                If ._externalUserEntities2 IsNot Nothing Then _externalUserEntities2 = New EntityCollection(._externalUserEntities2)
                _internalEntities = Nothing
                If ._internalEntities IsNot Nothing Then _internalEntities = New EntityCollection(._internalEntities)
                _customViewTemplate = Nothing
                If ._customViewTemplate IsNot Nothing Then _customViewTemplate = New LanroRenTemplate(._customViewTemplate)
                ' Keys are cleared rather than copied and come back through Validate or a cache
                ' rebuild.
                _keysInUse.Clear()
                _entityCache.Clear()
                _simpleModeShowGroupFolders = ._simpleModeShowGroupFolders
                _advancedMode = ._advancedMode
                _screenshotFileName = ._screenshotFileName
                'moved these from scene to save the last user setting
                _screenshotAspectWidth = ._screenshotAspectWidth
                _screenshotAspectHeight = ._screenshotAspectHeight
                _copyEntityFileLinks = ._copyEntityFileLinks
                _promptToCopyEntityFileLinks = ._promptToCopyEntityFileLinks
                _filterLabels = Nothing
                If ._filterLabels IsNot Nothing Then
                    ' Assigns the same array, so later in-place edits to it show in both objects.
                    _filterLabels = ._filterLabels
                End If
                _applyStartDateFilter = ._applyStartDateFilter
                _applyEndDateFilter = ._applyEndDateFilter
                _filterStartDate = ._filterStartDate
                _filterEndDate = ._filterEndDate
                _legacyXTitle = Nothing
                _legacyYTitle = Nothing
                _legacyX3DTitle = Nothing
                _legacyY3DTitle = Nothing
                _legacyZ3DTitle = Nothing
                _xAxisKey = ._xAxisKey
                _yAxisKey = ._yAxisKey
                _zAxisKey = ._zAxisKey
                _arbitraryXAxisKey = ._arbitraryXAxisKey
                _arbitraryYAxisKey = ._arbitraryYAxisKey
                _xzSliceViewKey = ._xzSliceViewKey
                _yzSliceViewKey = ._yzSliceViewKey
                _boundingBoxKey = ._boundingBoxKey
                _gridDotsKey = ._gridDotsKey
                _gridLinesKey = ._gridLinesKey
                _axisGroupKey = ._axisGroupKey
                _settingsGroupKey = ._settingsGroupKey
                _xzSliceValue = ._xzSliceValue
                _yzSliceValue = ._yzSliceValue
                _sdSliceAngle = ._sdSliceAngle
                Me.EpsgCode = .EpsgCode
                Me.PrevGenericCsvConfig = .PrevGenericCsvConfig
                Me.PrevPiezoCsvConfig = .PrevPiezoCsvConfig
                Me.PrevPiezoCsvValueConfig = .PrevPiezoCsvValueConfig
                Me.PrevBoreholeHeaderCsvConfig = .PrevBoreholeHeaderCsvConfig
                Me.PrevBoreholeSurveyCsvConfig = .PrevBoreholeSurveyCsvConfig
                Me.PrevBoreholeLithologyCsvConfig = .PrevBoreholeLithologyCsvConfig
                Me.SensemetricsApiKey = .SensemetricsApiKey
            End With
        End Sub

        ''' <summary>
        ''' Repairs the model: ensures a GUID, validates geometry, entities, template and views,
        ''' fixes the current view, turns advanced mode off and re-registers every entity key from
        ''' scratch. Internal entities are registered first, then user and the two external
        ''' collections, so internal keys claim their slots before any other key is checked.
        ''' </summary>
        Public Overridable Sub Validate()
            ' Ensure there is a modelGuid
            If _modelGuid = Nothing OrElse _modelGuid = Guid.Empty Then
                _modelGuid = Guid.NewGuid()
            End If

            ' Make sure all Geometry is valid
            If _boundingBox IsNot Nothing Then _boundingBox.Validate()
            If _worldCoordinateBox IsNot Nothing Then _worldCoordinateBox.Validate()
            If _scaling IsNot Nothing Then _scaling.Validate()

            ' Make sure all Entities are valid
            If _userEntities IsNot Nothing Then _userEntities.Validate()
            If _externalUserEntities1 IsNot Nothing Then _externalUserEntities1.Validate()
            If _externalUserEntities2 IsNot Nothing Then _externalUserEntities2.Validate()
            If _internalEntities IsNot Nothing Then _internalEntities.Validate()
            If _customViewTemplate IsNot Nothing Then _customViewTemplate.Validate()

            ' Make sure all Display Views are valid
            If _displayViews IsNot Nothing Then _displayViews.Validate()
            ' A slice view with no slice selected falls back to the 3D view; the next check
            ' overrides both for non-3D systems, which always end in PlanView.
            If _currentDisplaySlice < 0 AndAlso (_currentDisplayView = DisplayView.XZSlice OrElse _currentDisplayView = DisplayView.YZSlice OrElse _currentDisplayView = DisplayView.SDSlice) Then
                _currentDisplayView = DisplayView.XYZView
            End If
            If _systemType <> SYSTEM_TYPE.THREE_DIMMENSION Then
                _currentDisplayView = DisplayView.PlanView
            End If

            'restore previously restricted capability screws up when reloading in SYMENIA Manager
            AdvancedMode = False

            ' Clear entity keysInUse Collection
            _keysInUse.Clear()
            ' _keysInUse was cleared just before, so these passes rebuild it; the entity cache is
            ' untouched and still needs RebuildEntityLookupCache.
            SYMENIAValidate_EntityCollection(InternalEntities(), True)
            SYMENIAValidate_EntityCollection(UserEntities(), False)
            SYMENIAValidate_EntityCollection(ExternalUserEntities1(), False)
            SYMENIAValidate_EntityCollection(ExternalUserEntities2(), False)
        End Sub

        Public Overridable Sub SYMENIAValidate(ByVal viewTemplate As LanroRenTemplate, ByVal sourceVersion As Integer)

            'Ensure all Entity Collections are valid
            SYMENIAValidate_EntityCollectionTemplates(UserEntities(), viewTemplate, sourceVersion)
            SYMENIAValidate_EntityCollectionTemplates(ExternalUserEntities1(), viewTemplate, sourceVersion)
            SYMENIAValidate_EntityCollectionTemplates(ExternalUserEntities2(), viewTemplate, sourceVersion)
        End Sub

        ''' <summary>
        ''' Visits top-level entities; groups recurse through SYMENIAValidate_Entity with the same
        ''' isInternal flag.
        ''' </summary>
        Private Sub SYMENIAValidate_EntityCollection(ByVal collection As EntityCollection, ByVal isInternal As Boolean)
            If collection Is Nothing Then Return
            For Each e In collection
                SYMENIAValidate_Entity(e, isInternal)
            Next
        End Sub

        ''' <summary>
        ''' Gives an entity with key -1 a fresh key, then tries to register its key. If that fails,
        ''' the entity is not internal and InternalEntities.Contains reports it, it gets another new
        ''' key; otherwise a duplicate key is left as is. An entity that just received a key always
        ''' fails registration, since GetUniqueIndexID already reserved it, so the other two
        ''' conditions decide.
        ''' </summary>
        Private Sub SYMENIAValidate_Entity(ByVal e As EntityBase, ByVal isInternal As Boolean)
            If e Is Nothing Then Return
            If e.Key = -1 Then
                e.Key = GetUniqueIndexID()
            End If
            If Not InsertIndexID(e.Key) AndAlso Not isInternal AndAlso InternalEntities.Contains(e) Then
                ' A user entity key not in use by the user entity collections was discovered -and -
                ' was incorrectly restricted to being in the internal entity collection.
                ' Therefore we need to assign a key.
                e.Key = GetUniqueIndexID()
            End If
            If TypeOf e Is GroupingEntity AndAlso DirectCast(e, GroupingEntity).Collection IsNot Nothing Then
                SYMENIAValidate_EntityCollection(DirectCast(e, GroupingEntity).Collection, isInternal)
            End If
        End Sub

        Private Sub SYMENIAValidate_EntityCollectionTemplates(ByVal collection As EntityCollection, ByVal viewTemplate As LanroRenTemplate, ByVal sourceVersion As Integer)
            If collection Is Nothing Then Return
            For Each e In collection
                SYMENIAValidate_EntityTemplates(e, viewTemplate, sourceVersion)
            Next
        End Sub

        ''' <summary>
        ''' An entity whose template key equals its own key owns a private template; if neither
        ''' viewTemplate nor the custom template has one of that kind under the key, a default
        ''' template named AutoGen_ plus the key is added to viewTemplate. Entities with key -1 are
        ''' skipped, and the FilledEntity and ArtCalloutBase checks run independently of the chain
        ''' below.
        ''' </summary>
        Private Sub SYMENIAValidate_EntityTemplates(ByVal e As EntityBase, ByVal viewTemplate As LanroRenTemplate, ByVal sourceVersion As Integer)
            If e Is Nothing OrElse e.Key = -1 Then Return

            If TypeOf e Is FilledEntity Then
                Dim ef As FilledEntity = DirectCast(e, FilledEntity)
                If ef.LineKey = ef.Key Then
                    If (Not viewTemplate.AllLineViewTemplates.ExistsByKey(ef.LineKey)) AndAlso _
                        (_customViewTemplate Is Nothing OrElse (Not _customViewTemplate.AllLineViewTemplates.ExistsByKey(ef.LineKey))) Then
                        ' E.g. a filled entity with key 123456 and LineKey 123456, with no line
                        ' template 123456 anywhere, gets a default LineViewTemplate 123456 named
                        ' AutoGen_123456.
                        viewTemplate.AllLineViewTemplates.Add(New SYMENIA.View.LineViewTemplate(ef.Key, "AutoGen_" & ef.Key, New LineViewTemplate))
                    End If
                End If
                If ef.PointKey = ef.Key Then
                    If (Not viewTemplate.AllPointViewTemplates.ExistsByKey(ef.PointKey)) AndAlso _
                        (_customViewTemplate Is Nothing OrElse (Not _customViewTemplate.AllPointViewTemplates.ExistsByKey(ef.PointKey))) Then
                        viewTemplate.AllPointViewTemplates.Add(New SYMENIA.View.PointViewTemplate(ef.Key, "AutoGen_" & ef.Key, New PointViewTemplate))
                    End If
                End If
                ef = Nothing
            End If

            If TypeOf e Is ArtCalloutBase Then
                Dim eca As ArtCalloutBase = DirectCast(e, ArtCalloutBase)
                If eca.FontTemplate = eca.Key Then
                    If (Not viewTemplate.AllFontViewTemplates.ExistsByKey(eca.FontTemplate)) AndAlso _
                       (_customViewTemplate Is Nothing OrElse (Not _customViewTemplate.AllFontViewTemplates.ExistsByKey(eca.FontTemplate))) Then
                        viewTemplate.AllFontViewTemplates.Add(New SYMENIA.View.FontViewTemplate(eca.Key, "AutoGen_" & eca.Key, New FontViewTemplate))
                    End If
                End If
                eca = Nothing
            End If

            ' ArtArrow, ArtCalloutSimple, GeometryNode, GraphAxis, GridDots, GridLines and
            ' TextObject form one ElseIf chain, so only the first matching type is checked.
            If TypeOf e Is ArtArrow Then
                Dim eaa As ArtArrow = DirectCast(e, ArtArrow)
                If eaa.ArrowHeadTemplate = eaa.Key Then
                    If (Not viewTemplate.AllArrowHeadViewTemplates.ExistsByKey(eaa.ArrowHeadTemplate)) AndAlso _
                        (_customViewTemplate Is Nothing OrElse (Not _customViewTemplate.AllArrowHeadViewTemplates.ExistsByKey(eaa.ArrowHeadTemplate))) Then
                        viewTemplate.AllArrowHeadViewTemplates.Add(New SYMENIA.View.ArrowHeadViewTemplate(eaa.Key, "AutoGen_" & eaa.Key, New ArrowHeadViewTemplate))
                    End If
                End If
                eaa = Nothing
            ElseIf TypeOf e Is ArtCalloutSimple Then
                Dim eca1 As ArtCalloutSimple = DirectCast(e, ArtCalloutSimple)
                If eca1.ArrowheadTemplate = eca1.Key Then
                    If (Not viewTemplate.AllArrowHeadViewTemplates.ExistsByKey(eca1.ArrowheadTemplate)) AndAlso _
                        (_customViewTemplate Is Nothing OrElse (Not _customViewTemplate.AllArrowHeadViewTemplates.ExistsByKey(eca1.ArrowheadTemplate))) Then
                        viewTemplate.AllArrowHeadViewTemplates.Add(New SYMENIA.View.ArrowHeadViewTemplate(eca1.Key, "AutoGen_" & eca1.Key, New ArrowHeadViewTemplate))
                    End If
                End If
                eca1 = Nothing
            ElseIf TypeOf e Is GeometryNode Then
                Dim egn As GeometryNode = DirectCast(e, GeometryNode)
                If egn.BorderLineKey = egn.Key Then
                    If (Not viewTemplate.AllLineViewTemplates.ExistsByKey(egn.BorderLineKey)) AndAlso _
                        (_customViewTemplate Is Nothing OrElse (Not _customViewTemplate.AllLineViewTemplates.ExistsByKey(egn.BorderLineKey))) Then
                        viewTemplate.AllLineViewTemplates.Add(New SYMENIA.View.LineViewTemplate(egn.Key, "AutoGen_" & egn.Key, New LineViewTemplate))
                    End If
                End If
                egn = Nothing
            ElseIf TypeOf e Is GraphAxis Then
                Dim egrph As GraphAxis = DirectCast(e, GraphAxis)
                If egrph.TemplateKey = egrph.Key Then
                    If (Not viewTemplate.AllAxisViewTemplates.ExistsByKey(egrph.TemplateKey)) AndAlso _
                        (_customViewTemplate Is Nothing OrElse (Not _customViewTemplate.AllAxisViewTemplates.ExistsByKey(egrph.TemplateKey))) Then
                        viewTemplate.AllAxisViewTemplates.Add(New SYMENIA.View.AxisViewTemplate(egrph.Key, "AutoGen_" & egrph.Key, New AxisViewTemplate))
                    End If
                End If
                egrph = Nothing
            ElseIf TypeOf e Is GridDots Then
                Dim egrdDts As GridDots = DirectCast(e, GridDots)
                If egrdDts.PointTemplate = egrdDts.Key Then
                    If (Not viewTemplate.AllPointViewTemplates.ExistsByKey(egrdDts.PointTemplate)) AndAlso _
                        (_customViewTemplate Is Nothing OrElse (Not _customViewTemplate.AllPointViewTemplates.ExistsByKey(egrdDts.PointTemplate))) Then
                        viewTemplate.AllPointViewTemplates.Add(New SYMENIA.View.PointViewTemplate(egrdDts.Key, "AutoGen_" & egrdDts.Key, New PointViewTemplate))
                    End If
                End If
                egrdDts = Nothing
            ElseIf TypeOf e Is GridLines Then
                Dim egrLns As GridLines = DirectCast(e, GridLines)
                ' All six grid line templates use the entity's own key, so at most one line
                ' template is added: once it exists, ExistsByKey is True for the remaining axes.
                If egrLns.XMajorTemplateKey = egrLns.Key Then
                    If (Not viewTemplate.AllLineViewTemplates.ExistsByKey(egrLns.XMajorTemplateKey)) AndAlso _
                        (_customViewTemplate Is Nothing OrElse (Not _customViewTemplate.AllLineViewTemplates.ExistsByKey(egrLns.XMajorTemplateKey))) Then
                        viewTemplate.AllLineViewTemplates.Add(New SYMENIA.View.LineViewTemplate(egrLns.Key, "AutoGen_" & egrLns.Key, New LineViewTemplate))
                    End If
                End If
                If egrLns.XMinorTemplateKey = egrLns.Key Then
                    If (Not viewTemplate.AllLineViewTemplates.ExistsByKey(egrLns.XMinorTemplateKey)) AndAlso _
                        (_customViewTemplate Is Nothing OrElse (Not _customViewTemplate.AllLineViewTemplates.ExistsByKey(egrLns.XMinorTemplateKey))) Then
                        viewTemplate.AllLineViewTemplates.Add(New SYMENIA.View.LineViewTemplate(egrLns.Key, "AutoGen_" & egrLns.Key, New LineViewTemplate))
                    End If
                End If
                If egrLns.YMajorTemplateKey = egrLns.Key Then
                    If (Not viewTemplate.AllLineViewTemplates.ExistsByKey(egrLns.YMajorTemplateKey)) AndAlso _
                        (_customViewTemplate Is Nothing OrElse (Not _customViewTemplate.AllLineViewTemplates.ExistsByKey(egrLns.YMajorTemplateKey))) Then
                        viewTemplate.AllLineViewTemplates.Add(New SYMENIA.View.LineViewTemplate(egrLns.Key, "AutoGen_" & egrLns.Key, New LineViewTemplate))
                    End If
                End If
                If egrLns.YMinorTemplateKey = egrLns.Key Then
                    If (Not viewTemplate.AllLineViewTemplates.ExistsByKey(egrLns.YMinorTemplateKey)) AndAlso _
                        (_customViewTemplate Is Nothing OrElse (Not _customViewTemplate.AllLineViewTemplates.ExistsByKey(egrLns.YMinorTemplateKey))) Then
                        viewTemplate.AllLineViewTemplates.Add(New SYMENIA.View.LineViewTemplate(egrLns.Key, "AutoGen_" & egrLns.Key, New LineViewTemplate))
                    End If
                End If
                If egrLns.ZMajorTemplateKey = egrLns.Key Then
                    If (Not viewTemplate.AllLineViewTemplates.ExistsByKey(egrLns.ZMajorTemplateKey)) AndAlso _
                        (_customViewTemplate Is Nothing OrElse (Not _customViewTemplate.AllLineViewTemplates.ExistsByKey(egrLns.ZMajorTemplateKey))) Then
                        viewTemplate.AllLineViewTemplates.Add(New SYMENIA.View.LineViewTemplate(egrLns.Key, "AutoGen_" & egrLns.Key, New LineViewTemplate))
                    End If
                End If
                If egrLns.ZMinorTemplateKey = egrLns.Key Then
                    If (Not viewTemplate.AllLineViewTemplates.ExistsByKey(egrLns.ZMinorTemplateKey)) AndAlso _
                        (_customViewTemplate Is Nothing OrElse (Not _customViewTemplate.AllLineViewTemplates.ExistsByKey(egrLns.ZMinorTemplateKey))) Then
                        viewTemplate.AllLineViewTemplates.Add(New SYMENIA.View.LineViewTemplate(egrLns.Key, "AutoGen_" & egrLns.Key, New LineViewTemplate))
                    End If
                End If
                egrLns = Nothing
            ElseIf TypeOf e Is TextObject Then
                Dim etxtObjct As TextObject = DirectCast(e, TextObject)
                If etxtObjct.FontTemplate = etxtObjct.Key Then
                    If Not viewTemplate.AllFontViewTemplates.ExistsByKey(etxtObjct.FontTemplate) AndAlso _
                       (_customViewTemplate Is Nothing OrElse (Not _customViewTemplate.AllFontViewTemplates.ExistsByKey(etxtObjct.FontTemplate))) Then
                        viewTemplate.AllFontViewTemplates.Add(New SYMENIA.View.FontViewTemplate(etxtObjct.Key, "AutoGen_" & etxtObjct.Key, New FontViewTemplate))
                    End If
                End If
                etxtObjct = Nothing
            End If

            ' Recurses into groups with the same template sets.
            If TypeOf e Is GroupingEntity AndAlso DirectCast(e, GroupingEntity).Collection IsNot Nothing Then
                SYMENIAValidate_EntityCollectionTemplates(DirectCast(e, GroupingEntity).Collection, viewTemplate, sourceVersion)
            End If
        End Sub

        ''' <summary>
        ''' Consolidates plan-view art canvases in UserEntities whose SoftwareID is the running
        ''' software or LANROREN. The chosen canvas is the only one, or with several the first one
        ''' referenced from InternalEntities, else the first. Art pointing at other candidates moves
        ''' to it and those canvases are removed; art without a canvas is attached to it, creating
        ''' one when none exists. Reference lookups use the entity cache, so it must be current
        ''' first.
        ''' </summary>
        Protected Sub SYMENIAValidate_ArtPreCanvas()
            Dim preCanvas As ArtCanvas = Nothing
            Dim addPreCanvas As Boolean = False

            ' Get all the pre-Canvas plan view canvases.  We assume that at most only 1 user-defined
            ' ArtPreCanvas existed before the Canvas concept was introduced, meaning we expect Zero or One
            ' Currently, however, SVMiner 1.0 RC1 creates 2 User-Defined Art Canvases and adds Art to both
            Dim planViewCanvases As IEnumerable(Of ArtCanvas) = UserEntities.OfType(Of ArtCanvas).Where(Function(c As ArtCanvas) (TypeOf c.ViewSpec Is ArtCanvasPlanView) _
                                                                                                        AndAlso (c.SoftwareID = GlobalSettings.SoftwareID OrElse c.SoftwareID = GlobalSettings.SYMENIA_SOFTWARE.LANROREN))

            ' planViewCanvases is a lazy query, so Count and indexing re-run the filter over
            ' UserEntities each time.
            If (planViewCanvases.Count = 1) Then
                preCanvas = planViewCanvases(0)
            ElseIf (planViewCanvases.Count > 1) Then
                ' If multiple Canvases exist, see if one is being used by a System Entity
                ' If yes, we assume the System Entity might be an ArtPort or similar, referring to the particular Art Canvas
                ' If not, we just take the first one we found
                Dim internalUserCanvases As IEnumerable(Of ArtCanvas) = planViewCanvases.Where(Function(c As ArtCanvas) IsCanvasInUseBySystem(c.Key))
                If internalUserCanvases.Count > 0 Then
                    preCanvas = internalUserCanvases(0)
                Else
                    preCanvas = planViewCanvases(0)
                End If
            End If

            If preCanvas IsNot Nothing Then
                ' These are our ArtPreCanvas situations:
                ' 1) SVMiner 1.0 RC1 SVM file with multiple UserEntities ArtCanvases, each plan view containing ArtArrows
                ' 2) SVMiner 1.0 RC1 ArtCanvas file with only 1 UserEntities ArtCanvas plan view containing UnassignedTexts
                ' 3) LanroRen 1.0Alpha ArtPreCanvas UserEntities file (where canvas is not visible in the UserEntities or any Entity collection
                ' 4) Any File with Art, but NO Canvas present (one is added)
                ' 5) New (Software == SYMENIA_VERSION) or very old (Version < ARTATTACHREFACTOR_VERSION) SVSM file,
                '    with ArtPreCanvas Items.  In this situation, as we convert to Down-stream "Canvas=None" approach,
                '    we need to remove all the other User-Defined Canvases, re-attaching all the UserEntities-based Art to this single Canvas
                '

                ' We process the 'other' User-Defined plan view canvases (besides the single selected planviewcanvas)  If the software
                ' is LANROREN, any Entities attached to the 'other' canvases need to be re-attached.  If present, the 'other' canvases are removed
                For i As Integer = planViewCanvases.Count() - 1 To 0 Step -1
                    Dim tempCanvasKey As Integer = planViewCanvases(i).Key
                    ' Only art entities whose CanvasKey is this canvas are moved; other references
                    ' to it are left alone.
                    If tempCanvasKey <> preCanvas.Key Then
                        For Each e In GetEntities(Of ArtEntityBase)(EntityKeysReferencing(tempCanvasKey)).Where(Function(aeb As ArtEntityBase) aeb.CanvasKey = tempCanvasKey)
                            e.CanvasKey = preCanvas.Key
                        Next
                        UserEntities.RemoveByKey(tempCanvasKey)
                    End If
                Next

                'LanroRen 1.0Alpha ArtPreCanvas UserEntities file, we need to change the canvasSoftwareID
                If (preCanvas.SoftwareID = GlobalSettings.SYMENIA_SOFTWARE.LANROREN) AndAlso (GlobalSettings.SoftwareID <> GlobalSettings.SYMENIA_SOFTWARE.LANROREN) AndAlso Not (GlobalSettings.SoftwareID = GlobalSettings.SYMENIA_SOFTWARE.SVMANAGER) Then
                    ' A LANROREN canvas is re-tagged with the running software's ID, except when
                    ' the running software is LANROREN itself or SVMANAGER.
                    preCanvas.SoftwareID = GlobalSettings.SoftwareID
                End If

            End If

            'Now Assign preCanvas to the remaining ArtEntities
            For Each ent As EntityBase In UserEntities
                ' Only top-level ArtEntityBase items of UserEntities are checked here.
                If TypeOf ent Is ArtEntityBase Then
                    TestArtEntity(DirectCast(ent, ArtEntityBase), preCanvas, addPreCanvas)
                End If
            Next

            'Now Handle Creation of Custom SoftwareReserved Templates.
            SYMENIAValidate_ArtPreCanvas_SystemArt()

            ' A canvas created by TestArtEntity is added only after the loop, because adding it
            ' inside would change UserEntities while it is being enumerated.
            If addPreCanvas And preCanvas IsNot Nothing Then
                UserEntities.Add(preCanvas)
            End If
        End Sub

        ''' <summary>
        ''' ByRef parameters let the first unassigned art entity create the placeholder canvas and
        ''' later ones reuse it; every art entity passed in is validated, assigned or not.
        ''' </summary>
        Private Sub TestArtEntity(ByVal artEntity As ArtEntityBase, ByRef planViewCanvas As ArtCanvas, ByRef planViewCanvasIsNew As Boolean)
            If artEntity.CanvasKey = -1 Then
                ' To create a placeholder, if no canvas of any kind exists in the file
                If planViewCanvas Is Nothing Then
                    ' Placeholder canvas with a fresh key, an empty name, a plan view spec and the
                    ' running software's ID.
                    planViewCanvas = New ArtCanvas(GetUniqueIndexID(), "", New ArtCanvasPlanView, GlobalSettings.SoftwareID)
                    planViewCanvasIsNew = True
                End If
                artEntity.CanvasKey = planViewCanvas.Key
                ' Cache canvas entity for performance
                artEntity.CanvasCache = planViewCanvas
            End If

            artEntity.Validate()
        End Sub

        ''' <summary>
        ''' True when any entity referencing the canvas lives in InternalEntities, according to the
        ''' cache's reference and root-collection maps.
        ''' </summary>
        Public Function IsCanvasInUseBySystem(ByVal canvasKey As Integer) As Boolean
            For Each key As Integer In Me.EntityKeysReferencing(canvasKey)
                If Me.EntityRootCollectionFromKey(key) Is Me.InternalEntities() Then
                    Return True
                End If
            Next
            Return False
        End Function

        ''' <summary>
        ''' Empty hook, called after art is reattached and before a newly created canvas is added.
        ''' </summary>
        Protected Overridable Sub SYMENIAValidate_ArtPreCanvas_SystemArt()
            'This value is an overridable for frontEnd adding of system defined templates.
        End Sub

#End Region

        ''' <summary>
        ''' Explicit interface member that forwards to the locked EntityFromKey.
        ''' </summary>
        Private Function IKeyEntityRetriever_EntityByKey(key As Integer) As EntityBase Implements IKeyEntityRetriever.EntityByKey
            Return Me.EntityFromKey(key)
        End Function

        'Returns Collection of All Entities by Searching Internal Collection first and then external user Collections using GetEntitiesRecursive
        Public Function AllEntities() As IEnumerable(Of EntityBase)
            ' Walks the collections directly rather than the cache, so the result reflects their
            ' current contents without a rebuild; internal entities come first.
            Dim list As List(Of EntityBase) = _internalEntities.GetEntitiesRecursive(Of EntityBase)()
            If _userEntities IsNot Nothing Then
                list.AddRange(_userEntities.GetEntitiesRecursive(Of EntityBase)())
            End If
            If _externalUserEntities1 IsNot Nothing Then
                list.AddRange(_externalUserEntities1.GetEntitiesRecursive(Of EntityBase)())
            End If
            If _externalUserEntities2 IsNot Nothing Then
                list.AddRange(_externalUserEntities2.GetEntitiesRecursive(Of EntityBase)())
            End If
            Return list
        End Function

        ''' <summary>
        ''' Set at the end of Dispose(Boolean) so a second call does nothing.
        ''' </summary>
        Private disposedValue As Boolean ' To detect redundant calls

        ' IDisposable
        Protected Overridable Sub Dispose(disposing As Boolean)
            ' Entities are disposed only on an explicit Dispose; in both cases the collection
            ' fields are then set to Nothing, so lookups and bounding boxes cannot be used
            ' afterwards.
            If Not Me.disposedValue Then
                If disposing Then
                    ' dispose managed state (managed objects).
                    If _internalEntities IsNot Nothing Then _internalEntities.DisposeEntitiesRecursive(True, True, True)
                    If _userEntities IsNot Nothing Then _userEntities.DisposeEntitiesRecursive(True, True, True)
                    If _externalUserEntities1 IsNot Nothing Then _externalUserEntities1.DisposeEntitiesRecursive(True, True, True)
                    If _externalUserEntities2 IsNot Nothing Then _externalUserEntities2.DisposeEntitiesRecursive(True, True, True)
                End If

                _internalEntities = Nothing
                _userEntities = Nothing
                _externalUserEntities1 = Nothing
                _externalUserEntities2 = Nothing
            End If
            Me.disposedValue = True
        End Sub

        ' IDisposable
        Public Sub Dispose() Implements IDisposable.Dispose
            ' Do not change this code.  Put cleanup code in Dispose(disposing As Boolean) above.
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub

#Region "Entity Cache"

        ''' <summary>
        ''' Visitor that indexes every entity it is shown: by key, name, parent, root collection,
        ''' type or geometry subtype, import file, label, selection mode and reverse references.
        ''' Each map keeps the first value seen per key, key lists are kept sorted with
        ''' BinarySearch, and returned key lists are copies. Clear empties every index but leaves
        ''' the shared keys-in-use set alone.
        ''' </summary>
        Protected Class EntityCache
            Implements SYMENIAEntityVisitor

            Private _keysInUse As Dictionary(Of Integer, Object)
            Private _currentRootCollection As EntityCollection = Nothing
            ''' <summary>
            ''' One key set per selection mode, indexed by the mode's integer value 0 to 3.
            ''' </summary>
            Private _selectedKeys(3) As Dictionary(Of Integer, Object)
            Private _keysToEntities As New SortedDictionary(Of Integer, EntityBase)
            Private _keysToParents As New SortedDictionary(Of Integer, GroupingEntity)
            Private _keysToRootCollections As New SortedDictionary(Of Integer, EntityCollection)
            Private _namesToEntities As New SortedDictionary(Of String, EntityBase)
            ''' <summary>
            ''' Geometry nodes are indexed only here, by data subtype, never in _typeKeyMap.
            ''' </summary>
            Private _geometrySubTypeKeyMap As New SortedDictionary(Of GeometryNode.GEOMETRY_DATA_TYPE, List(Of Integer))
            Private _typeKeyMap As New Dictionary(Of System.Type, List(Of Integer))
            Private _typeNames As New Dictionary(Of System.Type, String)
            Private _importFileNames As New Dictionary(Of String, List(Of Integer))
            ''' <summary>
            ''' Target key to the keys of entities referencing it; these lists are unsorted and may
            ''' hold repeats.
            ''' </summary>
            Private _referenceMap As New Dictionary(Of Integer, List(Of Integer))
            Private _labelsMap As New Dictionary(Of String, List(Of Integer))
            Private _labelIsSystem As New Dictionary(Of String, Boolean)
            Private _numEntities As Integer = 0

            ''' <summary>
            ''' Holds the caller's dictionary itself, so keys added in Visit are visible to the data
            ''' source's InsertIndexID.
            ''' </summary>
            Public Sub New(ByVal keysInUse As Dictionary(Of Integer, Object))
                _keysInUse = keysInUse
                For i As Integer = 0 To 3
                    _selectedKeys(i) = New Dictionary(Of Integer, Object)
                Next
            End Sub

            ''' <summary>
            ''' Must be set before each root collection is visited; Visit stamps it on every new
            ''' key.
            ''' </summary>
            Public WriteOnly Property CurrentRootCollection() As EntityCollection
                Set(ByVal value As EntityCollection)
                    _currentRootCollection = value
                End Set
            End Property

            Default Public ReadOnly Property EntityFromKey(ByVal key As Integer) As EntityBase
                Get
                    Dim ent As EntityBase = Nothing
                    If _keysToEntities.TryGetValue(key, ent) Then
                        Return ent
                    End If
                    Return Nothing
                End Get
            End Property

            Public ReadOnly Property ParentFromKey(ByVal key As Integer) As GroupingEntity
                Get
                    Dim parent As GroupingEntity = Nothing
                    If _keysToParents.TryGetValue(key, parent) Then
                        Return parent
                    End If
                    Return Nothing
                End Get
            End Property

            Public ReadOnly Property RootCollectionFromKey(ByVal key As Integer) As EntityCollection
                Get
                    Dim rootCollection As EntityCollection = Nothing
                    If _keysToRootCollections.TryGetValue(key, rootCollection) Then
                        Return rootCollection
                    End If
                    Return Nothing
                End Get
            End Property

            Public ReadOnly Property EntityFromName(ByVal name As String) As EntityBase
                Get
                    Dim ent As EntityBase = Nothing
                    If _namesToEntities.TryGetValue(name, ent) Then
                        Return ent
                    End If
                    Return Nothing
                End Get
            End Property

            ''' <summary>
            ''' For GeometryNode, concatenates the subtype lists in enum order, so keys are sorted
            ''' only within each subtype; any other type, including a concrete geometry subclass, is
            ''' matched exactly in _typeKeyMap and gives an empty list when absent.
            ''' </summary>
            Public Function EntityKeys(Of T)() As List(Of Integer)
                Dim keys As List(Of Integer) = Nothing
                If GetType(T) Is GetType(GeometryNode) Then
                    keys = New List(Of Integer)
                    For Each subType As GeometryNode.GEOMETRY_DATA_TYPE In [Enum].GetValues(GetType(GeometryNode.GEOMETRY_DATA_TYPE))
                        keys.AddRange(EntityKeysOfGeometrySubType(subType))
                    Next
                    Return keys
                ElseIf _typeKeyMap.TryGetValue(GetType(T), keys) Then
                    Return New List(Of Integer)(keys)
                Else
                    Return New List(Of Integer)
                End If
            End Function

            Public ReadOnly Property TypeName(ByVal type As System.Type) As String
                Get
                    Return _typeNames(type)
                End Get
            End Property

            ''' <summary>
            ''' Non-generic twin of EntityKeys(Of T), with the same GeometryNode special case.
            ''' </summary>
            Public ReadOnly Property EntityKeysOfType(ByVal type As System.Type) As List(Of Integer)
                Get
                    Dim keys As List(Of Integer) = Nothing
                    If type Is GetType(GeometryNode) Then
                        keys = New List(Of Integer)
                        For Each subType As GeometryNode.GEOMETRY_DATA_TYPE In [Enum].GetValues(GetType(GeometryNode.GEOMETRY_DATA_TYPE))
                            keys.AddRange(EntityKeysOfGeometrySubType(subType))
                        Next
                        Return keys
                    ElseIf _typeKeyMap.TryGetValue(type, keys) Then
                        Return New List(Of Integer)(keys)
                    Else
                        Return New List(Of Integer)
                    End If
                End Get
            End Property

            Public ReadOnly Property EntityKeysOfGeometrySubType(ByVal type As GeometryNode.GEOMETRY_DATA_TYPE) As List(Of Integer)
                Get
                    Dim keys As List(Of Integer) = Nothing
                    If _geometrySubTypeKeyMap.TryGetValue(type, keys) Then
                        Return New List(Of Integer)(keys)
                    Else
                        Return New List(Of Integer)
                    End If
                End Get
            End Property

            Public ReadOnly Property EntityKeysImportedFromFile(ByVal fileName As String) As List(Of Integer)
                Get
                    Dim keys As List(Of Integer) = Nothing
                    If _importFileNames.TryGetValue(fileName, keys) Then
                        Return New List(Of Integer)(keys)
                    Else
                        Return New List(Of Integer)
                    End If
                End Get
            End Property

            Public ReadOnly Property EntityKeysReferencing(ByVal key As Integer) As List(Of Integer)
                Get
                    Dim keys As List(Of Integer) = Nothing
                    If _referenceMap.TryGetValue(key, keys) Then
                        Return New List(Of Integer)(keys)
                    Else
                        Return New List(Of Integer)
                    End If
                End Get
            End Property

            ''' <summary>
            ''' For GeometryNode this is True when any geometry subtype is present.
            ''' </summary>
            Public ReadOnly Property EntityTypeExists(ByVal type As System.Type) As Boolean
                Get
                    If type Is GetType(GeometryNode) Then
                        Return _geometrySubTypeKeyMap.Count > 0
                    Else
                        Return _typeKeyMap.ContainsKey(type)
                    End If
                End Get
            End Property

            Public ReadOnly Property EntityGeometrySubTypeExists(ByVal type As GeometryNode.GEOMETRY_DATA_TYPE) As Boolean
                Get
                    Return _geometrySubTypeKeyMap.ContainsKey(type)
                End Get
            End Property

            Public ReadOnly Property NumEntities() As Integer
                Get
                    Return _numEntities
                End Get
            End Property

            ''' <summary>
            ''' CInt(selectionMode) indexes the four-slot array, so only modes with values 0 to 3
            ''' are valid.
            ''' </summary>
            Public ReadOnly Property SelectedKeys(ByVal selectionMode As GeneralDEF.SelectionMode) As List(Of Integer)
                Get
                    Return New List(Of Integer)(_selectedKeys(CInt(selectionMode)).Keys)
                End Get
            End Property

            Public ReadOnly Property EntityTypesInUse() As List(Of System.Type)
                Get
                    Return _typeKeyMap.Keys.ToList()
                End Get
            End Property

            Public ReadOnly Property EntityGeometrySubTypesInUse() As List(Of GeometryNode.GEOMETRY_DATA_TYPE)
                Get
                    Return _geometrySubTypeKeyMap.Keys.ToList()
                End Get
            End Property

            Public ReadOnly Property LabelsInUse() As List(Of String)
                Get
                    Return _labelsMap.Keys.ToList()
                End Get
            End Property

            Public ReadOnly Property LabelIsSystem(ByVal label As String) As Boolean
                Get
                    Return _labelIsSystem(label)
                End Get
            End Property

            Public ReadOnly Property ImportFileNamesInUse() As List(Of String)
                Get
                    Return _importFileNames.Keys.ToList()
                End Get
            End Property

            ''' <summary>
            ''' Does not touch _keysInUse, which belongs to the data source.
            ''' </summary>
            Public Sub Clear()
                For i As Integer = 0 To 3
                    _selectedKeys(i).Clear()
                Next
                _keysToEntities.Clear()
                _keysToParents.Clear()
                _keysToRootCollections.Clear()
                _namesToEntities.Clear()
                _typeKeyMap.Clear()
                _typeNames.Clear()
                _importFileNames.Clear()
                _geometrySubTypeKeyMap.Clear()
                _referenceMap.Clear()
                _labelsMap.Clear()
                _labelIsSystem.Clear()
                _numEntities = 0
            End Sub

            ''' <summary>
            ''' Registers one entity in every index; the key joins the shared keys-in-use set, and
            ''' first-seen entries win for key, name, parent and root collection, so a key repeated
            ''' across collections resolves to the one visited first.
            ''' </summary>
            Public Sub Visit(ByVal e As EntityBase) Implements SYMENIAEntityVisitor.Visit
                _numEntities += 1

                If Not _keysInUse.ContainsKey(e.Key) Then
                    _keysInUse.Add(e.Key, Nothing)
                End If

                For i As Integer = 0 To 3
                    ' The entity's default property, indexed by selection mode, says whether it is
                    ' selected in that mode.
                    If Not _selectedKeys(i).ContainsKey(e.Key) AndAlso e(CType(i, GeneralDEF.SelectionMode)) Then
                        _selectedKeys(i).Add(e.Key, Nothing)
                    End If
                Next

                If Not _keysToEntities.ContainsKey(e.Key) Then
                    _keysToEntities.Add(e.Key, e)
                End If

                ' Only the first entity with a given name is reachable through EntityFromName.
                If Not _namesToEntities.ContainsKey(e.Name) Then
                    _namesToEntities.Add(e.Name, e)
                End If

                If Not TypeOf e Is GeometryNode Then
                    Dim typeKeys As List(Of Integer) = Nothing
                    If _typeKeyMap.TryGetValue(e.GetType(), typeKeys) Then
                        ' Keeps type lists sorted: BinarySearch returns the bitwise complement of
                        ' the insertion point for a missing key, and Not undoes it. E.g. list
                        ' {100200, 100500} and key 100300 give -2, Not -2 = 1, so the key goes
                        ' between them; an existing key gives a non-negative index and is not
                        ' added twice.
                        Dim typeIndex As Integer = typeKeys.BinarySearch(e.Key)
                        If typeIndex < 0 Then
                            typeKeys.Insert(Not typeIndex, e.Key)
                        End If
                    Else
                        _typeKeyMap.Add(e.GetType(), New List(Of Integer) From {e.Key})
                    End If
                    If Not _typeNames.ContainsKey(e.GetType()) Then
                        ' The plural type name comes from the first entity seen of each type.
                        _typeNames.Add(e.GetType(), e.EntityTypeNamePlural)
                    End If
                End If

                If TypeOf e Is GeometryNode Then
                    Dim subType As GeometryNode.GEOMETRY_DATA_TYPE = DirectCast(e, GeometryNode).DataType
                    If Not _geometrySubTypeKeyMap.ContainsKey(subType) Then
                        _geometrySubTypeKeyMap.Add(subType, New List(Of Integer))
                    End If
                    Dim subTypeIndex As Integer = _geometrySubTypeKeyMap(subType).BinarySearch(e.Key)
                    If subTypeIndex < 0 Then
                        _geometrySubTypeKeyMap(subType).Insert(Not subTypeIndex, e.Key)
                    End If
                End If

                ' Loadable entities with a non-empty file name are indexed by that exact string.
                If TypeOf e Is LoadableEntity Then
                    Dim importFileName As String = DirectCast(e, LoadableEntity).FileName
                    If Not String.IsNullOrEmpty(importFileName) Then
                        If Not _importFileNames.ContainsKey(importFileName) Then
                            _importFileNames.Add(importFileName, New List(Of Integer))
                        End If
                        Dim fileIndex As Integer = _importFileNames(importFileName).BinarySearch(e.Key)
                        If fileIndex < 0 Then
                            _importFileNames(importFileName).Insert(Not fileIndex, e.Key)
                        End If
                    End If
                End If

                ' Each entity adds its own references to the reverse map.
                e.UpdateReferencingMap(_referenceMap)

                ' Adds the entity's key to a label's sorted key list; the system flag is stored
                ' only the first time a label is seen, so a user label equal to a system label
                ' name keeps whichever flag came first.
                Dim addLabel = Sub(label As String, isSystem As Boolean)
                                   Dim labelKeys As List(Of Integer) = Nothing
                                   If _labelsMap.TryGetValue(label, labelKeys) Then
                                       Dim labelIndex As Integer = labelKeys.BinarySearch(e.Key)
                                       If labelIndex < 0 Then
                                           labelKeys.Insert(Not labelIndex, e.Key)
                                       End If
                                   Else
                                       _labelsMap.Add(label, New List(Of Integer) From {e.Key})
                                   End If
                                   If Not _labelIsSystem.ContainsKey(label) Then
                                       _labelIsSystem.Add(label, isSystem)
                                   End If
                               End Sub

                If e.Labels IsNot Nothing Then
                    For Each entityLabel As String In e.Labels
                        addLabel(entityLabel, False)
                    Next
                End If

                ' Geometry nodes get their subtype's plural name and loadable entities their type
                ' plural; both get Imported Data plus the file's base name, or Editable Data
                ' without a file. Other types, except axes, graph bounding boxes, grid dots, grid
                ' lines and groups, get their type plural and Editable Data.
                If TypeOf e Is GeometryNode Then
                    Dim geometry As GeometryNode = DirectCast(e, GeometryNode)
                    addLabel(GeometryNode.GeometryTypeNamePlural(geometry.DataType), True)
                    If String.IsNullOrEmpty(geometry.FileName) Then
                        addLabel(EDITABLE_DATA, True)
                    Else
                        addLabel(IMPORTED_DATA, True)
                        ' E.g. a geometry node loaded from C:\data\site.grd is labelled Imported
                        ' Data and site.
                        addLabel(Path.GetFileNameWithoutExtension(geometry.FileName), True)
                    End If
                ElseIf TypeOf e Is LoadableEntity Then
                    Dim loadable As LoadableEntity = DirectCast(e, LoadableEntity)
                    addLabel(e.EntityTypeNamePlural, True)
                    If String.IsNullOrEmpty(loadable.FileName) Then
                        addLabel(EDITABLE_DATA, True)
                    Else
                        addLabel(IMPORTED_DATA, True)
                        addLabel(Path.GetFileNameWithoutExtension(loadable.FileName), True)
                    End If
                ElseIf Not TypeOf e Is GraphAxis AndAlso Not TypeOf e Is GraphBoundingBox AndAlso Not TypeOf e Is GridDots AndAlso
                       Not TypeOf e Is GridLines AndAlso Not TypeOf e Is GroupingEntity Then
                    addLabel(e.EntityTypeNamePlural, True)
                    addLabel(EDITABLE_DATA, True)
                End If

                ' Children's parents are recorded when their group is visited; the first parent
                ' recorded for a key is kept.
                If TypeOf e Is GroupingEntity Then
                    With DirectCast(e, GroupingEntity)
                        If .Collection IsNot Nothing Then
                            For Each child As EntityBase In .Collection
                                If child IsNot Nothing AndAlso Not _keysToParents.ContainsKey(child.Key) Then
                                    _keysToParents.Add(child.Key, DirectCast(e, GroupingEntity))
                                End If
                            Next
                        End If
                    End With
                End If

                If Not _keysToRootCollections.ContainsKey(e.Key) Then
                    _keysToRootCollections.Add(e.Key, _currentRootCollection)
                End If
            End Sub

            ''' <summary>
            ''' Collections themselves are not indexed.
            ''' </summary>
            Public Sub Visit(ByVal c As EntityCollection) Implements SYMENIAEntityVisitor.Visit
            End Sub

            ''' <summary>
            ''' Appends without checking for repeats, so the same pair can appear twice.
            ''' </summary>
            Private Sub AddToReferenceMap(ByVal referencingKey As Integer, ByVal targetKey As Integer)
                If _referenceMap.ContainsKey(targetKey) Then
                    _referenceMap(targetKey).Add(referencingKey)
                    Return
                End If
                _referenceMap.Add(targetKey, New List(Of Integer) From {referencingKey})
            End Sub

            Private Sub AddToReferenceMap(ByVal referencingKey As Integer, ByVal targetKeys As List(Of Integer))
                For Each targetKey As Integer In targetKeys
                    AddToReferenceMap(referencingKey, targetKey)
                Next
            End Sub

            ''' <summary>
            ''' A slice set to Everything references all meshes, grids, volumes, line segments,
            ''' polylines, scatters, zones, block models, CPTs and piezometers; one set to AllZones
            ''' references only zones and CPTs; other instructions add nothing. Must run after every
            ''' collection is visited so the key lists are complete.
            ''' </summary>
            Public Sub UpdateSliceReferences()
                Dim meshKeys As List(Of Integer) = EntityKeysOfGeometrySubType(GeometryNode.GEOMETRY_DATA_TYPE.MESH)
                Dim gridKeys As List(Of Integer) = EntityKeysOfGeometrySubType(GeometryNode.GEOMETRY_DATA_TYPE.GRID)
                Dim lineSegmentKeys As List(Of Integer) = EntityKeysOfGeometrySubType(GeometryNode.GEOMETRY_DATA_TYPE.LINESEGMENTS)
                Dim polylineKeys As List(Of Integer) = EntityKeysOfGeometrySubType(GeometryNode.GEOMETRY_DATA_TYPE.POLYLINE)
                Dim scatterKeys As List(Of Integer) = EntityKeysOfGeometrySubType(GeometryNode.GEOMETRY_DATA_TYPE.SCATTER)
                Dim volumeKeys As List(Of Integer) = Me.EntityKeys(Of ModelVolume)()
                Dim zoneKeys As List(Of Integer) = Me.EntityKeys(Of ZoneNode)()
                Dim blockModelKeys As List(Of Integer) = Me.EntityKeys(Of BlockModelEnt)()
                Dim cptKeys As List(Of Integer) = Me.EntityKeys(Of CPT)()
                Dim piezometerKeys As List(Of Integer) = Me.EntityKeys(Of Piezometer)()

                For Each sliceKey As Integer In Me.EntityKeys(Of ModelSlice)()
                    Dim slice As ModelSlice = DirectCast(Me(sliceKey), ModelSlice)
                    If slice.SliceInstruction = ModelSlice.SliceInstructionType.Everything Then
                        AddToReferenceMap(sliceKey, meshKeys)
                        AddToReferenceMap(sliceKey, gridKeys)
                        AddToReferenceMap(sliceKey, volumeKeys)
                        AddToReferenceMap(sliceKey, lineSegmentKeys)
                        AddToReferenceMap(sliceKey, polylineKeys)
                        AddToReferenceMap(sliceKey, scatterKeys)
                        AddToReferenceMap(sliceKey, zoneKeys)
                        AddToReferenceMap(sliceKey, blockModelKeys)
                        AddToReferenceMap(sliceKey, cptKeys)
                        AddToReferenceMap(sliceKey, piezometerKeys)
                    ElseIf slice.SliceInstruction = ModelSlice.SliceInstructionType.AllZones Then
                        AddToReferenceMap(sliceKey, zoneKeys)
                        AddToReferenceMap(sliceKey, cptKeys)
                    End If
                Next
            End Sub

            ''' <summary>
            ''' Adds a reference from each fence panel to each cached borehole; e.g. 2 panels and 3
            ''' boreholes add 6 entries.
            ''' </summary>
            Public Sub UpdateFencePanelReferences()
                Dim boreholeKeys As List(Of Integer) = Me.EntityKeys(Of Borehole)()
                For Each panelKey As Integer In Me.EntityKeys(Of FencePanel)()
                    Dim panel As FencePanel = DirectCast(Me(panelKey), FencePanel)
                    AddToReferenceMap(panelKey, boreholeKeys)
                Next
            End Sub

        End Class

#End Region

    End Class

End Namespace
