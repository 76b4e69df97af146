' Holds the settings, fixed-key geometry references and per-frame results of a tailings planning
' project, and saves them through XML serialization, with multidimensional arrays written as
' string elements. Nearly every setter compares with the stored value and calls the inherited
' MarkAsNeedingSaving only on a change. The nested SolutionPoint keeps its own unsaved flag, which
' NeedsSaving and MarkAsSaved fold in. Geometry is reached through EntityFromKey with the constant
' keys below, so PopulateDefaultGeometry, or a loaded project, must create those entities before
' the count, indexer and clearing members are used. InitializeSolutionPoints builds the starting
' frames, and Validate re-validates them and rebuilds caches after loading. The
' IncludeConsolidation setter edits the lazily built LanroRenModel returned by
' LanroRenGlobalModelData.
Imports SYMENIA.Model
Imports SYMENIA.SVSFEModels.SVSolid.SolidModelSettings
Imports SYMENIA.SVSFEModels.SVFlux
Imports SYMENIA.SVSFEModels
Imports SYMENIA.GeneralUtility
Imports SYMENIA.GlobalSettings
Imports SYMENIA.CalroTec
Imports SYMENIA.SYMENIAEntities
Imports SYMENIA.CalroTec.Geometry

Namespace SVSFEModels
''' <summary>
''' The XmlRoot name is the root element written for a project, so XmlSerializer reads a saved
''' document back only while this name matches it.
''' </summary>
<Serializable()> _
<Xml.Serialization.XmlRootAttribute("SYMENIA_Tailings_Planner")>
Public Class SYMENIATailingsPlannerSource
    Inherits SYMENIADataSource

    ''' <summary>
    ''' Seed for GetNextTemplateKey: generated keys start at 80000 and count upward. That is above
    ''' every fixed key declared below (79800 to 79899), so a generated key does not equal one of
    ''' them.
    ''' </summary>
    Public Const KEY_BASE As Integer = 80000

    'fixed keys
    Public Const PITSURFACE_KEY As Integer = 79800
    ''' <summary>
    ''' This key and PITSURFACE_KEY are not among the entities PopulateDefaultGeometry creates, so
    ''' other code has to add those two entities before PitSurface or BoundaryRegion can find them.
    ''' </summary>
    Public Const BOUNDARYREGION_KEY As Integer = 79850
    Public Const DEPOSITIONPOINTS_KEY As Integer = 79875
    Public Const MODELLOCATIONLINES_KEY As Integer = 79880
    Public Const MODELLOCATIONSURFACES_KEY As Integer = 79881
    Public Const TAILINGS_LEGEND_KEY As Integer = 79882

    'Important group keys
    Public Const SLICES_GROUPING_KEY As Integer = 79894
    ''' <summary>
    ''' Each grouping key names a GroupingEntity whose Collection holds child entities. The Count
    ''' properties answer 0 when the group is missing, but the indexers and ClearSolutionData cast
    ''' the lookup result directly and need the group to exist.
    ''' </summary>
    Public Const COKE_COLUMNS_GROUPING_KEY As Integer = 79895
    Public Const COLUMNS_GROUPING_KEY As Integer = 79896
    Public Const SURFACES_GROUPING_KEY As Integer = 79897
    Public Const COKE_CAPS_GROUPING_KEY As Integer = 79898
    Public Const USER_SURFACES_GROUPING_KEY As Integer = 79899

#Region "Properties"

    'Properties
    Private _unitType As GeneralDEF.UNIT_TYPE = GeneralDEF.UNIT_TYPE.METRIC
    Private _timeUnit As String = "day"                             'Time unit for the project (day, year). Default is day.

    ''' <summary>
    ''' Today is evaluated when the instance is constructed, so a new project starts on its creation
    ''' date; a loaded project has it replaced by the saved attribute when one is present.
    ''' </summary>
    Private _simulationStartDate As Date = Today
    Private _geometricError As Double = 5                           'tolerance radius to set the critical radius = geometric error
    Private _numberOfXColumns As Integer = 1                        'number of vertical columns in the X direction
    Private _numberOfYColumns As Integer = 1                        'number of vertical columns in the Y direction
    ''' <summary>
    ''' Both slice points start as default Vector2d instances. Their setters compare X and Y rather
    ''' than the objects, so assigning a new vector with the same coordinates does not mark the
    ''' project.
    ''' </summary>
    Private _sliceStartPoint As Vector2d = New Vector2d
    Private _sliceEndPoint As Vector2d = New Vector2d
    Private _calculateDetailedVolumes As Boolean = True             'Determines whether or not volumes are broken into water and tailings
    Private _maxConcurrentColumns As Integer = -1                   '-1 signifies this is not in use
    ''' <summary>
    ''' FindMinAndMaxColumnTopElevations uses CurrentFrame directly as an index into SolutionPoints,
    ''' so it has to stay within 0 to SolutionPoints.Count - 1 whenever that method runs.
    ''' </summary>
    Private _currentFrame As Integer = 0
    Private _timePerFrame As Double = 1

    ''' <summary>
    ''' The XmlType attribute gives this nested enum its own type name for XmlSerializer, keeping it
    ''' apart from any same-named type in another class serialized alongside it.
    ''' </summary>
    <Serializable(), Xml.Serialization.XmlType("TailingsPlannerSETTLEMENT_APPROACH")>
    Public Enum SETTLEMENT_APPROACH
        NONE
        SETTLEMENT_RATE
        CHANGE_IN_VOID_RATIO
        CONSOLIDATION
        REBOUND
    End Enum

    'settlement approach
    Private _settlementApproach As SETTLEMENT_APPROACH = SETTLEMENT_APPROACH.CONSOLIDATION
    ''' <summary>
    ''' Within this class, _includeSettlement gates two things: the IncludeConsolidation getter, and
    ''' whether InitializeSolutionPoints adds any frames when FinalDeformationAnalysis is on.
    ''' </summary>
    Private _includeSettlement As Boolean
    Private _sedimentationRate As Double
    Private _consolidationRate As Double
    Private _changeInVoidRatio As Double
    Private _transitionPoint As Double
    'Consolidation specific propeties
    Private _includeConsolidation As Boolean
    <Serializable(), Xml.Serialization.XmlType("TailingsPlannerConsolidationApproachType")>
    Public Enum ConsolidationApproachType
        INSTANTANEOUS_FILLING
        UPDATED_FILLING
    End Enum
    Private _consolidationApproach As ConsolidationApproachType = ConsolidationApproachType.INSTANTANEOUS_FILLING

    'Rebound Properties
    <Serializable()>
    Public Enum REBOUND_OPTION
        UNLOADING
        SATURATION
    End Enum
    <Serializable()>
    Public Enum REBOUND_SATURATION_OPTION
        USER_DEFINED
        STAGES
    End Enum
    Private _considerRebound As Boolean = False
    Private _reboundOption As REBOUND_OPTION = REBOUND_OPTION.UNLOADING
    Private _reboundSaturationOption As REBOUND_SATURATION_OPTION = REBOUND_SATURATION_OPTION.USER_DEFINED
    Private _reboundTopElevationStageName As String
    Private _reboundBottomElevationStageName As String
    Private _reboundTopY As Double
    Private _reboundBottomY As Double

    Private _reboundSwellIndex As Double = 0

    'Deposition Settings
    Private _includeInitialDewatering As Boolean = False
    Private _drawDepositionSpacing As Double = 5
    Private _depositionalSurfaceSlope As Double = Double.MinValue
    Private _depositionalCokeSurfaceSlope As Double = Double.MinValue
    Private _initialVoidRatio As Double = -1

    'Model Location Properties
    <Serializable(), Xml.Serialization.XmlType("TailingsPlannerMODEL_LOCATION_TYPE")>
    Public Enum MODEL_LOCATION_TYPE
        DEEPEST_ELEVATION
        USER_DEFINED
        SLICE_2D
        GRID_SPACING
    End Enum
    Private _modelLocationType As MODEL_LOCATION_TYPE = MODEL_LOCATION_TYPE.DEEPEST_ELEVATION
    Private _modelLocationVertex As Vector2d = New Vector2d

    'PDF settings
    Private _pdfSettings As New GeneralDEF.PDF_SETTINGS

#End Region
    '****************************************************************************
    'Public properties
    '****************************************************************************

    <Xml.Serialization.XmlAttribute()> _
    Public Property CalculateDetailedVolumes() As Boolean
        Get
            Return _calculateDetailedVolumes
        End Get
        Set(ByVal Value As Boolean)
            ' This is the compare-then-mark pattern most setters follow. Assigning the value
            ' already held, for example while a loaded project sets its stored attributes, leaves
            ' the save flag untouched.
            If _calculateDetailedVolumes <> Value Then
                _calculateDetailedVolumes = Value
                MarkAsNeedingSaving()
            End If
        End Set
    End Property

    <Xml.Serialization.XmlAttribute()> _
    Public Property MaxConcurrentColumns As Integer
        Get
            Return _maxConcurrentColumns
        End Get
        Set(ByVal value As Integer)
            If _maxConcurrentColumns <> value Then
                _maxConcurrentColumns = value
                MarkAsNeedingSaving()
            End If
        End Set
    End Property

    <Xml.Serialization.XmlAttribute()> _
    Public Property CurrentFrame As Integer
        Get
            Return _currentFrame
        End Get
        Set(value As Integer)
            ' CurrentFrame is an XML attribute, so the frame being viewed is saved with the
            ' project, and moving to another frame marks the project as needing saving.
            If _currentFrame <> value Then
                _currentFrame = value
                MarkAsNeedingSaving()
            End If
        End Set
    End Property

    <Xml.Serialization.XmlAttribute()> _
    Public Property TimePerFrame As Double            'used to determine how long to spend on each stage
        Get
            Return _timePerFrame
        End Get
        Set(value As Double)
            If _timePerFrame <> value Then
                _timePerFrame = value
                MarkAsNeedingSaving()
            End If
        End Set
    End Property

    <Xml.Serialization.XmlAttribute()> _
    Public Property UnitType() As GeneralDEF.UNIT_TYPE
        Get
            Return _unitType
        End Get
        Set(ByVal Value As GeneralDEF.UNIT_TYPE)
            If _unitType <> Value Then
                _unitType = Value
                MarkAsNeedingSaving()
            End If
        End Set
    End Property

    <Xml.Serialization.XmlAttribute()> _
    Public Property TimeUnit() As String                 'Time unit can be change to day or year
        Get
            Return _timeUnit
        End Get
        Set(ByVal Value As String)
            ' VB string <> treats Nothing and "" as equal, so switching between those two does not
            ' mark the project. InitializeSolutionPoints labels frames "Day " only for exactly
            ' "day", and "Year " for any other value, including "Day".
            If _timeUnit <> Value Then
                _timeUnit = Value
                MarkAsNeedingSaving()
            End If
        End Set
    End Property

    <Xml.Serialization.XmlAttribute()> _
    Public Property SimulationStartDate As Date
        Get
            Return _simulationStartDate
        End Get
        Set(value As Date)
            ' Date equality compares the full value including time of day, so setting the same day
            ' with a different time still marks the project.
            If _simulationStartDate <> value Then
                _simulationStartDate = value
                MarkAsNeedingSaving()
            End If
        End Set
    End Property

    <Xml.Serialization.XmlAttribute()> _
    Public Property GeometricError() As Double
        Get
            Return _geometricError
        End Get
        Set(ByVal Value As Double)
            If _geometricError <> Value Then
                _geometricError = Value
                MarkAsNeedingSaving()
            End If
        End Set
    End Property

    <Xml.Serialization.XmlAttribute()> _
    Public Property NumberOfXColumns() As Integer
        Get
            Return _numberOfXColumns
        End Get
        Set(ByVal Value As Integer)
            If _numberOfXColumns <> Value Then
                _numberOfXColumns = Value
                MarkAsNeedingSaving()
            End If
        End Set
    End Property

    <Xml.Serialization.XmlAttribute()> _
    Public Property NumberOfYColumns() As Integer
        Get
            Return _numberOfYColumns
        End Get
        Set(ByVal Value As Integer)
            If _numberOfYColumns <> Value Then
                _numberOfYColumns = Value
                MarkAsNeedingSaving()
            End If
        End Set
    End Property

    Public Property SliceStartPoint As Vector2d
        Get
            Return _sliceStartPoint
        End Get
        Set(value As Vector2d)
            If _sliceStartPoint.X <> value.X OrElse _sliceStartPoint.Y <> value.Y Then
                _sliceStartPoint = value
                MarkAsNeedingSaving()
            End If
        End Set
    End Property

    Public Property SliceEndPoint As Vector2d
        Get
            Return _sliceEndPoint
        End Get
        Set(value As Vector2d)
            If _sliceEndPoint.X <> value.X OrElse _sliceEndPoint.Y <> value.Y Then
                _sliceEndPoint = value
                MarkAsNeedingSaving()
            End If
        End Set
    End Property

    <Xml.Serialization.XmlAttribute()> _
    Public Property SettlementApproach As SETTLEMENT_APPROACH
        Get
            Return _settlementApproach
        End Get
        Set(value As SETTLEMENT_APPROACH)
            If _settlementApproach <> value Then
                _settlementApproach = value
                MarkAsNeedingSaving()
            End If
        End Set
    End Property

    <Xml.Serialization.XmlAttribute()> _
    Public Property IncludeSettlement As Boolean
        Get
            Return _includeSettlement
        End Get
        Set(value As Boolean)
            If _includeSettlement <> value Then
                _includeSettlement = value
                MarkAsNeedingSaving()
            End If
        End Set
    End Property

    <Xml.Serialization.XmlAttribute()> _
    Public Property SedimentationRate As Double
        Get
            Return _sedimentationRate
        End Get
        Set(value As Double)
            ' Written as Not =, which matches <> for these doubles. With NaN both tests are true,
            ' so assigning NaN marks the project on every call.
            If Not _sedimentationRate = value Then
                _sedimentationRate = value
                MarkAsNeedingSaving()
            End If
        End Set
    End Property

    <Xml.Serialization.XmlAttribute()> _
    Public Property ConsolidationRate As Double
        Get
            Return _consolidationRate
        End Get
        Set(value As Double)
            If Not _consolidationRate = value Then
                _consolidationRate = value
                MarkAsNeedingSaving()
            End If
        End Set
    End Property

    <Xml.Serialization.XmlAttribute()> _
    Public Property ChangeInVoidRatio As Double
        Get
            Return _changeInVoidRatio
        End Get
        Set(value As Double)
            If Not _changeInVoidRatio = value Then
                _changeInVoidRatio = value
                MarkAsNeedingSaving()
            End If
        End Set
    End Property

    <Xml.Serialization.XmlAttribute()> _
    Public Property TransitionPoint As Double
        Get
            Return _transitionPoint
        End Get
        Set(value As Double)
            If Not _transitionPoint = value Then
                _transitionPoint = value
                MarkAsNeedingSaving()
            End If
        End Set
    End Property

    <Xml.Serialization.XmlAttribute()> _
    Public Property IncludeConsolidation As Boolean
        Get
            ' The getter reports True only when settlement is also on. The stored consolidation
            ' flag is kept, so it reads True again once IncludeSettlement returns to True. Because
            ' XmlSerializer reads this getter when saving, a project saved with settlement off
            ' writes IncludeConsolidation as False.
            Return _includeSettlement AndAlso _includeConsolidation
        End Get
        Set(value As Boolean)
            _includeConsolidation = value
            ' This touches LanroRenGlobalModelData, which builds the global model on first access.
            ' Because the property is an XML attribute, reading a project file runs this setter
            ' too.
            With LanroRenGlobalModelData.svFEModelDataSource
                ' Enabling adds SVFLUX and SVSOLID to the process list only where they are not
                ' already present. It creates solid settings only when absent, so existing ones
                ' are kept, and then forces the GENERAL consolidation formulation.
                If _includeConsolidation = True Then
                    If Not .ModelProcessDetailsList.Contains(SYMENIA_SOFTWARE.SVFLUX) Then
                        .ModelProcessDetailsList.Add(SYMENIA_SOFTWARE.SVFLUX)
                    End If
                    If Not .ModelProcessDetailsList.Contains(SYMENIA_SOFTWARE.SVSOLID) Then
                        .ModelProcessDetailsList.Add(SYMENIA_SOFTWARE.SVSOLID)
                    End If
                    If .GlobalModelSettings.SolidModelSettings Is Nothing Then
                        .GlobalModelSettings.SolidModelSettings = New SVSolid.SolidModelSettings
                    End If
                    .GlobalModelSettings.SolidModelSettings.CurrentConsolidationFormulation = CONSOLIDATION_FORMULATION.GENERAL
                    ' Copied from LargeStrainConsolidation at this moment, like the line below.
                    .GlobalModelSettings.SolidModelSettings.LargeStrain = Me.LargeStrainConsolidation
                    .GlobalModelSettings.SolidModelSettings.ConsolidationSaturationLevelFormulation = Me.ConsolidationSaturationFormulation
                Else
                    ' Disabling removes both processes and discards the solid settings entirely.
                    ' Any solid options set on the global model are lost, and re-enabling starts
                    ' from a new SolidModelSettings.
                    If .ModelProcessDetailsList.Contains(SYMENIA_SOFTWARE.SVFLUX) Then
                        .ModelProcessDetailsList.Remove(SYMENIA_SOFTWARE.SVFLUX)
                    End If
                    If .ModelProcessDetailsList.Contains(SYMENIA_SOFTWARE.SVSOLID) Then
                        .ModelProcessDetailsList.Remove(SYMENIA_SOFTWARE.SVSOLID)
                    End If
                    .GlobalModelSettings.SolidModelSettings = Nothing
                End If
            End With
            ' Unlike the other setters there is no change test here. Every assignment, including
            ' one made while loading, runs the global model update and marks the project.
            MarkAsNeedingSaving()
        End Set
    End Property

    <Xml.Serialization.XmlAttribute()> _
    Public Property ConsolidationApproach As ConsolidationApproachType
        Get
            Return _consolidationApproach
        End Get
        Set(value As ConsolidationApproachType)
            If _consolidationApproach <> value Then
                _consolidationApproach = value
                MarkAsNeedingSaving()
            End If
        End Set
    End Property

    Public Property ModelLocationType As MODEL_LOCATION_TYPE
        Get
            Return _modelLocationType
        End Get
        Set(value As MODEL_LOCATION_TYPE)
            If _modelLocationType <> value Then
                _modelLocationType = value
                MarkAsNeedingSaving()
            End If
        End Set
    End Property

    Public Property ModelLocationVertex As Vector2d
        Get
            Return _modelLocationVertex
        End Get
        Set(value As Vector2d)
            If _modelLocationVertex <> value Then
                _modelLocationVertex = value
                MarkAsNeedingSaving()
            End If
        End Set
    End Property

    Public Property ConsiderRebound As Boolean
        Get
            Return _considerRebound
        End Get
        Set(value As Boolean)
            If _considerRebound <> value Then
                _considerRebound = value
                MarkAsNeedingSaving()
            End If
        End Set
    End Property

    Public Property ReboundOption As REBOUND_OPTION
        Get
            Return _reboundOption
        End Get
        Set(value As REBOUND_OPTION)
            If _reboundOption <> value Then
                _reboundOption = value
                MarkAsNeedingSaving()
            End If
        End Set
    End Property

    Public Property ReboundSaturationOption As REBOUND_SATURATION_OPTION
        Get
            Return _reboundSaturationOption
        End Get
        Set(value As REBOUND_SATURATION_OPTION)
            If _reboundSaturationOption <> value Then
                _reboundSaturationOption = value
                MarkAsNeedingSaving()
            End If
        End Set
    End Property

    <Xml.Serialization.XmlAttribute()> _
    Public Property ReboundTopY As Double
        Get
            Return _reboundTopY
        End Get
        Set(value As Double)
            If _reboundTopY <> value Then
                _reboundTopY = value
                MarkAsNeedingSaving()
            End If
        End Set
    End Property

    <Xml.Serialization.XmlAttribute()> _
    Public Property ReboundBottomY As Double
        Get
            Return _reboundBottomY
        End Get
        Set(value As Double)
            If _reboundBottomY <> value Then
                _reboundBottomY = value
                MarkAsNeedingSaving()
            End If
        End Set
    End Property

    <Xml.Serialization.XmlAttribute()> _
    Public Property ReboundTopElevationStageName As String
        Get
            Return _reboundTopElevationStageName
        End Get
        Set(value As String)
            If _reboundTopElevationStageName <> value Then
                _reboundTopElevationStageName = value
                MarkAsNeedingSaving()
            End If
        End Set
    End Property

    <Xml.Serialization.XmlAttribute()> _
    Public Property ReboundBottomElevationStageName As String
        Get
            Return _reboundBottomElevationStageName
        End Get
        Set(value As String)
            If _reboundBottomElevationStageName <> value Then
                _reboundBottomElevationStageName = value
                MarkAsNeedingSaving()
            End If
        End Set
    End Property

    <Xml.Serialization.XmlAttribute()> _
    Public Property ReboundSwellIndex As Double
        Get
            Return _reboundSwellIndex
        End Get
        Set(value As Double)
            If _reboundSwellIndex <> value Then
                _reboundSwellIndex = value
                MarkAsNeedingSaving()
            End If
        End Set
    End Property

    <Xml.Serialization.XmlAttribute()> _
    Public Property IncludeInitialDewatering As Boolean
        Get
            Return _includeInitialDewatering
        End Get
        Set(value As Boolean)
            If _includeInitialDewatering <> value Then
                _includeInitialDewatering = value
                MarkAsNeedingSaving()
            End If

        End Set
    End Property

    Public Property DrawDepositionSpacing As Double
        Get
            Return _drawDepositionSpacing
        End Get
        Set(value As Double)
            If _drawDepositionSpacing <> value Then
                _drawDepositionSpacing = value
                MarkAsNeedingSaving()
            End If
        End Set
    End Property

    Public Property DepositionalSurfaceSlope As Double
        Get
            Return _depositionalSurfaceSlope
        End Get
        Set(value As Double)
            If _depositionalSurfaceSlope <> value Then
                _depositionalSurfaceSlope = value
                MarkAsNeedingSaving()
            End If
        End Set
    End Property

    Public Property DepositionalCokeSurfaceSlope As Double
        Get
            Return _depositionalCokeSurfaceSlope
        End Get
        Set(value As Double)
            If _depositionalCokeSurfaceSlope <> value Then
                _depositionalCokeSurfaceSlope = value
                MarkAsNeedingSaving()
            End If
        End Set
    End Property

    Public Property InitialVoidRatio As Double
        Get
            Return _initialVoidRatio
        End Get
        Set(value As Double)
            If _initialVoidRatio <> value Then
                _initialVoidRatio = value
                MarkAsNeedingSaving()
            End If
        End Set
    End Property

    <Xml.Serialization.XmlIgnore()> _
    Public ReadOnly Property PitSurface As GeometryNode
        Get
            ' Each accessor looks its entity up by key on every read rather than holding a
            ' reference, so an entity replaced under the same key is seen at once.
            Return EntityFromKey(PITSURFACE_KEY)
        End Get
    End Property

    <Xml.Serialization.XmlIgnore()> _
    Public ReadOnly Property BoundaryRegion As GeometryNode
        Get
            Return EntityFromKey(BOUNDARYREGION_KEY)
        End Get
    End Property

    <Xml.Serialization.XmlIgnore()> _
    Public ReadOnly Property DepositionPoints As GeometryNode
        Get
            Return EntityFromKey(DEPOSITIONPOINTS_KEY)
        End Get
    End Property

    <Xml.Serialization.XmlIgnore()> _
    Public ReadOnly Property TailingsLegend As StandaloneLegend
        Get
            Return EntityFromKey(TAILINGS_LEGEND_KEY)
        End Get
    End Property

    <Xml.Serialization.XmlIgnore()> _
    Public ReadOnly Property UserSurfacesCount As Integer
        Get
            ' EntityFromKey is called twice: first to test for a missing group, which returns 0,
            ' then to count the group's children.
            If EntityFromKey(USER_SURFACES_GROUPING_KEY) Is Nothing Then Return 0
            Return CType(EntityFromKey(USER_SURFACES_GROUPING_KEY), GroupingEntity).Collection.Count
        End Get
    End Property

    <Xml.Serialization.XmlIgnore()> _
    Default Public ReadOnly Property UserSurface(i As Integer) As GeometryNode         'these are user defined horizontal surface
        Get
            ' This is the default property, so source(i) returns user surface i. There is no
            ' missing-group test here, so the group has to exist and i has to lie within 0 to
            ' UserSurfacesCount - 1.
            Return CType(EntityFromKey(USER_SURFACES_GROUPING_KEY), GroupingEntity).Collection(i)
        End Get
    End Property

    <Xml.Serialization.XmlIgnore()> _
    Public ReadOnly Property SurfacesCount As Integer
        Get
            If EntityFromKey(SURFACES_GROUPING_KEY) Is Nothing Then Return 0
            Return CType(EntityFromKey(SURFACES_GROUPING_KEY), GroupingEntity).Collection.Count
        End Get
    End Property

    <Xml.Serialization.XmlIgnore()> _
    Public ReadOnly Property Surface(ByVal i As Integer) As GeometryNode
        Get
            ' Same contract as UserSurface: check SurfacesCount first, because the index goes
            ' straight into the group's collection.
            Return CType(EntityFromKey(SURFACES_GROUPING_KEY), GroupingEntity).Collection(i)
        End Get
    End Property

    <Xml.Serialization.XmlIgnore()> _
    Public ReadOnly Property CokeSurfacesCount As Integer
        Get
            If EntityFromKey(COKE_CAPS_GROUPING_KEY) Is Nothing Then Return 0
            Return CType(EntityFromKey(COKE_CAPS_GROUPING_KEY), GroupingEntity).Collection.Count
        End Get
    End Property

    <Xml.Serialization.XmlIgnore()> _
    Public ReadOnly Property CokeSurface(ByVal i As Integer) As GeometryNode
        Get
            Return CType(EntityFromKey(COKE_CAPS_GROUPING_KEY), GroupingEntity).Collection(i)
        End Get
    End Property

    <Xml.Serialization.XmlIgnore()> _
    Public ReadOnly Property ModelLocationSurfaces As GeometryNode        'these are model location surface planes
        Get
            Return EntityFromKey(MODELLOCATIONSURFACES_KEY)
        End Get
    End Property

    <Xml.Serialization.XmlIgnore()> _
    Public ReadOnly Property ModelLocationLines As GeometryNode        'these are model location surface lines
        Get
            Return EntityFromKey(MODELLOCATIONLINES_KEY)
        End Get
    End Property

    <Xml.Serialization.XmlIgnore()> _
    Public ReadOnly Property ColumnsCount As Integer
        Get
            If EntityFromKey(COLUMNS_GROUPING_KEY) Is Nothing Then Return 0
            Return CType(EntityFromKey(COLUMNS_GROUPING_KEY), GroupingEntity).Collection.Count
        End Get
    End Property

    <Xml.Serialization.XmlIgnore()> _
    Public ReadOnly Property Column(ByVal i As Integer) As ZoneNode
        Get
            ' Columns are returned as ZoneNode, so every item placed in the columns group has to
            ' be a ZoneNode for this conversion to succeed.
            Return CType(EntityFromKey(COLUMNS_GROUPING_KEY), GroupingEntity).Collection(i)
        End Get
    End Property

    <Xml.Serialization.XmlIgnore()> _
    Public ReadOnly Property CokeColumnsCount As Integer
        Get
            If EntityFromKey(COKE_COLUMNS_GROUPING_KEY) Is Nothing Then Return 0
            Return CType(EntityFromKey(COKE_COLUMNS_GROUPING_KEY), GroupingEntity).Collection.Count
        End Get
    End Property

    <Xml.Serialization.XmlIgnore()> _
    Public ReadOnly Property CokeColumn(ByVal i As Integer) As ZoneNode
        Get
            Return CType(EntityFromKey(COKE_COLUMNS_GROUPING_KEY), GroupingEntity).Collection(i)
        End Get
    End Property

    <Xml.Serialization.XmlIgnore()> _
    Public ReadOnly Property SliceCount As Integer
        Get
            If EntityFromKey(SLICES_GROUPING_KEY) Is Nothing Then Return 0
            Return CType(EntityFromKey(SLICES_GROUPING_KEY), GroupingEntity).Collection.Count
        End Get
    End Property

    <Xml.Serialization.XmlIgnore()> _
    Public ReadOnly Property Slice(ByVal i As Integer) As ZoneNode
        Get
            Return CType(EntityFromKey(SLICES_GROUPING_KEY), GroupingEntity).Collection(i)
        End Get
    End Property

    Private _heightData As New List(Of Double)

    Public Property HeightData() As List(Of Double)
        Get
            Return _heightData
        End Get
        Set(ByVal value As List(Of Double))
            ' Replaces the list object itself and marks the project without a change test. Callers
            ' still holding the previous list no longer see the source's data.
            _heightData = value
            MarkAsNeedingSaving()
        End Set
    End Property

    Private _volumeData As New List(Of Double)

    Public Property VolumeData() As List(Of Double)
        Get
            Return _volumeData
        End Get
        Set(ByVal value As List(Of Double))
            _volumeData = value
            MarkAsNeedingSaving()
        End Set
    End Property

    Private _solutionPoints As New List(Of SolutionPoint)

    ''' <summary>
    ''' Fields declared with Dim in a Structure are Public, so vol and height are public fields that
    ''' XmlSerializer writes out.
    ''' </summary>
    <Xml.Serialization.XmlType("TailingsPlannerVolumeVsHeightData")>
    Public Structure VolumeVsHeightData
        Dim vol As Double
        Dim height As Double

        'For Volume vs Height Graph
        Public Sub New(ByVal v As Double, h As Double)
            vol = v
            height = h
        End Sub
    End Structure

    <Xml.Serialization.XmlArrayItem("SolutionPoint")>
    Public Property SolutionPoints() As List(Of SolutionPoint)        'used to save solutions at different time steps.
        Get
            Return _solutionPoints
        End Get
        Set(ByVal value As List(Of SolutionPoint))
            _solutionPoints = value
            MarkAsNeedingSaving()
        End Set
    End Property

    Private _regionElevations(,,) As Double            'elevation of each region with the top layer elevations.
    <Xml.Serialization.XmlIgnore()> _
    Public Property RegionElevations() As Double(,,)
        Get
            If _regionElevations Is Nothing Then
                ' Allocated lazily from the counts at the time of the first read: X columns by Y
                ' columns by filling plus coke-capping frames plus one. For example, 4 by 3
                ' columns with 5 filling and 2 capping frames gives a 4 x 3 x 8 array. Later
                ' changes to those counts do not resize an existing array; it is rebuilt only
                ' after the field is set to Nothing.
                ReDim _regionElevations(0 To NumberOfXColumns - 1, 0 To NumberOfYColumns - 1, 0 To NumberOfFillingFrames + NumberOfCokeCappingFrames)
            End If
            Return _regionElevations
        End Get
        Set(ByVal value As Double(,,))
            _regionElevations = value
            MarkAsNeedingSaving()
        End Set
    End Property
    ''' <summary>
    ''' XmlSerializer cannot write multidimensional arrays, so the array is saved through this
    ''' string form instead of RegionElevations. The getter reads the field directly, so saving does
    ''' not trigger the lazy allocation.
    ''' </summary>
    <Xml.Serialization.XmlElement("RegionElevations")> _
    Public Property XMLRegionElevations As String
        Get
            Return SVCommon.Utilities.Conversion.Array3DToString(_regionElevations)
        End Get
        Set(ByVal value As String)
            ' Loading replaces the array with the parsed one, whose size comes from the saved text
            ' rather than from the current column and frame counts.
            _regionElevations = SVCommon.Utilities.Conversion.StringToArray3D_Double(value)
            MarkAsNeedingSaving()
        End Set
    End Property

    Private _regionElevationsBeforeInitialDewatering(,,) As Double            'elevation of each region with the top layer elevations. prior to initial dewatering
    <Xml.Serialization.XmlIgnore()> _
    Public Property RegionElevationsBeforeInitialDewatering() As Double(,,)
        Get
            If _regionElevationsBeforeInitialDewatering Is Nothing Then
                ' Same lazy sizing as RegionElevations. ClearSolutionData sets this array to
                ' Nothing, so the next read rebuilds it with the current counts.
                ReDim _regionElevationsBeforeInitialDewatering(0 To NumberOfXColumns - 1, 0 To NumberOfYColumns - 1, _
                                                               0 To NumberOfFillingFrames + NumberOfCokeCappingFrames)
            End If
            Return _regionElevationsBeforeInitialDewatering
        End Get
        Set(ByVal value As Double(,,))
            _regionElevationsBeforeInitialDewatering = value
            MarkAsNeedingSaving()
        End Set
    End Property
    <Xml.Serialization.XmlElement("RegionElevationsBeforeInitialDewatering")> _
    Public Property XMLRegionElevationsBeforeInitialDewatering As String
        Get
            Return SVCommon.Utilities.Conversion.Array3DToString(_regionElevationsBeforeInitialDewatering)
        End Get
        Set(ByVal value As String)
            _regionElevationsBeforeInitialDewatering = SVCommon.Utilities.Conversion.StringToArray3D_Double(value)
            MarkAsNeedingSaving()
        End Set
    End Property

    Private _surfaceElevationOffsets As New List(Of Double)
    Public Property SurfaceElevationOffsets() As List(Of Double)
        Get
            Return _surfaceElevationOffsets
        End Get
        Set(ByVal value As List(Of Double))
            _surfaceElevationOffsets = value
            MarkAsNeedingSaving()
        End Set
    End Property

    Private _regionsElevationsFromDeepestPoint As New List(Of Double)
    Public Property RegionsElevationsFromDeepestPoint() As List(Of Double)
        Get
            Return _regionsElevationsFromDeepestPoint
        End Get
        Set(ByVal value As List(Of Double))
            _regionsElevationsFromDeepestPoint = value
            MarkAsNeedingSaving()
        End Set
    End Property

    Private _maxHeight As Double = Double.NaN
    Public Property MaxHeight() As Double
        Get
            Return _maxHeight
        End Get
        Set(ByVal value As Double)
            _maxHeight = value
            MarkAsNeedingSaving()
        End Set
    End Property

    Private _minPitPoint As Vector3d
    Public Property MinPitSurfacePoint As Vector3d
        Get
            Return _minPitPoint
        End Get
        Set(value As Vector3d)
            ' This setter stores the point without marking the project as needing saving.
            _minPitPoint = value
        End Set
    End Property

    ''' <summary>
    ''' A value pair used for each geometry kind's contour display. VB gives structures no =
    ''' operator, so one is defined here for the change tests in the contouring setters, and VB
    ''' requires &lt;&gt; to be defined alongside it.
    ''' </summary>
    Public Structure GeometryContouringState
        Dim contouring As Boolean
        Dim labels As Boolean

        Public Shared Operator =(s1 As GeometryContouringState, s2 As GeometryContouringState) As Boolean
            Return ((s1.contouring = s2.contouring) AndAlso (s1.labels = s2.labels))
        End Operator

        Public Shared Operator <>(s1 As GeometryContouringState, s2 As GeometryContouringState) As Boolean
            Return Not (s1 = s2)
        End Operator
    End Structure

    'visibility
    Private _surfacesVisible As Boolean
    Private _cokeSurfacesVisible As Boolean
    Private _columnsVisible As Boolean
    Private _cokeColumnsVisible As Boolean
    'contouring
    Private _pitContouringState As GeometryContouringState
    Private _surfaceContouringState As GeometryContouringState
    Private _cokeCappingContouringState As GeometryContouringState
    Private _columnsContouringState As GeometryContouringState
    Private _cokeColumnsContouringState As GeometryContouringState


    Public Property SurfacesVisible() As Boolean
        Get
            Return _surfacesVisible
        End Get
        Set(ByVal value As Boolean)
            If _surfacesVisible <> value Then
                _surfacesVisible = value
                MarkAsNeedingSaving()
            End If
        End Set
    End Property

    Public Property CokeSurfacesVisible() As Boolean
        Get
            Return _cokeSurfacesVisible
        End Get
        Set(ByVal value As Boolean)
            If _cokeSurfacesVisible <> value Then
                _cokeSurfacesVisible = value
                MarkAsNeedingSaving()
            End If
        End Set
    End Property

    Public Property ColumnsVisible() As Boolean
        Get
            Return _columnsVisible
        End Get
        Set(ByVal value As Boolean)
            If _columnsVisible <> value Then
                _columnsVisible = value
                MarkAsNeedingSaving()
            End If
        End Set
    End Property

    Public Property CokeColumnsVisible() As Boolean
        Get
            Return _cokeColumnsVisible
        End Get
        Set(ByVal value As Boolean)
            If _cokeColumnsVisible <> value Then
                _cokeColumnsVisible = value
                MarkAsNeedingSaving()
            End If
        End Set
    End Property

    Public Property PitContouringState() As GeometryContouringState
        Get
            Return _pitContouringState
        End Get
        Set(ByVal value As GeometryContouringState)
            ' Uses the structure's own = and <> operators, so a new state with the same two flags
            ' does not mark the project.
            If _pitContouringState <> value Then
                _pitContouringState = value
                MarkAsNeedingSaving()
            End If
        End Set
    End Property

    Public Property SurfaceContouringState() As GeometryContouringState
        Get
            Return _surfaceContouringState
        End Get
        Set(ByVal value As GeometryContouringState)
            If _surfaceContouringState <> value Then
                _surfaceContouringState = value
                MarkAsNeedingSaving()
            End If
        End Set
    End Property

    Public Property CokeCappingContouringState() As GeometryContouringState
        Get
            Return _cokeCappingContouringState
        End Get
        Set(ByVal value As GeometryContouringState)
            If _cokeCappingContouringState <> value Then
                _cokeCappingContouringState = value
                MarkAsNeedingSaving()
            End If
        End Set
    End Property

    Public Property ColumnsContouringState() As GeometryContouringState
        Get
            Return _columnsContouringState
        End Get
        Set(ByVal value As GeometryContouringState)
            If _columnsContouringState <> value Then
                _columnsContouringState = value
                MarkAsNeedingSaving()
            End If
        End Set
    End Property

    Public Property CokeColumnsContouringState() As GeometryContouringState
        Get
            Return _cokeColumnsContouringState
        End Get
        Set(ByVal value As GeometryContouringState)
            If _cokeColumnsContouringState <> value Then
                _cokeColumnsContouringState = value
                MarkAsNeedingSaving()
            End If
        End Set
    End Property

    'total number of filling frames (solution points) for the analysis (This relates to the number of filling stages
    Private _numFillingFrames As Integer = 0

    ''' <summary>
    ''' The four frame counts are XmlIgnore and are not saved. InitializeSolutionPoints and Validate
    ''' both call UpdateSolutionPointCounters, which sets all four to 0. These counts size
    ''' RegionElevations and the final deformation frame.
    ''' </summary>
    <Xml.Serialization.XmlIgnore()> _
    Public ReadOnly Property NumberOfFillingFrames As Integer
        Get
            Return _numFillingFrames
        End Get
    End Property

    'total number of coke capping frames (solution points) for the analysis (This relates to the number of filling stages
    Private _numCokeCappingFrames As Integer = 0

    <Xml.Serialization.XmlIgnore()> _
    Public ReadOnly Property NumberOfCokeCappingFrames As Integer
        Get
            Return _numCokeCappingFrames
        End Get
    End Property

    Private _numQuiescentFrames As Integer = 0

    <Xml.Serialization.XmlIgnore()> _
    Public ReadOnly Property NumberOfQuiescentFrames As Integer
        Get
            Return _numQuiescentFrames
        End Get
    End Property

    Private _numFramesPriorToCoke As Integer = 0

    <Xml.Serialization.XmlIgnore()> _
    Public ReadOnly Property NumberOfFramesPriorToCoke As Integer
        Get
            Return _numFramesPriorToCoke
        End Get
    End Property

#Region " Members associated with the plots and graphs and volume data"

    'plotting the PDF
    Public Property PDFSettings As GeneralDEF.PDF_SETTINGS
        Get
            Return _pdfSettings
        End Get
        Set(ByVal value As GeneralDEF.PDF_SETTINGS)
            _pdfSettings = value
            ' A Nothing assignment is replaced by fresh default settings, so the getter does not
            ' return Nothing after any set.
            If _pdfSettings Is Nothing Then _pdfSettings = New GeneralDEF.PDF_SETTINGS
            MarkAsNeedingSaving()
        End Set
    End Property

#End Region


    'Volume vs Height Graph
    Private _volumeHeightData As New List(Of VolumeVsHeightData)
    <Xml.Serialization.XmlArrayItem("VolumeVsHeightData")>
    Public Property VolumeHeightData() As List(Of VolumeVsHeightData)
        Get
            Return _volumeHeightData
        End Get
        Set(ByVal value As List(Of VolumeVsHeightData))
            ' This setter does not mark the project as needing saving, unlike the volume and
            ' height list setters.
            _volumeHeightData = value
        End Set
    End Property


#Region "Facts About How This Project is Represented on the LanroRenGUI"

    Private _LanroRenGlobalModelData As LanroRenModel
    Public Property LanroRenGlobalModelData() As LanroRenModel
        Get
            ' Built on first read as a transient, one-dimensional vertical model with the GP
            ' solver, new CBC and plot-setting lists and fresh flux settings, then validated.
            ' TimeUnit and UnitType are copied only here, so changing them later does not reach a
            ' model that already exists.
            If (_LanroRenGlobalModelData Is Nothing) Then
                _LanroRenGlobalModelData = New LanroRenModel
                _LanroRenGlobalModelData.svFEModelDataSource = New SYMENIAFrontEndModelSource
                _LanroRenGlobalModelData.viewTemplate = New View.LanroRenTemplate
                _LanroRenGlobalModelData.SelectedSolver = SOLVER.GP
                With _LanroRenGlobalModelData.svFEModelDataSource
                    .GlobalModelSettings.CBCList = New ArrayList
                    .OutputSettings.PlotSettingList = New ArrayList
                    .TransientProblem = True
                    .SystemType = GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_V
                    .GlobalModelSettings.UnitS.time = TimeUnit
                    .GlobalModelSettings.UnitType = UnitType
                    .GlobalModelSettings.FluxModelSettings = New SYMENIA.SVSFEModels.SVFlux.SVFluxModelSettings
                End With
                _LanroRenGlobalModelData.Validate()
            End If
            Return _LanroRenGlobalModelData
        End Get
        Set(ByVal value As LanroRenModel)
            ' Assigning Nothing makes the next read build a fresh default model.
            _LanroRenGlobalModelData = value
        End Set
    End Property

    ''' <summary>
    ''' Large strain defaults to on. The IncludeConsolidation setter copies this flag into the solid
    ''' settings only at the moment consolidation is enabled, so a later change here is not carried
    ''' over on its own.
    ''' </summary>
    Private _largeStrain As Boolean = True

    <Xml.Serialization.XmlAttribute()> _
    Public Property LargeStrainConsolidation As Boolean
        Get
            Return _largeStrain
        End Get
        Set(ByVal value As Boolean)
            If _largeStrain <> value Then
                _largeStrain = value
                MarkAsNeedingSaving()
            End If
        End Set
    End Property

    ''' <summary>
    ''' Defaults to SATURATED. Like LargeStrainConsolidation, it reaches the solid settings only
    ''' when IncludeConsolidation is set to True.
    ''' </summary>
    Private _consolidationSaturationFormulation As SVSFEModels.SVSolid.SolidModelSettings.CONSOLIDATION_SATURATIONLEVEL_FORMULATION = SVSFEModels.SVSolid.SolidModelSettings.CONSOLIDATION_SATURATIONLEVEL_FORMULATION.SATURATED

    Public Property ConsolidationSaturationFormulation() As SVSFEModels.SVSolid.SolidModelSettings.CONSOLIDATION_SATURATIONLEVEL_FORMULATION
        Get
            Return _consolidationSaturationFormulation
        End Get
        Set(ByVal value As SVSFEModels.SVSolid.SolidModelSettings.CONSOLIDATION_SATURATIONLEVEL_FORMULATION)
            If _consolidationSaturationFormulation <> value Then
                _consolidationSaturationFormulation = value
                MarkAsNeedingSaving()
            End If
        End Set
    End Property

    ''' <summary>
    ''' When on, InitializeSolutionPoints adds a "final deformation" frame at positive infinity, but
    ''' it adds no frames at all unless IncludeSettlement is also on.
    ''' </summary>
    Private _finalDeformationAnalysis As Boolean = False

    Public Property FinalDeformationAnalysis As Boolean
        Get
            Return _finalDeformationAnalysis
        End Get
        Set(value As Boolean)
            If _finalDeformationAnalysis <> value Then
                _finalDeformationAnalysis = value
                MarkAsNeedingSaving()
            End If
        End Set
    End Property

    ''' <summary>
    ''' When on, InitializeSolutionPoints adds a "domed surface" frame at positive infinity directly
    ''' after the initial frame.
    ''' </summary>
    Private _domedAnalysis As Boolean = False

    Public Property DomedAnalysis As Boolean
        Get
            Return _domedAnalysis
        End Get
        Set(value As Boolean)
            If _domedAnalysis <> value Then
                _domedAnalysis = value
                MarkAsNeedingSaving()
            End If
        End Set
    End Property

    Private _domedAnalysisFinalSurfaceKey As Integer = -1
    Public Property DomedAnalysisFinalSurfaceKey As Integer
        Get
            Return _domedAnalysisFinalSurfaceKey
        End Get
        Set(value As Integer)
            _domedAnalysisFinalSurfaceKey = value
        End Set
    End Property

    Private _stagedClimateList As List(Of Boolean)
    Public Property StagedClimateList As List(Of Boolean)
        Get
            ' Created on demand so the getter does not return Nothing. Assigning Nothing just
            ' resets it to an empty list on the next read, and the setter does not mark the
            ' project.
            If _stagedClimateList Is Nothing Then _stagedClimateList = New List(Of Boolean)
            Return _stagedClimateList
        End Get
        Set(value As List(Of Boolean))
            _stagedClimateList = value
        End Set
    End Property

    Public ReadOnly Property HasClimate As Boolean
        Get
            ' Reads the field rather than the property, so asking does not create the list.
            ' Nothing or an all-False list gives False; for example, {False, True} returns True at
            ' the second entry.
            If _stagedClimateList IsNot Nothing Then
                For i = 0 To _stagedClimateList.Count - 1
                    If _stagedClimateList(i) = True Then Return True
                Next
            End If
            Return False
        End Get
    End Property

    Private _climateDataSetIndex As Integer = -1
    Public Property ClimateDataSetIndex As Integer
        Get
            Return _climateDataSetIndex
        End Get
        Set(value As Integer)
            _climateDataSetIndex = value
        End Set
    End Property

    Private _includePrecipitation As Boolean
    Private _precipitationDataList As New List(Of PRECIPITATION_DATA)

    ''' <summary>
    ''' Each record is a time and a flux that holds from that time until the next record.
    ''' GetPrecipitationVolume walks the list in order and so expects ascending times.
    ''' </summary>
    <Serializable()>
    Public Structure PRECIPITATION_DATA
        Public time As Double
        Public flux As Double
    End Structure

    <Xml.Serialization.XmlAttribute()> _
    Public Property IncludePrecipitation() As Boolean
        Get
            Return _includePrecipitation
        End Get
        Set(ByVal Value As Boolean)
            If _includePrecipitation <> Value Then
                _includePrecipitation = Value
                MarkAsNeedingSaving()
            End If
        End Set
    End Property

    Public Property PrecipitationDataList As List(Of PRECIPITATION_DATA)
        Get
            If _precipitationDataList Is Nothing Then _precipitationDataList = New List(Of PRECIPITATION_DATA)
            Return _precipitationDataList
        End Get
        Set(value As List(Of PRECIPITATION_DATA))
            _precipitationDataList = value
        End Set
    End Property

    Private _lineLoadActingPointStageList As List(Of Integer)
    Public Property LineLoadActingPointStageList As List(Of Integer)
        Get
            If _lineLoadActingPointStageList Is Nothing Then _lineLoadActingPointStageList = New List(Of Integer)
            Return _lineLoadActingPointStageList
        End Get
        Set(value As List(Of Integer))
            _lineLoadActingPointStageList = value
        End Set
    End Property

    ''' <summary>
    ''' The three initial-condition grids are created with the instance and replaced wholesale by
    ''' their setters, which do not mark the project as needing saving.
    ''' </summary>
    Private _aICVarGrid_VoidRatio As New SYMENIAInitialConditions.VARIABLE_GRID
    Public Property VoidRatioInitialConditionGrid As SYMENIAInitialConditions.VARIABLE_GRID
        Get
            Return _aICVarGrid_VoidRatio
        End Get
        Set(value As SYMENIAInitialConditions.VARIABLE_GRID)
            _aICVarGrid_VoidRatio = value
        End Set
    End Property

    Private _aICVarGrid_Head As New SYMENIAInitialConditions.VARIABLE_GRID
    Public Property HeadInitialConditionGrid As SYMENIAInitialConditions.VARIABLE_GRID
        Get
            Return _aICVarGrid_Head
        End Get
        Set(value As SYMENIAInitialConditions.VARIABLE_GRID)
            _aICVarGrid_Head = value
        End Set
    End Property

    Private _aICVarGrid_Stress As New SYMENIAInitialConditions.VARIABLE_GRID
    Public Property StressInitialConditionGrid As SYMENIAInitialConditions.VARIABLE_GRID
        Get
            Return _aICVarGrid_Stress
        End Get
        Set(value As SYMENIAInitialConditions.VARIABLE_GRID)
            _aICVarGrid_Stress = value
        End Set
    End Property

    ''' <summary>
    ''' Integrates a step function: each record's flux holds from its time until the next record's
    ''' time. Example: records (0, 2) and (10, 3), window 5 to 15. A (15, 0) end record is added,
    ''' then (5, 2) is inserted before (10, 3). The total is (10-5)*2 + (15-10)*3 = 25.
    ''' </summary>
    Public Function GetPrecipitationVolume(ByVal startTime As Double, ByVal endTime As Double) As Double
        ' Returns 0 when precipitation is off or there are no records, so callers need not check
        ' either case.
        If Not _includePrecipitation Then Return 0
        If PrecipitationDataList.Count = 0 Then Return 0

        Dim tmp As PRECIPITATION_DATA = Nothing

        Dim activePrecipitationDataList As New List(Of PRECIPITATION_DATA)
        ' Works on a copy so the inserts below leave the stored PrecipitationDataList unchanged.
        activePrecipitationDataList.AddRange(PrecipitationDataList)

        ' If the window opens before the first record, a zero-flux record at startTime is
        ' prepended, so the time before any data contributes nothing.
        If startTime < activePrecipitationDataList(0).time Then
            tmp.time = startTime
            tmp.flux = 0
            activePrecipitationDataList.Insert(0, tmp)
        End If

        ' Likewise, a zero-flux record is appended when the window ends after the last record.
        ' This guarantees a record at or after endTime for the summation to stop on.
        If activePrecipitationDataList(activePrecipitationDataList.Count - 1).time < endTime Then
            tmp.time = endTime
            tmp.flux = 0
            activePrecipitationDataList.Add(tmp)
        End If

        ' The times are captured once, after padding. The two Contains tests below therefore
        ' compare against the padded records, not against a split point added for startTime.
        Dim times As New List(Of Double)
        For i = 0 To activePrecipitationDataList.Count - 1
            times.Add(activePrecipitationDataList(i).time)
        Next

        ' A startTime that falls between records is split in with the flux of the record before
        ' it, which holds until the next record.
        If Not times.Contains(startTime) Then
            ' After padding, record 0 lies at or before startTime. The first record later than
            ' startTime therefore has index at least 1, and i - 1 is a valid index.
            For i = 0 To activePrecipitationDataList.Count - 1
                If activePrecipitationDataList(i).time > startTime Then
                    tmp.time = startTime
                    tmp.flux = activePrecipitationDataList(i - 1).flux
                    activePrecipitationDataList.Insert(i, tmp)
                    Exit For
                End If
            Next
        End If

        If Not times.Contains(endTime) Then
            For i = 0 To activePrecipitationDataList.Count - 1
                ' The flux placed on the endTime record is taken from the next record, but the
                ' summation stops when it reaches that record, so this flux is never multiplied
                ' in.
                If activePrecipitationDataList(i).time > endTime Then
                    tmp.time = endTime
                    tmp.flux = activePrecipitationDataList(i).flux
                    activePrecipitationDataList.Insert(i, tmp)
                    Exit For
                End If
            Next
        End If

        Dim vol As Double = 0
        Dim done As Boolean = False
        For i = 0 To activePrecipitationDataList.Count - 1

            ' Start and end are matched with General.EquivalentTo, passing 3 as its third
            ' argument, instead of exact equality. The first record matching startTime begins the
            ' sum.
            If (General.EquivalentTo(activePrecipitationDataList(i).time, startTime, 3)) Then
                For j = i To activePrecipitationDataList.Count - 1

                    If (Not General.EquivalentTo(activePrecipitationDataList(j).time, endTime, 3)) Then
                        ' Each step adds the width of one interval times the flux of its left
                        ' record. For endTime at or after startTime, j + 1 exists because a record
                        ' matching endTime lies later in the list and ends the loop first.
                        vol = vol + (activePrecipitationDataList(j + 1).time - activePrecipitationDataList(j).time) * (activePrecipitationDataList(j).flux)
                    Else
                        done = True
                        Exit For
                    End If
                Next
            End If

            ' done stops the outer scan once the first start match has been summed. If startTime
            ' equals endTime, the inner loop ends at once and the volume is 0.
            If (done) Then
                Exit For
            End If

        Next

        Return vol
    End Function

#End Region

    Public Sub New()
        ' Initialize sets the display defaults. XmlSerializer builds instances through this
        ' parameterless constructor, so a loaded project starts from these defaults before its
        ' stored visibility and contour values are applied.
        Initialize()
    End Sub

    Public Sub New(s As SYMENIATailingsPlannerSource)
        ' Goes through MemberCopy, which gives the copy its own solution point objects and its own
        ' PDF settings object.
        MemberCopy(s)
    End Sub

    Private Sub Initialize()
        _pitContouringState.contouring = True
        _pitContouringState.labels = False
        _surfacesVisible = True
        _surfaceContouringState.contouring = False
        _surfaceContouringState.labels = False
        _cokeSurfacesVisible = True
        _cokeCappingContouringState.contouring = False
        _cokeCappingContouringState.labels = False
        _columnsVisible = False
        _columnsContouringState.contouring = False
        _columnsContouringState.labels = False
        _cokeColumnsVisible = False
        _cokeColumnsContouringState.contouring = False
        _cokeColumnsContouringState.labels = False
    End Sub

    ''' <summary>
    ''' Shared by every instance in the process and not saved, so numbering restarts at KEY_BASE
    ''' each run. Each call returns the current value and then advances it, giving 80000, then
    ''' 80001, and so on.
    ''' </summary>
    Private Shared nextTemplateKey As Integer = KEY_BASE
    Public Shared Function GetNextTemplateKey() As Integer
        Dim val As Integer = nextTemplateKey
        nextTemplateKey += 1
        Return val
    End Function


    Public Sub PopulateDefaultGeometry()

        ' Clearing removes every existing user entity, including any pit surface or boundary
        ' region, before the default set is added.
        UserEntities.Clear()

        UserEntities.Add(New GeometryNode(DEPOSITIONPOINTS_KEY, "Deposition Points", GeometryNode.GEOMETRY_DATA_TYPE.SCATTER, New Polygon3d))
        UserEntities.Add(New GeometryNode(MODELLOCATIONSURFACES_KEY, "Model Location Surfaces", GeometryNode.GEOMETRY_DATA_TYPE.LINESEGMENTS, New Polygon3d))
        UserEntities.Add(New GeometryNode(MODELLOCATIONLINES_KEY, "Model Location Lines", GeometryNode.GEOMETRY_DATA_TYPE.LINESEGMENTS, New Polygon3d))

        UserEntities.Add(New GroupingEntity(SURFACES_GROUPING_KEY, "Tailings Surfaces"))
        UserEntities.Add(New GroupingEntity(COKE_CAPS_GROUPING_KEY, "Coke Caps"))
        UserEntities.Add(New GroupingEntity(COLUMNS_GROUPING_KEY, "Tailings Columns"))
        UserEntities.Add(New GroupingEntity(COKE_COLUMNS_GROUPING_KEY, "Coke Columns"))
        UserEntities.Add(New GroupingEntity(SLICES_GROUPING_KEY, "Slice"))
        UserEntities.Add(New GroupingEntity(USER_SURFACES_GROUPING_KEY, "User Surfaces"))

        UserEntities.Add(New StandaloneLegend(TAILINGS_LEGEND_KEY, "Tailings Legend"))

        ' The lookup cache is rebuilt after all entities are added and before the key-based
        ' properties below read them.
        RebuildEntityLookupCache()

        'just show the deposition points, other visible points are all handle via groups and the file system
        DepositionPoints.Visible = True

        ModelLocationLines.LineKey = 194            'color purple
        ModelLocationSurfaces.LineKey = 193         'light blue

    End Sub

    Public Sub InitializeSolutionPoints()
        ' IIf evaluates both branches and returns Object, hence the ToString call. Only the exact
        ' text "day" gives the "Day " prefix.
        Dim sTimeUnit As String = IIf(_timeUnit = "day", "Day ", "Year ").ToString
        ' The list is cleared first, so existing frames and their elevations are discarded on each
        ' call.
        _solutionPoints.Clear()
        ' No frame is added when settlement is off and final deformation is on. Otherwise the
        ' initial frame at time 0 is always first.
        If (IncludeSettlement OrElse Not FinalDeformationAnalysis) Then
            Dim frameCount As Integer = 1 'always initiate by adding a 0 timepoint for the initial condition use to build the initial conditions
            ' The last argument is the layer count, so the initial frame holds one elevation per
            ' column.
            _solutionPoints.Add(New SolutionPoint(0, sTimeUnit & "0 - initial condition", _numberOfXColumns, _numberOfYColumns, frameCount))
            If (DomedAnalysis) Then
                frameCount = frameCount + 1
                ' The domed frame has time positive infinity and two layers, so each column has a
                ' layer 0 and a layer 1 elevation.
                _solutionPoints.Add(New SolutionPoint(Double.PositiveInfinity, "domed surface", _numberOfXColumns, _numberOfYColumns, frameCount))
            End If

            If (FinalDeformationAnalysis) Then
                ' This frame's layer count comes from the filling and capping counts as they stand
                ' before UpdateSolutionPointCounters runs below; with both at 0 it has one layer.
                _solutionPoints.Add(New SolutionPoint(Double.PositiveInfinity, "final deformation", _numberOfXColumns, _numberOfYColumns, NumberOfFillingFrames + NumberOfCokeCappingFrames + 1))
            End If
        End If

        UpdateSolutionPointCounters()
    End Sub

    Private Sub UpdateSolutionPointCounters()
        _numFillingFrames = 0
        _numCokeCappingFrames = 0
        _numQuiescentFrames = 0
        _numFramesPriorToCoke = 0

    End Sub

    Public Sub UpdateSolutionPointsTimeStepNames()
        Dim sTimeUnit As String = IIf(_timeUnit = "day", "Day ", "Year ").ToString
    End Sub

    Public Sub RecalculateModelLocations()

    End Sub

    ''' <summary>
    ''' Finds the lowest pit surface point, restricted to the boundary region's polygon when one
    ''' exists. The result starts at Z = Double.MaxValue with default X and Y. It comes back
    ''' unchanged when there is no pit surface, when its data type is neither GRID nor MESH, or when
    ''' no point lies inside the boundary.
    ''' </summary>
    Public Function GetMinPitNodeWithinBoundary() As Vector3d
        Dim minNode As New Vector3d
        minNode.Z = Double.MaxValue
        Dim boundaryBox As BoundingBox2d

        If IsNothing(BoundaryRegion) Then
            If Not IsNothing(PitSurface) Then
                If PitSurface.DataType = GeometryNode.GEOMETRY_DATA_TYPE.GRID Then
                    Dim numX As Integer = PitSurface.GridX.Count
                    For j As Integer = 0 To PitSurface.GridY.Count - 1
                        For i As Integer = 0 To numX - 1
                            ' GridZ is stored in rows of numX values, one row per GridY entry, so
                            ' the height at column i of row j is at j * numX + i. For example,
                            ' numX = 4, i = 1, j = 2 gives index 9. The strict < keeps the first
                            ' point found among equal lows.
                            If PitSurface.GridZ(j * numX + i) < minNode.Z Then
                                minNode = New Vector3d(PitSurface.GridX(i), PitSurface.GridY(j), PitSurface.GridZ(j * numX + i))
                            End If
                        Next
                    Next
                ElseIf PitSurface.DataType = GeometryNode.GEOMETRY_DATA_TYPE.MESH Then
                    For i As Integer = 0 To PitSurface.Points.Count - 1
                        If PitSurface.Points(i).Z < minNode.Z Then
                            minNode = PitSurface.Points(i)
                        End If
                    Next
                End If
            End If
        Else
            Dim boundaryPolygon As Polygon2d = BoundaryRegion.PointsCurrent.ToPolygon2d()
            Dim testPoint As New Vector2d
            ' Uses the stored bounding box when present, otherwise asks GetBoundingBox to compute
            ' one.
            If BoundaryRegion.BoundingBox Is Nothing Then
                boundaryBox = BoundaryRegion.GetBoundingBox().ToBoundingBox2d()
            Else
                boundaryBox = BoundaryRegion.BoundingBox.ToBoundingBox2d()
            End If

            If PitSurface.DataType = GeometryNode.GEOMETRY_DATA_TYPE.GRID Then
                Dim numX As Integer = PitSurface.GridX.Count
                For j As Integer = 0 To PitSurface.GridY.Count - 1
                    For i As Integer = 0 To numX - 1
                        testPoint.X = PitSurface.GridX(i)
                        testPoint.Y = PitSurface.GridY(j)
                        ' AndAlso evaluates left to right and stops at the first False, so a point
                        ' outside the rectangle skips the polygon test.
                        If PitSurface.GridZ(j * numX + i) < minNode.Z AndAlso boundaryBox.IsPointInBox(testPoint) AndAlso boundaryPolygon.PointInsidePolygon(testPoint) Then
                            minNode = New Vector3d(PitSurface.GridX(i), PitSurface.GridY(j), PitSurface.GridZ(j * numX + i))
                        End If
                    Next
                Next
            ElseIf PitSurface.DataType = GeometryNode.GEOMETRY_DATA_TYPE.MESH Then
                For i As Integer = 0 To PitSurface.Points.Count - 1
                    If PitSurface.Points(i).Z < minNode.Z AndAlso boundaryBox.IsPointInBox(PitSurface.Points(i).X, PitSurface.Points(i).Y) AndAlso boundaryPolygon.PointInsidePolygon(PitSurface.Points(i).X, PitSurface.Points(i).Y) Then
                        minNode = PitSurface.Points(i)
                    End If
                Next
            End If
        End If

        Return minNode
    End Function

    ''' <summary>
    ''' Takes the minimum over every column top of the current frame. The maximum counts only tops
    ''' that differ from frame 0, and only when CurrentFrame &gt; 0, so it is the highest column
    ''' that has changed. For example, frame-0 tops {10, 12} and current tops {10, 15} give min 10
    ''' and max 15. At frame 0 the max is always NaN.
    ''' </summary>
    Public Sub FindMinAndMaxColumnTopElevations(ByRef minz As Double, ByRef maxz As Double)
        Dim mintmpz As Double = Double.MaxValue
        Dim maxtmpz As Double = Double.MinValue
        ' TopLayerElevations builds a new array on each call, so currentTops is a snapshot of the
        ' frame.
        Dim currentTops(,) As Double = SolutionPoints(CurrentFrame).TopLayerElevations
        ' At frame 0 both names refer to the same array. The CurrentFrame > 0 test in the max
        ' check keeps that case out.
        Dim firstFrameTops(,) As Double = currentTops
        If Me.CurrentFrame > 0 Then
            firstFrameTops = SolutionPoints(0).TopLayerElevations
        End If

        For indexX As Integer = 0 To currentTops.GetUpperBound(0)
            For indexY As Integer = 0 To currentTops.GetUpperBound(1)
                If currentTops(indexX, indexY) < mintmpz Then
                    mintmpz = currentTops(indexX, indexY)
                End If
                ' Uses exact <>, so a top equal to its frame-0 value in floating point counts as
                ' unchanged.
                If (currentTops(indexX, indexY) > maxtmpz AndAlso CurrentFrame > 0 AndAlso currentTops(indexX, indexY) <> firstFrameTops(indexX, indexY)) Then
                    maxtmpz = currentTops(indexX, indexY)
                End If
            Next
        Next
        minz = mintmpz
        maxz = maxtmpz

        ' With an empty elevation array the starting extremes survive, and they are reported as
        ' NaN rather than as huge values.
        If minz = Double.MaxValue Then
            minz = Double.NaN
        End If
        If maxz = Double.MinValue Then
            maxz = Double.NaN
        End If
    End Sub

    Public Sub AssignMaterialColors()

    End Sub

    Public Sub ClearSolutionData()

        ' The lists are cleared in place, so callers holding them see them empty.
        SolutionPoints.Clear()
        VolumeData.Clear()
        HeightData.Clear()

        'initialize the various group entities so the children are reset too
        CType(EntityFromKey(SURFACES_GROUPING_KEY), GroupingEntity).Collection.Clear()
        ' Each cast needs its group to exist. The user surfaces group is not cleared here, so
        ' user-defined surfaces survive.
        CType(EntityFromKey(COKE_CAPS_GROUPING_KEY), GroupingEntity).Collection.Clear()
        CType(EntityFromKey(COLUMNS_GROUPING_KEY), GroupingEntity).Collection.Clear()
        CType(EntityFromKey(COKE_COLUMNS_GROUPING_KEY), GroupingEntity).Collection.Clear()
        CType(EntityFromKey(SLICES_GROUPING_KEY), GroupingEntity).Collection.Clear()

        ' Going through the property marks the project, and the next read reallocates the array
        ' with the current counts. RegionElevations is not reset here.
        RegionElevationsBeforeInitialDewatering = Nothing

    End Sub

#Region "Standard File Methods"

    ''' <summary>
    ''' Any solution point with unsaved changes makes the whole source need saving; the points are
    ''' checked before the base flag.
    ''' </summary>
    Public Overrides Function NeedsSaving() As Boolean            'Override to include consideration of sub-classes
        For Each s As SolutionPoint In _solutionPoints
            If s.NeedsSaving Then Return True
        Next
        Return MyBase.NeedsSaving
    End Function

    ''' <summary>
    ''' Clears each point's flag first, then the base flag, so NeedsSaving reads False afterwards.
    ''' </summary>
    Public Overrides Sub MarkAsSaved()
        For Each s As SolutionPoint In _solutionPoints
            s.MarkAsSaved()
        Next
        MyBase.MarkAsSaved()
    End Sub

    ''' <summary>
    ''' Solution points are copied by constructing new SolutionPoint objects, so the two lists are
    ''' independent. Each copied point still shares its arrays with the original. An obj of another
    ''' type fails at the implicit conversion.
    ''' </summary>
    Public Overrides Sub MemberCopy(obj As Object)
        If (Not Object.ReferenceEquals(Me, obj)) Then
            If Not Object.ReferenceEquals(Me, obj) Then
                MyBase.MemberCopy(obj)
                'Assign new values
                Dim s As SYMENIATailingsPlannerSource = obj
                _solutionPoints.Clear()
                For Each s2 As SYMENIATailingsPlannerSource.SolutionPoint In s._solutionPoints
                    _solutionPoints.Add(New SYMENIATailingsPlannerSource.SolutionPoint(s2))
                Next
                _pdfSettings = New GeneralDEF.PDF_SETTINGS(s._pdfSettings)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Runs in order: base validation, each point, counter reset, entity lookup cache rebuild,
    ''' bounding box and model locations.
    ''' </summary>
    Public Overrides Sub Validate()
        MyBase.Validate()

        For Each s As SYMENIATailingsPlannerSource.SolutionPoint In _solutionPoints
            s.Validate()
        Next

        UpdateSolutionPointCounters()

        RebuildEntityLookupCache()

        RecalculateBoundingBox()

        'to make sure model locations are set correctly
        RecalculateModelLocations()

    End Sub

    ''' <summary>
    ''' Passes the key of every view template of the eight kinds in the given template set to
    ''' InsertIndexID.
    ''' </summary>
    Public Sub SYMENIAValidate_TemplateIndexIDs(viewTemplate As SYMENIA.View.LanroRenTemplate)
        For Each arrowHeadViewTemplate As View.ArrowHeadViewTemplate In viewTemplate.AllArrowHeadViewTemplates
            InsertIndexID(arrowHeadViewTemplate.Key)
        Next
        For Each circleViewTemplate As View.CircleViewTemplate In viewTemplate.AllCircleViewTemplates
            InsertIndexID(circleViewTemplate.Key)
        Next
        For Each fontViewTemplate As View.FontViewTemplate In viewTemplate.AllFontViewTemplates
            InsertIndexID(fontViewTemplate.Key)
        Next
        For Each labelViewTemplate As View.LabelViewTemplate In viewTemplate.AllLabelViewTemplates
            InsertIndexID(labelViewTemplate.Key)
        Next
        For Each legendViewTemplate As View.LegendViewTemplate In viewTemplate.AllLegendViewTemplates
            InsertIndexID(legendViewTemplate.Key)
        Next
        For Each lineViewTemplate As View.LineViewTemplate In viewTemplate.AllLineViewTemplates
            InsertIndexID(lineViewTemplate.Key)
        Next
        For Each pointViewTemplate As View.PointViewTemplate In viewTemplate.AllPointViewTemplates
            InsertIndexID(pointViewTemplate.Key)
        Next
        For Each triSolidViewTemplate As View.SlopeTriangleViewTemplate In viewTemplate.AllSlopeTriangleViewTemplates
            InsertIndexID(triSolidViewTemplate.Key)

        Next

    End Sub

    ''' <summary>
    ''' Holds one frame of results: its time, a display label, an elevation per X column, Y column
    ''' and layer, volumes and masses that start as NaN, and a void ratio array. It carries its own
    ''' unsaved flag, starting True, which the outer NeedsSaving and MarkAsSaved consult.
    ''' </summary>
    <Serializable(), Xml.Serialization.XmlType("TailingsPlannerSolutionPoint")>
    Public Class SolutionPoint
        '*************************************************************
        ' Private
        '*************************************************************

        Private _notSaved As Boolean = True

        Private _time As Double                                 'simulation time frame
        Private _timestepName As String                 'used to see which timestep this falls at.

        'Arrays for each point/nodes
        Private _layerElevations(,,) As Double

        Private _calculated As Boolean = False

        'volumes
        Private _volume_total As Double = Double.NaN
        ''' <summary>
        ''' Because NaN &lt;&gt; NaN is true, assigning NaN to any volume or mass marks the point
        ''' unsaved every time.
        ''' </summary>
        Private _volume_tailings As Double = Double.NaN
        Private _volume_water As Double = Double.NaN

        'mass
        Private _mass_total As Double = Double.NaN
        Private _mass_tailings As Double = Double.NaN
        Private _mass_water As Double = Double.NaN

        'voidratio
        Private _voidratio_vs_h As Double(,)

        ''' <summary>
        ''' Used by XmlSerializer; the elevation array stays Nothing until XMLLayerElevations is
        ''' read in.
        ''' </summary>
        Public Sub New()
        End Sub

        Public Sub New(ByVal t As Double, ByVal name As String, ByVal numXColumns As Integer, numYColumns As Integer, numLayers As Integer)

            _time = t
            _timestepName = name
            ' Layers are indexed 0 to numLayers - 1, so numLayers = 3 gives indices 0, 1 and 2,
            ' and TopElevation reads index 2.
            ReDim _layerElevations(0 To numXColumns - 1, 0 To numYColumns - 1, 0 To numLayers - 1)

        End Sub

        Public Sub New(ByVal s As SYMENIATailingsPlannerSource.SolutionPoint)
            MemberCopy(s)
        End Sub

        Public Property Time As Double
            Get
                Return _time
            End Get
            Set(value As Double)
                If _time <> value Then
                    _time = value
                    _notSaved = True
                End If
            End Set
        End Property

        Public Property TimestepName As String
            Get
                Return _timestepName
            End Get
            Set(value As String)
                If _timestepName <> value Then
                    _timestepName = value
                    _notSaved = True
                End If
            End Set
        End Property

        Public Property TotalVolume As Double
            Get
                Return _volume_total
            End Get
            Set(value As Double)
                If _volume_total <> value Then
                    _volume_total = value
                    _notSaved = True
                End If
            End Set
        End Property

        Public Property TailingsVolume As Double
            Get
                Return _volume_tailings
            End Get
            Set(value As Double)
                If _volume_tailings <> value Then
                    _volume_tailings = value
                    _notSaved = True
                End If
            End Set
        End Property

        Public Property WaterVolume As Double
            Get
                Return _volume_water
            End Get
            Set(value As Double)
                If _volume_water <> value Then
                    _volume_water = value
                    _notSaved = True
                End If
            End Set
        End Property

        Public Property TotalMass As Double
            Get
                Return _mass_total
            End Get
            Set(value As Double)
                If _mass_total <> value Then
                    _mass_total = value
                    _notSaved = True
                End If
            End Set
        End Property

        Public Property TailingsMass As Double
            Get
                Return _mass_tailings
            End Get
            Set(value As Double)
                If _mass_tailings <> value Then
                    _mass_tailings = value
                    _notSaved = True
                End If
            End Set
        End Property

        Public Property WaterMass As Double
            Get
                Return _mass_water
            End Get
            Set(value As Double)
                If _mass_water <> value Then
                    _mass_water = value
                    _notSaved = True
                End If
            End Set
        End Property

        Public Property Calculated As Boolean
            Get
                Return _calculated
            End Get
            Set(value As Boolean)
                If _calculated <> value Then
                    _calculated = value
                    _notSaved = True
                End If
            End Set
        End Property

        ''' <summary>
        ''' This is the default property, so point(x, y, layer) reads or writes one elevation.
        ''' Out-of-range indices throw IndexOutOfRangeException from the array.
        ''' </summary>
        <Xml.Serialization.XmlIgnore()> _
        Default Public Property Elevation(ByVal xIndex As Integer, ByVal yIndex As Integer, ByVal layerIndex As Integer) As Double
            Get
                Return _layerElevations(xIndex, yIndex, layerIndex)
            End Get
            Set(ByVal value As Double)
                If _layerElevations(xIndex, yIndex, layerIndex) <> value Then
                    _layerElevations(xIndex, yIndex, layerIndex) = value
                    _notSaved = True
                End If
            End Set
        End Property

        Public ReadOnly Property TopElevation(ByVal xIndex As Integer, ByVal yIndex As Integer) As Double            'returns the last elevation
            Get
                ' The highest layer index is the top; with 4 layers it reads layer 3.
                Return _layerElevations(xIndex, yIndex, _layerElevations.GetUpperBound(2))
            End Get
        End Property

        <Xml.Serialization.XmlElement("LayerElevations")> _
        Public Property XMLLayerElevations As String
            Get
                Return SVCommon.Utilities.Conversion.Array3DToString(_layerElevations)
            End Get
            Set(ByVal value As String)
                ' Loading replaces the array without touching the unsaved flag.
                _layerElevations = SVCommon.Utilities.Conversion.StringToArray3D_Double(value)
            End Set
        End Property

        <Xml.Serialization.XmlIgnore()> _
        Public ReadOnly Property TopLayerElevations As Double(,)           'dimension defined by the model location facilities
            Get
                ' A new 2D array sized from the first two dimensions is filled on every read, so
                ' writing to the result does not change the point. For example, 2 by 3 columns
                ' with 4 layers gives a 2 x 3 array taken from layer 3.
                Dim array(_layerElevations.GetUpperBound(0), _layerElevations.GetUpperBound(1)) As Double
                For i = 0 To _layerElevations.GetUpperBound(0)
                    For j = 0 To _layerElevations.GetUpperBound(1)
                        array(i, j) = _layerElevations(i, j, _layerElevations.GetUpperBound(2))
                    Next
                Next
                Return array
            End Get
        End Property

        Public ReadOnly Property LayerElevations(ByVal elevationIndex As Integer) As Double(,)           'dimension defined by the model location facilities
            Get
                ' Same copying as TopLayerElevations, for the given layer; elevationIndex has to
                ' lie within the third dimension.
                Dim array(_layerElevations.GetUpperBound(0), _layerElevations.GetUpperBound(1)) As Double
                For i = 0 To _layerElevations.GetUpperBound(0)
                    For j = 0 To _layerElevations.GetUpperBound(1)
                        array(i, j) = _layerElevations(i, j, elevationIndex)
                    Next
                Next
                Return array
            End Get
        End Property

        <Xml.Serialization.XmlIgnore()> _
        Public Property VoidRatio_vs_H As Double(,)            'dimension defined by the number of x and y columns and number of frames between the last frame and the first filling frame.
            Get
                Return _voidratio_vs_h
            End Get
            Set(value As Double(,))
                ' Marks the point unsaved without a change test.
                _voidratio_vs_h = value
                _notSaved = True
            End Set
        End Property

        '*************************************************************
        'Standard functions (not properties)
        '*************************************************************
        Public Overridable Function NeedsSaving() As Boolean
            Return _notSaved
        End Function

        Public Overridable Sub MarkAsSaved()
            _notSaved = False
        End Sub

        Public Overridable Sub MemberCopy(obj As Object)
            If Not Object.ReferenceEquals(Me, obj) Then
                Dim s As SYMENIATailingsPlannerSource.SolutionPoint = obj
                ' Copies field by field. _notSaved is not copied, so a new copy starts out unsaved
                ' from its field initializer.
                _time = s._time
                _timestepName = s._timestepName
                ' Arrays are assigned by reference, so the copy and the source share the same
                ' elevation and void ratio arrays; writing an elevation through one shows up in
                ' the other.
                _layerElevations = s._layerElevations
                _calculated = s._calculated
                _volume_total = s._volume_total
                _volume_water = s._volume_water
                _volume_tailings = s._volume_tailings
                _layerElevations = s._layerElevations
                _voidratio_vs_h = s._voidratio_vs_h

                _mass_total = s._mass_total
                _mass_tailings = s._mass_tailings
                _mass_water = s._mass_water

            End If
        End Sub

        Public Overridable Sub Validate()
        End Sub

    End Class

#End Region

End Class
End Namespace
